' Builds pages of a DevExpress report from simulation results. One page shows a large distribution
' graph and a tornado graph for one output. The other pages hold detailed-statistics or
' summary-statistics tables for all outputs or all inputs of one simulation. Each page builder
' wraps its work in BeginInit and EndInit, adds a page header band first, then adds sub bands with
' picture boxes or tables, filling them result by result through ReportSetup lookups keyed by
' index and simulation number. When the destination is Excel and preview is off, all rows go into
' one table on a very large page; otherwise the details pages split rows into tables of six, one
' per page, and preview limits how many rows are built. The long loops check the progress window
' for cancellation before each row and leave the method at once when it is set.
Imports System.Drawing
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main

Imports Galvator.Risk.Schedule


Partial Public Class DXOutputReport
       Inherits DXReportObject

#Region "CONSTANTS"
#Region "report layout constants"

#End Region
#End Region

#Region "private members"
#End Region

#Region "Internal Functions"

#Region "Make Report Page ..."
#Region "Outputs Report Page - Large Graphs"
	''' <summary>
	''' Builds the page for one output in one simulation. The distribution graph bitmap goes into
	''' the first sub band and the tornado graph bitmap into the second. Both are rendered at the
	''' large graph size, which is converted to 96 DPI pixels first.
	''' </summary>
	Friend Sub MakeReportOutputsLargeGraphs(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer)
		BeginInit()

		Dim graphpref As SensitivityTornadoFormat = Context.Preferences.SensitivityPreferredMethod
		Dim p_GraphSize As New Size(c_LargeGraphWidth, c_LargeGraphHeight)
		Dim p_DistributionBitmap As Bitmap
		Dim p_TornadoBitmap As Bitmap

		Dim p_PageHeader As New DXPageHeader(Context)
		Dim p_Band As New SubBand
		Dim p_GraphBand As New SubBand
		Dim pictureBoxStatistics As New XRPictureBox

		Dim p_Calc As SensitivityTornadoFormat = ReportSetup.SensitivitySettingsOutputs.CalculationMethod

		' The graph size is held in report units, so it is converted from the report unit's DPI
		' (from ToDpi) to 96 DPI before rendering; the picture boxes below are then sized back in
		' report units with the same constants.
		Dim p_LayoutRect As Size = DevExpress.XtraPrinting.GraphicsUnitConverter.Convert(p_GraphSize,
		 DevExpress.XtraReports.UI.ReportUnitExtensions.ToDpi(ReportUnit), 96.0F)

		'Use the new GraphBuilder to make our graphs
		'Distribution graph
           Using p_DistributionGraph As DistributionGraph = GetDistributionGraph(p_OutputIndex, ReportSetup.NumberOfSimulations, p_SimulationIndeX, ReportSetup)
		' The distribution bitmap is captured here, before DistributionDisplayFormat is changed,
		' so the picture shows the graph in the format GetDistributionGraph set up.
		p_DistributionBitmap = CType(CType(p_DistributionGraph, Graph).ConstructBitmap(p_LayoutRect, False), Bitmap)
			p_DistributionGraph.DistributionDisplayFormat = DistributionDisplayFormat.ProbabilityDensity
               CType(p_DistributionGraph, Graph).ConstructBitmap(p_LayoutRect, False)
           End Using
           'Tornado

           Using p_TornadoGraph As TornadoMultiGraph = GetTornadoGraph(p_OutputIndex, ReportSetup.NumberOfSimulations,
                p_SimulationIndeX, ReportSetup, ReportSetup.SensitivitySettingsOutputs.CalculationMethod, ReportSetup.SensitivitySettingsOutputs, -1)
               ' The tornado graph uses the outputs' sensitivity calculation method and settings.
               ' It is disposed at the end of this Using block, and only the rendered bitmap is
               ' kept for the picture box.
               p_TornadoBitmap = CType(CType(p_TornadoGraph, Graph).ConstructBitmap(p_LayoutRect, False), Bitmap)
           End Using
           ' This is the same result that names the worksheet and titles the page, looked up by
           ' output index and simulation index.
           Dim result As SimulatedResult = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_OutputIndex, p_SimulationIndeX)

           ' The second argument is True only for an Excel export into a new workbook.
           AddWorksheetName(Galvator.DT.Reporting.ReportUniversalLayoutStyle.OutputsLargeGraphs,
               (ReportSetup.ReportDestination = ReportDestinationType.EXCEL) AndAlso (ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook),
               result, Nothing, -1, True)

           'Page Header
           p_PageHeader.Initialize(GetResultNameForTitle(result, True), False)
		' The header band is added to Bands before the sub bands are created, so it sits above
		' both graph bands.
		p_PageHeader.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_GraphOutputReport", Nothing, Nothing, Nothing)
		Bands.AddRange(New Band() {p_PageHeader})

		'Sub Bands
		AddLargeGraphReportSubBands(p_Band, p_GraphBand)


		' Despite its variable name, pictureBoxStatistics holds the distribution bitmap and is
		' named PictureBoxDistribution. The tornado box below carries the name
		' PictureBoxStatistics.
		p_Band.Controls.AddRange(New XRControl() {pictureBoxStatistics})
		'---------------------------------
		'picture box setup
		pictureBoxStatistics.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalTopBandOffset)
		pictureBoxStatistics.Name = "PictureBoxDistribution"
		pictureBoxStatistics.SizeF = New SizeF(c_LargeGraphWidth, c_LargeGraphHeight)
		SetupGraphPictureBox(pictureBoxStatistics)
		pictureBoxStatistics.Image = CType(p_DistributionBitmap, Image)

		'----------------------------------------


           Dim p_PictureBox As New XRPictureBox
           ' The tornado picture box goes into p_GraphBand, the second sub band created by
           ' AddLargeGraphReportSubBands.
           p_GraphBand.Controls.AddRange(New XRControl() {p_PictureBox})
           p_PictureBox.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalBandOffset)
           p_PictureBox.Name = "PictureBoxStatistics"
           p_PictureBox.SizeF = New SizeF(CSng(c_LargeGraphWidth), CSng(c_LargeGraphHeight))
           SetupGraphPictureBox(p_PictureBox)
           p_PictureBox.Image = CType(p_TornadoBitmap, Image)
           EndInit()
       End Sub

       ''' <summary>
       ''' Builds a title of the form "&lt;name&gt; - &lt;cell address&gt;". It appends "
       ''' (&lt;simulation name&gt;)" only when p_IncludeSimulationName is True and the result's
       ''' parent has more than one completed simulation. For example, with one completed simulation
       ''' the suffix is left off even if the flag is True.
       ''' </summary>
       Private Shared Function GetResultNameForTitle(p_SimulationResults As SimulatedResult,
        Optional p_IncludeSimulationName As Boolean = True) As String
           Dim p_TitleResultName As String = p_SimulationResults.Name(True)
           p_TitleResultName &= $" - {p_SimulationResults.ExcelCellAddressDisplayText(DT.XLUtil.ExcelCellAddressQualification.Cell)}"
           If p_IncludeSimulationName AndAlso p_SimulationResults.Parent.NumCompletedSimulations > 1 Then
               Dim p_SimName As String = p_SimulationResults.SimulationName
               Return $"{p_TitleResultName} ({p_SimName})"
           End If
           Return p_TitleResultName
       End Function

#End Region

#Region "Outputs Report Page - Details"
       ''' <summary>
       ''' Builds the detailed statistics page for all outputs of one simulation. p_OutputIndex only
       ''' selects the result used for the column labels and the page's data rows come from every
       ''' output index, from 0 up to the row limit.
       ''' </summary>
       Friend Sub MakeReportDetailsOutputs(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer,
        ByVal p_NumberOfGraphs As Integer, ByVal p_NumberOfStatistics As Integer, ByVal p_NumberOfPercentiles As Integer,
        ByVal p_NumberOfFilters As Integer, ByVal p_SimpleProgressWindow As ISimpleProgressWindow, Optional p_ExcelReport As Boolean = False)
           Dim j, l As Integer
           Dim k As Integer
           Dim p_PageHeader As New DXPageHeader(Context)
           Dim p_Band As New SubBand
           Dim p_NumberOfTablesNeeded As Integer
           ' vertical sizes have no impact
           Dim p_UsableHeight As Single = CType(PageHeight, Single) - (CType(Margins.Top, Single) + CType(Margins.Bottom, Single))

           l = ReportSetup.NumberOfOutputs

           ' This is ceiling division into tables of six rows. For example, 13 outputs give 13 \ 6
           ' = 2, and the remainder 1 adds one more, so there are 3 tables covering rows 0-5, 6-11
           ' and 12.
           p_NumberOfTablesNeeded = l \ 6
           If l Mod 6 > 0 Then
               p_NumberOfTablesNeeded += 1
           End If
           ' The preview cap is applied after the table count, so the count still reflects every
           ' output. The table loop relies on the Exit For at its end to stop after the first
           ' table.
           If ReportSetup.PreviewMode Then
               l = Math.Min(l, 6)
           End If

           BeginInit()

           Dim intTableStartPoint As Integer
           Dim intTableEndPoint As Integer
           Dim intNumRows As Integer
           Dim intRow As Integer

           Dim result As SimulatedResult = ReportSetup.OutputResultByIndexAndSimNumber(m_SimulationResults, p_OutputIndex, p_SimulationIndeX)

           'Page Header
           Dim pagetitle As String = m_StringServer.ResourceString("PageHeader_Title_Outputs", Nothing, Nothing, Nothing)

           ' The simulation name is added to the title only when more than one simulation
           ' completed. Otherwise the title is the plain resource string.
           If m_SimulationResults.NumCompletedSimulations > 1 Then
               pagetitle &= $" ({GetSimulationName(p_SimulationIndeX)})"
           End If
           p_PageHeader.Initialize(pagetitle, False)
           p_PageHeader.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_DetailedStatisticsReport", Nothing, Nothing, Nothing)
           Bands.AddRange(New Band() {p_PageHeader})

           ' An Excel export outside preview gets a single table with one row per output. The
           ' table is not split into six-row chunks, so the worksheet receives all rows together.
           If ReportSetup.ReportDestination = ReportDestinationType.EXCEL And Not ReportSetup.PreviewMode Then
               Dim p_Table As New TableDetailedStatistics(l, p_NumberOfGraphs, p_NumberOfStatistics, p_NumberOfPercentiles, p_NumberOfFilters)
               AddDetailsTablesReportSubBands(p_Band)
               p_Band.Controls.AddRange(New XRControl() {p_Table})
               p_Table.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalBandOffset)

               ' Column labels come from the result at p_OutputIndex. Rows are then filled in
               ' output order, so row j holds output j.
               StatisticsLabelsDetails(p_Table, result, p_NumberOfGraphs, False)

               For j = 0 To l - 1
                   ' Cancellation is checked before each row and returns from the method straight
                   ' away, so rows after the cancelled one stay unfilled.
                   If CheckReportGenerationCancel(p_SimpleProgressWindow) Then Exit Sub
                   StatisticsDataDetails(p_Table, ReportSetup.OutputResultByIndexAndSimNumber(
                        m_SimulationResults, j, p_SimulationIndeX), j, p_NumberOfGraphs)
				IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
			Next

			' The second argument is True when the table holds more than four outputs.
			AddWorksheetNameForReportType(Galvator.DT.Reporting.ReportUniversalLayoutStyle.DetailsOutputs,
               l > 4)

			' The width and height are set very large so the single table is laid out on one page
			' for the Excel export instead of being broken up.
			PageWidth = 8000000
			PageHeight = Integer.MaxValue

           Else
               'multiple tables
               For j = 1 To p_NumberOfTablesNeeded
				' Each chunk gets a fresh sub band with a page break before it, except for the
				' first. Each table of up to six rows therefore starts its own page.
				p_Band = New SubBand
				p_Band.PageBreak = PageBreak.BeforeBandExceptFirstEntry
				AddDetailsTablesReportSubBands(p_Band)
				' Start and end indices of the chunk, with the end clipped to the last output. For
				' table 3 with 13 outputs, start is 12 and the end is min(17, 12) = 12, giving one
				' row.
				intTableStartPoint = (j - 1) * 6
				intTableEndPoint = intTableStartPoint + 6 - 1
				If intTableEndPoint > l - 1 Then
					intTableEndPoint = l - 1
				End If
				intNumRows = intTableEndPoint - intTableStartPoint + 1

				Dim p_Table As New TableDetailedStatistics(intNumRows, p_NumberOfGraphs, p_NumberOfStatistics, p_NumberOfPercentiles, p_NumberOfFilters)
				p_Band.Controls.AddRange(New XRControl() {p_Table})
				p_Table.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalBandOffset)

				StatisticsLabelsDetails(p_Table, result, p_NumberOfGraphs, False)

				' intRow restarts at 0 for each table, so output k is written to row k minus the
				' chunk's start index within its own table.
				intRow = 0
				For k = intTableStartPoint To intTableEndPoint
                       If CheckReportGenerationCancel(p_SimpleProgressWindow) Then Exit Sub

                       StatisticsDataDetails(p_Table, ReportSetup.OutputResultByIndexAndSimNumber(
                            m_SimulationResults, k, p_SimulationIndeX), intRow, p_NumberOfGraphs)
					intRow += 1
					IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
				Next

				' The worksheet name is added once per table built.
				AddWorksheetNameForReportType(Galvator.DT.Reporting.ReportUniversalLayoutStyle.DetailsOutputs, Nothing)

                   ' In preview only the first table is built. Together with the cap of six, this
                   ' means at most six rows are filled.
                   If ReportSetup.PreviewMode Then Exit For

               Next
           End If
		EndInit()
	End Sub

#End Region
#Region "Inputs Report Page - Details"
	''' <summary>
	''' Mirrors MakeReportDetailsOutputs for inputs. The labels come from the input at p_InputIndex,
	''' and the labelling and data calls pass True where the outputs page passes False.
	''' </summary>
	Friend Sub MakeReportDetailsInputs(ByVal p_InputIndex As Integer, ByVal p_SimulationIndeX As Integer,
        ByVal p_NumberOfGraphs As Integer, ByVal p_NumberOfStatistics As Integer, ByVal p_NumberOfPercentiles As Integer,
        ByVal p_NumberOfFilters As Integer, ByVal p_SimpleProgressWindow As ISimpleProgressWindow)
           Dim i As Integer = ReportSetup.NumberOfInputs

           Dim j, k As Integer
           Dim p_PageHeader As New DXPageHeader(Context)
           Dim p_TableNumber As Integer
		Dim p_Band As New SubBand
           Dim p_NumberOfTablesNeeded As Integer

           i = ReportSetup.NumberOfInputs

           ' Same ceiling division by six as the outputs page. For example, 7 inputs give 1 + 1 =
           ' 2 tables (rows 0-5 and 6).
           p_NumberOfTablesNeeded = i \ 6
           If i Mod 6 > 0 Then
               p_NumberOfTablesNeeded += 1
           End If
           If ReportSetup.PreviewMode Then
               i = Math.Min(i, 6)
           End If

           Dim p_NumRows As Integer
           BeginInit()
           Dim p_StartTable, p_EndTable As Integer

           'Page Header
           Dim pagetitle As String = m_StringServer.ResourceString("PageHeader_Title_Inputs", Nothing, Nothing, Nothing)

           If m_SimulationResults.NumCompletedSimulations > 1 Then
               pagetitle &= $" ({GetSimulationName(p_SimulationIndeX)})"
           End If
           p_PageHeader.Initialize(pagetitle, False)
           p_PageHeader.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_DetailedStatisticsReport", Nothing, Nothing, Nothing)
           Bands.AddRange(New Band() {p_PageHeader})

		If ReportSetup.ReportDestination = ReportDestinationType.EXCEL And Not ReportSetup.PreviewMode Then
			'AddSubBands
			AddDetailsTablesReportSubBands(p_Band)

               ' One table holds every input because this branch runs only for Excel output
               ' outside preview.
               Dim p_Table As New TableDetailedStatistics(i, p_NumberOfGraphs, p_NumberOfStatistics, p_NumberOfPercentiles, p_NumberOfFilters)
			p_Band.Controls.AddRange(New XRControl() {p_Table})
               p_Table.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalBandOffset)

               StatisticsLabelsDetails(p_Table, ReportSetup.InputResultByIndexAndSimNumber(
                   m_SimulationResults, p_InputIndex, p_SimulationIndeX), p_NumberOfGraphs, True)

               ' Row j holds input j, and cancellation is checked before each row.
               For j = 0 To i - 1
                   If CheckReportGenerationCancel(p_SimpleProgressWindow) Then Exit Sub
                   StatisticsDataDetails(p_Table, ReportSetup.InputResultByIndexAndSimNumber(
                        m_SimulationResults, j, p_SimulationIndeX), j, p_NumberOfGraphs)
				IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
			Next

			AddWorksheetNameForReportType(Galvator.DT.Reporting.ReportUniversalLayoutStyle.DetailsInputs,
               i > 4)

			' Very large page sizes keep the single table on one page for Excel.
			PageWidth = 8000000
			PageHeight = Integer.MaxValue

		Else
			' Each chunk of up to six inputs goes in its own sub band, with a page break before
			' every band but the first.
			For p_TableNumber = 1 To p_NumberOfTablesNeeded
				p_Band = New SubBand
				p_Band.PageBreak = PageBreak.BeforeBandExceptFirstEntry
				AddDetailsTablesReportSubBands(p_Band)
				' For table 2 with 8 inputs, start is 6 and the end is min(11, 7) = 7, giving two
				' rows.
				p_StartTable = (p_TableNumber - 1) * 6
				p_EndTable = p_StartTable + 6 - 1
				If p_EndTable > i - 1 Then
					p_EndTable = i - 1
				End If
				p_NumRows = p_EndTable - p_StartTable + 1

                   Dim p_Table As New TableDetailedStatistics(p_NumRows, p_NumberOfGraphs, p_NumberOfStatistics, p_NumberOfPercentiles, p_NumberOfFilters)
				p_Band.Controls.AddRange(New XRControl() {p_Table})
                   p_Table.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalBandOffset)

                   StatisticsLabelsDetails(p_Table, ReportSetup.InputResultByIndexAndSimNumber(
                       m_SimulationResults, p_InputIndex, p_SimulationIndeX), p_NumberOfGraphs, True)

                   ' k is the row inside the current table and resets to 0 for each chunk.
                   k = 0
				For j = p_StartTable To p_EndTable
					If CheckReportGenerationCancel(p_SimpleProgressWindow) Then Exit Sub
                       StatisticsDataDetails(p_Table, ReportSetup.InputResultByIndexAndSimNumber(
                            m_SimulationResults, j, p_SimulationIndeX), k, p_NumberOfGraphs)
					k += 1
					IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
				Next

				AddWorksheetNameForReportType(Galvator.DT.Reporting.ReportUniversalLayoutStyle.DetailsInputs, Nothing)

                   ' Preview stops after the first chunk.
                   If ReportSetup.PreviewMode Then Exit For
               Next
           End If
		EndInit()
	End Sub

       ''' <summary>
       ''' Returns the entry at p_SimulationIndeX from the list given by SimulationNames(1000). The
       ''' index must fall within that list.
       ''' </summary>
       Private Function GetSimulationName(ByVal p_SimulationIndeX As Integer) As String
           Return m_SimulationResults.SimulationNames(1000)(p_SimulationIndeX)
       End Function

#End Region

#Region "Summary Statistics Report Page - Outputs"
	''' <summary>
	''' Builds the summary statistics page for outputs. A header table sits in a group band that
	''' repeats on every page, and a single data table below it holds one row per output. Unlike the
	''' details pages, rows are not split into separate tables here.
	''' </summary>
	Friend Sub MakeReportSummaryOutputsTablePage(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndex As Integer, ByVal p_NumberOfGraphs As Integer,
        ByVal p_NumberOfStatistics As Integer, ByVal p_NumberOfPercentiles As Integer, ByVal p_NumberOfFunctions As Integer,
        ByVal p_SimpleProgressWindow As ISimpleProgressWindow)
           Dim i As Integer = ReportSetup.NumberOfOutputs
           Dim j As Integer

           Dim k As Integer
           Dim l As Integer
           Dim m As Integer
           Dim o As Integer
           Dim p_PageHeader As New DXPageHeader(Context)
           Dim pagetitle As String = m_StringServer.ResourceString("PageHeader_Title_Outputs", Nothing, Nothing, Nothing)
           Dim p_Band As New SubBand
           Dim p_NumberOfTablesNeeded As Integer
           ' Fifteen outputs per page is also the preview row cap applied below.
           Const p_NumOutputsPerPage As Integer = 15
           p_NumberOfTablesNeeded = i \ p_NumOutputsPerPage
           If i Mod p_NumOutputsPerPage > 0 Then
               p_NumberOfTablesNeeded += 1
           End If

		k = p_NumberOfGraphs
		l = p_NumberOfStatistics
		m = p_NumberOfPercentiles
		o = p_NumberOfFunctions

		' The worksheet name is registered before BeginInit, unlike on the details pages.
		AddWorksheetNameForReportType(Galvator.DT.Reporting.ReportUniversalLayoutStyle.SummaryOutputs, Nothing)

           If ReportSetup.ReportDestination = ReportDestinationType.EXCEL And Not ReportSetup.PreviewMode Then
               p_NumberOfTablesNeeded = 1
           End If

           If m_SimulationResults.NumCompletedSimulations > 1 Then
               pagetitle &= $" ({GetSimulationName(p_SimulationIndex)})"
           End If
           BeginInit()
           'Page Header
           p_PageHeader.Initialize(pagetitle, False)
		p_PageHeader.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_SummaryStatisticsReport", Nothing, Nothing, Nothing)
		Bands.AddRange(New Band() {p_PageHeader})

		' The preview cap is applied before either table is created, so both the header table and
		' the data table are built for at most 15 rows.
		If ReportSetup.PreviewMode Then
			i = Math.Min(i, p_NumOutputsPerPage)
		End If

           Dim p_GroupBand As New DXGroupBand
		Bands.AddRange(New Band() {p_GroupBand})
           ' The header table is built from the same graph, statistic, percentile and function
           ' counts as the data table, so its second row has matching cells that can be
           ' width-aligned below.
           Dim p_OutputNamesTable As New TableSummaryStatistics(i, k, p_NumberOfStatistics, m, o, True, True)
           ' KeepTogether and RepeatEveryPage keep the header table whole and print it again on
           ' each page the data table spans.
           p_GroupBand.KeepTogether = True
           p_GroupBand.RepeatEveryPage = True
		p_GroupBand.Controls.AddRange(New XRControl() {p_OutputNamesTable})
           p_OutputNamesTable.TopF = CSng(c_VerticalBandOffset)
           StatisticsLabelsSummary(p_OutputNamesTable, ReportSetup.OutputResultByIndexAndSimNumber(
                m_SimulationResults, p_OutputIndex, p_SimulationIndex), p_NumberOfGraphs, False)
		' The group band's height follows the header table so the band fits it exactly.
		p_GroupBand.HeightF = p_OutputNamesTable.HeightF

           Dim p_DataTable As TableSummaryStatistics = Nothing

           'AddSubBands
           AddDetailsTablesReportSubBands(p_Band)
           ' The data table takes the same counts with both flags False, unlike the header table's
           ' True flags.
           p_DataTable = New TableSummaryStatistics(i, k, l, m, o, False, False)
           p_Band.Controls.AddRange(New XRControl() {p_DataTable})

           ' Row j holds output j, and cancellation is checked before each row.
           For j = 0 To i - 1
               If CheckReportGenerationCancel(p_SimpleProgressWindow) Then Exit Sub
               StatisticsDataSummary(p_DataTable, ReportSetup.OutputResultByIndexAndSimNumber(
                    m_SimulationResults, j, p_SimulationIndex), j, p_NumberOfGraphs)
			IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
		Next

           ' For Excel outside preview the page height becomes Integer.MaxValue, so the data table
           ' is not broken across pages.
           If Not ReportSetup.PreviewMode And ReportSetup.ReportDestination = ReportDestinationType.EXCEL Then
               PageHeight = Integer.MaxValue
           End If
           '-----------------------
           'Setting the correct widths
           p_OutputNamesTable.WidthF = p_DataTable.WidthF
           For i = 0 To p_OutputNamesTable.Rows(1).Cells.Count - 1
               If p_DataTable.Rows.Count > 0 Then
                   p_OutputNamesTable.Rows(1).Cells(i).WidthF = p_DataTable.Rows(0).Cells(i).WidthF
               Else
                   p_OutputNamesTable.Rows(1).Cells(i).WidthF = p_DataTable.SubheaderColumnWidths(i)
               End If
           Next

           '-----------------------
           EndInit()
       End Sub

#End Region

#Region "Summary Statistics Report Page - Inputs"
       ''' <summary>
       ''' Mirrors MakeReportSummaryOutputsTablePage for inputs. The labels come from the input at
       ''' p_InputIndex, and the labelling call passes True.
       ''' </summary>
       Friend Sub MakeReportSummaryInputsTablePage(ByVal p_InputIndex As Integer, ByVal p_SimulationIndex As Integer, ByVal p_NumberOfGraphs As Integer,
        ByVal p_NumberOfStatistics As Integer, ByVal p_NumberOfPercentiles As Integer, ByVal p_NumberOfFunctions As Integer,
        ByVal p_SimpleProgressWindow As ISimpleProgressWindow)
           Dim i As Integer = ReportSetup.NumberOfInputs
           Dim j As Integer

           Dim k As Integer
           Dim l As Integer
           Dim m As Integer
           Dim o As Integer
           ' The remainder after groups of 15 decides whether one more table is counted. For
           ' example, 31 inputs give 31 \ 15 = 2 plus 1 for the remainder 1, so 3.
           Dim p_Table3Output As Integer = i Mod 15
           Dim p_NumberOfTablesNeeded As Integer
           ' vertical sizes have no impact
           Dim p_UsableHeight As Single = CType(PageHeight, Single)
           '   Size of Summary Table Output
           p_NumberOfTablesNeeded = i \ 15
           If p_Table3Output > 0 Then
               p_NumberOfTablesNeeded += 1
           End If

           Dim p_PageHeader As New DXPageHeader(Context)
           Dim pagetitle As String = m_StringServer.ResourceString("PageHeader_Title_Inputs", Nothing, Nothing, Nothing)
           Dim p_Band As New SubBand

           k = p_NumberOfGraphs
           l = p_NumberOfStatistics
           m = p_NumberOfPercentiles
           o = p_NumberOfFunctions

           AddWorksheetNameForReportType(Galvator.DT.Reporting.ReportUniversalLayoutStyle.SummaryInputs, Nothing)

           If ReportSetup.ReportDestination = ReportDestinationType.EXCEL And Not ReportSetup.PreviewMode Then
               p_NumberOfTablesNeeded = 1
           End If

           If m_SimulationResults.NumCompletedSimulations > 1 Then
               pagetitle &= $" ({GetSimulationName(p_SimulationIndex)})"
           End If
           BeginInit()
           'Page Header
           p_PageHeader.Initialize(pagetitle, False)
           p_PageHeader.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_SummaryStatisticsReport", Nothing, Nothing, Nothing)
           Bands.AddRange(New Band() {p_PageHeader})

           If ReportSetup.PreviewMode Then
               i = Math.Min(i, 15)
           End If

           Dim p_GroupBand As New DXGroupBand
           Bands.AddRange(New Band() {p_GroupBand})
           Dim p_InputNamesTable As New TableSummaryStatistics(i, k, p_NumberOfStatistics, m, o, True, True)
           p_GroupBand.KeepTogether = True
           p_GroupBand.RepeatEveryPage = True
           p_GroupBand.Controls.AddRange(New XRControl() {p_InputNamesTable})
           ' The header table here is offset by c_VerticalTopBandOffset, where the outputs page
           ' uses c_VerticalBandOffset. The data table is placed at the band origin.
           p_InputNamesTable.TopF = CSng(c_VerticalTopBandOffset)
           StatisticsLabelsSummary(p_InputNamesTable, ReportSetup.InputResultByIndexAndSimNumber(
                m_SimulationResults, p_InputIndex, p_SimulationIndex), p_NumberOfGraphs, True)
           p_GroupBand.HeightF = p_InputNamesTable.HeightF

           Dim p_DataTable As TableSummaryStatistics = Nothing
           'AddSubBands
           AddDetailsTablesReportSubBands(p_Band)
           p_DataTable = New TableSummaryStatistics(i, k, l, m, o, False, False)
           p_Band.Controls.AddRange(New XRControl() {p_DataTable})
           p_DataTable.LocationFloat = New DevExpress.Utils.PointFloat(0, 0)

           'Only the first 15 artifacts need to be considered as the next 15 artifacts are getting cut off
           For j = 0 To i - 1
               ' Preview already caps i at 15, so this guard repeats that limit: rows from index
               ' 15 on are never filled in preview.
               If ReportSetup.PreviewMode AndAlso j > 14 Then Exit For
               If CheckReportGenerationCancel(p_SimpleProgressWindow) Then Exit Sub
               StatisticsDataSummary(p_DataTable, ReportSetup.InputResultByIndexAndSimNumber(
                    m_SimulationResults, j, p_SimulationIndex), j, p_NumberOfGraphs)
               IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
           Next

           ' For Excel outside preview the page height is made unlimited so the data table stays
           ' on one page.
           If Not ReportSetup.PreviewMode And ReportSetup.ReportDestination = ReportDestinationType.EXCEL Then
               PageHeight = Integer.MaxValue
           End If
           '-----------------------
           'Setting the correct widths
           p_InputNamesTable.WidthF = p_DataTable.WidthF
           ' i is reused as the column index, and the same width alignment is done as on the
           ' outputs summary page.
           For i = 0 To p_InputNamesTable.Rows(1).Cells.Count - 1
               If p_DataTable.Rows.Count > 0 Then
                   p_InputNamesTable.Rows(1).Cells(i).WidthF = p_DataTable.Rows(0).Cells(i).WidthF
               Else
                   p_InputNamesTable.Rows(1).Cells(i).WidthF = p_DataTable.SubheaderColumnWidths(i)
               End If
           Next
           '-----------------------
           EndInit()
       End Sub

#End Region
#End Region

#End Region
       ''' <summary>
       ''' Maps each layout style to a fixed string, and any value not listed returns "Undefined".
       ''' The strings for the Overlaid members spell it "Overlayed", so the returned text does not
       ''' always equal the member name and cannot be parsed back by name.
       ''' </summary>
       Friend Function UniversalLayoutStyleToString(ByVal p_ReportType As ReportUniversalLayoutStyle) As String

           Select Case p_ReportType
               Case ReportUniversalLayoutStyle.None
                   Return "None"
               Case ReportUniversalLayoutStyle.OutputsLargeGraphs
                   Return "OutputsLargeGraphs"
               Case ReportUniversalLayoutStyle.OutputsTornadoGraphAndTable
                   Return "OutputsTornadoGraphAndTable"
               Case ReportUniversalLayoutStyle.OutputsLegacyQuickReportV7
                   Return "OutputsLegacyQuickReportV7"
               Case ReportUniversalLayoutStyle.OutputsOverlaidOutputs
                   Return "OutputsOverlayedOutputs"
               Case ReportUniversalLayoutStyle.OutputsOverlaidSimulations
                   Return "OutputsOverlayedSimulations"
               Case ReportUniversalLayoutStyle.OutputsLargeTables
                   Return "OutputsLargeTables"
               Case ReportUniversalLayoutStyle.InputsLargeGraphs
                   Return "InputsLargeGraphs"
               Case ReportUniversalLayoutStyle.InputsDistributionGraphAndTable
                   Return "InputsDistributionGraphAndTable"
               Case ReportUniversalLayoutStyle.InputsLegacyQuickReportV7
                   Return "InputsLegacyQuickReportV7"
               Case ReportUniversalLayoutStyle.InputsOverlaidInputs
                   Return "InputsOverlayedInputs"
               Case ReportUniversalLayoutStyle.InputsOverlaidSimulations
                   Return "InputsOverlayedSimulationss"
               Case ReportUniversalLayoutStyle.InputsLargeTablesInputs
                   Return "InputsLargeTablesInputs"
               Case ReportUniversalLayoutStyle.DetailsInputsOutputs
                   Return "DetailsInputsOutputs"
               Case ReportUniversalLayoutStyle.DetailsOutputs
                   Return "DetailsOutputs"
               Case ReportUniversalLayoutStyle.DetailsInputs
                   Return "DetailsInputs"
               Case ReportUniversalLayoutStyle.DetailsInputsOutputsTable
                   Return "DetailsInputsOutputsTable"
               Case ReportUniversalLayoutStyle.SensitivityTable
                   Return "SensitivityTable"
               Case ReportUniversalLayoutStyle.SensitivityGraphTable
                   Return "SensitivityGraphTable"
               Case ReportUniversalLayoutStyle.SensitivityScatter
                   Return "SensitivityScatter"
               Case ReportUniversalLayoutStyle.SensitivityGraphScatter
                   Return "SensitivityGraphScatter"
               Case ReportUniversalLayoutStyle.ScenariosTable
                   Return "ScenariosTable"
               Case ReportUniversalLayoutStyle.ScenariosGraphTable
                   Return "ScenariosGraphTable"
               Case ReportUniversalLayoutStyle.ScenariosScatter
                   Return "ScenariosScatter"
               Case ReportUniversalLayoutStyle.ScenariosGraphScatter
                   Return "ScenariosGraphScatter"
               Case ReportUniversalLayoutStyle.SummaryInputsOutputs
                   Return "SummaryInputsOutputs"
               Case ReportUniversalLayoutStyle.SummaryOutputs
                   Return "SummaryOutputs"
               Case ReportUniversalLayoutStyle.SummaryInputs
                   Return "SummaryInputs"
               Case ReportUniversalLayoutStyle.SummaryInputsOutputsTable
                   Return "SummaryInputsOutputsTable"
               Case Else
                   Return "Undefined"
           End Select
       End Function
   End Class
