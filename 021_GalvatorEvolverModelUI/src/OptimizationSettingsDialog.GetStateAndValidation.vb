' Moves optimization settings between the dialog's controls and an OptModel, keeps dependent
' controls enabled or hidden in step with their checkboxes and engine choice, and checks input
' before the dialog may close or save defaults. When a checkbox changes, CheckStatus_Changed calls
' UpdateDialog, which sets the shared m_PreventEvents flag while it works so that handlers gated
' on it stay idle. ValidateDialog relies on the Enabled states that UpdateDialog sets for the GA
' and macro fields, so the two must agree. OnOKClick runs ValidateDialog first and only then
' closes with OK, and GetDialogState writes the control values into the settings of the model
' passed to it.
Imports DevExpress.XtraEditors

Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.MainUI

Partial Public Class OptimizationSettingsDialog : Inherits GalvatorDialog
    Implements IOptimizationSettingsDialog


    ''' <summary>
    ''' Each stopping-condition, macro and view flag is copied straight from its checkbox, but the
    ''' value tied to a condition is written only while that box is checked, so an unchecked
    ''' condition keeps whatever value the model already held. Trial counts are read as doubles and
    ''' passed through Math.Round, which by default rounds halves to even, so a read value of 2.5
    ''' gives 2 and 3.5 gives 4.
    ''' </summary>
    Public Sub GetDialogState(ByVal p_OptimizationModel As OptModel) Implements IOptimizationSettingsDialog.GetDialogState

        With p_OptimizationModel.OptimizationSettings
            .Runtime.TrialCountStoppingCondition = PalTLPCheckTrials.Checked
            If PalTLPCheckTrials.Checked Then
                .Runtime.TrialCount = Math.Round(PalTextEditTrialsCount.Manager.ReadDoubleFromControl)
            End If
            .Runtime.TimeSpanStoppingCondition = PalTLPCheckTime.Checked
            If PalTLPCheckTime.Checked Then
                .Runtime.TimeSpan = PalTextEditTimeSpan.Manager.ReadDoubleFromControl
                .Runtime.TimeSpanUnit = CType(PalEnumComboTimeUnit.SelectedEnum, OptimizerTimeSpanUnit)
            End If
            .Runtime.ProgressStoppingCondition = PalTLPCheckProgress.Checked
            If PalTLPCheckProgress.Checked Then
                ' The max-change format comes from the combo. In percentage format the value read
                ' from the control is multiplied by 100, so a read value of 0.05 is stored as 5.
                ' In any other format the value is stored unchanged.
                .Runtime.ProgressMaxChangeIsPercent = (PalEnumComboProgressMaxChange.SelectedEnum = OptimizerMaximumChangeFormat.Percentage)
                If .Runtime.ProgressMaxChangeIsPercent Then
                    .Runtime.ProgressMaxChange = PalTextEditProgressMaximumChange.Manager.ReadDoubleFromControl * 100
                Else
                    .Runtime.ProgressMaxChange = PalTextEditProgressMaximumChange.Manager.ReadDoubleFromControl
                End If
                .Runtime.ProgressTrialCount = Math.Round(PalTextEditProgressTrialsCount.Manager.ReadDoubleFromControl)
            End If
            .Runtime.FormulaStoppingCondition = PalTLPCheckFormulaStoppingCondition.Checked
            If PalTLPCheckFormulaStoppingCondition.Checked Then
                ' ValidateDialog rejects a Nothing or blank formula while this box is checked, so
                ' after a passed validation EditValue has a value to convert here.
                .Runtime.FormulaLocal = PalTextEditFormula.EditValue.ToString
            End If
            .Runtime.StopOnErrors = PalTLPCheckStopOnError.Checked

            ' The efficient frontier conditions follow the same pattern as the standard runtime
            ' conditions above, using their own controls and fields.
            .EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled = PalTLPCheckEFTrialsPerConstraininfValue.Checked
            If PalTLPCheckEFTrialsPerConstraininfValue.Checked Then
                .EfficientFrontierRuntime.EFTrialCountPerConstrainingValue = Math.Round(PalTextEditEFTrialsCount.Manager.ReadDoubleFromControl)
            End If
            .EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled = PalTLPCheckEditEFTime.Checked
            If PalTLPCheckEditEFTime.Checked Then
                .EfficientFrontierRuntime.EFTimeSpan = PalTextEditEFTimeSpan.Manager.ReadDoubleFromControl
                .EfficientFrontierRuntime.EFTimeSpanUnit = CType(PalEnumComboEFTimeSpanUnit.SelectedEnum, OptimizerTimeSpanUnit)
            End If
            .EfficientFrontierRuntime.EFProgressStoppingConditionEnabled = PalTLPCheckEditEFProgress.Checked
            If PalTLPCheckEditEFProgress.Checked Then
                ' As for the standard progress condition, a percentage entry is scaled by 100
                ' before it is stored.
                .EfficientFrontierRuntime.EFProgressMaxChangeIsPercent = (PalEnumComboEFProgressMaxChange.SelectedEnum = OptimizerMaximumChangeFormat.Percentage)
                If .EfficientFrontierRuntime.EFProgressMaxChangeIsPercent Then
                    .EfficientFrontierRuntime.EFProgressMaxChange = PalTextEditEFProgressMaximumChange.Manager.ReadDoubleFromControl * 100
                Else
                    .EfficientFrontierRuntime.EFProgressMaxChange = PalTextEditEFProgressMaximumChange.Manager.ReadDoubleFromControl
                End If
                .EfficientFrontierRuntime.EFProgressTrialCount = Math.Round(PalTextEditEFProgressTrialsCount.Manager.ReadDoubleFromControl)
            End If

            ' Combo index 0 means an automatic seed. It is stored as the auto flag plus a seed of
            ' -1. Any other entry is converted to Integer, and ValidateDialog only lets it through
            ' when it parses as an integer of at least 1.
            If PalComboEditRandomInitialSeed.SelectedIndex = 0 Then
                .Engine.RandomNumberSeedIsAuto = True
                .Engine.RandomNumberSeed = -1
            Else
                .Engine.RandomNumberSeed = CType(PalComboEditRandomInitialSeed.EditValue, Integer)
                .Engine.RandomNumberSeedIsAuto = False
            End If

            .Engine.OptimizationEngine = CType(PalEnumComboOptimizationEngine.SelectedEnum, OptimizerEngine)
            ' GA parameters are written only when the Genetic Algorithm engine is selected, so
            ' choosing another engine leaves the model's earlier GA values as they were.
            If (.Engine.OptimizationEngine = OptimizerEngine.GeneticAlgorithm) Then
                .Engine.GAPopulationSize = PalTextEditGAPopulationSize.Manager.ReadIntegerFromControl()
                .Engine.GACrossoverRate = PalTextEditGACrossoverRate.Manager.ReadDoubleFromControl()
                ' Index 0 of the mutation-rate combo selects the automatic rate through
                ' GAMutationRateSelectAuto instead of storing a number.
                If PalComboEditGAMutationRate.SelectedIndex = 0 Then
                    .Engine.GAMutationRateSelectAuto()
                Else
                    .Engine.GAMutationRate = PalComboEditGAMutationRate.Manager.ReadDoubleFromControl()
                End If
            End If

            ' Each of the five macro hooks stores its enabled flag, and stores the macro name only
            ' when enabled. The matching name fields are enabled exactly when these boxes are
            ' checked, so ValidateDialog has checked them.
            .Macro.StartMacroEnabled = PalTLPCheckEditAtStartOptimization.Checked
            If (PalTLPCheckEditAtStartOptimization.Checked) Then
                .Macro.StartMacro = PalTextEditAtStartOptimizationMacroName.EditValue.ToString
            End If

            .Macro.BeforeRecalculationMacroEnabled = PalTLPCheckEditBeforeRecalculationTrial.Checked
            If (PalTLPCheckEditBeforeRecalculationTrial.Checked) Then
                .Macro.BeforeRecalculationMacro = PalTextEditBeforeRecalculationTrialMacroName.EditValue.ToString
            End If

            .Macro.AfterRecalculationMacroEnabled = PalTLPCheckEditAfterRecalculationTrial.Checked
            If (PalTLPCheckEditAfterRecalculationTrial.Checked) Then
                .Macro.AfterRecalculationMacro = PalTextEditAfterRecalculationTrialMacroName.EditValue.ToString
            End If

            .Macro.AfterStorageMacroEnabled = PalTLPCheckEditAfterStoringOutput.Checked
            If (PalTLPCheckEditAfterStoringOutput.Checked) Then
                .Macro.AfterStorageMacro = PalTextEditAfterStoringOutputMacroName.EditValue.ToString
            End If

            .Macro.FinishMacroEnabled = PalTLPCheckEditAtEndOptimization.Checked
            If (PalTLPCheckEditAtEndOptimization.Checked) Then
                .Macro.FinishMacro = PalTextEditEndOptimizationMacroName.EditValue.ToString
            End If

            .ViewSettings.MinimizeExcelAtStart = PalTLPCheckEditMinimizeExcel.Checked
            ' The recalculation mode is taken from the combo only while the show checkbox is
            ' checked, and otherwise it is forced to ShowRecalcOff. UpdateDialog disables that
            ' checkbox when Excel is minimized but does not clear it, so a checked and disabled
            ' box still writes the combo's value here.
            If PalTLPCheckEditShowExcelRecalculation.Checked Then
                .ViewSettings.ShowExcelRecalculations = CType(PalEnumComboEditRecalculations.SelectedEnum, OptimizerShowRecalculations)
            Else
                .ViewSettings.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcOff
            End If
        End With
    End Sub


    ''' <summary>
    ''' Applies localized text, through Localizer, to the tab captions and to each group, checkbox
    ''' and label listed below.
    ''' </summary>
    Private Sub LocalizeControls()
        Localizer.SetTabCaptions(XtraTabControlOptimizationSettings)
        Localizer.SetControlText(PalGroupControlStandardOptimization)
        Localizer.SetControlText(PalTLPCheckTrials)
        Localizer.SetControlText(PalTLPCheckTime)
        Localizer.SetControlText(PalTLPCheckProgress)
        Localizer.SetControlText(PalTLPLabelProgressMaximumChange)
        Localizer.SetControlText(PalTLPLabelProgressNumberTrials)
        Localizer.SetControlText(PalTLPCheckFormulaStoppingCondition)

        Localizer.SetControlText(PalTLPCheckStopOnError)

        Localizer.SetControlText(PalGroupControlEFOptimization)
        Localizer.SetControlText(PalTLPCheckEFTrialsPerConstraininfValue)
        Localizer.SetControlText(PalTLPCheckEditEFTime)
        Localizer.SetControlText(PalTLPCheckEditEFProgress)
        Localizer.SetControlText(PalTLPLabelEFProgressMaximumChange)
        Localizer.SetControlText(PalTLPLabelEFProgressNumberTrials)

        Localizer.SetControlText(PalTLPLabelRandomInitialSeed)
        Localizer.SetControlText(PalGroupControlEngineSettings)
        Localizer.SetControlText(PalTLPLabelGAPopulationSize)
        Localizer.SetControlText(PalTLPLabelGACrossoverRate)
        Localizer.SetControlText(PalTLPLabelGAMutationRate)


        Localizer.SetControlText(PalGroupControlRunExcelMacro)
        Localizer.SetControlText(PalGroupControlDuringOptimization)
        Localizer.SetControlText(PalTLPCheckEditAtStartOptimization)
        Localizer.SetControlText(PalTLPCheckEditBeforeRecalculationTrial)
        Localizer.SetControlText(PalTLPCheckEditAfterRecalculationTrial)
        Localizer.SetControlText(PalTLPCheckEditAfterStoringOutput)
        Localizer.SetControlText(PalTLPCheckEditAtEndOptimization)
        Localizer.SetControlText(PalTLPLabelOptimizationEngine)
        Localizer.SetControlText(PalTLPCheckEditMinimizeExcel)
        Localizer.SetControlText(PalTLPCheckEditShowExcelRecalculation)
    End Sub

    ''' <summary>
    ''' Recomputes which controls are enabled or visible from the current checkbox and engine
    ''' states. Setting m_PreventEvents for the whole run makes CheckStatus_Changed and
    ''' DXMenuItemSetDefaults_Click do nothing until the Finally block clears it. Suspending layout
    ''' lets the many Enabled and Visible changes settle in one layout pass. The Finally block
    ''' restores layout and the flag even if a step throws.
    ''' </summary>
    Private Sub UpdateDialog()
        m_PreventEvents = True
        Me.SuspendLayout()
        Try

            PalTextEditTrialsCount.Enabled = PalTLPCheckTrials.Checked
            PalTextEditTimeSpan.Enabled = PalTLPCheckTime.Checked
            PalEnumComboTimeUnit.Enabled = PalTLPCheckTime.Checked
            PalTextEditProgressMaximumChange.Enabled = PalTLPCheckProgress.Checked
            PalTextEditProgressTrialsCount.Enabled = PalTLPCheckProgress.Checked
            PalEnumComboProgressMaxChange.Enabled = PalTLPCheckProgress.Checked
            PalTextEditFormula.Enabled = PalTLPCheckFormulaStoppingCondition.Checked
            DXButtonFormulaEx.Enabled = PalTLPCheckFormulaStoppingCondition.Checked

            PalTextEditEFTrialsCount.Enabled = PalTLPCheckEFTrialsPerConstraininfValue.Checked
            PalTextEditEFTimeSpan.Enabled = PalTLPCheckEditEFTime.Checked
            PalEnumComboEFTimeSpanUnit.Enabled = PalTLPCheckEditEFTime.Checked
            PalTextEditEFProgressMaximumChange.Enabled = PalTLPCheckEditEFProgress.Checked
            PalTextEditEFProgressTrialsCount.Enabled = PalTLPCheckEditEFProgress.Checked
            PalEnumComboEFProgressMaxChange.Enabled = PalTLPCheckEditEFProgress.Checked


            ' Nomad and Ensemble hide and disable the GA population, crossover and mutation
            ' controls and their labels, and any other engine shows and enables them.
            ' ValidateDialog checks these fields only while they are enabled, so hiding them here
            ' also takes them out of validation.
            If (PalEnumComboOptimizationEngine.SelectedEnum = OptimizerEngine.Nomad) Or (PalEnumComboOptimizationEngine.SelectedEnum = OptimizerEngine.Ensemble) Then
                PalTextEditGAPopulationSize.Enabled = False
                PalTextEditGACrossoverRate.Enabled = False
                PalComboEditGAMutationRate.Enabled = False
                PalTextEditGAPopulationSize.Visible = False
                PalTextEditGACrossoverRate.Visible = False
                PalComboEditGAMutationRate.Visible = False
                PalTLPLabelGAPopulationSize.Visible = False
                PalTLPLabelGACrossoverRate.Visible = False
                PalTLPLabelGAMutationRate.Visible = False
            Else
                PalTextEditGAPopulationSize.Enabled = True
                PalTextEditGACrossoverRate.Enabled = True
                PalComboEditGAMutationRate.Enabled = True
                PalTextEditGAPopulationSize.Visible = True
                PalTextEditGACrossoverRate.Visible = True
                PalComboEditGAMutationRate.Visible = True
                PalTLPLabelGAPopulationSize.Visible = True
                PalTLPLabelGACrossoverRate.Visible = True
                PalTLPLabelGAMutationRate.Visible = True
            End If

            PalTextEditAtStartOptimizationMacroName.Enabled = PalTLPCheckEditAtStartOptimization.Checked
            PalTextEditBeforeRecalculationTrialMacroName.Enabled = PalTLPCheckEditBeforeRecalculationTrial.Checked
            PalTextEditAfterRecalculationTrialMacroName.Enabled = PalTLPCheckEditAfterRecalculationTrial.Checked
            PalTextEditAfterStoringOutputMacroName.Enabled = PalTLPCheckEditAfterStoringOutput.Checked
            PalTextEditEndOptimizationMacroName.Enabled = PalTLPCheckEditAtEndOptimization.Checked
            ' Minimizing Excel disables the show-recalculation checkbox. The recalculation combo
            ' is enabled only when that checkbox is both enabled and checked, so with minimize
            ' checked and show checked the combo is still disabled.
            PalTLPCheckEditShowExcelRecalculation.Enabled = Not PalTLPCheckEditMinimizeExcel.Checked
            PalEnumComboEditRecalculations.Enabled = (PalTLPCheckEditShowExcelRecalculation.Enabled AndAlso PalTLPCheckEditShowExcelRecalculation.Checked)
        Finally
            Me.ResumeLayout()
            Me.PerformLayout()
            m_PreventEvents = False
        End Try
    End Sub


    ''' <summary>
    ''' The base handler runs first. DialogResult is set to OK only when ValidateDialog passes, and
    ''' on a modal form that setting closes it, so a failed check leaves the dialog open for
    ''' correction.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        If ValidateDialog() Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Help is chosen from the selected tab and the nearest PalGroupControl that contains the
    ''' active control, which GetParentControlOfType returns through ParentControl, left Nothing
    ''' when none is found.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(sender As Object, e As System.EventArgs)
        Dim ParentControl As PalGroupControl = Nothing
        WinFormUtil.GetParentControlOfType(Of PalGroupControl)(Me.ActiveControl, ParentControl)
        ' On tab 0, focus inside the efficient frontier group opens that topic, and anything else
        ' opens the runtime topic. On tab 1, the engine group and the during-optimization group
        ' each have a topic, a different group matches no case and shows no help, and no group
        ' opens the start-settings topic. Other tab indexes show nothing.
        Select Case XtraTabControlOptimizationSettings.SelectedTabPageIndex
            Case 0
                If Not (ParentControl Is Nothing) Then
                    If (ParentControl Is PalGroupControlEFOptimization) Then
                        m_EvolverContext.DisplayHelp(HelpContext.DIALOG_OPTIMIZATION_SETTINGS_EFFICIENT_FRONTIER_RUNTIME_TAB)
                    Else
                        m_EvolverContext.DisplayHelp(HelpContext.DIALOG_OPTIMIZATION_SETTINGS_RUNTIME_TAB)
                    End If
                Else
                    m_EvolverContext.DisplayHelp(HelpContext.DIALOG_OPTIMIZATION_SETTINGS_RUNTIME_TAB)
                End If
            Case 1
                If Not (ParentControl Is Nothing) Then
                    Select Case True
                        Case ParentControl Is PalGroupControlEngineSettings
                            m_EvolverContext.DisplayHelp(HelpContext.DIALOG_OPTIMIZATION_ENGINE_SETTINGS_TAB)
                        Case ParentControl Is PalGroupControlDuringOptimization
                            m_EvolverContext.DisplayHelp(HelpContext.DIALOG_OPTIMIZATION_SETTINGS_MACROS_TAB)
                    End Select
                Else
                    m_EvolverContext.DisplayHelp(HelpContext.DIALOG_OPTIMIZATION_START_SETTINGS)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and the first failure returns False at once, so later fields are
    ''' not checked. A field is checked only when its condition checkbox is checked or its control
    ''' is enabled, and both OnOKClick and DXMenuItemSetDefaults_Click depend on this result.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        If PalTLPCheckTrials.Checked Then
            If Not PalTextEditTrialsCount.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        If PalTLPCheckTime.Checked Then
            If Not PalTextEditTimeSpan.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        If (PalTLPCheckProgress.Checked) Then
            If Not PalTextEditProgressMaximumChange.Manager.ValidateInteractive() Then
                Return False
            End If
            If Not PalTextEditProgressTrialsCount.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        If PalTLPCheckFormulaStoppingCondition.Checked Then
            ' In Visual Basic a string compared with Nothing is compared with the empty string, so
            ' a formula made only of spaces trims to "" and is rejected here.
            If Me.PalTextEditFormula.EditValue Is Nothing OrElse Trim(Me.PalTextEditFormula.EditValue.ToString) = Nothing Then
                m_EvolverContext.DisplayFormError(Me, m_EvolverContext.ResourceString(LocalizedStringCategory.Evolver, "CheckForNullOrEmpty_WithValidationName", "Formula"),
                    PalTextEditFormula)
                Return False
            End If
        End If
        ' The blank check above has already returned for a Nothing or empty value, so EditValue
        ' has a value by the time the formula syntax is checked.
        If PalTLPCheckFormulaStoppingCondition.Checked Then
            If Not FormulaUtil.FormulaIsValid(m_EvolverContext, PalTextEditFormula.EditValue.ToString, True) Then
                m_EvolverContext.DisplayFormError(Me, Localizer.Message("InvalidFormula"),
                    PalTextEditFormula)
                Return False
            End If
        End If
        If PalTLPCheckEFTrialsPerConstraininfValue.Checked Then
            If Not PalTextEditEFTrialsCount.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        If PalTLPCheckEditEFTime.Checked Then
            If Not PalTextEditEFTimeSpan.Manager.ValidateInteractive() Then
                Return False
            End If
        End If

        ' OrElse stops at the first true test, so the Integer conversion runs only after the value
        ' has been shown to be non-Nothing and a valid Int32 string. For example, "abc" fails the
        ' parse test and "0" parses but fails the test for less than 1.
        If PalComboEditRandomInitialSeed.SelectedIndex <> 0 Then
            If (PalComboEditRandomInitialSeed.EditValue Is Nothing) OrElse (Not StringUtil.IsInteger(CType(PalComboEditRandomInitialSeed.EditValue, String), Integer.MinValue, Integer.MaxValue)) OrElse (CType(PalComboEditRandomInitialSeed.EditValue, Integer) < 1) Then
                m_EvolverContext.DisplayFormError(Me, Localizer.MiscText("InvalidInitialSeed"))
                Return False
            End If
        End If

        ' These GA fields are enabled only for engines other than Nomad and Ensemble, as
        ' UpdateDialog sets them.
        If PalTextEditGAPopulationSize.Enabled Then
            If Not PalTextEditGAPopulationSize.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        If PalTextEditGACrossoverRate.Enabled Then
            If Not PalTextEditGACrossoverRate.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        ' A mutation rate at index 0 is automatic and needs no number, so only an entered rate on
        ' an enabled combo is validated.
        If PalComboEditGAMutationRate.SelectedIndex <> 0 Then
            If (PalComboEditGAMutationRate.Enabled()) Then
                If Not PalComboEditGAMutationRate.Manager.ValidateInteractive() Then
                    Return False
                End If
            End If
        End If


        ' Each macro name field is enabled exactly when its hook checkbox is checked, through
        ' UpdateDialog, so a name is required only for active hooks.
        If PalTextEditAtStartOptimizationMacroName.Enabled Then
            If Not PalTextEditAtStartOptimizationMacroName.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        If PalTextEditBeforeRecalculationTrialMacroName.Enabled Then
            If Not PalTextEditBeforeRecalculationTrialMacroName.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        If PalTextEditAfterRecalculationTrialMacroName.Enabled Then
            If Not PalTextEditAfterRecalculationTrialMacroName.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        If PalTextEditAfterStoringOutputMacroName.Enabled Then
            If Not PalTextEditAfterStoringOutputMacroName.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        If PalTextEditEndOptimizationMacroName.Enabled Then
            If Not PalTextEditEndOptimizationMacroName.Manager.ValidateInteractive() Then
                Return False
            End If
        End If
        Return True
    End Function

    ''' <summary>
    ''' One handler serves the listed checkboxes. Changes made while m_PreventEvents is set are
    ''' ignored, and any other change refreshes the dependent controls.
    ''' </summary>
    Private Sub CheckStatus_Changed(s As Object, e As EventArgs) Handles PalTLPCheckTrials.CheckedChanged, PalTLPCheckTime.CheckedChanged, PalTLPCheckProgress.CheckedChanged, PalTLPCheckFormulaStoppingCondition.CheckedChanged, PalTLPCheckStopOnError.CheckedChanged, PalTLPCheckEFTrialsPerConstraininfValue.CheckedChanged, PalTLPCheckEditEFTime.CheckedChanged, PalTLPCheckEditEFProgress.CheckedChanged, PalTLPCheckEditAtStartOptimization.CheckedChanged, PalTLPCheckEditAfterStoringOutput.CheckedChanged, PalTLPCheckEditAtEndOptimization.CheckedChanged, PalTLPCheckEditMinimizeExcel.CheckedChanged, PalTLPCheckEditShowExcelRecalculation.CheckedChanged, PalTLPCheckEditAfterRecalculationTrial.CheckedChanged, PalTLPCheckEditBeforeRecalculationTrial.CheckedChanged

        If Not (m_PreventEvents) Then
            UpdateDialog()
        End If
    End Sub


    ''' <summary>
    ''' Raises ResetToDefaults without validating or asking the user, and the handlers of that event
    ''' do the resetting.
    ''' </summary>
    Private Sub DXMenuItemResetDefaults_Click(sender As Object, e As EventArgs)
        RaiseEvent ResetToDefaults(Me, New System.EventArgs())
    End Sub
    ''' <summary>
    ''' Saving defaults is ignored while UpdateDialog is running. Otherwise it requires a passing
    ''' ValidateDialog and a yes to the confirmation query before SaveAsDefaults is raised.
    ''' </summary>
    Private Sub DXMenuItemSetDefaults_Click(sender As Object, e As EventArgs)
        If Not (m_PreventEvents) Then
            If ValidateDialog() Then
                If m_EvolverContext.DisplayAppYesNoQuery(Localizer.Message("ConfirmSaveAsDefaults")) Then
                    RaiseEvent SaveAsDefaults(Me, New System.EventArgs())
                End If
            End If
        End If
    End Sub
End Class
