' Writes one curve's scatter data into worksheet cells below the chart's data range and adds it to
' the Excel chart as up to two series. Which series are built depends on bit flags in the curve's
' ScatterDisplayType. The Data flag fills the block's first two columns with X and Y and charts
' them as marker-only points. The Ellipse flag fills the next two columns with the secondary X2
' and Y2 points and charts them as a thick line without markers. Each charted series appends one
' legend entry to the graph.
Imports System.Reflection
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.Native

Friend Module Risk_5_GraphScatter

  Public Sub Scatter(ByVal p_ExcelChart As Excel.Chart, ByVal p_DataRange As Excel.Range, ByVal p_Graph As PXGGraph,
                     ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, Optional ByVal p_IsLogXScale As Boolean = False, Optional ByVal p_IsLogYScale As Boolean = False)

    Dim Points As Integer = p_Curves(p_SeriesNumber).NumberOfPoints
    Dim i As Integer
    Dim yvalRange As Excel.Range = Nothing
    Dim xvalRange As Excel.Range = Nothing
    Dim yval2Range As Excel.Range = Nothing
    Dim xval2Range As Excel.Range = Nothing
    Dim yvalHeader As Excel.Range = Nothing
    Dim xvalHeader As Excel.Range = Nothing
    Dim yval2Header As Excel.Range = Nothing
    Dim xval2Header As Excel.Range = Nothing

    ' Set separately for each legend entry below, just before that entry is recorded.
    Dim LegendEntryStatus As PXGLegendEntryStatusType

    Dim ColumnOffset As Integer = 0
    ' Uses the same layout as the line graph: a four-column block per series, 32 rows below the
    ' data range's top-left cell. For series 1 that block is columns 4 to 7.
    Dim RowOffset As Integer = 32
    ' The 30000 limit is checked against the primary point count only; NumberOfSecondaryPoints is
    ' not tested here.
    If Points > 30000 Then
      Throw New PalException(String.Format("Maximum number of Excel data points exceeded.{0}PalExcelGraph5{1}Scatter", ControlChars.Tab, ControlChars.Tab))
    End If

    Dim Curves As Integer = p_Curves.Count()

    Dim r As Excel.Range = p_DataRange.Resize(1, 1)

    xvalHeader = r.Offset(RowOffset, ColumnOffset + 0 + p_SeriesNumber * 4)
    yvalHeader = r.Offset(RowOffset, ColumnOffset + 1 + p_SeriesNumber * 4)
    xval2Header = r.Offset(RowOffset, ColumnOffset + 2 + p_SeriesNumber * 4)
    yval2Header = r.Offset(RowOffset, ColumnOffset + 3 + p_SeriesNumber * 4)

    xvalHeader.Value(Missing.Value) = "X"

    yvalHeader.Value(Missing.Value) = "Y"

    ' Ellipse headers go in the third and fourth columns only when that flag is set. The X and Y
    ' headers are written whether or not the Data flag is set.
    If (p_Curves(p_SeriesNumber).ScatterDisplayType And PXGScatterDisplayType.PXGScatterDisplayEllipse) <> 0 Then
      xval2Header.Value(Missing.Value) = "E X"

      yval2Header.Value(Missing.Value) = "E Y"
    End If
    ' Generate Data into Cells

    xvalHeader = xvalHeader.Offset(1, Missing.Value)
    yvalHeader = yvalHeader.Offset(1, Missing.Value)
    xval2Header = xval2Header.Offset(1, Missing.Value)
    yval2Header = yval2Header.Offset(1, Missing.Value)

    If (p_Curves(p_SeriesNumber).ScatterDisplayType And PXGScatterDisplayType.PXGScatterDisplayData) <> 0 Then

      For i = 1 To p_Curves(p_SeriesNumber).NumberOfPoints
        ' A logarithmic axis cannot plot zero or negative values, so such cells are written as an
        ' empty string instead. For example, an X of -2 leaves its cell blank while 5 is written
        ' as 5.
        If Not p_IsLogXScale Then
          xvalHeader.Offset(i - 1, Missing.Value).Value(Missing.Value) = p_Curves(p_SeriesNumber).X(i - 1)
        Else
          Dim d As Double = p_Curves(p_SeriesNumber).X(i - 1)
          xvalHeader.Offset(i - 1, Missing.Value).Value(Missing.Value) = If(d > 0.0, p_Curves(p_SeriesNumber).X(i - 1), "")
        End If

        If Not p_IsLogYScale Then
          yvalHeader.Offset(i - 1, Missing.Value).Value(Missing.Value) = p_Curves(p_SeriesNumber).Y(i - 1)
        Else
          Dim d As Double = p_Curves(p_SeriesNumber).Y(i - 1)
          yvalHeader.Offset(i - 1, Missing.Value).Value(Missing.Value) = If(d > 0.0, p_Curves(p_SeriesNumber).Y(i - 1), "")
        End If

      Next i

      ' These ranges stay Nothing when the Data flag is clear. The chart step below is guarded by
      ' the same flag, so they are never used while unset.
      xvalRange = xvalHeader.Resize(p_Curves(p_SeriesNumber).NumberOfPoints, 1)
      yvalRange = yvalHeader.Resize(p_Curves(p_SeriesNumber).NumberOfPoints, 1)

      'This function just makes the data table pretty and uses the column color values
      Risk_5_Utilities.SimpleTableFormat(xvalHeader.Offset(-1, Missing.Value), p_Curves(p_SeriesNumber).NumberOfPoints + 1, 2, 1)
    End If

    ' Same code for the secondary points in case we have an ellipse
    If (p_Curves(p_SeriesNumber).ScatterDisplayType And PXGScatterDisplayType.PXGScatterDisplayEllipse) <> 0 Then
      ' Secondary points are written without the log-scale blanking applied to the primary points.
      For i = 1 To p_Curves(p_SeriesNumber).NumberOfSecondaryPoints
        xval2Header.Offset(i - 1, Missing.Value).Value(Missing.Value) = p_Curves(p_SeriesNumber).X2(i - 1)
        yval2Header.Offset(i - 1, Missing.Value).Value(Missing.Value) = p_Curves(p_SeriesNumber).Y2(i - 1)
      Next i

      xval2Range = xval2Header.Resize(p_Curves(p_SeriesNumber).NumberOfSecondaryPoints, 1)
      yval2Range = yval2Header.Resize(p_Curves(p_SeriesNumber).NumberOfSecondaryPoints, 1)

      'This function just makes the data table pretty and uses the column color values
      Risk_5_Utilities.SimpleTableFormat(xval2Header.Offset(-1, Missing.Value), p_Curves(p_SeriesNumber).NumberOfSecondaryPoints + 1, 2, 1)
    End If

    ' Add Data Series to Chart

    If (p_Curves(p_SeriesNumber).ScatterDisplayType And PXGScatterDisplayType.PXGScatterDisplayData) <> 0 Then
      ' The data series is added before the ellipse series. This order lets each block address its
      ' own series as the last item of SeriesCollection.
      Risk_5_Utilities.AddSeries5(0, yvalRange, xvalRange, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
      p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection().Count()).Name = p_Curves(p_SeriesNumber).CurveName
      ' The line is removed so the points appear only as markers, in the curve's color and point
      ' style.
      p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection().Count()).Border.LineStyle = Excel.Constants.xlNone
      Risk_5_Utilities.SetScatterToMarkerColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection().Count()), GraphType.ScatterGraph, p_SeriesNumber, p_Curves(p_SeriesNumber).Color,
                                                    Risk_5_Utilities.PGrToXLPointStyle(p_Curves(p_SeriesNumber).PointStyle))

      ' Add legend Entries 
      LegendEntryStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
      p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), LegendEntryStatus,
                                      String.Format("Scatter 1 {0}", p_Curves(p_SeriesNumber).CurveName))

    End If

    ' Same code for the secondary points in case we have an ellipse
    If (p_Curves(p_SeriesNumber).ScatterDisplayType And PXGScatterDisplayType.PXGScatterDisplayEllipse) <> 0 Then

      ' The ellipse series reuses the curve's name and color but is drawn as a thick line with no
      ' markers.
      Risk_5_Utilities.AddSeries5(0, yval2Range, xval2Range, p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart, "")
      p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection().Count()).Name = p_Curves(p_SeriesNumber).CurveName
      p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection().Count()).Border.Weight = Excel.XlBorderWeight.xlThick
      p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection().Count()).Border.LineStyle = Excel.Constants.xlGray50
      p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection().Count()).MarkerStyle = Excel.XlMarkerStyle.xlMarkerStyleNone
      Risk_5_Utilities.SetSeriesToBorderColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection().Count()), GraphType.ScatterGraph, p_SeriesNumber, p_Curves(p_SeriesNumber).Color)

      ' Add legend Entries 
      If (p_Curves(p_SeriesNumber).ScatterDisplayType And PXGScatterDisplayType.PXGScatterDisplayData) <> 0 Then
        LegendEntryStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusInvisible
      Else
        LegendEntryStatus = PXGLegendEntryStatusType.PXGLegendEntryStatusVisible
      End If

      p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount(), LegendEntryStatus,
                                      String.Format("Scatter 2 {0}", p_Curves(p_SeriesNumber).CurveName))
    End If

  End Sub

End Module
