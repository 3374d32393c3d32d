Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main

''' <summary>
''' Colors of the cells holding Risk inputs, outputs, statistic functions and optimizer variables
''' (Utilities > Application Settings > Color Cells).
''' </summary>
Public Class ColorCellsPreferencesDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IColorCellsPreferencesDialog

    Private m_Context As RiskContext
    ''' <summary>
    ''' Every value of the enum, in declaration order, matching the order of the combo items.
    ''' </summary>
    Private Shared ReadOnly s_Styles As CellFormattingStyle() = CType([Enum].GetValues(GetType(CellFormattingStyle)), CellFormattingStyle())

    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        InitializeComponent()
        For Each l_Style In s_Styles
            DXComboStyle.Properties.Items.Add(p_Context.EnumString(l_Style))
        Next
        ' The maximum count must be an integer from 0 to MAX_COLOR_CELL_MAX_COUNT.
        PalTextMaxCount.Manager.ConfigureIntegerField(p_Context, PalTLPLabelMaxCount, 0, CellFormattingPreferences.MAX_COLOR_CELL_MAX_COUNT)
    End Sub

    Public Sub SetDialogState(p_Preferences As CellFormattingPreferences) Implements MainUI.IColorCellsPreferencesDialog.SetDialogState
        With p_Preferences
            PalTLPCheckEnabled.Checked = .Enabled
            ' A style not in the array gives -1; GetDialogState then reads the first style.
            DXComboStyle.SelectedIndex = Array.IndexOf(s_Styles, .Style)
            DXColorInput.Color = .InputColor
            DXColorOutput.Color = .OutputColor
            DXColorStatistic.Color = .StatisticColor
            DXColorOptimizerVariable.Color = .OptimizerVariableColor
            PalTextMaxCount.Manager.WriteIntegerToControl(.MaxCount)
        End With
        UpdateDialog()
    End Sub

    Public Sub GetDialogState(p_Preferences As CellFormattingPreferences) Implements MainUI.IColorCellsPreferencesDialog.GetDialogState
        With p_Preferences
            .Enabled = PalTLPCheckEnabled.Checked
            ' No selection falls back to the first style.
            .Style = s_Styles(Math.Max(0, DXComboStyle.SelectedIndex))
            .InputColor = DXColorInput.Color
            .OutputColor = DXColorOutput.Color
            .StatisticColor = DXColorStatistic.Color
            .OptimizerVariableColor = DXColorOptimizerVariable.Color
            .MaxCount = PalTextMaxCount.Manager.ReadIntegerFromControl()
        End With
    End Sub

    ''' <summary>The largest number of cells to color must be a whole number from 0 to the maximum.</summary>
    Friend Function ValidateDialog() As Boolean
        ' When coloring is off, the count is not checked, so OK succeeds even with a bad count
        ' entry.
        Return Not PalTLPCheckEnabled.Checked OrElse PalTextMaxCount.Manager.ValidateInteractive()
    End Function

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Private Sub UpdateDialog()
        ' Turning coloring off disables the whole panel of colors and the count.
        TLPanelColors.Enabled = PalTLPCheckEnabled.Checked
    End Sub

    Private Sub PalTLPCheckEnabled_CheckedChanged(sender As Object, e As EventArgs) Handles PalTLPCheckEnabled.CheckedChanged
        UpdateDialog()
    End Sub

End Class
