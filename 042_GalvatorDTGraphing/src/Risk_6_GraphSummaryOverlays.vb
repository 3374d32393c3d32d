' Copies one curve's points into a pair of worksheet columns next to the data range, then plots
' them on the chart as a line-only XY scatter series. The series is named after the curve and
' given its line style and colour, then recoloured by SetSeriesToBorderColorOrTheme. Finally a
' visible legend entry is added to the graph's own legend.
Option Strict Off
Option Explicit On
Imports System.Reflection

Module Risk_6_GraphSummaryOverlays

Sub SummaryXYLine(p_ExcelChart As Microsoft.Office.Interop.Excel.Chart, _
                  p_DataRange As Microsoft.Office.Interop.Excel.Range, _
                  p_Graph As PXGGraph, p_Curves As PXGCurves, _
                  p_SeriesNumber As Integer, p_GraphMin As Double, _
                  Optional p_IsLogYScale As Boolean = False)
    ' The size check runs before any cell is written, so an oversized curve leaves the sheet and
    ' chart unchanged.
    If p_Curves(p_SeriesNumber).NumberOfPoints > 30000 Then
        Throw New Galvator.DT.Core.PalException("Maximum number of Excel data points exceeded." + _
                                           vbTab + "PalExcelGraph5" + _
                                           vbTab + "Scatter")
    End If

    Dim Xrange As Microsoft.Office.Interop.Excel.Range
    Dim Yrange As Microsoft.Office.Interop.Excel.Range
    Dim Xcell As Microsoft.Office.Interop.Excel.Range
    Dim Ycell As Microsoft.Office.Interop.Excel.Range
    Dim AddXcell As Microsoft.Office.Interop.Excel.Range
    Dim AddYcell As Microsoft.Office.Interop.Excel.Range
    Dim LCV As Integer

    Dim DataCell As Microsoft.Office.Interop.Excel.Range

    DataCell = p_DataRange.Resize(1, 1)

    Dim p_ColumnNumber As Integer

    ' Each series gets two adjacent columns from the range's top-left cell, so series 0 uses
    ' columns 0 and 1 and series 2 uses columns 4 and 5.
    p_ColumnNumber = p_SeriesNumber * 2

    Xcell = DataCell.Offset(0, p_ColumnNumber)
    Ycell = DataCell.Offset(0, p_ColumnNumber + 1)

    AddXcell = DataCell.Offset(0, 2 + p_ColumnNumber)
    AddYcell = DataCell.Offset(0, 3 + p_ColumnNumber)


    ' The header sits in the first row and data starts one row lower, which is why the cells are
    ' shifted down next.
    Xcell.Value = "X"
    Ycell.Value = "Y"

    Xcell = Xcell.Offset(1)
    Ycell = Ycell.Offset(1)
    AddXcell = AddXcell.Offset(1)
    AddYcell = AddYcell.Offset(1)

    For LCV = 0 To p_Curves(p_SeriesNumber).NumberOfPoints - 1
        On Error GoTo 0
        ' X is shifted by 1 - p_GraphMin so that p_GraphMin lands at 1; with p_GraphMin 5, X 5
        ' becomes 1 and X 7 becomes 3.
        Xcell.Offset(LCV).Value = _
            p_Curves(p_SeriesNumber).X(LCV) + (1 - p_GraphMin)

        'if -log scale replace negative numbers with small +ve value
        If p_IsLogYScale = False Then
            Ycell.Offset(LCV).Value = _
                p_Curves(p_SeriesNumber).Y(LCV)
        Else
            ' The test is > 0, so zero is replaced as well; Y values of 0 or -3 both become
            ' 1.0E-200.
            Ycell.Offset(LCV).Value = _
                If(p_Curves(p_SeriesNumber).Y(LCV) > 0 _
                , p_Curves(p_SeriesNumber).Y(LCV) _
                , 1.0E-200)
        End If

    Next LCV

    Xrange = Xcell.Resize(p_Curves(p_SeriesNumber).NumberOfPoints, 1)

    Yrange = Ycell.Resize(p_Curves(p_SeriesNumber).NumberOfPoints, 1)

    ' Formats the header row plus all data rows across both columns.
    SimpleTableFormat(Xcell.Offset(-1), p_Curves(p_SeriesNumber).NumberOfPoints + 1, 2, 1)

    p_ExcelChart.Refresh()

    ' The new series is built from the Y column only; its X values are assigned just below.
    CType(p_ExcelChart.SeriesCollection, Microsoft.Office.Interop.Excel.SeriesCollection).Add(Yrange, _
                CType(Microsoft.Office.Interop.Excel.XlConstants.xlAutomatic, Microsoft.Office.Interop.Excel.XlRowCol), _
                , _
                , _
                )
    ' Indexing by Count selects the series that was just added, since it is the last one.
    With CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, Microsoft.Office.Interop.Excel.SeriesCollection).Count), Microsoft.Office.Interop.Excel.Series)
        .XValues = Xrange

        .Type = Microsoft.Office.Interop.Excel.XlChartType.xlXYScatter
        .AxisGroup = Microsoft.Office.Interop.Excel.XlAxisGroup.xlPrimary
        .Smooth = False
        .Border.Weight = Microsoft.Office.Interop.Excel.XlBorderWeight.xlThin
        .Border.LineStyle = _
            PGrToXLLineStyle(p_Curves(p_SeriesNumber).LineStyle)
        .Border.Color = p_Curves(p_SeriesNumber).Color
        .MarkerStyle = Microsoft.Office.Interop.Excel.XlMarkerStyle.xlMarkerStyleNone


        .Name = p_Curves(p_SeriesNumber).CurveName

    End With

    SetSeriesToBorderColorOrTheme _
        (CType(p_ExcelChart.SeriesCollection( _
            CType(p_ExcelChart.SeriesCollection, Microsoft.Office.Interop.Excel.SeriesCollection).Count), Microsoft.Office.Interop.Excel.Series), _
        GraphType.SummaryTrendGraph, _
        p_SeriesNumber, _
        p_Curves(p_SeriesNumber).Color)

    ' The entry is placed at the current entry count and labelled with a fixed prefix plus the
    ' curve name.
    p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, _
            PXGLegendEntryStatusType.PXGLegendEntryStatusVisible, _
            "LineGraph 1 " + p_Curves(p_SeriesNumber).CurveName)
End Sub

End Module
