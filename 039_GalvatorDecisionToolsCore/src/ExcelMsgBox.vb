' Shows a modal MsgBox for an Excel application and returns True for Yes or for a plain message.
' For Excel 2013 and later, it also starts a background thread that keeps bringing Excel's window
' to the front. It does this while a foreground window of the same process that is not Excel's
' window or its child has focus. The fields are shared between the calling thread and that
' monitor, and m_Finished, set once MsgBox returns, is the only thing that stops the monitor.
Imports System.Threading

Friend Class ExcelMsgBox
    Private m_XLHwnd As IntPtr
    Private m_ProcessID As Integer
    Private m_Finished As Boolean

    Public Function DisplayYesNoQuery(p_ExcelApplication As Microsoft.Office.Interop.Excel.Application, p_Message As String,
                                      p_WindowCaption As String) As Boolean
        Return DisplayGeneric(p_ExcelApplication, p_Message, p_WindowCaption, True)
    End Function

    Public Sub DisplayMessage(p_ExcelApplication As Microsoft.Office.Interop.Excel.Application, p_Message As String,
                              p_WindowCaption As String)
        DisplayGeneric(p_ExcelApplication, p_Message, p_WindowCaption, False)
    End Sub

    Private Function DisplayGeneric(p_ExcelApplication As Microsoft.Office.Interop.Excel.Application, p_Message As String,
                                    p_WindowCaption As String, p_IsQuery As Boolean) As Boolean

        If ExcelUtil.ApplicationVersion(p_ExcelApplication) >= ExcelUtil.ExcelMajorVersion.Excel2013 Then
            m_XLHwnd = ExcelUtil.ApplicationHwnd(p_ExcelApplication)
            m_ProcessID = WindowsUtil.GetWindowProcessID(m_XLHwnd)

            ' This is reset before the thread starts so that a reused instance does not exit at
            ' once on the True left by its previous call.
            m_Finished = False
            Dim thisthread As Thread = New Thread(AddressOf MonitorThread_Main)
            thisthread.Start()
        End If

        If p_IsQuery Then
            DisplayGeneric = MsgBox(p_Message, MsgBoxStyle.YesNo, p_WindowCaption) = MsgBoxResult.Yes
        Else
            MsgBox(p_Message, MsgBoxStyle.OkOnly, p_WindowCaption)
            DisplayGeneric = True
        End If
        m_Finished = True
    End Function

    Private Sub MonitorThread_Main()
        Do
            If m_Finished Then Exit Do
            Thread.Sleep(100)
            ' The flag is checked both before and after the sleep, so the loop ends within about
            ' 100 ms of the box closing.
            If m_Finished Then Exit Do
            SyncLock Me
                Dim aForegroundWindow As IntPtr = WindowsUtil.GetForegroundWindow
                If aForegroundWindow <> m_XLHwnd Then
                    Dim aWindowProcess As Integer = WindowsUtil.GetWindowProcessID(aForegroundWindow)
                    If aWindowProcess = m_ProcessID Then
                        Dim aParent As IntPtr = WindowsUtil.GetParent(aForegroundWindow)
                        If aParent <> m_XLHwnd Then
                            ' This last check just before SetForegroundWindow keeps the thread
                            ' from taking focus once the message box has already returned.
                            If m_Finished Then Exit Do
                            WindowsUtil.SetForegroundWindow(m_XLHwnd)
                        End If
                    End If
                End If
            End SyncLock
        Loop
    End Sub
End Class
