Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel

' An add-in context over an add-in workbook in the Excel stand-in, as the products build one.
Friend Class TestAddinContext
    Inherits AddinContext
    Public Sub New()
        MyBase.New(NewAddinWorkbook(), Nothing, Product.Risk, New ProductVersion("8.0.0"),
                   New DebugLog(Path.Combine(Path.GetTempPath(), "graphing-tests.log"), LogEnabledState.Disabled))
    End Sub
End Class

Public Class ChartInExcelTests

    Private Shared Function ChartOf(p_Format As ChartInExcelDisplayFormat, ByRef p_Context As TestAddinContext) As Object
        Dim l_Init = Factory
        p_Context = New TestAddinContext()
        Using g As New DistributionGraph(GraphUsage.Normal, "", p_Context)
            g.Curves.Add(CurveType.DistributionCurve, Factory.CreateDistributionDataSource_FromString("RiskNormal(100,15)"), "Sales")
            Dim l_Options As New ChartInExcelOptions(p_Context, True) With {.DisplayFormat = p_Format, .Placement = ChartInExcelPlacement.NewWorkbook}
            Return g.ChartInExcel(l_Options)
        End Using
    End Function

    Private Shared Function Bar(p_Name As String, p_Low As Double, p_High As Double) As TornadoBarDefinition
        Return Factory.CreateTornadoBarDefinition(p_Name, p_Low, p_High, "", "", TornadoBarShadingStyle.Positive)
    End Function

    ' A tornado graph of p_Bars (set up further by p_Setup) charted as a native chart.
    Private Shared Function TornadoChartOf(p_Bars() As TornadoBarDefinition, p_Setup As Action(Of TornadoGraph)) As Excel.Chart
        Dim l_Init = Factory
        Dim l_Context As New TestAddinContext()
        Using g As New TornadoGraph(GraphUsage.Normal, "", l_Context)
            g.GlobalDataSource = Factory.CreateTornadoDataSource(p_Bars, False, False)
            p_Setup?.Invoke(g)
            Return CType(g.ChartInExcel(New ChartInExcelOptions(l_Context, True) With {.DisplayFormat = ChartInExcelDisplayFormat.ExcelNativeChart, .Placement = ChartInExcelPlacement.NewWorkbook}), Excel.Chart)
        End Using
    End Function

    Private Shared Function ValuesOf(p_Chart As Excel.Chart, p_Series As String) As Double()
        Return CType(CType(p_Chart.SeriesCollection(p_Series), Excel.Series).Values, IEnumerable).Cast(Of Object).Select(Function(v) CDbl(v)).ToArray()
    End Function

    <Fact>
    Public Sub GraphIsChartedInExcelAsNativeChart()
        Dim l_Context As TestAddinContext = Nothing
        Dim l_Chart = TryCast(ChartOf(ChartInExcelDisplayFormat.ExcelNativeChart, l_Context), Excel.Chart)
        Assert.NotNull(l_Chart)
        Assert.Equal(CDbl(ColorTranslator.ToOle(Color.White)), CDbl(l_Chart.ChartArea.Interior.Color))
        Assert.True(CType(l_Chart.SeriesCollection(), Excel.SeriesCollection).Count > 0)
    End Sub

    ' A graph with no curves has no delimited curve to read, so building its chart properties
    ' fails; the native chart is then the error placeholder.
    <Fact>
    Public Sub GraphWithNoCurvesIsChartedAsTheErrorPlaceholder()
        Dim l_Init = Factory
        Dim l_Context As New TestAddinContext()
        Using g As New DistributionGraph(GraphUsage.Normal, "", l_Context)
            Dim l_Options As New ChartInExcelOptions(l_Context, True) With {.DisplayFormat = ChartInExcelDisplayFormat.ExcelNativeChart, .Placement = ChartInExcelPlacement.NewWorkbook}
            Dim l_Chart As Excel.Chart = CType(g.ChartInExcel(l_Options), Excel.Chart)
            Assert.Equal("Error in graph", l_Chart.ChartTitle.Text)
        End Using
    End Sub

    <Fact>
    Public Sub GraphIsChartedInExcelAsBitmap()
        Dim l_Context As TestAddinContext = Nothing
        Dim l_Picture = TryCast(ChartOf(ChartInExcelDisplayFormat.BitmapPicture, l_Context), Excel.Shape)
        Assert.NotNull(l_Picture)
        Assert.True(l_Picture.Width > 0 AndAlso l_Picture.Height > 0)
    End Sub

    ' The delimiter labels of a native chart hang on the rows under "Del X" (A33): the left and
    ' right delimiters in A34 and A35, then the anchors of the left, right and centre texts in
    ' A36 to A38. On a log axis each anchor sits halfway in log space within its own segment.
    <Fact>
    Public Sub DelimiterLabelsOnALogAxisSitInTheirOwnSegments()
        Dim l_Init = Factory
        Dim l_Context As New TestAddinContext()
        Using g As New DistributionGraph(GraphUsage.Normal, "", l_Context)
            g.Curves.Add(CurveType.DistributionCurve, Factory.CreateDistributionDataSource_FromString("RiskUniform(10,1000)"), "Sales")
            g.XAxis.LogScale = True
            Dim l_Options As New ChartInExcelOptions(l_Context, True) With {.DisplayFormat = ChartInExcelDisplayFormat.ExcelNativeChart, .Placement = ChartInExcelPlacement.NewWorkbook}
            Dim l_Chart As Excel.Chart = CType(g.ChartInExcel(l_Options), Excel.Chart)
            Dim l_Sheet As Excel.Worksheet = CType(CType(l_Chart.Parent, Excel.ChartObject).Parent, Excel.Worksheet)
            Dim l_Cell = Function(r As Integer) CDbl(CType(l_Sheet.Cells(r, 1), Excel.Range).Value)

            Assert.Equal("Del X", CStr(CType(l_Sheet.Cells(33, 1), Excel.Range).Value))
            Assert.Equal(Math.Sqrt(l_Cell(34) * g.XAxis.Minimum), l_Cell(36), 6)
            Assert.Equal(Math.Sqrt(l_Cell(35) * g.XAxis.Maximum), l_Cell(37), 6)
            Assert.Equal(Math.Sqrt(l_Cell(34) * l_Cell(35)), l_Cell(38), 6)
        End Using
    End Sub

    ' A shaded tornado's bar from -8 to -2 that does not reach the baseline lies wholly in segment
    ' T3 (T1 runs from 0 to -2 unfilled), so T3 is the segment filled, as T6 is for a positive bar.
    <Fact>
    Public Sub ShadedTornadoFillsAnAllNegativeBarAwayFromTheBaseline()
        Dim l_Sheet As Excel.Worksheet = CType(NewAddinWorkbook().Worksheets(1), Excel.Worksheet)
        Dim l_Series = CType(l_Sheet.Shapes.AddChart(Excel.XlChartType.xlBarStacked, 0, 0, 400, 300).Chart.SeriesCollection(), Excel.SeriesCollection)
        For Each t In {"T1", "T2", "T3", "T4", "T5", "T6"}
            With CType(l_Series.NewSeries(), Excel.Series)
                .Name = t
                .Values = New Double() {If(t = "T1", -2.0, If(t = "T3", -6.0, 0.0))}
            End With
        Next
        GetType(Graph).Assembly.GetType("Galvator.DT.Graphing.Risk_5_GraphTornado").GetMethod("SetSeriesColorVisibilityBySeriesAndBarType").Invoke(Nothing,
            {l_Series, 1, TornadoBarRangeTypeShading.TornadoBarRangeNegativeShading, TornadoBarShadingType.TornadoBarShadeNone, Color.Red})
        Assert.Equal(Microsoft.Office.Core.MsoTriState.msoTrue, CType(CType(l_Series.Item("T3"), Excel.Series).Points(1), Excel.Point).Format.Fill.Visible)
    End Sub

    ' A line graph has no secondary Y axis, so its chart asks Excel for none and is drawn.
    <Fact>
    Public Sub LineGraphWithoutASecondaryAxisIsChartedInExcel()
        Dim l_Init = Factory
        Dim l_Context As New TestAddinContext()
        Dim l_Data(1, 9) As Double
        For i As Integer = 0 To 9
            l_Data(0, i) = i + 1
            l_Data(1, i) = 2 * (i + 1)
        Next
        Using g As New LineGraph(GraphUsage.Normal, "", l_Context)
            g.Curves.Add(CurveType.LineCurve, Factory.CreateLineDataSource(l_Data), "Sales")
            Dim l_Options As New ChartInExcelOptions(l_Context, True) With {.DisplayFormat = ChartInExcelDisplayFormat.ExcelNativeChart, .Placement = ChartInExcelPlacement.NewWorkbook}
            Dim l_Chart As Excel.Chart = CType(g.ChartInExcel(l_Options), Excel.Chart)
            Assert.Contains("Sales", CType(l_Chart.SeriesCollection(1), Excel.Series).Name)
        End Using
    End Sub

    ' Each bar of a shaded tornado stacks T4 (unfilled, up to the bar's low end) and T6 (filled,
    ' the bar itself), from the bar minima and maxima the tornado curve exports.
    <Fact>
    Public Sub ShadedTornadoIsChartedWithItsBars()
        Dim l_Chart = TornadoChartOf({Bar("Price", 70, 140), Bar("Volume", 80, 120), Bar("Cost", 92, 106), Bar("Rate", 95, 101)}, Nothing)
        Assert.Equal({70.0, 80.0, 92.0, 95.0}, ValuesOf(l_Chart, "T4"))
        Assert.Equal({70.0, 40.0, 14.0, 6.0}, ValuesOf(l_Chart, "T6"))
    End Sub

    ' The label sizing after a tornado is for delimiter and scatter series; a tornado of two bars
    ' has no fourth point to size and is charted.
    <Fact>
    Public Sub TornadoOfTwoInputsIsChartedInExcel()
        Dim l_Chart = TornadoChartOf({Bar("Price", 70, 140), Bar("Cost", 92, 106)}, Nothing)
        Assert.Equal({70.0, 14.0}, ValuesOf(l_Chart, "T6"))
    End Sub

    ' The base case (the first marker) splits each shaded bar: 70 to 140 around 100 is T5 from 70
    ' to the base case and T6 from there to 140.
    <Fact>
    Public Sub ShadedTornadoSplitsItsBarsAtTheBaseCase()
        Dim l_Chart = TornadoChartOf({Bar("Price", 70, 140), Bar("Cost", 92, 106)}, Sub(g) CType(g.Curves(0), TornadoCurve).BaselineValue = 100)
        Assert.Equal({30.0, 8.0}, ValuesOf(l_Chart, "T5"))
        Assert.Equal({40.0, 6.0}, ValuesOf(l_Chart, "T6"))
    End Sub

    ' As on screen, the legend of a shaded tornado holds Input high and Input low: the six segment
    ' series and the base case line go (the stand-in ties each entry to its series).
    <Fact>
    Public Sub ShadedTornadoLegendHoldsInputHighAndLow()
        Dim l_Chart = TornadoChartOf({Bar("Price", 70, 140), Bar("Cost", 92, 106)},
                                     Sub(g)
                                         CType(g.Curves(0), TornadoCurve).BaselineValue = 100
                                         g.BarSplittingAllowed = True
                                     End Sub)
        Dim l_Series = CType(l_Chart.Legend.LegendEntries(), IEnumerable).Cast(Of Object).Select(
            Function(e) CType(e.GetType().GetField("OwnerSeries", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(e), Excel.Series).Name)
        Assert.Equal({"Input high", "Input low"}, l_Series)
    End Sub
End Class
