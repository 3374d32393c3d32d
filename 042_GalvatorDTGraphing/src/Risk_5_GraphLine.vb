' Writes one curve's points into worksheet cells below a chart's data range and adds them to the
' Excel chart as a line series. Each series gets a four-column block 32 rows under the top-left
' cell of the data range. The X and Y columns are filled and formatted as a table. They are then
' charted and styled from the curve's line settings, and the series is recorded as a visible
' legend entry on the graph.
Imports System.Reflection
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.Native

Friend Module Risk_5_GraphLine
  Public Sub LineGraph(ByVal p_ExcelChart As Excel.Chart, ByVal p_DataRange As Excel.Range, ByVal p_Graph As PXGGraph, ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer)

    ' Curves with more than 30000 points are rejected before any cell is written.
    If p_Curves(p_SeriesNumber).NumberOfPoints > 30000 Then
      Throw New PalException(String.Format("Maximum number of Excel data points exceeded.{0}PalExcelGraph5{1}Scatter", ControlChars.Tab, ControlChars.Tab))
    End If

    Dim xvalRange As Excel.Range
    Dim yvalRange As Excel.Range
    Dim xvalHeader As Excel.Range
    Dim yvalHeader As Excel.Range
    Dim xvalSecondrayHeader As Excel.Range
    Dim yvalSecondrayHeader As Excel.Range
    Dim Points As Integer

    ' Offsets are measured from the single top-left cell r. For example, series 2 starts 32 rows
    ' down and 8 columns across, and spans columns 8 to 11 of the block layout.
    Dim RowOffset As Integer = 32
    Dim ColumnOffset As Integer = 0
    Dim r As Excel.Range = p_DataRange.Resize(1, 1)

    xvalHeader = r.Offset(RowOffset, ColumnOffset + 0 + p_SeriesNumber * 4)
    yvalHeader = r.Offset(RowOffset, ColumnOffset + 1 + p_SeriesNumber * 4)
    xvalSecondrayHeader = r.Offset(RowOffset, ColumnOffset + 2 + p_SeriesNumber * 4)
    yvalSecondrayHeader = r.Offset(RowOffset, ColumnOffset + 3 + p_SeriesNumber * 4)

    xvalHeader.Value(Missing.Value) = "X"
    yvalHeader.Value(Missing.Value) = "Y"

    ' Moves every cursor down past the header row. Point n then lands n-1 rows below, so point 1
    ' sits directly under its header.
    xvalHeader = xvalHeader.Offset(1, Missing.Value)
    yvalHeader = yvalHeader.Offset(1, Missing.Value)
    xvalSecondrayHeader = xvalSecondrayHeader.Offset(1, Missing.Value)
    yvalSecondrayHeader = yvalSecondrayHeader.Offset(1, Missing.Value)

    ' Generate Data into Cells
    For Points = 1 To p_Curves(p_SeriesNumber).NumberOfPoints
      xvalHeader.Offset(Points - 1, Missing.Value).Value(Missing.Value) = p_Curves(p_SeriesNumber).X(Points - 1)

      yvalHeader.Offset(Points - 1, Missing.Value).Value(Missing.Value) = p_Curves(p_SeriesNumber).Y(Points - 1)

    Next Points

    ' The value ranges cover only the data rows. The formatted table starts one row higher to
    ' include the headers, which is why it is NumberOfPoints + 1 rows by 2 columns.
    xvalRange = xvalHeader.Resize(p_Curves(p_SeriesNumber).NumberOfPoints, 1)
    yvalRange = yvalHeader.Resize(p_Curves(p_SeriesNumber).NumberOfPoints, 1)

    'This function just makes the data table pretty and uses the column color values
    Risk_5_Utilities.SimpleTableFormat(xvalHeader.Offset(-1, Missing.Value), p_Curves(p_SeriesNumber).NumberOfPoints + 1, 2, 1)

    ' Add Data Series to Chart
    Call Risk_5_Utilities.AddSeries5(0, yvalRange, xvalRange, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")

    ' The last series in the collection is taken to be the one AddSeries5 just added, so no series
    ' may be added between that call and this line.
    Dim SourceSeries5 As Excel.Series = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection().Count())
    SourceSeries5.Name = p_Curves(p_SeriesNumber).CurveName
    SourceSeries5.Border.LineStyle = Risk_5_Utilities.PGrToXLLineStyle(p_Curves(p_SeriesNumber).LineStyle)
    SourceSeries5.Border.Weight = Risk_5_Utilities.PGrToXLBorderWeight(p_Curves(p_SeriesNumber).LineWidth)
    SourceSeries5.MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleNone


    Risk_5_Utilities.SetSeriesToBorderColorOrTheme(SourceSeries5, GraphType.LineGraph, p_SeriesNumber, p_Curves(p_SeriesNumber).Color)

    ' Add legend Entries 
    p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), PXGLegendEntryStatusType.PXGLegendEntryStatusVisible,
                                     String.Format("LineGraph 1 {0}", p_Curves(p_SeriesNumber).CurveName))

  End Sub

End Module
