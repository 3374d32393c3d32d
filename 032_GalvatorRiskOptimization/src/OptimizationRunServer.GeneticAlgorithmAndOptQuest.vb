Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Progress
Imports Galvator.Risk.Main
Imports System.Reflection

Partial Public Class OptimizationRunServer

#Region " Optimize section. "

    ''' <summary>
    ''' Runs one genetic-algorithm trial per pass. The loop ends only when a check below sets
    ''' StopReason away from NotStoppedYet, so StopReason must be NotStoppedYet on entry. A trial
    ''' paused mid-simulation is re-run with the same genes instead of drawing a new organism.
    ''' </summary>
    Private Sub Optimize_GeneticAlgorithm()
        Dim firstTrialStartTickCount As Integer
        Dim EvOrgFlags As Short
        Dim EvPopFlags As Integer
        Dim result As Integer
        Dim PriorCurrentGenes() As Double = Nothing
        Dim LastSolutionPopConstraintValues() As Double = Nothing
        Dim BestSolutionHasChanged As Boolean
        Dim SimulationPaused As Boolean
        Dim TempObjectiveFunctionValues As Double
        Dim TempSimpleConstraintValues As Double() = Nothing

        Do
            If m_Context.OptRunInfo.ConstraintSolverMode Then
                m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined = False 'to make sure window title does not include # of trials performed
            End If
            ' Trial numbers count from 1. NumTrials still holds the count before this trial,
            ' because it is refreshed from EvLib only after the result is returned.
            m_Context.OptRunInfo.NumTrialUnderWay = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials + 1.0
            OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = 0.0
            OptSharedXLWatcherUtils.WatcherXLChannel_NumTrialUnderWay = m_Context.OptRunInfo.NumTrialUnderWay

            If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 0 Then
                ' firstTrialStartTickCount holds a tick count taken before the first trial. It is
                ' read once the first trial completes to pass that trial's duration to
                ' InitializeAfterFirstTrial.
                firstTrialStartTickCount = Environment.TickCount
            End If

            ' After a pause, CurrentGenes still hold the interrupted trial's values. Skipping
            ' EvPopConstructEvalOrg re-simulates that same organism rather than discarding it.
            If m_Context.OptRunInfo.RiskOptPausedInMiddleOfSimulation Then
                m_Context.OptRunInfo.RiskOptPausedInMiddleOfSimulation = False
            Else
                'Let the genetic optimizer create a new set of adjustable cell values.
                result = Galvator.DT.Core.EvLib.EvPopConstructEvalOrg(m_Context, m_Context.OptRunInfo.PopHandle, m_Context.OptRunInfo.CurrentGenes)
                ' This code has its own user-facing message. Every other nonzero code goes through
                ' ThrowEvLibException.
                If result = EvLib.EV_SCHEDULE_GENE_INVALID Then
                    Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.OptimizationExceptions, "RISKOptimizer_S3411_ErrorMessage_ForScheduleWantIntegersUpToNumberOfBlocks"))
                End If
                If result <> 0 Then
                    EvLib.ThrowEvLibException(m_Context, "Optimize", "EvPopConstructEvalOrg", result)
                End If
            End If

            'Write adjustable cell values.  This allows the benefit of turning a
            'group off to take place.
            Me.m_Context.OptRunInfo.AdjustableCellWriterReader.WriteDoubleArray(Me.m_Context.OptRunInfo.CurrentGenes)
            'Perform a simulation.
            Me.RunRiskOptSimulation(m_Context.OptRunInfo.constraintArray, SimulationPaused)

            Dim PopConstraintValues() As Double

            ' A paused simulation returns no result to the population and writes no log record.
            ' The flag makes the next pass repeat this trial.
            If SimulationPaused Then
                m_Context.OptRunInfo.RiskOptPausedInMiddleOfSimulation = True

                ' No completed iterations are reported for an interrupted simulation.
                OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = 0.0
            Else
                'Simulation not paused; OK to continue as normal.
                'Set the number of iterations.
                OptSharedXLWatcherUtils.WatcherXLChannel_NumIterations = m_Context.OptRunInfo.RiskOptItersRun
                OptSharedXLWatcherUtils.WatcherXLChannel_NumIterationsInCompletedSimulation = m_Context.OptRunInfo.RiskOptItersRun

                'If we are optimizing with the Genetic Algorithm, atomic constraints
                'could potentially have been defined in terms of output cells or
                'atomic input variables, and the constraint array computed above
                'will not have information on constraint satisfaction for
                'such constraints.  Hence, atomic constraints can now be evaluated,
                'and their results can then be transferred to the parent output constraint
                'objects, to that the results of the EvPopReturnResult function call can
                'be properly tracked.
                GA_StoreBooleanInfoInAtomicConstraintObjects()
                OptimizationUtils.StoreBooleanInfoInParentConstraintObjects(m_Context)

                If m_Context.OptRunInfo.ConstraintSolverMode Then
                    ' Stays False from the start of the pass until constraint booleans for this
                    ' trial have been stored above.
                    m_Context.OptRunInfo.ConstraintSolver_BooleanValuesDetermined = True
                End If
                If m_Context.OptRunInfo.ConstraintSolverMode Then
                    OptimizationUtils.ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored(m_Context)
                    TempObjectiveFunctionValues = OptimizationUtils.ConstraintSolver_ObjectiveFunctionValue(m_Context)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.RunInfo.OptimizeCell.formula=" & m_Context.OptRunInfo.OptimizeCell.Formula.ToString, False)
                    ' A non-numeric objective cell is only logged here. The value used below falls
                    ' back to the sentinel, and StopOnErrors checks the same condition later.
                    If Not XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell) Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.RunInfo.OptimizeCell has an error", False)
                    Else
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.RunInfo.OptimizeCell.Value2=" & XLRange.CellToDouble(m_Context.OptRunInfo.OptimizeCell, Double.NaN) & "(trial #" & m_Context.OptRunInfo.NumTrialUnderWay & ")", False)
                    End If
                    If XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell) Then
                        TempObjectiveFunctionValues = XLRange.CellToDouble(m_Context.OptRunInfo.OptimizeCell, Double.NaN)
                    Else
                        ' This is the same value that marks WorstObjectiveValue as not yet set
                        ' further down.
                        TempObjectiveFunctionValues = -1.001E+300
                    End If
                End If

                'Set the value of the objective function for this run.
                If m_Context.OptRunInfo.ConstraintSolverMode Then
                    result = Galvator.DT.Core.EvLib.EvPopReturnResult(m_Context, m_Context.OptRunInfo.PopHandle, TempObjectiveFunctionValues, PriorCurrentGenes, m_Context.OptRunInfo.extraLogData, EvPopFlags)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EvPopReturnResult(" & m_Context.OptRunInfo.PopHandle & ", " & TempObjectiveFunctionValues & ", m_Context.RunInfo.constraintArray, eData, popReturnResultFlags)", False)
                    PopConstraintValues = m_Context.OptRunInfo.constraintArray
                    result = Galvator.DT.Core.EvLib.EvPopReturnResult(m_Context, m_Context.OptRunInfo.PopHandle, TempObjectiveFunctionValues, PopConstraintValues, m_Context.OptRunInfo.extraLogData, EvPopFlags)
                End If
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("EvPopReturnResult returned, popReturnResultFlags=" & EvPopFlags & ", result=" & result)
                If result <> 0 Then
                    EvLib.ThrowEvLibException(m_Context, "Optimize", "EvPopReturnResult", result)
                End If

                With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Macro

                    If .AfterStorageMacroEnabled Then
                        ' Raised before the user macro runs, so handlers can refresh simulation
                        ' results the macro may read.
                        RaiseEvent RequestUpdateOfSimulationResults(False)
                        OptimizationUtils.RunUserMacro(m_Context, XLWorkbook.QualifyMacroName(m_Context.OptRunInfo.Wb, .AfterStorageMacro))
                    End If

                End With

                'Get the Number of Valid Trials.
                m_Context.OptRunInfo.CurrentOptModel.Results.NumValidTrials = Galvator.DT.Core.EvLib.EvPopGetTrialCount(m_Context, m_Context.OptRunInfo.PopHandle)

                'Get the Number of Recalcs.
                m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = Galvator.DT.Core.EvLib.EvPopGetRecalcCount(m_Context, m_Context.OptRunInfo.PopHandle)

                'Get the number of milliseconds that the optimization has been running.
                m_Context.OptRunInfo.ElapsedTicks = Galvator.DT.Core.EvLib.EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle)

                'Get the last result.
                result = Galvator.DT.Core.EvLib.EvOrgGetResult(m_Context, m_Context.OptRunInfo.PopHandle, -5, m_Context.OptRunInfo.LastValueWithPenalties, m_Context.OptRunInfo.LastValueWithoutPenalties, EvOrgFlags)
                ' A nonzero result or flag bit 2 marks the trial invalid. NaN replaces the values
                ' so stale numbers are not logged or compared as valid.
                If result <> 0 Or (EvOrgFlags And 2) <> 0 Then
                    m_Context.OptRunInfo.LastSolutionIsValid = False
                    m_Context.OptRunInfo.LastValueWithPenalties = Double.NaN
                    m_Context.OptRunInfo.LastValueWithoutPenalties = Double.NaN
                Else
                    m_Context.OptRunInfo.LastSolutionIsValid = True
                    If m_Context.OptRunInfo.WorstObjectiveValue = -1.001E+300 Then
                        'Two goals are met. First the very first run of the simulation has completed.
                        'Second, we now set the worst possible objective function value to the very first value computed, (even if 
                        'it is equal to Shared.OptimizationWorstPossibleObjectiveFunctionValue).  Once this essentially arbitrary
                        'number has been changed to another value, it will no longer run this code.
                        m_Context.OptRunInfo.WorstObjectiveValue = m_Context.OptRunInfo.LastValueWithPenalties
                    Else
                        If OptUtilsGeneral.ObjectiveFunctionValueIsBetter(m_Context.OptRunInfo.WorstObjectiveValue, m_Context.OptRunInfo.LastValueWithPenalties, m_Context.OptRunInfo.RuntimeGoalType, m_Context.OptRunInfo.RuntimeTargetValue) Then
                            m_Context.OptRunInfo.WorstObjectiveValue = m_Context.OptRunInfo.LastValueWithPenalties
                        End If
                    End If
                End If

                ' Bit 1 of the flags returned by EvPopReturnResult signals a new best solution.
                BestSolutionHasChanged = (EvPopFlags And 1) <> 0
                If BestSolutionHasChanged Then
                    ' NumTrials was refreshed from the recalc count above, so it already includes
                    ' this trial. Moving this block above that refresh would record the previous
                    ' trial number.
                    m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials

                    OptSharedXLWatcherUtils.WatcherXLChannel_BestTrialNumber = m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialNumber

                    m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties = m_Context.OptRunInfo.LastValueWithPenalties
                    m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithoutPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                    m_Context.OptRunInfo.BestTrialTicks = m_Context.OptRunInfo.ElapsedTicks
                    ' ElapsedTicks is in milliseconds, so 2500 becomes 2.5 seconds.
                    m_Context.OptRunInfo.CurrentOptModel.Results.BestTrialSecondsToGet = m_Context.OptRunInfo.ElapsedTicks / 1000.0

                    'Allow Risk Analyzer to perform necessary work when a new best solution
                    'is found.
                    Dtools.RiskOptNewBestJustFoundVB(m_Context)
                End If

                ' The first completed trial's outcome is kept as the original solution, including
                ' an invalid one with NaN values.
                If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                    'Set the value of the Original Solution.
                    m_Context.OptRunInfo.CurrentOptModel.Results.OriginalSolutionIsValid = m_Context.OptRunInfo.LastSolutionIsValid
                    m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithPenalties = m_Context.OptRunInfo.LastValueWithPenalties
                    m_Context.OptRunInfo.CurrentOptModel.Results.OriginalValueWithoutPenalties = m_Context.OptRunInfo.LastValueWithoutPenalties
                End If

                If m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials = 1 Then
                    ' Only on the first trial: if the user opts to stop and run the constraint
                    ' solver, the run is cancelled by exception. Otherwise the progress window is
                    ' initialised unless it is suppressed.
                    If CheckIfUserWantsToStopToRunConstraintSolver() Then
                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize_GeneticAlgorithm: about to raise OperationCanceledException due to no constraints met during GA optimization on first trial", False)
                        Throw New OperationCanceledException
                    ElseIf Not m_SuppressProgressWindowDuringAutomatedOptimizations Then

                        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimize method, about to call Watcher.InitializeAfterFirstTrial")
                        ' Passes the first trial's duration in milliseconds.
                        OptimizationUtils.InitializeAfterFirstTrial(m_Context, Environment.TickCount - firstTrialStartTickCount)
                    End If
                End If

                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize: about to call UpdateStatusBarAndProgressForm")
                OptimizationUtils.UpdateStatusBar(m_Context, True, False, False)

                'Do a little screen updating.
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize: entering screen updating section")
                If BestSolutionHasChanged Then
                    OptimizationUtils.QuickScreenUpdate(m_Context)
                End If
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize: exiting screen updating section")

                With m_Context.OptRunInfo
                    ' With no atomic constraints this array is never read and is passed to the log
                    ' writer as Nothing.
                    If m_Context.OptRunInfo.AtomicConstraintObjects.Count > 0 Then
                        TempSimpleConstraintValues = XLRange.Read1DimensionalDoubleArrayFromRange(m_Context.OptRunInfo.ModelInWorkbook.HiddenSheet.AtomicConstraintSection_GA_GetColumn(m_Context.OptRunInfo.AtomicConstraintObjects.Count, OptimizerGAConstraintTempColumn.SimpleFormatConstrainedValue))
                    End If
                    .extraLogData.ValidTrialCount = CInt(.CurrentOptModel.Results.NumValidTrials)

                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to call EvLogWriteRecordVB with path=" & .CurrentOptModel.Results.ReportInformation.LogPath & ", newBest=" & If(BestSolutionHasChanged, -1, 0) & ", LastValueWithoutPenalties=" & .LastValueWithoutPenalties & ", LastValueWithPenalties" & .LastValueWithPenalties)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(.CurrentGenes, ".CurrentGenes", 20)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(.constraintArray, ".constraintArray", 20)
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteEnumerable(TempSimpleConstraintValues, "l_SimpleConstraints_ConstrainedCellValues", 20)
                    ' The new-best flag is passed as -1 or 0. The timer is read fresh here rather
                    ' than reusing ElapsedTicks.
                    result = Galvator.DT.Core.EvLib.EvLogWriteRecordWVB(m_Context, .CurrentOptModel.Results.ReportInformation.LogPath, If(BestSolutionHasChanged, -1, 0), Galvator.DT.Core.EvLib.EvPopGetTimerValue(m_Context, m_Context.OptRunInfo.PopHandle), .LastValueWithoutPenalties, .LastValueWithPenalties, .constraintArray, TempSimpleConstraintValues, LastSolutionPopConstraintValues, .CurrentGenes, .extraLogData)
                    If result <> 0 Then
                        EvLib.ThrowEvLibException(m_Context, "Optimize", "EvLogWriteRecordVB", result, True)
                    End If
                End With

            End If

            'See if the user halted the simulation.
            If Me.m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & ": about to check if Watcher marked status as EvRunStatus.MarkToPause, m_Context.RunInfo.popHandle=" & m_Context.OptRunInfo.PopHandle)
            ' The wait for the watcher to unpause is bracketed by PopTimer(False) and
            ' PopTimer(True), so paused time is kept out of the population timer used by the time
            ' stopping condition.
            If Galvator.DT.Core.EvLib.EvPopGetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle) = Galvator.DT.Core.EvLib.EvRunStatus.MarkToPause Then
                If Me.m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & ": found status is EvRunStatus.MarkToPause")
                OptimizationUtils.UpdateStatusBar(m_Context, False, False, True)
                Galvator.DT.Core.EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)
                If Me.m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText(MethodBase.GetCurrentMethod.Name & ": about to set status to EvRunStatus.Paused")
                Galvator.DT.Core.EvLib.EvPopSetRunStatus(m_Context, m_Context.OptRunInfo.PopHandle, Galvator.DT.Core.EvLib.EvRunStatus.Paused)
                OptimizationUtils.WaitForWatcherToUnpause(Me.m_Context, m_Context.OptRunInfo.PopHandle)
                Galvator.DT.Core.EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)
            End If

            'Check to see if any of the conditions are met that will halt the 
            'Optimization.
            With m_Context.OptRunInfo.CurrentOptModel.OptimizationSettings.Runtime

                'Check to see if the user clicked the stop button.
                If (EvPopFlags And 4) <> 0 Then
                    m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.ButtonPressed
                End If

                ' Trial count, time, formula and progress conditions do not apply in
                ' constraint-solver mode. User stop, stop on errors and automation still do.
                If Not m_Context.OptRunInfo.ConstraintSolverMode Then

                    'Check for the Trials Condition.
                    If .TrialCountStoppingCondition And m_Context.OptRunInfo.CurrentOptModel.Results.NumTrials >= .TrialCount Then
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Trials
                    End If

                    'Check for the TimeSpan Condition.
                    If .TimeSpanStoppingCondition And m_Context.OptRunInfo.ElapsedTicks >= .TimeSpanInMilliseconds Then
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Time
                    End If

                    'Check for the Formula Condition.
                    If .FormulaStoppingCondition Then
                        If XLRange.CellToBoolean(m_Context.OptRunInfo.StopFormulaCell, False) Then
                            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Formula
                        End If
                    End If

                    'Check for the Progress Condition.
                    If .ProgressStoppingCondition Then
                        If IsChangeConditionMet(m_Context.OptRunInfo.CurrentOptModel.Results.BestValueWithPenalties) Then
                            m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Progress
                        End If
                    End If

                End If
                'Check to see if Stop On Errors is enabled and there is indeed an error.
                If .StopOnErrors Then
                    If XLRange.CellIsConvertibleToDouble(m_Context.OptRunInfo.OptimizeCell) = False Then
                        m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.AnError
                    End If
                End If

            End With

            'See if the optimization has been marked to stop by
            'another thread.
            OptimizationUtils.CheckIfOptimizationMarkedToStop(m_Context)

            If m_Context.OptRunInfo.StoppedThroughAutomation Then
                m_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.Automation
            End If

            ' This is the only exit from the loop, apart from exceptions.
            If m_Context.OptRunInfo.CurrentOptModel.Results.StopReason <> OptimizerStopReason.None Then Exit Do

        Loop

        If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptApplication.Optimize: exited loop")

    End Sub

    ''' <summary>
    ''' Returns False unless the user is asked and answers yes.
    ''' </summary>
    Private Function CheckIfUserWantsToStopToRunConstraintSolver() As Boolean

        ' Asked only for runs started from the GUI, outside constraint-solver mode, when
        ' constraints exist.
        If m_OptimizationStartedFromGUI And Not m_Context.OptRunInfo.ConstraintSolverMode AndAlso m_Context.OptRunInfo.CurrentOptModel.Constraints.Count > 0 Then
            Dim l_NumHardConstraintsThatAreNotMet As Long = OptUtilsConstraints.NumHardConstraintsThatAreNotMetOnCurrentTrial(m_Context)
            If l_NumHardConstraintsThatAreNotMet > 0 Then
                Return HaveWatcherAskUserWhetherTheyWantToStopToRunConstraintSolverAndWaitForAnswer(l_NumHardConstraintsThatAreNotMet)
            End If
        End If
    End Function

    ''' <summary>
    ''' Handshake with the watcher through a shared channel. A positive failed-constraint count
    ''' posts the query, and the watcher answers by writing a negative value: -1 means yes, any
    ''' other negative value means no. The channel is polled every 500 ms with no timeout. Any
    ''' exception, including a count too large for CInt, counts as no.
    ''' </summary>
    Private Function HaveWatcherAskUserWhetherTheyWantToStopToRunConstraintSolverAndWaitForAnswer(ByVal p_NumFailedConstraints As Long) As Boolean
        Dim l_ResponseToQuery As Integer
        Dim l_Answer As Boolean
        Try
            'Make sure the result of this query is not such that 1 trial is corrected for by watcher undertaking a timer adjustment
            'for condition check.
            Galvator.DT.Core.EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)

            OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery = CInt(p_NumFailedConstraints) 'Give signal to ask constraint solver query
            Do
                System.Threading.Thread.Sleep(500)
                l_ResponseToQuery = OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery
            Loop While l_ResponseToQuery >= 0 'Keep waiting (0 means reset value after answer, < 0 means answer yes or no)
            l_Answer = (l_ResponseToQuery = -1)
        Catch ex As Exception
            l_Answer = False
        End Try

        ' Reset on every path, including after an exception, so the next query starts from 0.
        OptSharedXLWatcherUtils.WatcherXLChannel_ConstraintSolverQuery = 0
        Galvator.DT.Core.EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)

        Return l_Answer 'Return answer
    End Function

    ''' <summary>
    ''' The first attempt passes linear constraints with sharp tightening. A failed attempt is
    ''' retried once without linear constraints, but only if potential linear constraints exist and
    ''' no trial was started. Non-sharp tightening stays off in both attempts.
    ''' </summary>
    Private Sub Optimize_OptQuest()


        Dim l_OptQuestServer As OptQuestServer = Nothing
        Dim l_ExceptionThrown As Boolean = False
        Dim l_ExceptionMessage As String = ""
        Dim l_OptQuestExceptionCode As Integer = 0
        Dim l_PassLinearConstraintsToOptQuest As Boolean = True
        Dim l_TightenSharpLinearConstraintsPassedToOptQuest As Boolean = True
        Dim l_TightenNonSharpLinearConstraintsPassedToOptQuest As Boolean = False
        l_OptQuestServer = Optimize_OptQuest_Try(l_PassLinearConstraintsToOptQuest, l_TightenSharpLinearConstraintsPassedToOptQuest, l_TightenNonSharpLinearConstraintsPassedToOptQuest, l_ExceptionThrown, l_ExceptionMessage, l_OptQuestExceptionCode)

        ' Only the first attempt's code is checked here. Declining cancels the run; accepting
        ' falls through to the retry logic below.
        If m_OptimizationStartedFromGUI AndAlso l_OptQuestExceptionCode = -1201 Then
            'In the case of linear constraints, watcher will already have undertaken questioning whether to continue; now was there a inconsistent constraint
            'situation that could not have been detected initially because it came from cross-sheet cell links (NPOI)?
            If Not AskUserWhetherToRunWithPotentiallyInconsistentConstraints() Then
                Throw New OperationCanceledException
            End If
        End If

        If l_ExceptionThrown Then
            If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Error on 1st OptQuest optimization attempt, OptQuest code: " & l_OptQuestExceptionCode & ", message: " & l_ExceptionMessage)
            ' NumTrialUnderWay above zero means OptQuest already produced trials, so a retry would
            ' repeat work.
            If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 Or m_Context.OptRunInfo.NumTrialUnderWay > 0 Then
                'There were no linear constraints, or the optimization run had at least one trial,
                'so there is no point in trying to carry out the optimization again.
                If m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear = 0 Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.OptRunInfo.AtomicConstraints_NumPotentialLinear, no more optimization attempts ")
                End If
                If m_Context.OptRunInfo.NumTrialUnderWay > 0 Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("m_Context.OptRunInfo.NumTrialUnderWay > 0, no more optimization attempts ")
                End If
            Else
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("About to undertake optimization attempt without linear constraints.")
                ' The out-parameters must be cleared before retrying, because
                ' Optimize_OptQuest_Try sets them only on failure.
                l_PassLinearConstraintsToOptQuest = False
                l_TightenSharpLinearConstraintsPassedToOptQuest = False
                l_ExceptionThrown = False
                l_ExceptionMessage = ""
                l_OptQuestExceptionCode = 0
                l_OptQuestServer = Optimize_OptQuest_Try(l_PassLinearConstraintsToOptQuest, l_TightenSharpLinearConstraintsPassedToOptQuest, l_TightenNonSharpLinearConstraintsPassedToOptQuest, l_ExceptionThrown, l_ExceptionMessage, l_OptQuestExceptionCode)
                If l_ExceptionThrown Then
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimization attempt without linear constraints resulted in error: " & l_OptQuestExceptionCode & ", description: " & l_ExceptionMessage)
                Else
                    If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("Optimization attempt without linear constraints did not result in error.")
                End If
            End If
        End If

        ' Reached with an error only when the retry was skipped or also failed.
        If l_ExceptionThrown Then
            'At this point there was an exception at a later stage of optimization than the first trial.
            If l_OptQuestExceptionCode = -14000 OrElse l_OptQuestExceptionCode = -14001 Then
                'OptQuest is unable to find any solution given the adjustable cells.  No exception needs to be thrown, and this
                'is not an error situation, so do not throw the exception
                If m_Context.DebugLog.Enabled Then m_Context.DebugLog.WriteText("OptQuest EXCEPT_CANNOTGENERATE or EXCEPT_CANNOTENUMERATE exception.")
            Else
                'Must throw an exception at this stage.
                If m_Context.OptRunInfo.CurrentOptModel.AdjustableCellGroups.CountGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.OptQuest) > 0 Then
                    ' With OptQuest adjustable groups, this code gets the localized
                    ' budget-constraint message.
                    If l_OptQuestExceptionCode = -1201 Then
                        Throw New PalDisplayableException(m_Context.ResourceString(LocalizedStringCategory.OptimizationExceptions, "RISKOptimizer_S3406_ErrorMessage_BudgetConstraint"))
                    Else
                        Throw New PalException("Optimization with the specified Budget constraint cannot run.  Error information: " & l_ExceptionMessage & ", OptQuest error code: " & l_OptQuestExceptionCode)
                    End If
                Else
                    Throw New PalException("Error during OptQuest optimization: " & l_ExceptionMessage & ", OptQuest error code: " & l_OptQuestExceptionCode)
                End If
            End If
        End If

        ' Reached only after success or after one of the tolerated cannot-generate codes.
        l_OptQuestServer.StoreTerminationReason()
        l_OptQuestServer.RethrowOptQuestErrorFromEventHandlerIfNeeded()


    End Sub

    ''' <summary>
    ''' Same handshake as the constraint-solver query, with 1 posted as the signal. An exception
    ''' counts as no.
    ''' </summary>
    Private Function AskUserWhetherToRunWithPotentiallyInconsistentConstraints() As Boolean
        Dim l_ResponseToQuery As Integer
        Dim l_Answer As Boolean
        Try
            Galvator.DT.Core.EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, False)
            OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery = 1
            Do
                System.Threading.Thread.Sleep(500)
                l_ResponseToQuery = OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery
            Loop While l_ResponseToQuery >= 0 'Keep waiting (0 means reset value after answer, < 0 means answer yes or no)
            l_Answer = (l_ResponseToQuery = -1)
        Catch ex As Exception
            l_Answer = False
        End Try
        OptSharedXLWatcherUtils.WatcherXLChannel_InconsistentConstraintsQuery = 0
        Galvator.DT.Core.EvLib.PopTimer(m_Context, m_Context.OptRunInfo.PopHandle, True)
        Return l_Answer 'Return answer
    End Function

    ''' <summary>
    ''' Errors are reported through the ByRef parameters and never thrown to the caller. The
    ''' parameters are only set on failure, never cleared. The server is returned even when the
    ''' attempt failed.
    ''' </summary>
    Private Function Optimize_OptQuest_Try(ByVal p_PassLinearConstraintsToOptQuest As Boolean, ByVal p_TightenSharpLinearConstraintsPassedToOptQuest As Boolean, ByVal p_TightenNonSharpLinearConstraintsPassedToOptQuest As Boolean, ByRef p_ExceptionThrown As Boolean, ByRef p_ExceptionMessage As String, ByRef p_OptQuestExceptionCode As Integer) As OptQuestServer

        'Optimize the problem using OptQuest.
        Dim l_OptQuestServer As OptQuestServer = Nothing

        Try

            'Instantiate the class that provides the API to OptQuest.
            l_OptQuestServer = New OptQuestServer(m_Context, OptQuestSettings, m_MCoreManager, False)
            l_OptQuestServer.PassSettings(p_PassLinearConstraintsToOptQuest, p_TightenSharpLinearConstraintsPassedToOptQuest, p_TightenNonSharpLinearConstraintsPassedToOptQuest, 0, 0)

            ' Assigned to the WithEvents field so its events are handled only while Optimize runs.
            ' Finally clears it on every path.
            m_OptQuestServer = l_OptQuestServer

            'Perform the optimization.
            l_OptQuestServer.Optimize()

            ' Finishing without any trial is turned into a failure. The generic catch records it,
            ' and the OptQuest code keeps the caller's value.
            If m_Context.OptRunInfo.NumTrialUnderWay < 1 Then
                Throw New PalDisplayableException("OptQuest did not generate any solutions.")
            End If

        Catch ole As com.opttek.optquest.COptQuestException
            'The error had already been handled by RegisterExceptionWithRiskContext(). We will just
            'simply stop processing and move on.
            p_ExceptionThrown = True
            p_ExceptionMessage = ole.Message
            p_OptQuestExceptionCode = ole.ErrorNumber()
            Return l_OptQuestServer

        Catch ex As Exception
            p_ExceptionThrown = True
            p_ExceptionMessage = ex.Message
            Return l_OptQuestServer
        Finally
            m_OptQuestServer = Nothing
        End Try

        Return l_OptQuestServer

    End Function

#End Region


End Class    'OptimizationRunServer
