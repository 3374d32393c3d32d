' Builds an Excel summary-trend chart for one curve: a centre line with two custom error-bar
' bands, drawn as one set of series per simulation. The curve's summary values are first written
' into a table 32 rows below the data range. A second table 2500 rows below holds formulas that
' interpolate between neighbouring summary points at a fixed X step, either linearly or in log10
' space. Those formula ranges become the chart's series and error-bar amounts, so the chart stays
' linked to the summary table. A first, later hidden, series carries the tick labels and, for
' multi-simulation curves, the zone labels placed mid-zone.
Option Strict Off
Option Explicit On
Imports Excel = Microsoft.Office.Interop.Excel
Imports XL = Galvator.DT.XLUtil.XLRange


Module Risk_5_GraphSummaryTrend


    ''' <summary>
    ''' Draws curve p_Curves.Item(p_SeriesNumber) onto p_ExcelChart. Only the top-left cell of
    ''' p_DataRange is used, as the anchor for both worksheet tables, so cells 32 and 2500 rows
    ''' below it are overwritten. p_Graph supplies tick labels, zone labels, title fonts and the
    ''' legend list, which gets one LegendEntryIn call per series added here. p_IsLogYScale switches
    ''' both the clamping of summary values and the interpolation formulas. g_Context and
    ''' g_ExcelApplication are read as globals.
    ''' </summary>
    Public Sub SummaryTrend(ByVal p_ExcelChart As Microsoft.Office.Interop.Excel.Chart, _
                            ByVal p_DataRange As Microsoft.Office.Interop.Excel.Range, _
                            ByVal p_Graph As PXGGraph, _
                            ByVal p_Curves As PXGCurves, _
                            ByVal p_SeriesNumber As Integer, _
                                   Optional ByVal p_IsLogYScale As Boolean = False)

        Dim BracketIncrement As Integer 'Number to box points in


        Dim DeltaTickmark As Double 'Distance between ticks
        Dim Increment As Integer
        Dim LastCounter As Integer
        Dim MaxX As Double
        Dim MinX As Double
        Dim ActualDeltaTickmark As Double

        Dim thisChartRow As Integer
        Dim thisTickItem As Integer
        Dim thisSimItem As Integer
        Dim tick As Integer

        Dim OffsetColumn As Integer
        Dim OffsetRow As Integer
        Dim GraphOffsetColumn As Integer
        Dim GraphOffsetRow As Integer
        Dim NumberOfPointsPerSimulation As Integer
        Dim NumberOfSimulations As Integer
        Dim NumberOfPointsForGraph As Integer

        Dim summaryX As Excel.Range
        Dim summaryY As Excel.Range
        Dim summaryYPlusOne As Excel.Range
        Dim summaryYPlusTwo As Excel.Range
        Dim summaryYMinusOne As Excel.Range
        Dim summaryYMinusTwo As Excel.Range

        Dim chartX As Excel.Range
        Dim chartY As Excel.Range
        Dim chartYPlusOne As Excel.Range
        Dim chartYPlusTwo As Excel.Range
        Dim chartYMinusOne As Excel.Range
        Dim chartYMinusTwo As Excel.Range

        Dim RangeHolder As Excel.Range

        Dim simulationX1 As String
        Dim simulationY1 As String
        Dim simulationY2 As String

        Dim simulationYPlusOne1 As String
        Dim simulationYPlusOne2 As String
        Dim simulationYPlusTwo1 As String
        Dim simulationYPlusTwo2 As String
        Dim simulationYMinusOne1 As String
        Dim simulationYMinusOne2 As String
        Dim simulationYMinusTwo1 As String
        Dim simulationYMinusTwo2 As String

        Dim simulationDeltaX As Double


        Dim chartYPlusOneRange As Excel.Range
        Dim chartYPlusTwoRange As Excel.Range

        Dim graphX As Excel.Range
        Dim graphY As Excel.Range
        Dim graphYPlusOneCell As Excel.Range
        Dim graphYPlusTwoCell As Excel.Range
        Dim graphYMinusOneCell As Excel.Range
        Dim graphYMinusTwoCell As Excel.Range



        Dim ErrorBarsSummary As Excel.ErrorBars
        Dim ErrorBarsSummaryTwo As Excel.ErrorBars

        Dim legendStatus As PXGLegendEntryStatusType

        ' The summary table starts 32 rows below the anchor and the interpolated chart table 2500
        ' rows below it, both in the anchor's column.
        OffsetColumn = 0
        OffsetRow = 32
        GraphOffsetColumn = 0
        GraphOffsetRow = 2500
        thisSimItem = 1
        NumberOfSimulations = 1 'initialize to make compiler happy
        thisTickItem = 1
        NumberOfPointsPerSimulation = 1 'initialize to make compiler happy


        NumberOfPointsPerSimulation = p_Curves.Item(p_SeriesNumber).NumberOfPointsPerSimulations ' Number of points per simulation
        NumberOfSimulations = p_Curves.Item(p_SeriesNumber).NumberOfSimulations ' Number of simulations

        RangeHolder = p_DataRange.Resize(RowSize:=1, ColumnSize:=1)
        summaryX = RangeHolder.Offset(OffsetRow, OffsetColumn + 0)
        summaryY = RangeHolder.Offset(OffsetRow, OffsetColumn + 1)
        summaryYPlusOne = RangeHolder.Offset(OffsetRow, OffsetColumn + 2)
        summaryYPlusTwo = RangeHolder.Offset(OffsetRow, OffsetColumn + 3)
        summaryYMinusOne = RangeHolder.Offset(OffsetRow, OffsetColumn + 4)
        summaryYMinusTwo = RangeHolder.Offset(OffsetRow, OffsetColumn + 5)

        ' Columns 6 and 7 form a two-column label table (tick label, placeholder number) that
        ' later becomes chart series 1.
        chartYPlusOneRange = RangeHolder.Offset(OffsetRow, OffsetColumn + 6)
        chartYPlusTwoRange = RangeHolder.Offset(OffsetRow, OffsetColumn + 7)

        'Table headings
        chartYPlusOneRange.Value = "Ticks"
        chartYPlusTwoRange.Value = "PlaceHolder"


        ' Step past the heading row, so offset 0 in the loops below is the first data row.
        chartYPlusOneRange = chartYPlusOneRange.Offset(1)
        chartYPlusTwoRange = chartYPlusTwoRange.Offset(1)

        ' Table headings
        summaryX.Value = "X"
        summaryY.Value = "Y"
        summaryYPlusOne.Value = "Y+1"
        summaryYPlusTwo.Value = "Y+2"
        summaryYMinusOne.Value = "Y-1"
        summaryYMinusTwo.Value = "Y-2"


        ' Table values
        summaryX = summaryX.Offset(1)
        summaryY = summaryY.Offset(1)
        summaryYPlusOne = summaryYPlusOne.Offset(1)
        summaryYPlusTwo = summaryYPlusTwo.Offset(1)
        summaryYMinusOne = summaryYMinusOne.Offset(1)
        summaryYMinusTwo = summaryYMinusTwo.Offset(1)

        ' Now check to see if Y axis is logarithmic
        Dim numberOfCurvePoints As Integer



        ' One summary row per point across all simulations, placed back to back: simulation s
        ' (1-based), point p (0-based) is row (s - 1) * NumberOfPointsPerSimulation + p. Example:
        ' 3 simulations of 4 points give rows 0 to 11, with simulation 2 starting at row 4.
        numberOfCurvePoints = p_Curves.Item(p_SeriesNumber).NumberOfSimulations * p_Curves.Item(p_SeriesNumber).NumberOfPointsPerSimulations

        ' Linear axis: values are copied unchanged. Tick labels go one row higher, at Offset(tick
        ' - 1), and get placeholder 0.
        If p_IsLogYScale = False Then 'linear units
            For tick = 0 To numberOfCurvePoints - 1
                summaryX.Offset(tick).Value = p_Curves.Item(p_SeriesNumber).SummaryX(tick)
                summaryY.Offset(tick).Value = p_Curves.Item(p_SeriesNumber).SummaryY(tick)
                summaryYPlusOne.Offset(tick).Value = p_Curves.Item(p_SeriesNumber).SummaryYPlusOne(tick)
                summaryYPlusTwo.Offset(tick).Value = p_Curves.Item(p_SeriesNumber).SummaryYPlusTwo(tick)
                summaryYMinusOne.Offset(tick).Value = p_Curves.Item(p_SeriesNumber).SummaryYMinusOne(tick)
                summaryYMinusTwo.Offset(tick).Value = p_Curves.Item(p_SeriesNumber).SummaryYMinusTwo(tick)

                ' If TickLabel raises for this index, that cell is skipped and the loop carries
                ' on; On Error GoTo 0 right after makes any other failure raise again.
                On Error Resume Next
                chartYPlusOneRange.Offset(tick - 1).Value = p_Graph.XAxis.TickLabel(tick - 1)
                On Error GoTo 0
                chartYPlusTwoRange.Offset(tick - 1).Value = 0
            Next tick
        Else 'logarithmic units
            ' Log axis: the chart formulas later take Log10 of these cells, so nonpositive values
            ' are replaced before writing. Y falls back to 1.0 and the plus bands to 1E-200.
            For tick = 0 To numberOfCurvePoints - 1
                summaryX.Offset(tick).Value = p_Curves.Item(p_SeriesNumber).SummaryX(tick)

                summaryY.Offset(tick).Value = If(p_Curves.Item(p_SeriesNumber).SummaryY(tick) > 0, p_Curves.Item(p_SeriesNumber).SummaryY(tick), 1.0)

                summaryYPlusOne.Offset(tick).Value = If(p_Curves.Item(p_SeriesNumber).SummaryYPlusOne(tick) > 0, p_Curves.Item(p_SeriesNumber).SummaryYPlusOne(tick), 1.0E-200)

                summaryYPlusTwo.Offset(tick).Value = If(p_Curves.Item(p_SeriesNumber).SummaryYPlusTwo(tick) > 0, p_Curves.Item(p_SeriesNumber).SummaryYPlusTwo(tick), 1.0E-200)

                ' Minus bands also get 1E-200 added when positive, and become 1E-200 otherwise.
                ' Example: a SummaryYMinusOne of -3 is stored as 1E-200, and a SummaryY of 0 is
                ' stored as 1.
                summaryYMinusOne.Offset(tick).Value = If(p_Curves.Item(p_SeriesNumber).SummaryYMinusOne(tick) > 0, p_Curves.Item(p_SeriesNumber).SummaryYMinusOne(tick) + 1.0E-200, 1.0E-200)

                summaryYMinusTwo.Offset(tick).Value = If(p_Curves.Item(p_SeriesNumber).SummaryYMinusTwo(tick) > 0, p_Curves.Item(p_SeriesNumber).SummaryYMinusTwo(tick) + 1.0E-200, 1.0E-200)

                On Error Resume Next
                ' Unlike the linear branch, labels here start on the first data row and the
                ' placeholder is 1.
                chartYPlusOneRange.Offset(tick).Value = p_Graph.XAxis.TickLabel(tick)
                On Error GoTo 0
                chartYPlusTwoRange.Offset(tick).Value = 1
            Next tick
        End If

        'make blank cell under first x


        For thisSimItem = 1 To NumberOfSimulations
            ' The blank goes on the first row of each simulation's block, using a stride of
            ' NumberOfPointsPerSimulation + 1 rows. Example: with 5 points per simulation,
            ' simulation 3 blanks offset 12.
            chartYPlusOneRange.Offset(0 + (thisSimItem - 1) * (NumberOfPointsPerSimulation + 1), 0).Value = String.Empty
            chartYPlusTwoRange.Offset(0 + (thisSimItem - 1) * (NumberOfPointsPerSimulation + 1), 0).Value = 0
            ' Tick rows start at offset 0 on every pass, so each simulation rewrites the same
            ' NumberOfTicks rows with the labels and the 1-based placeholders 1 to NumberOfTicks.
            ' Whenever there is at least one tick, this also overwrites the offset-0 blank written
            ' just above.
            For thisTickItem = 0 To p_Graph.XAxis.NumberOfTicks - 1
                chartYPlusOneRange.Offset(thisTickItem, 0).Value = p_Graph.XAxis.TickLabel(thisTickItem)
                chartYPlusTwoRange.Offset(thisTickItem, 0).Value = thisTickItem + 1
            Next thisTickItem
        Next thisSimItem

        'White out Cells
        Risk_5_Utilities.SimpleTableFormat(summaryX.Offset(-1), (NumberOfPointsPerSimulation + 1) * NumberOfSimulations + 2, 8, 1)

        'data on sheet to be plotted on graph
        NumberOfPointsForGraph = p_Curves.Item(p_SeriesNumber).NumberOfPoints
        ' MaxX and MinX come from the last and first summary points rather than from a search, so
        ' the span is positive only when X ascends across the whole curve.
        MaxX = p_Curves.Item(p_SeriesNumber).SummaryX(p_Curves.Item(p_SeriesNumber).NumberOfPoints - 1)
        MinX = p_Curves.Item(p_SeriesNumber).SummaryX(0)
        ' Target X step for the interpolated rows: the full span divided into 500 /
        ' NumberOfSimulations parts, so more simulations give a coarser step. VB's / is
        ' floating-point. Example: span 0 to 100 with 2 simulations gives 100 / 250 = 0.4.
        DeltaTickmark = (MaxX - MinX) / (500 / NumberOfSimulations) ' distance between ticks
        ActualDeltaTickmark = (MaxX - MinX) / (NumberOfPointsForGraph - 1)
        ' Option Strict Off lets this Double go into an Integer, which rounds to nearest with ties
        ' going to even. Adding 1/2 (0.5) first makes most fractions round up. Example: ratio 2.3
        ' becomes 2.8 and then 3, while 2.0 becomes 2.5 and then 2.
        Increment = (ActualDeltaTickmark / DeltaTickmark) + 1 / 2

        ' Counts chart-table rows written for the current simulation; it is reset after that
        ' simulation's series have been added.
        LastCounter = 0

        'set up the table for the chart comparing grahp vs table coordinates
        graphX = RangeHolder.Offset(GraphOffsetRow, GraphOffsetColumn + 0)
        ' Same six-column layout as the summary table, but every data cell here is a formula.
        graphY = RangeHolder.Offset(GraphOffsetRow, GraphOffsetColumn + 1)
        graphYPlusOneCell = RangeHolder.Offset(GraphOffsetRow, GraphOffsetColumn + 2)
        graphYPlusTwoCell = RangeHolder.Offset(GraphOffsetRow, GraphOffsetColumn + 3)
        graphYMinusOneCell = RangeHolder.Offset(GraphOffsetRow, GraphOffsetColumn + 4)
        graphYMinusTwoCell = RangeHolder.Offset(GraphOffsetRow, GraphOffsetColumn + 5)

        ' Table headings
        graphX.Value = "GX"
        graphY.Value = "GY"
        graphYPlusOneCell.Value = "GY+1"
        graphYPlusTwoCell.Value = "GY+2"
        graphYMinusOneCell.Value = "GY-1"
        graphYMinusTwoCell.Value = "GY-2"

        ' The GY heading is replaced by the curve name; the other headings stay.
        graphY.Value = p_Curves.Item(p_SeriesNumber).CurveName
        graphX = graphX.Offset(1)
        graphY = graphY.Offset(1)
        graphYPlusOneCell = graphYPlusOneCell.Offset(1)
        graphYPlusTwoCell = graphYPlusTwoCell.Offset(1)
        graphYMinusOneCell = graphYMinusOneCell.Offset(1)
        graphYMinusTwoCell = graphYMinusTwoCell.Offset(1)

        thisSimItem = 1 'sim nmbr
        NumberOfSimulations = 1
        thisTickItem = 1 'tick in sim
        NumberOfPointsPerSimulation = 1

        NumberOfPointsPerSimulation = p_Curves.Item(p_SeriesNumber).NumberOfPointsPerSimulations
        NumberOfSimulations = p_Curves.Item(p_SeriesNumber).NumberOfSimulations

        simulationX1 = String.Empty
        simulationY1 = String.Empty
        simulationY2 = String.Empty

        simulationYPlusOne1 = String.Empty
        simulationYPlusOne2 = String.Empty
        simulationYPlusTwo1 = String.Empty
        simulationYPlusTwo2 = String.Empty
        simulationYMinusOne1 = String.Empty
        simulationYMinusOne2 = String.Empty
        simulationYMinusTwo1 = String.Empty
        simulationYMinusTwo2 = String.Empty

        ' Within each simulation, every pair of neighbouring points (thisTickItem - 1,
        ' thisTickItem) in that simulation's block is filled with evenly spaced rows. Pairs never
        ' cross from one simulation's block into the next.
        For thisSimItem = 1 To NumberOfSimulations
            For thisTickItem = 1 To NumberOfPointsPerSimulation - 1
                ' Rows needed for this gap: the gap width in DeltaTickmark steps, plus 0.5,
                ' rounded on assignment. Widths are read back from the worksheet cells. Example: X
                ' 10 to 12 with a step of 0.6 gives 3.33 + 0.5 = 3.83, so 4 rows at X 10, 10.6,
                ' 11.2 and 11.8.
                Increment = ((CDbl(summaryX.Offset(thisTickItem + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Value) - CDbl(summaryX.Offset(thisTickItem - 1 + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Value)) / DeltaTickmark) + 1 / 2
                ' A1 addresses of the left (suffix 1) and right (suffix 2) points go into the
                ' formulas, so the chart table recalculates from the summary cells rather than
                ' holding copied numbers.
                simulationX1 = summaryX.Offset(thisTickItem - 1 + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                simulationY1 = summaryY.Offset(thisTickItem - 1 + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                simulationY2 = summaryY.Offset(thisTickItem + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)

                simulationYPlusOne1 = summaryYPlusOne.Offset(thisTickItem - 1 + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                simulationYPlusOne2 = summaryYPlusOne.Offset(thisTickItem + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)

                simulationYPlusTwo1 = summaryYPlusTwo.Offset(thisTickItem - 1 + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                simulationYPlusTwo2 = summaryYPlusTwo.Offset(thisTickItem + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                simulationYMinusOne1 = summaryYMinusOne.Offset(thisTickItem - 1 + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                simulationYMinusOne2 = summaryYMinusOne.Offset(thisTickItem + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                simulationYMinusTwo1 = summaryYMinusTwo.Offset(thisTickItem - 1 + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)
                simulationYMinusTwo2 = summaryYMinusTwo.Offset(thisTickItem + (thisSimItem - 1) * NumberOfPointsPerSimulation, 0).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)

                ' Gap width from the curve arrays. It turns a row's X distance from the left point
                ' into the fraction f = (BracketIncrement - 1) * DeltaTickmark / simulationDeltaX,
                ' which is 0 on the first row. Two points with equal X give Increment = 0 (0.5
                ' rounds to even), so that gap writes no rows and this division is never used.
                simulationDeltaX = p_Curves.Item(p_SeriesNumber).SummaryX(thisTickItem + (thisSimItem - 1) * NumberOfPointsPerSimulation) - p_Curves.Item(p_SeriesNumber).SummaryX(thisTickItem - 1 + (thisSimItem - 1) * NumberOfPointsPerSimulation)

                If p_IsLogYScale = False Then 'not logarithmic units
                    ' Linear mode. Row k (from 0) gets X = x1 + k * DeltaTickmark and Y = y1 + (y2
                    ' - y1) * f. Example: y1 = 5, y2 = 8 and f = 0.3 give 5.9.
                    For BracketIncrement = 1 To Increment
                        thisChartRow = LastCounter + (BracketIncrement - 1) + 0
                        XL.SetFormulaXLocal(g_Context, graphX.Offset(thisChartRow), _
                                            String.Format("={0}+{1}", simulationX1, (BracketIncrement - 1) * DeltaTickmark))

                        XL.SetFormulaXLocal(g_Context, graphY.Offset(thisChartRow), _
                                            String.Format("={0}+ ({1} - {2}) * {3}", _
                                                          simulationY1, simulationY2, simulationY1, _
                                                          (BracketIncrement - 1) * DeltaTickmark / simulationDeltaX))

                        ' Band cells hold distances from the centre line, not levels, because they
                        ' become custom error-bar amounts. GY+1 is the interpolated Y+1 minus GY,
                        ' and GY-1 below is GY minus the interpolated Y-1, less 1E-200. Example:
                        ' Y+1 interpolating to 7 where GY is 5.9 gives a bar of 1.1.
                        XL.SetFormulaXLocal(g_Context, graphYPlusOneCell.Offset(thisChartRow), _
                                            String.Format("={0} + (({1} - {2}) * {3} )- {4}", _
                                                          simulationYPlusOne1, simulationYPlusOne2, simulationYPlusOne1, _
                                                          CStr((BracketIncrement - 1) * DeltaTickmark / simulationDeltaX), _
                                                          graphY.Offset(thisChartRow).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)))

                        ' Cells is 1-based from the range's top cell, so Cells(thisChartRow + 1,
                        ' 1) names the same cell as Offset(thisChartRow) used for the other
                        ' columns.
                        XL.SetFormulaXLocal(g_Context, CType(graphYPlusTwoCell.Cells(thisChartRow + 1, 1), Excel.Range), _
                                            String.Format("={0}+ (({1} - {2}) * {3} )- {4}", _
                                                          simulationYPlusTwo1, simulationYPlusTwo2, simulationYPlusTwo1, _
                                                          CStr((BracketIncrement - 1) * DeltaTickmark / simulationDeltaX), _
                                                          graphY.Offset(thisChartRow).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)))

                        XL.SetFormulaXLocal(g_Context, graphYMinusOneCell.Offset(thisChartRow), _
                                            String.Format("={0} -( {1}+ (({2} - {3})) * {4})-{5}", _
                                                          graphY.Offset(thisChartRow).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1), _
                                                          simulationYMinusOne1, simulationYMinusOne2, simulationYMinusOne1, _
                                                          CStr((BracketIncrement - 1) * DeltaTickmark / simulationDeltaX), _
                                                          1.0E-200))
                        XL.SetFormulaXLocal(g_Context, graphYMinusTwoCell.Offset(thisChartRow), _
                                            String.Format("={0} - ({1}+ (({2} - {3})) * {4})-{5}", _
                                                          graphY.Offset(thisChartRow).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1), _
                                                          simulationYMinusTwo1, simulationYMinusTwo2, simulationYMinusTwo1, _
                                                          CStr((BracketIncrement - 1) * DeltaTickmark / simulationDeltaX), _
                                                          1.0E-200))
                        'set up the data in the spreadsheet that will be used for drawing the chart
                    Next BracketIncrement

                Else 'logarithmic units
                    'any x of simulation will n fall between point 1 and point 2.

                    For BracketIncrement = 1 To Increment
                        ' Log mode writes the same X values. Each pair is split by the same row
                        ' count as in linear mode; only the Y formulas differ.
                        thisChartRow = LastCounter + (BracketIncrement - 1) + 0
                        XL.SetFormulaXLocal(g_Context, graphX.Offset(thisChartRow), _
                                            String.Format("={0}+{1}", simulationX1, (BracketIncrement - 1) * DeltaTickmark))

                        ' Interpolates log10 of Y linearly and raises 10 back, so the rows lie on
                        ' a straight segment of a log axis. Example: y1 = 10, y2 = 1000 and f =
                        ' 0.5 give 10^(1 + 2 * 0.5) = 100, where linear mode would give 505. Log10
                        ' needs positive cells, which is why the summary loop replaced nonpositive
                        ' values.
                        XL.SetFormulaXLocal(g_Context, graphY.Offset(thisChartRow), _
                                            String.Format("=10^(Log10({0})+ (Log10({1}) - Log10({2})) * {3})", _
                                                          simulationY1, simulationY2, simulationY1, _
                                                          (BracketIncrement - 1) * DeltaTickmark / simulationDeltaX))

                        ' Bands are again stored as distances from GY, after interpolating the
                        ' band level in log space. The minus columns below subtract the
                        ' log-interpolated level from GY and then 1E-200.
                        XL.SetFormulaXLocal(g_Context, graphYPlusOneCell.Offset(thisChartRow), _
                                            String.Format("=10^(Log10({0}) + ((Log10({1}) - Log10({2})) * {3}))- {4}", _
                                                          simulationYPlusOne1, simulationYPlusOne2, simulationYPlusOne1, _
                                                          CStr((BracketIncrement - 1) * DeltaTickmark / simulationDeltaX), _
                                                          graphY.Offset(thisChartRow).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)))

                        XL.SetFormulaXLocal(g_Context, CType(graphYPlusTwoCell.Cells(thisChartRow + 1, 1), Excel.Range), _
                                            String.Format("=10^(Log10({0}) + ((Log10({1}) - Log10({2})) * {3}))- {4}", _
                                                          simulationYPlusTwo1, simulationYPlusTwo2, simulationYPlusTwo1, _
                                                          CStr((BracketIncrement - 1) * DeltaTickmark / simulationDeltaX), _
                                                          graphY.Offset(thisChartRow).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1)))

                        XL.SetFormulaXLocal(g_Context, graphYMinusOneCell.Offset(thisChartRow), _
                                            String.Format("={0}- 10^((Log10({1}) + (Log10({2}) - Log10({3})) * {4}))-{5}", _
                                                          graphY.Offset(thisChartRow).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1), _
                                                          simulationYMinusOne1, simulationYMinusOne2, simulationYMinusOne1, _
                                                          CStr((BracketIncrement - 1) * DeltaTickmark / simulationDeltaX), _
                                                          1.0E-200))

                        XL.SetFormulaXLocal(g_Context, graphYMinusTwoCell.Offset(thisChartRow), _
                                            String.Format("={0} - 10^((Log10({1}) + (Log10({2}) - Log10({3})) * {4}))-{5}", _
                                                          graphY.Offset(thisChartRow).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1), _
                                                          simulationYMinusTwo1, simulationYMinusTwo2, simulationYMinusTwo1, _
                                                          CStr((BracketIncrement - 1) * DeltaTickmark / simulationDeltaX), _
                                                          1.0E-200))
                    Next BracketIncrement
                End If

                ' The next gap's rows start right after this gap's, so within a simulation the
                ' rows form one continuous run of LastCounter rows.
                LastCounter = LastCounter + Increment
            Next thisTickItem

            'SPECIFY CHART DATA RANGES
            chartY = graphY.Resize(RowSize:=LastCounter, ColumnSize:=1)
            chartYPlusOne = graphYPlusOneCell.Resize(RowSize:=LastCounter, ColumnSize:=1)
            chartYPlusTwo = graphYPlusTwoCell.Resize(RowSize:=LastCounter, ColumnSize:=1)
            chartYMinusOne = graphYMinusOneCell.Resize(RowSize:=LastCounter, ColumnSize:=1)
            chartYMinusTwo = graphYMinusTwoCell.Resize(RowSize:=LastCounter, ColumnSize:=1)

            chartX = graphX.Resize(RowSize:=LastCounter - 1 + NumberOfPointsForGraph, ColumnSize:=1)

            ' All six column cursors move below this simulation's rows, so the next simulation
            ' writes fresh rows instead of overwriting these ones.
            graphY = graphY.Offset(RowOffset:=LastCounter - 0, ColumnOffset:=0)
            graphYPlusOneCell = graphYPlusOneCell.Offset(RowOffset:=LastCounter - 0, ColumnOffset:=0)
            graphYPlusTwoCell = graphYPlusTwoCell.Offset(RowOffset:=LastCounter - 0, ColumnOffset:=0)
            graphYMinusOneCell = graphYMinusOneCell.Offset(RowOffset:=LastCounter - 0, ColumnOffset:=0)
            graphYMinusTwoCell = graphYMinusTwoCell.Offset(RowOffset:=LastCounter - 0, ColumnOffset:=0)


            graphX = graphX.Offset(RowOffset:=LastCounter - 0, ColumnOffset:=0)


            ' Series 1 is added once, during the first simulation. The two Offset/Resize steps net
            ' to the Ticks/PlaceHolder table: NumberOfTicks rows by two columns, starting at the
            ' first data row.
            If thisSimItem = 1 Then
                chartYPlusOneRange = chartYPlusOneRange.Offset(-1).Resize(RowSize:=p_Graph.XAxis.NumberOfTicks + 1, ColumnSize:=2)
                chartYPlusOneRange = chartYPlusOneRange.Offset(RowOffset:=1).Resize(RowSize:=p_Graph.XAxis.NumberOfTicks, ColumnSize:=2)
                chartYPlusTwoRange = chartYPlusTwoRange.Resize(RowSize:=p_Graph.XAxis.NumberOfTicks, ColumnSize:=1)


                p_ExcelChart.SeriesCollection.Add(Source:=chartYPlusOneRange, Rowcol:=Excel.Constants.xlAutomatic, SeriesLabels:=True)

                On Error Resume Next
                ' The type change is guarded, so a chart that rejects it still keeps the series.
                p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Type = 3
                On Error GoTo 0
                ' Added invisible, so this series still gets its own legend entry in order without
                ' showing in the legend.
                legendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
                p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, legendStatus, "Summary 1 ")

            End If



            'draw the simulation data    (Y to PlusOne)
            LastCounter = 0
            ' Each AddSeries5 call is followed by styling of SeriesCollection(Count), the chart's
            ' last series, so no series may be added in between. This first copy of the centre
            ' line, on the secondary axis group, carries the outer band as custom error bars:
            ' chartYPlusTwo upward and chartYMinusTwo downward.
            AddSeries5(0, chartY, chartX, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).AxisGroup = Excel.XlAxisGroup.xlSecondary
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves.Item(p_SeriesNumber).SummaryTwoName
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBar(Direction:=Excel.XlErrorBarDirection.xlY, Include:=Excel.XlErrorBarInclude.xlErrorBarIncludeBoth, _
                                                               Type:=Excel.XlErrorBarType.xlErrorBarTypeCustom, _
                                                               Amount:=chartYPlusTwo, _
                                                               minusValues:=chartYMinusTwo)

            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Border.LineStyle = Excel.XlLineStyle.xlContinuous
            SetSeriesToBorderColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.SummaryTrendGraph, 2, p_Curves.Item(p_SeriesNumber).SummaryTwoColor)

            ' Only the first simulation's entries are visible, so each band and the centre line
            ' appear once in the legend however many simulations there are.
            If thisSimItem = 1 Then
                legendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
            Else
                legendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
            End If
            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, legendStatus, "Summary 2")

            ' Thick, uncapped bars at every interpolated row; the reference is dropped once
            ' styled.
            ErrorBarsSummaryTwo = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars


            ErrorBarsSummaryTwo.Border.LineStyle = Excel.XlLineStyle.xlContinuous

            ErrorBarsSummaryTwo.Border.Weight = Excel.XlBorderWeight.xlThick
            ErrorBarsSummaryTwo.EndStyle = Excel.XlEndStyleCap.xlNoCap

            SetSeriesErrorBarToFillOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars, _
                                            GraphType.SummaryTrendGraph, _
                                            2, _
                                            p_Curves.Item(p_SeriesNumber).SummaryTwoColor, _
                                            p_Curves.Item(p_SeriesNumber).FillStyle)


            ErrorBarsSummaryTwo = Nothing


            ' A second copy of the same centre line carries the ±1 band (chartYPlusOne,
            ' chartYMinusOne). It is added after the ±2 band and passes 0 instead of 2 as the
            ' index to the colour helpers.
            AddSeries5(0, chartY, chartX, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).AxisGroup = Excel.XlAxisGroup.xlSecondary
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves.Item(p_SeriesNumber).SummaryOneName

            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Border.LineStyle = Excel.XlLineStyle.xlContinuous

            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBar(Direction:=Excel.XlErrorBarDirection.xlY, Include:=Excel.XlErrorBarInclude.xlErrorBarIncludeBoth, _
                                                              Type:=Excel.XlErrorBarType.xlErrorBarTypeCustom, _
                                                              Amount:=chartYPlusOne, _
                                                              minusValues:=chartYMinusOne)


            SetSeriesToBorderColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.SummaryTrendGraph, 0, p_Curves.Item(p_SeriesNumber).SummaryOneColor)


            If thisSimItem = 1 Then
                legendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
            Else
                legendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
            End If
            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, legendStatus, "Summary 3")

            ErrorBarsSummary = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars


            ErrorBarsSummary.Border.LineStyle = Excel.XlLineStyle.xlContinuous
            ErrorBarsSummary.Border.Weight = Excel.XlBorderWeight.xlThick
            ErrorBarsSummary.EndStyle = Excel.XlEndStyleCap.xlNoCap

            SetSeriesErrorBarToFillOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars, _
            GraphType.SummaryTrendGraph, _
            0, _
            p_Curves.Item(p_SeriesNumber).SummaryOneColor, _
            p_Curves.Item(p_SeriesNumber).FillStyle)

            ErrorBarsSummary = Nothing

            ' The third copy is the centre line itself, with a thick border, no error bars and
            ' index 4.
            AddSeries5(0, chartY, chartX, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).AxisGroup = Excel.XlAxisGroup.xlSecondary
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves.Item(p_SeriesNumber).SummaryName

            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Border.Weight = Excel.XlBorderWeight.xlThick

            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Border.LineStyle = Excel.XlLineStyle.xlContinuous
            SetSeriesToBorderColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.SummaryTrendGraph, 4, p_Curves.Item(p_SeriesNumber).SummaryColor)

            If thisSimItem = 1 Then
                legendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
            Else
                legendStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
            End If
            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, legendStatus, "Summary 4")

        Next thisSimItem

        ' Axis setup runs under On Error Resume Next, so one failing property leaves the rest
        ' applied. Both category axes are shown, but the secondary one gets no tick marks or
        ' labels and a hairline border, and the secondary value axis is turned off.
        On Error Resume Next '5-11-2012
        With p_ExcelChart
            .HasAxis(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary) = True
            .HasAxis(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlSecondary) = True
            .HasAxis(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary) = True
            .HasAxis(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlSecondary) = False
        End With

        With p_ExcelChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            ' With False, the value axis crosses at a category rather than between two categories.
            .AxisBetweenCategories = False
        End With

        With p_ExcelChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlSecondary).Border
            .Weight = Excel.XlBorderWeight.xlHairline
            .LineStyle = Excel.Constants.xlAutomatic
        End With

        With p_ExcelChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlSecondary)
            .MajorTickMark = Excel.XlTickMark.xlTickMarkNone
            .MinorTickMark = Excel.XlTickMark.xlTickMarkNone
            .TickLabelPosition = Excel.XlTickLabelPosition.xlTickLabelPositionNone
        End With

        With p_ExcelChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary)
            .HasMajorGridlines = True
        End With
        On Error GoTo 0

        ' Put in the zones
        Dim pointIndex As Double
        Dim labelTop As Double

        ' Zone labels are drawn only for multi-simulation curves, and this whole block runs under
        ' On Error Resume Next, so a failing label step is skipped silently.
        On Error Resume Next
        Dim useShortZoneLabels As Boolean

        If NumberOfSimulations > 1 Then
            ' More than 60 characters across all zone labels switches every zone to its short
            ' label.
            If p_Graph.XAxis.ZoneLabelsTotalCharacters > 60 Then
                useShortZoneLabels = True
            Else
                useShortZoneLabels = False
            End If
            For thisSimItem = 0 To NumberOfSimulations - 1
                pointIndex = p_Graph.XAxis.ZoneLabelsMin(thisSimItem) + 2
                ' The label point is the zone's middle, made 1-based for Points and truncated by
                ' Fix. Example: a zone from 0 to 9 gives Fix(9 / 2 + 0 + 1) = Fix(5.5) = 5.
                pointIndex = Fix((p_Graph.XAxis.ZoneLabelsMax(thisSimItem) - p_Graph.XAxis.ZoneLabelsMin(thisSimItem)) / 2 + p_Graph.XAxis.ZoneLabelsMin(thisSimItem) + 1)
                ' The value label goes on series 1, the tick series. It is selected so that its
                ' Top can be set through g_ExcelApplication.Selection.
                p_ExcelChart.SeriesCollection(1).Points(pointIndex).ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
                p_ExcelChart.SeriesCollection(1).Points(pointIndex).DataLabel.Select()
                labelTop = 0
                ' labelTop moves the label below the title: 45 plus 1.1 times the main font size,
                ' plus 1.1 times the description font size when that is shown. Example: 18 pt main
                ' text and 10 pt description give 45 + 19.8 + 11 = 75.8; with neither shown it
                ' stays 0.
                If p_Graph.Title.DisplayMainText = True Then
                    labelTop = 45
                    labelTop = labelTop + p_Graph.Title.MainFont.Size * 4.4 / 4
                End If
                If p_Graph.Title.DisplayDescriptionText = True Then
                    labelTop = labelTop + 0
                    labelTop = labelTop + p_Graph.Title.DescriptionFont.Size * 4.4 / 4
                End If
                g_ExcelApplication.Selection.Top = labelTop
                If useShortZoneLabels = True Then
                    p_ExcelChart.SeriesCollection(1).Points(pointIndex).DataLabel.Text = p_Graph.XAxis.ZoneLabelSmall(thisSimItem)
                Else
                    p_ExcelChart.SeriesCollection(1).Points(pointIndex).DataLabel.Text = p_Graph.XAxis.ZoneLabel(thisSimItem)
                End If
            Next thisSimItem
        End If
        On Error GoTo 0

        ' Series 1 loses its line and fill last, after its points have received the zone labels.
        p_ExcelChart.SeriesCollection(1).Border.LineStyle = Excel.Constants.xlNone
        p_ExcelChart.SeriesCollection(1).Interior.ColorIndex = Excel.Constants.xlNone


    End Sub

End Module
