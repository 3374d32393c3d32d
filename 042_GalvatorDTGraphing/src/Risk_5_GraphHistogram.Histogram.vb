' Turns one curve of a graph into worksheet data and then into Excel chart series. The curve's X
' and Y values are first copied into a two-column table 32 rows below an anchor cell. Every later
' cell draws on that table, either by reading its X values or through formulas that point at its Y
' cells, so editing a Y value there changes the chart. The sampled fill and the outline are
' written into a four-column block per series that starts 2500 rows below the anchor. The fill is
' added first, only for Bars or Solid styles, and is drawn with downward error bars; the outline
' follows, and each series gets a PXGLegend entry.
Partial Module Risk_5_GraphHistogram

#Region "------------------------------------------------- Histogram -------------------------------------------------"

    ''' <summary>
    ''' Builds the series for curve p_SeriesNumber of p_Curves on p_ExcelChart. The fill series is
    ''' built only for Bars or Solid styles, while the outline series is built for every style.
    ''' Every cell position is an offset from the top-left cell of p_DataRange, and each series
    ''' number gets its own columns, so calling this for several series places their data side by
    ''' side.
    ''' </summary>
    Public Sub Histogram(ByVal p_ExcelChart As Microsoft.Office.Interop.Excel.Chart, _
                                  ByVal p_DataRange As Microsoft.Office.Interop.Excel.Range, _
                                  ByVal p_Graph As PXGGraph, _
                                  ByVal p_Curves As PXGCurves, _
                                  ByVal p_SeriesNumber As Integer)

        ' Kept apart from the curve's own count because the outline step below lowers it by one
        ' for stepped shapes.
        Dim v_NumberOfPoints As Integer = p_Curves(p_SeriesNumber).NumberOfPoints

        ' Shrinks the anchor to its top-left cell so every Offset below counts from that single
        ' cell; the caller's variable is not reassigned because the parameter is ByVal.
        p_DataRange = p_DataRange.Resize(1, 1)

        ' From here on, a statement that raises a runtime error is skipped and the next one runs,
        ' so a failed cell write or conversion does not stop the routine and leaves that cell as
        ' it was.
        On Error Resume Next
        Dim v_Index As Integer
        Dim v_Offset As Integer
        Dim v_Interval As Integer
        Dim v_NumberofIntervals As Integer
        Dim v_ChartInterval As Double
        Dim v_Intervals As Double
        Dim v_Max As Double
        Dim v_Min As Double
        Dim v_PointsToAdd As Integer
        Dim v_XDataRange As Microsoft.Office.Interop.Excel.Range
        Dim v_YDataRange As Microsoft.Office.Interop.Excel.Range
        Dim v_XWallRange As Microsoft.Office.Interop.Excel.Range
        Dim v_XLineRange As Microsoft.Office.Interop.Excel.Range
        Dim v_YLineRange As Microsoft.Office.Interop.Excel.Range
        Dim v_YRangeToGraph As Microsoft.Office.Interop.Excel.Range
        Dim v_XRangeToGraph As Microsoft.Office.Interop.Excel.Range
        Dim v_HalfInterval As Double

        Dim v_OffsetDataRange As Microsoft.Office.Interop.Excel.Range
        Dim v_PointsToAddBars As Integer

        Dim v_XOffset As Integer
        Dim v_XOffsetDataRange As Integer

        Dim v_BarHeight As Integer
        Dim v_TotalNumberOfPoints As Integer
        Dim Visible As PXGLegendEntryStatusType

        Dim v_StartColumn As Integer
        Dim v_SheetSize As Integer
        ' The source table's header row is 32 rows below the anchor, and its columns start 4 to
        ' the right, two per series. The fill and outline block has its header 2500 rows down. For
        ' series 2, the source X and Y go to column offsets 8 and 9, and the block uses offsets 9
        ' to 12.
        Dim v_kStart As Integer = 32
        v_StartColumn = 4
        v_SheetSize = 2500
        ' v_XOffset is a row multiplier that the fill sets to 1, while v_XOffsetDataRange shifts
        ' the whole block sideways and stays 0.
        v_XOffset = 0
        v_XOffsetDataRange = 0

        'Set up source X axis values 
        v_XDataRange = p_DataRange.Offset(v_kStart, v_StartColumn _
                + 2 * p_SeriesNumber + 0)
        v_YDataRange = p_DataRange.Offset(v_kStart, v_StartColumn _
                + 2 * p_SeriesNumber + 1)
        ' The header cells name the columns by series number, for example X2 and Y2.
        v_XDataRange.Value = String.Format("X{0}", p_SeriesNumber)
        v_YDataRange.Value = String.Format("Y{0}", p_SeriesNumber)

        ' Moves both ranges to the first data row, so from here Offset(i) is point i and
        ' Offset(-1) is the header.
        v_XDataRange = p_DataRange.Offset(v_kStart + 1, v_StartColumn _
                + 2 * p_SeriesNumber + 0)
        v_YDataRange = p_DataRange.Offset(v_kStart + 1, v_StartColumn _
                + 2 * p_SeriesNumber + 1)

        ' Copies the points as plain values; the fill and outline later read X back from these
        ' cells and point their Y formulas at them.
        For v_Index = 0 To p_Curves(p_SeriesNumber).NumberOfPoints - 1
            v_XDataRange.Offset(v_Index).Value = p_Curves(p_SeriesNumber).X(v_Index)
            v_YDataRange.Offset(v_Index).Value = p_Curves(p_SeriesNumber).Y(v_Index)
        Next

        ' Formats the table from its header row down, NumberOfPoints + 1 rows by 2 columns.
        Risk_5_Utilities.SimpleTableFormat(v_XDataRange.Offset(-1), p_Curves(p_SeriesNumber).NumberOfPoints + 1, 2, 1)

        v_NumberofIntervals = p_Curves(p_SeriesNumber).NumberOfPoints
        ' Takes the first and last X as the range, so the points are expected in ascending X
        ' order.
        v_Max = p_Curves(p_SeriesNumber).X(p_Curves(p_SeriesNumber).NumberOfPoints - 1)
        v_Min = p_Curves(p_SeriesNumber).X(0)
        ' This is the fill sampling step: the X span split into 250 parts. For example, X from 0
        ' to 100 gives 0.4, and each bar of the fill is drawn as a run of points that far apart.
        v_ChartInterval = (v_Max - v_Min) / 250
        'calculate the width for the bars like we would for a line graph
        If (p_Graph.GraphType = GraphType.DistributionGraph) And _
                (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) And _
                (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Then
            ' Discrete bars on a distribution graph get a fixed width of one hundredth of the axis
            ' span, centred on each X by the half width. For an axis from 0 to 50, that is 0.5
            ' wide, or 0.25 each side.
            v_Intervals = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / 100
            v_HalfInterval = v_Intervals / 2
        ElseIf v_NumberofIntervals > 1 Then

            ' Otherwise the width is the mean gap between points, so 11 points from 0 to 100 give
            ' 10. The half width stays 0 on these branches, so shapes are not shifted sideways.
            v_Intervals = (v_Max - v_Min) / (v_NumberofIntervals - 1)
        Else

            ' A single point gives max minus min, which is 0.
            v_Intervals = (v_Max - v_Min)
        End If

        ' This is the number of sampling steps per bar. Adding 0.5 before CInt turns a non-integer
        ' ratio into the next whole number up: a width of 9.72 with a 0.4 step gives a ratio of
        ' 24.3, which becomes 25.
        v_Interval = CInt((v_Intervals / v_ChartInterval) + 0.5)
        v_Offset = 0

        If (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Or _
                (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid) Then

            'set up the title
            v_OffsetDataRange = p_DataRange.Offset(v_SheetSize, v_XOffsetDataRange + p_SeriesNumber * 4 + 1)
            ' The fill X goes in block column 4n+1 and the fill Y in 4n+2, with the header on the
            ' block's first row.
            v_XWallRange = p_DataRange.Offset(v_SheetSize, v_XOffsetDataRange + p_SeriesNumber * 4 + 2)

            v_OffsetDataRange.Value = String.Format("XFill{0}", p_SeriesNumber)
            v_XWallRange.Value = p_Curves(p_SeriesNumber).CurveName

            ' Data starts one row lower, so Offset row 0 of these ranges is the first fill point.
            v_OffsetDataRange = p_DataRange.Offset(v_SheetSize + 1, v_XOffsetDataRange + p_SeriesNumber * 4 + 1)
            v_XWallRange = p_DataRange.Offset(v_SheetSize + 1, v_XOffsetDataRange + p_SeriesNumber * 4 + 2)

            If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                ' Discrete curves get one bar per point; other curves get one bar per gap between
                ' neighbours, so N points make N - 1 bars.
                v_BarHeight = p_Curves(p_SeriesNumber).NumberOfPoints
            Else
                v_BarHeight = p_Curves(p_SeriesNumber).NumberOfPoints - 1
            End If

            v_XOffset = 1

            ' Each bar is written as a run of rows: a baseline point, one top point per sampling
            ' step, and two closing rows. A top point's row is v_Offset + step - 1 + v_Index. Here
            ' v_Offset counts the step and closing rows of earlier bars, and v_Index adds one row
            ' per bar for its baseline point, so consecutive runs follow each other with no gap.
            For v_Index = 1 To v_BarHeight
                If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    v_Interval = CInt((v_Intervals / v_ChartInterval) + 0.5)
                Else
                    ' Non-discrete bars take their step count from the gap to the next X, read
                    ' back from the source table. For example, a gap of 3.9 with a 0.4 step gives
                    ' 9.75 + 0.5, which rounds to 10.
                    v_Interval = CInt((CType(v_XDataRange.Offset(v_Index, 0).Value, System.Double) - _
                                    CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double)) _
                                    / v_ChartInterval + 0.5)
                End If

                For v_PointsToAddBars = 1 To v_Interval
                    'Set the bottom left point
                    If v_PointsToAddBars = 1 Then
                        If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                            v_OffsetDataRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                    v_XOffset + 0 + v_Index - 1, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) + ((v_PointsToAddBars - 1) * v_ChartInterval) - v_HalfInterval
                            XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_XWallRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                    v_XOffset + 0 + v_Index - 1, 0), String.Format("={0}", 0))
                        Else
                            v_OffsetDataRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                    v_XOffset + 0 + v_Index - 1, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) + ((v_PointsToAddBars - 1) * v_ChartInterval)
                            XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_XWallRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                    v_XOffset + 0 + v_Index - 1, 0), String.Format("={0}", 0))
                        End If
                    End If

                    If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                        ' The top points of a discrete bar run from X minus the half width in
                        ' steps of v_ChartInterval, each holding a formula equal to that point's
                        ' Y.
                        v_OffsetDataRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                v_XOffset + 0 + v_Index, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) + ((v_PointsToAddBars - 1) * v_ChartInterval) - v_HalfInterval

                        XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_XWallRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                v_XOffset + 0 + v_Index, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                    Else
                        v_OffsetDataRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                v_XOffset + 0 + v_Index, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) + ((v_PointsToAddBars - 1) * v_ChartInterval)

                        ' Histogram and Staircase hold the left point's Y across the whole gap.
                        If (p_Curves(p_SeriesNumber).DrawingType = DrawingType.Histogram) Or (p_Curves(p_SeriesNumber).DrawingType = DrawingType.Staircase) Then
                            XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_XWallRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                v_XOffset + 0 + v_Index, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                        ElseIf p_Curves(p_SeriesNumber).DrawingType = DrawingType.Line Then
                            ' Line interpolates linearly: Y(i-1) + (Y(i) - Y(i-1)) times the share
                            ' of the gap covered so far, written into the formula as a number.
                            ' With X from 10 to 14 and a 0.4 step, step 3 uses (3 - 1) * 0.4 / 4 =
                            ' 0.2.
                            XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_XWallRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                v_XOffset + 0 + v_Index, 0), String.Format("={0}+ ({1} - {2}) * {3}", v_YDataRange.Offset(v_Index - 1, 0).Address, v_YDataRange.Offset(v_Index, 0).Address, v_YDataRange.Offset(v_Index - 1, 0).Address, ((v_PointsToAddBars - 1) * v_ChartInterval / (p_Curves(p_SeriesNumber).X(v_Index) - p_Curves(p_SeriesNumber).X(v_Index - 1)))))

                        End If
                    End If
                Next

                ' After the loop, v_PointsToAddBars is v_Interval + 1, so the Y rows written below
                ' line up with the two closing X rows.
                If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    'to finish the fill series we do not need to repeat the 1st 2 values because 
                    'of the discontinuity issue. If the fill has vertices and is gradient filled then the first two 
                    'values need to be repeated
                    v_OffsetDataRange.Offset(v_Offset * v_XOffset + v_Interval * v_XOffset + 0 + v_Index, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) + v_HalfInterval
                    v_OffsetDataRange.Offset(v_Offset * v_XOffset + v_Interval * v_XOffset + 1 + v_Index, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) + v_HalfInterval

                    ' For the closing rows, the top-right corner keeps the bar's Y and the
                    ' bottom-right corner returns to 0, bringing the bar back down to the
                    ' baseline.
                    XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_XWallRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                                v_XOffset + 0 + v_Index, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                    v_XWallRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * v_XOffset + 1 + v_Index, 0).Value = 0
                    ' The two closing rows are counted here, and the step rows on the next line;
                    ' the baseline row is accounted for by v_Index.
                    v_Offset = v_Offset + 2
                Else
                    ' Non-discrete bars close at the next point's X, so neighbouring bars meet
                    ' without a gap.
                    v_OffsetDataRange.Offset(v_Offset * v_XOffset + v_Interval * v_XOffset + 0 + v_Index, 0).Value = v_XDataRange.Offset(v_Index, 0)
                    v_OffsetDataRange.Offset(v_Offset * v_XOffset + v_Interval * v_XOffset + 1 + v_Index, 0).Value = v_XDataRange.Offset(v_Index, 0)
                    XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_XWallRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * _
                            v_XOffset + 0 + v_Index, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                    v_XWallRange.Offset(v_Offset * v_XOffset + (v_PointsToAddBars - 1) * v_XOffset + 1 + v_Index, 0).Value = 0
                    v_Offset = v_Offset + 2
                End If
                v_Offset = v_Offset + v_Interval
            Next

            ' v_Offset is now the sum of (steps + 2) over all bars. For example, 10 bars of 25
            ' steps give 270, so the series spans 270 + 10 = 280 rows from the block's
            ' first row.
            v_YRangeToGraph = v_XWallRange.Resize(v_Offset * v_XOffset + v_BarHeight, 1)
            v_XRangeToGraph = v_OffsetDataRange.Resize(v_Offset * v_XOffset + v_BarHeight, 1)
            ' AddSeries5 receives the Y column first and then the X column, both sized to the rows
            ' just written.
            Risk_5_Utilities.AddSeries5(0, v_YRangeToGraph, v_XRangeToGraph, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

            'set the series options to be that of the original chart
            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, Microsoft.Office.Interop.Excel.SeriesCollection).Count), Microsoft.Office.Interop.Excel.Series).ErrorBar( _
                                    Microsoft.Office.Interop.Excel.XlErrorBarDirection.xlY, _
                                    Microsoft.Office.Interop.Excel.XlErrorBarInclude.xlErrorBarIncludeMinusValues, _
                                    Microsoft.Office.Interop.Excel.XlErrorBarType.xlErrorBarTypePercent, 100)

            '--- Set I.S name
            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, Microsoft.Office.Interop.Excel.SeriesCollection).Count), Microsoft.Office.Interop.Excel.Series).Name = p_Curves(p_SeriesNumber).CurveName

            Visible = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
            ' The legend entry is appended at the current entry count, marked visible and labelled
            ' Histogram 1 with the curve name.
            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), Visible, String.Format("Histogram 1 {0}", p_Curves(p_SeriesNumber).CurveName))

            ' Colours the error bars from the curve's Color and FillStyle.
            Risk_5_Utilities.SetSeriesErrorBarToFillOrTheme(CType(p_ExcelChart.SeriesCollection( _
                    CType(p_ExcelChart.SeriesCollection, Microsoft.Office.Interop.Excel.SeriesCollection).Count), Microsoft.Office.Interop.Excel.Series).ErrorBars, GraphType.DistributionGraph, p_SeriesNumber, p_Curves(p_SeriesNumber).Color, p_Curves(p_SeriesNumber).FillStyle)

        End If

        'calculate the width for the bars like we would for a line graph
        If (p_Graph.GraphType = GraphType.DistributionGraph) And _
                (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) And _
                (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Then
            ' Rows per outline point: 4 for centred rectangles (baseline, up, across, down).
            v_TotalNumberOfPoints = 4
        ElseIf (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Or _
                (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line) And _
                (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) Then
            'not a valid option so set it at some default
            v_TotalNumberOfPoints = 3
        Else
            ' Because And binds tighter than Or, the branch above takes every Bars style, and Line
            ' style only together with DiscreteLine; that gives 3 rows. Every other case, such as
            ' Solid, uses 2.
            v_TotalNumberOfPoints = 2
        End If
        'reset to the default in the case of a rectangle
        If p_Curves(p_SeriesNumber).DrawingType = DrawingType.Line Then
            ' DrawingType Line overrides any of the above with one row per point.
            v_TotalNumberOfPoints = 1
        End If
        ' The outline uses the block's third and fourth columns, 4n+3 and 4n+4, next to the fill
        ' columns.
        v_XLineRange = p_DataRange.Offset(v_SheetSize, v_XOffsetDataRange _
                          + p_SeriesNumber * 4 + 3)

        v_YLineRange = p_DataRange.Offset(v_SheetSize, v_XOffsetDataRange _
                          + p_SeriesNumber * 4 + 4)
        v_XLineRange.Value = String.Format("XLine{0}", p_SeriesNumber)
        v_YLineRange.Value = p_Curves(p_SeriesNumber).CurveName

        v_XLineRange = p_DataRange.Offset(v_SheetSize + 1, v_XOffsetDataRange _
                          + p_SeriesNumber * 4 + 3)
        v_YLineRange = p_DataRange.Offset(v_SheetSize + 1, v_XOffsetDataRange _
                          + p_SeriesNumber * 4 + 4)
        ' The first outline row is the first X at height 0, so the outline starts on the baseline;
        ' the loop rows start at offset 1.
        v_XLineRange.Value = v_XDataRange.Offset(0, 0)
        v_YLineRange.Value = 0

        v_PointsToAdd = p_Curves(p_SeriesNumber).NumberOfPoints
        ' A non-discrete outline with more than one row per point draws one step per gap
        ' between neighbours, like the fill, so it ends on the last real X.
        If (p_Curves(p_SeriesNumber).DrawingType <> DrawingType.DiscreteLine) And (v_TotalNumberOfPoints > 1) Then
            v_NumberOfPoints = v_NumberOfPoints - 1
            v_PointsToAdd = v_NumberOfPoints
        End If
        ' Point i uses rows (i - 1) * v_TotalNumberOfPoints + 1 onward. For example, with 2 rows
        ' per point, point 3 fills rows 5 and 6.
        For v_Index = 1 To v_PointsToAdd
            If (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Then
                'additional empty row will have to be added when discrete line and bars graph
                If (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) Then
                    ' Discrete bars trace a rectangle around X: the left edge is at X - h twice
                    ' and the right edge at X + h twice, matched by Y values of 0, Y, Y, 0 below.
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) - v_HalfInterval
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 2, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) - v_HalfInterval
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 3, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) + v_HalfInterval
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 4, 0).Value = CType(v_XDataRange.Offset(v_Index - 1, 0).Value, System.Double) + v_HalfInterval
                Else
                    ' Stepped bars go up at the left X and across to the next X at the same
                    ' height, with Y values of 0, Y, Y.
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0).Value = v_XDataRange.Offset(v_Index - 1, 0)
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 2, 0).Value = v_XDataRange.Offset(v_Index - 1, 0)
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 3, 0).Value = v_XDataRange.Offset(v_Index, 0)
                End If
            ElseIf (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) And _
                (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line) Then
                'point = # * 2 - 2 -->therefore break point ( / 2)+1 = #  -->eg for 4 periods # breaks = 3 point in and straight up and straight down = 4 breaks = ( 4 / 2 ) + 1 = 3 components
                v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0).Value = v_XDataRange.Offset(v_Index - 1, 0)
                ' Discrete lines draw a vertical spike: three rows at the same X with Y values of
                ' 0, Y, 0.
                v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 2, 0).Value = v_XDataRange.Offset(v_Index - 1, 0)
                v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 3, 0).Value = v_XDataRange.Offset(v_Index - 1, 0)
            Else
                'this is in the case of a rectangle when they are close together but not overlapping
                'eg line with break >1/2 period
                If v_TotalNumberOfPoints = 1 Then
                    ' One row per point makes a plain polyline through the points.
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0).Value = v_XDataRange.Offset(v_Index - 1, 0)
                Else
                    ' Two rows per point make a staircase: each level starts at X(i-1) and runs to
                    ' X(i) at Y(i-1).
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0).Value = v_XDataRange.Offset(v_Index - 1, 0)
                    v_XLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 2, 0).Value = v_XDataRange.Offset(v_Index, 0)
                End If
            End If

            If (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Then
                If (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) Then
                    v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0).Value = 0
                    ' The Y cells are formulas pointing at the source table, so they follow edits
                    ' to it, while the baseline cells hold the constant 0.
                    XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 2, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                    XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 3, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                    v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 4, 0).Value = 0
                Else
                    v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0).Value = 0
                    XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 2, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                    XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 3, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                End If
            ElseIf (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) And _
                (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line) Then
                'point = # * 2 - 2 -->therefore break point ( / 2)+1 = #  -->eg for 4 periods # breaks = 3 point in and straight up and straight down = 4 breaks = ( 4 / 2 ) + 1 = 3 components
                v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0).Value = 0
                XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 2, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 3, 0).Value = 0
            Else
                If v_TotalNumberOfPoints = 1 Then
                    XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                Else
                    XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 1, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                    XLUtil.XLRange.SetFormulaXLocal(MainModule.g_Context, v_YLineRange.Offset((v_Index - 1) * v_TotalNumberOfPoints + 2, 0), String.Format("={0}", v_YDataRange.Offset(v_Index - 1, 0).Address))
                End If
            End If
        Next

        ' This closing row brings the outline back to 0 at its right end.
        If (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Then

            If (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) Then
                v_XLineRange.Offset((v_NumberOfPoints - 1) * v_TotalNumberOfPoints + 4, 0).Value = CType(v_XDataRange.Offset(v_NumberOfPoints - 1, 0).Value, System.Double) + v_HalfInterval
            Else
                v_XLineRange.Offset((v_NumberOfPoints - 1) * v_TotalNumberOfPoints + 4, 0).Value = v_XDataRange.Offset(v_NumberOfPoints, 0)
            End If
            v_YLineRange.Offset((v_NumberOfPoints - 1) * v_TotalNumberOfPoints + 4, 0).Value = 0

        ElseIf (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) And _
            (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line) Then
            v_XLineRange.Offset((v_NumberOfPoints - 1) * v_TotalNumberOfPoints + 4, 0).Value = v_XDataRange.Offset(v_NumberOfPoints - 1, 0)
            v_YLineRange.Offset((v_NumberOfPoints - 1) * v_TotalNumberOfPoints + 4, 0).Value = 0
        Else
            ' For a two-row staircase of 4 points, v_NumberOfPoints is now 3: the loop fills rows
            ' 1 to 6, and this row 7 drops to 0 at the last X.
            v_XLineRange.Offset((v_NumberOfPoints - 1) * v_TotalNumberOfPoints + 3, 0).Value = v_XDataRange.Offset(v_NumberOfPoints, 0)
            v_YLineRange.Offset((v_NumberOfPoints - 1) * v_TotalNumberOfPoints + 3, 0).Value = 0
        End If

        ' The range covers the start row plus v_NumberOfPoints times the rows per point plus one
        ' more. In the staircase example, that is 3 * 2 + 2 = 8 rows, offsets 0 to 7.
        v_YRangeToGraph = v_YLineRange.Resize(v_NumberOfPoints * v_TotalNumberOfPoints + 2, 1)
        v_XRangeToGraph = v_XLineRange.Resize(v_NumberOfPoints * v_TotalNumberOfPoints + 2, 1)
        ' This is added after any fill series, so the outline is the chart's last series when it
        ' is named below.
        Risk_5_Utilities.AddSeries5(1, v_YRangeToGraph, v_XRangeToGraph, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
        If (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Or _
        (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid) Then
            ' When a fill was built, its legend entry is the visible one and this outline entry is
            ' hidden; otherwise the outline carries the visible entry and the curve name.
            Visible = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
        Else
            Visible = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, Microsoft.Office.Interop.Excel.SeriesCollection).Count), Microsoft.Office.Interop.Excel.Series).Name = p_Curves(p_SeriesNumber).CurveName
        End If
        ' The entry is appended as Histogram 2 with the curve name whether visible or not, so a
        ' call adds two entries when a fill was built and one otherwise.
        p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), Visible, String.Format("Histogram 2 {0}", p_Curves(p_SeriesNumber).CurveName))

    End Sub

#End Region

End Module
