' Runs a license activation or deactivation request automatically inside a modal dialog and
' reports to the wizard what should happen next. Display opens the dialog, and a timer tick starts
' the attempt once it is showing. The attempt calls FulfillAutomaticRequest, sets the dialog state
' and result code, and writes a status message. UpdateDialog then enables the retry, change-ID and
' manual controls only after a failure. The result starts as Cancel and is changed by a successful
' attempt, or by the change-ID and manual buttons, which close the dialog with OK.
Imports DevExpress.XtraEditors

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Friend Class ActWizardAutomaticDialog
  Inherits GalvatorDialog
  Implements IActWizardDialog

  ''' <summary>
  ''' Decides which fallback controls UpdateDialog enables; only ActivationFailed enables them.
  ''' </summary>
  Private Enum DialogState
    ActivationInProgress
    ActivationSuceeded
    ActivationFailed
  End Enum

#Region "Member Variables"
  Private m_Request As ActivationRequest
  ''' <summary>
  ''' True for activation, renewal, trial activation and trial extension; every other request type
  ''' is handled as a deactivation.
  ''' </summary>
  Private m_IsActivation As Boolean

  Private m_DialogState As DialogState

  ''' <summary>
  ''' Returned by Display; it stays Cancel unless a success or a button sets it, so closing through
  ''' Cancel reports Cancel.
  ''' </summary>
  Private m_Result As ActivationWizardReturnCode
#End Region

#Region "Constructors"
  Public Sub New(p_Request As ActivationRequest)
    MyBase.New(g_Context)

    InitializeComponent()

    m_Request = p_Request
    m_IsActivation = (((m_Request.RequestType = ActivationRequestType.LicenseActivation) Or
        (m_Request.RequestType = ActivationRequestType.LicenseRenewal)) Or
        (m_Request.RequestType = ActivationRequestType.LicenseCryptlexTrialActivation) Or
        (m_Request.RequestType = ActivationRequestType.LicenseCryptlexTrialExtension))

    m_DialogState = DialogState.ActivationInProgress
    m_Result = ActivationWizardReturnCode.Cancel

    Dim l_CaptionText As String
    ' The same caption key is also passed to the manual button and the retry label texts.
    If m_IsActivation Then l_CaptionText = "Activation" Else l_CaptionText = "Deactivation"
    If (m_Request.RequestType = ActivationRequestType.LicenseCryptlexTrialActivation) Then
      Localizer.SetWindowCaption("TrialActivation")
    ElseIf (m_Request.RequestType = ActivationRequestType.LicenseCryptlexTrialExtension) Then
      Localizer.SetWindowCaption("TrialReactivation")
    Else
      Localizer.SetWindowCaption(l_CaptionText)
    End If

    Localizer.SetControlText(DXButtonRetry)
    Localizer.SetControlText(DXButtonChangeID)
    Localizer.SetControlText(DXButtonManual, l_CaptionText)
    DXLabelRetry.Text = " - " + Localizer.ControlText(DXLabelRetry, l_CaptionText)
    DXLabelChangeID.Text = " - " + Localizer.ControlText(DXLabelChangeID)

    DXButtonChangeID.Visible = m_IsActivation
    DXLabelChangeID.Visible = m_IsActivation

    DXLabelManual.Text = " - " + Localizer.ControlText(DXLabelManual)

    CancelButtonText = g_Context.CommonString(CommonString.Cancel)
    OKButtonVisible = False

  End Sub
#End Region

#Region "Public Functions"

  Public Function Display() As ActivationWizardReturnCode Implements IActWizardDialog.Display

    ' Holding Ctrl and Shift when Display is called skips the automatic attempt: the timer is
    ' never started, and the dialog opens in the failed state so the user can retry or go manual.
    If My.Computer.Keyboard.CtrlKeyDown And My.Computer.Keyboard.ShiftKeyDown Then
      m_DialogState = DialogState.ActivationFailed
      DXMemoStatusInfo.Text = If(m_IsActivation, "Automatic activation was bypassed.", "Automatic deactivation was bypassed.")
      UpdateDialog()
    Else

      UpdateDialog()
      ' Starting through the timer lets the modal dialog appear before the blocking request runs.
      TimerDelay.Enabled = True
    End If
    ' Blocks until the dialog closes, so m_Result holds whatever the attempt or a button last set.
    g_Context.DisplayModalDialog(Me)

    Return m_Result
  End Function

#End Region

#Region "Private Functions"

  Private Sub UpdateDialog()

    ' Controls stay disabled while an attempt is in progress and after success, so no second
    ' attempt can be started then.
    Dim l_EnableControls As Boolean = (m_DialogState = DialogState.ActivationFailed)
    DXButtonRetry.Enabled = l_EnableControls
    DXLabelRetry.Enabled = l_EnableControls

    ' Trial requests hide the change-ID controls; all other request types show them.
    If Not (m_Request.RequestType = ActivationRequestType.LicenseCryptlexTrialActivation Or m_Request.RequestType = ActivationRequestType.LicenseCryptlexTrialExtension) Then
      DXButtonChangeID.Visible = True
      DXLabelChangeID.Visible = True
      DXButtonChangeID.Enabled = l_EnableControls
      DXLabelChangeID.Enabled = l_EnableControls
    Else
      DXButtonChangeID.Visible = False
      DXLabelChangeID.Visible = False
    End If

    DXButtonManual.Enabled = l_EnableControls
    DXLabelManual.Enabled = l_EnableControls

  End Sub
#End Region

  Private Sub AttemptAutomaticActivationOrDeactivation()

    Dim l_Message As String = Nothing
    Dim l_LicenseSystemChanged As Boolean

    Try

      m_DialogState = DialogState.ActivationInProgress
      ' Cursor, status text and Refresh come before the blocking call so the message is painted
      ' before the UI thread is busy.
      Me.Cursor = Cursors.WaitCursor

      If m_IsActivation Then
        l_Message = Localizer.MiscText("ActivatingLicense", m_Request.ActivationID)
      Else
        l_Message = Localizer.MiscText("DeactivatingLicense", m_Request.ActivationID)
      End If
      DXMemoStatusInfo.Text = l_Message

      UpdateDialog()
      Refresh()

      ' Any exception thrown here falls into a Catch block, leaving the state failed and the
      ' result Cancel.
      m_Request.FulfillAutomaticRequest()

      g_DebugLog.WriteText("Sucess", False)

      m_DialogState = DialogState.ActivationSuceeded

      ' With no calling license this is Nothing, so the comparison below is false and the result
      ' is LicenseChanged.
      Dim UnlicensedSystem As LicenseSystem = If(m_Request.CallingLicense?.LicenseSystem, Nothing)
      Dim ActivatedSystem As LicenseSystem = m_Request.LicenseSystem

      ' Example: if the calling license is on system A and the request ends on system B, the
      ' result is LicenseSystemChanged; if both are on A, it is LicenseChanged.
      l_LicenseSystemChanged = (UnlicensedSystem <> Nothing AndAlso UnlicensedSystem <> ActivatedSystem)
      If l_LicenseSystemChanged Then
        m_Result = ActivationWizardReturnCode.LicenseSystemChanged
      Else
        m_Result = ActivationWizardReturnCode.LicenseChanged

      End If

      If m_IsActivation Then
        l_Message = Localizer.MiscText("AutomaticActivationSuccessful")
      Else
        l_Message = Localizer.MiscText("AutomaticDeactivationSuccessful")
      End If

    Catch Ex As ActivationCannotBeUsedException

      ' This exception type is caught before the general one; its message carries no hint to try
      ' the manual route.
      m_DialogState = DialogState.ActivationFailed
      m_Result = ActivationWizardReturnCode.Cancel

      g_DebugLog.WriteText("Failure: " + Ex.Message, False)

      l_Message = Localizer.MiscText("AutomaticActivationSuccessful")
      l_Message += vbCrLf + Ex.Message
      l_Message += vbCrLf + vbCrLf + Localizer.MiscText("IfYouNeedHelp")

    Catch Ex As Exception

      ' Every other failure appends a manual-activation or manual-deactivation hint that matches
      ' the request direction.
      m_DialogState = DialogState.ActivationFailed
      m_Result = ActivationWizardReturnCode.Cancel

      g_DebugLog.WriteText("Failure: " + Ex.Message, False)

      If m_IsActivation Then
        l_Message = Localizer.MiscText("AutomaticActivationFailed")
      Else
        l_Message = Localizer.MiscText("AutomaticDeactivationFailed")
      End If
      l_Message += vbCrLf + Ex.Message
      l_Message += vbCrLf + If(m_IsActivation, Localizer.MiscText("TryManualActivation"), Localizer.MiscText("TryManualDeactivation"))

      l_Message += vbCrLf + vbCrLf + Localizer.MiscText("IfYouNeedHelp")

    Finally

      ' Runs on both success and failure, so the wait cursor never stays.
      Me.Cursor = Cursors.Default
    End Try

    ' Success and failure messages are both shown here, after the Try block ends.
    DXMemoStatusInfo.Text = l_Message

    UpdateDialog()
  End Sub

  Private Sub TimerDelay_Tick(sender As Object, e As EventArgs) Handles TimerDelay.Tick
    ' Disabling the timer first makes the tick start exactly one attempt.
    TimerDelay.Enabled = False
    AttemptAutomaticActivationOrDeactivation()
  End Sub

  Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
    g_Context.DisplayHelp()
  End Sub

#Region "Button Handlers"

  Private Sub DXButtonRetry_Click(sender As Object, e As EventArgs) Handles DXButtonRetry.Click
    ' Reruns the same request object and resets the state to in progress.
    AttemptAutomaticActivationOrDeactivation()
  End Sub

  Private Sub DXButtonChangeID_Click(sender As Object, e As EventArgs) Handles DXButtonChangeID.Click
    ' Closing with OK makes Display return PreviousDialog so the wizard can go back for another
    ' ID.
    m_Result = ActivationWizardReturnCode.PreviousDialog
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
  End Sub

  Private Sub DXButtonActivateManually_Click(sender As Object, e As EventArgs) Handles DXButtonManual.Click
    ' Display returns NextDialog so the wizard moves on to the manual route.
    m_Result = ActivationWizardReturnCode.NextDialog
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
  End Sub

#End Region

End Class
