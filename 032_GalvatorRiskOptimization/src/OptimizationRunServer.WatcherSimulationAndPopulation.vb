' Copies the current optimization run's state out of m_Context into the watcher configuration that
' the progress process reads. It also drives the per-run engine steps around that link.
' SetWatcherConfiguration fills per-adjustable-cell and per-constraint lists, stopping limits,
' goal text and display formats. CloseProgressWindow raises a cross-process shutdown request and
' waits for the reply, and m_ClosedOptimizationProgressWindows makes it act once.
' RunRiskOptSimulation advances the simulation seed and runs optional user macros around one
' simulation, then reads summary statistics back from hidden-sheet cells.
' InitializeEvolverPopulation creates the genetic-algorithm population whose handle lives in
' OptRunInfo.PopHandle, and DestroyEvolverPopulation releases such a handle after a validity
' check.
Imports System.Reflection
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Progress

Partial Public Class OptimizationRunServer
#Region "Member Variables"

#End Region

#Region "Sending info to Progress Server"

    ''' <summary>
    ''' Fills the passed configuration in place, and every list member is only appended to with Add.
    ''' Entries line up by position with adjustable cells or constraints only if those lists start
    ''' empty.
    ''' </summary>
    Private Sub SetWatcherConfiguration(ByVal p_WatcherConfiguration As OptWatcherConfiguration)
        If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText(
                        MethodBase.GetCurrentMethod.Name & ": entering", False)
        With p_WatcherConfiguration
            ' A NumIterations of -1 marks an automatic iteration count, in which case
            ' Runtime_NumIterations is left untouched further down.
            .AutoNumIterations = (m_Context.SimulationSettings.NumIterations = -1)
            .AllAdjustableCellNames = m_Context.OptRunInfo.AllAdjustableCellNames

            Dim index As Integer
            ' Number formats are collected in group, then range, then cell order over enabled
            ' ranges only, so entry n belongs to the nth enabled adjustable cell. The integer-flag
            ' loop below walks the same order so its list stays aligned with this one.
            For Each adjGroup As OptAdjustableCellGroup In m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups
                For Each myrg As OptAdjustableCellRange In adjGroup.AdjustableCellRanges
                    If myrg.Enabled Then
                        For Each c As Range In myrg.AdjustableCells.Cells
                            index += 1
                            .AllAdjustableCellNumberFormat.Add(CStr(c.NumberFormat))
                        Next
                    End If
                Next
            Next
            ' This loop visits the same enabled ranges and adds one flag per cell.
            For Each adjGroup As OptAdjustableCellGroup In m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups
                For Each rng As OptAdjustableCellRange In adjGroup.AdjustableCellRanges
                    If Not rng.Enabled Then Continue For
                    For Each c As Object In rng.AdjustableCells
                        Dim b As Boolean
                        Try
                            ' The flag is True only when the group uses standard evolutionary or
                            ' warm-start evolutionary solving and the range is marked integer. An
                            ' exception here is swallowed, so a flag is still added and the list
                            ' keeps one entry per cell.
                            b = ((adjGroup.SolvingMethod = OptimizerSolvingMethod.StandardEvolutionaryMethod OrElse adjGroup.SolvingMethod = OptimizerSolvingMethod.EvolutionaryMethodWithWarmStart) AndAlso rng.IsInteger)
                        Catch ex As Exception

                        End Try
                        .AllAdjustableCells_IsInteger.Add(b)
                    Next
                Next
            Next
            ' The date flags run over the adjustable-cell name list by zero-based index, so this
            ' list's length follows AllAdjustableCellNames rather than the enabled-range walk
            ' above.
            For cellIndex = 0 To .AllAdjustableCellNames.Count - 1
                .AllAdjustableCells_IsDate.Add(
                    m_Context.OptRunInfo.AllAdjustableCells_FormatAsDate(cellIndex)
                    )
            Next cellIndex
            ' Groups are not filtered by Enabled here, so AdjustableGroupSolvingMethods gets one
            ' integer per group and its length equals AdjustableGroupCount.
            .AdjustableGroupCount = m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.Count
            For Each grp As OptAdjustableCellGroup In m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups
                .AdjustableGroupSolvingMethods.Add(CInt(grp.SolvingMethod))
            Next grp
            .ConstraintSolverMode = m_Context.OptRunInfo.ConstraintSolverMode
            .ExcelHwnd = m_Context.ExcelHwnd

            .LogPath = m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath
            .NumConstraints = m_Context.OptRunInfo.AtomicConstraintObjects.Count
            .OptimizationStartedFromGUI = m_OptimizationStartedFromGUI
            .PopHandle = m_Context.OptRunInfo.PopHandle
            .PopulationSize = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GAPopulationSize
            ' Each stopping limit is written only when its stopping condition is enabled,
            ' otherwise the configuration keeps whatever value it already had. A standard analysis
            ' copies the runtime trial count and time span directly.
            If m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Standard Then

                If (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.TrialCountStoppingCondition) Then
                    .Runtime_TrialCount = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.TrialCount
                End If

                If (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.TimeSpanStoppingCondition) Then
                    .Runtime_Milliseconds = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.TimeSpanInMilliseconds
                End If
            Else
                ' For an efficient frontier the trial limit covers the whole run, so the per-value
                ' trial count is multiplied by the size of the initial constraining-value
                ' collection. For example, 1000 trials per value with 5 values gives a
                ' Runtime_TrialCount of 5000.
                If (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled) Then
                    .Runtime_TrialCount = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime.EFTrialCountPerConstrainingValue * m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count
                End If

                If (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled) Then
                    .Runtime_Milliseconds = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanInMilliseconds
                End If
            End If
            If Not .AutoNumIterations Then
                .Runtime_NumIterations = m_Context.SimulationSettings.NumIterations
            End If

            .WatermarkedGraphs = m_Context.License.WatermarkGraphs
            .WatermarkText = m_Context.License.GraphWatermarkText
            .TargetCellNumberFormat = m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize.NumberFormat
            .TargetCellValuesTreatedAsDates = m_Context.OptRunInfo.TargetCellValuesTreatedAsDates
            .TargetIsDistributed = m_Context.OptRunInfo.TargetCellNumberFormatter.IsDistributed
            ' The distribution statistic is only meaningful for a distributed target, so it stays
            ' unset otherwise.
            If (.TargetIsDistributed) Then
                .TargetDistributionStatistic = m_Context.OptRunInfo.TargetCellNumberFormatter.OptimizerStatistic
            End If
            .OptimizationEngine = m_Context.OptRunInfo.RuntimeEngine
            .ProgressGraphPath = m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.ProgressGraphPath
            .DebugLocalization = Localization.DebugMode
            .MCoreOptimization = m_Context.OptRunInfo.MCoreOptimization
            .MCoreNumWorkerProcesses = m_Context.OptRunInfo.MCoreNumWorkerProcesses
            ' Every constraint adds exactly one entry to each of the five per-constraint lists,
            ' keeping them index-aligned with AtomicConstraintObjects. A constraint without a
            ' number formatter gets placeholders: an empty format, not distributed, Mean, and a
            ' NaN range.
            For constraintIndex = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                Dim cv As OptAtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(constraintIndex)
                .AllConstraints_IsDate.Add(cv.FormatAsDate)
                If cv.NumberFormatter IsNot Nothing Then
                    .AllConstraints_NumberFormat.Add(cv.SimpleEntry_ConstrainedCell_NumberFormat)
                    .AllConstraints_IsDistributed.Add(cv.NumberFormatter.IsDistributed)
                    .AllConstraints_DistributionStatistic.Add(cv.NumberFormatter.OptimizerStatistic)
                    .AllConstraints_DistributedRange.Add(cv.NumberFormatter.DistributedRange)
                Else
                    .AllConstraints_NumberFormat.Add("")
                    .AllConstraints_IsDistributed.Add(False)
                    .AllConstraints_DistributionStatistic.Add(OptimizerStatistic.Mean)
                    .AllConstraints_DistributedRange.Add(Double.NaN)
                End If
            Next
            .AnalysisType = m_Context.OptRunInfo.CurrentOptModel.AnalysisType
            .RuntimeGoalType = m_Context.OptRunInfo.CurrentOptModel.Goal.GoalType
            .RuntimeTargetValue = m_Context.OptRunInfo.CurrentOptModel.Goal.TargetValue
            ' The objective text starts as the cell's display string. For any statistic other than
            ' Formula it is wrapped by a localized template that receives the statistic's display
            ' name and that cell string.
            Dim objectiveStr As String = XLRange.ToDialogDisplayString(m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize)
            If m_Context.OptRunInfo.CurrentOptModel.Goal.StatisticToOptimize <> DT.Core.OptimizerStatistic.Formula Then
                objectiveStr = m_Context.ResourceString(
                    Core.LocalizedStringCategory.xlRiskOptimize, "RiskOptimizer_MiscText_ObjectiveStrStatistic",
                    OptUtilsGeneral.StatisticToDisplayString(m_Context, m_Context.OptRunInfo.CurrentOptModel.Goal.StatisticToOptimize), objectiveStr)
            End If
            .OptimizationObjectiveStr = objectiveStr

            ' The frontier fields are filled only for an efficient-frontier analysis.
            ' EFConstrainingValues counts the Final collection, while the trial limit above was
            ' based on the Initial collection.
            If .AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                .EFConstraintDisplayFormula_LHSide = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula_LHSide(True, True)
                .EFConstrainingValues = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count
                .EFCollectionOfConstrainingValues_OptimizationOrder_Final = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final
                .EFCollectionOfConstrainingValues_OptimizationOrder_Initial = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial
                .EFConstrainedCellValuesTreatedAsDates = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValuesTreatedAsDates
                .EFConstraintCellNumberFormat = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellOrFormula_Cached.NumberFormat
                .EFConstrainedCellNumberFormatForReporting_ShortIfDate = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatForReporting_ShortIfDate
                .EFConstrainedCellNumberFormatForReporting_ShortIfDate_ForcedEnglish = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatForReporting_ShortIfDate_ForcedEnglish
                .EFOperator_Cached = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFOperator_Cached
                .EFConstraintFormula = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula(True, True, True)
            End If

            ' Descriptions and formulas of hard constraints are gathered into two parallel lists
            ' that always grow together, so the description count also gives the formula count.
            Dim constraintSolver_HardConstraintsDescription As New List(Of String)
            Dim constraintSolver_HardConstraintsFormula As New List(Of String)
            For Each cns As OptAtomicConstraint In m_Context.OptRunInfo.AtomicConstraintObjects
                If cns.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
                    constraintSolver_HardConstraintsDescription.Add(cns.AtomicDescription)
                    constraintSolver_HardConstraintsFormula.Add(cns.AtomicFormula)
                End If
            Next cns
            .ConstraintSolver_HardConstraintsCount = constraintSolver_HardConstraintsDescription.Count

            .ConstraintSolver_HardConstraintsDescription = constraintSolver_HardConstraintsDescription
            .ConstraintSolver_HardConstraintsFormula = constraintSolver_HardConstraintsFormula
            ' A RandomSeed of -1 means no fixed seed, the same convention
            ' InitializeEvolverPopulation uses when it chooses the seed for the population.
            .ConstraintSolver_FixedSeed = (m_Context.SimulationSettings.RandomSeed <> -1)
            .Language = m_Context.Language
            .HelpPath = m_Context.HelpOnlinePath
        End With
        If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText(
                        MethodBase.GetCurrentMethod.Name & ": exiting", False)
    End Sub

#End Region

    ''' <summary>
    ''' The shutdown request and wait happen only while m_ClosedOptimizationProgressWindows is
    ''' False. The flag is set only after the wait returns, so if the wait throws, a later call
    ''' sends the request again.
    ''' </summary>
    Private Sub CloseProgressWindow()
        If Not m_ClosedOptimizationProgressWindows Then
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.ShutDownWatcherInProgressProcessRequested) = True
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText(
                    "About to wait for ProgressProcessDisposedOfOptimizationWindows", False)
            End If
            ChannelUtil.WaitForBooleanFlag(CrossProcessChannels.ShutDownWatcherInProgressProcessResponseReceived, 30, True)
            If m_Context.DebugLog.Enabled Then
                m_Context.DebugLog.WriteText(
                    "Done waiting for ProgressProcessDisposedOfOptimizationWindows", False)
            End If
            m_ClosedOptimizationProgressWindows = True
        End If
    End Sub

    ''' <summary>
    ''' Runs one simulation of the model and passes constraintMet and p_Cancelled on to RiskOptRunVB
    ''' by reference. Afterwards it reads the resulting statistics from hidden-sheet cells into
    ''' extraLogData.
    ''' </summary>
    Friend Sub RunRiskOptSimulation(ByRef constraintMet() As Double,
                                    ByRef p_Cancelled As Boolean)
        If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText(
                        MethodBase.GetCurrentMethod.Name & ": entering", True)


        ' 2 ^ 31 - 1 is 2147483647, the largest Integer, so the increment below can never
        ' overflow.
        Const MaxSeed As Integer = 2 ^ 31 - 1
        With m_Context.OptRunInfo
            ' The seed changes between simulations only outside constraint-solver mode and when
            ' the setting asks for it. It also waits until a trial has been recorded, so the first
            ' simulation uses the starting seed. At the top value the seed wraps to 1, not 0, so
            ' 2147483647 is followed by 1.
            If (Not m_Context.OptRunInfo.ConstraintSolverMode) And
                    m_Context.SimulationSettings.RandomSeedChangesForMultipleSimulations Then
                ''only if not running constraint solver
                If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > 0 Then
                    'only increment after first run, so that the value saved to the dictionary
                    'matches the value that was used to run the sim.
                    If .SimulationSeed < MaxSeed Then
                        .SimulationSeed += 1
                    Else
                        .SimulationSeed = 1
                    End If
                End If
            End If
            If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText(
                            ".SimulationSeed: " & .SimulationSeed, False)
            With m_Context.SimulationSettings
                If .MacroBeforeSimulationEnabled Then
                    ' The before-simulation macro name is qualified with the run's workbook before
                    ' it is run.
                    OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, .MacroBeforeSimulation))
                End If
            End With
            If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText(
                            "Before simulation cell " & m_Context.OptRunInfo.OptimizeCell.Address(External:=True) &
                            " has value " & XLRange.CellToDouble(m_Context.OptRunInfo.OptimizeCell), False)

            ''Run the excel API method
            Dtools.RiskOptRunVB(m_Context.OptRunInfo.WorstObjectiveValue, m_Context.OptRunInfo.RiskOptItersRun, constraintMet, p_Cancelled)

            ' The iteration count logged here is RiskOptItersRun as it stands after the simulation
            ' call.
            If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText(
                            "RiskOptRunVB returned, number of iterations returned " &
                            m_Context.OptRunInfo.RiskOptItersRun, False)
            If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText(
                            "After simulation cell " & m_Context.OptRunInfo.OptimizeCell.Address(External:=True) &
                            " has value " & XLRange.CellToDouble(m_Context.OptRunInfo.OptimizeCell), False)
            With m_Context.SimulationSettings
                If .MacroAfterSimulationEnabled Then
                    OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, .MacroAfterSimulation))
                End If
            End With
            ' Inside the With block, .extraLogData is OptRunInfo.extraLogData, the same object the
            ' following lines write the hidden-sheet mean, standard deviation, minimum and maximum
            ' into.
            .extraLogData.Iters = m_Context.OptRunInfo.RiskOptItersRun

            m_Context.OptRunInfo.extraLogData.Mean = XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.ROStatisticCell_Mean)
            m_Context.OptRunInfo.extraLogData.Stdev = XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.ROStatisticCell_StdDev)
            m_Context.OptRunInfo.extraLogData.Min = XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.ROStatisticCell_Min)
            m_Context.OptRunInfo.extraLogData.Max = XLRange.CellToDouble(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.ROStatisticCell_Max)
            ' The distributed range of the target is filled from the standard deviation only while
            ' it is still NaN and the standard deviation is a number. The first simulation that
            ' yields a usable value fixes it, and later simulations leave it alone.
            If m_Context.OptRunInfo.TargetCellNumberFormatter.IsDistributed AndAlso
                    Double.IsNaN(m_Context.OptRunInfo.TargetCellNumberFormatter.DistributedRange) AndAlso
                    Not Double.IsNaN(m_Context.OptRunInfo.extraLogData.Stdev) Then
                m_Context.OptRunInfo.TargetCellNumberFormatter.DistributedRange = m_Context.OptRunInfo.extraLogData.Stdev
            End If
        End With
        If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.IndentSubtract()
        If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText(
                        MethodBase.GetCurrentMethod.Name & ": exiting", False)
    End Sub

#Region "Evolver asks us to solve problem"
    ''' <summary>
    ''' Only the genetic-algorithm engine gets a population here. For any other engine the call does nothing.
    ''' </summary>
    Public Sub InitializeEvolverPopulation()
        ' The seed passed to EvPopCreate is 0 when RandomSeed is -1, otherwise the fixed
        ' RandomSeed. The seed the library actually uses is read back with EvPopGetSeed and kept
        ' as OptimizationSeed.
        Dim Seed As Integer
        With m_Context.OptRunInfo.CurrentOptModel
            ''create a population
            If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
                If m_Context.SimulationSettings.RandomSeed = -1 Then
                    Seed = 0
                Else
                    Seed = m_Context.SimulationSettings.RandomSeed
                End If
                If m_Context.DebugLog.Enabled() Then m_Context.DebugLog.WriteText(
                                "EvPopCreate(" &
                                CStr(.OptimizationSettings.Engine.GAPopulationSize) & ", " &
                                CStr(.AdjustableCellGroups.CountEnabled()) & ", " &
                                CStr(CInt(m_Context.OptRunInfo.RuntimeGoalType) - 1) & ", " &
                                CStr(m_Context.OptRunInfo.RuntimeTargetValue) & ", " &
                                CStr(Seed) & ", m_Context.RunInfo.PopHandle)", False)
                ' The goal type is passed as its enumeration value minus one, narrowed to Short,
                ' so a goal type with value 1 is sent as 0. The new handle is written into
                ' OptRunInfo.PopHandle.
                Dim rc As Short = EvLib.EvPopCreate(m_Context, .OptimizationSettings.Engine.GAPopulationSize,
                                               .AdjustableCellGroups.CountEnabled,
                                               CShort(CInt(m_Context.OptRunInfo.RuntimeGoalType) - 1),
                                               m_Context.OptRunInfo.RuntimeTargetValue, Seed, m_Context.OptRunInfo.PopHandle)
                ' A nonzero return code becomes an exception carrying the localized message and
                ' the code. In that case the seed read-back and timer call are never reached.
                If (rc <> 0) Then
                    EvLib.ThrowUserFriendlyEvLibException(m_Context.ResourceString(Core.LocalizedStringCategory.xlRiskOptimize, "RISKOptimizer_S2438_ErrorMessage_ErrorCreatingPopulation"), CInt(rc))
                End If
                Dim seedFromOptQuest As Integer = EvLib.EvPopGetSeed(m_Context, m_Context.OptRunInfo.PopHandle)
                m_Context.OptRunInfo.OptimizationSeed = seedFromOptQuest
                EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' EvPopDestroy is called only when EvPopIsValid returns nonzero for the handle, so a handle
    ''' the library reports as invalid is skipped rather than destroyed.
    ''' </summary>
    Private Sub DestroyEvolverPopulation(ByVal thePopHandle As Integer)
        If EvLib.EvPopIsValid(m_Context, thePopHandle) <> 0 Then
            EvLib.EvPopDestroy(m_Context, thePopHandle)
        End If
    End Sub

#End Region

End Class
