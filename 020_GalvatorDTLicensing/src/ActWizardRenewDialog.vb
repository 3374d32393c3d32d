Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' First step of a renewal: takes the renewal code (or a full activation ID) for the calling
''' licence. For a Cryptlex trial extension it shows the trial ID the extension is asked for.
''' </summary>
Friend Class ActWizardRenewDialog
    Inherits GalvatorDialog
    Implements IActWizardDialog

    Private m_Request As ActivationRequest
    Private m_IsTrialExtension As Boolean
    Private DXLabelPrompt As LabelControl
    Private PalTextRenewalCode As TextEdit

    Public Sub New(p_Request As ActivationRequest)
        MyBase.New(g_Context)
        m_Request = p_Request
        ' Only the Cryptlex trial-extension request type counts. That request takes no code from
        ' the user.
        m_IsTrialExtension = (m_Request.RequestType = ActivationRequestType.LicenseCryptlexTrialExtension)
        InitializeComponent()
        Localizer.SetWindowCaption(If(m_IsTrialExtension, "TrialReactivation", "Renewal"))
        If m_IsTrialExtension Then
            DXLabelPrompt.Text = Localizer.MiscText("TrialExtensionPrompt", m_Request.TrialID)
            ' The box shows the trial ID read-only, so OnOKClick has nothing to validate for a
            ' trial extension.
            PalTextRenewalCode.Text = m_Request.TrialID
            PalTextRenewalCode.Properties.ReadOnly = True
        Else
            ' If there is no calling licence, the null-conditional passes Nothing as the prompt
            ' argument instead of throwing.
            DXLabelPrompt.Text = Localizer.MiscText("RenewalCodePrompt", m_Request.CallingLicense?.ActivationID)
            ' A code stored earlier, for example when the user comes back to this step, is shown
            ' again.
            If m_Request.RenewalCode IsNot Nothing Then PalTextRenewalCode.Text = m_Request.RenewalCode
        End If
        OKButtonText = g_Context.CommonString(CommonString.ButtonNext)
    End Sub

    Private Sub InitializeComponent()
        DXLabelPrompt = New LabelControl With {.Dock = DockStyle.Top, .AutoSizeMode = LabelAutoSizeMode.Vertical}
        PalTextRenewalCode = New TextEdit With {.Name = "PalTextRenewalCode", .Dock = DockStyle.Bottom}
        DXPanelMain.Controls.Add(DXLabelPrompt)
        DXPanelMain.Controls.Add(PalTextRenewalCode)
        ClientSize = New Size(480, 140)
    End Sub

    Public Function Display() As ActivationWizardReturnCode Implements IActWizardDialog.Display
        g_Context.DisplayModalDialog(Me)
        ' Any close other than OK, including the window's close box, counts as Cancel.
        If DialogResult <> DialogResult.OK Then Return ActivationWizardReturnCode.Cancel
        ' Runs only after OnOKClick has accepted the code. The stored value is pre-processed the
        ' same way as the validated text and then upper-cased.
        If Not m_IsTrialExtension Then m_Request.RenewalCode = LicenseUtilities.PreprocessIDCode(PalTextRenewalCode.Text).ToUpperInvariant
        Return ActivationWizardReturnCode.NextDialog
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        Dim l_Error As String = Nothing
        ' The text is checked after pre-processing but before upper-casing. A non-Nothing result
        ' is the message to show.
        If Not m_IsTrialExtension Then l_Error = m_Request.ValidateRenewalCode(LicenseUtilities.PreprocessIDCode(PalTextRenewalCode.Text), True)
        If l_Error IsNot Nothing Then g_Context.DisplayFormError(Me, l_Error, PalTextRenewalCode)
        ' DialogResult None keeps the dialog open so the code can be corrected. OK lets Display go
        ' on to the next step.
        DialogResult = If(l_Error Is Nothing, DialogResult.OK, DialogResult.None)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        g_Context.DisplayHelp()
    End Sub
End Class
