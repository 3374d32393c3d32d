' Builds tornado charts in an Excel chart through COM interop. Each bar spans a low and a high
' value and is drawn as stacked bar series, where transparent segments push the coloured segments
' into place. Tornado draws one curve and hands the series work either to AddTornadoData (four
' series) or to AddTornadoData2 (six series plus two per-point helpers for baseline shading).
' TornadoMulti interleaves every curve through AddTornadoDataMulti. Both entry points also write
' the values and label texts into a sheet table 32 rows below the data range, then use that
' table's first column as category names through AddTornadoYAxis. Series must exist before the
' chart type becomes stacked bar, and per-bar results collect in a PXGTornadoInfo that is handed
' back ByRef.
Option Explicit On
Option Strict On

Imports DTXMgr = Galvator.DT.XLUtil.XLChartInExcelHelper
Imports Excel = Microsoft.Office.Interop.Excel
Imports ExcelChart = Microsoft.Office.Interop.Excel.Chart
Imports ExcelRange = Microsoft.Office.Interop.Excel.Range
Imports MsoTriState = Microsoft.Office.Core.MsoTriState
Imports MsoPatternType = Microsoft.Office.Core.MsoPatternType

Module Risk_5_GraphTornado

    ''' <summary>
    ''' Draws a single-curve tornado for curve p_SeriesNumber. It fills a new PXGTornadoInfo with
    ''' that curve's low, high and shading values plus the X axis range, and lets one of the two
    ''' series builders add the bars. It then writes the sheet table, rebuilds the category axis and
    ''' adjusts labels or legend for the layout chosen. p_TornadoInfo is replaced only by the last
    ''' statement, so if an exception escapes earlier, the caller keeps the object it passed in.
    ''' </summary>
    Public Sub Tornado(ByVal p_ExcelChart As ExcelChart, ByVal p_DataRange As ExcelRange, ByVal p_Graph As PXGGraph, _
                       ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, ByRef p_TornadoInfo As PXGTornadoInfo)

        ' Tornado data sheet placement constants
        Const XGT_BAR_LABEL_COLUMN As Integer = 0
        ' Column offsets from the table's top-left cell. Column 0 holds the bar tick texts, 1 and
        ' 2 the low and high values, and 3 and 4 the label texts for those values, which is why
        ' the table is formatted five columns wide.
        Const XGT_DATA_COLUMN_1 As Integer = 1
        Const XGT_DATA_COLUMN_2 As Integer = 2
        Const XGT_LABEL_COLUMN_1 As Integer = 3
        Const XGT_LABEL_COLUMN_2 As Integer = 4

        Dim i As Integer
        Dim rngTopCell As ExcelRange 'top left cell of chart table
        Dim rngTick As ExcelRange
        Dim rngLine1 As ExcelRange
        Dim rngLine2 As ExcelRange
        Dim rngLabel1 As ExcelRange
        Dim rngLabel2 As ExcelRange

        ' The table starts 32 rows below and 0 columns right of the data range's first cell. With
        ' the range at A1, the headers land in row 33 and bar 1 in row 34, where the tick column
        ' pointer already starts.
        Dim nHorizSpacing As Integer = 0
        Dim nVertSpacing As Integer = 32

        Dim NumberOfPoints As Integer
        Dim LeftMostBarNumber As Integer

        Dim UpperSeries As Excel.Series = Nothing
        Dim LowerSeries As Excel.Series = Nothing
        Dim SecondSeries As Excel.Series = Nothing

        Dim rngPlotTick As ExcelRange

        Dim TornadoBarRangeTypes() As TornadoBarRangeType = Nothing

        Dim theTornadoInfo As New PXGTornadoInfo

        Dim numberOfBars As Integer

        Dim XGraphMin As Double
        Dim XGraphMax As Double

        Dim clrBarColor As Color

        NumberOfPoints = p_Curves.Count

        ' Resize(1, 1) reduces the caller's range to its top-left cell, so every Offset below is
        ' measured from that single cell whatever size the range had.
        rngTopCell = p_DataRange.Resize(1, 1)

        'Data gets put to sheet by initial call to this method
        rngTick = rngTopCell.Offset(nVertSpacing + 1, nHorizSpacing + XGT_BAR_LABEL_COLUMN)

        rngLine1 = rngTopCell.Offset(nVertSpacing, nHorizSpacing + XGT_DATA_COLUMN_1)
        rngLine2 = rngTopCell.Offset(nVertSpacing, nHorizSpacing + XGT_DATA_COLUMN_2)
        rngLabel1 = rngTopCell.Offset(nVertSpacing, nHorizSpacing + XGT_LABEL_COLUMN_1)
        rngLabel2 = rngTopCell.Offset(nVertSpacing, nHorizSpacing + XGT_LABEL_COLUMN_2)

        'Also do the label columns for Y axis and Y2 axis
        With rngLine1
            .Value = "Y"
        End With

        With rngLine2
            .Value = "Y2"
        End With

        With rngLabel1
            .Value = "L"
        End With

        With rngLabel2
            .Value = "L2"
        End With

        ' Step the four column pointers from the header row down to the first data row, so that
        ' Offset(i) in the fill loop addresses bar i counting from 0. This matches rngTick, which
        ' was created one row lower to begin with.
        rngLine1 = rngLine1.Offset(1)
        rngLine2 = rngLine2.Offset(1)
        rngLabel1 = rngLabel1.Offset(1)
        rngLabel2 = rngLabel2.Offset(1)


        ' The bar count is the selected curve's point count. The Short conversion throws an
        ' OverflowException for counts above 32767; otherwise the value widens back to Integer
        ' unchanged.
        numberOfBars = CType(p_Curves.Item(p_SeriesNumber).NumberOfPoints, Short)

        ' The info object is initialized before the empty check. A curve with no points therefore
        ' still returns an initialized info with zero bars, while no series, table rows or labels
        ' are produced.
        theTornadoInfo.Initialize(numberOfBars)

        If numberOfBars < 1 Then
        Else
            Dim theMinValueArray(numberOfBars) As Double
            Dim theMaxValueArray(numberOfBars) As Double
            Dim theTornadoBarShadingDirection(numberOfBars) As Double

            ' Copy the per-bar low (left), high (right) and shading direction of the curve into
            ' local arrays. The low and high arrays are reused further down to classify each bar
            ' for label positioning in the four-series layout.
            For i = 0 To numberOfBars - 1
                theMinValueArray(i) = p_Curves.Item(p_SeriesNumber).TornadoDataLeft(i)
                theMaxValueArray(i) = p_Curves.Item(p_SeriesNumber).TornadoDataRight(i)
                theTornadoBarShadingDirection(i) = p_Curves.Item(p_SeriesNumber).TornadoShading(i)
            Next i

            ' The curve's flag picks the layout: True builds six series with shading around a
            ' baseline, False the four-series stack. The choice is also written to p_Graph so the
            ' graph records which layout it holds.
            Dim bShadingInBars As Boolean = p_Curves.Item(p_SeriesNumber).TornadoShadingInBars
            theTornadoInfo.PutMinValues(theMinValueArray)
            theTornadoInfo.PutMaxValues(theMaxValueArray)
            theTornadoInfo.PutTornadoBarShadingDirection(theTornadoBarShadingDirection)
            theTornadoInfo.TornadoShadingInBars = bShadingInBars

            XGraphMin = p_Graph.XAxis.Min
            XGraphMax = p_Graph.XAxis.Max
            ' The X axis span, in data units, is later divided into the plot width to turn data
            ' values into label offsets in points.
            Dim GraphWidth As Double = p_Graph.XAxis.Max - p_Graph.XAxis.Min

            theTornadoInfo.GraphMin = XGraphMin
            theTornadoInfo.GraphMax = XGraphMax

            If bShadingInBars Then 'new shading
                p_Graph.TornadoShadingInBars = True
                AddTornadoData2(p_ExcelChart, p_Curves, p_SeriesNumber, p_Graph, theTornadoInfo)
            Else 'old shading
                p_Graph.TornadoShadingInBars = False
                AddTornadoData(p_ExcelChart, p_Curves, p_SeriesNumber, p_Graph, theTornadoInfo)
            End If

            ' Set to the bar count, so the label loop below visits bars 1 through numberOfBars,
            ' matching Excel's 1-based point indexes.
            LeftMostBarNumber = numberOfBars

            ' The type switches to stacked bars only after the builders have added their series.
            ' Excel stacks negative values leftward from zero and positive ones rightward, and the
            ' segment lengths computed by the builders depend on that behaviour.
            p_ExcelChart.ChartType = Excel.XlChartType.xlBarStacked

            ' Write each bar's values and label texts under the headers, with row i holding bar i.
            ' The tick text is read from the X axis tick label list at the bar's tick position
            ' minus the Y axis minimum. If that difference has a fraction, CInt rounds it to the
            ' nearest integer, with ties going to even.
            For i = 0 To p_Curves.Item(p_SeriesNumber).NumberOfPoints - 1
                rngLine1.Offset(i).Value = p_Curves.Item(p_SeriesNumber).TornadoDataLeft(i)
                rngLine2.Offset(i).Value = p_Curves.Item(p_SeriesNumber).TornadoDataRight(i)
                rngLabel1.Offset(i).Value = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(i)
                rngLabel2.Offset(i).Value = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(i)
                rngTick.Offset(i).Value = p_Graph.XAxis.TickLabel(CInt(p_Curves.Item(p_SeriesNumber).TornadoTickPosition(i) - p_Graph.YAxis.Min))
            Next

            ' Format the table from the header row downward: one header row plus one row per bar,
            ' five columns wide.
            SimpleTableFormat(rngTick.Offset(-1), p_Curves.Item(p_SeriesNumber).NumberOfPoints + 1, 5, 1)
            ' The category-name range starts at the first data row of the tick column and spans
            ' the bar count plus one cells. With 4 bars, it covers the 4 tick texts and the empty
            ' cell beneath them.
            rngPlotTick = rngTick.Offset(0, 0).Resize(p_Curves.Item(p_SeriesNumber).NumberOfPoints + 1, 1)

            ' Replaces the category axis so the tick texts just written become the bar labels.
            AddTornadoYAxis(rngPlotTick, p_ExcelChart)
            ' Refresh before reading the plot width, so the width reflects the new axis and
            ' series.
            p_ExcelChart.Refresh()

            ' Points per data unit for label placement. A 400-point-wide plot with an X axis from
            ' −50 to 50 gives 400 / 100 = 4 points per unit.
            Dim nPlotWidth As Double = DTXMgr.PlotArea_GetWidth(p_ExcelChart)
            Dim nPointsPerChartWidthUnit As Double = nPlotWidth / GraphWidth
            Dim nLeft1 As Double, nLeft2 As Double

            ' Four-series layout: collection indexes 2, 3 and 4 are the spacer, third and fourth
            ' series that AddTornadoData created after its base series. This holds when the chart
            ' had no series before. Errors are ignored for the whole block, so a missing point or
            ' label skips that statement and the loop goes on.
            If Not bShadingInBars Then
                On Error Resume Next
                UpperSeries = CType(p_ExcelChart.SeriesCollection(2), Excel.Series)
                SecondSeries = CType(p_ExcelChart.SeriesCollection(3), Excel.Series)
                LowerSeries = CType(p_ExcelChart.SeriesCollection(4), Excel.Series)

                ' This is the same three-way test that AddTornadoData applies. Both ends below
                ' zero is Negative. Min at or below zero with max at or above zero is CrossesZero,
                ' for example −5 to 0. Everything else is Positive. The result decides which
                ' series holds each label.
                ReDim TornadoBarRangeTypes(numberOfBars - 1)
                For i = 0 To numberOfBars - 1
                    If theMinValueArray(i) < 0 And theMaxValueArray(i) < 0 Then
                        TornadoBarRangeTypes(i) = TornadoBarRangeType.TornadoBarRangeNegative
                    ElseIf theMinValueArray(i) <= 0 And theMaxValueArray(i) >= 0 Then
                        TornadoBarRangeTypes(i) = TornadoBarRangeType.TornadoBarRangeCrossesZero
                    Else
                        TornadoBarRangeTypes(i) = TornadoBarRangeType.TornadoBarRangePositive
                    End If
                Next i

                ' Each end value is shifted by the X axis minimum and scaled by points per unit.
                ' With the axis from −50 to 50 and 4 points per unit, a low of −20 gives (−20 +
                ' 50) × 4 = 120. The label carrying the low text gets nLeft1 and the label
                ' carrying the high text gets nLeft2, matching the series that AddTornadoData
                ' wrote those texts into.
                For i = 1 To LeftMostBarNumber
                    nLeft1 = p_Curves.Item(p_SeriesNumber).TornadoDataLeft(i - 1) - XGraphMin
                    nLeft2 = p_Curves.Item(p_SeriesNumber).TornadoDataRight(i - 1) - XGraphMin
                    nLeft1 = nPointsPerChartWidthUnit * nLeft1
                    nLeft2 = nPointsPerChartWidthUnit * nLeft2

                    Select Case TornadoBarRangeTypes(i - 1)
                        Case TornadoBarRangeType.TornadoBarRangeNegative
                            ' Labels are moved through the application's Selection. The point's
                            ' label is selected, the selected object is cast back to a DataLabel
                            ' and its Left is set. This depends on selecting chart elements in the
                            ' running Excel instance.
                            CType(SecondSeries.Points(i), Excel.Point).DataLabel.Select()
                            CType(g_ExcelApplication.Selection, Excel.DataLabel).Left = nLeft1
                            CType(UpperSeries.Points(i), Excel.Point).DataLabel.Select()
                            CType(g_ExcelApplication.Selection, Excel.DataLabel).Left = nLeft2

                        Case TornadoBarRangeType.TornadoBarRangeCrossesZero
                            CType(SecondSeries.Points(i), Excel.Point).DataLabel.Select()
                            CType(g_ExcelApplication.Selection, Excel.DataLabel).Left = nLeft1
                            CType(LowerSeries.Points(i), Excel.Point).DataLabel.Select()
                            CType(g_ExcelApplication.Selection, Excel.DataLabel).Left = nLeft2

                        Case TornadoBarRangeType.TornadoBarRangePositive
                            CType(UpperSeries.Points(i), Excel.Point).DataLabel.Select()
                            CType(g_ExcelApplication.Selection, Excel.DataLabel).Left = nLeft1
                            CType(LowerSeries.Points(i), Excel.Point).DataLabel.Select()
                            CType(g_ExcelApplication.Selection, Excel.DataLabel).Left = nLeft2
                    End Select
                Next
                On Error GoTo 0

            Else
                ' Six-series layout: two empty series (value {0}, no border) are appended only to
                ' give the legend two entries. Their names come from the resource strings, and
                ' both use the curve colour, the first with a 70 percent pattern and the second
                ' solid. Errors are ignored until the legend entries are removed.
                On Error Resume Next

                clrBarColor = p_Curves.Item(p_SeriesNumber).Color

                Dim c1 As Excel.Series = Nothing
                c1 = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
                With c1
                    .Values = "={0}"
                    .Name = GetResourceString("Tornado_InputHigh", p_Graph.GraphObject, Nothing, Nothing)
                    .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
                End With

                ' The series just added is the last one in the collection, so indexing by Count
                ' reaches it without keeping a second reference.
                CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).Count), Excel.Series).Format.Fill.Patterned(Microsoft.Office.Core.MsoPatternType.msoPattern70Percent)
                CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).Count), Excel.Series).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(clrBarColor, False)

                c1 = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
                With c1
                    .Values = "={0}"
                    .Name = GetResourceString("Tornado_InputLow", p_Graph.GraphObject, Nothing, Nothing)
                    .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
                End With

                CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).Count), Excel.Series).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(clrBarColor, False)

                ' The chart is activated, the legend is turned on and the message queue is pumped
                ' several times. The legend then exists with one entry per series before entries
                ' are removed by index.
                p_ExcelChart.Activate()
                p_ExcelChart.HasLegend = True

                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()
                Application.DoEvents()

                ' Entries 6 down to 1 belong to the bar series T1 to T6. Deleting from the highest
                ' index keeps the lower indexes pointing at the same entries; deleting entry 1
                ' first would renumber the rest and remove the wrong ones. Only the two entries
                ' appended above remain.
                DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 6)
                DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 5)
                DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 4)
                DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 3)
                DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 2)
                DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 1)

                On Error GoTo 0
            End If
        End If

        ' The six shading series already hid their leader lines inside AddTornadoData2. These
        ' three variables are assigned only in the four-series branch, and Resume Next lets the
        ' statements pass when a variable is Nothing.
        On Error Resume Next

        'Make leader lines invisible.
        UpperSeries.LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
        SecondSeries.LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
        LowerSeries.LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse

        On Error GoTo 0

        ' Hand the filled info object, with ranges, bar types and label colours, back to the
        ' caller.
        p_TornadoInfo = theTornadoInfo

    End Sub


    '
    '   Name:           GetBestColor
    '   Purpose:        Get better of two colors by checking contrast between color one
    '                   and the background.  If ok, pick color one, other pick color two
    '   Inputs:
    '       p_ColorOne              - first color alternative
    '       p_ColorTwo              - Second color alternative
    '       p_BackgroundColor       - Background color to check contrast agains
    '   Return values:
    '       color
    '
    Private Function GetBestColor(ByVal p_ColorOne As Color, ByVal p_ColorTwo As Color, ByVal p_BackgroundColor As Color) As Color

        ' Returns p_ColorOne when ColorContrast against the third argument exceeds 0.5, otherwise
        ' p_ColorTwo; a contrast of exactly 0.5 counts as too low. The builders in this module
        ' pass the foreground, background and bar colours in that order. Contrast is therefore
        ' measured between foreground and bar colour, with the background colour as the fallback.
        If DT.Core.ColorUtil.ColorContrast(p_ColorOne, p_BackgroundColor) > 0.5 Then  'pick the first color unless it has poor contrast
            GetBestColor = p_ColorOne
        Else
            GetBestColor = p_ColorTwo
        End If

    End Function


    ''' <summary>
    ''' Draws one tornado for all curves in p_Curves. Bars are interleaved so that every curve's bar
    ''' for point 1 comes first, then every curve's bar for point 2, and so on. The first curve's
    ''' point count is used for every curve, so each curve needs at least that many tornado entries.
    ''' AddTornadoDataMulti builds the stacked series, and one legend-only series per curve replaces
    ''' the legend entries of the bar series.
    ''' </summary>
    Public Sub TornadoMulti(ByVal p_ExcelChart As ExcelChart, ByVal p_DataRange As ExcelRange, ByVal p_Graph As PXGGraph, _
                            ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, ByRef p_TornadoInfo As PXGTornadoInfo)
        ' Tornado data sheet placement constants
        Const XGT_BAR_LABEL_COLUMN As Integer = 0
        Const XGT_DATA_COLUMN_1 As Integer = 1
        Const XGT_DATA_COLUMN_2 As Integer = 2
        Const XGT_LABEL_COLUMN_1 As Integer = 3
        Const XGT_LABEL_COLUMN_2 As Integer = 4

        Dim i As Integer
        Dim rngTopCell As ExcelRange 'top left cell of chart table
        Dim rngTick As ExcelRange
        Dim rngLine1 As ExcelRange
        Dim rngLine2 As ExcelRange
        Dim rngLabel1 As ExcelRange
        Dim rngLabel2 As ExcelRange

        Dim nHorizSpacing As Integer = 0
        Dim nVertSpacing As Integer = 32

        Dim NumberOfPoints As Integer
        Dim NumberOfSeries As Integer

        Dim UpperSeries As Excel.Series = Nothing
        Dim LowerSeries As Excel.Series = Nothing
        Dim SecondSeries As Excel.Series = Nothing

        ' In this method the array holds each curve's point count as Integer, not bar range types.
        Dim TornadoBarRangeTypes() As Integer

        Dim theTornadoInfo As PXGTornadoInfo

        Dim integerBarCount As Integer = 0

        NumberOfSeries = p_Curves.Count

        NumberOfPoints = CType(p_Curves.Item(0).NumberOfPoints, Short)

        NumberOfSeries = p_Curves.Count
        ReDim TornadoBarRangeTypes(NumberOfSeries - 1)

        rngTopCell = p_DataRange.Resize(1, 1)

        'Data gets put to sheet by initial call to this method
        rngTick = rngTopCell.Offset(nVertSpacing + 1, nHorizSpacing + XGT_BAR_LABEL_COLUMN)

        ' Same header and column layout as the single-curve table: values go in columns 1 and 2,
        ' label texts in 3 and 4, tick texts in column 0 starting one row below the headers.
        rngLine1 = rngTopCell.Offset(nVertSpacing, nHorizSpacing + XGT_DATA_COLUMN_1)
        rngLine2 = rngTopCell.Offset(nVertSpacing, nHorizSpacing + XGT_DATA_COLUMN_2)
        rngLabel1 = rngTopCell.Offset(nVertSpacing, nHorizSpacing + XGT_LABEL_COLUMN_1)
        rngLabel2 = rngTopCell.Offset(nVertSpacing, nHorizSpacing + XGT_LABEL_COLUMN_2)

        'Also do the label columns for Line 1 and Line2 labels
        With rngLine1
            .Value = "Y"
        End With

        With rngLine2
            .Value = "Y2"
        End With

        With rngLabel1
            .Value = "L"
        End With

        With rngLabel2
            .Value = "L2"
        End With

        rngLine1 = rngLine1.Offset(1)
        rngLine2 = rngLine2.Offset(1)
        rngLabel1 = rngLabel1.Offset(1)
        rngLabel2 = rngLabel2.Offset(1)

        NumberOfPoints = CType(p_Curves.Item(0).NumberOfPoints, Short)

        NumberOfSeries = p_Curves.Count

        ReDim TornadoBarRangeTypes(NumberOfSeries - 1)

        NumberOfPoints = p_Curves.Item(0).NumberOfPoints
        integerBarCount = 0
        For i = 0 To NumberOfSeries - 1
            TornadoBarRangeTypes(i) = p_Curves.Item(i).NumberOfPoints
            integerBarCount = integerBarCount + TornadoBarRangeTypes(i)
        Next i

        ' The bar count used from here on is the first curve's point count times the curve count.
        integerBarCount = NumberOfPoints * NumberOfSeries

        ' The info is sized for the interleaved total. For example, 3 curves of 4 points give 12
        ' bars.
        theTornadoInfo = New PXGTornadoInfo
        theTornadoInfo.Initialize(integerBarCount)

        Dim nSeries As Integer
        Dim nPoint As Integer

        ' When the first curve has no points, nothing is drawn. The zero-bar info object is still
        ' returned, and the leader-line statements below run under Resume Next with unassigned
        ' series.
        If NumberOfPoints >= 1 Then

            Dim theMinValueArray(integerBarCount - 1) As Double
            Dim theMaxValueArray(integerBarCount - 1) As Double

            Dim index As Integer = 0
            Dim indexOfMultSeries As Integer

            ' Interleaved position, counted from 1, is (point − 1) × curves + curve. With 3
            ' curves, point 2 of curve 3 lands at 1 × 3 + 3 = 6, which is array slot 5.
            For nPoint = 1 To NumberOfPoints
                For nSeries = 1 To NumberOfSeries
                    indexOfMultSeries = (nPoint - 1) * NumberOfSeries + nSeries + index
                    theMinValueArray(indexOfMultSeries - 1) = p_Curves.Item(nSeries - 1).TornadoDataLeft(nPoint - 1)
                    theMaxValueArray(indexOfMultSeries - 1) = p_Curves.Item(nSeries - 1).TornadoDataRight(nPoint - 1)
                Next

                If (nPoint < NumberOfPoints) And False Then
                    index = index + 1
                    indexOfMultSeries = indexOfMultSeries + 1
                    theMinValueArray(indexOfMultSeries - 1) = 0
                    theMaxValueArray(indexOfMultSeries - 1) = 0
                End If
            Next

            ' Stores the interleaved lows and highs. AddTornadoDataMulti reads them back from the
            ' info object to build its segments.
            theTornadoInfo.PutMinValues(theMinValueArray)
            theTornadoInfo.PutMaxValues(theMaxValueArray)
            Dim GraphMin As Double = p_Graph.XAxis.Min
            Dim GraphMax As Double = p_Graph.XAxis.Max
            Dim XGraphMax As Double = p_Graph.XAxis.Max
            Dim XGraphMin As Double = p_Graph.XAxis.Min
            theTornadoInfo.GraphMin = GraphMin
            theTornadoInfo.GraphMax = GraphMax

            ' Series are added before the chart type is set to stacked bars, in the same order as
            ' in the single-curve path.
            AddTornadoDataMulti(p_ExcelChart, p_Curves, p_SeriesNumber, p_Graph, theTornadoInfo)
            p_ExcelChart.ChartType = Excel.XlChartType.xlBarStacked

            index = 0
            ' The sheet rows follow the same interleaved order as the arrays. A tick text is
            ' written only on the first row of each point group, so the other curves' rows show no
            ' category label. The label index is tick position × curves + curves: a tick position
            ' of 2 with 3 curves reads label 9.
            For nPoint = 1 To NumberOfPoints
                For nSeries = 1 To NumberOfSeries
                    indexOfMultSeries = (nPoint - 1) * NumberOfSeries + nSeries + index
                    rngLine1.Offset(indexOfMultSeries - 1).Value = p_Curves.Item(nSeries - 1).TornadoDataLeft(nPoint - 1)
                    rngLine2.Offset(indexOfMultSeries - 1).Value = p_Curves.Item(nSeries - 1).TornadoDataRight(nPoint - 1)
                    rngLabel1.Offset(indexOfMultSeries - 1).Value = p_Curves.Item(nSeries - 1).TornadoDataLabelsLeft(nPoint - 1)
                    rngLabel2.Offset(indexOfMultSeries - 1).Value = p_Curves.Item(nSeries - 1).TornadoDataLabelsRight(nPoint - 1)
                    If nSeries = 1 Then
                        rngTick.Offset(indexOfMultSeries - 1).Value = p_Graph.XAxis.TickLabel(p_Curves.Item(nSeries - 1).TornadoTickPosition(nPoint - 1) * NumberOfSeries + NumberOfSeries + 0)
                    End If
                Next

                If (nPoint < NumberOfPoints) And False Then
                    index = index + 1
                    indexOfMultSeries = indexOfMultSeries + 1
                    rngLine1.Offset(indexOfMultSeries - 1).Value = 0
                    rngLine2.Offset(indexOfMultSeries - 1).Value = 0
                    rngLabel1.Offset(indexOfMultSeries - 1).Value = String.Empty
                    rngLabel2.Offset(indexOfMultSeries - 1).Value = String.Empty
                    rngTick.Offset(indexOfMultSeries - 1).Value = String.Empty
                End If
            Next

            ' Formats the header row plus one row per interleaved bar across the five table
            ' columns.
            SimpleTableFormat(rngTick.Offset(-1), integerBarCount + 1, 5, 1)

            ' The category names cover the bar count plus one cells of the tick column, starting
            ' at the first data row.
            AddTornadoYAxis(rngTick.Offset(0, 0).Resize(integerBarCount + 1, 1), p_ExcelChart)
            p_ExcelChart.Refresh()

            ' Indexes 2 to 4 are the spacer, third and fourth series that AddTornadoDataMulti
            ' created after its base series. No error trap is active here, so a chart with fewer
            ' than four series raises an error.
            UpperSeries = CType(p_ExcelChart.SeriesCollection(2), Excel.Series)
            SecondSeries = CType(p_ExcelChart.SeriesCollection(3), Excel.Series)
            LowerSeries = CType(p_ExcelChart.SeriesCollection(4), Excel.Series)

            ' One empty series per curve, named after the curve and styled through
            ' SetSeriesToFillColorOrTheme with the curve's index and colour. The legend then shows
            ' one swatch per curve instead of the four bar series.
            For nSeries = 0 To NumberOfSeries - 1

                With CType(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
                    .Values = "={0}"
                    .Name = p_Curves.Item(nSeries).CurveName
                    .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
                    SetSeriesToFillColorOrTheme(CType(p_ExcelChart.SeriesCollection(CType(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).Count), Excel.Series), Galvator.DT.Graphing.GraphType.TornadoMultiGraph, nSeries, p_Curves.Item(nSeries).Color)
                End With
            Next

            ' Shows the legend and pumps messages so the entries exist before they are removed by
            ' index.
            p_ExcelChart.HasLegend = True
            Application.DoEvents()
            Application.DoEvents()
            Application.DoEvents()
            Application.DoEvents()
            Application.DoEvents()
            Application.DoEvents()

            ' Entries 4 down to 1 are the four bar series. Removing them from the highest index
            ' down keeps each remaining index valid, leaving only the per-curve entries.
            DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 4)
            DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 3)
            DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 2)
            DTXMgr.Legend_DeleteLegendEntry(p_ExcelChart, 1)

        End If

        ' Hides the leader lines of the three bar series that carry labels. Errors are ignored,
        ' including when the series variables were never assigned.
        On Error Resume Next

        'Make leader lines invisible.
        UpperSeries.LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
        SecondSeries.LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
        LowerSeries.LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse

        On Error GoTo 0

        p_TornadoInfo = theTornadoInfo

    End Sub

    ''' <summary>
    ''' Builds the four stacked series for one curve from the info's min and max arrays. Series 1 is
    ''' an all-zero base, series 2 a transparent spacer from zero to the bar's inner end, and series
    ''' 3 and 4 the coloured segments. It records each bar's range type in the info, puts the left
    ''' and right label texts on the segments ending at the matching values, styles labels and
    ''' fills, and sets the category axis orientation and gap width.
    ''' </summary>
    Public Sub AddTornadoData(ByVal p_ExcelChart As ExcelChart, ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, ByVal p_Graph As PXGGraph, ByVal p_TornadoInfo As PXGTornadoInfo)
        Dim nx0 As Integer
        Dim nBarNumber As Integer
        Dim dMin, dMax As Double
        Dim aBase() As Double
        Dim aLengths() As Double
        Dim aTopSegmentLengths() As Double
        Dim aBottomSegmentLengths() As Double

        Dim BaseSeries As Excel.Series
        Dim ToMaxSeries As Excel.Series
        Dim TopSegmentSeries As Excel.Series
        Dim BottomSegmentSeries As Excel.Series

        Dim InputBarColor As System.Drawing.Color

        Dim theMin As Double
        Dim theMax As Double

        Dim TornadoBarRangeTypes() As TornadoBarRangeType

        With p_TornadoInfo

            theMin = .MinValues(1)
            theMax = .MaxValues(1)
            For nx0 = 1 To .NumBars - 1
                If .MinValues(nx0) < theMin Then
                    theMin = .MinValues(nx0)
                End If
                If .MaxValues(nx0) > theMax Then
                    theMax = .MaxValues(nx0)
                End If
            Next nx0

            ' All arrays are sized to NumBars. aBase is never written, so the base series plots
            ' zeros.
            ReDim aBase(.NumBars - 1)
            ReDim aLengths(.NumBars - 1)
            ReDim aTopSegmentLengths(.NumBars - 1)
            ReDim aBottomSegmentLengths(.NumBars - 1)
            ReDim TornadoBarRangeTypes(.NumBars - 1)

            ' Segment lengths rely on Excel stacking negatives leftward and positives rightward.
            ' Both ends negative, e.g. −30 to −10: spacer −10 and coloured −20, so colour covers
            ' −10 to −30. Spanning zero, e.g. −5 to 15: spacer 0, coloured −5 and 15. Both
            ' positive, e.g. 10 to 25: spacer 10, then 15 coloured on top. A bar from 0 to 0
            ' counts as CrossesZero with all lengths zero.
            For nx0 = 0 To .NumBars - 1
                dMin = .MinValues(nx0)
                dMax = .MaxValues(nx0)

                If (dMin < 0 And dMax < 0) Then
                    aLengths(nx0) = dMax
                    aTopSegmentLengths(nx0) = dMin - dMax
                    aBottomSegmentLengths(nx0) = 0
                    TornadoBarRangeTypes(nx0) = TornadoBarRangeType.TornadoBarRangeNegative
                ElseIf (dMin <= 0 And dMax >= 0) Then
                    aLengths(nx0) = 0
                    aTopSegmentLengths(nx0) = dMin
                    aBottomSegmentLengths(nx0) = dMax
                    TornadoBarRangeTypes(nx0) = TornadoBarRangeType.TornadoBarRangeCrossesZero
                Else
                    aLengths(nx0) = dMin
                    aTopSegmentLengths(nx0) = 0
                    aBottomSegmentLengths(nx0) = dMax - dMin
                    TornadoBarRangeTypes(nx0) = TornadoBarRangeType.TornadoBarRangePositive
                End If
            Next nx0

            ' Stores the per-bar types in the info so its holder can tell which segment carries
            ' which label.
            .PutTornadoBarType(TornadoBarRangeTypes)
        End With

        InputBarColor = p_Curves.Item(p_SeriesNumber).Color

        'create the four series for the graph
        BaseSeries = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        ' Static arrays are used instead of sheet references. AddStaticSeriesData accepts at most
        ' 64 values, which caps the bar count.
        AddStaticSeriesData(BaseSeries, aBase)
        With BaseSeries
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
        End With

        ToMaxSeries = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(ToMaxSeries, aLengths)
        With ToMaxSeries
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
        End With

        ' Series 3 receives the aTopSegmentLengths values and series 4 the aBottomSegmentLengths
        ' values. The label switch below and the index-based lookups of series 3 and 4 elsewhere
        ' depend on this pairing and on creation order.
        BottomSegmentSeries = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(BottomSegmentSeries, aTopSegmentLengths)
        With BottomSegmentSeries
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.Color = InputBarColor
        End With

        TopSegmentSeries = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(TopSegmentSeries, aBottomSegmentLengths)
        With TopSegmentSeries
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.Color = InputBarColor
        End With

        ' Value labels are switched on for the three non-base series, so that every point has a
        ' DataLabel whose text can be overwritten below.
        ToMaxSeries.ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        BottomSegmentSeries.ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        TopSegmentSeries.ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)

        ' Points are 1-based and arrays 0-based. Each bar's left text goes on the segment whose
        ' outer end is at dMin and its right text on the one ending at dMax; the third segment's
        ' label is blanked. For a Positive bar, the spacer ends at dMin and series 4 at dMax.
        For nBarNumber = 1 To p_TornadoInfo.NumBars
            Select Case TornadoBarRangeTypes(nBarNumber - 1)
                Case TornadoBarRangeType.TornadoBarRangeNegative
                    With CType(BottomSegmentSeries.Points(nBarNumber), Excel.Point)
                        .DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                        .DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    End With
                    With CType(ToMaxSeries.Points(nBarNumber), Excel.Point)
                        .DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                        .DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    End With
                    CType(TopSegmentSeries.Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                Case TornadoBarRangeType.TornadoBarRangeCrossesZero
                    With CType(TopSegmentSeries.Points(nBarNumber), Excel.Point)
                        .DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                        .DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    End With
                    With CType(BottomSegmentSeries.Points(nBarNumber), Excel.Point)
                        .DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                        .DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    End With
                    CType(ToMaxSeries.Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                Case TornadoBarRangeType.TornadoBarRangePositive
                    With CType(TopSegmentSeries.Points(nBarNumber), Excel.Point)
                        .DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                        .DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    End With
                    With CType(ToMaxSeries.Points(nBarNumber), Excel.Point)
                        .DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                        .DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    End With
                    CType(BottomSegmentSeries.Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
            End Select

        Next nBarNumber

        ' Computes the preferred label colour (see GetBestColor for argument order) and records
        ' both colours in the info. The labels styled below use the foreground colour directly.
        Dim BarColor, ForegroundColor As Color
        BarColor = p_Curves.Item(p_SeriesNumber).Color
        ForegroundColor = p_Graph.ChartForegroundColor
        Dim BackgroundColor As Color = p_Graph.ChartBackgroundColor
        Dim BestColor As Color = GetBestColor(ForegroundColor, BackgroundColor, BarColor)

        p_TornadoInfo.ForegroundlLabelColor = ForegroundColor
        p_TornadoInfo.NicelLabelColor = BestColor
        ' Series 2 to 4 get 7-point regular Arial labels in the foreground colour. Errors are
        ' ignored, so a series whose labels cannot be reached does not stop the loop.
        On Error Resume Next
        For nBarNumber = 2 To 4
            With CType(CType(p_ExcelChart.SeriesCollection(nBarNumber), Excel.Series).DataLabels(Type.Missing), Excel.DataLabels).Font
                .Size = 7
                .Strikethrough = CObj(False)
                .Superscript = CObj(False)
                .Subscript = CObj(False)
                .OutlineFont = CObj(False)
                .Shadow = CObj(False)
                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                .Color = CObj(ForegroundColor)
                .FontStyle = "Regular"
                .Name = "Arial"
            End With
        Next nBarNumber
        On Error GoTo 0

        ' Only series 3 and 4, the visible segments, get the curve fill, and it is taken from the
        ' selected curve.
        For nBarNumber = 3 To 4
            SetSeriesToFillOrTheme(CType(p_ExcelChart.SeriesCollection(nBarNumber), Excel.Series), Galvator.DT.Graphing.GraphType.TornadoGraph, 1, p_Curves.Item(p_SeriesNumber).Color, p_Curves.Item(p_SeriesNumber).FillStyle, p_Curves.Item(p_SeriesNumber).HatchStyle, 1)
        Next nBarNumber

        ' Reversing the category order puts bar 1 at the top. Crossing at the maximum category
        ' then keeps the value axis along the bottom edge after the reversal.
        Dim XAxis As Excel.Axis
        XAxis = CType(p_ExcelChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
        p_ExcelChart.HasAxis(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary) = True
        With XAxis
            .ReversePlotOrder = True
            .Crosses = Excel.XlAxisCrosses.xlAxisCrossesMaximum
        End With

        ' Fewer bars get wider gaps so single bars are not drawn thick: 1 bar gives 150, 2 give
        ' 100, 3 give 50, and 4 or more give 40.
        With CType(p_ExcelChart.ChartGroups(1), Excel.ChartGroup)
            Select Case p_TornadoInfo.NumBars
                Case Is = 1
                    .GapWidth = 150
                Case 2
                    .GapWidth = 100
                Case 3
                    .GapWidth = 50
                Case Else
                    .GapWidth = 40
            End Select
        End With
    End Sub


    ''' <summary>
    ''' Builds the six-series shading layout for one curve. Each bar is split around a baseline
    ''' taken from the graph's first marker, and each piece goes into whichever of series T1 to T6
    ''' lets Excel's stacking draw it in place. The per-bar fill and pattern are then applied by
    ''' SetSeriesColorVisibilityBySeriesAndBarType, and label texts by
    ''' SetSeriesDataLabelsBySeriesAndBarType. Axis orientation and gap widths are set as in the
    ''' four-series builder.
    ''' </summary>
    Public Sub AddTornadoData2(ByVal p_ExcelChart As ExcelChart, _
                               ByVal p_Curves As PXGCurves, _
                               ByVal p_SeriesNumber As Integer, _
                               ByVal p_Graph As PXGGraph, _
                               ByVal p_TornadoInfo As PXGTornadoInfo)
        Dim nx0 As Integer
        Dim dMin, dMax As Double
        Dim aAtBaseLine() As Double
        Dim aLengthToRight() As Double
        Dim aLengthToLeft() As Double
        Dim aAfterBaseLine() As Double
        Dim aTopSegmentLengths() As Double
        Dim aBottomSegmentLengths() As Double

        Dim s1 As Excel.Series ' new-Left
        Dim s2 As Excel.Series ' new-LeftCenter
        Dim s3 As Excel.Series ' new-RightCenter
        Dim s4 As Excel.Series ' new-Right
        Dim s5 As Excel.Series ' new-at base
        Dim s6 As Excel.Series ' new-after base

        Dim InputBarColor As System.Drawing.Color

        ' The baseline is the X value of the graph's first marker, not the axis minimum.
        Dim GraphMin As Double = p_Graph.Marker.X(0)
        Dim XGraphMin As Double
        Dim XGraphMax As Double
        Dim TotalGraphWidth As Double
        Dim XAxis As Excel.Axis

        Dim theMin As Double
        Dim theMax As Double

        Dim BarColor As Color
        Dim ForegroundColor As Color
        Dim BackgroundColor As Color
        Dim BestColor As Color

        Dim TornadoBarRangeTypeShadings() As TornadoBarRangeTypeShading
        Dim ShadingTypes() As TornadoBarShadingType

        With p_TornadoInfo
            ' Marks the info as holding the shading layout, alongside the per-bar shading types
            ' stored below.
            .TornadoBarTypeSpecial = TornadoBarTypeSpecial.TornadoBarTypeShading

            'create series for all possible cases
            ReDim ShadingTypes(.NumBars)

            theMin = .MinValues(1)
            theMax = .MaxValues(1)
            For nx0 = 0 To .NumBars - 1
                If .MinValues(nx0) < theMin Then
                    theMin = .MinValues(nx0)
                End If
                If .MaxValues(nx0) > theMax Then
                    theMax = .MaxValues(nx0)
                End If
            Next nx0

            ' Direction −1 means shade left and 1 means shade right. Any other value, including 0
            ' or fractions, means no shading, because the comparisons are exact on Double.
            For nx0 = 0 To .NumBars - 1
                If .ShadingDirection(nx0) = -1 Then
                    ShadingTypes(nx0) = TornadoBarShadingType.TornadoBarShadeLeft
                ElseIf .ShadingDirection(nx0) = 1 Then
                    ShadingTypes(nx0) = TornadoBarShadingType.TornadoBarShadeRight
                Else
                    ShadingTypes(nx0) = TornadoBarShadingType.TornadoBarShadeNone
                End If
            Next

            ReDim aLengthToRight(.NumBars - 1)
            ReDim aLengthToLeft(.NumBars - 1)
            ReDim aAfterBaseLine(.NumBars - 1)
            ReDim aTopSegmentLengths(.NumBars - 1)
            ReDim aAtBaseLine(.NumBars - 1)
            ReDim aBottomSegmentLengths(.NumBars - 1)
            ReDim TornadoBarRangeTypeShadings(.NumBars - 1)

            For nx0 = 0 To .NumBars - 1
                dMin = .MinValues(nx0)
                dMax = .MaxValues(nx0)

                If (dMin < 0 And dMax < 0) Then
                    ' Negative bar. If the baseline lies within [dMin, dMax], inclusive at both
                    ' ends, T1 is a transparent 0→dMax, T2 covers dMax→baseline and T3 covers
                    ' baseline→dMin. For −30 to −10 with baseline −20, that gives −10, −10 and
                    ' −10. Otherwise only T1 = dMax and T3 = dMin − dMax are used.
                    If (GraphMin <= dMax) And (GraphMin >= dMin) Then
                        aLengthToRight(nx0) = dMax
                        aLengthToLeft(nx0) = (GraphMin - dMax)
                        aAfterBaseLine(nx0) = (dMin - GraphMin)
                        TornadoBarRangeTypeShadings(nx0) = TornadoBarRangeTypeShading.TornadoBarRangeNegativeCrossesBaseline
                    Else
                        aLengthToRight(nx0) = dMax
                        aAfterBaseLine(nx0) = (dMin - dMax)
                        TornadoBarRangeTypeShadings(nx0) = TornadoBarRangeTypeShading.TornadoBarRangeNegativeShading
                    End If

                ElseIf (dMin <= 0 And dMax >= 0) Then
                    ' Bar spanning zero with the baseline inside it. A negative baseline B gives
                    ' T1 = B, T2 = dMin − B and T6 = dMax: for −10 to 20 with B = −4, that is −4,
                    ' −6 and 20. A baseline at or above zero gives T1 = dMin, T5 = B and T6 = dMax
                    ' − B: with B = 5, that is −10, 5 and 15. Without a baseline in range, T1 =
                    ' dMin and T6 = dMax.
                    If (GraphMin <= dMax) And (GraphMin >= dMin) Then
                        If (GraphMin < 0) Then
                            aLengthToRight(nx0) = GraphMin
                            aLengthToLeft(nx0) = (dMin - GraphMin)
                            aBottomSegmentLengths(nx0) = dMax
                            TornadoBarRangeTypeShadings(nx0) = TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesNegativeBaseline
                        Else
                            aLengthToRight(nx0) = dMin
                            aAtBaseLine(nx0) = GraphMin
                            aBottomSegmentLengths(nx0) = (dMax - GraphMin)
                            TornadoBarRangeTypeShadings(nx0) = TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesPositiveBaseline
                        End If
                    Else
                        aLengthToRight(nx0) = dMin
                        aBottomSegmentLengths(nx0) = dMax
                        TornadoBarRangeTypeShadings(nx0) = TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroShading
                    End If

                Else
                    ' Positive bar. With the baseline in range, T4 = dMin is a transparent spacer,
                    ' T5 = B − dMin and T6 = dMax − B: for 10 to 30 with B = 18, that is 10, 8 and
                    ' 12. Otherwise T4 = dMin and T6 = dMax − dMin.
                    If (GraphMin <= dMax) And (GraphMin >= dMin) Then
                        aTopSegmentLengths(nx0) = dMin
                        aAtBaseLine(nx0) = (GraphMin - dMin)
                        aBottomSegmentLengths(nx0) = (dMax - GraphMin)
                        TornadoBarRangeTypeShadings(nx0) = TornadoBarRangeTypeShading.TornadoBarRangePositiveCrossesBaseline
                    Else
                        aTopSegmentLengths(nx0) = dMin
                        aBottomSegmentLengths(nx0) = (dMax - dMin)
                        TornadoBarRangeTypeShadings(nx0) = TornadoBarRangeTypeShading.TornadoBarRangePositiveShading
                    End If
                End If
            Next nx0

            ' Stores the seven-way bar types in the info for later reference.
            .PutTornadoBarTypeShading(TornadoBarRangeTypeShadings)
        End With

        InputBarColor = p_Curves.Item(p_SeriesNumber).Color
        'create the six series for the graph

        s1 = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        ' The six series are created in the fixed order T1 to T6, and the helper routines look
        ' them up by these names, so the names must stay unique in the chart. T1 to T5 start
        ' transparent; each point's final fill is decided per bar below. Leader lines are hidden
        ' with errors ignored.
        AddStaticSeriesData(s1, aLengthToRight)
        With s1
            .Name = "T1"
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
            'Make leader line invisible.
            On Error Resume Next
            .LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            On Error GoTo 0
        End With

        s2 = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(s2, aLengthToLeft)
        With s2
            .Name = "T2"
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
            'Make leader line invisible.
            On Error Resume Next
            .LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            On Error GoTo 0
        End With

        s3 = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(s3, aAfterBaseLine)
        With s3
            .Name = "T3"
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
            'Make leader line invisible.
            On Error Resume Next
            .LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            On Error GoTo 0
        End With

        s4 = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(s4, aTopSegmentLengths)
        With s4
            .Name = "T4"
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
            'Make leader line invisible.
            On Error Resume Next
            .LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            On Error GoTo 0
        End With

        s5 = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(s5, aAtBaseLine)
        With s5
            .Name = "T5"
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
            'Make leader line invisible.
            On Error Resume Next
            .LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            On Error GoTo 0
        End With

        s6 = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(s6, aBottomSegmentLengths)
        With s6
            .Name = "T6"
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            'Make leader line invisible.
            On Error Resume Next
            .LeaderLines.Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoFalse
            On Error GoTo 0
        End With

        With p_TornadoInfo
            'set series fill color visibility and bar regions inside plot area
            For nx0 = 1 To .NumBars
                SetSeriesColorVisibilityBySeriesAndBarType(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection), _
                                                           nx0, TornadoBarRangeTypeShadings(nx0 - 1), ShadingTypes(nx0 - 1), InputBarColor)
            Next

            XGraphMin = p_Graph.XAxis.Min
            XGraphMax = p_Graph.XAxis.Max
            TotalGraphWidth = p_Graph.XAxis.Max - p_Graph.XAxis.Min
            ' Points per data unit are computed from the plot width and the X axis span and passed
            ' to the label routine.
            Dim nPlotWidth As Double = DTXMgr.PlotArea_GetWidth(p_ExcelChart)

            Dim nPointsPerChartWidthUnit As Double = nPlotWidth / TotalGraphWidth

            'set series datalabels visibility and location
            SetSeriesDataLabelsBySeriesAndBarType(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection), .NumBars, TornadoBarRangeTypeShadings, ShadingTypes, p_Curves, p_SeriesNumber, XGraphMin, nPointsPerChartWidthUnit)
        End With

        'set graph area options
        With p_TornadoInfo
            BarColor = p_Curves.Item(p_SeriesNumber).Color
            ForegroundColor = p_Graph.ChartForegroundColor
            BackgroundColor = p_Graph.ChartBackgroundColor

            ' Label colour choice as in AddTornadoData: foreground is checked against the bar
            ' colour, with the background as the fallback, and both results are recorded in the
            ' info.
            BestColor = GetBestColor(ForegroundColor, BackgroundColor, BarColor)
            p_TornadoInfo.ForegroundlLabelColor = ForegroundColor
            p_TornadoInfo.NicelLabelColor = BestColor

        End With

        XAxis = CType(p_ExcelChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
        p_ExcelChart.HasAxis(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary) = True

        ' Bar 1 at the top, with the value axis kept at the bottom after the category order is
        ' reversed.
        With XAxis
            .ReversePlotOrder = True
            .Crosses = Excel.XlAxisCrosses.xlAxisCrossesMaximum
        End With

        ' Gap width shrinks as bars are added. Three bars get 60 here, where the four-series
        ' builders use 50.
        With CType(p_ExcelChart.ChartGroups(1), Excel.ChartGroup)
            Select Case p_TornadoInfo.NumBars
                Case Is = 1
                    .GapWidth = 150
                Case Is = 2
                    .GapWidth = 100
                Case Is = 3
                    .GapWidth = 60
                Case Else
                    .GapWidth = 40
            End Select
        End With

    End Sub

    '
    '   Name:           SetSeriesColorVisibilityBySeriesAndBarType
    '   Purpose:        Set tornado series fill color visibility based on series and bar type
    '   Inputs:
    '       p_ExcelSeriesCollection         - Excel series collection
    '       p_BarIndex                      - Tornado bar index
    '       p_TornadoBarRangeTypeShading    - Tornado bar type
    '       p_TornadoBarShadingType         - Tornado bar shading type
    '       p_Color                         - Color shading
    '   Return values:
    '       none
    '
    Public Sub SetSeriesColorVisibilityBySeriesAndBarType(ByVal p_ExcelSeriesCollection As Excel.SeriesCollection, ByVal p_BarIndex As Integer, ByVal p_TornadoBarRangeTypeShading As TornadoBarRangeTypeShading, _
                                                          ByVal p_TornadoBarShadingType As TornadoBarShadingType, ByVal p_Color As System.Drawing.Color)

        ' Every case writes the fill of all six series at this point, so rerunning the routine
        ' fully overwrites any earlier state. Visible segments get the curve colour. A segment
        ' lying on the side of the baseline named by the shading direction gets a 75 percent
        ' pattern before its colour is set, so the colour applies to the patterned fill. Errors
        ' are ignored, so a missing name or point index skips that statement.
        On Error Resume Next
        Select Case p_TornadoBarRangeTypeShading
            Case TornadoBarRangeTypeShading.TornadoBarRangeNegativeShading
                ' T1(p_BarIndex) hidden(noFill), T2(p_BarIndex) hidden(noFill), T3(p_BarIndex) displayed in input color, T4(p_BarIndex) hidden(noFill)
                ' T5(p_BarIndex) hidden(noFill), T6(p_BarIndex) hidden(noFill)
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill

                'Make leader line invisible.
                p_ExcelSeriesCollection.Item("T1").LeaderLines.Format.Line.Visible = MsoTriState.msoFalse
                CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
                CType(p_ExcelSeriesCollection.Item("T4").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
            Case TornadoBarRangeTypeShading.TornadoBarRangeNegativeCrossesBaseline

                ' T1(p_BarIndex) hidden(noFill), T2(p_BarIndex) displayed in input color
                ' T3(p_BarIndex) displayed in input color, T4(p_BarIndex) hidden(noFill)
                ' T5(p_BarIndex) hidden(noFill), T6(p_BarIndex) hidden(noFill)
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue   'set series Background to SolidFill
                ' T2 spans dMax to the baseline, right of it, and T3 spans the baseline to dMin,
                ' left of it. Right shading therefore patterns T2 and left shading patterns T3.
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeRight Then 'if shading direction is right then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
                CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue   'set series Background to SolidFill
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeLeft Then 'if shading direction is left then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
                CType(p_ExcelSeriesCollection.Item("T4").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
            Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroShading

                ' T1(p_BarIndex) displayed in input color, T2(p_BarIndex) hidden(noFill), T3(p_BarIndex) hidden(noFill)
                ' T4(p_BarIndex) hidden(noFill), T5(p_BarIndex) hidden(noFill), T6(p_BarIndex) displayed in input color
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
                CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T4").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
            Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesNegativeBaseline

                ' T1(p_BarIndex) displayed in input color, T2(p_BarIndex) displayed in input color
                ' T3(p_BarIndex) hidden(noFill), T4(p_BarIndex) hidden(noFill)
                ' T5(p_BarIndex) hidden(noFill), T6(p_BarIndex) displayed in input color
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                ' With the baseline below zero, T1 (zero to baseline) and T6 (zero to dMax) lie
                ' right of the baseline and T2 (baseline to dMin) lies left of it. The pattern
                ' follows that split.
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeRight Then 'if shading direction is right then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
                CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeLeft Then 'if shading direction is left then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
                CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T4").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeRight Then 'if shading direction is right then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
            Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesPositiveBaseline

                ' T1(p_BarIndex) displayed in input color, T2(p_BarIndex) hidden(noFill)
                ' T3(p_BarIndex) hidden(noFill), T4(p_BarIndex) hidden(noFill)
                ' T5(p_BarIndex) displayed in input color, T6(p_BarIndex) displayed in input color
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                ' With the baseline at or above zero, T1 (zero to dMin) and T5 (zero to baseline)
                ' lie left of the baseline, so both are patterned for left shading. T6 (baseline
                ' to dMax) is patterned for right shading.
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeLeft Then 'if shading direction is left then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
                CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T4").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeLeft Then 'if shading direction is left then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeRight Then 'if shading direction is right then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
            Case TornadoBarRangeTypeShading.TornadoBarRangePositiveShading

                ' T1(p_BarIndex) hidden(noFill), T2(p_BarIndex) hidden(noFill), T3(p_BarIndex) hidden(noFill)
                ' T4(p_BarIndex) hidden(noFill), T5(p_BarIndex) hidden(noFill), T6(p_BarIndex) displayed in input color
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T4").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
            Case TornadoBarRangeTypeShading.TornadoBarRangePositiveCrossesBaseline

                ' T1(p_BarIndex) hidden(noFill), T2(p_BarIndex) hidden(noFill), T3(p_BarIndex) hidden(noFill)
                ' T4(p_BarIndex) hidden(noFill), T5(p_BarIndex) displayed in input color, T6(p_BarIndex) displayed in input color
                CType(p_ExcelSeriesCollection.Item("T1").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T2").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T3").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T4").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoFalse  'set series Background to NoFill
                CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                ' T5 covers dMin to the baseline and T6 covers the baseline to dMax, so the
                ' pattern goes on the segment on the shaded side. T4, the spacer from zero to
                ' dMin, stays unfilled.
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeLeft Then 'if shading direction is left then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T5").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Visible = MsoTriState.msoTrue  'set series Background to SolidFill
                If p_TornadoBarShadingType = TornadoBarShadingType.TornadoBarShadeRight Then 'if shading direction is right then fill pattern
                    CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.Patterned(MsoPatternType.msoPattern75Percent)
                End If
                CType(p_ExcelSeriesCollection.Item("T6").Points(p_BarIndex), Excel.Point).Format.Fill.ForeColor.RGB = DT.Core.ColorUtil.ColorToCOMRGBInteger(p_Color, False)
        End Select
    End Sub

    '
    '   Name:           SetSeriesDataLabelsBySeriesAndBarType
    '   Purpose:        Set tornado series labels based on series and bar type
    '   Inputs:
    '       p_ExcelSeriesCollection             - Excel series collection
    '       p_NumBars                           - Number of bars in tornado
    '       p_TornadoBarRangeTypeShading        - Tornado bar type shading
    '       p_TornadoBarShadingType             - Tornado bar shading direction
    '       p_Curves                            - PXG interface to Curves object
    '       p_SeriesNumber                      - Series number
    '       p_XGraphMin                         - X graph minimum
    '       p_PlotTickValue                     - Plot points per chart width unit
    '   Return values:
    '       none
    '
    Public Sub SetSeriesDataLabelsBySeriesAndBarType(ByVal p_ExcelSeriesCollection As Excel.SeriesCollection, ByVal p_NumBars As Integer, ByVal p_TornadoBarRangeTypeShading() As TornadoBarRangeTypeShading, _
                                                     ByVal p_TornadoBarShadingType() As TornadoBarShadingType, ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, ByVal p_XGraphMin As Double, ByVal p_PlotTickValue As Double)
        ' Turns on value labels for T1 to T6, then for each bar replaces two labels with the
        ' curve's left and right texts and blanks the other four. The left text always sits on a
        ' segment with dMin as one end and the right text on one with dMax as one end. The low and
        ' high values read per bar, the axis minimum and points per unit take no part in the
        ' result.
        Dim nBarNumber As Integer
        Dim dLeftDataLabelText, dRightDataLabelText As Double

        p_ExcelSeriesCollection.Item("T1").ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        p_ExcelSeriesCollection.Item("T2").ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        p_ExcelSeriesCollection.Item("T3").ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        p_ExcelSeriesCollection.Item("T4").ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        p_ExcelSeriesCollection.Item("T5").ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        p_ExcelSeriesCollection.Item("T6").ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        ' Font sizes are set with errors ignored. After On Error GoTo 0, a failing text or
        ' position statement in the loop raises an error.
        On Error Resume Next
        CType(p_ExcelSeriesCollection.Item("T1").DataLabels(Type.Missing), Excel.DataLabels).Font.Size = 7
        CType(p_ExcelSeriesCollection.Item("T2").DataLabels(Type.Missing), Excel.DataLabels).Font.Size = 7
        CType(p_ExcelSeriesCollection.Item("T3").DataLabels(Type.Missing), Excel.DataLabels).Font.Size = 7
        CType(p_ExcelSeriesCollection.Item("T4").DataLabels(Type.Missing), Excel.DataLabels).Font.Size = 7
        CType(p_ExcelSeriesCollection.Item("T5").DataLabels(Type.Missing), Excel.DataLabels).Font.Size = 7
        CType(p_ExcelSeriesCollection.Item("T6").DataLabels(Type.Missing), Excel.DataLabels).Font.Size = 7
        On Error GoTo 0

        ' Bars are 1-based point indexes into every T series, while the type array and the curve's
        ' label lists are read at nBarNumber − 1.
        For nBarNumber = 1 To p_NumBars
            dLeftDataLabelText = p_Curves.Item(p_SeriesNumber).TornadoDataLeft(nBarNumber - 1)
            dRightDataLabelText = p_Curves.Item(p_SeriesNumber).TornadoDataRight(nBarNumber - 1)

            Select Case p_TornadoBarRangeTypeShading(nBarNumber - 1)
                Case TornadoBarRangeTypeShading.TornadoBarRangeNegativeShading

                    ' T1(p_BarIndex) right label inside end, T3(p_BarIndex) left label inside end
                    ' T2(p_BarIndex), T4(p_BarIndex), T5(p_BarIndex), T6(p_BarIndex) no label
                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T3").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T3").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T2").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T4").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T5").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                Case TornadoBarRangeTypeShading.TornadoBarRangeNegativeCrossesBaseline

                    ' T2(p_BarIndex) right label inside end, T3(p_BarIndex) left label inside end
                    ' T1(p_BarIndex), T4(p_BarIndex), T5(p_BarIndex), T6(p_BarIndex) no label
                    CType(p_ExcelSeriesCollection.Item("T2").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T2").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T3").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T3").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T4").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T5").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty

                Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroShading

                    ' T1(p_BarIndex) left label inside end, T6(p_BarIndex) right label inside end
                    ' T2(p_BarIndex), T3(p_BarIndex), T4(p_BarIndex), T5(p_BarIndex) no label
                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd

                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd

                    CType(p_ExcelSeriesCollection.Item("T2").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T3").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T4").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T5").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty

                Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesNegativeBaseline

                    ' T2(p_BarIndex) left label inside end, T6(p_BarIndex) right label inside end
                    ' T1(p_BarIndex), T3(p_BarIndex), T4(p_BarIndex), T5(p_BarIndex) no label
                    CType(p_ExcelSeriesCollection.Item("T2").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T2").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T3").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T4").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T5").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty

                Case TornadoBarRangeTypeShading.TornadoBarRangeCrossesZeroCrossesPositiveBaseline

                    ' T1(p_BarIndex) left label inside end, T6(p_BarIndex) right label inside end
                    ' T2(p_BarIndex), T3(p_BarIndex), T4(p_BarIndex), T5(p_BarIndex) no label
                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T2").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T3").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T4").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T5").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty

                Case TornadoBarRangeTypeShading.TornadoBarRangePositiveShading

                    ' T4(p_BarIndex) left label inside end, T6(p_BarIndex) right label inside end
                    ' T1(p_BarIndex), T2(p_BarIndex), T3(p_BarIndex), T5(p_BarIndex) no label
                    CType(p_ExcelSeriesCollection.Item("T4").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T4").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T2").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T3").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T5").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty


                Case TornadoBarRangeTypeShading.TornadoBarRangePositiveCrossesBaseline

                    ' T5(p_BarIndex) left label inside end, T6(p_BarIndex) right label inside end
                    ' T1(p_BarIndex), T2(p_BarIndex), T3(p_BarIndex), T4(p_BarIndex) no label
                    CType(p_ExcelSeriesCollection.Item("T5").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsLeft(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T5").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Text = p_Curves.Item(p_SeriesNumber).TornadoDataLabelsRight(nBarNumber - 1)
                    CType(p_ExcelSeriesCollection.Item("T6").Points(nBarNumber), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd

                    CType(p_ExcelSeriesCollection.Item("T1").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T2").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T3").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty
                    CType(p_ExcelSeriesCollection.Item("T4").Points(nBarNumber), Excel.Point).DataLabel.Text = String.Empty

            End Select

        Next nBarNumber
    End Sub

    ''' <summary>
    ''' The multi-curve counterpart of AddTornadoData. It builds the same four stacked series over
    ''' all interleaved bars, takes each bar's label texts from its own curve and point, and fills
    ''' each bar's visible segments in its own curve's colour and style. The label font shrinks when
    ''' the chart has 16 or more bars.
    ''' </summary>
    Public Sub AddTornadoDataMulti(ByVal p_ExcelChart As ExcelChart, ByVal p_Curves As PXGCurves, ByVal p_SeriesNumber As Integer, _
                                   ByVal p_Graph As PXGGraph, ByVal p_TornadoInfo As PXGTornadoInfo)
        Dim nx0 As Integer
        Dim nBarNumber As Integer
        Dim nSeries As Integer
        Dim nPoint As Integer
        Dim dMin, dMax As Double
        Dim aBase() As Double
        Dim aLengths() As Double
        Dim aTopSegmentLengths() As Double
        Dim aBottomSegmentLengths() As Double

        Dim BaseSeries As Excel.Series
        Dim ToMaxSeries As Excel.Series
        Dim TopSegmentSeries As Excel.Series
        Dim BottomSegmentSeries As Excel.Series

        Dim InputBarColor As System.Drawing.Color

        Dim index As Integer = 0
        Dim indexOfMultSeries As Integer

        ' The first curve's point count sets the number of point groups, and every curve is read
        ' at those point indexes.
        Dim NumberOfPoints As Integer = p_Curves.Item(0).NumberOfPoints
        Dim NumberOfSeries As Integer = p_Curves.Count
        Dim TornadoBarRangeTypes() As Integer
        Dim totalBarCount As Integer
        Dim theBarRangeTypes() As TornadoBarRangeType

        ReDim TornadoBarRangeTypes(NumberOfSeries)

        NumberOfPoints = CType(p_Curves.Item(0).NumberOfPoints, Short)

        totalBarCount = 0
        For nSeries = 0 To NumberOfSeries - 1
            TornadoBarRangeTypes(nSeries) = CType(p_Curves.Item(nSeries).NumberOfPoints, Short)
            totalBarCount = totalBarCount + TornadoBarRangeTypes(nSeries)
        Next

        totalBarCount = totalBarCount + NumberOfPoints - 1

        With p_TornadoInfo
            Dim theMin As Double = .MinValues(0)
            Dim theMax As Double = .MaxValues(0)
            For nx0 = 1 To .NumBars - 1
                If .MinValues(nx0) < theMin Then
                    theMin = .MinValues(nx0)
                End If
                If .MaxValues(nx0) > theMax Then
                    theMax = .MaxValues(nx0)
                End If
            Next nx0

            ReDim aBase(.NumBars - 1)
            ReDim aLengths(.NumBars - 1)
            ReDim aTopSegmentLengths(.NumBars - 1)
            ReDim aBottomSegmentLengths(.NumBars - 1)
            ReDim theBarRangeTypes(.NumBars - 1)

            ' Same three-way split and segment arithmetic as AddTornadoData, applied to each
            ' interleaved bar from the lows and highs TornadoMulti stored.
            For nx0 = 0 To .NumBars - 1
                dMin = .MinValues(nx0)
                dMax = .MaxValues(nx0)

                If (dMin < 0 And dMax < 0) Then
                    aLengths(nx0) = dMax
                    aTopSegmentLengths(nx0) = dMin - dMax
                    aBottomSegmentLengths(nx0) = 0
                    theBarRangeTypes(nx0) = TornadoBarRangeType.TornadoBarRangeNegative
                ElseIf (dMin <= 0 And dMax >= 0) Then
                    aLengths(nx0) = 0
                    aTopSegmentLengths(nx0) = dMin
                    aBottomSegmentLengths(nx0) = dMax
                    theBarRangeTypes(nx0) = TornadoBarRangeType.TornadoBarRangeCrossesZero
                Else
                    aLengths(nx0) = dMin
                    aTopSegmentLengths(nx0) = 0
                    aBottomSegmentLengths(nx0) = dMax - dMin
                    theBarRangeTypes(nx0) = TornadoBarRangeType.TornadoBarRangePositive
                End If
            Next nx0

            .PutTornadoBarType(theBarRangeTypes)
        End With

        InputBarColor = p_Curves.Item(p_SeriesNumber).Color

        ' Creation order matters: base, spacer, then the two coloured series, which later code
        ' reaches as indexes 2 to 4.
        BaseSeries = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(BaseSeries, aBase)
        With BaseSeries
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
        End With

        ToMaxSeries = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(ToMaxSeries, aLengths)
        With ToMaxSeries
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.ColorIndex = Excel.XlColorIndex.xlColorIndexNone
        End With

        BottomSegmentSeries = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(BottomSegmentSeries, aTopSegmentLengths)
        With BottomSegmentSeries
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.Color = InputBarColor
        End With

        TopSegmentSeries = DirectCast(DirectCast(p_ExcelChart.SeriesCollection(), Excel.SeriesCollection).NewSeries(), Excel.Series)
        AddStaticSeriesData(TopSegmentSeries, aBottomSegmentLengths)
        With TopSegmentSeries
            .Border.LineStyle = Excel.XlLineStyle.xlLineStyleNone
            .Interior.Color = InputBarColor
        End With

        ToMaxSeries.ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        BottomSegmentSeries.ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)
        TopSegmentSeries.ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue)

        index = 0
        ' Maps each point and curve pair to its interleaved 1-based position, then writes that
        ' curve's texts on the segments ending at dMin and dMax, as in the single-curve builder.
        ' With 2 curves, point 3 of curve 1 is bar (3 − 1) × 2 + 1 = 5.
        For nPoint = 1 To NumberOfPoints

            For nSeries = 1 To NumberOfSeries
                indexOfMultSeries = (nPoint - 1) * NumberOfSeries + nSeries + index
                Select Case theBarRangeTypes(indexOfMultSeries - 1)
                    Case TornadoBarRangeType.TornadoBarRangeNegative
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = p_Curves.Item(nSeries - 1).TornadoDataLabelsLeft(nPoint - 1)
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = p_Curves.Item(nSeries - 1).TornadoDataLabelsRight(nPoint - 1)
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                    Case TornadoBarRangeType.TornadoBarRangeCrossesZero
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = p_Curves.Item(nSeries - 1).TornadoDataLabelsRight(nPoint - 1)
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = p_Curves.Item(nSeries - 1).TornadoDataLabelsLeft(nPoint - 1)
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                    Case TornadoBarRangeType.TornadoBarRangePositive
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = p_Curves.Item(nSeries - 1).TornadoDataLabelsRight(nPoint - 1)
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = p_Curves.Item(nSeries - 1).TornadoDataLabelsLeft(nPoint - 1)
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                End Select
            Next

            If (nPoint < NumberOfPoints) And False Then
                index = index + 1
                indexOfMultSeries = indexOfMultSeries + 1
                Select Case theBarRangeTypes(indexOfMultSeries - 1)
                    Case TornadoBarRangeType.TornadoBarRangeNegative
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                    Case TornadoBarRangeType.TornadoBarRangeCrossesZero
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                    Case TornadoBarRangeType.TornadoBarRangePositive
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                        CType(TopSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                        CType(ToMaxSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Position = Excel.XlDataLabelPosition.xlLabelPositionInsideEnd
                        CType(BottomSegmentSeries.Points(indexOfMultSeries), Excel.Point).DataLabel.Text = String.Empty
                End Select
            End If

        Next nPoint

        Dim BarColor As Color = p_Curves.Item(p_SeriesNumber).Color
        Dim ForegroundColor As Color = p_Graph.ChartForegroundColor
        Dim BackgroundColor As Color = p_Graph.ChartBackgroundColor
        Dim BestColor As Color = GetBestColor(ForegroundColor, BackgroundColor, BarColor)
        p_TornadoInfo.ForegroundlLabelColor = ForegroundColor
        p_TornadoInfo.NicelLabelColor = BestColor

        ' Labels are 8 point below 16 bars and 6 point from 16 bars up. For example, 5 curves × 3
        ' points = 15 bars gives 8, and 16 bars give 6. Other font attributes match the
        ' single-curve builder.
        For nBarNumber = 2 To 4
            With CType(CType(p_ExcelChart.SeriesCollection(nBarNumber), Excel.Series).DataLabels(Type.Missing), Excel.DataLabels).Font

                If p_TornadoInfo.NumBars < 16 Then
                    .Size = 8
                Else
                    .Size = 6
                End If
                .Strikethrough = CObj(False)
                .Superscript = CObj(False)
                .Subscript = CObj(False)
                .OutlineFont = CObj(False)
                .Shadow = CObj(False)
                .Underline = Excel.XlUnderlineStyle.xlUnderlineStyleNone
                .Color = CObj(ForegroundColor)
                .FontStyle = "Regular"
                .Name = "Arial"
            End With
        Next nBarNumber

        ' Series 3 and 4 are styled point by point, because adjacent bars belong to different
        ' curves. Each point takes its curve's colour, fill style and hatch through
        ' SetSeriesPointToFillOrTheme, plus a border in the chart foreground colour.
        For nBarNumber = 3 To 4
            index = 0
            For nPoint = 1 To NumberOfPoints

                For nSeries = 1 To NumberOfSeries
                    indexOfMultSeries = (nPoint - 1) * NumberOfSeries + nSeries + index
                    CType(CType(p_ExcelChart.SeriesCollection(nBarNumber), Excel.Series).Points(indexOfMultSeries), Excel.Point).Border.Color = p_Graph.ChartForegroundColor
                    SetSeriesPointToFillOrTheme(CType(CType(p_ExcelChart.SeriesCollection(nBarNumber), Excel.Series).Points(indexOfMultSeries), Excel.Point), _
                                                Graphing.GraphType.TornadoMultiGraph, nSeries, p_Curves.Item(nSeries - 1).Color, p_Curves.Item(nSeries - 1).FillStyle, _
                                                p_Curves.Item(nSeries - 1).HatchStyle)
                Next nSeries
                If (nPoint < NumberOfPoints) And False Then
                    index = index + 1
                    indexOfMultSeries = indexOfMultSeries + 1
                End If
            Next nPoint
        Next nBarNumber

        ' Bar 1 at the top and value axis at the bottom, as in the other builders.
        Dim XAxis As Excel.Axis
        XAxis = CType(p_ExcelChart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
        p_ExcelChart.HasAxis(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary) = True
        With XAxis
            .ReversePlotOrder = True
            .Crosses = Excel.XlAxisCrosses.xlAxisCrossesMaximum
        End With

        ' Gap widths: 150, 100 and 50 for 1 to 3 bars, and 40 beyond. With interleaving, NumBars
        ' counts every curve's bar.
        With CType(p_ExcelChart.ChartGroups(1), Excel.ChartGroup)
            Select Case p_TornadoInfo.NumBars
                Case Is = 1
                    .GapWidth = 150
                Case Is = 2
                    .GapWidth = 100
                Case Is = 3
                    .GapWidth = 50
                Case Else
                    .GapWidth = 40
            End Select
        End With

    End Sub

    '
    '   Name:           AddStaticSeriesData
    '   Purpose:        Add tornado static series data
    '   Inputs:
    '       p_theSeries     - Excel series
    '       p_theData       - Tornado data
    '   Return values:
    '       none
    '
    Private Sub AddStaticSeriesData(ByVal p_theSeries As Excel.Series, ByVal p_theData() As Double)
        Dim bERR As Boolean
        Dim theSeriesString As String = String.Empty
        Dim i As Integer
        Dim X As String = String.Empty
        Dim Y As String = String.Empty

        ' Rejects a null series, an empty array, an array that is not one-dimensional, or more
        ' than 64 values, before touching the chart.
        If p_theSeries Is Nothing Then Throw New ArgumentNullException("theSeries")
        If p_theData.Length = 0 Then Throw New ArgumentException("theData")
        If p_theData.Rank <> 1 Then Throw New ArgumentException("theData")
        If p_theData.Length > 64 Then Throw New ArgumentException("theData")

        ' First tries to assign the array directly as the series values. Errors are caught only
        ' for that one assignment and recorded in bERR.
        On Error Resume Next

        p_theSeries.Values = p_theData
        If Err.Number <> 0 Then bERR = True

        On Error GoTo 0

        ' Fallback: builds a comma-separated literal, choosing for each value the shorter of its
        ' plain text and its scientific form; on equal length the scientific form wins. For
        ' 1234567.891 the plain text (11 characters) beats 1.23456789E+6 (13 characters).
        If bERR Then
            For i = LBound(p_theData) To UBound(p_theData)
                If i > 0 Then theSeriesString = theSeriesString & ","
                X = CStr(p_theData(i))
                Y = Format(p_theData(i), "#.########E+0")
                If Len(X) < Len(Y) Then
                    theSeriesString = theSeriesString & X
                Else
                    theSeriesString = theSeriesString & Y
                End If
            Next
            p_theSeries.Values = theSeriesString
        End If

    End Sub


    Public Sub ResetPlotArea(ByVal p_Chart As ExcelChart)
        Dim parentChart As ExcelChart

        ' Clears the plot-area formatting through the helper, then strips both primary axes.
        ' Gridlines, title and tick-label font autoscaling are switched off before each axis is
        ' hidden.
        DTXMgr.PlotArea_ClearFormats(p_Chart)
        parentChart = p_Chart

        With parentChart
            ' Errors are ignored for the rest of the method, so a chart without an axis or axis
            ' title still has the remaining steps applied, down to hiding the legend and title.
            On Error Resume Next
            Dim oTempAxis As Excel.Axis
            oTempAxis = CType(p_Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
            oTempAxis.HasMajorGridlines = False
            oTempAxis.HasMinorGridlines = False
            oTempAxis.AxisTitle.AutoScaleFont = False
            oTempAxis.TickLabels.AutoScaleFont = False
            oTempAxis = Nothing
            parentChart.HasAxis(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary) = False
            On Error Resume Next

            On Error Resume Next
            Dim oTempYAxis As Excel.Axis
            oTempYAxis = CType(p_Chart.Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
            oTempYAxis.HasMajorGridlines = False
            oTempYAxis.HasMinorGridlines = False
            oTempYAxis.AxisTitle.AutoScaleFont = False
            oTempYAxis.TickLabels.AutoScaleFont = False
            oTempYAxis = Nothing
            parentChart.HasAxis(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary) = False

            On Error Resume Next
            parentChart.HasLegend = False
            parentChart.HasTitle = False

        End With

    End Sub


    Public Function AddTornadoYAxis(ByVal barLabelRange As ExcelRange, ByVal p_Chart As ExcelChart) As Excel.Axis
        If barLabelRange Is Nothing Then Throw New ArgumentNullException("barLabelRange")

        ' Any existing category axis is deleted and a fresh one is added, so earlier axis
        ' formatting does not carry over. The delete is trapped because the axis may not exist.
        On Error Resume Next
        CType(p_Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis).Delete()
        On Error GoTo 0
        p_Chart.HasAxis(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary) = True
        Dim axis As Excel.Axis = CType(p_Chart.Axes(Excel.XlAxisType.xlCategory, Excel.XlAxisGroup.xlPrimary), Excel.Axis)
        With axis
            .MajorTickMark = Excel.XlTickMark.xlTickMarkNone
            .MinorTickMark = Excel.XlTickMark.xlTickMarkNone
            ' Bar names come from the given sheet range. Labels use a fixed 8-point font, sit at
            ' the low end of the axis and stay horizontal. The new axis is returned for further
            ' changes.
            .CategoryNames = barLabelRange
            .TickLabels.AutoScaleFont = False
            .TickLabels.Font.Size = 8
            .TickLabelPosition = Excel.XlTickLabelPosition.xlTickLabelPositionLow
            .TickLabels.Orientation = Excel.XlTickLabelOrientation.xlTickLabelOrientationHorizontal
        End With
        Return axis
    End Function

End Module
