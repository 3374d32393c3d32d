' Shows a localized warning for one of three optimization cases, with a "don't show again" check
' box. The constructor maps the WhichWarning value to a message key for the label and sets the OK
' text; once the dialog closes, GetDialogState reports the check box state.
Imports Galvator.Evolver.Main
Imports Galvator.DT.Core

Public Class OptimizationWarningDialog


    ''' <summary>
    ''' There is no constructor with no arguments.
    ''' </summary>
    Public Enum WhichWarning As Integer
        AdjustableCells
        LinearConstraints
        LinearProblem
    End Enum

    Public Sub New(ByVal p_Context As EvolverContext, _
                   ByVal p_WhichWarning As WhichWarning)
        MyBase.New(p_Context)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        Dim strMessageEntry As String = Nothing

        ' Each case uses the member's own name as the localizer key; any other value leaves the
        ' key Nothing.
        Select Case p_WhichWarning
            Case WhichWarning.AdjustableCells
                strMessageEntry = "AdjustableCells"
            Case WhichWarning.LinearConstraints
                strMessageEntry = "LinearConstraints"
            Case WhichWarning.LinearProblem
                strMessageEntry = "LinearProblem"
        End Select
        Localizer.SetControlText(Me.PalTLPLabelTextMessage, strMessageEntry, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(Me.PalTLPCheckEditDontShowAgain, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.DXButtonOK.Text = p_Context.CommonString(CommonString.OK, Nothing, Nothing, Nothing)

    End Sub

    Public Sub GetDialogState(ByRef p_DisplayWarningAgain As Boolean)
        p_DisplayWarningAgain = Me.PalTLPCheckEditDontShowAgain.Checked
    End Sub

    Protected Sub OnOkClick(ByVal s As Object, ByVal e As System.EventArgs) Handles DXButtonOK.Click
        ' Setting DialogResult closes a form shown with ShowDialog.
        Me.DialogResult = DialogResult.OK
    End Sub


End Class
