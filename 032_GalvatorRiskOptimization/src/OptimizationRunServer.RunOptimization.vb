' Runs one optimization from start to finish. It marks the population as optimizing and, unless
' automated runs suppress it, starts the progress view in another process through a serialized
' configuration and cross-process flags. It then runs the user's start macro and hands the run to
' one of three engine routines. Afterwards it records timing and report data, writes the chosen
' solution back into the model with fallbacks, runs the finish macro, marks the run stopped and
' handles the end-of-run dialog and telemetry. CollectTelemetryData fills the trace dictionary
' that RunOptimization opens, and it runs just before that trace is stopped.
Option Strict Off
Option Explicit On

Partial Public Class OptimizationRunServer

    ''' <summary>
    ''' Both ByRef parameters are outputs only: their incoming values are ignored and overwritten
    ''' near the end. The return value is 1 when the run produced at least one valid trial and 0
    ''' otherwise.
    ''' </summary>
    Public Function RunOptimization(ByRef p_ReportsWillBeGenerated As Boolean, _
        ByRef p_AfterOptimizationShowSimulationResults As Boolean) As Integer
        Dim theError As Short

        ' The population is switched to Optimizing before any other step. A nonzero code counts as
        ' failure and is handed to ThrowEvLibException together with the names of this method and
        ' the failing call.
        theError = Galvator.DT.Core.EvLib.EvPopSetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle, Galvator.DT.Core.EvLib.EvRunStatus.Optimizing)
        If (theError <> 0) Then
            Galvator.DT.Core.EvLib.ThrowEvLibException(m_Context, "RunOptimization", "EvPopSetRunStatus", theError, False)
        End If

        'show the optimization progress of how things are going
        Dim watcherConfiguration As New Galvator.Risk.Progress.OptWatcherConfiguration()
        ' The configuration is filled in here because it is serialized for the progress process
        ' below, and the same object is passed again to the stopped-watcher dialog at the end.
        SetWatcherConfiguration(watcherConfiguration)

        ' Automated runs that suppress the progress window skip this handshake. They also skip the
        ' matching end-of-run block, which holds the wait, the dialog and the seed reset.
        If Not (m_SuppressProgressWindowDuringAutomatedOptimizations) Then
            ' The cross-process channels are cleared before the request flag is raised, so the
            ' wait below responds only to the request made in this run.
            Galvator.Risk.Progress.OptSharedXLWatcherUtils.ClearXLWatcherChannels()
            If (m_Context.DebugLog.Enabled) Then
                m_Context.DebugLog.WriteText("ClearXLWatcherChannels returned")
            End If
            If (m_Context.DebugLog.Enabled) Then
                m_Context.DebugLog.WriteText("About to serialize watcherConfiguration")
            End If
            ' The configuration must be written to the temp file before the request flag is set,
            ' so the progress process can read it as soon as it sees the request.
            Galvator.DT.Core.SerializationUtil.SerializeObjectToTempFile(watcherConfiguration)
            If (m_Context.DebugLog.Enabled) Then
                m_Context.DebugLog.WriteText("Serialized watcherConfiguration")
            End If

            ' Setting this flag is the request to the progress process. Its answer comes back on a
            ' separate response flag, which the wait below polls.
            Galvator.DT.Core.ChannelUtil.CrossProcessChannel_BooleanValue(Galvator.DT.Core.CrossProcessChannels.CreateWatcherViewInProgressProcessRequested) = True
            If (m_Context.DebugLog.Enabled) Then
                m_Context.DebugLog.WriteText("About to wait for ProgressProcessOptimizationProgressWindowDisplayed")
            End If

            'wait for max of 30 seconds for the boolean flag to be set by the progress process.
            'If the flag isn't set in that amount of time, then assume that ProgressProcess is not running, or
            'else it is hung, and abort.
            Dim resultOfWait = Galvator.DT.Core.ChannelUtil.WaitForBooleanFlag(Galvator.DT.Core.CrossProcessChannels.WatcherInstantiatedInProgressProcessResponseReceived, 30, True)

            m_OptimizationProgressWindowDisplayed = True

            If (m_Context.DebugLog.Enabled) Then
                m_Context.DebugLog.WriteText("Done waiting for ProgressProcessOptimizationProgressWindowDisplayed")
            End If
        End If


        'set the status bar to indicate we're running
        OptimizationUtils.UpdateStatusBar(m_Context, False, False, False, 0)

        ' ---------------------------------------------------------------------------
        ' 9/17/08 Macro setting bug fix (402218)
        ' When there are private (module-level) macros, they can only be called
        ' from the headquarter module. The ThisWorkbook module has a public method
        ' that gets around this. So unless the macroname starts with ThisWorkbook,
        ' then assume that it is a headquarter macro. 
        ' ---------------------------------------------------------------------------
        With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro
            ' The start macro runs after the progress view is up but before any engine starts, so
            ' any workbook changes it makes are in place for the first trial. The name is
            ' qualified against the run's workbook, as the comment above explains.
            If (.StartMacroEnabled) Then
                OptimizationUtils.RunUserMacro(m_Context, (Galvator.DT.XLUtil.XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, .StartMacro)))
            End If
        End With

        ' add telemetry tracing
        Dim optimizationTelemetryData As New Dictionary(Of String, String)
        ' "-" is a placeholder: CollectTelemetryData overwrites stop_reason with the real reason
        ' before the trace stops. Because it uses the indexer and not Add, the key that already
        ' exists causes no duplicate-key error.
        optimizationTelemetryData.Add("stop_reason", "-")
        optimizationTelemetryData.Add("simulation_type", "Optimization")

        ' The trace is started only when a telemetry object exists. The matching StopTrace further
        ' down makes the same check.
        If Not (m_Context.Telemetry Is Nothing) Then
            m_Context.Telemetry.StartTrace("optimization", optimizationTelemetryData)
        End If

        ' The runtime engine is checked before the analysis type. An efficient-frontier model
        ' whose runtime engine is the genetic algorithm therefore goes to
        ' Optimize_GeneticAlgorithm, not to the efficient-frontier routine.
        If (m_Context.OptRunInfo.RuntimeEngine = Galvator.Risk.Main.OptimizerEngine.geneticAlgorithm) Then
            Call Optimize_GeneticAlgorithm()
        ElseIf (m_Context.OptRunInfo.CurrentOptModel.AnalysisType = Main.OptimizerAnalysisType.efficientFrontier) Then
            Call Optimize_OptQuest_EFRun()
        Else
            Call Optimize_OptQuest()
        End If

        'set the status bar to indicate that some reports are about to be generated
        Call OptimizationUtils.UpdateStatusBar(m_Context, False, False, True, 0)

        Galvator.DT.Core.EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)

        ' Record some info regarding the end of the optimization run
        m_Context.OptRunInfo.CurrentOptModel.Results.FinishTime = Now
        ' The elapsed time is FinishTime minus StartTime in seconds, including fractions. For
        ' example, a start of 10:00:00 and a finish of 10:02:30.5 give 150.5.
        m_Context.OptRunInfo.CurrentOptModel.Results.OptimizationTimeInSeconds = m_Context.OptRunInfo.CurrentOptModel.Results.FinishTime.Subtract(m_Context.OptRunInfo.CurrentOptModel.Results.StartTime).TotalSeconds
        ' the following "Completed Optimization" printing code may not 
        ' work when when using OptQuest
        m_Context.OptRunInfo.CurrentOptModel.Results.CompletedOptimization = True


        ' This runs after the finish time, the duration and CompletedOptimization have been filled
        ' in.
        Call StoreReportInformation()

        If (m_Context.DebugLog.Enabled) Then
            m_Context.DebugLog.WriteText("RISKOptimizerNET.RunOptimization: StoreReportInformaiton exited.")
        End If

        ' An error stop forces the original values to be kept. In a standard run this value is
        ' then passed to PutValuesIntoModel below.
        If (m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = Main.OptimizerStopReason.AnError) Then
            m_Context.OptStoppingOptions.SolutionToKeep = Main.OptimizerWhichSolution.Original
        End If

        ' Unlike the start and finish macros, the stop routine is run by its stored name without
        ' being qualified against the workbook. An empty name means no stop routine runs.
        If (m_Context.OptRunInfo.StopRoutine <> "") Then
            OptimizationUtils.RunUserMacro(m_Context, m_Context.OptRunInfo.StopRoutine)
        End If

        If (m_Context.DebugLog.Enabled) Then
            m_Context.DebugLog.WriteText("RISKOptimizerNET.RunOptimization: about to put values into model")
        End If

        ' With zero trials nothing is written back into the model. Setting NoneBecauseNoTrials
        ' also makes p_AfterOptimizationShowSimulationResults False further down, because that
        ' value is not Last.
        If (m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 0) Then
            m_Context.OptStoppingOptions.SolutionToKeep = Galvator.Risk.Main.OptimizerWhichSolution.NoneBecauseNoTrials
            ' 14807
        ElseIf (m_Context.OptRunInfo.CurrentOptModel.AnalysisType = Galvator.Risk.Main.OptimizerAnalysisType.efficientFrontier) Then ' do it the old fashioned way
            '  have to find best hard and soft for each EF point, and it is unclear whether 
            ' the original values are "best" wrt hard/soft, or vice versa
            Call m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel2(m_Context.OptRunInfo.AllAdjustableCells_OriginalValues)

        Else
            ' This is a fallback chain. It first writes the requested solution. If that fails, it
            ' switches to NoneBecauseNoTrials and writes again with False as the second argument.
            ' If that also fails, it records Original. SolutionToKeep therefore ends as the
            ' requested value, NoneBecauseNoTrials or Original.
            If Not (m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel(m_Context.OptStoppingOptions.SolutionToKeep, True)) Then
                If (m_Context.DebugLog.Enabled) Then
                    m_Context.DebugLog.WriteText("OptApplication.Optimize_Proper: could not put the first selected set of values into model")
                End If

                'the solution to keep couldn't be put into the model
                m_Context.OptStoppingOptions.SolutionToKeep = Galvator.Risk.Main.OptimizerWhichSolution.NoneBecauseNoTrials
                If Not (m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel(m_Context.OptStoppingOptions.SolutionToKeep, False)) Then
                    m_Context.OptStoppingOptions.SolutionToKeep = Galvator.Risk.Main.OptimizerWhichSolution.Original
                End If

            End If
        End If

        If (m_Context.DebugLog.Enabled) Then
            m_Context.DebugLog.WriteText("OptApplication.Optimize_Proper: done putting values into model")
        End If

        With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro
            ' The finish macro runs after the kept values have been written, so it sees the final
            ' state of the model.
            If (.FinishMacroEnabled) Then
                OptimizationUtils.RunUserMacro(m_Context, (Galvator.DT.XLUtil.XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, .FinishMacro)))
            End If
        End With

        If (m_Context.DebugLog.Enabled) Then
            m_Context.DebugLog.WriteText("About to set EvLib RunStatus to Stopped.")
        End If

        ' Unlike the Optimizing call at the start, this call's return code is not checked.
        Galvator.DT.Core.EvLib.EvPopSetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle, Galvator.DT.Core.EvLib.EvRunStatus.Stopped)

        ' The fields must be collected before StopTrace so that the trace is closed with the final
        ' counts and the real stop reason.
        CollectTelemetryData(optimizationTelemetryData)

        If Not (m_Context.Telemetry Is Nothing) Then
            m_Context.Telemetry.StopTrace("optimization", optimizationTelemetryData)
        End If

        ' This is the second half of the progress-window handshake. It runs only when the window
        ' was requested at the start of the run.
        If Not (m_SuppressProgressWindowDuringAutomatedOptimizations) Then

            'still need to wait for the progress window to stop
            If (m_Context.DebugLog.Enabled) Then
                m_Context.DebugLog.WriteText("About to WaitForWatcherToStopTimer.")
            End If

            ' The watcher's timer is waited on before the window is closed, as the comment above
            ' puts it.
            Call OptimizationUtils.WaitForWatcherToStopTimer(m_Context)

            If (m_Context.DebugLog.Enabled) Then
                m_Context.DebugLog.WriteText("WaitForWatcherToStopTimer returned.")
            End If

            'modal, so it will stop execution until the dialog closes
            Call CloseProgressWindow()

            'get the info back from the server on whether or not the panel was displayed 
            Dim watcherStoppingInformation = CType(Galvator.DT.Core.SerializationUtil.DeserializeObjectFromTempFile(GetType(Galvator.Risk.Progress.OptWatcherStoppingInformation), True), Galvator.Risk.Progress.OptWatcherStoppingInformation)

            ' The report events below read the AtEnd options after Display has returned. Display
            ' is passed the same OptStoppingOptions object.
            If (m_Context.OptStoppingOptions.AtEndShowOptionsToUser) Then

                Galvator.Risk.Progress.OptWatcherStoppedController.Display(m_Context, watcherConfiguration, watcherStoppingInformation, m_Context.OptStoppingOptions)

                If watcherStoppingInformation.WatcherDisplayed Then
                    m_Context.Telemetry.RecordEvent_Optimizer_Watcher_Display()
                End If

                ' One telemetry event is recorded for each tab name in VisitedTabs. An empty
                ' collection records none.
                For Each vt As String In watcherStoppingInformation.VisitedTabs
                    m_Context.Telemetry.RecordEvent_Optimizer_Watcher_VisitedTab(vt)
                Next

                If m_Context.OptStoppingOptions.AtEndGenerateOptimizationSummary Then
                    m_Context.Telemetry.RecordEvent_OptimizerReports_OptimizationSummary()
                End If

                If m_Context.OptStoppingOptions.AtEndWriteLogOfAllTrials Then
                    m_Context.Telemetry.RecordEvent_OptimizerReports_LogAllTrials()
                End If

                If m_Context.OptStoppingOptions.AtEndWriteLogOfProgressSteps Then
                    m_Context.Telemetry.RecordEvent_OptimizerReports_LogProgressSteps()
                End If

            End If

            'Reseting seed value
            If (m_Context.OptStoppingOptions.StopConstraintSolver_FixedSeed) Then

                If (m_Context.DebugLog.Enabled) Then
                    m_Context.DebugLog.WriteText($"Writing the optimization seed. RandomSeedNumber:{CStr(m_Context.OptRunInfo.OptimizationSeed)}")
                End If

                ' When the fixed-seed option is on, the simulation's random seed is set back to
                ' the optimization seed. This happens only in the branch where the progress window
                ' is not suppressed.
                m_Context.SimulationSettings.RandomSeed = m_Context.OptRunInfo.OptimizationSeed

                If (m_Context.DebugLog.Enabled) Then
                    m_Context.DebugLog.WriteText($"After assignment RandomSeedNumber:{CStr(m_Context.SimulationSettings.RandomSeed)}")
                End If

            End If


        End If

        ' Return whether or not reports will be generated
        With m_Context.OptStoppingOptions
            ' This is True when any of the three end-of-run report options is set. It is read
            ' after the end-of-run dialog, so it reflects the options as they stand then.
            p_ReportsWillBeGenerated = .AtEndGenerateOptimizationSummary Or .AtEndWriteLogOfAllTrials Or .AtEndWriteLogOfProgressSteps
            ' Removed to allow simulation results to be run after optimize in constraint solver mode
            p_AfterOptimizationShowSimulationResults = False
            ' If the solution was put into the model, then return True. E.g., if the final solution was very bad,
            ' the "don't keep" might have been selected (optDontKeepBecauseInfeasible or
            ' optDontKeepBecauseWorseThanOriginal), and in that case we will want to return False so
            ' that reports won't be generated.
            If Not (m_Context.OptRunInfo.ConstraintSolverMode) And Not (m_Context.OptRunInfo.CurrentOptModel.AnalysisType = Galvator.Risk.Main.OptimizerAnalysisType.efficientFrontier) Then
                ' Only standard runs, which are neither constraint-solver nor efficient-frontier
                ' runs, can set this to True, and only when SolutionToKeep ended as Last. Every
                ' fallback above leaves it False.
                p_AfterOptimizationShowSimulationResults = (.SolutionToKeep = Galvator.Risk.Main.OptimizerWhichSolution.Last)
            End If
        End With

        ' The result depends on valid trials, not on total trials. For example, 40 trials that are
        ' all invalid return 0.
        If (m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials > 0) Then
            RunOptimization = 1
        Else
            RunOptimization = 0
        End If

        ' collect the optimization data in the telemetry data collection
        With m_Context.OptRunInfo.CurrentOptModel
            ' Efficient-frontier and standard runs record separate event names for their cell
            ' count, soft and hard constraint counts, and stop reason.
            If (.AnalysisType = Main.OptimizerAnalysisType.efficientFrontier) Then

                m_Context.Telemetry.RecordEvent_Optimizer_Optimize_EfficientFrontier(.Results.ReportInformation.AdjustableCellOriginalValCol.Count)
                m_Context.Telemetry.RecordEvent_Optimizer_Optimize_SoftConstraintsEF(.Results.ReportInformation.AtomicConstraintSoftCount)
                m_Context.Telemetry.RecordEvent_Optimizer_Optimize_HardConstraintsEF(.Results.ReportInformation.AtomicConstraintHardCount)

                If .Results.StopReason = Main.OptimizerStopReason.ButtonPressed Then
                    m_Context.Telemetry.RecordEvent_Optimizer_Optimize_StopOptimizationEF()
                Else
                    Dim stoppingReasonEF As String = ""
                    ' Only Trials, Time and Progress are mapped here. Any other reason, including
                    ' an error, leaves the string empty, and the empty string is still recorded.
                    Select Case .Results.StopReason
                        Case Main.OptimizerStopReason.Trials
                            stoppingReasonEF = "Trials count"

                        Case Main.OptimizerStopReason.Time
                            stoppingReasonEF = "Time"

                        Case Main.OptimizerStopReason.Progress
                            stoppingReasonEF = "Progress"
                    End Select
                    m_Context.Telemetry.RecordEvent_Optimizer_Optimize_EFStoppingConditions(stoppingReasonEF)
                End If

            Else

                ' Constraint-solver runs record none of the standard run events. They get their
                ' own event at the end of this method.
                If Not (m_Context.OptRunInfo.ConstraintSolverMode) Then

                    ' The run event needs simulation results and at least one valid trial. It
                    ' reports the numbers of inputs, outputs and statistic functions.
                    If Not (m_Context.SimulationResults Is Nothing) And .Results.NumValidTrials > 0 Then
                        m_Context.Telemetry.RecordEvent_Optimizer_Optimize_Run(m_Context.SimulationResults.NumInputs, m_Context.SimulationResults.NumOutputs, m_Context.SimulationResults.NumSimResultStatFunctions)
                    End If

                    m_Context.Telemetry.RecordEvent_Optimizer_Optimize_StandardOptimization(.Results.ReportInformation.AdjustableCellOriginalValCol.Count)
                    m_Context.Telemetry.RecordEvent_Optimizer_Optimize_SoftConstraints(.Results.ReportInformation.AtomicConstraintSoftCount)
                    m_Context.Telemetry.RecordEvent_Optimizer_Optimize_HardConstraints(.Results.ReportInformation.AtomicConstraintHardCount)

                    If .Results.StopReason = Main.OptimizerStopReason.ButtonPressed Then
                        m_Context.Telemetry.RecordEvent_Optimizer_Optimize_StopOptimization()
                    Else
                        Dim stoppingReason As String = ""
                        ' The standard mapping also covers Formula and AnError. Any reason not
                        ' listed is recorded as an empty string.
                        Select Case .Results.StopReason
                            Case Main.OptimizerStopReason.Trials
                                stoppingReason = "Trials count"

                            Case Main.OptimizerStopReason.Progress
                                stoppingReason = "Progress"

                            Case Main.OptimizerStopReason.Time
                                stoppingReason = "Time"

                            Case Main.OptimizerStopReason.Formula
                                stoppingReason = "Formula"

                            Case Main.OptimizerStopReason.AnError
                                stoppingReason = "Error"

                        End Select
                        m_Context.Telemetry.RecordEvent_Optimizer_Optimize_StandardStoppingConditions(stoppingReason)
                    End If
                End If
            End If

            ' A genetic-algorithm run is counted by how the engine was chosen: an automatic
            ' setting records the auto-selected event, and any other setting records the
            ' explicit-selection event.
            If (.Results.ReportInformation.RuntimeOptimizationEngine = Main.OptimizerEngine.geneticAlgorithm) Then
                If .OptimizationSettings.Engine.OptimizationEngine = Main.OptimizerEngine.automatic Then
                    m_Context.Telemetry.RecordEvent_Optimizer_AutoSelectedGeneticAlgorithm()
                Else
                    m_Context.Telemetry.RecordEvent_Optimizer_GeneticAlgorithmSelected()
                End If
            End If

        End With

        ' This event is recorded in addition to whatever the analysis-type branch above recorded.
        If m_Context.OptRunInfo.ConstraintSolverMode Then
            m_Context.Telemetry.RecordEvent_Optimizer_Optimize_ConstraintSolver()
        End If

    End Function

    ''' <summary>
    ''' Collect Optimization telemetry data
    ''' </summary>
    ''' <param name="p_optimizationTelemetryData">input telemetry data collection</param>
    Private Sub CollectTelemetryData(ByVal p_optimizationTelemetryData As Dictionary(Of String, String))

        ' These three counts tally individual ranges by value kind, but only within Recipe and
        ' Budget groups.
        Dim totalContinuousAdjCells As Integer = 0
        Dim totalDiscreteStepAdjCells As Integer = 0
        Dim totalIntegerAdjCells As Integer = 0

        ' These counts tally groups, not ranges, for each solving method.
        Dim totalBudgetAdjCells As Integer = 0
        Dim totalGroupingAdjCells As Integer = 0
        Dim totalOrderAdjCells As Integer = 0
        Dim totalProjectAdjCells As Integer = 0
        Dim totalRecipeAdjCells As Integer = 0
        Dim totalScheduleAdjCells As Integer = 0

        For Each adjustableCellGroup As Galvator.Risk.Main.OptAdjustableCellGroup In m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups
            If adjustableCellGroup.SolvingMethod = Main.OptimizerSolvingMethod.Recipe Or adjustableCellGroup.SolvingMethod = Main.OptimizerSolvingMethod.Budget Then
                ' Each range is counted once. Integer ranges count as integer whatever their step
                ' size. Non-integer ranges count as continuous when the step is 0 and as discrete
                ' otherwise. For example, an integer range with step 5 counts only as integer.
                totalContinuousAdjCells += adjustableCellGroup.AdjustableCellRanges.Where(Function(x) (x.DiscreteStepSize = 0 And (x.IsInteger = False))).Count
                totalDiscreteStepAdjCells += adjustableCellGroup.AdjustableCellRanges.Where(Function(x) (x.DiscreteStepSize <> 0 And (x.IsInteger = False))).Count
                totalIntegerAdjCells += adjustableCellGroup.AdjustableCellRanges.Where(Function(x) (x.IsInteger = True)).Count
            End If

            ' Solving methods not listed here add to no group count.
            Select Case adjustableCellGroup.SolvingMethod
                Case Main.OptimizerSolvingMethod.Budget
                    totalBudgetAdjCells += 1
                Case Main.OptimizerSolvingMethod.Grouping
                    totalGroupingAdjCells += 1
                Case Main.OptimizerSolvingMethod.Order
                    totalOrderAdjCells += 1
                Case Main.OptimizerSolvingMethod.Project
                    totalProjectAdjCells += 1
                Case Main.OptimizerSolvingMethod.Recipe
                    totalRecipeAdjCells += 1
                Case Main.OptimizerSolvingMethod.Schedule
                    totalScheduleAdjCells += 1
            End Select
        Next

        ' Keys with a zero count are left out rather than written as "0". The total is the sum of
        ' the three kinds, for example 3 continuous plus 2 integer gives "5".
        If (totalContinuousAdjCells + totalDiscreteStepAdjCells + totalIntegerAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_ranges", (totalContinuousAdjCells + totalDiscreteStepAdjCells + totalIntegerAdjCells).ToString)
        End If

        If (totalContinuousAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_range_continuous", totalContinuousAdjCells.ToString)
        End If
        If (totalDiscreteStepAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_ranges_steps", totalDiscreteStepAdjCells.ToString)
        End If
        If (totalIntegerAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_ranges_integer", totalIntegerAdjCells.ToString)
        End If

        ' The range-type keys record presence only, so their values are empty strings.
        If (totalBudgetAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_range_type_budget", "")
        End If
        If (totalGroupingAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_range_type_grouping", "")
        End If
        If (totalOrderAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_range_type_order", "")
        End If
        If (totalProjectAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_range_type_project", "")
        End If
        If (totalRecipeAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_range_type_recipe", "")
        End If
        If (totalScheduleAdjCells > 0) Then
            p_optimizationTelemetryData.Add("adjustable_cell_range_type_schedule", "")
        End If

        'constraints
        Dim totalHardConstraints As Integer = 0
        Dim totalSoftConstraints As Integer = 0
        Dim totalHardConstraintsEF As Integer = 0
        Dim totalSoftConstraintsEF As Integer = 0
        ' Constraints are split first by whether they are used for the efficient frontier. Within
        ' each set, anything that is not Hard counts as soft.
        For Each constraint As Galvator.Risk.Main.OptConstraint In m_Context.OptRunInfo.CurrentOptModel.Constraints

            'Telemetry consumes Standard constraints , NOT EF constraints
            If (Not constraint.UseForEfficientFrontier) Then
                If (constraint.ConstraintType = Main.OptimizerConstraintType.Hard) Then
                    totalHardConstraints += 1
                Else
                    totalSoftConstraints += 1
                End If
            Else
                If (constraint.ConstraintType = Main.OptimizerConstraintType.Hard) Then
                    totalHardConstraintsEF += 1
                Else
                    totalSoftConstraintsEF += 1

                End If
            End If
        Next

        If (totalHardConstraints > 0) Then
            p_optimizationTelemetryData.Add("hard_constraints", totalHardConstraints.ToString)
        End If

        If (totalSoftConstraints > 0) Then
            p_optimizationTelemetryData.Add("soft_constraints", totalSoftConstraints.ToString)
        End If

        ' In constraint-solver mode a fixed mode string is used. Otherwise the analysis type's
        ' enum name is converted by SplitWordsToUnderscoredPhrases and then lowercased.
        If (m_Context.OptRunInfo.ConstraintSolverMode) Then
            p_optimizationTelemetryData.Add("optimization_mode", "constraint_solver")
        Else
            p_optimizationTelemetryData.Add("optimization_mode", Galvator.DT.Core.StringUtil.SplitWordsToUnderscoredPhrases(m_Context.OptRunInfo.CurrentOptModel.AnalysisType.ToString).ToLower)
        End If

        'optimized goal
        If (m_Context.OptRunInfo.CurrentOptModel.Goal.StatisticToOptimize = Galvator.DT.Core.OptimizerStatistic.simStatType_AdjustableCellValue) Then
            p_optimizationTelemetryData.Add("optimized_metric", "value")
        Else
            p_optimizationTelemetryData.Add("optimized_metric", "statistic")
        End If

        'EF
        If (m_Context.OptRunInfo.CurrentOptModel.AnalysisType = Main.OptimizerAnalysisType.efficientFrontier) Then

            ' Efficient-frontier constraint counts are gathered for every run, but they are added
            ' only for efficient-frontier analyses.
            If (totalHardConstraintsEF > 0) Then
                p_optimizationTelemetryData.Add("ef_hard_constraints", totalHardConstraintsEF.ToString)
            End If

            If (totalSoftConstraintsEF > 0) Then
                p_optimizationTelemetryData.Add("ef_soft_constraints", totalSoftConstraintsEF.ToString)
            End If

        End If

        With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings
            ' The key name shows whether the engine setting was automatic or chosen by the user.
            ' In both cases the value is the engine that actually ran, taken from the report
            ' information.
            Select Case (.Engine.OptimizationEngine)
                Case Main.OptimizerEngine.automatic
                    p_optimizationTelemetryData.Add("optimization_setting_auto_engine", Galvator.DT.Core.StringUtil.SplitWordsToUnderscoredPhrases(m_Context.OptRunInfo.CurrentOptModel.Results?.ReportInformation.RuntimeOptimizationEngine.ToString()).ToLower)
                Case Else
                    p_optimizationTelemetryData.Add("optimization_setting_user_engine", Galvator.DT.Core.StringUtil.SplitWordsToUnderscoredPhrases(m_Context.OptRunInfo.CurrentOptModel.Results?.ReportInformation.RuntimeOptimizationEngine.ToString()).ToLower)
            End Select

            If (.Runtime.MultiCPUMode = Main.OptimizerMultiCPUMode.enabled) Then
                ' A MultiCPUCount of -1 is reported as "auto", and any other count is reported as
                ' its number, for example 4 as "4". Nothing is added when multi-CPU mode is not
                ' enabled.
                p_optimizationTelemetryData.Add("optimization_setting_multiple_cpu_enabled", If(.Runtime.MultiCPUCount <> -1, .Runtime.MultiCPUCount.ToString(), "auto"))
            End If

        End With

        ' The indexer replaces the "-" placeholder that RunOptimization added. Calling Add here
        ' would throw, because the key already exists.
        p_optimizationTelemetryData("stop_reason") = Galvator.DT.Core.StringUtil.SplitWordsToUnderscoredPhrases(m_Context.OptRunInfo.CurrentOptModel.Results.StopReason.ToString()).ToLower
    End Sub

End Class
