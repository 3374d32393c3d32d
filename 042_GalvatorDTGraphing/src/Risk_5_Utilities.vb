' Styles Excel charts through Office interop, using a graph model that carries titles, axes,
' curves, delimiters and markers. A caller that already holds a chart can use AddRiskChart5 for
' titles, AddSeries5 for data series and SetAxisMinAndMax for scales and labels. The delimiter,
' marker and quadrant routines then append extra scatter series whose points carry labels and
' error bars. Most routines reach the series they just added through
' SeriesCollection(SeriesCollection.Count), so nothing else may add a series while one of them
' runs. Many Excel property writes sit under On Error Resume Next, so a rejected setting keeps
' Excel's default and drawing goes on. The remaining functions map the model's enumerations to
' Excel's and draw small bitmaps in the temp folder that are used as picture fills.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.IO
Imports System.Drawing.Drawing2D
Imports System.Reflection

Module Risk_5_Utilities

    ''' <summary>
    ''' Gradient style codes kept as Short values that match the same-named members of the Office
    ''' gradient style enumeration. The fill helpers at the end of this module use the Office
    ''' enumeration itself.
    ''' </summary>
    Public Const msoGradientDiagonalDown As Short = 4

    Public Const msoGradientDiagonalUp As Short = 3

    Public Const msoGradientFromCenter As Short = 7

    Public Const msoGradientFromCorner As Short = 5

    Public Const msoGradientFromTitle As Short = 6

    Public Const msoGradientHorizontal As Short = 1

    Public Const msoGradientMixed As Short = -2

    Public Const msoGradientVertical As Short = 2

    ''' <summary>
    ''' Default row and column counts kept as Short constants. At 2500, the big-data row count is
    ''' the largest of them, well inside the Short range.
    ''' </summary>
    Public Const defaultRowsHigh As Short = 31
    Public Const defaultColumnsWide As Short = 12
    Public Const defaultDelimitersColumns As Short = 2
    Public Const defaultMarkerColumns As Short = 2
    Public Const defaultExtraColumns As Short = 0
    Public Const defaultRowsToBigData As Short = 2500
    Public Const defaultColumnsToBigData As Short = 0

    '***************************************************
    ' Logging constants used to generate the filenames
    '***************************************************
    Public Const LOG_FILENAME = "PalGraphInExcel8.log"
    Public Const LOG_TRIGGER_FILE_NAME_GALVATOR_TEMP_FOLDER = "GalvatorLoggingDetail.txt"
    Public Const LOG_TRIGGER_FILE_NAME_TEMP_FOLDER = "GalvatorGraphInExcelLoggingDetail.txt"
    Public Const LOG_TRIGGER_FILE_NAME_GALVATOR_FOLDER = "PalGraphInExcelLoggingDetail.txt"
    Public Const LOG_TECH_SUPPORT_PREFIX = "TECH SUPPORT"
    Public Const LOG_DEVELOPMENT_PREFIX = "DEVELOPMENT"

    '*************************************************************
    ' Add any additional constants previously in chartc.bas below
    '*************************************************************

    Public Const c_AlmostZero As Double = 1E-200

    ' Given a zero index array, finds the element requested
    Public Function ArrayDouble(p_Array() As Double, p_Index As Integer, Optional p_FunctionName As String = "Function") As Double

        ' Returns the element at p_Index once it passes the LBound and UBound checks below. An
        ' out-of-range index throws ArgumentException, and its message begins with p_FunctionName
        ' so the caller shows up in the error. For example, a three-element array has bounds 0 to
        ' 2, so index 3 raises "<name> index above range" and index -1 raises "<name> index below
        ' range".
        ArrayDouble = 0.0

        On Error Resume Next
        If Err.Number <> 0 Then
            Throw New ArgumentException(String.Format("{0} not initialized", p_FunctionName))
        Else
            ' Normal error handling is turned back on before the range checks, so each Throw below
            ' leaves the method and reaches the caller instead of being resumed past.
            On Error GoTo 0
            If p_Index < LBound(p_Array) Then
                Throw New ArgumentException(String.Format("{0} index below range", p_FunctionName))
            ElseIf p_Index > UBound(p_Array) Then
                Throw New ArgumentException(String.Format("{0} index above range", p_FunctionName))
            Else
                ArrayDouble = p_Array(p_Index)
            End If
        End If

    End Function

    ' Given a zero index array, finds the element requested
    Public Function ArrayString(p_Array() As String, p_Index As Integer, Optional p_FunctionName As String = "Function") As String

        ' Same bounds checks as ArrayDouble, written as two separate Ifs. Each Throw leaves the
        ' method, so the element is read only when the index passes both checks.
        ArrayString = String.Empty

        On Error Resume Next
        If Err.Number <> 0 Then
            Throw New ArgumentException(String.Format("{0} not initialized", p_FunctionName))
        Else
            On Error GoTo 0
            ' With zero-based arrays LBound is 0, so a negative index fails here and the error
            ' message names the calling function.
            If p_Index < LBound(p_Array) Then
                Throw New ArgumentException(String.Format("{0} index below range", p_FunctionName))
            End If

            If p_Index > UBound(p_Array) Then
                Throw New ArgumentException(String.Format("{0} index above range", p_FunctionName))
            End If

            ArrayString = p_Array(p_Index)
        End If

    End Function

    ' Given a zero index array, finds the element requested
    Public Function ArrayLong(p_Array() As Integer, p_Index As Integer, Optional p_FunctionName As String = "Function") As Integer

        ' Integer-array version of ArrayDouble, with the same bounds checks and the same message
        ' wording built from p_FunctionName.
        ArrayLong = 0

        On Error Resume Next
        If Err.Number <> 0 Then
            Throw New ArgumentException(String.Format("{0} not initialized", p_FunctionName))
        Else
            On Error GoTo 0
            If p_Index < LBound(p_Array) Then
                Throw New ArgumentException(String.Format("{0} index below range", p_FunctionName))
            ElseIf p_Index > UBound(p_Array) Then
                Throw New ArgumentException(String.Format("{0} index above range", p_FunctionName))
            Else
                ArrayLong = p_Array(p_Index)
            End If
        End If

    End Function

    '===========================================================================
    ' Sets up general graph color attributes
    '===========================================================================
    Sub SetGraphColor(p_Chart As Chart, p_Graph As PXGGraph)

        ' Takes the chart-area background from the model and sets the plot-area color through the
        ' helper. It then hides the plot-area outline with msoFalse and gives the chart-area
        ' outline a weight of 0.75 points.
        p_Chart.ChartArea.Interior.Color = p_Graph.ChartBackgroundColor
        XLUtil.XLChartInExcelHelper.PlotArea_Interior_SetColor(p_Chart, p_Graph.ChartPlotAreaColor)
        XLUtil.XLChartInExcelHelper.PlotArea_Format_SetLineVisiblility(p_Chart, Microsoft.Office.Core.MsoTriState.msoFalse)
        p_Chart.ChartArea.Format.Line.Weight = 0.75

    End Sub

    '===========================================================================
    ' Adds a series to the chart
    '   The series range of y values is define by the specified range
    '===========================================================================
    Sub AddSeries5(p_FillorOutlineMode As Short, yRangeType As Range, xRangeType As Range, p_Graph As PXGGraph, p_Curves As PXGCurves, p_SeriesNumber As Integer, p_ExcelChart As Chart, Optional p_SeriesName As String = "")
        ' Appends a series built from yRangeType, then sets its chart type, X values and look from
        ' the graph and from the curve at p_SeriesNumber. Every later access goes through
        ' SeriesCollection(Count), the series just added here, so the styling always lands on that
        ' series.
        Dim YSeries As Object
        Dim BorderSeries As Object

        p_ExcelChart.Refresh()

        ' Add empty series to SeriesCollection
        p_ExcelChart.SeriesCollection().Add(yRangeType, Missing.Value, Missing.Value, Missing.Value, Missing.Value)

        ' Naming is best effort, so a failed assignment is ignored. A non-empty p_SeriesName works
        ' only as a switch, because the series is always named "fill" and never takes the passed
        ' text.
        On Error Resume Next
        If p_ExcelChart.SeriesCollection.Count > 0 Then
            If p_SeriesName <> String.Empty Then
                p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Name = "fill"
            End If
        End If
        On Error GoTo 0

        ' Get reference to newly added series from the collection
        p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Type = p_Graph.XLChartType
        ' X values are bound for curves drawn as DiscreteLine, Histogram, Staircase or XY, and
        ' again below for tornado, scatter and line graphs. Other series keep Excel's default
        ' category positions. Setting XValues twice for the same series gives the same result,
        ' since the same range is used each time.
        If p_Curves.Item(p_SeriesNumber).DrawingType = DrawingType.DiscreteLine Or p_Curves.Item(p_SeriesNumber).DrawingType = DrawingType.Histogram Or p_Curves.Item(p_SeriesNumber).DrawingType = DrawingType.Staircase Or p_Curves.Item(p_SeriesNumber).DrawingType = DrawingType.XY Then
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).XValues = xRangeType
        End If
        If p_Graph.GraphType = GraphType.TornadoGraph Then
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).XValues = xRangeType
        End If

        If p_Graph.GraphType = GraphType.ScatterGraph Then
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).XValues = xRangeType
        End If

        If p_Graph.GraphType = GraphType.LineGraph Then
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).XValues = xRangeType
        End If

        ' The styling branch depends on the Excel chart type code in the graph model. Code 2 gets
        ' a solid interior in the curve color and a thin, continuous black border. The two XY
        ' scatter types get line styling. Any other type is left as Excel drew it.
        Select Case p_Graph.XLChartType
            Case 2
                YSeries = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)
                YSeries.Interior.Color = p_Curves.Item(p_SeriesNumber).Color
                BorderSeries = YSeries.Border
                BorderSeries.Color = Color.Black
                BorderSeries.LineStyle = XlLineStyle.xlContinuous
                BorderSeries.Weight = XlBorderWeight.xlThin
                BorderSeries = Nothing
                YSeries = Nothing

            ' Scatter series go on the primary axis group, with unsmoothed, thick lines. If
            ' p_FillorOutlineMode is 0 or the curve's drawing style is Line, the border takes the
            ' curve color. Otherwise the line gets the curve color as a COM RGB integer, a weight
            ' of 2.75 points and 75 percent transparency.
            Case XlChartType.xlXYScatter, XlChartType.xlXYScatterLinesNoMarkers
                p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).AxisGroup = XlAxisGroup.xlPrimary
                BorderSeries = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)
                BorderSeries.Smooth = False
                BorderSeries.Border.Weight = XlBorderWeight.xlThick

                If p_FillorOutlineMode = 0 Then 'do not change to rgb
                    ' DistributionGraph and the series number are passed only to satisfy the
                    ' helper's signature. SetSeriesToBorderColorOrTheme uses nothing but the color
                    ' argument.
                    SetSeriesToBorderColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.DistributionGraph, p_SeriesNumber, p_Curves.Item(p_SeriesNumber).Color)
                ElseIf p_Curves.Item(p_SeriesNumber).DrawingStyle = DrawingStyle.Line Then 'do not change to rgb
                    SetSeriesToBorderColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.DistributionGraph, p_SeriesNumber, p_Curves.Item(p_SeriesNumber).Color)
                Else
                    ' Setting Filled, Etc - use set Line color for Overlaying graph
                    With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)
                        .Format.Line.ForeColor.RGB = Core.ColorUtil.ColorToCOMRGBInteger(p_Curves.Item(p_SeriesNumber).Color, False)
                        .Format.Line.Weight = 2.75
                        .Format.Line.Transparency = 0.75
                    End With
                End If
                ' Markers are turned off after all the line styling, so the scatter series appears
                ' as a line with no points.
                BorderSeries.MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
                BorderSeries = Nothing
        End Select

    End Sub

    '====================================================================
    '  Sets up the general attributes of the chart
    '   - Adds the main title and legend
    '   - Adds the x and y axis titles
    '====================================================================
    Sub AddRiskChart5(p_ExcelChart As Chart, p_ChartType As Integer, p_ChartTitle As PXGTitle, p_CategoryTitle As PXGTitle, p_ValuesTitle As PXGTitle, p_Labels As Short, Optional p_DisplayXAxis As Boolean = True, Optional p_DisplayYAxis As Boolean = True)
        ' Sets the chart title, the two axis titles and the legend font. HasTitle is switched on
        ' only when MainText is not empty. A chart that already has a title keeps it and is
        ' restyled in the next block, even when MainText is empty.
        With p_ExcelChart

            ' Add chart title
            If p_ChartTitle.MainText <> String.Empty Then
                .HasTitle = True
                .ChartTitle.Characters.Text = p_ChartTitle.MainText
            End If
        End With

        ' Set all characteristics of main title
        If p_ExcelChart.HasTitle = True Then
            ' A title is present but neither display flag is set, so its text is blanked instead
            ' of HasTitle being turned off. The title object remains on the chart with no visible
            ' text.
            If p_ChartTitle.DisplayMainText = True Or p_ChartTitle.DisplayDescriptionText = True Then
                SetTitle(p_ExcelChart.ChartTitle, p_ChartTitle)
            Else
                p_ExcelChart.ChartTitle.Text = String.Empty
            End If
        End If

        ' Set all characteristics of y axis title
        If (p_ValuesTitle.DisplayMainText = True Or p_ValuesTitle.DisplayDescriptionText = True) And p_DisplayYAxis = True Then
            ' The value-axis title appears only when a display flag asks for it and p_DisplayYAxis
            ' is True. SetAxisTitle builds the combined text, styles it, and may shorten or drop
            ' the description.
            p_ExcelChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary).HasTitle = True
            SetAxisTitle(p_ExcelChart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary).AxisTitle, p_ValuesTitle)
        End If

        ' Set all characteristics of x axis title
        If (p_CategoryTitle.DisplayMainText = True Or p_CategoryTitle.DisplayDescriptionText = True) And p_DisplayXAxis = True Then
            p_ExcelChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary).HasTitle = True
            SetAxisTitle(p_ExcelChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary).AxisTitle, p_CategoryTitle)
            ' After SetAxisTitle has sized and placed the category title, it is moved 5 points
            ' further down.
            With p_ExcelChart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary).AxisTitle
                .Top = .Top + 5
            End With
        End If

        ' Set characteristics of legend
        If p_ExcelChart.HasLegend = True Then
            ' The legend font is fixed at 8 points when a legend exists; none of the model's fonts
            ' is used for it.
            XLUtil.XLChartInExcelHelper.Legend_SetLegend_FontSize(p_ExcelChart, 8)
        End If
    End Sub


    ' Chart Title Font is handled by MainFont, the DescriptionFont does not make much sense.
    '  so use MainFont for both Main and Description.
    Private Sub SetTitle(p_Title As ChartTitle, p_PXGTitle As PXGTitle)
        ' Builds the text as MainText, a line feed, then DescriptionText, applies MainFont to all
        ' of it and DescriptionFont to the description part. A description that is empty or a
        ' single space counts as absent, and then only MainText is set. Example: MainText "Cost"
        ' (4 characters) and DescriptionText "USD" give "Cost" LF "USD", 8 characters, and the
        ' description range is Characters(6, 3).
        Dim strMain As String
        Dim LenMain, lenDesc As Integer
        Dim DescriptionExists As Boolean

        ' Complete string is MainText and DescriptionText with newline separating the two
        strMain = String.Empty
        LenMain = Len(p_PXGTitle.MainText)
        lenDesc = Len(p_PXGTitle.DescriptionText)
        If lenDesc > 0 And p_PXGTitle.DescriptionText <> " " Then DescriptionExists = True
        strMain = p_PXGTitle.MainText
        If DescriptionExists = True Then
            strMain = $"{strMain}{vbLf}{p_PXGTitle.DescriptionText}"
        End If

        ' Set font size using combination of MainFont and DescriptionFont
        Dim FontSize As Single
        FontSize = p_PXGTitle.MainFont.Size
        If DescriptionExists = True Then
            FontSize = (FontSize + p_PXGTitle.DescriptionFont.Size) / 2
        End If

        With p_Title

            ' Set main title text
            .Characters().Text = strMain

            ' Set characteristics of main title
            .Font.Bold = p_PXGTitle.MainFont.Bold
            .Font.Italic = p_PXGTitle.MainFont.Italic
            .Font.Underline = p_PXGTitle.MainFont.Underline
            .Font.Strikethrough = p_PXGTitle.MainFont.Strikethrough
            .Font.Size = p_PXGTitle.MainFont.Size
            .Font.Name = p_PXGTitle.MainFont.Name
            .Font.Color = p_PXGTitle.MainFont.Color

            ' Set characteristics of the description text. Description text is partly in main title and partly
            '  in axis titles. make description the same of all.
            If DescriptionExists Then
                ' Characters is 1-based, so LenMain + 2 skips the main text and the one-character
                ' line feed to reach the first description character. With a 4-character main text
                ' the description starts at position 6.
                With .Characters(LenMain + 2, lenDesc)
                    .Font.Bold = p_PXGTitle.DescriptionFont.Bold
                    .Font.Italic = p_PXGTitle.DescriptionFont.Italic
                    .Font.Underline = p_PXGTitle.DescriptionFont.Underline
                    .Font.Strikethrough = p_PXGTitle.DescriptionFont.Strikethrough
                    .Font.Size = p_PXGTitle.DescriptionFont.Size
                    .Font.Name = p_PXGTitle.DescriptionFont.Name
                    .Font.Color = p_PXGTitle.DescriptionFont.Color
                End With
            End If
        End With
        On Error GoTo 0
    End Sub

    ' Axis Title Font is handled by MainFont, the DescriptionFont does not make much sense.
    '  so use MainFont for both Main and Description.
    Private Sub SetAxisTitle(p_Title As AxisTitle, p_PXGTitle As PXGTitle)
        ' Works like SetTitle but keeps to axis-title length limits, copes with an empty main
        ' text, and turns the axis title on only when there is text to show. When the combined
        ' text is too long it clears DescriptionText on the passed model object, so the caller's
        ' title loses its description for later use as well.
        Dim strMain As String
        Dim LenMain, lenDesc As Integer
        Dim DescriptionExists As Boolean

        ' Complete string is MainText and DescriptionText with newline separating the two
        strMain = String.Empty
        LenMain = Len(p_PXGTitle.MainText)
        lenDesc = Len(p_PXGTitle.DescriptionText)
        If lenDesc > 0 And p_PXGTitle.DescriptionText <> " " Then DescriptionExists = True
        strMain = p_PXGTitle.MainText

        ' Truncating the advanced title since a string with more than 255 character cannot be set as the axis title 
        If Len(strMain) > 255 Then
            strMain = Left(strMain, 255)
            LenMain = Len(strMain)
        End If

        If DescriptionExists Then
            ' The description is dropped when main text plus description would pass 253
            ' characters, which leaves room for the line feed within the 255 limit. Example: a
            ' 200-character main text and a 60-character description total 260, so only the main
            ' text is shown.
            If (Len(strMain) + Len(p_PXGTitle.DescriptionText)) > 253 Then
                p_PXGTitle.DescriptionText = String.Empty
                LenMain = Len(strMain)
                lenDesc = 0
                DescriptionExists = False
            End If
            ' With no main text, the description is shown alone and gets no leading line feed.
            ' Without the ElseIf, an empty main text would leave strMain empty and no title would
            ' be set.
            If DescriptionExists And LenMain > 0 Then
                strMain = $"{strMain}{vbLf}{p_PXGTitle.DescriptionText}"
            ElseIf LenMain = 0 Then
                strMain = p_PXGTitle.DescriptionText

            End If
        End If

        If strMain <> String.Empty Then
            ' The parent of an axis title is its axis, so this turns the axis title on only after
            ' non-empty text has been built.
            p_Title.Parent.HasTitle = True

            ' Set font size using combination of MainFont and DescriptionFont
            Dim FontSize As Single
            FontSize = p_PXGTitle.MainFont.Size
            If DescriptionExists = True Then
                FontSize = (FontSize + p_PXGTitle.DescriptionFont.Size) / 2
            End If

            With p_Title

                ' Set main title text
                .Characters().Text = strMain

                ' Set characteristics of main title
                .Font.Bold = p_PXGTitle.MainFont.Bold
                .Font.Italic = p_PXGTitle.MainFont.Italic
                .Font.Underline = p_PXGTitle.MainFont.Underline
                .Font.Strikethrough = p_PXGTitle.MainFont.Strikethrough
                .Font.Size = p_PXGTitle.MainFont.Size

                .Font.Name = p_PXGTitle.MainFont.Name
                .Font.Color = p_PXGTitle.MainFont.Color

                ' Set characteristics of the description text. Description text is partly in main title and partly
                '  in axis titles. make description the same of all.
                If DescriptionExists = True Then
                    ' With no main text, the description begins at character 1, and LenMain = -1
                    ' makes LenMain + 2 equal 1. Otherwise LenMain + 2 skips the main text and the
                    ' line feed; a 10-character main text puts the description start at 12.
                    If LenMain <= 0 Then LenMain = -1
                    With .Characters(LenMain + 2, lenDesc)
                        .Font.Bold = p_PXGTitle.DescriptionFont.Bold
                        .Font.Italic = p_PXGTitle.DescriptionFont.Italic
                        .Font.Underline = p_PXGTitle.DescriptionFont.Underline
                        .Font.Strikethrough = p_PXGTitle.DescriptionFont.Strikethrough
                        .Font.Size = p_PXGTitle.DescriptionFont.Size
                        .Font.Name = p_PXGTitle.DescriptionFont.Name
                        .Font.Color = p_PXGTitle.DescriptionFont.Color
                    End With
                End If
            End With


        End If
    End Sub

    '===========================================================================
    '   set Tick Label Font entire axis
    '===========================================================================
    Sub SetTickLabels(p_Labels As Axis, p_PXGFont As PXGFont, Optional p_PXGAxis As PXGAxis = Nothing)
        ' Copies each font property from p_PXGFont onto the axis tick labels. If p_PXGAxis is
        ' given and date-scaled, its DateFormat also becomes the label number format. When
        ' p_PXGAxis is omitted the existing number format is left alone.
        With p_Labels.TickLabels

            ' Set characteristics of tick labels
            .Font.Bold = p_PXGFont.Bold
            .Font.Italic = p_PXGFont.Italic
            .Font.Underline = p_PXGFont.Underline
            .Font.Strikethrough = p_PXGFont.Strikethrough
            .Font.Size = p_PXGFont.Size
            .Font.Name = p_PXGFont.Name
            .Font.Color = p_PXGFont.Color
            If p_PXGAxis IsNot Nothing Then
                If p_PXGAxis.DateScaling = True Then
                    .NumberFormat = p_PXGAxis.DateFormat
                End If
            End If

        End With
    End Sub

    ''' <summary>
    ''' Three layouts are handled here. Tornado graphs, in the last Else, use the value axis as the
    ''' horizontal one and drive it from XAxis. Summary trend graphs take one of two category-axis
    ''' branches, picked by TrendProfileWithOverlays. All other graphs format the primary category
    ''' axis from XAxis, then every non-tornado graph formats the value axis from YAxis, may format
    ''' the secondary value axis, and sets where the axes cross.
    ''' </summary>
    Sub SetAxisMinAndMax(p_Chart As Chart, p_Graph As PXGGraph)
        If p_Graph.GraphType <> GraphType.TornadoGraph And p_Graph.GraphType <> GraphType.TornadoMultiGraph Then
            If p_Graph.GraphType <> GraphType.SummaryTrendGraph Then
                ' Lets use the Auto Min
                '  is the user set the max and min, this sets it right.
                ' then we can get the default tick spacing for other graphs
                '  then we need to add the yAxISXTics 
                With p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary)
                    ' Summary box-whisker graphs keep Excel's automatic category scale and tick
                    ' spacing. Only the gridline, tick-label, border and orientation settings
                    ' below apply to them.
                    If p_Graph.GraphType <> GraphType.SummaryBoxWhiskerGraph Then
                        ' Min and Max are applied only when Min < Max. Equal or reversed limits
                        ' leave Excel's automatic scale in place.
                        If p_Graph.XAxis.Min < p_Graph.XAxis.Max Then
                            .MinimumScale = p_Graph.XAxis.Min
                            .MaximumScale = p_Graph.XAxis.Max
                        End If
                        .MinorUnitIsAuto = True 'No minor tickmarks for category axis
                        If p_Graph.XAxis.LogScale = False And p_Graph.XAxis.Min < p_Graph.XAxis.Max Then
                            ' The major unit splits the span into NumberOfTicks - 1 gaps, so
                            ' exactly NumberOfTicks ticks fall on round positions. Example: Min 0,
                            ' Max 100 and 5 ticks give a unit of 25, with ticks at 0, 25, 50, 75
                            ' and 100. Log scales and invalid ranges fall back to automatic units.
                            .MajorUnit = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / (p_Graph.XAxis.NumberOfTicks - 1)
                        Else
                            .MajorUnitIsAuto = True ' Tick mark marking is automatic
                        End If
                    End If
                    .HasMajorGridlines = p_Graph.XAxis.DisplayGridlines
                    If .HasMajorGridlines = True Then
                        ' Each gridline this routine turns on gets palette ColorIndex 15, so X and
                        ' Y gridlines match.
                        .MajorGridlines.Border.ColorIndex = 15
                    End If

                    If p_Graph.XAxis.IsScaling = True Then

                    End If

                    ' Tick labels need both DisplayTickLabels and Display. Otherwise the labels
                    ' and both kinds of tick mark are removed, while the axis line stays unless
                    ' Display is False.
                    If p_Graph.XAxis.DisplayTickLabels = True And p_Graph.XAxis.Display = True Then
                        .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNextToAxis
                        .TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationUpward
                    Else
                        .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
                        .MajorTickMark = XlTickMark.xlTickMarkNone
                        .MinorTickMark = XlTickMark.xlTickMarkNone
                    End If

                    If p_Graph.XAxis.Display = True Then
                    Else
                        ' A hidden axis keeps its scale and gridlines and loses only its line.
                        .Border.LineStyle = Excel.Constants.xlNone
                    End If

                    ' This runs after the upward orientation set above, so a forced horizontal
                    ' setting always wins.
                    If p_Graph.XAxis.ForceXTickLabelHorizontal = True Then
                        .TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationHorizontal
                    End If
                End With
            ElseIf p_Graph.TrendProfileWithOverlays = False Then
                ' Summary trend graph without overlays. Errors are ignored in this branch. The X
                ' range goes on the secondary category axis, while tick spacing, gridlines and
                ' labels go on the primary one. If the chart has no secondary category axis, the
                ' scale assignment fails without a message and the primary settings still apply.
                On Error Resume Next
                With p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlSecondary)
                    If p_Graph.XAxis.Min < p_Graph.XAxis.Max Then
                        .MinimumScale = p_Graph.XAxis.Min
                        .MaximumScale = p_Graph.XAxis.Max
                    End If
                End With

                With p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary)
                    .MinorUnitIsAuto = True
                    If p_Graph.XAxis.LogScale = False Then
                        ' There is no Min < Max guard here, unlike the general branch. A unit that
                        ' Excel rejects is skipped by the error handler set for this branch.
                        .MajorUnit = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / (p_Graph.XAxis.NumberOfTicks - 1)
                    Else
                        .MajorUnitIsAuto = True
                    End If
                    .HasMajorGridlines = p_Graph.XAxis.DisplayGridlines
                    If .HasMajorGridlines = True Then
                        .MajorGridlines.Border.ColorIndex = 15
                    End If

                    If p_Graph.XAxis.DisplayTickLabels = True And p_Graph.XAxis.Display = True Then
                        .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNextToAxis
                        .TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationUpward
                    Else
                        .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
                        .MajorTickMark = XlTickMark.xlTickMarkNone
                        .MinorTickMark = XlTickMark.xlTickMarkNone
                    End If

                    If p_Graph.XAxis.Display = True Then
                    Else
                        .Border.LineStyle = Excel.Constants.xlNone
                    End If

                    If p_Graph.XAxis.ForceXTickLabelHorizontal = True Then
                        .TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationHorizontal
                    End If
                End With
                On Error GoTo 0
            Else
                ' Summary trend graph with overlays. Only the primary category axis is formatted,
                ' and its limits stay on Excel's automatic scale because no Min or Max is assigned
                ' in this branch.
                On Error Resume Next
                With p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary)
                    .MinorUnitIsAuto = True
                    If p_Graph.XAxis.LogScale = False Then
                        .MajorUnit = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / (p_Graph.XAxis.NumberOfTicks - 1)
                    Else
                        .MajorUnitIsAuto = True
                    End If
                    .HasMajorGridlines = p_Graph.XAxis.DisplayGridlines
                    If .HasMajorGridlines = True Then
                        .MajorGridlines.Border.ColorIndex = 15
                    End If
                    If p_Graph.XAxis.IsScaling = True Then

                    End If
                    If p_Graph.XAxis.DisplayTickLabels = True And p_Graph.XAxis.Display = True Then
                        .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNextToAxis
                        .TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationUpward
                    Else
                        .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
                        .MajorTickMark = XlTickMark.xlTickMarkNone
                        .MinorTickMark = XlTickMark.xlTickMarkNone
                    End If

                    If p_Graph.XAxis.Display = True Then
                    Else
                        .Border.LineStyle = Excel.Constants.xlNone
                    End If

                    If p_Graph.XAxis.ForceXTickLabelHorizontal = True Then
                        .TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationHorizontal
                    End If
                End With
                On Error GoTo 0
            End If

            '-------------------------------------------------------------------------------------------
            ' Y axis min and max values for y tick marks.

            ' if the graph is linear scale, then we have set the ticks ourself for the Graph
            '   which are the exact values for the tick marks on the y axis
            ' if the graph is log scale, then we don't know where the tick marks are going to be 
            '   and we let Excel select where to place them
            On Error Resume Next
            ' Range and unit are applied together, and only when Min < Max. The unit is rounded to
            ' seven decimals through Format and CDbl. Example: Min 0, Max 1 and 4 ticks give 1/3,
            ' stored as 0.3333333, so ticks fall at 0, 0.33, 0.67 and 1 on linear scales.
            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                If p_Graph.YAxis.Min < p_Graph.YAxis.Max Then
                    .MinimumScale = p_Graph.YAxis.Min
                    .MaximumScale = p_Graph.YAxis.Max
                    .MinorUnitIsAuto = True 'No minor tick marks for category axis
                    If p_Graph.YAxis.LogScale = False Then
                        .MajorUnit = CDbl(Format((p_Graph.YAxis.Max - p_Graph.YAxis.Min) / (p_Graph.YAxis.NumberOfTicks - 1), "0.0000000"))
                    Else
                        .MajorUnitIsAuto = True 'Tick mark marking is automatic
                    End If
                End If
                .HasMajorGridlines = p_Graph.YAxis.DisplayGridlines
                If .HasMajorGridlines = True Then
                    .MajorGridlines.Border.ColorIndex = 15
                End If

                If p_Graph.YAxis.IsScaling = True Then

                End If

                If p_Graph.YAxis.DisplayTickLabels = True And p_Graph.YAxis.Display = True Then
                    .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNextToAxis
                Else
                    .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
                    .MajorTickMark = XlTickMark.xlTickMarkNone
                    .MinorTickMark = XlTickMark.xlTickMarkNone
                End If

                If p_Graph.YAxis.Display = True Then
                Else
                    .Border.LineStyle = Excel.Constants.xlNone
                End If

            End With

            ' The secondary value axis is formatted only when overlays are drawn on it. Its range
            ' comes from YAxisSecondary, but the log-scale test reads the primary YAxis.LogScale.
            ' Its labels show percent with one decimal, so 0.25 appears as 25.0%.
            If p_Graph.YAxis.DisplayOverlayOnSecondary = True Then
                With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlSecondary)
                    If p_Graph.YAxisSecondary.Min < p_Graph.YAxisSecondary.Max Then
                        .MinimumScale = p_Graph.YAxisSecondary.Min
                        .MaximumScale = p_Graph.YAxisSecondary.Max
                        .MinorUnitIsAuto = True

                        If p_Graph.YAxis.LogScale = False Then
                            .MajorUnit = (p_Graph.YAxisSecondary.Max - p_Graph.YAxisSecondary.Min) / (p_Graph.YAxisSecondary.NumberOfTicks - 1)
                        Else
                            .MajorUnitIsAuto = True
                        End If

                    End If
                    ' Secondary gridlines are always off, so only the primary value-axis gridlines
                    ' are drawn.
                    .HasMajorGridlines = False
                    If p_Graph.YAxisSecondary.DisplayTickLabels = True And p_Graph.YAxisSecondary.Display = True Then
                        .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNextToAxis
                        .TickLabels.NumberFormat = "0.0%"
                    Else
                        .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
                        .MajorTickMark = XlTickMark.xlTickMarkNone
                        .MinorTickMark = XlTickMark.xlTickMarkNone
                    End If

                End With
            End If

            ' Setting axis position
            With p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary)
                ' The value axis is made to cross the X axis at XAxis.Min, and the X axis crosses
                ' the value axis at YAxis.Min. The axes meet at the lower-left corner of the set
                ' range, not at zero.
                .Crosses = XlAxisCrosses.xlAxisCrossesCustom
                .CrossesAt = p_Graph.XAxis.Min
            End With

            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                .Crosses = XlAxisCrosses.xlAxisCrossesCustom
                .CrossesAt = p_Graph.YAxis.Min
            End With
            ' Errors are raised normally again. The value-axis, secondary-axis and crossing
            ' settings above were all best effort.
            On Error GoTo 0
        Else

            ' Lets use the Auto Min
            '  is the user set the max and min, this sets it right.
            ' then we can get the default tick spacing for other graphs
            '  then we need to add the yAxISXTics 
            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                ' Tornado graphs: the value axis runs horizontally and carries the X range, with
                ' the same Min < Max guard and tick arithmetic as the category axis of other
                ' graphs.
                If p_Graph.XAxis.Min < p_Graph.XAxis.Max Then
                    .MinimumScale = p_Graph.XAxis.Min
                    .MaximumScale = p_Graph.XAxis.Max
                End If
                .MinorUnitIsAuto = True 'No minor tickmarks for category axis
                If p_Graph.XAxis.LogScale = False And p_Graph.XAxis.Min < p_Graph.XAxis.Max Then
                    .MajorUnit = (p_Graph.XAxis.Max - p_Graph.XAxis.Min) / (p_Graph.XAxis.NumberOfTicks - 1)
                Else
                    .MajorUnitIsAuto = True ' Tick mark marking is automatic
                End If
                .HasMajorGridlines = p_Graph.XAxis.DisplayGridlines
                If .HasMajorGridlines = True Then
                    .MajorGridlines.Border.ColorIndex = 15
                End If

                If p_Graph.XAxis.DisplayTickLabels = True And p_Graph.XAxis.Display = True Then
                    ' MakeVerticalLabelsForValueXAxisInExcel2007 turns the labels upward and
                    ' shrinks the plot area by the height the labels gain, so they stay inside the
                    ' chart.
                    MakeVerticalLabelsForValueXAxisInExcel2007(p_Chart, p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary))
                Else
                    .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
                    .MajorTickMark = XlTickMark.xlTickMarkNone
                    .MinorTickMark = XlTickMark.xlTickMarkNone
                End If

                If p_Graph.XAxis.Display = True Then
                Else
                    .Border.LineStyle = Excel.Constants.xlNone
                End If

            End With

            ' x axis tick labels
            With p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary)
                ' The tornado category axis holds the bar names and reads the YAxis flags. Its
                ' labels are drawn horizontally at the low end of the axis.
                .HasMajorGridlines = p_Graph.YAxis.DisplayGridlines
                If .HasMajorGridlines = True Then
                    .MajorGridlines.Border.ColorIndex = 15
                End If

                If p_Graph.YAxis.IsScaling = True Then

                End If

                If p_Graph.YAxis.DisplayTickLabels = True And p_Graph.YAxis.Display = True Then
                    .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionLow
                    .TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationHorizontal ' Changed the orientation from upward to horizontal
                Else
                    .TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
                    .MajorTickMark = XlTickMark.xlTickMarkNone
                    .MinorTickMark = XlTickMark.xlTickMarkNone
                End If

                If p_Graph.YAxis.Display = True Then
                Else
                    .Border.LineStyle = Excel.Constants.xlNone
                End If

            End With

            ' Setting axis position
            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                .Crosses = XlAxisCrosses.xlAxisCrossesCustom
                ' The category axis sits at value 0, so bars on either side start from zero rather
                ' than from XAxis.Min.
                .CrossesAt = 0
            End With
        End If
        ' Processes pending Windows Forms messages before returning, so the UI can repaint after
        ' the long run of chart calls.
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Sub SetDisplayUnitCustomOff(p_Chart As Chart, p_Graph As PXGGraph)
        ' Every error is ignored, so an axis that rejects a property keeps its old value. Only
        ' axes whose IsScaling flag is set are touched. Each gets DisplayUnit 0, a hidden unit
        ' label and ReversePlotOrder forced to False.
        On Error Resume Next
        If p_Graph.GraphType <> GraphType.TornadoGraph And p_Graph.GraphType <> GraphType.TornadoMultiGraph Then
            With p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary)
                If p_Graph.XAxis.IsScaling = True Then
                    .ReversePlotOrder = False ' We need to set this property again. It has been observed that the ReversePlotOrder is set to TRUE when the Y-axis field is set
                    .DisplayUnit = 0
                    .HasDisplayUnitLabel = False
                End If
            End With

            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                If p_Graph.YAxis.IsScaling = True Then
                    .ReversePlotOrder = False ' We need to set this property again. It has been observed that the ReversePlotOrder is set to TRUE when the X-axis field is set
                    .DisplayUnit = 0
                    .HasDisplayUnitLabel = False
                End If
            End With
        Else
            ' Tornado graphs: the horizontal value axis follows XAxis.IsScaling, and the category
            ' axis is left as it is.
            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                If p_Graph.XAxis.IsScaling = True Then
                    .ReversePlotOrder = False ' We need to set this property again. It has been observed that the ReversePlotOrder is set to TRUE when the Y-axis field is set
                    .DisplayUnit = 0
                    .HasDisplayUnitLabel = False
                End If
            End With
        End If
        ' DoEvents and Refresh together let Excel redraw with the new unit settings before the
        ' caller reads or changes the chart again.
        System.Windows.Forms.Application.DoEvents()
        p_Chart.Refresh()
    End Sub

    Sub SetDisplayUnitReset(p_Chart As Chart, p_Graph As PXGGraph)

        ' Restores the standard units: a scaled category axis shows thousands, a scaled value axis
        ' shows hundreds, and an unscaled axis gets DisplayUnit 0. Unit labels stay hidden. Errors
        ' are ignored throughout.
        On Error Resume Next
        If p_Graph.GraphType <> GraphType.TornadoGraph And p_Graph.GraphType <> GraphType.TornadoMultiGraph Then
            With p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary)
                If p_Graph.XAxis.IsScaling = True Then
                    .DisplayUnit = XlDisplayUnit.xlThousands
                    .HasDisplayUnitLabel = False
                Else
                    .DisplayUnit = 0
                End If
            End With

            ' the YAxis scaling relate to the Y axis line in Excel.
            ' it relates to the x axis line in the Radial Graph
            ' but you need to remember the value is populated on the X Axis
            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                If p_Graph.YAxis.IsScaling = True Then
                    .DisplayUnit = XlDisplayUnit.xlHundreds
                    .HasDisplayUnitLabel = False
                Else
                    .DisplayUnit = 0
                End If
            End With
        Else
            ' For tornado graphs the horizontal value axis uses the X-axis rule, thousands when
            ' scaling and 0 when not.
            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                If p_Graph.XAxis.IsScaling = True Then
                    .DisplayUnit = XlDisplayUnit.xlThousands
                    .HasDisplayUnitLabel = False
                Else
                    .DisplayUnit = 0
                End If
            End With
        End If
        System.Windows.Forms.Application.DoEvents()
        p_Chart.Refresh()
    End Sub

    Sub SetDisplayUnitCustomOn(p_Chart As Chart, p_Graph As PXGGraph, p_XAxisUnits As String, p_YAxisUnits As String)
        ' Applies caller-given custom units to scaled axes. The strings are converted with CDbl
        ' under the current culture. A non-numeric string makes CDbl raise, and On Error Resume
        ' Next skips that assignment, leaving the earlier unit in place. Example: p_XAxisUnits
        ' "1000" shows a value of 5000 as 5.
        On Error Resume Next
        If p_Graph.GraphType <> GraphType.TornadoGraph And p_Graph.GraphType <> GraphType.TornadoMultiGraph Then
            With p_Chart.Axes(XlAxisType.xlCategory, XlAxisGroup.xlPrimary)
                If p_Graph.XAxis.IsScaling = True Then
                    .HasDisplayUnitLabel = False
                    .DisplayUnitCustom = CDbl(p_XAxisUnits)
                End If
            End With

            ' the YAxis scaling relate to the Y axis line in Excel.
            ' it relates to the x axis line in the Radial Graph
            ' but you need to remember the value is populated on the X Axis
            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                If p_Graph.YAxis.IsScaling = True Then
                    ' The value axis is set to hundreds first, then replaced by the custom unit.
                    ' If the conversion fails, the axis stays in hundreds.
                    .DisplayUnit = XlDisplayUnit.xlHundreds
                    .HasDisplayUnitLabel = False
                    .DisplayUnitCustom = CDbl(p_YAxisUnits)
                End If
            End With
        Else
            ' Tornado graphs: only the horizontal value axis gets a custom unit, taken from
            ' p_XAxisUnits.
            With p_Chart.Axes(XlAxisType.xlValue, XlAxisGroup.xlPrimary)
                If p_Graph.XAxis.IsScaling = True Then
                    .HasDisplayUnitLabel = False
                    .DisplayUnitCustom = CDbl(p_XAxisUnits)
                End If
            End With
        End If
        System.Windows.Forms.Application.DoEvents()
        p_Chart.Refresh()
    End Sub

    '==========================================================================================================
    '  Add x delimeter markers
    '==========================================================================================================
    Sub AddXDelimeters5(p_ExcelChart As Chart, p_Graph As PXGGraph, yRangeType As Range, XValsRangeType As Range)

        ' Adds a scatter series named xDelimiter whose points show as diamonds with no connecting
        ' line. Each point gets a dotted error bar that runs down for the full Y range. Points 1
        ' and 2 carry the left and right delimiter texts as labels above them, so yRangeType must
        ' give at least two points.
        Dim Count As Short

        p_ExcelChart.SeriesCollection().Add(yRangeType, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).AxisGroup = XlAxisGroup.xlPrimary

        With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)
            .Name = "xDelimiter"
            .Type = XlChartType.xlXYScatter
            .XValues = XValsRangeType
            With .Border
                .ColorIndex = Excel.Constants.xlNone
                .LineStyle = Excel.Constants.xlNone
            End With

            .MarkerStyle = XlMarkerStyle.xlMarkerStyleDiamond
            SetSeriesToMarkerColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.DistributionGraph, 1, p_Graph.Delimiters.Color)
            On Error Resume Next
            ' A black marker fill and black marker edge replace the delimiter color set just
            ' above. Failures are ignored, since not every Excel version exposes these members for
            ' a series.
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Format.Fill.ForeColor.RGB = RGB(0, 0, 0)
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).MarkerForegroundColor = Core.ColorUtil.ColorToCOMRGBInteger(System.Drawing.Color.Black, False)
            On Error GoTo 0
            Dim ErrBarVal As Double
            ErrBarVal = p_Graph.YAxis.Max - p_Graph.YAxis.Min
            ' The bar length equals the whole Y span, so a point at YAxis.Max draws a line down to
            ' YAxis.Min. Example: YAxis from 0 to 0.05 gives a fixed bar of 0.05.
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludeMinusValues, XlErrorBarType.xlErrorBarTypeFixedValue, ErrBarVal)

            With .ErrorBars.Border
                .LineStyle = XlLineStyle.xlDot
                .Weight = XlBorderWeight.xlThin
            End With
            ' Only the error-bar line takes the delimiter color; the markers stay black.
            SetDelimiterToFillOrTheme(.ErrorBars, GraphType.DistributionGraph, 1, p_Graph.Delimiters.Color)
        End With

        '********************************************************************
        ' set up data labels in series
        '********************************************************************
        On Error Resume Next
        ' Errors are ignored from here to the end of the routine, so a label that cannot be
        ' formatted is skipped and the rest still runs.
        p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).ApplyDataLabels()
        With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).DataLabels()
            .Font.Size = p_Graph.Delimiters.Font.Size
            .Font.Color = p_Graph.Delimiters.Font.Color
            .Font.Name = p_Graph.Delimiters.Font.Name
            .Position = XlDataLabelPosition.xlLabelPositionAbove
        End With

        For Count = 1 To 2
            With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Points(Count).DataLabel()
                If Count = 1 Then
                    .Characters.Text = p_Graph.Delimiters.TextStringLeft
                ElseIf Count = 2 Then
                    .Characters.Text = p_Graph.Delimiters.TextStringRight
                End If

                ' Changing the label location
                .Format.TextFrame2.AutoSize = Microsoft.Office.Core.MsoAutoSize.msoAutoSizeShapeToFitText
                .Format.TextFrame2.WordWrap = Microsoft.Office.Core.MsoTriState.msoFalse
                .Format.TextFrame2.MarginBottom = 0
                .Format.TextFrame2.MarginTop = 0
                .Format.TextFrame2.MarginRight = 0
                .Format.TextFrame2.MarginLeft = 0
                .Top += 7

                ' When the left text is blank or a single space, each label in the loop becomes a
                ' space, including the right one, so both texts are hidden together.
                If String.Compare(p_Graph.Delimiters.TextStringLeft, " ", StringComparison.Ordinal) = 0 Or String.Compare(p_Graph.Delimiters.TextStringLeft, String.Empty, StringComparison.Ordinal) = 0 Then
                    .Characters.Text = " "
                End If

            End With
        Next Count

        ' Check for overlap
        Dim LeftLabel As Excel.Point = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Points(1)
        Dim RightLabel As Excel.Point = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Points(2)
        ' When the left label reaches past the right point, the labels are moved apart. Extra is
        ' the gap between the points less 5, never below 0. Example: left point at 100, label
        ' width 40, right point at 120: 140 >= 120, Extra = 15, so the left label moves to 67.5
        ' and the right label to 112.5.
        If LeftLabel.Left + LeftLabel.DataLabel.Width >= RightLabel.Left Then
            Dim Extra As Double = Math.Max(0, RightLabel.Left - LeftLabel.Left - 5)
            LeftLabel.DataLabel.Left = LeftLabel.Left - (LeftLabel.DataLabel.Width - Extra / 2)
            RightLabel.DataLabel.Left = RightLabel.Left - Extra / 2
        End If
    End Sub

    '==========================================================================================================
    '  Add x delimeters for a scatter
    '==========================================================================================================
    Sub AddScatterXDelimeter5(p_ExcelChart As Chart, p_Graph As PXGGraph, yRangeType As Range, XValsRangeType As Range, p_Min As Double, p_Max As Double)

        ' Adds a scatter series named XScatDelim, made of diamond markers with a dotted downward
        ' error bar of p_Max - p_Min. Point 1 gets the X delimiter text as a label placed above
        ' it. The label is reached through the application's Selection, so the routine relies on
        ' the selected label becoming the current selection.
        Dim YValsDSum As Double

        p_ExcelChart.SeriesCollection().Add(yRangeType, Missing.Value, Missing.Value, Missing.Value, Missing.Value)

        ' Set characteristics of x delimiter series
        ' loop thru all x values and graph markers / lines
        Dim SerDot As Object
        SerDot = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)
        With SerDot
            .Name = "XScatDelim"
            .Type = XlChartType.xlXYScatter
            .XValues = XValsRangeType
            Dim BorderSeries As Object
            BorderSeries = .Border
            With BorderSeries
                .ColorIndex = Excel.Constants.xlNone
                .LineStyle = Excel.Constants.xlNone
            End With

            .MarkerStyle = XlMarkerStyle.xlMarkerStyleDiamond
            ' The marker edge color is set three times. ChartForegroundColor is set here,
            ' Delimiters.Color after the With block, and ScatterDelimiter.Color after the error
            ' bar, so the last one is what shows.
            .MarkerBackgroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_Graph.ScatterDelimiter.Color, False)
            .MarkerForegroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_Graph.ChartForegroundColor, False)
        End With
        SetSeriesToMarkerColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.DistributionGraph, 1, p_Graph.Delimiters.Color)

        YValsDSum = p_Max - p_Min
        With SerDot
            ' The bar hangs down from each point by the full span of the range passed in. Example:
            ' p_Min 10 and p_Max 50 give a fixed bar of 40.
            .ErrorBar(XlErrorBarDirection.xlY, XlErrorBarInclude.xlErrorBarIncludeMinusValues, XlErrorBarType.xlErrorBarTypeFixedValue, YValsDSum)
            Dim ErrBarSeries As Object
            ErrBarSeries = .ErrorBars.Border
            With ErrBarSeries
                .LineStyle = XlLineStyle.xlDot
                .Weight = XlBorderWeight.xlThin
            End With
        End With
        SetSeriesToMarkerColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.DistributionGraph, 1, p_Graph.ScatterDelimiter.Color)

        '********************************************************************
        ' set up data labels in series
        '********************************************************************
        With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Points(1)
            .ApplyDataLabels()
            .DataLabel.Select()

            ' The selected label gets the scatter-delimiter font and text, sits above the point,
            ' and is then moved 7 points down.
            With DirectCast(g_ExcelApplication.Selection, DataLabel)
                .Font.Size = p_Graph.ScatterDelimiter.Font.Size
                .Font.Color = p_Graph.ScatterDelimiter.Font.Color
                .Font.Name = p_Graph.ScatterDelimiter.Font.Name
                .Text = p_Graph.ScatterDelimiter.XValueString
                .Position = XlDataLabelPosition.xlLabelPositionAbove
                .Top += 7
            End With
        End With

        p_ExcelChart.Refresh()

    End Sub
    '==========================================================================================================
    '  Add y delimeters for a scatter
    '==========================================================================================================
    Sub AddScatterYDelimeter5(p_ExcelChart As Chart, p_Graph As PXGGraph, yRangeType As Range, XValsRangeType As Range, p_Min As Double, p_Max As Double)

        ' Mirrors AddScatterXDelimeter5 for the horizontal delimiter. The series is named
        ' YScatDelim, its error bar runs in X, back from each point by p_Max - p_Min, and point 1
        ' is labeled with the Y delimiter text turned upward.
        Dim YValsDSum As Double

        p_ExcelChart.SeriesCollection().Add(yRangeType, Missing.Value, Missing.Value, Missing.Value, Missing.Value)

        ' Set characteristics of y delimiter series
        ' loop thru all x values and graph markers / lines
        Dim SerDot As Object
        SerDot = p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)
        With SerDot
            .Name = "YScatDelim"
            .Type = XlChartType.xlXYScatter
            .XValues = XValsRangeType
            Dim BorderSeries As Object
            BorderSeries = .Border
            With BorderSeries
                .ColorIndex = Excel.Constants.xlNone
                .LineStyle = Excel.Constants.xlNone
            End With

            .MarkerStyle = XlMarkerStyle.xlMarkerStyleDiamond
            .MarkerBackgroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_Graph.ScatterDelimiter.Color, False)
            .MarkerForegroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_Graph.ChartForegroundColor, False)
        End With
        SetSeriesToMarkerColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.DistributionGraph, 1, p_Graph.Delimiters.Color)

        YValsDSum = p_Max - p_Min
        With SerDot
            ' Direction xlX with minus values draws the dotted line to the left of each point, so
            ' a point placed at the right end of the range spans the full width.
            .ErrorBar(XlErrorBarDirection.xlX, XlErrorBarInclude.xlErrorBarIncludeMinusValues, XlErrorBarType.xlErrorBarTypeFixedValue, YValsDSum)
            Dim ErrBarSeries As Object
            ErrBarSeries = .ErrorBars.Border
            With ErrBarSeries
                .LineStyle = XlLineStyle.xlDot
                .Weight = XlBorderWeight.xlThin
            End With
        End With
        SetSeriesToMarkerColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.DistributionGraph, 1, p_Graph.ScatterDelimiter.Color)

        '********************************************************************
        ' set up data labels in series
        '********************************************************************
        With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Points(1)
            .ApplyDataLabels()

            ' Excel major version 12 or later formats the label through Selection and its Text
            ' property. Earlier versions format Point.DataLabel directly through Characters.Text.
            ' Both place the label right of the point, turn it upward and move it 7 points left.
            If g_ExcelMajorVersion >= 12 Then
                .DataLabel.Select()
                With DirectCast(g_ExcelApplication.Selection, DataLabel)
                    .Font.Size = p_Graph.ScatterDelimiter.Font.Size
                    .Font.Color = p_Graph.ScatterDelimiter.Font.Color
                    .Font.Name = p_Graph.ScatterDelimiter.Font.Name
                    .Orientation = XlOrientation.xlUpward
                    .Text = p_Graph.ScatterDelimiter.YValueString
                    .Position = XlDataLabelPosition.xlLabelPositionRight
                    .Left -= 7
                End With
                p_ExcelChart.Refresh()
            Else
                With .DataLabel
                    .Font.Size = p_Graph.ScatterDelimiter.Font.Size
                    .Font.Color = p_Graph.ScatterDelimiter.Font.Color
                    .Font.Name = p_Graph.ScatterDelimiter.Font.Name
                    .Characters.Text = p_Graph.ScatterDelimiter.YValueString
                    .Orientation = XlOrientation.xlUpward
                    .Position = XlDataLabelPosition.xlLabelPositionRight
                    .Left -= 7
                End With
            End If
        End With
    End Sub

    '==========================================================================================================
    '  Adds markers and marker labels to the chart
    '==========================================================================================================
    Sub AddMarkers5(p_ExcelChart As Chart, p_Graph As PXGGraph, p_Curves As PXGCurves, yRangeType As Range, XValsRangeType As Range)
        ' Adds a Markers scatter series with no line, then styles point Idx + 1 for each marker
        ' Idx. Point indexes start at 1 while the marker lists start at 0. The yRangeType range
        ' must give at least Marker.Count points. Non-distribution graphs put the series on the
        ' secondary axes.
        Dim Idx As Integer

        p_ExcelChart.SeriesCollection().Add(yRangeType, Missing.Value, Missing.Value, Missing.Value, Missing.Value)

        With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)
            .Name = "Markers"
            .Type = XlChartType.xlXYScatter
            .XValues = XValsRangeType

            If p_Graph.GraphType <> GraphType.DistributionGraph Then
                .AxisGroup = XlAxisGroup.xlSecondary
            End If

            With .Border
                .ColorIndex = Excel.Constants.xlNone
                .LineStyle = Excel.Constants.xlNone
            End With

            ' loop thru all x values and graph markers / lines
            For Idx = 0 To p_Graph.Marker.Count - 1
                With .Points(Idx + 1)
                    .MarkerStyle = XlMarkerStyle.xlMarkerStyleDiamond
                    .MarkerSize = 6
                    .MarkerForegroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_Graph.ChartForegroundColor, False)

                    ' A CurveIndex above 0 fills the diamond with that curve's color. An index of
                    ' 0 or below uses ChartForegroundColor, so curve 0 can never supply a marker
                    ' fill.
                    If p_Graph.Marker.CurveIndex(Idx) > 0 Then
                        .MarkerBackgroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_Curves.Item(p_Graph.Marker.CurveIndex(Idx)).Color, False)
                    Else
                        .MarkerBackgroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_Graph.ChartForegroundColor, False)
                    End If

                    ' Setting up the ability to overlay text to the marker
                    ' points
                    .ApplyDataLabels()

                    ' From here each label property is best effort. One failed font or text
                    ' setting does not stop the rest of the label or the later markers.
                    On Error Resume Next ' Running into errors because the font name is too large or something
                    If g_ExcelMajorVersion >= 12 Then
                        .DataLabel.Select()

                        With DirectCast(g_ExcelApplication.Selection, DataLabel)
                            .AutoText = True
                            .Font.Size = p_Graph.Marker.Font.Size
                            .HorizontalAlignment = Excel.Constants.xlCenter
                            .VerticalAlignment = Excel.Constants.xlCenter
                            ' The position and orientation both come from Marker.Orientation.
                            ' Horizontal gives a horizontal label to the right of the point.
                            ' VerticalUp, or any other value, gives an upward label above the
                            ' point.
                            .Position = PGrToXLDataLabelPositio(p_Graph.Marker.Orientation)
                            .Orientation = PGrToXLOrientation(p_Graph.Marker.Orientation)
                            .Font.Name = p_Graph.Marker.Font.Name
                            .Font.Color = p_Graph.Marker.Font.Color
                            .Text = p_Graph.Marker.Labels(Idx)

                            .Interior.Color = p_Graph.Marker.Color
                            .Border.Color = p_Graph.ChartForegroundColor
                            .Format.TextFrame2.WordWrap = Microsoft.Office.Core.MsoTriState.msoFalse 'This allows the marker point to creep down the graph space
                        End With

                    Else
                        With .DataLabel
                            .Font.Name = p_Graph.Marker.Font.Name
                            .Font.Color = p_Graph.Marker.Font.Color
                            .AutoText = True
                            .Font.Size = p_Graph.Marker.Font.Size
                            .HorizontalAlignment = Excel.Constants.xlCenter
                            .VerticalAlignment = Excel.Constants.xlCenter
                            .Position = PGrToXLDataLabelPositio(p_Graph.Marker.Orientation)
                            .Orientation = PGrToXLOrientation(p_Graph.Marker.Orientation)
                            .Characters.Text = p_Graph.Marker.Labels(Idx)
                            .Interior.Color = p_Graph.Marker.Color
                            .Border.Color = p_Graph.ChartForegroundColor
                            .Format.TextFrame2.WordWrap = Microsoft.Office.Core.MsoTriState.msoFalse 'This allows the marker point to creep down the graph space
                        End With
                    End If
                    On Error GoTo 0
                End With
            Next Idx
        End With

    End Sub

    '==========================================================================================================
    '  Adds tornado markers and marker labels to the chart
    '==========================================================================================================
    Sub AddTornadoMarkers6(p_ExcelChart As Chart, p_Graph As PXGGraph, p_Curves As PXGCurves, YValue As Double)
        ' Draws a dotted hairline from value 0 to 1 at the horizontal position YValue, as a
        ' two-point series named Vertical. The series sits on the secondary axes, which are then
        ' fixed to 0 to 1 in height and XAxis.Min to XAxis.Max in width. The line therefore spans
        ' the full plot height and lines up with the primary horizontal scale.
        Dim Idx As Integer
        Dim XVals(1) As Double
        Dim YVals(1) As Double

        XVals(0) = 0
        XVals(1) = 1

        YVals(0) = YValue
        YVals(1) = YValue

        With p_ExcelChart.SeriesCollection().NewSeries()
            .Name = "Vertical"
            .Type = XlChartType.xlXYScatter
            .Values = XVals
            .XValues = YVals

            If p_Graph.GraphType <> GraphType.DistributionGraph Then
                .AxisGroup = XlAxisGroup.xlSecondary
            End If

            Dim BorderSeries As Object
            BorderSeries = .Border
            With BorderSeries
                .LineStyle = XlLineStyle.xlDot
                .Weight = XlBorderWeight.xlHairline
            End With
            ' The line color comes from the curve of the first marker, so Marker must hold at
            ' least one entry and CurveIndex(0) must be a valid curve index.
            SetTorndadoMarkerColorOrTheme(p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count), GraphType.TornadoGraph, 0, p_Curves.Item(p_Graph.Marker.CurveIndex(0)).Color)
            ' loop thru all x values and graph markers / lines
            For Idx = 0 To p_Graph.Marker.Count - 1
                With .Points(Idx + 1)
                    .MarkerStyle = XlMarkerStyle.xlMarkerStyleTriangle
                    .MarkerForegroundColor = Core.ColorUtil.ColorToCOMRGBInteger(Color.Black, False)

                    ' Only a negative CurveIndex sets a fill, the chart foreground color. Any
                    ' other index keeps whatever fill Excel gives the point.
                    If p_Graph.Marker.CurveIndex(Idx) < 0 Then
                        .MarkerBackgroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_Graph.ChartForegroundColor, False)
                    End If
                    .MarkerSize = 6

                    ' Setting up the ability to overlay text to the marker
                    ' points
                    .ApplyDataLabels()
                    .DataLabel.Select()

                    With DirectCast(g_ExcelApplication.Selection, DataLabel)
                        .AutoText = True
                        .Font.Size = p_Graph.Marker.Font.Size
                        .HorizontalAlignment = Excel.Constants.xlCenter
                        .VerticalAlignment = Excel.Constants.xlCenter
                        .Position = XlDataLabelPosition.xlLabelPositionAbove
                        .Orientation = XlOrientation.xlHorizontal
                        .Font.Name = p_Graph.Marker.Font.Name
                        .Font.Color = p_Graph.Marker.Font.Color
                        .Text = p_Graph.Marker.Labels(Idx)
                        .Interior.Color = p_Graph.Marker.Color
                        .Border.Color = p_Graph.ChartForegroundColor
                    End With
                End With
            Next Idx

            ' Point 2 is the top end of the line at value 1, and its marker is removed. Only point
            ' 1, at the bottom, keeps its triangle, even if a label was applied to point 2.
            .Points(2).MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
        End With

        With p_ExcelChart
            ' The secondary axes are fixed and hidden. Without the 0 to 1 limits the line would
            ' not reach the top and bottom of the plot.
            .Axes(XlAxisType.xlValue, XlAxisGroup.xlSecondary).MaximumScale = 1
            .Axes(XlAxisType.xlValue, XlAxisGroup.xlSecondary).MinimumScale = 0
            .Axes(XlAxisType.xlValue, XlAxisGroup.xlSecondary).MajorTickMark = XlTickMark.xlTickMarkNone
            .Axes(XlAxisType.xlValue, XlAxisGroup.xlSecondary).TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone

            .Axes(XlAxisType.xlCategory, XlAxisGroup.xlSecondary).MaximumScale = p_Graph.XAxis.Max
            .Axes(XlAxisType.xlCategory, XlAxisGroup.xlSecondary).MinimumScale = p_Graph.XAxis.Min
            .Axes(XlAxisType.xlCategory, XlAxisGroup.xlSecondary).MajorTickMark = XlTickMark.xlTickMarkNone
            .Axes(XlAxisType.xlCategory, XlAxisGroup.xlSecondary).TickLabelPosition = XlTickLabelPosition.xlTickLabelPositionNone
        End With
    End Sub
    '===========================================================================
    ' Add x percentile delimeter markers
    '   will swap the sides
    '===========================================================================
    Sub AddXPDelimeters5(p_ExcelChart As Chart, p_Graph As PXGGraph, yRangeType As Range, XValsRangeType As Range, p_Color As Color)

        ' Adds an xPDelimiter series with no line and no markers; its points serve only as anchors
        ' for three labels. Point 1 gets the left text and point 2 the right text. Point 3 gets
        ' the centre text, with parts recolored for each displayed delimiter.
        Dim Count As Integer
        Dim Index As Short

        p_ExcelChart.SeriesCollection().Add(yRangeType, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
        p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).AxisGroup = XlAxisGroup.xlPrimary

        With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)

            ' Setting characteristics of percentile delimiter series
            .Name = "xPDelimiter"
            .Type = XlChartType.xlXYScatter
            .XValues = XValsRangeType
            With .Border
                .ColorIndex = Excel.Constants.xlNone
                .LineStyle = Excel.Constants.xlNone
            End With

            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone

        End With
        On Error Resume Next
        System.Windows.Forms.Application.DoEvents()
        ' The points are labeled in the order 3, 2, 1, so the centre label is created first.
        For Index = 3 To 1 Step -1

            ' Setting up the ability to overlay text to the percentile
            ' delimiters
            With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Points(Index)
                .ApplyDataLabels()
                .DataLabel.Select()

                With DirectCast(g_ExcelApplication.Selection, DataLabel)

                    '===========================================================================
                    '   This sets Datalabel font attributes to the default of the
                    '           Point.DataLabel
                    .Font.Size = p_Graph.Delimiters.Font.Size
                    .Font.Name = p_Graph.Delimiters.Font.Name
                    .Font.Color = p_Graph.Delimiters.Font.Color

                    .Font.Color = p_Graph.Delimiters.Font.Color

                    If Index = 1 Then
                        .Characters.Text = p_Graph.Delimiters.PTextStringLeft
                    ElseIf Index = 3 Then
                        .Characters.Text = p_Graph.Delimiters.PTextStringCenter
                        For Count = 0 To p_Graph.Delimiters.NumberOfDisplayedDelimiters - 1
                            On Error Resume Next
                            System.Windows.Forms.Application.DoEvents()
                            ' Start and length are 1-based Characters positions within the centre
                            ' text. Start 5 with length 3 recolors characters 5 to 7. A range
                            ' outside the text is skipped by the error handler.
                            .Characters(p_Graph.Delimiters.PValueCenterStart(Count), p_Graph.Delimiters.PValueCenterLength(Count)).Font.Color = p_Graph.Delimiters.ColorOfDisplayedDelimiters(Count)
                            On Error GoTo 0
                        Next Count
                    ElseIf Index = 2 Then
                        .Characters.Text = p_Graph.Delimiters.PTextStringRight
                    End If

                    '===========================================================================
                    .Position = XlDataLabelPosition.xlLabelPositionAbove

                    ' The blank test reads TextStringLeft, not the percentile strings. A blank
                    ' left text turns every label into a single space. Either branch leaves the
                    ' label border with no line.
                    If String.Compare(p_Graph.Delimiters.TextStringLeft, " ", StringComparison.Ordinal) = 0 Or String.Compare(p_Graph.Delimiters.TextStringLeft, String.Empty, StringComparison.Ordinal) = 0 Then
                        .Characters.Text = " "
                        .Border.LineStyle = Excel.Constants.xlNone
                    Else
                        With .Border
                            .Weight = XlBorderWeight.xlThin
                            .LineStyle = Excel.Constants.xlNone
                        End With
                    End If
                End With
            End With
        Next Index
    End Sub

    ''' <summary>
    ''' Adds p_DelimiterCount anchor series named xPDelimiter1 to xPDelimiterN. Each gets three
    ''' boxed labels whose widths are fractions of the inner plot width. The rows are then stacked
    ''' upward so the last row sits just below the anchor position. The percentile text arrays and
    ''' the delimiter color list must each hold at least p_DelimiterCount entries.
    ''' </summary>
    Sub AddXPDelimeters7(p_ExcelChart As Chart, p_Graph As PXGGraph, yRangeType As Range, XValsRangeType As Range, p_Color As Color, Optional p_DelimiterCount As Integer = 1, Optional p_LeftProportion As Double = 0.0, Optional p_CenterProportion As Double = 0.0, Optional p_RightProportion As Double = 0.0)

        Dim Index As Short
        Dim CurveNum As Integer
        Dim ErrBarSeries As Object
        Dim PDelimLeftWidth As Double
        Dim PDelimCenterWidth As Double = 0
        Dim PDelimRightWidth As Double

        p_ExcelChart.Refresh()
        ' The widths are set in points from the inner plot width read after a refresh. Example: a
        ' width of 400 with proportions 0.25, 0.5 and 0.25 gives label widths of 100, 200 and 100.
        Dim PlotRange As Double = XLUtil.XLChartInExcelHelper.PlotArea_GetInsideWidth(p_ExcelChart)
        PDelimLeftWidth = PlotRange * p_LeftProportion
        PDelimCenterWidth = PlotRange * p_CenterProportion
        PDelimRightWidth = PlotRange * p_RightProportion


        ' Create series for ranges
        For CurveNum = 1 To p_DelimiterCount
            p_ExcelChart.SeriesCollection().Add(yRangeType, Missing.Value, Missing.Value, Missing.Value, Missing.Value)
            p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).AxisGroup = XlAxisGroup.xlPrimary

            With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)

                ' Setting characteristics of percentile delimiter series
                .Name = String.Format("xPDelimiter{0}", CurveNum)
                .Type = XlChartType.xlXYScatter
                .XValues = XValsRangeType
                ErrBarSeries = .Border
                With ErrBarSeries
                    .ColorIndex = Excel.Constants.xlNone
                    .LineStyle = Excel.Constants.xlNone
                End With

                .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone
            End With
        Next CurveNum

        Dim HeightOfDataLabel As Double
        ' Each label row is the font size plus 3 points high, so a 9-point font gives 12-point
        ' rows. The same value sets the stacking step below.
        HeightOfDataLabel = p_Graph.Delimiters.Font.Size + 3

        For CurveNum = 1 To p_DelimiterCount
            ' Setting up the ability to overlay text to the percentile
            ' delimiters
            For Index = 1 To 3
                With p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(Index)
                    .ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowValue, False, False, False)
                    With .DataLabel

                        '===========================================================================
                        '   This sets Datalabel font attributes to the default of the
                        '           Point.DataLabel
                        .Font.Size = p_Graph.Delimiters.Font.Size
                        .Font.Name = p_Graph.Delimiters.Font.Name
                        .Font.Color = p_Graph.Delimiters.Font.Color
                        '===========================================================================
                        If Index = 1 Then

                            ' The text arrays are zero-based, so series N reads element N - 1.
                            .Text = p_Graph.Delimiters.PValueLeftArray(CurveNum - 1)
                            .Width = PDelimLeftWidth
                            .Height = HeightOfDataLabel

                            .Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                            .Format.Line.Weight = 0.75
                            .Format.Line.ForeColor.RGB = Core.ColorUtil.ColorToCOMRGBInteger(Color.Black, False)

                        ElseIf Index = 3 Then
                            .Text = p_Graph.Delimiters.PValueCenterArray(CurveNum - 1)
                            p_ExcelChart.Refresh()
                            .Width = PDelimCenterWidth
                            .Height = HeightOfDataLabel

                            .Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                            .Format.Line.Weight = 0.75
                            .Format.Line.ForeColor.RGB = Core.ColorUtil.ColorToCOMRGBInteger(Color.Black, False)

                            ' Only the centre label is filled. It takes the delimiter's display
                            ' color, with white text on top.
                            .Format.Fill.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                            .Font.Color = Color.White
                            .Format.Fill.ForeColor.RGB = Core.ColorUtil.ColorToCOMRGBInteger(p_Graph.Delimiters.ColorOfDisplayedDelimiters(CurveNum - 1), False)

                        ElseIf Index = 2 Then
                            .Text = p_Graph.Delimiters.PValueRightArray(CurveNum - 1)
                            p_ExcelChart.Refresh()
                            .Width = PDelimRightWidth
                            .Height = HeightOfDataLabel

                            .Format.Line.Visible = Microsoft.Office.Core.MsoTriState.msoTrue
                            .Format.Line.Weight = 0.75
                            .Format.Line.ForeColor.RGB = Core.ColorUtil.ColorToCOMRGBInteger(Color.Black, False)
                        End If
                        '===========================================================================
                        .Position = XlDataLabelPosition.xlLabelPositionAbove

                        If String.Compare(p_Graph.Delimiters.TextStringLeft, " ", StringComparison.Ordinal) = 0 Or String.Compare(p_Graph.Delimiters.TextStringLeft, String.Empty, StringComparison.Ordinal) = 0 Then
                            .Characters.Text = " "
                            .Border.LineStyle = Excel.Constants.xlNone
                        End If

                    End With
                End With
                p_ExcelChart.Refresh()
            Next Index
            p_ExcelChart.Refresh()
            ' The widths are written again after a refresh, and again in the next loop, because
            ' setting the text and refreshing can change a label's size.
            p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(1).DataLabel.Width = PDelimLeftWidth
            p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(3).DataLabel.Width = PDelimCenterWidth
            p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(2).DataLabel.Width = PDelimRightWidth
        Next CurveNum
        p_ExcelChart.Refresh()

        'Reset to standard width - this is to get it to work for math center for Demo
        For CurveNum = 1 To p_DelimiterCount
            p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(1).DataLabel.Width = PDelimLeftWidth
            p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(3).DataLabel.Width = PDelimCenterWidth
            p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(2).DataLabel.Width = PDelimRightWidth

        Next
        ' The first label is selected and the window messages processed before its Top is read, so
        ' the position reflects the finished layout.
        p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", 1)).Points(1).DataLabel.Select()
        p_ExcelChart.Refresh()
        System.Windows.Forms.Application.DoEvents()
        Dim MyPDelimY As Double
        MyPDelimY = p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", 1)).Points(1).DataLabel.Top

        ' The position of the labels are anchored based on the vertically stacking of 
        '  the percentile delimiters. Because, the labels are anchored on the top of
        '  the label itself, then stacking them requires getting the second anchor to be
        '  lowered. Here, we make sure the label is touching the line by pulling on the last row,
        '  then move each preceding label up by HeightOfDataLabel.
        MyPDelimY = p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", 1)).Points(1).DataLabel.Top
        If p_DelimiterCount > 1 Then
            MyPDelimY = p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", 1)).Points(1).DataLabel.Top
            For CurveNum = 1 To p_DelimiterCount - 1
                ' Rows are stacked by HeightOfDataLabel above the last row, and "- -4" adds 4
                ' points. Example: three rows, height 12, anchor Top 200: row 1 at 180, row 2 at
                ' 192, row 3 at 204.
                p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(1).DataLabel.Top = MyPDelimY - -4 - HeightOfDataLabel * (p_DelimiterCount - CurveNum)
                p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(2).DataLabel.Top = MyPDelimY - -4 - HeightOfDataLabel * (p_DelimiterCount - CurveNum)
                p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", CurveNum)).Points(3).DataLabel.Top = MyPDelimY - -4 - HeightOfDataLabel * (p_DelimiterCount - CurveNum)
            Next
        End If
        ' The last row always sits 4 points below the first label's original Top. With one
        ' delimiter, this is the only move.
        p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", p_DelimiterCount)).Points(1).DataLabel.Top = MyPDelimY - -4
        p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", p_DelimiterCount)).Points(2).DataLabel.Top = MyPDelimY - -4
        p_ExcelChart.SeriesCollection(String.Format("xPDelimiter{0}", p_DelimiterCount)).Points(3).DataLabel.Top = MyPDelimY - -4

    End Sub
    Sub AddScatQuadrantValues5(p_ExcelChart As Chart, p_Graph As PXGGraph, yRangeType As Range, XValsRangeType As Range, p_Color As Color, p_CurvesCount As Integer)

        ' Places four text labels, one per quadrant set by the scatter delimiter. Each label shows
        ' only if it fits between the delimiter line and the plot edge, and each is filled with a
        ' picture of colored bands. The four points of yRangeType are taken as top-right,
        ' top-left, bottom-left and bottom-right, in that order.
        Dim Index As Integer
        Dim Count As Integer
        Dim ErrBarSeries As Object
        Dim HDelim As Double
        Dim VDelim As Double
        Dim VDelpaddingtop As Double
        Dim VDelpaddingbottom As Double
        Dim ColorStrata() As Integer

        'Determine Width of Chart (plot) area.
        Dim leftSpaceDelimiter As Double 'Distance of the delimiter from the axis minimum.
        Dim rightSpaceDelimiter As Double 'Range of the axis.
        Dim myWidthChartArea As Double 'Width of plot area.
        ' HDelim is the delimiter's distance in points from the left edge of the plot. Example:
        ' XAxis 0 to 100, delimiter at 25 and plot width 400 give HDelim = 100. VDelim below is
        ' worked out the same way from the bottom, using the Y range and the plot height.
        leftSpaceDelimiter = p_Graph.ScatterDelimiter.XValue - p_Graph.XAxis.Min
        rightSpaceDelimiter = p_Graph.XAxis.Max - p_Graph.XAxis.Min
        myWidthChartArea = XLUtil.XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart)
        HDelim = leftSpaceDelimiter / rightSpaceDelimiter * myWidthChartArea
        'determine height
        Dim topSpaceDelimiter As Double 'Distance of the delimiter from the axis minimum.
        Dim bottomSpaceDelimiter As Double 'Range of the axis.
        Dim myHeightChartArea As Double 'Height of plot area.

        Dim userpicture As String = String.Empty
        Dim quadrantInterior As Color = p_Graph.ChartBackgroundColor

        topSpaceDelimiter = p_Graph.ScatterDelimiter.YValue - p_Graph.YAxis.Min
        bottomSpaceDelimiter = p_Graph.YAxis.Max - p_Graph.YAxis.Min
        myHeightChartArea = XLUtil.XLChartInExcelHelper.PlotArea_GetHeight(p_ExcelChart)
        VDelim = topSpaceDelimiter / bottomSpaceDelimiter * myHeightChartArea
        p_ExcelChart.SeriesCollection().Add(yRangeType, Missing.Value, Missing.Value, Missing.Value, Missing.Value)

        With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count)

            ' Setting characteristics of percentile delimiter series
            .Name = "Quadrants"
            .Type = XlChartType.xlXYScatter
            .XValues = XValsRangeType
            With .Border
                .ColorIndex = Excel.Constants.xlNone
                .LineStyle = Excel.Constants.xlNone
            End With

            .MarkerStyle = XlMarkerStyle.xlMarkerStyleNone

        End With
        On Error Resume Next
        For Index = 1 To 4

            ' Setting up the ability to overlay text to the percentile
            ' delimiters
            With p_ExcelChart.SeriesCollection(p_ExcelChart.SeriesCollection.Count).Points(Index)
                .ApplyDataLabels(XlDataLabelsType.xlDataLabelsShowValue, False, False, False)

                'Space stuff better.
                VDelpaddingbottom = p_Graph.ScatterDelimiter.LabelHeight / 2 + 10
                VDelpaddingtop = p_Graph.ScatterDelimiter.LabelHeight / 2 + 10
                With .DataLabel
                    '===========================================================================
                    '   This sets Datalabel font attributes to the default of the
                    '           Point.DataLabel
                    .Font.Size = p_Graph.ScatterDelimiter.Font.Size
                    ' The label text takes the chart background color, so it sits on top of the
                    ' band picture applied below.
                    .Font.Color = quadrantInterior

                    .Font.Name = p_Graph.ScatterDelimiter.Font.Name

                    Select Case Index
                        Case 1
                            ' Top-right is kept blank when the label width does not fit right of
                            ' the delimiter, or its height plus 10 does not fit above it. Example:
                            ' width 400, label 80, HDelim 100: 320 >= 100, so that test passes.
                            If (myWidthChartArea - p_Graph.ScatterDelimiter.LabelWidth < HDelim) Or (myHeightChartArea - p_Graph.ScatterDelimiter.LabelHeight - 10 < VDelim) Then
                                .Text = String.Empty
                            Else
                                .Text = p_Graph.ScatterDelimiter.PValueTopRightString
                                .Position = XlDataLabelPosition.xlLabelPositionLeft
                                .Top += VDelpaddingtop
                            End If
                        Case 2
                            ' Top-left needs the label width to fit left of the delimiter
                            ' (LabelWidth <= HDelim) and the same room above it as top-right.
                            If (p_Graph.ScatterDelimiter.LabelWidth > HDelim) Or (myHeightChartArea - p_Graph.ScatterDelimiter.LabelHeight - 10 < VDelim) Then
                                .Text = String.Empty
                            Else
                                .Text = p_Graph.ScatterDelimiter.PValueTopLeftString
                                .Position = XlDataLabelPosition.xlLabelPositionRight
                                .Top += VDelpaddingtop
                            End If
                        Case 3
                            ' Bottom-left needs the label height plus 10 to fit below the
                            ' delimiter. The text is then moved up by the padding, away from the
                            ' lower edge.
                            If (p_Graph.ScatterDelimiter.LabelWidth > HDelim) Or (p_Graph.ScatterDelimiter.LabelHeight + 10 > VDelim) Then
                                .Text = String.Empty
                            Else
                                .Text = p_Graph.ScatterDelimiter.PValueBottomLeftString
                                .Position = XlDataLabelPosition.xlLabelPositionRight
                                .Top -= VDelpaddingbottom
                            End If
                        Case 4
                            If (myWidthChartArea - p_Graph.ScatterDelimiter.LabelWidth < HDelim) Or (p_Graph.ScatterDelimiter.LabelHeight + 10 > VDelim) Then
                                .Text = String.Empty
                            Else
                                .Text = p_Graph.ScatterDelimiter.PValueBottomRightString
                                .Position = XlDataLabelPosition.xlLabelPositionLeft
                                .Top -= VDelpaddingbottom
                            End If
                    End Select

                    With .Border
                        .Color = p_Graph.Delimiters.Color
                        .Weight = XlBorderWeight.xlThin
                        .LineStyle = Excel.Constants.xlNone
                    End With

                    ' ReDim gives p_CurvesCount + 1 elements, and only the first p_CurvesCount are
                    ' filled with the displayed percentile colors.
                    ReDim ColorStrata(p_CurvesCount)

                    For Count = 0 To p_CurvesCount - 1
                        ColorStrata(Count) = p_Graph.ScatterDelimiter.ColorOfDisplayedPerc(Count)
                    Next
                    ' The band picture is rebuilt, loaded as the label fill and deleted once for
                    ' each of the four points. All four use the same temp file name.
                    userpicture = ColorStrataToImageFile(p_CurvesCount, ColorStrata)
                    .Fill.UserPicture(userpicture)
                    .Fill.Visible = Microsoft.Office.Core.MsoTriState.msoTrue

                    ' delete the image file
                    On Error Resume Next
                    ' The file is removed once Fill.UserPicture has loaded it. A failed delete is
                    ' ignored, and the label keeps its fill.
                    Kill(userpicture)
                    On Error GoTo 0
                End With
                p_ExcelChart.Refresh()
            End With
        Next Index
    End Sub


    ' Conversion routines between Galvator line style enumerations and Microsoft Office enumerations
    Public Function PGrToXLLineStyle(p_PGrLineStyle As LineStyle) As XlLineStyle
        ' Maps the model's line style to Excel's; any style not listed becomes a continuous line.
        Select Case p_PGrLineStyle
            Case LineStyle.Solid
                PGrToXLLineStyle = XlLineStyle.xlContinuous

            Case LineStyle.Dash
                PGrToXLLineStyle = XlLineStyle.xlDash

            Case LineStyle.Dot
                PGrToXLLineStyle = XlLineStyle.xlDot

            Case LineStyle.DashDot
                PGrToXLLineStyle = XlLineStyle.xlDashDot

            Case Else
                PGrToXLLineStyle = XlLineStyle.xlContinuous
        End Select
    End Function

    ''' <summary>
    ''' Maps the model's line width to an Excel border weight; any other width falls back to thin.
    ''' </summary>
    Public Function PGrToXLBorderWeight(p_PGrLineWidth As LineWidth) As XlBorderWeight
        Select Case p_PGrLineWidth
            Case LineWidth.Thin
                PGrToXLBorderWeight = XlBorderWeight.xlThin

            Case LineWidth.Medium
                PGrToXLBorderWeight = XlBorderWeight.xlMedium


            Case LineWidth.Thick
                PGrToXLBorderWeight = XlBorderWeight.xlThick

            Case Else
                PGrToXLBorderWeight = XlBorderWeight.xlThin
        End Select
    End Function

    ' Conversion routines between Galvator point style enumeration and Microsoft Office enumerations
    Public Function PGrToXLPointStyle(p_PGrPointStyle As PointStyle) As XlMarkerStyle
        ' Excel has one marker per shape, so the filled and plus variants of each shape map to the
        ' same marker, and PGrToXLPointFill carries the difference. Both triangle directions
        ' become Excel's triangle. Any style not listed becomes X.
        Select Case p_PGrPointStyle
            Case PointStyle.Circle
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleCircle

            Case PointStyle.CircleFilled
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleCircle

            Case PointStyle.CirclePlus
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleCircle

            Case PointStyle.Diamond
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleDiamond

            Case PointStyle.DiamondFilled
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleDiamond

            Case PointStyle.DiamondPlus
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleDiamond

            Case PointStyle.Plus
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStylePlus

            Case PointStyle.Square
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleSquare

            Case PointStyle.SquareFilled
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleSquare

            Case PointStyle.SquareX
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleSquare

            Case PointStyle.TriangleDown
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleTriangle

            Case PointStyle.TriangleDownFilled
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleTriangle

            Case PointStyle.TriangleUp
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleTriangle

            Case PointStyle.TriangleUpFilled
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleTriangle

            Case PointStyle.X
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleX

            Case Else
                PGrToXLPointStyle = XlMarkerStyle.xlMarkerStyleX
        End Select
    End Function

    ' Mapping for type of fill for points
    Public Function PGrToXLPointFill(p_PGrPointStyle As PointStyle) As PXGrPointFillType
        ' Works with PGrToXLPointStyle. The Filled variants give a solid fill, CirclePlus and
        ' DiamondPlus give a plus fill, and every other style, including SquareX and X, gives no
        ' fill.
        Select Case p_PGrPointStyle
            Case PointStyle.Circle
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillNone

            Case PointStyle.CircleFilled
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillSolid

            Case PointStyle.CirclePlus
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillPlus

            Case PointStyle.Diamond
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillNone

            Case PointStyle.DiamondFilled
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillSolid

            Case PointStyle.DiamondPlus
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillPlus

            Case PointStyle.Plus
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillNone

            Case PointStyle.Square
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillNone

            Case PointStyle.SquareFilled
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillSolid

            Case PointStyle.SquareX
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillNone

            Case PointStyle.TriangleDown
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillNone

            Case PointStyle.TriangleDownFilled
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillSolid

            Case PointStyle.TriangleUp
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillNone

            Case PointStyle.TriangleUpFilled
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillSolid

            Case PointStyle.X
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillNone
            Case Else
                PGrToXLPointFill = PXGrPointFillType.PXGrPointFillNone

        End Select

    End Function

    Public Function PGrToXLPatternStyle(p_PGrHatchStyle As Integer) As Microsoft.Office.Core.MsoPatternType 'enum value need to be in sync in Excel and Galvator.DT.Graphing.HatchStyleConstants
        ' A plain numeric cast with no range check, so any integer passes through as an Office
        ' pattern code.
        PGrToXLPatternStyle = CType(p_PGrHatchStyle, Microsoft.Office.Core.MsoPatternType)
    End Function

    Private Function PGrToXLOrientation(p_PGrTextOrientation As Galvator.DT.Graphing.Layout.TextOrientation) As XlOrientation
        ' Upward is the default, and only Horizontal changes it, so any orientation other than
        ' Horizontal gives upward text.
        PGrToXLOrientation = XlOrientation.xlUpward
        Select Case p_PGrTextOrientation
            Case Galvator.DT.Graphing.Layout.TextOrientation.Horizontal
                PGrToXLOrientation = XlOrientation.xlHorizontal

            Case Galvator.DT.Graphing.Layout.TextOrientation.VerticalUp
                PGrToXLOrientation = XlOrientation.xlUpward
        End Select

    End Function

    Private Function PGrToXLDataLabelPositio(p_PGrTextOrientation As Galvator.DT.Graphing.Layout.TextOrientation) As XlDataLabelPosition
        ' Above is the default. Horizontal text goes to the right of the point, so it does not
        ' cover the marker.
        PGrToXLDataLabelPositio = XlDataLabelPosition.xlLabelPositionAbove

        Select Case p_PGrTextOrientation
            Case Galvator.DT.Graphing.Layout.TextOrientation.Horizontal
                PGrToXLDataLabelPositio = XlDataLabelPosition.xlLabelPositionRight

            Case Galvator.DT.Graphing.Layout.TextOrientation.VerticalUp
                PGrToXLDataLabelPositio = XlDataLabelPosition.xlLabelPositionAbove

        End Select
    End Function

    ' Format the unique values described in the Select portion of the Box/Whisker widget to match Statement In Distributions worksheet
    '            Also see SummaryBoxWhiskerGraphAttributes.vb, SummaryDistributionWorksheet.vb and SummaryWorksheet.vb
    Sub SimpleTableFormat(p_Range As Range, p_Rows As Integer, p_Columns As Integer, p_HeaderRows As Integer)
        ' Outlines a block that starts at p_Range's top-left cell and spans p_Rows by p_Columns,
        ' with thin automatic-color edges, after clearing its diagonals. It then outlines the
        ' first p_HeaderRows rows of the same block the same way, which draws a line under the
        ' header. Example: A1, 10 rows, 3 columns, 1 header gives outlines around A1:C10 and
        ' A1:C1.
        Dim DataRange As Range
        Dim HeaderRange As Range
        Dim BorderStyle As Border

        ' Zero rows or zero columns skip the data outline. Zero columns also skip the header
        ' outline.
        If p_Rows > 0 And p_Columns > 0 Then

            ' Resize keeps the top-left cell of p_Range and sets the new size. The edge borders
            ' below go around the outside of the block only, not between cells.
            DataRange = p_Range.Resize(p_Rows, p_Columns)

            ' Set diagonal borders.
            DataRange.Borders(XlBordersIndex.xlDiagonalDown).LineStyle = Excel.Constants.xlNone
            DataRange.Borders(XlBordersIndex.xlDiagonalUp).LineStyle = Excel.Constants.xlNone

            BorderStyle = DataRange.Borders(XlBordersIndex.xlEdgeLeft)
            With BorderStyle
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With

            BorderStyle = DataRange.Borders(XlBordersIndex.xlEdgeTop)
            With BorderStyle
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With

            BorderStyle = DataRange.Borders(XlBordersIndex.xlEdgeBottom)
            With BorderStyle
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With

            BorderStyle = DataRange.Borders(XlBordersIndex.xlEdgeRight)
            With BorderStyle
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With

        End If

        ' fix up any headers
        If p_HeaderRows > 0 And p_Columns > 0 Then
            HeaderRange = p_Range.Resize(p_HeaderRows, p_Columns)

            ' Set diagonal borders.
            HeaderRange.Borders(XlBordersIndex.xlDiagonalDown).LineStyle = Excel.Constants.xlNone
            HeaderRange.Borders(XlBordersIndex.xlDiagonalUp).LineStyle = Excel.Constants.xlNone

            BorderStyle = HeaderRange.Borders(XlBordersIndex.xlEdgeLeft)
            With BorderStyle
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With

            BorderStyle = HeaderRange.Borders(XlBordersIndex.xlEdgeTop)
            With BorderStyle
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With

            BorderStyle = HeaderRange.Borders(XlBordersIndex.xlEdgeBottom)
            With BorderStyle
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With

            BorderStyle = HeaderRange.Borders(XlBordersIndex.xlEdgeRight)
            With BorderStyle
                .LineStyle = XlLineStyle.xlContinuous
                .Weight = XlBorderWeight.xlThin
                .ColorIndex = Excel.Constants.xlAutomatic
            End With

        End If

    End Sub

    '===========================================================================
    ' Add Watermark text to the chart
    '===========================================================================

    Sub AddWatermarkToChart(p_ExcelChart As Chart, p_WatermarkText As String)
        ' Adds two identical, overlapping text boxes holding p_WatermarkText, each named from a
        ' random letter and number. Each box starts 20 points in from the plot's left edge, is 40
        ' points narrower than the plot, and is 50 points high. Its top is 25 points above the
        ' plot's vertical middle, so the box is centered on the plot.
        Dim SecondBoxPass As Short
        Dim BType As Short
        Dim strPostfix As String = String.Empty
        Dim ILetterCode As Integer
        Dim ILetterNum As Integer
        Dim MyTextbox As Shape

        ' Create watermark text unique ID. The ID has the following format
        '
        '               Letter    Space
        '                 x         x
        '   _______________________________________________
        '   |                    |           |              |         Such as: Bi           u8hsdjkslj
        '   |  Description Text  |   Letter  |   Number     |         Such as: Co           Kue1w2oes
        '   |____________________|___________|______________|
        '
        ' The ID was mean to be unique to a series of watermark texts that show up on each watermarked
        ' object. A watermark text is made up of two lines. The second line is of a smaller font size
        ' than the first line. (i.e.
        '                          Copyright 2012
        '         System Generated: 2012-03-22 09:23:23
        '         )
        ' The unique ID we generated here is assigned to the second shape created, which is the shape
        ' that contains the second line of text.
        ILetterCode = CInt(Rnd() * 24) + 66
        ILetterNum = CInt(Rnd() * 2147483647) + 100
        strPostfix = Chr(ILetterCode) & CStr(ILetterNum) & "          "

        For BType = 1 To 1
            MyTextbox = p_ExcelChart.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, CSng(XLUtil.XLChartInExcelHelper.PlotArea_GetLeft(p_ExcelChart) + 20), CSng(XLUtil.XLChartInExcelHelper.PlotArea_GetTop(p_ExcelChart) + 0.5 * XLUtil.XLChartInExcelHelper.PlotArea_GetHeight(p_ExcelChart) - 25), CSng(XLUtil.XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) - 40), 50)
            With MyTextbox
                .TextFrame.Characters.Text = p_WatermarkText
                With .TextFrame.Characters.Font
                    .Name = "Arial"
                    .FontStyle = "Regular"
                    .Size = 14
                    .Color = RGB(110, 110, 110)
                End With

                Dim InstrVal As Integer
                ' Text after the first line feed is shrunk to 10 points. Example: "ABC" LF "DEF"
                ' gives InStr 4 and Characters(5, 3), which covers "DEF". Text with no line feed
                ' stays at 14 points.
                InstrVal = InStr(.TextFrame.Characters.Text, vbLf)
                If InstrVal Then
                    .TextFrame.Characters(InstrVal + 1, Len(.TextFrame.Characters.Text) - InstrVal).Font.Size = 10
                End If

                With .TextFrame
                    .HorizontalAlignment = XlHAlign.xlHAlignCenter
                    .VerticalAlignment = XlVAlign.xlVAlignCenter
                End With

                ' One trailing space is trimmed before each naming. The first box gets the ID plus
                ' nine spaces and the second gets eight, so the two shape names differ.
                strPostfix = Left(strPostfix, Len(strPostfix) - 1)
                .Name = strPostfix
            End With
        Next

        For SecondBoxPass = 1 To 1
            ' The second box repeats the first exactly in position, text and font, and only its
            ' name is different.
            MyTextbox = p_ExcelChart.Shapes.AddTextbox(Microsoft.Office.Core.MsoTextOrientation.msoTextOrientationHorizontal, CSng(XLUtil.XLChartInExcelHelper.PlotArea_GetLeft(p_ExcelChart) + 20), CSng(XLUtil.XLChartInExcelHelper.PlotArea_GetTop(p_ExcelChart) + 0.5 * XLUtil.XLChartInExcelHelper.PlotArea_GetHeight(p_ExcelChart) - 25), CSng(XLUtil.XLChartInExcelHelper.PlotArea_GetWidth(p_ExcelChart) - 40), 50)
            With MyTextbox
                .TextFrame.Characters.Text = p_WatermarkText
                With .TextFrame.Characters.Font
                    .Name = "Arial"
                    .FontStyle = "Regular"
                    .Size = 14
                    .Color = RGB(110, 110, 110)
                End With

                Dim InstrVal As Integer
                InstrVal = InStr(.TextFrame.Characters.Text, vbLf)
                If InstrVal Then
                    .TextFrame.Characters(InstrVal + 1, Len(.TextFrame.Characters.Text) - InstrVal).Font.Size = 10
                End If

                With .TextFrame
                    .HorizontalAlignment = XlHAlign.xlHAlignCenter
                    .VerticalAlignment = XlVAlign.xlVAlignCenter
                End With

                strPostfix = Left(strPostfix, Len(strPostfix) - 1)
                .Name = strPostfix
            End With
        Next

    End Sub

    Public Function GetResourceString(p_StringID As String, p_Graph As Graph, Optional p_SubString0 As String = Nothing, Optional p_SubString1 As String = Nothing) As String
        ' The ID gets the prefix "ChartInExcel_" and up to two substitution strings are passed to
        ' the graph's lookup. Any exception gives an empty string instead of propagating.
        GetResourceString = String.Empty
        Try
            GetResourceString = p_Graph.GetString($"ChartInExcel_{p_StringID}", p_SubString0, p_SubString1)
        Catch ex As Exception
            'This is called by the deconstructor and the GC could have already destructed the resource manager
        End Try
    End Function

    '====================================================================
    ' This function reduces the plotted graph area in order to squeeze
    ' diagonal labels in Excel 2007 since the label orientation is no
    ' longer a range
    Private Sub MakeVerticalLabelsForValueXAxisInExcel2007(p_Chart As Chart, p_Axis As Axis)
        'make the xaxis vertical and shrink the plot height to stay within the chart area.
        'due to differences in how diagonals are calculated in GDI+ vs Excel automation
        'a calculation of the different height of the x-axis label based on
        'writing in the two modes is used
        Dim iWithHorizontal As Double
        ' Measures the axis height with vertical labels and again with upward labels. The plot
        ' area shrinks by the difference, and the axis title moves down by the same amount.
        ' Example: heights of 60 and 45 give 15, so the plot loses 15 points and the title Top
        ' gains 15. The labels end up pointing upward.
        Dim iHeightVertical As Double
        Dim iDifference As Double

        p_Axis.TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationVertical
        iWithHorizontal = p_Axis.Height

        p_Axis.TickLabels.Orientation = XlTickLabelOrientation.xlTickLabelOrientationUpward
        iHeightVertical = p_Axis.Height

        iDifference = iWithHorizontal - iHeightVertical
        ' If vertical labels are not taller, the plot area and title are left as they are.
        If iDifference > 0 Then
            XLUtil.XLChartInExcelHelper.PlotArea_SetHeight(p_Chart, CSng(XLUtil.XLChartInExcelHelper.PlotArea_GetHeight(p_Chart) - iDifference))

            If p_Axis.HasTitle = True Then
                With p_Axis.AxisTitle
                    .Top += iDifference
                End With
            End If

        End If

    End Sub

    Sub SetSeriesToFillColorOrTheme(p_ExcelSeries As Series, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color)
        ' Only the color argument is used. The graph type and curve index are accepted so the
        ' color helpers share one signature, and errors are ignored.
        On Error Resume Next
        p_ExcelSeries.Interior.Color = p_RGBColor
    End Sub

    Sub SetSeriesToBorderColorOrTheme(p_ExcelSeries As Series, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color)
        On Error Resume Next
        p_ExcelSeries.Border.Color = p_RGBColor
    End Sub

    '3.0.09.04.30
    ' change requested DISO band border color for tendency curves.
    ' used for the 5th and 95th Percentile Tendency curves in a Discrete graph
    Sub SetSeriesToBorderSecondaryColorOrTheme(p_ExcelSeries As Series, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color, p_RGBSecondaryColor As System.Drawing.Color)
        ' The border takes p_RGBSecondaryColor; p_RGBColor does not affect the result.
        On Error Resume Next
        p_ExcelSeries.Border.Color = p_RGBSecondaryColor
    End Sub


    Sub SetScatterToMarkerColorOrTheme(p_ExcelSeries As Series, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color, p_MarkerStyle As XlMarkerStyle)
        On Error Resume Next
        ' Setting the marker background to no color leaves the marker hollow, drawn only by its
        ' edge in the given color.
        p_ExcelSeries.MarkerStyle = p_MarkerStyle
        p_ExcelSeries.MarkerBackgroundColorIndex = XlColorIndex.xlColorIndexNone
        p_ExcelSeries.MarkerForegroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_RGBColor, False)
    End Sub

    Sub SetSeriesToMarkerColorOrTheme(p_ExcelSeries As Series, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color)
        On Error Resume Next
        p_ExcelSeries.MarkerForegroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_RGBColor, False)
    End Sub

    Sub SetTorndadoMarkerColorOrTheme(p_ExcelSeries As Series, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color)
        On Error Resume Next
        ' A tornado marker line gets the same color on its marker edge and its connecting border.
        p_ExcelSeries.MarkerForegroundColor = Core.ColorUtil.ColorToCOMRGBInteger(p_RGBColor, False)
        p_ExcelSeries.Border.Color = p_RGBColor
    End Sub

    Sub SetSeriesErrorBarToFillOrTheme(p_ExcelSeriesErrorBar As ErrorBars, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color, p_FillStyle As FillStyle)

        On Error Resume Next
        ' Error bars become thick continuous lines with caps, in the given color. A gradient fill
        ' adds a one-color diagonal gradient with the fixed degree shared by the gradient helpers.
        ' Errors are ignored, so unsupported settings are skipped.
        p_ExcelSeriesErrorBar.Border.LineStyle = XlLineStyle.xlContinuous
        p_ExcelSeriesErrorBar.Border.Weight = XlBorderWeight.xlThick
        p_ExcelSeriesErrorBar.EndStyle = XlEndStyleCap.xlCap
        p_ExcelSeriesErrorBar.Border.Color = p_RGBColor
        If p_FillStyle = FillStyle.GradientColor Then
            p_ExcelSeriesErrorBar.Format.Fill.OneColorGradient(Microsoft.Office.Core.MsoGradientStyle.msoGradientDiagonalUp, 1, 0.23137255)
        End If

    End Sub

    Sub SetSeriesHistogramToFillOrTheme(p_ExcelSeries As Series, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color, p_FillStyle As FillStyle)

        On Error Resume Next
        ' The series gets a thick border in the given color with 12 percent line transparency. A
        ' gradient fill style also applies the one-color gradient. Capping the series error bars
        ' is best effort and is skipped when the series has none.
        p_ExcelSeries.Border.LineStyle = XlLineStyle.xlContinuous
        p_ExcelSeries.Border.Weight = XlBorderWeight.xlThick
        p_ExcelSeries.ErrorBars.EndStyle = XlEndStyleCap.xlCap
        p_ExcelSeries.Border.Color = p_RGBColor
        If p_FillStyle = FillStyle.GradientColor Then
            p_ExcelSeries.Format.Fill.OneColorGradient(Microsoft.Office.Core.MsoGradientStyle.msoGradientDiagonalUp, 1, 0.23137255)
        End If

        p_ExcelSeries.Format.Line.Transparency = 0.12
    End Sub

    Sub SetSeriesHistogramToOutlineOrTheme(p_ExcelSeries As Series, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As Integer, p_FillStyle As FillStyle)

        On Error Resume Next
        ' Same border settings as the fill variant, but the color arrives as an integer and the
        ' line is 80 percent transparent, so the outline is much fainter. No fill is applied.
        p_ExcelSeries.Border.LineStyle = XlLineStyle.xlContinuous
        p_ExcelSeries.Border.Weight = XlBorderWeight.xlThick
        p_ExcelSeries.ErrorBars.EndStyle = XlEndStyleCap.xlCap
        p_ExcelSeries.Border.Color = p_RGBColor

        p_ExcelSeries.Format.Line.Transparency = 0.8
    End Sub
    Sub SetDelimiterToFillOrTheme(p_ExcelSeriesErrorBar As ErrorBars, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color)
        On Error Resume Next
        ' Only the error-bar line color changes here; the line style and weight come from the
        ' caller.
        p_ExcelSeriesErrorBar.Border.Color = p_RGBColor
    End Sub
    Sub SetSeriesToFillOrTheme(p_ExcelSeries As Series, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As System.Drawing.Color, p_FillStyle As FillStyle, p_HatchStyle As Integer, Optional p_GradientVariant As Short = 1)

        On Error Resume Next
        ' The interior color is set first. A gradient style or a hatch style then replaces it with
        ' a one-color gradient or a pattern built by PGrToXLPatternStyle.
        p_ExcelSeries.Interior.Color = p_RGBColor
        If p_FillStyle = FillStyle.GradientColor Then
            p_ExcelSeries.Fill.OneColorGradient(Microsoft.Office.Core.MsoGradientStyle.msoGradientDiagonalUp, 1, 0.23137255)
        ElseIf p_FillStyle = FillStyle.Hatched Then
            p_ExcelSeries.Fill.Patterned(PGrToXLPatternStyle(p_HatchStyle))
        End If

    End Sub

    Sub SetSeriesPointToFillOrTheme(p_ExcelSeriesPoint As Excel.Point, p_GraphType As GraphType, p_CurveIndex As Integer, p_RGBColor As Color, p_FillStyle As FillStyle, p_HatchStyle As Integer)
        ' for Percentile, we decide to fill or outline, just set the fill color

        On Error Resume Next
        ' Same fill rules as SetSeriesToFillOrTheme, applied to one point so a single bar can
        ' differ from its series.
        p_ExcelSeriesPoint.Interior.Color = p_RGBColor
        If p_FillStyle = FillStyle.GradientColor Then
            p_ExcelSeriesPoint.Fill.OneColorGradient(Microsoft.Office.Core.MsoGradientStyle.msoGradientDiagonalUp, 1, 0.23137255)
        ElseIf p_FillStyle = FillStyle.Hatched Then
            p_ExcelSeriesPoint.Fill.Patterned(PGrToXLPatternStyle(p_HatchStyle))
        End If

    End Sub

    Function ColorStrataToImageFile(ByVal p_NumberOfColors As Integer, ByVal p_Colors As Integer()) As String
        ' Draws one horizontal band per color in a 200-pixel-wide image, 50 pixels high per color,
        ' so three colors give 200 by 150. The image is saved as ColorStrata.BMP in the temp
        ' folder, replacing any earlier file of that name, and the path is returned. Zero colors
        ' give an image height of 0.
        Dim _NumberOfColors As Integer = p_NumberOfColors

        Dim _imageWidth As Integer = 200
        Dim _imageHeight As Integer = _NumberOfColors * 50
        Dim userPictureImage As String

        Using myImage As New Bitmap(_imageWidth, _imageHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Using g As Graphics = Graphics.FromImage(myImage)
                CreateColorStrataImage(g, _imageWidth, _imageHeight, p_NumberOfColors, p_Colors, Color.White)
            End Using

            Dim tempFolder As String = Path.GetTempPath()
            Dim userPictureImageFile As String = "ColorStrata.BMP"

            userPictureImage = String.Format("{0}\{1}", tempFolder, userPictureImageFile)
            myImage.Save(userPictureImage)

        End Using

        ColorStrataToImageFile = userPictureImage

    End Function


    Private Sub CreateColorStrataImage(ByVal p_Graphics As Graphics, ByVal p_BoxWidth As Integer, ByVal p_BoxHeight As Integer, ByVal p_NumberOfColors As Integer, ByVal p_Colors As Integer(), ByVal p_BackgroundColor As System.Drawing.Color)
        Dim backgroundColor As System.Drawing.Color = p_BackgroundColor

        ' The background is filled first, and the 4-pixel outlines in the same color frame the
        ' bands and leave gaps between them. Example: height 150 and 3 colors give BoxLimit 142,
        ' band height 142 / 3 - 4 = 43.33, and tops at 8, 55.33 and 102.67, each band 192 wide.
        p_Graphics.FillRectangle(New SolidBrush(p_BackgroundColor), 0, 0, p_BoxWidth, p_BoxHeight)
        Dim xc As Single = p_BoxWidth
        Dim yc As Single = p_BoxHeight


        Dim height As Single, Y As Single
        Dim width As Single
        Dim k As Integer
        Dim BgWeight As Single = 8

        Dim BoxLimit As Single = CSng(yc - BgWeight)
        Dim Gap1 As Single = CSng(8)
        height = CSng(BoxLimit / p_NumberOfColors - Gap1 / 2)
        width = CSng(xc - Gap1)

        For k = 1 To p_NumberOfColors
            Y = (height + Gap1 / 2) * CSng(k - 1) + BgWeight
            ' Colors come in as COM RGB integers and are turned back into drawing colors. p_Colors
            ' must hold at least p_NumberOfColors entries.
            Using shadeBrush As SolidBrush = New SolidBrush(Core.ColorUtil.COMRGBIntegerToColor(p_Colors(k - 1), False))
                Using bgPen As Pen = New Pen(backgroundColor, 4)
                    p_Graphics.FillRectangle(shadeBrush, 1, Y + 1, width - 1, height - 1)
                    p_Graphics.DrawRectangle(bgPen, 0, Y, width, height)
                End Using
            End Using
        Next k

    End Sub

    '4/18/2008 gcr2801
    '3.0.08.09.17 create BoxWhisker Image and save it to a file.
    Function BoxWhiskerToImageFile(ByVal p_LineColor As System.Drawing.Color, ByVal p_FillColor As System.Drawing.Color, ByVal p_BackgroundColor As System.Drawing.Color) As String

        ' Draws a 200 by 300 box-and-whisker picture with a 75 by 105 box and 60-pixel whiskers,
        ' starting 25 pixels from the top. It is saved as BoxWhiskerLegend.BMP in the temp folder,
        ' replacing any earlier file, and the path is returned. Nothing paints the background, so
        ' the new 32-bit image stays transparent around the drawing.
        Dim LineColor As System.Drawing.Color = p_LineColor
        Dim BoxFillColor As System.Drawing.Color = p_FillColor
        Dim BoxWidth As Integer = 75
        Dim BoxHeight As Integer = 105
        Dim WhiskerLength As Integer = 60
        Dim _imageHeight As Integer = 300
        Dim _imageWidth As Integer = 200
        Dim userPictureImage As String

        Using myImage As New Bitmap(_imageWidth, _imageHeight, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Using g As Graphics = Graphics.FromImage(myImage)
                CreateBoxWhiskerImage(g, 0.0, 25.0, LineColor, BoxFillColor, BoxWidth, BoxHeight, WhiskerLength)
            End Using

            Dim tempFolder As String = Path.GetTempPath()
            Dim userPictureImageFile As String = "BoxWhiskerLegend.BMP"

            userPictureImage = String.Format("{0}\{1}", tempFolder, userPictureImageFile)
            myImage.Save(userPictureImage)

        End Using

        BoxWhiskerToImageFile = userPictureImage
    End Function

    '4/16/2009 gcr2801
    Private Sub CreateBoxWhiskerImage(ByVal p_Graphics As Graphics, ByVal p_X As Single, ByVal p_Y As Single, ByVal p_LineColor As System.Drawing.Color, ByVal p_BoxFillColor As System.Drawing.Color, Optional ByVal p_BoxWidth As Single = 74, Optional ByVal p_BoxHeight As Single = 100, Optional ByVal p_WhiskerLength As Single = 75)

        ' Draws the top whisker, the filled box, the bottom whisker, the box outline and then the
        ' median line, so each line sits on top of the fill. With the call above (X 0, Y 25, box
        ' 75 by 105, whisker 60), the whiskers run at x 37.5 from 25 to 85 and from 190 to 250,
        ' the box spans 85 to 190, and the median sits at 137.5.
        Dim X As Single = p_X
        Dim Y As Single = p_Y
        Dim LineColor As System.Drawing.Color = p_LineColor
        Dim BoxFillColor As Color = p_BoxFillColor
        Dim BoxWidth As Single = p_BoxWidth
        Dim BoxHeight As Single = p_BoxHeight
        Dim WhiskerLength As Single = p_WhiskerLength

        Using linePen As Pen = New Pen(LineColor, 1.5)
            Using boxBrush As SolidBrush = New SolidBrush(BoxFillColor)

                'draw top whisker line
                p_Graphics.DrawLine(linePen, X + CSng(BoxWidth / 2), Y, X + CSng(BoxWidth / 2), Y + WhiskerLength)

                'draw box
                p_Graphics.FillRectangle(boxBrush, X, Y + WhiskerLength, BoxWidth, BoxHeight)


                'draw bottom whisker line
                p_Graphics.DrawLine(linePen, X + CSng(BoxWidth / 2), Y + WhiskerLength + BoxHeight, X + CSng(BoxWidth / 2), Y + 2 * WhiskerLength + BoxHeight)

                'draw box outline
                p_Graphics.DrawRectangle(linePen, X, Y + WhiskerLength, BoxWidth, BoxHeight)

                'draw median line
                p_Graphics.DrawLine(linePen, X, Y + WhiskerLength + CSng((BoxHeight / 2)), X + BoxWidth, Y + WhiskerLength + CSng((BoxHeight / 2)))
            End Using
        End Using
    End Sub
End Module
