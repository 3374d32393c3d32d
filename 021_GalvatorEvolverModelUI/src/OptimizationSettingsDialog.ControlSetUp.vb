' The settings dialog's control set-up (texts, then combos), which its constructor calls but its files leave out. The engine list is set
' per model in SetDialogState.
Imports Galvator.Evolver.Main

Partial Public Class OptimizationSettingsDialog

    Private Sub InitializeControls()
        LocalizeControls()
        For Each l_Combo In {PalEnumComboTimeUnit, PalEnumComboEFTimeSpanUnit}
            l_Combo.ConfigureEnumItems(AddressOf FormatTimeSpanUnit, OptimizerTimeSpanUnit.Hours, OptimizerTimeSpanUnit.Minutes, OptimizerTimeSpanUnit.Seconds)
        Next
        For Each l_Combo In {PalEnumComboProgressMaxChange, PalEnumComboEFProgressMaxChange}
            l_Combo.ConfigureEnumItems(AddressOf FormatMaximumChangeFormat, OptimizerMaximumChangeFormat.Percentage, OptimizerMaximumChangeFormat.Absolute)
        Next
        PalEnumComboEditRecalculations.ConfigureEnumItems(AddressOf FormatRecalculations, OptimizerShowRecalculations.ShowRecalcOn, OptimizerShowRecalculations.ShowRecalcBest)
        ' The number fields and their limits (counts of trials are whole numbers; rates are fractions of 1).
        For Each l_Count In {PalTextEditTrialsCount, PalTextEditProgressTrialsCount, PalTextEditEFTrialsCount, PalTextEditEFProgressTrialsCount}
            l_Count.Manager().ConfigureIntegerField(m_EvolverContext, Nothing, 1, Nothing)
        Next
        For Each l_Span In {PalTextEditTimeSpan, PalTextEditEFTimeSpan}
            l_Span.Manager().ConfigureDoubleField(m_EvolverContext, Nothing, Galvator.DT.CoreUI.TextManagerPercentSupport.DisallowPercent, 0, Nothing, True)
        Next
        PalTextEditGAPopulationSize.Manager().ConfigureIntegerField(m_EvolverContext, PalTLPLabelGAPopulationSize, 2, 32767)
        PalTextEditGACrossoverRate.Manager().ConfigureDoubleField(m_EvolverContext, PalTLPLabelGACrossoverRate, Galvator.DT.CoreUI.TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0.01, 1)
        PalComboEditGAMutationRate.Manager().ConfigureDoubleField(m_EvolverContext, PalTLPLabelGAMutationRate, Galvator.DT.CoreUI.TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, 1)
        ' Index 0 of both combos is the automatic choice the dialog state reads as "automatic".
        Dim l_Automatic As String = m_EvolverContext.CommonString(Galvator.DT.Core.CommonString.Automatic)
        PalComboEditRandomInitialSeed.Properties.Items.Clear()
        PalComboEditRandomInitialSeed.Properties.Items.Add(l_Automatic)
        PalComboEditGAMutationRate.Properties.Items.Clear()
        PalComboEditGAMutationRate.Properties.Items.Add(l_Automatic)
    End Sub

End Class
