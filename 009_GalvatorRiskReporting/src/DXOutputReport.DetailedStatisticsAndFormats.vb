Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Partial Public Class DXOutputReport
    Inherits DXReportObject

    ''' <summary>
    ''' Detailed statistics Labels
    ''' </summary>
    ''' <param name="p_TableStatistics">The statistics table</param>
    ''' <param name="p_OutputResult">The output result returned by the simulation</param>
    ''' <param name="p_NumberOfGraphs">The number of graphs should be displayed in the table
    ''' this paramaters determines the number of rows in the table (9 rows default)</param>
    ''' <param name="p_IsInput">To identify if p_OutputResult is an input or an output</param>
    ''' <remarks></remarks>
    Friend Sub StatisticsLabelsDetails(ByRef p_TableStatistics As TableDetailedStatistics, ByVal p_OutputResult As SimulatedResult,
                                       ByVal p_NumberOfGraphs As Integer, ByVal p_IsInput As Boolean)

        Dim l_rows As Integer = p_NumberOfGraphs
        Dim l_currentrow = 9
        Dim l_MestureRow = 13
        Dim l_FilterRow = 4

        'Starting Constants value
        Dim l_Graphrow = l_rows
        Dim l_StatsRow = l_currentrow
        Dim l_MestureFrom = l_MestureRow
        With p_TableStatistics

            'Since the table will has some cells merged from row 1 to 2, we should put the cell text in the left cell
            .Rows(0).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_TableCaption", Nothing, Nothing, Nothing)
            ' We don't need to add this label in a merged cell
            .Rows(1).Cells(0).Text = If(p_IsInput, m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_Input", Nothing, Nothing, Nothing),
                                                   m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_Output", Nothing, Nothing, Nothing))

            ' Add label text to first cell
            .Rows(2).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_Function", Nothing, Nothing, Nothing)

            If l_Graphrow > 0 Then
                .Rows(3).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_Graphs", Nothing, Nothing, Nothing)
            End If
            ' The cell label follows the graph rows. With no graphs it takes row 3.
            .Rows(l_Graphrow + 3).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_Cell", Nothing, Nothing, Nothing)

            'Statistic Rows
            .Rows(l_Graphrow + 4).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_SectionHeader_Statistic", Nothing, Nothing, Nothing)
            .Rows(l_Graphrow + 5).Cells(0).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Minimum, False)
            .Rows(l_Graphrow + 6).Cells(0).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Maximum, False)
            .Rows(l_Graphrow + 7).Cells(0).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Mean, False)
            .Rows(l_Graphrow + 8).Cells(0).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Mode, False)
            .Rows(l_Graphrow + 9).Cells(0).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.StdDeviation, False)
            .Rows(l_Graphrow + 10).Cells(0).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Variance, False)

            .Rows(l_Graphrow + 11).Cells(0).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Skewness, False)
            .Rows(l_Graphrow + 12).Cells(0).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Kurtosis, False)

            .Rows(l_Graphrow + 13).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_Errors", Nothing, Nothing, Nothing)


            'Percentiles
            .Rows(l_Graphrow + l_StatsRow + 5).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_SectionHeader_Percentiles", Nothing, Nothing, Nothing)
            For i = 0 To m_ReportPercentiles.Count - 1
                PutPercentileValueInCell(.Rows(l_Graphrow + l_StatsRow + 6 + i).Cells(0), m_ReportPercentiles(i), Context.Preferences.CumulativeDescendingPercentiles)
            Next

            'Filters Rows
            .Rows(l_Graphrow + l_StatsRow + l_MestureFrom + 6).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_SectionHeader_Filters", Nothing, Nothing, Nothing)
            .Rows(l_Graphrow + l_StatsRow + l_MestureFrom + 7).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_FilterMinimum", Nothing, Nothing, Nothing)
            .Rows(l_Graphrow + l_StatsRow + l_MestureFrom + 8).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_FilterMaximum", Nothing, Nothing, Nothing)
            .Rows(l_Graphrow + l_StatsRow + l_MestureFrom + 9).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_FilterType", Nothing, Nothing, Nothing)
            .Rows(l_Graphrow + l_StatsRow + l_MestureFrom + 10).Cells(0).Text = m_StringServer.ResourceString("TableDetailedStatistics_RowHeader_ValuesFiltered", Nothing, Nothing, Nothing)

        End With
    End Sub
    ''' <summary>
    ''' Summary statistics Labels
    ''' </summary>
    ''' <param name="p_TableSummaryStatistics">The summary Statistics table</param>
    ''' <param name="p_OutputResult">The output result returned by the simulation</param>
    ''' <param name="p_NumberOfGraphs">The number of graphs should be displayed in the table
    ''' this paramaters determines the number of rows in the table (9 rows default)</param>
    ''' <param name="p_IsInput">To identify if p_OutputResult is an input or an output</param>
    ''' <remarks></remarks>
    Friend Sub StatisticsLabelsSummary(ByRef p_TableSummaryStatistics As TableSummaryStatistics, ByVal p_OutputResult As SimulatedResult, ByVal p_NumberOfGraphs As Integer, ByVal p_IsInput As Boolean)


        ' Only the first and last entries of Preferences.Percentiles appear in the summary. An
        ' empty list yields 0 for both.
        Dim l_FirstPercentile = Context.Preferences.Percentiles.FirstOrDefault()
        Dim l_LastPercentile = Context.Preferences.Percentiles.LastOrDefault()

        Dim l_Rows As Integer = p_NumberOfGraphs
        Dim l_CurrentRow = 9
        Dim l_startStatsValue = 2

        Dim l_MinimumCol = 2
        Dim l_StdDevRow = 4

        'Starting Constants
        Dim l_Graphrow = l_Rows
        Dim l_StatsRow = l_CurrentRow

        'End Constants
        With p_TableSummaryStatistics

            .Rows(0).Cells(0).Text = m_StringServer.ResourceString("TableSummaryStatistics_TableCaption", Nothing, Nothing, Nothing)
            .Rows(1).Cells(0).Text = If(p_IsInput, m_StringServer.ResourceString("TableSummaryStatistics_ColumnHeader_Input", Nothing, Nothing, Nothing),
                                                   m_StringServer.ResourceString("TableSummaryStatistics_ColumnHeader_Output", Nothing, Nothing, Nothing))

            .Rows(1).Cells(1).Text = m_StringServer.ResourceString("TableSummaryStatistics_ColumnHeader_Cell", Nothing, Nothing, Nothing)

            If p_NumberOfGraphs > 0 Then
                .Rows(1).Cells(2).Text = m_StringServer.ResourceString("TableSummaryStatistics_ColumnHeader_Graphs", Nothing, Nothing, Nothing)
            End If

            ' Graph columns fill 2 through graphs + 1. With 1 graph, the function column is 3,
            ' Min 4, Max 5, Mean 6, StdDev 7, and the two percentiles are 8 and 9.
            .Rows(1).Cells(l_Graphrow + l_startStatsValue).Text = m_StringServer.ResourceString("TableSummaryStatistics_ColumnHeader_Function", Nothing, Nothing, Nothing)
            'Statistic colmns
            .Rows(1).Cells(l_Graphrow + 3).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Minimum, False)
            .Rows(1).Cells(l_Graphrow + 4).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Maximum, False)
            .Rows(1).Cells(l_Graphrow + 5).Text = EnumText.DistributionStatistic(Context, DistributionStatistic.Mean, False)
            .Rows(1).Cells(l_Graphrow + l_MinimumCol + l_StdDevRow).Text = m_StringServer.ResourceString("TableSummaryStatistics_ColumnHeader_StdDev", Nothing, Nothing, Nothing)

            ' For descending percentiles the complement is taken here, so 0.05 shows as 0.95,
            ' and False is passed. The detailed table passes the preference flag to
            ' PutPercentileValueInCell instead.
            PutPercentileValueInCell(.Rows(1).Cells(l_Graphrow + l_MinimumCol + l_StdDevRow + 1), If(Context.Preferences.CumulativeDescendingPercentiles, 1 - l_FirstPercentile, l_FirstPercentile), False)
            PutPercentileValueInCell(.Rows(1).Cells(l_Graphrow + l_MinimumCol + l_StdDevRow + 2), If(Context.Preferences.CumulativeDescendingPercentiles, 1 - l_LastPercentile, l_LastPercentile), False)

        End With
    End Sub

    ''' <summary>
    ''' Put the value in the defined cell, and give it the correct formatting based on the category of 
    ''' the statistic (normal/scientific) of the value.
    ''' </summary>
    ''' <remarks>Since it is a byref, we do not need to return it from this function.</remarks>
    Friend Sub PutValuesInTableCell(ByRef p_Cell As XRTableCell, ByVal p_Value As Double, ByVal p_DistributionStat As DistributionStatistic, ByVal p_Formatter As DistributionNumberFormatter,
                                    Optional ByVal p_DefaultText As String = "", Optional ByVal p_DefaultFormatString As String = "")

        ' An empty p_DefaultText always takes the formatter path, so an empty string cannot be
        ' forced as the cell text.
        If p_DefaultText = "" Then
            p_Cell.Text = p_Formatter.FormatStatistic(p_Value, p_DistributionStat, True)

            'If p_Value is finite we can add it to the table cell
            If Not (Double.IsNegativeInfinity(p_Value) Or Double.IsPositiveInfinity(p_Value)) Then
                ' Infinite values keep only their formatted text. Excel cannot hold infinity
                ' as a number. NaN is not excluded and is still assigned.
                p_Cell.Value = p_Value
            End If
            p_Cell.XlsxFormatString = p_Formatter.ExcelNumberFormatEquivalent(p_Value, p_DistributionStat)
        Else
            ' The caller's text and format are used as given. The error and filtered counts
            ' rely on this to export as plain integers with format "0".
            p_Cell.Text = p_DefaultText
            p_Cell.Value = p_Value
            p_Cell.XlsxFormatString = p_DefaultFormatString
        End If


    End Sub

    ''' <summary>
    ''' Picks the Excel format string for a statistic so the exported number shows the same
    ''' precision as the report text.
    ''' </summary>
    Friend Function XLFormatStringBasedOnStatistics(ByVal p_DistributionStat As DistributionStatistic,
                                                   ByVal p_Formatter As DistributionNumberFormatter,
                                               ByVal p_Value As Double,
                                               ByVal p_ExcelOriginalFormat As String) As String
        Dim l_formatString As String = "General"

        ' A NaN returns "General" before any formatter is consulted.
        If Double.IsNaN(p_Value) Then Return l_formatString
        Select Case p_DistributionStat
            Case DistributionStatistic.Practical, DistributionStatistic.Minimum, DistributionStatistic.Maximum, DistributionStatistic.Mean, DistributionStatistic.Mode,
                 DistributionStatistic.StdDeviation, DistributionStatistic.Percentile

                ' Scientific values keep the formatter's own Excel format and get no decimal
                ' adjustment.
                If p_Formatter.Category <> NumberFormatCategory.Scientific Then  ' scientific format is set on y-axis values on graph curves axis
                    Dim l_formattedString As String = FormatUtil.DistributedRangeFormatString(p_Value, p_Formatter.DistributedRange, p_Formatter.Category, True)
                    ' A .NET standard format such as "N3" gives the decimal count directly.
                    ' For example, "N3" turns "#,##0" into "#,##0.000".
                    If l_formattedString.StartsWith("N") Then  'if Norma number format, we know the number of dicimal 
                        'Dynamic xlsxformatstring based on the number of decimals

                        Dim l_numDecimal As Integer = Convert.ToInt32(Galvator.DT.Core.StringUtil.RemoveLeadingString(l_formattedString, "N"))
                        l_formatString = CorrectDecimalPlacesInFormat(p_ExcelOriginalFormat, l_numDecimal)
                    Else
                        l_formatString = p_Formatter.ExcelNumberFormatEquivalent(p_Value)
                    End If

                Else
                    l_formatString = p_Formatter.ExcelNumberFormatEquivalent(p_Value)
                End If
            Case DistributionStatistic.Variance
                ' Variance may require modified numeric format; e.g., scientific format if value is very large.
                l_formatString = ParsedExcelNumberFormat.ExcelNumberFormatString(FormatUtil.FormatVarianceValue(p_Value), "General")
            Case DistributionStatistic.Skewness, DistributionStatistic.Kurtosis
                ' Skewness values have format "0.0000"
                l_formatString = "0.0000"
            Case Else
                l_formatString = "General"
        End Select

        Return l_formatString
    End Function

    ''' <summary>
    ''' Adds decimal places to every section of an Excel number format so exported cells show as
    ''' many decimals as the report text.
    ''' </summary>
    Private Function CorrectDecimalPlacesInFormat(ByVal p_ExcelNumberFormat As String,
                                                  ByVal p_NumberOfDecimals As Integer) As String

        ' The match is exact and case-sensitive, so only "General" skips the section rewrite.
        If p_ExcelNumberFormat.Equals("General") Then
            Return p_ExcelNumberFormat
        End If

        ' Cell Number Format String contains two or three formencoded formats (for Positive-Negative-Zero numbers)--
        ' the string must be split into separate formats, each of which must be parsed and then reassembled into the
        ' composite.
        Dim l_numFormats() = p_ExcelNumberFormat.Split(";"c)
        Dim l_adjFormats As New List(Of String)

        For Each l_format As String In l_numFormats
            Dim l_correctedFormat As String = ""
            Dim l_numDecimalThisFormat As Integer = p_NumberOfDecimals

            Dim l_dotPostionIndex As Integer = InStr(l_format, ".")
            If l_format.Contains(".") Then
                Dim l_takeDecimalFrom = Mid(l_format, l_dotPostionIndex)
                ' check if already has decimal places in it

                Dim l_HasNumDecFromIndex = (From x As Char In l_takeDecimalFrom
                                            Where x = "#" Or x = "?" Or x = "0" Select x).Count
                ' Every #, ? or 0 after the first point in this section counts as an existing
                ' decimal. For example, "0.00" with 3 wanted decimals leaves 1 to add.
                l_numDecimalThisFormat = p_NumberOfDecimals - l_HasNumDecFromIndex
            End If

            If l_dotPostionIndex > 0 Then     ' If decimal point already exists in format string
                ' Decimals are only ever added. A section that already has enough, or more, is
                ' kept as it is.
                If l_numDecimalThisFormat <= 0 Then
                    l_adjFormats.Add(l_format)
                    Continue For
                Else
                    ' Insert takes a zero-based index while InStr is one-based, so the new
                    ' zeros go after the first character following the point and the existing
                    ' placeholders stay together. For example, "0.0" needing 3 decimals
                    ' becomes "0.000".
                    l_correctedFormat = l_format.Insert(l_dotPostionIndex + 1, StrDup(l_numDecimalThisFormat, "0"))
                End If
            Else
                ' cases: no dot (.) found previously, search reversely to find the last "#", "?" or "0", then insert "." and number of "0"
                For i = Len(l_format) - 1 To 0 Step -1
                    If l_numDecimalThisFormat > 0 AndAlso (l_format(i) = "#" Or l_format(i) = "?" Or l_format(i) = "0") Then
                        ' A section with no point gets "." and the zeros right after its last
                        ' digit placeholder. For example, "(#,##0)" with 2 decimals becomes
                        ' "(#,##0.00)".
                        l_correctedFormat = l_format.Insert(i + 1, "." & StrDup(l_numDecimalThisFormat, "0"))
                        Exit For
                    End If
                Next

                ' in case cell has integer value and format has "0" only,  then correctedFormat is empty
                If Len(l_correctedFormat) = 0 Then
                    ' This is reached when a section holds no #, ? or 0 at all, such as "@",
                    ' or when no decimals are wanted. That section passes through unchanged.
                    l_correctedFormat = l_format
                End If

            End If

            l_adjFormats.Add(l_correctedFormat)
        Next
        ' Rejoining with ";" keeps the sections in their original positive, negative and zero
        ' order.
        Return String.Join(";", l_adjFormats)
    End Function

    ''' <summary>
    ''' Detailed statistics Values
    ''' </summary>
    ''' <param name="p_TableStatistics">The statistics table</param>
    ''' <param name="p_OutputResult">The output result returned by the simulation</param>
    ''' <param name="p_Index">Cell column index</param>
    ''' <param name="p_NumberOfGraphs">The number of graphs should be displayed in the table
    ''' this paramaters determines the number of rows in the table (9 rows default)</param>
    ''' <remarks></remarks>
    Friend Sub StatisticsDataDetails(ByRef p_TableStatistics As TableDetailedStatistics, ByVal p_OutputResult As SimulatedResult,
                                     ByVal p_Index As Integer, ByVal p_NumberOfGraphs As Integer)

        Dim l_percentilesArray As Double() = m_ReportPercentiles.ToArray()

        ' The labels and values both come from m_ReportPercentiles, so percentile row i always
        ' pairs the label and value of the same entry.
        Dim l_percentileValues As Double() = p_OutputResult.PtoX(l_percentilesArray)
        Dim l_resultantstats As Statistics = p_OutputResult.Statistics
        Dim l_numDistFormatter As DistributionNumberFormatter = p_OutputResult.NumberFormatter

        Dim l_graphsRows As Integer = p_NumberOfGraphs

        Dim l_statsRows = 9
        Dim l_mesureRows = 13
        Dim l_filterRows = 2

        'Starting Constants
        Dim l_index = 1 'starting Column
        Dim l_graph = l_filterRows + 1
        ' These offsets must stay in step with the rows StatisticsLabelsDetails labels. With 1
        ' graph, l_graphnsamples is 5, statistics start at row 6, l_StatsFrom is 9 + 5 + 2 =
        ' 16 and l_mesureFrom is 16 + 13 + 1 = 30. The labels use the same rows.
        Dim l_graphnsamples = l_graph + l_graphsRows + 1
        Dim l_StatsFrom = l_statsRows + l_graphnsamples + 2


        Dim l_mesureFrom = l_StatsFrom + l_mesureRows + 1

        'Add the text to the inputs column
        p_TableStatistics.Rows(1).Cells(p_Index + l_index).Text = p_OutputResult.Name(True)


        p_TableStatistics.Rows(2).Cells(p_Index + l_index).Text = p_OutputResult.FormulaLocal
        'Curve

        If p_NumberOfGraphs > 0 Then
            Dim l_height As Single = p_TableStatistics.Rows(l_graph).Cells(p_Index + l_index).HeightF
            Dim l_width As Single = p_TableStatistics.Rows(l_graph).Cells(p_Index + l_index).WidthF

            Dim l_distBitmap As Bitmap

            Using l_resultGraph As DistributionGraph = Graphs.SimResultDistributionGraph(p_OutputResult, GraphDefaultsMode.ApplyUserPreferences, False)


                ' The bitmap is drawn at 96 DPI, so the cell size is converted from report
                ' units. For example, in hundredths of an inch (100 DPI), a 200 x 100 cell
                ' gives 192 x 96 pixels.
                Dim sizereport As Size = DevExpress.XtraPrinting.GraphicsUnitConverter.Convert(New Size(CInt(l_width), CInt(l_height)), MyBase.ReportUnit.ToDpi(), 96.0F)

                ' The chart takes the distribution and cumulative overlay formats set up for
                ' the detailed statistics report.
                l_resultGraph.DistributionDisplayFormat = Me.ReportSetup.ParseDistributionDisplayFormat(Me.ReportSetup.GetDistributionFormatForReportType(ReportType.DetailedStatisticsV8))
                l_resultGraph.SecondaryAxisDisplay = ReportSetup.ParseCumulativeOverlayFormat(ReportSetup.CumulativeOverlayDetailsFormat)
                l_distBitmap = l_resultGraph.ConstructBitmap(sizereport, True)

            End Using

            Dim l_image As XRPictureBox = New XRPictureBox
            l_image.HeightF = p_TableStatistics.Rows(l_graph).Cells(p_Index + l_index).HeightF
            l_image.WidthF = p_TableStatistics.Rows(l_graph).Cells(p_Index + l_index).WidthF
            ' The picture box is given the cell's size and stretches the bitmap to fill it.
            l_image.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
            l_image.Image = l_distBitmap

            ' The picture box becomes a child control of the graph cell rather than cell text.
            p_TableStatistics.Rows(l_graph).Cells(p_Index + l_index).Controls.AddRange(New XRControl() {l_image})

            ' With graphs, row 3 holds the image and the cell address goes directly below it.
            p_TableStatistics.Rows(l_graph + 1).Cells(p_Index + l_index).Text = p_OutputResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
        Else
            ' With no graphs, row 3 holds the cell address.
            p_TableStatistics.Rows(l_graph).Cells(p_Index + l_index).Text = p_OutputResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell)
        End If


        With p_TableStatistics
            'Put Values to the Table
            '#Stats
            PutValuesInTableCell(.Rows(l_graphnsamples + 1).Cells(p_Index + l_index), l_resultantstats.Minimum, DistributionStatistic.Minimum, l_numDistFormatter)
            PutValuesInTableCell(.Rows(l_graphnsamples + 2).Cells(p_Index + l_index), l_resultantstats.Maximum, DistributionStatistic.Maximum, l_numDistFormatter)
            PutValuesInTableCell(.Rows(l_graphnsamples + 3).Cells(p_Index + l_index), l_resultantstats.Mean, DistributionStatistic.Mean, l_numDistFormatter)
            PutValuesInTableCell(.Rows(l_graphnsamples + 4).Cells(p_Index + l_index), l_resultantstats.Mode, DistributionStatistic.Mode, l_numDistFormatter)
            PutValuesInTableCell(.Rows(l_graphnsamples + 5).Cells(p_Index + l_index), l_resultantstats.StandardDeviation, DistributionStatistic.StdDeviation, l_numDistFormatter)
            PutValuesInTableCell(.Rows(l_graphnsamples + 6).Cells(p_Index + l_index), l_resultantstats.Variance, DistributionStatistic.Variance, l_numDistFormatter)
            PutValuesInTableCell(.Rows(l_graphnsamples + 7).Cells(p_Index + l_index), l_resultantstats.Skewness, DistributionStatistic.Skewness, l_numDistFormatter)
            PutValuesInTableCell(.Rows(l_graphnsamples + 8).Cells(p_Index + l_index), l_resultantstats.Kurtosis, DistributionStatistic.Kurtosis, l_numDistFormatter)
            ' The count bypasses the statistic formatter and is written as an integer with
            ' format "0".
            PutValuesInTableCell(.Rows(l_graphnsamples + 9).Cells(p_Index + l_index), p_OutputResult.Statistics.NumErrorValues, DistributionStatistic.Practical, l_numDistFormatter, p_OutputResult.Statistics.NumErrorValues.ToString(), "0")

            'Percentiles
            'Put the values here becuse we might add some stats before.
            For l_i As Integer = 0 To l_percentileValues.Count - 1


                PutValuesInTableCell(.Rows(l_StatsFrom + l_i).Cells(p_Index + l_index), l_percentileValues(l_i), DistributionStatistic.Percentile, l_numDistFormatter)

            Next


            'Filters Values

            If p_OutputResult.Filter(True) IsNot Nothing Then
                ' Value filters show MinX and MaxX as numbers. Any other filter type shows
                ' them as percentiles.
                If p_OutputResult.Filter(True).ValueType = FilterValueType.ActualValue Then
                    PutValuesInTableCell(.Rows(l_mesureFrom).Cells(p_Index + l_index), p_OutputResult.Filter(True).MinX, DistributionStatistic.Practical, l_numDistFormatter)
                    PutValuesInTableCell(.Rows(l_mesureFrom + 1).Cells(p_Index + l_index), p_OutputResult.Filter(True).MaxX, DistributionStatistic.Practical, l_numDistFormatter)
                Else
                    PutPercentileValueInCell(.Rows(l_mesureFrom).Cells(p_Index + l_index), p_OutputResult.Filter(True).MinX, False)
                    PutPercentileValueInCell(.Rows(l_mesureFrom + 1).Cells(p_Index + l_index), p_OutputResult.Filter(True).MaxX, False)
                End If
                ' This writes the enum member name as the type text.
                .Rows(l_mesureFrom + 2).Cells(p_Index + l_index).Text = p_OutputResult.Filter(True).ValueType.ToString
            End If


            ' The filtered count is written even when there is no filter, while the three
            ' filter rows above stay blank.
            PutValuesInTableCell(.Rows(l_mesureFrom + 3).Cells(p_Index + l_index), p_OutputResult.Statistics.NumFilteredValues, DistributionStatistic.Practical, l_numDistFormatter, p_OutputResult.Statistics.NumFilteredValues.ToString(), "0")

            'Put Values to the Table end

        End With
    End Sub

End Class
