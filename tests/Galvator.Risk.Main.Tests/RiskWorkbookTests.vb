''' <summary>The workbooks Risk tracks and what it keeps in them (function swap state, fit names, its hidden sheets).</summary>
Public Class RiskWorkbookTests

    <Fact>
    Public Sub OpenModelWorkbooksAreTrackedAndClosedOnesDropped()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        ' A workbook just added is not yet tracked. Update() returns False, yet afterwards the
        ' workbook is tracked with an optimizer model. After the close, Update(True) returns True
        ' and the workbook is dropped.
        Assert.Null(l_Context.KnownWorkbooks.Item(l_Workbook))
        Assert.False(l_Context.KnownWorkbooks.Update())
        Dim l_Known As RiskWorkbook = l_Context.KnownWorkbooks.Item(l_Workbook)
        Assert.NotNull(l_Known.OptimizerModel)
        ' The add-in workbook itself is not among the tracked workbooks.
        Assert.Null(l_Context.KnownWorkbooks.Item(l_Context.AddinWorkbook))
        l_Workbook.Close(False)
        Assert.True(l_Context.KnownWorkbooks.Update(True))
        Assert.Null(l_Context.KnownWorkbooks.Item(l_Workbook))
    End Sub

    <Fact>
    Public Sub FunctionSwapStateIsKeptInTheWorkbook()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Known As New RiskWorkbook(l_Context, l_Workbook, 1)
        Assert.Equal(FunctionSwapState.None, l_Known.FunctionSwapState)
        l_Known.FunctionSwapState = FunctionSwapState.SwapOut
        ' A second object over the same workbook, made with a different third argument, reads
        ' SwapOut. This shows the state is stored in the workbook, not in the object.
        Assert.Equal(FunctionSwapState.SwapOut, New RiskWorkbook(l_Context, l_Workbook, 2).FunctionSwapState)
        ' Partial is refused with ArgumentOutOfRangeException.
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() l_Known.FunctionSwapState = FunctionSwapState.Partial)
    End Sub

    <Fact>
    Public Sub FitNamesAreMadeUniqueOnOneLine()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Known As New RiskWorkbook(l_Context, l_Context.ExcelApplication.Workbooks.Add(), 1)
        ' " Sales " is trimmed to "Sales" when the flag is True. With False, "Sales" gets " 1"
        ' appended. A line break becomes a space, as in "Q1 Sales 1", and a whitespace-only name
        ' throws ArgumentException.
        Assert.Equal("Sales", l_Known.MakeUniqueFitName(" Sales ", True))
        Assert.Equal("Sales 1", l_Known.MakeUniqueFitName("Sales", False))
        Assert.Equal("Q1 Sales 1", l_Known.MakeUniqueFitName("Q1" & vbCrLf & "Sales", False))
        Assert.Throws(Of ArgumentException)(Function() l_Known.MakeUniqueFitName("  ", True))
    End Sub

    <Fact>
    Public Sub HiddenRiskSheetsCountAsInternal()
        Dim l_Sheet = NewRiskContext().ExcelApplication.Workbooks.Add().Worksheets(1)
        ' A fresh sheet is not internal, but "ro_SRA_Tasks" is. "ev_HiddenInfo" counts only when
        ' the second argument is True.
        Assert.False(RiskWorkbook.IsInternalWorksheet(l_Sheet))
        l_Sheet.Name = "ro_SRA_Tasks"
        Assert.True(RiskWorkbook.IsInternalWorksheet(l_Sheet))
        l_Sheet.Name = "ev_HiddenInfo"
        Assert.False(RiskWorkbook.IsInternalWorksheet(l_Sheet))
        Assert.True(RiskWorkbook.IsInternalWorksheet(l_Sheet, True))
    End Sub

End Class
