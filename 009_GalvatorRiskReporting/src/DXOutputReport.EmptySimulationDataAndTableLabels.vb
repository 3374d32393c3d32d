' Builds DevExpress report content for simulation results. It can produce a report listing
' automatic warnings when no results exist, or a simulation data report of inputs or outputs with
' optional distribution graphs, filtered and error sample counts, and sample values. It also fills
' the label and data cells of pre-built summary, statistics and percentile tables. Both Make
' methods put their construction between BeginInit and EndInit and hand a sub band holding the
' table to a helper that places it in the report. The table-filling methods address cells by fixed
' row indexes, with captions in column 0 and values in column 1, so they must match the row layout
' of the tables they receive. Localized text comes from m_StringServer, and results and settings
' are read from m_SimulationResults, ReportSetup and m_ReportPercentiles.
Imports System.Drawing
Imports System.Drawing.Imaging
Imports DevExpress.XtraReports.Parameters
Imports DevExpress.XtraReports.UI
Imports Galvator.Risk.Main

Partial Public Class DXOutputReport
    Inherits DT.Reporting.DXReportObject

#Region " Private Constants and Members "

    ' String Server for Page Headers

#End Region

#Region " Tables Construction "

    ''' ----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Make report if there is no simulation results - that is create a report with automatic report warnings table
    ''' </summary>
    ''' <param name="p_WarningItems">Warning items</param>
    ''' <param name="p_ReportSetup">Report Setup</param>
    ''' ----------------------------------------------------------------------------------------------------------
    Public Sub MakeReportEmpty(p_WarningItems As List(Of AutomaticReportWarningItem), p_ReportSetup As ReportSetup)

        ' The header is built before BeginInit. Below it is initialized and added to Bands
        ' unconditionally, so the warnings report always has a page header.
        Dim XrPageHeader = New DT.Reporting.DXPageHeader(Context)

        ' The same localized caption serves both as the visible header title and as
        ' ReportTypeValue, so the header text and the export name match.
        Dim reportTypeValue = m_StringServer.ResourceString(
            "PageHeader_Report_AutomaticReportWarnings", Nothing, Nothing, Nothing)

        ' Every band and table change up to the matching EndInit at the end of this method happens
        ' inside this initialization bracket.
        BeginInit()

        ' Registers the worksheet name for the warning layout style. No further argument is
        ' supplied, so it is passed as Nothing.
        AddWorksheetNameForReportType(DT.Reporting.ReportUniversalLayoutStyle.WarningReport,
                                      Nothing)

        XrPageHeader.Initialize(reportTypeValue, False)

        'remember name of report type for naming clipboard or file for export
        'after export has been done, we can set it back to its original value
        XrPageHeader.ReportTypeValue = reportTypeValue

        ' Bands.AddRange takes an array, so the single header is wrapped in a one-element array.
        Bands.AddRange({XrPageHeader})

        Dim xrSubBand = New DT.Reporting.DXSubBand("Warning")

        ' The warning table is placed in the sub band first and gets its rows afterwards.
        Dim warningTable = New DT.Reporting.DXTable(False)

        xrSubBand.Controls.AddRange({warningTable})

        ' The caption row is the first row added, so it becomes row 0 and holds one header cell
        ' above all warning rows.
        Dim captionRow As New XRTableRow()
        warningTable.Rows.AddRange({captionRow})

        Dim xrTableCellCaption = New DT.Reporting.DXCell(DT.Reporting.CellType.Header)
        captionRow.Cells.AddRange(({xrTableCellCaption}))
        xrTableCellCaption.Text = m_StringServer.ResourceString(
            "TableAutomaticReportWarnings_TableCaption", Nothing, Nothing, Nothing)

        ' Add content in all rows for table FrontText
        For Each item As AutomaticReportWarningItem In p_WarningItems
            ' Each warning item gets its own row, with the report name in a value-styled cell and
            ' the warning text in a label-styled cell. An empty list leaves only the caption row.
            Dim newRow As New XRTableRow()
            warningTable.Controls.AddRange({newRow})
            Dim dataCell1 As New DT.Reporting.DXCell(DT.Reporting.CellType.Value)
            Dim dataCell2 As New DT.Reporting.DXCell(DT.Reporting.CellType.Label)

            newRow.Controls.AddRange({dataCell1, dataCell2})

            dataCell1.Text = item.ReportName
            dataCell2.Text = item.ReportWarning

            ' Alignment is set on the whole row, so both cells of the row use middle-left text.
            newRow.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
        Next

        ' The table spans the printable width. For example, PageWidth 850 with margins 100 and 100
        ' gives 650.
        warningTable.WidthF = PageWidth - (Margins.Left + Margins.Right)
        ' The table starts at the left edge of the band, pushed down by the class constant
        ' c_VerticalBandOffset.
        warningTable.LocationF = New PointF(0, c_VerticalBandOffset)

        ' The helper places the finished sub band in the report. It is called after the table is
        ' fully populated and sized.
        AddResultsReportSubBands(xrSubBand)

        EndInit()

    End Sub

    ''' -----------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Make a report on input or output data with control over which simulation
    ''' </summary>
    ''' <param name="p_SimulationIndeX">Simulation index</param>
    ''' <param name="p_IsOutputsReport">Is it output (true) or input (false) report </param>
    ''' -----------------------------------------------------------------------------------------------------------
    Friend Sub MakeReportSimulationData(p_SimulationIndeX As Integer,
                                        p_IsOutputsReport As Boolean,
                                        p_SimpleProgressWindow As DT.CoreUI.ISimpleProgressWindow
                                       )
        ' The header object is always created, but it is only initialized and added to the report
        ' in preview mode, further down.
        Dim XrPageHeader = New DT.Reporting.DXPageHeader(Context)
        Dim xrSubBand As New SubBand
        ' numberOfColumnsToReport starts as the total number of inputs or outputs, depending on
        ' p_IsOutputsReport. In preview mode it is then capped.
        Dim numberOfColumnsToReport As Integer
        Dim numberOfGraphColumnsetc As Integer
        Dim numberOfIterationColumnsToReport As Integer
        Dim bPreviewMode As Boolean
        Dim bFiltersErrorsSummary As Boolean
        Dim bIncludeGraphs As Boolean

        ' These three settings are read once here. They decide which optional rows the table has,
        ' and the fill loop below must skip the same rows.
        bPreviewMode = ReportSetup.PreviewMode
        bFiltersErrorsSummary = ReportSetup.SimulationDataIncludeFiltersErrorsSummary
        bIncludeGraphs = ReportSetup.SimulationDataIncludeGraphs

        ' Calculate number of columns of data to be reported and number of column sets (For rows of graphs)
        If p_IsOutputsReport Then
            numberOfColumnsToReport = ReportSetup.NumberOfOutputs
        Else
            numberOfColumnsToReport = ReportSetup.NumberOfInputs
        End If
        ' Ceiling division into sets of six columns. 14 columns give 14 \ 6 = 2 with remainder 2,
        ' so 3 sets; 12 columns give exactly 2.
        numberOfGraphColumnsetc = numberOfColumnsToReport \ 6
        If numberOfColumnsToReport Mod 6 > 0 Then
            numberOfGraphColumnsetc = numberOfGraphColumnsetc + 1
        End If

        ' if preview mode, only report for IO locations being displayed
        If bPreviewMode Then
            ' Preview shows at most six result columns. 14 becomes 6 and 4 stays 4. The set count
            ' above was taken before this cap, so it reflects the full column count.
            numberOfColumnsToReport = System.Math.Min(numberOfColumnsToReport, 6)
        End If

        BeginInit()

        Dim reportTypeValue As String
        If p_IsOutputsReport Then
            ' The second argument is True only when the destination is Excel and the target is the
            ' active workbook. The simulation index and the output flag are passed through.
            AddWorksheetName(DT.Reporting.ReportUniversalLayoutStyle.SimulationDataOutputs,
                             (ReportSetup.ReportDestination = DT.Reporting.ReportDestinationType.Excel) AndAlso
                             (ReportSetup.ReportWhichExcelWorkbook = DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook),
                             Nothing,
                             Nothing,
                             p_SimulationIndeX,
                             p_IsOutputsReport
                            )
            reportTypeValue = m_StringServer.ResourceString(
                "PageHeader_Title_Outputs", Nothing, Nothing, Nothing)
        Else
            AddWorksheetName(DT.Reporting.ReportUniversalLayoutStyle.SimulationDataInputs,
                             (ReportSetup.ReportDestination = DT.Reporting.ReportDestinationType.Excel) AndAlso
                             (ReportSetup.ReportWhichExcelWorkbook = DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook),
                             Nothing,
                             Nothing,
                             p_SimulationIndeX,
                             p_IsOutputsReport
                            )
            reportTypeValue = m_StringServer.ResourceString(
                "PageHeader_Title_Inputs", Nothing, Nothing, Nothing)
        End If

        ' The simulation name is appended in parentheses only when more than one simulation
        ' completed. With a single simulation, the title is the plain localized text.
        If m_SimulationResults.NumCompletedSimulations > 1 Then
            reportTypeValue &= " (" & GetSimulationName(p_SimulationIndeX) & ")"
        End If

        ' In preview mode the visible header title includes any appended simulation name.
        ' ReportTypeValue, set just below, gets the generic simulation data caption instead.
        If bPreviewMode Then XrPageHeader.Initialize(reportTypeValue, False)

        If bPreviewMode Then
            ' First, do "Page Header" band
            Dim captionTypeValue =
                m_StringServer.ResourceString("PageHeader_Report_SimulationData", Nothing, Nothing, Nothing)

            'remember name of report type for naming clipboard or file for export
            'after export has been done, we can set it back to its original value
            XrPageHeader.ReportTypeValue = captionTypeValue

            Bands.AddRange({XrPageHeader})
        End If

        ' Create table
        Dim dataTable As New TableSimulationData(numberOfColumnsToReport,
                                                 bFiltersErrorsSummary,
                                                 bPreviewMode,
                                                 m_SimulationResults.NumCompletedIterations(p_SimulationIndeX),
                                                 bIncludeGraphs
                                                )

        ' Add table to a subband first
        Dim xrSubBand1 As New SubBand
        ' The table is added to its sub band and enters initialization before any labels or values
        ' are written. The matching dataTable.EndInit comes after AdjustSize at the end.
        xrSubBand1.Controls.Add(dataTable)
        dataTable.BeginInit()

        ' and subband to the detail bands
        AddDetailsTablesReportSubBands(xrSubBand1)

        ' Row captions are written first. The loop below then fills column i+1 for result i,
        ' because column 0 holds the captions and, in preview mode, the iteration numbers.
        SimulationDataLabels(dataTable,
                             p_IsOutputsReport,
                             bFiltersErrorsSummary,
                             bIncludeGraphs
                            )

        ' Runs once per reported column. Each pass checks for cancellation first and then, at its
        ' end, advances the progress window by one.
        For simResultsColumn As Integer = 0 To numberOfColumnsToReport - 1
            ' Make a breakpoint here or alternative check if report is canceled
            If (DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow)) Then Exit Sub

            Dim result As SimulatedResult

            If p_IsOutputsReport Then
                ' The result is looked up by its column position and the chosen simulation index.
                ' The output flag selects the inputs or outputs list.
                result = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, simResultsColumn, p_SimulationIndeX)
            Else
                result = ReportSetup.InputResultByIndexAndSimNumber(m_SimulationResults, simResultsColumn, p_SimulationIndeX)
            End If

            ' Row 0 is not touched here. The name goes in row 1 and the worksheet-qualified cell
            ' address in row 2.
            Dim row As Integer = 1
            dataTable.Rows(row).Cells(simResultsColumn + 1).Text = result.Name(True)

            row += 1
            dataTable.Rows(row).Cells(simResultsColumn + 1).Text _
                = result.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.Worksheet)

            row += 1

            If bIncludeGraphs Then
                ' The graph image is sized to the cell's current size. CInt rounds to the nearest
                ' integer, so a width of 120.6 becomes 121 pixels.
                Dim cellHeight As Single = dataTable.Rows(row).Cells(simResultsColumn + 1).HeightF
                Dim cellWidth As Single = dataTable.Rows(row).Cells(simResultsColumn + 1).WidthF

                ' Create a universal distribution graph
                Dim metafileImage As Metafile
                Dim sizeOfImage As Size

                ' The graph object is disposed when the Using block ends. Only the metafile
                ' constructed from it is kept and used below.
                Using dataObject = Graphs.SimResultDistributionGraph(result, GraphDefaultsMode.ApplyUserPreferences, False)
                    sizeOfImage = New Size(CInt(cellWidth), CInt(cellHeight))
                    metafileImage = dataObject.ConstructMetafile(sizeOfImage, True)
                End Using

                ' Insert distribution graph into relevant cell
                Dim pictureBox As New XRPictureBox
                pictureBox.HeightF = cellHeight
                pictureBox.WidthF = cellWidth
                ' StretchImage makes the image fill the picture box. Zero padding on the cell lets
                ' the box cover the whole cell.
                pictureBox.Sizing = DevExpress.XtraPrinting.ImageSizeMode.StretchImage
                pictureBox.ImageSource = New DevExpress.XtraPrinting.Drawing.ImageSource(metafileImage, True)

                With dataTable.Rows(row).Cells(simResultsColumn + 1)
                    .Padding = New DevExpress.XtraPrinting.PaddingInfo(0, 0, 0, 0)
                    .Controls.AddRange({pictureBox})
                End With

                ' The graph row exists only when graphs are included, so the row index advances
                ' only in that case.
                row += 1
            End If

            If bFiltersErrorsSummary Then
                ' Add number of filtered out samples
                CType(dataTable.Rows(row).Cells(simResultsColumn + 1), XRLabel).Value =
                    result.NumSamplesFiltered
                ' The numeric Value and the Excel format are both set so that export keeps a
                ' number, while Text shows it formatted. For example, 12345 with "N0" displays as
                ' 12,345 under a culture that uses comma separators.
                dataTable.Rows(row).Cells(simResultsColumn + 1).Text =
                    result.NumSamplesFiltered.ToString("N0")
                dataTable.Rows(row).Cells(simResultsColumn + 1).XlsxFormatString =
                    "#,##0"

                ' Advances past the filtered row to the error row. Together these two rows exist
                ' only when the filters and errors summary is enabled.
                row += 1

                ' Add number of error samples
                CType(dataTable.Rows(row).Cells(simResultsColumn + 1), XRLabel).Value =
                    result.NumSamplesError
                dataTable.Rows(row).Cells(simResultsColumn + 1).Text =
                    result.NumSamplesError.ToString("N0")
                dataTable.Rows(row).Cells(simResultsColumn + 1).XlsxFormatString =
                    "#,##0"

                row += 1
            End If

            ' Skip row "Values:"
            row += 1

            ' Writes 0 into the first value row. In preview mode, the sample loop below starts at
            ' this same row and overwrites it with the first sample.
            PutValuesInTableCell(dataTable.Rows(row).Cells(simResultsColumn + 1),
                                 0,
                                 DT.Core.DistributionStatistic.Mean,
                                 result.NumberFormatter,
                                 "",
                                 ""
                                )

            If bPreviewMode Then
                ' Add values of sample. Sample values always as rows, the first column is iteration number (starting with 1)
                ' Loop through the rows
                Dim values As Double() = result.GetSamples(False, False, False)
                ' One row is filled per remaining table row, so the count is Rows.Count - row.
                ' With 20 rows and row = 6, j runs from 0 to 13 and writes 14 samples. values must
                ' hold at least that many entries.
                For j As Integer = 0 To dataTable.Rows.Count - row - 1

                    ' Put iteration number in first column i.e. 1, 2, 3...
                    If simResultsColumn = 0 Then
                        ' Iteration numbers are written only while the first result column is
                        ' handled. They go in column 0, counting from 1, with the same numeric
                        ' Value, text and Excel format treatment as the counts above.
                        CType(dataTable.Rows(row + j).Cells(simResultsColumn), XRLabel).Value = j + 1
                        dataTable.Rows(row + j).Cells(simResultsColumn).Text = (j + 1).ToString("N0")
                        dataTable.Rows(row + j).Cells(simResultsColumn).XlsxFormatString = "#,##0"
                    End If

                    ' Sample j goes in the row offset j from the first value row, using the
                    ' result's own number formatter.
                    PutValuesInTableCell(dataTable.Rows(row + j).Cells(simResultsColumn + 1),
                                         values(j),
                                         DT.Core.DistributionStatistic.Mean,
                                         result.NumberFormatter,
                                         "",
                                         ""
                                        )

                Next
            End If

            ' Progress is advanced once per completed column, so the progress total corresponds to
            ' numberOfColumnsToReport.
            DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)

        Next

        ' Outside preview mode the page is enlarged to a width of 8,000,000 and a height of
        ' Integer.MaxValue, so the full table can lie on a single page.
        If Not bPreviewMode Then

            ' Increase page width and length
            PageWidth = 8000000
            PageHeight = Integer.MaxValue
        End If

        ' Allow table to take a whole page
        Bands(BandKind.Detail).HeightF = dataTable.HeightF

        ' The detail band height is taken from the table before AdjustSize runs. Only then are the
        ' table and report initializations closed.
        dataTable.AdjustSize()

        dataTable.EndInit()
        EndInit()

    End Sub

    ''' -------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Put labels into the Simulation Summary table
    ''' </summary>
    ''' <param name="p_TableSummary">Table "Summary" to update</param>
    ''' -------------------------------------------------------------------------------------------------------------------
    Friend Sub SummaryLabels(ByRef p_TableSummary As TableSummary)
        ' The TableSummary argument is used through its XRTable base. Rows 0 to 12 get captions in
        ' column 0, and SummaryData fills column 1 of rows 1 to 12 in the same order.
        Dim theXrTable As XRTable = p_TableSummary

        ' Row 0 holds the table caption and rows 1 to 12 hold the row headers. The table must have
        ' at least 13 rows with a cell at index 0.
        CType(theXrTable.Rows(0).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_TableCaption", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(1).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_WorkbookName", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(2).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_NumberOfSimulations", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(3).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_NumberOfIterations", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(4).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_NumberOfInputs", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(5).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_NumberOfOutputs", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(6).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_SamplingType", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(7).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_SimulationStartTime", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(8).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_SimulationStopTime", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(9).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_RandomNumberGenerator", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(10).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_RandomSeed", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(11).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_TotalErrors", Nothing, Nothing, Nothing)
        CType(theXrTable.Rows(12).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableSimulationSummary_RowHeader_CollectDistributionSamples", Nothing, Nothing, Nothing)
    End Sub

    ''' -------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Put data into the Simulation Summary table
    ''' </summary>
    ''' <param name="p_TableSummary">Table "Summary" to update</param>
    ''' -------------------------------------------------------------------------------------------------------------------
    Friend Sub SummaryData(ByRef p_TableSummary As TableSummary)
        ' The run start and end times are converted from Windows file-time values into UTC Date
        ' values. Each is shown below with Date.ToString, which uses the current culture.
        Dim runStartTime As Date =
            Date.FromFileTimeUtc(m_SimulationResults.NativeResults.RunStartTime)
        Dim runStopTime As Date =
            Date.FromFileTimeUtc(m_SimulationResults.NativeResults.RunEndTime)
        Dim runParameters As DT.Simulation.RunParameters
        runParameters = m_SimulationResults.NativeResults.RunParameters

        With p_TableSummary
            ' The workbook name is read from the first entry of the native results' workbook list,
            ' so that list needs at least one item.
            CType(CType(.Rows(1), XRTableRow).Cells(1), XRLabel).Text = m_SimulationResults.NativeResults.Workbooks(0).Name
            CType(CType(.Rows(2), XRTableRow).Cells(1), XRLabel).Text = runParameters.NumSims.ToString
            CType(CType(.Rows(3), XRTableRow).Cells(1), XRLabel).Text = runParameters.ItersPerSim.ToString
            CType(CType(.Rows(4), XRTableRow).Cells(1), XRLabel).Text = m_SimulationResults.NumInputs.ToString
            CType(CType(.Rows(5), XRTableRow).Cells(1), XRLabel).Text = m_SimulationResults.NumOutputs.ToString
            ' Enum values such as the sampling type and the random number generator are turned
            ' into display text through EnumText, using Context.
            CType(CType(.Rows(6), XRTableRow).Cells(1), XRLabel).Text = EnumText.SamplingType(Context, runParameters.SamplingType)
            CType(CType(.Rows(7), XRTableRow).Cells(1), XRLabel).Text = runStartTime.ToString
            CType(CType(.Rows(8), XRTableRow).Cells(1), XRLabel).Text = runStopTime.ToString
            CType(CType(.Rows(9), XRTableRow).Cells(1), XRLabel).Text = EnumText.RandomNumberGenerator(Context, runParameters.RngType)
            CType(CType(.Rows(10), XRTableRow).Cells(1), XRLabel).Text = runParameters.Seed.ToString
            ' The total errors row is given the fixed text "0 ".
            CType(CType(.Rows(11), XRTableRow).Cells(1), XRLabel).Text = "0 "
            ' The sample collection mode is shown as text produced by Utilities.CollectionType
            ' from SaveInputSamplesMode.
            CType(CType(.Rows(12), XRTableRow).Cells(1), XRLabel).Text = Utilities.CollectionType(Context, runParameters.SaveInputSamplesMode)
        End With
    End Sub

    ''' -------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Put labels into the Statistics table
    ''' </summary>
    ''' <param name="p_TableStatistics">Table "Statistics" to update</param>
    ''' <param name="p_OutputResult">Current simulation output result</param>
    ''' -------------------------------------------------------------------------------------------------------------------
    Friend Sub StatisticsLabels(ByRef p_TableStatistics As TableStatistics, ByVal p_OutputResult As SimulatedResult)

        ' The class-level percentile list is copied to an array. Percentile i is labelled in row
        ' i+2, after the caption and header rows, so three percentiles fill rows 2, 3 and 4.
        Dim reportPercentiles As Double() = m_ReportPercentiles.ToArray()

        With p_TableStatistics
            ' The caption resource receives the result's name as an argument. Row 1 holds the two
            ' column headers.
            CType(CType(.Rows(0), XRTableRow).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableStatisticsForTableReport_TableCaption", p_OutputResult.Name(True), Nothing, Nothing)
            CType(CType(.Rows(1), XRTableRow).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableStatisticsForTableReport_ColumnHeader_Statistic", Nothing, Nothing, Nothing)
            CType(CType(.Rows(1), XRTableRow).Cells(1), XRLabel).Text = m_StringServer.ResourceString("TableStatisticsForTableReport_ColumnHeader_Percentile", Nothing, Nothing, Nothing)

            ' With an empty percentile list, LBound is 0 and UBound is -1, so no rows are
            ' labelled. Otherwise the table needs at least count + 2 rows.
            For ii As Integer = LBound(reportPercentiles) To UBound(reportPercentiles)
                ' How each percentile label is written depends on the user's
                ' CumulativeDescendingPercentiles preference.
                PutPercentileValueInCell(CType(.Rows(ii + 2), XRTableRow).Cells(0),
                                         reportPercentiles(ii),
                                         Context.Preferences.CumulativeDescendingPercentiles
                                        )
            Next ii
        End With
    End Sub

    ''' -------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Put labels into the Statistics table
    ''' </summary>
    ''' <param name="p_TableStatistics">Table "Statistics" to update</param>
    ''' <param name="p_OutputResult">Current simulation output result</param>
    ''' <param name="p_Title">Table title</param>
    ''' -------------------------------------------------------------------------------------------------------------------
    Friend Sub StatisticsCompactLabels(ByRef p_TableStatistics As TableStatisticsCompact, ByVal p_OutputResult As SimulatedResult, Optional p_Title As String = "")
        ' An empty p_Title, which is also the default, selects the localized compact caption. Any
        ' other text is used as given.
        Dim title As String
        If p_Title = "" Then
            title = m_StringServer.ResourceString("TableStatisticsCompact_TableCaption", Nothing, Nothing, Nothing)
        Else
            title = p_Title
        End If

        With p_TableStatistics
            CType(CType(.Rows(0), XRTableRow).Cells(0), XRLabel).Text = title
            CType(CType(.Rows(1), XRTableRow).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableStatisticsCompact_ColumnHeader_Statistic", Nothing, Nothing, Nothing)
            CType(CType(.Rows(1), XRTableRow).Cells(1), XRLabel).Text = m_StringServer.ResourceString("TableStatisticsCompact_ColumnHeader_Value", Nothing, Nothing, Nothing)
            ' Rows 2 to 10 name nine statistics, from Minimum through Kurtosis, via EnumText with
            ' False passed as the third argument. The value column is not written here.
            CType(CType(.Rows(2), XRTableRow).Cells(0), XRLabel).Text = EnumText.DistributionStatistic(Context, DT.Core.DistributionStatistic.Minimum, False)
            CType(CType(.Rows(3), XRTableRow).Cells(0), XRLabel).Text = EnumText.DistributionStatistic(Context, DT.Core.DistributionStatistic.Maximum, False)
            CType(CType(.Rows(4), XRTableRow).Cells(0), XRLabel).Text = EnumText.DistributionStatistic(Context, DT.Core.DistributionStatistic.Mean, False)
            CType(CType(.Rows(5), XRTableRow).Cells(0), XRLabel).Text = EnumText.DistributionStatistic(Context, DT.Core.DistributionStatistic.Mode, False)
            CType(CType(.Rows(6), XRTableRow).Cells(0), XRLabel).Text = EnumText.DistributionStatistic(Context, DT.Core.DistributionStatistic.Median, False)
            CType(CType(.Rows(7), XRTableRow).Cells(0), XRLabel).Text = EnumText.DistributionStatistic(Context, DT.Core.DistributionStatistic.Variance, False)
            CType(CType(.Rows(8), XRTableRow).Cells(0), XRLabel).Text = EnumText.DistributionStatistic(Context, DT.Core.DistributionStatistic.StdDeviation, False)
            CType(CType(.Rows(9), XRTableRow).Cells(0), XRLabel).Text = EnumText.DistributionStatistic(Context, DT.Core.DistributionStatistic.Skewness, False)
            CType(CType(.Rows(10), XRTableRow).Cells(0), XRLabel).Text = EnumText.DistributionStatistic(Context, DT.Core.DistributionStatistic.Kurtosis, False)
            ' Rows 11 to 14 take localized headers for left X, left P, right X and right P. The
            ' table therefore needs at least 15 rows.
            CType(CType(.Rows(11), XRTableRow).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableStatisticsCompact_RowHeader_LeftX", Nothing, Nothing, Nothing)
            CType(CType(.Rows(12), XRTableRow).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableStatisticsCompact_RowHeader_LeftP", Nothing, Nothing, Nothing)
            CType(CType(.Rows(13), XRTableRow).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableStatisticsCompact_RowHeader_RightX", Nothing, Nothing, Nothing)
            CType(CType(.Rows(14), XRTableRow).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TableStatisticsCompact_RowHeader_RightP", Nothing, Nothing, Nothing)
        End With

    End Sub


    ''' -------------------------------------------------------------------------------------------------------------------
    ''' <summary>
    ''' Put labels into the Percentiles table
    ''' </summary>
    ''' <param name="p_TablePercentiles">Table "Statistics" to update</param>
    ''' <param name="p_OutputResult">Current simulation output result</param>
    ''' <param name="p_ReportPercentiles">Custom list of perecentiles</param>
    ''' -------------------------------------------------------------------------------------------------------------------
    Friend Sub PercentileLabelsCompact(ByRef p_TablePercentiles As TablePercentilesCompact, ByVal p_OutputResult As SimulatedResult, ByVal p_ReportPercentiles As List(Of Double))

        ' Uses the same layout as StatisticsLabels: caption in row 0, column headers in row 1, and
        ' percentile labels from row 2. Here the percentiles come from the p_ReportPercentiles
        ' argument instead of the class list.
        With p_TablePercentiles
            CType(CType(.Rows(0), XRTableRow).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TablePercentilesCompact_TableCaption", Nothing, Nothing, Nothing)
            CType(CType(.Rows(1), XRTableRow).Cells(0), XRLabel).Text = m_StringServer.ResourceString("TablePercentilesCompact_ColumnHeader_Percentile", Nothing, Nothing, Nothing)
            CType(CType(.Rows(1), XRTableRow).Cells(1), XRLabel).Text = m_StringServer.ResourceString("TablePercentilesCompact_ColumnHeader_Value", Nothing, Nothing, Nothing)

            ' An empty p_ReportPercentiles runs no iterations. Otherwise percentile ii is labelled
            ' in row ii + 2, so the table needs Count + 2 rows.
            For ii As Integer = 0 To p_ReportPercentiles.Count - 1
                PutPercentileValueInCell(CType(.Rows(ii + 2), XRTableRow).Cells(0),
                                         p_ReportPercentiles(ii),
                                         Context.Preferences.CumulativeDescendingPercentiles
                                        )
            Next ii
        End With
    End Sub

#End Region

End Class
