' Shows a product's licensing status dialog and turns the user's choice into a status that the
' caller acts on. The shared Display entry point reads license details from Cryptlex, from
' PalFlex, or from a checkout failure. It wraps them in a License and hands that to a private
' controller instance. The instance picks one of nine dialog states, fills in the dialog text and
' the allowed actions, and shows the dialog modally. Event handlers run wizards or library calls
' and record an ActivationDialogCloseMode before hiding the dialog, and Display maps that mode to
' a LicenseDialogReturnStatus, refreshing the license when it changed.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI


''' <summary>
''' Instances are created only inside the Friend Display overload. Each one owns one dialog, the
''' License it describes and any pending manual request. m_DialogReturnCode is the single value its
''' handlers set to report how the dialog ended.
''' </summary>
Public Class LicenseDisplayDialogController
    '**************************************************************************************************************
    '* Module Constants, Classes, User Types, etc.
    '**************************************************************************************************************
    Private Enum DialogState
        ''' <summary>
        ''' Each member maps to exactly one UpdateDialog_ routine. The order of members has no
        ''' effect, because UpdateDialog_DetermineDialogState picks the state through its own
        ''' ordered chain of tests.
        ''' </summary>
        StandaloneActivated
        ManualResponsePending
        NoLicense
        Trial
        Beta
        StandaloneCertificate
        NonBorrowedNetwork
        BorrowedNetwork
        ''' <summary>
        ''' Unknown is the fallback when none of the license tests in
        ''' UpdateDialog_DetermineDialogState matches.
        ''' </summary>
        Unknown
    End Enum
    '**************************************************************************************************************
    '* Local Class Methods & User-Defined Functions
    '**************************************************************************************************************
    Public Shared Function Display(ByVal p_Context As ProductContext, ByVal p_ParentHwnd As IntPtr, Optional p_CheckoutFailure As Exception = Nothing) As LicenseDialogReturnStatus

        'Start Licensing Module using parent's language and window handle (if specified)
        Library.Initialize(LibraryMode.ClientSoftware, p_Context.Language, p_ParentHwnd)

        ' The licensing library is initialized before this Try and released in its Finally, so
        ' once the Try is entered every path ends with Library.Free, including a rethrown
        ' exception. The body reads license details into _LicenseInfo, wraps them with version
        ' data in _License, shows the dialog through the Friend overload, and converts the close
        ' mode into the status returned to the caller.
        Dim _LicenseInfo As PalFlexServerLicenseInfo
        Dim _License As License

        Try
            g_DebugLog.WriteFramedText("LicenseDisplayDialogController.Display", True, True, False)

            'SetUp VersionInfo to Match ProductContext
            Dim _VersionInfo As VersionInfo = New VersionInfo
            ' The License built below takes its version from this structure, so major, minor and
            ' revision mirror the version of the running product context.
            With _VersionInfo
                .MajorVersion = p_Context.Version.Major
                .MinorVersion = p_Context.Version.Minor
                .Revision = p_Context.Version.Revision
                'Special if only to transfer to new function as an explicit boolean.
                'If .IsBeta = -1, AddLicense method always will add a dummy beta license to the Trusted Store.
                .IsBeta = CShort(If(p_Context.LicenseType = ProductLicenseType.Beta, True, False))
            End With

            ' Starts empty, and the matching branch of the Select below fills it, either from the
            ' active license system or from the checkout failure.
            _LicenseInfo = New PalFlexServerLicenseInfo

            ' A context without a License object is treated as LicenseSystem.None. That sends it
            ' to GetLicenseInfoFailure, so the dialog can still explain why no license is active.
            Dim _LicenseSystem As LicenseSystem = If(p_Context.License Is Nothing, LicenseSystem.None, p_Context.License.System)
            Select Case _LicenseSystem
                Case LicenseSystem.Cryptlex
                    PalCryptEx.PCT8_GetLicenseInfoVB(p_Context.License.AuthorizationHandle, _LicenseInfo)
                Case LicenseSystem.PalFlex
                    PalFlexEx.PFX8_GetLicenseInfoVB(p_Context.License.AuthorizationHandle, _LicenseInfo)
                Case LicenseSystem.None
                    ' The checkout exception is the only information available in this case, and
                    ' it may be Nothing. GetLicenseInfoFailure decodes it into a failure reason
                    ' and a license source.
                    GetLicenseInfoFailure(p_Context, p_CheckoutFailure, _LicenseInfo)
            End Select

            ' The product, the version structure and the filled license info are combined into the
            ' single object that the dialog states and text builders read from.
            _License = New License(p_Context.Product, _VersionInfo, _LicenseInfo)

            _License.WriteToLog("Display")

            ' Blocks until the modal dialog is hidden. The result is the close mode a handler
            ' stored, or NormalClose if none did.
            Dim _ReturnCode As ActivationDialogCloseMode = Display(_License, p_Context)
            g_DebugLog.WriteText("LicenseDisplayDialog Return Code = " & _ReturnCode.ToString)

            'Convert the return information from the dialog to be returned by this function (typically called from Lock Dongle screen).
            Dim _RetryProductLocking As Boolean = (_ReturnCode = ActivationDialogCloseMode.CloseLicenseReturned)
            Dim _ProductLockingCancelled As Boolean = (_ReturnCode = ActivationDialogCloseMode.CloseLicenseChanged)
            Dim _ChangeLicenseSystem As Boolean = (_ReturnCode = ActivationDialogCloseMode.CloseLicenseSystemChanged)

            'At this point a valid license MUST have been selected. Even if we are returning to the ProductLocking screen,
            'we need to reinitialize the License System using the selected license.
            If Not _RetryProductLocking Then
                ' Only a changed license is refreshed. LicenseSystemNone matches no case, so
                ' nothing is refreshed for it. If the refresh throws, the error is shown and
                ' the result falls back to RestartRequired instead of propagating.
                If _ProductLockingCancelled Then
                    ' The refresh uses the license system read before the dialog was shown, not
                    ' whatever the user may have selected inside the dialog.
                    Try
                        Select Case _LicenseSystem
                            Case LicenseSystem.Cryptlex
                                ' Both branches pass the same language, parent window handle and
                                ' authorization handle, with permission flags taken from
                                ' PackFeatureUtil for the product.
                                PalCrypt.PCT8_RefreshLicenseVB(p_Context.Language, p_ParentHwnd, p_Context.License.AuthorizationHandle, PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(p_Context.Product))
                            Case LicenseSystem.PalFlex
                                PalFlex.PFX8_RefreshLicenseVB(p_Context.Language, p_ParentHwnd, p_Context.License.AuthorizationHandle, PackFeatureUtil.GetPermissionFlagsThatIncludeAddin(p_Context.Product))
                        End Select
                    Catch ex As Exception
                        ' Setting this flag sends the final mapping to RestartRequired, which also
                        ' shows the LicenseNotAvailable message below.
                        _RetryProductLocking = True
                        g_Context.DisplayAppException(ex, g_Context.ProductName, False)
                    End Try
                End If
            End If

            ' The close mode maps to the caller's status as follows. CloseLicenseSystemChanged
            ' gives ChangeLicenseSystem and takes precedence. CloseLicenseReturned, or a
            ' failed refresh, gives RestartRequired. CloseLicenseChanged gives
            ' LicenseChanged. Every other mode, including NormalClose, gives
            ' LicenseUnchanged.
            If _ChangeLicenseSystem Then
                Return LicenseDialogReturnStatus.ChangeLicenseSystem
            ElseIf _RetryProductLocking Then
                ' The LicenseNotAvailable message is shown before returning, so a returned license
                ' and a failed refresh both produce it.
                g_Context.DisplayAppMessage(g_Context.CommonString(CommonString.LicenseNotAvailable), False)
                Return LicenseDialogReturnStatus.RestartRequired
            Else
                If _ProductLockingCancelled Then
                    'An unlicensed therefore crippled product is returned
                    p_Context.License?.ReadLicenseInformation()
                    Return LicenseDialogReturnStatus.LicenseChanged
                Else
                    Return LicenseDialogReturnStatus.LicenseUnchanged
                End If
            End If

        Catch ex As Exception
            ' The bare Throw keeps the original stack trace while still letting the Finally block
            ' free the library.
            Throw
        Finally
            g_DebugLog.WriteText("LicenseDisplayDialogController.Display: Exit")
            ' Pairs with the Library.Initialize call at the top of this method.
            Library.Free()
        End Try

    End Function

    ''' <summary>
    ''' Runs the dialog for an already built License. The Using block disposes the dialog after the
    ''' controller returns, and the controller is not kept beyond this call.
    ''' </summary>
    Friend Shared Function Display(p_License As License, p_Context As ProductContext) As ActivationDialogCloseMode
        g_DebugLog.WriteFramedText("LicenseDisplayDialog", True, True, False)

        ' The dialog constructor receives this flag, and it is True only for Cryptlex licenses.
        Dim _UseUMP As Boolean = (p_License.LicenseSystem = LicenseSystem.Cryptlex)

        Using _ActivationDialog As LicenseDisplayDialog = New LicenseDisplayDialog(_UseUMP)
            Dim _WizController As LicenseDisplayDialogController = New LicenseDisplayDialogController(_ActivationDialog, p_License, p_Context)
            Return _WizController.DisplayDialog
        End Using

    End Function


    ''' <summary>
    ''' The dialog has to be assigned first because the localizer is read from it. The return code
    ''' starts as NotClosed so DisplayDialog can tell whether any handler set it.
    ''' </summary>
    Private Sub New(p_Dialog As LicenseDisplayDialog, p_License As License, p_Context As ProductContext)
        m_Dialog = p_Dialog
        m_DialogReturnCode = ActivationDialogCloseMode.NotClosed
        m_Localizer = m_Dialog.Localizer
        m_License = p_License
        m_Context = p_Context


        'Get any pending requests
        m_PendingRequest = ActivationRequest.GetPendingManualRequest(p_License.CallingProduct)
        ' A pending manual request for the calling product is logged here. While it is set, it
        ' later forces the ManualResponsePending state ahead of every license test.
        If Not m_PendingRequest Is Nothing Then m_PendingRequest.WriteObjectStateToLog("Pending Request")

    End Sub


    '================ Coding for Dialog Handling ================

    Private Function DisplayDialog() As ActivationDialogCloseMode
        ' The dialog content is set once before the dialog is shown. After that, only
        ' ResetPendingRequest calls UpdateDialog again while the dialog is open.
        UpdateDialog()
        g_Context.DisplayModalDialog(m_Dialog)
        ' If the dialog ended without any handler setting a code, it is reported as a normal
        ' close. The caller maps that to LicenseUnchanged.
        If m_DialogReturnCode = ActivationDialogCloseMode.NotClosed Then m_DialogReturnCode = ActivationDialogCloseMode.NormalClose

        Return m_DialogReturnCode
    End Function

    ''' <summary>
    ''' Stores the mode before changing visibility, so DisplayDialog returns this mode once the
    ''' dialog is hidden. Passing NotClosed keeps the dialog visible, and every other mode hides it.
    ''' </summary>
    Private Sub CloseDialog(ByVal p_CloseMode As ActivationDialogCloseMode)
        m_DialogReturnCode = p_CloseMode
        m_Dialog.Visible = (p_CloseMode = ActivationDialogCloseMode.NotClosed)
    End Sub

    Private Sub UpdateDialog()

        ' Choosing the state and filling the content are kept apart. This call picks exactly one
        ' state, and the Select runs the matching routine, which calls ConfigureDialogState once.
        Dim _State As DialogState = UpdateDialog_DetermineDialogState()
        g_DebugLog.WriteText("LicenseDisplayDialogController::UpdateDialog - State = " & _State.ToString)

        Select Case _State
            Case DialogState.NoLicense
                UpdateDialog_NoLicense()
            Case DialogState.Trial
                UpdateDialog_TrialLicense()
            Case DialogState.Beta
                UpdateDialog_Beta()
            Case DialogState.StandaloneActivated
                UpdateDialog_StandaloneActivated()
            Case DialogState.StandaloneCertificate
                UpdateDialog_StandaloneCertificate()
            Case DialogState.NonBorrowedNetwork
                UpdateDialog_NonBorrowedNetwork()
            Case DialogState.BorrowedNetwork
                UpdateDialog_BorrowedNetwork()
            Case DialogState.ManualResponsePending
                UpdateDialog_ManualResponsePending()
            Case DialogState.Unknown
                UpdateDialog_UnknownStatus()
        End Select

    End Sub

    ''' <summary>
    ''' The tests run in priority order and the first match wins. A pending request overrides any
    ''' license. An Invalid source wins over license type, so an invalid beta license shows
    ''' NoLicense. Beta is tested before Trial whatever the source is. A Certificate source is
    ''' tested before Borrowed, so a borrowed certificate license shows StandaloneCertificate. The
    ''' CBool And pairs evaluate both sides every time.
    ''' </summary>
    Private Function UpdateDialog_DetermineDialogState() As DialogState
        'Determine current state
        If Not m_PendingRequest Is Nothing Then
            'There is a pending manual request in process...
            Return DialogState.ManualResponsePending
        ElseIf m_License.LicenseSource = LicenseSource.Invalid Then
            'No License
            Return DialogState.NoLicense
        ElseIf m_License.LicenseType = ProductLicenseType.Beta Then
            'found a beta license
            Return DialogState.Beta
        ElseIf CBool(m_License.LicenseSource = LicenseSource.TrustedStorage) And
                CBool(m_License.LicenseType = ProductLicenseType.Trial) Then
            'found a trial license in the Trusted Store
            Return DialogState.Trial
        ElseIf CBool(m_License.LicenseSource = LicenseSource.TrustedStorage) And
                CBool(m_License.ActivationStatus = ActivationStatus.Galvator) Then
            'Found a manually activated website license in the Trusted Store
            Return DialogState.StandaloneActivated
        ElseIf m_License.LicenseSource = LicenseSource.Certificate Then
            'Found a Certificate, Cryptlex only
            Return DialogState.StandaloneCertificate
        ElseIf m_License.ActivationStatus = ActivationStatus.Borrowed Then
            'it's a borrowed network license
            Return DialogState.BorrowedNetwork
        ElseIf m_License.LicenseSource = LicenseSource.ConcurrentNetwork Then
            'ConcurrentNetwork is just a network license which has not been borrowed yet.
            Return DialogState.NonBorrowedNetwork
        Else
            'I can not determine the current state
            Return DialogState.Unknown
        End If
    End Function

    ''' <summary>
    ''' Builds the message for a product with no usable license. The activation ID line is added
    ''' only for deleted, suspended or revoked activations, where the license still carries an ID.
    ''' </summary>
    Private Sub UpdateDialog_NoLicense()
        g_DebugLog.WriteText("LicenseDisplayDialogController::UpdateDialog_NoLicense - About to start configuring the dialog.")

        Dim _PropertyText As String = m_Localizer.MiscText("NoLicenseAvailable",
                                                           m_License.CallingProductDescription) & vbCrLf


        If m_License.FailureReason = FailureReason.LicenseActivationDeleted OrElse
       m_License.FailureReason = FailureReason.LicenseSuspended OrElse
       m_License.FailureReason = FailureReason.LicenseRevoked Then
            _PropertyText &= m_Localizer.MiscText("ActivationID", m_License.ActivationID) & vbCrLf
        End If

        If m_License.FailureReason <> FailureReason.NoLicenseForProduct Then
            'The failure text doesn't make sense if there is not license found.
            'just display where we searched.
            _PropertyText &= ConstructLicenseText_FailureReason(True)
        End If

        ' Purchase, activating an existing license and selecting a license are always offered when
        ' no license is present.
        Dim _Permissions As New List(Of ClientLicenseAction)
        _Permissions.Add(ClientLicenseAction.Purchase)
        _Permissions.Add(ClientLicenseAction.ActivateExistingLicense)
        _Permissions.Add(ClientLicenseAction.SelectLicense)

        ' StartTrial needs all four conditions: no Cryptlex trial is valid, none has expired,
        ' verified trials are in use, and the registry names no license for this product and
        ' version. AndAlso stops at the first False, so later checks are skipped once one fails.
        If Not PCT8_CryptlexTrialIsValid() AndAlso
        Not PCT8_CryptlexTrialIsExpired() AndAlso
        PCT8_UseCryptlexVerifiedTrials() AndAlso
        PCT8_NoLicenseSpecifiedInRegistry(m_Context.ProductName, m_Context.Version.VersionString()) Then
            'We ONLY allow this button if no ONLINE TRIALS have been activated for in the past.
            'Disallow starting multiple trials.
            If m_Context.Product <> Product.PDT8BruceUpdate Then
                ' The PDT8BruceUpdate product never gets StartTrial, even when all four conditions
                ' hold.
                _Permissions.Add(ClientLicenseAction.StartTrial)
            End If
        End If

        ' This reuses the first two trial checks. It is True exactly when a valid or expired trial
        ' has already ruled out StartTrial, and the dialog receives it as the third argument of
        ' ConfigureDialogState.
        Dim _CreateVerifiedTrialAvailable As Boolean = PCT8_CryptlexTrialIsValid() Or PCT8_CryptlexTrialIsExpired()

        m_Dialog.ConfigureDialogState(_PropertyText, _Permissions, _CreateVerifiedTrialAvailable)
    End Sub

    ''' <summary>
    ''' Trial text is built in this order: the running product, the trial description, the
    ''' expiration lines, the failure reason, a blank line with the instructions, and then the
    ''' permissions.
    ''' </summary>
    Private Sub UpdateDialog_TrialLicense()
        Dim _PropertyText As String = ConstructLicenseStatusText_RunningProduct()

        _PropertyText &= m_Localizer.MiscText("TrialLicenseDescription",
                                  m_License.LicenseDescription(False)) & vbCrLf

        _PropertyText &= ConstructLicenseText_Expiration()

        _PropertyText &= ConstructLicenseText_FailureReason(False)

        _PropertyText &= vbCrLf & m_Localizer.MiscText("TrialLicenseInstructions") & vbCrLf

        _PropertyText &= ConstructLicenseText_Permissions(m_License)


        Dim _Permissions As New List(Of ClientLicenseAction)
        _Permissions.Add(ClientLicenseAction.Purchase)
        _Permissions.Add(ClientLicenseAction.ActivateExistingLicense)
        _Permissions.Add(ClientLicenseAction.SelectLicense)
        ' As in the no-license state, the third dialog argument is True when a Cryptlex trial is
        ' valid or expired.
        Dim _CryptlexTrialAvailable As Boolean = PCT8_CryptlexTrialIsValid() Or PCT8_CryptlexTrialIsExpired()
        m_Dialog.ConfigureDialogState(_PropertyText, _Permissions, _CryptlexTrialAvailable)
    End Sub

    ''' <summary>
    ''' Same layout as the trial state but without the instructions, and the third dialog argument
    ''' is always False.
    ''' </summary>
    Private Sub UpdateDialog_Beta()
        Dim _PropertyText As String = ConstructLicenseStatusText_RunningProduct()

        _PropertyText &= m_Localizer.MiscText("BetaLicenseDescription",
                                  m_License.LicenseDescription(False)) & vbCrLf

        _PropertyText &= ConstructLicenseText_Expiration()

        _PropertyText &= ConstructLicenseText_FailureReason(False)

        _PropertyText &= ConstructLicenseText_Permissions(m_License)


        Dim _Permissions As New List(Of ClientLicenseAction)
        _Permissions.Add(ClientLicenseAction.Purchase)
        _Permissions.Add(ClientLicenseAction.ActivateExistingLicense)
        _Permissions.Add(ClientLicenseAction.SelectLicense)

        m_Dialog.ConfigureDialogState(_PropertyText, _Permissions, False)
    End Sub

    ''' <summary>
    ''' An activated trusted-storage license shows the fullest detail: license type, custom name,
    ''' expiration, entitlement ID (Cryptlex only), activation ID, failure reason, host ID and
    ''' permissions.
    ''' </summary>
    Private Sub UpdateDialog_StandaloneActivated()

        Dim _PropertyText As String = ConstructLicenseStatusText_RunningProduct()

        _PropertyText &= m_Localizer.MiscText("ActivatedLicenseDescription",
                                  m_License.LicenseDescription(False)) & vbCrLf

        _PropertyText &= ConstructLicenseStatusText_LicenseType()

        _PropertyText &= ConstructLicenseText_CustomLicenseName()

        _PropertyText &= ConstructLicenseText_Expiration()

        _PropertyText &= ConstructLicenseText_EntitlementId()

        _PropertyText &= m_Localizer.MiscText("ActivationID", m_License.ActivationID) & vbCrLf

        _PropertyText &= ConstructLicenseText_FailureReason(False)

        _PropertyText &= ConstructLicenseText_MacAddress()

        _PropertyText &= ConstructLicenseText_Permissions(m_License)


        Dim _Permissions As New List(Of ClientLicenseAction)
        ' Renew is offered only for subscriptions.
        If m_License.LicenseType = ProductLicenseType.Subscription Then _Permissions.Add(ClientLicenseAction.Renew)
        ' A broken license gets Repair in place of Deactivate, so exactly one of the two appears.
        _Permissions.Add(If(m_License.IsBroken, ClientLicenseAction.Repair, ClientLicenseAction.Deactivate))
        _Permissions.Add(ClientLicenseAction.SelectLicense)
        _Permissions.Add(ClientLicenseAction.ActivateNewLicense)

        m_Dialog.ConfigureDialogState(_PropertyText, _Permissions, False)
    End Sub

    ''' <summary>
    ''' Certificate licenses show the serial number and the certificate file path instead of an
    ''' activation ID. They offer neither Deactivate nor Repair.
    ''' </summary>
    Private Sub UpdateDialog_StandaloneCertificate()
        Dim _PropertyText As String = ConstructLicenseStatusText_RunningProduct()

        _PropertyText &= m_Localizer.MiscText("CertificateLicenseDescription",
                                  m_License.LicenseDescription(False)) & vbCrLf

        _PropertyText &= ConstructLicenseStatusText_LicenseType()

        _PropertyText &= ConstructLicenseText_CustomLicenseName()

        _PropertyText &= ConstructLicenseText_Expiration()

        _PropertyText &= ConstructLicenseText_SerialNumber()

        _PropertyText &= ConstructLicenseText_FailureReason(False)

        _PropertyText &= m_Localizer.MiscText("CertificateFilePath",
                                  m_License.CertificatePath) & vbCrLf

        _PropertyText &= ConstructLicenseText_MacAddress()


        _PropertyText &= ConstructLicenseText_Permissions(m_License)

        Dim _Permissions As New List(Of ClientLicenseAction)
        If m_License.LicenseType = ProductLicenseType.Subscription Then _Permissions.Add(ClientLicenseAction.Renew)
        _Permissions.Add(ClientLicenseAction.SelectLicense)
        _Permissions.Add(ClientLicenseAction.ActivateNewLicense)

        m_Dialog.ConfigureDialogState(_PropertyText, _Permissions, False)
    End Sub

    ''' <summary>
    ''' A network license that has not been borrowed shows its server through
    ''' ConstructLicenseText_NetworkConnection, which adds nothing when a failure is set.
    ''' </summary>
    Private Sub UpdateDialog_NonBorrowedNetwork()
        Dim _PropertyText As String = ConstructLicenseStatusText_RunningProduct()

        _PropertyText &= m_Localizer.MiscText("NetworkLicenseDescription",
                                  m_License.LicenseDescription(False)) & vbCrLf

        _PropertyText &= ConstructLicenseStatusText_LicenseType()

        _PropertyText &= ConstructLicenseText_CustomLicenseName()

        _PropertyText &= ConstructLicenseText_Expiration()

        _PropertyText &= ConstructLicenseText_SerialNumber()

        _PropertyText &= ConstructLicenseText_EntitlementId()


        _PropertyText &= ConstructLicenseText_NetworkConnection()


        _PropertyText &= ConstructLicenseText_FailureReason(False)

        _PropertyText &= ConstructLicenseText_Permissions(m_License)


        Dim _Permissions As New List(Of ClientLicenseAction)
        ' Borrowing is offered only when the license has no failure. For example,
        ' CantReachNetworkServer hides BorrowCheckOut.
        If m_License.FailureReason = FailureReason.None Then _Permissions.Add(ClientLicenseAction.BorrowCheckOut)
        _Permissions.Add(ClientLicenseAction.SelectLicense)
        _Permissions.Add(ClientLicenseAction.ActivateNewLicense)

        m_Dialog.ConfigureDialogState(_PropertyText, _Permissions, False)
    End Sub

    ''' <summary>
    ''' The expiration line here is the end of the borrowing period, because
    ''' ConstructLicenseText_Expiration tests Borrowed first.
    ''' </summary>
    Private Sub UpdateDialog_BorrowedNetwork()
        Dim _PropertyText As String = ConstructLicenseStatusText_RunningProduct()

        _PropertyText = ConstructLicenseStatusText_RunningProduct()

        _PropertyText &= m_Localizer.MiscText("BorrowedLicenseDescription",
                                  m_License.LicenseDescription(False)) & vbCrLf

        _PropertyText &= ConstructLicenseStatusText_LicenseType()

        _PropertyText &= ConstructLicenseText_CustomLicenseName()

        _PropertyText &= ConstructLicenseText_Expiration()

        _PropertyText &= ConstructLicenseText_SerialNumber()

        _PropertyText &= ConstructLicenseText_EntitlementId()

        _PropertyText &= ConstructLicenseText_FailureReason(False)

        _PropertyText &= ConstructLicenseText_Permissions(m_License)


        Dim _Permissions As New List(Of ClientLicenseAction)

        ' Returning a borrowed license is offered unless the failure is LicenseExpired.
        If m_License.FailureReason <> FailureReason.LicenseExpired Then _Permissions.Add(ClientLicenseAction.BorrowReturn)
        _Permissions.Add(ClientLicenseAction.SelectLicense)
        _Permissions.Add(ClientLicenseAction.ActivateNewLicense)

        m_Dialog.ConfigureDialogState(_PropertyText, _Permissions, False)
    End Sub

    ''' <summary>
    ''' Text and buttons depend only on whether the pending request is a deactivation. Every other
    ''' request type is treated as a pending activation.
    ''' </summary>
    Private Sub UpdateDialog_ManualResponsePending()
        Dim _PropertyText As String

        If m_PendingRequest.RequestType <> ActivationRequestType.LicenseDeactivation Then
            _PropertyText = m_Localizer.MiscText("PendingActivationDescription")
        Else
            _PropertyText = m_Localizer.MiscText("PendingDeactivationDescription")
        End If

        ' The activation ID shown comes from the pending request, not from m_License.
        _PropertyText &= vbCrLf & m_Localizer.MiscText("ActivationID", m_PendingRequest.ActivationID)

        Dim _Permissions As New List(Of ClientLicenseAction)
        If m_PendingRequest.RequestType <> ActivationRequestType.LicenseDeactivation Then
            _Permissions.Add(ClientLicenseAction.ResumePendingActivation)
            _Permissions.Add(ClientLicenseAction.ResetPendingActivation)
        Else
            _Permissions.Add(ClientLicenseAction.ResumePendingDeactivation)
            _Permissions.Add(ClientLicenseAction.ResetPendingDeactivation)
        End If

        m_Dialog.ConfigureDialogState(_PropertyText, _Permissions, False)
    End Sub

    ''' <summary>
    ''' Unlike the no-license state, this state offers ActivateNewLicense and no Purchase. It uses
    ''' the same four-condition StartTrial rule and the same third dialog argument.
    ''' </summary>
    Private Sub UpdateDialog_UnknownStatus()

        Dim _PropertyText As String = m_Localizer.MiscText("UnknownLicenseDescription", m_License.CallingProductDescription)

        Dim _Permissions As New List(Of ClientLicenseAction)
        _Permissions.Add(ClientLicenseAction.SelectLicense)
        _Permissions.Add(ClientLicenseAction.ActivateNewLicense)

        If Not PCT8_CryptlexTrialIsValid() AndAlso
        Not PCT8_CryptlexTrialIsExpired() AndAlso
        PCT8_UseCryptlexVerifiedTrials() AndAlso
        PCT8_NoLicenseSpecifiedInRegistry(m_Context.ProductName, m_Context.Version.VersionString()) Then
            'We ONLY allow this button if no ONLINE TRIALS have been activated for in the past.
            'Disallow starting multiple trials.
            If m_Context.Product <> Product.PDT8BruceUpdate Then
                _Permissions.Add(ClientLicenseAction.StartTrial)
            End If
        End If

        Dim _CreateVerifiedTrialAvailable As Boolean = PCT8_CryptlexTrialIsValid() Or PCT8_CryptlexTrialIsExpired()
        m_Dialog.ConfigureDialogState(_PropertyText, _Permissions, _CreateVerifiedTrialAvailable)

    End Sub


    ''' <summary>
    ''' Every state routine except the no-license, pending and unknown ones starts its text with
    ''' this line.
    ''' </summary>
    Private Function ConstructLicenseStatusText_RunningProduct() As String
        Return m_Dialog.Localizer.MiscText("RunningProductDescription", m_License.CallingProductDescription) & vbCrLf
    End Function
    ''' <summary>
    ''' Only Beta and the enum values from Course through Subscription, in declaration order,
    ''' produce a license type line. Any other type returns an empty string, so the caller's text is
    ''' unchanged.
    ''' </summary>
    Private Function ConstructLicenseStatusText_LicenseType() As String
        Select Case m_License.LicenseType
            Case ProductLicenseType.Beta, ProductLicenseType.Course To ProductLicenseType.Subscription
                Return m_Localizer.MiscText("LicenseTypeDescription",
                                            ProductInfo.LicenseTypeName(m_License.LicenseType, g_Context.Language)) & vbCrLf
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' There are three exclusive formats. A borrowed license shows only the end of borrowing. A
    ''' subscription with usable subscription information shows one expiration line. Anything else
    ''' shows up to two lines: license expiration and maintenance expiration.
    ''' </summary>
    Private Function ConstructLicenseText_Expiration() As String

        If m_License.ActivationStatus = ActivationStatus.Borrowed Then
            'An expiring License has been checked out.
            Return m_Localizer.MiscText("EndOfBorrowingPeriod", m_License.LicenseExpirationDescription) & vbCrLf
        ElseIf m_License.LicenseType = ProductLicenseType.Subscription And
            (Not m_License.FailureReason = FailureReason.SubscriptionInformationNotAvailable And
            Not m_License.FailureReason = FailureReason.ExpiredSubscription) Then
            'Subscriptions DO NOT have separate maintenance dates. Maintenance and Expiration date are identical.
            'Print the Expiration date unless we have no expiration information.
            Return m_Localizer.MiscText("SubscriptionExpiration", m_License.LicenseExpirationDescription) & vbCrLf
        Else
            'Starting to assemble a multi-line contiguous string...
            Dim _ExpirationText As String = ""

            'Include expiration if we Needbe and able.
            If Not (m_License.ExpirationDate = #1/2/9999# Or m_License.ExpirationDate = #1/3/9999#) And
            Not m_License.FailureReason = FailureReason.MaintenanceExpired Then
                ' Written only when ExpirationDate differs from both year-9999 dates tested above
                ' and maintenance has not expired. For example, with MaintenanceExpired neither
                ' line appears here, and ConstructLicenseText_FailureReason may show the
                ' maintenance date instead.
                _ExpirationText &= m_Localizer.MiscText("LicenseExpiration", m_License.LicenseExpirationDescription) & vbCrLf
            End If

            ' The maintenance line is skipped when the failure is MaintenanceExpired or when the
            ' maintenance date equals the year-9999 date tested here.
            If Not m_License.FailureReason = FailureReason.MaintenanceExpired And
            m_License.MaintenanceExpirationDate <> #1/2/9999# Then
                _ExpirationText &= m_Localizer.MiscText("MaintenanceExpiration", m_License.MaintenanceExpirationDescription) & vbCrLf
            End If

            ' Returns an empty string when both lines are suppressed, so callers append nothing.
            Return _ExpirationText
        End If
    End Function
    ''' <summary>
    ''' The custom name is shown only for Course and Book licenses, with a label chosen by type. An
    ''' empty or null name returns nothing for any type.
    ''' </summary>
    Private Function ConstructLicenseText_CustomLicenseName() As String
        If String.IsNullOrEmpty(m_License.CustomLicenseName) Then
            Return ""
        End If

        Select Case m_License.LicenseType
            Case ProductLicenseType.Course
                Return m_Localizer.MiscText("CourseDescription", m_License.CustomLicenseName) & vbCrLf
            Case ProductLicenseType.Book
                Return m_Localizer.MiscText("BookDescription", m_License.CustomLicenseName) & vbCrLf
            Case Else
                Return ""
        End Select
    End Function
    Private Function ConstructLicenseText_SerialNumber() As String
        ' IsNumeric filters the serial number, so "12345" is shown while an empty or alphabetic
        ' value is left out.
        If Not IsNumeric(m_License.SerialNumber) Then Return ""

        Return m_Localizer.MiscText("SerialNumber", m_License.SerialNumber) & vbCrLf
    End Function
    ''' <summary>
    ''' For Cryptlex licenses, SerialNumber is shown under the EntitlementId label. Other license
    ''' systems add nothing.
    ''' </summary>
    Private Function ConstructLicenseText_EntitlementId() As String
        If m_License.LicenseSystem <> LicenseSystem.Cryptlex Then Return ""

        Return m_Localizer.MiscText("EntitlementId", m_License.SerialNumber) & vbCrLf
    End Function
    Private Function ConstructLicenseText_NetworkConnection() As String
        ' Nothing is shown when a failure is set or no connection name exists. Or does not
        ' short-circuit, so both sides are always evaluated.
        If Not m_License.FailureReason = FailureReason.None Or m_License.NetworkConnectionName = "" Then Return ""

        Dim _NetworkConnection As NetworkConnection = Nothing
        Try
            ' If building a NetworkConnection from the name throws, the raw connection name is
            ' shown instead of a server name.
            _NetworkConnection = New NetworkConnection(m_License.NetworkConnectionName)
        Catch ex As Exception
            _NetworkConnection = Nothing
        End Try

        If _NetworkConnection Is Nothing Then
            Return m_Localizer.MiscText("NetworkConnectionName", m_License.NetworkConnectionName) & vbCrLf
        End If

        Return m_Localizer.MiscText("NetworkServerName", _NetworkConnection.ServerName) & vbCrLf
    End Function
    ''' <summary>
    ''' Returns an empty string when there is no failure. Otherwise it returns one labelled failure
    ''' line, optional indented detail lines, and any extra info.
    ''' </summary>
    Private Function ConstructLicenseText_FailureReason(p_IncludeExpiration As Boolean) As String
        If m_License.FailureReason = FailureReason.None Then Return ""

        If CBool(m_License.FailureReason = FailureReason.LicenseExpired Or m_License.FailureReason = FailureReason.ExpiredSubscription) And
       (m_License.ExpirationDate >= #1/1/9999#) Then
            p_IncludeExpiration = True
        End If

        Dim _FailureReasonText As String
        ' For NoLicenseForProduct, the product name is inserted only when the license names a
        ' known product.
        If m_License.FailureReason = FailureReason.NoLicenseForProduct Then
            If m_License.LicenseProduct = Product.Unknown Then
                _FailureReasonText = g_Context.EnumString(m_License.FailureReason, False)
            Else
                _FailureReasonText = g_Context.EnumString(m_License.FailureReason, False, "ProductName", m_Context.ProductName)
            End If
        ElseIf [Enum].IsDefined(GetType(FailureReason), m_License.FailureReason) Then
            ' For example, a FailureReason cast from 999 fails IsDefined and becomes the Unknown
            ' text followed by " - 999".
            _FailureReasonText = g_Context.EnumString(m_License.FailureReason, False)
        Else
            'During runtime VB NET allows you to typecast invalid values into an enumerated type.
            'This invalid value WILL cause default handler of EnumStringEx to throw an exception.
            'We will handle KNOWN undocumented failures here, but handle unknown ones with the
            'Unknown FailureReason and tack on the datatype casted to Integer.
            _FailureReasonText = g_Context.EnumString(FailureReason.Unknown, False) &
                                 " - " & CStr(CInt(m_License.FailureReason))
        End If

        ' Wraps the reason text in the localized FailureReason label and ends the line.
        _FailureReasonText = m_Localizer.MiscText("FailureReason", _FailureReasonText) & vbCrLf

        ' Maintenance details, indented three spaces, follow only when the maintenance date is
        ' neither of the two year-9999 dates. The versions line passes "8.0.0" as the first
        ' version and MaintenanceLastAllowedVersion as the second.
        If m_License.FailureReason = FailureReason.MaintenanceExpired And
           m_License.MaintenanceExpirationDate <> #1/3/9999# And
           m_License.MaintenanceExpirationDate <> #1/2/9999# Then
            _FailureReasonText &= "   " & m_Localizer.MiscText("MaintenanceExpiration",
                          m_License.MaintenanceExpirationDescription) & vbCrLf

            _FailureReasonText &= "   " & m_Localizer.MiscText("VersionsAllowedWithMaintenance",
                          CStr(8) & ".0.0",
                          m_License.MaintenanceLastAllowedVersion.ToString) & vbCrLf

        ElseIf m_License.FailureReason = FailureReason.ExpiredSubscription And
            m_License.MaintenanceExpirationDate <> #1/3/9999# And
            m_License.MaintenanceExpirationDate <> #1/2/9999# Then
            ' An expired subscription gets its subscription expiration here, because
            ' ConstructLicenseText_Expiration leaves that line out for ExpiredSubscription.
            _FailureReasonText &= "   " & m_Localizer.MiscText("SubscriptionExpiration",
                          m_License.LicenseExpirationDescription) & vbCrLf
        End If

        If Not String.IsNullOrEmpty(_FailureReasonText) AndAlso
           Not String.IsNullOrEmpty(m_License.FailureReasonExtraInfo) Then

            ' The extra info is indented but has no trailing line break. GetLicenseInfoFailure
            ' fills it with the checkout exception message for unrecognized failure codes.
            _FailureReasonText &= "   " & m_License.FailureReasonExtraInfo

        End If

        'Output the Actual Failure Reason as returned by Galvator.
        Return _FailureReasonText

    End Function
    Private Function ConstructLicenseText_MacAddress() As String
        'Display the Network Host ID we self-identify as.
        'This is the one that would be entered in the first place to activate
        Dim _DisplayedMacAddress As String = If(String.IsNullOrEmpty(g_FlexNetMacAddress), m_Localizer.MiscText("UnknownMACAddress"), g_FlexNetMacAddress)
        ' Uses the global g_FlexNetMacAddress, and falls back to the localized UnknownMACAddress
        ' text when it is null or empty.
        Return m_Localizer.MiscText("MACAddress", _DisplayedMacAddress) & vbCrLf
    End Function
    Private Function ConstructLicenseText_Permissions(ByVal p_License As License) As String
        ' Every state that lists permissions goes through here, and each one passes True to
        ' MakePermissionDescription.
        Return p_License.MakePermissionDescription(True)
    End Function


    '================ Coding for Dialog Responses ================
    Private Sub PurchaseLicense()
        ' Opens the store page in the current language. The dialog stays open and the return code
        ' is not touched.
        WebUtil.OpenWebLocation(GalvatorHTTP.Store, g_Context.Language)
    End Sub


    ''' <summary>
    ''' A resumed activation reuses the stored pending request. Otherwise a new activation request
    ''' is built for the current license and context. The dialog is hidden while the wizard runs.
    ''' Cancel shows it again and leaves it open, and every other result closes it with a mapped
    ''' mode.
    ''' </summary>
    Private Sub ActivateLicense(ByVal p_ResumePendingActivation As Boolean)
        Dim _Request As ActivationRequest = Nothing
        If p_ResumePendingActivation Then
            _Request = m_PendingRequest
        Else
            _Request = New ActivationRequest(ActivationRequestType.LicenseActivation, m_License, m_Context)
        End If

        'Make the Dialog Invisible While the UserAccount Dialog is up
        m_Dialog.Visible = False

        'Perform the Requested Action
        Select Case ActWizardController.Display(_Request)
            Case ActivationWizardReturnCode.Cancel
                'Make the Dialog Visible Again
                m_Dialog.Visible = True
                Return
            ' A completed change closes with CloseLicenseChanged, which the caller turns into a
            ' license refresh and LicenseChanged.
            Case ActivationWizardReturnCode.LicenseChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseChanged)
            Case ActivationWizardReturnCode.LicenseChangePending
                'The activation process has completed part of the activation, but the license is not available yet
                CloseDialog(ActivationDialogCloseMode.NormalClose)
            ' The mode is stored before the message is shown, so the message appears while the
            ' dialog is already hidden.
            Case ActivationWizardReturnCode.LicenseSystemChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseSystemChanged)
                g_Context.DisplayAppMessage(m_Localizer.Message("LicenseSystemHasBeenChanged"))
            Case Else
                CloseDialog(ActivationDialogCloseMode.NormalClose)
        End Select

    End Sub

    ''' <summary>
    ''' Asks for confirmation first, and a No answer returns before the dialog is hidden. A new
    ''' deactivation request has the license's activation ID copied into it.
    ''' </summary>
    Private Sub DeactivateLicense(ByVal p_ResumePendingActivation As Boolean)

        If Not g_Context.DisplayFormYesNoQuery(m_Dialog, m_Localizer.Message("ConfirmLicenseDeactivation")) Then Return

        Dim _Request As ActivationRequest = Nothing
        If p_ResumePendingActivation Then
            _Request = m_PendingRequest
        Else
            _Request = New ActivationRequest(ActivationRequestType.LicenseDeactivation, m_License, m_Context)
            _Request.ActivationID = m_License.ActivationID
        End If

        'Make the Dialog Invisible While the UserAccount Dialog is up
        m_Dialog.Visible = False

        'Perform the Requested Action
        Select Case ActWizardController.Display(_Request)
            Case ActivationWizardReturnCode.Cancel
                'Make the Dialog Visible Again
                m_Dialog.Visible = True
            ' A finished deactivation and a pending one both close with CloseLicenseReturned,
            ' which the caller turns into RestartRequired.
            Case ActivationWizardReturnCode.LicenseChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseReturned)
            Case ActivationWizardReturnCode.LicenseChangePending
                CloseDialog(ActivationDialogCloseMode.CloseLicenseReturned)
            'Display disengages to retry the license acquisition step
            Case ActivationWizardReturnCode.LicenseSystemChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseSystemChanged)
                g_Context.DisplayAppMessage(m_Localizer.Message("LicenseSystemHasBeenChanged"))
                'Display disengages to set the license selection to the new license system.
            Case Else
                CloseDialog(ActivationDialogCloseMode.NormalClose)
        End Select


    End Sub

    ''' <summary>
    ''' Renewal always builds a new request, because there is no pending-renewal path. Results map
    ''' the same way as in ActivateLicense.
    ''' </summary>
    Private Sub RenewLicense()
        Dim _Request As ActivationRequest = New ActivationRequest(ActivationRequestType.LicenseRenewal,
                                                                  m_License, m_Context)

        'Make the Dialog Invisible While the UserAccount Dialog is up
        m_Dialog.Visible = False

        'Perform the Requested Action
        Select Case ActWizardController.Display(_Request)
            Case ActivationWizardReturnCode.Cancel
                'Make the Dialog Visible Again
                m_Dialog.Visible = True
            Case ActivationWizardReturnCode.LicenseChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseChanged)
            Case ActivationWizardReturnCode.LicenseChangePending
                'The activation process has completed part of the activation, but the license is not available yet
                CloseDialog(ActivationDialogCloseMode.NormalClose)
            Case ActivationWizardReturnCode.LicenseSystemChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseSystemChanged)
                g_Context.DisplayAppMessage(m_Localizer.Message("LicenseSystemHasBeenChanged"))
            Case Else
                CloseDialog(ActivationDialogCloseMode.NormalClose)
        End Select

    End Sub

    ''' <summary>
    ''' Clears the stored pending request, if any, and rebuilds the dialog in place. The state then
    ''' comes from the license tests in UpdateDialog_DetermineDialogState, and the dialog does not
    ''' close.
    ''' </summary>
    Private Sub ResetPendingRequest()

        If Not m_PendingRequest Is Nothing Then m_PendingRequest.ClearPendingRequest()
        m_PendingRequest = Nothing
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' A MaxBorrowDays of zero or less raises an exception, which Dialog_LicenseAction shows as an
    ''' error while the dialog stays open. This routine closes through m_Dialog.Close rather than
    ''' CloseDialog, so it sets the return code itself first.
    ''' </summary>
    Private Sub BorrowCheckOutLicense()
        If m_License.MaxBorrowDays <= 0 Then
            Throw New Exception(m_Localizer.Message("BorrowingNotAllowed"))
        End If

        Select Case BorrowDialog.DisplayDialog(m_Dialog, m_License)
            Case BorrowDialog.BorrowResult.Success
                m_DialogReturnCode = ActivationDialogCloseMode.CloseLicenseChanged
                m_Dialog.Close()
            ' If borrowing succeeded or failed but the license died, the caller gets
            ' CloseLicenseReturned and therefore RestartRequired.
            Case BorrowDialog.BorrowResult.SuccessAndLicenseDied
                m_DialogReturnCode = ActivationDialogCloseMode.CloseLicenseReturned
                m_Dialog.Close()
            Case BorrowDialog.BorrowResult.FailedAndLicenseDied
                m_DialogReturnCode = ActivationDialogCloseMode.CloseLicenseReturned
                m_Dialog.Close()
            ' Cancel, or a failed borrow that left the license usable, keeps the dialog open and
            ' unchanged.
            Case BorrowDialog.BorrowResult.Cancel, BorrowDialog.BorrowResult.FailedLicenseStillGood
                'No Action Required
            Case Else
                ' Any other BorrowResult value raises an exception that Dialog_LicenseAction
                ' reports.
                Throw New ArgumentOutOfRangeException("BorrowResult")
        End Select
    End Sub

    Private Sub BorrowReturnLicense()

        ' PalFlex licenses take the Flexera return path. Every other license system, Cryptlex
        ' included, takes the Cryptlex path.
        If m_License.LicenseSystem = LicenseSystem.PalFlex Then
            BorrowReturnLicense_Flexera()
        Else
            BorrowReturnLicense_Cryptlex()
        End If

    End Sub

    ''' <summary>
    ''' The wait cursor is restored on both the normal path and the exception path. With no error
    ''' status, a license still borrowed after the call closes as CloseLicenseChanged, and one no
    ''' longer available closes as CloseLicenseReturned. With an error status, the dialog stays open
    ''' only if the license is still borrowed. An exception always ends with CloseLicenseReturned.
    ''' </summary>
    Private Sub BorrowReturnLicense_Flexera()
        Try
            Dim _ActionStatus As PalFlexEx.BorrowActionStatus = PalFlexEx.BorrowActionStatus.None
            Dim _LicenseStillBorrowed As Boolean = False

            m_Dialog.Cursor = Cursors.WaitCursor
            PalFlexEx.PFX8_ReturnConcurrentUserNetworkLicense(m_License.PalFlexInfo, _ActionStatus, _LicenseStillBorrowed)
            m_Dialog.Cursor = Cursors.Default

            If _ActionStatus = PalFlexEx.BorrowActionStatus.None Then
                If _LicenseStillBorrowed Then
                    g_Context.DisplayFormMessage(m_Dialog, m_Localizer.Message("LicenseSuccessfullyReturned"))
                    CloseDialog(ActivationDialogCloseMode.CloseLicenseChanged)
                Else
                    g_Context.DisplayFormMessage(m_Dialog, m_Localizer.Message("LicenseSuccessfullyReturnedButUnavailable",
                                                               ProductInfo.ProductName(m_License.CallingProduct)))
                    CloseDialog(ActivationDialogCloseMode.CloseLicenseReturned)
                End If
            Else
                If _LicenseStillBorrowed Then
                    g_Context.DisplayFormMessage(m_Dialog, m_Localizer.Message("LicenseCouldNotBeReturned") & vbCrLf &
                                      LicenseUtilities.BorrowActionStatusText_Flexera(_ActionStatus))
                Else
                    g_Context.DisplayFormMessage(m_Dialog,
                                                 m_Localizer.Message("LicenseCouldNotBeReturned") & vbCrLf &
                                                 LicenseUtilities.BorrowActionStatusText_Flexera(_ActionStatus) & vbCrLf &
                                                 m_Localizer.Message("CurrentSessionMustEnd"))

                    CloseDialog(ActivationDialogCloseMode.CloseLicenseReturned)
                End If

            End If

        Catch ex As Exception
            m_Dialog.Cursor = Cursors.Default
            g_Context.DisplayFormError(m_Dialog,
                                       m_Localizer.Message("LicenseCouldNotBeReturned") & vbCrLf & ex.Message & vbCrLf &
                                       m_Localizer.Message("SessionMustEnd", ProductInfo.ProductName(m_License.CallingProduct)))

            CloseDialog(ActivationDialogCloseMode.CloseLicenseReturned)
        End Try

    End Sub

    ''' <summary>
    ''' Uses the PalCryptEx call and status text, with the same mapping from action status and
    ''' borrowed flag to close modes as the Flexera path.
    ''' </summary>
    Private Sub BorrowReturnLicense_Cryptlex()
        Try
            Dim _ActionStatus As PalCryptEx.BorrowActionStatus = PalCryptEx.BorrowActionStatus.None
            Dim _LicenseStillBorrowed As Boolean = False

            m_Dialog.Cursor = Cursors.WaitCursor
            PalCryptEx.PCT8_ReturnConcurrentUserNetworkLicense(m_License.PalFlexInfo, _ActionStatus, _LicenseStillBorrowed)
            m_Dialog.Cursor = Cursors.Default

            If _ActionStatus = PalCryptEx.BorrowActionStatus.None Then
                If _LicenseStillBorrowed Then
                    g_Context.DisplayFormMessage(m_Dialog, m_Localizer.Message("LicenseSuccessfullyReturned"))
                    CloseDialog(ActivationDialogCloseMode.CloseLicenseChanged)
                Else
                    g_Context.DisplayFormMessage(m_Dialog, m_Localizer.Message("LicenseSuccessfullyReturnedButUnavailable",
                                                               ProductInfo.ProductName(m_License.CallingProduct)))
                    CloseDialog(ActivationDialogCloseMode.CloseLicenseReturned)
                End If
            Else
                If _LicenseStillBorrowed Then
                    g_Context.DisplayFormMessage(m_Dialog, m_Localizer.Message("LicenseCouldNotBeReturned") & vbCrLf &
                                      LicenseUtilities.BorrowActionStatusText_Cryptlex(_ActionStatus))
                Else
                    g_Context.DisplayFormMessage(m_Dialog,
                                                 m_Localizer.Message("LicenseCouldNotBeReturned") & vbCrLf &
                                                 LicenseUtilities.BorrowActionStatusText_Cryptlex(_ActionStatus) & vbCrLf &
                                                 m_Localizer.Message("CurrentSessionMustEnd"))

                    CloseDialog(ActivationDialogCloseMode.CloseLicenseReturned)
                End If

            End If

        Catch ex As Exception
            m_Dialog.Cursor = Cursors.Default
            g_Context.DisplayFormError(m_Dialog,
                                       m_Localizer.Message("LicenseCouldNotBeReturned") & vbCrLf & ex.Message & vbCrLf &
                                       m_Localizer.Message("SessionMustEnd", ProductInfo.ProductName(m_License.CallingProduct)))

            CloseDialog(ActivationDialogCloseMode.CloseLicenseReturned)
        End Try
    End Sub
    ''' <summary>
    ''' Repairs by fulfillment ID. Success closes with CloseLicenseChanged, so the caller refreshes
    ''' the license.
    ''' </summary>
    Private Sub RepairLicense()
        Try
            m_Dialog.Cursor = Cursors.WaitCursor
            ActAppUtil.Repair(m_License.FulfillmentID)
            m_Dialog.Cursor = Cursors.Default
            g_Context.DisplayFormMessage(m_Dialog, m_Localizer.Message("RepairSuccessful"))
            CloseDialog(ActivationDialogCloseMode.CloseLicenseChanged)
        Catch ex As Exception
            m_Dialog.Cursor = Cursors.Default
            g_Context.DisplayFormError(m_Dialog, m_Localizer.Message("RepairFailed"))
            'Leave dialog open in the case of a failed repair.
        End Try
    End Sub

    ''' <summary>
    ''' Cancel restores the dialog. LicenseChanged and LicenseSystemChanged close the dialog first
    ''' and then show a message, so the message appears with the dialog already hidden.
    ''' </summary>
    Private Sub SelectLicense()

        'Make the Dialog Invisible While the UserAccount Dialog is up
        m_Dialog.Visible = False

        'Perform the Requested Action
        Select Case SelectLicenseDialogController.Display(m_License)
            Case SelectLicenseReturnCode.Cancel
                'Make the Dialog Visible Again
                m_Dialog.Visible = True
                Return
            Case SelectLicenseReturnCode.LicenseChanged
                'Close the dialog
                CloseDialog(ActivationDialogCloseMode.CloseLicenseChanged)
                'Notify the user of the action
                g_Context.DisplayAppMessage(m_Localizer.Message("LicenseHasBeenChanged"))
            Case SelectLicenseReturnCode.LicenseSystemChanged
                'Close the dialog
                CloseDialog(ActivationDialogCloseMode.CloseLicenseSystemChanged)
                g_Context.DisplayAppMessage(m_Localizer.Message("LicenseSystemHasBeenChanged"))
        End Select

    End Sub

    'Cryptlex Trials.
    Private Sub StartTrial()

        ' Trial requests are always new, and the results map the same way as in ActivateLicense.
        Dim _Request As ActivationRequest = New ActivationRequest(ActivationRequestType.LicenseCryptlexTrialActivation, m_License, m_Context)

        'Make the Dialog Invisible While the UserAccount Dialog is up
        m_Dialog.Visible = False


        'Perform the Requested Action
        Select Case ActWizardController.Display(_Request)
            Case ActivationWizardReturnCode.Cancel
                'Make the Dialog Visible Again
                m_Dialog.Visible = True
            Case ActivationWizardReturnCode.LicenseChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseChanged)
            Case ActivationWizardReturnCode.LicenseChangePending
                'The activation process has completed part of the activation, but the license is not available yet
                CloseDialog(ActivationDialogCloseMode.NormalClose)
            Case ActivationWizardReturnCode.LicenseSystemChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseSystemChanged)
                g_Context.DisplayAppMessage(m_Localizer.Message("LicenseSystemHasBeenChanged"))
            Case Else
                CloseDialog(ActivationDialogCloseMode.NormalClose)
        End Select

    End Sub
    ''' <summary>
    ''' Reached only from the ExtendCryptlexTrial advanced command, not from the license action
    ''' buttons. Results map the same way as in StartTrial.
    ''' </summary>
    Private Sub ExtendTrial()

        Dim _Request As ActivationRequest = New ActivationRequest(ActivationRequestType.LicenseCryptlexTrialExtension, m_License, m_Context)

        'Make the Dialog Invisible While the UserAccount Dialog is up
        m_Dialog.Visible = False

        'Perform the Requested Action
        Select Case ActWizardController.Display(_Request)
            Case ActivationWizardReturnCode.Cancel
                'Make the Dialog Visible Again
                m_Dialog.Visible = True
            Case ActivationWizardReturnCode.LicenseChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseChanged)
            Case ActivationWizardReturnCode.LicenseChangePending
                'The activation process has completed part of the activation, but the license is not available yet
                CloseDialog(ActivationDialogCloseMode.NormalClose)
            Case ActivationWizardReturnCode.LicenseSystemChanged
                CloseDialog(ActivationDialogCloseMode.CloseLicenseSystemChanged)
                g_Context.DisplayAppMessage(m_Localizer.Message("LicenseSystemHasBeenChanged"))
            Case Else
                CloseDialog(ActivationDialogCloseMode.NormalClose)
        End Select

    End Sub

    '==============================================
    Public Sub ViewLicenseInformation()
        ' Builds a diagnostic text file in the temp folder and opens it. Sections are added in
        ' this order: the Cryptlex status from "--status", the two Flexera environment variables,
        ' the trusted storage info, and the full debug log.
        Dim _File As String = ""

        Dim _LicenseInfoFile As String = StringUtil.AddTrailingString(IO.Path.GetTempPath, "\") & "\PalLicenseInformation.txt"
        ' File.Delete raises no error when the file is missing. Deleting first makes the
        ' AppendAllText calls below start a fresh file.
        IO.File.Delete(_LicenseInfoFile)

        'Cryptlex License Status
        _File &= StrDup(23, " ") & "C R Y P T L E X    L I C E N S E S" & StrDup(23, " ") & vbCrLf
        ' The title line above is 23 spaces, 34 characters of title and 23 more spaces, 80 columns
        ' in all. The Cryptlex client's output for "--status" follows it.
        _File &= CryptlexLicenseUtilities.AdvancedCommand_Client(g_Context, "--status")


        'FLEXnet License Status
        _File &= vbCrLf & vbCrLf & StrDup(23, " ") & "F L E X E R A    L I C E N S E S" & StrDup(23, " ") & vbCrLf
        ' Section headings are a title between two rows of 80 asterisks.
        _File &= StrDup(80, "*") & vbCrLf & "Flex Environment Variables (Expected to be Blank)" & vbCrLf & StrDup(80, "*") & vbCrLf
        _File &= "LM_LICENSE_FILE = " & Environ("LM_LICENSE_FILE") & vbCrLf
        _File &= "GALVATOR_LICENSE_FILE = " & Environ("GALVATOR_LICENSE_FILE") & vbCrLf
        _File &= vbCrLf

        'Write the Current Access Section File
        IO.File.AppendAllText(_LicenseInfoFile, _File)

        ' _File is reassigned rather than appended to, because the earlier text was already
        ' written to disk.
        _File = StrDup(80, "*") & vbCrLf & "Local Trusted Storage" & vbCrLf & StrDup(80, "*") & vbCrLf
        _File &= ActAppUtil.TrustedStorageInfo
        _File &= vbCrLf
        IO.File.AppendAllText(_LicenseInfoFile, _File)

        ' The entire debug log file is read in one piece and copied to the end of the report.
        _File = IO.File.ReadAllText(g_DebugLog.LogFilePath)
        IO.File.AppendAllText(_LicenseInfoFile, _File)

        ' Process.Start on a .txt path opens it with whatever program is associated with that file
        ' type.
        Process.Start(_LicenseInfoFile)

    End Sub

    ''' <summary>
    ''' Asks for arguments, and blank or whitespace input does nothing. Arguments starting with
    ''' "--", such as "--status", go to the Cryptlex client. Anything else goes to
    ''' ActAppUtil.AdvancedCommand. The result is written to a temp file and opened.
    ''' </summary>
    Public Sub ExecuteLicenseCommand()
        Dim _TempPath As String = StringUtil.AddTrailingString(IO.Path.GetTempPath, "\") & "\PalLicenseCommand.txt"
        IO.File.Delete(_TempPath)

        Dim _Command = g_Context.DisplayFormInputBox(m_Dialog, m_Localizer.Message("EnterLicensingCommandArguments"), "")
        If String.IsNullOrWhiteSpace(_Command) Then
            Return
        Else
            ' Trimming happens before the prefix test, so " --status" is still routed to Cryptlex.
            _Command = _Command.Trim

            Dim _CommandResult As String
            If _Command.StartsWith("--") Then
                _CommandResult = CryptlexLicenseUtilities.AdvancedCommand_Client(g_Context, _Command)
            Else
                _CommandResult = ActAppUtil.AdvancedCommand(_Command)
            End If

            ' WriteAllText replaces any earlier contents of the file with this command's result.
            System.IO.File.WriteAllText(_TempPath, _CommandResult)
            Process.Start(_TempPath)

        End If

    End Sub

    '============ Code to support the LicenseDisplayDialog class. ==============
    Private WithEvents m_Dialog As LicenseDisplayDialog
    ''' <summary>
    ''' Starts at NotClosed. Handlers set it before hiding or closing the dialog, and DisplayDialog
    ''' turns a remaining NotClosed into NormalClose.
    ''' </summary>
    Private m_DialogReturnCode As ActivationDialogCloseMode
    Private m_Localizer As FormLocalizer

    Private m_License As License
    ''' <summary>
    ''' Set in the constructor and cleared by ResetPendingRequest. While it is set, the dialog shows
    ''' the pending state.
    ''' </summary>
    Private m_PendingRequest As ActivationRequest

    ''' <summary>
    ''' Supplies product name, version and product checks to the state routines, and is passed into
    ''' every new ActivationRequest.
    ''' </summary>
    Private m_Context As ProductContext

    '------------------ My Events -----------------------
    Private Sub Dialog_LicenseAction(ByVal p_Action As ClientLicenseAction) Handles m_Dialog.PerformLicenseAction
        ' Any exception from an action is shown as an error, and the dialog stays open unless that
        ' action had already hidden it.
        g_DebugLog.WriteText("User Action: " & p_Action.ToString)
        Try
            Select Case p_Action
                Case ClientLicenseAction.Purchase
                    PurchaseLicense()
                Case ClientLicenseAction.Renew
                    RenewLicense()
                Case ClientLicenseAction.ActivateExistingLicense
                    ActivateLicense(p_ResumePendingActivation:=False)
                ' Both activation buttons start the same new-activation wizard.
                Case ClientLicenseAction.ActivateNewLicense
                    ActivateLicense(p_ResumePendingActivation:=False)
                Case ClientLicenseAction.Deactivate
                    DeactivateLicense(p_ResumePendingActivation:=False)
                Case ClientLicenseAction.ResumePendingActivation
                    ActivateLicense(p_ResumePendingActivation:=True)
                Case ClientLicenseAction.ResetPendingActivation
                    ResetPendingRequest()
                Case ClientLicenseAction.ResumePendingDeactivation
                    DeactivateLicense(p_ResumePendingActivation:=True)
                Case ClientLicenseAction.ResetPendingDeactivation
                    ResetPendingRequest()
                Case ClientLicenseAction.BorrowCheckOut
                    BorrowCheckOutLicense()
                Case ClientLicenseAction.BorrowReturn
                    BorrowReturnLicense()
                Case ClientLicenseAction.Repair
                    RepairLicense()
                Case ClientLicenseAction.SelectLicense
                    SelectLicense()
                Case ClientLicenseAction.StartTrial
                    StartTrial()
                Case Else
                    ' An action without a case here is reported by name in a message instead of
                    ' failing.
                    g_Context.DisplayFormMessage(m_Dialog, "Unimplemeted Action: " & vbCrLf & p_Action.ToString)
            End Select

        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Only ExtendTrial among these commands can set a close mode. The others just produce output,
    ''' and their errors are shown while the dialog stays open.
    ''' </summary>
    Private Sub Dialog_PerformAdvancedCommand(ByVal p_Command As AdvancedCommand) Handles m_Dialog.PerformAdvancedCommand
        g_DebugLog.WriteText("User Action: " & p_Command.ToString)
        Try
            Select Case p_Command
                Case AdvancedCommand.ViewLicenseInformation
                    ViewLicenseInformation()
                Case AdvancedCommand.GetHostIDInformation
                    LicenseUtilities.ViewHostInformation()
                Case AdvancedCommand.ExecuteLicenseCommand
                    ExecuteLicenseCommand()
                Case AdvancedCommand.ExtendCryptlexTrial
                    ExtendTrial()
            End Select

        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try
    End Sub

    Private Sub Dialog_DialogClosedByUser() Handles m_Dialog.DialogClosedByUser
        ' A user close always reports NormalClose. The caller maps this to
        ' LicenseUnchanged.
        m_DialogReturnCode = ActivationDialogCloseMode.NormalClose

        ' Hiding the dialog ends the display in the same way CloseDialog does.
        m_Dialog.Visible = False
    End Sub

    ''' <summary>
    ''' Fills license info when no license system is active. The inner exception message carries a
    ''' "PalCryptlex" or "PalFLEXnet" prefix followed by a failure code. The prefix decides which
    ''' library is asked for the license to use, and the code is mapped to a FailureReason. Without
    ''' a checkout failure the result is Unknown with an Invalid source.
    ''' </summary>
    Private Shared Sub GetLicenseInfoFailure(p_Context As ProductContext, p_CheckoutFailure As Exception,
                                      ByRef p_LicenseInfo As PalFlexServerLicenseInfo)

        If Not p_CheckoutFailure Is Nothing Then
            'A checkout failure occurred. Check the type of license system and prepare the failure code.
            Dim _CryptlexError As Boolean? = p_CheckoutFailure.InnerException?.Message.StartsWith("PalCryptlex")
            Dim _FlexeraError As Boolean? = p_CheckoutFailure.InnerException?.Message.StartsWith("PalFLEXnet")
            Dim _ReturnText As String = p_CheckoutFailure.InnerException?.Message.Replace("PalFLEXnet", "").Replace("PalCryptlex", "")

            ' For example, "PalFLEXnetAllLicensesInUse" strips to "AllLicensesInUse", gives
            ' AllConcurrentLicensesInUse, and sets _FlexeraError, so the PalFlex lookup runs.
            Select Case _ReturnText
                ' BadDate and LicenseExpired both map to NoLicenseFound, and NoAvailableLicense
                ' and CertificateFileInvalid both map to InvalidLicense.
                Case "BadDate"
                    p_LicenseInfo.FailureReason = FailureReason.NoLicenseFound
                Case "LicenseExpired"
                    p_LicenseInfo.FailureReason = FailureReason.NoLicenseFound
                Case "AllLicensesInUse"
                    p_LicenseInfo.FailureReason = FailureReason.AllConcurrentLicensesInUse
                Case "RemoteAccessNotAllowed"
                    p_LicenseInfo.FailureReason = FailureReason.RemoteAccessNotAllowed
                Case "LicenseServerNotResponding"
                    p_LicenseInfo.FailureReason = FailureReason.CantReachNetworkServer
                Case "NoAvailableLicense"
                    p_LicenseInfo.FailureReason = FailureReason.InvalidLicense
                Case "CertificateFileInvalid"
                    p_LicenseInfo.FailureReason = FailureReason.InvalidLicense
                Case "ExpiredMaintenance"
                    p_LicenseInfo.FailureReason = FailureReason.MaintenanceExpired
                Case "InsufficientLicenseVersion"
                    p_LicenseInfo.FailureReason = FailureReason.InsufficientLicenseVersion
                Case "ServerOsNotAllowed"
                    p_LicenseInfo.FailureReason = FailureReason.ServerOSNotAllowed
                Case "VirtualMachineException"
                    p_LicenseInfo.FailureReason = FailureReason.VMNotAllowed
                Case "ObsoleteLicenseReturned"
                    p_LicenseInfo.FailureReason = FailureReason.LicenseObsolete
                Case "DeletedActivationLicenseReturned"
                    p_LicenseInfo.FailureReason = FailureReason.LicenseActivationDeleted
                Case "SuspendedLicenseReturned"
                    p_LicenseInfo.FailureReason = FailureReason.LicenseSuspended
                Case "RevokedLicenseReturned"
                    p_LicenseInfo.FailureReason = FailureReason.LicenseRevoked
                Case Else
                    p_LicenseInfo.FailureReason = FailureReason.Unknown
                    ' An unrecognized code keeps the outer exception's message as extra info, and
                    ' ConstructLicenseText_FailureReason appends it to the failure line.
                    p_LicenseInfo.FailureReasonExtraInfo = p_CheckoutFailure.Message
            End Select

            ' Cryptlex is tested first, so a message with the Cryptlex prefix never reaches the
            ' PalFlex lookup.
            If _CryptlexError Then
                PalCryptEx.PCT8_GetLicenseToUseVB(p_Context.ProductName, p_Context.Version.VersionString(), p_LicenseInfo)
            ElseIf _FlexeraError Then
                PalFlexEx.PFX8_GetLicenseToUseVB(p_Context.ProductName, p_Context.Version.VersionString(), p_LicenseInfo)
            Else
                p_LicenseInfo.Source = LicenseSource.Invalid
            End If

        Else
            p_LicenseInfo.FailureReason = FailureReason.Unknown
            p_LicenseInfo.Source = LicenseSource.Invalid
        End If

        ' Set on every path, whether or not a checkout failure was supplied.
        p_LicenseInfo.CanBeCheckedOut = False

    End Sub

End Class
