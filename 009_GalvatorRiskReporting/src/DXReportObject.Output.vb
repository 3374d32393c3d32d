' Fills the rows of prebuilt report tables with simulation output data. It writes summary
' statistics with an embedded distribution graph, a ranked list of inputs by their sensitivity on
' an output (optionally with a scatter thumbnail per input), and per-scenario input significance
' columns. Every fill method addresses cells by fixed column positions, adding two rows when the
' table has a header (caption row plus column-heading row), so the tables passed in must have a
' matching row and cell layout. The label methods write rows 0 and 1, and the data methods write
' the rows below them. Scatter images come from two GetScatterForOutputInput overloads that differ
' only in how highlight options are built; both hand off to GenerateScatterFromOptions.
#Region " Imports "

Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.Native
Imports Galvator.DT.Simulation
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Schedule


#End Region

Partial Public Class DXOutputReport
    Inherits DXReportObject

    '===============================================================================
    '= Class level declarations
    '===============================================================================

    '===============================================================================
    '= Methods
    '===============================================================================

#Region " Statistics data summary "


    'POTENTIALLY DEBUG-ONLY CALLS:
    '  StatisticsDataSummary()
    '  StatisticsLabels()
    Friend Sub StatisticsDataSummary(ByRef p_TableStatistics As TableSummaryStatistics, _
                                     p_OutputResult As SimulatedResult, p_Index As Integer, p_NumberOfGraphs As Integer)
        'This method fills in values from the Statistics page.

        Dim arrayPercentilesToShow() As Double = New Double() {Context.Preferences.Percentiles.FirstOrDefault, Context.Preferences.Percentiles.LastOrDefault}
        ' Only the first and last configured percentiles are shown; on an empty list
        ' FirstOrDefault and LastOrDefault give 0 for both. PtoX maps these two probabilities to
        ' output values, which go into the final two data columns.
        Dim arrayValuesAtPercentiles() As Double = p_OutputResult.PtoX(arrayPercentilesToShow)

        Dim stats As Statistics = p_OutputResult.Statistics
        Dim dfmt As DistributionNumberFormatter = p_OutputResult.NumberFormatter

        Dim numberOfGraphs = p_NumberOfGraphs
        ' numberOfRows is the count of the four statistic columns (minimum, maximum, mean,
        ' standard deviation), so OffsetForLabels steps past them to reach the percentile columns.
        Dim numberOfRows As Integer = 4
        Dim OffsetForCell As Integer = 1    'leave room for cell address
        ' Column layout with one graph: 0 name, 1 cell address, 2 graph, 3 formula, 4 to 7
        ' statistics, 8 and 9 percentiles. With zero graphs everything after the address shifts
        ' left by one: formula 2, statistics 3 to 6, percentiles 7 and 8.
        Dim OffsetForGraphs As Integer = numberOfGraphs
        Dim OffsetForLabels As Integer = numberOfRows

        Dim offsetForAll As Integer = 0
        ' A header takes the caption row and the column-heading row, so p_Index 0 lands on table
        ' row 2.
        If p_TableStatistics.HasHeader Then offsetForAll = 2


        'name and axis label
        CType(p_TableStatistics.Rows(offsetForAll + p_Index).Cells(0), XRFieldEmbeddableControl).Text = p_OutputResult.Name()

        'make and format graph
        If (numberOfGraphs > 0) Then
            Dim mf As System.Drawing.Imaging.Metafile
            ' The graph is sized from the graph cell (column OffsetForCell + 1), so the picture
            ' fits the column the table designer set.
            Dim graphHeightInPoints As Single = CType(p_TableStatistics.Rows(offsetForAll + p_Index).Cells(OffsetForCell + 1), XRTableCell).HeightF
            Dim graphWidthInPoints As Single = CType(p_TableStatistics.Rows(offsetForAll + p_Index).Cells(OffsetForCell + 1), XRTableCell).WidthF

            ' The graph object is disposed at End Using, but the metafile it produced is kept in
            ' mf and used below.
            Using graph As DistributionGraph = Graphs.SimResultDistributionGraph(p_OutputResult, GraphDefaultsMode.ApplyUserPreferences, False)
                ' CInt rounds the float cell size to whole units, e.g. 120.6 becomes 121.
                Dim graphSize As Size = New Size(CInt(graphWidthInPoints), CInt(graphHeightInPoints))
                ' Display and cumulative-overlay formats come from the report setup for the
                ' summary statistics report type, not from the graph defaults alone.
                graph.DistributionDisplayFormat = ReportSetup.ParseDistributionDisplayFormat(ReportSetup.GetDistributionFormatForReportType(ReportType.SummaryStatisticsV8))
                graph.SecondaryAxisDisplay = ReportSetup.ParseCumulativeOverlayFormat(ReportSetup.CumulativeOverlaySummaryFormat)
                mf = graph.ConstructMetafile(graphSize, False)
            End Using

            Dim picGraph As New XRPictureBox
            picGraph.HeightF = CType(p_TableStatistics.Rows(offsetForAll + p_Index).Cells(OffsetForCell + 1), XRTableCell).HeightF
            picGraph.WidthF = CType(p_TableStatistics.Rows(offsetForAll + p_Index).Cells(OffsetForCell + 1), XRTableCell).WidthF
            ' StretchImage makes the metafile fill the cell's float size even where the rounded
            ' graph size differs slightly.
            picGraph.Sizing = ImageSizeMode.StretchImage
            picGraph.Image = mf
            CType(p_TableStatistics.Rows(offsetForAll + p_Index).Cells(OffsetForCell + 1), XRTableCell).Controls.AddRange(New XRControl() {picGraph})
        End If

        ' OffsetForCell + 0 is column 1, the cell-address column, placed before the graph column.
        CType(p_TableStatistics.Rows(offsetForAll + p_Index).Cells(OffsetForCell + 0), XRFieldEmbeddableControl).Text = p_OutputResult.ExcelCellAddressDisplayText(1)

        'everything else
        CType(p_TableStatistics.Rows(offsetForAll + p_Index).Cells(OffsetForCell + OffsetForGraphs + 1), XRFieldEmbeddableControl).Text = p_OutputResult.FormulaLocal
        ' The four statistics occupy the consecutive columns right after the formula column, each
        ' formatted through PutValuesInTableCell with the output's number formatter.
        With p_TableStatistics
            PutValuesInTableCell(CType(.Rows(offsetForAll + p_Index).Cells(OffsetForCell + OffsetForGraphs + 2), XRTableCell), stats.Minimum, DistributionStatistic.Minimum, dfmt)
            PutValuesInTableCell(CType(.Rows(offsetForAll + p_Index).Cells(OffsetForCell + OffsetForGraphs + 3), XRTableCell), stats.Maximum, DistributionStatistic.Maximum, dfmt)
            PutValuesInTableCell(CType(.Rows(offsetForAll + p_Index).Cells(OffsetForCell + OffsetForGraphs + 4), XRTableCell), stats.Mean, DistributionStatistic.Mean, dfmt)
            PutValuesInTableCell(CType(.Rows(offsetForAll + p_Index).Cells(OffsetForCell + OffsetForGraphs + 5), XRTableCell), stats.StandardDeviation, DistributionStatistic.StdDeviation, dfmt)
        End With
        ' iper 0 is the first (lower) percentile and iper 1 the last. The +2 skips the formula
        ' column (+1), so with OffsetForLabels 4 the percentiles sit at offsets +6 and +7 after
        ' the graph columns.
        For iper = 0 To 1
            PutValuesInTableCell(CType(p_TableStatistics.Rows(offsetForAll + p_Index).Cells(OffsetForCell + OffsetForGraphs + OffsetForLabels + iper + 2), XRTableCell), arrayValuesAtPercentiles(iper), DistributionStatistic.Percentile, dfmt)
        Next

    End Sub

#End Region

#Region " Sensitivity data summary "


    'NOTE: This method is used in both SIN and MIN cases (the way it uses p_OutputResults to generate the correct data for the cells is very cool)
    'POTENTIALLY DEBUG-ONLY CALLS:
    '  SensitivityLabelsMultiple()
    '  SensitivityDataMultiple()
    Friend Sub SensitivityLabelsMultiple(ByRef p_TableSensitivityMultiple As TableSensitivityMultiple, p_SensitivitySettings As SensitivitySettings)

        With p_TableSensitivityMultiple
            ' Row 0 holds the caption and row 1 the column headings for cells 0 to 3. Cell 4's
            ' heading depends on the calculation method and is set after the Select.
            CType(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivityAnalysis_TableCaption")
            CType(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_Rank")
            CType(.Rows(1).Cells(1), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_Cell")
            CType(.Rows(1).Cells(2), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_Name")
            CType(.Rows(1).Cells(3), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_Description")

            Dim txt_SetupColumn As String = Nothing
            ' A calculation method not listed here leaves txt_SetupColumn as Nothing for the
            ' value-column heading.
            Select Case p_SensitivitySettings.CalculationMethod
                Case SensitivityTornadoFormat.ChangeInOutputStatistic
                    Dim statName As String = EnumText.DistributionStatistic(Context, p_SensitivitySettings.Statistic)
                    If p_SensitivitySettings.Statistic = DistributionStatistic.Percentile Then
                        ' For a percentile statistic the label gets the percentile appended,
                        ' formatted according to the ascending or descending cumulative
                        ' preference.
                        statName &= " " & FormatUtil.FormatPercentileLabel(p_SensitivitySettings.Percentile, Context.Preferences.CumulativeDescendingPercentiles)
                    End If
                    ' The statistic name is passed as an argument into the resource string, so the
                    ' heading reads as a range of that statistic.
                    txt_SetupColumn = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_RangeOfStatistic", statName)

                Case SensitivityTornadoFormat.ContributionToVariance
                    txt_SetupColumn = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_ContributionToVariance")

                Case SensitivityTornadoFormat.CorrelationCoefficients
                    txt_SetupColumn = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_CorrelationCoefficient")

                Case SensitivityTornadoFormat.RegressionCoefficients
                    txt_SetupColumn = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_RegressionCoefficient")

                Case SensitivityTornadoFormat.RegressionMappedValues
                    txt_SetupColumn = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_RegressionMappedValue")

            End Select
            CType(.Rows(1).Cells(4), XRFieldEmbeddableControl).Text = txt_SetupColumn
        End With
    End Sub

    ''' <summary>
    ''' Only the caption and the first three headings are written here. Each scenario column from
    ''' cell 3 onward is headed by ScenarioDataMultiple when that scenario's data is filled.
    ''' </summary>
    Friend Sub ScenariosLabelsMultiple(ByRef p_TableScenariosMultiple As TableScenariosMultiple, p_Context As RiskContext)

        With p_TableScenariosMultiple
            CType(.Rows(0).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableScenarios_TableCaption")
            CType(.Rows(1).Cells(0), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableScenarios_ColumnHeader_Rank")
            CType(.Rows(1).Cells(1), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableScenarios_ColumnHeader_Cell")
            CType(.Rows(1).Cells(2), XRFieldEmbeddableControl).Text = m_StringServer.ResourceString("TableScenarios_ColumnHeader_Name")
        End With

    End Sub

    ''' <summary>
    ''' Writes one row per input, in the order the chosen result collection returns them; rank is
    ''' simply the position in that order, starting at 1. Rows are indexed directly, so the table
    ''' needs at least offsetForAll plus the number of results rows. p_HeaderTable, when given,
    ''' receives the r-squared text in place of this table's row 1.
    ''' </summary>
    Friend Sub SensitivityDataMultiple(ByRef p_TableSensitivityMultiple As TableSensitivityMultiple,
                                       p_OutputResult As SimulatedResult, p_SimulationResults As SimulationResults,
                                       p_SensitivitySettings As SensitivitySettings, p_IncludeScatters As Boolean, Optional p_HeaderTable As DXTable = Nothing)


        'Fill in values for a Multiple Input Sensitivity table, according to category


        Dim dictionaryInputRankedOrder As New Dictionary(Of Integer, Integer)
        Dim sensMethod As SensitivityTornadoFormat = p_SensitivitySettings.CalculationMethod
        Dim swResults As OutputSimResults.StepwiseRegressionResults
        Dim correlationResults As OutputSimResults.CorrelationResult()
        Dim conditionalSensitivityResults As OutputSimResults.ConditionalSensitivityResults()

        Dim dfmt As DistributionNumberFormatter = p_OutputResult.NumberFormatter


        Dim xr As XRPictureBox = Nothing
        Dim rRef As New SimulatedResultReference(p_OutputResult)
        Dim simIndex As Integer = p_OutputResult.SimulationIndex

        swResults = Nothing
        correlationResults = Nothing
        conditionalSensitivityResults = Nothing

        Dim offsetForAll = 0
        If p_TableSensitivityMultiple.HasHeader Then offsetForAll = 2

        ' Just one result collection is fetched for the chosen method. Regression coefficients and
        ' mapped values are ordered by standardized coefficient, and contribution to variance by
        ' its fraction of the regression sum of squares.
        If sensMethod = SensitivityTornadoFormat.RegressionCoefficients Or sensMethod = SensitivityTornadoFormat.RegressionMappedValues Then
            swResults = p_OutputResult.GetStepwiseRegressionResults(OutputSimResults.StepwiseRegressionResults.OrderMethod.stdBCoeff)
        ElseIf sensMethod = SensitivityTornadoFormat.ContributionToVariance Then
            swResults = p_OutputResult.GetStepwiseRegressionResults(OutputSimResults.StepwiseRegressionResults.OrderMethod.sssrFraction)
        ElseIf sensMethod = SensitivityTornadoFormat.CorrelationCoefficients Then
            correlationResults = p_OutputResult.GetCorrelationResults()
        ElseIf sensMethod = SensitivityTornadoFormat.ChangeInOutputStatistic Then
            ' The conditional results depend on the divisions, statistic, percentile and maximum
            ' tornado bar settings, so the rows follow those settings.
            conditionalSensitivityResults = p_OutputResult.GetConditionalSensitivityResults(p_SensitivitySettings.NumDivisions, p_SensitivitySettings.Statistic, p_SensitivitySettings.Percentile, p_SensitivitySettings.GraphMaxTornadoBars)
        End If

        Dim rank As Integer = 0     'note that we iterated rank in main loop because rank is different when working with multiple input
        ' Every scatter in this table uses the size of cell 4 in the first data row, so all
        ' thumbnails match that column.
        Dim graphHeightInPoints As Single = CType(p_TableSensitivityMultiple.Rows(offsetForAll + 0).Cells(4), XRTableCell).HeightF
        Dim graphWidthInPoints As Single = CType(p_TableSensitivityMultiple.Rows(offsetForAll + 0).Cells(4), XRTableCell).WidthF

        Dim value As Double = Nothing
        Dim valueText As String = Nothing

        Select Case (sensMethod)
            Case SensitivityTornadoFormat.RegressionCoefficients, SensitivityTornadoFormat.RegressionMappedValues, SensitivityTornadoFormat.ContributionToVariance
                ' Row offsetForAll + rank - 1 puts rank 1 on row 2 when there is a header and on
                ' row 0 without one.
                For Each r In swResults.Coeffs
                    ' simInputResult comes from the output's own simulation so the scatter pairs
                    ' matching samples. The text columns use the input from simulation 0
                    ' (inputResult below).
                    Dim simInputResult As SimulatedResult = p_SimulationResults.SimulatedInputResult(r.InputIndex, simIndex)
                    rank += 1
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(0), XRFieldEmbeddableControl).Text = "#" & rank.ToString
                    Dim inputResult As SimulatedResult = p_SimulationResults.SimulatedInputResult(r.InputIndex, 0)
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(1), XRFieldEmbeddableControl).Text = inputResult.ExcelCellAddressDisplayText(1)
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(2), XRFieldEmbeddableControl).Text = inputResult.Name
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(3), XRFieldEmbeddableControl).Text = inputResult.FormulaLocal
                    If (sensMethod = SensitivityTornadoFormat.RegressionCoefficients) Then
                        value = r.StandardizedB
                        ' N4 gives four decimals in the current culture, e.g. 0.43217 becomes
                        ' 0.4322. The "0.0000" pattern is passed so the cell value is formatted
                        ' the same way.
                        valueText = value.ToString("N4")
                        PutValuesInTableCell(CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(4), XRTableCell), value, p_SensitivitySettings.Statistic, dfmt, valueText, "0.0000")
                    ElseIf (sensMethod = SensitivityTornadoFormat.RegressionMappedValues) Then
                        value = r.Mapped
                        ' Mapped values are formatted as the selected statistic, in the output's
                        ' units.
                        valueText = dfmt.FormatStatistic(value, p_SensitivitySettings.Statistic, True)
                        PutValuesInTableCell(CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(4), XRTableCell), value, p_SensitivitySettings.Statistic, dfmt)
                    ElseIf (sensMethod = SensitivityTornadoFormat.ContributionToVariance) Then
                        value = r.SssrFraction
                        ' The variance fraction is shown as a percentage, matching the "0.00%"
                        ' pattern passed with it.
                        valueText = DialogUtilities.GetFormattedPercentile(value)
                        PutValuesInTableCell(CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(4), XRTableCell), value, p_SensitivitySettings.Statistic, dfmt, valueText, "0.00%")
                    End If

                    ' Add Scatter graph
                    If p_IncludeScatters Then
                        ' valueText is drawn as the thumbnail caption, so each scatter shows the
                        ' same figure as its cell.
                        xr = GetScatterForOutputInput(p_OutputResult, simInputResult, graphHeightInPoints, graphWidthInPoints, valueText, p_SensitivitySettings)
                        CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(4), XRTableCell).Controls.AddRange(New XRControl() {xr})
                    End If

                    ' Dictionary.Add throws if the same InputIndex occurs twice in the results.
                    dictionaryInputRankedOrder.Add(r.InputIndex, rank)
                Next r

                'this one requires header
                If sensMethod = SensitivityTornadoFormat.RegressionCoefficients Then

                    'write r-squared of the regression at top of column
                    Dim rSquaredText As String = m_StringServer.ResourceString("TableSensitivityAnalysis_ColumnHeader_RSquared") & "=" & FormatUtil.FormatVarianceValue(swResults.RSquared, Context.Language)

                    If (p_HeaderTable Is Nothing) Then
                        With p_TableSensitivityMultiple.Rows(1).Cells(4)
                            .Text = .Text & Environment.NewLine & rSquaredText
                        End With
                    Else
                        With p_HeaderTable.Rows(1).Cells(4)
                            .Text = .Text & Environment.NewLine & rSquaredText
                        End With
                    End If

                End If

            ' Same row layout as the regression case; only the value source and its four-decimal
            ' formatting differ.
            Case SensitivityTornadoFormat.CorrelationCoefficients   'get correlation results and report ranked by CorrCoeff of Input on Output
                For Each r In correlationResults
                    Dim simInputResult As SimulatedResult = p_SimulationResults.SimulatedInputResult(r.InputIndex, simIndex)
                    rank += 1
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(0), XRFieldEmbeddableControl).Text = "#" & rank.ToString
                    Dim inputResult As SimulatedResult = p_SimulationResults.SimulatedInputResult(r.InputIndex, 0)
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(1), XRFieldEmbeddableControl).Text = inputResult.ExcelCellAddressDisplayText(1)
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(2), XRFieldEmbeddableControl).Text = inputResult.Name
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(3), XRFieldEmbeddableControl).Text = inputResult.FormulaLocal
                    value = r.CorrCoeff
                    valueText = value.ToString("N4")
                    PutValuesInTableCell(CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(4), XRTableCell), value, p_SensitivitySettings.Statistic, dfmt, valueText, "0.0000")

                    ' Add Scatter graph
                    If p_IncludeScatters Then
                        xr = GetScatterForOutputInput(p_OutputResult, simInputResult, graphHeightInPoints, graphWidthInPoints, valueText, p_SensitivitySettings)
                        CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(4), XRTableCell).Controls.AddRange(New XRControl() {xr})
                    End If

                    dictionaryInputRankedOrder.Add(r.InputIndex, rank)
                Next r

            Case SensitivityTornadoFormat.ChangeInOutputStatistic
                'get conditional sensitivity results and report ranked by Range of Statistic (max SensR - min SensR)
                For Each r In conditionalSensitivityResults
                    Dim simInputResult As SimulatedResult = p_SimulationResults.SimulatedInputResult(r.InputIndex, simIndex)
                    rank += 1
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(0), XRFieldEmbeddableControl).Text = "#" & rank.ToString
                    Dim inputResult As SimulatedResult = p_SimulationResults.SimulatedInputResult(r.InputIndex, 0)
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(1), XRFieldEmbeddableControl).Text = inputResult.ExcelCellAddressDisplayText(1)
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(2), XRFieldEmbeddableControl).Text = inputResult.Name
                    CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(3), XRFieldEmbeddableControl).Text = inputResult.FormulaLocal
                    ' The ranked value is the spread of the conditional statistic across the
                    ' input's divisions, e.g. MaxStat 120 and MinStat 80 give 40.
                    value = r.MaxStat - r.MinStat
                    ' The spread is formatted in the output's units rather than as a statistic or
                    ' a percentage.
                    valueText = dfmt.FormatDistributedValue(value)
                    PutValuesInTableCell(CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(4), XRTableCell), value, p_SensitivitySettings.Statistic, dfmt)

                    ' Add Scatter graph
                    If p_IncludeScatters Then
                        xr = GetScatterForOutputInput(p_OutputResult, simInputResult, graphHeightInPoints, graphWidthInPoints, valueText, p_SensitivitySettings)
                        CType(p_TableSensitivityMultiple.Rows(offsetForAll + rank - 1).Cells(4), XRTableCell).Controls.AddRange(New XRControl() {xr})
                    End If

                    dictionaryInputRankedOrder.Add(r.InputIndex, rank)
                Next r

        End Select


    End Sub


    ''' <summary>
    ''' Highlight options are built only for the change-in-output-statistic method, so the scatter
    ''' can mark the subset used. For the other methods Nothing is passed and the plain scatter is
    ''' drawn.
    ''' </summary>
    Private Function GetScatterForOutputInput(
p_OutputResult As SimulatedResult, p_InputResult As SimulatedResult,
p_ImageHeight As Single, p_ImageWidtht As Single, p_ThumbnailText As String, p_SensitivitySettings As SensitivitySettings) As XRPictureBox

        Dim graphOptions As ScatterGraphHighlightOptions = Nothing

        ' If the sensitivity is statisticsChange then Set up the options for the scatter graph to show the Highlight Subset as well
        If (p_SensitivitySettings.CalculationMethod = SensitivityTornadoFormat.ChangeInOutputStatistic) Then
            graphOptions = New ScatterGraphHighlightOptions(p_SensitivitySettings)
        End If

        ' Generate the scatter graph and return it
        Return GenerateScatterFromOptions(p_OutputResult, p_InputResult, p_ImageHeight, p_ImageWidtht, p_ThumbnailText, graphOptions)
    End Function


    ''' <summary>
    ''' The scenario overload always builds highlight options from the scenario definition, so its
    ''' scatter marks the scenario's bounds.
    ''' </summary>
    Private Function GetScatterForOutputInput(
p_OutputResult As SimulatedResult, p_InputResult As SimulatedResult,
p_ImageHeight As Single, p_ImageWidtht As Single, p_ThumbnailText As String, p_ScenarioDefinition As ScenarioDefinition) As XRPictureBox

        ' Set up the options for the scatter graph to show either draw the Scenario Definition (if the mode is Percentile) or draw the highlight for a Cumlative Probability for range
        Dim graphOptions As ScatterGraphHighlightOptions = New ScatterGraphHighlightOptions(p_ScenarioDefinition)

        ' Generate the scatter graph and return it
        Return GenerateScatterFromOptions(p_OutputResult, p_InputResult, p_ImageHeight, p_ImageWidtht, p_ThumbnailText, graphOptions)
    End Function


    ''' <summary>
    ''' Renders the thumbnail at integer size and wraps it in a picture box sized to the requested
    ''' float dimensions.
    ''' </summary>
    Private Function GenerateScatterFromOptions(
p_OutputResult As SimulatedResult, p_InputResult As SimulatedResult,
p_ImageHeight As Single, p_ImageWidtht As Single,
p_ThumbnailText As String, graphOptions As ScatterGraphHighlightOptions) As XRPictureBox


        ' Create a PictureBox to contain the scatter graph and initialise the thumbnail image to be null
        Dim thumbnailImage As Bitmap = Nothing
        Dim pictureBox As New XRPictureBox

        ' Ensure the image is an integer size
        ' Truncates the picture width!
        Dim thumbnailSize As Size = (New SizeF(p_ImageWidtht, p_ImageHeight)).ToSize

        ' Create the image with the given options and dimensions
        thumbnailImage = p_OutputResult.ScatterThumbnail(p_InputResult, graphOptions, p_ThumbnailText, thumbnailSize)

        pictureBox.HeightF = p_ImageHeight
        pictureBox.WidthF = p_ImageWidtht
        pictureBox.Sizing = ImageSizeMode.StretchImage

        pictureBox.Image = thumbnailImage

        Return pictureBox
    End Function

#End Region

#Region " Scenario data summary "

    'NOTE: This method is used in both SIN and MIN cases (the way it uses p_OutputResults to generate the correct data for the cells is very cool)
    'POTENTIALLY DEBUG-ONLY CALLS:
    '  ScenarioDataMultiple()
    Friend Sub ScenarioDataMultiple(ByRef p_TableScenariosMultiple As TableScenariosMultiple,
                                    p_OutputResult As SimulatedResult, p_SimulationResults As SimulationResults, p_NumberOfInputs As Integer,
                                    p_ScenariosAnalysisSettings As ScenarioSettings, p_Context As RiskContext,
                                    p_ScenarioIndex As Integer, p_MultipleColumn As Boolean)
        'NOTE: If p_MultipleColumn is false, it will report all columns as if p_Scenario is zero

        'p_ScenariosAnalysisSettings is currently being used to get the Display Mode

        Dim printedRank As Integer
        Dim dictionaryInputRankedOrder As New Dictionary(Of Integer, Integer)
        Dim dfmt As DistributionNumberFormatter = p_OutputResult.NumberFormatter
        Dim numberOfInputs As Integer = p_NumberOfInputs
        Dim scenariosDisplayMode As ScenarioDisplayMode = p_ScenariosAnalysisSettings.DisplayMode
        ' Filter Scenarios by Scenario Group/Category
        Dim scenario As ScenarioDefinition = p_ScenariosAnalysisSettings.Scenarios(p_ScenarioIndex)

        ' Filter Scenarios by Scenario Group/Category
        Dim scenariosResult As OutputSimResults.ScenarioResults = p_OutputResult.GetScenarioResults(scenario.IsPercentile, scenario.LowerBound, scenario.UpperBound)
        Dim scenarioIndex As Integer = 0

        Dim _simIndex As Integer = p_OutputResult.SimulationIndex
        ' With multiple columns, scenario 2 writes to cell 5; otherwise every call writes to cell
        ' 3.
        If p_MultipleColumn Then scenarioIndex = p_ScenarioIndex

        For inputResultIndex As Integer = 0 To numberOfInputs - 1

            ' Coeffs is read by position from 0 to p_NumberOfInputs - 1, so it must have at least
            ' that many entries. A Nothing entry or one with absolute significance below 0.5 gets
            ' no rank.
            Dim scResults = scenariosResult.Coeffs(inputResultIndex)
            'NOTE: If NOT multi scenario then may have to loop backwards through inputResultIndex (diff of just 2 rows)
            If ((scResults IsNot Nothing) AndAlso (Math.Abs(scResults.Significance) >= 0.5)) Then
                'first column is Significance/Corr Coeff, then SubsetMedian and then SubsetMedianPercentile
                Select Case scenariosDisplayMode
                    Case ScenarioDisplayMode.ActualValues, ScenarioDisplayMode.PercentileValues, ScenarioDisplayMode.PercentileValues
                        ' printedRank starts at 0 (the Integer default), so the first significant
                        ' input takes row 2 as #1.
                        printedRank += 1
                        CType(p_TableScenariosMultiple.Rows(printedRank - 1 + 2).Cells(0), XRFieldEmbeddableControl).Text = "#" & printedRank.ToString
                        ' The input is looked up by the coefficient's InputIndex in the output's
                        ' simulation, not by the loop position.
                        Dim simInputResult As SimulatedResult = p_SimulationResults.SimulatedInputResult(scenariosResult.Coeffs(inputResultIndex).InputIndex, _simIndex)
                        CType(p_TableScenariosMultiple.Rows(printedRank - 1 + 2).Cells(1), XRFieldEmbeddableControl).Text = simInputResult.ExcelCellAddressDisplayText(1)
                        CType(p_TableScenariosMultiple.Rows(printedRank - 1 + 2).Cells(2), XRFieldEmbeddableControl).Text = simInputResult.Name

                        If (scenariosDisplayMode = ScenarioDisplayMode.ActualValues) Then
                            ' In ActualValues mode the cell shows the significance itself with
                            ' four decimals.
                            PutValuesInTableCell(CType(p_TableScenariosMultiple.Rows(printedRank - 1 + 2).Cells(3 + scenarioIndex), XRTableCell), scResults.Significance, DistributionStatistic.Mean, dfmt, scResults.Significance.ToString("N4"), "0.0000")
                        ElseIf (scenariosDisplayMode = ScenarioDisplayMode.PercentileValues) Then
                            ' In PercentileValues mode the cell shows the subset median, formatted
                            ' as a mean in the output's units.
                            PutValuesInTableCell(CType(p_TableScenariosMultiple.Rows(printedRank - 1 + 2).Cells(3 + scenarioIndex), XRTableCell), scResults.SubsetMedian, DistributionStatistic.Mean, dfmt)
                        ElseIf (scenariosDisplayMode = ScenarioDisplayMode.PercentileValues) Then
                            PutValuesInTableCell(CType(p_TableScenariosMultiple.Rows(printedRank - 1 + 2).Cells(3 + scenarioIndex), XRTableCell), scResults.SubsetMedianPercentile, DistributionStatistic.Mean, dfmt, FormatUtil.FormatPercentileLabel(scResults.SubsetMedianPercentile))
                        End If
                        ' The dictionary is keyed by loop position, mapping it to the printed
                        ' rank.
                        dictionaryInputRankedOrder.Add(inputResultIndex, printedRank)
                End Select
            ElseIf printedRank + 2 < p_TableScenariosMultiple.Rows.Count Then
                ' A skipped input writes N/A into the row the next significant input would take,
                ' e.g. with printedRank 3 that is row 5. A later significant input overwrites it,
                ' so the N/A stays only below the last ranked row.
                CType(p_TableScenariosMultiple.Rows(printedRank + 2).Cells(3 + scenarioIndex), XRFieldEmbeddableControl).Text = "N/A"
            End If
        Next

        ' Row 1 of this scenario's column is headed with the display-mode text and, on a new line,
        ' the scenario description.
        CType(p_TableScenariosMultiple.Rows(1).Cells(3 + scenarioIndex), XRFieldEmbeddableControl).Text = ScenarioInputUsingToString(scenariosDisplayMode) _
        & Environment.NewLine & scenario.Description(p_Context)


    End Sub

#End Region

End Class
