' Builds the Excel charts for risk-analysis reports: stress-comparison columns, histograms,
' cumulative curves, box-and-whisker plots, spider charts, tornado bars and plain scatter charts.
' Each builder adds a chart shape anchored at a cell, clears and restyles it through
' ResetPlotArea, adds series bound to worksheet ranges, rounds the axis scales with SetAxisBounds
' and finishes with AddWatermark. The box-whisker and spider builders first write their own data
' table at the report page's current cell and return that range through p_TableRange. Delimiter
' markers on histogram and single CDF charts read back the finished axis scales, so they are added
' only after the bounds are set.
Imports System.Runtime.InteropServices
Imports MsoChartFieldType = Microsoft.Office.Core.MsoChartFieldType
Imports MsoGradientStyle = Microsoft.Office.Core.MsoGradientStyle
Imports MsoTextOrientation = Microsoft.Office.Core.MsoTextOrientation
Imports MsoThemeColorIndex = Microsoft.Office.Core.MsoThemeColorIndex
Imports MsoTriState = Microsoft.Office.Core.MsoTriState
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.Excel.XlAxisType
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil

''' <summary>
''' Shared chart builders with no instance state; the only thing kept between calls is the static
''' color table in ThemeColorForCurve.
''' </summary>
Public Class AdvancedToolsGraphs
    ''' <summary>
    ''' Default chart size in points passed to Shapes.AddChart; the tornado and what-if spider
    ''' charts multiply the height by 1.3 when they carry more than 15 items.
    ''' </summary>
    Friend Const STANDARD_CHART_WIDTH As Double = 428
    Friend Const STANDARD_CHART_HEIGHT As Double = 300
    Friend Const NUMBER_OF_ROWS_FOR_GRAPH As Integer = 22
    Private Const DEFAULT_CURVE_WEIGHT As Double = 1.25

    ''' <summary>
    ''' Draws one clustered-column series of p_ValuesRange against p_LabelsRange. When
    ''' p_BaseSimulationIndex is positive, that bar is recolored and a dotted line at its value is
    ''' drawn across all categories. Data labels taken from cells need both p_DataLabelsRange and
    ''' Excel major version 15 or later.
    ''' </summary>
    Friend Shared Sub CreateStressComparisonChart(p_Context As RiskContext, p_AnchorCell As Range, p_LabelsRange As Range, p_ValuesRange As Range,
                                                  p_MainTitle As String, p_Subtitle As String, p_MinValue As Double, p_MaxValue As Double,
                                                  p_ChangeFromBaseline As Boolean, p_DataSeriesNameComparison As String, Optional p_BaseSimulationIndex As Integer = -1,
                                                  Optional p_DataSeriesNameBaseLine As String = Nothing, Optional p_DataLabelsRange As Range = Nothing)
        Dim valueColor = RGB(128, 0, 0) ' dark red
        ' valueColor marks the base simulation's bar and the baseline; barColor is used for every
        ' other bar and for the label text.
        Dim barColor = RGB(51, 51, 153)

        'Create the chart with default size and color scheme
        Dim chartShape = p_AnchorCell.Worksheet.Shapes.AddChart(XlChartType.xlColumnClustered, p_AnchorCell.Left, p_AnchorCell.Top, STANDARD_CHART_WIDTH, STANDARD_CHART_HEIGHT)
        Dim newChart = chartShape.Chart
        ' ResetPlotArea runs before any series is added because it deletes every series already in
        ' the chart, including any that Excel placed there when the shape was created, and it
        ' switches the axis titles on.
        ResetPlotArea(newChart, True)
        ' xlMove lets the chart travel with the cells when rows or columns are inserted above or
        ' beside it, without being resized by them.
        chartShape.Placement = XlPlacement.xlMove

        Dim title = newChart.ChartTitle
        ' The title holds the main title and the subtitle on two lines joined by CR LF.
        ' Characters(start) with start = main title length + 1 selects from the line break to the
        ' end, so only the subtitle becomes 8-point and not bold. Example: main title "Profit" (6
        ' characters) gives start 7, the CR.
        title.Characters().Text = p_MainTitle & vbCrLf & p_Subtitle
        Dim subtitleFont = title.Characters(p_MainTitle.Length + 1).Font
        subtitleFont.Bold = False
        subtitleFont.Size = 8

        With newChart
            .HasLegend = False

            ' The series is built by hand rather than from source data, so its name, categories
            ' and values are exactly the given ranges.
            With CType(.SeriesCollection(), SeriesCollection).NewSeries()
                .Name = p_DataSeriesNameComparison
                .XValues = p_LabelsRange
                .Values = p_ValuesRange

                .Border.Color = barColor
                .Interior.Color = barColor
                ' Gives the bars a diagonal one-color gradient of degree 0.25; the same call is
                ' repeated for the base bar so that both kinds of bar shade alike.
                .Fill.OneColorGradient(MsoGradientStyle.msoGradientDiagonalDown, 1, 0.25)

                ' Points are 1-based, so the test > 0 also treats the default -1 and 0 as having
                ' no base simulation; the same guard controls the baseline series further down.
                If p_BaseSimulationIndex > 0 Then
                    'Format the base simulation's bar in its own color.
                    With CType(.Points(p_BaseSimulationIndex), Point)
                        .Border.Color = valueColor
                        .Interior.Color = valueColor
                        .Fill.OneColorGradient(MsoGradientStyle.msoGradientDiagonalDown, 1, 0.25)
                    End With
                End If

                ' Cell-sourced label text relies on a chart field that is only used from major
                ' version 15 onward; older versions get no data labels at all.
                If p_DataLabelsRange IsNot Nothing AndAlso p_Context.ExcelMajorVersion >= 15 Then
                    'These displayed values come from the cells at p_DataLabelsRange. We only want to see the value, not the underlying cell.
                    .ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowValue, LegendKey:=False, AutoText:=True)
                    Dim seriesLabels = CType(.DataLabels(), DataLabels)
                    Dim dataLabelsRangeAddress = p_DataLabelsRange.Address(External:=True)

                    With seriesLabels
                        ' ApplyDataLabels first creates the label objects. The value part is then
                        ' hidden and the range field inserted in its place, and ShowRange switches
                        ' that field on.
                        .ShowValue = False

                        .Format.TextFrame2.TextRange.InsertChartField(MsoChartFieldType.msoChartFieldRange, dataLabelsRangeAddress, 0)
                        .ShowRange = True

                        ' Label size shrinks as the bar count grows: 18 or more points get 7, 16
                        ' or 17 get 8, and 15 or fewer keep 9.
                        Dim numDataPoints = p_ValuesRange.Cells.Count
                        Dim labelFontSize As Integer = 9
                        If numDataPoints > 17 Then
                            labelFontSize = 7
                        ElseIf numDataPoints > 15 Then
                            labelFontSize = 8
                        End If
                        .Font.Size = labelFontSize

                        .Font.Color = barColor
                        .Font.Background = XlBackground.xlBackgroundTransparent
                        .Font.Bold = True
                        .HorizontalAlignment = XlHAlign.xlHAlignCenter
                        .VerticalAlignment = XlVAlign.xlVAlignCenter
                        .Position = XlDataLabelPosition.xlLabelPositionOutsideEnd
                        .Orientation = XlOrientation.xlHorizontal
                    End With
                End If
            End With
        End With

        'Make the clusters a little wider
        CType(newChart.ChartGroups(1), ChartGroup).GapWidth = 75

        ' Added after the bars so it is drawn last and sits on top of them; it reuses the category
        ' labels so each point of the line lines up with a bar.
        If p_BaseSimulationIndex > 0 Then
            'Add comparison line (draw this last to draw it on top of the bars)
            With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
                .Name = p_DataSeriesNameBaseLine
                .XValues = p_LabelsRange
                'Just fill the values range with whatever value is in the comparison cell
                Dim comparisonCellAddress = XLRange.Cell(p_ValuesRange, p_BaseSimulationIndex).Address(False, False)
                Dim allValuesString = String.Join(p_Context.ExcelLocalization.ListSeparator,
                                                  Enumerable.Repeat(comparisonCellAddress, p_ValuesRange.Cells.Count))
                .Values = p_ValuesRange.Worksheet.Range(allValuesString)
                ' Only this series is switched to a line; the chart itself stays a column chart,
                ' so the result is a combined chart.
                .ChartType = XlChartType.xlLine
                .Border.Color = valueColor
                .Border.Weight = XlBorderWeight.xlThin
                .Border.LineStyle = XlLineStyle.xlDot
            End With
        End If

        'Remove the axis titles and the category gridlines
        With CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
            .HasTitle = False
            .HasMajorGridlines = False
            ' A low tick label position keeps the category labels at the bottom edge even when
            ' values go negative and the axis crosses above them.
            .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionLow
        End With
        ' The value axis call below aims for at most 12 intervals, forces zero into the range only
        ' for change-from-baseline charts, and leaves the crossing point at Excel's default.
        CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis).HasTitle = False

        'Get nice min and max values
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis), p_MinValue, p_MaxValue, 12, p_ChangeFromBaseline, False)
        ' The watermark goes last because its text boxes are placed from the final plot area
        ' position and size.
        AddWatermark(p_Context, newChart)
    End Sub

    ''' <summary>
    ''' Draws a histogram as two XY series. A fill series gets 100% minus error bars, so each of its
    ''' points becomes a vertical stroke down to zero, and an outline curve is drawn over it. Two
    ''' delimiter markers read from p_DelimitersRange and a 5%/90%/5% bar are added at the top.
    ''' p_CurveIndex picks the theme color and transparency shared by both series and the delimiter
    ''' bar.
    ''' </summary>
    Friend Shared Sub CreateHistogramChart(p_Context As RiskContext, p_AnchorCellForChart As Range, p_ChartTitle As String,
                                           p_OutlineDomainRange As Range, p_OutlineValuesRange As Range, p_OutlineDataSeriesName As String,
                                           p_FillDomainRange As Range, p_FillValuesRange As Range, p_FillDataSeriesName As String,
                                           p_MinDomain As Double, p_MaxDomain As Double, p_MinValue As Double, p_MaxValue As Double,
                                           p_CurveIndex As Integer, p_OutputNumberFormatter As DistributionNumberFormatter, p_DelimitersRange As Range)
        'Create the chart with default size and color scheme
        Dim chartShape = p_AnchorCellForChart.Worksheet.Shapes.AddChart(XlChartType.xlXYScatterLinesNoMarkers, p_AnchorCellForChart.Left, p_AnchorCellForChart.Top, STANDARD_CHART_WIDTH, STANDARD_CHART_HEIGHT)
        Dim newChart = chartShape.Chart
        ResetPlotArea(newChart, True)
        chartShape.Placement = XlPlacement.xlMove
        ' Example: curve index 8 gives the third accent color (8 Mod 6 = 2) and transparency 0.1
        ' (8 \ 6 = 1).
        Dim colorIndex As MsoThemeColorIndex = ThemeColorForCurve(p_CurveIndex)
        Dim transparency As Single = TransparencyForCurve(p_CurveIndex)

        'Add the fills
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = p_FillDataSeriesName
            .XValues = p_FillDomainRange
            .Values = p_FillValuesRange
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            .Format.Line.Visible = MsoTriState.msoFalse
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludeMinusValues, XlErrorBarType.xlErrorBarTypePercent, 100)
            With .ErrorBars
                .EndStyle = XlEndStyleCap.xlNoCap
                .Format.Line.Weight = 2!
                ' The fill strokes are always fainter than the outline: transparency t maps to 0.7
                ' + 0.3t, so 0 gives 0.7 and 0.2 gives 0.76, while the outline keeps t.
                .Format.Line.Transparency = 0.3! * transparency + 0.7!
                .Format.Line.ForeColor.ObjectThemeColor = colorIndex
            End With
        End With

        'Add the outline on top of the fills
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = p_OutlineDataSeriesName
            .XValues = p_OutlineDomainRange
            .Values = p_OutlineValuesRange
            .Format.Line.Weight = 1.25!
            .Format.Line.Transparency = transparency
            .Format.Line.ForeColor.ObjectThemeColor = colorIndex
        End With

        'Set domain and range of the chart
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis), p_MinDomain, p_MaxDomain, p_SetCrossingPoint:=True)
        ' Both axis bounds must be final before AddDelimiters, which reads MinimumScale and
        ' MaximumScale back from these axes to place and size its labels.
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis), p_MinValue, p_MaxValue, p_SetCrossingPoint:=True)

        'Set the title and remove the legend
        newChart.ChartTitle.Characters().Text = p_ChartTitle

        With CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
            .HasTitle = False

            ' Tick labels on the x axis use the output's own Excel number format so they read like
            ' the values in the report.
            Dim numberFormat = p_OutputNumberFormatter.ExcelNumberFormatEquivalent(0)
            .TickLabels.NumberFormat = numberFormat
        End With

        CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis).HasTitle = False

        'Remove the legend
        newChart.HasLegend = False
        ' AddDelimiters runs before AddSpaceForDelimiters: the label widths come from
        ' PlotArea.InsideWidth and the axis scales, and the later shift changes only the plot's
        ' top and height, so those widths stay valid.
        AddDelimiters(p_Context, newChart, p_DelimitersRange, colorIndex, transparency)
        AddSpaceForDelimiters(newChart)
        AddWatermark(p_Context, newChart)
    End Sub

    ''' <summary>
    ''' Builds a statistics table for each simulation result at the report page's current cell, then
    ''' plots it as a box-and-whisker chart whose series all refer back into that table. Boxes and
    ''' whiskers are error bars hung from invisible series at the median, Q1 and Q3, outliers become
    ''' marker series, and simulation names label the mean markers. The table range is returned in
    ''' p_TableRange, and the current cell is advanced past it plus one blank row.
    ''' </summary>
    Friend Shared Sub CreateBoxWhiskerChart(p_Context As RiskContext,
        p_ReportPage As ExcelReportWorksheet, p_AnchorCellForChart As Range, p_ChartTitle As String, p_SimulationNames As String(),
        p_OutputSimulationResults As SimulatedResult(), p_OutputNumberFormatter As DistributionNumberFormatter,
        ByRef p_TableRange As Range)
        ' Row offsets inside the table: row 0 holds the headers y1 to yn, rows 1 to 10 hold the
        ' statistics named here, and outlier rows start at 11. Rows 7 to 10 hold differences used
        ' as error bar lengths, not positions.
        Const MEAN_ROW As Integer = 1
        Const MIN_WHISKER_ROW As Integer = 2
        Const Q1_ROW As Integer = 3
        Const MEDIAN_ROW As Integer = 4
        Const Q3_ROW As Integer = 5
        Const MAX_WHISKER_ROW As Integer = 6
        Const LOWER_WHISKER_HEIGHT_ROW As Integer = 7
        Const LOWER_BOX_HEIGHT_ROW As Integer = 8
        Const UPPER_BOX_HEIGHT_ROW As Integer = 9
        Const UPPER_WHISKER_HEIGHT_ROW As Integer = 10
        ' Rows 2 to 6, from the minimum whisker to the maximum whisker, share the percentile
        ' number format.
        Const NUMBER_OF_PERCENTILES_IN_TABLE As Integer = 5

        ' At least one result is needed, because the Max calls over the outlier arrays further
        ' down throw on an empty sequence.
        Dim numDataSeries As Integer = p_OutputSimulationResults.Length
        Dim strings As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.AdvancedTools,
                                                                   "AdvancedTools_Chart_BoxWhisker")

        'Extract the needed statistics and build a table of whisker and outlier values.
        Dim mean(numDataSeries - 1) As Double
        Dim minWhisker(numDataSeries - 1) As Double
        Dim q25(numDataSeries - 1) As Double
        Dim median(numDataSeries - 1) As Double
        Dim q75(numDataSeries - 1) As Double
        Dim maxWhisker(numDataSeries - 1) As Double
        Dim mildOutliers(numDataSeries - 1)() As Double
        Dim extremeOutliers(numDataSeries - 1)() As Double
        Dim minValue As Double = Double.PositiveInfinity
        Dim maxValue As Double = Double.NegativeInfinity

        ' These probabilities go to PtoX in a single call, and the results come back in this order
        ' as Q1, median and Q3.
        Dim whiskerProbabilities() As Double = {0.25, 0.5, 0.75}

        For dataSeries As Integer = 0 To numDataSeries - 1
            Dim simulationResult As SimulatedResult = p_OutputSimulationResults(dataSeries)

            mean(dataSeries) = simulationResult.Statistic(DistributionStatistic.Mean, Double.NaN)

            Dim quartiles() As Double = simulationResult.PtoX(whiskerProbabilities)
            Dim quartileLowerFence As Double = quartiles(0)
            median(dataSeries) = quartiles(1)
            Dim quartileUpperFence As Double = quartiles(2)
            q25(dataSeries) = quartileLowerFence
            q75(dataSeries) = quartileUpperFence

            ' The fences sit 1.5 and 3 interquartile widths outside the quartiles. Example: Q1 =
            ' 10 and Q3 = 20 give width 10, so extreme outliers lie below -20, mild ones below -5,
            ' mild ones above 35 and extreme ones above 50.
            Dim quartileWidth As Double = quartileUpperFence - quartileLowerFence
            Dim extremeOutlierThreshold As Double = quartileLowerFence - 3 * quartileWidth
            Dim mildOutlierThreshold As Double = quartileLowerFence - 1.5 * quartileWidth
            Dim mildSideOutlierThreshold As Double = quartileUpperFence + 1.5 * quartileWidth
            Dim extremeSideOutlierThreshold As Double = quartileUpperFence + 3 * quartileWidth

            ' The scans below treat samples as sorted in ascending order, as do samples(0) and
            ' Last() where the overall minimum and maximum are taken further down.
            Dim samples() As Double = simulationResult.GetSamples(False, True, True)

            ' Four scans find index borders: from the low end past the extreme and then the mild
            ' outliers, and from the high end in the same way. Each mild scan starts where its
            ' extreme scan stopped, so the bands never overlap.
            Dim iExtremeOutlierEdgeLow As Integer = 0
            While iExtremeOutlierEdgeLow < samples.Length AndAlso samples(iExtremeOutlierEdgeLow) < extremeOutlierThreshold
                iExtremeOutlierEdgeLow += 1
            End While

            Dim iMildOutlierEdgeLow As Integer = iExtremeOutlierEdgeLow
            While iMildOutlierEdgeLow < samples.Length AndAlso samples(iMildOutlierEdgeLow) < mildOutlierThreshold
                iMildOutlierEdgeLow += 1
            End While

            Dim iExtremeOutlierEdgeHigh As Integer = samples.Length - 1
            While iExtremeOutlierEdgeHigh >= 0 AndAlso samples(iExtremeOutlierEdgeHigh) > extremeSideOutlierThreshold
                iExtremeOutlierEdgeHigh -= 1
            End While

            Dim iMildOutlierEdgeHigh As Integer = iExtremeOutlierEdgeHigh
            While iMildOutlierEdgeHigh >= 0 AndAlso samples(iMildOutlierEdgeHigh) > mildSideOutlierThreshold
                iMildOutlierEdgeHigh -= 1
            End While

            ' The whiskers are the most extreme samples still inside the mild fences. If every
            ' sample on one side is an outlier, the index runs off the array and the whisker
            ' becomes NaN, which is later written as #N/A.
            minWhisker(dataSeries) = If(iMildOutlierEdgeLow < samples.Length, samples(iMildOutlierEdgeLow), Double.NaN)
            maxWhisker(dataSeries) = If(iMildOutlierEdgeHigh >= 0, samples(iMildOutlierEdgeHigh), Double.NaN)

            ' Example with 100 samples, low edges 2 and 5, and high edges 97 and 94: the extreme
            ' outliers are samples 0–1 and 98–99, and the mild ones are samples 2–4 and 95–97.
            extremeOutliers(dataSeries) = samples.Take(iExtremeOutlierEdgeLow).Concat(samples.Skip(iExtremeOutlierEdgeHigh + 1)).ToArray()
            mildOutliers(dataSeries) = samples.Skip(iExtremeOutlierEdgeLow).Take(iMildOutlierEdgeLow - iExtremeOutlierEdgeLow) _
                                              .Concat(samples.Skip(iMildOutlierEdgeHigh + 1).Take(iExtremeOutlierEdgeHigh - iMildOutlierEdgeHigh)) _
                .ToArray()

            ' minValue and maxValue stay at plus and minus infinity only if every series is empty;
            ' SetAxisBounds then returns early and Excel's automatic scale stays.
            If samples.Length > 0 Then
                minValue = Math.Min(minValue, samples(0))
                maxValue = Math.Max(maxValue, samples.Last())
            End If
        Next

        ' Outlier rows are sized to the series with the most outliers of each kind, and shorter
        ' columns leave blank cells. Example: mild counts 3 and 1 and extreme counts 0 and 2 give
        ' mild rows 11–13, extreme rows 14–15 and lastDataRow 15, so the table is 16 rows by 3
        ' columns.
        Dim numInnerOutliers As Integer = mildOutliers.Max(Function(xs) xs.Length)
        Dim numOuterOutliers As Integer = extremeOutliers.Max(Function(xs) xs.Length)
        Dim mildOutliersRow As Integer = UPPER_WHISKER_HEIGHT_ROW + 1
        Dim extremeOutliersRow As Integer = mildOutliersRow + numInnerOutliers
        Dim lastDataRow As Integer = extremeOutliersRow + numOuterOutliers - 1
        ' The Resize counts are 1 + the last index because VB array bounds are inclusive:
        ' tableValues(lastDataRow, numDataSeries) has lastDataRow + 1 rows and numDataSeries + 1
        ' columns, which matches tableRange for the single Value2 write.
        Dim tableRange As Range = XLRange.Resize(p_ReportPage.CurrentCell, 1 + lastDataRow, 1 + numDataSeries)

        Dim tableValues(lastDataRow, numDataSeries) As Object
        p_ReportPage.FormatTable(tableRange, True, 1, 1, False)
        ' Advancing by the row count plus one leaves a blank row before whatever the report writes
        ' next.
        p_ReportPage.AdvanceCurrentCell(tableValues.GetLength(0) + 1, 0)

        tableValues(MEAN_ROW, 0) = p_Context.EnumString(DistributionStatistic.Mean, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(MIN_WHISKER_ROW, 0) = strings.ResourceString("RowHeader_MinWhisker", Nothing, Nothing, Nothing)
        tableValues(Q1_ROW, 0) = FormatUtil.FormatPercentileLabel(0.25, False)
        tableValues(MEDIAN_ROW, 0) = p_Context.EnumString(DistributionStatistic.Median, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(Q3_ROW, 0) = FormatUtil.FormatPercentileLabel(0.75, False)
        tableValues(MAX_WHISKER_ROW, 0) = strings.ResourceString("RowHeader_MaxWhisker", Nothing, Nothing, Nothing)
        tableValues(LOWER_WHISKER_HEIGHT_ROW, 0) = strings.ResourceString("RowHeader_LowerWhiskerLength", Nothing, Nothing, Nothing)
        tableValues(LOWER_BOX_HEIGHT_ROW, 0) = strings.ResourceString("RowHeader_LowerBoxLength", Nothing, Nothing, Nothing)
        tableValues(UPPER_BOX_HEIGHT_ROW, 0) = strings.ResourceString("RowHeader_UpperBoxLength", Nothing, Nothing, Nothing)
        tableValues(UPPER_WHISKER_HEIGHT_ROW, 0) = strings.ResourceString("RowHeader_UpperWhiskerLength", Nothing, Nothing, Nothing)
        ' Outlier headers are written only when their block has rows; otherwise the index would
        ' coincide with the next block or fall outside the array.
        If numInnerOutliers > 0 Then tableValues(mildOutliersRow, 0) = strings.ResourceString("RowHeader_MildOutliers", Nothing, Nothing, Nothing)
        If numOuterOutliers > 0 Then tableValues(extremeOutliersRow, 0) = strings.ResourceString("RowHeader_ExtremeOutliers", Nothing, Nothing, Nothing)

        For dataSeries As Integer = 0 To numDataSeries - 1
            ' The header cells "y1", "y2" and so on are text. Excel places text x values of a
            ' scatter series at positions 1, 2, 3…, so series k sits at position k.
            tableValues(0, 1 + dataSeries) = "y" & (dataSeries + 1)
            tableValues(MEAN_ROW, 1 + dataSeries) = DoubleToExcel(mean(dataSeries))
            tableValues(MIN_WHISKER_ROW, 1 + dataSeries) = DoubleToExcel(minWhisker(dataSeries))
            tableValues(Q1_ROW, 1 + dataSeries) = DoubleToExcel(q25(dataSeries))
            tableValues(MEDIAN_ROW, 1 + dataSeries) = DoubleToExcel(median(dataSeries))
            tableValues(Q3_ROW, 1 + dataSeries) = DoubleToExcel(q75(dataSeries))
            tableValues(MAX_WHISKER_ROW, 1 + dataSeries) = DoubleToExcel(maxWhisker(dataSeries))
            ' The length rows store differences so that custom error bars can use them directly.
            ' Example: Q1 25, median 30, Q3 40 and whiskers 5 and 60 give 20, 5, 10 and 20.
            tableValues(LOWER_WHISKER_HEIGHT_ROW, 1 + dataSeries) = DoubleToExcel(q25(dataSeries) - minWhisker(dataSeries))
            tableValues(LOWER_BOX_HEIGHT_ROW, 1 + dataSeries) = DoubleToExcel(median(dataSeries) - q25(dataSeries))
            tableValues(UPPER_BOX_HEIGHT_ROW, 1 + dataSeries) = DoubleToExcel(q75(dataSeries) - median(dataSeries))
            tableValues(UPPER_WHISKER_HEIGHT_ROW, 1 + dataSeries) = DoubleToExcel(maxWhisker(dataSeries) - q75(dataSeries))

            For i As Integer = 0 To mildOutliers(dataSeries).Length - 1
                tableValues(mildOutliersRow + i, 1 + dataSeries) = DoubleToExcel(mildOutliers(dataSeries)(i))
            Next

            For i As Integer = 0 To extremeOutliers(dataSeries).Length - 1
                tableValues(extremeOutliersRow + i, 1 + dataSeries) = DoubleToExcel(extremeOutliers(dataSeries)(i))
            Next
        Next

        ' A single array write fills the whole table in one COM call, including the blank cells
        ' left where a series has fewer outliers.
        tableRange.Value2 = tableValues

        'Format values
        XLRange.Offset(XLRange.Resize(tableRange, 1, numDataSeries), MEAN_ROW, 1) _
            .NumberFormat = p_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Mean)
        ' Each format block is offset one column to skip the row headers: the mean row, then the
        ' five position rows starting at the minimum whisker, then the four length rows starting
        ' at row 7.
        XLRange.Offset(XLRange.Resize(tableRange, NUMBER_OF_PERCENTILES_IN_TABLE, numDataSeries), MIN_WHISKER_ROW, 1) _
            .NumberFormat = p_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Percentile)
        XLRange.Offset(XLRange.Resize(tableRange, 4, numDataSeries), LOWER_WHISKER_HEIGHT_ROW, 1) _
            .NumberFormat = p_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Range)

        ' Skipped when there are no outliers, since the block would otherwise be a zero-row range.
        If numInnerOutliers + numOuterOutliers > 0 Then
            XLRange.Offset(XLRange.Resize(tableRange, (numInnerOutliers + numOuterOutliers), numDataSeries), mildOutliersRow, 1) _
               .NumberFormat = p_OutputNumberFormatter.ExcelNumberFormatEquivalent(0)
        End If

        ' Covers rows 1 through lastDataRow of the value columns, which is everything except the
        ' header row and the row-header column.
        XLRange.Offset(XLRange.Resize(tableRange, lastDataRow, numDataSeries), 1, 1) _
            .HorizontalAlignment = XlHAlign.xlHAlignRight

        'Create the chart
        Dim chartShape = p_AnchorCellForChart.Worksheet.Shapes.AddChart(XlChartType.xlXYScatterLinesNoMarkers,
                                                                        p_AnchorCellForChart.Left, p_AnchorCellForChart.Top,
                                                                        STANDARD_CHART_WIDTH, STANDARD_CHART_HEIGHT)
        Dim newChart = chartShape.Chart
        ResetPlotArea(newChart, True)
        chartShape.Placement = XlPlacement.xlMove

        ' The layout scales with the number of boxes: more boxes get a smaller axis margin,
        ' thinner bars, smaller labels and a smaller top margin. Example: 14 series give minimum
        ' 0.3, box weight 13, label size 8 and margin 1.44; 20 series give 0.3, 12, 6 and 0.
        Dim categoryAxisMinimum As Double = If(numDataSeries > 10, 0.3, 0.5)
        Dim boxLineWeight As Single = If(numDataSeries > 17, 12.0!, If(numDataSeries > 12, 13.0!, If(numDataSeries > 11, 15.0!, 17.0!)))
        Dim labelFontSize As Double = If(numDataSeries > 17, 6.0, If(numDataSeries > 11, 8.0, If(numDataSeries > 9, 9.0, 10.0)))
        Dim labelMarginTop As Single = If(numDataSeries > 15, 0.0!, If(numDataSeries > 12, 1.44!, 2.88!))

        'Remove the category axis and set its range around the boxes
        With CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
            .HasMajorGridlines = False
            .HasMinorGridlines = False
            ' The axis is deleted from view but its scale is still set; the range from the minimum
            ' to n + 0.5 leaves space around box positions 1 to n.
            .Delete()
            .MinimumScale = categoryAxisMinimum
            .MaximumScale = numDataSeries + 0.5
        End With

        ' headerRow is the y1 to yn cells, which serve as the X values of every box, whisker and
        ' mean series.
        Dim headerRow As Range = XLRange.Offset(XLRange.Resize(tableRange, 1, numDataSeries), 0, 1)

        'Add an invisible series at the median with error bars down to Q1 to draw the lower box.
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = strings.ResourceString("DataSeriesName_LowerBox", Nothing, Nothing, Nothing)
            .XValues = headerRow
            ' Plotted at the median with no line or marker, so only the error bar shows. Together
            ' with the upper-box series, each box is made of two thick bars that meet at the
            ' median in different color indices.
            .Values = XLRange.Offset(headerRow, MEDIAN_ROW, 0)
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            .Format.Line.Visible = MsoTriState.msoFalse
            ' Custom error bars take a plus amount and then a minus amount. Here the plus amount
            ' is 0 and the minus amount is the lower-box row, so the bar spans from the median
            ' down to Q1.
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludeMinusValues, XlErrorBarType.xlErrorBarTypeCustom, 0, XLRange.Offset(headerRow, LOWER_BOX_HEIGHT_ROW, 0))
            With .ErrorBars
                .Border.ColorIndex = 5
                .Format.Line.Weight = boxLineWeight
                .Format.Line.Transparency = 0.3
                .EndStyle = XlEndStyleCap.xlNoCap
            End With
        End With

        'Add an invisible series at the median with error bars up to Q3 to draw the upper box.
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = strings.ResourceString("DataSeriesName_UpperBox", Nothing, Nothing, Nothing)
            .XValues = headerRow
            .Values = XLRange.Offset(headerRow, MEDIAN_ROW, 0)
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            .Format.Line.Visible = MsoTriState.msoFalse
            ' Only the plus amount is given, the upper-box row, so the bar spans from the median
            ' up to Q3.
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludePlusValues, XlErrorBarType.xlErrorBarTypeCustom, XLRange.Offset(headerRow, UPPER_BOX_HEIGHT_ROW, 0))
            With .ErrorBars
                .Border.ColorIndex = 3
                .Format.Line.Weight = boxLineWeight
                .Format.Line.Transparency = 0.3
                .EndStyle = XlEndStyleCap.xlNoCap
            End With
        End With

        'Add invisible error bars that show the lower whisker and use it to draw a line from Q1 down to the lower whisker.
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = strings.ResourceString("DataSeriesName_LowerWhisker", Nothing, Nothing, Nothing)
            .XValues = headerRow
            ' Anchored at Q1, with the lower-whisker length as the minus amount, so a thin line of
            ' default weight is drawn down to the minimum whisker.
            .Values = XLRange.Offset(headerRow, Q1_ROW, 0)
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            .Format.Line.Visible = MsoTriState.msoFalse
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludeMinusValues, XlErrorBarType.xlErrorBarTypeCustom, 0, XLRange.Offset(headerRow, LOWER_WHISKER_HEIGHT_ROW, 0))
            .ErrorBars.EndStyle = XlEndStyleCap.xlNoCap
        End With

        'Add invisible error bars that show the upper whisker and use it to draw a line from Q3 to the upper whisker.
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = strings.ResourceString("DataSeriesName_UpperWhisker", Nothing, Nothing, Nothing)
            .XValues = headerRow
            ' Anchored at Q3, with the upper-whisker length as the plus amount, so the line
            ' reaches up to the maximum whisker.
            .Values = XLRange.Offset(headerRow, Q3_ROW, 0)
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            .Format.Line.Visible = MsoTriState.msoFalse
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludePlusValues, XlErrorBarType.xlErrorBarTypeCustom, XLRange.Offset(headerRow, UPPER_WHISKER_HEIGHT_ROW, 0))
            .ErrorBars.EndStyle = XlEndStyleCap.xlNoCap
        End With

        'Add mean to chart
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = p_Context.EnumString(DistributionStatistic.Mean, False, Nothing, Nothing, Nothing, Nothing, Nothing)
            .XValues = headerRow
            .Values = XLRange.Offset(headerRow, MEAN_ROW, 0)
            .Format.Line.Visible = MsoTriState.msoFalse
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleX
            .MarkerForegroundColorIndex = CType(9, XlColorIndex)
            .HasDataLabels = True
            ' Labels are set point by point in series order, so p_SimulationNames needs at least
            ' as many entries as there are results; the index is offset by 1 because points are
            ' 1-based.
            For dataSeries As Integer = 0 To numDataSeries - 1
                CType(.Points(dataSeries + 1), Point).DataLabel.Text = p_SimulationNames(dataSeries)
            Next

            With CType(.DataLabels(), DataLabels)
                .AutoScaleFont = False
                .Font.Size = labelFontSize
                .Position = XlDataLabelPosition.xlLabelPositionLeft
                .Orientation = XlOrientation.xlUpward
                ' MarginTop on TextFrame2 is only set from major version 15 onward; older versions
                ' keep the default margin.
                If p_Context.ExcelMajorVersion >= 15 Then .Format.TextFrame2.MarginTop = labelMarginTop
            End With
        End With

        'Add outliers to chart
        For dataSeries As Integer = 0 To numDataSeries - 1
            Dim numMildOutliers As Integer = mildOutliers(dataSeries).Length
            If numMildOutliers > 0 Then
                With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
                    .Name = strings.ResourceString("DataSeriesName_MildOutliers", p_SimulationNames(dataSeries), Nothing, Nothing)
                    ' The X values are a literal array of 1.0 + index, matching the position of
                    ' the series' text header, so all outliers of series k stack vertically over
                    ' box k.
                    .XValues = Enumerable.Repeat(1.0 + dataSeries, numMildOutliers).ToArray()
                    ' The values point at the top of that series' mild-outlier block and span only
                    ' as many rows as it has, so the blank cells below are not plotted.
                    .Values = XLRange.Offset(XLRange.Resize(tableRange, numMildOutliers, 1), mildOutliersRow, 1 + dataSeries)
                    .Format.Line.Visible = MsoTriState.msoFalse
                    .MarkerStyle = XlMarkerStyle.xlMarkerStyleSquare
                    .MarkerForegroundColorIndex = CType(9, XlColorIndex)
                    .MarkerBackgroundColorIndex = XlColorIndex.xlColorIndexNone
                End With
            End If

            Dim numExtremeOutliers As Integer = extremeOutliers(dataSeries).Length
            If numExtremeOutliers > 0 Then
                With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
                    .Name = strings.ResourceString("DataSeriesName_ExtremeOutliers", p_SimulationNames(dataSeries), Nothing, Nothing)
                    .XValues = Enumerable.Repeat(1.0 + dataSeries, numExtremeOutliers).ToArray()
                    .Values = XLRange.Offset(XLRange.Resize(tableRange, numExtremeOutliers, 1), extremeOutliersRow, 1 + dataSeries)
                    .Format.Line.Visible = MsoTriState.msoFalse
                    .MarkerStyle = XlMarkerStyle.xlMarkerStyleSquare
                    .MarkerForegroundColorIndex = CType(9, XlColorIndex)
                    ' Mild outliers have no marker background, so they show as hollow squares,
                    ' while extreme outliers are filled and half transparent, which tells the two
                    ' kinds apart.
                    .MarkerBackgroundColorIndex = CType(9, XlColorIndex)
                    .Format.Fill.BackColor.RGB = RGB(0, 0, 0)
                    .Format.Fill.Transparency = 0.5
                End With
            End If
        Next

        ' minValue and maxValue come from all samples, outliers included, so every plotted point
        ' fits on the value axis.
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis), minValue, maxValue, p_SetCrossingPoint:=True)
        newChart.HasLegend = False
        newChart.ChartTitle.Characters().Text = p_ChartTitle
        CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis).HasTitle = False
        With CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis)
            .HasTitle = False
            .TickLabels.NumberFormat = p_OutputNumberFormatter.ExcelNumberFormatEquivalent(0)
        End With

        AddWatermark(p_Context, newChart)

        ' Assigned only at the end, so if any step above throws, the caller's variable is left as
        ' it was.
        p_TableRange = tableRange
    End Sub

    ''' <summary>
    ''' Draws one cumulative curve, with p_YValuesRange on the x axis against the probabilities in
    ''' p_PValues on a fixed 0-to-1 value axis. The chart is titled with the series name and gets
    ''' the same delimiter markers and top bar as the histogram.
    ''' </summary>
    Friend Shared Sub CreateCDFChartSingle(p_Context As RiskContext, p_AnchorCellForChart As Range, p_DataSeriesName As String,
                                           p_YValuesRange As Range, p_PValues As Range, p_MinY As Double, p_MaxY As Double,
                                           p_CurveIndex As Integer, p_OutputNumberFormatter As DistributionNumberFormatter, p_DelimitersRange As Range)
        'Create the chart with default size and color scheme
        Dim chartShape = p_AnchorCellForChart.Worksheet.Shapes.AddChart(XlChartType.xlXYScatterLinesNoMarkers, p_AnchorCellForChart.Left, p_AnchorCellForChart.Top, STANDARD_CHART_WIDTH, STANDARD_CHART_HEIGHT)
        Dim newChart = chartShape.Chart
        ResetPlotArea(newChart, True)
        chartShape.Placement = XlPlacement.xlMove
        Dim colorIndex As MsoThemeColorIndex = ThemeColorForCurve(p_CurveIndex)
        Dim transparency As Single = TransparencyForCurve(p_CurveIndex)

        'Add the outline
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = p_DataSeriesName
            .XValues = p_YValuesRange
            .Values = p_PValues
            .Format.Line.Weight = 1.25!
            .Format.Line.Transparency = transparency
            .Format.Line.ForeColor.ObjectThemeColor = colorIndex
        End With

        'Set domain and range of the chart
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis), p_MinY, p_MaxY, p_SetCrossingPoint:=True)
        ' Example, taking OrderOfMagnitude(1) as 0: SetAxisBounds starts from a unit of 1, drops
        ' to 0.1 because 1/1 < 1.7, counts 10 units, doubles the unit to 0.2 because 10 > 6, and
        ' ends with 0 to 1 in steps of 0.2.
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis), 0, 1, p_SetCrossingPoint:=True)

        'Set the title and remove the legend
        newChart.ChartTitle.Characters().Text = p_DataSeriesName

        With CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
            .HasTitle = False
            Dim numberFormat = p_OutputNumberFormatter.ExcelNumberFormatEquivalent(0)
            .TickLabels.NumberFormat = numberFormat
        End With

        CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis).HasTitle = False

        'Remove the legend
        newChart.HasLegend = False
        AddDelimiters(p_Context, newChart, p_DelimitersRange, colorIndex, transparency)
        AddSpaceForDelimiters(newChart)
        AddWatermark(p_Context, newChart)
    End Sub

    ''' <summary>
    ''' Draws one cumulative curve per entry: p_DataRanges(i)(0) gives the x values and
    ''' p_DataRanges(i)(1) the probabilities, so each inner array needs both. Curves are colored by
    ''' index unless p_SetColors is False, which leaves Excel's default colors. A legend on the
    ''' right lists the curves.
    ''' </summary>
    Friend Shared Sub CreateCDFChartOverlaid(p_Context As RiskContext, p_AnchorCellForChart As Range,
                                             p_ChartName As String, p_DataRanges As Range()(), p_DataSeriesNames As String(),
                                             p_MinY As Double, p_MaxY As Double, p_OutputNumberFormatter As DistributionNumberFormatter,
                                             Optional p_SetColors As Boolean = True,
                                             Optional p_HorizontalAxisTitle As String = Nothing, Optional p_VerticalAxisTitle As String = Nothing)
        'Create the chart with default size and color scheme
        Dim chartShape = p_AnchorCellForChart.Worksheet.Shapes.AddChart(XlChartType.xlXYScatterLinesNoMarkers, p_AnchorCellForChart.Left, p_AnchorCellForChart.Top, STANDARD_CHART_WIDTH, STANDARD_CHART_HEIGHT)
        Dim newChart = chartShape.Chart
        ResetPlotArea(newChart, True)
        chartShape.Placement = XlPlacement.xlMove

        Dim numItems As Integer = p_DataRanges.Length

        'Add the curves
        For i As Integer = 0 To numItems - 1
            With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
                .Name = p_DataSeriesNames(i)
                .XValues = p_DataRanges(i)(0)
                .Values = p_DataRanges(i)(1)
                .Format.Line.Weight = 1.25
                If p_SetColors Then
                    .Format.Line.Transparency = TransparencyForCurve(i)
                    .Format.Line.ForeColor.ObjectThemeColor = ThemeColorForCurve(i)
                End If
            End With
        Next

        'Set domain and range of the chart
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis), p_MinY, p_MaxY, 5, p_SetCrossingPoint:=True)
        ' The x axis call just above aims for at most 5 intervals, and the probability axis uses
        ' the default of 6.
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis), 0, 1, p_SetCrossingPoint:=True)

        'Set the title
        newChart.ChartTitle.Characters().Text = p_ChartName

        With CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
            ' A given title replaces the text of the title that ResetPlotArea turned on; otherwise
            ' the title is removed.
            If p_HorizontalAxisTitle IsNot Nothing Then
                .AxisTitle.Characters().Text = p_HorizontalAxisTitle
            Else
                .HasTitle = False
            End If
            Dim numberFormat = p_OutputNumberFormatter.ExcelNumberFormatEquivalent(0)
            .TickLabels.NumberFormat = numberFormat
        End With

        With CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis)
            If p_VerticalAxisTitle IsNot Nothing Then
                .AxisTitle.Characters().Text = p_VerticalAxisTitle
            Else
                .HasTitle = False
            End If
        End With

        newChart.HasLegend = True
        With newChart.Legend
            .AutoScaleFont = False
            ' The legend font shrinks as the curve count grows: up to 15 curves get 8, 16 get 7,
            ' 17 get 6, and each further curve takes 0.5 off, down to a floor of 1. Example: 20
            ' curves give 6 - 1.5 = 4.5.
            .Font.Size = If(numItems > 16, Math.Max(1.0, 6.0 - 0.5 * (numItems - 17)), If(numItems > 15, 7, 8))
            .Position = XlLegendPosition.xlLegendPositionRight
            .Border.LineStyle = XlLineStyle.xlLineStyleNone
        End With
        AddWatermark(p_Context, newChart)
    End Sub

    ''' <summary>
    ''' Writes an XY table of the spider data at the report page's current cell, then plots each
    ''' entry as its own scatter line from that table. Each entry of p_ChartData is a series name
    ''' with (x, y) pairs, and series may differ in length. The axes are padded by 5% of the data
    ''' spread before rounding, and the table range comes back through p_TableRange.
    ''' </summary>
    Public Shared Sub CreateSpiderChart(
                                        p_Context As RiskContext,
                                        p_ReportPage As ExcelReportWorksheet,
                                        p_AnchorCellForChart As Range,
                                        p_ChartData As List(Of Tuple(Of String, Tuple(Of Double, Double)())),
                                        p_ChartTitle As String,
                                        p_HorizontalAxisTitle As String,
                                        p_VerticalAxisTitle As String,
                                        p_FormatVerticalAxisLabelsAsPercent As Boolean,
                                        p_XColumnName As String,
                                        p_YColumnName As String,
                                        p_YValuesNumberFormatLocal As String,
                                        ByRef p_TableRange As Range
                                        )

        Dim numDataSeries = p_ChartData.Count
        ' The longest series sets the table height; at least one series is needed, because Max
        ' throws on an empty list.
        Dim numDataPoints = p_ChartData.Max(Function(t) t.Item2.Length)

        'The code below builds an x,y table in which each x,y data series is listed side-by-side,
        'i.e., in format XY-XY-XY.

        Dim myXYdata As Range = Nothing
        Dim myObjectArray(,) As Object = Nothing
        ' Layout: row 0 holds the series names, row 1 the column names, and rows 2 onward the
        ' pairs, with series k in columns 2k and 2k + 1. Example: 3 series of up to 5 points give
        ' a table of 7 rows by 6 columns.
        myXYdata = XLRange.Resize(p_ReportPage.CurrentCell, 2 + numDataPoints, 2 * numDataSeries)

        ' Bounds are inclusive: 1 + numDataPoints gives numDataPoints + 2 rows and 2n - 1 gives 2n
        ' columns, the same shape as myXYdata.
        myObjectArray = New Object(1 + numDataPoints, (2 * numDataSeries) - 1) {}

        p_ReportPage.FormatTable(myXYdata, True, 2, 0, False)
        ' Advancing by the row count plus one leaves a blank row after the table.
        p_ReportPage.AdvanceCurrentCell(myObjectArray.GetLength(0) + 1, 0)

        'go column by column creating X, Y series and writing the data beginning in row 1
        For dataSeries = 0 To numDataSeries - 1

            myObjectArray(0, 2 * dataSeries) = p_ChartData(dataSeries).Item1
            myObjectArray(1, 2 * dataSeries) = p_XColumnName
            myObjectArray(1, 2 * dataSeries + 1) = p_YColumnName

            ' Shorter series leave their lower array slots as Nothing, so the chart ranges below
            ' end in blank cells for them.
            For PointCount = 0 To p_ChartData(dataSeries).Item2.Count - 1
                myObjectArray(2 + PointCount, (2 * dataSeries)) = DoubleToExcel(p_ChartData(dataSeries).Item2(PointCount).Item1)
                myObjectArray(2 + PointCount, 2 * dataSeries + 1) = DoubleToExcel(p_ChartData(dataSeries).Item2(PointCount).Item2)
            Next
        Next

        myXYdata.Value2 = myObjectArray

        'Merge titles
        Dim DataTitleRowCells = XLRange.Resize(myXYdata, 1, 2)
        ' A two-cell block over each pair's name cell is merged, so the series name spans its X
        ' and Y columns.
        For dataSeries = 0 To numDataSeries - 1
            XLRange.Offset(DataTitleRowCells, 0, 2 * dataSeries).Merge()
        Next

        'Right align the values
        XLRange.Offset(XLRange.Resize(myXYdata, numDataPoints, 2 * numDataSeries), 2, 0).HorizontalAlignment = XlHAlign.xlHAlignRight

        'Create the chart with default size and color scheme
        Dim chartShape = p_AnchorCellForChart.Worksheet.Shapes.AddChart(XlChartType.xlXYScatterLinesNoMarkers, p_AnchorCellForChart.Left, p_AnchorCellForChart.Top, STANDARD_CHART_WIDTH, STANDARD_CHART_HEIGHT)
        Dim newChart = chartShape.Chart
        ResetPlotArea(newChart, True)
        chartShape.Placement = XlPlacement.xlMove
        'Add the series
        Dim tempYvalue As Range = XLRange.Offset(XLRange.Resize(myXYdata, numDataPoints, 1), 2, 0)

        ' tempYvalue is the data part of the first X column; it is offset by 2k for the X values
        ' and by 2k + 1 for the Y values of series k.
        For dataSeries = 0 To numDataSeries - 1
            With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
                .Name = p_ChartData(dataSeries).Item1
                .XValues = XLRange.Offset(tempYvalue, 0, 2 * dataSeries)
                .Values = XLRange.Offset(tempYvalue, 0, 2 * dataSeries + 1)
                .Format.Line.Weight = 1.25
                ' The Y number format is applied to the table cells here as well as to the value
                ' axis below.
                XLRange.Offset(tempYvalue, 0, 2 * dataSeries + 1).NumberFormatLocal = p_YValuesNumberFormatLocal
            End With
        Next

        ' The bounds read p_ChartData directly rather than the table, and NaN coordinates count as
        ' 0 so they cannot spoil Min and Max.
        Dim minXValue As Double = p_ChartData.Min(Function(t) t.Item2.Min(Function(p) If(Double.IsNaN(p.Item1), 0, p.Item1)))
        Dim maxXValue As Double = p_ChartData.Max(Function(t) t.Item2.Max(Function(p) If(Double.IsNaN(p.Item1), 0, p.Item1)))
        Dim minYValue As Double = p_ChartData.Min(Function(t) t.Item2.Min(Function(p) If(Double.IsNaN(p.Item2), 0, p.Item2)))
        Dim maxYValue As Double = p_ChartData.Max(Function(t) t.Item2.Max(Function(p) If(Double.IsNaN(p.Item2), 0, p.Item2)))
        Dim spreadOfX As Double = maxXValue - minXValue
        Dim spreadOfY As Double = maxYValue - minYValue

        ' The padding is 5% of the spread on each side when the spread is positive. Example: x
        ' from 10 to 50 becomes 8 to 52 before SetAxisBounds rounds it. A zero spread is left
        ' unpadded, so SetAxisBounds sees max equal to min, returns early, and the axis keeps
        ' Excel's automatic scale.
        Dim paddingValueX = If(spreadOfX = 0, 0.1, spreadOfX * 0.05)
        Dim paddingValueY = If(spreadOfY = 0, 0.1, spreadOfY * 0.05)

        If spreadOfX > 0 Then
            minXValue -= paddingValueX
            maxXValue += paddingValueX
        End If

        If spreadOfY > 0 Then
            minYValue -= paddingValueY
            maxYValue += paddingValueY
        End If

        ' The x axis allows up to 8 intervals, the y axis the default 6.
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis), minXValue, maxXValue, 8, p_SetCrossingPoint:=True)
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis), minYValue, maxYValue, p_SetCrossingPoint:=True)

        'Set the title
        newChart.ChartTitle.Characters().Text = p_ChartTitle

        With CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
            ' The axis title can be set directly because ResetPlotArea turned HasTitle on for both
            ' axes.
            .AxisTitle.Characters().Text = p_HorizontalAxisTitle

            If p_FormatVerticalAxisLabelsAsPercent Then
                .TickLabels.NumberFormatLocal = "0%"
            End If
        End With

        With CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis)
            .AxisTitle.Characters().Text = p_VerticalAxisTitle
            .TickLabels.NumberFormatLocal = p_YValuesNumberFormatLocal
        End With

        newChart.HasLegend = True
        With newChart.Legend
            .AutoScaleFont = False
            .Font.Size = If(numDataSeries > 16, 6.0 - 0.5 * (numDataSeries - 17), If(numDataSeries > 15, 7, 8))
            .Position = XlLegendPosition.xlLegendPositionRight
            .Border.LineStyle = XlLineStyle.xlLineStyleNone
        End With
        AddWatermark(p_Context, newChart)

        p_TableRange = myXYdata
    End Sub

    ''' <summary>
    ''' Unlike CreateSpiderChart, this reads an existing table passed in p_TableRange instead of
    ''' writing one. From row 3 on, a non-empty cell in the first column starts a new input group,
    ''' and the blank-name rows that follow join it. Each group becomes one series, with X from
    ''' column 7 and Y from column 10 when percent formatting is asked for, else column 8. At most
    ''' p_ChartData.Count series are added, and p_ChartData otherwise serves only the axis bounds.
    ''' </summary>
    Public Shared Sub CreateSpiderChartForWhatIfAnalysis(p_Context As RiskContext,
        p_ReportPage As ExcelReportWorksheet, p_AnchorCellForChart As Range, p_ChartData As List(Of Tuple(Of String, Tuple(Of Double, Double)())),
        p_ChartTitle As String, p_HorizontalAxisTitle As String, p_VerticalAxisTitle As String,
        p_FormatVerticalAxisLabelsAsPercent As Boolean,
        p_XColumnName As String, p_YColumnName As String, p_XValuesNumberFormatLocal As String, p_YValuesNumberFormatLocal As String,
        ByRef p_TableRange As Range)
        'This code paints a chart that can have more than one line per data series.
        Dim numDataSeries = p_ChartData.Count
        Dim chartHeightMultiplier As Double = 1

        If (numDataSeries > 15) Then
            chartHeightMultiplier = 1.3
        End If

        'Create the chart with default size and color scheme
        Dim chartShape = p_AnchorCellForChart.Worksheet.Shapes.AddChart(XlChartType.xlXYScatterLinesNoMarkers, p_AnchorCellForChart.Left, p_AnchorCellForChart.Top, STANDARD_CHART_WIDTH, STANDARD_CHART_HEIGHT * chartHeightMultiplier)

        Dim newChart = chartShape.Chart
        ResetPlotArea(newChart, True)
        chartShape.Placement = XlPlacement.xlMove

        ' Column indices are relative to p_TableRange, since the row ranges passed on are rows of
        ' that table.
        Dim yColumnIndex As Integer = If(p_FormatVerticalAxisLabelsAsPercent, 10, 8)
        Dim currentInputName = String.Empty

        Dim xyStartRows As New List(Of Excel.Range)
        Dim xyNameCells As New List(Of Excel.Range)

        Dim namesAdded As Integer = 0

        ' Example: names in rows 3 and 6 with blanks in rows 4, 5 and 7 give a series from rows
        ' 3–5 when row 6 is reached, and a series from rows 6–7 after the loop.
        For rowIndex As Integer = 3 To p_TableRange.Rows.Count
            Dim firstCellInRowToAdd = CType(p_TableRange.Cells(rowIndex, 1), Excel.Range)
            Dim nameCellInRowToAdd As Object = firstCellInRowToAdd.Value2

            If rowIndex > 2 Then 'Leaving out header
                If nameCellInRowToAdd IsNot Nothing AndAlso Not String.IsNullOrEmpty(nameCellInRowToAdd.ToString) Then
                    ' A new name flushes the group collected so far. The name cell passed is still
                    ' the previous group's, since the new one is appended only afterwards.
                    If xyStartRows.Count > 0 AndAlso namesAdded < numDataSeries Then
                        AddSeriesToChartWithRanges(newChart, currentInputName, xyStartRows, xyNameCells.Last(), 7, yColumnIndex)
                        namesAdded += 1
                        xyStartRows.Clear()
                    End If

                    If namesAdded < numDataSeries Then
                        currentInputName = nameCellInRowToAdd.ToString
                        xyStartRows.Add(CType(p_TableRange.Rows(rowIndex), Excel.Range))
                        xyNameCells.Add(firstCellInRowToAdd)
                    End If
                ElseIf Not String.IsNullOrEmpty(currentInputName) AndAlso namesAdded < numDataSeries Then
                    ' Blank-name rows count only after a first name has been seen and while the
                    ' series limit is not yet reached.
                    xyStartRows.Add(CType(p_TableRange.Rows(rowIndex), Excel.Range))
                End If
            End If
        Next

        ' Flushes the last group, which no following name row closes.
        If xyStartRows.Count > 0 AndAlso namesAdded < numDataSeries Then
            AddSeriesToChartWithRanges(newChart, currentInputName, xyStartRows, xyNameCells.Last(), 7, yColumnIndex)
            namesAdded += 1
        End If

        Dim minXValue As Double = p_ChartData.Min(Function(t) t.Item2.Min(Function(p) If(Double.IsNaN(p.Item1), 0, p.Item1)))
        Dim maxXValue As Double = p_ChartData.Max(Function(t) t.Item2.Max(Function(p) If(Double.IsNaN(p.Item1), 0, p.Item1)))

        Dim minYValue As Double = p_ChartData.Min(Function(t) t.Item2.Min(Function(p) If(Double.IsNaN(p.Item2), 0, p.Item2)))
        Dim maxYValue As Double = p_ChartData.Max(Function(t) t.Item2.Max(Function(p) If(Double.IsNaN(p.Item2), 0, p.Item2)))
        Dim spreadOfX As Double = maxXValue - minXValue
        Dim spreadOfY As Double = maxYValue - minYValue

        Dim paddingValueX = If(spreadOfX = 0, 0.1, spreadOfX * 0.05)
        Dim paddingValueY = If(spreadOfY = 0, 0.1, spreadOfY * 0.05)

        If spreadOfX > 0 Then
            minXValue -= paddingValueX
            maxXValue += paddingValueX
        End If

        If spreadOfY > 0 Then
            minYValue -= paddingValueY
            maxYValue += paddingValueY
        End If

        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis), minXValue, maxXValue, 8, p_SetCrossingPoint:=True)
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis), minYValue, maxYValue, p_SetCrossingPoint:=True)

        'Set the title
        newChart.ChartTitle.Characters().Text = p_ChartTitle

        With CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
            .AxisTitle.Characters().Text = p_HorizontalAxisTitle

            .TickLabels.NumberFormatLocal = p_XValuesNumberFormatLocal
        End With

        With CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis)
            .AxisTitle.Characters().Text = p_VerticalAxisTitle
            .TickLabels.NumberFormatLocal = p_YValuesNumberFormatLocal
        End With

        newChart.HasLegend = True
        With newChart.Legend
            .AutoScaleFont = False

            ' Above 16 series the legend font is 11 - n/4, but not below 5: 20 series give 6, and
            ' 24 or more give 5.
            .Font.Size = If(numDataSeries > 16, Math.Max(CDbl(5), 11 - 0.25 * CDbl(numDataSeries)), If(numDataSeries > 15, 7, 8))
            .Position = XlLegendPosition.xlLegendPositionRight
            .Border.LineStyle = XlLineStyle.xlLineStyleNone

            'Move the legend up and make it taller
            .Top -= 25
            .Height += 30
        End With

        AddWatermark(p_Context, newChart)
    End Sub

    ''' <summary>
    ''' Adds one scatter line from a group of rows, with X and Y each spanning the given column from
    ''' the first row to the last. Nothing is added for an empty group or an empty name.
    ''' </summary>
    Private Shared Sub AddSeriesToChartWithRanges(targetChart As Chart,
                                                  inputName As String,
                                                  rows As List(Of Excel.Range),
                                                  nameCell As Excel.Range,
                                                  xColIndex As Integer,
                                                  yColIndex As Integer)

        If Not rows.Count = 0 AndAlso Not String.IsNullOrEmpty(inputName) Then
            Dim sheet = rows.Item(0).Worksheet
            'Create the address for the xRange:
            Dim xRangeAddress As String = BuildRangeAddress(rows, xColIndex)
            Dim xRange = sheet.Range(xRangeAddress)
            Dim yRangeAddress As String = BuildRangeAddress(rows, yColIndex)
            Dim yRange = sheet.Range(yRangeAddress)

            With CType(targetChart.SeriesCollection(), SeriesCollection).NewSeries()
                ' The name is a formula that points at the name cell with its sheet and workbook,
                ' so the legend follows that cell's text.
                .Name = "=" & nameCell.Address(External:=True)
                .XValues = xRange
                .Values = yRange
                .Format.Line.Weight = 1.25
            End With
        End If
    End Sub

    ''' <summary>
    ''' Only the first and last rows matter: the address is one contiguous block between them,
    ''' relative and without a sheet name, so it must be resolved on the rows' own worksheet.
    ''' Example: rows 3–5 of a table starting in column A, with column index 7, give "G3:G5". An
    ''' empty list gives an empty string.
    ''' </summary>
    Private Shared Function BuildRangeAddress(rows As List(Of Excel.Range), colIndex As Integer) As String
        If rows.Count = 0 Then
            Return String.Empty
        End If

        Dim startCell As Excel.Range = CType(rows.Item(0).Cells.Item(1, colIndex), Excel.Range)
        Dim endCell As Excel.Range = CType(rows(rows.Count - 1).Cells.Item(1, colIndex), Excel.Range)

        Return startCell.Address(False, False) & ":" & endCell.Address(False, False)
    End Function

    ''' <summary>
    ''' Draws a tornado chart as horizontal bars: for each item, a thick semi-transparent error bar
    ''' spans from its minimum to its maximum and is labeled at both ends. An optional base value
    ''' adds a dotted vertical line with a labeled marker on a hidden secondary axis. Large value
    ''' ranges get their tick labels scaled to thousands, millions and so on, with a matching axis
    ''' title.
    ''' </summary>
    Public Shared Sub CreateTornadoChart(p_Context As RiskContext,
                                         p_AnchorCellForChart As Range,
                                         p_ChartTitle As String,
                                         p_ValuesAxisTitle As String,
                                         p_ValuesNumberFormatLocal As String,
                                         p_MinValue As Double,
                                         p_MaxValue As Double,
                                         p_NumItems As Integer,
                                         p_LabelsRange As Range,
                                         p_MinimumRange As Range,
                                         p_MaximumRange As Range,
                                         p_WidthRange As Range,
                                         Optional p_BaseValue As Double = Double.MinValue,
                                         Optional p_BaseValueLabel As String = Nothing,
                                         Optional p_BaseValueFormatted As String = Nothing
                                         )

        Dim chartHeightMultiplier As Double = 1

        ' The height grows by 30% for more than 15 items, counted from the cells of
        ' p_MaximumRange.
        If (p_MaximumRange.Count > 15) Then
            chartHeightMultiplier = 1.3
        End If

        'Create a new chart shape
        Dim chartShape = p_AnchorCellForChart.Worksheet.Shapes.AddChart(XlChartType.xlBarClustered,
                                                     p_AnchorCellForChart.Left, p_AnchorCellForChart.Top,
                                                     STANDARD_CHART_WIDTH, STANDARD_CHART_HEIGHT * chartHeightMultiplier)
        Dim newChart = chartShape.Chart
        ResetPlotArea(newChart, True)
        chartShape.Placement = XlPlacement.xlMove

        Dim errorBarThickness As Single

        ' The bar thickness in points depends on the item count and gets thinner as items get more
        ' numerous. p_NumItems must be at least 1, since it indexes the 20-entry table from 0.
        ' Example: 6 items use entry 5, 27 points; above 20 items a flat 8 is used.
        If p_NumItems > 20 Then
            errorBarThickness = 8.0
        Else
            Dim thicknesses As Single() = {40.0, 40.0, 40.0, 40.0, 31.5, 27.0, 24.5, 22.5, 20.5, 18.5, 17.0, 16.0, 14.5, 13.5, 13.0, 12.0, 11.0, 10.5, 10.0,
                9.0}
            errorBarThickness = thicknesses(p_NumItems - 1)
        End If

        ' Rewrites the format ByRef before it is applied to the value axis below.
        SimplifyNumberFormatForCharts(p_Context, p_ValuesNumberFormatLocal)

        'Set up maximum data series
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = p_Context.EnumString(DistributionStatistic.Maximum, False, Nothing, Nothing, Nothing, Nothing, Nothing)
            .XValues = p_LabelsRange
            ' The maximum series itself is invisible. Its minus error bar, with lengths from
            ' p_WidthRange, runs from each maximum down by that item's width cell.
            .Values = p_MaximumRange
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            .Format.Line.Visible = MsoTriState.msoFalse
            .Format.Fill.Visible = MsoTriState.msoFalse
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludeMinusValues, XlErrorBarType.xlErrorBarTypeCustom,
                      0,
                      p_WidthRange)
            With .ErrorBars
                .Border.ColorIndex = 5
                .Format.Line.Weight = errorBarThickness
                .Format.Line.Transparency = 0.6
                .EndStyle = XlEndStyleCap.xlNoCap
            End With

            ' Value labels at the outside end mark the maximum; the minimum series below puts its
            ' labels at the inside end.
            .ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowValue)
            With CType(.DataLabels(), DataLabels)
                .Position = XlDataLabelPosition.xlLabelPositionOutsideEnd
                .Font.Size = 7
            End With
        End With

        'Set up minimum data series
        With CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()
            .Name = p_Context.EnumString(DistributionStatistic.Minimum, False, Nothing, Nothing, Nothing, Nothing, Nothing)
            .XValues = p_LabelsRange
            ' The same widths drawn upward from each minimum overlap the first bar, so the two
            ' halves cover one span.
            .Values = p_MinimumRange
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            .Format.Line.Visible = MsoTriState.msoFalse
            .Format.Fill.Visible = MsoTriState.msoFalse
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludePlusValues, XlErrorBarType.xlErrorBarTypeCustom,
                      p_WidthRange)

            With .ErrorBars
                .Border.ColorIndex = 5
                .Format.Line.Weight = errorBarThickness
                .Format.Line.Transparency = 0.6
                .EndStyle = XlEndStyleCap.xlNoCap
            End With

            .ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowValue)
            With CType(.DataLabels(), DataLabels)
                .Position = XlDataLabelPosition.xlLabelPositionInsideEnd
                .Font.Size = 7
            End With
        End With

        'Make it so the max hangs over the min slightly.
        With CType(newChart.ChartGroups(1), ChartGroup)
            ' Overlap 100 and gap 0 put both series of an item on one row, so their error bars
            ' coincide.
            .Overlap = 100
            .GapWidth = 0
        End With

        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis), p_MinValue, p_MaxValue, p_SetCrossingPoint:=True)

        'Set the title
        newChart.ChartTitle.Characters().Text = p_ChartTitle
        With CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
            .HasTitle = False
            ' Reversed order puts the first label at the top, and crossing at the maximum then
            ' keeps the value axis at the bottom edge.
            .ReversePlotOrder = True
            .Crosses = XlAxisCrosses.xlAxisCrossesMaximum
        End With

        With CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis)
            .AxisTitle.Characters().Text = p_ValuesAxisTitle
            .TickLabels.NumberFormatLocal = p_ValuesNumberFormatLocal
            .TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationHorizontal
        End With

        'Simplify the axis labels for larger amounts, and make the axis title match.
        AdjustAxisScaleAndTitle(p_Context, newChart, p_MinValue, p_MaxValue, p_ValuesAxisTitle, p_ValuesNumberFormatLocal)

        'Add the base case.
        If Not Double.IsNegativeInfinity(p_BaseValue) AndAlso Not String.IsNullOrEmpty(p_BaseValueLabel) Then
            'Add and format the additional series that draws the baseline
            Dim baselineSeries = CType(newChart.SeriesCollection(), SeriesCollection).NewSeries()

            ' Two points at the same x, with y 0 and 1 on the secondary axis, whose scale is
            ' pinned to 0 to 1 below, form a vertical line across the full plot height.
            With baselineSeries
                .Name = "Vertical"
                .Type = Excel.XlChartType.xlXYScatter
                .Values = New Integer() {0, 1}
                .XValues = New Double() {p_BaseValue, p_BaseValue}
                .AxisGroup = Excel.XlAxisGroup.xlSecondary
                Dim seriesBorder = .Border
                seriesBorder.LineStyle = Excel.XlLineStyle.xlDot
                seriesBorder.Weight = Excel.XlBorderWeight.xlHairline

                ' Only the first point, at y 0, gets a triangle marker and a label that reads
                ' "label=value", using the preformatted text when it is given.
                Dim markerPoint = CType(.Points(1), Excel.Point)
                markerPoint.MarkerSize = 6
                markerPoint.MarkerForegroundColor = ColorUtil.ColorToCOMRGBInteger(System.Drawing.Color.Black, False)
                markerPoint.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleTriangle
                markerPoint.ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowValue, LegendKey:=False)

                Dim baseLabel = markerPoint.DataLabel
                baseLabel.Position = XlDataLabelPosition.xlLabelPositionAbove
                baseLabel.Orientation = XlOrientation.xlHorizontal
                baseLabel.Text = String.Format("{0}={1}", p_BaseValueLabel, IIf(p_BaseValueFormatted <> "",
                                                                                p_BaseValueFormatted,
                                                                                p_BaseValue))
                baseLabel.Font.Size = 6.75
                baseLabel.HorizontalAlignment = XlHAlign.xlHAlignCenter
                baseLabel.VerticalAlignment = XlVAlign.xlVAlignCenter
                baseLabel.Interior.Color = ColorUtil.ColorToCOMRGBInteger(System.Drawing.Color.White, False)
                baseLabel.Border.Color = ColorUtil.ColorToCOMRGBInteger(System.Drawing.Color.Black, False)

                'Make the second marker invisible.
                Dim secondMarker = CType(.Points(2), Excel.Point)
                secondMarker.MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            End With

            'Hide the secondary axis and make sure it's not visible
            Dim secondaryAxis = CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlSecondary), Axis)
            ' The secondary axis scale is fixed before the axis is hidden, so the line's 0 and 1
            ' stay at the plot's bottom and top.
            secondaryAxis.MaximumScale = 1
            secondaryAxis.MinimumScale = 0
            secondaryAxis.MajorTickMark = XlTickMark.xlTickMarkNone
            secondaryAxis.TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
            secondaryAxis.Border.LineStyle = XlLineStyle.xlLineStyleNone

            newChart.HasAxis(XlAxisType.xlValue, XlAxisGroup.xlSecondary) = False

        End If

        newChart.HasLegend = False

        AddWatermark(p_Context, newChart)
    End Sub

    ''' <summary>
    ''' Replaces a value format with a short chart format, checking in this order: euro, pound, CHF
    ''' (written with ₣), yen, dollar, percent, then the plain "0". A format that matches none of
    ''' these keeps its text, and empty input is left unchanged. Example: "#,##0.00 €" becomes
    ''' "€#,##0".
    ''' </summary>
    Private Shared Sub SimplifyNumberFormatForCharts(p_Context As RiskContext, ByRef p_ValuesNumberFormatLocal As String)
        If String.IsNullOrEmpty(p_ValuesNumberFormatLocal) Then Exit Sub
        ' The country setting read from Excel decides the separators; for the one value tested
        ' below, decimals use a comma and grouping uses a dot.
        Dim decimalSeparatedByCommas As Integer = CInt(p_Context.ExcelApplication.International(XlApplicationInternational.xlCountrySetting))
        'If the value formatting is currency, percent or plain, convert it to something
        'simple, as the simple ones are most understandable as charted values, and in many
        'cases, other number formats will get truncated.
        If InStr(p_ValuesNumberFormatLocal, "€") > 0 Then
            p_ValuesNumberFormatLocal = "€#,##0"

        ElseIf InStr(p_ValuesNumberFormatLocal, "£") > 0 Then
            p_ValuesNumberFormatLocal = "£#,##0"

        ElseIf InStr(p_ValuesNumberFormatLocal, "CHF") > 0 Then
            p_ValuesNumberFormatLocal = "₣#,##0"

        ElseIf InStr(p_ValuesNumberFormatLocal, "¥") > 0 Then
            p_ValuesNumberFormatLocal = "¥#,##0"

        ElseIf InStr(p_ValuesNumberFormatLocal, "$") > 0 Then
            p_ValuesNumberFormatLocal = "$#,##0"

        ElseIf InStr(p_ValuesNumberFormatLocal, "%") > 0 Then
            ' Percent and plain formats exit early because their separator is already chosen for
            ' the setting, while the currency formats fall through to the comma swap. Example
            ' under that setting: "$#,##0" becomes "$#.##0".
            p_ValuesNumberFormatLocal = CStr(IIf(decimalSeparatedByCommas = 34, "0,00%", "0.00%"))
            Exit Sub

        ElseIf p_ValuesNumberFormatLocal = "0" Then
            p_ValuesNumberFormatLocal = CStr(IIf(decimalSeparatedByCommas = 34, "0,00", "0.00"))
            Exit Sub
        End If

        If decimalSeparatedByCommas = 34 Then
            'Replace comma with dot for this country setting
            p_ValuesNumberFormatLocal = Replace(p_ValuesNumberFormatLocal, ",", ".")
        End If
    End Sub

    Private Shared Function ContainsCurrencySymbol(format As String, symbol As String) As Boolean
        Return format.Contains("[$" & symbol) OrElse format.StartsWith(symbol)
    End Function

    ''' <summary>
    ''' Scales the tornado value-axis labels when the smaller absolute bound is at least 1000, and
    ''' retitles the axis as values in a unit followed by the symbol in brackets. The axis is left
    ''' as set when p_BaseValueFormatted contains a date pattern, when the symbol found is percent,
    ''' or when the values are below 1000. The caller passes its number format text as
    ''' p_BaseValueFormatted, so the symbol is looked for in that format.
    ''' </summary>
    Private Shared Sub AdjustAxisScaleAndTitle(p_Context As RiskContext,
                                               tornadoChart As Chart,
                                               minValue As Double,
                                               maxValue As Double,
                                               ByRef axisTitle As String,
                                               Optional p_BaseValueFormatted As String = "$0"
                                               )

        If Not String.IsNullOrEmpty(p_BaseValueFormatted) Then
            Dim dateFormats As String() = {"m/d/yyyy", "d/m/yyyy", "yyyy/m/d", "mm/dd/yyyy", "dd/mm/yyyy", "yyyy/mm/dd", "m-d-yyyy", "d-m-yyyy",
                "yyyy-m-d", "mm-dd-yyyy", "dd-mm-yyyy", "yyyy-mm-dd"}
            For Each dateFormat In dateFormats
                'If there is a dateFormat in p_BaseValueFormatted don't change original axisTitle
                If p_BaseValueFormatted.ToLower.Contains(dateFormat.ToLower) Then
                    Exit Sub
                End If
            Next
        End If

        ' Using the smaller magnitude of the two ends keeps the unit fitting both. Example: min
        ' -2,500,000 and max 8,000,000 give 2,500,000, which selects millions.
        Dim tickMarksValue As Double = Math.Min(Math.Abs(minValue), Math.Abs(maxValue))
        Dim numberFormatLocal As String = "#,##0"
        Dim simplifiedNotation As String = ""
        Dim strings As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.AdvancedTools, "AdvancedTools_AxisScale")
        Dim symbol As String = ""

        If Not String.IsNullOrEmpty(p_BaseValueFormatted) Then
            ' Checks run in order, so a text containing both € and $ counts as euro; "USD" also
            ' selects the dollar sign.
            If InStr(p_BaseValueFormatted, "€") > 0 Then
                symbol = "€"
            ElseIf InStr(p_BaseValueFormatted, "$") > 0 Or InStr(p_BaseValueFormatted, "USD") > 0 Then
                symbol = "$"
            ElseIf InStr(p_BaseValueFormatted, "£") > 0 Then
                symbol = "£"
            ElseIf InStr(p_BaseValueFormatted, "CHF") > 0 Then
                symbol = "₣"
            ElseIf InStr(p_BaseValueFormatted, "¥") > 0 Then
                symbol = "¥"
            ElseIf InStr(p_BaseValueFormatted, "%") > 0 Then
                symbol = "%"
            Else
                symbol = ""
            End If
        Else
            symbol = ""
        End If

        ' Each trailing comma in an Excel format divides the shown value by 1000, so "0,,;-0,,"
        ' shows 8,000,000 as 8. The second section keeps a minus sign for negatives.
        If tickMarksValue >= 1000 ^ 5 Then
            'in quadrillions
            numberFormatLocal = "0,,,,,;-0,,,,,"
            simplifiedNotation = strings.ResourceString("Quadrillions", Nothing, Nothing, Nothing)
        ElseIf tickMarksValue >= 1000 ^ 4 Then
            'in trillions
            numberFormatLocal = "0,,,,;-0,,,,"
            simplifiedNotation = strings.ResourceString("Trillions", Nothing, Nothing, Nothing)
        ElseIf tickMarksValue >= 1000 ^ 3 Then
            'in billions
            numberFormatLocal = "0,,,;-0,,,"
            simplifiedNotation = strings.ResourceString("Billions", Nothing, Nothing, Nothing)
        ElseIf tickMarksValue >= 1000 ^ 2 Then
            'in millions
            numberFormatLocal = "0,,;-0,,"
            simplifiedNotation = strings.ResourceString("Millions", Nothing, Nothing, Nothing)
        ElseIf tickMarksValue >= 1000 Then
            'in thousands
            numberFormatLocal = "0,;-0,"
            simplifiedNotation = strings.ResourceString("Thousands", Nothing, Nothing, Nothing)
        End If

        'Replace comma with dot for this country setting
        Dim dotSeparators As Boolean = CInt(p_Context.ExcelApplication.International(XlApplicationInternational.xlCountrySetting)) = 34
        ' This is the same country-setting test as in SimplifyNumberFormatForCharts, and under it
        ' the scaling commas become dots.
        If dotSeparators Then
            numberFormatLocal = Replace(numberFormatLocal, ",", ".")
        End If

        If Not (String.IsNullOrEmpty(simplifiedNotation) Or symbol = "%") Then
            With CType(tornadoChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis)
                ' Only the dotted form is local; the comma form is the English one.
                If dotSeparators Then
                    .TickLabels.NumberFormatLocal = numberFormatLocal
                    .TickLabels.NumberFormatLocal = numberFormatLocal
                Else
                    .TickLabels.NumberFormat = numberFormatLocal
                    .TickLabels.NumberFormat = numberFormatLocal
                End If

                ' Example: millions with a "$" format give the localized "values in" text, the
                ' localized word for millions and "($)"; with no symbol, the brackets stay empty.
                .AxisTitle.Text = strings.ResourceString("ValuesIn", Nothing, Nothing, Nothing) & " " & simplifiedNotation & " (" & symbol & ")"
            End With
        End If
    End Sub

    ''' <summary>
    ''' Plots a whole data table as scatter lines with markers through SeriesCollection.Add by
    ''' columns, with the first column as x values and first-row series names when asked for. Both
    ''' number formats are simplified first, and both axes get exact bounds with eight equal steps.
    ''' </summary>
    Public Shared Sub CreateSimpleChart(p_Context As RiskContext, p_AnchorCellForChart As Range, p_ChartTitle As String,
                                        p_DataTableRange As Range, p_MinX As Double, p_MaxX As Double, p_MinY As Double, p_MaxY As Double,
                                        p_XAxisTitle As String, p_XAxisNumberFormatLocal As String,
                                        p_YAxisTitle As String, p_YAxisNumberFormatLocal As String,
                                        p_HasSeriesLabelsInFirstRow As Boolean)
        'Create the chart with default size and color scheme
        Dim chartShape = p_AnchorCellForChart.Worksheet.Shapes.AddChart(XlChartType.xlXYScatterLines, p_AnchorCellForChart.Left, p_AnchorCellForChart.Top, STANDARD_CHART_WIDTH, STANDARD_CHART_HEIGHT)
        Dim newChart = chartShape.Chart
        ResetPlotArea(newChart, True)

        SimplifyNumberFormatForCharts(p_Context, p_XAxisNumberFormatLocal)
        SimplifyNumberFormatForCharts(p_Context, p_YAxisNumberFormatLocal)

        chartShape.Placement = XlPlacement.xlMove

        'Add the series
        CType(newChart.SeriesCollection(), SeriesCollection).Add(p_DataTableRange, XlRowCol.xlColumns, p_HasSeriesLabelsInFirstRow, True, True)

        'Set up the axes min, max, and step values
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis), p_MinX, p_MaxX, p_SetCrossingPoint:=True)
        SetAxisBounds(CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis), p_MinY, p_MaxY,
                      p_SetCrossingPoint:=True)

        ' Only the first series gets the 1.25-point line; any others keep the default weight.
        CType(newChart.SeriesCollection(1), Series).Format.Line.Weight = 1.25

        Dim valueAxis = CType(newChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis)
        ' These assignments overwrite the rounded scales that SetAxisBounds just set, giving exact
        ' bounds and one eighth of the range as the unit, while the crossing point it set stays.
        ' Example: 0 to 40 gives a unit of 5, and a zero or negative range uses 1.
        valueAxis.MinimumScale = p_MinY
        valueAxis.MaximumScale = p_MaxY
        valueAxis.MinimumScaleIsAuto = False
        valueAxis.MaximumScaleIsAuto = False
        Dim rangeY As Double = p_MaxY - p_MinY
        valueAxis.MajorUnit = If(rangeY <= 0, 1, rangeY / 8)
        valueAxis.AxisTitle.Characters().Text = p_YAxisTitle
        valueAxis.TickLabels.NumberFormatLocal = p_YAxisNumberFormatLocal

        Dim categoryAxis = CType(newChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
        categoryAxis.MinimumScale = p_MinX
        categoryAxis.MaximumScale = p_MaxX
        categoryAxis.MinimumScaleIsAuto = False
        categoryAxis.MaximumScaleIsAuto = False
        Dim rangeX As Double = p_MaxX - p_MinX
        categoryAxis.MajorUnit = If(rangeX <= 0, 1, rangeX / 8)
        categoryAxis.AxisTitle.Characters().Text = p_XAxisTitle
        categoryAxis.TickLabels.NumberFormatLocal = p_XAxisNumberFormatLocal

        newChart.ChartTitle.Characters().Text = p_ChartTitle
        newChart.HasLegend = False
        AddWatermark(p_Context, newChart)
    End Sub

    ''' <summary>
    ''' Non-finite values are written as the text "#N/A" instead of a number, and finite values pass
    ''' through unchanged; NaN whiskers and means from the box-whisker table go through here.
    ''' </summary>
    Private Shared Function DoubleToExcel(p_Value As Double) As Object
        If Double.IsNaN(p_Value) OrElse Double.IsInfinity(p_Value) Then
            Return "#N/A"
        Else
            Return p_Value
        End If
    End Function

    ''' <summary>
    ''' Puts a new chart into the common style: it optionally deletes all series, clears the
    ''' plot-area formatting, adds a light gray border, shows both primary axes with titles, major
    ''' gridlines, no tick marks and 8-point dark gray labels, and adds a 12-point title. Callers
    ''' later turn titles off or fill in their text, relying on HasTitle being True here.
    ''' </summary>
    Private Shared Sub ResetPlotArea(p_Chart As Chart, p_ClearSeriesCollection As Boolean)
        Dim gColorLightGray As Integer = RGB(217, 217, 217)
        Dim gColorDarkGray As Integer = RGB(89, 89, 89)
        With p_Chart
            ' Since the row/col, row/col structure of the spreadsheet data should prevent Excel
            ' from making guesses about what components/layout of data to use in making a graph, we
            ' should turn everything off by default
            ' Clear out any series that might be there
            If p_ClearSeriesCollection Then
                For Each oSeries As Series In CType(.SeriesCollection(), SeriesCollection)
                    oSeries.Delete()
                Next oSeries
            End If

            ' No formatting on the plot area
            .PlotArea.ClearFormats()

            ' Light gray border on the chart area
            With .ChartArea
                .Border.Color = gColorLightGray
                .Format.Line.Weight = 1
            End With

            ' Show both axes and gridlines
            For Each oAxisType As Excel.XlAxisType In {XlAxisType.xlCategory, XlAxisType.xlValue}
                .HasAxis(oAxisType) = True
                With CType(.Axes(oAxisType, XlAxisGroup.xlPrimary), Axis)
                    .HasTitle = True
                    With .AxisTitle
                        .Font.Color = gColorDarkGray
                        .Font.Bold = False
                    End With
                    .HasMinorGridlines = False
                    .HasMajorGridlines = True
                    With .MajorGridlines
                        .Border.Color = gColorLightGray
                        .Format.Line.Weight = 0.75
                    End With

                    .MajorTickMark = Excel.XlTickMark.xlTickMarkNone

                    ' 8 point, not-bold text in dark gray
                    With .TickLabels
                        .AutoScaleFont = False
                        .Font.Size = 8
                        .Font.Bold = False
                        .Font.Color = gColorDarkGray
                    End With

                    .Border.Color = gColorLightGray
                End With
            Next oAxisType

            ' Show the chart title
            .HasTitle = True
            With .ChartTitle
                .AutoScaleFont = False
                .Font.Size = 12
                .Font.Bold = False
                .Font.Color = gColorDarkGray
            End With
        End With
    End Sub

    ''' <summary>
    ''' Rounds an axis to tidy bounds. It picks a power-of-ten unit from the spread, widens it by 2
    ''' or 5 when there would be too many intervals, floors the minimum to a unit multiple, and
    ''' steps up until the maximum is covered. NaN, infinite or non-increasing input leaves the axis
    ''' unchanged.
    ''' </summary>
    Private Shared Sub SetAxisBounds(p_Axis As Axis, p_MinValue As Double, p_MaxValue As Double, Optional p_MaxNumIntervals As Integer = 6,
                                     Optional p_IncludeZero As Boolean = False, Optional p_SetCrossingPoint As Boolean = True)
        If Double.IsNaN(p_MinValue) OrElse Double.IsInfinity(p_MinValue) OrElse Double.IsNaN(p_MaxValue) OrElse Double.IsInfinity(p_MaxValue) _
                OrElse p_MaxValue <= p_MinValue Then Exit Sub

        ' With p_IncludeZero, an all-positive range is extended down to 0 and an all-negative
        ' range up to 0.
        If p_IncludeZero Then
            If p_MinValue > 0 Then p_MinValue = 0
            If p_MaxValue < 0 Then p_MaxValue = 0
        End If

        Dim spread As Double = p_MaxValue - p_MinValue
        Dim orderOfMagnitude As Integer = DoubleUtil.OrderOfMagnitude(spread)

        ' Example, taking OrderOfMagnitude(44) as 1 for min 3 and max 47: the unit is 10 and
        ' stays, since 4.4 >= 1.7; unitMin is 0 and numUnits is 5, within 6 intervals; the loop
        ' ends at 50, giving 0 to 50 by 10.
        Dim majorUnit As Double = 10 ^ orderOfMagnitude
        ' A spread under 1.7 units would give only one or two intervals, so the unit drops
        ' tenfold: a spread of 1.5 with unit 1 gets unit 0.1.
        If (spread / majorUnit) < 1.7 Then majorUnit /= 10

        Dim unitMin As Double = Math.Floor(p_MinValue / majorUnit)
        Dim numUnits As Integer = CInt(Math.Ceiling(p_MaxValue / majorUnit) - unitMin)

        Dim minValue As Double = unitMin * majorUnit

        ' More than twice the allowed intervals multiplies the unit by 5, and more than the
        ' allowed count multiplies it by 2. Example: 0 to 150 gives unit 100, which drops to 10
        ' because 1.5 < 1.7; 15 units exceed 12, so the unit becomes 50 and the axis runs from 0
        ' to 150.
        If numUnits > 2 * p_MaxNumIntervals Then
            majorUnit *= 5
        ElseIf numUnits > p_MaxNumIntervals Then
            majorUnit *= 2
        End If

        Dim maxValue As Double = minValue
        Dim i As Integer = 0
        ' Each step is computed as minimum + i × unit rather than by repeated addition, so
        ' rounding drift does not pile up; the loop stops at the first step at or above
        ' p_MaxValue.
        Do While maxValue < p_MaxValue
            i += 1
            maxValue = minValue + i * majorUnit
        Loop

        p_Axis.MinimumScale = minValue
        p_Axis.MaximumScale = maxValue
        p_Axis.MajorUnit = majorUnit

        ' Setting CrossesAt to the new minimum puts the other axis at the bottom or left edge,
        ' even when the range includes negatives.
        If p_SetCrossingPoint Then p_Axis.CrossesAt = minValue
    End Sub

    ''' <summary>
    ''' Marks the two x positions in the first two cells of p_DelimitersRange with triangles at the
    ''' top and dotted lines down the full plot, labeled with their values. It also adds a 5%/90%/5%
    ''' bar just under the top edge, whose segments span the three parts of the x range. It reads
    ''' the axes' current scales, so the bounds must already be set, and the middle segment takes
    ''' the curve's theme color and transparency.
    ''' </summary>
    Private Shared Sub AddDelimiters(p_Context As RiskContext,
                                     p_Chart As Chart, p_DelimitersRange As Range,
                                     p_CurveThemeColor As MsoThemeColorIndex, p_CurveTransparency As Single)
        'Set up string server
        Dim strings As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.AdvancedTools, "AdvancedTools_Chart_Delimiters")

        'Get value of left & right delimiters (in x coordinates)
        Dim leftDelimiter As Double = CDbl(XLRange.Cell(p_DelimitersRange, 1).Value2)
        Dim rightDelimiter As Double = CDbl(XLRange.Cell(p_DelimitersRange, 2).Value2)

        'Get info about the domain and range of the graph
        Dim xAxis As Axis = CType(p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary), Axis)
        Dim xMin As Double = xAxis.MinimumScale
        Dim xMax As Double = xAxis.MaximumScale

        Dim yAxis As Axis = CType(p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary), Axis)
        Dim yMin As Double = yAxis.MinimumScale
        Dim yMax As Double = yAxis.MaximumScale

        ' Points per x unit, used to size the bar segments. Example: an inside width of 350 over x
        ' from 0 to 100 gives 3.5, so delimiters at 10 and 80 make the middle segment 245 wide and
        ' the outer ones 35 and 70.
        Dim widthPerX As Double = p_Chart.PlotArea.InsideWidth / (xMax - xMin)
        ' yPosition lies 99% of the way from yMin to yMax, just below the top edge.
        Dim yPosition As Double = 0.01 * yMin + 0.99 * yMax

        'Add a XYScatter series to handle the text of the delimiter values
        With CType(p_Chart.SeriesCollection(), SeriesCollection).NewSeries()
            .ChartType = XlChartType.xlXYScatter
            .Name = strings.ResourceString("DataSeriesName_Delimiters", Nothing, Nothing, Nothing)
            .XValues = p_DelimitersRange
            .Values = New Double() {yMax, yMax}
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleTriangle
            .MarkerForegroundColor = XlRgbColor.rgbBlack
            .MarkerBackgroundColor = XlRgbColor.rgbWhite
            ' A fixed minus error bar of yMax - yMin from each marker at yMax reaches the bottom
            ' of the plot and draws that delimiter's line.
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludeMinusValues, XlErrorBarType.xlErrorBarTypeFixedValue,
                      yMax - yMin)
            With .ErrorBars
                With .Border
                    .LineStyle = XlLineStyle.xlDot
                    .Weight = XlBorderWeight.xlThin
                    .Color = XlRgbColor.rgbGray
                End With
                .EndStyle = XlEndStyleCap.xlNoCap
            End With
            .ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowValue, LegendKey:=False, AutoText:=True)
            .HasLeaderLines = False
            Dim delimiterLabels As DataLabels = CType(.DataLabels(), DataLabels)
            With delimiterLabels
                Dim delimitersAddress As String = p_DelimitersRange.Address(External:=True)
                .ShowValue = False
                ' From major version 15 the labels show the cell text through a range field.
                ' Before that, each label gets text formatted from its cell value, and a label
                ' that fails is skipped so the rest are still set.
                If p_Context.ExcelMajorVersion >= 15 Then
                    .Format.TextFrame2.TextRange.InsertChartField(MsoChartFieldType.msoChartFieldRange, delimitersAddress, 0)
                    .ShowRange = True
                Else
                    For labelIndex As Integer = 1 To delimiterLabels.Count
                        Try
                            CType(CType(delimiterLabels, IEnumerable).Cast(Of Object)().ElementAtOrDefault(labelIndex - 1), DataLabel).Text =
                                FormatUtil.FormatDistributedValue(CDbl(XLRange.Cell(p_DelimitersRange, labelIndex).Value2), 1, NumberFormatCategory.Currency, Language.English, True, "$", False)
                        Catch ex As Exception
                        End Try
                    Next
                End If
                .Font.Size = 8
                .Position = XlDataLabelPosition.xlLabelPositionAbove
                ' Both labels are raised by 10 points on newer versions; Item(1) and Item(2)
                ' expect exactly two delimiter points.
                If p_Context.ExcelMajorVersion >= 15 Then
                    With .Item(1)
                        .Top -= 10
                    End With
                    With .Item(2)
                        .Top -= 10
                    End With
                End If
            End With
        End With

        'Add bar with percentiles below xy markers
        With CType(p_Chart.SeriesCollection(), SeriesCollection).NewSeries()
            .ChartType = XlChartType.xlXYScatter
            .Name = strings.ResourceString("DataSeriesName_PercentileBar", Nothing, Nothing, Nothing)
            ' The points sit at the midpoints of the middle, left and right spans, in that order,
            ' which is the order in which DataLabels(1), (2) and (3) are styled below.
            .XValues = New Double() {(leftDelimiter + rightDelimiter) / 2, (xMin + leftDelimiter) / 2, (rightDelimiter + xMax) / 2}
            .Values = New Double() {yPosition, yPosition, yPosition}
            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            .HasLeaderLines = False
            If p_Context.ExcelMajorVersion >= 15 Then
                ' The segment bar is drawn only from version 15 onward; older versions get this
                ' series without visible labels.
                .ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowLabel, LegendKey:=False, AutoText:=False, HasLeaderLines:=False)
                With CType(.DataLabels(), DataLabels)
                    .Position = XlDataLabelPosition.xlLabelPositionAbove
                    ' Each label gets a border and a width taken from its span, which turns it
                    ' into a bar segment; only the middle segment is filled.
                    .Format.Line.Visible = MsoTriState.msoTrue
                    .Format.Line.Weight = 0.75
                    .Format.Line.ForeColor.RGB = XlRgbColor.rgbBlack
                End With

                Dim labelMiddle = CType(.DataLabels(1), DataLabel)
                labelMiddle.Text = "90%"
                labelMiddle.Width = (rightDelimiter - leftDelimiter) * widthPerX
                labelMiddle.Height = 12
                labelMiddle.Format.Fill.Transparency = p_CurveTransparency
                labelMiddle.Format.Fill.ForeColor.ObjectThemeColor = p_CurveThemeColor
                labelMiddle.Font.Color = XlRgbColor.rgbWhite

                Dim labelLeft = CType(.DataLabels(2), DataLabel)
                labelLeft.Text = "5%"
                labelLeft.Width = (leftDelimiter - xMin) * widthPerX
                labelLeft.Height = 12

                Dim labelRight = CType(.DataLabels(3), DataLabel)
                labelRight.Text = "5%"
                labelRight.Width = (xMax - rightDelimiter) * widthPerX
                labelRight.Height = 12
            End If
        End With
    End Sub

    ''' <summary>
    ''' Example: index 0 gives accent 1, index 5 gives accent 6, and index 7 wraps back to accent 2.
    ''' </summary>
    Private Shared Function ThemeColorForCurve(p_CurveIndex As Integer) As MsoThemeColorIndex
        'By convention, if there are more than 6 curves, we rotate through the six accent colors.
        'The transparency increases by 0.10 with every 6 curves.
        Static colorIndices As MsoThemeColorIndex() = New MsoThemeColorIndex() {
            MsoThemeColorIndex.msoThemeColorAccent1, MsoThemeColorIndex.msoThemeColorAccent2, MsoThemeColorIndex.msoThemeColorAccent3,
            MsoThemeColorIndex.msoThemeColorAccent4, MsoThemeColorIndex.msoThemeColorAccent5, MsoThemeColorIndex.msoThemeColorAccent6}

        Return colorIndices(p_CurveIndex Mod 6)
    End Function

    Private Shared Function BrightnessForCurve(p_CurveIndex As Integer) As Single
        p_CurveIndex \= 6           'Integer divide by 6
        Return 0.2! * (p_CurveIndex \ 2) - 0.4! * (p_CurveIndex Mod 2)
    End Function

    ''' <summary>
    ''' Example: curves 0–5 get 0, curves 6–11 get 0.1, and curves 12–17 get 0.2.
    ''' </summary>
    Private Shared Function TransparencyForCurve(p_CurveIndex As Integer) As Single
        'We are incrementing the transparency by 0.1 for every 6 graphs
        Return 0.1! * (p_CurveIndex \ 6)
    End Function


    Private Shared Sub AddSpaceForDelimiters(p_Chart As Chart)
        'Add space for the delimiters
        With p_Chart.PlotArea
            ' The height shrinks before the top moves down by the same 14 points, so the plot's
            ' bottom edge stays where it was and room opens above for the delimiter labels.
            .InsideHeight -= 14
            .InsideTop += 14
        End With
    End Sub

    ''' <summary>
    ''' Overlays the watermark text as 15 identical text boxes at the same spot, centered on the
    ''' plot area, 20 points in from each side and 50 points tall. An explicit p_WatermarkText wins;
    ''' otherwise the context text is used only when graph watermarking is on, and blank text adds
    ''' nothing. Text after the first line feed is shown at 10 points instead of 14.
    ''' </summary>
    Private Shared Sub AddWatermark(p_Context As RiskContext, p_ExcelChart As Excel.Chart, Optional p_WatermarkText As String = Nothing)
        If p_WatermarkText Is Nothing AndAlso p_Context.WatermarkGraphs Then
            p_WatermarkText = p_Context.GraphWatermarkText
        End If
        If String.IsNullOrWhiteSpace(p_WatermarkText) Then Exit Sub

        ' The name starts as one random character followed by random digits and is cut to 19
        ' characters. Each box then takes a name one character shorter than the previous one, so
        ' the 15 names run from 18 down to 4 characters, each a prefix of the one before.
        Dim shapeName As String = CStr(Chr(MathUtil.RandomInteger(66, 89)))
        While shapeName.Length < 19
            shapeName &= MathUtil.RandomInteger(0, 999999999)
        End While

        shapeName = shapeName.Substring(0, 19)
        Dim orientation As MsoTextOrientation = MsoTextOrientation.msoTextOrientationHorizontal
        Dim textLeft As Single = Convert.ToSingle(p_ExcelChart.PlotArea.Left + 20)
        ' Example: a plot area with top 30 and height 200 puts the box top at 30 + 100 - 25 = 105,
        ' which centers the 50-point box vertically.
        Dim top As Single = Convert.ToSingle(p_ExcelChart.PlotArea.Top + 0.5 * p_ExcelChart.PlotArea.Height - 25)
        Dim width As Single = Convert.ToSingle(p_ExcelChart.PlotArea.Width - 40)
        Dim height As Single = Convert.ToSingle(50)

        For i As Integer = 1 To 15
            Dim textShape As Excel.Shape = p_ExcelChart.Shapes.AddTextbox(orientation, textLeft, top, width, height)
            textShape.TextFrame.Characters().Text = p_WatermarkText
            With (textShape.TextFrame.Characters().Font)
                .Name = "Arial"
                .FontStyle = "Regular"
                .Size = 14
                .Color = RGB(110, 110, 110)
            End With

            'find the second line
            Dim second = InStr(textShape.TextFrame.Characters().Text, vbLf)
            'length of the text after the first line break
            Dim restLength As Integer = Len(textShape.TextFrame.Characters().Text) - second
            'set the second line's font to 10
            If second > 0 AndAlso restLength > 0 Then
                ' Characters(start, length) is 1-based, so second + 1 starts just after the line
                ' feed and restLength runs to the end of the text.
                textShape.TextFrame.Characters(second + 1, restLength).Font.Size = 10
            End If

            With (textShape.TextFrame)
                .HorizontalAlignment = XlHAlign.xlHAlignCenter
                .VerticalAlignment = XlVAlign.xlVAlignCenter
            End With

            shapeName = Left(shapeName, Len(shapeName) - 1)
            textShape.Name = shapeName
        Next
    End Sub
End Class
