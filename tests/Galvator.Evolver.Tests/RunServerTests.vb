Imports Microsoft.Office.Interop
Imports Galvator.Evolver.Optimization

''' <summary>The rules the run server sets an optimization up on: GA population and constraint section, OptQuest requirements, stops.</summary>
Public Class RunServerTests

    ''' <summary>B1 = A1 * 2 over A1 in 0..10, with the run's copy of the model in place as the run server makes it.</summary>
    Private Function PreparedRun(p_Context As EvolverContext, ByRef p_Sheet As Excel.Worksheet) As OptModelInMemory
        ' p_Sheet is ByRef so that callers get back the sheet holding A1 and B1.
        Dim l_Workbook = NewUserWorkbook(p_Context)
        p_Sheet = l_Workbook.Worksheets(1)
        p_Sheet.Range("A1").Value = 1
        p_Sheet.Range("B1").Formula = "=A1*2"
        Dim l_Model = p_Context.KnownWorkbooks(l_Workbook).OptimizerModel
        l_Model.Goal.CellToOptimize = p_Sheet.Range("B1")
        l_Model.AdjustableCellGroups.Add(OptimizerSolvingMethod.Recipe).AdjustableCellRanges.Add(p_Sheet.Range("A1"), 0, Nothing, 10, Nothing)
        Dim l_Run As New OptModelInMemory(l_Model)
        l_Run.CopyFrom(l_Model)
        ' The workbook model's CurrentOptModel and OptRunInfo.ModelInWorkbook are set as the run
        ' server sets them, so run code finds the run copy through the context.
        l_Model.CurrentOptModel = l_Run
        p_Context.OptRunInfo.ModelInWorkbook = l_Model
        Return l_Run
    End Function

    Private Sub AddConstraint(p_Run As OptModelInMemory, p_Type As OptimizerConstraintType, p_Formula As String, Optional p_Penalty As String = "")
        Dim l_Constraint = CType(p_Run.Constraints, OptConstraintsInMemory).AddNewConstraint()
        l_Constraint.ConstraintType = p_Type
        l_Constraint.EntryMode = OptimizerConstraintEntryMode.Formula
        l_Constraint.Formula_FormulaEntryMode(False) = p_Formula
        If p_Penalty <> "" Then l_Constraint.PenaltyFunctionFormula(False) = p_Penalty
        ' The constraint is added to the run's collection only after its type, mode, formula and
        ' penalty are set.
        p_Run.Constraints.Add(l_Constraint)
    End Sub

    Private Function GACell(p_Context As EvolverContext, p_Row As Integer, p_Column As OptimizerGAConstraintTempColumn) As Excel.Range
        ' Reads one cell of the GA constraint section on the hidden sheet of the model in
        ' OptRunInfo, by constraint row and column.
        Return p_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).AtomicConstraintSection_GA_GetCell(p_Row, p_Column)
    End Function

    <Fact>
    Public Sub GeneticPopulationKeepsAGivenSeedAndRecordsAChosenOne()
        Dim l_Context = NewContext()
        Dim l_Sheet As Excel.Worksheet = Nothing
        Dim l_Run = PreparedRun(l_Context, l_Sheet)
        ' Engine and goal type go straight into OptRunInfo, bypassing the engine choice a full run
        ' would make.
        l_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm
        l_Context.OptRunInfo.RuntimeGoalType = OptimizerGoalType.Maximize
        Dim l_Server As New OptimizationRunServer(l_Context, True, False, False)
        l_Run.OptimizationSettings.Engine.RandomNumberSeedIsAuto = False
        l_Run.OptimizationSettings.Engine.RandomNumberSeed = 7
        l_Server.InitializeEvolverPopulation()
        ' A fixed seed of 7 is recorded as the run's seed.
        Assert.Equal(7, l_Context.OptRunInfo.OptimizationSeed)
        Dim l_First = l_Context.OptRunInfo.PopHandle
        l_Run.OptimizationSettings.Engine.RandomNumberSeedIsAuto = True
        l_Server.InitializeEvolverPopulation()
        ' Initializing again with an auto seed gives a new population handle and records a
        ' positive seed that it chose itself.
        Assert.NotEqual(l_First, l_Context.OptRunInfo.PopHandle)
        Assert.True(l_Context.OptRunInfo.OptimizationSeed > 0)
        ' OptQuest runs make no population here.
        l_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest
        ' Zeroing the seed first means an unchanged 0 shows that the OptQuest path made no
        ' population.
        l_Context.OptRunInfo.OptimizationSeed = 0
        l_Server.InitializeEvolverPopulation()
        Assert.Equal(0, l_Context.OptRunInfo.OptimizationSeed)
    End Sub

    <Fact>
    Public Sub GeneticConstraintSectionHoldsFlagsAndPenalties()
        Dim l_Context = NewContext()
        Dim l_Sheet As Excel.Worksheet = Nothing
        Dim l_Run = PreparedRun(l_Context, l_Sheet)
        ' The hard constraint becomes row 1 and the soft one, with its penalty of 100 times the
        ' deviation, becomes row 2.
        AddConstraint(l_Run, OptimizerConstraintType.Hard, "=A1<=8")
        AddConstraint(l_Run, OptimizerConstraintType.Soft, "=B1<=15", "=100*deviation")
        ' Atomic constraint information is stored in OptRunInfo before the GA setup, which reads
        ' it.
        CType(l_Run.Constraints, OptConstraintsInMemory).StoreAtomicConstraintInformation(l_Context)
        GAUtils.SetUpConstraints_GA(l_Context)
        Assert.Equal(1.0, CDbl(GACell(l_Context, 1, OptimizerGAConstraintTempColumn.InterfaceConstraintIndex).Value))
        ' Each simple constraint yields one atomic constraint here, so row 2 carries atomic index
        ' 2.
        Assert.Equal(2.0, CDbl(GACell(l_Context, 2, OptimizerGAConstraintTempColumn.AtomicConstraintIndex).Value))
        ' A formula constraint's flag is its formula cell on the hidden sheet.
        Dim l_FormulaCell = l_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True).Constraints_FormulaCell(1)
        Assert.Equal("=" & l_FormulaCell.Address, CStr(GACell(l_Context, 1, OptimizerGAConstraintTempColumn.ConstraintValue).Formula))
        ' The soft constraint's deviation feeds its penalty, and the value column points at the penalty.
        Dim l_Deviation = GACell(l_Context, 2, OptimizerGAConstraintTempColumn.Deviation)
        Assert.Contains("EvDevFS(", CStr(l_Deviation.Formula))
        Dim l_Penalty = GACell(l_Context, 2, OptimizerGAConstraintTempColumn.ConstraintValue)
        ' The word deviation in the penalty is replaced by the local address of the deviation
        ' cell.
        Assert.Contains("EvConstSoft(100*" & l_Deviation.AddressLocal & ")", CStr(l_Penalty.Formula))
        Assert.Equal("=" & l_Penalty.AddressLocal, CStr(GACell(l_Context, 2, OptimizerGAConstraintTempColumn.RISKOptimizerValue).Formula))
        ' A soft formula that does not split into two sides and an operator is refused.
        AddConstraint(l_Run, OptimizerConstraintType.Soft, "=AND(A1>1,B1<3)", "=deviation")
        ' The list is cleared so that the store below builds it again from all three constraints.
        l_Context.OptRunInfo.AtomicConstraintObjects.Clear()
        CType(l_Run.Constraints, OptConstraintsInMemory).StoreAtomicConstraintInformation(l_Context)
        ' The AND formula has no single operator to split on, so the soft setup fails with
        ' PalException.
        Assert.Throws(Of PalException)(Sub() GAUtils.SetUpConstraints_GA(l_Context))
    End Sub

    <Fact>
    Public Sub OptQuestRequirementsTurnComparisonsIntoLimits()
        Dim l_Context = NewContext()
        Dim l_Sheet As Excel.Worksheet = Nothing
        Dim l_Run = PreparedRun(l_Context, l_Sheet)
        AddConstraint(l_Run, OptimizerConstraintType.Hard, "=B1>=5")
        AddConstraint(l_Run, OptimizerConstraintType.Hard, "=B1<20")
        AddConstraint(l_Run, OptimizerConstraintType.Hard, "=AND(A1>1,B1<3)")
        CType(l_Run.Constraints, OptConstraintsInMemory).StoreAtomicConstraintInformation(l_Context)
        ' An objective function is put in OptRunInfo before the OptQuest setup runs.
        l_Context.OptRunInfo.OptQuestObjectiveFunction = New OptObjectiveFunction(l_Context)
        OptQuestUtils.SetUpConstraints_OptQuest(l_Context)
        Dim l_Hidden = l_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True)
        Dim l_Cell = Function(p_Row As Integer, p_Column As OptimizerOQConstraintTempColumn) l_Hidden.AtomicConstraintSection_OptQuest_GetCell(p_Row, p_Column)
        ' B1 >= 5 is passed as (5)-(B1), which must stay at or below 0; the engine reads it back through the final column.
        Assert.Equal("=(5)-(B1)", CStr(l_Cell(1, OptimizerOQConstraintTempColumn.RequirementValueInitial).Formula))
        ' An upper limit of 0 on (5)-(B1) holds exactly when B1 >= 5.
        Assert.Equal(0.0, CDbl(l_Cell(1, OptimizerOQConstraintTempColumn.RequirementUpperLimit).Value))
        Assert.Equal("=" & l_Cell(1, OptimizerOQConstraintTempColumn.RequirementValueInitial).Address, CStr(l_Cell(1, OptimizerOQConstraintTempColumn.RequirementValueFinal).Formula))
        ' A strict comparison moves the limit just below 0.
        Assert.Equal("=(B1)-(20)", CStr(l_Cell(2, OptimizerOQConstraintTempColumn.RequirementValueInitial).Formula))
        Dim l_Upper = CDbl(l_Cell(2, OptimizerOQConstraintTempColumn.RequirementUpperLimit).Value)
        ' The limit lies strictly between -0.000001 and 0; at B1 = 20 the value (20)-(20) = 0 is
        ' above it and fails, while at B1 = 19.99 the value -0.01 passes.
        Assert.True(l_Upper < 0 AndAlso l_Upper > -0.000001)
        ' A formula that does not split is required to be true.
        Assert.Equal("=IF(AND(A1>1,B1<3),1,0)", CStr(l_Cell(3, OptimizerOQConstraintTempColumn.RequirementValueInitial).Formula))
        ' The IF gives 1 or 0, and a lower limit of 1 lets only a true formula pass.
        Assert.Equal(1.0, CDbl(l_Cell(3, OptimizerOQConstraintTempColumn.RequirementLowerLimit).Value))
    End Sub

    ' OptQuest takes only hard constraints as requirements; a soft one counts through its penalty on the hidden sheet.
    <Fact>
    Public Sub OptQuestSoftConstraintGetsAPenaltyOfItsDeviation()
        Dim l_Context = NewContext()
        Dim l_Sheet As Excel.Worksheet = Nothing
        Dim l_Run = PreparedRun(l_Context, l_Sheet)
        AddConstraint(l_Run, OptimizerConstraintType.Soft, "=B1<=15", "=100*deviation")
        CType(l_Run.Constraints, OptConstraintsInMemory).StoreAtomicConstraintInformation(l_Context)
        l_Context.OptRunInfo.OptQuestObjectiveFunction = New OptObjectiveFunction(l_Context)
        OptQuestUtils.SetUpConstraints_OptQuest(l_Context)
        Dim l_Hidden = l_Context.OptRunInfo.ModelInWorkbook.HiddenSheet(True)
        Dim l_Deviation = l_Hidden.AtomicConstraintSection_OptQuest_GetCell(1, OptimizerOQConstraintTempColumn.Deviation)
        ' Unlike the GA section, the deviation cell is referenced by Address here, not
        ' AddressLocal.
        Assert.Equal("=100*" & l_Deviation.Address, CStr(l_Hidden.AtomicConstraintSection_OptQuest_GetCell(1, OptimizerOQConstraintTempColumn.SoftConstraintPenalty).Formula))
        ' Only the start of the deviation formula is checked.
        Assert.StartsWith("=MAX(", CStr(l_Deviation.Formula))
    End Sub

    ' An efficient frontier run stops on the frontier's own time condition, not on the standard run's.
    <Theory>
    <InlineData(True, False, 0.0)>
    <InlineData(False, True, 120000.0)>
    Public Sub EfficientFrontierWatcherTakesTheFrontiersTimeLimit(p_StandardTime As Boolean, p_FrontierTime As Boolean, p_Expected As Double)
        Dim l_Context = NewContext()
        AddinTestLicense.Attach(l_Context, ProductEdition.Professional)
        Dim l_Sheet As Excel.Worksheet = Nothing
        Dim l_Run = PreparedRun(l_Context, l_Sheet)
        ' A listed frontier constraint on B1 with the values 5 and 10.
        l_Context.OptRunInfo.ModelInWorkbook.ConstraintsInWorkbook.AddForEfficientFrontier_ConstrainingValuesListed(l_Sheet.Range("B1"), OptimizerConstraintOperator.LessOrEqual, New List(Of Double) From {5, 10})
        ' Copying again brings the frontier constraint, added after PreparedRun made its copy,
        ' into the run.
        l_Run.CopyFrom(l_Context.OptRunInfo.ModelInWorkbook)
        l_Run.AnalysisType = OptimizerAnalysisType.EfficientFrontier
        l_Run.EFRunInfo = New OptEFRunInfo(l_Run, l_Context.OptRunInfo.ModelInWorkbook)
        l_Run.EFRunInfo.EFConstrainedCellNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(l_Context, OptQuantityType.ConstrainedCell, False, False, "General")
        l_Context.OptRunInfo.AllAdjustableCellNames = New List(Of String)
        With l_Run.OptimizationSettings
            .Runtime.TimeSpanStoppingCondition = p_StandardTime
            .EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled = p_FrontierTime
            ' 2 minutes works out to 2 * 60 * 1000 = 120000 ms, the expected value when only the
            ' frontier's time condition is on; with only the standard one on, the result is 0.
            .EfficientFrontierRuntime.EFTimeSpan = 2
            .EfficientFrontierRuntime.EFTimeSpanUnit = OptimizerTimeSpanUnit.Minutes
        End With
        Dim l_Set = GetType(OptimizationRunServer).GetMethod("SetWatcherConfiguration", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        ' The private method's parameter type is created from its signature, so the test never
        ' names that type.
        Dim l_Configuration As Object = Activator.CreateInstance(l_Set.GetParameters()(0).ParameterType)
        l_Set.Invoke(New OptimizationRunServer(l_Context, True, False, False), {l_Configuration})
        ' l_Configuration is typed Object, so Runtime_Milliseconds is read by late binding.
        Assert.Equal(p_Expected, CDbl(l_Configuration.Runtime_Milliseconds))
    End Sub

    <Fact>
    Public Sub LinearityTestWithoutBudgetCellsLeavesTheAdjustableCellsAsTheyWere()
        Dim l_Context = NewContext()
        Dim l_Sheet As Excel.Worksheet = Nothing
        PreparedRun(l_Context, l_Sheet)
        ' Setting 4 after PreparedRun wrote 1 gives a distinct value for the assert to catch any
        ' overwrite.
        l_Sheet.Range("A1").Value = 4
        With l_Context.OptRunInfo
            .NumGenes = 1
            .AdjustableCellWriterReader = New OptAdjustableCellWriterReader(l_Context, "")
            .AdjustableCellWriterReader.AddAdjustableRange(l_Sheet.Range("A1"))
            .OptQuestObjectiveFunction = New OptObjectiveFunction(l_Context)
        End With
        ' With no budget cells the test gives up at once; the adjustable cell must keep its value.
        Call New OptQuestLinearityTester(l_Context).TestAtomicConstraintsAndObjectiveFunctionForLinearity()
        Assert.Equal(4.0, CDbl(l_Sheet.Range("A1").Value))
    End Sub

    ' An OptQuest budget group must keep the cells' own total, fractions included.
    <Fact>
    Public Sub OptQuestBudgetGroupKeepsAFractionalSum()
        Dim l_Context = NewContext()
        Dim l_Sheet As Excel.Worksheet = Nothing
        Dim l_Run = PreparedRun(l_Context, l_Sheet)
        ' Each cell holds 0.25, so the budget group's total is 0.5.
        l_Sheet.Range("C1:C2").Value = 0.25
        l_Run.AdjustableCellGroups.Add(OptimizerSolvingMethod.Budget).AdjustableCellRanges.Add(l_Sheet.Range("C1:C2"), 0, Nothing, 1, Nothing)
        l_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.OptQuest
        l_Context.OptRunInfo.AllAdjustableCellNames = New List(Of String)
        ' Each per-group array gets room for one group at index 0.
        ReDim l_Context.OptRunInfo.GroupSolvingMethods(0), l_Context.OptRunInfo.GroupCellCounts(0), l_Context.OptRunInfo.GroupStartingIndices(0)
        Dim l_Server As New OptimizationRunServer(l_Context, True, False, False)
        l_Server.OptQuestSettings = New OptQuestSettings(l_Context)
        GetType(OptimizationRunServer).GetMethod("AddOneAdjustableGroup", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(l_Server, {1, l_Run.AdjustableCellGroups(1), l_Sheet})
        ' 0.25 + 0.25 = 0.5 is kept as it is, not rounded to a whole number.
        Assert.Equal(0.5, CDbl(l_Server.OptQuestSettings.BudgetGroups_CellSums(0)))
    End Sub

    <Fact>
    Public Sub StopsFollowTheWatcherAndTheEngineChoice()
        Dim l_Context = NewContext()
        Dim l_Sheet As Excel.Worksheet = Nothing
        Dim l_Run = PreparedRun(l_Context, l_Sheet)
        l_Context.OptRunInfo.RuntimeEngine = OptimizerEngine.GeneticAlgorithm
        Dim l_Server As New OptimizationRunServer(l_Context, True, False, False)
        l_Server.InitializeEvolverPopulation()
        Dim l_Pop = l_Context.OptRunInfo.PopHandle
        ' While the population is Optimizing, no stop is reported and the stop reason stays None.
        EvLib.EvPopSetRunStatus(l_Context, l_Pop, EvLib.EvRunStatus.Optimizing)
        Assert.False(OptimizationUtils.CheckIfOptimizationMarkedToStop(l_Context))
        Assert.Equal(OptimizerStopReason.None, l_Run.Results.StopReason)
        ' The watcher's stop button marks the population; the run reads it as a button stop.
        EvLib.EvPopSetRunStatus(l_Context, l_Pop, EvLib.EvRunStatus.MarkToStop)
        Assert.True(OptimizationUtils.CheckIfOptimizationMarkedToStop(l_Context))
        Assert.Equal(OptimizerStopReason.ButtonPressed, l_Run.Results.StopReason)
        ' While the run is marked to stop, waiting for the watcher returns False; it returns True
        ' once the status is back to Optimizing.
        Assert.False(OptimizationUtils.WaitForWatcherToUnpause(l_Context, l_Pop))
        EvLib.EvPopSetRunStatus(l_Context, l_Pop, EvLib.EvRunStatus.Optimizing)
        Assert.True(OptimizationUtils.WaitForWatcherToUnpause(l_Context, l_Pop))
        ' The constraint solver runs the evolutionary engine and refuses an explicit OptQuest choice.
        l_Context.OptRunInfo.ConstraintSolverMode = True
        l_Context.OptRunInfo.ModelInWorkbook.OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.OptQuest
        ' In constraint solver mode, an explicit OptQuest choice is refused with a displayable
        ' exception.
        Assert.Throws(Of PalDisplayableException)(Sub() OptimizationUtils.DetermineOptimizationEngineToUse(l_Context, False))
        l_Context.OptRunInfo.ConstraintSolverMode = False
        OptimizationUtils.DetermineOptimizationEngineToUse(l_Context, False)
        ' Outside that mode, the explicit OptQuest choice becomes the runtime engine.
        Assert.Equal(OptimizerEngine.OptQuest, l_Context.OptRunInfo.RuntimeEngine)
    End Sub

End Class
