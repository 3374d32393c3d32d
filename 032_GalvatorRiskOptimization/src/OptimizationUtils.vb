' Shared helpers that run an optimization inside Excel, working on the run state held in
' RiskContext.OptRunInfo. They find the workbook that holds a usable model, choose the runtime
' engine, and score each trial in constraint-solver mode as the count of soft constraints met plus
' a fraction below one for how close the failing ones came. They also coordinate with a watcher
' only through shared flags in OptSharedXLWatcherUtils, polling those flags with Thread.Sleep
' loops that have timeouts. Excel screen updating and status-bar text are refreshed at a throttled
' rate, with s_LastStatusBarUpdateTime as the one piece of shared mutable state in this class.
Imports System.Threading
Imports DevExpress.XtraEditors
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Progress

Public Class OptimizationUtils

    ''' <summary>
    ''' Checks each known workbook in order and returns the name of the first one that holds a
    ''' usable model. Returns Nothing when no workbook qualifies, and also when any lookup throws,
    ''' so callers cannot tell an error from an empty result.
    ''' </summary>
    Public Shared Function FindWorkbookContainingOptimizationModel(ByVal p_Context As RiskContext) As String
        Try
            Dim l_Wb As Workbook
            For Each arw As RiskWorkbook In p_Context.KnownWorkbooks
                l_Wb = arw.Workbook
                ' The workbook name is returned rather than the Workbook object, so callers must
                ' look the workbook up again by name.
                If WorkbookContainsOptimizationModel(p_Context, l_Wb) Then
                    Return l_Wb.Name
                End If
            Next
            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' A workbook counts as holding a model only when both tests pass: its hidden model sheet
    ''' exists and its goal names a cell to optimize. The workbook must already be in
    ''' KnownWorkbooks, because Item(wb) is indexed directly with no existence check.
    ''' </summary>
    Public Shared Function WorkbookContainsOptimizationModel(ByVal p_Context As RiskContext, ByVal wb As Workbook) As Boolean
        If Not p_Context.KnownWorkbooks.Item(wb).OptimizerModel.HiddenSheetExists Then Return False
        ' The cast assumes the OptimizerModel object is an OptModel. Any other type throws here;
        ' FindWorkbookContainingOptimizationModel turns that into Nothing.
        If DirectCast(p_Context.KnownWorkbooks.Item(wb).OptimizerModel, OptModel).Goal.CellToOptimize Is Nothing Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Passes the check to each atomic constraint in list order.
    ''' ConstraintSolver_ObjectiveFunctionValue later divides by each failing soft constraint's
    ''' ConstraintSolver_DeviationOnFirstFailedTrial, so that value must be non-zero by the time the
    ''' score is computed.
    ''' </summary>
    Public Shared Sub ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored(ByVal p_Context As RiskContext)
        Dim l_IX As Integer
        For l_IX = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            p_Context.OptRunInfo.AtomicConstraintObjects(l_IX).ConstraintSolver_CheckIfDeviationOnFirstFailedTrialNeedsToBeStored()
        Next
    End Sub

    ''' <summary>
    ''' Scores a trial as the number of soft atomic constraints met, plus a fractional part in [0,
    ''' 0.9999999999] only while AtomicConstraintHardCount exceeds that number. Because the fraction
    ''' never reaches 1, meeting one more constraint always outranks any reduction in deviation.
    ''' Example: hard count 5 and 3 met gives 2 failed. If the summed relative deviation is 1.0, the
    ''' fraction is 1 - 1/(2*2) = 0.75 and the score is 3.75. If the sum is 4.0, the fraction is
    ''' 2/(2*4) = 0.25 and the score is 3.25.
    ''' </summary>
    Public Shared Function ConstraintSolver_ObjectiveFunctionValue(ByVal p_Context As RiskContext) As Double
        Dim l_ReturnValue As Double
        Try
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("++++++++++++++++++ Entering ConstraintSolver_ObjectiveFunctionValue +++++++++++++++++++++++++++++++++++++" & p_Context.OptRunInfo.CurrentOptModel.Results.NumTrials, False)
            ' IndentAdd runs unconditionally and is matched by IndentSubtract in Finally, so log
            ' nesting stays balanced even when the calculation throws.
            p_Context.DebugLog.IndentAdd()
            Dim l_Deviation As Double
            Dim l_TotalDeviation As Double
            Dim l_2ndComponentOfObjectiveFunction As Double
            Dim l_IX As Integer
            Dim l_NumberOfSoftConstraintsMet As Integer
            ' The first pass only counts soft constraints met, using the flag set outside the
            ' engine; hard constraints are not counted here.
            For l_IX = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                Dim l_AtomicConstraint As OptAtomicConstraint
                l_AtomicConstraint = p_Context.OptRunInfo.AtomicConstraintObjects(l_IX)
                If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                    If l_AtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine Then
                        l_NumberOfSoftConstraintsMet += 1
                    End If
                End If
            Next
            ' Difference between the hard count and the number of soft constraints met. It is
            ' positive whenever the fractional branch below runs, so the divisions by it cannot
            ' hit zero.
            Dim l_NumConstraintsFailed As Integer = p_Context.OptRunInfo.AtomicConstraintHardCount - l_NumberOfSoftConstraintsMet
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("l_NumConstraintsFailed=" & l_NumConstraintsFailed, False)
            l_ReturnValue = l_NumberOfSoftConstraintsMet
            If p_Context.OptRunInfo.AtomicConstraintHardCount > l_NumberOfSoftConstraintsMet Then
                For l_IX = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
                    Dim l_AtomicConstraint As OptAtomicConstraint
                    l_AtomicConstraint = p_Context.OptRunInfo.AtomicConstraintObjects(l_IX)
                    If l_AtomicConstraint.ParentConstraint.ConstraintType = OptimizerConstraintType.Soft Then
                        l_Deviation = 0
                        If Not l_AtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine Then
                            ' Each failing soft constraint adds its current deviation relative to
                            ' its deviation on the first failed trial, so a value of 1 means no
                            ' better than when it first failed. A stored first-failed deviation of
                            ' 0 makes SafeDivide throw DivideByZeroException, which the Catch
                            ' below logs and rethrows.
                            l_Deviation = SafeDivide(l_AtomicConstraint.ConstraintSolver_DeviationOnCurrentTrial, l_AtomicConstraint.ConstraintSolver_DeviationOnFirstFailedTrial)
                            l_TotalDeviation += l_Deviation
                        End If
                    End If
                Next
                If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("l_TotalDeviation: " & l_TotalDeviation, False)
                ' The two formulas meet at 0.5 when the total deviation equals the failed count,
                ' so the fraction falls steadily as total deviation grows: from 1 at zero
                ' deviation toward 0 for very large deviation.
                If l_TotalDeviation <= l_NumConstraintsFailed Then
                    l_2ndComponentOfObjectiveFunction = SafeDivide(l_TotalDeviation, SafeMultiply(2, l_NumConstraintsFailed))
                    l_2ndComponentOfObjectiveFunction = 1 - l_2ndComponentOfObjectiveFunction
                Else
                    l_2ndComponentOfObjectiveFunction = SafeDivide(l_NumConstraintsFailed, SafeMultiply(2, l_TotalDeviation))
                End If
                If l_2ndComponentOfObjectiveFunction < 0 Then l_2ndComponentOfObjectiveFunction = 0
                ' Caps the fraction just below 1 so it can never roll the integer part up to the
                ' next count of constraints met.
                If l_2ndComponentOfObjectiveFunction >= 1 Then l_2ndComponentOfObjectiveFunction = 0.9999999999
                l_ReturnValue = l_ReturnValue + l_2ndComponentOfObjectiveFunction
            End If
        Catch ex As Exception
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("Error inside ConstraintSolver_ObjectiveFunctionValue: " & ex.Message, False)
            Throw ex
        Finally
            p_Context.DebugLog.IndentSubtract()
            If p_Context.DebugLog.Enabled Then p_Context.DebugLog.WriteText("+++++++++++++++++++++++++++++++++++++++++++++ Exiting ConstraintSolver_ObjectiveFunctionValue: " & l_ReturnValue, False)
        End Try
        Return l_ReturnValue
    End Function

    ''' <summary>
    ''' Divides two Doubles but throws on a zero divisor instead of returning an infinity or NaN. If
    ''' the division raises an exception, the result becomes the VB6 positive infinity when both
    ''' operands have the same sign and the negative one otherwise. The result is then clamped into
    ''' the VB6 infinity range.
    ''' </summary>
    Private Shared Function SafeDivide(ByVal x As Double, ByVal Y As Double) As Double
        If Y = 0 Then Throw New DivideByZeroException
        Dim l_Result As Double
        Try
            l_Result = ((x / Y))
        Catch ex As Exception
            If ((x >= 0) = (Y >= 0)) Then
                l_Result = DoubleUtil.VB6PositiveInfinity
            Else
                l_Result = DoubleUtil.VB6NegativeInfinity
            End If
        End Try
        If (l_Result > DoubleUtil.VB6PositiveInfinity) Then l_Result = DoubleUtil.VB6PositiveInfinity
        If (l_Result < DoubleUtil.VB6NegativeInfinity) Then l_Result = DoubleUtil.VB6NegativeInfinity
        Return l_Result
    End Function

    ''' <summary>
    ''' Same sign-based fallback and clamping as SafeDivide, without the zero test. Example: 2 * 3
    ''' returns 6 unchanged, while a product beyond the VB6 positive infinity is clamped to it.
    ''' </summary>
    Private Shared Function SafeMultiply(ByVal x As Double, ByVal Y As Double) As Double
        Dim l_Result As Double
        Try
            l_Result = ((x * Y))
        Catch ex As Exception
            If ((x >= 0) = (Y >= 0)) Then
                l_Result = DoubleUtil.VB6PositiveInfinity
            Else
                l_Result = DoubleUtil.VB6NegativeInfinity
            End If
        End Try
        If (l_Result > DoubleUtil.VB6PositiveInfinity) Then l_Result = DoubleUtil.VB6PositiveInfinity
        If (l_Result < DoubleUtil.VB6NegativeInfinity) Then l_Result = DoubleUtil.VB6NegativeInfinity
        Return l_Result
    End Function

    ''' <summary>
    ''' Builds a display label from at most the first three enabled ranges, separated by commas,
    ''' followed by the description in braces when one is set. Example: enabled ranges A1, B2, C3
    ''' and D4 with description "Mix" give "A1,B2,C3... {Mix}". Disabled ranges are skipped and do
    ''' not count toward the three. With no enabled range and no description the result is empty.
    ''' </summary>
    Public Shared Function ConstructAdjustableGroupName(ByVal p_Context As RiskContext, _
                ByVal p_AdjustableGroup As OptAdjustableCellGroup) As String
        Dim l_IX As Integer
        Dim l_ReturnName As String
        l_ReturnName = ""
        Dim l_AdjustableCount As Integer
        With p_AdjustableGroup
            For l_IX = 0 To .AdjustableCellRanges.Count - 1
                If .AdjustableCellRanges(l_IX).Enabled Then
                    l_AdjustableCount += 1
                    If l_AdjustableCount <> 1 Then l_ReturnName = l_ReturnName & ","
                    l_ReturnName = l_ReturnName & XLRange.ToDialogDisplayString_SupportExcelNames(.AdjustableCellRanges(l_IX).AdjustableCells)
                    ' The ellipsis is appended as soon as the third enabled range is added,
                    ' whether or not further enabled ranges follow.
                    If l_AdjustableCount = 3 Then
                        l_ReturnName = l_ReturnName & "..."
                        Exit For
                    End If
                End If
            Next
            If .Description <> "" Then
                l_ReturnName = l_ReturnName & " {" & p_AdjustableGroup.Description & "}"
            End If
        End With
        Return l_ReturnName
    End Function

    ''' <summary>
    ''' Registers genetic operators 1 through 11 by their English names on one adjustable group of
    ''' the population. Operators 1 to 4 are always added; 5 to 11 are added only when the group's
    ''' solving method is the path method. Any negative index lookup or non-zero add result is
    ''' passed to EvLib.ThrowEvLibException.
    ''' </summary>
    Public Shared Sub SelectAllGeneticOperators(ByVal p_Context As RiskContext, _
    ByVal popHandle As Integer, _
    ByVal p_AdjustableGroup As Galvator.Risk.Main.OptAdjustableCellGroup, _
    ByVal p_AdjustableGroupNum As Integer)

        Dim l_opIndex As Short
        Dim l_opResult As Short

        For l_OperCount As Integer = 1 To 11
            ' Uses Or, not OrElse, so both conditions are always evaluated. Both are side-effect
            ' free, so the result is the same.
            If l_OperCount <= 4 Or p_AdjustableGroup.SolvingMethod = OptimizerSolvingMethod.OptimizerSolvingMethod_GA_Path Then
                p_Context.DebugLog.WriteText("opIndex = EvOperGetIndexFromName(" & OptUtilsGeneral.OperatorToEnglishString(CType(l_OperCount, OptimizerOperator)) & ")", False)
                l_opIndex = EvLib.EvOperGetIndexFromName(p_Context, OptUtilsGeneral.OperatorToEnglishString(CType(l_OperCount, OptimizerOperator)))
                If (l_opIndex < 0) Then
                    Call EvLib.ThrowEvLibException(p_Context, "SelectAllGeneticOperators", "EvOperGetIndexFromName", l_opIndex)
                End If
                If (l_opIndex >= 0) Then
                    p_Context.DebugLog.WriteText("EvChrOperAdd(" & popHandle & ", " & p_AdjustableGroupNum & ", " & l_opIndex & ")", False)
                    ' The group number arrives 1-based and is converted to 0-based here. The log
                    ' line above prints the 1-based value.
                    l_opResult = EvLib.EvChrOperAdd(p_Context, popHandle, p_AdjustableGroupNum - 1, l_opIndex)
                    If (l_opResult <> 0) Then
                        Call EvLib.ThrowEvLibException(p_Context, "SelectAllGeneticOperators", "EvChrOperAdd", l_opResult)
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Forces a single repaint when screen updating is suppressed. It turns updating on, pumps
    ''' messages so Excel redraws, and turns it off again. When updating is already on, nothing
    ''' happens.
    ''' </summary>
    Public Shared Sub QuickScreenUpdate(ByVal p_Context As RiskContext)
        If Not p_Context.ExcelApplication.ScreenUpdating Then
            p_Context.ExcelApplication.ScreenUpdating = True
            System.Windows.Forms.Application.DoEvents()
            p_Context.ExcelApplication.ScreenUpdating = False
            System.Windows.Forms.Application.DoEvents()
        End If
    End Sub

    ''' <summary>
    ''' Skipped entirely when Excel is minimized for the run. When the watcher has raised its
    ''' update-screen flag, this repaints once and then clears the flag, so each request is served
    ''' once. Any failure is swallowed, so a screen refresh can never interrupt the optimization.
    ''' </summary>
    Public Shared Sub UpdateScreenIfWatcherSaysSo(ByVal p_Context As RiskContext)
        If p_Context.SimulationSettings.MinimizeExcel Then Exit Sub
        Try
            If OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen Then
                QuickScreenUpdate(p_Context)
                OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen = False
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Blocks while the population's run status is Paused, polling every 100 ms. It returns False
    ''' if the run ended Stopped or Aborted, and True for any other status. The body runs at least
    ''' once, so a call on a run that is not paused still sleeps 100 ms and then returns.
    ''' </summary>
    Public Shared Function WaitForWatcherToUnpause(ByVal p_Context As RiskContext, _
    ByVal p_PopHandle As Integer) As Boolean

        Dim l_runStatus As Galvator.DT.Core.EvLib.EvRunStatus
        Dim l_PassCount As Integer = 0
        Do
            Thread.Sleep(100)
            ' A watcher-requested refresh resets the pass counter, so the forced refresh below is
            ' postponed while the watcher is driving repaints itself.
            If OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen Then l_PassCount = 0
            UpdateScreenIfWatcherSaysSo(p_Context)
            l_runStatus = EvLib.EvPopGetRunStatus(p_Context, p_PopHandle)
            ' The counter goes 0 to 5 on the first five passes and triggers a forced repaint on
            ' the sixth, so without watcher requests the screen refreshes about every 600 ms while
            ' paused.
            If l_PassCount >= 5 Then
                l_PassCount = 0
                QuickScreenUpdate(p_Context)
            Else
                l_PassCount = l_PassCount + 1
            End If
        Loop While l_runStatus = EvLib.EvRunStatus.Paused
        Return l_runStatus <> EvLib.EvRunStatus.Stopped And l_runStatus <> EvLib.EvRunStatus.EvRunStatus_Aborted
    End Function

    ''' <summary>
    ''' Runs the named Excel macro and restores the DisplayAlerts setting afterward, whether the
    ''' macro returns or throws, because a macro may change that setting.
    ''' </summary>
    Public Shared Sub RunUserMacro(ByVal p_Context As RiskContext, ByRef macroName As String)

        Dim l_notifyFlag As Boolean = p_Context.ExcelApplication.DisplayAlerts
        Try
            p_Context.ExcelApplication.Run(macroName)
        Finally
            ' restore notification
            p_Context.ExcelApplication.DisplayAlerts = l_notifyFlag
        End Try

    End Sub

    ''' <summary>
    ''' Tick count of the last status-bar refresh, shared by every caller. It starts at 0, so the
    ''' first timed call passes the one-second test whenever TickCount is above 1000.
    ''' </summary>
    Private Shared s_LastStatusBarUpdateTime As Integer
    ''' <summary>
    ''' Refreshes at most once per second when CheckTime is True. Example: the last update at tick
    ''' 5000 and a call at tick 5800 does nothing, while a call at 6001 proceeds. Passing CheckTime
    ''' as False always refreshes.
    ''' </summary>
    Public Shared Sub UpdateStatusBar(ByVal p_Context As RiskContext, ByVal CheckTime As Boolean, ByVal SimulationInProgress As Boolean, ByVal forceUpdateAllTabs As Boolean, Optional ByVal numIterations As Integer = 0)
        Dim l_TickCount As Integer = Environment.TickCount
        Dim l_OneSecondHasPassed As Boolean
        If CheckTime Then
            l_OneSecondHasPassed = (l_TickCount - s_LastStatusBarUpdateTime) > 1000
        Else
            l_OneSecondHasPassed = True
        End If
        If l_OneSecondHasPassed Then
            s_LastStatusBarUpdateTime = l_TickCount
            UpdateScreenIfWatcherSaysSo(p_Context)

            ' The status bar is written only after at least one trial exists and only when the
            ' progress window is suppressed for automated runs. Errors while setting it are
            ' ignored.
            If p_Context.OptRunInfo.CurrentOptModel.Results.NumTrials > 0 Then
                ' Update status bar
                Try
                    If p_Context.OptRunInfo.SuppressProgressWindowDuringAutomatedOptimizations Then _
                    XLApplication.SetStatusBar(p_Context.ExcelApplication, GetStatusString(p_Context, numIterations))
                Catch ex As Exception
                End Try
            End If
        End If

    End Sub

    ''' <summary>
    ''' Efficient-frontier analysis is checked first and takes precedence over constraint-solver
    ''' mode; every other case uses the regular format.
    ''' </summary>
    Private Shared Function GetStatusString(ByVal p_Context As RiskContext, Optional ByVal numIterations As Integer = 0) As String
        If p_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Return GetStatusString_EfficientFrontier(p_Context, numIterations)
        ElseIf p_Context.OptRunInfo.ConstraintSolverMode Then
            Return GetStatusString_ConstraintSolverMode(p_Context, numIterations)
        Else
            Return GetStatusString_RegularMode(p_Context, numIterations)
        End If
    End Function

    ''' <summary>
    ''' Joins, in order and separated by single spaces: best value (or the not-available text when
    ''' the best is NaN), original value, trial counts and elapsed time. An iteration count is
    ''' appended only when it is positive.
    ''' </summary>
    Private Shared Function GetStatusString_RegularMode(ByVal p_Context As RiskContext, Optional ByVal numIterations As Integer = 0) As String
        Dim l_ReturnString As String = ""
        Dim l_TrialStateString As String = ""
        Dim l_BestOrStopTryAgainString As String = ""
        Dim l_ElapsedString As String = ""
        Dim l_OriginalString As String = ""

        With p_Context.OptRunInfo
            l_ElapsedString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2454_ProgressMessageComponent_Time", OptUtilsGeneral.StandardTimeSpanText(.ElapsedTicks))
            ' When every trial was valid, a shorter message with one count is used; otherwise both
            ' the total count and the valid count are shown.
            If .CurrentOptModel.Results.NumValidTrials = .CurrentOptModel.Results.NumTrials Then
                l_TrialStateString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2461_ProgressMessageComponent_Trials_OnlyValid", .CurrentOptModel.Results.NumValidTrials)
            Else
                l_TrialStateString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2462_ProgressMessageComponent_Trials_Valid_And_Invalid", .CurrentOptModel.Results.NumTrials, .CurrentOptModel.Results.NumValidTrials)
            End If
            If Double.IsNaN(.CurrentOptModel.Results.BestValueWithPenalties) Then
                l_BestOrStopTryAgainString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2463_ProgressMessageComponent_Best_NA", p_Context.OptRunInfo.TargetCellNumberFormatter.FormatValue(.CurrentOptModel.Results.BestValueWithPenalties, True, False))
            Else
                l_BestOrStopTryAgainString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2464_ProgressMessageComponent_BestValue", p_Context.OptRunInfo.TargetCellNumberFormatter.FormatValue(.CurrentOptModel.Results.BestValueWithPenalties, True, False), .CurrentOptModel.Results.BestTrialNumber)
            End If
            l_OriginalString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2465_ProgressMessageComponent_Original", p_Context.OptRunInfo.TargetCellNumberFormatter.FormatValue(.CurrentOptModel.Results.OriginalValueWithPenalties, True, False))
            l_ReturnString = l_BestOrStopTryAgainString & " " & l_OriginalString & " " & l_TrialStateString & " " & l_ElapsedString
            If numIterations > 0 Then l_ReturnString = l_ReturnString & " " & p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2460_ProgressMessageComponent_Iterations", numIterations)
        End With
        Return l_ReturnString
    End Function

    ''' <summary>
    ''' Same layout idea as the regular mode, but values are shown as numbers of constraints met,
    ''' and the parts are separated by four spaces with the total-constraint count first. The
    ''' simulations part always uses the only-valid message with the valid-trial count.
    ''' </summary>
    Public Shared Function GetStatusString_ConstraintSolverMode(ByVal p_Context As RiskContext, Optional ByVal numIterations As Integer = 0) As String
        Dim l_ReturnString As String = ""
        Dim l_TotalConstraintsString As String = ""
        Dim l_BestValue As String = ""
        Dim l_OriginalValue As String = ""
        Dim l_TimeString As String = ""
        Dim l_SimulationsString As String = ""

        With p_Context.OptRunInfo
            l_TotalConstraintsString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S4510_ProgressMessage_TotalConstraints", .AtomicConstraintHardCount)
            l_TimeString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2454_ProgressMessageComponent_Time", OptUtilsGeneral.StandardTimeSpanText(.ElapsedTicks))
            l_SimulationsString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2455_ProgressMessageComponent_Simulations_OnlyValid", .CurrentOptModel.Results.NumValidTrials)
            If Double.IsNaN(.CurrentOptModel.Results.BestValueWithPenalties) Then
                l_BestValue = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2463_ProgressMessageComponent_Best_NA", _
                    ConstraintSolver_ObjFuncValToDisplayString(p_Context, .CurrentOptModel.Results.BestValueWithPenalties, True))
            Else
                l_BestValue = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2464_ProgressMessageComponent_BestValue", _
                     ConstraintSolver_ObjFuncValToDisplayString(p_Context, .CurrentOptModel.Results.BestValueWithPenalties, True), .CurrentOptModel.Results.BestTrialNumber)
            End If
            l_OriginalValue = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2465_ProgressMessageComponent_Original", _
                     ConstraintSolver_ObjFuncValToDisplayString(p_Context, .CurrentOptModel.Results.OriginalValueWithPenalties, True))
            l_ReturnString = l_TotalConstraintsString & "    " & l_BestValue & "    " & l_OriginalValue & "    " & l_SimulationsString & "    " & l_TimeString
            If numIterations > 0 Then l_ReturnString = l_ReturnString & " " & p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2460_ProgressMessageComponent_Iterations", numIterations)
        End With
        Return l_ReturnString
    End Function

    ''' <summary>
    ''' Turns an objective-function value into text. NaN, the VB6 NaN, the value -1.001E+300 and
    ''' anything at or beyond the VB6 infinities all become the common NA string. Other values are
    ''' truncated with Fix, which drops the fractional deviation part: 3.75 becomes 3 constraints
    ''' met. With asAPhrase False the truncated number itself is returned.
    ''' </summary>
    Private Shared Function ConstraintSolver_ObjFuncValToDisplayString(ByVal p_Context As RiskContext, ByVal val As Double, _
                ByVal asAPhrase As Boolean) As String
        Dim returnString As String = ""
        If Double.IsNaN(val) OrElse val = DoubleUtil.VB6NaN OrElse val = -1.001E+300 _
        OrElse val >= DoubleUtil.VB6PositiveInfinity OrElse val <= DoubleUtil.VB6NegativeInfinity Then
            returnString = p_Context.CommonString(CommonString.NA)
        Else
            val = Fix(val)
            ' A value of 1 uses the singular message. 0 and all other values use the
            ' multiple-constraints message with the count filled in.
            Select Case val
                Case 0
                    ' IIf evaluates both branches, so the resource string is looked up even when
                    ' asAPhrase is False.
                    returnString = IIf(asAPhrase, p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S4509_ProgressMessage_MultipleConstraintsMet", val), val)
                Case 1
                    returnString = IIf(asAPhrase, p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S4508_ProgressMessage_OneConstraintMet"), val)
                Case Else
                    returnString = IIf(asAPhrase, p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S4509_ProgressMessage_MultipleConstraintsMet", val), val)
            End Select
        End If
        Return returnString
    End Function

    ''' <summary>
    ''' Returns an empty string unless an efficient-frontier optimization is underway. Otherwise it
    ''' gives the trial count, with a fixed English "Trials =" label, plus elapsed time and an
    ''' optional iteration count.
    ''' </summary>
    Public Shared Function GetStatusString_EfficientFrontier(ByVal p_Context As RiskContext, Optional ByVal numIterations As Integer = 0) As String
        Dim l_RetVal As String = ""
        Dim l_ElapsedString As String = ""
        With p_Context
            If .OptRunInfo.CurrentOptModel.EFRunInfo.EFNumOptimizationUnderWay > 0 Then
                Dim l_TrialString As String = "Trials =" & .OptRunInfo.CurrentOptModel.Results.NumTrials
                l_ElapsedString = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2454_ProgressMessageComponent_Time", OptUtilsGeneral.StandardTimeSpanText(.OptRunInfo.ElapsedTicks))
                l_RetVal = l_TrialString & " " & l_ElapsedString
                If numIterations > 0 Then l_RetVal = l_RetVal & " " & p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S2460_ProgressMessageComponent_Iterations", numIterations)
            End If
        End With
        Return l_RetVal
    End Function

    ''' <summary>
    ''' Reports whether the population's run status is Stopped, and records the stop reason as a
    ''' button press when it is. Calling it therefore has a side effect on the results.
    ''' </summary>
    Public Shared Function CheckIfOptimizationMarkedToStop(ByVal p_Context As RiskContext) As Boolean
        If EvLib.EvPopGetRunStatus(p_Context, p_Context.OptRunInfo.PopHandle) = EvLib.EvRunStatus.Stopped Then
            p_Context.OptRunInfo.CurrentOptModel.Results.StopReason = OptimizerStopReason.ButtonPressed
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Polls the watcher's timer-stopped flag every 500 ms. Because i is incremented before the
    ''' test against 120, the loop makes at most 121 polls, about one minute. It returns the last
    ''' value read; that is False on timeout, or if an exception occurs before the first read.
    ''' </summary>
    Public Shared Function WaitForWatcherToStopTimer(ByVal p_Context As RiskContext) As Boolean
        Dim l_WatcherStoppedTimer As Boolean
        Dim i As Integer
        Try
            Do

                Thread.Sleep(500)
                i += 1
                p_Context.DebugLog.WriteText("Loop waiting for Watcher to confirm timer stopped, about to call WatcherStoppedTimer", False)
                l_WatcherStoppedTimer = OptSharedXLWatcherUtils.WatcherXLChannel_WatcherStoppedTimer
                p_Context.DebugLog.WriteText("Loop waiting for Watcher to confirm timer stopped, i=" & i & ", l_Answer=" & l_WatcherStoppedTimer, False)

            Loop While (Not l_WatcherStoppedTimer) And i <= 120
        Catch ex As Exception
        End Try

        Return l_WatcherStoppedTimer
    End Function

    ''' <summary>
    ''' Must run after the first trial, since its sizes come from that trial's duration. The
    ''' all-trials graph size is computed first and the last-trials count is derived from it. The
    ''' watcher is then told and awaited. The run is marked initialized only when the watcher
    ''' confirms; otherwise PalException aborts the caller.
    ''' </summary>
    Public Shared Sub InitializeAfterFirstTrial(ByVal p_Context As RiskContext, ByVal durationOfFirstTrialInMilliseconds As Integer)
        Dim l_GraphAllTrialsInitialNumTrialsShown As Integer = ProgressTab_FigureOutInitialNumTrialsToShow(p_Context, durationOfFirstTrialInMilliseconds)
        Dim l_NumLastTrialsToShow As Integer = ProgressTab_FigureOutNumLastTrialsToShow(l_GraphAllTrialsInitialNumTrialsShown)
        If Not SendFirstTrialInfoToWatcherAndWaitForConfirmation(p_Context, l_GraphAllTrialsInitialNumTrialsShown, l_NumLastTrialsToShow) Then
            Throw New PalException("Watcher did not perform initialization tasks after first trial.")
        End If
        p_Context.OptRunInfo.WatcherInitializedAfterFirstTrial = True
    End Sub

    ''' <summary>
    ''' On Error Resume Next means any failure in a step is skipped and execution continues. The two
    ''' counts are written before FirstTrialInfoAvailable is raised, so the watcher sees them set
    ''' when it reacts to the flag. The wait allows at most 241 polls of 500 ms, about two minutes.
    ''' </summary>
    Private Shared Function SendFirstTrialInfoToWatcherAndWaitForConfirmation(ByVal p_Context As RiskContext, _
        ByVal p_GraphAllTrialsInitialNumTrialsShown As Integer, ByVal p_NumLastTrialsToShow As Integer) As Boolean
        On Error Resume Next
        OptSharedXLWatcherUtils.WatcherXLChannel_GraphAllTrialsInitialNumTrialsShown = p_GraphAllTrialsInitialNumTrialsShown
        OptSharedXLWatcherUtils.WatcherXLChannel_NumLastTrialsToShow = p_NumLastTrialsToShow
        OptSharedXLWatcherUtils.WatcherXLChannel_FirstTrialInfoAvailable = True
        p_Context.DebugLog.WriteText("SendFirstTrialInfoToWatcherAndWaitForConfirmation: told Watcher to initialize after first trial", False)
        Dim l_WatcherInitializedAfterFirstTrial As Boolean
        Dim l_SleepCounter As Integer
        Do
            Thread.Sleep(500)
            l_SleepCounter = l_SleepCounter + 1
            p_Context.DebugLog.WriteText("Loop waiting for Watcher to confirm initialization after first trial, about to call EvReadTempData", False)
            l_WatcherInitializedAfterFirstTrial = OptSharedXLWatcherUtils.WatcherXLChannel_InitializedAfterFirstTrial
            p_Context.DebugLog.WriteText("Loop waiting for Watcher to confirm initialization after first trial, i=" & l_SleepCounter & ", l_WatcherInitializedAfterFirstTrial=" & l_WatcherInitializedAfterFirstTrial, False)
        Loop While (Not l_WatcherInitializedAfterFirstTrial) And l_SleepCounter <= 240
        Return l_WatcherInitializedAfterFirstTrial
    End Function

    ''' <summary>
    ''' Estimates how many trials fit in 360000 ms from the first trial's duration, then lowers that
    ''' estimate to an explicit time or trial limit when one is set. The result is raised to at
    ''' least 100, and is passed to RoundUpToGetSingleNonZeroDigit only when no trial-count limit
    ''' lowered it. Any exception yields 10000. Example: a 120 ms first trial gives 3000; a 60000 ms
    ''' limit gives 500; a 200-trial limit then gives 200, which is not rounded.
    ''' </summary>
    Private Shared Function ProgressTab_FigureOutInitialNumTrialsToShow(ByVal p_Context As RiskContext, ByVal durationOfFirstTrialInMilliseconds As Integer) As Integer
        Const c_DefaultNumberOfTrials As Integer = 10000
        Const c_MinimumNumberOfTrials As Integer = 100
        Dim l_Result As Integer
        Dim l_NumberOfTrialsIsRealized As Boolean = True
        Try
            ' TickCount-based timing can report 0 for a very fast first trial. A fixed 5000 is
            ' used instead, which also avoids dividing by zero.
            If durationOfFirstTrialInMilliseconds = 0 Then
                ' first trial was so short, Windows Clock timer didn't register it
                l_Result = 5000
            Else
                ' Assigning a Double to an Integer rounds to the nearest whole number here, so
                ' 360000/7 becomes 51429.
                l_Result = 360000 / durationOfFirstTrialInMilliseconds
                If p_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    With DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).OptimizationSettings.EfficientFrontierRuntime
                        ' if given time limit and if this time limit isn't so large that same number of trials in that time limit would be realized
                        ' as a result of the slowest simulation conceivable, use that number of iterations because.....
                        If .EFTimeSpanStoppingConditionEnabled AndAlso .EFTimeSpanInMilliseconds < ((60 ^ 2) * 1000) Then
                            ' the fastest this could possibly be is that every single trial takes as long as the first trial took!
                            l_Result = .EFTimeSpanInMilliseconds / durationOfFirstTrialInMilliseconds
                        End If
                        If .EFTrialCountStoppingConditionEnabled Then
                            ' For efficient-frontier runs the trial budget is the per-value trial
                            ' count multiplied by the number of constraining values. Example: 50
                            ' trials times 8 values gives 400.
                            If .EFTrialCountPerConstrainingValue * p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count < l_Result Then
                                l_Result = .EFTrialCountPerConstrainingValue * p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count
                                l_NumberOfTrialsIsRealized = False
                            End If
                        End If
                    End With
                Else
                    With DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).OptimizationSettings.Runtime
                        ' if given time limit and if this time limit isn't so large that same number of trials in that time limit would be realized
                        ' as a result of the slowest simulation conceivable, use that number of iterations because.....
                        If .TimeSpanStoppingCondition AndAlso .TimeSpanInMilliseconds < ((60 ^ 2) * 1000) Then
                            ' the fastest this could possibly be is that every single trial takes as long as the first trial took!
                            l_Result = .TimeSpanInMilliseconds / durationOfFirstTrialInMilliseconds
                        End If
                        ' if given trial-number limit and user asked for fewer trials than would otherwise be done then....
                        If .TrialCountStoppingCondition Then
                            If .TrialCount < l_Result Then
                                l_Result = .TrialCount
                                l_NumberOfTrialsIsRealized = False
                            End If
                        End If
                    End With
                End If
            End If
            ' The minimum is applied before rounding, so even a clamped result of 100 still goes
            ' through the rounding helper when no trial limit applied.
            If l_Result < c_MinimumNumberOfTrials Then l_Result = c_MinimumNumberOfTrials
            If l_NumberOfTrialsIsRealized Then l_Result = DoubleUtil.RoundUpToGetSingleNonZeroDigit(l_Result)
        Catch ex As Exception
            l_Result = c_DefaultNumberOfTrials
        End Try
        Return l_Result
    End Function

    ''' <summary>
    ''' Uses a tenth of the all-trials graph size, rounded by the same helper and then raised to at
    ''' least 50. Example: 3000 gives 300 before rounding, while 200 gives 20 and so is raised to
    ''' 50. Any exception yields 10000.
    ''' </summary>
    Private Shared Function ProgressTab_FigureOutNumLastTrialsToShow(ByVal initialNumTrialsInAllTrialsGraph As Integer) As Integer
        Const c_DefaultNumberOfTrials As Integer = 10000
        Const c_MinimumNumberOfTrials As Integer = 50
        Dim l_Result As Integer
        Try
            ' Integer assignment from the Double quotient rounds, so 1005 / 10 = 100.5 becomes 100
            ' by banker's rounding.
            l_Result = initialNumTrialsInAllTrialsGraph / 10
            l_Result = DoubleUtil.RoundUpToGetSingleNonZeroDigit(l_Result)
            If l_Result < c_MinimumNumberOfTrials Then l_Result = c_MinimumNumberOfTrials
        Catch ex As Exception
            l_Result = c_DefaultNumberOfTrials
        End Try
        Return l_Result
    End Function


    ''' <summary>
    ''' Saves a PNG of the distribution graph for the optimizer's output and reports success. It
    ''' returns False when there are no simulation results, when the output index is -1, when a
    ''' comparison graph lacks a second curve, or when anything throws.
    ''' </summary>
    Public Shared Function MakeGraphForOptimizationTargetOutput(ByVal p_Context As RiskContext, _
    ByVal p_WidthInPixels As Integer, ByVal p_HeightInPixels As Integer, ByVal p_FilePath As String, _
    ByVal p_IncludeOriginalSimulation As Boolean) As Boolean

        If p_Context.SimulationResults Is Nothing Then Return False
        If p_Context.SimulationResults.RISKOptimizerOutputIndex = -1 Then Return False
        Dim l_Graph As DistributionGraph
        Try

            l_Graph = Graphs.SimResultDistributionGraph(p_Context.SimulationResults.SimulatedOutputResult(p_Context.SimulationResults.RISKOptimizerOutputIndex), GraphDefaultsMode.ApplyUserPreferences, p_IncludeOriginalSimulation)

            If p_IncludeOriginalSimulation Then
                ' Comparing with the original simulation needs both the best and the original
                ' curves; with fewer than two, no image is written.
                If l_Graph.Curves.Count < 2 Then Return False

                l_Graph.Legend.Visible = True
                l_Graph.Title.DescriptionText = p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RiskOptimizer_Message_CompareBestSimulationWithOriginal")
            End If

            l_Graph.SaveImageFile(p_FilePath, ImageFileFormat.PNG, p_WidthInPixels, p_HeightInPixels, False)
        Catch ex As Exception
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Scales Rnd's value in [0, 1) by Integer.MaxValue, adds 1 and truncates with Int, so the
    ''' result is at least 1.
    ''' </summary>
    Public Shared Function GetRandomPositiveInteger() As Integer
        Return Int((Integer.MaxValue * Rnd()) + 1)
    End Function

    ''' <summary>
    ''' Sets OptRunInfo.RuntimeEngine from the saved engine setting. Automatic picks the
    ''' constraints-only engine in constraint-solver mode, otherwise the compatibility-gated engine
    ''' when the adjustable groups allow it, and otherwise constraints-only again. An explicit
    ''' choice is kept except in two cases: constraint-solver mode forces constraints-only and
    ''' rejects the gated engine, and choosing the gated engine with incompatible groups throws a
    ''' displayable error listing why.
    ''' </summary>
    Public Shared Sub DetermineOptimizationEngineToUse(ByVal p_Context As RiskContext)
        ' Compatibility is computed once up front and reused by both the automatic and the
        ' explicit branches.
        Dim l_adjGroupsAreCompatibleWithOptQuest As Boolean = DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).AdjustableCellGroups.OptimizationSettingsAreCompatibleWithOptQuest()
        If DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.Automatic Then
            If p_Context.OptRunInfo.ConstraintSolverMode Then
                p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.ConstraintsOnly
            ElseIf l_adjGroupsAreCompatibleWithOptQuest Then
                p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest
            Else
                p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.ConstraintsOnly
            End If
        Else
            If p_Context.OptRunInfo.ConstraintSolverMode Then
                If DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.OptQuest Then _
                    Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S3407_ErrorMessage_OptQuestAndConstraintSolver"))
                p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.ConstraintsOnly
            ElseIf DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.OptQuest AndAlso _
            Not l_adjGroupsAreCompatibleWithOptQuest Then
                Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.RISKOptimizer, "RISKOptimizer_S3417_TheOptQuestOptimizationAlgorithmIsNotAvailableInTheFollowingSituations") & " " & OptUtilsGeneral.ListingOfSituationsInWhichOptQuestCannotBeUsed(p_Context))
            Else
                p_Context.OptRunInfo.RuntimeEngine = DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).OptimizationSettings.Engine.OptimizationEngine
            End If
        End If
        ' Whichever branch chose constraints-only, discrete adjustable cells then trigger the
        ' optional warning dialog. Any other engine never shows it.
        If p_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.ConstraintsOnly Then
            If DirectCast(p_Context.OptRunInfo.ModelInWorkbook, OptModel).AdjustableCellGroups.ThereAreDiscreteAdjustableCells Then WarnAboutDiscreteAdjustableCellsAndGeneticAlgorithmIfWarningNotTurnedOff(p_Context)
        End If
    End Sub

    ''' <summary>
    ''' Recomputes each parent constraint's met flag as the AND of its atomic parts for the current
    ''' trial. All parents are first reset to True, so a parent with no atomic entries stays met.
    ''' Constraint-solver mode uses the flags set outside the engine; other modes use the engine's
    ''' own view.
    ''' </summary>
    Public Shared Sub StoreBooleanInfoInParentConstraintObjects(ByVal p_Context As RiskContext)
        Dim l_IX As Integer
        Dim l_AtomicConstraint As OptAtomicConstraint

        For Each l_Constraint As OptConstraint In DirectCast(p_Context.OptRunInfo.CurrentOptModel, OptModel).Constraints
            ' Every constraint in the model is cast to OptConstraintInMemory, so the model must
            ' hold only that type or this throws.
            DirectCast(l_Constraint, OptConstraintInMemory).IsMetOnCurrentTrial = True
        Next

        For l_IX = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
            l_AtomicConstraint = p_Context.OptRunInfo.AtomicConstraintObjects(l_IX)
            With l_AtomicConstraint.ParentConstraint
                If p_Context.OptRunInfo.ConstraintSolverMode Then
                    .IsMetOnCurrentTrial = .IsMetOnCurrentTrial And l_AtomicConstraint.IsMetOnCurrentTrial_DeterminedOutsideEngine
                Else
                    .IsMetOnCurrentTrial = .IsMetOnCurrentTrial And l_AtomicConstraint.IsMetOnCurrentTrialAsSeenByOptimizationEngine
                End If
            End With
        Next
    End Sub

    ''' <summary>
    ''' Shows the discrete-variable warning dialog only while the hidden sheet's flag is False. On
    ''' OK, the state read from the dialog is written back to that flag. On Error GoTo L0 sends any
    ''' failure straight to the cleanup, and normal completion falls through to the same cleanup.
    ''' </summary>
    Public Shared Sub WarnAboutDiscreteAdjustableCellsAndGeneticAlgorithmIfWarningNotTurnedOff(ByVal p_Context As RiskContext)
        Dim dlg As OptimizationWarningDialog = Nothing
        On Error GoTo L0
        If p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).GeneticAlgorithmDiscreteVariableWarningShown = False Then
            ' The edition test is passed to the dialog as a flag, so its contents can differ for
            ' the Industrial edition.
            dlg = New OptimizationWarningDialog(p_Context, p_Context.License.Edition = DT.Core.ProductEdition.Industrial)
            Dim mdc As New AddinModalDialogController(p_Context, dlg)
            p_Context.DisplayModalDialog(mdc)
            If dlg.DialogResult = DialogResult.OK Then
                Dim showWarning As Boolean = False
                dlg.GetDialogState(showWarning)
                p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).GeneticAlgorithmDiscreteVariableWarningShown = showWarning
            End If
        End If
L0:
        ' dlg stays Nothing when the warning was not shown or construction failed. Only a dialog
        ' that was actually created is closed and disposed.
        If dlg IsNot Nothing Then
            dlg.Close()
            dlg.Dispose()
        End If
    End Sub

End Class
