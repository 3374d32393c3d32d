' Builds and runs the update-available dialog. Display creates the dialog and a controller bound
' to it, and DisplayDialog composes the message from the global configuration and shows the dialog
' modelessly, centred on the parent window. After that the dialog's events drive everything.
' Postpone stores a 30-day suppression in the current user's registry, Get Info opens the
' what's-new page, and Download may ask for confirmation before opening the download progress
' dialog. Every button path and a user close end in Dialog_CloseAndDispose, and activation changes
' adjust the shared StartupForm.DialogCount.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Public Class CheckForUpdatesDialogController

#Region "Variables"

    Private WithEvents m_Dialog As CheckForUpdatesDialog
    Private ReadOnly m_Localizer As FormLocalizer

#End Region

#Region "Public Interface"

    ''' <summary>
    ''' This is the entry point: the constructor is Friend, so code outside the assembly can only
    ''' show the dialog through here. p_AllowPostpone goes to the dialog itself, not to the
    ''' controller.
    ''' </summary>
    Public Shared Sub Display(p_AllowPostpone As Boolean)

        Dim Dialog As New CheckForUpdatesDialog(p_AllowPostpone)
        Dim Controller As New CheckForUpdatesDialogController(Dialog)

        Controller.DisplayDialog()

    End Sub

#End Region

#Region "Construction"

    Friend Sub New(p_Dialog As CheckForUpdatesDialog)

        m_Dialog = p_Dialog
        ' The controller reuses the dialog's localizer for all of its message and misc text.
        m_Localizer = m_Dialog.Localizer

    End Sub

#End Region

#Region "Public Methods"

    Public Sub DisplayDialog()

        g_DebugLog.WriteText("CheckForUpdatesDialogController::DisplayDialog")

        Call UpdateDialog()

        Dim Position As New FormPosition(g_Configuration.ParentHwnd, m_Dialog, FormPosition.AnchorPoint.Center)
        ' Show returns at once, so from here on the controller runs only through m_Dialog's
        ' events.
        Call g_Context.DisplayModelessWindow(m_Dialog, , Position)

    End Sub

#End Region

#Region "Private Methods"

    Private Sub UpdateDialog()

        Dim RunningVersion As New ProductVersion(g_Configuration.CurrentVersion, g_Configuration.CurrentBuildNumber)
        Dim UpdateVersion As New ProductVersion(g_Configuration.UpdateVersion, g_Configuration.UpdateBuildNumber)

        Dim UpdateString As String
        ' The same major and minor means a patch. Running 5.2 with update 5.2 gives the
        ' VersionInfo text, which includes the build number. Running 5.2 with update 5.3 shows
        ' only the version string.
        If ((RunningVersion.Major = UpdateVersion.Major) And (RunningVersion.Minor = UpdateVersion.Minor)) Then
            ' This is a patch release
            UpdateString = m_Localizer.MiscText("VersionInfo", UpdateVersion.VersionString(), UpdateVersion.Build.ToString())
        Else
            ' This is a new release
            UpdateString = UpdateVersion.VersionString()
        End If

        Dim MainMessage As String = m_Localizer.MiscText("UpdateIsAvailable", UpdateString, g_Configuration.ReleaseDate.ToShortDateString())

        ' Maintenance text is appended only for SMA licenses, and a status other than the three
        ' listed adds nothing.
        If (g_Configuration.ProductLicenseType = ProductLicenseType.SMA) Then
            Select Case g_Configuration.MaintenanceStatus
                Case MaintenanceStatus.Sufficient
                    MainMessage &= m_Localizer.MiscText("MaintenanceStatus_Sufficient")
                Case MaintenanceStatus.Expired
                    MainMessage &= m_Localizer.MiscText("MaintenanceStatus_Expired")
                Case MaintenanceStatus.Unknown
                    MainMessage &= m_Localizer.MiscText("MaintenanceStatus_Unknown")
            End Select
        End If

        m_Dialog.ConfigureDialogState(DialogButtonState.DownloadAndPostpone, MainMessage)
        m_Dialog.Refresh()

    End Sub

#End Region

#Region "Event Handlers - Form"

    Private Sub Dialog_PostponeButtonClicked() Handles m_Dialog.PostponeButtonClicked

        g_DebugLog.WriteText("CheckForUpdatesDialogController::Dialog_PostponeButtonClicked")

        Dim CurrentDateValue As Double
        ' The stored value is today's OLE Automation day number plus 30, which is thirty days
        ' ahead, joined by | to the update version. If the conversion fails, nothing is written,
        ' but the dialog still closes.
        If DateUtil.TryConvertToOADate(DateTime.Now.ToShortDateString, CurrentDateValue) Then
            Dim PostponeString As String = (CurrentDateValue + 30.0).ToString & "|" & g_Configuration.UpdateVersion
            RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.CurrentUser), "SuppressProductUpdateMessages2", PostponeString)
        End If

        Call Dialog_CloseAndDispose()

    End Sub

    Private Sub Dialog_GetInfoButtonClicked() Handles m_Dialog.GetInfoButtonClicked

        g_DebugLog.WriteText("CheckForUpdatesDialogController::Dialog_GetInfoButtonClicked")

        Call Process.Start(WebUtil.GetHTTP(GalvatorHTTP.WhatsNew, g_Context.Language))

        Call Dialog_CloseAndDispose()

    End Sub

    Private Sub Dialog_DialogActivated(p_Active As Boolean) Handles m_Dialog.DialogActivated

        g_DebugLog.WriteText($"CheckForUpdatesDialogController::Dialog_DialogActivated: {p_Active}")

        If p_Active Then
            m_Dialog.Visible = True
        End If

        ' QuickInfoFormController adjusts the same counter, rising on each activation and falling
        ' on each deactivation.
        If p_Active Then
            StartupForm.DialogCount += 1
        Else
            StartupForm.DialogCount -= 1
        End If

    End Sub

    Private Sub Dialog_DownloadButtonClicked() Handles m_Dialog.DownloadButtonClicked

        g_DebugLog.WriteText("CheckForUpdatesDialogController::Dialog_DownloadButtonClicked")

        Dim StartDownload As Boolean = True
        ' The expired check applies whatever the license type. The dialog is hidden during the
        ' yes/no query, and a No skips the download but still closes the dialog.
        If (g_Configuration.MaintenanceStatus = MaintenanceStatus.Expired) Then
            ' We must ask before downloading an update if the user's maintenance is expired
            m_Dialog.Hide()
            StartDownload = g_Context.DisplayFormYesNoQuery(m_Dialog, m_Localizer.Message("MaintenanceExpiredDownload_Query"))
        End If

        If StartDownload Then
            Call DownloadProgressDialogController.Display(True)
        End If

        Call Dialog_CloseAndDispose()

    End Sub

    Private Sub Dialog_DialogClosedByUser() Handles m_Dialog.DialogClosedByUser

        g_DebugLog.WriteText("CheckForUpdatesDialogController::Dialog_DialogClosedByUser")

        Call Dialog_CloseAndDispose()

    End Sub

    Private Sub Dialog_CloseAndDispose()

        g_DebugLog.WriteText("CheckForUpdatesDialogController::Dialog_CloseAndDispose")

        ' Close on a form shown with Show normally disposes it already, so the IsDisposed test
        ' keeps Dispose from running twice.
        m_Dialog.Close()
        If Not m_Dialog.IsDisposed Then
            m_Dialog.Dispose()
        End If

    End Sub

#End Region

End Class
