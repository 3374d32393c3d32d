' Builds a native Excel chart from a Graph object and returns it. GraphInExcel first calls
' GraphInExcelGraphProperties, which copies titles, fonts, axes, legend, delimiter, marker and
' layout settings into a PXGGraph. It then gathers curve data into PXGCurves through Risk_5_Curves
' and passes each curve to the drawing routine for the graph type. After that it sets axis scales,
' number formats, legend geometry, delimiters, markers, scatter quadrants and label positions.
' Helper tables are written 32 rows below the data anchor cell, and the extra chart series read
' from them. Invalid input produces a placeholder chart that shows only an error title; a failure
' during drawing disposes the PXGGraph and is rethrown as a PalException.
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop
Imports System.Drawing

Module Risk_5_Entry
    ''' <summary>
    ''' Shows only p_Message on the Excel status bar; the step number in p_Progress is accepted but
    ''' the body never reads it. Does nothing while g_ExcelApplication is Nothing, so callers can
    ''' report progress without checking whether Excel is attached.
    ''' </summary>
    Public Sub UpdateProgress(Optional ByVal p_Progress As Integer = -1, Optional ByVal p_Message As String = "")
        If g_ExcelApplication Is Nothing Then Return
        XLApplication.SetStatusBar(g_Context.ExcelApplication, p_Message)
    End Sub

    ''' <summary>
    ''' p_GraphRange sets where the chart goes and p_DataRange sets where the helper tables go; only
    ''' the first cell of each is used. Returns the new chart. A Nothing graph or an unsupported
    ''' graph type leaves the function through Exit Function, so the caller gets Nothing and no
    ''' chart is added.
    ''' </summary>
    Public Function GraphInExcel(ByVal p_GraphObject As Graph, _
                        ByVal p_GraphRange As Excel.Range, _
                        ByVal p_DataRange As Excel.Range) As Excel.Chart

        Dim l_XAxis As Excel.Axis
        Dim l_Curves As PXGCurves

        Dim l_ColCount As Integer
        Dim l_YLowRange As Excel.Range
        Dim l_YHighRange As Excel.Range
        Dim l_ErrorString As String
        Dim l_CurveCount As Integer
        Dim i As Integer
        Dim j As Integer
        Dim l_oChart As Excel.Chart
        Dim l_ChartObject As Excel.ChartObject
        Dim l_XRange As Excel.Range
        Dim l_YRange As Excel.Range
        Dim k As Integer
        ' Set to True only when a scatter curve exceeds the point limit; it then forces the
        ' placeholder chart.
        Dim l_rV As Boolean
        Dim l_NumberOfCurves As Integer
        Dim l_DataWorksheet As Excel.Worksheet

        ' Starts as Nothing so the error handler can tell whether a PXGGraph exists to dispose.
        Dim l_PXGGraph As PXGGraph = Nothing

        ' Local collection despite its prefix; it is filled only for summary trend graphs and
        ' holds the overlay curves drawn on top of the trend.
        Dim p_TrendProfileCurves As PXGCurves
        Dim l_TrendProfileCurveCount As Integer

        Dim l_zfmtstring As String

        Dim l_oSeries1 As Microsoft.Office.Interop.Excel.Series
        Dim l_oSeries2 As Microsoft.Office.Interop.Excel.Series
        Dim l_oSeries3 As Microsoft.Office.Interop.Excel.Series
        Dim l_TornadoInfo As PXGTornadoInfo

        ' An empty l_ErrorString means no problem so far. Any later non-empty value sends the
        ' function down the placeholder-chart branch instead of drawing curves.
        l_ErrorString = String.Empty

        ' These stay Nothing unless a delimiter or scatter step stores the series it added. The
        ' label-positioning block near the end acts only on the ones that are set.
        l_oSeries1 = Nothing
        l_oSeries2 = Nothing
        l_oSeries3 = Nothing
        l_TornadoInfo = Nothing

        If p_GraphObject Is Nothing Then
            Exit Function
        End If

        ' The empty Case arms form an allow-list. These seven graph types continue, and any other
        ' type returns Nothing before Excel is touched.
        Select Case p_GraphObject.GraphType
            Case GraphType.DistributionGraph
            Case GraphType.LineGraph
            Case GraphType.ScatterGraph
            Case GraphType.SummaryBoxWhiskerGraph
            Case GraphType.SummaryTrendGraph
            Case GraphType.TornadoMultiGraph
            Case GraphType.TornadoGraph
            Case Else
                Exit Function
        End Select

        UpdateProgress(1, GetResourceString("PreparingChartInExcel", p_GraphObject, Nothing, Nothing))

        ' Both ranges are cut down to their top-left cell. All later Offset and Resize arithmetic
        ' is therefore relative to one anchor cell, however large a range the caller passed.
        p_GraphRange = CType(p_GraphRange.Cells(1, 1), Excel.Range).Resize(1, 1)
        p_DataRange = CType(p_DataRange.Cells(1, 1), Excel.Range).Resize(1, 1)

        ' The data worksheet holds the helper tables. Cell A1 also serves as scratch space for the
        ' date-format probe below.
        l_DataWorksheet = p_DataRange.Worksheet

        ' Errors while building the properties are turned into an error message here and are not
        ' raised. Bare properties then stand in, and the chart becomes the error placeholder.
        On Error Resume Next

        l_PXGGraph = GraphInExcelGraphProperties(p_GraphObject)

        If Err.Number <> 0 Then
            l_ErrorString = "Error in Graph."
            l_PXGGraph = New PXGGraph(p_GraphObject)
        End If

        On Error GoTo 0

        ' Turns the .NET date format code of a date-scaled X axis into an Excel number format.
        ' "yyyy" becomes "YYYY" and "d" becomes "m/d/yyyy". For "G" or "g", a date plus 0.123 of a
        ' day (about 2:57 AM) is written to A1. Excel then assigns a date-time format to that
        ' cell, which is read back and the cell is emptied. A1 therefore ends empty whatever it
        ' held before. Any other code is used unchanged.
        If l_PXGGraph.XAxis.DateScaling Then
            Select Case l_PXGGraph.XAxis.DateFormatDotNET
                Case "yyyy"
                    l_PXGGraph.XAxis.DateFormat = "YYYY"
                Case "G", "g"
                    CType(l_DataWorksheet.Cells(1, 1), Excel.Range).Value = Date.Today.AddDays(0.123)
                    l_PXGGraph.XAxis.DateFormat = CStr(CType(l_DataWorksheet.Cells(1, 1), Excel.Range).NumberFormat)
                    CType(l_DataWorksheet.Cells(1, 1), Excel.Range).Value = String.Empty
                Case "d"
                    l_PXGGraph.XAxis.DateFormat = "m/d/yyyy"
                Case Else
                    l_PXGGraph.XAxis.DateFormat = l_PXGGraph.XAxis.DateFormatDotNET
            End Select
        End If

        ' Same translation as for the X axis, applied to a date-scaled Y axis and using the same
        ' scratch cell.
        If l_PXGGraph.YAxis.DateScaling Then
            Select Case l_PXGGraph.YAxis.DateFormatDotNET
                Case "yyyy"
                    l_PXGGraph.YAxis.DateFormat = "YYYY"
                Case "G", "g"
                    CType(l_DataWorksheet.Cells(1, 1), Excel.Range).Value = Date.Today.AddDays(0.123)
                    l_PXGGraph.YAxis.DateFormat = CStr(CType(l_DataWorksheet.Cells(1, 1), Excel.Range).NumberFormat)
                    CType(l_DataWorksheet.Cells(1, 1), Excel.Range).Value = String.Empty
                Case "d"
                    l_PXGGraph.YAxis.DateFormat = "m/d/yyyy"
                Case Else
                    l_PXGGraph.YAxis.DateFormat = l_PXGGraph.YAxis.DateFormatDotNET
            End Select
        End If

        ' Sets width 15 on every column of the data worksheet, not just the columns the helper
        ' tables use.
        l_DataWorksheet.Cells.ColumnWidth = 15

        UpdateProgress(2, GetResourceString("GettingCurveInformation", p_GraphObject, Nothing, Nothing))

        ' l_Curves receives the main curves. The overlay collection is created even when no
        ' summary trend graph will fill it, so its Count can be tested safely.
        l_Curves = New PXGCurves
        p_TrendProfileCurves = New PXGCurves

        ' The graph's own ErrorText is adopted only when building the properties did not already
        ' fail, so the properties failure message takes precedence.
        If l_ErrorString = String.Empty Then l_ErrorString = p_GraphObject.ErrorText

        If l_ErrorString = String.Empty Then
            If l_PXGGraph.GraphType <> GraphType.SummaryTrendGraph Then 'non-summary trend charts
                ' Curves with a DrawingCount of 0 get no PXGCurve. As a result, an index into
                ' l_Curves does not necessarily match the same index in p_GraphObject.Curves. Each
                ' curve-properties call returns a column count, and l_ColCount sums them.
                Dim l_Count As Integer = p_GraphObject.Curves.Count - 1
                For l_CurveCount = 0 To l_Count

                    Dim l_GraphCurve As GraphCurve
                    Dim l_PXGCurve As PXGCurve

                    l_GraphCurve = p_GraphObject.Curves(l_CurveCount)
                    If l_GraphCurve.DrawingCount > 0 Then
                        ' The PXGCurve is added with placeholder values, and
                        ' GraphInExcelCurveProperties fills it on the next line.
                        l_PXGCurve = l_Curves.Add(l_GraphCurve.Description, 0, 0.0, String.Empty, 0)
                        l_NumberOfCurves = Risk_5_Curves.GraphInExcelCurveProperties(l_PXGGraph.GraphType, l_GraphCurve, l_PXGCurve)
                        l_ColCount = l_ColCount + l_NumberOfCurves
                    End If
                Next 'l_CurveCount
            Else
                'Summary Trend Chart Results
                l_NumberOfCurves = Risk_5_Curves.GraphInExcelSummaryCurveProperties(l_PXGGraph.GraphType, p_GraphObject, p_GraphObject.Curves, l_Curves, p_TrendProfileCurves)

                ' For summary trend graphs, a single call fills both the main and the overlay
                ' collections. Its return value is the whole column count.
                l_ColCount = l_NumberOfCurves

                ' Chooses between plain SummaryTrend drawing and TrendProfile drawing with
                ' overlays in the per-curve loop below.
                l_PXGGraph.TrendProfileWithOverlays = p_TrendProfileCurves.Count > 0
            End If
            ' Widens the anchor to one row by two columns before it is handed to the drawing
            ' routines.
            p_DataRange = p_DataRange.Resize(1, 2)
        End If

        ' l_ColCount stays 0 whenever the data-gathering block was skipped, because an earlier
        ' error was present. In that case the generic ErrorInGraph resource replaces the earlier
        ' message. For example, a graph with a non-empty ErrorText ends up titled with the
        ' ErrorInGraph text, not with its own ErrorText.
        If l_ColCount < 1 Then
            l_ErrorString = GetResourceString("ErrorInGraph", p_GraphObject, Nothing, Nothing)
        End If

        'Creating the Chart

        'Do this one time
        XLRange.SetAsSelection(p_GraphRange.Worksheet.Range("z100"), False)
        ' The preceding selection of Z100 keeps AddChart from taking data from whatever range was
        ' selected. The chart is created before the success/placeholder decision so both branches
        ' have a chart to work on. Its position comes from the graph range's top-left cell and its
        ' size from the PXGGraph chart area. .Chart.Parent yields the ChartObject that wraps the
        ' chart.
        l_ChartObject = p_GraphRange.Worksheet.Shapes.AddChart(Excel.XlChartType.xlColumnClustered, p_GraphRange.Left, p_GraphRange.Top, l_PXGGraph.ChartAreaWidth, l_PXGGraph.ChartAreaHeight).Chart.Parent

        l_oChart = l_ChartObject.Chart
        ' The legend stays off until the legend steps decide otherwise.
        l_oChart.HasLegend = False

        'create chart and put the info in PXC chart

        On Error GoTo ErrorHandler

        ' The scatter point limit is per curve: a curve with 30000 elements passes, while one with
        ' 30001 sets l_rV and the ScatterPlotPointsLimit message, so no curve is drawn.
        l_rV = False
        If l_PXGGraph.GraphType = GraphType.ScatterGraph Then
            Dim m As Integer
            For m = 0 To l_Curves.Count - 1
                If l_Curves.Item(m).NumberOfElements > 30000 Then
                    l_rV = True
                    l_ErrorString = GetResourceString("ScatterPlotPointsLimit", p_GraphObject, Nothing, Nothing)
                End If
            Next m
        End If

        UpdateProgress(3, GetResourceString("CreatingChart", p_GraphObject, Nothing, Nothing))

        ' Curves are drawn only when there is no graph error, no gathered error and no point-limit
        ' breach, and at least one curve was gathered. Otherwise the Else branch builds the error
        ' placeholder.
        If p_GraphObject.ErrorText = String.Empty And l_Curves.Count > 0 And l_ErrorString = String.Empty And l_rV = False Then

            ' Counts the secondary-axis overlay series added in the loop, so that the same number
            ' of legend entries can be removed later.
            l_PXGGraph.SecondaryCurves = 0

            ' Each iteration adds the series for one curve through the routine that matches the
            ' graph type and drawing type. It then re-applies the chart titles and colours, so the
            ' settings of the last iteration are the ones that remain.
            For l_CurveCount = 0 To l_Curves.Count - 1
                If l_Curves.Count > 1 Then
                    ' With several curves, the message carries the 1-based curve number and the
                    ' total, for example 2 and 3 on the second of three curves.
                    UpdateProgress(3 + l_CurveCount, GetResourceString("AddingCurves", p_GraphObject, CStr(l_CurveCount + 1), CStr(l_Curves.Count)))
                Else
                    UpdateProgress(3 + l_CurveCount, GetResourceString("AddingCurve", p_GraphObject, Nothing, Nothing))
                End If

                Select Case l_PXGGraph.GraphType
                    Case GraphType.SummaryTrendGraph
                        ' Both drawing-type arms make the same call. The only choice that matters
                        ' here is whether overlay curves are present.
                        Select Case l_Curves(l_CurveCount).DrawingType
                            Case DrawingType.BoxWhisker
                                If l_PXGGraph.TrendProfileWithOverlays = False Then
                                    Risk_5_GraphSummaryTrend.SummaryTrend(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_PXGGraph.YAxis.LogScale)
                                Else
                                    Risk_6_SummaryTimeSeries.TrendProfile(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_PXGGraph.XAxis.Min, l_PXGGraph.XAxis.Max, l_PXGGraph.XAxis.NumberOfTicks, l_PXGGraph.YAxis.LogScale)
                                End If
                            Case Else
                                If l_PXGGraph.TrendProfileWithOverlays = False Then
                                    Risk_5_GraphSummaryTrend.SummaryTrend(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_PXGGraph.YAxis.LogScale)
                                Else
                                    Risk_6_SummaryTimeSeries.TrendProfile(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_PXGGraph.XAxis.Min, l_PXGGraph.XAxis.Max, l_PXGGraph.XAxis.NumberOfTicks, l_PXGGraph.YAxis.LogScale)
                                End If
                        End Select

                        ' This runs inside the per-curve loop, so the overlay series are added
                        ' once for each main curve. The overlay data goes 32 rows below and 9
                        ' columns right of the anchor. Turning AxisBetweenCategories off places
                        ' the points on the tick marks rather than between them.
                        If l_PXGGraph.TrendProfileWithOverlays Then
                            For l_TrendProfileCurveCount = 0 To p_TrendProfileCurves.Count - 1
                                l_XRange = p_DataRange.Offset(32, 9)
                                Risk_6_GraphSummaryOverlays.SummaryXYLine(l_oChart, l_XRange, l_PXGGraph, p_TrendProfileCurves, l_TrendProfileCurveCount, l_PXGGraph.XAxis.Min, l_PXGGraph.YAxis.LogScale)
                            Next
                            CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).AxisBetweenCategories = False
                        End If
                    Case GraphType.DistributionGraph
                        ' Staircase and Histogram curves switch to their Log variants when either
                        ' axis is logarithmic. DeltaFunction, DiscreteLine and XY curves each have
                        ' a single routine that receives the log flags. A drawing type not listed
                        ' here adds no series.
                        Select Case l_Curves(l_CurveCount).DrawingType
                            Case DrawingType.Staircase
                                If (l_PXGGraph.XAxis.LogScale Or l_PXGGraph.YAxis.LogScale) = False Then
                                    Risk_5_GraphHistogram.Histogram(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount)
                                Else
                                    Risk_5_GraphHistogram.HistogramLog(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, False, 1, l_PXGGraph.XAxis.LogScale, l_PXGGraph.YAxis.LogScale)
                                End If
                            Case DrawingType.Histogram
                                If (l_PXGGraph.XAxis.LogScale Or l_PXGGraph.YAxis.LogScale) = False Then
                                    Risk_5_GraphHistogram.HistogramFilled(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount)
                                Else
                                    Risk_5_GraphHistogram.HistogramLogFilled(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, False, 1, l_PXGGraph.XAxis.LogScale, l_PXGGraph.YAxis.LogScale)
                                End If
                            Case DrawingType.DeltaFunction
                                Risk_5_GraphDeltaFunction.DeltaFunction(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount)
                            Case DrawingType.DiscreteLine
                                Risk_5_GraphDiscreteLine.DiscreteLineLog(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_PXGGraph.XAxis.LogScale, l_PXGGraph.YAxis.LogScale)
                            Case DrawingType.XY
                                Risk_5_GraphXYLineFill.XYLineAndFill(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_PXGGraph.XAxis.LogScale, l_PXGGraph.YAxis.LogScale)
                        End Select
                        ' When the overlay goes on the secondary axis, every distribution curve
                        ' gets an extra series through Histogram2, and the counter tracks how many
                        ' were added.
                        If l_PXGGraph.YAxis.DisplayOverlayOnSecondary Then
                            l_PXGGraph.SecondaryCurves += 1
                            Risk_5_GraphHistogram.Histogram2(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, True, l_Curves.Count)
                        End If
                    Case GraphType.TornadoGraph
                        ' l_TornadoInfo starts as Nothing and is read in the tornado label step
                        ' further down, so the tornado routines have to leave it set.
                        Risk_5_GraphTornado.Tornado(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_TornadoInfo)
                    Case GraphType.ScatterGraph
                        Risk_5_GraphScatter.Scatter(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_PXGGraph.XAxis.LogScale, l_PXGGraph.YAxis.LogScale)
                    Case GraphType.SummaryBoxWhiskerGraph
                        Risk_5_GraphBoxWhisker.BoxWhisker2(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_PXGGraph.YAxis.LogScale)
                    Case GraphType.LineGraph
                        Risk_5_GraphLine.LineGraph(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount)
                    Case GraphType.TornadoMultiGraph
                        ' The multi-tornado routine draws every curve in a single call, so it runs
                        ' only on the first iteration.
                        If l_CurveCount = 0 Then
                            Risk_5_GraphTornado.TornadoMulti(l_oChart, p_DataRange, l_PXGGraph, l_Curves, l_CurveCount, l_TornadoInfo)
                        End If
                End Select

                ' For tornado bar charts the category axis is vertical, so the Y and X titles are
                ' passed in swapped order. This is done only once rather than per curve.
                If l_PXGGraph.GraphType = GraphType.TornadoGraph Or l_PXGGraph.GraphType = GraphType.TornadoMultiGraph Then
                    If l_CurveCount = 0 Then
                        Risk_5_Utilities.AddRiskChart5(l_oChart, l_PXGGraph.XLChartType, l_PXGGraph.Title, l_PXGGraph.YAxis.Title, l_PXGGraph.XAxis.Title, 0, l_PXGGraph.XAxis.Display, l_PXGGraph.YAxis.Display)
                    End If
                Else
                    Risk_5_Utilities.AddRiskChart5(l_oChart, l_PXGGraph.XLChartType, l_PXGGraph.Title, l_PXGGraph.XAxis.Title, l_PXGGraph.YAxis.Title, 0, l_PXGGraph.XAxis.Display, l_PXGGraph.YAxis.Display)
                End If

                Risk_5_Utilities.SetGraphColor(l_oChart, l_PXGGraph)
                ' The progress step is 4 plus the curve count on every iteration, so the status
                ' text changes while the number stays the same.
                UpdateProgress(4 + l_Curves.Count, GetResourceString("FormattingChart", p_GraphObject, Nothing, Nothing))
            Next l_CurveCount

            ' The first legend pass. The legend is excluded from the layout so it does not shrink
            ' the plot area. If the plot, the legend and a 10 point gap do not fit, the legend
            ' goes to LegendLeft. Otherwise it starts 10 points right of the plot and takes the
            ' remaining width. Example: chart 500, plot left 40, plot width 340, legend width 100
            ' gives 490, which fits, so left is 390 and width 110. With a legend width of 120 the
            ' total is 510, so LegendLeft is used.
            If Not p_GraphObject.Legend Is Nothing Then
                If l_PXGGraph.PXGLegend.Display Then
                    l_oChart.HasLegend = True
                    XLUtil.XLChartInExcelHelper.Legend_IncludeInLayout(l_oChart, False)
                    If l_PXGGraph.PlotAreaWidth + l_PXGGraph.PlotAreaLeft + l_PXGGraph.LegendWidth + 10 > l_PXGGraph.ChartAreaWidth Then
                        XLUtil.XLChartInExcelHelper.Legend_SetLeft(l_oChart, l_PXGGraph.LegendLeft)
                    Else
                        Dim l_TempWidth As Double
                        l_TempWidth = l_PXGGraph.ChartAreaWidth - l_PXGGraph.PlotAreaWidth - l_PXGGraph.PlotAreaLeft - 10
                        XLUtil.XLChartInExcelHelper.Legend_SetLeft(l_oChart, l_PXGGraph.PlotAreaLeft + l_PXGGraph.PlotAreaWidth + 10)
                        XLUtil.XLChartInExcelHelper.Legend_SetWidth(l_oChart, CSng(l_TempWidth))
                    End If
                    XLUtil.XLChartInExcelHelper.Legend_SetTop(l_oChart, l_PXGGraph.LegendTop)
                    XLUtil.XLChartInExcelHelper.Legend_SetHeight(l_oChart, l_PXGGraph.LegendHeight)
                Else
                    l_oChart.HasLegend = False
                End If
            Else
                l_oChart.HasLegend = False
            End If

            ' The second legend pass, for every type except tornado and box-whisker, hands
            ' placement to Excel as right or bottom. When the legend is hidden, it is briefly
            ' shown, moved to left 100 and hidden again, leaving HasLegend False.
            If l_PXGGraph.GraphType <> GraphType.TornadoGraph And l_PXGGraph.GraphType <> GraphType.TornadoMultiGraph And l_PXGGraph.GraphType <> GraphType.SummaryBoxWhiskerGraph Then
                If l_PXGGraph.PXGLegend.Display Then
                    l_oChart.HasLegend = True
                    If l_PXGGraph.PXGLegend.Position = PXGLegendPositionType.GraphInExcelLegendPositionRight Then
                        XLUtil.XLChartInExcelHelper.Legend_SetPosition(l_oChart, Excel.XlLegendPosition.xlLegendPositionRight)
                    Else
                        XLUtil.XLChartInExcelHelper.Legend_SetPosition(l_oChart, Excel.XlLegendPosition.xlLegendPositionBottom)
                    End If
                Else
                    l_oChart.HasLegend = True
                    XLUtil.XLChartInExcelHelper.Legend_SetLeft(l_oChart, 100.0)
                    l_oChart.HasLegend = False
                End If
            End If

            ' Logarithmic axes use base 10. A log Y axis also makes the secondary value axis
            ' logarithmic when that axis is displayed or the graph is a box-whisker.
            If l_PXGGraph.XAxis.LogScale Then
                CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).ScaleType = Excel.XlScaleType.xlScaleLogarithmic
                CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).LogBase = 10.0#
            End If

            If l_PXGGraph.YAxis.LogScale Then
                CType(l_oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), Excel.Axis).ScaleType = Excel.XlScaleType.xlScaleLogarithmic
                CType(l_oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), Excel.Axis).LogBase = 10.0#
                If l_PXGGraph.YAxisSecondary.Display Or l_PXGGraph.GraphType = GraphType.SummaryBoxWhiskerGraph Then
                    CType(l_oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlSecondary), Excel.Axis).ScaleType = Excel.XlScaleType.xlScaleLogarithmic
                    CType(l_oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlSecondary), Excel.Axis).LogBase = 10.0#
                End If
            End If

            'left
            If l_PXGGraph.GraphType = GraphType.TornadoGraph Or l_PXGGraph.GraphType = GraphType.TornadoMultiGraph Then
                ' A tornado's category axis is the vertical one, so it receives the Y axis tick
                ' font and settings, and its axis line is hidden.
                SetTickLabels(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), l_PXGGraph.YAxis.TickLabelFont, l_PXGGraph.YAxis)
                CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            Else
                SetTickLabels(l_oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), l_PXGGraph.YAxis.TickLabelFont, l_PXGGraph.YAxis)

                ' A date-scaled Y axis uses the translated DateFormat from the start of the
                ' function; otherwise it uses ExcelNumberFormat.
                Dim l_YAxisNumberFormat As String = IIf(l_PXGGraph.YAxis.DateScaling = False, l_PXGGraph.YAxis.ExcelNumberFormat, l_PXGGraph.YAxis.DateFormat)
                CType(l_oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), Excel.Axis).TickLabels.NumberFormat = l_YAxisNumberFormat
            End If

            'right
            If l_PXGGraph.YAxisSecondary.Display Then
                ' The secondary axis receives only a tick-label font. Nothing is passed for its
                ' axis settings.
                SetTickLabels(l_oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlSecondary), l_PXGGraph.YAxisSecondary.TickLabelFont, Nothing)
            End If

            'bottom
            If l_PXGGraph.GraphType = GraphType.TornadoGraph Or l_PXGGraph.GraphType = GraphType.TornadoMultiGraph Then
                ' The bottom axis of a tornado is the value axis, so the X axis settings go there.
                SetTickLabels(l_oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), l_PXGGraph.XAxis.TickLabelFont, l_PXGGraph.XAxis)
            Else
                SetTickLabels(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), l_PXGGraph.XAxis.TickLabelFont, l_PXGGraph.XAxis)
            End If

            ' Trend-profile charts with overlays restyle series 2 using the colour of the third
            ' gathered curve and remove the secondary category axis. Label and tick spacing is the
            ' X range divided by the gaps between ticks, rounded by CInt to the nearest even
            ' value. Example: range 20 with 5 ticks gives 20/4 = 5; range 10 with 5 ticks gives
            ' 2.5, which rounds to 2.
            If l_PXGGraph.TrendProfileWithOverlays Then
                CType(l_oChart.SeriesCollection(2), Excel.Series).Border.Color = l_Curves(2).Color
                CType(l_oChart.SeriesCollection(2), Excel.Series).Border.Weight = Excel.XlBorderWeight.xlThin
                l_oChart.HasAxis(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlSecondary) = False
                CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).TickLabelSpacing = CInt(CInt(l_PXGGraph.XAxis.Max - l_PXGGraph.XAxis.Min) / (l_PXGGraph.XAxis.NumberOfTicks - 1))
                CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).TickMarkSpacing = CInt(CInt(l_PXGGraph.XAxis.Max - l_PXGGraph.XAxis.Min) / (l_PXGGraph.XAxis.NumberOfTicks - 1))
            End If

            ' Axis limits are applied after the log scale types above have been set.
            Risk_5_Utilities.SetAxisMinAndMax(l_oChart, l_PXGGraph)

            CType(g_Context, Core.ProductContext).DebugLog.WriteText(String.Format("GraphInExcel ExcelNumberFormat: {0}", l_PXGGraph.XAxis.ExcelNumberFormat), False)

            ' A date-scaled X axis takes DateFormatDotNET for its tick labels; otherwise it takes
            ' ExcelNumberFormat. On tornado charts the format goes to the value axis, which is the
            ' horizontal one.
            l_zfmtstring = IIf(l_PXGGraph.XAxis.DateScaling, l_PXGGraph.XAxis.DateFormatDotNET, l_PXGGraph.XAxis.ExcelNumberFormat)

            If l_PXGGraph.GraphType <> GraphType.TornadoGraph And l_PXGGraph.GraphType <> GraphType.TornadoMultiGraph Then
                CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).TickLabels.NumberFormat = l_zfmtstring
            Else
                CType(l_oChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), Excel.Axis).TickLabels.NumberFormat = l_zfmtstring
            End If

            ' Display units are switched off and reset first, then the custom units of both axes
            ' are applied, in this order.
            Risk_5_Utilities.SetDisplayUnitCustomOff(l_oChart, l_PXGGraph)
            Risk_5_Utilities.SetDisplayUnitReset(l_oChart, l_PXGGraph)
            Risk_5_Utilities.SetDisplayUnitCustomOn(l_oChart, l_PXGGraph, l_PXGGraph.XAxis.DisplayUnitCustom, l_PXGGraph.YAxis.DisplayUnitCustom)

            ' Distribution, tornado and scatter charts take BottomExtraSpace off the plot height.
            ' The other types use the full PlotAreaHeight.
            If l_PXGGraph.GraphType = GraphType.DistributionGraph Or l_PXGGraph.GraphType = GraphType.TornadoGraph Or l_PXGGraph.GraphType = GraphType.TornadoMultiGraph Or l_PXGGraph.GraphType = GraphType.ScatterGraph Then
                Call XLUtil.XLChartInExcelHelper.PlotArea_SetHeight(l_ChartObject.Chart, l_PXGGraph.PlotAreaHeight - l_PXGGraph.BottomExtraSpace)
            Else
                Call XLUtil.XLChartInExcelHelper.PlotArea_SetHeight(l_ChartObject.Chart, l_PXGGraph.PlotAreaHeight)
            End If

            XLUtil.XLChartInExcelHelper.PlotArea_SetWidth(l_oChart, l_PXGGraph.PlotAreaWidth)
            XLUtil.XLChartInExcelHelper.PlotArea_SetTop(l_oChart, l_PXGGraph.PlotAreaTop)
            XLUtil.XLChartInExcelHelper.PlotArea_SetLeft(l_oChart, l_PXGGraph.PlotAreaLeft)

            UpdateProgress(5 + l_Curves.Count, GetResourceString("AddingChartDelimiters", p_GraphObject, Nothing, Nothing))

            ' CC--------------------------------------------------
            ' this is the vertical delimameter
            ' create data at offset
            '   X value of range
            l_XRange = p_DataRange.Offset(32, 0).Resize(1, 1)
            ' Both helper tables start 32 rows below the anchor: the distribution delimiter table
            ' at column offset 0 and the marker table at column offset 2.
            l_YHighRange = p_DataRange.Offset(32, 2).Resize(1, 1)

            ' Delimiters are shown only on distribution graphs. Markers are kept only on
            ' distribution and tornado graphs.
            If l_PXGGraph.GraphType <> GraphType.DistributionGraph Then
                l_PXGGraph.Delimiters.Display = False
                If l_PXGGraph.GraphType <> GraphType.TornadoGraph And l_PXGGraph.GraphType <> GraphType.TornadoMultiGraph Then
                    l_PXGGraph.Marker.Display = False
                End If
            End If

            Dim l_WidthOfDelimiters As Double
            Dim l_DelimeterWidthLeft As Double
            Dim l_DelimeterWidthMid As Double
            Dim l_DelimeterWidthRight As Double

            ' The delimiter table has a header row, then left and right delimiter X values in rows
            ' 1 and 2. Rows 3 to 5 hold label positions for the left, right and middle segments.
            ' An infinite left or right value is replaced by the axis end. On a log axis a
            ' non-positive value is replaced by 1.0E-200, because a log scale cannot plot zero or
            ' negatives.
            If l_PXGGraph.Delimiters.Display Then
                l_XRange.Offset(0, 0).Value = "Del X"
                l_XRange.Offset(0, 1).Value = "Del Y"

                If Double.IsNegativeInfinity(l_PXGGraph.Delimiters.XValueLeft) Then
                    l_XRange.Offset(1, 0).Value = l_PXGGraph.XAxis.Min
                ElseIf l_PXGGraph.XAxis.LogScale And Not (l_PXGGraph.Delimiters.XValueLeft > 0) Then
                    l_XRange.Offset(1, 0).Value = 1.0E-200
                Else
                    l_XRange.Offset(1, 0).Value = l_PXGGraph.Delimiters.XValueLeft
                End If

                If Double.IsPositiveInfinity(l_PXGGraph.Delimiters.XValueRight) Then
                    l_XRange.Offset(2, 0).Value = l_PXGGraph.XAxis.Max
                ElseIf l_PXGGraph.XAxis.LogScale And Not (l_PXGGraph.Delimiters.XValueRight > 0) Then
                    l_XRange.Offset(2, 0).Value = 1.0E-200
                Else
                    l_XRange.Offset(2, 0).Value = l_PXGGraph.Delimiters.XValueRight
                End If

                ' Label X positions are segment midpoints. Example: axis 0 to 100 with delimiters
                ' at 20 and 70 gives row 3 = 10, row 4 = 85 and row 5 = 45.
                l_XRange.Offset(3, 0).Value = (CDbl(l_XRange.Offset(1, 0).Value) + l_PXGGraph.XAxis.Min) / 2
                l_XRange.Offset(4, 0).Value = (CDbl(l_XRange.Offset(2, 0).Value) + l_PXGGraph.XAxis.Max) / 2
                l_XRange.Offset(5, 0).Value = (CDbl(l_XRange.Offset(2, 0).Value) + CDbl(l_XRange.Offset(1, 0).Value)) / 2

                ' On a log axis each midpoint is the geometric mean, which lies halfway in log
                ' space. Example: Min 1 and left 100 gives sqrt(100) = 10. Right 1000 and Max
                ' 10000 gives about 3162, and the middle segment 100 to 1000 gives about 316.
                If l_PXGGraph.XAxis.LogScale Then
                    l_XRange.Offset(3, 0).Value = Math.Sqrt(CDbl(l_XRange.Offset(1, 0).Value) / l_PXGGraph.XAxis.Min) * l_PXGGraph.XAxis.Min
                    l_XRange.Offset(5, 0).Value = Math.Sqrt(CDbl(l_XRange.Offset(2, 0).Value) / CDbl(l_XRange.Offset(1, 0).Value)) * CDbl(l_XRange.Offset(1, 0).Value)
                    l_XRange.Offset(4, 0).Value = Math.Sqrt(CDbl(l_XRange.Offset(2, 0).Value) / l_PXGGraph.XAxis.Max) * l_PXGGraph.XAxis.Max
                End If

                ' All label Y values are the top of the Y axis, so the delimiter labels sit along
                ' the top of the plot.
                l_XRange.Offset(1, 1).Value = l_PXGGraph.YAxis.Max
                l_XRange.Offset(2, 1).Value = l_PXGGraph.YAxis.Max
                l_XRange.Offset(3, 1).Value = l_PXGGraph.YAxis.Max
                l_XRange.Offset(4, 1).Value = l_PXGGraph.YAxis.Max
                l_XRange.Offset(5, 1).Value = l_PXGGraph.YAxis.Max

                Dim l_RangeX As Double

                ' Each segment's share of the axis width is passed to AddXPDelimeters7; the three
                ' shares sum to 1. Linear example: 0 to 100 with delimiters at 20 and 70 gives
                ' 0.2, 0.5 and 0.3.
                l_RangeX = (l_PXGGraph.XAxis.Max - l_PXGGraph.XAxis.Min)
                l_DelimeterWidthLeft = (CDbl(l_XRange.Offset(1, 0).Value) - l_PXGGraph.XAxis.Min) / l_RangeX
                l_DelimeterWidthMid = (CDbl(l_XRange.Offset(2, 0).Value) - CDbl(l_XRange.Offset(1, 0).Value)) / l_RangeX
                l_DelimeterWidthRight = (l_PXGGraph.XAxis.Max - CDbl(l_XRange.Offset(2, 0).Value)) / l_RangeX

                ' On a log axis the shares are counted in decades. Example: 1 to 10000 is 4
                ' decades, and delimiters at 100 and 1000 give 2/4 = 0.5, 1/4 = 0.25 and 1/4 =
                ' 0.25.
                If l_PXGGraph.XAxis.LogScale Then
                    Dim l_SegmentDecades As Double
                    Dim l_AxisDecades As Double
                    l_SegmentDecades = Math.Log10(CDbl(l_XRange.Offset(1, 0).Value) / l_PXGGraph.XAxis.Min)
                    l_AxisDecades = Math.Log10(l_PXGGraph.XAxis.Max / l_PXGGraph.XAxis.Min)
                    l_DelimeterWidthLeft = l_SegmentDecades / l_AxisDecades

                    l_SegmentDecades = Math.Log10(CDbl(l_XRange.Offset(2, 0).Value) / CDbl(l_XRange.Offset(1, 0).Value))
                    l_DelimeterWidthMid = l_SegmentDecades / l_AxisDecades

                    l_SegmentDecades = Math.Log10(l_PXGGraph.XAxis.Max / CDbl(l_XRange.Offset(2, 0).Value))
                    l_DelimeterWidthRight = l_SegmentDecades / l_AxisDecades
                End If
            End If

            ' The chart object is activated before the delimiter series are added; the scatter
            ' steps below do the same.
            l_ChartObject.Activate()

            ' Starts from 0 and becomes 20 for the "d" format or 40 for "G"/"g". The 20 added next
            ' gives 40, 60 or 20.
            If l_PXGGraph.XAxis.DateScaling Then
                If "d" = l_PXGGraph.XAxis.DateFormatDotNET Then
                    l_WidthOfDelimiters = 20.0#
                End If
                If "g" = l_PXGGraph.XAxis.DateFormatDotNET Or "G" = l_PXGGraph.XAxis.DateFormatDotNET Then
                    l_WidthOfDelimiters = 40.0#
                End If
            End If

            l_WidthOfDelimiters = l_WidthOfDelimiters + 20.0#
            ' No more delimiters are displayed than there are gathered curves.
            If l_PXGGraph.Delimiters.NumberOfDisplayedDelimiters > l_Curves.Count Then
                l_PXGGraph.Delimiters.NumberOfDisplayedDelimiters = l_Curves.Count
            End If
            Dim l_NumOfLines2 As Integer = l_PXGGraph.Delimiters.NumberOfDisplayedDelimiters

            Dim l_tRange As Excel.Range
            Dim l_vRange As Excel.Range

            If l_PXGGraph.Delimiters.Display Then
                ' AddXDelimeters5 receives rows 1 and 2, the delimiter lines. The last series in
                ' the chart is captured right after it, before any label series exist, and its two
                ' data labels are lifted above the plot at the end. The label series uses rows 3
                ' to 5. For an Excel major version below 15 it is built by AddXPDelimeters5;
                ' otherwise AddXPDelimeters7 also receives the count and the segment shares.
                l_tRange = l_XRange.Offset(1, 0).Resize(2, 1)
                l_vRange = l_XRange.Offset(1, 1).Resize(2, 1)

                Risk_5_Utilities.AddXDelimeters5(l_oChart, l_PXGGraph, l_vRange, l_tRange)
                l_tRange = l_XRange.Offset(3, 0).Resize(3, 1)
                l_vRange = l_XRange.Offset(3, 1).Resize(3, 1)
                l_oSeries1 = l_oChart.SeriesCollection(CType(l_oChart.SeriesCollection(), Excel.SeriesCollection).Count)

                If g_ExcelMajorVersion < 15 Then
                    Risk_5_Utilities.AddXPDelimeters5(l_oChart, l_PXGGraph, l_vRange, l_tRange, l_Curves(0).Color)
                Else
                    Risk_5_Utilities.AddXPDelimeters7(l_oChart, l_PXGGraph, l_vRange, l_tRange, l_Curves(0).Color, l_PXGGraph.Delimiters.NumberOfDisplayedDelimiters, l_DelimeterWidthLeft, l_DelimeterWidthMid, l_DelimeterWidthRight)
                End If
            End If

            If l_PXGGraph.Delimiters.Display Then
                ' Formats six rows by two columns: the header plus the five value rows.
                Risk_5_Utilities.SimpleTableFormat(l_XRange, 6, 2, 1)
            End If

            'test to see if there are any markers, then store the parts in columns
            If l_PXGGraph.Marker.Display Then
                ' Non-tornado markers get a table with a header and one row per marker, and the
                ' ranges are resized to the marker count before AddMarkers5 reads them. Tornado
                ' markers use only the first marker's X. With shading in the bars, the last legend
                ' entry is deleted and the legend font is set to 8 when the legend is shown;
                ' otherwise the legend is removed.
                If l_PXGGraph.GraphType <> GraphType.TornadoGraph And l_PXGGraph.GraphType <> GraphType.TornadoMultiGraph Then
                    l_YHighRange.Offset(0, 0).Value = "Mark X"
                    l_YHighRange.Offset(0, 1).Value = "Mark Y"
                    l_tRange = l_YHighRange.Offset(1, 0).Resize(1, 1)
                    l_vRange = l_YHighRange.Offset(1, 1).Resize(1, 1)
                    For k = 0 To l_PXGGraph.Marker.Count - 1
                        l_tRange.Offset(k, 0).Value = l_PXGGraph.Marker.X(k)
                        l_vRange.Offset(k, 0).Value = l_PXGGraph.Marker.Y(k)
                    Next k

                    l_tRange = l_tRange.Resize(l_PXGGraph.Marker.Count, 1)
                    l_vRange = l_vRange.Resize(l_PXGGraph.Marker.Count, 1)
                    Risk_5_Utilities.AddMarkers5(l_oChart, l_PXGGraph, l_Curves, l_vRange, l_tRange)
                Else
                    Risk_5_Utilities.AddTornadoMarkers6(l_oChart, l_PXGGraph, l_Curves, l_PXGGraph.Marker.X(0))
                    If l_PXGGraph.TornadoShadingInBars Then
                        If l_PXGGraph.PXGLegend.Display Then
                            Call XLUtil.XLChartInExcelHelper.Legend_DeleteLegendEntry(l_oChart, XLUtil.XLChartInExcelHelper.Legend_CountLegendEntries(l_oChart))
                            Call XLUtil.XLChartInExcelHelper.Legend_SetLegend_TextFrame_FontSize(l_oChart, 8.0F)
                        Else
                            l_oChart.HasLegend = False
                        End If
                    End If
                End If
            End If

            If l_PXGGraph.Marker.Display Then
                If l_PXGGraph.GraphType <> GraphType.TornadoGraph And l_PXGGraph.GraphType <> GraphType.TornadoMultiGraph Then
                    ' Marker.Count + 1 rows covers the header row as well.
                    Risk_5_Utilities.SimpleTableFormat(l_YHighRange, l_PXGGraph.Marker.Count + 1, 2, 1)
                End If
            End If

            ' CC-------------------------------------------
            ' this is the VH delimameter

            ' create delimaters at offset
            '   X value of range
            l_XRange = p_DataRange.Offset(32, l_Curves.Count * 4).Resize(1, 1)
            ' Scatter tables are placed to the right of four columns per curve: the delimiter
            ' table at 4 × count and the quadrant table four columns further on. Example: 2 curves
            ' put them at column offsets 8 and 12.
            l_YLowRange = p_DataRange.Offset(32, l_Curves.Count * 4 + 4).Resize(1, 1)

            ' Scatter delimiters are shown only on scatter graphs.
            If l_PXGGraph.GraphType <> GraphType.ScatterGraph Then
                l_PXGGraph.ScatterDelimiter.Visible = False
            End If

            ' if display
            If l_PXGGraph.ScatterDelimiter.Visible Then
                ' Four columns: the vertical delimiter as (X value, YMax) and the horizontal
                ' delimiter as (XMax, Y value). Infinite values are clamped to the matching axis
                ' end.
                l_XRange.Offset(0, 0).Value = "SXDel X"
                l_XRange.Offset(0, 1).Value = "SXDel Y"

                l_XRange.Offset(0, 2).Value = "SYDel X"
                l_XRange.Offset(0, 3).Value = "SYDel Y"

                If Double.IsNegativeInfinity(l_PXGGraph.ScatterDelimiter.XValue) Then
                    l_XRange.Offset(1, 0).Value = l_PXGGraph.XAxis.Min
                ElseIf Double.IsPositiveInfinity(l_PXGGraph.ScatterDelimiter.XValue) Then
                    l_XRange.Offset(1, 0).Value = l_PXGGraph.XAxis.Max
                Else
                    l_XRange.Offset(1, 0).Value = l_PXGGraph.ScatterDelimiter.XValue
                End If
                l_XRange.Offset(1, 1).Value = l_PXGGraph.ScatterDelimiter.YMax

                l_XRange.Offset(1, 2).Value = l_PXGGraph.ScatterDelimiter.XMax

                If Double.IsNegativeInfinity(l_PXGGraph.ScatterDelimiter.YValue) Then
                    l_XRange.Offset(1, 3).Value = l_PXGGraph.YAxis.Min
                ElseIf Double.IsPositiveInfinity(l_PXGGraph.ScatterDelimiter.YValue) Then
                    l_XRange.Offset(1, 3).Value = l_PXGGraph.YAxis.Max
                Else
                    l_XRange.Offset(1, 3).Value = l_PXGGraph.ScatterDelimiter.YValue
                End If
            End If

            l_ChartObject.Activate()

            If l_PXGGraph.ScatterDelimiter.Visible Then
                l_tRange = l_XRange.Offset(1, 0).Resize(1, 1)
                l_vRange = l_XRange.Offset(1, 1).Resize(1, 1)

                ' The vertical delimiter spans YMin to YMax. The series it adds is kept so that
                ' its first label can be moved just above the plot at the end. The horizontal
                ' delimiter spans XMin to XMax.
                Risk_5_Utilities.AddScatterXDelimeter5(l_oChart, l_PXGGraph, l_vRange, l_tRange, l_PXGGraph.ScatterDelimiter.YMin, l_PXGGraph.ScatterDelimiter.YMax)
                l_oSeries3 = l_oChart.SeriesCollection(CType(l_oChart.SeriesCollection(), Excel.SeriesCollection).Count)

                l_tRange = l_XRange.Offset(1, 2).Resize(1, 1)
                l_vRange = l_XRange.Offset(1, 3).Resize(1, 1)

                Risk_5_Utilities.AddScatterYDelimeter5(l_oChart, l_PXGGraph, l_vRange, l_tRange, l_PXGGraph.ScatterDelimiter.XMin, l_PXGGraph.ScatterDelimiter.XMax)
            End If

            If l_PXGGraph.ScatterDelimiter.Visible Then
                ' Formats two rows by four columns: the header plus one value row.
                Risk_5_Utilities.SimpleTableFormat(l_XRange, 2, 4, 1)
            End If

            If l_PXGGraph.ScatterDelimiter.Visible Then
                ' The four corner points run top-right, top-left, bottom-left, bottom-right. This
                ' matches the order in which the quadrant percentages were loaded.
                l_YLowRange.Offset(0, 0).Value = "Quads X"
                l_YLowRange.Offset(0, 1).Value = "Quads Y"

                l_YLowRange.Offset(1, 0).Value = l_PXGGraph.ScatterDelimiter.XMax
                l_YLowRange.Offset(2, 0).Value = l_PXGGraph.ScatterDelimiter.XMin
                l_YLowRange.Offset(3, 0).Value = l_PXGGraph.ScatterDelimiter.XMin
                l_YLowRange.Offset(4, 0).Value = l_PXGGraph.ScatterDelimiter.XMax

                l_YLowRange.Offset(1, 1).Value = l_PXGGraph.ScatterDelimiter.YMax
                l_YLowRange.Offset(2, 1).Value = l_PXGGraph.ScatterDelimiter.YMax
                l_YLowRange.Offset(3, 1).Value = l_PXGGraph.ScatterDelimiter.YMin
                l_YLowRange.Offset(4, 1).Value = l_PXGGraph.ScatterDelimiter.YMin
            End If

            l_ChartObject.Activate()
            If l_PXGGraph.ScatterDelimiter.Visible Then
                l_tRange = l_YLowRange.Offset(1, 0).Resize(4, 1)
                l_vRange = l_YLowRange.Offset(1, 1).Resize(4, 1)

                ' The quadrant count is the same minimum of curves with a data source and 4 that
                ' was used when loading the percentages. The series added last is kept so that its
                ' labels 1 and 4, on the XMax side, can be moved later.
                Risk_5_Utilities.AddScatQuadrantValues5(l_oChart, l_PXGGraph, l_vRange, l_tRange, l_Curves(0).Color, Math.Min(p_GraphObject.Curves.CountWithDataSource, 4))
                l_oSeries2 = l_oChart.SeriesCollection(CType(l_oChart.SeriesCollection(), Excel.SeriesCollection).Count)
            End If

            If l_PXGGraph.ScatterDelimiter.Visible Then
                ' Formats five rows by two columns: the header plus the four corners.
                Risk_5_Utilities.SimpleTableFormat(l_YLowRange, 5, 2, 1)
            End If

            UpdateProgress(6 + l_Curves.Count, GetResourceString("UpdatingChartLegend", p_GraphObject, Nothing, Nothing))

            ' On tornado and box-whisker charts the category axis title is moved 15 points down.
            ' Other charts with a displayed legend get the legend sizing below.
            If l_PXGGraph.GraphType = GraphType.TornadoGraph Or l_PXGGraph.GraphType = GraphType.TornadoMultiGraph Or l_PXGGraph.GraphType = GraphType.SummaryBoxWhiskerGraph Then
                If CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).HasTitle Then
                    CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).AxisTitle.Top += 15.0#
                End If
            ElseIf l_PXGGraph.PXGLegend.Display Then
                Dim sEntryHeight As Double
                Dim sTopPos As Double
                Dim q As Integer
                Dim sHeight As Double

                If l_oSeries1 IsNot Nothing Then
                    sEntryHeight = l_PXGGraph.Delimiters.Font.Size + 3
                    sTopPos = l_PXGGraph.Delimiters.NumberOfDisplayedDelimiters * sEntryHeight
                End If

                q = l_Curves.Count

                sHeight = XLUtil.XLChartInExcelHelper.PlotArea_GetInsideHeight(l_oChart)
                Dim sTempTop As Double = XLUtil.XLChartInExcelHelper.PlotArea_GetInsideTop(l_oChart)
                ' Legend height depends on the number of curves: 1/5 of the inner plot height for
                ' 1 curve, 1/4 for 2, 1/3 for 3, then 1/1.75, 1/1.5 and 1/1.25. For 7 or more
                ' curves it takes the full height from the inner top. Otherwise it is centred
                ' vertically. Example: inner height 300, inner top 50 and 2 curves give height 75
                ' and top 50 + 150 - 37.5 = 162.5.
                Select Case q
                    Case 1
                        sEntryHeight = sHeight / 5.0#
                        sTopPos = ((sTempTop + sHeight / 2.0#) - (sEntryHeight / 2.0#))
                    Case 2
                        sEntryHeight = sHeight / 4.0#
                        sTopPos = ((sTempTop + sHeight / 2.0#) - (sEntryHeight / 2.0#))
                    Case 3
                        sEntryHeight = sHeight / 3.0#
                        sTopPos = ((sTempTop + sHeight / 2.0#) - (sEntryHeight / 2.0#))
                    Case 4
                        sEntryHeight = sHeight / 1.75#
                        sTopPos = ((sTempTop + sHeight / 2.0#) - (sEntryHeight / 2.0#))
                    Case 5
                        sEntryHeight = sHeight / 1.5#
                        sTopPos = ((sTempTop + sHeight / 2.0#) - (sEntryHeight / 2.0#))
                    Case 6
                        sEntryHeight = sHeight / 1.25#
                        sTopPos = ((sTempTop + sHeight / 2.0#) - (sEntryHeight / 2.0#))
                    Case Else
                        sEntryHeight = sHeight / 1.0#
                        sTopPos = sTempTop
                End Select

                l_oChart.HasLegend = True
                XLUtil.XLChartInExcelHelper.Legend_SetWidth(l_oChart, l_PXGGraph.LegendWidth)
                ' Right-aligns the legend with a 10 point margin. Example: chart width 500 and
                ' legend width 100 give left 390.
                XLUtil.XLChartInExcelHelper.Legend_SetLeft(l_oChart, CSng(l_oChart.ChartArea.Width - l_PXGGraph.LegendWidth - 10.0#))

                XLUtil.XLChartInExcelHelper.Legend_SetHeight(l_oChart, CSng(sEntryHeight))
                XLUtil.XLChartInExcelHelper.Legend_SetTop(l_oChart, CSng(sTopPos))
                XLUtil.XLChartInExcelHelper.Legend_SetHeight(l_oChart, CSng(sEntryHeight))

                'Set fontsize for legend
                Dim l_lSize As Single = 8.0F
                ' The legend font is three quarters of the X tick label font, so 10 points becomes
                ' 7.5. The initial 8 is always replaced.
                l_lSize = l_PXGGraph.XAxis.TickLabelFont.Size
                l_lSize = l_lSize * 0.75F
                Call XLUtil.XLChartInExcelHelper.Legend_SetLegend_TextFrame_FontSize(l_oChart, l_lSize)

                ' A bottom position is applied after the manual sizing, so Excel's own bottom
                ' placement takes over.
                If l_PXGGraph.PXGLegend.Position = PXGLegendPositionType.GraphInExcelLegendPositionBottom Then
                    XLUtil.XLChartInExcelHelper.Legend_SetPosition(l_oChart, Excel.XlLegendPosition.xlLegendPositionBottom)
                End If

                ' Removes one legend entry per secondary overlay series, counting down from one
                ' below the entry count. Example: with 5 entries and 2 secondary curves, k takes
                ' the values 4 and 3.
                Dim legendCount As Integer = XLUtil.XLChartInExcelHelper.Legend_CountLegendEntries(l_oChart)
                If l_PXGGraph.YAxisSecondary.Display Then
                    For k = legendCount - 1 To legendCount - l_PXGGraph.SecondaryCurves Step -1
                        XLUtil.XLChartInExcelHelper.Legend_DeleteLegendEntry(l_oChart, k)
                    Next k
                End If

                legendCount = XLUtil.XLChartInExcelHelper.Legend_CountLegendEntries(l_oChart)
                ' Walking from the last entry down keeps the entries not yet visited at their
                ' positions when one is deleted. LegendEntry is 0-based while the Excel entry
                ' number k is 1-based.
                For k = legendCount To 1 Step -1
                    If l_PXGGraph.PXGLegend.LegendEntry(k - 1) = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible Then
                        XLUtil.XLChartInExcelHelper.Legend_DeleteLegendEntry(l_oChart, k)
                    End If
                Next k
                Call XLUtil.XLChartInExcelHelper.Legend_SetBorderLinestyle(l_oChart, Excel.Constants.xlNone)
            End If

            If l_PXGGraph.GraphType = GraphType.TornadoGraph Or l_PXGGraph.GraphType = GraphType.TornadoMultiGraph Then
                ' Non-shading tornados locate their bar series by position 2 to 4; shading
                ' tornados locate them by the names T1 to T6. In both cases the chart is refreshed
                ' just before the label positions are updated.
                If l_TornadoInfo.TornadoBarTypeSpecial <> TornadoBarTypeSpecial.TornadoBarTypeShading Then
                    l_oSeries2 = l_oChart.SeriesCollection(2)
                    l_oSeries3 = l_oChart.SeriesCollection(3)
                    Dim l_oSeries4 As Microsoft.Office.Interop.Excel.Series
                    l_oSeries4 = l_oChart.SeriesCollection(4)

                    l_oChart.Refresh()
                    Call l_TornadoInfo.UpdateTornadoDataLabelPositions(l_oChart, l_oSeries2, l_oSeries3, l_oSeries4)
                Else
                    l_oSeries1 = l_oChart.SeriesCollection("T1")
                    l_oSeries2 = l_oChart.SeriesCollection("T2")
                    l_oSeries3 = l_oChart.SeriesCollection("T3")
                    Dim l_oSeries4 As Microsoft.Office.Interop.Excel.Series
                    Dim l_oSeries5 As Microsoft.Office.Interop.Excel.Series
                    Dim l_oSeries6 As Microsoft.Office.Interop.Excel.Series

                    l_oSeries4 = l_oChart.SeriesCollection("T4")
                    l_oSeries5 = l_oChart.SeriesCollection("T5")
                    l_oSeries6 = l_oChart.SeriesCollection("T6")

                    l_oChart.Refresh()
                    Call l_TornadoInfo.UpdateTornadoDataLabelPositions2(l_oChart, l_oSeries1, l_oSeries2, l_oSeries3, l_oSeries4, l_oSeries5, l_oSeries6)
                End If
                ' The label sizing further down is for the delimiter and scatter series these
                ' variables hold on other charts, not for the tornado's bars.
                l_oSeries1 = Nothing : l_oSeries2 = Nothing : l_oSeries3 = Nothing
            End If

            'Shift category axis title down to bottom
            l_XAxis = l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            ' Puts the category axis title 20 points above the bottom of the chart area. This
            ' overrides the 15 point shift applied to tornado and box-whisker charts above.
            If l_XAxis.HasTitle Then
                l_XAxis.AxisTitle.Top = l_oChart.ChartArea.Height - 20
            End If

            If l_PXGGraph.watermarkText <> String.Empty Then
                Risk_5_Utilities.AddWatermarkToChart(l_oChart, l_PXGGraph.watermarkText)
            End If
        Else
            ' The placeholder is an XY chart with one invisible series whose X values are the
            ' constant array {1}. It has no axes, gridlines, legend, border or fill, so only the
            ' title shows. The title is "Error in Graph" unless an error message was collected.
            l_oChart.ChartType = Excel.XlChartType.xlXYScatter
            CType(l_oChart.SeriesCollection(), Excel.SeriesCollection).NewSeries()
            CType(l_oChart.SeriesCollection(1), Excel.Series).XValues = "={1}"
            XLUtil.XLChartInExcelHelper.PlotArea_Border_SetLineStyle(l_oChart, Excel.Constants.xlNone)
            XLUtil.XLChartInExcelHelper.PlotArea_Interior_SetColorIndex(l_oChart, Excel.Constants.xlNone)
            With l_oChart
                .HasAxis(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary) = False
                .HasAxis(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary) = False
            End With

            With CType(l_oChart.Axes(Excel.XlAxisType.xlCategory), Excel.Axis)
                .HasMajorGridlines = False
                .HasMinorGridlines = False
            End With

            With CType(l_oChart.Axes(Excel.XlAxisType.xlValue), Excel.Axis)
                .HasMajorGridlines = False
                .HasMinorGridlines = False
            End With

            l_oChart.HasLegend = False

            CType(l_oChart.SeriesCollection(1), Excel.Series).Border.LineStyle = Excel.Constants.xlNone
            CType(l_oChart.SeriesCollection(1), Excel.Series).MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleNone

            l_oChart.HasTitle = True

            l_oChart.ChartTitle.Text = "Error in Graph"

            If l_ErrorString <> String.Empty Then
                l_oChart.ChartTitle.Text = l_ErrorString
            End If

        End If

        ' Runs after both branches; each label step acts only if its series was kept above.
        UpdateProgress(7 + l_Curves.Count, GetResourceString("SizingChartComponents", p_GraphObject, Nothing, Nothing))
        ' Places both delimiter line labels above the plot, one entry height of font size + 3 per
        ' displayed delimiter, plus 9 points. Example: plot top 60, font size 8 and 2 delimiters
        ' give 60 - 9 - 22 = 29.
        If l_oSeries1 IsNot Nothing Then
            Dim sEntryHeight As Double = l_PXGGraph.Delimiters.Font.Size + 3
            Dim sTopPos As Double = XLUtil.XLChartInExcelHelper.PlotArea_GetTop(l_oChart) - 9.0#
            sTopPos = sTopPos - l_PXGGraph.Delimiters.NumberOfDisplayedDelimiters * sEntryHeight
            CType(l_oSeries1.DataLabels(1), Excel.DataLabel).Top = sTopPos
            CType(l_oSeries1.DataLabels(2), Excel.DataLabel).Top = sTopPos
        End If

        If l_oSeries2 IsNot Nothing Then
            ' sTopPos holds the plot's right edge here. The two quadrant labels on the XMax side
            ' are placed 40 points left of it.
            Dim sTopPos As Double = XLUtil.XLChartInExcelHelper.PlotArea_GetLeft(l_oChart) + XLUtil.XLChartInExcelHelper.PlotArea_GetWidth(l_oChart)
            CType(l_oSeries2.DataLabels(1), Excel.DataLabel).Left = sTopPos - 40.0#
            CType(l_oSeries2.DataLabels(4), Excel.DataLabel).Left = sTopPos - 40.0#
        End If

        If l_oSeries3 IsNot Nothing Then
            ' The vertical scatter delimiter's label goes 7 points above the plot and 15 points
            ' further left.
            Dim sTopPos As Double = XLUtil.XLChartInExcelHelper.PlotArea_GetTop(l_oChart)
            CType(l_oSeries3.DataLabels(1), Excel.DataLabel).Top = sTopPos - 7.0#
            CType(l_oSeries3.DataLabels(1), Excel.DataLabel).Left -= 15.0#
        End If

        ' Low tick-label position keeps category labels at the bottom of the plot even when the
        ' value axis crosses higher up.
        If l_PXGGraph.GraphType = GraphType.SummaryTrendGraph Or l_PXGGraph.GraphType = GraphType.SummaryBoxWhiskerGraph Then
            With CType(l_oChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
                .TickLabelPosition = Excel.XlTickLabelPosition.xlTickLabelPositionLow
            End With
        End If

        UpdateProgress(8 + l_Curves.Count, GetResourceString("PlacingChart", p_GraphObject, Nothing, Nothing))
        'place chart on sheet

        l_PXGGraph.Dispose()

        ' The PXGGraph is disposed before returning; the chart itself stays on the worksheet.
        Return l_oChart

' Reached only from errors raised after On Error GoTo ErrorHandler, that is from the drawing stage
' onward; earlier errors propagate directly. The chart already added is left on the sheet. The
' PXGGraph is disposed and the error is rethrown as a PalException, carrying the description and
' the original exception.
ErrorHandler:
        If l_PXGGraph IsNot Nothing Then
            l_PXGGraph.Dispose()
            l_PXGGraph = Nothing
        End If

        Throw New Core.PalException(Err.Description, Err.GetException())
    End Function

    ''' <summary>
    ''' Copies display settings from the Graph into a new PXGGraph. When the graph carries
    ''' ErrorText, only the title text is set, apart from zone labels and the watermark, which are
    ''' handled for every graph. Exceptions outside the local Resume Next block reach GraphInExcel's
    ''' On Error Resume Next, which switches to the error placeholder.
    ''' </summary>
    Private Function GraphInExcelGraphProperties(ByVal p_GraphObject As Graph) As PXGGraph
        Dim rV As New PXGGraph(p_GraphObject)
        Dim sLabelCrossingCode As Integer
        Dim z As Integer
        Dim q As Integer
        Dim sTickLabels As String() = Nothing
        Dim NumTickLabels As Integer
        Dim zlbl() As String = Nothing
        Dim numZones As Integer
        Dim j As Integer
        Dim i As Integer
        Dim zlbldot() As String = Nothing
        Dim zlblmin() As Double = Nothing
        Dim zlblmax() As Double = Nothing
        Dim QuadrantPercentages() As Double = Nothing
        Dim GraphMin As Double
        Dim GraphMax As Double
        Dim sLargestX As String = String.Empty
        Dim sLargestY As String = String.Empty

        Dim NumMarkers As Integer
        Dim r As Integer
        Dim sIsHorizontal As Boolean

        If p_GraphObject.ErrorText <> String.Empty Then
            rV.Title.MainText = p_GraphObject.ErrorText
        Else
            rV.GraphType = p_GraphObject.GraphType
            rV.CumulativeDescendingPercentiles = p_GraphObject.CumulativeDescendingPercentiles
            rV.Title.DisplayMainText = p_GraphObject.Title.Visible
            ' Every font copy follows this pattern: a font plus a colour converted to a COM RGB
            ' integer by ColorToCOMRGBInteger with False.
            rV.Title.MainFont.SetExcelFont(p_GraphObject.Title.MainFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.Title.Color, False))
            rV.Title.DescriptionFont.SetExcelFont(p_GraphObject.Title.DescriptionFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.Title.Color, False))

            rV.XAxis.Title.DisplayMainText = p_GraphObject.XAxis.Visible
            rV.XAxis.Title.MainFont.SetExcelFont(p_GraphObject.XAxis.TitleFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.XAxis.Color, False))
            ' An axis title's description text is the scaling label, shown only when the axis
            ' displays its scale factor.
            rV.XAxis.Title.DisplayDescriptionText = p_GraphObject.XAxis.DisplayScaleFactor
            rV.XAxis.DisplayScaleFactor = p_GraphObject.XAxis.DisplayScaleFactor
            rV.XAxis.Title.DescriptionFont.SetExcelFont(p_GraphObject.XAxis.ScaleFactorFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.XAxis.Color, False))

            rV.YAxis.Title.DisplayMainText = p_GraphObject.YAxis.Visible
            rV.YAxis.Title.MainFont.SetExcelFont(p_GraphObject.YAxis.TitleFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.YAxis.Color, False))
            rV.YAxis.Title.DisplayDescriptionText = p_GraphObject.YAxis.DisplayScaleFactor
            rV.YAxis.DisplayScaleFactor = p_GraphObject.YAxis.DisplayScaleFactor
            rV.YAxis.Title.DescriptionFont.SetExcelFont(p_GraphObject.YAxis.ScaleFactorFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.YAxis.Color, False))

            rV.XAxis.DisplayTickLabels = p_GraphObject.XAxis.DisplayTickLabels
            rV.XAxis.TickLabelFont.SetExcelFont(p_GraphObject.XAxis.TickLabelFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.XAxis.Color, False))
            rV.XAxis.ForceXTickLabelHorizontal = p_GraphObject.XAxis.ForceHorizontalTickLabels
            rV.XAxis.DateScaling = p_GraphObject.XAxis.DateScaling

            ' The .NET date code is stored only for date-scaled axes, and GraphInExcel translates
            ' it into DateFormat. The Excel number format is stored in every case.
            If rV.XAxis.DateScaling Then
                rV.XAxis.DateFormatDotNET = p_GraphObject.XAxis.TickLabelExcelNumberFormatString(False)
            End If

            rV.XAxis.ExcelNumberFormat = p_GraphObject.XAxis.TickLabelExcelNumberFormatString(True)

            rV.YAxis.DisplayTickLabels = p_GraphObject.YAxis.DisplayTickLabels
            rV.YAxis.TickLabelFont.SetExcelFont(p_GraphObject.YAxis.TickLabelFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.YAxis.Color, False))
            rV.YAxis.DateScaling = p_GraphObject.YAxis.DateScaling

            If rV.YAxis.DateScaling Then
                rV.YAxis.DateFormatDotNET = p_GraphObject.YAxis.TickLabelExcelNumberFormatString(False)
            End If

            rV.YAxis.ExcelNumberFormat = p_GraphObject.YAxis.TickLabelExcelNumberFormatString(True)

            rV.Title.MainText = p_GraphObject.Title.MainText
            rV.Title.DescriptionText = p_GraphObject.Title.DescriptionText

            ' The description line is switched on only when there is text; otherwise it keeps the
            ' PXGGraph default.
            If rV.Title.DescriptionText <> String.Empty Then
                rV.Title.DisplayDescriptionText = True
            End If

            rV.XAxis.Title.MainText = p_GraphObject.XAxis.TitleText
            rV.XAxis.Title.DescriptionText = p_GraphObject.XAxis.ScalingLabelText
            ' The whole axis title is hidden when there is no main text and no description that
            ' would be shown. Example: empty title text with DisplayScaleFactor False hides both
            ' parts even if a scaling label exists.
            If rV.XAxis.Title.MainText = String.Empty And (rV.XAxis.Title.DescriptionText = String.Empty Or rV.XAxis.DisplayScaleFactor = False) Then
                rV.XAxis.Title.DisplayMainText = False
                rV.XAxis.Title.DisplayDescriptionText = False
            End If

            rV.YAxis.Title.MainText = p_GraphObject.YAxis.TitleText
            rV.YAxis.Title.DescriptionText = p_GraphObject.YAxis.ScalingLabelText
            If rV.YAxis.Title.MainText = String.Empty And (rV.YAxis.Title.DescriptionText = String.Empty Or rV.YAxis.DisplayScaleFactor = False) Then
                rV.YAxis.Title.DisplayMainText = False
                rV.YAxis.Title.DisplayDescriptionText = False
            End If

            ' Trailing spaces are added after the emptiness test, so a blank Y title is still
            ' detected as blank.
            rV.YAxis.Title.MainText &= " "
            rV.YAxis.Title.DescriptionText &= " "

            'get Gridline values
            rV.XAxis.DisplayGridlines = p_GraphObject.XAxis.DisplayGridLines
            rV.YAxis.DisplayGridlines = p_GraphObject.YAxis.DisplayGridLines

            rV.XAxis.Display = p_GraphObject.XAxis.Visible

            rV.YAxis.Display = p_GraphObject.YAxis.Visible

            If p_GraphObject.SecondaryYAxis IsNot Nothing Then
                ' A graph with a secondary Y axis is cast to DistributionGraph here, so that is
                ' the only graph class this path accepts.
                If CType(p_GraphObject, DistributionGraph).SecondaryAxisDisplay <> 0 Then
                    rV.YAxis.DisplayOverlayOnSecondary = True
                End If

                rV.YAxisSecondary.Display = p_GraphObject.SecondaryYAxis.Visible
                rV.YAxisSecondary.Title.DisplayMainText = p_GraphObject.SecondaryYAxis.Visible
                rV.YAxisSecondary.Title.MainFont.SetExcelFont(p_GraphObject.SecondaryYAxis.TitleFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.SecondaryYAxis.Color, False))
                rV.YAxisSecondary.Title.DisplayDescriptionText = p_GraphObject.SecondaryYAxis.DisplayScaleFactor
                rV.YAxisSecondary.DisplayScaleFactor = p_GraphObject.SecondaryYAxis.DisplayScaleFactor
                rV.YAxisSecondary.Title.DescriptionFont.SetExcelFont(p_GraphObject.SecondaryYAxis.ScaleFactorFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.SecondaryYAxis.Color, False))
                rV.YAxisSecondary.DisplayTickLabels = p_GraphObject.SecondaryYAxis.DisplayTickLabels
                rV.YAxisSecondary.TickLabelFont.SetExcelFont(p_GraphObject.SecondaryYAxis.TickLabelFont, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.SecondaryYAxis.Color, False))
                rV.YAxisSecondary.Title.MainText = p_GraphObject.SecondaryYAxis.TitleText
                rV.YAxisSecondary.Title.DescriptionText = p_GraphObject.SecondaryYAxis.ScalingLabelText
                If rV.YAxisSecondary.Title.MainText = String.Empty And (rV.YAxisSecondary.Title.DescriptionText = String.Empty Or rV.YAxisSecondary.DisplayScaleFactor = False) Then
                    rV.YAxisSecondary.Title.DisplayMainText = False
                    rV.YAxisSecondary.Title.DisplayDescriptionText = False
                End If
            End If

            'tab information
            'check for scaling props
            rV.XAxis.LogScale = p_GraphObject.XAxis.LogScale
            rV.YAxis.LogScale = p_GraphObject.YAxis.LogScale

            ' Distribution delimiters are turned off when no curve is delimited.
            If rV.GraphType = GraphType.DistributionGraph Then
                rV.Delimiters.Display = p_GraphObject.Delimiters.Visible

                If CType(p_GraphObject.Delimiters, DistributionDelimiterCollection).NumDelimitedCurves < 1 Then
                    rV.Delimiters.Display = False
                End If
            End If

            ' Box-whisker and both tornado types are bar charts. Every other type, including
            ' unlisted ones, is an XY scatter.
            Select Case rV.GraphType
                Case GraphType.DistributionGraph
                    'histogram
                    rV.XLChartType = Excel.XlChartType.xlXYScatter

                Case GraphType.ScatterGraph
                    rV.XLChartType = Excel.XlChartType.xlXYScatter
                Case GraphType.SummaryTrendGraph
                    rV.XLChartType = Excel.XlChartType.xlXYScatter
                Case GraphType.SummaryBoxWhiskerGraph
                    rV.XLChartType = Excel.Constants.xlBar
                Case GraphType.TornadoGraph
                    rV.XLChartType = Excel.Constants.xlBar
                Case GraphType.TornadoMultiGraph
                    rV.XLChartType = Excel.Constants.xlBar
                Case Else
                    rV.XLChartType = Excel.XlChartType.xlXYScatter
            End Select

            'take care of labels first.
            'at this juncture, do we scale the axis as dates?
            'do we use default dates, or those selected for label?
            'get min max tick delta
            If p_GraphObject.XAxis.DisplayTickLabels Then
                'get tick label string array
                'Convert to point series.
                Select Case rV.GraphType
                    ' Distribution graphs skip tick-label handling. Summary trend graphs use the
                    ' labels from TickLabelText when it returns a positive code; otherwise they
                    ' store the labels "0" to range and hide them. Example: minimum 0 and maximum
                    ' 4 give "0" to "4".
                    Case GraphType.DistributionGraph
                    Case GraphType.SummaryTrendGraph
                        sLabelCrossingCode = p_GraphObject.XAxis.TickLabelText(sTickLabels)

                        If sLabelCrossingCode > 0 Then
                            rV.XAxis.PutTickLabels(sTickLabels)
                        Else
                            'auto labels
                            NumTickLabels = CInt(p_GraphObject.XAxis.Maximum - p_GraphObject.XAxis.Minimum) + 1
                            ReDim sTickLabels(NumTickLabels - 1)
                            For q = 0 To NumTickLabels - 1
                                sTickLabels(q) = CStr(q)
                            Next
                            rV.XAxis.PutTickLabels(sTickLabels)
                            rV.XAxis.DisplayTickLabels = False
                        End If
                    Case GraphType.SummaryBoxWhiskerGraph
                        ' Box-whisker and tornado graphs hide their tick labels when none are
                        ' supplied. Tornados read the Y axis labels into XAxis because their bars
                        ' are horizontal.
                        sLabelCrossingCode = p_GraphObject.XAxis.TickLabelText(sTickLabels)

                        If sLabelCrossingCode > 0 Then
                            rV.XAxis.PutTickLabels(sTickLabels)
                        Else
                            'do nothing
                            rV.XAxis.DisplayTickLabels = False
                        End If
                    Case GraphType.TornadoGraph
                        sLabelCrossingCode = p_GraphObject.YAxis.TickLabelText(sTickLabels)

                        If sLabelCrossingCode > 0 Then
                            rV.XAxis.PutTickLabels(sTickLabels)
                        Else
                            'do nothing
                            rV.XAxis.DisplayTickLabels = False
                        End If
                    Case GraphType.TornadoMultiGraph
                        sLabelCrossingCode = p_GraphObject.YAxis.TickLabelText(sTickLabels)

                        If sLabelCrossingCode > 0 Then
                            rV.XAxis.PutTickLabels(sTickLabels)
                        Else
                            'do nothing
                            rV.XAxis.DisplayTickLabels = False
                        End If
                End Select
            End If

            'take care of box whisker params
            If p_GraphObject.GraphType = GraphType.SummaryBoxWhiskerGraph Then
                ' Copies the centreline and box/whisker range settings used by BoxWhisker2.
                Dim boxWhiskerGraph As SummaryBoxWhiskerGraph = CType(p_GraphObject, SummaryBoxWhiskerGraph)

                rV.BoxWhiskerDisplayCenterlineValues = boxWhiskerGraph.DisplayCenterlineValues
                rV.CenterlineStatistic = boxWhiskerGraph.CenterlineStatistic
                rV.BoxRange = boxWhiskerGraph.BoxRange
                rV.WhiskerRange = boxWhiskerGraph.WhiskerRange
            End If

            'take care of scatter delimeters
            If p_GraphObject.GraphType = GraphType.ScatterGraph Then
                Dim scatterGraph As ScatterGraph = CType(p_GraphObject, ScatterGraph)
                ' The delimited-curve count is capped at the number of curves. Quadrant
                ' percentages and colours are loaded for at most four curves with a data source;
                ' with 6 such curves, only curves 0 to 3 are used. Axis extents then bound the
                ' delimiter lines, and the label size comes from the font size and the quadrant
                ' count.
                rV.ScatterDelimiter.Visible = scatterGraph.Delimiters.Visible
                If scatterGraph.Delimiters.Visible Then
                    Dim scatterDelimiters As ScatterDelimiters = CType(scatterGraph.Delimiters, ScatterDelimiters)
                    rV.ScatterDelimiter.NumDelimitedCurves = scatterDelimiters.NumDelimitedCurves
                    If p_GraphObject.Curves.Count < rV.ScatterDelimiter.NumDelimitedCurves Then
                        rV.ScatterDelimiter.NumDelimitedCurves = p_GraphObject.Curves.Count
                    End If

                    rV.ScatterDelimiter.Color = scatterDelimiters.Color
                    rV.ScatterDelimiter.Font.SetExcelFont(scatterDelimiters.Font, -16777216)
                    rV.ScatterDelimiter.XValue = scatterDelimiters.XValue
                    rV.ScatterDelimiter.YValue = scatterDelimiters.YValue
                    rV.ScatterDelimiter.XValueString = scatterDelimiters.XValueText
                    rV.ScatterDelimiter.YValueString = scatterDelimiters.YValueText
                    Dim perc(rV.ScatterDelimiter.NumDelimitedCurves) As Double
                    Dim bperc(rV.ScatterDelimiter.NumDelimitedCurves) As Double
                    Dim percx(rV.ScatterDelimiter.NumDelimitedCurves) As Double
                    Dim percy(rV.ScatterDelimiter.NumDelimitedCurves) As Double

                    Dim numOfQuads As Integer = Math.Min(p_GraphObject.Curves.CountWithDataSource, 4)

                    For z = 0 To numOfQuads - 1
                        ' QuadrantPercentages holds the percentages in the order top-right, top-left, bottom-left,
                        ' bottom-right.
                        scatterDelimiters.GetQuadrantPercentages(z, QuadrantPercentages)
                        rV.ScatterDelimiter.AddPValueTopRight(QuadrantPercentages(0))
                        rV.ScatterDelimiter.AddPValueTopLeft(QuadrantPercentages(1))
                        rV.ScatterDelimiter.AddPValueBottomLeft(QuadrantPercentages(2))
                        rV.ScatterDelimiter.AddPValueBottomRight(QuadrantPercentages(3))
                        rV.ScatterDelimiter.SetColorOfDisplayedPerc(z, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.Curves(z).Color, False))
                    Next z

                    rV.ScatterDelimiter.XMin = p_GraphObject.XAxis.Minimum
                    rV.ScatterDelimiter.XMax = p_GraphObject.XAxis.Maximum
                    rV.ScatterDelimiter.YMin = p_GraphObject.YAxis.Minimum
                    rV.ScatterDelimiter.YMax = p_GraphObject.YAxis.Maximum

                    rV.ScatterDelimiter.SetLabelWidth(rV.ScatterDelimiter.Font.Size)
                    rV.ScatterDelimiter.SetLabelHeight(rV.ScatterDelimiter.Font.Size, numOfQuads)
                End If
            End If

            'set color of chart
            rV.ChartForegroundColor = Drawing.Color.Black
            ' The default colours are replaced at once by the graph's own colours.
            rV.ChartForegroundColor = p_GraphObject.ForegroundColor
            rV.ChartBackgroundColor = Drawing.Color.White

            rV.ChartBackgroundColor = p_GraphObject.BackgroundColor
            rV.ChartPlotAreaColor = Drawing.Color.White
            rV.ChartPlotAreaColor = p_GraphObject.PlotArea.Color

            If rV.GraphType <> GraphType.TornadoGraph And rV.GraphType <> GraphType.TornadoMultiGraph Then
                ' For non-tornado graphs, a visible legend with height shows unless the info panel
                ' view is "None"; a hidden one shows only for "Statistics". The position defaults
                ' to right and becomes bottom only for a bottom legend. TornadoMulti follows
                ' Legend.Visible, and Tornado does too unless the view is "None".
                If p_GraphObject.Legend.Visible And p_GraphObject.Legend.LayoutRectangle.Height > 0 Then
                    If p_GraphObject.Legend.InfoPanelActiveView <> "None" Then
                        rV.PXGLegend.Display = True
                    Else
                        rV.PXGLegend.Display = False
                    End If
                Else
                    rV.PXGLegend.Display = (p_GraphObject.Legend.InfoPanelActiveView = "Statistics")
                End If

                rV.PXGLegend.Position = PXGLegendPositionType.GraphInExcelLegendPositionRight
                If p_GraphObject.Legend.Position = LegendPosition.Right Then
                    rV.PXGLegend.Position = PXGLegendPositionType.GraphInExcelLegendPositionRight
                End If
                If p_GraphObject.Legend.Position = LegendPosition.Bottom Then
                    rV.PXGLegend.Position = PXGLegendPositionType.GraphInExcelLegendPositionBottom
                End If
            Else
                If rV.GraphType = GraphType.TornadoMultiGraph Then
                    rV.PXGLegend.Display = p_GraphObject.Legend.Visible
                End If

                If rV.GraphType = GraphType.TornadoGraph Then
                    If p_GraphObject.Legend.InfoPanelActiveView <> "None" Then
                        rV.PXGLegend.Display = p_GraphObject.Legend.Visible
                    Else
                        rV.PXGLegend.Display = False
                    End If
                End If
            End If

            ' In this layout block a failing statement is skipped, and the field keeps its earlier
            ' value.
            On Error Resume Next

            ' With a legend in a view other than "Legend" or "StatsLegend", the plot width is 68
            ' percent of the chart width. The height shrinks by 0.95 each for date scaling, an X
            ' title and an X scaling label. Example: all three give 0.95^3 ≈ 0.857 of the layout
            ' height.
            If rV.PXGLegend.Display Then
                If p_GraphObject.Legend.InfoPanelActiveView <> "Legend" And p_GraphObject.Legend.InfoPanelActiveView <> "StatsLegend" Then
                    rV.ChartAreaHeight = p_GraphObject.LayoutRect.Height
                    rV.ChartAreaWidth = p_GraphObject.LayoutRect.Width

                    If rV.GraphType = GraphType.DistributionGraph Then
                        If CType(p_GraphObject.Delimiters, DistributionDelimiterCollection).NumDelimitedCurves > 1 And p_GraphObject.Curves.Count > 1 Then
                            rV.ChartAreaWidth = rV.ChartAreaWidth
                        End If
                    End If

                    Dim PlotHeightFactor As Single = IIf(p_GraphObject.XAxis.DateScaling, 0.95, 1)
                    If p_GraphObject.XAxis.TitleText.Length > 0 Then
                        PlotHeightFactor *= 0.95F
                    End If

                    If p_GraphObject.XAxis.ScalingLabelText.Length > 0 Then
                        PlotHeightFactor *= 0.95F
                    End If

                    rV.PlotAreaHeight = p_GraphObject.PlotArea.LayoutRectangle.Height * PlotHeightFactor
                    rV.PlotAreaWidth = rV.ChartAreaWidth * 0.68
                    rV.PlotAreaTop = p_GraphObject.PlotArea.LayoutRectangle.Top
                    rV.PlotAreaLeft = p_GraphObject.PlotArea.LayoutRectangle.Left
                Else
                    rV.PlotAreaWidth = p_GraphObject.PlotArea.LayoutRectangle.Width
                    rV.PlotAreaTop = p_GraphObject.PlotArea.LayoutRectangle.Top
                    rV.PlotAreaLeft = p_GraphObject.PlotArea.LayoutRectangle.Left
                    rV.PlotAreaHeight = p_GraphObject.PlotArea.LayoutRectangle.Height

                    rV.ChartAreaHeight = p_GraphObject.LayoutRect.Height
                    rV.ChartAreaWidth = p_GraphObject.LayoutRect.Width
                End If
            Else
                ' Without a legend, the plot runs to 20 points short of the right edge. Example:
                ' layout width 600 and plot left 50 give width 530.
                rV.PlotAreaHeight = p_GraphObject.PlotArea.LayoutRectangle.Height
                rV.PlotAreaWidth = p_GraphObject.LayoutRect.Width - p_GraphObject.PlotArea.LayoutRectangle.Left - 20
                rV.PlotAreaTop = p_GraphObject.PlotArea.LayoutRectangle.Top
                rV.PlotAreaLeft = p_GraphObject.PlotArea.LayoutRectangle.Left
                rV.ChartAreaHeight = p_GraphObject.LayoutRect.Height
                rV.ChartAreaWidth = p_GraphObject.LayoutRect.Width
            End If

            If p_GraphObject.Legend IsNot Nothing Then
                ' Outside the "Legend"/"StatsLegend" views, the legend is 85 percent of the plot
                ' height and 15 percent of the chart width, at least 50, right-aligned with 5
                ' points spare. Example: chart width 400 gives width 60 and left 335; width 300
                ' gives 45, raised to 50.
                If p_GraphObject.Legend.InfoPanelActiveView <> "Legend" And p_GraphObject.Legend.InfoPanelActiveView <> "StatsLegend" Then
                    rV.LegendHeight = rV.PlotAreaHeight * 0.85
                    rV.LegendWidth = System.Math.Max(CSng(rV.ChartAreaWidth * 0.15), 50.0F)
                    rV.LegendTop = rV.PlotAreaTop + 20
                    rV.LegendLeft = rV.ChartAreaWidth - rV.LegendWidth - 5
                Else
                    If p_GraphObject.Legend.LayoutRectangle.Width <> 0 Then
                        rV.LegendHeight = p_GraphObject.Legend.LayoutRectangle.Height
                        rV.LegendWidth = p_GraphObject.Legend.LayoutRectangle.Width
                        rV.LegendTop = p_GraphObject.Legend.LayoutRectangle.Top
                        rV.LegendLeft = p_GraphObject.Legend.LayoutRectangle.Left
                    Else
                        ' A zero-width legend rectangle widens the chart by 1.31 and gives the
                        ' plot 0.7821 of it. The legend goes 2 points to the right at 18 percent
                        ' of the plot width. Example: layout width 500 gives chart 655, plot about
                        ' 512.3 and legend about 92.2.
                        rV.ChartAreaWidth = p_GraphObject.LayoutRect.Width * 1.31
                        rV.PlotAreaWidth = rV.ChartAreaWidth * 0.7821
                        rV.LegendLeft = rV.PlotAreaLeft + rV.PlotAreaWidth + 2
                        rV.LegendWidth = rV.PlotAreaWidth * 0.18
                        rV.LegendTop = rV.PlotAreaTop + 50.0#
                        rV.LegendHeight = 100.0#
                    End If
                End If

                If rV.LegendWidth < 50.0# Then
                    rV.LegendWidth = 50.0#
                End If
            End If

            On Error GoTo 0
            rV.XAxis.NumberOfTicks = p_GraphObject.XAxis.NumTicks

            ' Zero ticks means one tick per integer step across the axis, with gridlines off.
            ' Example: 0 to 10 gives 11 ticks.
            If rV.XAxis.NumberOfTicks = 0 Then
                rV.XAxis.NumberOfTicks = CInt(p_GraphObject.XAxis.Maximum - p_GraphObject.XAxis.Minimum) + 1
                rV.XAxis.DisplayGridlines = False
            End If

            rV.YAxis.NumberOfTicks = p_GraphObject.YAxis.NumTicks
            rV.XAxis.Min = p_GraphObject.XAxis.Minimum
            rV.XAxis.Max = p_GraphObject.XAxis.Maximum
            rV.YAxis.Min = p_GraphObject.YAxis.Minimum
            rV.YAxis.Max = p_GraphObject.YAxis.Maximum

            rV.XAxis.ScaleFactor = p_GraphObject.XAxis.ScaleFactor
            rV.YAxis.ScaleFactor = p_GraphObject.YAxis.ScaleFactor

            If p_GraphObject.SecondaryYAxis IsNot Nothing Then
                rV.YAxisSecondary.NumberOfTicks = p_GraphObject.SecondaryYAxis.NumTicks
                rV.YAxisSecondary.Min = p_GraphObject.SecondaryYAxis.Minimum
                rV.YAxisSecondary.Max = p_GraphObject.SecondaryYAxis.Maximum
                rV.YAxisSecondary.ScaleFactor = p_GraphObject.SecondaryYAxis.ScaleFactor
            End If

            ' Layouts are calculated only after all sizes, ranges and tick counts have been set.
            rV.CalculateExcelLayouts()

            If rV.GraphType = GraphType.DistributionGraph Then
                If rV.Delimiters.Display Then
                    ' The number of delimiter lines is capped at the curve count. It drops by one
                    ' if the last delimited curve is not drawn, then is capped at the number of
                    ' drawn curves. Example: 3 delimited curves with curve 2 undrawn gives 2.
                    ' Colours are set by source curve index.
                    Dim sDelimiters As DistributionDelimiterCollection = CType(p_GraphObject.Delimiters, DistributionDelimiterCollection)
                    Dim LeftValue As Double
                    Dim RightValue As Double

                    rV.Delimiters.Font.SetExcelFont(sDelimiters.Font, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.ForegroundColor, False))
                    rV.Delimiters.Color = sDelimiters.Color
                    rV.Delimiters.Display = sDelimiters.Visible

                    sDelimiters.GetXValues(LeftValue, RightValue)
                    rV.Delimiters.XValueLeft = LeftValue
                    rV.Delimiters.XValueRight = RightValue

                    Dim NumLines As Integer = sDelimiters.NumDelimitedCurves
                    Dim DrawnCurveCount As Integer

                    If p_GraphObject.Curves.Count < NumLines Then
                        NumLines = p_GraphObject.Curves.Count
                    End If

                    If p_GraphObject.Curves(NumLines - 1).DrawingCount < 1 Then
                        NumLines -= 1
                    End If

                    DrawnCurveCount = 0
                    For i = 0 To p_GraphObject.Curves.Count - 1
                        If p_GraphObject.Curves(i).DrawingCount >= 1 Then
                            DrawnCurveCount += 1
                        End If
                    Next

                    If NumLines > DrawnCurveCount Then
                        NumLines = DrawnCurveCount
                    End If

                    rV.Delimiters.NumberOfDisplayedDelimiters = NumLines
                    For i = 0 To NumLines - 1
                        If p_GraphObject.Curves(i).DrawingCount >= 1 Then
                            sDelimiters.GetPValues(LeftValue, RightValue, CType(p_GraphObject.Curves(i), DistributedCurve))

                            rV.Delimiters.AddPValueLeft(LeftValue)
                            rV.Delimiters.AddPValueRight(RightValue)
                            rV.Delimiters.SetColorOfDisplayedDelimiters(i, p_GraphObject.Curves(i).Color)
                        End If
                    Next i

                    Dim LeftText As String = String.Empty
                    Dim RightText As String = String.Empty

                    sDelimiters.GetXValueText(LeftText, RightText)

                    rV.Delimiters.TextStringLeft = LeftText
                    rV.Delimiters.TextStringRight = RightText
                End If
            End If

            If rV.GraphType = GraphType.DistributionGraph Then
                ' Each displayed marker copies its anchor, text and associated curve index, or 0
                ' when there is no associated curve. Marker.Display is set True only when at least
                ' one marker is displayed.
                If p_GraphObject.Markers.Visible Then
                    NumMarkers = p_GraphObject.Markers.DisplayedItemCount
                    If NumMarkers > 0 Then
                        'a display item must be a graph marker
                        'then set those fields
                        rV.Marker.Display = True
                        rV.Marker.Font.SetExcelFont(p_GraphObject.Markers.Font, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.Markers.TextColor, False))
                        rV.Marker.Color = p_GraphObject.Markers.BackgroundColor
                        rV.Marker.Orientation = p_GraphObject.Markers.Orientation
                        NumMarkers = p_GraphObject.Markers.DisplayedItemCount

                        Dim vX(NumMarkers) As Double
                        Dim vY(NumMarkers) As Double
                        Dim SLabel(NumMarkers) As String

                        For i = 0 To NumMarkers - 1
                            rV.Marker.Xin(i, p_GraphObject.Markers.DisplayedItem(i).XAnchor)
                            rV.Marker.Yin(i, p_GraphObject.Markers.DisplayedItem(i).YAnchor)
                            rV.Marker.LabelsIn(i, p_GraphObject.Markers.DisplayedItem(i).MarkerText)

                            If p_GraphObject.Markers.DisplayedItem(i).AssociatedCurve IsNot Nothing Then
                                rV.Marker.CurveIndexIn(i, p_GraphObject.Markers.DisplayedItem(i).AssociatedCurve.Index)
                            Else
                                rV.Marker.CurveIndexIn(i, 0)
                            End If
                        Next
                    Else
                        rV.Marker.Display = False
                    End If
                End If
            End If

            If rV.GraphType = GraphType.TornadoGraph Or rV.GraphType = GraphType.TornadoMultiGraph Then
                ' Tornado markers are copied the same way as distribution markers, apart from
                ' orientation.
                If p_GraphObject.Markers.Visible Then
                    NumMarkers = p_GraphObject.Markers.DisplayedItemCount
                    If NumMarkers > 0 Then
                        'a display item must be a graph marker
                        'then set those fields
                        rV.Marker.Display = True
                        rV.Marker.Font.SetExcelFont(p_GraphObject.Markers.Font, Core.ColorUtil.ColorToCOMRGBInteger(p_GraphObject.Markers.TextColor, False))
                        rV.Marker.Color = p_GraphObject.Markers.BackgroundColor
                        NumMarkers = p_GraphObject.Markers.DisplayedItemCount

                        Dim vX(NumMarkers) As Double
                        Dim vY(NumMarkers) As Double
                        Dim SLabel(NumMarkers) As String

                        For i = 0 To NumMarkers - 1
                            rV.Marker.Xin(i, p_GraphObject.Markers.DisplayedItem(i).XAnchor)
                            rV.Marker.Yin(i, p_GraphObject.Markers.DisplayedItem(i).YAnchor)
                            rV.Marker.LabelsIn(i, p_GraphObject.Markers.DisplayedItem(i).MarkerText)

                            If p_GraphObject.Markers.DisplayedItem(i).AssociatedCurve IsNot Nothing Then
                                rV.Marker.CurveIndexIn(i, p_GraphObject.Markers.DisplayedItem(i).AssociatedCurve.Index)
                            Else
                                rV.Marker.CurveIndexIn(i, 0)
                            End If
                        Next
                    Else
                        rV.Marker.Display = False
                    End If
                End If
            End If

        End If

        ' Zone labels are handled even when the graph carries ErrorText. The arrays have numZones
        ' + 1 slots, and each slot j below numZones is passed to ZoneLabelGetInfo, so the last
        ' slot stays empty.
        If rV.GraphType = GraphType.SummaryTrendGraph Then
            If p_GraphObject.XAxis.DisplayZoneLabels Then
                numZones = p_GraphObject.XAxis.ZoneLabelCount
                If numZones > 0 Then
                    rV.XAxis.DisplayZoneLabels = True
                    ReDim zlbl(numZones)
                    ReDim zlbldot(numZones)
                    ReDim zlblmin(numZones)
                    ReDim zlblmax(numZones)
                    For j = 0 To numZones - 1
                        p_GraphObject.XAxis.ZoneLabelGetInfo(j, zlbl(j), zlbldot(j), zlblmin(j), zlblmax(j))
                    Next j

                    'this is the information that the Tab information needs to continue
                    rV.XAxis.PutZoneLabels(zlbl)
                    rV.XAxis.PutZoneLabelsSmall(zlbldot)
                    rV.XAxis.PutZoneLabelsMin(zlblmin)
                    rV.XAxis.PutZoneLabelsMax(zlblmax)
                Else
                    rV.XAxis.DisplayZoneLabels = False
                End If
            Else
                rV.XAxis.DisplayZoneLabels = False
            End If
        End If

        ' The watermark text is copied whether or not the graph has an error.
        rV.watermarkText = p_GraphObject.PlotArea.WatermarkText

        GraphInExcelGraphProperties = rV
    End Function

End Module
