' Shows a modal dialog that edits a DefaultParameterOptions object in place: its truncation
' strategy and its shift factor. Display creates the dialog, shows it and disposes it.
' DisplayDialog first loads the settings into checkboxes with SetDialogState, then shows the
' dialog, and writes back through GetDialogState only on OK, so cancelling leaves the settings
' untouched. UpdateDialog enables the three truncation-kind checkboxes only while truncation is
' checked and not disabled. m_PreventEvents stops the CheckedChanged handler from reacting to
' programmatic changes.
Imports DevExpress.XtraEditors

Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

Public Class DefaultParameterOptionsDialog
    Inherits GalvatorDialog

#Region "Class Variables"
    Private m_Context As RiskContext
    Private m_PreventEvents As Boolean
    Private m_DisableTruncationOption As Boolean = False
#End Region

#Region "Startup, Dialog, Cleanup"
    Public Shared Function Display(p_Context As RiskContext, p_Parent As Form, p_Settings As DefaultParameterOptions, p_DisableTruncationOptions As Boolean) As Boolean

        Using l_dialog As New DefaultParameterOptionsDialog(p_Context, p_DisableTruncationOptions)
            Return l_dialog.DisplayDialog(p_Parent, p_Settings)
        End Using

    End Function

    Public Sub New(p_Context As RiskContext, p_DisableTruncationOptions As Boolean)
        MyBase.New(p_Context)

        m_Context = p_Context
        m_DisableTruncationOption = p_DisableTruncationOptions

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

        Localizer.SetControlText(DXGroupWithLayoutTable, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPCheckTruncation, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPCheckValues, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPCheckValuesPS, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPCheckPercentiles, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlText(PalTLPCheckShiftFactor, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public Function DisplayDialog(p_Parent As Form, p_Settings As DefaultParameterOptions) As Boolean
        'fill out the displayed objects with the passed in parameters
        SetDialogState(p_Settings)

        If m_Context.DisplayModalDialog(Me, p_Parent, Nothing) <> DialogResult.OK Then Return False

        GetDialogState(p_Settings)
        Return True
    End Function

    Private Sub SetDialogState(p_Settings As DefaultParameterOptions)
        m_PreventEvents = True

        If (Not m_DisableTruncationOption) Then
            'Truncation
            PalTLPCheckTruncation.Checked = p_Settings.Truncation <> DistributionTruncation.None
            ' Values is checked for every mode other than Percentile and ValuePS, including None.
            ' So None shows truncation unchecked but Values preselected, and Values becomes the
            ' default kind if the user turns truncation on.
            PalTLPCheckValues.Checked = p_Settings.Truncation <> DistributionTruncation.Percentile And p_Settings.Truncation <> DistributionTruncation.ValuePS
            PalTLPCheckValuesPS.Checked = p_Settings.Truncation = DistributionTruncation.ValuePS
            PalTLPCheckPercentiles.Checked = p_Settings.Truncation = DistributionTruncation.Percentile
        Else
            ' Only the master box is forced off here; the kind boxes keep their designer state.
            ' Because truncation is unchecked, GetDialogState will write None.
            PalTLPCheckTruncation.Checked = False
            PalTLPCheckTruncation.Enabled = False
            PalTLPCheckValues.Enabled = False
            PalTLPCheckValuesPS.Enabled = False
            PalTLPCheckPercentiles.Enabled = False
        End If
    
        'Shift Factor
        PalTLPCheckShiftFactor.Checked = p_Settings.ShiftFactor

        m_PreventEvents = False
        ' The flag is cleared first so UpdateDialog runs fully; it applies the enable states that
        ' the suppressed CheckedChanged handler would otherwise have set.
        UpdateDialog()
    End Sub

    Private Sub GetDialogState(p_Settings As DefaultParameterOptions)
        'Assign Truncation Strategy
        p_Settings.Truncation = DistributionTruncation.None
        If PalTLPCheckTruncation.Checked Then
            ' The kinds are tested in this order, so Values wins if several boxes are checked.
            If PalTLPCheckValues.Checked Then
                p_Settings.Truncation = DistributionTruncation.Value
            ElseIf PalTLPCheckValuesPS.Checked Then
                p_Settings.Truncation = DistributionTruncation.ValuePS
            ElseIf PalTLPCheckPercentiles.Checked Then
                p_Settings.Truncation = DistributionTruncation.Percentile
            End If
        End If
        p_Settings.ShiftFactor = PalTLPCheckShiftFactor.Checked

    End Sub

    Private Sub UpdateDialog()
        m_PreventEvents = True
        PalTLPCheckTruncation.Enabled = Not m_DisableTruncationOption
        ' Example: truncation checked and not disabled gives True, so all three kinds are enabled;
        ' disabling truncation forces False whatever the checkbox shows.
        Dim truncationOptionsEnabled = PalTLPCheckTruncation.Checked And Not m_DisableTruncationOption

        PalTLPCheckValues.Enabled = truncationOptionsEnabled
        PalTLPCheckValuesPS.Enabled = truncationOptionsEnabled
        PalTLPCheckPercentiles.Enabled = truncationOptionsEnabled

        m_PreventEvents = False
    End Sub


    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DisplayDialog compares the modal result against OK, so this assignment is what lets the
        ' edited state be saved.
        DialogResult = DialogResult.OK

    End Sub
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        m_Context.DisplayHelp(HelpContext.DefaultParameterOptionsDialog)
    End Sub

#End Region

    Private Sub PalTLPCheckTruncation_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckTruncation.CheckedChanged
        ' Ignores changes made while SetDialogState or UpdateDialog is setting controls.
        If m_PreventEvents Then Return
        UpdateDialog()
    End Sub

End Class
