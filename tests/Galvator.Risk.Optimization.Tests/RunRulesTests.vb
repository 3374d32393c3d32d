Imports Microsoft.Office.Interop

''' <summary>
''' The rules a RISKOptimizer run rests on: where GA constraint rows land on the hidden model sheet, when a run
''' stops, and how trials are numbered and scored.
''' </summary>
Public Class RunRulesTests

    ''' <summary>A Risk context whose run is set on a fresh model workbook, as SetUpOptimization leaves it.</summary>
    Private Shared Function NewRunContext() As RiskContext
        Dim l_Context As RiskContext = NewRiskContext()
        ' As the add-in's start does: the utility macro sheet that formula translation runs on.
        l_Context.ConfigureExcel4UtilityMacroSheet(l_Context.AddinWorkbook)
        ' The new workbook is the model workbook. The simulation settings, the run info and the
        ' model-in-workbook all point at it.
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        l_Context.SimulationSettings = New SimulationSettings(l_Context, l_Workbook)
        l_Context.OptRunInfo = New OptRunInfo()
        l_Context.OptRunInfo.Wb = l_Workbook
        l_Context.OptRunInfo.ModelInWorkbook = New OptModelInWorkbook(l_Context, l_Workbook)
        ' The in-memory model is built from the workbook model. Later tests reach CurrentOptModel,
        ' HiddenSheet and the constraint collections through this chain.
        l_Context.OptRunInfo.ModelInWorkbook.CurrentOptModel = New OptModelInMemory(l_Context.OptRunInfo.ModelInWorkbook)
        Return l_Context
    End Function

    <Fact>
    Public Sub GAConstraintRowsLandInTheCellsTheModelReadsBack()
        Dim l_Context = NewRunContext()
        ' The writer is sized for 2 atomic constraints, so its valid rows are 1 and 2.
        Dim l_Writer As New ConstraintWriterGA(2)
        ' Values are cached by row and column and written to the hidden sheet in one call. The
        ' leading apostrophe makes Excel keep "A1<=3" as text instead of evaluating it.
        l_Writer.CacheValue(1, OptimizerGAConstraintTempColumn.AtomicFormula, "'A1<=3")
        l_Writer.CacheValue(2, OptimizerGAConstraintTempColumn.ConstraintSolverValue, "=1+1")
        l_Writer.WriteToHiddenSheet(l_Context)
        Dim l_Sheet = l_Context.OptRunInfo.ModelInWorkbook.HiddenSheet
        ' Row 0 is the header; rows 1..n are the atomic constraints, one column per member.
        Assert.Equal("Constraint Solver Value", CStr(l_Sheet.AtomicConstraintSection_GA_GetCell(0, OptimizerGAConstraintTempColumn.ConstraintSolverValue).Value))
        ' Row 2 keeps the formula as written, "=1+1", rather than its value of 2.
        Assert.Equal("=1+1", CStr(l_Sheet.AtomicConstraintSection_GA_GetCell(2, OptimizerGAConstraintTempColumn.ConstraintSolverValue).Formula))
        Assert.EndsWith("A1<=3", CStr(l_Sheet.AtomicConstraintSection_GA_GetCell(1, OptimizerGAConstraintTempColumn.AtomicFormula).Formula))
        ' Row 3 lies beyond the writer's two rows and throws.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() l_Writer.CacheValue(3, OptimizerGAConstraintTempColumn.AtomicFormula, "x"))
    End Sub

    <Fact>
    Public Sub RunStopsOnlyWhenTheEngineReportsStopped()
        Dim l_Context = NewRunContext()
        Dim l_Pop As Integer
        ' EvPopCreate returns 0, as a Short, on success and hands the population handle back
        ' through its last argument.
        Assert.Equal(0S, EvLib.EvPopCreate(l_Context, 10, 1, 0, 0, 1, l_Pop))
        ' The handle is stored on the run info because CheckIfOptimizationMarkedToStop takes only
        ' the context.
        l_Context.OptRunInfo.PopHandle = l_Pop
        Try
            EvLib.EvPopSetRunStatus(l_Context, l_Pop, EvLib.EvRunStatus.Optimizing)
            ' While the status is Optimizing, the run is not marked to stop, and the watcher
            ' returns True, meaning carry on.
            Assert.False(OptimizationUtils.CheckIfOptimizationMarkedToStop(l_Context))
            Assert.True(OptimizationUtils.WaitForWatcherToUnpause(l_Context, l_Pop))
            ' After a pause only a stopped or aborted run ends; a stop request is not yet the stopped state.
            EvLib.EvPopSetRunStatus(l_Context, l_Pop, EvLib.EvRunStatus.MarkToStop)
            ' MarkToStop still lets the watcher return True and still does not count as marked to
            ' stop.
            Assert.True(OptimizationUtils.WaitForWatcherToUnpause(l_Context, l_Pop))
            Assert.False(OptimizationUtils.CheckIfOptimizationMarkedToStop(l_Context))
            EvLib.EvPopSetRunStatus(l_Context, l_Pop, EvLib.EvRunStatus.EvRunStatus_Aborted)
            ' An aborted run makes the watcher return False.
            Assert.False(OptimizationUtils.WaitForWatcherToUnpause(l_Context, l_Pop))
            EvLib.EvPopSetRunStatus(l_Context, l_Pop, EvLib.EvRunStatus.Stopped)
            ' Only Stopped makes the check return True, and it also records ButtonPressed as the
            ' stop reason on the current model's results.
            Assert.True(OptimizationUtils.CheckIfOptimizationMarkedToStop(l_Context))
            Assert.Equal(OptimizerStopReason.ButtonPressed, l_Context.OptRunInfo.CurrentOptModel.Results.StopReason)
        Finally
            ' The population is destroyed in Finally, so the native handle is freed even when an
            ' assert fails.
            EvLib.EvPopDestroy(l_Context, l_Pop)
        End Try
    End Sub

    <Fact>
    Public Sub LinearityTestWithoutBudgetCellsLeavesTheAdjustableCellsAsTheyWere()
        Dim l_Context = NewRunContext()
        ' A1 on the model workbook's first sheet holds 4, the value that must survive the test.
        Dim l_Cell As Excel.Range = CType(l_Context.OptRunInfo.Wb.Worksheets(1), Excel.Worksheet).Range("A1")
        l_Cell.Value = 4
        With l_Context.OptRunInfo
            .NumGenes = 1
            .AdjustableCellWriterReader = New OptAdjustableCellWriterReader(l_Context, "")
            ' One gene and one adjustable range mean the tester would write to A1 if it went
            ' ahead.
            .AdjustableCellWriterReader.AddAdjustableRange(l_Cell)
        End With
        ' With no budget cells the test gives up at once; the adjustable cell must keep its value.
        Call New OptQuestLinearityTester(l_Context).TestAtomicConstraintsForLinearity()
        ' Value comes back as an Object, so it is converted to Double before comparing with 4.0.
        Assert.Equal(4.0, CDbl(l_Cell.Value))
    End Sub

    <Fact>
    Public Sub TrialsAreNumberedFromOneAndScoredTowardsTheGoal()
        ' OptQuest counts from 0; a forced first trial with the original values shifts the numbers by one.
        Assert.Equal(4, OptQuestUtils.OptQuestSolutionID_To_DtoolsSolutionID(4, False))
        ' Solution 4 stays 4 without the forced first trial and becomes 5 with it.
        Assert.Equal(5, OptQuestUtils.OptQuestSolutionID_To_DtoolsSolutionID(4, True))
        Dim l_Context = NewRunContext()
        With l_Context.OptRunInfo
            .RuntimeGoalType = OptimizerGoalType.TargetValue
            ' For a target of 100 the engine receives the distance from the target. 95 gives 5 and
            ' 107 gives 7, that is |value - 100|.
            .RuntimeTargetValue = 100
        End With
        Assert.Equal(5.0, CDbl(OptQuestUtils.IfLookingForTargetValueConvertObjectiveFunctionBeforePassingToEngine(l_Context, 95)))
        Assert.Equal(7.0, CDbl(OptQuestUtils.IfLookingForTargetValueConvertObjectiveFunctionBeforePassingToEngine(l_Context, 107)))
        ' A trial without a valid result gets the worst value for the goal.
        l_Context.OptRunInfo.RuntimeGoalType = OptimizerGoalType.Maximize
        ' For Maximize, an invalid result (passed as positive infinity, with no penalties) is
        ' scored as VB6NegativeInfinity, the worst value.
        Assert.Equal(DoubleUtil.VB6NegativeInfinity, OptQuestUtils.GetObjectiveFunctionValueWithPenalties(l_Context, New Double() {}, DoubleUtil.VB6PositiveInfinity))
        ' A finite value with an empty penalty array passes through unchanged as 12.5.
        Assert.Equal(12.5, OptQuestUtils.GetObjectiveFunctionValueWithPenalties(l_Context, New Double() {}, 12.5))
    End Sub

    ' Project and Schedule groups alike take discrete steps only with the minimum included.
    <Fact>
    Public Sub AScheduleGroupWithAStepCannotExcludeItsMinimum()
        Dim l_Context = NewRunContext()
        Dim l_Sheet As Excel.Worksheet = CType(l_Context.OptRunInfo.Wb.Worksheets(1), Excel.Worksheet)
        ' Both cells of the schedule group start at 1.
        l_Sheet.Range("A1:A2").Value = 1
        With l_Context.OptRunInfo.ModelInWorkbook
            .Goal.CellToOptimize = l_Sheet.Range("D1")
            Dim l_Group = CType(.AdjustableCellGroupsInWorkbook.AddWithScheduleSolvingMethod(2, Nothing), OptAdjustableCellGroupInWorkbook)
            Dim l_Range = l_Group.AdjustableCellRangesInWorkbook.AddForScheduleSolvingMethod(l_Sheet.Range("A1:A2"))
            l_Range.MaxValue = 10
            l_Range.DiscreteStepSize = 1
            ' A step size of 1 together with an excluded minimum is the combination validation
            ' must refuse.
            l_Range.ExcludeMinValue = True
        End With
        ' Validate calls the method through reflection, so its exception arrives wrapped, and the
        ' message is read from InnerException.
        Dim l_Error = Record.Exception(Sub() Validate(l_Context))
        ' The ?. operator turns a missing exception into Nothing, so Contains fails as an assert
        ' instead of throwing NullReferenceException.
        Assert.Contains("minimum value cannot be excluded", l_Error?.InnerException.Message)
    End Sub

    <Fact>
    Public Sub TheConstraintSolverTakesAModelWithAnEnabledHardConstraint()
        Dim l_Context = NewRunContext()
        Dim l_Sheet As Excel.Worksheet = CType(l_Context.OptRunInfo.Wb.Worksheets(1), Excel.Worksheet)
        l_Sheet.Range("A1").Value = 1
        l_Context.OptRunInfo.ConstraintSolverMode = True
        With l_Context.OptRunInfo.ModelInWorkbook
            .Goal.CellToOptimize = l_Sheet.Range("D1")
            ' A recipe group holds A1 with bounds 0 to 10.
            CType(.AdjustableCellGroupsInWorkbook.AddWithRecipeSolvingMethod(), OptAdjustableCellGroupInWorkbook).AdjustableCellRangesInWorkbook.AddForRecipeSolvingMethod(l_Sheet.Range("A1"), 0, 10)
            ' The constraint is hard, on the mean of B1, at most 5, and evaluated automatically.
            .ConstraintsInWorkbook.AddHardInSimpleMode_OneSided(OptimizerConstraintEvaluationTime.Automatic, l_Sheet.Range("B1"), OptimizerStatistic.Mean, 0, OptimizerConstraintOperator.LessOrEqual, 5)
        End With
        ' The test passes if validation throws nothing; there is no other assert.
        Validate(l_Context)
    End Sub

    Private Shared Sub Validate(p_Context As RiskContext)
        ' The validation method is not public, so it is invoked by reflection on a fresh server.
        ' It takes no arguments, hence Nothing.
        GetType(OptimizationRunServer).GetMethod("PreOptimizationValidationWithOptModelInWorkbook", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(New OptimizationRunServer(p_Context, False, False), Nothing)
    End Sub

    ' OptQuest takes only hard constraints as requirements; a soft one counts through its penalty on the hidden sheet.
    <Fact>
    Public Sub OptQuestSoftConstraintGetsAPenaltyOfItsDeviation()
        Dim l_Context = NewRunContext()
        Dim l_Model = l_Context.OptRunInfo.ModelInWorkbook
        Dim l_Constraint = CType(l_Model.CurrentOptModel.Constraints, OptConstraintsInMemory).AddNewConstraint()
        l_Constraint.ConstraintType = OptimizerConstraintType.Soft
        ' "deviation" in the penalty formula stands for this row's deviation cell, which the
        ' assert below checks by its address.
        l_Constraint.PenaltyFunctionFormula(False) = "=100*deviation"
        Dim l_Writer As New ConstraintWriterOQ(1)
        l_Writer.CacheConstraint(l_Context, New OptAtomicConstraint(l_Context, 1, l_Constraint), Double.NaN, 15, "=B1", Double.NaN)
        ' Writing to the hidden sheet is what turns the cached values into cell formulas.
        l_Writer.WriteToHiddenSheet(l_Context)
        Dim l_Deviation = l_Model.HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(1, OptimizerOQConstraintTempColumn.Deviation)
        ' The penalty formula is expected to read "=100*" followed by the deviation cell's
        ' address.
        Assert.Equal("=100*" & l_Deviation.Address, CStr(l_Model.HiddenSheet.AtomicConstraintSection_OptQuest_GetCell(1, OptimizerOQConstraintTempColumn.SoftConstraintPenalty).Formula))
        ' The deviation cell holds a MAX formula, computed on the sheet rather than stored as a
        ' number.
        Assert.StartsWith("=MAX(", CStr(l_Deviation.Formula))
    End Sub

    ' A hard constraint reaches the engine as a requirement, at its atomic constraint's position.
    <Fact>
    Public Sub OptQuestTakesAHardConstraintAsARequirement()
        Dim l_Context = NewRunContext()
        Dim l_Constraint = CType(l_Context.OptRunInfo.ModelInWorkbook.CurrentOptModel.Constraints, OptConstraintsInMemory).AddNewConstraint()
        l_Constraint.ConstraintType = OptimizerConstraintType.Hard
        ' As the run stores it: B1 <= 5, an upper limit only.
        Dim l_Atomic As New OptAtomicConstraint(l_Context, 1, l_Constraint) With {.AtomicFormula = "=B1"}
        l_Atomic.OQ_Initialize(True, Double.NaN, 5, Double.NaN, False, False)
        ' The atomic constraint is put in AtomicConstraintObjects, the list whose entries become
        ' the engine's requirements.
        l_Context.OptRunInfo.AtomicConstraintObjects.Add(l_Atomic)
        ' The native stand-in has no OptQuest usage count for the constructor: the engine part is built with a count of 0.
        Dim l_Server = CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(OptQuestServer)), OptQuestServer)
        GetType(com.opttek.optquest.COptQuestOptimization).GetConstructors(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)(0).Invoke(l_Server, {0})
        ' No constructor ran on the server, so its m_Context field is set through reflection
        ' before use.
        GetType(OptQuestServer).GetField("m_Context", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(l_Server, l_Context)
        l_Server.OptQuest_AddRequirementsToEngine()
        ' An upper-only constraint becomes a COptQuestUpperRequirement at position 0, matching its
        ' atomic constraint.
        Assert.IsType(Of com.opttek.optquest.COptQuestUpperRequirement)(l_Context.OptRunInfo.OptQuestRequirements(0))
    End Sub

    ' An OptQuest budget group must keep the cells' own total, fractions included.
    <Fact>
    Public Sub OptQuestBudgetGroupKeepsAFractionalSum()
        Dim l_Context = NewRunContext()
        Dim l_Sheet As Excel.Worksheet = CType(l_Context.OptRunInfo.Wb.Worksheets(1), Excel.Worksheet)
        ' Both cells hold 0.25, so their own total is 0.5.
        l_Sheet.Range("A1:A2").Value = 0.25
        Dim l_Model = l_Context.OptRunInfo.ModelInWorkbook
        l_Model.Goal.CellToOptimize = l_Sheet.Range("D1")
        CType(l_Model.AdjustableCellGroupsInWorkbook.AddWithBudgetSolvingMethod(), OptAdjustableCellGroupInWorkbook).AdjustableCellRangesInWorkbook.AddForBudgetSolvingMethod(l_Sheet.Range("A1:A2"), 0, 1)
        ' CopyFrom brings the budget group into the in-memory model that AddOneAdjustableGroup
        ' reads.
        l_Model.CurrentOptModel.CopyFrom(l_Model)
        With l_Context.OptRunInfo
            .RuntimeEngine = OptimizerEngine.OptQuest
            .AllAdjustableCellNames = New List(Of String)
            ' The per-group arrays are sized for one group, at index 0.
            ReDim .GroupSolvingMethods(0), .GroupCellCounts(0), .GroupStartingIndices(0)
        End With
        Dim l_Server As New OptimizationRunServer(l_Context, False, False)
        l_Server.OptQuestSettings = New OptQuestSettings(l_Context)
        ' The group is added as number 1, passing the first in-memory group and the sheet its
        ' cells are on.
        GetType(OptimizationRunServer).GetMethod("AddOneAdjustableGroup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Server, {1, l_Model.CurrentOptModel.AdjustableCellGroups(0), l_Sheet})
        ' The sum must stay 0.25 + 0.25 = 0.5. Rounding it to a whole number would break the
        ' budget.
        Assert.Equal(0.5, CDbl(l_Server.OptQuestSettings.BudgetGroups_CellSums(0)))
    End Sub

    ' An efficient frontier run stops on the frontier's own time condition, not on the standard run's.
    <Theory>
    <InlineData(True, False, 0.0)>
    <InlineData(False, True, 120000.0)>
    Public Sub EfficientFrontierWatcherTakesTheFrontiersTimeLimit(p_StandardTime As Boolean, p_FrontierTime As Boolean, p_Expected As Double)
        Dim l_Context = NewRunContext()
        AddinTestLicense.Attach(l_Context, ProductEdition.Professional)
        Dim l_Sheet As Excel.Worksheet = CType(l_Context.OptRunInfo.Wb.Worksheets(1), Excel.Worksheet)
        Dim l_Model = l_Context.OptRunInfo.ModelInWorkbook
        l_Model.Goal.CellToOptimize = l_Sheet.Range("D1")
        l_Model.ConstraintsInWorkbook.AddHardInSimpleMode_OneSided(OptimizerConstraintEvaluationTime.Automatic, l_Sheet.Range("B1"), OptimizerStatistic.Mean, 0, OptimizerConstraintOperator.LessOrEqual, 5)
        With l_Model.Constraints(0)
            .UseForEfficientFrontier = True
            .EF_LocationOfConstrainingValues = OptimizerLocationOfEfficientFrontierConstrainingValues.Listed
            ' The constraint drives the frontier with the listed values 5 and 10.
            .EF_ConstrainingValuesFromList = New List(Of Double) From {5, 10}
        End With
        Dim l_Run = l_Model.CurrentOptModel
        ' CopyFrom brings the goal and constraint into the run model before the frontier run info
        ' is built from it.
        l_Run.CopyFrom(l_Model)
        l_Run.AnalysisType = OptimizerAnalysisType.EfficientFrontier
        l_Run.EFRunInfo = New OptEFRunInfo(l_Run, l_Model)
        l_Context.OptRunInfo.TargetCellNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(l_Context, OptQuantityType.TargetCell, False, False, "General")
        With l_Run.OptimizationSettings
            .Runtime.TimeSpanStoppingCondition = p_StandardTime
            .EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled = p_FrontierTime
            ' Two minutes is 2 * 60 * 1000 = 120000 ms, the value expected when only the
            ' frontier's limit is on.
            .EfficientFrontierRuntime.EFTimeSpan = 2
            .EfficientFrontierRuntime.EFTimeSpanUnit = OptimizerTimeSpanUnit.Minutes
        End With
        Dim l_Set = GetType(OptimizationRunServer).GetMethod("SetWatcherConfiguration", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' The configuration object's type is taken from the method's first parameter, and the
        ' method fills a fresh instance of it.
        Dim l_Configuration As Object = Activator.CreateInstance(l_Set.GetParameters()(0).ParameterType)
        l_Set.Invoke(New OptimizationRunServer(l_Context, True, False), {l_Configuration})
        ' Runtime_Milliseconds is read late-bound through Object. With only the standard limit on,
        ' the result is 0; with only the frontier limit on, it is 120000.
        Assert.Equal(p_Expected, CDbl(l_Configuration.Runtime_Milliseconds))
    End Sub

    <Fact>
    Public Sub EfficientFrontierPassesGrowUntilTheFourthThenByAHundred()
        ' Passes 1 to 5 default to 20, 80, 150, 250 and 400 trials, so the steps between passes
        ' are 60, 70, 100 and 150.
        Assert.Equal({20, 80, 150, 250, 400}, Enumerable.Range(1, 5).Select(Function(p) EfficientFrontierUtils.EF_DefaultTrialCountInPass(p)).ToArray())
    End Sub

End Class
