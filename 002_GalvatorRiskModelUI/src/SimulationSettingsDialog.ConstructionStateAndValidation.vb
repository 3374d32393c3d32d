Imports System.Globalization
Imports DevExpress.Utils.Menu
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class SimulationSettingsDialog

    ''' <summary>
    ''' What runs during a simulation, as the two check boxes of the Macros tab choose it: nothing,
    ''' the VBA macros at their points of each iteration, or one of the Excel tools.
    ''' </summary>
    Private Enum MacroMode
        None
        EachIteration
        ExcelTool
    End Enum

    ' Item i of each combo (or radio group) stands for element i of its array.
    Private Shared ReadOnly s_IterationCounts As Integer() = {100, 500, 1000, 5000, 10000, 50000, 100000}
    ''' <summary>
    ''' Unlike the other arrays, the simulation counts are written and read as combo text, not by
    ''' index, so any typed count is possible.
    ''' </summary>
    Private Shared ReadOnly s_SimulationCounts As Integer() = {1, 2, 3, 4, 5, 10}
    Private Shared ReadOnly s_CPUModes As MultipleCPUMode() = {MultipleCPUMode.Automatic, MultipleCPUMode.Enabled, MultipleCPUMode.Disabled}
    Private Shared ReadOnly s_StaticValueTypes As StaticValueType() = {StaticValueType.CorrectedExpectedValue, StaticValueType.TrueExpectedValue, StaticValueType.Mode, StaticValueType.Percentile}
    Private Shared ReadOnly s_ResultsDisplays As AutomaticResultsDisplay() = {AutomaticResultsDisplay.OutputGraph, AutomaticResultsDisplay.SummaryWindow, AutomaticResultsDisplay.DemoMode, AutomaticResultsDisplay.None}
    Private Shared ReadOnly s_SamplingTypes As SamplingType() = {SamplingType.LatinHypercube, SamplingType.MonteCarlo}
    Private Shared ReadOnly s_CollectSamples As CollectDistributionSamples() = {CollectDistributionSamples.All, CollectDistributionSamples.Marked, CollectDistributionSamples.None}
    Private Shared ReadOnly s_StatisticUpdates As StatisticFunctionUpdating() = {StatisticFunctionUpdating.EachIteration, StatisticFunctionUpdating.EachSimulation}
    Private Shared ReadOnly s_ExcelTools As Main.MacroMode() = {Main.MacroMode.GoalSeekTool, Main.MacroMode.SolverTool, Main.MacroMode.EvolverTool}

    ''' <summary>The range selector writes the picked cell into this control.</summary>
    Private m_ControlToReceiveCellAddress As ExcelTextEdit

    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)
        m_RiskContext = p_Context
        InitializeComponent()
        ' m_PreventEvents is set while the controls are filled so that handlers checking it skip
        ' UpdateDialog. The Finally block clears it even if filling fails.
        m_PreventEvents = True
        Try
            InitializeControls()
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    Private Sub InitializeControls()
        Dim l_Automatic As String = m_RiskContext.CommonString(CommonString.Automatic)
        ' The iteration combo puts Automatic at index 0, followed by the counts in "N0" format,
        ' for example "10,000". IterationsAreAutomatic tests index 0, and ReadInteger accepts the
        ' thousands separator.
        FillCombo(DXComboNoIterations, New String() {l_Automatic}.Concat(s_IterationCounts.Select(Function(n) n.ToString("N0"))))
        FillCombo(DXComboNoSimulations, s_SimulationCounts.Select(Function(n) CStr(n)))
        ' The CPU combo lists Automatic and then 1 to the processor count. For example, 8
        ' processors give 9 items, and index 0 means automatic.
        FillCombo(PalComboNoCPUs, New String() {l_Automatic}.Concat(Enumerable.Range(1, Environment.ProcessorCount).Select(Function(n) CStr(n))))
        FillEnumCombo(DXComboMultipleCPUSupport, s_CPUModes)
        FillEnumCombo(DXComboStaticValueDefault, s_StaticValueTypes)
        ' These percentile presets are read back by ReadPercent from the combo text, so "5%"
        ' becomes 0.05.
        FillCombo(DXComboStaticValueDefaultPercentile, {"1%", "5%", "10%", "50%", "90%", "95%", "99%"})
        FillEnumCombo(DXComboSamplingType, s_SamplingTypes)
        ' The generators are listed in the order Enum.GetValues returns, and SetDialogState and
        ' GetDialogState use that same call, so the indexes agree.
        FillEnumCombo(DXComboRandomNumberGenerator, [Enum].GetValues(GetType(RandomNumberGenerator)))
        ' Index 0 means an automatic seed and index 1 a fixed seed taken from DXTextInitialSeed.
        FillCombo(DXComboInitialSeed, {l_Automatic, Localizer.MiscText("FixedSeed")})
        ' Index 0 means a different seed for each simulation, as GetDialogState reads it.
        FillCombo(DXComboMultipleSimulationsSeed, {Localizer.MiscText("DifferentSeedEachSimulation"), Localizer.MiscText("SameSeedEachSimulation")})
        FillEnumCombo(DXComboCollectDistributionSamples, s_CollectSamples)
        ' Index 0 is Yes; smart sensitivity is on only at that index.
        FillCombo(DXComboSmartSensitivityAnalysis, {m_RiskContext.CommonString(CommonString.Yes), m_RiskContext.CommonString(CommonString.No)})
        FillEnumCombo(DXComboUpdateStatisticFunctions, s_StatisticUpdates)
        ' Index 0 enables all correlations and index 1 disables them, matching SetDialogState and
        ' GetDialogState.
        FillEnumCombo(DXComboCorrelations, {CorrelationEnabledState.AllCorrelationsEnabled, CorrelationEnabledState.AllCorrelationsDisabled})
        FillEnumCombo(DXComboExcelTool, s_ExcelTools)
        FillCombo(DXComboConvergenceTolerance, {"1%", "3%", "5%"})
        FillCombo(DXComboConvergenceConfidenceLevel, {"90%", "95%", "99%"})
        FillCombo(DXComboConvergencePercentile, {"5%", "50%", "90%", "95%"})

        ' The automatic maximum must be at least 100 and has no upper limit.
        PalTextAutoMaximum.Manager.ConfigureIntegerField(m_RiskContext, PalLabelAutoMaximum, 100, Nothing)
        PalRangeSelectorExcelToolTargetCell.Manager.ConfigureForExcelRangeSupport(m_RiskContext, PalTLPLabelExcelToolTargetCell, True)
        PalRangeSelectorExcelToolChangeCell.Manager.ConfigureForExcelRangeSupport(m_RiskContext, PalTLPLabelExcelToolChangeCell, True)

        Dim l_Menu As New DXPopupMenu()
        ' Set as Defaults is raised only after the whole dialog validates; Reset to Defaults needs
        ' no check.
        l_Menu.Items.Add(New DXMenuItem(m_RiskContext.CommonString(CommonString.SetAsDefaults), Sub() If ValidateDialog() Then RaiseEvent SetAsDefaults()))
        l_Menu.Items.Add(New DXMenuItem(m_RiskContext.CommonString(CommonString.ResetToDefaults), Sub() RaiseEvent ResetToDefaults()))
        InitializeStandardDropDownButton(DXDropDownButtonDefaults, StandardDropDownButton.Settings, l_Menu)
    End Sub

    Private Shared Sub FillCombo(p_Combo As DevExpress.XtraEditors.ComboBoxEdit, p_Items As IEnumerable(Of String))
        ' Clearing first makes a refill replace the items rather than append to them.
        p_Combo.Properties.Items.Clear()
        For Each l_Item In p_Items
            p_Combo.Properties.Items.Add(l_Item)
        Next
    End Sub

    Private Sub FillEnumCombo(p_Combo As DevExpress.XtraEditors.ComboBoxEdit, p_Values As IEnumerable)
        ' Each enum value is shown through the context's EnumString, in the order of p_Values,
        ' which is the order the index arrays use.
        FillCombo(p_Combo, p_Values.Cast(Of Object).Select(Function(v) m_RiskContext.EnumString(v)))
    End Sub

#Region "ISimulationSettingsDialog"

    Public Property ActiveTab As ISimulationSettingsDialog.Tab Implements ISimulationSettingsDialog.ActiveTab
        Get
            ' The tab page index is cast straight to the Tab enum, so the page order must match
            ' the enum's integer values.
            Return CType(DXTabCtrlMain.SelectedTabPageIndex, ISimulationSettingsDialog.Tab)
        End Get
        Set(value As ISimulationSettingsDialog.Tab)
            DXTabCtrlMain.SelectedTabPageIndex = CInt(value)
        End Set
    End Property

    Public Sub SetDialogState(p_Settings As SimulationSettings) Implements ISimulationSettingsDialog.SetDialogState
        ' Handlers are silenced while the controls are loaded, and UpdateDialog runs once at the
        ' end, after the flag is cleared.
        m_PreventEvents = True
        Try
            With p_Settings
                ' An automatic count selects index 0. Any other count clears the selection and is
                ' written as text, so for example 2500 shows as "2,500" even though it is not a
                ' preset.
                DXComboNoIterations.SelectedIndex = If(.NumIterations = SimulationSettings.AUTO_NUM_ITERATIONS, 0, -1)
                If .NumIterations <> SimulationSettings.AUTO_NUM_ITERATIONS Then DXComboNoIterations.Text = .NumIterations.ToString("N0")
                PalTextAutoMaximum.Manager.WriteIntegerToControl(.MaxAutoIterations)
                ' The simulation count is written as text, so counts outside the presets still
                ' show.
                DXComboNoSimulations.Text = CStr(.NumSimulations)
                DXComboMultipleCPUSupport.SelectedIndex = Array.IndexOf(s_CPUModes, .MultipleCPUMode)
                ' The CPU count follows the same scheme as iterations: index 0 for automatic,
                ' otherwise no selection and the number as text.
                PalComboNoCPUs.SelectedIndex = If(.MultipleCPUCount = SimulationSettings.AUTO_NUM_CPUS, 0, -1)
                If .MultipleCPUCount <> SimulationSettings.AUTO_NUM_CPUS Then PalComboNoCPUs.Text = CStr(.MultipleCPUCount)
                DXCheckButtonStaticValues.Checked = (.StdRecalcBehavior = StandardRecalcBehavior.StaticValues)
                ' The two recalculation buttons are loaded as opposites, the invariant
                ' RecalcChoice_CheckedChanged keeps afterwards.
                DXCheckButtonRandomValues.Checked = Not DXCheckButtonStaticValues.Checked
                DXComboStaticValueDefault.SelectedIndex = Array.IndexOf(s_StaticValueTypes, .StdRecalcWithoutRiskStatic)
                ' PercentText turns the stored fraction into percent text; for example, 0.95
                ' becomes "95%".
                DXComboStaticValueDefaultPercentile.Text = PercentText(.StdRecalcWithoutRiskStaticPercentile)
                DXTextActiveSimulationNumber.Text = CStr(.StdRecalcActiveSimulationNumber)
                ' The simulation names have no control. They are held in m_SimulationNames,
                ' replaced by SimulationNamesDialogClosed and written back by GetDialogState.
                m_SimulationNames = .SimulationNames

                PalRadioGroupAutomaticResults.SelectedIndex = Array.IndexOf(s_ResultsDisplays, .AutomaticResultsDisplay)
                PalTLPCheckMinimizeExcel.Checked = .MinimizeExcelRaw
                PalTLPCheckShowSimulationProgressWindow.Checked = .ShowSimulationProgressWindow
                PalTLPCheckLiveUpdate.Checked = .LiveUpdateRaw
                PalTLPCheckShowExcelRecalculations.Checked = .ShowExcelRecalculationsRaw
                PalTLPCheckPauseOnOutputErrors.Checked = .PauseOnOutputErrorsRaw

                DXComboSamplingType.SelectedIndex = Array.IndexOf(s_SamplingTypes, .SamplingType)
                DXComboRandomNumberGenerator.SelectedIndex = Array.IndexOf([Enum].GetValues(GetType(RandomNumberGenerator)), .RandomNumberGenerator)
                ' The automatic seed selects index 0 and leaves the seed box empty. Any other seed
                ' selects Fixed and shows its number.
                DXComboInitialSeed.SelectedIndex = If(.RandomSeed = SimulationSettings.AUTO_SEED, 0, 1)
                DXTextInitialSeed.Text = If(.RandomSeed = SimulationSettings.AUTO_SEED, "", CStr(.RandomSeed))
                DXComboMultipleSimulationsSeed.SelectedIndex = If(.RandomSeedChangesForMultipleSimulations, 0, 1)
                DXComboCollectDistributionSamples.SelectedIndex = Array.IndexOf(s_CollectSamples, .CollectDistributionSamples)
                DXComboSmartSensitivityAnalysis.SelectedIndex = If(.SmartSensitivityAnalysisEnabled, 0, 1)
                DXComboUpdateStatisticFunctions.SelectedIndex = Array.IndexOf(s_StatisticUpdates, .StatisticFunctionUpdating)
                DXComboCorrelations.SelectedIndex = If(.CorrelationEnabledState = CorrelationEnabledState.AllCorrelationsEnabled, 0, 1)

                PalTLPCheckMacroBeforeSimulation.Checked = .MacroBeforeSimulationEnabled
                PalTLPCheckMacroBeforeRecalc.Checked = .MacroBeforeRecalculationEnabled
                PalTLPCheckMacroAfterRecalc.Checked = .MacroAfterRecalculationEnabled
                PalTLPCheckMacroAfterSimulation.Checked = .MacroAfterSimulationEnabled
                DXTextMacroBeforeSimulation.Text = .MacroBeforeSimulation
                DXTextMacroBeforeRecalc.Text = .MacroBeforeRecalculation
                DXTextMacroAfterRecalc.Text = .MacroAfterRecalculation
                DXTextMacroAfterSimulation.Text = .MacroAfterSimulation
                ' A VBA mode with no macro ticked is the "no macro" state.
                DXCheckEditVBAMacros.Checked = (.MacroMode = Main.MacroMode.VBAMacro) AndAlso
                    (.MacroBeforeSimulationEnabled Or .MacroBeforeRecalculationEnabled Or .MacroAfterRecalculationEnabled Or .MacroAfterSimulationEnabled)
                ' Every mode other than VBAMacro is an Excel tool, so the Excel box is ticked
                ' exactly when VBA is not the mode. The two boxes are therefore never both ticked
                ' after loading.
                DXCheckEditExcelTool.Checked = (.MacroMode <> Main.MacroMode.VBAMacro)
                ' In VBA mode the tool combo defaults to index 0, the first Excel tool.
                DXComboExcelTool.SelectedIndex = Math.Max(0, Array.IndexOf(s_ExcelTools, .MacroMode))
                ' The radio index is the enum's integer value, so the radio order must match
                ' MacroRecalculationBehavior.
                PalRadioGroupMacroAdditionalCalculations.SelectedIndex = CInt(.MacroRecalculationBehavior)
                ' WriteRange shows an empty box when no cell is stored.
                WriteRange(PalRangeSelectorExcelToolTargetCell, .GoalSeekTargetCell)
                WriteRange(PalRangeSelectorExcelToolChangeCell, .GoalSeekChangingCell)
                ' CStr formats the target value in the current culture, the same culture
                ' ReadDouble later parses with.
                DXTextExcelToolValue.Text = CStr(.GoalSeekTargetValue)

                PalTLPCheckConvergenceTesting.Checked = .ConvergenceTestingEnabledRaw
                DXTextConvergenceTestingPeriod.Text = CStr(.ConvergenceTestingPeriod)
                PalRadioGroupMonitor.SelectedIndex = If(.ConvergenceTestAllOutputs, 0, 1)
                DXComboConvergenceTolerance.Text = PercentText(.ConvergenceTolerance)
                DXComboConvergenceConfidenceLevel_Value = .ConvergenceConfidenceLevel
                PalTLPCheckConvergenceTestMean.Checked = .ConvergencePerformMeanTest
                PalTLPCheckConvergenceTestStdDeviation.Checked = .ConvergencePerformStdDeviationTest
                PalTLPCheckConvergenceTestPercentile.Checked = .ConvergencePerformPercentileTest
                DXComboConvergencePercentile_Value = .ConvergencePercentileToTest
            End With
        Finally
            m_PreventEvents = False
        End Try
        UpdateDialog()
    End Sub

    ''' <summary>Writes the controls into p_Settings; call ValidateDialog first.</summary>
    Public Sub GetDialogState(p_Settings As SimulationSettings) Implements ISimulationSettingsDialog.GetDialogState
        With p_Settings
            ' Automatic iterations are stored as the AUTO constant; otherwise the typed text is
            ' parsed.
            Dim l_Iterations As Integer = If(IterationsAreAutomatic, SimulationSettings.AUTO_NUM_ITERATIONS, ReadInteger(DXComboNoIterations.Text))
            Dim l_Simulations As Integer = ReadInteger(DXComboNoSimulations.Text)
            ' The order keeps every intermediate state legal: one simulation while the iteration
            ' count changes, then the count of simulations, then the active simulation number.
            .NumSimulations = 1
            .NumIterations = l_Iterations
            ' The automatic maximum is written only in automatic mode; otherwise the stored value
            ' is left as it was.
            If IterationsAreAutomatic Then .MaxAutoIterations = PalTextAutoMaximum.Manager.ReadIntegerFromControl()
            .NumSimulations = l_Simulations
            .StdRecalcActiveSimulationNumber = ReadInteger(DXTextActiveSimulationNumber.Text)
            ' This index is used directly. ValidateDialog refuses a negative selection here, which
            ' would otherwise be out of range.
            .MultipleCPUMode = s_CPUModes(DXComboMultipleCPUSupport.SelectedIndex)
            ' CPU index 0 means automatic; any other selection or typed text is parsed as a count.
            .MultipleCPUCount = If(PalComboNoCPUs.SelectedIndex = 0, SimulationSettings.AUTO_NUM_CPUS, ReadInteger(PalComboNoCPUs.Text))
            .StdRecalcBehavior = If(DXCheckButtonStaticValues.Checked, StandardRecalcBehavior.StaticValues, StandardRecalcBehavior.RandomValues)
            .StdRecalcWithoutRiskStatic = s_StaticValueTypes(DXComboStaticValueDefault.SelectedIndex)
            ' The percentile is written only for the Percentile type, so other types keep the
            ' stored percentile.
            If .StdRecalcWithoutRiskStatic = StaticValueType.Percentile Then .StdRecalcWithoutRiskStaticPercentile = ReadPercent(DXComboStaticValueDefaultPercentile.Text)
            .SimulationNames = m_SimulationNames

            ' The radio group has no fallback, so it must have a selection when this runs.
            .AutomaticResultsDisplay = s_ResultsDisplays(PalRadioGroupAutomaticResults.SelectedIndex)
            .MinimizeExcel = PalTLPCheckMinimizeExcel.Checked
            .ShowSimulationProgressWindow = PalTLPCheckShowSimulationProgressWindow.Checked
            .LiveUpdate = PalTLPCheckLiveUpdate.Checked
            .ShowExcelRecalculations = PalTLPCheckShowExcelRecalculations.Checked
            .PauseOnOutputErrors = PalTLPCheckPauseOnOutputErrors.Checked

            .SamplingType = s_SamplingTypes(DXComboSamplingType.SelectedIndex)
            ' The same Enum.GetValues order as when filling maps the index back to the generator.
            .RandomNumberGenerator = CType([Enum].GetValues(GetType(RandomNumberGenerator)).GetValue(DXComboRandomNumberGenerator.SelectedIndex), RandomNumberGenerator)
            ' A fixed seed is parsed from the seed box; ValidateDialog has already refused seeds
            ' below 1.
            .RandomSeed = If(DXComboInitialSeed.SelectedIndex = 0, SimulationSettings.AUTO_SEED, ReadInteger(DXTextInitialSeed.Text))
            .RandomSeedChangesForMultipleSimulations = (DXComboMultipleSimulationsSeed.SelectedIndex = 0)
            .CollectDistributionSamples = s_CollectSamples(DXComboCollectDistributionSamples.SelectedIndex)
            .SmartSensitivityAnalysisEnabled = (DXComboSmartSensitivityAnalysis.SelectedIndex = 0)
            .StatisticFunctionUpdating = s_StatisticUpdates(DXComboUpdateStatisticFunctions.SelectedIndex)
            .CorrelationEnabledState = If(DXComboCorrelations.SelectedIndex = 0, CorrelationEnabledState.AllCorrelationsEnabled, CorrelationEnabledState.AllCorrelationsDisabled)

            Dim l_Mode As MacroMode = OptionGroupMacroMode_Value
            ' With no macro mode chosen, the stored mode becomes VBAMacro with every macro
            ' disabled, the state SetDialogState reads back as "no macro".
            .MacroMode = If(l_Mode = MacroMode.ExcelTool, s_ExcelTools(DXComboExcelTool.SelectedIndex), Main.MacroMode.VBAMacro)
            ' With no macro chosen, no macro stays enabled; the names are kept for next time.
            .MacroBeforeSimulationEnabled = (l_Mode = MacroMode.EachIteration) And PalTLPCheckMacroBeforeSimulation.Checked
            .MacroBeforeRecalculationEnabled = (l_Mode = MacroMode.EachIteration) And PalTLPCheckMacroBeforeRecalc.Checked
            .MacroAfterRecalculationEnabled = (l_Mode = MacroMode.EachIteration) And PalTLPCheckMacroAfterRecalc.Checked
            .MacroAfterSimulationEnabled = (l_Mode = MacroMode.EachIteration) And PalTLPCheckMacroAfterSimulation.Checked
            ' Names are trimmed before they are stored, matching the trimmed-length check in
            ' ValidateDialog.
            .MacroBeforeSimulation = DXTextMacroBeforeSimulation.Text.Trim
            .MacroBeforeRecalculation = DXTextMacroBeforeRecalc.Text.Trim
            .MacroAfterRecalculation = DXTextMacroAfterRecalc.Text.Trim
            .MacroAfterSimulation = DXTextMacroAfterSimulation.Text.Trim
            .MacroRecalculationBehavior = CType(PalRadioGroupMacroAdditionalCalculations.SelectedIndex, MacroRecalculationBehavior)
            ' Cells and the target value are written only for Goal Seek; other tools keep the
            ' stored ones.
            If .MacroMode = Main.MacroMode.GoalSeekTool Then
                .GoalSeekTargetCell = PalRangeSelectorExcelToolTargetCell.Manager.ReadRangeFromControl()
                .GoalSeekChangingCell = PalRangeSelectorExcelToolChangeCell.Manager.ReadRangeFromControl()
                .GoalSeekTargetValue = ReadDouble(DXTextExcelToolValue.Text)
            End If

            .ConvergenceTestingEnabled = PalTLPCheckConvergenceTesting.Checked
            ' The period is written even when convergence testing is off, so bad text there stores
            ' -1.
            .ConvergenceTestingPeriod = ReadInteger(DXTextConvergenceTestingPeriod.Text)
            .ConvergenceTestAllOutputs = (PalRadioGroupMonitor.SelectedIndex = 0)
            ' ReadPercent stores the tolerance as a fraction; for example, "3%" becomes 0.03.
            .ConvergenceTolerance = ReadPercent(DXComboConvergenceTolerance.Text)
            .ConvergenceConfidenceLevel = DXComboConvergenceConfidenceLevel_Value
            .ConvergencePerformMeanTest = PalTLPCheckConvergenceTestMean.Checked
            .ConvergencePerformStdDeviationTest = PalTLPCheckConvergenceTestStdDeviation.Checked
            .ConvergencePerformPercentileTest = PalTLPCheckConvergenceTestPercentile.Checked
            ' The percentile is written only while its test is ticked; otherwise the stored
            ' percentile stays.
            If .ConvergencePerformPercentileTest Then .ConvergencePercentileToTest = DXComboConvergencePercentile_Value
        End With
    End Sub

    Public Sub ReportSettingsDialogClosed(p_ReportsSelected As Boolean) Implements ISimulationSettingsDialog.ReportSettingsDialogClosed
        ' The flag is True when the report dialog closed with no reports selected.
        m_ReportSettingsDialogClosedWithNoSelections = Not p_ReportsSelected
    End Sub

    Public Sub SimulationNamesDialogClosed(p_SimulationNames As String()) Implements ISimulationSettingsDialog.SimulationNamesDialogClosed
        ' The names replace the held array and reach the settings only through GetDialogState.
        m_SimulationNames = p_SimulationNames
    End Sub

#End Region

#Region "Validation"

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult None keeps the dialog open when ValidateDialog refuses an entry.
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>
    ''' Checks every entry that GetDialogState reads, in tab order. The first bad entry is shown on
    ''' its tab with a message, and False is returned.
    ''' </summary>
    Friend Function ValidateDialog() As Boolean
        Dim l_Simulations, l_Active, l_Value As Integer
        ' ReadInteger returns -1 for unreadable text, so "< 1" refuses non-numbers as well as
        ' zero. For example, "abc" reads as -1 and is refused.
        If Not IterationsAreAutomatic AndAlso ReadInteger(DXComboNoIterations.Text) < 1 Then Return Refuse(DXComboNoIterations, "InvalidNumberOfIterations")
        ' The automatic maximum is checked by its own text manager, which reports its own error.
        If IterationsAreAutomatic AndAlso Not PalTextAutoMaximum.Manager.ValidateInteractive() Then Return False
        l_Simulations = ReadInteger(DXComboNoSimulations.Text)
        If l_Simulations < 1 Then Return Refuse(DXComboNoSimulations, "InvalidNumberOfSimulations")
        ' Automatic iterations allow only one simulation. For example, Automatic with 2
        ' simulations is refused.
        If IterationsAreAutomatic AndAlso l_Simulations > 1 Then Return Refuse(DXComboNoSimulations, "AutomaticIterationsNeedOneSimulation")
        If DXComboMultipleCPUSupport.SelectedIndex < 0 Then Return Refuse(DXComboMultipleCPUSupport, "ChooseMultipleCPUMode")
        ' A typed CPU count must be a positive whole number; index 0, Automatic, skips the check.
        If PalComboNoCPUs.SelectedIndex <> 0 AndAlso ReadInteger(PalComboNoCPUs.Text) < 1 Then Return Refuse(PalComboNoCPUs, "InvalidNumberOfCPUs")
        l_Active = ReadInteger(DXTextActiveSimulationNumber.Text)
        ' The active simulation must lie in 1 to the simulation count. For example, with 3
        ' simulations, 4 is refused.
        If l_Active < 1 OrElse l_Active > l_Simulations Then Return Refuse(DXTextActiveSimulationNumber, "InvalidActiveSimulationNumber")
        ' The percentile is checked only while it is enabled, that is, with static values and the
        ' Percentile type.
        If DXCheckButtonStaticValues.Checked AndAlso DXComboStaticValueDefault.SelectedIndex = Array.IndexOf(s_StaticValueTypes, StaticValueType.Percentile) Then
            Dim l_Percentile As Double = ReadPercent(DXComboStaticValueDefaultPercentile.Text)
            ' The bounds are exclusive, so "0%" and "100%" are refused. NaN fails both
            ' comparisons, so text that is not a number is refused too.
            If Not (l_Percentile > 0 And l_Percentile < 1) Then Return Refuse(DXComboStaticValueDefaultPercentile, "InvalidPercentile")
        End If
        ' A fixed seed must be a whole number of at least 1; the automatic seed skips the check.
        If DXComboInitialSeed.SelectedIndex = 1 AndAlso ReadInteger(DXTextInitialSeed.Text) < 1 Then Return Refuse(DXTextInitialSeed, "InvalidRandomSeed")
        Select Case OptionGroupMacroMode_Value
            Case MacroMode.EachIteration
                Dim l_Macro = SelectedVBAMacroCheckEdit()
                ' When SelectedVBAMacroCheckEdit returns Nothing, the entry is refused and the
                ' error is placed on the first macro check box.
                If l_Macro Is Nothing Then Return Refuse(PalTLPCheckMacroBeforeSimulation, "ChooseAtLeastOneMacro")
                For Each l_Pair In {Tuple.Create(PalTLPCheckMacroBeforeSimulation, DXTextMacroBeforeSimulation), Tuple.Create(PalTLPCheckMacroBeforeRecalc, DXTextMacroBeforeRecalc),
                                    Tuple.Create(PalTLPCheckMacroAfterRecalc, DXTextMacroAfterRecalc), Tuple.Create(PalTLPCheckMacroAfterSimulation, DXTextMacroAfterSimulation)}
                    ' Every ticked macro point needs a name that is not blank after trimming.
                    If l_Pair.Item1.Checked AndAlso l_Pair.Item2.Text.Trim.Length = 0 Then Return Refuse(l_Pair.Item2, "MissingMacroName")
                Next
            Case MacroMode.ExcelTool
                ' Only Goal Seek needs cells and a value. Math.Max treats no selection as the
                ' first tool, Goal Seek.
                If s_ExcelTools(Math.Max(0, DXComboExcelTool.SelectedIndex)) = Main.MacroMode.GoalSeekTool Then
                    If Not PalRangeSelectorExcelToolTargetCell.Manager.ValidateInteractive() Then Return False
                    If Not PalRangeSelectorExcelToolChangeCell.Manager.ValidateInteractive() Then Return False
                    ' ReadDouble returns NaN for text that is not a number, and that is refused.
                    If Double.IsNaN(ReadDouble(DXTextExcelToolValue.Text)) Then Return Refuse(DXTextExcelToolValue, "InvalidGoalSeekValue")
                End If
        End Select
        l_Value = ReadInteger(DXTextConvergenceTestingPeriod.Text)
        ' The period is read always but checked only while convergence testing is on.
        If PalTLPCheckConvergenceTesting.Checked AndAlso l_Value < 1 Then Return Refuse(DXTextConvergenceTestingPeriod, "InvalidConvergencePeriod")
        ' The tolerance is checked even with testing off. NaN fails "> 0", so non-numbers are
        ' refused along with zero.
        If Not (ReadPercent(DXComboConvergenceTolerance.Text) > 0) Then Return Refuse(DXComboConvergenceTolerance, "InvalidConvergenceTolerance")
        Dim l_Level As Double = DXComboConvergenceConfidenceLevel_Value
        ' The confidence level must lie strictly between 0 and 1.
        If Not (l_Level > 0 And l_Level < 1) Then Return Refuse(DXComboConvergenceConfidenceLevel, "InvalidConfidenceLevel")
        If PalTLPCheckConvergenceTestPercentile.Checked Then
            Dim l_Percentile As Double = DXComboConvergencePercentile_Value
            If Not (l_Percentile > 0 And l_Percentile < 1) Then Return Refuse(DXComboConvergencePercentile, "InvalidPercentile")
        End If
        ' With testing on, at least one of the three tests must be ticked.
        If PalTLPCheckConvergenceTesting.Checked AndAlso Not (PalTLPCheckConvergenceTestMean.Checked Or PalTLPCheckConvergenceTestStdDeviation.Checked Or PalTLPCheckConvergenceTestPercentile.Checked) Then
            Return Refuse(PalTLPCheckConvergenceTestMean, "ChooseAtLeastOneConvergenceTest")
        End If
        Return True
    End Function

    Private Function Refuse(p_Control As Control, p_MessageID As String) As Boolean
        ' The localized message for p_MessageID is passed with the control the error concerns.
        ' Returning False lets callers write "Return Refuse(...)".
        m_RiskContext.DisplayFormError(Me, Localizer.Message(p_MessageID), p_Control)
        Return False
    End Function

    Private ReadOnly Property IterationsAreAutomatic As Boolean
        Get
            ' Only the Automatic item at index 0 counts as automatic; typed text leaves a
            ' different index.
            Return DXComboNoIterations.SelectedIndex = 0
        End Get
    End Property

    ''' <summary>The check box ticked on the Macros tab (the two exclude each other).</summary>
    Private ReadOnly Property OptionGroupMacroMode_Value As MacroMode
        Get
            ' VBA is tested first, so it wins if both boxes were ever ticked; the handlers keep
            ' them exclusive.
            If DXCheckEditVBAMacros.Checked Then Return MacroMode.EachIteration
            If DXCheckEditExcelTool.Checked Then Return MacroMode.ExcelTool
            Return MacroMode.None
        End Get
    End Property

    ''' <summary>A whole number of at least zero as typed ("1,000" included); -1 for anything else.</summary>
    Private Shared Function ReadInteger(p_Text As String) As Integer
        Dim l_Value As Integer
        ' AllowThousands alone permits no sign or decimal point. For example, "1,000" reads as
        ' 1000 in a culture using the comma, while "-5", "2.5" and overflowing text give -1.
        If Integer.TryParse(p_Text.Trim, NumberStyles.AllowThousands, CultureInfo.CurrentCulture, l_Value) Then Return l_Value
        Return -1
    End Function

    Private Shared Function ReadDouble(p_Text As String) As Double
        Dim l_Value As Double
        ' Float allows a sign, a decimal point and an exponent; failure yields NaN, which the
        ' callers test for.
        If Double.TryParse(p_Text.Trim, NumberStyles.Float Or NumberStyles.AllowThousands, CultureInfo.CurrentCulture, l_Value) Then Return l_Value
        Return Double.NaN
    End Function

    ''' <summary>"95%" or "95" read as 0.95, as the convergence combos do; NaN when not a number.</summary>
    Private Shared Function ReadPercent(p_Text As String) As Double
        ' A trailing "%" is optional, and the number is always divided by 100. For example, "2.5%"
        ' and "2.5" both give 0.025, and NaN stays NaN.
        Return ReadDouble(StringUtil.RemoveTrailingString(p_Text.Trim, "%")) / 100.0
    End Function

    Private Shared Function PercentText(p_Fraction As Double) As String
        ' The fraction is multiplied by 100 and formatted by CStr in the current culture; for
        ' example, 0.95 becomes "95%".
        Return CStr(p_Fraction * 100) & "%"
    End Function

    Private Shared Sub WriteRange(p_Control As ExcelTextEdit, p_Range As Microsoft.Office.Interop.Excel.Range)
        ' Without a stored range the control is simply emptied instead of going through its
        ' manager.
        If p_Range Is Nothing Then
            p_Control.Text = ""
        Else
            p_Control.Manager.WriteRangeToControl(p_Range)
        End If
    End Sub

#End Region

#Region "Control handlers"

    ''' <summary>Enables each control only while the choices it depends on are made.</summary>
    Private Sub UpdateDialog()
        ' The flag stops handlers from re-entering UpdateDialog while enabled and visible states
        ' change.
        m_PreventEvents = True
        Try
            Dim l_Static As Boolean = DXCheckButtonStaticValues.Checked
            DXComboStaticValueDefault.Enabled = l_Static
            PalTLPLabelStaticValueDefault.Enabled = l_Static
            ' The percentile combo needs both static values and the Percentile type.
            Dim l_Percentile As Boolean = l_Static AndAlso DXComboStaticValueDefault.SelectedIndex = Array.IndexOf(s_StaticValueTypes, StaticValueType.Percentile)
            DXComboStaticValueDefaultPercentile.Enabled = l_Percentile
            PalTLPLabelStaticValueDefaultPercentile.Enabled = l_Percentile
            PalLabelAutoMaximum.Visible = IterationsAreAutomatic
            PalTextAutoMaximum.Visible = IterationsAreAutomatic
            ' The CPU count is editable only in Enabled mode; the ">= 0" test avoids indexing with
            ' -1.
            PalComboNoCPUs.Enabled = (DXComboMultipleCPUSupport.SelectedIndex >= 0 AndAlso s_CPUModes(DXComboMultipleCPUSupport.SelectedIndex) = MultipleCPUMode.Enabled)
            PalTLPLabelNoCPUs.Enabled = PalComboNoCPUs.Enabled
            DXTextInitialSeed.Enabled = (DXComboInitialSeed.SelectedIndex = 1)
            Dim l_Mode As MacroMode = OptionGroupMacroMode_Value
            DXPanelVBAMacros.Enabled = (l_Mode = MacroMode.EachIteration)
            DXTextMacroBeforeSimulation.Enabled = PalTLPCheckMacroBeforeSimulation.Checked
            DXTextMacroBeforeRecalc.Enabled = PalTLPCheckMacroBeforeRecalc.Checked
            DXTextMacroAfterRecalc.Enabled = PalTLPCheckMacroAfterRecalc.Checked
            DXTextMacroAfterSimulation.Enabled = PalTLPCheckMacroAfterSimulation.Checked
            DXPanelExcelTool.Enabled = (l_Mode = MacroMode.ExcelTool)
            ' The Goal Seek panel shows for index 0, Goal Seek, or for no selection, matching the
            ' Math.Max fallback in ValidateDialog.
            TLPanelGoalSeekTool.Visible = (DXComboExcelTool.SelectedIndex <= 0)
            ' The recalculation choice applies to both VBA macros and Excel tools, but not when
            ' neither is chosen.
            PalGroupMacroAdditionalCalculations.Enabled = (l_Mode <> MacroMode.None)
            Dim l_Convergence As Boolean = PalTLPCheckConvergenceTesting.Checked
            DXTextConvergenceTestingPeriod.Enabled = l_Convergence
            PalGroupConvergenceTests.Enabled = l_Convergence
            PalGroupConvergenceMonitor.Enabled = l_Convergence
            ' The percentile combo follows its own check box, inside the group that convergence
            ' testing enables.
            DXComboConvergencePercentile.Enabled = PalTLPCheckConvergenceTestPercentile.Checked
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    Private Sub Choice_Changed(sender As Object, e As EventArgs) Handles DXComboInitialSeed.SelectedIndexChanged,
            DXComboNoIterations.SelectedIndexChanged, DXComboMultipleCPUSupport.SelectedIndexChanged, DXComboStaticValueDefault.SelectedIndexChanged,
            DXComboExcelTool.SelectedIndexChanged, PalTLPCheckConvergenceTesting.CheckedChanged, PalTLPCheckConvergenceTestPercentile.CheckedChanged,
            PalTLPCheckMacroBeforeSimulation.CheckStateChanged, PalTLPCheckMacroBeforeRecalc.CheckStateChanged,
            PalTLPCheckMacroAfterRecalc.CheckStateChanged, PalTLPCheckMacroAfterSimulation.CheckStateChanged
        ' Changes made by code while m_PreventEvents is set are ignored here.
        If Not m_PreventEvents Then UpdateDialog()
    End Sub

    ''' <summary>Static and random values are two radio-style boxes; ticking one clears the other.</summary>
    Private Sub RecalcChoice_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonStaticValues.CheckedChanged, DXCheckButtonRandomValues.CheckedChanged
        If m_PreventEvents Then Return
        Dim l_Other = If(sender Is DXCheckButtonStaticValues, DXCheckButtonRandomValues, DXCheckButtonStaticValues)
        ' Setting the other box re-enters this handler, which then sets the sender to the value it
        ' already has, so the recursion stops. For example, ticking Static clears Random, and
        ' Random's event sets Static to True again, which is no change.
        l_Other.Checked = Not CType(sender, DevExpress.XtraEditors.CheckEdit).Checked
        UpdateDialog()
    End Sub

    ''' <summary>VBA macros and an Excel tool cannot run together; both may be off.</summary>
    Private Sub MacroChoice_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckEditVBAMacros.CheckedChanged, DXCheckEditExcelTool.CheckedChanged
        If m_PreventEvents Then Return
        ' Only ticking a box clears the other one. Unticking leaves both off, which means
        ' MacroMode.None.
        If CType(sender, DevExpress.XtraEditors.CheckEdit).Checked Then
            ' The flag stops the other box's handler, so it does not run UpdateDialog during the
            ' change.
            m_PreventEvents = True
            If sender Is DXCheckEditVBAMacros Then DXCheckEditExcelTool.Checked = False Else DXCheckEditVBAMacros.Checked = False
            m_PreventEvents = False
        End If
        UpdateDialog()
    End Sub

    Private Sub DXButtonSimulationNames_Click(sender As Object, e As EventArgs) Handles DXButtonSimulationNames.Click
        ' The names dialog gets at least 1 as the simulation count, even when the count text does
        ' not read (-1).
        RaiseEvent DisplaySimulationNamesDialog(New SimulationNamesSettings(m_SimulationNames, Math.Max(1, ReadInteger(DXComboNoSimulations.Text))))
    End Sub

    Private Sub ExcelToolCell_Click(sender As Object, e As EventArgs) Handles PalRangeSelectorExcelToolTargetCell.Click, PalRangeSelectorExcelToolChangeCell.Click
        ' The clicked selector is remembered so the picked cell can be written into that control.
        m_ControlToReceiveCellAddress = CType(sender, ExcelTextEdit)
        RaiseEvent DisplayExcelRangeSelector(New ExcelRangeSelectorEventArgs(m_RiskContext, m_ControlToReceiveCellAddress.Manager,
                                                                             m_RiskContext.CommonString(CommonString.RangeSelectorDialogTitle)))
    End Sub

#End Region

End Class
