''' <summary>The RISKOptimizer model of a workbook, kept in the workbook's hidden model sheet.</summary>
Public Class OptimizerModelTests

    <Fact>
    Public Sub GoalIsStoredInTheHiddenModelSheet()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        ' Goal properties set on the model end up in a sheet named ro_HiddenInfo. The test finds
        ' that sheet by name and checks it is hidden with xlSheetHidden.
        Dim l_Model As New OptModelInWorkbook(l_Context, l_Workbook)
        l_Model.Goal.GoalType = OptimizerGoalType.Maximize
        l_Model.Goal.TargetValue = 125.5
        Dim l_Sheet = l_Workbook.Worksheets("ro_HiddenInfo")
        Assert.Equal(Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden, l_Sheet.Visible)
        ' A second model object over the same workbook reads back Maximize and 125.5, so the
        ' values are held in the sheet, not in the first object.
        Dim l_Reread As New OptModelInWorkbook(l_Context, l_Workbook)
        Assert.Equal(OptimizerGoalType.Maximize, l_Reread.Goal.GoalType)
        Assert.Equal(125.5, l_Reread.Goal.TargetValue)
    End Sub

    <Fact>
    Public Sub GoalCellMustBeOneCellOfTheModelWorkbook()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Model As New OptModelInWorkbook(l_Context, l_Workbook)
        l_Model.Goal.CellToOptimize = l_Workbook.Worksheets(1).Range("B4")
        ' A new model object reads the stored cell back as "$B$4".
        Assert.Equal("$B$4", New OptModelInWorkbook(l_Context, l_Workbook).Goal.CellToOptimize.Address)
        ' A two-cell range and a cell in another workbook are both refused with ArgumentException.
        ' The final check shows a refused assignment leaves the stored cell at $B$4.
        Assert.Throws(Of ArgumentException)(Sub() l_Model.Goal.CellToOptimize = l_Workbook.Worksheets(1).Range("B4:B5"))
        Dim l_Other = l_Context.ExcelApplication.Workbooks.Add()
        Assert.Throws(Of ArgumentException)(Sub() l_Model.Goal.CellToOptimize = l_Other.Worksheets(1).Range("A1"))
        Assert.Equal("$B$4", l_Model.Goal.CellToOptimize.Address)
    End Sub

    ' A model whose compatibility cell is blank is read as the oldest format, whose problems keep no description.
    <Fact>
    Public Sub ProblemDescriptionOfAModelWithBlankCompatibilityReadsEmpty()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        ' Adds an adjustable-cell group to the workbook's model. Its description reads back as
        ' "Prices" while J1 still holds its value.
        Dim l_Group = New OptModelInWorkbook(l_Context, l_Workbook).AdjustableCellGroupsInWorkbook.AddWithRecipeSolvingMethod()
        l_Group.Description = "Prices"
        Assert.Equal("Prices", l_Group.Description)
        ' J1 is cleared through Value2 and nothing else changes. The same group object then reads
        ' "", so Description consults the sheet on each read rather than keeping the earlier text.
        l_Workbook.Worksheets("ro_HiddenInfo").Range("J1").Value2 = Nothing
        Assert.Equal("", l_Group.Description)
    End Sub

    ' A two-sided bound is checked by its own pair of operators: a valid pair is taken, an inverted LessOrEqual pair is refused.
    <Fact>
    Public Sub TwoSidedHardConstraintBoundsAreCheckedByTheirOperators()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Model As New OptModelInWorkbook(l_Context, l_Workbook)
        Dim l_Cell = l_Workbook.Worksheets(1).Range("C3")
        Dim l_Constraints = l_Model.ConstraintsInWorkbook
        ' The first call reads as 1 < Mean(C3) < 5 and the second as 9 >= Mean(C3) >= 2. In each,
        ' the bounds lie the right way round for their operators, so both are added.
        l_Constraints.AddHardInSimpleMode(OptimizerConstraintEvaluationTime.EachSimulation, 1, OptimizerConstraintOperator.Less,
                                          l_Cell, OptimizerStatistic.Mean, 0, OptimizerConstraintOperator.Less, 5)
        l_Constraints.AddHardInSimpleMode(OptimizerConstraintEvaluationTime.EachSimulation, 9, OptimizerConstraintOperator.GreaterOrEqual,
                                          l_Cell, OptimizerStatistic.Mean, 0, OptimizerConstraintOperator.GreaterOrEqual, 2)
        Assert.Equal(2, l_Constraints.Count)
        ' 5 <= Mean(C3) <= 3 puts the larger bound first, so the call throws ArgumentException and
        ' the count stays at 2.
        Assert.Throws(Of ArgumentException)(Sub() l_Constraints.AddHardInSimpleMode(OptimizerConstraintEvaluationTime.EachSimulation, 5, OptimizerConstraintOperator.LessOrEqual,
                                                                                    l_Cell, OptimizerStatistic.Mean, 0, OptimizerConstraintOperator.LessOrEqual, 3))
        Assert.Equal(2, l_Constraints.Count)
    End Sub

    <Fact>
    Public Sub ConstraintFormulaSplitsAtItsComparison()
        Dim l_Left As String = Nothing, l_Right As String = Nothing
        Dim l_Operator As OptimizerConstraintOperator
        ' The leading "=" is dropped and the text splits at ">=". "(A1+1)" goes left and "(B1*2)"
        ' goes right, each keeping its own parentheses.
        Assert.True(OptUtilsConstraints.SeparateFormula("=(A1+1)>=(B1*2)", l_Left, l_Right, l_Operator))
        Assert.Equal(OptimizerConstraintOperator.GreaterOrEqual, l_Operator)
        Assert.Equal("(A1+1)", l_Left)
        Assert.Equal("(B1*2)", l_Right)
        ' The parentheses wrapping the whole comparison are removed before the split, giving "A1",
        ' "5" and the Less operator.
        Assert.True(OptUtilsConstraints.SeparateFormula("=((A1<5))", l_Left, l_Right, l_Operator))
        Assert.Equal(OptimizerConstraintOperator.Less, l_Operator)
        Assert.Equal("A1", l_Left)
        Assert.Equal("5", l_Right)
    End Sub

    ' 0.3 / 0.1 computes just below 3.
    <Fact>
    Public Sub DiscreteValueOnAStepIsFoundWhenItsRatioRoundsBelowTheStep()
        Dim l_Step As Integer
        ' In doubles, 0.3 / 0.1 is 2.9999999999999996, so plain truncation would give step 2. The
        ' method still reports a match and sets the step to 3. 0.35 lies between steps 3 and 4 and
        ' gives False.
        Assert.True(OptUtilsGeneral.DiscreteVariable_ValueCoincidesWithAStep(0, 0.1, 0.3, l_Step))
        Assert.Equal(3, l_Step)
        Assert.False(OptUtilsGeneral.DiscreteVariable_ValueCoincidesWithAStep(0, 0.1, 0.35, l_Step))
    End Sub

    <Fact>
    Public Sub GeneticOperatorSelectedTwiceIsDeselectedOnce()
        Dim l_Context As RiskContext = NewRiskContext()
        ' The model dialog edits an in-memory copy of the workbook's model.
        Dim l_Model As New OptModelInMemory(New OptModelInWorkbook(l_Context, l_Context.ExcelApplication.Workbooks.Add()))
        Dim l_Engine = l_Model.OptimizationSettings.Engine
        ' SelectAll and then SelectDefault leave operator 1 selected and operator 5 not, so
        ' SelectDefault replaces the full selection. A single Deselect then clears operator 1 even
        ' though both calls had selected it.
        l_Engine.GAOperatorsSelectAll()
        l_Engine.GAOperatorsSelectDefault()
        Assert.True(l_Engine.GAOperatorIsSelected(CType(1, OptimizerOperator)))
        Assert.False(l_Engine.GAOperatorIsSelected(CType(5, OptimizerOperator)))
        l_Engine.GAOperatorDeselect(CType(1, OptimizerOperator))
        Assert.False(l_Engine.GAOperatorIsSelected(CType(1, OptimizerOperator)))
    End Sub

End Class
