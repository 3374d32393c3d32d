' Runs a modal server-management dialog for a network license server by reacting to the dialog's
' events and turning each user action into calls on the shared g_NetworkServer object, which holds
' the current ViewMode, the service state, the pending request and the license collections. Most
' operations branch on g_NetworkServer.ViewMode between a Cryptlex path and a Flexera path, then
' end in RefreshServerInformation, which shows a busy status, reloads server data and redraws the
' dialog. Activation, deactivation, renewal and resumed requests all go through
' DoActivationOperation, which runs the activation wizard and then handles refreshing, an optional
' service start, pending offline requests and client INI creation. Each event handler wraps its
' action so that an exception is shown as an error on the dialog.
Imports System.IO
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Friend Class ServerManagerDialogController

    Private Const LICENSE_EXPIRATION_WARNING_THRESHOLD As Long = 90

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses in the event handler region bind to it; the
    ''' handlers become active once the constructor assigns the dialog.
    ''' </summary>
    Private WithEvents m_Dialog As ServerManagerDialog
    ''' <summary>
    ''' Taken from the dialog in the constructor; every status text, query and message below is
    ''' looked up through it.
    ''' </summary>
    Private m_Localizer As Galvator.DT.CoreUI.FormLocalizer

#Region "Construction"
    ''' <summary>
    ''' Entry point: creates the dialog, attaches a controller and shows it modally; the Using block
    ''' disposes the dialog once the modal call returns.
    ''' </summary>
    Public Shared Sub Display()
        g_DebugLog.WriteText("ServerManagerDialog::Display", False)
        Using _dlg As New ServerManagerDialog
            Dim _ctlr As New ServerManagerDialogController(_dlg)
            _ctlr.DisplayDialog()
        End Using
    End Sub
    ''' <summary>
    ''' The dialog must not be Nothing, because its Localizer is read right away; assigning the
    ''' WithEvents field is what hooks up the event handlers.
    ''' </summary>
    Public Sub New(p_Dialog As ServerManagerDialog)
        m_Dialog = p_Dialog
        m_Localizer = m_Dialog.Localizer
    End Sub
    ''' <summary>
    ''' The dialog is updated before it is shown, so that it opens with its data already filled in;
    ''' DisplayModalDialog blocks until the user closes it.
    ''' </summary>
    Private Sub DisplayDialog()
        m_Dialog.UpdateDialog(True)
        g_Context.DisplayModalDialog(m_Dialog)
    End Sub
#End Region

    ''' <summary>
    ''' Common last step of most actions. Each mode uses only some of the flags: the Cryptlex
    ''' refresh receives only p_RestartService, and the Flexera refresh receives only p_FullLMReread
    ''' and p_UpdateLicenseCollections. If ViewMode matches neither case, nothing is refreshed and
    ''' the dialog is only redrawn. p_UpdateLicenseCollections is also passed to UpdateDialog.
    ''' </summary>
    Private Sub RefreshServerInformation(p_FullLMReread As Boolean, p_UpdateLicenseCollections As Boolean, p_RestartService As Boolean)
        m_Dialog.UpdateDialogForLongProcess(m_Localizer.OtherText("StatusText_RefreshingServerInfo"))
        Select Case g_NetworkServer.ViewMode
            Case ServerViewMode.Cryptlex
                g_NetworkServer.Refresh_Cryptlex(p_RestartService)
            Case ServerViewMode.Flexera
                g_NetworkServer.Refresh_Flexera(p_FullLMReread, p_UpdateLicenseCollections)
        End Select
        m_Dialog.UpdateDialog(p_UpdateLicenseCollections, False)
    End Sub
    Private Sub StartService()

        ' The service name is computed here only for the log line.
        Dim _ServiceName As String = If(g_NetworkServer.ViewMode = ServerViewMode.Flexera,
                                        "DTS License Service",
                                        "Galvator License Service")
        g_DebugLog.WriteText("StartService: " & _ServiceName)
        ' If the service is already running, the method returns with no status text and no
        ' refresh.
        If g_NetworkServer.ServiceIsRunning Then Return
        m_Dialog.UpdateDialogForLongProcess(m_Localizer.OtherText("StatusText_StartingService"))
        ' A failure to start is shown on the dialog, and the refresh below still runs, so the
        ' dialog shows the service's actual state.
        Try
            g_NetworkServer.StartService()
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try
        ' Only in Cryptlex mode does the refresh get the restart flag; the Flexera refresh does
        ' not take that flag at all.
        Dim _RestartService As Boolean = (g_NetworkServer.ViewMode = ServerViewMode.Cryptlex)
        RefreshServerInformation(p_FullLMReread:=False, p_UpdateLicenseCollections:=True, p_RestartService:=_RestartService)

    End Sub
    ''' <summary>
    ''' p_AskConfirmation is False when the stop is part of a restart, so that the user is not asked
    ''' in the middle of applying options.
    ''' </summary>
    Private Sub StopService(p_AskConfirmation As Boolean)

        Dim _ServiceName As String = If(g_NetworkServer.ViewMode = ServerViewMode.Flexera,
                                        "DTS License Service",
                                        "Galvator License Service")
        g_DebugLog.WriteText("StopService: " & _ServiceName)
        ' If the service is not running or the user declines, the method returns and no refresh
        ' happens.
        If Not g_NetworkServer.ServiceIsRunning Then Return
        If p_AskConfirmation Then
            If Not g_Context.DisplayFormYesNoQuery(m_Dialog, m_Localizer.Message("ConfirmStoppingService")) Then Return
        End If
        m_Dialog.UpdateDialogForLongProcess(m_Localizer.OtherText("StatusText_StoppingService"))
        Try
            g_NetworkServer.StopService()
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try
        ' Stopping does not change the licenses, so the collections are not reloaded.
        RefreshServerInformation(p_FullLMReread:=False, p_UpdateLicenseCollections:=False, p_RestartService:=False)
    End Sub

    ''' <summary>
    ''' If the options dialog returns False, nothing changes. Otherwise the license files are
    ''' rewritten for the current mode, and the service is either restarted or the data is re-read
    ''' in full.
    ''' </summary>
    Private Sub DisplayServerOptionsDialog()

        If Not ServerOptionsDialog.DisplayDialog(m_Dialog) Then Return
        g_NetworkServer.UpdateLicenseFiles(g_NetworkServer.ViewMode)
        If g_NetworkServer.ServiceRequiresRestart Then
            ' The stop must come first, because StartService returns at once while the service is
            ' still running. The refresh inside StartService then reloads the collections.
            StopService(p_AskConfirmation:=False)
            StartService()
        Else
            Dim _RestartService As Boolean = (g_NetworkServer.ViewMode = ServerViewMode.Cryptlex)
            RefreshServerInformation(p_FullLMReread:=True, p_UpdateLicenseCollections:=False, p_RestartService:=_RestartService)
        End If

    End Sub

#Region "License Management"
    Private Sub ActivateLicense()

        g_DebugLog.WriteFramedText("ActivateLicense",
                                   p_AddBlankLineBeforeBox:=True,
                                   p_AddBlankLineAfterBox:=True,
                                   p_IncludeTimeStamp:=False)
        ' A new activation carries no license and no other data yet.
        Dim _req As New ActivationRequest(ActivationRequestType.LicenseActivation, Nothing, Nothing)
        DoActivationOperation(_req)

    End Sub
    ''' <summary>
    ''' Deactivation is refused while licenses are borrowed. In Cryptlex mode the count comes from
    ''' the server's offline floating clients, and in Flexera mode from the license's activated
    ''' users. For example, a count of 2 throws with "2" in the message, and the wizard never opens.
    ''' If ViewMode matches neither case, the count stays 0 and the method goes on.
    ''' </summary>
    Private Sub DeactivateLicense(p_License As License)

        g_DebugLog.WriteFramedText("DeactivateLicense",
                                   p_AddBlankLineBeforeBox:=True,
                                   p_AddBlankLineAfterBox:=True,
                                   p_IncludeTimeStamp:=False)
        Dim _NumberOfBorrowedLicenses As Integer

        Select Case g_NetworkServer.ViewMode
            Case ServerViewMode.Cryptlex
                Dim _stats = CryptlexLicenseUtilities.GetServerStats(g_NetworkServer.ServerName,
                                                                      g_NetworkServer.CryptlexPortNumber,
                                                                      g_NetworkServer.CryptlexApiKey)
                ' CInt throws OverflowException if the server reports a count outside the Integer
                ' range.
                _NumberOfBorrowedLicenses = CInt(_stats.totalOfflineFloatingClients)
            Case ServerViewMode.Flexera
                _NumberOfBorrowedLicenses = p_License.ServerNumActivatedUsers
        End Select

        ' The exception is not caught here; Dialog_DeactivateLicense shows its message.
        If _NumberOfBorrowedLicenses > 0 Then
            Throw New Exception(m_Localizer.Message("NoDeactivationForBorrowedLicenses", CStr(_NumberOfBorrowedLicenses)))
        End If

        If g_Context.DisplayFormYesNoQuery(m_Dialog, m_Localizer.Message("ConfirmLicenseDeactivation")) Then
            ' The ActivationID is copied onto the request so that the wizard knows which
            ' activation to remove.
            Dim _req As New ActivationRequest(ActivationRequestType.LicenseDeactivation, p_License, Nothing) With {
                            .ActivationID = p_License.ActivationID}
            DoActivationOperation(_req)
        End If

    End Sub
    Private Sub RenewLicense(p_License As License)

        g_DebugLog.WriteFramedText("Renew License",
                                   p_AddBlankLineBeforeBox:=True,
                                   p_AddBlankLineAfterBox:=True,
                                   p_IncludeTimeStamp:=False)
        Dim _req As New ActivationRequest(ActivationRequestType.LicenseRenewal, p_License, Nothing)
        DoActivationOperation(_req)

    End Sub
    ''' <summary>
    ''' Reuses the stored request object, so it goes through the same wizard path as the original.
    ''' With no pending request it throws InvalidOperationException, and the event handler shows
    ''' that as an error.
    ''' </summary>
    Private Sub ResumePendingActivationRequest()

        If g_NetworkServer.PendingRequest Is Nothing Then
            Throw New InvalidOperationException
        End If
        g_DebugLog.WriteFramedText("ResumePendingActivationRequest",
                                   p_AddBlankLineBeforeBox:=True,
                                   p_AddBlankLineAfterBox:=True,
                                   p_IncludeTimeStamp:=False)
        DoActivationOperation(g_NetworkServer.PendingRequest)

    End Sub
    ''' <summary>
    ''' After the stored request is cleared, the dialog is refreshed and redrawn from the cleared
    ''' state, with the collections reloaded.
    ''' </summary>
    Private Sub ResetPendingActivationRequest()

        g_DebugLog.WriteFramedText("ResetPendingActivationRequest",
                                   p_AddBlankLineBeforeBox:=True,
                                   p_AddBlankLineAfterBox:=True,
                                   p_IncludeTimeStamp:=False)
        g_NetworkServer.ClearPendingRequest()
        RefreshServerInformation(p_FullLMReread:=False, p_UpdateLicenseCollections:=True, p_RestartService:=False)

    End Sub
    ''' <summary>
    ''' Dispatches on the current mode; any other ViewMode value does nothing.
    ''' </summary>
    Private Sub DoActivationOperation(p_Request As ActivationRequest)

        Select Case g_NetworkServer.ViewMode
            Case ServerViewMode.Cryptlex
                DoActivationOperation_Cryptlex(p_Request)
            Case ServerViewMode.Flexera
                DoActivationOperation_Flexera(p_Request)
        End Select
    End Sub
    ''' <summary>
    ''' Flexera path. Only LicenseChanged and LicenseChangePending cause any follow-up; every other
    ''' wizard result leaves the state as it is.
    ''' </summary>
    Private Sub DoActivationOperation_Flexera(p_Request As ActivationRequest)

        Dim _Result As ActivationWizardReturnCode = ActWizardController.Display(p_Request)
        Select Case _Result
            Case ActivationWizardReturnCode.LicenseChanged
                If p_Request.RequestType = ActivationRequestType.LicenseActivation Or
                                    p_Request.RequestType = ActivationRequestType.LicenseRenewal Then
                    ' Replaced subscription licenses are deleted before the refresh, so the
                    ' reloaded collections no longer contain them. The candidates are taken from
                    ' the collections as they were before the wizard changed anything.
                    DeleteLicensesReplacedBySubscriptionRenewal(p_Request.ActivationID)
                End If
                ' A running service gets a full re-read so that it picks up the changed license. A
                ' stopped service is only re-read lightly after the optional start.
                If g_NetworkServer.ServiceIsRunning Then
                    RefreshServerInformation(p_FullLMReread:=True, p_UpdateLicenseCollections:=True, p_RestartService:=False)
                Else
                    If p_Request.IsActivationOrRenewal Then
                        If g_Context.DisplayFormYesNoQuery(m_Dialog, m_Localizer.Message("TurnOnServiceAfterActivation")) Then

                            ' No status text is shown here. If the start fails, the exception
                            ' skips the refresh below and reaches the event handler's error
                            ' display.
                            g_NetworkServer.StartService()
                        End If
                    End If
                    RefreshServerInformation(p_FullLMReread:=False, p_UpdateLicenseCollections:=True, p_RestartService:=False)
                End If

                If p_Request.IsActivationOrRenewal Then
                    ' The lookup must come after the refresh, so that UsableLicenses contains the
                    ' newly activated license.
                    Dim _LicenseIndex As Integer = FindLicenseIndexThatMatchesActivationRequest(p_Request)
                    ' If no usable license matches both ActivationID and user count, the user is
                    ' told and the INI offer is skipped.
                    If _LicenseIndex < 0 Then
                        g_Context.DisplayFormError(m_Dialog, m_Localizer.Message("ActivatedLicenseNotUsable"))
                        Return
                    End If
                    ' The client INI file is offered only for a first activation, not for a
                    ' renewal. Any exception from creating the file is discarded here, so no error
                    ' is shown for it.
                    If p_Request.RequestType = ActivationRequestType.LicenseActivation Then
                        If g_Context.DisplayFormYesNoQuery(m_Dialog, m_Localizer.Message("MakeClientINIAfterActivation")) Then
                            Try
                                CreateClientINIFile(g_NetworkServer.UsableLicenses(_LicenseIndex))
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If

            Case ActivationWizardReturnCode.LicenseChangePending
                'offline activation request - note we treat the license upload activation case already above [LicenseChanged]
                g_NetworkServer.SetPendingRequest(p_Request)
                ' The request is stored so that ResumePendingActivationRequest can continue it
                ' later. A full re-read is done only if the service is running.
                RefreshServerInformation(p_FullLMReread:=g_NetworkServer.ServiceIsRunning, p_UpdateLicenseCollections:=True, p_RestartService:=False)
        End Select
    End Sub
    ''' <summary>
    ''' Cryptlex path. Unlike the Flexera path, it deletes no replaced subscriptions, never asks for
    ''' a full re-read, and offers the INI file for the single g_NetworkServer.CryptlexLicense
    ''' instead of looking up a matching license.
    ''' </summary>
    Private Sub DoActivationOperation_Cryptlex(p_Request As ActivationRequest)

        Dim _Result As ActivationWizardReturnCode = ActWizardController.Display(p_Request)

        ' Handle the case where the license deactivation request has been canceled.
        ' In that case, the server information needs to be refreshed
        If _Result = ActivationWizardReturnCode.Cancel AndAlso
           p_Request.RequestType = ActivationRequestType.LicenseDeactivation Then
            RefreshServerInformation(p_FullLMReread:=False, p_UpdateLicenseCollections:=True, p_RestartService:=False)
            Exit Sub
        End If

        Select Case _Result
            Case ActivationWizardReturnCode.LicenseChanged
                ' A completed change replaces any stored offline request, so the request is
                ' cleared before the refresh redraws the dialog.
                g_NetworkServer.ClearPendingRequest()
                If g_NetworkServer.ServiceIsRunning Then
                    RefreshServerInformation(p_FullLMReread:=False, p_UpdateLicenseCollections:=True, p_RestartService:=False)
                Else
                    If p_Request.IsActivationOrRenewal Then
                        If g_Context.DisplayFormYesNoQuery(m_Dialog, m_Localizer.Message("TurnOnServiceAfterActivation")) Then
                            g_NetworkServer.StartService()
                        End If
                    End If
                    RefreshServerInformation(p_FullLMReread:=False, p_UpdateLicenseCollections:=True, p_RestartService:=False)
                End If

                If p_Request.IsActivationOrRenewal Then
                    If p_Request.RequestType = ActivationRequestType.LicenseActivation Then
                        If g_Context.DisplayFormYesNoQuery(m_Dialog, m_Localizer.Message("MakeClientINIAfterActivation")) Then
                            Try
                                CreateClientINIFile(g_NetworkServer.CryptlexLicense)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                End If

            Case ActivationWizardReturnCode.LicenseChangePending
                'offline activation request - note we treat the license upload activation case already above [LicenseChanged]
                g_NetworkServer.SetPendingRequest(p_Request)
                RefreshServerInformation(p_FullLMReread:=False, p_UpdateLicenseCollections:=True, p_RestartService:=False)
        End Select

    End Sub
    ''' <summary>
    ''' Each deletion has its own Try block, so a failure on one license does not stop the others
    ''' from being tried. Only successful deletions are logged.
    ''' </summary>
    Private Sub DeleteLicensesReplacedBySubscriptionRenewal(p_NewActivationID As String)

        For Each _License As License In GetLicensesToRemoveOnSuccessfulSubscriptionRenewal(p_NewActivationID)
            Try
                ActAppUtil.Delete(_License.FulfillmentID)
                g_DebugLog.WriteText("Deleted license: " & _License.ActivationID, False)
            Catch ex As Exception
            End Try
        Next

    End Sub
    ''' <summary>
    ''' Candidates are gathered from both the usable and the unusable collections, so an expired or
    ''' broken old subscription is removed as well.
    ''' </summary>
    Private Function GetLicensesToRemoveOnSuccessfulSubscriptionRenewal(p_ActivationID As String) As IEnumerable(Of License)

        Dim _Result As New List(Of License)

        For Each _UsableLicense As License In g_NetworkServer.UsableLicenses
            If LicenseShouldBeRemovedBySuccessfulSubscriptionRenewal(p_ActivationID, _UsableLicense) Then
                _Result.Add(_UsableLicense)
            End If
        Next
        For Each _UnusableLicense As License In g_NetworkServer.UnusableLicenses
            If LicenseShouldBeRemovedBySuccessfulSubscriptionRenewal(p_ActivationID, _UnusableLicense) Then
                _Result.Add(_UnusableLicense)
            End If
        Next
        Return _Result

    End Function
    ''' <summary>
    ''' A license qualifies only if every check passes: it is not the renewal itself, it is a
    ''' subscription, its source is ElmComponents, and the entitlement ID derived from its
    ''' activation ID equals the one derived from the renewal's ID. An older subscription with a
    ''' different activation ID but the same entitlement returns True.
    ''' </summary>
    Private Function LicenseShouldBeRemovedBySuccessfulSubscriptionRenewal(p_RenwalActivationID As String, p_LicenseToCheck As License) As Boolean

        ' StrComp with CompareMethod.Text compares without regard to case, so the renewal's own
        ' license is kept even if the two IDs differ only in letter case.
        If StrComp(p_RenwalActivationID, p_LicenseToCheck.ActivationID, CompareMethod.Text) = 0 Then Return False

        If p_LicenseToCheck.LicenseType <> ProductLicenseType.Subscription Then Return False
        If p_LicenseToCheck.LicenseSource <> LicenseSource.ElmComponents Then Return False

        If LicenseUtilities.EntitlementIDFromActivationID(p_LicenseToCheck.ActivationID) <>
            LicenseUtilities.EntitlementIDFromActivationID(p_RenwalActivationID) Then Return False

        Return True
    End Function
    ''' <summary>
    ''' Returns the index of the first usable license whose ActivationID and ServerNumUsers both
    ''' equal the request's values, or -1 if the collection is empty or nothing matches. A request
    ''' for 10 users does not match a license with the same ID but 5 users.
    ''' </summary>
    Private Function FindLicenseIndexThatMatchesActivationRequest(p_Request As ActivationRequest) As Integer

        For _i = 0 To g_NetworkServer.UsableLicenses.Count - 1
            With g_NetworkServer.UsableLicenses(_i)
                If p_Request.ActivationID = .ActivationID And
                    p_Request.NumberOfUsers = .ServerNumUsers Then Return _i
            End With
        Next
        Return -1

    End Function
    ''' <summary>
    ''' The refresh is inside the Try block, so a failure while refreshing is also reported as a
    ''' failed repair. In every case the original exception message is replaced by the localized
    ''' RepairFailed text, and the cursor is reset on both paths.
    ''' </summary>
    Public Sub RepairLicense(p_License As License)

        g_DebugLog.WriteFramedText("RepairLicense",
                                   p_AddBlankLineBeforeBox:=True,
                                   p_AddBlankLineAfterBox:=True,
                                   p_IncludeTimeStamp:=False)
        Try
            m_Dialog.Cursor = Cursors.WaitCursor
            ActAppUtil.Repair(p_License.FulfillmentID)
            m_Dialog.Cursor = Cursors.Default
            g_Context.DisplayFormMessage(m_Dialog, m_Localizer.Message("RepairSuccessful"))
            RefreshServerInformation(p_FullLMReread:=True, p_UpdateLicenseCollections:=True, p_RestartService:=False)
        Catch ex As Exception
            m_Dialog.Cursor = Cursors.Default
            Throw New PalDisplayableException(m_Localizer.Message("RepairFailed"))
        End Try

    End Sub

#End Region

#Region "ClientINIFile"
    Public Sub CreateClientINIFile(p_License As License)

        g_DebugLog.WriteFramedText("CreateClientINIFile",
                                   p_AddBlankLineBeforeBox:=True,
                                   p_AddBlankLineAfterBox:=True,
                                   p_IncludeTimeStamp:=False)
        'Decide name of configuration file:  Client.ini or Galvator_NetworkClient.ini
        '  Product license is V5 and not the excluded product --> Client.ini
        '  Others --> Galvator_NetworkClient.ini
        Dim _DefaultName As String = If((p_License.LicenseVersion.MajorVersion = 5) And (p_License.LicenseProduct <> Product.KioskClient),
                                        "Client.ini",
                                        "Galvator_NetworkClient.ini")
        ' The proposed name is placed in the last folder the user saved to.
        _DefaultName = g_Context.DefaultFileDirectory & "\" & _DefaultName
        Using _dlg As New SaveFileDialog
            _dlg.Title = m_Localizer.MiscText("SaveClientINIFile")
            _dlg.AddExtension = True
            _dlg.Filter = "INI File|*.ini"
            _dlg.FileName = _DefaultName
            _dlg.OverwritePrompt = True
            _dlg.InitialDirectory = g_Context.DefaultFileDirectory
            ' If the user cancels, the method returns before anything is written and before the
            ' remembered folder changes.
            If _dlg.ShowDialog <> DialogResult.OK Then Return
            _DefaultName = _dlg.FileName
        End Using
        ' The chosen folder is remembered as the default for the next save.
        g_Context.DefaultFileDirectory = Path.GetDirectoryName(_DefaultName)

        ' The server object writes the file and reports whether the file applies only to this
        ' license. That result decides which of the two explanation texts is shown after the "file
        ' created" message.
        Dim _OnlyForThisLicense As Boolean = g_NetworkServer.CreateClientINIFile(_DefaultName, p_License)
        Dim _Message As String = m_Localizer.Message("FileCreated",
                                                      Path.GetFileName(_DefaultName)) & vbNewLine & vbNewLine
        If _OnlyForThisLicense Then
            _Message = _Message & m_Localizer.Message("FileOnlyCanBeUsedForSpecificLicense")
        Else
            _Message = _Message & m_Localizer.Message("FileCanBeUsedForMostLicenses")
        End If
        g_Context.DisplayFormMessage(m_Dialog, _Message)

    End Sub
#End Region

    Public Sub OpenLICFolder()
        ' Process.Start with a folder path opens that folder in the shell's file browser.
        Process.Start(g_Context.ProgramDirectory)
    End Sub
    ''' <summary>
    ''' Builds a diagnostic report in the temp folder, section by section, each under a banner made
    ''' of 80 asterisks, and then opens it with the program associated with .txt files. The
    ''' environment variable and trusted storage sections are always written. The other sections are
    ''' written only if their source file exists.
    ''' </summary>
    Private Sub ViewLicenseInformation()

        Dim _New_TempFile As String
        _New_TempFile = StringUtil.AddTrailingString(Path.GetTempPath(), "\") & "\PalLicenseInformation.txt"
        ' File.Delete does not throw when the file is missing. Deleting first matters because
        ' every step below appends to the file.
        File.Delete(_New_TempFile)

        'environment variables GALVATOR_LICENSE_FILE, LM_LICENSE_FILE
        Dim _FlexEnvVarName = StrDup(80, "*") & vbNewLine & "Flex Environment Variables (Expected to be Blank)" & vbNewLine & StrDup(80, "*") & vbNewLine
        ' Environ returns an empty string for an unset variable, so that line then ends right
        ' after the equals sign.
        _FlexEnvVarName &= "LM_LICENSE_FILE = " & Environ("LM_LICENSE_FILE") & vbNewLine
        _FlexEnvVarName &= "GALVATOR_LICENSE_FILE = " & Environ("GALVATOR_LICENSE_FILE") & vbNewLine
        _FlexEnvVarName &= vbNewLine
        File.AppendAllText(_New_TempFile, _FlexEnvVarName)

        'server.lic
        If File.Exists(g_NetworkServer.ServerLicPath) Then
            Dim _ServerLicFile As String = StrDup(80, "*") & vbNewLine & "Server.LIC File" & vbNewLine & StrDup(80, "*") & vbNewLine
            _ServerLicFile &= File.ReadAllText(g_NetworkServer.ServerLicPath) & vbNewLine
            File.AppendAllText(_New_TempFile, _ServerLicFile)
        End If

        'options file
        Dim _OptionsFilePath As String = g_NetworkServer.OptionsFilePath
        If File.Exists(_OptionsFilePath) Then
            Dim _OptionsFile As String = StrDup(80, "*") & vbNewLine & "Options File" & vbNewLine & StrDup(80, "*") & vbNewLine
            _OptionsFile &= File.ReadAllText(_OptionsFilePath) & vbNewLine
            File.AppendAllText(_New_TempFile, _OptionsFile)
        End If

        'local trusted storage file
        Dim _TrustedStorage As String = StrDup(80, "*") & vbNewLine & "Local Trusted Storage" & vbNewLine & StrDup(80, "*") & vbNewLine
        _TrustedStorage &= ActAppUtil.TrustedStorageInfo()
        _TrustedStorage &= vbNewLine
        File.AppendAllText(_New_TempFile, _TrustedStorage)

        'server manager logs
        If File.Exists(g_DebugLog.LogFilePath) Then
            ' The dialog's own debug log is appended as it is, with no banner.
            Dim _ServerManagerLogs As String = File.ReadAllText(g_DebugLog.LogFilePath) & vbNewLine
            File.AppendAllText(_New_TempFile, _ServerManagerLogs)
        End If

        'License Service Log
        Dim _PalServiceLogFileName As String =
                RegistryUtil.ReadValue("HKEY_LOCAL_MACHINE\Software\FLEXlm License Manager\Galvator License Service",
                                       "LMGRD_LOG_FILE",
                                       "")

        ' ReadValue returns the empty default when the registry value is absent, and in that case
        ' the service log section is skipped.
        If Not String.IsNullOrEmpty(_PalServiceLogFileName) Then
            If File.Exists(_PalServiceLogFileName) Then
                Dim _GalvatorLogFileContents As String = StrDup(80, "*") & vbNewLine & "Galvator Service Log" & vbNewLine & StrDup(80, "*") & vbNewLine
                _GalvatorLogFileContents &= FileUtil.ReadAllText(_PalServiceLogFileName) & vbNewLine
                File.AppendAllText(_New_TempFile, _GalvatorLogFileContents)
            End If
        End If

        'Open a text editor with the full contents
        Process.Start(_New_TempFile)

    End Sub

    Public Sub ExecuteLicenseCommand()
        Select Case g_NetworkServer.ViewMode
            Case ServerViewMode.Cryptlex
                ExecuteLicenseCommand_Cryptlex()
            Case ServerViewMode.Flexera
                ExecuteLicenseCommand_Flexera()
        End Select
    End Sub

    ''' <summary>
    ''' Runs a licensing command typed by the user and shows its text output. A blank,
    ''' whitespace-only or Nothing input returns before the command runs. The temp file has already
    ''' been deleted at that point.
    ''' </summary>
    Public Sub ExecuteLicenseCommand_Flexera()

        Dim _New_TempFile As String
        _New_TempFile = StringUtil.AddTrailingString(Path.GetTempPath(), "\") & "\PalLicenseCommand.txt"
        File.Delete(_New_TempFile)

        Dim _Command As String = g_Context.DisplayFormInputBox(m_Dialog,
                                                                m_Localizer.Message("EnterLicensingCommandArguments"),
                                                                "")
        If String.IsNullOrWhiteSpace(_Command) Then Return
        _Command = _Command.Trim

        Dim _Result As String = ActAppUtil.AdvancedCommand(_Command)

        ' WriteAllText replaces any earlier content, and the result is then opened with the
        ' program associated with .txt files.
        File.WriteAllText(_New_TempFile, _Result)

        'Open a text editor with the full contents
        Process.Start(_New_TempFile)

    End Sub

    ''' <summary>
    ''' Cryptlex counterpart of ExecuteLicenseCommand_Flexera. It uses the same temp file name, so
    ''' the output of either mode replaces the other's.
    ''' </summary>
    Public Sub ExecuteLicenseCommand_Cryptlex()

        Dim _New_TempFile As String
        _New_TempFile = StringUtil.AddTrailingString(Path.GetTempPath(), "\") & "\PalLicenseCommand.txt"
        File.Delete(_New_TempFile)

        Dim _Command As String = g_Context.DisplayFormInputBox(m_Dialog,
                                                                m_Localizer.Message("EnterLicensingCommandArguments"),
                                                                "")
        If String.IsNullOrWhiteSpace(_Command) Then Return
        _Command = _Command.Trim

        Dim _Result As String = CryptlexLicenseUtilities.AdvancedCommand_Server(g_Context, _Command)

        File.WriteAllText(_New_TempFile, _Result)

        'Open a text editor with the full contents
        Process.Start(_New_TempFile)

    End Sub

#Region "Dialog Event Handlers"
    ''' <summary>
    ''' Only stores the mode. Every later branch in this class reads it from g_NetworkServer, and
    ''' this handler does not trigger a refresh itself.
    ''' </summary>
    Private Sub Dialog_ViewModeChanged(p_ViewMode As ServerViewMode) Handles m_Dialog.ViewModeChanged
        g_NetworkServer.ViewMode = p_ViewMode
    End Sub
    Private Sub Dialog_RefreshServiceInformation() Handles m_Dialog.RefreshServiceInformation

        ' Requests a full re-read and reloaded collections. The restart flag follows whether the
        ' service is running at the moment the event is handled.
        RefreshServerInformation(p_FullLMReread:=True, p_UpdateLicenseCollections:=True, p_RestartService:=g_NetworkServer.ServiceIsRunning)

    End Sub
    ''' <summary>
    ''' Updates usage details for the current mode, then redraws without reloading the license
    ''' collections.
    ''' </summary>
    Private Sub Dialog_DisplayLicenseStatusDetails() Handles m_Dialog.DisplayLicenseStatusDetails

        m_Dialog.UpdateDialogForLongProcess(m_Localizer.Message("GettingLicenseUsageInformation"))

        Select Case g_NetworkServer.ViewMode
            Case ServerViewMode.Cryptlex
                g_NetworkServer.UpdateCryptlexLicenseUsageStatus()
            Case ServerViewMode.Flexera
                g_NetworkServer.UpdateLicenseUsageStatus()
        End Select

        m_Dialog.UpdateDialog(False, False)

    End Sub
    ''' <summary>
    ''' This handler and the ones after it share one pattern: each action runs in a Try block, and
    ''' any exception, including those that methods throw on purpose, is shown on the dialog as an
    ''' error.
    ''' </summary>
    Private Sub Dialog_StartService() Handles m_Dialog.StartService
        Try
            StartService()
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub
    Private Sub Dialog_StopService() Handles m_Dialog.StopService
        Try
            StopService(p_AskConfirmation:=True)
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub
    Private Sub Dialog_ShowServerOptions() Handles m_Dialog.ShowServerOptions
        Try
            DisplayServerOptionsDialog()
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub
    Private Sub Dialog_ActivateLicense() Handles m_Dialog.ActivateLicense
        Try
            ActivateLicense()
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub
    Private Sub Dialog_DeactivateLicense(p_License As License) Handles m_Dialog.DeactivateLicense
        Try
            DeactivateLicense(p_License)
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub
    Private Sub Dialog_RenewLicense(p_License As License) Handles m_Dialog.RenewLicense

        Try
            RenewLicense(p_License)
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub
    Private Sub Dialog_CreateClientINI(p_License As License) Handles m_Dialog.CreateClientINI

        Try
            CreateClientINIFile(p_License)
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub
    Private Sub Dialog_RepairLicense(p_License As License) Handles m_Dialog.RepairLicense
        Try
            RepairLicense(p_License)
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub
    Private Sub Dialog_PerformAdvancedCommand(p_Command As AdvancedCommand) Handles m_Dialog.PerformAdvancedCommand

        ' The user's choice is logged before it runs. Command values not listed below do nothing.
        g_DebugLog.WriteText("User Action: " & p_Command.ToString)
        Try
            Select Case p_Command
                Case AdvancedCommand.OpenLicFolder
                    OpenLICFolder()
                Case AdvancedCommand.ViewLicenseInformation
                    ViewLicenseInformation()
                Case AdvancedCommand.GetHostIDInformation
                    LicenseUtilities.ViewHostInformation()
                Case AdvancedCommand.ExecuteLicenseCommand
                    ExecuteLicenseCommand()
            End Select
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub
    Private Sub Dialog_ResumePendingActivation() Handles m_Dialog.ResumePendingActivation
        Try
            ResumePendingActivationRequest()
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Any exception from clearing the request or refreshing is shown on the dialog.
    ''' </summary>
    Private Sub Dialog_ResetPendingActivation() Handles m_Dialog.ResetPendingActivation
        Try
            ResetPendingActivationRequest()
        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try
    End Sub
#End Region

End Class
