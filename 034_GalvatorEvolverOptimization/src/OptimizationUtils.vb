' Shared helpers for an optimization run in an Excel workbook. They find the workbook that holds a
' model, score constraint-solver trials, register genetic operators with the engine library,
' choose the runtime engine, and pace screen refreshes and status-bar text. Many helpers talk to a
' separate watcher through flags on OptSharedXLWatcherUtils: the run writes values, then polls in
' sleep loops with fixed caps until the watcher answers. Per-run state lives on
' p_Context.OptRunInfo. Each trial's atomic constraint results must be filled in before the
' objective and StoreBooleanInfoInParentConstraintObjects read them. Throttling state sits in the
' shared LastTime field and in Static locals.
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.Progress
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

''' <summary>
''' Every member is Shared, so LastTime and the Static locals in the screen-update helpers are one
''' copy for all callers and all contexts, not one per run.
''' </summary>
Public Class OptimizationUtils

#Region "Finding The Optimization Model"

    ''' <summary>
    ''' Checks known workbooks in collection order and returns the Name of the first one that passes
    ''' WorkbookContainsOptimizationModel. It returns Nothing when none passes. It also returns
    ''' Nothing when checking any workbook throws, so one failing workbook ends the whole search
    ''' rather than being skipped.
    ''' </summary>
    Public Shared Function FindWorkbookContainingOptimizationModel(ByVal p_Context As EvolverContext) As String
        Dim l_WB As Microsoft.Office.Interop.Excel.Workbook
        Try
            For Each l_KnownWorkbook As EvolverWorkbook In p_Context.KnownWorkbooks
                l_WB = l_KnownWorkbook.Workbook
                If WorkbookContainsOptimizationModel(p_Context, l_WB) Then Return l_WB.Name
            Next
        Catch ex As Exception
            Return Nothing
        End Try
        Return Nothing
    End Function

    ''' <summary>
    ''' A workbook counts only when its hidden sheet exists and its goal names a cell to optimize.
    ''' The hidden-sheet test comes first, so Goal is never read for a workbook whose hidden sheet
    ''' is missing.
    ''' </summary>
    Public Shared Function WorkbookContainsOptimizationModel(ByVal p_Context As EvolverContext, ByVal wb As Microsoft.Office.Interop.Excel.Workbook) As Boolean
        If Not p_Context.KnownWorkbooks.Item(wb).OptimizerModel.HiddenSheetExists Then Return False
        Return p_Context.KnownWorkbooks.Item(wb).OptimizerModel.Goal.CellToOptimize IsNot Nothing
    End Function
#End Region

#Region "Post-Optimization Processing"
    ''' <summary>
    ''' Lets each atomic constraint, in index order, decide for itself whether to record its
    ''' deviation for the first failed trial. ConstraintSolver_ObjectiveFunctionValue later divides
    ''' by that stored deviation, so this step supplies the baseline for the ratios.
    ''' </summary>
    Public Shared Sub ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored(ByVal p_Context As EvolverContext)
        Dim iCRC As Integer
        For iCRC = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count() - 1
            p_Context.OptRunInfo.AtomicConstraintObjects(iCRC).ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored()
        Next
    End Sub

#End Region

#Region "Constraint solver support"
    'At this point in time, this is not really a "constraint solver" but it is closer to being one. It is
    'essentially the combination of two special cases: SolvingMethod=2 (minimize deviation) and all
    'other constraints are SolvingMethod=3 (effort, via Hide Constraints). Essentially, what this is doing
    'for the time being is pretending to be the regular engine, except that only (conditional) effort
    'constraints are allowed; the adjustable cells control only these effort constraint. (The only operator
    'that is allowed to be added, by the way, is constraint solver advanced operator. Not all advanced operators
    'work with constraint solver.)
    'The original goal was to "flip" the specified deviation constraints so "less than 0" become "greater than 0"
    'etc. because we knew that down the road these constraints (which are conditional effort constraints i.e.
    'they only have effort on trials where they are not met) really need to become conditional-effort constraints,
    'with the condition related to the current deviations that have already been achieved -- not achieved
    'at this point in the moel, but posisbly after the engine has done some runs (random or otherwise).
    Public Shared Function ConstraintSolver_ObjectiveFunctionValue(ByVal p_Context As EvolverContext) As Double

        ' This accumulator is the value returned. Its integer part is the count of effort
        ' constraints met, and its fractional part rewards unmet constraints for being close. The
        ' Finally block also logs it.
        Dim l_ConstraintSolverMetric As Double
        Dim l_DeviationEffortPart As Double

        Try
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("++++++++++++++++++ Entering ConstraintSolver_ObjectiveFunctionValue +++++++++++++++++++++++++++++++++++++" & p_Context.OptRunInfo.CurrentOptModel.Results.NumTrials)
            ' This indent is undone by IndentSubtract in the Finally block, so log nesting is
            ' restored even when the calculation throws.
            p_Context.DebugLog.IndentAdd()
            Dim l_TotalDeviationEffortMetrics As Integer
            Dim l_Ratio As Double
            Dim l_TotalDeviation As Double
            Dim metEffortConstraintCount As Integer
            Dim iCRC As Integer

            ' First pass: counts effort-type atomic constraints met on this trial, using the
            ' result determined outside the engine. Constraints of any other type are not counted
            ' here.
            For iCRC = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count() - 1
                With p_Context.OptRunInfo.AtomicConstraintObjects(iCRC)
                    If .ParentConstraint.ConstraintType = OptimizerConstraintType.Effort Then
                        If .IsMetOnCurrentTrial_DeterminedOutsideEngine Then
                            metEffortConstraintCount += 1
                        End If
                    End If
                End With
            Next iCRC
            ' Number of hard constraints still failing. For example, 10 hard constraints with 7
            ' effort constraints met gives 3. This count is the scale the summed deviation ratios
            ' are compared against.
            l_TotalDeviationEffortMetrics = p_Context.OptRunInfo.AtomicConstraintHardCount - metEffortConstraintCount
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("l_NumConstraintsFailed=" & l_TotalDeviationEffortMetrics)
            ' metEffortConstraintCount counts effort constraints that are met on this
            ' trial. That count becomes the integer part of the metric.
            l_ConstraintSolverMetric = metEffortConstraintCount
            ' The fractional part is added only while something still fails. When every hard
            ' constraint is met, the metric is exactly the met count.
            If p_Context.OptRunInfo.AtomicConstraintHardCount > metEffortConstraintCount Then
                ' Second pass: for each unmet effort constraint, divides its current deviation by
                ' the deviation stored at its first failed trial. A ratio of 1 means no closer
                ' than at that first failure; below 1 means it has moved closer. If a stored
                ' deviation is 0, SafeDivide throws DivideByZeroException, which is logged and
                ' rethrown.
                For iCRC = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count() - 1
                    With p_Context.OptRunInfo.AtomicConstraintObjects(iCRC)
                        If .ParentConstraint.ConstraintType = OptimizerConstraintType.Effort Then
                            l_Ratio = 0 ' effective constraints that are met on the current trial add nothing to the single number
                            If Not (.IsMetOnCurrentTrial_DeterminedOutsideEngine) Then
                                l_Ratio = SafeDivide(.ConstraintSolver_DeviationOnCurrentTrial, .ConstraintSolver_DeviationOnFirstFailedTrial)
                                l_TotalDeviation += l_Ratio
                            End If
                        End If
                    End With
                Next iCRC
                If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("l_TotalDeviation: " & l_TotalDeviation)
                ' Maps the summed ratios into a fraction where smaller deviation scores higher.
                ' With 3 failing, a total of 1.5 gives 1 - 1.5/6 = 0.75, and a total of 6 gives
                ' 3/12 = 0.25. Both branches give 0.5 when the total equals the failing count, so
                ' the mapping is continuous there.
                If l_TotalDeviation <= l_TotalDeviationEffortMetrics Then
                    l_DeviationEffortPart = SafeDivide(l_TotalDeviation, SafeMultiply(2, l_TotalDeviationEffortMetrics))
                    l_DeviationEffortPart = 1 - l_DeviationEffortPart
                Else
                    ' Reached only when the total exceeds a failing count that is at least 1, so
                    ' the divisor here is positive.
                    l_DeviationEffortPart = SafeDivide(l_TotalDeviationEffortMetrics, SafeMultiply(2, l_TotalDeviation))
                End If
                ' Negative ratios, which come from negative deviations, could push the fraction
                ' below 0. The clamp keeps the met count from being reduced.
                If l_DeviationEffortPart < 0 Then
                    l_DeviationEffortPart = 0
                End If
                ' A total deviation of 0 gives exactly 1 - 0 = 1. Capping just below 1 stops a
                ' trial with 7 met from scoring 8, which would tie it with a trial that really
                ' meets 8.
                If l_DeviationEffortPart >= 1 Then
                    l_DeviationEffortPart = 0.9999999999
                End If
                ' For example, 7 met plus 0.75 gives 7.75.
                ' ConstraintSolver_ObjFuncValToDisplayString later truncates this back to 7 for
                ' display.
                l_ConstraintSolverMetric += l_DeviationEffortPart
            End If
        Catch ex As Exception
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("Error inside ConstraintSolver_ObjectiveFunctionValue: " & ex.Message)
            ' Any failure, including a zero stored deviation, is logged and then passed to the
            ' caller. The Finally block still restores the log indent.
            Throw ex
        Finally
            p_Context.DebugLog.IndentSubtract()
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("+++++++++++++++++++++++++++++++++++++++++++++ Exiting ConstraintSolver_ObjectiveFunctionValue: " & l_ConstraintSolverMetric)
        End Try

        Return l_ConstraintSolverMetric
    End Function

    'Some calculations done inside the c# optimizer returned a 6 digit negative infinity, which did not get
    'converted by what is effectively the same utiligy routiine here (DoubleUtil.VB6PositiveInfinity) becuase the utils here are saying
    'get the vb6 positive infnity only when >+1.79e308 or <-1.79e308, and the const for c#'s
    'int.negmininfinity is -1.001e308. (end of note)
    Private Shared Function SafeDivide(ByVal x As Double, ByVal Y As Double) As Double
        ' A zero divisor is rejected with an exception instead of producing an infinity. In the
        ' Catch branch the sign of the result follows the operands, with zero counted as
        ' non-negative. The final two lines clamp the quotient to the range from
        ' DoubleUtil.VB6NegativeInfinity to DoubleUtil.VB6PositiveInfinity. A NaN quotient fails
        ' both comparisons and is returned unchanged.
        If Y = 0 Then Throw New DivideByZeroException
        Try
            SafeDivide = x / Y
        Catch ex As Exception
            If (x >= 0) = (Y >= 0) Then
                SafeDivide = DoubleUtil.VB6PositiveInfinity
            Else
                SafeDivide = DoubleUtil.VB6NegativeInfinity
            End If
        End Try
        If SafeDivide > DoubleUtil.VB6PositiveInfinity Then SafeDivide = DoubleUtil.VB6PositiveInfinity
        If SafeDivide < DoubleUtil.VB6NegativeInfinity Then SafeDivide = DoubleUtil.VB6NegativeInfinity
    End Function
    ''' <summary>
    ''' Same sign rule and clamping as SafeDivide, but with no zero test, because multiplying by
    ''' zero needs none. The objective uses it to form 2 times the failing count or 2 times the
    ''' total deviation.
    ''' </summary>
    Private Shared Function SafeMultiply(ByVal x As Double, ByVal Y As Double) As Double
        Try
            SafeMultiply = x * Y
        Catch ex As Exception
            If (x >= 0) = (Y >= 0) Then
                SafeMultiply = DoubleUtil.VB6PositiveInfinity
            Else
                SafeMultiply = DoubleUtil.VB6NegativeInfinity
            End If
        End Try
        If SafeMultiply > DoubleUtil.VB6PositiveInfinity Then SafeMultiply = DoubleUtil.VB6PositiveInfinity
        If SafeMultiply < DoubleUtil.VB6NegativeInfinity Then SafeMultiply = DoubleUtil.VB6NegativeInfinity
    End Function

#End Region

#Region "Some Functions Moved From PopulationDialog"
    ''' <summary>
    ''' Builds a label from the enabled ranges only, joined with commas. Counting stops at the third
    ''' enabled range, and "..." is appended at that point whether or not more ranges follow. For
    ''' example, enabled A1:A5, B1, D1 with a description gives "A1:A5,B1,D1... {desc}". With no
    ''' enabled ranges and no description, the result is an empty string.
    ''' </summary>
    Public Shared Function ConstructAdjustableGroupName(ByVal p_Context As EvolverContext, ByVal p_AdjustableGroup As OptAdjustableCellGroup) As String

        Dim l_Name As String = ""
        Dim l_Counter As Integer
        Dim l_NumOutput As Integer
        With p_AdjustableGroup
            For l_Counter = 0 To .AdjustableCellRanges.Count - 1
                If Not (.AdjustableCellRanges.Item(l_Counter).Enabled) Then Continue For
                l_NumOutput += 1
                If l_NumOutput <> 1 Then
                    l_Name &= ","
                End If
                ' Range text comes from XLUtil, which can show a defined Excel name in place of
                ' the address.
                l_Name &= XLUtil.XLRange.ToDialogDisplayString_SupportExcelNames(.AdjustableCellRanges.Item(l_Counter).AdjustableCells)
                If l_NumOutput = 3 Then
                    l_Name &= "..."
                    Exit For
                End If
            Next l_Counter
            If .Description <> "" Then
                l_Name &= " {" & p_AdjustableGroup.Description & "}"
            End If
        End With
        Return l_Name

    End Function
    ''' <summary>
    ''' Registers operators with the engine library for one adjustable group. It walks the enum
    ''' values from 1 through LocalSearch in order, so it relies on the enum ordering. Values after
    ''' DefaultBacktrack are added only for the Recipe solving method; other methods get the earlier
    ''' operators only.
    ''' </summary>
    Public Shared Sub SelectAllGeneticOperators(ByVal p_Context As EvolverContext, ByVal popHandle As Integer, ByVal p_AdjustableGroup As OptAdjustableCellGroup, ByVal p_AdjustableGroupNum As Integer)
        Dim rc As Short
        Dim l_iOper As Integer
        Dim opIndex As Short

        For l_iOper = 1 To OptimizerOperator.LocalSearch
            If l_iOper > OptimizerOperator.DefaultBacktrack And p_AdjustableGroup.SolvingMethod <> OptimizerSolvingMethod.Recipe Then
                Continue For
            End If
            p_Context.DebugLog.WriteText("opIndex = EvOperGetIndexFromName(" & OptUtilsGeneral.OperatorToEnglishString(CType(l_iOper, OptimizerOperator)) & ")")
            ' The library identifies operators by their English name, not by the enum value, so
            ' OperatorToEnglishString must match the names the library knows.
            opIndex = EvLib.EvOperGetIndexFromName(p_Context, OptUtilsGeneral.OperatorToEnglishString(CType(l_iOper, OptimizerOperator)))
            ' A negative index signals a lookup failure and is turned into an exception. The test
            ' that follows therefore only lets valid indexes reach EvChrOperAdd.
            If opIndex < 0 Then
                EvLib.ThrowEvLibException(p_Context, "SelectAllGeneticOperators", "EvOperGetIndexFromName", opIndex)
            End If
            If opIndex >= 0 Then
                p_Context.DebugLog.WriteText("EvChrOperAdd(" & popHandle & ", " & p_AdjustableGroupNum & ", " & opIndex & ")")
                ' The group number arrives one-based and is passed to the library zero-based. Any
                ' nonzero return code is treated as an error.
                rc = EvLib.EvChrOperAdd(p_Context, popHandle, p_AdjustableGroupNum - 1, opIndex)
                If rc <> 0 Then
                    EvLib.ThrowEvLibException(p_Context, "SelectAllGeneticOperators", "EvChrOperAdd", rc)
                End If
            End If
        Next l_iOper

    End Sub
#End Region

#Region "Functions which check model status or user option, and take the specified action"
    ''' <summary>
    ''' Forces one visible refresh only while ScreenUpdating is off: it switches updating on, pumps
    ''' Windows messages, then switches it off again. When updating is already on, nothing happens.
    ''' </summary>
    Public Shared Sub QuickScreenUpdate(ByVal p_Context As EvolverContext)

        ' Time before which a new refresh is too soon. A call within 50 ms of the previous refresh
        ' first sleeps 50 ms, so back-to-back calls are spaced out. The initial value New Date(0)
        ' means the first call never sleeps.
        Static s_TimeBeforeWhichNoScreenUpdateShouldOccur As Date = New Date(0)

        If Not p_Context.ExcelApplication.ScreenUpdating Then
            p_Context.ExcelApplication.ScreenUpdating = True
            If Now < s_TimeBeforeWhichNoScreenUpdateShouldOccur Then Threading.Thread.Sleep(50)
            System.Windows.Forms.Application.DoEvents()
            s_TimeBeforeWhichNoScreenUpdateShouldOccur = Now.AddMilliseconds(50)
            p_Context.ExcelApplication.ScreenUpdating = False
        End If

    End Sub
    ''' <summary>
    ''' Called per trial while an optimization runs with a population handle and ScreenUpdating off.
    ''' It compares the engine's timer value with the value stored on the previous call.
    ''' </summary>
    Public Shared Sub QuickScreenUpdateEveryTrial(ByVal p_Context As EvolverContext)

        ' Holds the timer value from the previous call. A value of 1 works as a reset marker,
        ' written after a forced refresh or whenever the active-run conditions fail.
        Static Dim_PreviousTimerValue As Object = 1

        If p_Context.OptRunInfo.PopHandle <> 0 And p_Context.OptRunInfo.OptimizationInProgress And Not p_Context.ExcelApplication.ScreenUpdating Then
            Dim l_TimerValue As Integer = EvLib.EvPopGetTimerValue(p_Context, p_Context.OptRunInfo.PopHandle)
            ' A jump of more than 300 timer units since the last call, or the first trial,
            ' triggers a refresh. ScreenUpdating is switched on and straight back off, and the
            ' stored value is set to the marker so the block below is skipped.
            If l_TimerValue > Dim_PreviousTimerValue + 300 Or (p_Context.OptRunInfo.NumTrialUnderWay = 1) Then
                Dim_PreviousTimerValue = 1
                p_Context.ExcelApplication.ScreenUpdating = True
                p_Context.ExcelApplication.ScreenUpdating = False
                System.Windows.Forms.Application.DoEvents()
            End If

            ' On calls without a forced refresh and with a real previous value, ScreenUpdating,
            ' which was off on entry, is switched on and left on. The next call then finds
            ' updating on, skips the whole block and stores the marker 1.
            If Dim_PreviousTimerValue <> 1 Then
                If Not p_Context.ExcelApplication.ScreenUpdating Then
                    p_Context.ExcelApplication.ScreenUpdating = True
                Else
                    p_Context.ExcelApplication.ScreenUpdating = False
                End If
                System.Windows.Forms.Application.DoEvents()
            End If

            Dim_PreviousTimerValue = l_TimerValue
            Exit Sub
        End If

        Dim_PreviousTimerValue = 1
    End Sub
    ''' <summary>
    ''' Refreshes only when the watcher has raised its update flag, and clears the flag afterwards
    ''' so one request gives one refresh. Any exception from the flag or the refresh is swallowed.
    ''' The minimize setting is read before the Try, so a failure there still reaches the caller.
    ''' </summary>
    Public Shared Sub UpdateScreenIfWatcherSaysSo(ByVal p_Context As EvolverContext)

        ' Do nothing if user has told excel to minimize during the simulation
        With p_Context.OptRunInfo.CurrentOptModel
            If .OptimizationSettings.ViewSettings.MinimizeExcelAtStart Then Exit Sub
        End With
        Try
            If OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen Then
                QuickScreenUpdate(p_Context)
                OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen = False
            End If
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Polls every 100 ms while the engine reports Paused, honouring watcher refresh requests. The
    ''' body runs at least once, so the call always sleeps at least 100 ms.
    ''' </summary>
    Public Shared Function WaitForWatcherToUnpause(ByVal p_Context As EvolverContext, ByVal p_PopHandle As Integer) As Boolean
        Dim l_RunStatus As EvLib.EvRunStatus
        Dim l_Counter As Integer = 0

        Do
            System.Threading.Thread.Sleep(100)
            ' A watcher request resets the counter, which postpones the forced refresh below.
            If OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen Then
                l_Counter = 0
            End If
            UpdateScreenIfWatcherSaysSo(p_Context)
            l_RunStatus = EvLib.EvPopGetRunStatus(p_Context, p_PopHandle)
            ' The counter climbs 0 to 5 over five passes, and the sixth pass forces a refresh.
            ' Without watcher requests, that gives about one refresh per 600 ms of pausing.
            If l_Counter >= 5 Then
                l_Counter = 0
                QuickScreenUpdate(p_Context)
            Else
                l_Counter += 1
            End If
        Loop While l_RunStatus = EvLib.EvRunStatus.Paused
        ' After pausing ends, returns False for MarkToStop or Stopped and True for any other
        ' status, which means the caller may continue.
        Return Not (l_RunStatus = EvLib.EvRunStatus.MarkToStop) And Not (l_RunStatus = EvLib.EvRunStatus.Stopped)
    End Function
    ''' <summary>
    ''' Runs a workbook macro by name through Excel. The DisplayAlerts setting is captured first and
    ''' restored in Finally, so a macro that changes it or throws does not leave alerts altered.
    ''' macroName is not changed here, even though it is passed ByRef.
    ''' </summary>
    Public Shared Sub RunUserMacro(ByVal p_Context As EvolverContext, ByRef macroName As String)
        Dim l_DisplayAlerts As Boolean = p_Context.ExcelApplication.DisplayAlerts
        Try
            p_Context.ExcelApplication.Run(macroName)
        Finally
            p_Context.ExcelApplication.DisplayAlerts = l_DisplayAlerts
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Throttled progress update. It acts only when more than 1000 ticks have passed since
    ''' LastTime, or at once when CheckTime is False. A passing call updates LastTime and gives the
    ''' watcher a chance to refresh. Status-bar text is written only after at least one trial and
    ''' only when SuppressProgressWindowDuringAutomatedOptimizations is set. Errors while writing
    ''' the text are ignored.
    ''' </summary>
    Public Shared Sub UpdateStatusBar(ByVal p_Context As EvolverContext, ByVal CheckTime As Boolean, ByVal SimulationInProgress As Boolean, ByVal forceUpdateAllTabs As Boolean, Optional ByVal numIterations As Integer = 0)
        Dim l_Time As Integer
        Dim l_TimeSet As Integer

        ' TickCount is in milliseconds, so 1000 ticks is one second between accepted updates.
        l_Time = System.Environment.TickCount  ' get tick count
        If CheckTime Then
            l_TimeSet = CInt(l_Time - LastTime)
        Else
            ' 1001 is just above the 1000 threshold, so the test below always passes.
            l_TimeSet = 1001 ' just force if more than 1 sec
        End If
        If l_TimeSet > 1000 Then
            ' LastTime advances even when no status text is written, so the throttle also limits
            ' the watcher refresh.
            LastTime = l_Time
            UpdateScreenIfWatcherSaysSo(p_Context)
            If p_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > 0 Then   ' only set status bar if at least one simulation has been run
                Try
                    If p_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations Then
                        XLApplication.SetStatusBar(p_Context.ExcelApplication, GetStatusString(p_Context, numIterations))
                    End If
                Catch

                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Tick count of the last accepted update. It starts at 0, so the first checked call normally
    ''' passes because TickCount is far above 1000.
    ''' </summary>
    Private Shared LastTime As Integer

#Region "Status Bar support"
    ''' <summary>
    ''' Chooses the message format. Efficient frontier takes precedence over constraint-solver mode,
    ''' and regular mode is the fallback.
    ''' </summary>
    Private Shared Function GetStatusString(ByVal p_Context As EvolverContext, Optional ByVal numIterations As Integer = 0) As String

        If p_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Return GetStatusString_EfficientFrontier(p_Context, numIterations)
        ElseIf p_Context.OptRunInfo.ConstraintSolverMode Then
            Return GetStatusString_ConstraintSolverMode(p_Context, numIterations)
        Else
            Return GetStatusString_RegularMode(p_Context, numIterations)
        End If

    End Function

    ''' <summary>
    ''' Assembles best value, original value, trial counts, elapsed time and optional iteration
    ''' count in that order. Values are formatted like the target cell.
    ''' </summary>
    Private Shared Function GetStatusString_RegularMode(ByVal p_Context As EvolverContext, Optional ByVal numIterations As Integer = 0) As String

        Dim l_Result As String = ""
        Dim l_TrialsString As String = ""
        Dim l_BestString As String = ""
        Dim l_TimeString As String = ""
        Dim l_OriginalString As String = ""

        With p_Context.OptRunInfo
            l_TimeString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2454_ProgressMessageComponent_Time", OptUtilsGeneral.StandardTimeSpanText(CLng(.ElapsedTicks)))
            ' When every trial is valid, a shorter message with a single count is used. Otherwise
            ' both the total and the valid counts are shown.
            If .CurrentOptModel.Results.NumValidTrials = .CurrentOptModel.Results.NumTrials Then
                l_TrialsString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2461_ProgressMessageComponent_Trials_OnlyValid", CStr(.CurrentOptModel.Results.NumValidTrials))
            Else
                l_TrialsString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2462_ProgressMessageComponent_Trials_Valid_And_Invalid", CStr(.CurrentOptModel.Results.NumTrials), CStr(.CurrentOptModel.Results.NumValidTrials))
            End If
            ' A NaN best value selects the "not available" message. The formatted value is still
            ' passed to it.
            If Double.IsNaN(.CurrentOptModel.Results.BestValueWithPenalties) Then
                l_BestString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2463_ProgressMessageComponent_Best_NA", p_Context.OptRunInfo.TargetCellNumberFormatter.FormatValue(.CurrentOptModel.Results.BestValueWithPenalties))
            Else
                l_BestString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2464_ProgressMessageComponent_BestValue", p_Context.OptRunInfo.TargetCellNumberFormatter.FormatValue(.CurrentOptModel.Results.BestValueWithPenalties), .CurrentOptModel.Results.BestTrialNumber)
            End If
            l_OriginalString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2465_ProgressMessageComponent_Original", p_Context.OptRunInfo.TargetCellNumberFormatter.FormatValue(.CurrentOptModel.Results.OriginalValueWithPenalties))
            l_Result = l_BestString & " " & l_OriginalString & " " & l_TrialsString & " " & l_TimeString
            If numIterations > 0 Then l_Result &= " " & p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2460_ProgressMessageComponent_Iterations", numIterations)
        End With
        Return l_Result

    End Function
    ''' <summary>
    ''' Constraint-solver text leads with the total hard constraint count and joins its parts with
    ''' four spaces. Best and original values go through ConstraintSolver_ObjFuncValToDisplayString,
    ''' so they show a met-constraint count rather than the fractional metric. The simulations part
    ''' counts valid trials only.
    ''' </summary>
    Public Shared Function GetStatusString_ConstraintSolverMode(ByVal p_Context As EvolverContext, Optional ByVal numIterations As Integer = 0) As String

        Dim l_Result As String = ""
        Dim l_ConstraintsString As String = ""
        Dim l_SimulationsString As String = ""
        Dim l_BestString As String = ""
        Dim l_TimeString As String = ""
        Dim l_OriginalString As String = ""
        Dim l_CurrentString As String = ""
        With p_Context.OptRunInfo
            l_ConstraintsString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S4510_ProgressMessage_TotalConstraints", .AtomicConstraintHardCount)
            l_TimeString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2454_ProgressMessageComponent_Time", OptUtilsGeneral.StandardTimeSpanText(CLng(.ElapsedTicks)))
            l_SimulationsString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2455_ProgressMessageComponent_Simulations_OnlyValid", CStr(.CurrentOptModel.Results.NumValidTrials))
            If Double.IsNaN(.CurrentOptModel.Results.BestValueWithPenalties) Then
                l_BestString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2463_ProgressMessageComponent_Best_NA", ConstraintSolver_ObjFuncValToDisplayString(p_Context, .CurrentOptModel.Results.BestValueWithPenalties, True))
            Else
                l_BestString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2464_ProgressMessageComponent_BestValue", ConstraintSolver_ObjFuncValToDisplayString(p_Context, .CurrentOptModel.Results.BestValueWithPenalties, True), .CurrentOptModel.Results.BestTrialNumber)
            End If
            l_OriginalString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2465_ProgressMessageComponent_Original", ConstraintSolver_ObjFuncValToDisplayString(p_Context, .CurrentOptModel.Results.OriginalValueWithPenalties, True))
            l_Result = l_ConstraintsString & "    " & l_BestString & "    " & l_OriginalString & "    " & l_SimulationsString & "    " & l_TimeString
            If numIterations > 0 Then l_Result &= " " & p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2460_ProgressMessageComponent_Iterations", numIterations)
        End With

        Return l_Result
    End Function
    ''' <summary>
    ''' Turns a constraint-solver metric into display text. Non-finite or sentinel values become the
    ''' common "not available" string. Everything else is truncated to its met-constraint count. The
    ''' count 1 uses a singular phrase, and every other count, including 0, uses the plural phrase
    ''' that includes the number.
    ''' </summary>
    Private Shared Function ConstraintSolver_ObjFuncValToDisplayString(ByVal p_Context As EvolverContext, ByVal val As Double, ByVal asAPhrase As Boolean) As String
        Dim l_Result As String

        l_Result = ""

        'Check if the value is too big to display.
        If Double.IsNaN(val) OrElse
           val = DoubleUtil.VB6NaN OrElse
           val = -1.001E+300 OrElse
           val >= DoubleUtil.VB6PositiveInfinity OrElse
           val <= DoubleUtil.VB6NegativeInfinity Then
            'Too large to display.
            l_Result = p_Context.CommonString(CommonString.NA)
        Else
            ' Fix truncates toward zero and drops the closeness fraction added by the objective.
            ' For example, 7.75 becomes 7 and 0.9 becomes 0.
            val = Fix(val)
            Select Case CDbl(val)
                Case 0.0#
                    If asAPhrase Then
                        l_Result = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S4509_ProgressMessage_MultipleConstraintsMet", CStr(val))
                    Else
                        ' When asAPhrase is False, the bare number is implicitly converted from
                        ' Double to String.
                        l_Result = val
                    End If
                Case 1.0#
                    If asAPhrase Then
                        l_Result = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S4508_ProgressMessage_OneConstraintMet")
                    Else
                        l_Result = val
                    End If
                Case Else
                    If asAPhrase Then
                        l_Result = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S4509_ProgressMessage_MultipleConstraintsMet", CStr(val))
                    Else
                        l_Result = val
                    End If
            End Select
        End If
        Return l_Result
    End Function

    ''' <summary>
    ''' Returns an empty string until at least one frontier optimization is under way. After that it
    ''' shows the trial count, elapsed time and optional iterations. The "Trials =" label is literal
    ''' text, not a localized resource.
    ''' </summary>
    Public Shared Function GetStatusString_EfficientFrontier(ByVal p_Context As EvolverContext, Optional ByVal numIterations As Integer = 0) As String

        Dim l_Result As String = ""
        Dim l_TrialsString As String = ""
        Dim l_TimeString As String = ""

        With p_Context
            If .OptRunInfo.CurrentOptModel.EFRunInfo.EFNumOptimizationUnderWay > 0 Then
                l_TrialsString = "Trials =" & .OptRunInfo.CurrentOptModel.Results.NumTrials
                l_TimeString = p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2454_ProgressMessageComponent_Time", OptUtilsGeneral.StandardTimeSpanText(CLng(.OptRunInfo.ElapsedTicks)))
                l_Result = l_TrialsString & " " & l_TimeString
                If numIterations > 0 Then l_Result &= " " & p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S2460_ProgressMessageComponent_Iterations", numIterations)
            End If
        End With


        Return l_Result
    End Function
#End Region

    ''' <summary>
    ''' Besides answering, it records ButtonPressed as the stop reason when the engine status is
    ''' MarkToStop. Any other status, including Stopped, returns False and leaves the stop reason
    ''' unchanged.
    ''' </summary>
    Public Shared Function CheckIfOptimizationMarkedToStop(ByVal p_Context As EvolverContext) As Boolean

        If EvLib.EvPopGetRunStatus(p_Context, p_Context.OptRunInfo.PopHandle) = EvLib.EvRunStatus.MarkToStop Then
            p_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.ButtonPressed
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Polls the watcher every 500 ms until it confirms the timer stopped, or until the counter
    ''' passes 120, which is 121 polls or about 60.5 seconds. Returns False on timeout. An exception
    ''' ends the wait and returns the last value read, which is False if no read succeeded.
    ''' </summary>
    Public Shared Function WaitForWatcherToStopTimer(ByVal p_Context As EvolverContext) As Boolean
        Dim l_Answer As Boolean
        Dim l_Counter As Integer

        Try
            Do
                System.Threading.Thread.Sleep(500)
                l_Counter = l_Counter + 1
                p_Context.DebugLog.WriteText("Loop waiting for Watcher to confirm timer stopped, about to call WatcherStoppedTimer")
                l_Answer = OptSharedXLWatcherUtils.WatcherXLChannel_WatcherStoppedTimer
                p_Context.DebugLog.WriteText("Loop waiting for Watcher to confirm timer stopped, i=" & l_Counter & ", l_Answer=" & l_Answer)
            Loop Until l_Answer Or (l_Counter > 120)
        Catch ex As Exception
        End Try
        Return l_Answer
    End Function

    ''' <summary>
    ''' Runs once after the first trial. It sizes the two progress graphs from the first trial's
    ''' duration, hands both sizes to the watcher and waits for it to confirm. If the watcher does
    ''' not confirm, it throws, and WatcherInitializedAfterFirstTrial stays unset.
    ''' </summary>
    Public Shared Sub InitializeAfterFirstTrial(ByVal p_Context As EvolverContext, ByVal durationOfFirstTrialInMilliseconds As Integer)
        Dim graphAllTrials_InitialNumTrialsToDisplay As Integer
        Dim last20Trials_NumTrialsInGraph As Integer
        Dim l_TempDataAvailable As Boolean
        ' At the completion of the first trial, we have two important timings:
        '   1) How long DO we think this trial took? I.e., maybe not the full trial, but
        '      the time from the progress bar above 'till it is done to update excel
        '      or starts running the watcher engine, etc. When we know this, we can
        '      get a sense of how many trials can occur in a minute (60000 milliseconds)
        '      and decide whether initially the all trials graph should have 5000 trials
        '      or some lesser number.
        '   2) The duration of the pop engine run.

        ' Tell watcher to update progress tab initial graph sizes
        graphAllTrials_InitialNumTrialsToDisplay = ProgressTab_FigureOutInitialNumTrialsToShow(p_Context, durationOfFirstTrialInMilliseconds)
        ' The last-trials graph size comes from the all-trials size. For example, 3000 becomes
        ' 300.
        last20Trials_NumTrialsInGraph = ProgressTab_FigureOutNumLastTrialsToShow(graphAllTrials_InitialNumTrialsToDisplay)
        l_TempDataAvailable = SendFirstTrialInfoToWatcherAndWaitForConfirmation(p_Context, graphAllTrials_InitialNumTrialsToDisplay, last20Trials_NumTrialsInGraph)
        If Not l_TempDataAvailable Then
            Throw New Galvator.DT.Core.PalException("Watcher did not perform initialization tasks after first trial.")
        End If
        p_Context.OptRunInfo.WatcherInitializedAfterFirstTrial = True
    End Sub
    Private Shared Function SendFirstTrialInfoToWatcherAndWaitForConfirmation(ByVal p_Context As EvolverContext, ByVal p_GraphAllTrialsInitialNumTrialsShown As Integer, ByVal p_NumLastTrialsToShow As Integer) As Boolean
        ' On Error Resume Next means a failed channel write or read just moves on. A failed read
        ' leaves the flag at its previous value, and the loop is still bounded by its counter.
        On Error Resume Next
        Dim l_SimCounter As Integer
        Dim l_WatcherInitializedAfterFirstTrial As Boolean

        ' Put progress tab initial x-axis range in watcher Excel worksheet
        OptSharedXLWatcherUtils.WatcherXLChannel_GraphAllTrialsInitialNumTrialsShown = p_GraphAllTrialsInitialNumTrialsShown
        ' The graph sizes are written before FirstTrialInfoAvailable is raised, so the watcher
        ' finds them in place when it reacts.
        OptSharedXLWatcherUtils.WatcherXLChannel_NumLastTrialsToShow = p_NumLastTrialsToShow

        ' Tell watcher to update screen
        OptSharedXLWatcherUtils.WatcherXLChannel_FirstTrialInfoAvailable = True
        p_Context.DebugLog.WriteText("SendFirstTrialInfoToWatcherAndWaitForConfirmation: told Watcher to initialize after first trial")

        ' Wait for watcher to tell us that watcher engine has initialized its information after the first trial
        ' Wait for the watcher to confirm ...
        Do
            ' Polls every 500 ms, up to 241 polls, about two minutes. It returns as soon as the
            ' watcher reports it has initialized.
            System.Threading.Thread.Sleep(500)
            l_SimCounter = l_SimCounter + 1
            p_Context.DebugLog.WriteText("Loop waiting for Watcher to confirm initialization after first trial, about to call EvReadTempData")
            l_WatcherInitializedAfterFirstTrial = OptSharedXLWatcherUtils.WatcherXLChannel_InitializedAfterFirstTrial
            p_Context.DebugLog.WriteText("Loop waiting for Watcher to confirm initialization after first trial, i=" & l_SimCounter & ", l_WatcherInitializedAfterFirstTrial=" & l_WatcherInitializedAfterFirstTrial)
        Loop Until l_WatcherInitializedAfterFirstTrial Or (l_SimCounter > 240)
        Return l_WatcherInitializedAfterFirstTrial
    End Function
    ''' <summary>
    ''' Estimates how many trials the all-trials graph first shows. A zero duration uses 5000, which
    ''' avoids dividing by zero. Otherwise the estimate is 360000 divided by the duration, so 200 ms
    ''' gives 1800. Stopping conditions can replace the estimate. Any exception returns 10000 and
    ''' skips both the minimum and the rounding.
    ''' </summary>
    Private Shared Function ProgressTab_FigureOutInitialNumTrialsToShow(ByVal p_Context As EvolverContext, ByVal durationOfFirstTrialInMilliseconds As Integer) As Integer
        Dim rVal As Integer
        Dim roundToNiceNumber As Boolean
        roundToNiceNumber = True

        Try

            If durationOfFirstTrialInMilliseconds = 0 Then
                rVal = 5000
            Else
                ' CInt rounds to the nearest integer, with halves going to the even number.
                rVal = CInt(360000 / durationOfFirstTrialInMilliseconds)
                If p_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    With p_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.EfficientFrontierRuntime
                        ' Determine stop time
                        If .EFTimeSpanStoppingConditionEnabled Then
                            ' An enabled time limit under 3,600,000 ms replaces the estimate with
                            ' the limit divided by the trial duration. Longer limits keep the
                            ' estimate.
                            If .EFTimeSpanInMilliseconds < 3600000 Then
                                rVal = CInt(.EFTimeSpanInMilliseconds / durationOfFirstTrialInMilliseconds)
                            End If
                        End If
                        ' Check stop count
                        If .EFTrialCountStoppingConditionEnabled Then
                            ' For the frontier, the trial budget is the per-value trial count
                            ' times the number of constraining values. For example, 50 per value
                            ' times 4 values gives 200. A smaller budget replaces the estimate
                            ' exactly and turns off rounding.
                            If (.EFTrialCountPerConstrainingValue * p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count()) < rVal Then
                                rVal = CInt(.EFTrialCountPerConstrainingValue) * p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count()
                                roundToNiceNumber = False
                            End If
                        End If
                    End With
                Else
                    With p_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Runtime
                        ' Determine stop time
                        If .TimeSpanStoppingCondition Then
                            If .TimeSpanInMilliseconds < 3600000 Then
                                rVal = CInt(.TimeSpanInMilliseconds / durationOfFirstTrialInMilliseconds)
                            End If
                        End If
                        ' Check stop count
                        If .TrialCountStoppingCondition Then
                            ' A trial-count limit below the estimate is used exactly and not
                            ' rounded. It can still be raised by the minimum of 100 below, so a
                            ' limit of 50 shows 100.
                            If .TrialCount < rVal Then
                                rVal = CInt(.TrialCount)
                                roundToNiceNumber = False
                            End If
                        End If
                    End With
                End If

            End If

            ' Hard-limit at 100
            If rVal < 100 Then
                rVal = 100
            End If

            ' For "nice" numbers, round up to next multiple of 10, 100, 1000, 10000, etc.
            If roundToNiceNumber Then
                ' Rounding uses DoubleUtil.RoundUpToGetSingleNonZeroDigit and is skipped when an
                ' exact trial budget was taken.
                rVal = CInt(DoubleUtil.RoundUpToGetSingleNonZeroDigit(rVal))
            End If

        Catch ex As Exception
            rVal = 10000
        End Try

        Return rVal
    End Function

    ''' <summary>
    ''' One tenth of the all-trials size, rounded by the same DoubleUtil helper and then held to at
    ''' least 50. For example, an input of 100 gives 10, which is raised to 50. Any exception
    ''' returns 10000.
    ''' </summary>
    Private Shared Function ProgressTab_FigureOutNumLastTrialsToShow(ByVal initialNumTrialsInAllTrialsGraph As Integer) As Integer
        Dim rVal As Integer

        Try

            ' Convert value into suitable rounded-up number
            rVal = CInt(initialNumTrialsInAllTrialsGraph / 10)

            ' For "nice" numbers, round up to next multiple of 10, 100, 1000, 10000, etc.
            rVal = CInt(DoubleUtil.RoundUpToGetSingleNonZeroDigit(rVal))
            If rVal < 50 Then
                rVal = 50
            End If

        Catch ex As Exception
            rVal = 10000
        End Try

        Return rVal
    End Function

    ''' <summary>
    ''' Rnd returns a value from 0 up to but not including 1. Scaling it and adding 1 before Int
    ''' means the result is at least 1.
    ''' </summary>
    Public Shared Function GetRandomPositiveInteger() As Integer
        ' Get random integer (aka "seed")
        Return CInt(Int((2147483647 * Rnd()) + 1))
    End Function

    ''' <summary>
    ''' Sets OptRunInfo.RuntimeEngine from the workbook model's settings. Automatic mode picks the
    ''' genetic algorithm for constraint-solver runs. Otherwise it picks the alternative engine when
    ''' its compatibility check passes, and the genetic algorithm when it does not. The add-in
    ''' edition forces the genetic algorithm except on the first pass. An explicitly chosen engine
    ''' is used as set, except in the cases below that throw.
    ''' </summary>
    Public Shared Sub DetermineOptimizationEngineToUse(ByVal p_Context As EvolverContext,
                                                       ByVal p_FirstPassInEvolverPro As Boolean)
        Dim optQuestCanBeUsed As Boolean

        ' The compatibility check is computed once before branching, because both the automatic
        ' and the explicit paths use it.
        optQuestCanBeUsed = p_Context.OptRunInfo.ModelInWorkbook.AdjustableCellGroups.OptimizationSettingsAreCompatibleWithOptQuest()
        If p_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.Automatic Then
            ' Determine default engine to use
            If p_Context.OptRunInfo.ConstraintSolverMode Then
                p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm
            Else
                If optQuestCanBeUsed Then
                    p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest
                Else
                    p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm
                End If
            End If
            If (p_Context.License.Edition = DT.Core.ProductEdition.Addin) AndAlso
                        Not p_FirstPassInEvolverPro Then
                ' Always use one method for the Evolver Addin product.
                p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm
            End If
        Else
            ' Use the specified engine.
            ' NOTE: We use the model in workbook as that is the one we should use
            '      for this determination. (At this point in time, the working model
            '      is just a copy of the Model in Workbook.) We shouldn't change
            '      the working model unless and untill we write it back out to the
            '      model in workbook.
            If p_Context.OptRunInfo.ConstraintSolverMode Then
                ' In constraint-solver mode, explicitly choosing the alternative engine is a
                ' user-visible error. Any other explicit choice is replaced by the genetic
                ' algorithm.
                If p_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.OptQuest Then
                    Throw New Galvator.DT.Core.PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S3407_ErrorMessage_OptQuestAndConstraintSolver"))
                End If
                p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm
            Else
                If (p_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.OptQuest) AndAlso
                    Not optQuestCanBeUsed Then
                    ' Explicitly choosing the alternative engine when the compatibility check
                    ' fails throws. The message lists the situations that block it.
                    Throw New Galvator.DT.Core.PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Evolver, "EvolverApplication_S3417_TheOptQuestOptimizationAlgorithmIsNotAvailableInTheFollowingSituations") & " " &
                                                                       OptUtilsGeneral.ListingOfSituationsInWhichOptQuestCannotBeUsed(p_Context))
                End If
                p_Context.OptRunInfo.RuntimeEngine = p_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Engine.OptimizationEngine
            End If
        End If


        ' The discrete-cell warning depends only on the resulting engine, so it applies whether
        ' the engine was chosen automatically or explicitly.
        If p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm Then
            If (p_Context.OptRunInfo.ModelInWorkbook _
                   .AdjustableCellGroups _
                   .ThereAreDiscreteAdjustableCells()) Then
                ' Warn that certain features are not available with Genetic Algorithm.
                WarnAboutDiscreteAdjustableCellsAndGeneticAlgorithmIfWarningNotTurnedOff(p_Context)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Recomputes each parent constraint's per-trial flag. Every parent is first reset to True,
    ''' then AND-ed with each of its atomic parts, so a parent is met only when all its parts are
    ''' met. The reset discards the previous trial's answer. A parent with no atomic parts stays
    ''' True. Constraint-solver mode reads the result determined outside the engine; other runs read
    ''' the result the engine saw.
    ''' </summary>
    Public Shared Sub StoreBooleanInfoInParentConstraintObjects(ByVal p_Context As EvolverContext)
        ' We need to create the Monte Carlo plots for the individual constraints,
        ' (I think). In the constraint solver mode, though, we'd like the single
        ' constraint to capture the overall 'is this trial valid' answer.
        Dim theOptAtomicConstraint As OptAtomicConstraint
        Dim theParentConstraint As OptConstraintInMemory
        Dim iAtomicConstraint As Integer

        For Each theParentConstraint In p_Context.OptRunInfo _
                                        .CurrentOptModel.Constraints
            CType(theParentConstraint, OptConstraintInMemory).IsMetOnCurrentTrial = True
        Next theParentConstraint

        For iAtomicConstraint = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count() - 1
            theOptAtomicConstraint = p_Context.OptRunInfo.AtomicConstraintObjects(iAtomicConstraint)
            With theOptAtomicConstraint.ParentConstraint
                If p_Context.OptRunInfo.ConstraintSolverMode Then
                    .IsMetOnCurrentTrial = .IsMetOnCurrentTrial And theOptAtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine
                Else
                    .IsMetOnCurrentTrial = .IsMetOnCurrentTrial And theOptAtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine
                End If
            End With
        Next iAtomicConstraint
    End Sub

    ''' <summary>
    ''' Shows the discrete-cell warning unless the hidden sheet records that it was turned off. Only
    ''' an OK result saves the checkbox state, so cancelling brings the warning back on the next
    ''' run. On Error GoTo Cleanup sends any error to the cleanup code, and errors are not passed to
    ''' the caller.
    ''' </summary>
    Public Shared Sub WarnAboutDiscreteAdjustableCellsAndGeneticAlgorithmIfWarningNotTurnedOff(ByVal p_Context As EvolverContext)
        Dim theForm As OptimizationWarningDialog = Nothing
        Dim theDialogController As XLUtil.AddinModalDialogController
        Dim turnOffWarning As Boolean
        On Error GoTo Cleanup
        If Not (p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).GeneticAlgorithmDiscreteVariableWarningShown) Then
            theForm = New OptimizationWarningDialog(p_Context, OptimizationWarningDialog.WhichWarning.AdjustableCells)
            theDialogController = New XLUtil.AddinModalDialogController(p_Context, theForm)
            p_Context.DisplayModalDialog(theDialogController, Nothing, Nothing)
            If theForm.DialogResult = System.Windows.Forms.DialogResult.OK Then
                turnOffWarning = False
                theForm.GetDialogState(turnOffWarning)
                p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).GeneticAlgorithmDiscreteVariableWarningShown = turnOffWarning
            End If
        End If
' Reached both after normal completion and after an error. The form is closed and disposed only if
' it was created.
Cleanup:
        If theForm IsNot Nothing Then
            theForm.Close()
            theForm.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Takes up a change to the show-recalculations option made in the watcher. A value of 0 or
    ''' less means no choice and is ignored, and so is a value equal to the current option. When the
    ''' option leaves ShowRecalcOn, screen updating is switched off before the new option is stored.
    ''' Switching to any other option does not touch ScreenUpdating here.
    ''' </summary>
    Public Shared Sub GetShowExcelRecalculationsOptionFromWatcher(ByVal p_Context As EvolverContext)
        Dim wSREValue As Integer               ' the value (any of the valid user options)

        wSREValue = OptSharedXLWatcherUtils.WatcherXLChannel_ShowExcelRecalculations() ' get the value from the field shared with Watcher
        If (wSREValue > 0) AndAlso (wSREValue <> p_Context.OptRunInfo.ShowExcelRecalculations) Then
            If p_Context.OptRunInfo.ShowExcelRecalculations = OptimizerShowRecalculations.ShowRecalcOn Then
                p_Context.ExcelApplication.ScreenUpdating = False
            End If
            p_Context.OptRunInfo.ShowExcelRecalculations = CType(wSREValue, OptimizerShowRecalculations)
        End If
    End Sub
End Class
