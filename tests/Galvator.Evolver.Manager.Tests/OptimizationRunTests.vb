Imports Microsoft.Office.Interop

''' <summary>
''' Optimizations run from the ribbon's commands on the workbook's model, behind the test licence. Each run is set up
''' in full and stops where it creates its log (EvLogCreateWVB): its chromosome list is a SafeArray of structures
''' holding a SafeArray, which Mono cannot marshal (it aborts the process), so the EvLib8 stand-in has no such entry and
''' the run ends there with EntryPointNotFoundException, before its first trial.
''' </summary>
Public Class OptimizationRunTests
    Inherits StartedAddin

    ''' <summary>A1:A2 in 0..10 (whole numbers) adjusted by recipe, goal B1 = A1*3 + A2*2 maximised, B2 = A1 + A2.</summary>
    Private Shared Function Model(p_A1 As Double, p_A2 As Double) As OptModelInWorkbook
        Dim l_Sheet = Sheet()
        l_Sheet.Range("A1").Value = p_A1
        l_Sheet.Range("A2").Value = p_A2
        l_Sheet.Range("B1").Formula = "=A1*3+A2*2"
        l_Sheet.Range("B2").Formula = "=A1+A2"
        Dim l_Model = g_Context.KnownWorkbooks(g_ExcelApplication.ActiveWorkbook).OptimizerModel
        l_Model.AdjustableCellGroups.Add(OptimizerSolvingMethod.Recipe).AdjustableCellRanges.Add(l_Sheet.Range("A1:A2"), 0, Nothing, 10, Nothing)
        l_Model.AdjustableCellGroups.Item(0).AdjustableCellRanges.Item(0).IsInteger = True
        l_Model.Goal.CellToOptimize = l_Sheet.Range("B1")
        l_Model.Goal.GoalType = OptimizerGoalType.Maximize
        Return l_Model
    End Function

    Private Shared Function Sheet() As Excel.Worksheet
        Return g_ExcelApplication.ActiveSheet
    End Function

    ''' <summary>The run's end: the log creation's missing entry, shown to the user; no trial ran.</summary>
    Private Shared Sub StoppedAtTheLog(p_Context As ShowingContext, p_Sheet As Excel.Worksheet)
        Dim l_Error = Assert.IsType(Of EntryPointNotFoundException)(p_Context.Shown.Single())
        Assert.Contains("EvLogCreateWVB", l_Error.Message)
        Assert.Contains("InitializeLog", l_Error.StackTrace)
        Assert.Equal(0.0, CDbl(p_Sheet.Range("A1").Value))
        Assert.Equal(0.0, CDbl(p_Sheet.Range("A2").Value))
        Assert.False(g_Context.OptRunInfo.OptimizationInProgress)
        Assert.True(g_ExcelApplication.ScreenUpdating)
    End Sub

    <Fact>
    Public Sub TheGeneticAlgorithmRunIsSetUpOverThePopulation()
        Dim l_Context = Started()
        Dim l_Sheet = Sheet(), l_Model = Model(0, 0)
        CType(l_Model.Constraints, OptConstraintsInWorkbook).AddHardInSimpleMode_OneSided(l_Sheet.Range("B2"), OptimizerConstraintOperator.LessOrEqual, 12)
        l_Model.OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.GeneticAlgorithm
        Command.Execute("EvolverCommand_Start", CommandSource.Ribbon)
        StoppedAtTheLog(l_Context, l_Sheet)
        ' The population holds one chromosome over A1:A2, the constraint went to the library and the hidden sheet.
        Assert.Equal(OptimizerEngine.GeneticAlgorithm, g_Context.OptRunInfo.RuntimeEngine)
        Assert.Equal(2, g_Context.OptRunInfo.NumGenes)
        Assert.Equal({0.0, 0.0}, g_Context.OptRunInfo.AllAdjustableCells_OriginalValues)
        Assert.NotEqual(0, g_Context.OptRunInfo.OptimizationSeed)
        Assert.Equal(1, g_Context.OptRunInfo.AtomicConstraintHardCount)
    End Sub

    <Fact>
    Public Sub TheOptQuestRunIsSetUpWithItsRecipeVariables()
        Dim l_Context = Started()
        Dim l_Sheet = Sheet(), l_Model = Model(0, 0)
        CType(l_Model.Constraints, OptConstraintsInWorkbook).AddHardInSimpleMode_OneSided(l_Sheet.Range("B2"), OptimizerConstraintOperator.LessOrEqual, 12)
        l_Model.OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.OptQuest
        Command.Execute("EvolverCommand_Start", CommandSource.Ribbon)
        StoppedAtTheLog(l_Context, l_Sheet)
        ' A standard (not efficient frontier) run makes no constrained item and goes on; the recipe cells are
        ' OptQuest's variables with their bounds.
        Assert.Equal(OptimizerEngine.OptQuest, g_Context.OptRunInfo.RuntimeEngine)
        Assert.Equal(2, g_Context.OptRunInfo.OQRecipeBudgetCellCount)
        Assert.Equal({0.0, 0.0}, g_Context.OptRunInfo.OQRecipeBudgetEffectiveLowerLimits)
        Assert.Equal({10.0, 10.0}, g_Context.OptRunInfo.OQRecipeBudgetEffectiveUpperLimits)
    End Sub

    <Fact>
    Public Sub TheConstraintSolverSetsUpItsPopulationAndStopsWhenEveryHardConstraintIsAlreadyMet()
        Dim l_Context = Started()
        Dim l_Sheet = Sheet(), l_Model = Model(0, 0)
        CType(l_Model.Constraints, OptConstraintsInWorkbook).AddHardInSimpleMode_OneSided(l_Sheet.Range("B2"), OptimizerConstraintOperator.LessOrEqual, 12)
        Command.Execute("EvolverCommand_ConstraintSolver", CommandSource.Ribbon)
        ' The set-up defines the population's chromosome over A1:A2 and writes the constraint to the hidden sheet, then
        ' finds it met (B2 = 0). The hidden sheet's constraint cells call the Evolver workbook's own worksheet
        ' functions, which the host does not register, so they read as met whatever B2 is.
        Dim l_Error = Assert.IsType(Of PalDisplayableException)(l_Context.Shown.Single())
        Assert.Equal("All the hard constraints are met.", l_Error.Message)
        Assert.Contains("InitializeRun", l_Error.StackTrace)
        Assert.Equal(2, g_Context.OptRunInfo.NumGenes)
        Assert.Equal(1, g_Context.OptRunInfo.AtomicConstraintHardCount)
        Assert.NotEqual(0, g_Context.OptRunInfo.OptimizationSeed)
        Assert.Equal(OptimizerEngine.GeneticAlgorithm, g_Context.OptRunInfo.RuntimeEngine)
        ' Nothing was tried: the cells keep their values and the run is over.
        Assert.Equal(0.0, CDbl(l_Sheet.Range("A1").Value))
        Assert.Equal(0.0, CDbl(l_Sheet.Range("A2").Value))
        Assert.False(g_Context.OptRunInfo.OptimizationInProgress)
    End Sub

    <Fact>
    Public Sub TheConstraintSolverRefusesAModelWithoutAnEnabledHardConstraint()
        Dim l_Context = Started()
        Dim l_Sheet = Sheet(), l_Model = Model(0, 0)
        ' Its one hard constraint is switched off.
        CType(l_Model.Constraints, OptConstraintsInWorkbook).AddHardInSimpleMode_OneSided(l_Sheet.Range("B2"), OptimizerConstraintOperator.LessOrEqual, 12)
        l_Model.Constraints.Item(0).Enabled = False
        Command.Execute("EvolverCommand_ConstraintSolver", CommandSource.Ribbon)
        Dim l_Error = Assert.IsType(Of PalDisplayableException)(l_Context.Shown.Single())
        Assert.Equal("The constraint solver needs at least one enabled hard constraint in the model.", l_Error.Message)
        Assert.False(g_Context.OptRunInfo.OptimizationInProgress)
    End Sub

End Class
