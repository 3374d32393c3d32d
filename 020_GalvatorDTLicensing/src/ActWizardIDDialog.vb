Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
''' <summary>
''' Wizard step that asks for the activation ID. The request is only changed when the dialog closes
''' with OK, so cancelling leaves any earlier ID in place.
''' </summary>
Friend Class ActWizardIDDialog
    Inherits GalvatorDialog
    Implements IActWizardDialog

    'the request that is being added to
    Private m_Request As ActivationRequest

    'standard constructor
    Public Sub New(ByVal p_Request As ActivationRequest)
        MyBase.New(Globals.g_Context)     'must call
        InitializeComponent()

        'save key settings
        m_Request = p_Request

        'set control specific text
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXLabelPrompt, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(DXLabelActivationID, Nothing, Nothing, Nothing, Nothing, Nothing)
        OKButtonText = Globals.g_Context.CommonString(CommonString.ButtonNext, Nothing, Nothing, Nothing)
    End Sub

    'display dialog and process result
    Public Function Display() As ActivationWizardReturnCode Implements IActWizardDialog.Display

        'special case if there is already an activation ID
        If m_Request.ActivationID IsNot Nothing Then
            ' Prefills the box with the ID already on the request, so stepping back to this page
            ' shows what was entered before.
            PalTextActivationID.Text = m_Request.ActivationID
        End If

        'run the dialog
        Globals.g_Context.DisplayModalDialog(Me, Nothing, Nothing)

        'process result and provide return code
        Select Case Me.DialogResult
            ' OK is only reached after ValidateDialog passed, because OnOKClick sets DialogResult
            ' to None on any error and the form stays open.
            Case System.Windows.Forms.DialogResult.OK
                'set result data
                m_Request.ActivationID = LicenseUtilities.PreprocessIDCode(PalTextActivationID.Text)
                Return ActivationWizardReturnCode.NextDialog
            Case Else
                Return ActivationWizardReturnCode.Cancel
        End Select
    End Function

    'check data entered is ok - return true if it is - provides error messages
    Private Function ValidateDialog() As Boolean

        'get the activation ID safely formatted
        Dim l_ID As String = LicenseUtilities.PreprocessIDCode(PalTextActivationID.Text).ToUpperInvariant
        'check the activation ID for errors
        Dim l_Error As String = m_Request.ValidateActivationID(l_ID)

        ' ValidateActivationID returns Nothing for a valid ID, otherwise the message to show.
        If l_Error Is Nothing Then
            'no error
            Return True
        Else
            'error message required
            Globals.g_Context.DisplayFormError(Me, l_Error, PalTextActivationID, Nothing, Nothing, -1)
            ' DialogResult stays None, so the user can correct the ID without leaving the page.
            Return False
        End If
    End Function

    'handles help click button
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
       Globals.g_Context.DisplayHelp()
    End Sub

    'handles OK click button
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)

        'verify dialog data is good and process the apps
        Me.DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub
End Class
