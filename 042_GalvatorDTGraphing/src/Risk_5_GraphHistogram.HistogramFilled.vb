' Draws one curve as an Excel chart histogram made of a filled series and an outline series. It
' first copies the curve's X and Y values into a small two-column table on the worksheet. It then
' writes a dense fill polyline and a sparser outline polyline into separate column pairs further
' down, with each Y cell written as a formula that points back at the copied Y values. Each
' polyline goes to AddSeries5, and the chart's last series is then renamed and styled and gets a
' legend entry on the PXG graph. The fill pass runs only for the Bars and Solid drawing styles,
' while the outline pass runs for every style.
Option Strict Off
Option Explicit On

Imports Galvator.DT.Core
Imports Microsoft.Office.Interop
Imports System.Reflection
Imports Galvator.DT.XLUtil

Partial Friend Module Risk_5_GraphHistogram

    ''' <summary>
    ''' Every cell is placed relative to the top-left cell of p_DataRange, with n = p_SeriesNumber.
    ''' The copied data goes in columns 4+2n and 5+2n, starting 32 rows down. The fill goes in
    ''' columns 4n+1 and 4n+2 and the outline in columns 4n+3 and 4n+4, both starting 2500 rows
    ''' down, so each series number gets its own columns.
    ''' </summary>
    Public Sub HistogramFilled(ByVal p_ExcelChart As Excel.Chart, ByVal p_DataRange As Excel.Range, ByVal p_Graph As PXGGraph, ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer)
        '
        ' Description	:	Plot a Histogram with a border and solid fill which may include superreporting data
        '
        ' Return		:	none
        '
        ' Parameters	:	p_ExcelChart
        '                   p_DataRange
        '                   p_Graph
        '                   p_Curves
        '                   p_SeriesNumber
        '
        Dim v_ActualNumberOfPoints As Integer = p_Curves(p_SeriesNumber).NumberOfPoints
        ' Shrinking the range to a single cell makes every later Offset address exactly one cell,
        ' so each .Value write lands in one cell and not across the whole passed block.
        p_DataRange = p_DataRange.Resize(1, 1)
        Dim v_IsEvenPoint As Boolean
        Dim v_Range As Excel.Range
        Dim v_SpacingX As Double
        Dim v_XRange As Excel.Range
        Dim v_YRange As Excel.Range
        Dim v_NumberOfPointsForEachBar As Integer
        Dim v_InnerLoopCount As Integer
        Dim v_LoopNumOuter As Integer
        Dim v_LoopNumInner As Integer
        Dim v_RealNumberOfPoints As Integer
        Dim v_LastX As Double
        Dim v_FirstX As Double
        Dim v_GlobalRowOffset As Integer
        Dim v_GraphDataRange As Excel.Range
        Dim v_LegendStatus As PXGLegendEntryStatusType
        Dim v_FillXRange As Excel.Range
        Dim v_FillYRange As Excel.Range
        Dim v_XOutlineRange As Excel.Range
        Dim v_YOutlineRange As Excel.Range
        Dim v_NumberOfPointsOutline As Integer
        Dim v_BarWidth As Double
        Dim v_NumberOfPointsXOutline As Integer
        Dim v_OneHalfSpacing As Double
        ' v_ColOffset is passed as the row argument of Offset. Some fill and outline columns
        ' coincide with the copied data's columns (for n=0 the data uses columns 4-5 and the
        ' blocks use 1-4), so only the gap between row 32 and row 2500 keeps them apart.
        Dim v_ColOffset As Integer = 32
        Dim v_GraphDataColOffset As Integer = 4
        Dim v_RowOffset As Integer = 2500
        Dim p_ColumnOffset As Integer = 0
        ' Added to every fill row index, but not to the row counts used by the final Resize of the
        ' fill block.
        Const v_ArbitraryOffset As Integer = 0
        ' Histograms need filled and outline series - it is normal for the outline to be transparent
        v_XRange = p_DataRange.Offset(v_ColOffset, v_GraphDataColOffset + 2 * p_SeriesNumber + 0)
        v_YRange = p_DataRange.Offset(v_ColOffset, v_GraphDataColOffset + 2 * p_SeriesNumber + 1)

        ' Series Name
        v_XRange.Value = String.Format("X{0}", p_SeriesNumber)
        v_YRange.Value = String.Format("Y{0}", p_SeriesNumber)
        ' These cells now anchor the first data row. Later code reads X values back from them by
        ' offset, so they must stay pointing here.
        v_XRange = p_DataRange.Offset(v_ColOffset + 1, v_GraphDataColOffset + 2 * p_SeriesNumber + 0)
        v_YRange = p_DataRange.Offset(v_ColOffset + 1, v_GraphDataColOffset + 2 * p_SeriesNumber + 1)
        ' Values
        For v_LoopNumOuter = 0 To p_Curves(p_SeriesNumber).NumberOfPoints - 1
            ' X values are written as constants. The fill and outline Y cells reference the Y
            ' cells written here, so a change to a copied Y value moves the chart, but a change to
            ' a copied X value does not.
            v_XRange.Offset(v_LoopNumOuter).Value = p_Curves(p_SeriesNumber).X(v_LoopNumOuter)
            v_YRange.Offset(v_LoopNumOuter).Value = p_Curves(p_SeriesNumber).Y(v_LoopNumOuter)
        Next v_LoopNumOuter
        ' Offset(-1) includes the header row, so the formatted block is NumberOfPoints+1 rows by 2
        ' columns.
        SimpleTableFormat(v_XRange.Offset(-1), p_Curves(p_SeriesNumber).NumberOfPoints + 1, 2, 1)

        ' Get Real NumberOfPoints
        v_RealNumberOfPoints = p_Curves(p_SeriesNumber).NumberOfPoints
        ' Needs at least one point, and the first and last X must differ. Otherwise v_SpacingX
        ' becomes zero and the bar-count conversion below gets an infinite or undefined value.
        v_LastX = p_Curves(p_SeriesNumber).X(p_Curves(p_SeriesNumber).NumberOfPoints - 1)
        v_FirstX = p_Curves(p_SeriesNumber).X(0)
        ' For example, X values running from 0 to 1000 give a step of 4 between fill lines.
        v_SpacingX = (v_LastX - v_FirstX) / 250        ' This determines the granularity of the fill from base to top of each bar - NOT the bar width
        ' Make Bar Width
        If (p_Graph.GraphType = GraphType.DistributionGraph And _
                p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And _
                p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) Then
            ' Recognise the user's Width setting as a request to use a default width of 1% unless overridden
            v_BarWidth = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / 100
            ' The half-width centres discrete bars on their X, spanning X-h to X+h. It is set only
            ' in this branch and stays 0 otherwise, so discrete bars outside this case have no
            ' width.
            v_OneHalfSpacing = v_BarWidth / 2
        Else
            If v_RealNumberOfPoints > 1 Then
                ' The average interval: X values 0, 500 and 1000 give a width of 500.
                v_BarWidth = (v_LastX - v_FirstX) / (v_RealNumberOfPoints - 1)
            Else
                ' With a single point the width is 0.
                v_BarWidth = v_LastX - v_FirstX
            End If
        End If
        ' The implicit conversion to Integer rounds to the nearest value, with ties going to the
        ' even one. Example: an axis from 0 to 1000 with X from 0 to 1000 gives width 10 and
        ' spacing 4, so 10/4+0.5 = 3.0, which makes 3 fill steps per bar.
        v_NumberOfPointsForEachBar = v_BarWidth / v_SpacingX + 0.5
        ' Offset for Fill Data
        v_GlobalRowOffset = 0

        ' Initialise 
        v_IsEvenPoint = False

        ' The Line style skips the fill entirely and only the outline below is drawn.
        If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Or _
            p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid Then
            ' Header row of the fill block. The Y header holds the curve name.
            v_FillXRange = p_DataRange.Offset(v_RowOffset, p_ColumnOffset + p_SeriesNumber * 4 + 1)
            v_FillYRange = p_DataRange.Offset(v_RowOffset, p_ColumnOffset + p_SeriesNumber * 4 + 2)
            v_FillXRange.Value = String.Format("XFill{0}", p_SeriesNumber)
            v_FillYRange.Value = p_Curves(p_SeriesNumber).CurveName
            ' Fill data starts one row below the header.
            v_FillXRange = p_DataRange.Offset(v_RowOffset + 1, p_ColumnOffset + p_SeriesNumber * 4 + 1)
            v_FillYRange = p_DataRange.Offset(v_RowOffset + 1, p_ColumnOffset + p_SeriesNumber * 4 + 2)
            If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                ' DiscreteLine draws one bar per point. Other types draw one bar per interval
                ' between neighbouring points, so N points give N-1 bars.
                v_InnerLoopCount = p_Curves(p_SeriesNumber).NumberOfPoints
            Else
                v_InnerLoopCount = p_Curves(p_SeriesNumber).NumberOfPoints - 1
            End If
            v_NumberOfPointsXOutline = 1
            If p_Curves(p_SeriesNumber).DrawingType = DrawingType.Histogram Then
                ' Histogram writes two rows per fill step (a zigzag between 0 and Y), so every
                ' fill row index is scaled by this factor.
                v_NumberOfPointsXOutline = 2
            End If
            ' Fill from zero over one bar at a time
            For v_LoopNumOuter = 1 To v_InnerLoopCount
                If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    ' Discrete bars all share the same width.
                    v_NumberOfPointsForEachBar = v_BarWidth / v_SpacingX + 0.5
                Else
                    ' Other types use the width of this interval, read back from the copied X
                    ' cells. An interval from 0 to 500 with spacing 4 gives 125.5, which rounds to
                    ' 126.
                    v_NumberOfPointsForEachBar = (CDbl(v_XRange.Offset(v_LoopNumOuter, 0).Value) - CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0).Value)) / v_SpacingX + 0.5
                End If

                ' If an interval is narrower than half a spacing, the count is 0, this loop is
                ' skipped, and only the closing rows are written.
                For v_LoopNumInner = 1 To v_NumberOfPointsForEachBar
                    ' Make the "starting" corner the edges of the rectangle
                    If v_LoopNumInner = 1 Then
                        ' The corner row sits one row before the bar's first step row (the index
                        ' ends in outer-1, not outer) and holds (left edge, 0), so each bar's
                        ' shape starts on the baseline.
                        If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                            v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter - 1, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + (v_LoopNumInner - 1) * v_SpacingX - v_OneHalfSpacing
                            XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter - 1, 0), String.Format("={0}", 0))
                        Else
                            v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter - 1, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + (v_LoopNumInner - 1) * v_SpacingX
                            XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter - 1, 0), String.Format("={0}", 0))
                        End If
                        ' Resetting the flag gives every histogram bar the same zigzag phase.
                        v_IsEvenPoint = False
                    End If

                    ' All points with x origin of rectangle are done for every bar
                    If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                        ' Discrete step: X is shifted left by the half-width. Y is a formula
                        ' giving the absolute A1 address of the copied Y cell, since Address uses
                        ' absolute row and column by default.
                        v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + (v_LoopNumInner - 1) * v_SpacingX - v_OneHalfSpacing
                        XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                    ElseIf p_Curves(p_SeriesNumber).DrawingType = DrawingType.Histogram Then
                        ' Histogram step: two rows share one X, and their Y values alternate (Y
                        ' then 0, or 0 then Y) according to v_IsEvenPoint. The flag flips after
                        ' each step, so the line goes up and down across the bar.
                        v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + (v_LoopNumInner - 1) * v_SpacingX
                        If v_IsEvenPoint Then
                            XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                        Else
                            XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0), String.Format("={0}", 0))
                        End If

                        v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + 1 + v_LoopNumOuter, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + (v_LoopNumInner - 1) * v_SpacingX
                        If v_IsEvenPoint Then
                            XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + 1 + v_LoopNumOuter, 0), String.Format("={0}", 0))
                        Else
                            XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + 1 + v_LoopNumOuter, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                        End If
                        v_IsEvenPoint = (Not v_IsEvenPoint)
                    Else
                        ' Other types advance X by one spacing per step, starting at the
                        ' interval's left X.
                        v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + (v_LoopNumInner - 1) * v_SpacingX
                        If p_Curves(p_SeriesNumber).DrawingType = DrawingType.Histogram Or p_Curves(p_SeriesNumber).DrawingType = DrawingType.Staircase Then
                            ' Staircase holds the left point's Y flat across the whole interval.
                            XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                        ElseIf p_Curves(p_SeriesNumber).DrawingType = DrawingType.Spline Then
                            ' Spline interpolates linearly as Y(i-1) + (Y(i)-Y(i-1))*t, where t =
                            ' (step-1)*spacing/(X(i)-X(i-1)) is written into the formula as a
                            ' number. Example: an interval from 0 to 500 with spacing 4 gives t =
                            ' 200/500 = 0.4 at step 51. Any other drawing type gets X values but
                            ' no Y in this branch.
                            XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0), _
                            String.Format("={0}+ ({1} - {2}) * {3}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1), v_YRange.Offset(v_LoopNumOuter, 0).Address(, , Excel.XlReferenceStyle.xlA1), v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1), (((v_LoopNumInner - 1) * v_SpacingX) / (p_Curves(p_SeriesNumber).X(v_LoopNumOuter) - p_Curves(p_SeriesNumber).X(v_LoopNumOuter - 1)))))
                        End If
                    End If
                Next
                If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    ' After the inner loop, v_LoopNumInner is one past the step count, so
                    ' (v_LoopNumInner-1) matches the step count used in the X rows. The two
                    ' closing rows are (right edge, Y) and (right edge, 0), which drop the bar
                    ' back to the baseline.
                    v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + v_NumberOfPointsForEachBar * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + v_OneHalfSpacing
                    v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + v_NumberOfPointsForEachBar * v_NumberOfPointsXOutline + v_ArbitraryOffset + 1 + v_LoopNumOuter, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + v_OneHalfSpacing
                    XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                    v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + 1 + v_LoopNumOuter, 0).Value = 0
                    ' The extra 2 accounts for the two closing rows, and the line after the If
                    ' adds the step rows. Example with k=1 and 3 steps: the corner is row 0, steps
                    ' are rows 1-3, closing rows are 4-5, and G becomes 5, so bar 2's corner lands
                    ' at 5+2-1 = 6.
                    v_GlobalRowOffset = v_GlobalRowOffset + 2
                Else
                    ' The right edge is the next copied X cell. Under late binding, assigning a
                    ' Range to Value stores that cell's value.
                    v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + v_NumberOfPointsForEachBar * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0).Value = v_XRange.Offset(v_LoopNumOuter, 0)
                    v_FillXRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + v_NumberOfPointsForEachBar * v_NumberOfPointsXOutline + v_ArbitraryOffset + 1 + v_LoopNumOuter, 0).Value = v_XRange.Offset(v_LoopNumOuter, 0)
                    XLRange.SetFormulaXLocal(g_Context, v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + v_LoopNumOuter, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                    v_FillYRange.Offset(v_GlobalRowOffset * v_NumberOfPointsXOutline + (v_LoopNumInner - 1) * v_NumberOfPointsXOutline + v_ArbitraryOffset + 1 + v_LoopNumOuter, 0).Value = 0
                    v_GlobalRowOffset = v_GlobalRowOffset + 2
                End If
                ' Increment for next loop
                v_GlobalRowOffset = v_GlobalRowOffset + v_NumberOfPointsForEachBar
            Next
            ' Set up the ranges for the rectangles used to fill from zero to top of rectangle
            v_Range = v_FillYRange.Resize(v_GlobalRowOffset * v_NumberOfPointsXOutline + 1 - v_NumberOfPointsXOutline + v_InnerLoopCount, 1)
            ' The X column of the fill uses the same row count, so the X and Y ranges line up
            ' point for point.
            v_GraphDataRange = v_FillXRange.Resize(v_GlobalRowOffset * v_NumberOfPointsXOutline + 1 - v_NumberOfPointsXOutline + v_InnerLoopCount, 1)
            ' The following sub will add a series onto the graph
            AddSeries5(0, v_Range, v_GraphDataRange, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
            ' In the next line of code we give the Excel Series a name
            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).Count), Excel.Series).Name = p_Curves(p_SeriesNumber).CurveName
            ' In the next line of code we give the PXG Series Legend Entry a name
            v_LegendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
            ' This visible legend entry stands for the whole curve. The outline's entry is hidden
            ' below when this fill exists.
            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, v_LegendStatus, String.Format("Histogram 1 {0}", p_Curves(p_SeriesNumber).CurveName))

            ' Format the fill 
            SetSeriesHistogramToFillOrTheme(CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).Count), Excel.Series), GraphType.DistributionGraph, p_SeriesNumber, p_Curves(p_SeriesNumber).Color, p_Curves(p_SeriesNumber).FillStyle)
        End If

        If p_Graph.GraphType = GraphType.DistributionGraph And _
            p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And _
            p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
            ' Four outline points per bar trace a rectangle centred on X: (X-h,0), (X-h,Y),
            ' (X+h,Y), (X+h,0).
            v_NumberOfPointsOutline = 4
        ElseIf p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Or _
             (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line And p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine) Then
            ' Three points per value: for Bars, up the left edge and across the top to the next X;
            ' for a discrete Line, a spike up from 0 and back down.
            v_NumberOfPointsOutline = 3
        Else
            ' Two points per value draw a flat step from this X to the next X.
            v_NumberOfPointsOutline = 2
        End If
        If p_Curves(p_SeriesNumber).DrawingType = DrawingType.Spline Then
            ' Spline ignores the choice above and uses one point per value, giving a plain line
            ' through the data.
            v_NumberOfPointsOutline = 1
        End If
        ' Outline header row, beside the fill columns.
        v_XOutlineRange = p_DataRange.Offset(v_RowOffset, p_ColumnOffset + p_SeriesNumber * 4 + 3)
        v_YOutlineRange = p_DataRange.Offset(v_RowOffset, p_ColumnOffset + p_SeriesNumber * 4 + 4)
        v_XOutlineRange.Value = String.Format("XLine{0}", p_SeriesNumber)
        v_YOutlineRange.Value = p_Curves(p_SeriesNumber).CurveName

        v_XOutlineRange = p_DataRange.Offset(v_RowOffset + 1, p_ColumnOffset + p_SeriesNumber * 4 + 3)
        v_YOutlineRange = p_DataRange.Offset(v_RowOffset + 1, p_ColumnOffset + p_SeriesNumber * 4 + 4)
        ' The starting point (first X, 0) puts the outline on the baseline before the first value.
        v_XOutlineRange.Value = v_XRange.Offset(0, 0)
        v_YOutlineRange.Value = 0


        ' Create a bar for every point in the series - SLOW unless using STRAIGHT LINE
        For v_LoopNumOuter = 1 To p_Curves(p_SeriesNumber).NumberOfPoints
            ' Value i fills the rows (i-1)*P+1 through (i-1)*P+P, where P is
            ' v_NumberOfPointsOutline.
            If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
                If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    ' With X=500 and h=5, these give 495, 495, 505, 505, paired below with Y
                    ' values 0, Y, Y, 0.
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) - v_OneHalfSpacing
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 2, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) - v_OneHalfSpacing
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 3, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + v_OneHalfSpacing
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 4, 0).Value = CDbl(v_XRange.Offset(v_LoopNumOuter - 1, 0)._Default) + v_OneHalfSpacing
                Else
                    ' Left edge twice, then the next X. For the last value, the next X cell is the
                    ' row just below the copied data.
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0).Value = v_XRange.Offset(v_LoopNumOuter - 1, 0)
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 2, 0).Value = v_XRange.Offset(v_LoopNumOuter - 1, 0)
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 3, 0).Value = v_XRange.Offset(v_LoopNumOuter, 0)
                End If
            ElseIf (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line) Then
                ' All three rows share X, and their Y values 0, Y, 0 form a vertical spike.
                v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0).Value = v_XRange.Offset(v_LoopNumOuter - 1, 0)
                v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 2, 0).Value = v_XRange.Offset(v_LoopNumOuter - 1, 0)
                v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 3, 0).Value = v_XRange.Offset(v_LoopNumOuter - 1, 0)
            Else
                If v_NumberOfPointsOutline = 1 Then
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0).Value = v_XRange.Offset(v_LoopNumOuter - 1, 0)
                Else
                    ' Every other type of graphing
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0).Value = v_XRange.Offset(v_LoopNumOuter - 1, 0)
                    ' The step runs from this X to the next, with both rows holding this value's
                    ' Y.
                    v_XOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 2, 0).Value = v_XRange.Offset(v_LoopNumOuter, 0)
                End If
            End If
            ' We need values as well as coordinates
            If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
                If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                    v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0).Value = 0
                    ' Y cells are formulas referencing the copied Y cell, so edits to the data
                    ' redraw the outline.
                    XLRange.SetFormulaXLocal(g_Context, v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 2, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                    XLRange.SetFormulaXLocal(g_Context, v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 3, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                    v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 4, 0).Value = 0
                Else
                    v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0).Value = 0
                    XLRange.SetFormulaXLocal(g_Context, v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 2, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                    XLRange.SetFormulaXLocal(g_Context, v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 3, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                End If
            ElseIf (p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine And p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Line) Then
                v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0).Value = 0
                XLRange.SetFormulaXLocal(g_Context, v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 2, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 3, 0).Value = 0
            Else
                If v_NumberOfPointsOutline = 1 Then
                    XLRange.SetFormulaXLocal(g_Context, v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                Else
                    ' every other type of graphing
                    XLRange.SetFormulaXLocal(g_Context, v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 1, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                    ' Both rows reference the same Y, which makes the step flat.
                    XLRange.SetFormulaXLocal(g_Context, v_YOutlineRange.Offset((v_LoopNumOuter - 1) * v_NumberOfPointsOutline + 2, 0), String.Format("={0}", v_YRange.Offset(v_LoopNumOuter - 1, 0).Address(, , Excel.XlReferenceStyle.xlA1)))
                End If
            End If
        Next

        ' Closing point that returns the outline to 0. For discrete bars, row (N-1)*4+4 is the
        ' same row the loop last wrote, rewritten with the same X+h and 0.
        If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Then
            If p_Curves(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Then
                v_XOutlineRange.Offset((v_ActualNumberOfPoints - 1) * v_NumberOfPointsOutline + 4, 0).Value = CDbl(v_XRange.Offset(v_ActualNumberOfPoints - 1, 0)._Default) + v_OneHalfSpacing
            Else
                v_XOutlineRange.Offset((v_ActualNumberOfPoints - 1) * v_NumberOfPointsOutline + 4, 0).Value = v_XRange.Offset(v_ActualNumberOfPoints, 0)
            End If
            v_YOutlineRange.Offset((v_ActualNumberOfPoints - 1) * v_NumberOfPointsOutline + 4, 0).Value = 0
        Else
            ' For non-Bars styles the closing row is (N-1)*P+3, placed at the X cell just past the
            ' last copied value.
            v_XOutlineRange.Offset((v_ActualNumberOfPoints - 1) * v_NumberOfPointsOutline + 3, 0).Value = v_XRange.Offset(v_ActualNumberOfPoints, 0)
            v_YOutlineRange.Offset((v_ActualNumberOfPoints - 1) * v_NumberOfPointsOutline + 3, 0).Value = 0
        End If

        ' The size covers the starting row, N*P value rows and one more row. Example: Bars with
        ' P=3 and N=3 closes at row 10, so 11 rows (0 to 10) are plotted.
        v_Range = v_YOutlineRange.Resize(v_ActualNumberOfPoints * v_NumberOfPointsOutline + 2, 1)
        v_GraphDataRange = v_XOutlineRange.Resize(v_ActualNumberOfPoints * v_NumberOfPointsOutline + 2, 1)


        ' The following sub will add a series onto the graph
        AddSeries5(1, v_Range, v_GraphDataRange, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, String.Format("{0} Outline", p_Curves(p_SeriesNumber).CurveName))
        ' If the line around tha filled histogrma is other than transparent ie visible
        If p_Curves(p_SeriesNumber).DrawingStyle <> DrawingStyle.Line Then
            ' The outline is coloured black only when a fill exists; for the Line style it is left
            ' to AddSeries5.
            SetSeriesHistogramToOutlineOrTheme(CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).Count), Excel.Series), GraphType.DistributionGraph, p_SeriesNumber, ColorUtil.ColorToCOMRGBInteger(Color.Black, False), p_Curves(p_SeriesNumber).FillStyle)
        End If


        ' In the next line of code we give the Excel Series a name
        CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).Count), Excel.Series).Name = "Outline"

        ' With a fill present, the outline's legend entry is hidden so the curve is listed once.
        If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars Or _
            p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid Then
            v_LegendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
        Else
            v_LegendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
            ' For the Line style the outline is the only series, so it takes the curve's name in
            ' place of "Outline".
            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).Count), Excel.Series).Name = p_Curves(p_SeriesNumber).CurveName
        End If
        'In the next line of code we give the PXG Series Legend Entry a name
        p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, v_LegendStatus, String.Format("Histogram 2 {0}", p_Curves(p_SeriesNumber).CurveName))
    End Sub


End Module
