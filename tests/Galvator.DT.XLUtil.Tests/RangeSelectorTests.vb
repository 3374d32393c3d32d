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

End Class
