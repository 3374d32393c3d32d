''' <summary>
''' Window-handle helpers used by ExcelUtil and ExcelMsgBox; the work is done by the CoreUI WindowAPI.
''' </summary>
Public Class WindowsUtil
    Public Shared Function GetWindowProcessID(ByVal p_Hwnd As IntPtr) As Integer
        Return WindowAPI.GetProcessID(p_Hwnd)
    End Function

    Public Shared Function GetForegroundWindow() As IntPtr
        Return WindowAPI.GetForegroundWindow()
    End Function

    Public Shared Function GetParent(ByVal p_Hwnd As IntPtr) As IntPtr
        Return WindowAPI.GetParent(p_Hwnd)
    End Function

    Public Shared Function SetForegroundWindow(ByVal p_Hwnd As IntPtr) As Boolean
        Return WindowAPI.SetForegroundWindow(p_Hwnd)
    End Function

    Public Shared Function IsEnabled(ByVal p_Hwnd As IntPtr) As Boolean
        Return WindowAPI.IsEnabled(p_Hwnd)
    End Function

    Public Shared Function IsVisible(ByVal p_Hwnd As IntPtr) As Boolean
        Return WindowAPI.IsVisible(p_Hwnd)
    End Function

    Public Shared Function GetCaption(ByVal p_Hwnd As IntPtr) As String
        Return WindowAPI.GetCaption(p_Hwnd)
    End Function

    ''' <summary>True when p_AncestorHwnd is a parent of p_Hwnd at any level (owners are not followed).</summary>
    Public Shared Function WindowHasAncestor(ByVal p_Hwnd As IntPtr, ByVal p_AncestorHwnd As IntPtr) As Boolean
        Return WindowAPI.HasAncestor(p_Hwnd, p_AncestorHwnd, False)
    End Function

    Public Shared Sub SetVisibility(ByVal p_Hwnd As IntPtr, ByVal p_Visible As Boolean, ByVal p_NoActivate As Boolean)
        WindowAPI.SetVisibility(p_Hwnd, p_Visible, p_NoActivate)
    End Sub
End Class
