Imports Microsoft.Office.Interop

Public Class XLWindow
    Public Shared Function TopLevelHwnd(p_Window As Excel.Window) As IntPtr
        Dim xlApp As Excel.Application = p_Window.Application
        'Excel 2010 or earlier return a hwnd associated with the app.
        'Later versions return hwnds associated with the window itself.
        If XLApplication.VersionNaive(xlApp) < 15 Then Return XLApplication.Hwnd(xlApp)

        Return CType(p_Window.Hwnd, IntPtr)
    End Function

    Public Shared Function BackstageViewIsOpen(ByVal p_Window As Microsoft.Office.Interop.Excel.Window) As Boolean
        If p_Window Is Nothing Then Return False

        Return (CoreUI.WindowAPI.GetChildWindow(TopLevelHwnd(p_Window), "FullpageUIHost") <> IntPtr.Zero)
    End Function

    Public Shared Function DPIScaleFactor(p_Window As Microsoft.Office.Interop.Excel.Window) As Double
        Return CoreUI.WindowAPI.DPIScaleFactor(CType(p_Window.Hwnd, IntPtr))
    End Function
End Class
