Imports Excel = Microsoft.Office.Interop.Excel

' The table that a distribution curve leaves under its native Excel chart
' (Risk_5_GraphXYLineFill.vb): the curve's X and Y from E34 and F34 down, then at row 2501 the
' headers of the fill (B, C) and line (D, E) columns, with one row per point below them.
Public Class Risk_5_GraphXYLineFillTests

    Private Shared Function Cell(p_Sheet As Excel.Worksheet, p_Row As Integer, p_Column As Integer) As Excel.Range
        Return CType(p_Sheet.Cells(p_Row, p_Column), Excel.Range)
    End Function

    <Fact>
    Public Sub FillAndLineFormulasSitUnderTheirHeadersAndPairWithTheirX()
        Dim l_Init = Factory
        Dim l_Context As New TestAddinContext()
        Using g As New DistributionGraph(GraphUsage.Normal, "", l_Context)
            g.Curves.Add(CurveType.DistributionCurve, Factory.CreateDistributionDataSource_FromString("RiskNormal(100,15)"), "Sales")
            Dim l_Options As New ChartInExcelOptions(l_Context, True) With {.DisplayFormat = ChartInExcelDisplayFormat.ExcelNativeChart, .Placement = ChartInExcelPlacement.NewWorkbook}
            Dim l_Chart As Excel.Chart = CType(g.ChartInExcel(l_Options), Excel.Chart)
            Dim l_Sheet As Excel.Worksheet = CType(CType(l_Chart.Parent, Excel.ChartObject).Parent, Excel.Worksheet)

            Assert.Equal("Sales", Cell(l_Sheet, 2501, 3).Value)
            Assert.Equal("Sales", Cell(l_Sheet, 2501, 5).Value)
            ' The first fill and line Y refer to the first curve Y, on the row of the first X.
            Assert.Equal(Cell(l_Sheet, 34, 5).Value, Cell(l_Sheet, 2502, 2).Value)
            Assert.Equal("=$F$34", Cell(l_Sheet, 2502, 3).Formula)
            Assert.Equal(Cell(l_Sheet, 34, 5).Value, Cell(l_Sheet, 2502, 4).Value)
            Assert.Equal("=$F$34", Cell(l_Sheet, 2502, 5).Formula)
        End Using
    End Sub
End Class
