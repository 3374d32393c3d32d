''' <summary>The RISKOptimizer model of a workbook, kept in the workbook's hidden model sheet.</summary>
Public Class OptimizerModelTests

    <Fact>
    Public Sub GoalIsStoredInTheHiddenModelSheet()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Model As New OptModelInWorkbook(l_Context, l_Workbook)
        l_Model.Goal.GoalType = OptimizerGoalType.Maximize
        l_Model.Goal.TargetValue = 125.5
        Dim l_Sheet = l_Workbook.Worksheets("ro_HiddenInfo")
        Assert.Equal(Microsoft.Office.Interop.Excel.XlSheetVisibility.xlSheetHidden, l_Sheet.Visible)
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
        Assert.Equal("$B$4", New OptModelInWorkbook(l_Context, l_Workbook).Goal.CellToOptimize.Address)
        Assert.Throws(Of ArgumentException)(Sub() l_Model.Goal.CellToOptimize = l_Workbook.Worksheets(1).Range("B4:B5"))
        Dim l_Other = l_Context.ExcelApplication.Workbooks.Add()
        Assert.Throws(Of ArgumentException)(Sub() l_Model.Goal.CellToOptimize = l_Other.Worksheets(1).Range("A1"))
        Assert.Equal("$B$4", l_Model.Goal.CellToOptimize.Address)
    End Sub

End Class
