' Builds a summary trend chart for one curve series. The curve's summary points and their two
' pairs of bounds are written as a worksheet table below the data range. That table is then
' expanded, much further down, into a dense block of interpolation formulas that the chart plots.
' Work runs in a fixed order: raw table and tick labels first, then for each simulation block its
' formulas and three chart series, whose custom error bars draw the Y+2/Y-2 and Y+1/Y-1 bands
' around the central line. A tick-label series is added only for the first block. The routine then
' sets up the axes, adds zone labels when there are several simulations, and hides the first
' series' line and fill.
Option Explicit On

Imports XLUTIL = Galvator.DT.XLUtil
Imports EXC = Microsoft.Office.Interop.Excel


Module Risk_6_SummaryTimeSeries

    ' Function to add a summary trend profile to the worksheet and the chart.
    Public Sub TrendProfile(ByVal p_ExcelChart As Microsoft.Office.Interop.Excel.Chart, ByVal p_DataRange As EXC.Range, ByVal p_Graph As PXGGraph,
                            ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer,
                            ByVal p_GraphMin As Double, ByVal p_GraphMax As Double, ByVal p_GraphNumTicks As Integer, Optional ByVal p_IsLogYScale As Boolean = False)

        Dim l_NaturalMultiple As Integer ' NaturalMultiple = Spacing of X values in Graph Min, Max interval
        Dim lDeltaX As Double            ' X step between two interpolated graph points
        Dim count As Integer
        Dim w As Integer ' Counter
        Dim lX2 As Double                ' Last X value.
        Dim lX1 As Double                ' First X value.
        Dim lMultiple As Double          ' Distance between 2 X values

        Dim velpRangeP As EXC.Range
        Dim velpRangePX As EXC.Range
        Dim velpRangePU As EXC.Range
        Dim velpRangePU1 As EXC.Range
        Dim velpRangePL As EXC.Range
        Dim velpRangePL1 As EXC.Range

        Dim velpRange As EXC.Range
        Dim velpRange2 As EXC.Range
        Dim velpRangeU As EXC.Range
        Dim velpRange2U As EXC.Range
        Dim velpRangeL As EXC.Range
        Dim velpRange2L As EXC.Range

        Dim velpRangeP2 As EXC.Range
        Dim velpRangeP22 As EXC.Range
        Dim velpRangeP22U As EXC.Range
        Dim velpRangeP22U1 As EXC.Range
        Dim velpRangeP22L As EXC.Range
        Dim velpRangeP22L1 As EXC.Range
        Dim velpRangeP1 As EXC.Range

        Dim velpTickRange As EXC.Range
        Dim velpPlaceholderRange As EXC.Range

        Dim y As Integer = 1
        Dim ExtraNumberOfSimulations As Integer = 1
        Dim x As Integer = 1
        Dim ExtraRowsPerSimulation As Integer = 1
        Dim no_of_Points As Integer
        Dim l_MaxPoints As Integer
        Dim z As Integer

        Dim l_DataRangeStartCol As Integer = 0
        ' The raw table starts 32 rows below the top-left cell of p_DataRange, with headers in
        ' that row and values from the next row down.
        Dim l_DataRangeStartRow As Integer = 32
        Dim l_GraphDataStartCol As Integer = 0
        ' Interpolated formulas start 2500 rows below the same cell, in the same columns 0 to 5 as
        ' the raw table.
        Dim l_GraphDataStartRow As Integer = 2500

        ' Shifts X so that p_GraphMin lands on 1. For example, GraphMin -5 gives an offset of 6,
        ' so summary X -5 is written as 1 and X 10 as 16.
        Dim lXOffset As Double = 1 - p_GraphMin
        Dim intRange As Integer = CInt(p_GraphMax - p_GraphMin)
        Dim l_NumIntervals As Integer = p_GraphNumTicks - 1
        ' Example: GraphMin 0, GraphMax 100 and 11 ticks give intRange 100 and 10 intervals of 10
        ' rows each. With 3 intervals the rows per interval round to CInt(33.33) = 33.
        Dim l_NumTicks As Integer = CInt(intRange / l_NumIntervals)        ' Number of rows per tick interval of the x axis

        Dim i As Integer ' Counter
        Dim k As Integer ' Counter
        Dim point As Integer
        Dim Index As Integer

        Dim CurveXCellAddress As String
        Dim CurveYCellAddress As String
        Dim CurveYCellAddress1 As String
        Dim CurveYPlusOneCellAddress As String
        Dim CurveYPlusOneCellAddress1 As String
        Dim CurveYPlusTwoCellAddress As String
        Dim CurveYPlusTwoCellAddress1 As String
        Dim CurveYMinusOneCellAddress As String
        Dim CurveYMinusOneCellAddress1 As String
        Dim CurveYMinusTwoCellAddress As String
        Dim CurveYMinusTwoCellAddress1 As String
        Dim DeltaXPerGraphX As Double
        Dim lTrimSmall As Boolean

        ExtraRowsPerSimulation = p_Curves.Item(p_SeriesNumber).NumberOfPointsPerSimulations
        ExtraNumberOfSimulations = p_Curves.Item(p_SeriesNumber).NumberOfSimulations

        ' All offsets are taken from this single top-left cell, so the size of p_DataRange has no
        ' effect on where anything is written.
        velpRangeP1 = p_DataRange.Resize(1, 1)

        velpRange = velpRangeP1.Offset(l_DataRangeStartRow, l_DataRangeStartCol + 0)
        velpRange2 = velpRangeP1.Offset(l_DataRangeStartRow, l_DataRangeStartCol + 1)
        velpRangeU = velpRangeP1.Offset(l_DataRangeStartRow, l_DataRangeStartCol + 2)
        velpRange2U = velpRangeP1.Offset(l_DataRangeStartRow, l_DataRangeStartCol + 3)
        velpRangeL = velpRangeP1.Offset(l_DataRangeStartRow, l_DataRangeStartCol + 4)
        velpRange2L = velpRangeP1.Offset(l_DataRangeStartRow, l_DataRangeStartCol + 5)

        ' Columns 6 and 7 feed the tick series added later: tick label text goes in column 6 and
        ' zero values in column 7.
        velpTickRange = velpRangeP1.Offset(l_DataRangeStartRow, l_DataRangeStartCol + 6)
        velpPlaceholderRange = velpRangeP1.Offset(l_DataRangeStartRow, l_DataRangeStartCol + 7)

        velpTickRange.Value = "Ticks"
        velpPlaceholderRange.Value = "PlaceHolder"
        velpTickRange = velpTickRange.Offset(1)
        velpPlaceholderRange = velpPlaceholderRange.Offset(1)

        ' Add X, Y axis labels to table
        velpRange.Value = "X"
        velpRange2.Value = "Y"
        velpRangeU.Value = "Y+1"
        velpRange2U.Value = "Y+2"
        velpRangeL.Value = "Y-1"
        velpRange2L.Value = "Y-2"

        ' Each column cursor now sits on its first value row. Later loops offset from here, and
        ' the table formatting call steps back one row to reach the headers.
        velpRange = velpRange.Offset(1)
        velpRange2 = velpRange2.Offset(1)
        velpRangeU = velpRangeU.Offset(1)
        velpRange2U = velpRange2U.Offset(1)
        velpRangeL = velpRangeL.Offset(1)
        velpRange2L = velpRange2L.Offset(1)

        ' The summary arrays hold the simulations end to end, each block holding
        ' NumberOfPointsPerSimulations points. For example, 3 simulations of 4 points fill rows 0
        ' to 11.
        no_of_Points = p_Curves.Item(p_SeriesNumber).NumberOfSimulations * p_Curves.Item(p_SeriesNumber).NumberOfPointsPerSimulations

        ' Add XY values
        If p_IsLogYScale = False Then
            For point = 0 To no_of_Points - 1
                velpRange.Offset(point).Value = p_Curves.Item(p_SeriesNumber).SummaryX(point) + lXOffset
                velpRange2.Offset(point).Value = p_Curves.Item(p_SeriesNumber).SummaryY(point)
                velpRangeU.Offset(point).Value = p_Curves.Item(p_SeriesNumber).SummaryYPlusOne(point)
                velpRange2U.Offset(point).Value = p_Curves.Item(p_SeriesNumber).SummaryYPlusTwo(point)
                velpRangeL.Offset(point).Value = p_Curves.Item(p_SeriesNumber).SummaryYMinusOne(point)
                velpRange2L.Offset(point).Value = p_Curves.Item(p_SeriesNumber).SummaryYMinusTwo(point)
            Next
        Else
            For point = 0 To no_of_Points - 1
                velpRange.Offset(point).Value = p_Curves.Item(p_SeriesNumber).SummaryX(point) + lXOffset
                ' Log10 in the log-scale formulas needs positive arguments, so a zero or negative
                ' summary value is written as 1.0E-200 instead.
                velpRange2.Offset(point).Value = If(p_Curves.Item(p_SeriesNumber).SummaryY(point) > 0, p_Curves.Item(p_SeriesNumber).SummaryY(point), 1.0E-200)
                velpRangeU.Offset(point).Value = If(p_Curves.Item(p_SeriesNumber).SummaryYPlusOne(point) > 0, p_Curves.Item(p_SeriesNumber).SummaryYPlusOne(point), 1.0E-200)
                velpRange2U.Offset(point).Value = If(p_Curves.Item(p_SeriesNumber).SummaryYPlusTwo(point) > 0, p_Curves.Item(p_SeriesNumber).SummaryYPlusTwo(point), 1.0E-200)
                ' Positive lower bounds are written with 1.0E-200 subtracted, and non-positive
                ' ones become 1.0E-200 like the other columns.
                velpRangeL.Offset(point).Value = If(p_Curves.Item(p_SeriesNumber).SummaryYMinusOne(point) > 0, p_Curves.Item(p_SeriesNumber).SummaryYMinusOne(point) - 1.0E-200, 1.0E-200)
                velpRange2L.Offset(point).Value = If(p_Curves.Item(p_SeriesNumber).SummaryYMinusTwo(point) > 0, p_Curves.Item(p_SeriesNumber).SummaryYMinusTwo(point) - 1.0E-200, 1.0E-200)
            Next
        End If

        ' Add X Major Tick labels
        For i = 1 To l_NumIntervals
            ' Every row of interval i gets the same label, TickLabel(i - 1), so the label repeats
            ' across the l_NumTicks rows of its interval.
            For k = 1 To l_NumTicks
                ' Don't worry about errors with reading or writing
                ' X labels
                On Error Resume Next
                ' The row offset is (i - 1) * l_NumTicks + k - 1. With 10 rows per interval,
                ' interval 2 fills offsets 10 to 19.
                velpTickRange.Offset(((i - 1) * l_NumTicks) + k - 1).Value = p_Graph.XAxis.TickLabel(i - 1)
                velpPlaceholderRange.Offset(((i - 1) * l_NumTicks) + k - 1).Value = 0
                On Error GoTo 0
            Next
        Next
        ' Always insert for the last tick
        velpTickRange.Offset(intRange).Value = p_Graph.XAxis.TickLabel(p_GraphNumTicks - 1)
        velpPlaceholderRange.Offset(intRange).Value = 0

        ' Formats 8 columns, X through PlaceHolder, starting at the header row. The height is
        ' (points per simulation + 1) * simulations + 2; for example, 5 points and 2 simulations
        ' give 14 rows.
        SimpleTableFormat(velpRange.Offset(-1), (((ExtraRowsPerSimulation + 1) * ExtraNumberOfSimulations) + 2), 8, 1)

        l_MaxPoints = p_Curves.Item(p_SeriesNumber).NumberOfPoints
        lX2 = p_Curves.Item(p_SeriesNumber).SummaryX(p_Curves.Item(p_SeriesNumber).NumberOfPoints - 1)
        lX1 = p_Curves.Item(p_SeriesNumber).SummaryX(0)
        ' Sets the step between interpolated rows by splitting the X span into 500 / simulations
        ' steps, using floating-point division. A span of 100 with 1 simulation gives 0.2; with 4
        ' simulations it gives 125 steps, so 0.8.
        lDeltaX = (lX2 - lX1) / (500 / ExtraNumberOfSimulations)
        lMultiple = (lX2 - lX1) / (l_MaxPoints - 1)
        l_NaturalMultiple = CInt(lMultiple / lDeltaX + 0.5)
        ' count is the row offset, inside the current simulation's formula block, where the next
        ' segment's rows begin.
        count = 0

        velpRangeP2 = velpRangeP1.Offset(l_GraphDataStartRow, l_GraphDataStartCol + 0)
        velpRangeP22 = velpRangeP1.Offset(l_GraphDataStartRow, l_GraphDataStartCol + 1)
        velpRangeP22U = velpRangeP1.Offset(l_GraphDataStartRow, l_GraphDataStartCol + 2)
        velpRangeP22U1 = velpRangeP1.Offset(l_GraphDataStartRow, l_GraphDataStartCol + 3)
        velpRangeP22L = velpRangeP1.Offset(l_GraphDataStartRow, l_GraphDataStartCol + 4)
        velpRangeP22L1 = velpRangeP1.Offset(l_GraphDataStartRow, l_GraphDataStartCol + 5)

        velpRangeP2.Value = "GX"
        velpRangeP22.Value = "GY"
        velpRangeP22U.Value = "GY+1"
        velpRangeP22U1.Value = "GY+2"
        velpRangeP22L.Value = "GY-1"
        velpRangeP22L1.Value = "GY-2"

        ' Replaces the GY header just written with the curve name, so that column's header cell
        ' holds the name.
        velpRangeP22.Value = p_Curves.Item(p_SeriesNumber).CurveName

        ' Each cursor now points at the first formula row, and all Index offsets below are
        ' relative to it.
        velpRangeP2 = velpRangeP2.Offset(1)
        velpRangeP22 = velpRangeP22.Offset(1)
        velpRangeP22U = velpRangeP22U.Offset(1)
        velpRangeP22U1 = velpRangeP22U1.Offset(1)
        velpRangeP22L = velpRangeP22L.Offset(1)
        velpRangeP22L1 = velpRangeP22L1.Offset(1)

        z = 1
        y = 1
        ExtraNumberOfSimulations = 1
        x = 1
        ExtraRowsPerSimulation = 1

        ExtraRowsPerSimulation = p_Curves.Item(p_SeriesNumber).NumberOfPointsPerSimulations
        ExtraNumberOfSimulations = p_Curves.Item(p_SeriesNumber).NumberOfSimulations

        CurveXCellAddress = ""
        CurveYCellAddress = ""
        CurveYCellAddress1 = ""
        CurveYPlusOneCellAddress = ""
        CurveYPlusOneCellAddress1 = ""
        CurveYPlusTwoCellAddress = ""
        CurveYPlusTwoCellAddress1 = ""
        CurveYMinusOneCellAddress = ""
        CurveYMinusOneCellAddress1 = ""
        CurveYMinusTwoCellAddress = ""
        CurveYMinusTwoCellAddress1 = ""

        ' Each simulation is handled as its own block. Its segments become one contiguous run of
        ' formula rows, and three chart series are built from that run.
        For y = 1 To ExtraNumberOfSimulations

            ' Segment x joins point x - 1 to point x within the block. For R points there are R -
            ' 1 segments, and none reaches into the next simulation's points.
            For x = 1 To (ExtraRowsPerSimulation - 1)
                ' Recomputed for each segment from the written X cells; lXOffset cancels in
                ' the difference. Offsets x and x - 1 are shifted by this simulation's block,
                ' so each simulation uses its own segment widths. CInt rounds halves to even. With
                ' lDeltaX 0.5, a width of 25 gives CInt(50.5) = 50 rows, but 25.5 gives
                ' CInt(51.5) = 52.
                l_NaturalMultiple = CInt((CDbl(velpRange.Offset(x + ((y - 1) * ExtraRowsPerSimulation), 0).Value) - CDbl(velpRange.Offset(x - 1 + ((y - 1) * ExtraRowsPerSimulation), 0).Value)) / lDeltaX + 0.5)
                ' Absolute A1 addresses of each segment's left cell (no suffix) and right cell
                ' (suffix 1) are built so the generated formulas point back into the raw table.
                CurveXCellAddress = velpRange.Offset(x - 1 + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYCellAddress = velpRange2.Offset(x - 1 + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYCellAddress1 = velpRange2.Offset(x + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYPlusOneCellAddress = velpRangeU.Offset(x - 1 + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYPlusOneCellAddress1 = velpRangeU.Offset(x + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYPlusTwoCellAddress = velpRange2U.Offset(x - 1 + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYPlusTwoCellAddress1 = velpRange2U.Offset(x + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYMinusOneCellAddress = velpRangeL.Offset(x - 1 + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYMinusOneCellAddress1 = velpRangeL.Offset(x + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYMinusTwoCellAddress = velpRange2L.Offset(x - 1 + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)
                CurveYMinusTwoCellAddress1 = velpRange2L.Offset(x + ((y - 1) * ExtraRowsPerSimulation), 0).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)

                ' Gives the segment width in unshifted X, which equals the difference of the
                ' written X cells. It is the divisor that turns a step count into a 0-to-1
                ' fraction along the segment.
                DeltaXPerGraphX = p_Curves.Item(p_SeriesNumber).SummaryX(x + ((y - 1) * ExtraRowsPerSimulation)) - p_Curves.Item(p_SeriesNumber).SummaryX(x - 1 + ((y - 1) * ExtraRowsPerSimulation))
                If p_IsLogYScale = False Then
                    ' Rows w = 1 to l_NaturalMultiple run from the segment's left point (fraction
                    ' 0) up to (l_NaturalMultiple - 1) steps past it; the next segment's w = 1 row
                    ' starts at its own left point.
                    For w = 1 To l_NaturalMultiple
                        ' Set up the curve points
                        Index = ((count * z) + ((w - 1) * z)) + 0

                        ' GX is the left X cell plus (w - 1) steps. With left X 11, a step of 0.2
                        ' and w = 3, this gives 11.4.
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP2.Offset(Index), String.Format("={0}+{1}", CurveXCellAddress, (w - 1) * lDeltaX))

                        ' Linear interpolation, where the fraction f is (w - 1) * lDeltaX / width.
                        ' For Y going from 10 to 20 over width 2 with step 0.5, w = 3 gives f =
                        ' 0.5 and GY = 15.
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22.Offset(Index), String.Format("={0}+ ({1} - {2}) * {3}", CurveYCellAddress, CurveYCellAddress1, CurveYCellAddress, (((w - 1) * lDeltaX) / DeltaXPerGraphX)))

                        ' Upper columns store the interpolated bound minus GY, i.e. how far the
                        ' band reaches above the line. For example, Y+1 interpolated to 18 with GY
                        ' 15 stores 3. Custom error bars take these as plus amounts.
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22U.Offset(Index), String.Format("={0} + (({1} - {2}) * {3} )- {4}", CurveYPlusOneCellAddress, CurveYPlusOneCellAddress1, CurveYPlusOneCellAddress, CStr(((w - 1) * lDeltaX) / DeltaXPerGraphX), velpRangeP22.Offset(Index).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)))

                        ' Cells(Index + 1, 1) is 1-based, so it addresses the same row that
                        ' Offset(Index) gives for the other columns.
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22U1.Cells(Index + 1, 1), String.Format("={0}+ (({1} - {2}) * {3} )- {4}", CurveYPlusTwoCellAddress, CurveYPlusTwoCellAddress1, CurveYPlusTwoCellAddress, CStr(((w - 1) * lDeltaX) / DeltaXPerGraphX), velpRangeP22.Offset(Index).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)))

                        ' Lower columns store GY minus the interpolated bound, the distance the
                        ' band reaches below the line. For example, GY 15 with Y-1 at 12 stores 3,
                        ' and this is used as the minus amount.
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22L.Offset(Index), String.Format("={0} -( {1}+ (({2} - {3})) * {4})", velpRangeP22.Offset(Index).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1), CurveYMinusOneCellAddress, CurveYMinusOneCellAddress1, CurveYMinusOneCellAddress, CStr(((w - 1) * lDeltaX) / DeltaXPerGraphX)))
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22L1.Offset(Index), String.Format("={0} - ({1}+ (({2} - {3})) * {4})", velpRangeP22.Offset(Index).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1), CurveYMinusTwoCellAddress, CurveYMinusTwoCellAddress1, CurveYMinusTwoCellAddress, CStr(((w - 1) * lDeltaX) / DeltaXPerGraphX)))
                    Next
                Else
                    For w = 1 To l_NaturalMultiple
                        ' Set up the curve points
                        Index = ((count * z) + ((w - 1) * z)) + 0

                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP2.Offset(Index), String.Format("={0}+{1}", CurveXCellAddress, (w - 1) * lDeltaX))

                        ' Interpolates in log space: 10^(log a + (log b - log a) * f) equals
                        ' a^(1-f) * b^f. For a = 1, b = 100 and f = 0.5 this gives 10, so the
                        ' curve is straight between points on a log axis.
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22.Offset(Index), String.Format("=10^(Log10({0})+ (Log10({1}) - Log10({2})) * {3})", CurveYCellAddress, CurveYCellAddress1, CurveYCellAddress, (((w - 1) * lDeltaX) / DeltaXPerGraphX)))

                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22U.Offset(Index), String.Format("=10^(Log10({0}) + ((Log10({1}) - Log10({2})) * {3}))- {4}", CurveYPlusOneCellAddress, CurveYPlusOneCellAddress1, CurveYPlusOneCellAddress, CStr(((w - 1) * lDeltaX) / DeltaXPerGraphX), velpRangeP22.Offset(Index).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)))
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22U1.Cells(Index + 1, 1), String.Format("=10^(Log10({0}) + ((Log10({1}) - Log10({2})) * {3}))- {4}", CurveYPlusTwoCellAddress, CurveYPlusTwoCellAddress1, CurveYPlusTwoCellAddress, CStr(((w - 1) * lDeltaX) / DeltaXPerGraphX), velpRangeP22.Offset(Index).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1)))

                        ' Log-scale lower distances are GY minus the geometric interpolation of
                        ' the bound, with a further 1.0E-200 subtracted.
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22L.Offset(Index), String.Format("={0}- 10^((Log10({1}) + (Log10({2}) - Log10({3})) * {4}))-{5}", velpRangeP22.Offset(Index).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1), CurveYMinusOneCellAddress, CurveYMinusOneCellAddress1, CurveYMinusOneCellAddress, CStr(((w - 1) * lDeltaX) / DeltaXPerGraphX), 1.0E-200))
                        XLUTIL.XLRange.SetFormulaXLocal(g_Context, velpRangeP22L1.Offset(Index), String.Format("={0} - 10^((Log10({1}) + (Log10({2}) - Log10({3})) * {4}))-{5}", velpRangeP22.Offset(Index).Address(RowAbsolute:=True, ColumnAbsolute:=True, ReferenceStyle:=EXC.XlReferenceStyle.xlA1), CurveYMinusTwoCellAddress, CurveYMinusTwoCellAddress1, CurveYMinusTwoCellAddress, CStr(((w - 1) * lDeltaX) / DeltaXPerGraphX), 1.0E-200))
                    Next
                End If
                ' Advances past the rows just written so the next segment starts right after them.
                ' Segments of 50 and 52 rows bring count to 102.
                count = count + l_NaturalMultiple
            Next x

            ' Resize needs at least one row, so each simulation must produce a count of 1 or
            ' more. With one point per simulation the x loop never runs, count stays 0, and
            ' Resize(0, 1) fails. Count must be read here, before it is reset below.
            velpRangeP = velpRangeP22.Resize(count * z, 1)
            velpRangePU = velpRangeP22U.Resize(count * z, 1)
            velpRangePU1 = velpRangeP22U1.Resize(count * z, 1)
            velpRangePL = velpRangeP22L.Resize(count * z, 1)
            velpRangePL1 = velpRangeP22L1.Resize(count * z, 1)
            velpRangePX = velpRangeP2.Resize((count * z) - 1 + l_MaxPoints, 1)
            ' Moves every cursor past this block so the next simulation's formulas go directly
            ' below. The ranges captured above keep pointing at this block.
            velpRangeP22 = velpRangeP22.Offset((count * z) - 0, 0)
            velpRangeP22U = velpRangeP22U.Offset((count * z) - 0, 0)
            velpRangeP22U1 = velpRangeP22U1.Offset((count * z) - 0, 0)
            velpRangeP22L = velpRangeP22L.Offset((count * z) - 0, 0)
            velpRangeP22L1 = velpRangeP22L1.Offset((count * z) - 0, 0)
            velpRangeP2 = velpRangeP2.Offset((count * z) - 0, 0)

            If y = 1 Then
                ' The tick cursor sat one row below the Ticks header. Stepping back and resizing
                ' spans the header plus intRange rows across the Ticks and PlaceHolder columns.
                velpTickRange = velpTickRange.Offset(-1).Resize(intRange + 1, 2)

                If g_ExcelMajorVersion >= 12 Then
                    ' For Excel major version 12 and later, the range moves down one row, so it
                    ' starts at the first tick row and covers all intRange + 1 tick rows.
                    velpTickRange = velpTickRange.Offset(1).Resize(intRange + 1, 2)
                End If

                velpPlaceholderRange = velpPlaceholderRange.Resize(intRange + 1, 1)
                ' Adds the tick block as a series. With CategoryLabels True, the first column's
                ' label text becomes the categories and the PlaceHolder zeros become the values.
                CType(p_ExcelChart.SeriesCollection, EXC.SeriesCollection).Add(velpTickRange, CType(EXC.Constants.xlAutomatic, EXC.XlRowCol), , True)

                On Error Resume Next
                ' The tick series is the last one in the collection at this point, and a failure
                ' to change its type is ignored.
                p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Type = 3
                On Error GoTo 0

                ' Add the legend entry
                p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible, "Summary 1 ")
            End If

            ' Resets count for the next simulation, only after every range above has been sized
            ' and moved with it.
            count = 0

            ' The three AddSeries5 calls pass the same Y and X ranges. The statements after each
            ' call style the last series in the collection, taken to be the one just added, so
            ' each call must stay ahead of its own styling.
            AddSeries5(0, velpRangeP, velpRangePX, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

            ' Series 1 is the first series in the chart, and its border color is set to 0 on every
            ' simulation pass.
            p_ExcelChart.SeriesCollection(1).Border.Color = 0
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves.Item(p_SeriesNumber).SummaryTwoName

            ' Outer band: custom Y error bars with the plus amounts from GY+2 and the minus
            ' amounts from GY-2, both stored as distances from the line.
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBar(EXC.XlErrorBarDirection.xlY, EXC.XlErrorBarInclude.xlErrorBarIncludeBoth, EXC.XlErrorBarType.xlErrorBarTypeCustom, velpRangePU1, velpRangePL1)

            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Border.LineStyle = EXC.XlLineStyle.xlContinuous

            ' set the color of the border to darkest or color of the main curve
            SetSeriesToBorderColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.SummaryTrendGraph, 2, p_Curves.Item(p_SeriesNumber).SummaryColor)

            ' Add the legend entry
            If y = 1 Then
                ' Legend entries are visible only for the first simulation, so later blocks add
                ' hidden entries instead of repeating the legend items.
                p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusVisible, "Summary 2")
            Else
                p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible, "Summary 2")
            End If

            'set various error bar properties to allow fill or theme color with transparency
            With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars
                ' Thick, capless error bars on closely spaced rows draw as a continuous band
                ' rather than as separate whiskers.
                .Border.LineStyle = EXC.XlLineStyle.xlContinuous
                .Border.Weight = EXC.XlBorderWeight.xlThick
                .EndStyle = EXC.XlEndStyleCap.xlNoCap
                SetSeriesErrorBarToFillOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars, GraphType.SummaryTrendGraph, 2, p_Curves.Item(p_SeriesNumber).SummaryTwoColor, p_Curves.Item(p_SeriesNumber).FillStyle)
            End With

            AddSeries5(0, velpRangeP, velpRangePX, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves.Item(p_SeriesNumber).SummaryOneName

            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Border.LineStyle = EXC.XlLineStyle.xlContinuous

            ' Inner band: the plus amounts come from GY+1 and the minus amounts from GY-1.
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBar(EXC.XlErrorBarDirection.xlY, EXC.XlErrorBarInclude.xlErrorBarIncludeBoth, EXC.XlErrorBarType.xlErrorBarTypeCustom, velpRangePU, velpRangePL)

            ' set the color of the border to darkest or color of the main curve
            SetSeriesToBorderColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.SummaryTrendGraph, 0, p_Curves.Item(p_SeriesNumber).SummaryColor)

            ' Add the legend entry
            If y = 1 Then
                p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusVisible, "Summary 3")
            Else
                p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible, "Summary 3")
            End If

            'set various error bar properties to allow fill or theme color with transparency
            With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars
                .Border.LineStyle = EXC.XlLineStyle.xlContinuous
                .Border.Color = p_Curves.Item(p_SeriesNumber).SummaryOneColor
                .Border.Weight = EXC.XlBorderWeight.xlThick
                .EndStyle = EXC.XlEndStyleCap.xlNoCap
                SetSeriesErrorBarToFillOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ErrorBars, GraphType.SummaryTrendGraph, 0, p_Curves.Item(p_SeriesNumber).SummaryOneColor, p_Curves.Item(p_SeriesNumber).FillStyle)
            End With

            ' The central line is added last for this block and given a thick continuous border.
            AddSeries5(0, velpRangeP, velpRangePX, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = p_Curves.Item(p_SeriesNumber).SummaryName

            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Border.Weight = EXC.XlBorderWeight.xlThick

            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Border.LineStyle = EXC.XlLineStyle.xlContinuous

            ' set the color of the border to darkest or color of the main curve
            SetSeriesToBorderColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.SummaryTrendGraph, 0, p_Curves.Item(p_SeriesNumber).SummaryColor)

            ' Add the legend entry
            If y = 1 Then
                p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusVisible, "Summary 4")
            Else
                p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible, "Summary 4")
            End If

        Next

        ' hide the secondary category axis and remove the secondary value axis - they clutter up the graph
        On Error Resume Next
        ' Errors are ignored for the whole axis setup, so an axis the chart lacks doesn't stop the
        ' routine.
        With p_ExcelChart
            .HasAxis(EXC.XlAxisType.xlCategory, EXC.XlAxisGroup.xlPrimary) = True
            ' The secondary category axis is switched on here and then has its tick marks and
            ' labels removed below; the secondary value axis is removed.
            .HasAxis(EXC.XlAxisType.xlCategory, EXC.XlAxisGroup.xlSecondary) = True

            .HasAxis(EXC.XlAxisType.xlValue, EXC.XlAxisGroup.xlPrimary) = True
            .HasAxis(EXC.XlAxisType.xlValue, EXC.XlAxisGroup.xlSecondary) = False
        End With
        With CType(p_ExcelChart.Axes(EXC.XlAxisType.xlCategory, EXC.XlAxisGroup.xlPrimary), EXC.Axis)
            .AxisBetweenCategories = False
        End With
        ' Gives the secondary category axis a hairline border with automatic line style.
        With CType(p_ExcelChart.Axes(EXC.XlAxisType.xlCategory, EXC.XlAxisGroup.xlSecondary), EXC.Axis).Border
            .Weight = EXC.XlBorderWeight.xlHairline
            .LineStyle = EXC.Constants.xlAutomatic
        End With
        With CType(p_ExcelChart.Axes(EXC.XlAxisType.xlCategory, EXC.XlAxisGroup.xlSecondary), EXC.Axis)
            .MajorTickMark = EXC.XlTickMark.xlTickMarkNone
            .MinorTickMark = EXC.XlTickMark.xlTickMarkNone
            .TickLabelPosition = EXC.XlTickLabelPosition.xlTickLabelPositionNone
        End With
        With CType(p_ExcelChart.Axes(EXC.XlAxisType.xlCategory, EXC.XlAxisGroup.xlPrimary), EXC.Axis)
            .HasMajorGridlines = True
        End With
        With CType(p_ExcelChart.Axes(EXC.XlAxisType.xlCategory, EXC.XlAxisGroup.xlPrimary), EXC.Axis)
            .AxisBetweenCategories = False
        End With
        On Error GoTo 0

        ' Now add the zone labels as data labels
        On Error Resume Next
        ' Zone labels are placed only when there is more than one simulation, with one label per
        ' simulation.
        If ExtraNumberOfSimulations > 1 Then
            ' Above 60 characters in total, the short form of each zone label is used.
            If (p_Graph.XAxis.ZoneLabelsTotalCharacters() > 60) Then
                lTrimSmall = True
            Else
                lTrimSmall = False
            End If
            For y = 1 To ExtraNumberOfSimulations
                point = CInt(p_Graph.XAxis.ZoneLabelsMin(y) + 2)

                ' Picks the point at the middle of the zone, plus 1. For example, ZoneLabelsMin 10
                ' and ZoneLabelsMax 30 give CInt(10 + 10 + 1) = 21.
                point = CInt(((p_Graph.XAxis.ZoneLabelsMax(y) - p_Graph.XAxis.ZoneLabelsMin(y)) / 2) + p_Graph.XAxis.ZoneLabelsMin(y) + 1)

                ' The label is attached to a point of the first series and shows its value until
                ' the text is replaced below.
                p_ExcelChart.SeriesCollection(1).Points(point).ApplyDataLabels(EXC.XlDataLabelsType.xlDataLabelsShowValue)

                If g_ExcelMajorVersion >= 12 Then
                    ' For version 12 and later, the label's Top is set through the application
                    ' Selection, so the label is selected first.
                    p_ExcelChart.SeriesCollection(1).Points(point).DataLabel.Select()

                    Dim top As Integer
                    top = 0
                    If p_Graph.Title.DisplayMainText = True Then
                        ' Leaves room for the titles. With a main font of size 12, top is CInt(45
                        ' + 13.2) = 58; a description font of size 10 adds 11, giving 69.
                        top = 45
                        top = CInt(top + ((p_Graph.Title.MainFont.Size * 4.4) / 4))
                    End If

                    If p_Graph.Title.DisplayDescriptionText = True Then
                        top = top + 0
                        top = CInt(top + ((p_Graph.Title.DescriptionFont.Size * 4.4) / 4))
                    End If

                    CType(g_ExcelApplication.Selection, EXC.DataLabel).Top = top
                Else
                    ' Before version 12, the label goes 12 above the plot area's top as read by
                    ' PlotArea_GetTop.
                    p_ExcelChart.SeriesCollection(1).Points(point).DataLabel.Top = XLUTIL.XLChartInExcelHelper.PlotArea_GetTop(p_ExcelChart) - 12
                End If

                ' The label's text is replaced with the zone name, short or full according to
                ' lTrimSmall.
                If lTrimSmall Then
                    p_ExcelChart.SeriesCollection(1).Points(point).DataLabel.Text = p_Graph.XAxis.ZoneLabelSmall(y)
                Else
                    p_ExcelChart.SeriesCollection(1).Points(point).DataLabel.Text = p_Graph.XAxis.ZoneLabel(y)
                End If
            Next
        End If
        ' Restores normal error handling, which was switched off for the whole zone-label block,
        ' so a label that failed to place was skipped.
        On Error GoTo 0

        ' Hides the first series' line and fill, leaving only its data labels on show.
        p_ExcelChart.SeriesCollection(1).Border.LineStyle = EXC.Constants.xlNone
        p_ExcelChart.SeriesCollection(1).Interior.ColorIndex = EXC.Constants.xlNone

    End Sub

End Module
