''' <summary>
''' Runs a manual license operation whose mode is fixed by the request type. For activation or
''' renewal, the request is first persisted as a pending manual request, and the user may then load
''' a response file that completes it. For deactivation, a request file is written to the temp
''' folder instead. Display shows the dialog modally and then maps the outcome to a wizard return
''' code. The flag m_OperationCompleted, set either in Display or in the load handler, carries
''' success across the modal call, and UpdateDialog runs first so the caption, machine details and
''' response-file controls match the mode.
''' </summary>
Friend Class ActWizardRestrictedDialog
    Inherits CoreUI.GalvatorDialog
    Implements IActWizardDialog

    ''' <summary>
    ''' Set once in the constructor; the activation mode covers both activation and renewal
    ''' requests.
    ''' </summary>
    Private Enum DialogState
        ActivateLicense
        DeactivateLicense
    End Enum

#Region "Constructor"
    Public Sub New(p_Request As ActivationRequest)
        MyBase.New(g_Context)
        InitializeComponent()
        Me.m_Request = p_Request
        Me.m_OperationCompleted = False
        ' Renewal shares the activation mode, and every other request type falls into
        ' deactivation.
        Me.m_DialogState = If((Me.m_Request.RequestType = ActivationRequestType.LicenseActivation Or Me.m_Request.RequestType = ActivationRequestType.LicenseRenewal), DialogState.ActivateLicense, DialogState.DeactivateLicense)

        ' Only Cancel is offered; a successful load closes the dialog from code instead.
        Me.OKButtonVisible = False
        Me.CancelButtonText = g_Context.CommonString(Core.CommonString.Cancel)

        Me.Localizer.SetControlText(Me.DXLabelHelpMessage)
        Me.Localizer.SetControlText(Me.DXButtonLoadResponseFile)
        Me.Localizer.SetControlText(Me.DXLabelHandleResponseFileHeader)
        Me.Localizer.SetControlText(Me.DXLabelHandleResponseFileDescription)

    End Sub

#End Region


#Region "Private Data"

    Private m_Request As ActivationRequest

    ''' <summary>
    ''' True only after a request file is written or a response file loads without error; Display
    ''' reads it after the modal dialog closes to choose its return code.
    ''' </summary>
    Private m_OperationCompleted As Boolean

    Private m_DialogState As DialogState

#End Region

#Region "IActWizardDialog Members"

    Public Function Display() As ActivationWizardReturnCode Implements IActWizardDialog.Display
        'This dialog displays in two ways:
        '   1) to manually activate or renew a license.
        '   2) to manually deactivate a license.

        If Me.m_DialogState = DialogState.ActivateLicense Then
            'We now immediately put this request in the "pending manual request" state.  We'll pick up
            'any response from that in the next status check cycle.
            Me.m_Request.PersistAsPendingManualRequest()
        Else
            'Deactivating.  Generate the manual request file.
            Try
                ' GetTempPath ends with a directory separator, so plain concatenation forms a
                ' valid path; the fixed name means a later deactivation overwrites an earlier
                ' request file.
                Dim requestFilePath = IO.Path.GetTempPath() & "DecisionTools Suite_DActRequest.bin"

                Me.Cursor = Cursors.WaitCursor
                Me.m_Request.SaveManualRequestFile(requestFilePath)
                Me.Cursor = Cursors.Default

                g_Context.DisplayFormMessage(Me, Me.Localizer.Message("RequestFileSaved"))
                Me.m_OperationCompleted = True
            Catch ex As Exception
                ' On failure the flag stays False, so the dialog still opens and Display ends with
                ' a pending result or Cancel.
                Me.Cursor = Cursors.Default
                g_Context.DisplayFormMessage(Me, Me.Localizer.Message("UnableToGenerateRequestFile") & vbCrLf & ex.Message)
            End Try
        End If

        Me.UpdateDialog()
        ' Blocks until the dialog closes, either through Cancel or through a successful response
        ' load.
        g_Context.DisplayModalDialog(Me)

        If Me.m_OperationCompleted Then
            Dim originallyActiveLicense = Me.m_Request.CallingLicense
            ' With no calling license the original system counts as None, which always yields
            ' LicenseChanged. For example, original system A with request system B gives
            ' LicenseSystemChanged, while A with A gives LicenseChanged.
            Dim originalLicenseSystem As Core.LicenseSystem = If(originallyActiveLicense?.LicenseSystem, Core.LicenseSystem.None)
            Dim newLicenseSystem = Me.m_Request.LicenseSystem
            If originalLicenseSystem <> Core.LicenseSystem.None AndAlso originalLicenseSystem <> newLicenseSystem Then
                Return ActivationWizardReturnCode.LicenseSystemChanged
            Else
                Return ActivationWizardReturnCode.LicenseChanged
            End If
        End If

        ' The activation path persisted the request as pending at the start, so an unfinished
        ' activation reports LicenseChangePending and a later status check can pick up the
        ' response; otherwise the result is Cancel.
        Return If(Me.m_Request.PendingManualRequest, ActivationWizardReturnCode.LicenseChangePending, ActivationWizardReturnCode.Cancel)
    End Function
#End Region

#Region "Private Implementation"

    Private Sub ChangeDialogState(p_NewState As DialogState)
        Me.m_DialogState = p_NewState
        Me.UpdateDialog()
    End Sub

    Private Sub UpdateDialog()
        Dim activating = Me.m_DialogState = DialogState.ActivateLicense
        Dim mode = If(activating, "Activation", "Deactivation")

        Me.Localizer.SetWindowCaption(mode)
        Me.Localizer.SetControlText(Me.DXLabelLicenseInformation, mode)

        'Display the license information for the activation.
        Me.DXMemoLicenseInformation.Text = GetLicenseInformationText(Me.m_Request.ActivationID)

        ' Deactivation has no response to load, so the response-file controls are hidden in that
        ' mode.
        Me.DXButtonLoadResponseFile.Visible = activating
        Me.DXLabelHandleResponseFileHeader.Visible = activating
        Me.DXLabelHandleResponseFileDescription.Visible = activating
        Me.DXSeparatorEnterCode.Visible = activating
    End Sub

    ''' <summary>
    ''' Builds four CRLF-terminated lines, each formatted through a localizer key: the activation ID
    ''' and this machine's host name, MAC address and fingerprint. The user needs these details to
    ''' submit a manual request.
    ''' </summary>
    Private Function GetLicenseInformationText(p_ActivationID As String) As String
        Dim hostName = CryptlexLicenseUtilities.GetHostName()
        Dim macAddr = CryptlexLicenseUtilities.GetMacAddress()
        Dim sha256 = CryptlexLicenseUtilities.GetMachineFingerprint

        Return "" & Me.Localizer.MiscText("ActivationID", p_ActivationID) & vbCrLf &
            Me.Localizer.MiscText("HostName", hostName) & vbCrLf &
            Me.Localizer.MiscText("MACAddress", macAddr) & vbCrLf &
            Me.Localizer.MiscText("SHA256", sha256) & vbCrLf
    End Function

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        g_Context.DisplayHelp()
    End Sub

    Private Sub DXButtonLoadResponseFile_Click(sender As Object, e As EventArgs) Handles DXButtonLoadResponseFile.Click
        Dim defaultExten = ".bin"
        Dim filterString = "Bin File|*.bin"
        Dim defaultFilename = "DecisionTools Suite_activation"
        Dim requestFilePath As String = Nothing

        Using openFile As New OpenFileDialog()
            openFile.Title = Me.Localizer.MiscText("OpenDialogCaption")
            openFile.AddExtension = True
            openFile.Filter = filterString
            openFile.FileName = defaultFilename & defaultExten
            openFile.InitialDirectory = g_Context.DefaultFileDirectory
            openFile.AutoUpgradeEnabled = False
            openFile.ShowHelp = False

            ' Cancelling the picker leaves both the default directory and the request untouched.
            If openFile.ShowDialog <> DialogResult.OK Then Exit Sub

            requestFilePath = openFile.FileName

        End Using
        'Cache the directory as the default directory for future dialogs.

        g_Context.DefaultFileDirectory = IO.Path.GetDirectoryName(requestFilePath)

        Try
            Me.Cursor = Cursors.WaitCursor
            Me.m_Request.LoadManualResponseFile(requestFilePath)
            ' The pending flag is cleared only after the response loads; if loading throws, the
            ' request stays pending and Display still reports LicenseChangePending.
            Me.m_Request.ClearPendingRequest()
            Me.Cursor = Cursors.Default

            g_Context.DisplayFormMessage(Me, Me.Localizer.Message("SuccessfulActivation"))

            'OK, that was a success.  Indicate that, and close the dialog.
            Me.m_OperationCompleted = True
            ' Closing ends the modal loop, so Display resumes with m_OperationCompleted set.
            Me.Close()
        Catch ex As ActivationCannotBeUsedException
            Me.Cursor = Cursors.Default
            g_DebugLog.WriteText("Failure: " & ex.Message)
            Dim errText = Me.Localizer.Message("SuccessfulActivation") & vbCrLf & ex.Message & vbCrLf & Me.Localizer.Message("ContactGalvatorForHelp")
            g_Context.DisplayFormMessage(Me, errText)
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            g_DebugLog.WriteText("Failure: " & ex.Message)
            Dim errText = Me.Localizer.Message("FailureLoadingResponseFile") & vbCrLf & ex.Message & vbCrLf & Me.Localizer.Message("ContactGalvatorForHelp")
            g_Context.DisplayFormMessage(Me, errText)
        End Try

        ' Every path, including the one after Close, leaves the default cursor before the display
        ' is refreshed.
        Me.Cursor = Cursors.Default

        Me.UpdateDialog()
    End Sub


#End Region


End Class
