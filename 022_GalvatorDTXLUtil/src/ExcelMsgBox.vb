' Shows a DevExpress message box owned by the main Excel window, and on Excel 2013 or later starts
' a background thread that keeps pulling that window back to the foreground while the box is open.
' Show stores the window handle and process ID in fields for the thread, and sets m_Finished when
' the box closes, which ends the thread's loop. Excel's cursor is reset to default for the dialog
' and then restored.
Imports Microsoft.Office.Interop
Imports Galvator.DT.CoreUI
Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Friend Class ExcelMsgBox

    Dim m_XLHwnd As IntPtr
    Dim m_ProcessID As Integer
    Dim m_Finished As Boolean

    '! WHY THIS IS NEEDED
    '!
    '! Excel 2013+ often blows away the main Excel window when a modal message box is open.
    '!

    Public Function Show(ByVal p_ExcelApplication As Excel.Application, ByVal p_Message As String, ByVal p_WindowCaption As String, ByVal p_Buttons As MessageBoxButtons) As DialogResult

        'Excel 2013+: keep the main Excel window in the foreground while the message box is open.

        If XLApplication.VersionNaive(p_ExcelApplication) >= XLMajorVersion.Excel2013 Then

            m_XLHwnd = XLApplication.Hwnd(p_ExcelApplication)
            m_ProcessID = WindowAPI.GetProcessID(m_XLHwnd)

            Dim thrd As New Thread(AddressOf MonitorThread_Main)
            thrd.Start()

        End If

        Try
        Dim oldCursor As Excel.XlMousePointer = p_ExcelApplication.Cursor
        p_ExcelApplication.Cursor = Excel.XlMousePointer.xlDefault

        Show = XtraMessageBox.Show(New HwndWrapper(XLApplication.Hwnd(p_ExcelApplication)), p_Message, p_WindowCaption, p_Buttons)

        p_ExcelApplication.Cursor = oldCursor

        Finally
        ' This is set in Finally so the monitor loop stops even if showing the box throws.
        m_Finished = True
        End Try

    End Function

    Private Sub MonitorThread_Main()

        Do While Not m_Finished
            Thread.Sleep(100)

            ' The flag is checked again after the sleep so a dialog that has just closed does not
            ' cause one more refocus.
            If m_Finished Then Exit Do

            SyncLock Me
                Dim AppBefore As IntPtr = WindowAPI.GetForegroundWindow
                If AppBefore <> m_XLHwnd Then
                    If WindowAPI.GetProcessID(AppBefore) = m_ProcessID Then
                        ' Windows of Excel's own process whose parent is the main window are left
                        ' in front; other windows of that process make the main window take the
                        ' foreground again.
                        If CType(WindowAPI.GetParent(AppBefore), IntPtr) = m_XLHwnd Then
                        Else
                            If m_Finished Then Exit Do
                            WindowAPI.SetForegroundWindow(m_XLHwnd, False)
                        End If
                    End If
                End If
            End SyncLock
        Loop

    End Sub


End Class
