' Drives the install dialog through the states None, WaitingForExcel, Complete and Failed, keeping
' the current state in m_InstallStatus and redrawing the dialog through UpdateDialog after each
' change. Display builds the dialog and this controller, which subscribes to the dialog's events,
' then shows it modeless over the parent window. Install asks any running Excel to quit and polls
' until its main window is gone. It then starts the downloaded installer elevated and closes the
' dialog if it started. Save moves the downloaded file to a path the user picks, and
' StartupForm.DialogCount tracks open dialogs through the activation event.
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading

Friend Class InstallDialogController

    Private WithEvents m_Dialog As InstallDialog
    Private m_InstallStatus As InstallStatus

    Private ReadOnly m_Localizer As CoreUI.FormLocalizer

    ''' <summary>
    ''' Creates the dialog and its controller; afterwards the controller is reached only through the
    ''' dialog's events. The global timer is stopped once the dialog has been displayed.
    ''' </summary>
    Public Shared Sub Display()
        Dim l_Dialog As New InstallDialog
        Dim l_Controller As New InstallDialogController(l_Dialog)

        l_Controller.DisplayDialog()
        Globals.g_Timer.Stop()
    End Sub

    Private Sub New(p_Dialog As InstallDialog)
        m_Dialog = p_Dialog
        m_Localizer = m_Dialog.Localizer
        m_InstallStatus = InstallStatus.None
    End Sub

#Region "Methods"

    Public Sub DisplayDialog()
        Globals.g_DebugLog.WriteText("InstallDialogController::DisplayDialog")
        UpdateDialog()
        Globals.g_Context.DisplayModelessWindow(m_Dialog, Nothing, New CoreUI.FormPosition(Globals.g_Configuration.ParentHwnd, m_Dialog, CoreUI.FormPosition.AnchorPoint.Center))
    End Sub

    Private Sub UpdateDialog()
        Dim l_InstallerStatusText As String
        ' Each state maps to a localized label message, and Failed falls to Case Else and gets an
        ' empty string. WaitingForExcel also redisplays the dialog anchored at the parent's upper
        ' right instead of centered.
        Select Case m_InstallStatus
            Case InstallStatus.None
                l_InstallerStatusText = m_Localizer.ControlText("DXLabelMessage", "None")
            Case InstallStatus.WaitingForExcel
                l_InstallerStatusText = m_Localizer.ControlText("DXLabelMessage", "WaitingForExcel")
                Globals.g_Context.DisplayModelessWindow(m_Dialog, Nothing, New CoreUI.FormPosition(Globals.g_Configuration.ParentHwnd, m_Dialog, CoreUI.FormPosition.AnchorPoint.UpperRight))
            Case InstallStatus.Complete
                l_InstallerStatusText = m_Localizer.ControlText("DXLabelMessage", "Complete")
            Case Else ' InstallStatus.Failed
                l_InstallerStatusText = ""
        End Select

        m_Dialog.ConfigureDialogState(l_InstallerStatusText, m_InstallStatus)
    End Sub

    Public Shared Function IsExcelRunning() As Boolean
        ' Excel's main window has the class name XLMAIN, so a nonzero handle from FindWindow means
        ' at least one Excel main window exists.
        If CoreUI.WindowAPI.FindWindow("XLMAIN", Nothing) <> 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Private Function PromptUserForLocation(ByRef p_DownloadLocation As String) As DialogResult

        Dim l_SaveFileDialog As New SaveFileDialog()
        l_SaveFileDialog.Title = "Save Installer"
        l_SaveFileDialog.InitialDirectory = Core.KnownFolders.GetPath(Core.KnownFolder.Downloads)
        l_SaveFileDialog.FileName = Globals.g_DownloadFileName
        l_SaveFileDialog.Filter = "Executable Files (*.exe)|*.exe"
        l_SaveFileDialog.FilterIndex = 1
        l_SaveFileDialog.RestoreDirectory = True

        Dim l_Result As DialogResult

        l_Result = l_SaveFileDialog.ShowDialog()

        ' The chosen path is copied back even on Cancel; the caller acts on it only when the
        ' result is OK.
        p_DownloadLocation = l_SaveFileDialog.FileName

        l_SaveFileDialog = Nothing

        Return l_Result

    End Function

    Private Sub CopyFile(ByVal p_DownloadLocation As String)
        Dim l_TargetLocation As String
        l_TargetLocation = p_DownloadLocation

        Dim l_FileInfo As System.IO.FileInfo
        l_FileInfo = New FileInfo(l_TargetLocation)
        ' FileInfo.Delete does nothing when the target does not exist. It clears an existing file
        ' so that MoveTo, which fails on an existing destination, can succeed. The temp download
        ' is moved rather than copied, so it leaves the temp path.
        l_FileInfo.Delete()

        l_FileInfo = New FileInfo(Globals.g_TempDownloadFullPath)
        l_FileInfo.MoveTo(l_TargetLocation)

    End Sub

    Private Sub Dialog_InstallClicked() Handles m_Dialog.InstallClicked
        Globals.g_DebugLog.WriteText("InstallDialogController::Dialog_InstallClicked")

        m_InstallStatus = InstallStatus.WaitingForExcel
        ' The waiting status is shown before Excel is asked to quit, because the wait below can
        ' take a while.
        UpdateDialog()

        ShutDownExcelIfNecessary()
        ' The wait loop pumps messages, so the user may have closed and disposed the dialog
        ' meanwhile; nothing more runs in that case.
        If m_Dialog.IsDisposed Then
            Return
        End If
        ' The dialog stays open only when the installer did not start. A Failed state set while
        ' waiting for Excel (no Excel to ask, for example) does not keep it open.
        If ExecuteInstaller() Then
            Dialog_CloseAndDispose()
        End If

    End Sub

    Private Function ExecuteInstaller() As Boolean

        Dim l_EXEParameters As String = String.Empty

        If Not Globals.g_Configuration.UpdateUsesFullUI Then
            l_EXEParameters = ""
        End If

        ' ExecuteProcess returns 0 when starting failed, for example when the elevation prompt was
        ' declined or the file is missing; a started process yields its nonzero ID.
        If ExecuteProcess(Globals.g_TempDownloadFullPath, l_EXEParameters) = 0 Then
            m_InstallStatus = InstallStatus.Failed
            UpdateDialog()
            Return False
        End If

        Return True
    End Function

    Private Function ExecuteProcess(ByVal filePath As String, Optional ByVal EXEParameters As String = "") As Long

        Try

            Dim l_StartInfo As New ProcessStartInfo, l_UnusedProcess As New Process
            With l_StartInfo
                .UseShellExecute = True
                .FileName = filePath
                .WindowStyle = ProcessWindowStyle.Normal
                .Arguments = EXEParameters
                ' With UseShellExecute the runas verb requests elevation, so Windows shows its
                ' consent prompt; declining it throws and lands in the Catch.
                .Verb = "runas"
            End With
            l_UnusedProcess.Dispose()
            ' Using disposes only the Process object that holds the handle; the installer itself
            ' keeps running.
            Using l_Process As Process = Process.Start(l_StartInfo)
                Return l_Process.Id
            End Using
        Catch ex As Exception
            Return (0L)
        End Try
    End Function
    Private Function PathGetFolder(ByVal psPath As String) As String

        On Error Resume Next
        Dim lInx As Integer

        ' InStrRev gives the 1-based position of the last backslash. For C:\Tools\setup.exe that
        ' is 9, so Left keeps 8 characters, C:\Tools. With no backslash the length is -1, Left
        ' raises an error, On Error Resume Next skips it, and the result stays Nothing.
        lInx = InStrRev(psPath, "\")
        PathGetFolder = Left(psPath, lInx - 1)

    End Function

    Private Sub ShutDownExcelIfNecessary()
        Globals.g_DebugLog.WriteText("InstallDialogController::ShutDownExcelIfNecessary")

        Try
            ' GetActiveObject throws when no Excel instance is registered as running, which sends
            ' control to the Catch and marks the install Failed.
            Dim l_ExcelApp As Microsoft.Office.Interop.Excel.Application = Marshal.GetActiveObject("Excel.Application")

            If Not (l_ExcelApp Is Nothing) Then

                Globals.g_DebugLog.WriteText("InstallDialogController::ShutDownExcelIfNecessary:Excel is running, sending Quit command")

                CoreUI.WindowAPI.SetForegroundWindow(l_ExcelApp.Hwnd)
                ' Quit only requests shutdown, and Excel may still prompt about unsaved workbooks.
                ' That is why its window is brought forward first and why the loop below polls.
                l_ExcelApp.Quit()

            End If

            If (l_ExcelApp IsNot Nothing) Then
                ' The COM reference is released before waiting, so this process no longer holds a
                ' reference to Excel while it shuts down.
                System.Runtime.InteropServices.Marshal.ReleaseComObject(l_ExcelApp)

                l_ExcelApp = Nothing
            End If

            ' Polls every 500 ms until no XLMAIN window remains, and DoEvents keeps the dialog
            ' responsive meanwhile. The loop also ends if the user closed the dialog; otherwise it
            ' waits with no time limit.
            Do While True

                If Not IsExcelRunning() Then

                    Globals.g_DebugLog.WriteText("InstallDialogController::ShutDownExcelIfNecessary:Excel is no longer running")

                    Exit Do
                End If

                Thread.Sleep(500)

                Application.DoEvents()

                If m_Dialog.IsDisposed Then
                    Exit Do
                End If
            Loop


        Catch ex As Exception

            m_InstallStatus = InstallStatus.Failed
            UpdateDialog()

            Globals.g_DebugLog.WriteText(String.Format("InstallDialogController::ShutDownExcelIfNecessary:An error occurred - {0}", ex.Message))

        End Try

    End Sub

    Private Sub Dialog_SaveClicked() Handles m_Dialog.SaveClicked

        Globals.g_DebugLog.WriteText("InstallDialogController::Dialog_SaveClicked")

        Dim l_DownloadLocation As String

        l_DownloadLocation = Core.KnownFolders.GetPath(Core.KnownFolder.Downloads)

        ' On OK the file is moved and the state becomes Complete, which leaves only Cancel. On
        ' cancel the None state restores the Install and Save buttons.
        If PromptUserForLocation(l_DownloadLocation) = DialogResult.OK Then
            CopyFile(l_DownloadLocation)
            m_InstallStatus = InstallStatus.Complete
            UpdateDialog()
        Else
            m_InstallStatus = InstallStatus.None
            UpdateDialog()
        End If

    End Sub
#Region "Event Handlers - Dialog"

    Private Sub Dialog_DialogActivated(p_Active As Boolean) Handles m_Dialog.DialogActivated
        ' Load reports True and FormClosing reports False, so each shown dialog adds one to the
        ' count while it is open.
        If p_Active Then
            StartupForm.DialogCount += 1
        Else
            StartupForm.DialogCount -= 1
        End If

    End Sub

    Private Sub Dialog_DialogClosedByUser() Handles m_Dialog.DialogClosedByUser
        Globals.g_DebugLog.WriteText("InstallDialogController::Dialog_DialogClosedByUser")
        Dialog_CloseAndDispose()
    End Sub

    Private Sub Dialog_CloseAndDispose()
        Globals.g_DebugLog.WriteText("InstallDialogController::Dialog_CloseAndDispose")
        m_Dialog.Close()

        ' Close on a modeless form normally disposes it already, and this check avoids a second
        ' Dispose.
        If Not m_Dialog.IsDisposed Then
            m_Dialog.Dispose()
        End If
    End Sub

#End Region

#End Region

End Class
