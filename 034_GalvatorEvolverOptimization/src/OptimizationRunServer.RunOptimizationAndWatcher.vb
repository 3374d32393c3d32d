' Runs one optimization from start to finish in the Excel host and keeps a separate progress
' process in step with it. RunOptimization marks the population as Optimizing and then builds a
' watcher configuration with SetWatcherConfiguration. Unless progress display is suppressed, it
' hands that configuration to the progress process through a temp file and cross-process boolean
' channels. It then runs the genetic or OptQuest engine, stops the timer and records results,
' writes the chosen solution back into the model, runs the user macros and shuts the progress
' window down through CloseProgressWindow. InitializeEvolverPopulation creates the genetic
' population and starts the timer that RunOptimization later stops.
Imports Excel = Microsoft.Office.Interop.Excel

Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.Progress

Imports OptQuestNET

Partial Public Class OptimizationRunServer

#Region " Private Properties "

    '*************************************************************************************************
    ' Private Properties
    '*************************************************************************************************


    ''' <summary>
    ''' This function is at the core of the optimization process.
    ''' </summary>
    ''' <param name="p_ReportsWillBeGenerated">Indicates whether the user has said he or she wants reports</param>
    ''' <returns>NoFeasibleSolution - Within limits (runtime, convergence, etc.) no trial returned a feasible solution.
    '''          FeasibleSolutions - At least one trial (hopefully best) returned feasible solution.</returns>
    Public Function RunOptimization(ByRef p_ReportsWillBeGenerated As Boolean) As OptimizationCompletionStatus

        ' The result is decided only at the very end, from the count of valid trials; nothing
        ' earlier in the method assigns it.
        Dim l_Result As OptimizationCompletionStatus

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' We need this because otherwise the watcher window might come up as
        ' open when we start the next optimization
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim l_Status As Short = EvLib.EvPopSetRunStatus(
            m_Context,
            m_Context.OptRunInfo.PopHandle,
            EvLib.EvRunStatus.Optimizing)
        ' A nonzero EvLib status is turned into an exception here, so a failed status change
        ' aborts the run before the watcher, macros or engine are started.
        If l_Status <> 0 Then
            EvLib.ThrowEvLibException(m_Context, "RunOptimization", "EvPopSetRunStatus", CInt(l_Status), False)
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Set up the watcher configuration
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Dim WatcherConfiguration As New OptWatcherConfiguration
        ' The configuration must be complete before it is serialized below, because the progress
        ' process gets it only from the temp file.
        SetWatcherConfiguration(WatcherConfiguration)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Start a progress window
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If (m_SuppressProgressWindowDuringAutomatedOptimizations = False) Then   ' Usually we show the Window, unless automated manipulation of targetcells is going on.
            ' The channels are reset before the configuration is written and the start flag is
            ' raised, so flags left from an earlier run are cleared first.
            OptSharedXLWatcherUtils.ClearXLWatcherChannels()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("ClearXLWatcherChannels returned")

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to serialize watcherConfiguration")
            ' Serialization has to come before the StartWatcherWindow flag is raised, because that
            ' flag is the signal to the progress process that it can read the file.
            SerializationUtil.SerializeObjectToTempFile(WatcherConfiguration)

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Serialized watcherConfiguration")

            ' This is the request half of a handshake; the acknowledgement is awaited on a
            ' different channel just below.
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.StartWatcherWindow) = True


            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to wait for ProgressProcessOptimizationProgressWindowDisplayed")
            ' Blocks until the progress process acknowledges the watcher or the 30 limit passes;
            ' the displayed flag is set once the wait returns.
            ChannelUtil.WaitForBooleanFlag(CrossProcessChannels.WatcherInstantiatedInProgressProcessResponseReceived, 30)
            m_OptimizationProgressWindowDisplayed = True
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Done waiting for ProgressProcessOptimizationProgressWindowDisplayed")
        End If
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Update status bar info - start of optimization
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        OptimizationUtils.UpdateStatusBar(m_Context, False, False, False, 0)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Start our start-up macro
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro
            If .StartMacroEnabled Then
                ' The start macro name is qualified with the model workbook before it runs, so it
                ' runs after the status bar update and before either engine starts.
                OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, .StartMacro))
            End If
        End With

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Run the optimization
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
            ' The genetic algorithm path leaves Excel's calculation mode as it is; only the
            ' OptQuest branch changes it.
            Optimize_GeneticAlgorithm()

        Else
            ' =========================================
            ' OPTQUEST Optimization
            ' =========================================
            Dim l_CalculationOld As Excel.XlCalculation = m_Context.ExcelApplication.Calculation
            Dim l_CalculationChanged As Boolean = False

            ' OptQuest runs are slow if Excel calculation is set to manual
            ' given many recalcs occurs when running

            If (m_Context.ExcelApplication.Calculation <> Excel.XlCalculation.xlCalculationAutomatic) Then
                ' The flag records that the mode was actually changed, so a workbook that was
                ' already automatic is not written back.
                l_CalculationChanged = True
                m_Context.ExcelApplication.Calculation = Excel.XlCalculation.xlCalculationAutomatic
            End If

            ' The linear attempt runs only while OQ_DecidedToNotTreatAsLinear is False. A failed
            ' attempt sets the flag, so the nonlinear branch below runs in the same call. The flag
            ' stays on the objective function object, so later runs with that object skip the
            ' linear attempt.
            If (Not m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear) Then
                Dim l_LinearSuccess As Boolean = OptQuest_PerformLinearOptimization()
                If (l_LinearSuccess = False) Then
                    m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear = True
                End If
            End If

            ' Worked case: the flag is False, the linear attempt returns False, and the flag
            ' becomes True, so EFRun or Optimize_OptQuest runs. If the attempt returns True, the
            ' flag stays False and RunLinearProgrammingInInterface runs.
            If (m_Context.OptRunInfo.OptQuestObjectiveFunction.TheFunction.OQ_DecidedToNotTreatAsLinear) Then
                If (m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier) Then
                    Optimize_OptQuest_EFRun()
                Else
                    Optimize_OptQuest()
                End If
            Else
                ' This branch is reached only when the linear attempt above succeeded, in this
                ' call or in an earlier one.
                RunLinearProgrammingInInterface()
            End If
            ' The saved mode is restored only when it was forced to automatic, so a workbook that
            ' was already automatic is untouched.
            If l_CalculationChanged = True Then
                m_Context.ExcelApplication.Calculation = l_CalculationOld
            End If
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Update status bar info - end of optimization
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        OptimizationUtils.UpdateStatusBar(m_Context, False, False, True, 0)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Stop run time
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Set copmleted flag and finish time
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        m_Context.OptRunInfo.CurrentOptModel.Results.FinishTime = Now
        ' The elapsed time is FinishTime minus the StartTime set elsewhere; for example, 10:00:00
        ' to 10:02:30 gives 150 seconds.
        m_Context.OptRunInfo.CurrentOptModel.Results.OptimizationTimeInSeconds = m_Context.OptRunInfo.CurrentOptModel.Results.FinishTime.Subtract(m_Context.OptRunInfo.CurrentOptModel.Results.StartTime).TotalSeconds
        m_Context.OptRunInfo.CurrentOptModel.Results.CompletedOptimization = True

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Start Reporting
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        StoreReportInformation()

        ' StoreReportInformation runs before the kept solution is chosen and written, so it sees
        ' the results as they were when the engine stopped.
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("RISKOptimizerNET.RunOptimization: StoreReportInformaiton exited.")


        ' When the run was stopped with the button, the user's choice of solution is overridden
        ' and the best trial is kept.
        If (m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.ButtonPressed) Then
            m_Context.OptStoppingOptions.SolutionToKeep = OptimizerWhichSolution.Best
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Bring down the VBA Macro at stop
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If (m_Context.OptRunInfo.StopRoutine <> "") Then
            ' The stop routine runs only when its name is not empty, and, unlike the start and
            ' finish macros, its name is passed without workbook qualification.
            OptimizationUtils.RunUserMacro(m_Context, m_Context.OptRunInfo.StopRoutine)
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Put the values of the selected trial into the model
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("RISKOptimizerNET.RunOptimization: about to put values into model")
        ' With zero trials nothing is written to the model. An efficient frontier run restores the
        ' original adjustable values. Otherwise the selected solution is written, with the
        ' fallbacks below if that write fails.
        If (m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 0) Then
            m_Context.OptStoppingOptions.SolutionToKeep = OptimizerWhichSolution.NoValuesEntered
        ElseIf (m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier) Then
            ' This really should be happening some other way - not by using AllAdjustableCells_OriginalValues
            m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel2(m_Context.OptRunInfo.AllAdjustableCells_OriginalValues)
        ElseIf (m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel(m_Context.OptStoppingOptions.SolutionToKeep, False) = False) Then
            ' First fallback: switch to NoValuesEntered and try writing again.
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize_Proper: could not put the first selected set of values into model")
            m_Context.OptStoppingOptions.SolutionToKeep = OptimizerWhichSolution.NoValuesEntered
            If (m_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel(m_Context.OptStoppingOptions.SolutionToKeep, False) = False) Then
                ' If the second write also fails, SolutionToKeep is recorded as Best with no
                ' further write attempt, so the option and the cell contents can differ.
                m_Context.OptStoppingOptions.SolutionToKeep = OptimizerWhichSolution.Best
            End If
        End If
        ' SolutionToKeep now reflects the outcome of the fallbacks above and is what the stopped
        ' dialog and the later code see.
        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize_Proper: done putting values into model")

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Run the finish macro
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro
            ' The finish macro runs after the kept values are in the model, so it sees the final
            ' adjustable cell values.
            If .FinishMacroEnabled Then
                OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, .FinishMacro))
            End If
        End With

        ' And we're finished
        If (m_Context.DebugLog.Enabled) Then m_Context.DebugLog.WriteText("About to set EvLib RunStatus to Stopped.")
        ' The status is set to Stopped after the finish macro, which pairs it with the Optimizing
        ' status set at the start of the method.
        EvLib.EvPopSetRunStatus(
            m_Context,
            m_Context.OptRunInfo.PopHandle,
            EvLib.EvRunStatus.Stopped)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Display the Watcher Stopped button, but only if display watcher
        ' was selected and SuppressProgressWindowDuringAutomatedOptimizations is FALSE
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If (m_SuppressProgressWindowDuringAutomatedOptimizations = False) Then   ' Usually we show the Window, unless automated manipulation of targetcells is going on.
            ' The whole shutdown sequence is skipped when display was suppressed, matching the
            ' start-up branch, so no channel wait happens without a window.
            If (m_Context.DebugLog.Enabled) Then m_Context.DebugLog.WriteText("About to WaitForWatcherToStopTimer.")
            ' Order matters here: the watcher timer stops, then the window is closed through the
            ' handshake, and only then is the stopping information read from the temp file.
            OptimizationUtils.WaitForWatcherToStopTimer(m_Context)
            If (m_Context.DebugLog.Enabled) Then m_Context.DebugLog.WriteText("WaitForWatcherToStopTimer returned.")

            ' Let the progress window know it should self-close
            CloseProgressWindow()

            ' Get the stopping information from the progress process
            Dim StoppingInformation As OptWatcherStoppingInformation = CType(SerializationUtil.DeserializeObjectFromTempFile(GetType(OptWatcherStoppingInformation), True), OptWatcherStoppingInformation)
            ' OptStoppingOptions is passed to the dialog and is read again below for report
            ' prediction, so any change the dialog makes to it feeds into
            ' p_ReportsWillBeGenerated.
            If (m_Context.OptStoppingOptions.AtEndShowOptionsToUser) Then
                ' Its OK to display the info.
                OptWatcherStoppedController.Display(m_Context, WatcherConfiguration, StoppingInformation, m_Context.OptStoppingOptions)
                ' The values read from StoppingInformation after the dialog are not used further
                ' in this method.
                Dim TempWatcherDisplayed As Boolean = StoppingInformation.WatcherDisplayed
                For Each l_VisitedTab As String In StoppingInformation.VisitedTabs
                Next
            End If
        End If

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' From the options here, can we predict that reports will be created
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With m_Context.OptStoppingOptions
            ' The ByRef output is True when any one of the three end-of-run outputs is enabled,
            ' for example the summary alone.
            p_ReportsWillBeGenerated = _
                .AtEndGenerateOptimizationSummary _
                Or .AtEndWriteLogOfAllTrials _
                Or .AtEndWriteLogOfProgressSteps
        End With

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Did we find at least one feasible solution. Value of 0 is no, 1 is yes
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If (m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials > 0) Then
            ' Only NumValidTrials counts, so a run with 200 trials and 0 valid trials returns
            ' NoFeasibleSolution.
            l_Result = OptimizationCompletionStatus.FeasibleSolutions
        Else
            l_Result = OptimizationCompletionStatus.NoFeasibleSolution
        End If

        ' The completion status reports feasibility only; a run stopped early can still return
        ' FeasibleSolutions.
        Return l_Result

    End Function


    ''' <summary>
    ''' Copies run state from m_Context into the watcher configuration. Several lists are filled one
    ''' entry per enabled adjustable cell in the same order, so the progress process can match them
    ''' by index.
    ''' </summary>
    Private Sub SetWatcherConfiguration(p_WatcherConfiguration As OptWatcherConfiguration)
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' Set up the watcher configuration
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        If (m_Context.DebugLog.Enabled) Then
            ' Method-entry trace, written only when debug logging is on.
            m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod().Name & ": entering")
        End If

        Dim WatcherConfiguration As OptWatcherConfiguration = p_WatcherConfiguration
        ' The names list set here also sets the count used by the IsDate loop further down.
        WatcherConfiguration.AllAdjustableCellNames = m_Context.OptRunInfo.AllAdjustableCellNames

        ' The counter is incremented in the loop below but is not read later in this method.
        Dim l_AdjustableCellCount As Integer

        ' Groups are walked without checking group Enabled; only range Enabled is checked, which
        ' matches the second pass below so the per-cell lists stay aligned.
        For Each l_AdjustableCellGroup As OptAdjustableCellGroup In m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups
            For Each l_AdjustableCellRange As OptAdjustableCellRange In l_AdjustableCellGroup.AdjustableCellRanges
                If l_AdjustableCellRange.Enabled Then
                    ' Each enabled range contributes one number format per cell, for example a 2x3
                    ' range adds six entries.
                    For Each l_Cell As Excel.Range In l_AdjustableCellRange.AdjustableCells.Cells
                        l_AdjustableCellCount += 1
                        WatcherConfiguration.AllAdjustableCellNumberFormat.Add(CStr(l_Cell.NumberFormat))
                    Next
                End If
            Next
        Next

        ' Second pass over exactly the same groups, ranges and cells in the same order, so
        ' IsInteger entry i belongs to the same cell as NumberFormat entry i.
        For Each l_AdjustableCellGroup As OptAdjustableCellGroup In m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups
            For Each l_AdjustableCellRange As OptAdjustableCellRange In l_AdjustableCellGroup.AdjustableCellRanges
                ' The same range filter as the first pass; a different filter would shift the two
                ' lists against each other.
                If Not l_AdjustableCellRange.Enabled Then Continue For
                ' Cells are enumerated directly from the range, not through .Cells as in the first
                ' pass.
                For Each Cell As Object In l_AdjustableCellRange.AdjustableCells
                    Dim l_IsInteger As Boolean
                    Try

                        ' A cell is flagged integer only if its group solves by GA or IAO and its
                        ' range is marked integer; a Recipe-style group with IsInteger set still
                        ' gives False.
                        l_IsInteger = ((l_AdjustableCellGroup.SolvingMethod = OptimizerSolvingMethod.GA OrElse l_AdjustableCellGroup.SolvingMethod = OptimizerSolvingMethod.IAO) _
                                     AndAlso l_AdjustableCellRange.IsInteger)

                    Catch ex As Exception
                    End Try
                    ' The entry is added even when the Try block threw, so the list length still
                    ' equals the number of enabled cells.
                    WatcherConfiguration.AllAdjustableCells_IsInteger.Add(l_IsInteger)
                Next
            Next
        Next

        For i As Integer = 0 To WatcherConfiguration.AllAdjustableCellNames.Count - 1
            ' The date flag is taken by zero-based position in AllAdjustableCells_FormatAsDate,
            ' one per adjustable cell name.
            WatcherConfiguration.AllAdjustableCells_IsDate.Add(m_Context.OptRunInfo.AllAdjustableCells_FormatAsDate(i))
        Next

        ' CountEnabled counts enabled groups, and the loop below adds one solving method per
        ' enabled group, so the list length equals this count.
        WatcherConfiguration.AdjustableGroupCount = m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountEnabled

        For Each l_AdjustableCellGroup As OptAdjustableCellGroup In m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups
            If l_AdjustableCellGroup.Enabled Then
                WatcherConfiguration.AdjustableGroupSolvingMethods.Add(CInt(l_AdjustableCellGroup.SolvingMethod))
            End If
        Next

        ' The constraint solver mode is converted with CBool before it is handed to the watcher.
        WatcherConfiguration.ConstraintSolverMode = CBool(m_Context.OptRunInfo.ConstraintSolverMode)

        WatcherConfiguration.ExcelHwnd = m_Context.ExcelHwnd
        WatcherConfiguration.LogPath = CStr(m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath)

        WatcherConfiguration.NumConstraints = CInt(m_Context.OptRunInfo.AtomicConstraintObjects.Count)
        WatcherConfiguration.OptimizationStartedFromGUI = m_OptimizationStartedFromGUI

        WatcherConfiguration.PopHandle = m_Context.OptRunInfo.PopHandle

        WatcherConfiguration.PopulationSize = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.GAPopulationSize

        ' Only the Standard analysis type reads Runtime; every other type reads the efficient
        ' frontier runtime settings. A stopping condition that is off leaves its field at its
        ' default.
        If (m_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Standard) Then
            If (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.TrialCountStoppingCondition = True) Then
                ' In TrialCount mode
                WatcherConfiguration.Runtime_TrialCount = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.TrialCount
            End If

            If (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.TimeSpanStoppingCondition = True) Then
                ' In time mode
                WatcherConfiguration.Runtime_Milliseconds = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime.TimeSpanInMilliseconds
            End If
        Else
            If (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled = True) Then
                ' In TrialCount mode
                WatcherConfiguration.Runtime_TrialCount = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime.EFTrialCountPerConstrainingValue * m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count
            End If

            If (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled = True) Then
                ' In time mode
                WatcherConfiguration.Runtime_Milliseconds = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.EfficientFrontierRuntime.EFTimeSpanInMilliseconds
            End If
        End If

        ' License values for watermarking are copied so the progress process can draw graphs
        ' without its own license access.
        WatcherConfiguration.WatermarkedGraphs = CBool(m_Context.License.WatermarkGraphs)

        WatcherConfiguration.WatermarkText = m_Context.License.GraphWatermarkText

        WatcherConfiguration.TargetCellNumberFormat = CStr(m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize.NumberFormat)
        WatcherConfiguration.TargetCellValuesTreatedAsDates = m_Context.OptRunInfo.TargetCellValuesTreatedAsDates

        WatcherConfiguration.OptimizationEngine = m_Context.OptRunInfo.RuntimeEngine

        WatcherConfiguration.ProgressGraphPath = CStr(m_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.ProgressGraphPath)

        WatcherConfiguration.DebugLocalization = CBool(Localization.DebugMode)

        ' Two parallel lists get one entry per atomic constraint, in AtomicConstraintObjects
        ' order.
        For i As Int32 = 0 To m_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            Dim l_Constraint As OptAtomicConstraint = m_Context.OptRunInfo.AtomicConstraintObjects(i)
            WatcherConfiguration.AllConstraints_IsDate.Add(l_Constraint.FormatAsDate)
            ' The presence of a NumberFormatter decides the branch, but the stored value is the
            ' constrained cell's number format string; an empty string stands for no format.
            If ((l_Constraint.NumberFormatter IsNot Nothing)) Then
                WatcherConfiguration.AllConstraints_NumberFormat.Add(l_Constraint.SimpleEntry_ConstrainedCell_NumberFormat)
            Else
                WatcherConfiguration.AllConstraints_NumberFormat.Add("")
            End If
        Next

        WatcherConfiguration.AnalysisType = m_Context.OptRunInfo.CurrentOptModel.AnalysisType

        WatcherConfiguration.RuntimeGoalType = m_Context.OptRunInfo.CurrentOptModel.Goal.GoalType

        WatcherConfiguration.RuntimeTargetValue = m_Context.OptRunInfo.CurrentOptModel.Goal.TargetValue

        Dim l_OptimizationObjectiveStr As String = m_Context.OptRunInfo.CurrentOptModel.Goal.CellToOptimize.ToDialogDisplayString_SupportExcelNames
        WatcherConfiguration.OptimizationObjectiveStr = l_OptimizationObjectiveStr

        ' The efficient frontier fields are filled only for that analysis type and otherwise stay
        ' at their defaults.
        If WatcherConfiguration.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            WatcherConfiguration.EFConstraintDisplayFormula_LHSide = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula_LHSide(True, True)

            ' The count comes from the Final collection, while the trial budget above uses the
            ' Initial collection.
            WatcherConfiguration.EFConstrainingValues = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count
            WatcherConfiguration.EFCollectionOfConstrainingValues_OptimizationOrder_Final = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final
            WatcherConfiguration.EFCollectionOfConstrainingValues_OptimizationOrder_Initial = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial

            WatcherConfiguration.EFConstrainedCellValuesTreatedAsDates = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValuesTreatedAsDates
            WatcherConfiguration.EFConstraintCellNumberFormat = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatter.ExcelNumberFormatEquivalent(m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellValue)
            WatcherConfiguration.EFConstrainedCellNumberFormatForReporting_ShortIfDate = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatForReporting_ShortIfDate
            WatcherConfiguration.EFConstrainedCellNumberFormatForReporting_ShortIfDate_ForcedEnglish = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFConstrainedCellNumberFormatForReporting_ShortIfDate_ForcedEnglish
            WatcherConfiguration.EFOperator_Cached = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFOperator_Cached

            WatcherConfiguration.EFConstraintFormula = m_Context.OptRunInfo.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula(True, True, True)
        End If

        ' The two lists are filled together below, so they always have the same length.
        Dim FFFormulas As New List(Of String)
        Dim FFDescriptions As New List(Of String)
        For Each constr As OptAtomicConstraint In m_Context.OptRunInfo.AtomicConstraintObjects

            ' Only atomic constraints whose parent is a Hard constraint are passed on; soft
            ' constraints are left out of the constraint solver data.
            If (constr.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard) Then
                FFFormulas.Add(constr.AtomicDescription)
                FFDescriptions.Add(constr.AtomicFormula)
            End If
        Next
        ' The hard constraint count is the list length, for example 3 hard atomic constraints out
        ' of 5 gives 3.
        WatcherConfiguration.ConstraintSolver_HardConstraintsCount = FFFormulas.Count
        WatcherConfiguration.ConstraintSolver_HardConstraintsDescription = FFFormulas
        WatcherConfiguration.ConstraintSolver_HardConstraintsFormula = FFDescriptions

        WatcherConfiguration.Language = m_Context.Language
        WatcherConfiguration.HelpPath = m_Context.HelpOnlinePath
        ' View and language settings are copied last and do not depend on the analysis type.
        WatcherConfiguration.ShowExcelRecalcuations = CBool(m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.ViewSettings.ShowExcelRecalculations)

        If (m_Context.DebugLog.Enabled) Then
            m_Context.DebugLog.WriteText(System.Reflection.MethodBase.GetCurrentMethod().Name & ": exiting")
        End If
    End Sub

    ''' <summary>
    ''' The dialog system can cause this code to be called once per progress-window-displayed
    ''' which can be multiple times per optimization.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub CloseProgressWindow()
        ' The guard makes repeated calls do nothing. It is set only after the wait returns, and it
        ' is not reset in this method.
        If m_ClosedOptimizationProgressWindows = False Then
            ' This is the request half of a shutdown handshake, mirroring the start handshake in
            ' RunOptimization.
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CloseProgressWindow) = True

            If (m_Context.DebugLog.Enabled) Then m_Context.DebugLog.WriteText("About to wait for ProgressProcessDisposedOfOptimizationWindows")
            ' Blocks until the progress process confirms shutdown or the 30 limit passes.
            ChannelUtil.WaitForBooleanFlag(CrossProcessChannels.ShutDownWatcherInProgressProcessResponseReceived, 30)
            If (m_Context.DebugLog.Enabled) Then m_Context.DebugLog.WriteText("Done waiting for ProgressProcessDisposedOfOptimizationWindows")
            ' Set only after the wait, so a later call cannot skip a close that is still waiting.
            m_ClosedOptimizationProgressWindows = True
        End If
    End Sub

    ''' <summary>
    ''' Creates the genetic algorithm population and starts its timer; for any other engine it does
    ''' nothing. RunOptimization later stops this timer with PopTimer False.
    ''' </summary>
    Public Sub InitializeEvolverPopulation()

        Dim status As Short
        Dim Seed As Integer

        With m_Context.OptRunInfo.CurrentOptModel
            ' Only the genetic algorithm engine uses an EvLib population here; OptQuest runs skip
            ' the whole block.
            If (m_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm) Then
                ' ----------------------------------------------
                ' Create Evolver population with specified
                ' random number seed
                ' ----------------------------------------------
                If (m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.RandomNumberSeedIsAuto) Then
                    ' Zero is passed when the seed is automatic; the seed actually in use is read
                    ' back below, so the stored seed is never this placeholder zero.
                    Seed = 0
                Else
                    Seed = m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Engine.RandomNumberSeed
                End If
                ' The logged arguments mirror the EvPopCreate call, including the goal type minus
                ' one.
                If (m_Context.DebugLog.Enabled) Then m_Context.DebugLog.WriteText("EvPopCreate(" & .OptimizationSettings.Engine.GAPopulationSize & ", " & .AdjustableCellGroups.CountEnabled & ", " & (CInt(m_Context.OptRunInfo.RuntimeGoalType) - 1) & ", " & m_Context.OptRunInfo.RuntimeTargetValue & ", " & Seed & ", m_Context.RunInfo.PopHandle)")
                ' The goal type enum is shifted down by one for EvLib, so an enum value of 1 is
                ' passed as 0; the group count is the enabled group count.
                status = EvLib.EvPopCreate(m_Context,
                                 .OptimizationSettings.Engine.GAPopulationSize,
                                 .AdjustableCellGroups.CountEnabled,
                                 CShort(CInt(m_Context.OptRunInfo.RuntimeGoalType) - 1),
                                 m_Context.OptRunInfo.RuntimeTargetValue,
                                 Seed,
                                 m_Context.OptRunInfo.PopHandle)
                ' A nonzero status becomes an exception carrying a localized message, so no seed
                ' is read and no timer is started.
                If status <> 0 Then
                    EvLib.ThrowUserFriendlyEvLibException(m_Context.ResourceString(LocalizedStringCategory.TextStrings, "EvolverApplication_S2438_ErrorMessage_ErrorCreatingPopulation"), status)
                End If

                ' ----------------------------------------------
                ' Get the random number seed used for the run
                ' ----------------------------------------------
                Seed = EvLib.EvPopGetSeed(m_Context, m_Context.OptRunInfo.PopHandle)
                ' The seed reported by the population is stored so that an automatic run's seed is
                ' known afterwards; the engine timer is started only after this.
                m_Context.OptRunInfo.OptimizationSeed = Seed

                ' ------------------
                ' Start engine time
                ' ------------------
                EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)

            End If
        End With
    End Sub

#End Region

End Class
