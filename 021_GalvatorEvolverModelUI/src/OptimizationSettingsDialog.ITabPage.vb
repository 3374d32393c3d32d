' Fills the Evolver optimization settings dialog from an OptModel's settings, covering stopping
' conditions, efficient frontier runtime, engine options, macros and view settings. The
' constructor runs the base dialog setup, builds the designer controls, stores the context and
' then initializes the controls. SetDialogState copies each settings group into its controls and
' finishes with UpdateDialog. Both methods hold m_PreventEvents True while they write to controls
' and reset it in a Finally block, so the flag is cleared even when a step throws.
Option Explicit On
Option Strict On


Imports DT = Galvator.DT
Imports DTC = Galvator.DT.Core
Imports UI = Galvator.DT.CoreUI
Imports DTX = Galvator.DT.XLUtil
Imports UTIL = Galvator.DT.Core.CoreUtilities


Partial Public Class OptimizationSettingsDialog
    Inherits UI.GalvatorDialog
    Implements Galvator.Evolver.MainUI.IOptimizationSettingsDialog


    ' Custom events:
#Region "Event declarations"
    ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
#End Region

#Region "Constructors"
    ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
    Public Sub New(ByVal p_Context As Galvator.Evolver.Main.EvolverContext)
        ' The base dialog receives the same context, and InitializeComponent must run before any
        ' control is touched.
        MyBase.New(p_Context)
        InitializeComponent()
        ' The context is stored before InitializeControls runs, so any control setup that reads
        ' m_EvolverContext sees it.
        m_EvolverContext = p_Context
        m_PreventEvents = True
        Try
            Me.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
            InitializeControls()
        Finally
            m_PreventEvents = False
        End Try
    End Sub
#End Region

#Region "ITabPage Setup functions"
    ' = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = = =
    Public Sub SetDialogState(p_OptimizationModel As Main.OptModel, Optional p_SettingDefaults As Boolean = False) Implements MainUI.IOptimizationSettingsDialog.SetDialogState
        ' The flag is raised for the whole load, including the UpdateDialog call at the end.
        m_PreventEvents = True
        Try
            Dim l_Settings As Main.OptOptimizationSettings = p_OptimizationModel.OptimizationSettings

            ' Optimization runtime settings
            PalTLPCheckTrials.Checked = l_Settings.Runtime.TrialCountStoppingCondition
            ' Trial counts are rounded to whole numbers for display. Math.Round with zero digits
            ' rounds halves to even, so 1000.6 shows as 1001 and 2.5 shows as 2.
            PalTextEditTrialsCount.Manager().WriteDoubleToControl(Math.Round(l_Settings.Runtime.TrialCount, 0))
            PalTLPCheckTime.Checked = l_Settings.Runtime.TimeSpanStoppingCondition
            PalTextEditTimeSpan.Manager().WriteDoubleToControl(l_Settings.Runtime.TimeSpan)
            PalEnumComboTimeUnit.SelectedEnum = l_Settings.Runtime.TimeSpanUnit
            PalTLPCheckProgress.Checked = l_Settings.Runtime.ProgressStoppingCondition

            ' The field is reconfigured on every load because its range and percent handling
            ' depend on the stored mode.
            If l_Settings.Runtime.ProgressMaxChangeIsPercent Then
                PalTextEditProgressMaximumChange.Manager().ConfigureDoubleField(m_EvolverContext, PalTLPLabelProgressMaximumChange, UI.TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, 1, True, True, Double.NaN, Double.NaN)
                ' In percent mode the stored value is a percentage, but the field holds a fraction
                ' limited to 0 to 1. A stored 5 is written as 0.05.
                PalTextEditProgressMaximumChange.Manager().WriteDoubleToControl(l_Settings.Runtime.ProgressMaxChange / 100)
            Else
                ' In absolute mode percent input is refused, the minimum is 0 and no maximum is
                ' passed, so the stored value is written unchanged.
                PalTextEditProgressMaximumChange.Manager().ConfigureDoubleField(m_EvolverContext, PalTLPLabelProgressMaximumChange, UI.TextManagerPercentSupport.DisallowPercent, 0, Nothing, True, False, Double.NaN, Double.NaN)
                PalTextEditProgressMaximumChange.Manager().WriteDoubleToControl(l_Settings.Runtime.ProgressMaxChange)
            End If
            ' Combo index 0 stands for the percent mode and index 1 for the absolute mode.
            PalEnumComboProgressMaxChange.SelectedEnum = If(l_Settings.Runtime.ProgressMaxChangeIsPercent, 0, 1)
            PalTextEditProgressTrialsCount.Manager().WriteDoubleToControl(Math.Round(l_Settings.Runtime.ProgressTrialCount, 0))
            ' When defaults are being applied, the formula stopping condition is unchecked and its
            ' text is emptied instead of being taken from the settings.
            If Not p_SettingDefaults Then
                PalTLPCheckFormulaStoppingCondition.Checked = l_Settings.Runtime.FormulaStoppingCondition
                PalTextEditFormula.EditValue = l_Settings.Runtime.FormulaLocal
            Else
                PalTLPCheckFormulaStoppingCondition.Checked = False
                PalTextEditFormula.EditValue = String.Empty
            End If
            PalTLPCheckStopOnError.Checked = l_Settings.Runtime.StopOnErrors

            PalTLPCheckEFTrialsPerConstraininfValue.Checked = l_Settings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled
            PalTextEditEFTrialsCount.Manager().WriteDoubleToControl(Math.Round(l_Settings.EfficientFrontierRuntime.EFTrialCountPerConstrainingValue, 0))
            PalTLPCheckEditEFTime.Checked = l_Settings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled
            PalTextEditEFTimeSpan.Manager().WriteDoubleToControl(l_Settings.EfficientFrontierRuntime.EFTimeSpan)
            PalEnumComboEFTimeSpanUnit.SelectedEnum = l_Settings.EfficientFrontierRuntime.EFTimeSpanUnit

            PalTLPCheckEditEFProgress.Checked = l_Settings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled
            PalEnumComboEFProgressMaxChange.SelectedEnum = If(l_Settings.EfficientFrontierRuntime.EFProgressMaxChangeIsPercent, 0, 1)

            ' The efficient frontier progress field follows the same percent and absolute rules as
            ' the main progress field above.
            If l_Settings.EfficientFrontierRuntime.EFProgressMaxChangeIsPercent Then
                PalTextEditEFProgressMaximumChange.Manager().ConfigureDoubleField(m_EvolverContext, PalTLPLabelProgressMaximumChange, UI.TextManagerPercentSupport.AllowPercentDefaultNonPercent, 0, 1, True, True, Double.NaN, Double.NaN)
                PalTextEditEFProgressMaximumChange.Manager().WriteDoubleToControl(l_Settings.EfficientFrontierRuntime.EFProgressMaxChange / 100)
            Else
                PalTextEditEFProgressMaximumChange.Manager().ConfigureDoubleField(m_EvolverContext, PalTLPLabelProgressMaximumChange, UI.TextManagerPercentSupport.DisallowPercent, 0, Nothing, True, False, Double.NaN, Double.NaN)
                PalTextEditEFProgressMaximumChange.Manager().WriteDoubleToControl(l_Settings.EfficientFrontierRuntime.EFProgressMaxChange)
            End If

            PalTextEditEFProgressTrialsCount.Manager().WriteDoubleToControl(Math.Round(l_Settings.EfficientFrontierRuntime.EFProgressTrialCount, 0))

            ' Advanced
            If Not l_Settings.Engine.RandomNumberSeedIsAuto Then
                ' An explicit seed is written as the combo's value.
                PalComboEditRandomInitialSeed.EditValue = l_Settings.Engine.RandomNumberSeed
            Else
                ' An automatic seed selects the combo's first entry.
                PalComboEditRandomInitialSeed.SelectedIndex = 0
            End If

            ' With the PlatformMath edition, the genetic algorithm is left out of the engine list
            ' unless it is already the stored engine. This way a stored GeneticAlgorithm engine
            ' still has an item to select.
            If (m_EvolverContext.License.Edition = DTC.ProductEdition.PlatformMath AndAlso
                l_Settings.Engine.OptimizationEngine <> Main.OptimizerEngine.GeneticAlgorithm) Then
                PalEnumComboOptimizationEngine.ConfigureEnumItems(Function(p_value) Main.OptUtilsGeneral.OptimizationEngineToDisplayString(m_EvolverContext, CType(p_value, Main.OptimizerEngine)), Main.OptimizerEngine.GRG, Main.OptimizerEngine.Classic)
            Else
                PalEnumComboOptimizationEngine.ConfigureEnumItems(Function(p_value) Main.OptUtilsGeneral.OptimizationEngineToDisplayString(m_EvolverContext, CType(p_value, Main.OptimizerEngine)), Main.OptimizerEngine.GRG, Main.OptimizerEngine.GeneticAlgorithm, Main.OptimizerEngine.Classic)
            End If

            ' The items must be configured before this assignment so that the stored engine is
            ' among the offered values.
            PalEnumComboOptimizationEngine.SelectedEnum = l_Settings.Engine.OptimizationEngine

            PalTextEditGAPopulationSize.Manager().WriteIntegerToControl(l_Settings.Engine.GAPopulationSize)
            PalTextEditGACrossoverRate.Manager().WriteDoubleToControl(l_Settings.Engine.GACrossoverRate)

            ' The first entry is selected when the mutation rate is marked automatic or the stored
            ' rate is NaN, so NaN is never written to the field.
            If (l_Settings.Engine.GAMutationRateIsAuto Or Double.IsNaN(l_Settings.Engine.GAMutationRate)) Then
                PalComboEditGAMutationRate.SelectedIndex = 0
            Else
                PalComboEditGAMutationRate.Manager().WriteDoubleToControl(l_Settings.Engine.GAMutationRate)
            End If

            ' Macros
            PalTLPCheckEditAtStartOptimization.Checked = l_Settings.Macro.StartMacroEnabled
            PalTextEditAtStartOptimizationMacroName.EditValue = l_Settings.Macro.StartMacro
            PalTLPCheckEditBeforeRecalculationTrial.Checked = l_Settings.Macro.BeforeRecalculationMacroEnabled
            PalTextEditBeforeRecalculationTrialMacroName.EditValue = l_Settings.Macro.BeforeRecalculationMacro
            PalTLPCheckEditAfterRecalculationTrial.Checked = l_Settings.Macro.AfterRecalculationMacroEnabled
            PalTextEditAfterRecalculationTrialMacroName.EditValue = l_Settings.Macro.AfterRecalculationMacro
            PalTLPCheckEditAfterStoringOutput.Checked = l_Settings.Macro.AfterStorageMacroEnabled
            PalTextEditAfterStoringOutputMacroName.EditValue = l_Settings.Macro.AfterStorageMacro
            PalTLPCheckEditAtEndOptimization.Checked = l_Settings.Macro.FinishMacroEnabled
            PalTextEditEndOptimizationMacroName.EditValue = l_Settings.Macro.FinishMacro


            ' View Settings
            PalTLPCheckEditMinimizeExcel.Checked = l_Settings.ViewSettings.MinimizeExcelAtStart
            ' The checkbox is ticked for every recalculation mode except ShowRecalcOff.
            PalTLPCheckEditShowExcelRecalculation.Checked = (l_Settings.ViewSettings.ShowExcelRecalculations <> Galvator.Evolver.Main.OptimizerShowRecalculations.ShowRecalcOff)

            ' ShowRecalcOff is not shown in the mode combo, so index 2 is selected in its place.
            ' Any other mode is shown as stored.
            If (l_Settings.ViewSettings.ShowExcelRecalculations = Galvator.Evolver.Main.OptimizerShowRecalculations.ShowRecalcOff) Then
                PalEnumComboEditRecalculations.SelectedEnum = 2
            Else
                PalEnumComboEditRecalculations.SelectedEnum = l_Settings.ViewSettings.ShowExcelRecalculations
            End If

            ' UpdateDialog runs while the flag is still raised and after every control has its
            ' loaded value.
            UpdateDialog()
        Finally
            ' The flag is cleared here even if reading the settings or writing a control throws.
            m_PreventEvents = False
        End Try

    End Sub

#End Region

End Class
