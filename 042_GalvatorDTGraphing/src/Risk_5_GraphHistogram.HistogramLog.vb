' Draws one curve as a histogram-style chart on an Excel chart by filling worksheet helper columns
' and adding chart series that point at them. The curve's X and Y values are first copied into a
' two-column table below the anchor cell. Nonpositive Y values are replaced by a tiny positive
' value so that a logarithmic Y axis can plot them. For Bars or Solid styles, a densely sampled
' fill series is built far below that table, with each sample linked by formula to a table Y cell
' and drawn with near-100% downward error bars so the area under each bin is shaded. An outline
' series is then built beside the fill columns with a fixed number of rows per point chosen by
' drawing type, and each series added is registered with the graph's legend through AddSeries5 and
' LegendEntryIn. Secondary-axis curves use the same layout, shifted right past all primary
' columns.
Option Strict Off
Option Explicit On

Imports Galvator.DT.XLUtil

Partial Module Risk_5_GraphHistogram
   'Histogram graph
   Public Sub HistogramLog( _
         ByVal p_ExcelChart As Microsoft.Office.Interop.Excel.Chart, _
         ByVal p_DataRange As Microsoft.Office.Interop.Excel.Range, _
         ByVal p_Graph As PXGGraph, _
         ByVal p_Curves As PXGCurves, _
         ByVal p_SeriesNumber As Integer, _
         Optional ByVal p_IsSecondary As Boolean = False, _
         Optional ByVal p_NumberOfSeries As Integer = 1, _
         Optional ByVal p_IsLogXScale As Boolean = False, _
         Optional ByVal p_IsLogYScale As Boolean = False _
       )

      ' Read before error trapping starts, so a bad series number raises to the caller here; the
      ' value sizes the closing outline row and the final outline range.
      Dim l_pointCount As Integer = p_Curves.Item(p_SeriesNumber).NumberOfPoints

      ' Collapses the anchor to its top-left cell so every Offset below is measured from one cell
      ' and addresses a single cell.
      p_DataRange = p_DataRange.Resize(1, 1)

      ' From here on, any failing statement, such as Log10 of a nonpositive x or a chart call on a
      ' missing series, is skipped and execution continues with the next statement, so output can
      ' be partial.
      On Error Resume Next

      Dim l_tempInt As Integer
      Dim l_i As Integer
      Dim l_xValues As Microsoft.Office.Interop.Excel.Range
      Dim l_yValues As Microsoft.Office.Interop.Excel.Range
      Dim l_xFill As Microsoft.Office.Interop.Excel.Range
      Dim l_yFill As Microsoft.Office.Interop.Excel.Range
      Dim l_xLine As Microsoft.Office.Interop.Excel.Range
      Dim l_yLine As Microsoft.Office.Interop.Excel.Range
      Dim l_xParray As Microsoft.Office.Interop.Excel.Range
      Dim l_yParray As Microsoft.Office.Interop.Excel.Range
      Dim l_numberOfPts As Integer
      Dim l_maxXValue As Double
      Dim l_minXValue As Double
      Dim l_xStep As Double
      Dim l_binWidth As Double
      Dim l_numberOfInternalPoints As Integer
      Dim l_multFactor As Integer
      Dim l_xHalfWidth As Double

      Dim l_dataStartRow As Integer
      Dim l_dataStartCol As Integer

      ' The data table header row sits 32 rows below the anchor, and columns start 4 to the right;
      ' each series takes two columns, X then Y.
      l_dataStartRow = CInt(32)
      l_dataStartCol = CInt(4)

      Dim l_tempStartRow As Integer
      ' Fill and outline helper columns start 2500 rows below the anchor, with four columns per
      ' series: fill X, fill Y, outline X, outline Y.
      l_tempStartRow = CInt(2500)

      Dim l_tempStartCol As Integer
      l_tempStartCol = 0

      Dim l_i2 As Integer
      Dim l_ptsPerStep As Integer

      Dim l_oldx1 As Double
      Dim l_oldx2 As Double

      Dim l_newx As Double
      Dim l_newy As Double

      Dim l_legendEntryStatus As PXGLegendEntryStatusType

      Dim p1 As Integer

      Dim errBarBegin As Microsoft.Office.Interop.Excel.ErrorBars

      'should alwasy have same number of pts
      'as for log plts
      If p_IsSecondary = False Then


         ' Primary series n uses column offsets 4+2n and 5+2n; for n = 1 that is offsets 6 and 7.
         l_xValues = p_DataRange.Offset(l_dataStartRow, l_dataStartCol + 2 * p_SeriesNumber + 0)
         l_yValues = p_DataRange.Offset(l_dataStartRow, l_dataStartCol + 2 * p_SeriesNumber + 1)


         l_xValues.Value = String.Format("X{0}", p_SeriesNumber)
         l_yValues.Value = String.Format("Y{0}", p_SeriesNumber)

         ' Values start one row under the headers, and each point goes one row further down
         ' through Offset(index).
         l_xValues = p_DataRange.Offset(l_dataStartRow + 1, l_dataStartCol + 2 * p_SeriesNumber + 0)
         l_yValues = p_DataRange.Offset(l_dataStartRow + 1, l_dataStartCol + 2 * p_SeriesNumber + 1)

         'if all bins were empty in rbes then the y values loaded up (resized array) when getting values were 1e-1200
         'get values sets the display values to be empty if these were repeated
         'if this exponent used on x axis then invalid reference used on graphs
         'bin no longer in Z array but ranges already dimensioned

         For l_tempInt = 0 To p_Curves.Item(p_SeriesNumber).NumberOfPoints - 1

            l_xValues.Offset(l_tempInt).Value = p_Curves.Item(p_SeriesNumber).X(l_tempInt)

            If p_Curves.Item(p_SeriesNumber).Y(l_tempInt) > 0 Then
               l_yValues.Offset(l_tempInt).Value = p_Curves.Item(p_SeriesNumber).Y(l_tempInt)
            Else
               ' A log Y axis cannot plot zero or negatives, so such bins get 1e-15 instead of
               ' their real value.
               l_yValues.Offset(l_tempInt).Value = 1.0E-15
            End If
         Next
      Else

         ' Secondary series sit after all primary pairs: with 3 series, secondary series 1 uses
         ' offsets 4+2+6 = 12 and 13.
         l_xValues = p_DataRange.Offset(l_dataStartRow, l_dataStartCol + 2 * p_SeriesNumber + 0 + p_NumberOfSeries * 2)
         l_yValues = p_DataRange.Offset(l_dataStartRow, l_dataStartCol + 2 * p_SeriesNumber + 1 + p_NumberOfSeries * 2)


         l_xValues.Value = String.Format("X2{0}", p_SeriesNumber)
         l_yValues.Value = String.Format("Y2{0}", p_SeriesNumber)

         l_xValues = p_DataRange.Offset(l_dataStartRow + 1, l_dataStartCol + 2 * p_SeriesNumber + 0 + p_NumberOfSeries * 2)
         l_yValues = p_DataRange.Offset(l_dataStartRow + 1, l_dataStartCol + 2 * p_SeriesNumber + 1 + p_NumberOfSeries * 2)


         For l_tempInt = 0 To p_Curves.Item(p_SeriesNumber).NumberOfPoints - 1
            ' Secondary x comes from X2 while y still comes from Y, with the same nonpositive
            ' substitution.
            l_xValues.Offset(l_tempInt).Value = p_Curves.Item(p_SeriesNumber).X2(l_tempInt)

            If p_Curves.Item(p_SeriesNumber).Y(l_tempInt) > 0 Then
               l_yValues.Offset(l_tempInt).Value = p_Curves.Item(p_SeriesNumber).Y(l_tempInt)
            Else
               l_yValues.Offset(l_tempInt).Value = 1.0E-15
            End If
         Next
      End If

      ' Boxes the header row plus every value row of the two columns just written; l_xValues is
      ' already on the first value row, hence Offset(-1).
      SimpleTableFormat(l_xValues.Offset(-1), p_Curves.Item(p_SeriesNumber).NumberOfPoints + 1, 2, 1)


      l_numberOfPts = p_Curves.Item(p_SeriesNumber).NumberOfPoints


      ' Takes the first and last points as the x range, which assumes X is in ascending order.
      l_maxXValue = p_Curves.Item(p_SeriesNumber).X(p_Curves.Item(p_SeriesNumber).NumberOfPoints - 1)
      l_minXValue = p_Curves.Item(p_SeriesNumber).X(0)

      'sub interval to plot
      l_xStep = (l_maxXValue - l_minXValue) / 250.0#

      ' Spreads about 250 samples over the whole curve, so 10 points give 25 interior samples per
      ' bin; this count is kept only for a log X axis. With zero points the Double division gives
      ' infinity, CInt overflows, and the skipped error leaves the count at 0.
      l_numberOfInternalPoints = CInt(250.0# / l_numberOfPts)


      'there are p_Curves.item(p_SeriesNumber).NumberOfPoints +1
      'x axis bins
      'so rrement to generate draw pts
      'use existing data values as data range
      If p_Graph.GraphType = [GraphType].DistributionGraph And p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine And p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Bars Then
         ' Distribution bar charts draw each discrete point as a bar one hundredth of the axis
         ' span wide, centred on the point; l_xHalfWidth stays 0 in every other case.
         l_binWidth = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / 100.0#
         l_xHalfWidth = l_binWidth / 2.0#
      ElseIf l_numberOfPts > 1 Then
         ' Assumes equal spacing: points at 0, 2 and 4 give a bin width of 4 / 2 = 2.
         l_binWidth = (l_maxXValue - l_minXValue) / (l_numberOfPts - 1)
      Else
         l_binWidth = l_maxXValue - l_minXValue
      End If

      If p_IsLogXScale = False Then
         ' On a linear X axis, the interior sample count per bin is the bin width measured in
         ' xSteps, rounded. For example, 6 points from 0 to 5 give an xStep of 0.02 and a width of
         ' 1, so about 50 samples per bin.
         l_numberOfInternalPoints = CInt(l_binWidth / l_xStep + 0.5)
      End If

      l_i2 = 0

      'added for shade out reg grph feature
      If p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Bars Or p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Solid Then

         If p_IsSecondary = False Then

            ' Fill columns for series n are offsets 4n+1 and 4n+2 at row 2500; the Y header cell
            ' holds the curve name.
            l_xFill = p_DataRange.Offset(l_tempStartRow, l_tempStartCol + (p_SeriesNumber * 4) + 1)
            l_yFill = p_DataRange.Offset(l_tempStartRow, l_tempStartCol + (p_SeriesNumber * 4) + 2)

            l_xFill.Value = String.Format("XFill{0}", p_SeriesNumber)
            l_yFill.Value = p_Curves.Item(p_SeriesNumber).CurveName

            l_xFill = p_DataRange.Offset(l_tempStartRow + 1, l_tempStartCol + (p_SeriesNumber * 4) + 1)
            l_yFill = p_DataRange.Offset(l_tempStartRow + 1, l_tempStartCol + (p_SeriesNumber * 4) + 2)

         Else

            ' Secondary fill columns are shifted right by four columns per series, past every
            ' primary block.
            l_xFill = p_DataRange.Offset(l_tempStartRow, l_tempStartCol + (p_SeriesNumber * 4) + 1 + p_NumberOfSeries * 4)
            l_yFill = p_DataRange.Offset(l_tempStartRow, l_tempStartCol + (p_SeriesNumber * 4) + 2 + p_NumberOfSeries * 4)

            l_xFill.Value = String.Format("XFill2{0}", p_SeriesNumber)
            l_yFill.Value = p_Curves.Item(p_SeriesNumber).CurveName

            l_xFill = p_DataRange.Offset(l_tempStartRow + 1, l_tempStartCol + (p_SeriesNumber * 4) + 1 + p_NumberOfSeries * 4)
            l_yFill = p_DataRange.Offset(l_tempStartRow + 1, l_tempStartCol + (p_SeriesNumber * 4) + 2 + p_NumberOfSeries * 4)

         End If

         If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine Then
            ' A discrete line gives each point its own bar, while other types fill the span
            ' between consecutive points, which is one fewer than the point count.
            l_multFactor = p_Curves.Item(p_SeriesNumber).NumberOfPoints
         Else
            l_multFactor = p_Curves.Item(p_SeriesNumber).NumberOfPoints - 1
         End If

         'the discrete line for samples is done as a combo line chart
         'and made to look like a discrete line
         l_ptsPerStep = 1

         ' Each pass writes one bin as a block of N + 3 rows, where N is l_numberOfInternalPoints:
         ' a baseline row, N samples, a top row at the right edge and a closing baseline row. Bin
         ' t starts at row (t-1)*(N+3), because l_i2 plus l_tempInt in each offset adds up to that
         ' position.
         For l_tempInt = 1 To l_multFactor

            For l_i = 1 To l_numberOfInternalPoints

               'want to tanslate between log or exotic intervals back to real xcoors
               'make sure real xcoors for these pts where big/small enough
               l_oldx1 = Math.Log10(p_Curves.Item(p_SeriesNumber).X(l_tempInt - 1))
               l_oldx2 = Math.Log10(p_Curves.Item(p_SeriesNumber).X(l_tempInt))

               'or add dy to known x coors
               l_newx = (l_oldx2 - l_oldx1) / l_numberOfInternalPoints * (l_i - 1) + l_oldx1
               ' Samples are evenly spaced in log10 x between the two bin edges, and l_newy is the
               ' real x coordinate there despite its name. For example, edges 10 and 1000 with N =
               ' 2 give 10 and 100.
               l_newy = 10.0# ^ l_newx

               ' Before a bin's first sample, the row just above it gets the bin's left x at a
               ' height of 1e-200, the lowest a log Y axis shows, so the fill rises vertically
               ' from the baseline.
               If l_i = 1 Then
                  If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine Then
                     l_xFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt - 1, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) + (l_i - 1) * l_xStep - l_xHalfWidth
                     XLRange.SetFormulaXLocal(MainModule.g_Context, l_yFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt - 1, 0), String.Format("={0}", 1.0E-200))
                  Else
                     If p_IsLogXScale = False Then
                        l_xFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt - 1, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) + (l_i - 1) * l_xStep
                     Else
                        l_xFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt - 1, 0).Value = l_newy
                     End If
                     XLRange.SetFormulaXLocal(MainModule.g_Context, l_yFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt - 1, 0), String.Format("={0}", 1.0E-200))
                  End If
               End If

               If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine Then

                  ' Discrete bars start at the point minus half the bar width and step right by
                  ' xStep. Their height is a formula pointing at the point's Y cell, so editing
                  ' the table updates the chart.
                  l_xFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) + (l_i - 1) * l_xStep - l_xHalfWidth
                  XLRange.SetFormulaXLocal(MainModule.g_Context, l_yFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))

               Else

                  ' Linear X steps by xStep from the bin's left edge; log X uses the log-spaced
                  ' position computed above.
                  If p_IsLogXScale = False Then
                     l_xFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) + (l_i - 1) * l_xStep
                  Else
                     l_xFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt, 0).Value = l_newy
                  End If

                  ' Histogram and Staircase hold the left point's Y across the whole bin.
                  If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].Histogram Or p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].Staircase Then
                     XLRange.SetFormulaXLocal(MainModule.g_Context, l_yFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
                  ElseIf p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].Spline Then
                     ' Spline fill interpolates linearly between the two Y cells. The fraction
                     ' (i-1)*xStep over the bin's x width is computed now and fixed in the
                     ' formula: Y cells of 2 and 6 with a fraction of 0.25 give 3.
                     XLRange.SetFormulaXLocal(MainModule.g_Context, l_yFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt, 0), String.Format("={0}+ ({1} - {2}) * {3}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1), l_yValues.Offset(l_tempInt, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1), l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1), (l_i - 1) * l_xStep / (p_Curves.Item(p_SeriesNumber).X(l_tempInt) - p_Curves.Item(p_SeriesNumber).X(l_tempInt - 1))))
                  End If
               End If
            Next

            ' After the inner loop l_i is N + 1, so the (l_i - 1) offsets below land on the same
            ' rows as the x offsets that use N.
            If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine Then

               ' The right edge is written twice, first at the bin's height and then at 1e-200,
               ' giving a vertical drop back to the baseline before the next bin.
               l_xFill.Offset(l_i2 * l_ptsPerStep + l_numberOfInternalPoints * l_ptsPerStep + 0 + l_tempInt, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) + l_xHalfWidth

               l_xFill.Offset(l_i2 * l_ptsPerStep + l_numberOfInternalPoints * l_ptsPerStep + 1 + l_tempInt, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) + l_xHalfWidth

               XLRange.SetFormulaXLocal(MainModule.g_Context, l_yFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
               l_yFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 1 + l_tempInt, 0).Value = 1.0E-200

               l_i2 = l_i2 + 2

            Else
               ' For spans, the right edge is the next point's x, taken from the table cell.
               l_xFill.Offset(l_i2 * l_ptsPerStep + l_numberOfInternalPoints * l_ptsPerStep + 0 + l_tempInt, 0).Value = l_xValues.Offset(l_tempInt, 0)
               l_xFill.Offset(l_i2 * l_ptsPerStep + l_numberOfInternalPoints * l_ptsPerStep + 1 + l_tempInt, 0).Value = l_xValues.Offset(l_tempInt, 0)
               XLRange.SetFormulaXLocal(MainModule.g_Context, l_yFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 0 + l_tempInt, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
               l_yFill.Offset(l_i2 * l_ptsPerStep + (l_i - 1) * l_ptsPerStep + 1 + l_tempInt, 0).Value = 1.0E-200

               l_i2 = l_i2 + 2
            End If

            ' Advances past this bin's N samples plus its two closing rows; with N = 25 and 10
            ' bins the fill holds 10 * 28 = 280 rows.
            l_i2 = l_i2 + l_numberOfInternalPoints
         Next


         ' The range length equals l_multFactor blocks of N + 3 rows, which matches every row
         ' written above.
         l_yLine = l_yFill.Resize(l_i2 * l_ptsPerStep + l_multFactor, 1)
         l_xLine = l_xFill.Resize(l_i2 * l_ptsPerStep + l_multFactor, 1)

         ' The new series becomes the chart's last one, which the lines below reach through
         ' SeriesCollection.Count.
         AddSeries5(0, l_yLine, l_xLine, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")


         ' Minus-only Y error bars of nearly 100 percent run from each sample almost down to zero,
         ' so the dense vertical bars shade the area under the fill curve.
         p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBar(Direction:=Microsoft.Office.Interop.Excel.XlErrorBarDirection.xlY, Include:=Microsoft.Office.Interop.Excel.XlErrorBarInclude.xlErrorBarIncludeMinusValues, Type:=Microsoft.Office.Interop.Excel.XlErrorBarType.xlErrorBarTypePercent, Amount:=99.999999999)
         p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves.Item(p_SeriesNumber).CurveName

         l_legendEntryStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible

         'if using errrbars - the comma is a series separator problem
         'python not affected
         p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, l_legendEntryStatus, String.Format("Histogram 1 {0}", p_Curves.Item(p_SeriesNumber).CurveName))

         ' Styles those bars as thick continuous lines in the curve colour with capped ends so
         ' that they merge into a solid area.
         errBarBegin = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars

         errBarBegin.Border.LineStyle = Microsoft.Office.Interop.Excel.XlLineStyle.xlContinuous
         errBarBegin.Border.Color = p_Curves.Item(p_SeriesNumber).Color
         errBarBegin.Border.Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThick

         errBarBegin.EndStyle = Microsoft.Office.Interop.Excel.XlEndStyleCap.xlCap

         errBarBegin = Nothing

      End If


      ' p1 is the number of outline rows produced per data point. It is 4 for a centred
      ' distribution bar (bottom, top, top, bottom), 3 for bars and spikes, 2 for a flat step, and
      ' 1 for a spline, which overrides the others.
      If p_Graph.GraphType = [GraphType].DistributionGraph And p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine And p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Bars Then
         p1 = 4
      ElseIf p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Bars Or (p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Line And p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine) Then
         p1 = 3
      Else
         p1 = 2
      End If

      If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].Spline Then
         p1 = 1
      End If

      If p_IsSecondary = False Then

         ' Outline columns take offsets 4n+3 and 4n+4, right beside this series' fill columns in
         ' the same four-column block.
         l_xParray = p_DataRange.Offset(l_tempStartRow, l_tempStartCol + (p_SeriesNumber * 4) + 3)
         l_yParray = p_DataRange.Offset(l_tempStartRow, l_tempStartCol + (p_SeriesNumber * 4) + 4)

         l_xParray.Value = String.Format("XLine{0}", p_SeriesNumber)
         l_yParray.Value = p_Curves.Item(p_SeriesNumber).CurveName

         l_xParray = p_DataRange.Offset(l_tempStartRow + 1, l_tempStartCol + (p_SeriesNumber * 4) + 3)
         l_yParray = p_DataRange.Offset(l_tempStartRow + 1, l_tempStartCol + (p_SeriesNumber * 4) + 4)

      Else

         l_xParray = p_DataRange.Offset(l_tempStartRow, l_tempStartCol + (p_SeriesNumber * 4) + 3 + p_NumberOfSeries * 4)
         l_yParray = p_DataRange.Offset(l_tempStartRow, l_tempStartCol + (p_SeriesNumber * 4) + 4 + p_NumberOfSeries * 4)

         l_xParray.Value = String.Format("XLine2{0}", p_SeriesNumber)
         l_yParray.Value = p_Curves.Item(p_SeriesNumber).CurveName

         l_xParray = p_DataRange.Offset(l_tempStartRow + 1, l_tempStartCol + (p_SeriesNumber * 4) + 3 + p_NumberOfSeries * 4)
         l_yParray = p_DataRange.Offset(l_tempStartRow + 1, l_tempStartCol + (p_SeriesNumber * 4) + 4 + p_NumberOfSeries * 4)


      End If

      ' Row 0 of the outline starts at the first x on the baseline, so the path begins on the
      ' axis.
      l_xParray.Value = l_xValues.Offset(0, 0)
      'drop a graph point
      l_yParray.Value = 1.0E-200

      ' Point t fills outline rows (t-1)*p1+1 through t*p1, right after row 0.
      For l_tempInt = 1 To p_Curves.Item(p_SeriesNumber).NumberOfPoints


         'discrete line with no sides up/down must be drawn as a combo line chart
         If p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Bars Then
            If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine Then
               ' For a centred bar, two rows sit at the left edge and two at the right edge, and
               ' their heights are set below as baseline, Y, Y, baseline.
               l_xParray.Offset((l_tempInt - 1) * p1 + 1, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) - l_xHalfWidth
               l_xParray.Offset((l_tempInt - 1) * p1 + 2, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) - l_xHalfWidth
               l_xParray.Offset((l_tempInt - 1) * p1 + 3, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) + l_xHalfWidth
               l_xParray.Offset((l_tempInt - 1) * p1 + 4, 0).Value = CDbl(l_xValues.Offset(l_tempInt - 1, 0).Value) + l_xHalfWidth
            Else
               ' For a histogram bar, the outline goes up at the left x and then across to the
               ' next x at the same height; the next point's first row drops back to the baseline
               ' at that x.
               l_xParray.Offset((l_tempInt - 1) * p1 + 1, 0).Value = l_xValues.Offset(l_tempInt - 1, 0)
               l_xParray.Offset((l_tempInt - 1) * p1 + 2, 0).Value = l_xValues.Offset(l_tempInt - 1, 0)

               l_xParray.Offset((l_tempInt - 1) * p1 + 3, 0).Value = l_xValues.Offset(l_tempInt, 0)
            End If
         Else

            If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine And p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Line Then

               ' A spike at one x runs baseline, Y, baseline.
               l_xParray.Offset((l_tempInt - 1) * p1 + 1, 0).Value = l_xValues.Offset(l_tempInt - 1, 0)
               l_xParray.Offset((l_tempInt - 1) * p1 + 2, 0).Value = l_xValues.Offset(l_tempInt - 1, 0)
               l_xParray.Offset((l_tempInt - 1) * p1 + 3, 0).Value = l_xValues.Offset(l_tempInt - 1, 0)
            Else
               If p1 = 1 Then
                  l_xParray.Offset((l_tempInt - 1) * p1 + 1, 0).Value = l_xValues.Offset(l_tempInt - 1, 0)
               Else
                  'two degs of freedom for xlines
                  l_xParray.Offset((l_tempInt - 1) * p1 + 1, 0).Value = l_xValues.Offset(l_tempInt - 1, 0)
                  ' For a flat step, both ends of the span carry the left point's Y through the
                  ' formulas below.
                  l_xParray.Offset((l_tempInt - 1) * p1 + 2, 0).Value = l_xValues.Offset(l_tempInt, 0)
               End If
            End If
         End If

         If p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Bars Then
            If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine Then
               l_yParray.Offset((l_tempInt - 1) * p1 + 1, 0).Value = 1.0E-200
               ' Outline heights are formulas pointing at the table's Y cells, in the same way as
               ' the fill, so both series follow edits to the table.
               XLRange.SetFormulaXLocal(MainModule.g_Context, l_yParray.Offset((l_tempInt - 1) * p1 + 2, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
               XLRange.SetFormulaXLocal(MainModule.g_Context, l_yParray.Offset((l_tempInt - 1) * p1 + 3, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
               l_yParray.Offset((l_tempInt - 1) * p1 + 4, 0).Value = 1.0E-200
            Else
               l_yParray.Offset((l_tempInt - 1) * p1 + 1, 0).Value = 1.0E-200
               XLRange.SetFormulaXLocal(MainModule.g_Context, l_yParray.Offset((l_tempInt - 1) * p1 + 2, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
               XLRange.SetFormulaXLocal(MainModule.g_Context, l_yParray.Offset((l_tempInt - 1) * p1 + 3, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
            End If
         Else

            If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine And p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Line Then

               l_yParray.Offset((l_tempInt - 1) * p1 + 1, 0).Value = 1.0E-200
               XLRange.SetFormulaXLocal(MainModule.g_Context, l_yParray.Offset((l_tempInt - 1) * p1 + 2, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
               l_yParray.Offset((l_tempInt - 1) * p1 + 3, 0).Value = 1.0E-200

            Else
               If p1 = 1 Then
                  XLRange.SetFormulaXLocal(MainModule.g_Context, l_yParray.Offset((l_tempInt - 1) * p1 + 1, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
               Else
                  XLRange.SetFormulaXLocal(MainModule.g_Context, l_yParray.Offset((l_tempInt - 1) * p1 + 1, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
                  XLRange.SetFormulaXLocal(MainModule.g_Context, l_yParray.Offset((l_tempInt - 1) * p1 + 2, 0), String.Format("={0}", l_yValues.Offset(l_tempInt - 1, 0).Address(, , Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1)))
               End If
            End If
         End If
      Next

      'add last pt
      If p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Bars Then
         If p_Curves.Item(p_SeriesNumber).DrawingType = [DrawingType].DiscreteLine Then
            ' Adds a closing baseline row after the last point's rows, at its right edge.
            l_xParray.Offset((l_pointCount - 1) * p1 + 4, 0).Value = CDbl(l_xValues.Offset(l_pointCount - 1, 0).Value) + l_xHalfWidth
         Else
            l_xParray.Offset((l_pointCount - 1) * p1 + 4, 0).Value = l_xValues.Offset(l_pointCount, 0)
         End If

         l_yParray.Offset((l_pointCount - 1) * p1 + 4, 0).Value = 1.0E-200

      Else
         ' Other styles close with a baseline row at the cell after the last x; with p1 = 2 and n
         ' points that is row 2n+1.
         l_xParray.Offset((l_pointCount - 1) * p1 + 3, 0).Value = l_xValues.Offset(l_pointCount, 0)

         l_yParray.Offset((l_pointCount - 1) * p1 + 3, 0).Value = 1.0E-200

      End If

      ' The range covers row 0, p1 rows per point and the closing row: 5 points with p1 = 3 give
      ' an outline of 17 rows.
      l_yLine = l_yParray.Resize((l_pointCount * p1) + 2, 1)
      l_xLine = l_xParray.Resize((l_pointCount * p1) + 2, 1)


      ' The outline series is added after any fill series, so it becomes the last series and is
      ' the one named below.
      AddSeries5(1, l_yLine, l_xLine, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

      If p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Bars Or p_Curves.Item(p_SeriesNumber).DrawingStyle = [DrawingStyle].Solid Then
         ' When a fill series is already in the legend, the outline's entry is kept invisible;
         ' otherwise the outline takes the curve name and a visible entry.
         l_legendEntryStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
      Else

         l_legendEntryStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
         p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves.Item(p_SeriesNumber).CurveName
      End If

      ' Records the entry at the current LegendEntryCount position, with the visibility chosen
      ' above.
      p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, l_legendEntryStatus, String.Format("Histogram 2 {0}", p_Curves.Item(p_SeriesNumber).CurveName))

   End Sub
End Module
