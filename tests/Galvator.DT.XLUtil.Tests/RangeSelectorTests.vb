Imports Microsoft.Office.Interop

Public Class RangeSelectorTests

    <Fact>
    Public Sub SelectorButtonPicksTheRangeTheUserSelectsInExcel()
        Dim wb = NewAddinWorkbook()
        Dim ctx As New TestAddinContext(wb)
        ' The user answers Excel's range input box by selecting B2:C4 (Excel hands it back in R1C1).
        CType(wb.Application, Excel.ApplicationClass).RegisterMacro("InputBox", Function(a) "=R2C2:R4C3")
        Using selector As New ExcelRangeSelectorControl()
            selector.InitializeControl(ctx)
            selector.AllowMultipleRangesSelection = False
            selector.DXDefaultExcelRangeSelector.PerformClick()
            Assert.Equal("$B$2:$C$4", selector.SelectedRanges.Single().Address)
        End Using
    End Sub

    ' The size limits a dialog checks a typed range against, as the data viewer options do for one variable per row
    ' (1 to 4,096 rows, at least 5 columns): the first limit broken is named in English with its count.
    <Fact>
    Public Sub RangeSizeValidationNamesTheBrokenLimitWithItsCount()
        Dim ctx As New TestAddinContext(NewAddinWorkbook())
        Assert.Equal("Select at least 5 columns.", XLRange.ValidateSelection(ctx, "E1:E10", 1, 4096, 5, 1048576))
        Assert.Equal("Select at most 1,000 cells.", XLRange.ValidateSelection(ctx, "A1:B600", p_MaximumNumCells:=1000))
        Assert.Null(XLRange.ValidateSelection(ctx, "A1:E10", 1, 4096, 5, 1048576))
    End Sub

End Class
