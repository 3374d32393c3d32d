Imports Microsoft.Office.Interop
Imports Galvator.Evolver.Optimization

''' <summary>
''' Covers the efficient-frontier setup and the check on restoring values. A helper builds a
''' workbook model with one adjustable cell and a frontier constraint, copies it into an in-memory
''' run model and wires the run into the context's OptRunInfo as a run does. The tests then read the
''' ordered constraining values, the value EF_GetBadConstrainedCellValue gives to infeasible trials,
''' and whether values can be restored. The utilities find the run through OptRunInfo, so the latest
''' helper call on a context is the one they see.
''' </summary>
Public Class OptimizationTests

    ''' <summary>An efficient-frontier run over B1 = 2 * A1, constrained by B1 at three values between 1 and 3.</summary>
    Private Function EfficientFrontierRun(p_Context As EvolverContext, p_Operator As OptimizerConstraintOperator) As OptModelInMemory
        Dim l_Workbook = NewUserWorkbook(p_Context)
        Dim l_Sheet As Excel.Worksheet = l_Workbook.Worksheets(1)
        l_Sheet.Range("A1").Value = 1
        l_Sheet.Range("B1").Formula = "=A1*2"
        Dim l_Model = p_Context.KnownWorkbooks(l_Workbook).OptimizerModel
        l_Model.Goal.CellToOptimize = l_Sheet.Range("B1")
        ' One Recipe group over A1, bounded 0 and 10.
        l_Model.AdjustableCellGroups.Add(OptimizerSolvingMethod.Recipe).AdjustableCellRanges.Add(l_Sheet.Range("A1"), 0, Nothing, 10, Nothing)
        ' Three values from 1 to 3 give the constraining values 1, 2 and 3.
        CType(l_Model.Constraints, OptConstraintsInWorkbook).AddForEfficientFrontier_ConstrainingValuesBetweenMinAndMax(l_Sheet.Range("B1"), p_Operator, 1, 3, 3)
        Dim l_Run As New OptModelInMemory(l_Model)
        l_Run.CopyFrom(l_Model)
        l_Model.CurrentOptModel = l_Run
        p_Context.OptRunInfo.ModelInWorkbook = l_Model
        ' EFRunInfo is built last because it takes both the run copy and the workbook model.
        l_Run.EFRunInfo = New OptEFRunInfo(l_Run, l_Model)
        Return l_Run
    End Function

    <Fact>
    Public Sub FrontierInfeasibleValueLiesBeyondTheConstrainedSide()
        Dim l_Context = NewContext()
        Dim l_Run = EfficientFrontierRun(l_Context, OptimizerConstraintOperator.LessOrEqual)
        Assert.Equal(New Double() {1, 2, 3}, l_Run.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.ToArray())
        Assert.Equal(DoubleUtil.VB6NegativeInfinity, EfficientFrontierUtils.EF_GetBadConstrainedCellValue(l_Context))
        ' The second run uses its own context, so l_Context still holds the LessOrEqual run.
        Dim l_Upward = EfficientFrontierRun(NewContext(), OptimizerConstraintOperator.GreaterOrEqual)
        ' A lower bound runs its constraining values from the highest down.
        Assert.Equal(New Double() {3, 2, 1}, l_Upward.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.ToArray())
        ' Changing only the cached operator changes the result, so the utility reads the operator
        ' from EFRunInfo and not from the constraint.
        l_Run.EFRunInfo.EFOperator_Cached = OptimizerConstraintOperator.GreaterOrEqual
        Assert.Equal(DoubleUtil.VB6PositiveInfinity, EfficientFrontierUtils.EF_GetBadConstrainedCellValue(l_Context))
        l_Run.EFRunInfo.EFOperator_Cached = OptimizerConstraintOperator.Equal
        Assert.Equal(DoubleUtil.VB6PositiveInfinity, EfficientFrontierUtils.EF_GetBadConstrainedCellValue(l_Context))
    End Sub

    <Fact>
    Public Sub ValuesAreRestorableWhenTheOptimizedWorkbookIsTheActiveOne()
        Dim l_Context = NewContext()
        EfficientFrontierRun(l_Context, OptimizerConstraintOperator.LessOrEqual)
        ' The workbook just added is both the active one and the one in
        ' OptRunInfo.ModelInWorkbook, so restoring is allowed.
        Assert.True(OptUtilsGeneral.CheckIfValuesCanBeRestored(l_Context, True))
        ' Another workbook is made the active one.
        NewUserWorkbook(l_Context)
        Assert.False(OptUtilsGeneral.CheckIfValuesCanBeRestored(l_Context, True))
    End Sub

End Class
