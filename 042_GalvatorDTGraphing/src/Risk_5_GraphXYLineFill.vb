Imports System.Math
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native

Friend Module Risk_5_GraphXYLineFill

    ''' <summary>
    ''' Writes one curve's points into the sheet below p_DataRange's top-left cell, then adds up to
    ''' two chart series for it: an error-bar fill for bar and solid styles, and a line.
    ''' p_SeriesNumber picks both the curve and its worksheet columns, so different series numbers
    ''' do not overwrite each other.
    ''' </summary>
    Public Sub XYLineAndFill( _
        ByVal p_ExcelChart As Excel.Chart, _
        ByVal p_DataRange As Excel.Range, _
        ByVal p_Graph As Galvator.DT.Graphing.PXGGraph, _
        ByVal p_Curves As Galvator.DT.Graphing.PXGCurves, _
        ByVal p_SeriesNumber As Integer, _
        Optional ByVal p_IsLogXScale As Boolean = False, _
        Optional ByVal p_IsLogYScale As Boolean = False)

        Dim iNumberOfPoints As Integer = p_Curves(p_SeriesNumber).NumberOfPoints

        Dim x_DataRange As Excel.Range
        Dim x_SortRange As Excel.Range

        'Save the top left corner cell
        Dim tsTopLeftOfRange As Excel.Range = p_DataRange.Resize(1, 1)

        'HEADER AND DATA CELLS....................................................
        Dim tsPXGHeaderOffset As Integer = 4
        Dim iHeaderRow As Integer = 32 '//really ZERO origin
        Dim iBaseCol As Integer = 0
        ' Curve data starts at row offset 33 and the fill and line columns at row offset 2500, so
        ' the two blocks stay in separate rows only while a curve has at most 2467 points. Each
        ' series uses four columns there: 4n+1 and 4n+2 for the fill, 4n+3 and 4n+4 for the line;
        ' series 1 takes 5 to 8.
        Dim iBaseRow As Integer = 2500

        Dim tsXColCell As Excel.Range ' The cell that corresponds to the X data column under consideration
        Dim tsYColCell As Excel.Range ' The cell that corresponds to the Y data column under consideration

        Dim iThisRow As Integer

        'Get at the columns that correspond to this iteration of the curve
        tsXColCell = tsTopLeftOfRange.Offset(iHeaderRow, tsPXGHeaderOffset + 2 * p_SeriesNumber + 0)
        ' Two columns per series from offset 4: series 0 uses 4 and 5, series 2 uses 8 and 9.
        tsYColCell = tsTopLeftOfRange.Offset(iHeaderRow, tsPXGHeaderOffset + 2 * p_SeriesNumber + 1)

        'Put in header row (use placeholder strings)
        tsXColCell.Value = String.Format("X{0}", p_SeriesNumber)
        tsYColCell.Value = String.Format("Y{0}", p_SeriesNumber)

        'Move to the first row of data 
        tsXColCell = tsTopLeftOfRange.Offset(iHeaderRow + 1, tsPXGHeaderOffset + 2 * p_SeriesNumber + 0)
        tsYColCell = tsTopLeftOfRange.Offset(iHeaderRow + 1, tsPXGHeaderOffset + 2 * p_SeriesNumber + 1)

        '---------------------------------------------------------------------
        ' DATA Insert ->
        '---------------------------------------------------------------------

        iNumberOfPoints = p_Curves(p_SeriesNumber).NumberOfPoints

        Dim x_XYZData(iNumberOfPoints, 0) As Double
        Dim y_XYZData(iNumberOfPoints, 0) As Double

        For iThisRow = 0 To p_Curves(p_SeriesNumber).NumberOfPoints - 1

            If p_IsLogXScale = False Then
                tsXColCell.Offset(iThisRow).Value = p_Curves(p_SeriesNumber).X(iThisRow)
            Else
                tsXColCell.Offset(iThisRow).Value = _
                    If(p_Curves(p_SeriesNumber).X(iThisRow) > 0, _
                        p_Curves(p_SeriesNumber).X(iThisRow), _
                        0.0)
            End If

            If p_IsLogYScale = False Then
                tsYColCell.Offset(iThisRow).Value = p_Curves(p_SeriesNumber).Y(iThisRow)
            Else
                tsYColCell.Offset(iThisRow).Value = _
                    If(p_Curves(p_SeriesNumber).Y(iThisRow) > 0, _
                        p_Curves(p_SeriesNumber).Y(iThisRow), _
                        0.0)
            End If

        Next iThisRow

        For iThisRow = 0 To p_Curves(p_SeriesNumber).NumberOfPoints - 1

            If p_IsLogXScale = False Then
                x_XYZData(iThisRow, 0) = p_Curves(p_SeriesNumber).X(iThisRow)
            Else
                ' A log axis cannot place zero or negative values, so these become 1.0E-200, which
                ' stays positive.
                x_XYZData(iThisRow, 0) = _
                    If(p_Curves(p_SeriesNumber).X(iThisRow) > 0, _
                        p_Curves(p_SeriesNumber).X(iThisRow), _
                        1.0E-200)
            End If

            If p_IsLogYScale = False Then
                y_XYZData(iThisRow, 0) = p_Curves(p_SeriesNumber).Y(iThisRow)
            Else
                y_XYZData(iThisRow, 0) = _
                    If(p_Curves(p_SeriesNumber).Y(iThisRow) > 0, _
                        p_Curves(p_SeriesNumber).Y(iThisRow), _
                        1.0E-200)
            End If

        Next iThisRow

        ' The range takes iNumberOfPoints rows, one fewer than the arrays hold, so their spare
        ' last row is not written.
        tsXColCell = tsXColCell.Resize(iNumberOfPoints, 1)
        tsYColCell = tsYColCell.Resize(iNumberOfPoints, 1)

        tsXColCell.Value = x_XYZData
        tsYColCell.Value = y_XYZData

        '---------------------------------------------------------------------
        ' <- DATA Insert
        '---------------------------------------------------------------------

        tsXColCell = tsXColCell.Resize(1, 1)
        tsYColCell = tsYColCell.Resize(1, 1)

        'Format the data a bit
        Call Risk_5_Utilities.SimpleTableFormat(tsXColCell.Offset(-1), p_Curves(p_SeriesNumber).NumberOfPoints + 1, 2, 1)

        ' Only bar and solid curves get a filled area; other styles get just the line below.
        If (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars) _
            Or (p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid) Then

            'HEADER AND DATA CELLS....................................................
            Dim tsXColCell_Fill As Excel.Range ' The cell that corresponds to the X fill column
            Dim tsYColCell_Fill As Excel.Range ' The cell that corresponds to the Y fill column

            'Get at the columns that correspond to this iteration of the curve
            tsXColCell_Fill = tsTopLeftOfRange.Offset(iBaseRow, iBaseCol + p_SeriesNumber * 4 + 1)
            tsYColCell_Fill = tsTopLeftOfRange.Offset(iBaseRow, iBaseCol + p_SeriesNumber * 4 + 2)

            'Put in header row (use placeholder strings)
            tsXColCell_Fill.Value = String.Format("XFill{0}", p_SeriesNumber)
            tsYColCell_Fill.Value = p_Curves(p_SeriesNumber).CurveName

            'Move to the first row of data 
            tsXColCell_Fill = tsTopLeftOfRange.Offset(iBaseRow + 1, iBaseCol + p_SeriesNumber * 4 + 1)
            tsYColCell_Fill = tsTopLeftOfRange.Offset(iBaseRow + 1, iBaseCol + p_SeriesNumber * 4 + 2)

            ' Move the data over from X,Y pairs in the curve range -- always needed for the display curve
            tsXColCell_Fill.Value = tsXColCell.Offset(0, 0)
            tsYColCell_Fill.Value = 0

            'Now create volatile formulas for the chart range and the fill
            Dim MaxRowCount As Integer = iNumberOfPoints + 50

            ' Object rather than Double, so entries never set are Nothing and write empty cells
            ' instead of zeros. The array has MaxRowCount + 1 rows but the range below takes
            ' MaxRowCount, so its last entry is not written.
            Dim x_XYZFill(MaxRowCount, 0) As Object
            Dim y_XYZFillFmla(MaxRowCount, 0) As String
            For iThisRow = 0 To p_Curves(p_SeriesNumber).NumberOfPoints - 1
                x_XYZFill(iThisRow, 0) = _
                    CDbl(tsXColCell.Offset(iThisRow, 0).Value)
                ' Each fill Y cell refers to the curve's Y cell, so editing the curve data moves
                ' the chart.
                y_XYZFillFmla(iThisRow, 0) = _
                    String.Format("={0}", tsYColCell.Offset(iThisRow, 0).Address)
            Next iThisRow
            ' After the loop iThisRow equals NumberOfPoints, so iThisRow - 1 is the last point.
            ' This row repeats the last X two rows past the data; the rows between are left
            ' Nothing and come out empty.
            x_XYZFill(iNumberOfPoints - 1 + 3, 0) = _
                CDbl(tsXColCell.Offset(iThisRow - 1, 0).Value)

            ' Stands in for zero while staying positive, so a log axis can still plot it.
            Dim start_val As String = "=" & 1.0E-200
            y_XYZFillFmla(iNumberOfPoints - 1 + 3, 0) = start_val

            tsXColCell_Fill = tsXColCell_Fill.Resize(iNumberOfPoints + 50, 1)
            tsYColCell_Fill = tsYColCell_Fill.Resize(iNumberOfPoints + 50, 1)

            tsXColCell_Fill.Value = x_XYZFill

            For MyRow As Integer = 0 To UBound(y_XYZFillFmla, 1) - 1
                Galvator.DT.XLUtil.XLRange.SetFormulaX( _
                   MainModule.g_Context, _
                   tsYColCell_Fill.Cells(MyRow + 1, 1), _
                   y_XYZFillFmla(MyRow, 0))
            Next

            ' data range for curve
            x_DataRange = tsYColCell_Fill.Resize(iNumberOfPoints + 2, 1)

            ' data for error bar sizing
            x_SortRange = tsXColCell_Fill.Resize(iNumberOfPoints + 2, 1)

            Risk_5_Utilities.AddSeries5(0, x_DataRange, x_SortRange, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

            ' The newest series is taken as the last one in the collection, so these calls must
            ' follow AddSeries5 before any other series is added. Minus-only Y bars at 99.9
            ' percent reach from each point almost to zero, e.g. Y = 200 gives a bar down to 0.2,
            ' and drawn together they form the fill under the curve.
            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, Excel.SeriesCollection).Count), Excel.Series).ErrorBar( _
                XlErrorBarDirection.xlY, _
                XlErrorBarInclude.xlErrorBarIncludeMinusValues, _
                XlErrorBarType.xlErrorBarTypePercent, 99.9)

            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, Excel.SeriesCollection).Count), Excel.Series).Name = _
                p_Curves(p_SeriesNumber).CurveName

            ' Index LegendEntryCount appends the entry after the existing ones.
            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, _
                PXGLegendEntryStatusType.PXGLegendEntryStatusVisible, _
                String.Format("XYLineFill 1 {0}", p_Curves(p_SeriesNumber).CurveName))

            Risk_5_Utilities.SetSeriesErrorBarToFillOrTheme( _
                CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, Excel.SeriesCollection).Count), Excel.Series).ErrorBars, _
                GraphType.DistributionGraph, _
                p_SeriesNumber, _
                p_Curves(p_SeriesNumber).Color, _
                FillStyle.SolidColor)

        End If

        'Now setup the line (overlapping curve)--------------------------------

        'HEADER AND DATA CELLS....................................................
        Dim tsXColCell_Line As Excel.Range ' The cell that corresponds to the X line column
        Dim tsYColCell_Line As Excel.Range ' The cell that corresponds to the Y line column

        'Get at the columns that correspond to this iteration of the curve
        tsXColCell_Line = tsTopLeftOfRange.Offset(iBaseRow, iBaseCol + p_SeriesNumber * 4 + 3)
        tsYColCell_Line = tsTopLeftOfRange.Offset(iBaseRow, iBaseCol + p_SeriesNumber * 4 + 4)

        'Put in header row (use placeholder strings)
        tsXColCell_Line.Value = String.Format("XLine{0}", p_SeriesNumber)
        tsYColCell_Line.Value = p_Curves(p_SeriesNumber).CurveName

        'Move to the first row of data 
        tsXColCell_Line = tsTopLeftOfRange.Offset(iBaseRow + 1, iBaseCol + p_SeriesNumber * 4 + 3)
        tsYColCell_Line = tsTopLeftOfRange.Offset(iBaseRow + 1, iBaseCol + p_SeriesNumber * 4 + 4)

        ' Move the data over from X,Y pairs in the curve range -- always needed for the display curve
        tsXColCell_Line.Value = tsXColCell.Offset(0, 0)
        tsYColCell_Line.Value = 0

        'Now create volatile formulas for the chart range
        Dim MaxRowCount_1 As Integer = iNumberOfPoints + 50

        Dim x_XYZLine(MaxRowCount_1, 0) As Object
        Dim y_XYZLineFmla(MaxRowCount_1, 0) As String
        For iThisRow = 0 To p_Curves(p_SeriesNumber).NumberOfPoints - 1

            x_XYZLine(iThisRow, 0) = _
                tsXColCell.Offset(iThisRow, 0).Value
            y_XYZLineFmla(iThisRow, 0) = _
                String.Format("={0}", tsYColCell.Offset(iThisRow, 0).Address)

        Next iThisRow
        x_XYZLine(iNumberOfPoints - 1 + 3, 0) = _
            tsXColCell.Offset(iThisRow - 1, 0).Value

        Dim start_val_Line As String = "=" & 1.0E-200
        y_XYZLineFmla(iNumberOfPoints - 1 + 3, 0) = start_val_Line

        tsXColCell_Line = tsXColCell_Line.Resize(iNumberOfPoints + 50, 1)
        tsYColCell_Line = tsYColCell_Line.Resize(iNumberOfPoints + 50, 1)

        tsXColCell_Line.Value = x_XYZLine

        For MyRow As Integer = 0 To UBound(y_XYZLineFmla, 1)
            Galvator.DT.XLUtil.XLRange.SetFormulaX( _
                MainModule.g_Context, _
                tsYColCell_Line.Cells(MyRow + 1, 1), _
                y_XYZLineFmla(MyRow, 0))
        Next

        x_DataRange = tsYColCell_Line.Resize(iNumberOfPoints + 2, 1)
        x_SortRange = tsXColCell_Line.Resize(iNumberOfPoints + 2, 1)

        Risk_5_Utilities.AddSeries5(1, x_DataRange, x_SortRange, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

        ' With a fill present, the line's legend entry is hidden so the curve shows once, under
        ' the fill's entry; otherwise the line gets the curve name and a visible entry.
        If p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Bars _
         Or p_Curves(p_SeriesNumber).DrawingStyle = DrawingStyle.Solid Then

            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, _
                PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible, _
                String.Format("XYLineFill 2 {0}", p_Curves(p_SeriesNumber).CurveName))

        Else

            CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, Excel.SeriesCollection).Count), Excel.Series).Name = p_Curves(p_SeriesNumber).CurveName

            p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, _
               PXGLegendEntryStatusType.PXGLegendEntryStatusVisible, _
               String.Format("XYLineFill 2 {0}", p_Curves(p_SeriesNumber).CurveName))

        End If
    End Sub

End Module
