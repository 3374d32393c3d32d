' Draws one curve as a histogram on an Excel chart by writing helper tables onto the worksheet
' below an anchor cell and adding chart series that read those tables. HistogramLogFilled first
' copies the curve's points into a two-column X/Y table. For Bars or Solid styles it then builds a
' dense fill table whose rows zigzag between a near-zero floor and each bar height, so that a line
' series looks shaded. It then builds an outline table of step, spike or rectangle vertices. Most
' fill and outline Y cells are formulas pointing back at the Y table, so the chart follows edits
' there. Primary and secondary series share one anchor and are kept apart by column shifts based
' on the series count.
Imports Galvator
Imports Galvator.DT.Core
Imports Galvator.DT.Core.ColorUtil
Imports Galvator.DT.XLUtil
Imports Microsoft.Office.Interop.Excel

Partial Module Risk_5_GraphHistogram
    ''' <summary>
    ''' The series index selects both the curve and the worksheet columns used. p_NumberOfSeries
    ''' only matters for secondary series, where it moves every table past the columns of all
    ''' primary series. p_IsLogXScale switches fill X positions from linear steps to
    ''' log-interpolated ones and keeps the 250 / nPoints strip count.
    ''' </summary>
    Sub HistogramLogFilled(ByVal p_ExcelChart As Chart, ByVal p_DataRange As Range, ByVal p_Graph As PXGGraph, ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, Optional ByVal p_IsSecondary As Boolean = False, Optional ByVal p_NumberOfSeries As Integer = 1, Optional ByVal p_IsLogXScale As Boolean = False, Optional ByVal p_IsLogYScale As Boolean = False)

        Dim i As Integer
        Dim j As Integer
        Dim n As Integer
        Dim nPoints As Integer
        Dim HistWidth As Double
        Dim HistWidthOffset As Double
        Dim HorLinesRequired As Integer
        Dim RowOfFirst As Integer
        Dim ColOfFirst As Integer
        Dim Increment As Integer
        Dim SheetCounter As Integer
        Dim ColumnsOfHist As Integer
        Dim RowsOfHist As Integer
        Dim FirstPass As Boolean
        Dim n_XLoopValue As Integer
        Dim n_YValIncrement As Integer
        Dim XFillRange As Range
        Dim YFillRange As Range
        Dim XLineRange As Range
        Dim YLineRange As Range
        Dim XRange As Range
        Dim YRange As Range
        Dim r_SeriesValues As Range
        Dim r_SeriesXValues As Range
        Dim LegVis As PXGLegendEntryStatusType

        Dim xMinLog As Double
        Dim xMaxLog As Double
        Dim xStepLog As Double

        ' n is used again at the end for the outline's closing vertex and its series length.
        n = p_Curves(p_SeriesNumber).NumberOfPoints

        ' Only the top-left cell of the passed range is kept, so every Offset below is measured
        ' from that single anchor cell, whatever the range's size.
        p_DataRange = p_DataRange.Resize(1, 1)

        ' From here any runtime error, including a failing worksheet or chart call, is skipped and
        ' execution continues with the next statement, so a failing step leaves its cells or
        ' series unset rather than stopping the chart.
        On Error Resume Next

        ' The source X/Y table starts 32 rows below and 4 columns right of the anchor, and each
        ' series takes two columns, so series 1 uses columns 6 and 7 from the anchor.
        ColOfFirst = 4
        RowOfFirst = 32


        ' Fill and outline tables start 2500 rows below the anchor, and each series takes four
        ' columns: fill X, fill Y, outline X, outline Y. Increment stays 0 and only shifts those
        ' columns.
        SheetCounter = 2500
        Increment = 0

        'I create my tables here and then run the loop
        If p_IsSecondary = False Then
            ' The header row holds the labels X{n} and Y{n}, and data rows follow directly beneath
            ' it.
            XRange = p_DataRange.Offset(RowOfFirst, ColOfFirst + 2 * p_SeriesNumber + 0)
            YRange = p_DataRange.Offset(RowOfFirst, ColOfFirst + 2 * p_SeriesNumber + 1)

            XRange.Value = String.Format("X{0}", p_SeriesNumber)
            YRange.Value = String.Format("Y{0}", p_SeriesNumber)

            XRange = p_DataRange.Offset(RowOfFirst + 1, ColOfFirst + 2 * p_SeriesNumber + 0)
            YRange = p_DataRange.Offset(RowOfFirst + 1, ColOfFirst + 2 * p_SeriesNumber + 1)

            For i = 0 To p_Curves(p_SeriesNumber).NumberOfPoints - 1
                XRange.Offset(i).Value = p_Curves(p_SeriesNumber).X(i)
                ' Non-positive Y values become 1e-15 so that the points stay plottable on a
                ' logarithmic value axis, which cannot show zero or negatives.
                If p_Curves(p_SeriesNumber).Y(i) > 0 Then
                    YRange.Offset(i).Value = p_Curves(p_SeriesNumber).Y(i)
                Else
                    YRange.Offset(i).Value = 0.000000000000001
                End If
            Next i
        Else
            ' Secondary series are placed after all primary columns: with 3 series, secondary
            ' series 1 lands 6 columns further right than primary series 1. X comes from the
            ' curve's X2 values while Y still comes from Y.
            XRange = p_DataRange.Offset(RowOfFirst, ColOfFirst + 2 * p_SeriesNumber + 0 + p_NumberOfSeries * 2)
            YRange = p_DataRange.Offset(RowOfFirst, ColOfFirst + 2 * p_SeriesNumber + 1 + p_NumberOfSeries * 2)

            XRange.Value = String.Format("X2{0}", p_SeriesNumber)
            YRange.Value = String.Format("Y2{0}", p_SeriesNumber)

            XRange = p_DataRange.Offset(RowOfFirst + 1, ColOfFirst + 2 * p_SeriesNumber + 0 + p_NumberOfSeries * 2)
            YRange = p_DataRange.Offset(RowOfFirst + 1, ColOfFirst + 2 * p_SeriesNumber + 1 + p_NumberOfSeries * 2)

            For i = 0 To p_Curves(p_SeriesNumber).NumberOfPoints - 1
                XRange.Offset(i).Value = p_Curves(p_SeriesNumber).X2(i)
                If p_Curves(p_SeriesNumber).Y(i) > 0 Then
                    YRange.Offset(i).Value = p_Curves(p_SeriesNumber).Y(i)
                Else
                    YRange.Offset(i).Value = 0.000000000000001
                End If
            Next

        End If

        ' XRange now points at the first data cell, so Offset(-1) is the header. The call gets
        ' NumberOfPoints + 1 rows (header plus data) and 2 columns, matching the table just
        ' written.
        SimpleTableFormat(XRange.Offset(-1), p_Curves(p_SeriesNumber).NumberOfPoints + 1, 2, 1)

        ' ----------------------------------------------------------

        nPoints = p_Curves(p_SeriesNumber).NumberOfPoints
        ' The first and last primary X values are taken as the span, even for secondary series
        ' whose table holds X2, so X must ascend for the step below to be positive.
        xMaxLog = p_Curves(p_SeriesNumber).X(p_Curves(p_SeriesNumber).NumberOfPoints - 1)
        xMinLog = p_Curves(p_SeriesNumber).X(0)
        ' The span is cut into 250 equal steps, and one step is the width of a fill strip in
        ' linear mode; X from 1 to 10 gives a step of 0.036.
        xStepLog = (xMaxLog - xMinLog) / 250.0

        ' This is the default number of strips per interval, kept as-is on log X axes. CInt rounds
        ' to nearest, so 10 points give 25 strips and 6 points give 42 (41.67 rounded).
        ColumnsOfHist = CInt(250 / nPoints)

        ' Discrete bars on a distribution graph become narrow rectangles one hundredth of the axis
        ' span wide, centred on each X: an axis from 0 to 50 gives width 0.5 and half-width offset
        ' 0.25. In the other branches the offset stays 0.
        If (p_Graph.GraphType = GraphType.DistributionGraph And p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Then
            HistWidth = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / 100.0
            HistWidthOffset = HistWidth / 2.0
        ElseIf nPoints > 1 Then
            HistWidth = (xMaxLog - xMinLog) / (nPoints - 1)
        Else
            HistWidth = xMaxLog - xMinLog
        End If

        ' On a linear X axis the strip count is recomputed so that strips of width xStepLog fill
        ' one interval. For 10 points from 1 to 10 the width is 1, and 1 / 0.036 + 0.5 = 28.28,
        ' giving 28 strips.
        If p_IsLogXScale = False Then
            ColumnsOfHist = CInt(HistWidth / xStepLog + 0.5)              ' Multiplicity of X values - allows columns of equal width
        End If

        RowsOfHist = 0                                            ' Transform to even spacing for rows on Y axis for Histograms
        FirstPass = False
        If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Or p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid Then   'Do the fill
            ' Fill columns are the first two of the series' four-column block. A header row at row
            ' 2500 carries XFill{n} and the curve name, and data starts one row below.
            If p_IsSecondary = False Then
                XFillRange = p_DataRange.Offset(SheetCounter, Increment + (p_SeriesNumber * 4) + 1)
                YFillRange = p_DataRange.Offset(SheetCounter, Increment + (p_SeriesNumber * 4) + 2)

                XFillRange.Value = String.Format("XFill{0}", p_SeriesNumber)
                YFillRange.Value = p_Curves(p_SeriesNumber).CurveName

                XFillRange = p_DataRange.Offset(SheetCounter + 1, Increment + (p_SeriesNumber * 4) + 1)
                YFillRange = p_DataRange.Offset(SheetCounter + 1, Increment + (p_SeriesNumber * 4) + 2)
            Else
                XFillRange = p_DataRange.Offset(SheetCounter, Increment + (p_SeriesNumber * 4) + 1 + p_NumberOfSeries * 4)
                YFillRange = p_DataRange.Offset(SheetCounter, Increment + (p_SeriesNumber * 4) + 2 + p_NumberOfSeries * 4)

                XFillRange.Value = String.Format("XFill2{0}", p_SeriesNumber)
                YFillRange.Value = p_Curves(p_SeriesNumber).CurveName

                XFillRange = p_DataRange.Offset(SheetCounter + 1, Increment + (p_SeriesNumber * 4) + 1 + p_NumberOfSeries * 4)
                YFillRange = p_DataRange.Offset(SheetCounter + 1, Increment + (p_SeriesNumber * 4) + 2 + p_NumberOfSeries * 4)
            End If

            ' Discrete curves get one bar per point; other types fill the NumberOfPoints - 1
            ' intervals between consecutive points.
            If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                n_XLoopValue = p_Curves(p_SeriesNumber).NumberOfPoints
            Else
                n_XLoopValue = p_Curves(p_SeriesNumber).NumberOfPoints - 1
            End If

            ' Histogram curves use two rows per strip so each strip's row pair is distinct. With
            ' increment 1, a strip's second row lands on the next strip's first row and is
            ' overwritten by it.
            n_YValIncrement = 1
            If p_Curves(p_SeriesNumber).DrawingType = DrawingType.Histogram Then n_YValIncrement = 2

            Dim XCategories(n_XLoopValue) As Double

            For i = 0 To n_XLoopValue - 1
                XCategories(i) = p_Curves(p_SeriesNumber).X(i)
            Next

            ' Each interval i runs from X(i-1) to X(i) and is cut into ColumnsOfHist strips.
            ' RowsOfHist grows after every interval to push the next block further down.
            For i = 1 To n_XLoopValue

                ' I Should expand X-direction now according to ColumnsOfHist
                For j = 1 To ColumnsOfHist
                    Dim LogXA, LogXB, LogXC, XX As Double


                    ' X must be positive for a finite Log10. Strip edges are spaced evenly in log
                    ' space: between 10 and 100 with 4 strips, j = 1 to 4 gives 10, 17.78, 31.62
                    ' and 56.23.
                    LogXA = Math.Log10(p_Curves(p_SeriesNumber).X(i - 1))
                    LogXB = Math.Log10(p_Curves(p_SeriesNumber).X(i))

                    LogXC = ((LogXB - LogXA) / ColumnsOfHist) * (j - 1) + LogXA


                    XX = 10.0 ^ LogXC


                    ' Before the first strip of each interval, one extra floor row (1e-200) is
                    ' written at the interval's left edge so that the fill rises from the
                    ' baseline.
                    If j = 1 Then
                        If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                            XFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i - 1, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) + (j - 1) * xStepLog - HistWidthOffset
                            XLRange.SetFormulaXLocal(g_Context, YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i - 1, 0), String.Format("={0}", 1.0E-200))
                        Else
                            If Not p_IsLogXScale Then
                                XFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i - 1, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) + (j - 1) * xStepLog
                            Else
                                XFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i - 1, 0).Value = XX
                            End If
                            XLRange.SetFormulaXLocal(g_Context, YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i - 1, 0), String.Format("={0}", 1.0E-200))
                        End If
                    End If

                    ' Discrete bars write one row per strip that references the point's Y,
                    ' starting HistWidthOffset left of the point and stepping xStepLog right per
                    ' strip.
                    If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                        XFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) + (j - 1) * xStepLog - HistWidthOffset
                        XLRange.SetFormulaXLocal(g_Context, YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
                    Else
                        ' Both rows of a strip get the same X, which gives a vertical segment. In
                        ' linear mode X advances by xStepLog per strip; in log mode it is the
                        ' interpolated XX.
                        If Not p_IsLogXScale Then
                            XFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) + (j - 1) * xStepLog
                        Else
                            XFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i, 0).Value = XX
                        End If
                        ' FirstPass alternates the order of floor and Y within each strip's pair.
                        ' With increment 2 and the first interval at base 0, rows read floor,
                        ' floor, Y, Y, floor, floor, Y, Y and so on, so the series zigzags up and
                        ' down across the interval and the strips together look solid.
                        If FirstPass Then
                            XLRange.SetFormulaXLocal(g_Context, YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
                        Else
                            XLRange.SetFormulaXLocal(g_Context, YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i, 0), String.Format("={0}", 1.0E-200))
                        End If

                        If Not p_IsLogXScale Then
                            XFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 1 + i, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) + (j - 1) * xStepLog
                        Else
                            XFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 1 + i, 0).Value = XX
                        End If
                        If FirstPass Then
                            XLRange.SetFormulaXLocal(g_Context, YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 1 + i, 0), String.Format("={0}", 1.0E-200))
                        Else
                            XLRange.SetFormulaXLocal(g_Context, YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 1 + i, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
                        End If

                        ' Flipping after every strip keeps consecutive pairs joined alternately
                        ' along the top and along the floor.
                        FirstPass = (Not FirstPass)
                    End If

                Next j

                ' After the strip loop, j is left at ColumnsOfHist + 1, so the (j - 1) rows below
                ' are the same rows as the ColumnsOfHist ones. The right edge gets the bar height
                ' and then the floor, which closes the shape. That edge is X(i-1) +
                ' HistWidthOffset for discrete bars and the next point X(i) otherwise.
                If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    XFillRange.Offset(RowsOfHist * n_YValIncrement + ColumnsOfHist * n_YValIncrement + 0 + i, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) + HistWidthOffset
                    XFillRange.Offset(RowsOfHist * n_YValIncrement + ColumnsOfHist * n_YValIncrement + 1 + i, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) + HistWidthOffset


                    'and last colum of X1 offset
                    XLRange.SetFormulaXLocal(g_Context, YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))

                    YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 1 + i, 0).Value = 1.0E-200

                    RowsOfHist += 2
                Else
                    'and last colum of X1 offset
                    XFillRange.Offset(RowsOfHist * n_YValIncrement + ColumnsOfHist * n_YValIncrement + 0 + i, 0).Value = XRange.Offset(i, 0)
                    XFillRange.Offset(RowsOfHist * n_YValIncrement + ColumnsOfHist * n_YValIncrement + 1 + i, 0).Value = XRange.Offset(i, 0)
                    XLRange.SetFormulaXLocal(g_Context, YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 0 + i, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))

                    YFillRange.Offset(RowsOfHist * n_YValIncrement + (j - 1) * n_YValIncrement + 1 + i, 0).Value = 1.0E-200

                    RowsOfHist += 2
                End If
                ' Each interval uses ColumnsOfHist + 2 units of RowsOfHist, which are multiplied
                ' by the increment when rows are addressed.
                RowsOfHist += ColumnsOfHist
            Next i

            ' The length comes from the final RowsOfHist: with increment 2, one interval and 4
            ' strips, RowsOfHist is 6 and 6 * 2 - 1 + 1 gives 12 rows.
            r_SeriesValues = YFillRange.Resize(RowsOfHist * n_YValIncrement - 1 + n_XLoopValue, 1)
            r_SeriesXValues = XFillRange.Resize(RowsOfHist * n_YValIncrement - 1 + n_XLoopValue, 1)

            ' The lines that follow treat the chart's last series (index Count) as the one just
            ' added here.
            Call AddSeries5(0, r_SeriesValues, r_SeriesXValues, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

            ' Add an ErrorBar to the series so that apparently low mins
            ' don't show they have no data.
            Call CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludeMinusValues, XlErrorBarType.xlErrorBarTypePercent, 99.999999999)

            ' The fill series takes the curve name and gets a visible legend entry, labelled
            ' Histogram 1 plus the name, placed at the current entry count.
            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).Name = p_Curves(p_SeriesNumber).CurveName
            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusVisible, String.Format("Histogram 1 {0}", p_Curves(p_SeriesNumber).CurveName))

            ' Fill colour and fill style come from the curve.
            SetSeriesHistogramToFillOrTheme(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), GraphType.DistributionGraph, p_SeriesNumber, p_Curves(p_SeriesNumber).Color, p_Curves(p_SeriesNumber).FillStyle)

        End If

        '---- now do the same for Bars and discrete line

        If p_Graph.GraphType = GraphType.DistributionGraph And p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
            ' HorLinesRequired is the number of outline rows per point: 4 for a centred discrete
            ' rectangle, 3 for a bar step or a discrete spike, and 2 for a flat step. A plain Line
            ' type overrides all of these with 1.
            HorLinesRequired = 4
        ElseIf p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Or (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line And p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) Then
            HorLinesRequired = 3
        Else : HorLinesRequired = 2
        End If

        If p_Curves(p_SeriesNumber).DrawingType = DrawingType.Line Then HorLinesRequired = 1

        ' Outline columns are the third and fourth of the series' block, with a header at row 2500
        ' holding XLine{n}. Secondary series are shifted four columns per series.
        If p_IsSecondary = False Then
            XLineRange = p_DataRange.Offset(SheetCounter, Increment + (p_SeriesNumber * 4) + 3)
            YLineRange = p_DataRange.Offset(SheetCounter, Increment + (p_SeriesNumber * 4) + 4)

            XLineRange.Value = String.Format("XLine{0}", p_SeriesNumber)
            YLineRange.Value = p_Curves(p_SeriesNumber).CurveName

            XLineRange = p_DataRange.Offset(SheetCounter + 1, Increment + (p_SeriesNumber * 4) + 3)
            YLineRange = p_DataRange.Offset(SheetCounter + 1, Increment + (p_SeriesNumber * 4) + 4)
        Else
            XLineRange = p_DataRange.Offset(SheetCounter, Increment + (p_SeriesNumber * 4) + 3 + p_NumberOfSeries * 4)
            YLineRange = p_DataRange.Offset(SheetCounter, Increment + (p_SeriesNumber * 4) + 4 + p_NumberOfSeries * 4)

            XLineRange.Value = String.Format("XLine2{0}", p_SeriesNumber)
            YLineRange.Value = p_Curves(p_SeriesNumber).CurveName

            XLineRange = p_DataRange.Offset(SheetCounter + 1, Increment + (p_SeriesNumber * 4) + 3 + p_NumberOfSeries * 4)
            YLineRange = p_DataRange.Offset(SheetCounter + 1, Increment + (p_SeriesNumber * 4) + 4 + p_NumberOfSeries * 4)
        End If
        ' XRange still points at the first data cell, so the outline starts at the first X on the
        ' floor.
        XLineRange.Value = XRange.Offset(0, 0)
        YLineRange.Value = 1.0E-200

        For i = 1 To p_Curves(p_SeriesNumber).NumberOfPoints      ' Necessary for Histogram style
            ' Point i owns rows (i-1)*H+1 to (i-1)*H+H after the starting row. Discrete bars trace
            ' a rectangle: with X = 5 and offset 0.25, the four rows are (4.75, floor), (4.75, Y),
            ' (5.25, Y) and (5.25, floor).
            If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
                If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    XLineRange.Offset((i - 1) * HorLinesRequired + 1, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) - HistWidthOffset
                    XLineRange.Offset((i - 1) * HorLinesRequired + 2, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) - HistWidthOffset
                    XLineRange.Offset((i - 1) * HorLinesRequired + 3, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) + HistWidthOffset
                    XLineRange.Offset((i - 1) * HorLinesRequired + 4, 0).Value = CDbl(XRange.Offset(i - 1, 0).Value) + HistWidthOffset
                Else
                    ' Other bars rise at X(i-1) and run along Y(i-1) to the next point X(i),
                    ' giving a step.
                    XLineRange.Offset((i - 1) * HorLinesRequired + 1, 0).Value = XRange.Offset(i - 1, 0)
                    XLineRange.Offset((i - 1) * HorLinesRequired + 2, 0).Value = XRange.Offset(i - 1, 0)

                    XLineRange.Offset((i - 1) * HorLinesRequired + 3, 0).Value = XRange.Offset(i, 0)
                End If
            Else
                ' A discrete line draws a vertical spike at each X: floor, Y, floor.
                If (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line) Then
                    XLineRange.Offset((i - 1) * HorLinesRequired + 1, 0).Value = XRange.Offset(i - 1, 0)
                    XLineRange.Offset((i - 1) * HorLinesRequired + 2, 0).Value = XRange.Offset(i - 1, 0)
                    XLineRange.Offset((i - 1) * HorLinesRequired + 3, 0).Value = XRange.Offset(i - 1, 0)
                ElseIf HorLinesRequired = 1 Then
                    XLineRange.Offset((i - 1) * HorLinesRequired + 1, 0).Value = XRange.Offset(i - 1, 0)
                Else
                    ' Two rows at X(i-1) and X(i), both at Y(i-1), give a flat top per interval
                    ' with no vertical edges.
                    XLineRange.Offset((i - 1) * HorLinesRequired + 1, 0).Value = XRange.Offset(i - 1, 0)
                    XLineRange.Offset((i - 1) * HorLinesRequired + 2, 0).Value = XRange.Offset(i, 0)
                End If
            End If

            If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
                If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    YLineRange.Offset((i - 1) * HorLinesRequired + 1, 0).Value = 1.0E-200
                    XLRange.SetFormulaXLocal(g_Context, YLineRange.Offset((i - 1) * HorLinesRequired + 2, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
                    XLRange.SetFormulaXLocal(g_Context, YLineRange.Offset((i - 1) * HorLinesRequired + 3, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
                    YLineRange.Offset((i - 1) * HorLinesRequired + 4, 0).Value = 1.0E-200
                Else
                    YLineRange.Offset((i - 1) * HorLinesRequired + 1, 0).Value = 1.0E-200
                    XLRange.SetFormulaXLocal(g_Context, YLineRange.Offset((i - 1) * HorLinesRequired + 2, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
                    XLRange.SetFormulaXLocal(g_Context, YLineRange.Offset((i - 1) * HorLinesRequired + 3, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
                End If
            ElseIf p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line Then
                YLineRange.Offset((i - 1) * HorLinesRequired + 1, 0).Value = 1.0E-200
                XLRange.SetFormulaXLocal(g_Context, YLineRange.Offset((i - 1) * HorLinesRequired + 2, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
                YLineRange.Offset((i - 1) * HorLinesRequired + 3, 0).Value = 1.0E-200
            ElseIf HorLinesRequired = 1 Then
                XLRange.SetFormulaXLocal(g_Context, YLineRange.Offset((i - 1) * HorLinesRequired + 1, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
            Else
                XLRange.SetFormulaXLocal(g_Context, YLineRange.Offset((i - 1) * HorLinesRequired + 1, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
                XLRange.SetFormulaXLocal(g_Context, YLineRange.Offset((i - 1) * HorLinesRequired + 2, 0), String.Format("={0}", YRange.Offset(i - 1, 0).Address))
            End If
        Next

        ' Extra x Array point to accomodate step function
        If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
            ' A final floor vertex closes the last shape, at row (n-1)*H+4 for bars and (n-1)*H+3
            ' otherwise. For discrete bars this rewrites the last point's fourth row with the same
            ' right edge and floor values.
            If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                XLineRange.Offset((n - 1) * HorLinesRequired + 4, 0).Value = CDbl(XRange.Offset(n - 1, 0).Value) + HistWidthOffset
            Else
                XLineRange.Offset((n - 1) * HorLinesRequired + 4, 0).Value = XRange.Offset(n, 0)
            End If
            YLineRange.Offset((n - 1) * HorLinesRequired + 4, 0).Value = 1.0E-200
        Else
            XLineRange.Offset((n - 1) * HorLinesRequired + 3, 0).Value = XRange.Offset(n, 0)
            YLineRange.Offset((n - 1) * HorLinesRequired + 3, 0).Value = 1.0E-200
        End If

        ' The series covers n*H + 2 rows from the first data row; for example, 5 points with H = 3
        ' give 17 rows.
        r_SeriesValues = YLineRange.Resize(n * HorLinesRequired + 2, 1)
        r_SeriesXValues = XLineRange.Resize(n * HorLinesRequired + 2, 1)

        Call AddSeries5(1, r_SeriesValues, r_SeriesXValues, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

        ' Every style except Line is outlined in black.
        If Not p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line Then
            SetSeriesHistogramToOutlineOrTheme(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), GraphType.DistributionGraph, p_SeriesNumber, ColorToCOMRGBInteger(Color.Black, False), p_Curves(p_SeriesNumber).FillStyle)
        End If

        ' The outline series is named Outline. For Bars and Solid its legend entry stays hidden,
        ' because the fill series already shows the curve; for other styles it is renamed to the
        ' curve and shown.
        CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).Name = "Outline"

        If (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Or p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid) Then
            LegVis = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
        Else
            LegVis = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).Name = p_Curves(p_SeriesNumber).CurveName
        End If

        ' The outline's legend entry is labelled Histogram 2 plus the curve name, with the
        ' visibility chosen above.
        p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), LegVis, String.Format("Histogram 2 {0}", p_Curves(p_SeriesNumber).CurveName))

    End Sub

End Module
