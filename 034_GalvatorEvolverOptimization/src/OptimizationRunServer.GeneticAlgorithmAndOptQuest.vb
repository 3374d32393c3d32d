' Runs the trial loops for two solving methods. The genetic-algorithm loop drives an EvLib
' population against the Excel workbook. The OptQuest path delegates to OptQuestServer through
' Optimize_OptQuest_Try and may retry once. Each GA pass asks the engine for a candidate, writes
' it to the adjustable cells, recalculates around the user macros, reads the constraints and the
' objective, and returns the score. It then records results, writes a log record, honours a pause
' and tests the stopping conditions. Run state lives in m_Context.OptRunInfo, and the shared
' OptSharedXLWatcherUtils channel fields are polled by a watcher. The two user queries use those
' fields while the population timer is stopped.
#Region " Imports "

Imports System.Threading
Imports Galvator.DT.Core
Imports System.Runtime.InteropServices
Imports Galvator.DT.XLUtil
Imports System.Windows.Forms
Imports Galvator.Evolver.Progress
Imports Galvator.Evolver.Main
Imports System.Diagnostics.CodeAnalysis
Imports System.Reflection


#End Region

Partial Public Class OptimizationRunServer

#Region "Helper Methods for Optimization"

    '*************  Begin Helper Methods for Optimizations ***************

#Region "Dispose"
    ''' <summary>
    ''' Destroy the given population.  If the population is not in a valid state, do nothing.
    ''' </summary>
    ''' <param name="thePopHandle">the population to destroy (if it is valid)</param>
    ''' <remarks></remarks>
    Private Sub DestroyEvolverPopulation(ByVal thePopHandle As Integer)
        ' EvPopDestroy is reached only when EvPopIsValid returns nonzero, so a handle that was
        ' never built or has already been destroyed is passed over without error, and repeated
        ' calls for the same handle do nothing after the first.
        If (EvLib.EvPopIsValid(m_Context, thePopHandle) <> 0) Then
            EvLib.EvPopDestroy(m_Context, thePopHandle)
        End If
    End Sub
#End Region

#Region "Optimize Methods For Each SolvingMethod"


    ''' <summary>
    ''' Runs one GA trial per loop pass until a check sets Results.StopReason to something other
    ''' than None. EvLib errors, an invalid schedule gene, or the user choosing the constraint
    ''' solver after the first trial end it by exception instead.
    ''' </summary>
    Private Sub Optimize_GeneticAlgorithm()
        ' Wall-clock start, captured only before the first trial; used only to tell
        ' InitializeAfterFirstTrial how long that first trial took.
        Dim startTickCount As Integer
        Dim evErr As Integer
        Dim popReturnResultFlags As Integer
        Dim resultsFlags As Int16
        Dim bestTrial As Boolean
        Dim con As Double()
        Dim constraintFlags As Double()
        ' Nothing gives a Double its default of 0; every pass assigns it on each branch below
        ' before EvPopReturnResult reads it.
        Dim objectiveValue As Double = Nothing


        ' There is no loop condition: the only normal exit is the Exit Do at the end of a pass
        ' once a stop reason has been set.
        Do
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                ' Cleared while the trial is evaluated and set True again once this trial's
                ' Boolean constraint results are stored, so it is True only between that point and
                ' the start of the next pass.
                m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined = False
            End If

            ' NumTrials is refreshed from the engine's recalc count later in each pass, so the
            ' trial under way is one past it; e.g. after 41 recalcs this becomes 42.
            m_Context.OptRunInfo.NumTrialUnderWay = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials + 1

            'set module-level variable for Excel watcher
            OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay = m_Context.OptRunInfo.NumTrialUnderWay


            ' NumTrials is still 0 only before the first trial has been counted, so the start tick
            ' is taken once.
            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 0 Then
                startTickCount = Environment.TickCount
            End If

            ' The engine fills CurrentGenes with the next candidate from population PopHandle; a
            ' nonzero return is an error.
            evErr = EvLib.EvPopConstructEvalOrg(m_Context, m_Context.OptRunInfo.PopHandle, _
                m_Context.OptRunInfo.CurrentGenes)
            ' The schedule-gene code is tested before the generic check so it surfaces as a
            ' localized, displayable message instead of a raw EvLib error.
            If evErr = EvLib.EV_SCHEDULE_GENE_INVALID Then
                Throw New PalDisplayableException( _
                    m_Context.ResourceString(LocalizedStringCategory.EvLibError, _
                    "EvolverApplication_S3411_ErrorMessage_ForScheduleWantIntegersUpToNumberOfBlocks", Nothing, Nothing, Nothing, Nothing))
            End If
            If evErr <> 0 Then
                EvLib.ThrowEvLibException(m_Context, "Optimize", "EvPopConstructEvalOrg", evErr, False)
            End If

            'write the candidate solution to the message channel
            m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(m_Context.OptRunInfo.CurrentGenes)

            'run the before-recalculation macro
            Dim macroInfo As OptMacroSettings = CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Macro
            ' The before-recalculation macro runs after the candidate is written to the cells but
            ' before Calculate, so it sees the new inputs and its own changes are included in the
            ' recalculation.
            If (macroInfo.BeforeRecalculationMacroEnabled) Then
                OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, macroInfo.BeforeRecalculationMacro))
            End If
            macroInfo = Nothing

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call ExcelApplication.Calculate()", False)
            ' Recalculation makes the objective cell and the constraint columns reflect the
            ' candidate just written.
            m_Context.ExcelApplication.Calculate()
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("ExcelApplication.Calculate() returned", False)


            'run the after-recalculation macro
            macroInfo = CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Macro
            ' The after-recalculation macro may change cells, which is why Calculate runs again
            ' before any results are read.
            If (macroInfo.AfterRecalculationMacroEnabled) Then
                OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, macroInfo.AfterRecalculationMacro))
            End If
            'recalculation called for safety after after recalculation macro run
            m_Context.ExcelApplication.Calculate()
            macroInfo = Nothing


            'read constraint flags from spreadsheet to array
            If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                ' One constraint value per atomic constraint is read from a column of the hidden
                ' sheet; with no atomic constraints the array keeps whatever it held before.
                m_Context.OptRunInfo.constraintArray = _
                    XLRange.Read1DimensionalDoubleArrayFromRange( _
                    m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_GetColumn( _
                    m_Context.OptRunInfo.AtomicConstraintObjects.Count, _
                    OptimizerGAConstraintTempColumn.ConstraintValue))
            End If

            ' Met/unmet results are stored per atomic constraint first and then rolled up to the
            ' parent constraints, so the roll-up works on this trial's atomic results.
            GA_StoreBooleanInfoInAtomicConstraintObjects()

            'store the boolean information in the parent constraintobjects
            OptimizationUtils.StoreBooleanInfoInParentConstraintObjects(m_Context)


            If m_Context.OptRunInfo.ConstraintSolverMode Then
                m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined = True
            End If

            'get the objective value
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                ' In constraint solver mode the score comes from the constraint solver's own
                ' function, not from the optimize cell, after a check on storing the deviation of
                ' the first failed trial.
                OptimizationUtils.ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored(m_Context)
                objectiveValue = OptimizationUtils.ConstraintSolver_ObjectiveFunctionValue(m_Context)
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.RunInfo.OptimizeCell.formula=" & m_Context.OptRunInfo.OptimizeCell.Formula.ToString, False)
                ' A non-numeric optimize cell is only logged here; the value actually sent to the
                ' engine is chosen just below.
                If Not (XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell)) Then
                    'OptimizeCell has an error, presumably the value of an invalid trial. Treat as such.
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.RunInfo.OptimizeCell has an error", False)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.RunInfo.OptimizeCell.Value2=" & XLRange.CellToDouble(m_Context.OptRunInfo.OptimizeCell, Double.NaN) & "(trial #" & m_Context.OptRunInfo.NumTrialUnderWay & ")", False)
                End If

                If XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell) Then
                    objectiveValue = XLRange.CellToDouble(m_Context.OptRunInfo.OptimizeCell, Double.NaN)
                Else
                    ' A cell that cannot be converted to Double is scored with the sentinel
                    ' -1.001E+300, the same value that marks WorstObjectiveValue as unset further
                    ' down.
                    objectiveValue = -1.001E+300
                End If
            End If

            ' The constraint solver passes Nothing for constraints, so only its objective reaches
            ' the engine; otherwise the constraint array read above goes with it.
            ' popReturnResultFlags receives bits tested later: 1 marks a new best and 4 an early
            ' stop.
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                evErr = EvLib.EvPopReturnResult(m_Context, m_Context.OptRunInfo.PopHandle, _
                objectiveValue, Nothing, m_Context.OptRunInfo.extraLogData, popReturnResultFlags)
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EvPopReturnResult(" & m_Context.OptRunInfo.PopHandle & ", " & objectiveValue & ", m_Context.RunInfo.constraintArray, eData, popReturnResultFlags)", False)
                con = m_Context.OptRunInfo.constraintArray
                evErr = EvLib.EvPopReturnResult(m_Context, m_Context.OptRunInfo.PopHandle, objectiveValue, _
                con, m_Context.OptRunInfo.extraLogData, popReturnResultFlags)
            End If
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EvPopReturnResult returned, popReturnResultFlags=" & popReturnResultFlags & ", result=" & evErr, False)

            If evErr <> 0 Then
                EvLib.ThrowEvLibException(m_Context, "Optimize", "EvPopReturnResult", evErr, False)
            End If

            'run the after-storage macro
            macroInfo = CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Macro
            ' Simulation results are refreshed before the after-storage macro so it can read them;
            ' this refresh happens only when that macro is enabled.
            If (macroInfo.AfterStorageMacroEnabled) Then

                'update simulation results to date before we run afterstoragemacro, 
                'just in case the macro expects the results to be available.
                RaiseEvent RequestUpdateOfSimulationResults(False)

                OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, macroInfo.AfterStorageMacro))
            End If
            macroInfo = Nothing

            'record the number of trials
            m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials = EvLib.EvPopGetTrialCount(m_Context, m_Context.OptRunInfo.PopHandle)
            ' NumValidTrials comes from the engine's trial count and NumTrials from its recalc
            ' count, so candidates the engine does not count as trials still advance NumTrials.
            m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = EvLib.EvPopGetRecalcCount(m_Context, m_Context.OptRunInfo.PopHandle)
            'record the elapsed time (does not include user interactions, pauses, etc.)
            m_Context.OptRunInfo.ElapsedTicks = EvLib.EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle)

            ' Reads the penalized and unpenalized values of the trial just returned, with status
            ' bits in resultsFlags.
            evErr = EvLib.EvOrgGetResult( _
                m_Context, _
                m_Context.OptRunInfo.PopHandle, _
                -5, _
                m_Context.OptRunInfo.LastValueWithPenalties, _
                m_Context.OptRunInfo.LastValueWithoutPenalties, _
                resultsFlags)

            ' An EvLib error or bit 2 of resultsFlags marks an empty solution; both values become
            ' NaN so they cannot be mistaken for real scores.
            If evErr <> 0 Or (resultsFlags And 2) <> 0 Then
                'an empty solution
                m_Context.OptRunInfo.LastSolutionIsValid = False
                m_Context.OptRunInfo.LastValueWithPenalties = Double.NaN
                m_Context.OptRunInfo.LastValueWithoutPenalties = Double.NaN
            Else
                'a valid solution
                m_Context.OptRunInfo.LastSolutionIsValid = True
                ' The sentinel means no valid value has been recorded yet, so the first valid
                ' trial's penalized value is taken as is. Later it is replaced whenever
                ' ObjectiveFunctionValueIsBetter returns True, given the stored worst first and
                ' the new value second, under the run's goal type and target.
                If m_Context.OptRunInfo.WorstObjectiveValue = -1.001E+300 Then
                    m_Context.OptRunInfo.WorstObjectiveValue = m_Context.OptRunInfo.LastValueWithPenalties
                Else
                    If OptUtilsGeneral.ObjectiveFunctionValueIsBetter( _
                        m_Context.OptRunInfo.WorstObjectiveValue, _
                        m_Context.OptRunInfo.LastValueWithPenalties, _
                        m_Context.OptRunInfo.RuntimeGoalType, _
                        m_Context.OptRunInfo.RuntimeTargetValue) Then
                        m_Context.OptRunInfo.WorstObjectiveValue = m_Context.OptRunInfo.LastValueWithPenalties
                    End If
                End If
            End If


            'check to see if the user asked for a different screen refresh interval
            OptimizationUtils.GetShowExcelRecalculationsOptionFromWatcher(m_Context)

            'if we found a new best, update Models
            bestTrial = ((popReturnResultFlags And 1) <> 0)

            ' The best-trial number is the refreshed NumTrials, i.e. the trial just finished.
            ' BestTrialSecondsToGet converts the engine timer from milliseconds; e.g. 2,500 ticks
            ' gives 2.5 seconds.
            If bestTrial Then
                m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials
                OptSharedXLWatcherUtils.WatcherXLChannel_BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber
                m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties = m_Context.OptRunInfo.LastValueWithPenalties
                m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithoutPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                m_Context.OptRunInfo.BestTrialTicks = m_Context.OptRunInfo.ElapsedTicks
                m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialSecondsToGet = m_Context.OptRunInfo.ElapsedTicks / 1000.0
            End If

            ' NumTrials equals 1 only on the pass that completed the first trial, so the starting
            ' solution's validity and values are captured once.
            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                'Just completed first trial, record information about the original solution
                m_Context.OptRunInfo.CurrentOptModel.Results.OriginalSolutionIsValid = m_Context.OptRunInfo.LastSolutionIsValid
                m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithPenalties = m_Context.OptRunInfo.LastValueWithPenalties
                m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithoutPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
            End If

            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                ' The constraint-solver question is offered only after the first trial; a True
                ' answer ends the GA run with OperationCanceledException.
                If CheckIfUserWantsToStopToRunConstraintSolver() Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_GeneticAlgorithm: about to raise OperationCanceledException due to no constraints met during GA optimization on first trial", False)
                    Throw New OperationCanceledException
                End If

                If Not m_SuppressProgressWindowDuringAutomatedOptimizations Then
                    If m_Context.DebugLog.Enabled Then
                        m_Context.DebugLog.WriteText("Optimize method, about to call Watcher.InitializeAfterFirstTrial", False)
                    End If

                    ' Passes the first trial's wall-clock duration; e.g. a start of 1,000,000 and
                    ' a current tick of 1,000,850 gives 850. Skipped when the progress window is
                    ' suppressed for automated runs.
                    OptimizationUtils.InitializeAfterFirstTrial(m_Context, Environment.TickCount - startTickCount)

                End If

            End If

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize: about to call UpdateStatusBarAndProgressForm", False)

            'update the status bar and progress window after each trial
            OptimizationUtils.UpdateStatusBar(m_Context, True, False, False, 0)

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize: entering screen updating section", False)

            'refresh the screen, based on the ShowExcelRecalculations option. 
            'Drop the message channel semaphore if the screen gets reset
            If bestTrial Then
                ' A best trial refreshes the screen when the setting is ShowRecalcBest, and always
                ' on the first trial. A non-best trial refreshes only under ShowRecalcOn.
                If (m_Context.OptRunInfo.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcBest Or _
                            m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1) Then
                    OptimizationUtils.QuickScreenUpdate(m_Context)
                End If
            Else
                If m_Context.OptRunInfo.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcOn Then
                    OptimizationUtils.QuickScreenUpdateEveryTrial(m_Context)
                End If
            End If


            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize: exiting screen updating section", False)

            'if the user wants an advanced CSV file, write it out:
            With m_Context.OptRunInfo
                If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                    ' A second hidden-sheet column supplies the constrained values written to the
                    ' log; constraintFlags stays Nothing when there are no atomic constraints.
                    constraintFlags = XLRange.Read1DimensionalDoubleArrayFromRange( _
                        m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_GetColumn( _
                        m_Context.OptRunInfo.AtomicConstraintObjects.Count, _
                        OptimizerGAConstraintTempColumn.SimpleFormatConstrainedValue))
                End If

                ' The valid-trial count is copied into extraLogData before the log record is
                ' written.
                .extraLogData.ValidTrialCount = CType(.CurrentOptModel.Results.NumValidTrials, Int32)

                If (m_Context.DebugLog.Enabled) Then
                    m_Context.DebugLog.WriteText( _
                        "About to call EvLogWriteRecordVB with path=" & .CurrentOptModel.Results.ReportInformation.LogPath & _
                        ", newBest=" & If(bestTrial, &HFFFFFFFF, 0) & _
                        ", LastValueWithoutPenalties=" & .LastValueWithoutPenalties & _
                        ", LastValueWithPenalties" & .LastValueWithPenalties, False)
                End If
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(.CurrentGenes, ".CurrentGenes", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(.constraintArray, ".constraintArray", 20)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(constraintFlags, "l_SimpleConstraints_ConstrainedCellValues", 20)

                ' &HFFFFFFFF is the Integer -1, all bits set, marking the record as a new best;
                ' otherwise 0 is passed. The timer is read again from the engine rather than
                ' reusing ElapsedTicks. A failure is raised with True as the last argument of
                ' ThrowEvLibException, unlike the other EvLib calls here.
                evErr = EvLib.EvLogWriteRecordWVB( _
                    m_Context, _
                    .CurrentOptModel.Results.ReportInformation.LogPath, _
                    If(bestTrial, &HFFFFFFFF, 0), _
                    EvLib.EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle), _
                    .LastValueWithoutPenalties, _
                    .LastValueWithPenalties, _
                    .constraintArray, _
                    constraintFlags, _
                    Nothing, _
                    .CurrentGenes, _
                    .extraLogData)
                If evErr <> 0 Then
                    EvLib.ThrowEvLibException(m_Context, "Optimize", "EvLogWriteRecordVB", evErr, True)
                End If
            End With

            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText( _
                MethodBase.GetCurrentMethod.Name & _
                ": about to check if Watcher marked status as EvRunStatus.MarkToPause, m_Context.RunInfo.popHandle=" & _
                m_Context.OptRunInfo.PopHandle, False)

            ' The watcher marks MarkToPause. Here the population timer is stopped, the status
            ' becomes Paused, WaitForWatcherToUnpause blocks, and the timer then restarts. This
            ' keeps paused time out of ElapsedTicks and the time limit.
            If EvLib.EvPopGetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle) = EvLib.EvRunStatus.MarkToPause Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText( _
                    MethodBase.GetCurrentMethod.Name & ": found status is EvRunStatus.MarkToPause", False)
                'The user asked to pause
                OptimizationUtils.UpdateStatusBar(m_Context, False, False, True, 0)
                EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText( _
                    MethodBase.GetCurrentMethod.Name & ": about to set status to EvRunStatus.Paused", False)
                EvLib.EvPopSetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle, EvLib.EvRunStatus.Paused)
                OptimizationUtils.WaitForWatcherToUnpause(m_Context, m_Context.OptRunInfo.PopHandle)
                EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)
            End If

            ' The stopping checks run in a fixed order, and each later match overwrites
            ' StopReason. Precedence is therefore UserCanceled, then AnError, Progress, Formula,
            ' Time, Trials, and finally the caller stop bit.
            Dim runtimeSettings As OptRuntimeSettings = CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).OptimizationSettings.Runtime

            'Check for early termination 
            If (popReturnResultFlags And 4) <> 0 Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Automation 'STOPPED-BY-CALLER
            End If

            ' In constraint solver mode the trial, time, formula and progress limits are skipped;
            ' only the caller stop bit, StopOnErrors and a user cancel can set a reason here.
            If Not m_Context.OptRunInfo.ConstraintSolverMode Then
                ' E.g. with TrialCount 1000, the pass on which NumTrials reaches 1000 sets Trials,
                ' and the loop exits at the end of that pass.
                If runtimeSettings.TrialCountStoppingCondition And m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials >= runtimeSettings.TrialCount Then
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Trials 'reached max # of trials or time limit
                End If

                If runtimeSettings.TimeSpanStoppingCondition And m_Context.OptRunInfo.ElapsedTicks >= runtimeSettings.TimeSpanInMilliseconds Then
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Time 'reached max # of trials or time limit
                End If

                If runtimeSettings.FormulaStoppingCondition Then
                    If XLRange.CellToBoolean(m_Context.OptRunInfo.StopFormulaCell, False) Then
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Formula
                    End If
                End If

                If runtimeSettings.ProgressStoppingCondition Then
                    ' IsChangeConditionMet is given the current best penalized value to judge
                    ' whether progress has stalled.
                    If IsChangeConditionMet(m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties) Then
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Progress 'no progress 
                    End If
                End If
            End If

            If runtimeSettings.StopOnErrors Then
                ' StopOnErrors applies in both modes and tests the optimize cell itself, even when
                ' the constraint solver supplied the score.
                If Not XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell) Then
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.AnError
                End If
            End If

            ' StoppedThroughAutomation is read right after CheckIfOptimizationMarkedToStop runs
            ' and, when set, replaces any earlier reason with UserCanceled.
            OptimizationUtils.CheckIfOptimizationMarkedToStop(m_Context)
            If (m_Context.OptRunInfo.StoppedThroughAutomation) Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.UserCanceled
            End If

            If (m_Context.OptRunInfo.CurrentOptModel.Results.StopReason <> OptimizerStopReason.None) Then
                Exit Do
            End If
        Loop

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize: exited loop", False)

    End Sub


    ''' <summary>
    ''' Returns True only when all of these hold: the run was started from the GUI, it is not
    ''' already in constraint solver mode, the model has constraints, at least one hard constraint
    ''' is unmet on the current trial, and the user answers yes.
    ''' </summary>
    Private Function CheckIfUserWantsToStopToRunConstraintSolver() As Boolean
        Dim numConstraintsUnmet As Integer
        If Me.m_OptimizationStartedFromGUI And Not m_Context.OptRunInfo.ConstraintSolverMode AndAlso _
            CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).Constraints.Count > 0 Then

            'if a GA has met all of its constraints, no need for the constraint solver.
            'meeting constraints only matters when a user has specified constraints

            'but if a GA is started while no constraints are met, we will try to run the constraint solver
            'ask the user if the ConstraintSolverMode should be used first
            numConstraintsUnmet = OptUtilsConstraints.NumHardConstraintsThatAreNotMetOnCurrentTrial(m_Context)
            ' A run whose hard constraints are all met never prompts; the unmet count passed on is
            ' always above zero.
            If numConstraintsUnmet > 0 Then
                Return HaveWatcherAskUserWhetherTheyWantToStopToRunConstraintSolverAndWaitForAnswer(numConstraintsUnmet)
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Asks through the shared watcher channel instead of showing any UI here. It writes the
    ''' positive count of failed constraints, then polls every 500 ms until the watcher replaces it
    ''' with a negative value; -1 means yes and any other negative means no. The population timer is
    ''' stopped meanwhile so the wait is not charged to the run.
    ''' </summary>
    Private Function HaveWatcherAskUserWhetherTheyWantToStopToRunConstraintSolverAndWaitForAnswer(p_NumFailedConstraints As Long) As Boolean
        Dim answer As Boolean

        Try

            EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)


            OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery = CType(p_NumFailedConstraints, Int32) 'signal watcher

            Dim returnValue As Int32
            Do
                Thread.Sleep(500) 'this method is assumed not to be called on the UI thread, and does not need to be called on a worker thread
                returnValue = OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery
            Loop While returnValue >= 0
            ' Only -1 counts as yes; the loop exits on the first negative value read.
            answer = (returnValue = -1)
        Catch ex As Exception
            ' Any exception inside the handshake, including one from stopping the timer, is
            ' answered as no.
            answer = False
        End Try
        ' The channel is reset to 0 and the timer restarted on both the normal and the exception
        ' path, so the watcher sees no pending question afterwards.
        OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery = 0
        EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)
        Return answer
    End Function

    ''' <summary>
    ''' Runs OptQuest and, after an error, may retry once without linear constraints. Errors that
    ''' remain become exceptions, except the two codes the log names cannot-generate and
    ''' cannot-enumerate, which fall through to storing the termination reason.
    ''' </summary>
    Private Sub Optimize_OptQuest()
        Dim oqServer As OptQuestServer = Nothing
        Dim firstOptQuestAttemptHadError As Boolean = False
        Dim evErr As Integer = 0
        Dim errorText As String = ""

        'try doing the optimization

        oqServer = Optimize_OptQuest_Try(True, True, False, firstOptQuestAttemptHadError, errorText, evErr)
        ' For -1201 on a GUI run, the user is asked whether to continue with constraints that may
        ' be inconsistent; a no cancels the run with OperationCanceledException.
        If m_OptimizationStartedFromGUI AndAlso (evErr = -1201) Then
            If Not AskUserWhetherToRunWithPotentiallyInconsistentConstraints() Then
                Throw New OperationCanceledException
            End If 
        End If

        If firstOptQuestAttemptHadError Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText( _
                "Error on 1st OptQuest optimization attempt, OptQuest code: " & _
                evErr & ", message: " & errorText, False)

            ' A retry happens only when some atomic constraints could be linear and no trial has
            ' started yet; otherwise the first attempt's error stands.
            If (m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0) Or _
                m_Context.OptRunInfo.NumTrialUnderWay > 0 Then
                If (m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0) AndAlso m_Context.DebugLog.Enabled Then
                    m_Context.DebugLog.WriteText("m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear, no more optimization attempts ", False)
                End If
                If (m_Context.OptRunInfo.NumTrialUnderWay > 0) AndAlso m_Context.DebugLog.Enabled Then
                    m_Context.DebugLog.WriteText("m_Context.OptRunInfo.NumTrialUnderWay > 0, no more optimization attempts ", False)
                End If
                'no linear constraints, just return the error
                'if we had trials under way, just return the error
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to undertake optimization attempt without linear constraints.", False)
                'we might be able to do the optimization ignoring linear constraints
                firstOptQuestAttemptHadError = False
                errorText = ""
                evErr = 0 : oqServer = Optimize_OptQuest_Try(False, False, False, firstOptQuestAttemptHadError, errorText, evErr)
                If firstOptQuestAttemptHadError AndAlso m_Context.DebugLog.Enabled Then
                    m_Context.DebugLog.WriteText("Optimization attempt without linear constraints resulted in error: " & evErr & ", description: " & errorText, False)
                ElseIf Not firstOptQuestAttemptHadError AndAlso m_Context.DebugLog.Enabled Then
                    m_Context.DebugLog.WriteText("Optimization attempt without linear constraints did not result in error.", False)

                End If
            End If
        End If
        If firstOptQuestAttemptHadError Then
            ' These two codes end without an exception; execution reaches StoreTerminationReason
            ' with the oqServer returned by the last attempt.
            If (evErr = -14000) OrElse (evErr = -14001) Then
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest EXCEPT_CANNOTGENERATE or EXCEPT_CANNOTENUMERATE exception.", False)
            Else
                ' Not count <= 0 means at least one OptQuestNonlinear group exists. The inner
                ' double negative selects evErr = -1201, which gets the localized
                ' budget-constraint message; other codes get a budget PalException carrying the
                ' OptQuest text and code.
                If Not CType(m_Context.OptRunInfo.CurrentOptModel, OptModel).AdjustableCellGroups.CountGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.OptQuestNonlinear) <= 0 Then
                    ' If any nonlinear cellgroup is present, then we need to change the error as Budget constraint should not run on nonlinear group
                    If Not (evErr <> -1201) Then
                        Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.EvLibError, "EvolverApplication_S3406_ErrorMessage_BudgetConstraint", Nothing, Nothing, Nothing, Nothing))
                    Else
                        Throw New PalException("Optimization with the specified Budget constraint cannot run.  Error information: " & errorText & ", OptQuest error code: " & evErr)
                    End If
                Else
                    Throw New PalException("Error during OptQuest optimization: " & errorText & ", OptQuest error code: " & evErr)
                End If
            End If

        End If

        ' Reached only when no error remains or the error was -14000 or -14001.
        oqServer.StoreTerminationReason()


        'Rethrow any exceptions that were thrown during the processing of the event handler onto the current thread.
        oqServer.RethrowOptQuestErrorFromEventHandlerIfNeeded()


    End Sub

    ''' <summary>
    ''' Uses the same watcher handshake as the constraint-solver query, on the
    ''' InconsistentConstraintsQuery channel with a fixed signal of 1. A reply of -1 means continue,
    ''' while any other negative reply or an exception means stop. The channel is reset and the
    ''' timer restarted afterwards on every path.
    ''' </summary>
    Private Function AskUserWhetherToRunWithPotentiallyInconsistentConstraints() As Boolean
        Dim answer As Boolean

        Try

            EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)

            OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery = CType(1, Int32) 'signal watcher            

            Dim returnValue As Int32
            Do
                Thread.Sleep(500) 'this method is assumed not to be called on the UI thread, and does not need to be called on a worker thread
                returnValue = OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery
            Loop While returnValue >= 0
            answer = (returnValue = -1)
        Catch ex As Exception
            answer = False
        End Try
        OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery = 0
        EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)
        Return answer
    End Function

#End Region


#End Region

#Region "Define Events"

#End Region

End Class
