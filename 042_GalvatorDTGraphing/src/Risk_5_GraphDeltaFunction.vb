' Draws a delta function on an Excel chart as one point at Y zero, with a tall vertical error bar
' rising from it, colored and named after one curve. DeltaFunction first calls AddDeltaSeries5,
' which appends a one-point series at the curve's first X value and styles it by the graph's chart
' type. DeltaFunction then restyles that same series with a plus marker, adds a plus-only Y error
' bar and records a legend entry. Both methods reach the series as the last one in the chart's
' SeriesCollection, so no other series may be added between the NewSeries call and the final
' styling.
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop

Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core



Module Risk_5_GraphDeltaFunction

    ''' <summary>
    ''' Draw a delta function.  Bars are an excellent, but undocumented, way of
    ''' doing this.
    ''' </summary>
    Public Sub DeltaFunction( _
            ByVal p_ExcelChart As Microsoft.Office.Interop.Excel.Chart, _
            ByVal p_DataRange As Microsoft.Office.Interop.Excel.Range, _
            ByVal p_Graph As PXGGraph, _
            ByVal p_Curves As PXGCurves, _
            ByVal p_SeriesNumber As Integer)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '   First, create a series.  The X values will be those of the Y values
        '   in the data range.
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        AddDeltaSeries5(p_Graph, p_Curves, p_SeriesNumber, p_ExcelChart)
        ' Pumps pending Windows messages after the series is created and before it is renamed and
        ' restyled through COM.
        System.Windows.Forms.Application.DoEvents()

        ' Count indexes the last series, which is the one AddDeltaSeries5 just appended; each
        ' later step repeats this lookup to reach the same series.
        With CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series)
            .Name = p_Curves.Item(p_SeriesNumber).CurveName

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   Draw 1/2 symbols
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            .Border.LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
            .Border.LineStyle = Microsoft.Office.Interop.Excel.Constants.xlNone
            .MarkerStyle = XlMarkerStyle.xlMarkerStylePlus
            .MarkerForegroundColor = (ColorUtil.ColorToCOMRGBInteger(p_Curves.Item(p_SeriesNumber).Color, False))   'BGR is Excel format
            .MarkerBackgroundColorIndex = Microsoft.Office.Interop.Excel.XlColorIndex.xlColorIndexNone
        End With

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '   We want only the plus error bars.  Notice that we are using the xl form of ErrorBar.
        ' .ErrorBar (None)      (&H-4142)       Y included   Fixed value
        '                                                    (10000000) not drawn
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).ErrorBar(Direction:=XlErrorBarDirection.xlY, _
                    Include:=XlErrorBarInclude.xlErrorBarIncludePlusValues, _
                    Type:=XlErrorBarType.xlErrorBarTypeFixedValue, _
                    Amount:=10000000)

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '   Set the properties for the error bars
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        With CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).ErrorBars.Border
            ' The error bar added above starts at the point's Y value of 0 and extends 10,000,000
            ' units upward, so it appears as a vertical line at the curve's X; these settings make
            ' that line solid, thick and the curve's color.
            .LineStyle = XlLineStyle.xlContinuous
            .Color = p_Curves.Item(p_SeriesNumber).Color
            .Weight = XlBorderWeight.xlThick
        End With
        CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).ErrorBars.EndStyle = XlEndStyleCap.xlCap     '   Cap the ends

        ' The label is "DeltaFunction 1 " followed by the curve name, so a curve named Loss gets
        ' "DeltaFunction 1 Loss"; the current entry count is passed as the position argument.
        p_Graph.PXGLegend.LegendEntryIn(p_Graph.PXGLegend.LegendEntryCount, _
                PXGLegendEntryStatusType.PXGLegendEntryStatusVisible, _
                String.Format("DeltaFunction 1 {0}", p_Curves.Item(p_SeriesNumber).CurveName))


    End Sub    '   DeltaFunction  

    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    '   Create a new series and place the value in the cell
    '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Sub AddDeltaSeries5(ByVal p_Graph As PXGGraph, _
                                ByVal p_Curves As PXGCurves, _
                                ByVal p_SeriesNumber As Integer, _
                                ByVal p_ExcelChart As Microsoft.Office.Interop.Excel.Chart)

        p_ExcelChart.Refresh()

        ' NewSeries adds the series at the end of the collection, which is why every later step in
        ' both methods reaches it through SeriesCollection.Count.
        CType(p_ExcelChart.SeriesCollection, SeriesCollection).NewSeries()

        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '   We need to add one series
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).XValues = String.Format("={{{0}}}", Convert.ToString(p_Curves(p_SeriesNumber).X(0), System.Globalization.CultureInfo.InvariantCulture))
        ' This string does not go through String.Format, so it is the array constant {0}: a single
        ' Y value of zero for the error bar to rise from.
        CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).Values = "={0}"
        CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).Type = p_Graph.XLChartType
        ' Only bar and the two scatter chart types get extra styling here; any other chart type
        ' keeps Excel's defaults for the new series.
        Select Case p_Graph.XLChartType
            ' Bars are filled with the curve's color and outlined in thin black.
            Case Microsoft.Office.Interop.Excel.Constants.xlBar
                With CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series)
                    .Interior.Color = (p_Curves(p_SeriesNumber).Color)
                    With .Border
                        .Color = Color.Black
                        .LineStyle = XlLineStyle.xlContinuous
                        .Weight = XlBorderWeight.xlThin
                    End With
                End With

            Case XlChartType.xlXYScatter, XlChartType.xlXYScatterLinesNoMarkers
                '''''''''''''''''''''''''''''''''''''''''''''''''''''
                '   Set the style of the line
                '''''''''''''''''''''''''''''''''''''''''''''''''''''
                CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series).AxisGroup = XlAxisGroup.xlPrimary

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                '   Set line smooth for scatter graphs 
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                With CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection, SeriesCollection).Count), Series)
                    ' A ScatterGraph leaves the series as Excel draws it. Any other graph type
                    ' shown as scatter gets an unsmoothed thick line in the curve's color with no
                    ' marker. DeltaFunction later removes that border and sets a plus marker on
                    ' the same series.
                    If p_Graph.GraphType = GraphType.ScatterGraph Then
                    Else
                        .Smooth = False
                        .Border.Weight = XlBorderWeight.xlThick
                        .Border.Color = p_Curves.Item(p_SeriesNumber).Color

                        .Border.Weight = XlBorderWeight.xlThick
                        .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone

                    End If
                End With    '   Set line smooth for scatter graphs 
        End Select


    End Sub    '   AddDeltaSeries5

End Module    '   Risk_5_GraphDeltaFunction
