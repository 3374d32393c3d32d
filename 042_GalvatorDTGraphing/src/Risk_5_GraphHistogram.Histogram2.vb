' Builds a histogram-style chart for one curve's secondary points on an Excel chart. Histogram2
' first copies the curve's X2/Y2 pairs into a labelled two-column table below the caller's range,
' and later Y cells mostly hold formulas pointing back at that table, so the chart follows edits
' to it. When the secondary drawing style is Bars or Solid it writes a finely stepped fill block
' far below and adds it as a series whose 100 percent minus error bars paint down to zero. It
' always writes an outline block and adds it as a series on the secondary value axis. Column
' positions come from the series number and series count, so each series gets its own columns.
Imports Microsoft.Office.Interop
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil.XLRange


Partial Module Risk_5_GraphHistogram

#Region "Histogram2"
    ''' <summary>
    ''' Writes worksheet cells relative to the top-left cell of p_DataRange, then appends one or two
    ''' series to p_ExcelChart and legend entries to p_Graph. p_IsSecondary moves the fill and
    ''' outline blocks right by four columns per series in p_NumberOfSeries. The X2/Y2 table is
    ''' always placed after 2 * p_NumberOfSeries columns, whatever p_IsSecondary is.
    ''' </summary>
    Public Sub Histogram2(ByVal p_ExcelChart As Excel.Chart, ByVal p_DataRange As Excel.Range, ByVal p_Graph As PXGGraph, _
                                ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, _
                                Optional ByVal p_IsSecondary As Boolean = False, Optional ByVal p_NumberOfSeries As Integer = 1)

        ' The source table starts 32 rows down and 4 columns right of the anchor cell. The
        ' chart-only blocks start 2500 rows down at the anchor's own column.
        Dim l_SourceDataLeftColumn As Integer = 4
        Dim l_SourceDataTopRow As Integer = 32
        Dim l_ChartDataLeftColumn As Integer = 0
        Dim l_ChartDataTopRow As Integer = 2500

        ' Beginning column for secondary points data
        Dim l_XColumnNumber As Integer = l_SourceDataLeftColumn + 2 * p_SeriesNumber + 0 + p_NumberOfSeries * 2
        ' Each series takes a pair of adjacent columns after a gap of two columns per series. For
        ' example, series 1 of 2 gives X at offset 4 + 2 + 4 = 10 and Y at 11.
        Dim l_YColumnNumber As Integer = l_SourceDataLeftColumn + 2 * p_SeriesNumber + 1 + p_NumberOfSeries * 2

        ' Cutting the range to its top-left cell makes every Offset below return a single cell
        ' measured from that anchor.
        p_DataRange = p_DataRange.Resize(1, 1)
        Dim l_XColumnCells As Excel.Range = p_DataRange.Offset(l_SourceDataTopRow, l_XColumnNumber)
        Dim l_YColumnCells As Excel.Range = p_DataRange.Offset(l_SourceDataTopRow, l_YColumnNumber)
        ' The header row holds labels such as X21 and Y21 for series 1. The data rows start one
        ' row lower.
        l_XColumnCells.Value = String.Format("X2{0}", p_SeriesNumber)
        l_YColumnCells.Value = String.Format("Y2{0}", p_SeriesNumber)

        l_XColumnCells = p_DataRange.Offset(l_SourceDataTopRow + 1, l_XColumnNumber)
        l_YColumnCells = p_DataRange.Offset(l_SourceDataTopRow + 1, l_YColumnNumber)


        Dim l_Point As Int32
        ' Writes one row per secondary point, from the row under the header downward. The
        ' following SimpleTableFormat call covers the header plus these rows, two columns wide.
        For l_Point = 0 To p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints - 1
            ' Write the Secondary point
            l_XColumnCells.Offset(l_Point, System.Reflection.Missing.Value).Value = p_Curves.Item(p_SeriesNumber).X2(l_Point)
            l_YColumnCells.Offset(l_Point, System.Reflection.Missing.Value).Value = p_Curves.Item(p_SeriesNumber).Y2(l_Point)
        Next l_Point
        ' Append label and make into an Excel list
        SimpleTableFormat(l_XColumnCells.Offset(-1, System.Reflection.Missing.Value), (p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints + 1), 2, 1)

        'Additional for number of steps calculations
        Dim l_NumberOfStepsM2 As Integer
        Dim l_NumberOfSteps As Integer
        Dim l_MaximumValueM2 As Double
        Dim l_MinimumValueM2 As Double
        Dim l_SeriesStepM2 As Integer

        Dim l_CategoryIndex As Integer

        Dim l_Step As Double
        Dim l_StepSize As Double

        ' The first and last X2 are taken as the minimum and maximum, so the points are treated as
        ' ascending in X.
        l_NumberOfStepsM2 = p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints

        l_MaximumValueM2 = p_Curves.Item(p_SeriesNumber).X2(p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints - 1)
        l_MinimumValueM2 = p_Curves.Item(p_SeriesNumber).X2(0)

        Dim l_DiscreteHistogramBarWidth As Double

        ' The fill resolution divides the whole X2 span into 250 sub-steps. For example, a span
        ' from 0 to 50 gives a sub-step of 0.2.
        l_Step = (l_MaximumValueM2 - l_MinimumValueM2) / 250

        ' Discrete bars on a distribution graph get a fixed width of one hundredth of the axis
        ' range. Each bar extends half that width on either side of its X.
        If p_Graph.GraphType() = GraphType.DistributionGraph And _
                    p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine And _
                    p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary = DrawingStyle.Bars Then
            l_StepSize = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / 100
            l_DiscreteHistogramBarWidth = l_StepSize / 2
        ElseIf l_NumberOfStepsM2 > 1 Then
            ' Otherwise the typical interval is the span divided by the number of gaps. For
            ' example, 6 points from 0 to 50 give 10.
            l_StepSize = (l_MaximumValueM2 - l_MinimumValueM2) / (l_NumberOfStepsM2 - 1)
        Else
            ' A single point gives a span of zero, which also makes l_Step zero, so the step count
            ' below becomes 0.
            l_StepSize = l_MaximumValueM2 - l_MinimumValueM2
        End If

        ' The +0.5 makes CInt round most fractions upward. For example, a ratio of 12.3 becomes
        ' CInt(12.8) = 13. A zero l_Step yields 0 steps instead of dividing by zero.
        l_NumberOfSteps = If(l_Step = 0, 0, CInt(l_StepSize / l_Step + 0.5))

        ' Running count of extra rows already used in the fill block. Each category adds its step
        ' count plus 2, which places the next category directly below the previous one.
        l_SeriesStepM2 = 0


        ' Rows written per secondary point in the outline block. It is chosen after the fill
        ' block.
        Dim l_NumberOfPoints As Integer

        Dim p_YCol, p_XCol As Excel.Range

        Dim l_PointsToUse As Integer
        ' primary histogram category bar or line segment

        If p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary = DrawingStyle.Bars Or p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary = DrawingStyle.Solid Then
            ' (account for SPACER between categories when adding Series/Interval columns)

            ' first column to write X values at, X "to the right" of each X , PLUS 2 PLUS offset per Column "pair" per Series/Curve
            ' multiplied by 2 since there are two columns per X for this type of chart: one for the X values and the other the Y values
            Dim l_XColumnNumber_XFill As Integer
            Dim l_YColumnNumber_YFill As Integer
            Dim l_XColumnCells_XFill As Excel.Range
            Dim l_YColumnCells_YFill As Excel.Range

            ' IsSecondary points
            If p_IsSecondary = False Then
                ' Each series owns four chart columns: fill X and Y at +1 and +2, outline X and Y
                ' at +3 and +4. For example, series 1 uses columns 5 to 8.
                l_XColumnNumber_XFill = l_ChartDataLeftColumn + p_SeriesNumber * 4 + 1
                l_YColumnNumber_YFill = l_ChartDataLeftColumn + p_SeriesNumber * 4 + 2
                l_XColumnCells_XFill = p_DataRange.Offset(l_ChartDataTopRow, l_XColumnNumber_XFill)
                l_YColumnCells_YFill = p_DataRange.Offset(l_ChartDataTopRow, l_YColumnNumber_YFill)

                l_XColumnCells_XFill.Value = String.Format("XFill{0}", p_SeriesNumber)
                l_YColumnCells_YFill.Value = p_Curves.Item(p_SeriesNumber).CurveName

                l_XColumnCells_XFill = p_DataRange.Offset(l_ChartDataTopRow + 1, l_XColumnNumber_XFill)
                l_YColumnCells_YFill = p_DataRange.Offset(l_ChartDataTopRow + 1, l_YColumnNumber_YFill)
            Else
                ' Secondary series are pushed past all primary blocks. For example, with 2 series,
                ' series 0 moves from columns 1 and 2 to columns 9 and 10.
                l_XColumnNumber_XFill = l_ChartDataLeftColumn + p_SeriesNumber * 4 + 1 + p_NumberOfSeries * 4
                l_YColumnNumber_YFill = l_ChartDataLeftColumn + p_SeriesNumber * 4 + 2 + p_NumberOfSeries * 4
                l_XColumnCells_XFill = p_DataRange.Offset(l_ChartDataTopRow, l_XColumnNumber_XFill)
                l_YColumnCells_YFill = p_DataRange.Offset(l_ChartDataTopRow, l_YColumnNumber_YFill)

                l_XColumnCells_XFill.Value = String.Format("XFill2{0}", p_SeriesNumber)
                l_YColumnCells_YFill.Value = p_Curves.Item(p_SeriesNumber).CurveName

                l_XColumnCells_XFill = p_DataRange.Offset(l_ChartDataTopRow + 1, l_XColumnNumber_XFill)
                l_YColumnCells_YFill = p_DataRange.Offset(l_ChartDataTopRow + 1, l_YColumnNumber_YFill)
            End If
            ' This test uses the curve's DrawingType, not DrawingTypeSecondary. Discrete curves
            ' get one category per point, and others get one category per gap between neighbouring
            ' points.
            If p_Curves.Item(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                l_PointsToUse = p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints
            Else
                l_PointsToUse = p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints - 1
            End If
            Dim l_RowsPerStep As Integer
            l_RowsPerStep = 1
            ' For each category the fill block holds a zero row, then one row per step, then a row
            ' at the closing level and a zero row, so each category takes its step count plus 3
            ' rows.
            Dim l_NumberOfStepsAfterFirst As Integer

            ' build rest of Series in chart for each bar (category) table of X/Y values to plot, step each bar (category) value
            For l_CategoryIndex = 1 To l_PointsToUse
                ' we know the left side and right side of each category, but not its number of steps after 1 step.
                ' must calculate the number of Intervals/Columns/Segments between categorys)
                ' so can figure out the step size.
                ' Also, need one more step than the number of intervals, so as to draw the right-side "left" side 
                ' of the next category, 
                ' next category will draw its left-side of "right" side and stop at 1 step before that one. 
                ' the number of steps between the left and right side of the category

                If p_Curves.Item(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    ' Discrete categories all use the step count computed from the bar width.
                    l_NumberOfSteps = If(l_Step = 0, 0, CInt(l_StepSize / l_Step + 0.5))
                Else
                    ' Other categories use their own interval width. For example, X2 values of 10
                    ' and 12 with l_Step 0.2 give CInt(10 + 0.5) = 10 steps.
                    l_NumberOfSteps = If(l_Step = 0, 0, CInt((CDbl(l_XColumnCells.Offset(l_CategoryIndex, 0).Value) - CDbl(l_XColumnCells.Offset(l_CategoryIndex - 1, 0).Value)) / l_Step + 0.5))
                End If

                ' If the step count is 0, nothing in this loop runs and only the two closing rows
                ' are written for the category.
                For l_NumberOfStepsAfterFirst = 1 To l_NumberOfSteps
                    ' Before the first step, a row at the category's left X with a Y of zero lets
                    ' the fill rise from the baseline.
                    If l_NumberOfStepsAfterFirst = 1 Then
                        If p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine Then
                            ' Discrete bars begin half a bar width to the left of the point.
                            l_XColumnCells_XFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + (l_CategoryIndex - 1), 0).Value = CDbl(l_XColumnCells.Offset(l_CategoryIndex - 1, 0).Value) + (l_NumberOfStepsAfterFirst - 1) * l_Step - l_DiscreteHistogramBarWidth
                            SetFormulaXLocal(g_Context, l_YColumnCells_YFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + (l_CategoryIndex - 1), 0), _
                                                 String.Format("={0}", 0))
                        Else
                            l_XColumnCells_XFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + (l_CategoryIndex - 1), 0).Value = CDbl(l_XColumnCells.Offset(l_CategoryIndex - 1, 0).Value) + (l_NumberOfStepsAfterFirst - 1) * l_Step
                            SetFormulaXLocal(g_Context, l_YColumnCells_YFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + (l_CategoryIndex - 1), 0), _
                                                 String.Format("={0}", 0))
                        End If
                    End If
                    If p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine Then
                        l_XColumnCells_XFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + l_CategoryIndex, 0).Value = CDbl(l_XColumnCells.Offset(l_CategoryIndex - 1, 0).Value) + (l_NumberOfStepsAfterFirst - 1) * l_Step - l_DiscreteHistogramBarWidth
                    Else

                        ' Step k sits (k - 1) sub-steps to the right of the category's left X, in
                        ' the row just after the leading zero row.
                        l_XColumnCells_XFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + l_CategoryIndex, 0).Value = CDbl(l_XColumnCells.Offset(l_CategoryIndex - 1, 0).Value) + (l_NumberOfStepsAfterFirst - 1) * l_Step

                    End If
                    ' Discrete, Histogram and Staircase steps copy the left point's Y through a
                    ' cell reference, giving a flat top. Line steps interpolate. Other secondary
                    ' types leave these Y cells empty.
                    If p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine Then
                        SetFormulaXLocal(g_Context, l_YColumnCells_YFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + l_CategoryIndex, 0), _
                              String.Format("={0}", l_YColumnCells.Offset(l_CategoryIndex - 1, 0).Address))
                    Else
                        If p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary() = DrawingType.Histogram Or p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.Staircase Then
                        SetFormulaXLocal(g_Context, l_YColumnCells_YFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + l_CategoryIndex, 0), _
                              String.Format("={0}", l_YColumnCells.Offset(l_CategoryIndex - 1, 0).Address))
                        ElseIf p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary() = DrawingType.Line Then
                        ' The interpolation fraction uses the X2 values for the
                        ' interval width. For example, step 6 with l_Step 0.2 over an interval of
                        ' 2 gives a fraction of 0.5.
                        SetFormulaXLocal(g_Context, l_YColumnCells_YFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + l_CategoryIndex, 0), _
                             String.Format("={0}+ ({1} - {2}) * {3}", _
                             l_YColumnCells.Offset(l_CategoryIndex - 1, 0).Address, _
                             l_YColumnCells.Offset(l_CategoryIndex, 0).Address, _
                             l_YColumnCells.Offset(l_CategoryIndex - 1, 0).Address, _
                             ((l_NumberOfStepsAfterFirst - 1) * l_Step / (p_Curves.Item(p_SeriesNumber).X2(l_CategoryIndex) - p_Curves.Item(p_SeriesNumber).X2(l_CategoryIndex - 1)))))
                        End If
                    End If
                Next l_NumberOfStepsAfterFirst
                ' After the inner loop, l_NumberOfStepsAfterFirst has reached the step count plus
                ' 1, so the Y formula below lands in the same row as the first closing X.
                If p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine Then
                    ' For discrete bars, both closing rows sit at the right edge, X plus half a
                    ' bar width. The second row drops Y to zero so the bar closes.
                    l_XColumnCells_XFill.Offset(l_SeriesStepM2 * l_RowsPerStep + l_NumberOfSteps * l_RowsPerStep + 0 + l_CategoryIndex, 0).Value = CDbl(l_XColumnCells.Offset(l_CategoryIndex - 1, 0).Value) + l_DiscreteHistogramBarWidth
                    l_XColumnCells_XFill.Offset(l_SeriesStepM2 * l_RowsPerStep + l_NumberOfSteps * l_RowsPerStep + 1 + l_CategoryIndex, 0).Value = CDbl(l_XColumnCells.Offset(l_CategoryIndex - 1, 0).Value) + l_DiscreteHistogramBarWidth
                    SetFormulaXLocal(g_Context, l_YColumnCells_YFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + l_CategoryIndex, 0), _
                                           String.Format("={0}", l_YColumnCells.Offset(l_CategoryIndex - 1, 0).Address))
                    l_YColumnCells_YFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 1 + l_CategoryIndex, 0).Value = 0
                    ' The 2 counts the closing pair, and the step count added after this If
                    ' completes the category's rows.
                    l_SeriesStepM2 += 2
                Else
                    ' For non-discrete categories, the closing pair sits at the next point's X.
                    ' Assigning the cell gives its value.
                    l_XColumnCells_XFill.Offset(l_SeriesStepM2 * l_RowsPerStep + l_NumberOfSteps * l_RowsPerStep + 0 + l_CategoryIndex, 0).Value = l_XColumnCells.Offset(l_CategoryIndex, 0)
                    l_XColumnCells_XFill.Offset(l_SeriesStepM2 * l_RowsPerStep + l_NumberOfSteps * l_RowsPerStep + 1 + l_CategoryIndex, 0).Value = l_XColumnCells.Offset(l_CategoryIndex, 0)
                    SetFormulaXLocal(g_Context, l_YColumnCells_YFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 0 + l_CategoryIndex, 0), _
                                           String.Format("={0}", l_YColumnCells.Offset(l_CategoryIndex - 1, 0).Address))
                    l_YColumnCells_YFill.Offset(l_SeriesStepM2 * l_RowsPerStep + (l_NumberOfStepsAfterFirst - 1) * l_RowsPerStep + 1 + l_CategoryIndex, 0).Value = 0
                    l_SeriesStepM2 += 2
                End If
                ' this will cause the next Category primary bar to begin after the secondary level of the end of the previous category primary level steps
                ' plus the SPACER (which was blank cells under the X/Y values (except the XValue in first column of block is = to the LastXValue in the block to the left)
                l_SeriesStepM2 += l_NumberOfSteps

            Next l_CategoryIndex

            ' The row count is l_SeriesStepM2 + l_PointsToUse. For example, two categories of
            ' 10 steps each give 24 + 2 = 26 rows.
            p_YCol = l_YColumnCells_YFill.Resize(l_SeriesStepM2 * l_RowsPerStep + l_PointsToUse, 1)
            ' The X range has the same height as the Y range, so the chart pairs each row one to
            ' one.
            p_XCol = l_XColumnCells_XFill.Resize(l_SeriesStepM2 * l_RowsPerStep + l_PointsToUse, 1)
            ' The series is added from these Y and X column ranges.
            AddSeries5(0, p_YCol, p_XCol, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

            ' A 100 percent minus Y error bar on every point reaches down to zero. The series'
            ' error bars thus shade the whole area under the stepped line.
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBar(Direction:=Excel.XlErrorBarDirection.xlY, _
                        Include:=Excel.XlErrorBarInclude.xlErrorBarIncludeMinusValues, _
                        Type:=Excel.XlErrorBarType.xlErrorBarTypePercent, Amount:=100)

            ' The new series is always the last one in SeriesCollection, so Count indexes it.
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves.Item(p_SeriesNumber).CurveName

            ' Add entry to Legend
            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusVisible, String.Format("Histogram2 1 {0}", p_Curves.Item(p_SeriesNumber).CurveName))
            ' Set Range2 to Fill Style
            SetSeriesErrorBarToFillOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars, _
                                           GraphType.DistributionGraph, p_SeriesNumber, p_Curves.Item(p_SeriesNumber).Color, p_Curves.Item(p_SeriesNumber).FillStyle)
        End If

        ' Rows per outline point. Discrete bars on a distribution graph need 4, forming a
        ' rectangle. Because And binds tighter than Or, the next test reads Bars, or Line with
        ' DiscreteLine, and needs 3. Everything else needs 2.
        If p_Graph.GraphType() = GraphType.DistributionGraph And _
                    p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine And _
                    p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary = DrawingStyle.Bars Then
            'For Discrete, sequence is x1 Y(x1),x2 0, next x1 Y(x2)
            l_NumberOfPoints = 4
        ElseIf p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary = DrawingStyle.Bars Or p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary = DrawingStyle.Line And _
                p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine Then
            'Must insure zero for bottom of each bar
            l_NumberOfPoints = 3
        Else
            ' Two rows per point draw a flat segment from one X to the next at the left point's Y.
            l_NumberOfPoints = 2
        End If

        ' Scatter points need only the point itself and override every case above.
        If p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.ScatterPoints Then
            l_NumberOfPoints = 1
        End If

        Dim l_XColumnNumber_XLine As Integer
        Dim l_XColumnCells_XLine As Excel.Range

        Dim l_YColumnNumber_CurveName As Integer
        Dim l_YColumnCells_CurveName As Excel.Range

        ' The outline uses the third and fourth of the series' four chart columns, shifted the
        ' same way as the fill when secondary.
        If p_IsSecondary = False Then
            ' X line across top of bars for the category
            l_XColumnNumber_XLine = l_ChartDataLeftColumn + p_SeriesNumber * 4 + 3
            l_XColumnCells_XLine = p_DataRange.Offset(l_ChartDataTopRow, l_XColumnNumber_XLine)
            ' Y values for the CurveName legend entry
            l_YColumnNumber_CurveName = l_ChartDataLeftColumn + p_SeriesNumber * 4 + 4
            l_YColumnCells_CurveName = p_DataRange.Offset(l_ChartDataTopRow, l_YColumnNumber_CurveName)

            l_XColumnCells_XLine.Value = String.Format("XLine{0}", p_SeriesNumber)
            l_YColumnCells_CurveName.Value = p_Curves.Item(p_SeriesNumber).CurveName


            l_XColumnCells_XLine = p_DataRange.Offset(l_ChartDataTopRow + 1, l_XColumnNumber_XLine)
            l_YColumnCells_CurveName = p_DataRange.Offset(l_ChartDataTopRow + 1, l_YColumnNumber_CurveName)
        Else
            ' X line across top of bars for the category
            l_XColumnNumber_XLine = l_ChartDataLeftColumn + p_SeriesNumber * 4 + 3 + p_NumberOfSeries * 4
            l_XColumnCells_XLine = p_DataRange.Offset(l_ChartDataTopRow, l_XColumnNumber_XLine)
            ' Y values for the CurveName legend entry
            l_YColumnNumber_CurveName = l_ChartDataLeftColumn + p_SeriesNumber * 4 + 4 + p_NumberOfSeries * 4
            l_YColumnCells_CurveName = p_DataRange.Offset(l_ChartDataTopRow, l_YColumnNumber_CurveName)

            l_XColumnCells_XLine.Value = String.Format("XLine2{0}", p_SeriesNumber)
            l_YColumnCells_CurveName.Value = p_Curves.Item(p_SeriesNumber).CurveName


            l_XColumnCells_XLine = p_DataRange.Offset(l_ChartDataTopRow + 1, l_XColumnNumber_XLine)
            l_YColumnCells_CurveName = p_DataRange.Offset(l_ChartDataTopRow + 1, l_YColumnNumber_CurveName)

        End If
        ' The row under the header starts the outline at the first X with a Y of zero, so the
        ' first bar rises from the baseline. Point rows start one row lower.
        l_XColumnCells_XLine.Value = l_XColumnCells.Offset(0, 0)
        l_YColumnCells_CurveName.Value = 0

        ' A non-discrete outline with more than one row per point draws one step per gap
        ' between neighbours, like the fill, so it ends on the last real X2.
        Dim l_OutlinePoints As Integer = p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints
        If (p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary <> DrawingType.DiscreteLine) And (l_NumberOfPoints > 1) Then l_OutlinePoints -= 1

        ' Point p occupies rows (p - 1) * l_NumberOfPoints + 1 through p * l_NumberOfPoints below
        ' the start row.
        For l_Point = 1 To l_OutlinePoints
            If p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary = DrawingStyle.Bars Then
                If p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine Then
                    ' Four rows trace a rectangle: left edge at zero, left edge at Y, right edge
                    ' at Y, right edge at zero.
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0).Value = CDbl(l_XColumnCells.Offset(-1 + l_Point, 0).Value) - l_DiscreteHistogramBarWidth
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 2, 0).Value = CDbl(l_XColumnCells.Offset(-1 + l_Point, 0).Value) - l_DiscreteHistogramBarWidth
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 3, 0).Value = CDbl(l_XColumnCells.Offset(-1 + l_Point, 0).Value) + l_DiscreteHistogramBarWidth
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 4, 0).Value = CDbl(l_XColumnCells.Offset(-1 + l_Point, 0).Value) + l_DiscreteHistogramBarWidth
                Else
                    ' Three rows draw a vertical rise at the left X, then a flat top to the next X
                    ' at the left point's Y.
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0).Value = l_XColumnCells.Offset(-1 + l_Point, 0)
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 2, 0).Value = l_XColumnCells.Offset(-1 + l_Point, 0)
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 3, 0).Value = l_XColumnCells.Offset(l_Point, 0)
                End If
            ElseIf p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary() = DrawingStyle.Line And _
                        p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary() = DrawingType.DiscreteLine Then
                ' Line-style discrete points draw a vertical spike from zero up to Y and back to
                ' zero at the same X.
                l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0).Value = l_XColumnCells.Offset(-1 + l_Point, 0)
                l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 2, 0).Value = l_XColumnCells.Offset(-1 + l_Point, 0)
                l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 3, 0).Value = l_XColumnCells.Offset(-1 + l_Point, 0)
            Else
                ' Scatter points get one row at their own X. Otherwise a two-row segment runs to
                ' the next point's X.
                If l_NumberOfPoints = 1 Then
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0).Value = l_XColumnCells.Offset(-1 + l_Point, 0)
                Else
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0).Value = l_XColumnCells.Offset(-1 + l_Point, 0)
                    l_XColumnCells_XLine.Offset((l_Point - 1) * l_NumberOfPoints + 2, 0).Value = l_XColumnCells.Offset(l_Point, 0)
                End If
            End If

            ' The Y cells refer to the source table, so the outline follows later edits to the Y2
            ' values.
            If p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary() = DrawingStyle.Bars Then
                If p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine Then
                    l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0).Value = 0
                    SetFormulaXLocal(g_Context, l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 2, 0), _
                         String.Format("={0}", l_YColumnCells.Offset(-1 + l_Point, 0).Address))
                    SetFormulaXLocal(g_Context, l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 3, 0), _
                         String.Format("={0}", l_YColumnCells.Offset(-1 + l_Point, 0).Address))
                    l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 4, 0).Value = 0

                Else
                    l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0).Value = 0
                    SetFormulaXLocal(g_Context, l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 2, 0), _
                         String.Format("={0}", l_YColumnCells.Offset(-1 + l_Point, 0).Address))
                    SetFormulaXLocal(g_Context, l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 3, 0), _
                         String.Format("={0}", l_YColumnCells.Offset(-1 + l_Point, 0).Address))
                End If
            ElseIf p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary() = DrawingStyle.Line And _
                        p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary() = DrawingType.DiscreteLine Then
                l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0).Value = 0
                SetFormulaXLocal(g_Context, l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 2, 0), _
                     String.Format("={0}", l_YColumnCells.Offset(-1 + l_Point, 0).Address))
                l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 3, 0).Value = 0

            Else
                If l_NumberOfPoints = 1 Then
                    SetFormulaXLocal(g_Context, l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0), _
                         String.Format("={0}", l_YColumnCells.Offset(-1 + l_Point, 0).Address))
                Else
                    SetFormulaXLocal(g_Context, l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 1, 0), _
                         String.Format("={0}", l_YColumnCells.Offset(-1 + l_Point, 0).Address))
                    SetFormulaXLocal(g_Context, l_YColumnCells_CurveName.Offset((l_Point - 1) * l_NumberOfPoints + 2, 0), _
                         String.Format("={0}", l_YColumnCells.Offset(-1 + l_Point, 0).Address))
                End If
            End If
        Next l_Point

        ' Set the bottom value of the primary bar after looping to the Secondary values
        ' Must reference the secondary XFill column, for negatives can't reference the Y secondary values, I associate with testing for negative values?
        If p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary() = DrawingStyle.Bars Then
            ' Closing row after the last point. For discrete bars, it sits at the last X plus half
            ' a bar width.
            If p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary = DrawingType.DiscreteLine Then
                l_XColumnCells_XLine.Offset((p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints - 1) * l_NumberOfPoints + 4, 0).Value = CDbl(l_XColumnCells.Offset(p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints - 1, 0).Value) + l_DiscreteHistogramBarWidth
            Else
                ' Non-discrete bars close at the last real X2, because the outline covered only
                ' the gaps.
                l_XColumnCells_XLine.Offset((l_OutlinePoints - 1) * l_NumberOfPoints + 4, 0).Value = l_XColumnCells.Offset(l_OutlinePoints, 0)
            End If
            ' Dropping to zero closes the last bar back to the baseline.
            l_YColumnCells_CurveName.Offset((l_OutlinePoints - 1) * l_NumberOfPoints + 4, 0).Value = 0
        ElseIf p_Curves.Item(p_SeriesNumber).DrawingStyleSecondary() = DrawingStyle.Line And _
                    p_Curves.Item(p_SeriesNumber).DrawingTypeSecondary() = DrawingType.DiscreteLine Then
            ' The discrete line closes one row past the last spike, at the last X, on the
            ' baseline.
            l_XColumnCells_XLine.Offset((p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints - 1) * l_NumberOfPoints + 4, 0).Value = l_XColumnCells.Offset(p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints - 1, 0)
            l_YColumnCells_CurveName.Offset((p_Curves.Item(p_SeriesNumber).NumberOfSecondaryPoints - 1) * l_NumberOfPoints + 4, 0).Value = 0
        Else
            ' Two-row and one-row outlines close at the last X2 with a Y of zero.
            l_XColumnCells_XLine.Offset((l_OutlinePoints - 1) * l_NumberOfPoints + 3, 0).Value = l_XColumnCells.Offset(l_OutlinePoints, 0)
            l_YColumnCells_CurveName.Offset((l_OutlinePoints - 1) * l_NumberOfPoints + 3, 0).Value = 0
        End If


        ' Place all the X values with the desired offset into a column range
        p_YCol = l_YColumnCells_CurveName.Resize(l_OutlinePoints * l_NumberOfPoints + 2, 1)
        ' Don't think need to set value before adding series, didn't have to for other PrimaryOnly series
        p_XCol = l_XColumnCells_XLine.Resize(l_OutlinePoints * l_NumberOfPoints + 2, 1)

        ' The outline height is the start row plus l_OutlinePoints * l_NumberOfPoints rows plus
        ' the closing row. For example, 5 non-discrete bar points give 4 * 3 + 2 = 14 rows.
        AddSeries5(1, p_YCol, p_XCol, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
        ' The outline goes on the secondary axis group, so the axis settings below apply to it and
        ' not to the fill series.
        p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).AxisGroup = Excel.XlAxisGroup.xlSecondary

        ' The secondary value axis has a fixed top of 1 and an automatic bottom and tick spacing.
        With CType(p_ExcelChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlSecondary), Excel.Axis)
            .MinimumScaleIsAuto = True
            .MaximumScale = 1
            .MinorUnitIsAuto = True
            .MajorUnitIsAuto = True
            .Crosses = Excel.XlAxisCrosses.xlAxisCrossesAutomatic
            .ReversePlotOrder = False
            .ScaleType = Excel.XlScaleType.xlScaleLinear
            .DisplayUnit = CType(0, Excel.XlDisplayUnit)
        End With

        ' Any error from selecting the primary value axis is ignored. On Error GoTo 0 restores
        ' normal error handling for the remaining calls.
        On Error Resume Next
        p_ExcelChart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary).Select()
        On Error GoTo 0

        ' Set CurveName to BorderOverlay
        SetSeriesToBorderSecondaryColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), _
                                                GraphType.DistributionGraph, p_SeriesNumber, p_Curves.Item(p_SeriesNumber).Color, p_Curves.Item(p_SeriesNumber).SecondaryOverlayColor)

        ' Add entry to Legend
        p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible, "")
    End Sub

#End Region

End Module
