' Shows a dialog with three check boxes, one for each ClearDataItem flag. The caller presets the
' boxes with SetDialogState and reads them back with GetDialogState. Pressing OK runs
' ValidateDialog, which requires at least one checked box and a confirmed query before the dialog
' can close with OK.
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Public Class ClearAtRiskDataDialog
    : Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IClearAtRiskDataDialog

    ''' <summary>
    ''' Used for the error message, the confirmation query and help. The same context is also passed
    ''' to the base dialog.
    ''' </summary>
    Private m_Context As RiskContext

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()

        Me.Text = Localizer.WindowCaption
        Localizer.SetControlText(DXGroupItemsToClear)
        Localizer.SetControlText(PalTLPCheckSimResults)
        Localizer.SetControlText(PalTLPCheckSettings)
        Localizer.SetControlText(PalTLPCheckFitDefinitions)
    End Sub

    ''' <summary>
    ''' Each box mirrors one flag, and flags other than these three are ignored. For example,
    ''' SimulationResults Or Settings checks the first two boxes and clears the third.
    ''' </summary>
    Public Sub SetDialogState(ByVal p_ItemsToClear As ClearDataItem) Implements MainUI.IClearAtRiskDataDialog.SetDialogState
        PalTLPCheckSimResults.Checked = p_ItemsToClear.HasFlag(ClearDataItem.SimulationResults)
        PalTLPCheckSettings.Checked = p_ItemsToClear.HasFlag(ClearDataItem.Settings)
        PalTLPCheckFitDefinitions.Checked = p_ItemsToClear.HasFlag(ClearDataItem.FitDefinitions)
    End Sub

    Public Sub GetDialogState(ByRef p_ItemsToClear As ClearDataItem) Implements MainUI.IClearAtRiskDataDialog.GetDialogState
        ' The value is reset first so the result replaces the incoming value instead of merging
        ' with it. With no box checked the result is 0.
        p_ItemsToClear = 0
        If PalTLPCheckSimResults.Checked Then
            p_ItemsToClear = p_ItemsToClear Or ClearDataItem.SimulationResults
        End If
        If PalTLPCheckSettings.Checked Then
            p_ItemsToClear = p_ItemsToClear Or ClearDataItem.Settings
        End If
        If PalTLPCheckFitDefinitions.Checked Then
            p_ItemsToClear = p_ItemsToClear Or ClearDataItem.FitDefinitions
        End If
    End Sub

    Public Function ValidateDialog() As Boolean Implements MainUI.IClearAtRiskDataDialog.ValidateDialog
        If Not PalTLPCheckSimResults.Checked And
        Not PalTLPCheckSettings.Checked And
        Not PalTLPCheckFitDefinitions.Checked Then
            Dim ErrMsg = Localizer.Message("ChooseAtLeastOneItem")
            m_Context.DisplayFormError(Me, ErrMsg)
            Return False
        End If

        Dim Msg = Localizer.Message("Confirmation")
        ' Cancelling the confirmation keeps the dialog open, the same as an empty selection does.
        If Not m_Context.DisplayAppOKCancelQuery(Msg) Then
            Return False
        End If

        Return True
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult.None keeps the form open so the user can change the choices. This line runs
        ' after the base handler, so it sets the final result.
        Me.DialogResult = If(ValidateDialog(), Windows.Forms.DialogResult.OK, Windows.Forms.DialogResult.None)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        m_Context.DisplayHelp(HelpContext.DlgClearAtRiskData)
    End Sub
End Class
