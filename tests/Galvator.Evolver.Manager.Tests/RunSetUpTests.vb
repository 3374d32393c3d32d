Imports Microsoft.Office.Interop

''' <summary>An optimization's set-up as the automation starts it (OptimizationRunner.Optimize), over the started globals.</summary>
Public Class RunSetUpTests
    Inherits StartedAddin

    ''' <summary>B1 = A1 * 2 with A1 in 0..10 to be adjusted, in the active workbook, run by the genetic engine.</summary>
    Private Shared Function ModelWithoutGoal() As OptModelInWorkbook
        Dim l_Sheet As Excel.Worksheet = g_ExcelApplication.ActiveSheet
        l_Sheet.Range("A1").Value = 1
        l_Sheet.Range("B1").Formula = "=A1*2"
        Dim l_Model = g_Context.KnownWorkbooks(g_ExcelApplication.ActiveWorkbook).OptimizerModel
        l_Model.AdjustableCellGroups.Add(OptimizerSolvingMethod.Recipe).AdjustableCellRanges.Add(l_Sheet.Range("A1"), 0, Nothing, 10, Nothing)
        l_Model.OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.GeneticAlgorithm
        Return l_Model
    End Function

    <Fact>
    Public Sub RunSetUpRefusesAnInvalidModel()
        Started()
        ' No model in the active workbook.
        Assert.Equal("No model has been defined in active workbook.", Record.Exception(Sub() g_OptimizationRunner.Optimize()).Message)
        ' A model without the cell to optimize.
        Dim l_Model = ModelWithoutGoal()
        Assert.Equal("Cell to optimize not specified.", Record.Exception(Sub() g_OptimizationRunner.Optimize()).Message)
        Assert.False(g_Context.OptRunInfo.OptimizationInProgress)
        Assert.True(g_ExcelApplication.ScreenUpdating)
        ' With the goal a model passes validation and the edition's limits, and its run goes on to create the run's
        ' log, where Mono aborts: OptimizationRunTests runs the set-up as far as it ends before that.
    End Sub

    <Fact>
    Public Sub TheStandardAcademicEditionRefusesTheOptQuestEngine()
        Started(ProductEdition.StandardAcademic)
        Dim l_Model = ModelWithoutGoal()
        l_Model.Goal.CellToOptimize = CType(g_ExcelApplication.ActiveSheet, Excel.Worksheet).Range("B1")
        l_Model.OptimizationSettings.Engine.OptimizationEngine = OptimizerEngine.OptQuest
        Dim l_Error = Record.Exception(Sub() g_OptimizationRunner.Optimize())
        Assert.StartsWith("This Evolver license does not include the OptQuest optimization algorithm.", l_Error.Message)
        Assert.False(g_Context.OptRunInfo.OptimizationInProgress)
    End Sub

    <Fact>
    Public Sub NoSecondRunWhileOneIsInProgress()
        Started()
        g_Context.OptRunInfo.OptimizationInProgress = True
        Assert.Equal("Cannot start optimization because optimization session is in progress", Record.Exception(Sub() g_OptimizationRunner.Optimize()).Message)
        ' Refused before anything is touched: the run in progress keeps its state and Excel its screen updating.
        Assert.True(g_Context.OptRunInfo.OptimizationInProgress)
        Assert.True(g_ExcelApplication.ScreenUpdating)
    End Sub

End Class
