Imports Excel = Microsoft.Office.Interop.Excel

' The table that a cumulative discrete curve leaves under its native Excel chart
' (Risk_5_GraphHistogram.Histogram.vb): the curve's X and Y from E34 and F34 down, then the step
' outline in D and E from row 2502, two rows per step and a closing row at zero.
Public Class Risk_5_GraphHistogramTests

    Private Shared Function Cell(p_Sheet As Excel.Worksheet, p_Row As Integer, p_Column As Integer) As Excel.Range
        Return CType(p_Sheet.Cells(p_Row, p_Column), Excel.Range)
    End Function

    ' Binomial(4, 0.5) is drawn from X = -1 to 5: 7 points, so 6 steps (rows 2503-2514) and the
    ' closing row 2515, all on real X values.
    <Fact>
    Public Sub StepOutlineEndsOnTheLastPoint()
        Dim l_Init = Factory
        Dim l_Context As New TestAddinContext()
        Using g As New DistributionGraph(GraphUsage.Normal, "", l_Context)
            g.Curves.Add(CurveType.DistributionCurve, Factory.CreateDistributionDataSource_FromString("RiskBinomial(4,0.5)"), "Count")
            g.DistributionDisplayFormat = DistributionDisplayFormat.CumulativeAscending
            Dim l_Options As New ChartInExcelOptions(l_Context, True) With {.DisplayFormat = ChartInExcelDisplayFormat.ExcelNativeChart, .Placement = ChartInExcelPlacement.NewWorkbook}
            Dim l_Chart As Excel.Chart = CType(g.ChartInExcel(l_Options), Excel.Chart)
            Dim l_Sheet As Excel.Worksheet = CType(CType(l_Chart.Parent, Excel.ChartObject).Parent, Excel.Worksheet)

            Dim l_LastX As Object = Cell(l_Sheet, 40, 5).Value
            Assert.Equal(5.0, CDbl(l_LastX))
            Assert.Equal("=$F$39", Cell(l_Sheet, 2514, 5).Formula)
            Assert.Equal(l_LastX, Cell(l_Sheet, 2514, 4).Value)
            Assert.Equal(l_LastX, Cell(l_Sheet, 2515, 4).Value)
            Assert.Equal(0.0, CDbl(Cell(l_Sheet, 2515, 5).Value))
        End Using
    End Sub
End Class
