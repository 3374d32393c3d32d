' Builds the report pages for four families of report: a sensitivity tornado graph with its table,
' a page of summary, statistics and sensitivity tables, distribution overlays (several outputs or
' inputs in one simulation, or one output or input across the selected simulations), and a
' time-series trend page. Each public builder follows the same order: BeginInit, render a graph to
' a bitmap and dispose the graph, add a DXPageHeader band and a worksheet name, attach sub-bands
' with their controls, then EndInit. Overlay statistics are split into tables of at most six
' result or simulation columns, and time-series values into tables of twenty rows. Each split
' table sits in its own sub-band with a page break after it, and preview mode stops after the
' first table.
Imports System.Drawing
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.Reporting.Utilities
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports D20s = Galvator.DT.Core.DistributionStatistic
Imports XR = DevExpress.XtraReports.UI

Partial Public Class DXOutputReport
	Inherits DXReportObject

#Region "Declarations"

#End Region 'Global declarations

#Region "Subroutines"
	''' <summary>
	''' Media:Make report with large tornado graph, sensitivity table
	''' </summary>
	''' <remarks>Making Sensitivity (Tornado) Report</remarks>
	Friend Sub MakeReportLargeTornadoAndTable(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer, ByVal p_TornadoFormat As SensitivityTornadoFormat, ByVal p_SensitivitySettings As SensitivitySettings)
		' Every band and control change below happens between BeginInit and EndInit, so the report
		' treats the whole build as one batch.
		Me.BeginInit()

		'throw this around so we can take it off for numeric sens
		Dim l_tornadoFormat As SensitivityTornadoFormat = p_TornadoFormat

		'these barinformations are for the table.
		Dim l_TornadoBarInformation As List(Of TornadoBar)

		Dim l_LargeTornadoBitmap As Bitmap
		'get the bitmap
		Dim l_DefinedLargeGraphSize As Size = GraphicsUnitConverter.Convert(New Size(c_LargeGraphWidth - 10, c_LargeGraphHeight), XR.ReportUnitExtensions.ToDpi(ReportUnit), 96.0F)

		'Make the BandStack and its components
		Dim l_PageHeader As New DXPageHeader(Me.Context)

		Dim l_SubBandLargeTornadoStack As New SubBand
		Dim l_SubBandLargeTableStack As New SubBand

		Dim l_SubBandTorPicture As New XRPictureBox
		' The sensitivity table is built from the tornado format, so the format has to be known
		' before this point.
		Dim l_SubBandSensTable As New TableSensitivity(l_tornadoFormat, ReportTableFormat.Small)

		l_tornadoFormat = p_TornadoFormat
		' The Using block disposes the graph as soon as its bitmap exists. Only the bitmap is kept
		' and placed in the picture box later.
		Using l_LargeTornadoGraph As TornadoMultiGraph = GetTornadoGraph(p_OutputIndex, Me.ReportSetup.NumberOfSimulations, p_SimulationIndeX, Me.ReportSetup, l_tornadoFormat, p_SensitivitySettings, -1)
			l_LargeTornadoBitmap = l_LargeTornadoGraph.ConstructBitmap(l_DefinedLargeGraphSize, False)
		End Using

		' Finds the simulated result for this output in this simulation. The worksheet name, the
		' page title and both sensitivity table calls all use it.
		Dim l_SimResult = Me.ReportSetup.OutputResultByIndexAndSimNumber(Me.m_SimulationResults, p_OutputIndex, p_SimulationIndeX)
		' The flag argument is True only when the destination is Media and the active workbook is
		' the chosen Excel workbook.
		Call AddWorksheetName(ReportUniversalLayoutStyle.OutputsTornadoGraphAndTable, (Me.ReportSetup.ReportDestination = ReportDestinationType.Media) AndAlso (Me.ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook), l_SimResult, Nothing, -1, True)

		'Setup PageHeader
		l_PageHeader.Initialize(GetResultNameForTitle(l_SimResult, True), False)
		l_PageHeader.ReportTypeValue = Me.m_StringServer.ResourceString("PageHeader_Report_SensitivityReport", Nothing, Nothing, Nothing)

		'Hook up the bands
		Me.Bands.AddRange({l_PageHeader})

		' The base helper attaches the two sub-bands to the report. The picture and the table are
		' added to them afterwards.
		Call Me.AddLargeTornadoAndTableReportSubBands(l_SubBandLargeTornadoStack, l_SubBandLargeTableStack)

		l_SubBandLargeTornadoStack.Controls.AddRange({l_SubBandTorPicture})

		With l_SubBandTorPicture
			' The picture sits c_VerticalTopBandOffset down in its band, and its size matches the
			' size the bitmap was rendered at.
			.LocationFloat = New PointFloat(0, c_VerticalTopBandOffset)
			.Name = "PictureBoxStatistics"
			.SizeF = New SizeF(c_LargeGraphWidth - 10, c_LargeGraphHeight)
		End With

		Call SetupGraphPictureBox(l_SubBandTorPicture)

		l_SubBandTorPicture.Image = l_LargeTornadoBitmap

		'this sets up the information for the table
		l_TornadoBarInformation = Graphs.SensitivityTornadoBarInformation(l_SimResult, l_tornadoFormat, p_SensitivitySettings)

		l_SubBandLargeTableStack.Controls.AddRange({l_SubBandSensTable})

		With l_SubBandSensTable
			.LocationFloat = New PointFloat(0, c_VerticalBandOffset)

			' Labels are filled before data. Both use the same format, so the columns of the two
			' calls line up.
			Call SensitivityLabels(l_SubBandSensTable, l_tornadoFormat, l_SimResult)
			Call SensitivityData(l_SubBandSensTable, l_tornadoFormat, l_TornadoBarInformation, l_SimResult)

		End With

		Me.EndInit()

	End Sub

	''' <summary>
	''' Media: Make report with sensitivity table and other tables
	''' </summary>
	Friend Sub MakeReportLargeTables(ByVal p_OutputIndex As Integer, ByVal p_SimulationIndeX As Integer, ByVal p_SensitivitySettings As SensitivitySettings)
		' Builds one page that stacks a summary table, a statistics table and a sensitivity table,
		' each in its own sub-band.
		Me.BeginInit()

		' Unlike the tornado page, this page takes the sensitivity format from the report setup's
		' output sensitivity settings rather than from a parameter.
		Dim l_tornadoFormat As SensitivityTornadoFormat = Me.ReportSetup.SensitivitySettingsOutputs.CalculationMethod

		'Make the BandStack and its components
		Dim l_PageHeader As New DXPageHeader(Me.Context)

		Dim l_SubBandSummaryStack As New SubBand
		Dim l_SubBandStatisticsStack As New SubBand
		Dim l_SubBandSensTableStack As New SubBand

		Dim l_SubBandStandardTable As New TableSummary(ReportTableFormat.Small)
		Dim l_SubBandStatisticsTable As New TableStatistics(ReportTableFormat.Small)
		Dim l_SubBandSensTable As New TableSensitivity(l_tornadoFormat, ReportTableFormat.Small)

		'these barinformations are for the table.
		Dim l_TornadoBarInformation As List(Of TornadoBar)
		Dim l_SimResult = Me.ReportSetup.OutputResultByIndexAndSimNumber(Me.m_SimulationResults, p_OutputIndex, p_SimulationIndeX)
		Call AddWorksheetName(ReportUniversalLayoutStyle.OutputsLargeTables, (Me.ReportSetup.ReportDestination = ReportDestinationType.Media) AndAlso (Me.ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook), l_SimResult, Nothing, -1, True)

		'Setup PageHeader
		l_PageHeader.Initialize(GetResultNameForTitle(l_SimResult, True), False)
		l_PageHeader.ReportTypeValue = Me.m_StringServer.ResourceString("PageHeader_Report_TableReport", Nothing, Nothing, Nothing)

		'Hook up the bands
		Me.Bands.AddRange({l_PageHeader})

		' Attaches the three sub-bands in summary, statistics, sensitivity order. That is the
		' top-to-bottom order on the page.
		Call Me.AddLargeTablesReportSubBands(l_SubBandSummaryStack, l_SubBandStatisticsStack, l_SubBandSensTableStack)

		l_SubBandSummaryStack.Controls.AddRange({l_SubBandStandardTable})

		With l_SubBandStandardTable
			.LocationFloat = New PointFloat(0, c_VerticalBandOffset)

			' The summary table is filled without the simulated result, unlike the statistics and
			' sensitivity tables below.
			Call SummaryLabels(l_SubBandStandardTable)
			Call SummaryData(l_SubBandStandardTable)
		End With

		l_SubBandStatisticsStack.Controls.AddRange({l_SubBandStatisticsTable})

		With l_SubBandStatisticsTable
			' The statistics table starts at the top of its band with no vertical offset. The
			' tables above and below it use c_VerticalBandOffset.
			.LocationFloat = New PointFloat(0, 0)

			Call StatisticsLabels(l_SubBandStatisticsTable, l_SimResult)
			Call StatisticsData(l_SubBandStatisticsTable, l_SimResult)
		End With

		l_TornadoBarInformation = Graphs.SensitivityTornadoBarInformation(l_SimResult, l_tornadoFormat, p_SensitivitySettings)

		l_SubBandSensTableStack.Controls.AddRange({l_SubBandSensTable})

		With l_SubBandSensTable
			.LocationFloat = New PointFloat(0, c_VerticalBandOffset)

			Call SensitivityLabels(l_SubBandSensTable, l_tornadoFormat, l_SimResult)
			Call SensitivityData(l_SubBandSensTable, l_tornadoFormat, l_TornadoBarInformation, l_SimResult)

		End With

		Me.EndInit()

	End Sub

	''' <summary>
	''' Media: Make an outputs overlaid report
	''' </summary>
	Friend Sub MakeReportOutputsOverlayOutputs(ByVal p_SimulationIndex As Integer)
		' Overlays the distributions of all outputs for one simulation in a single graph, then
		' lists their statistics in six-column tables.
		Dim l_PageHeader As New DXPageHeader(Me.Context)
		Dim l_OverlaidDistribution As XRPictureBox = New XRPictureBox
		Dim l_ReportPercentiles As New List(Of Double)

		Dim l_OverlaidGraphBitmap As Bitmap
		Dim l_DefinedGraphSize As Size = GraphicsUnitConverter.Convert(New Size(c_LargeGraphWidth, c_LargeGraphHeight), XR.ReportUnitExtensions.ToDpi(ReportUnit), 96.0F)
		Dim l_ResultBand As New SubBand
		Dim l_Count As Integer

		l_Count = Me.ReportSetup.OutputResultsRef.Count

		' Number of six-column tables, rounded up. For example, 14 outputs gives 14 \ 6 = 2 plus 1
		' for the remainder of 2, so 3 tables.
		Dim l_IterationValue As Integer = l_Count \ 6

		If l_Count Mod 6 > 0 Then
			l_IterationValue += 1
		End If

		Me.BeginInit()

		'Setup DisplayDistributions Graph
		Using l_OverlaidDistributionGraph As DistributionGraph = Graphs.SimResultDistributionGraph(Context, Me.ReportSetup.OutputResultsRef.Take(MAX_NUMBER_CURVES).Select(Function(p1) New SimulatedResultReference(p1, p_SimulationIndex)).ToList, True)
			l_OverlaidDistributionGraph.DistributionDisplayFormat = Me.ReportSetup.ParseDistributionDisplayFormat(Me.ReportSetup.GetDistributionFormatForReportType(ReportType.OutputsV8))
			l_OverlaidDistributionGraph.Legend.InfoPanelActiveView = "Legend"
			l_OverlaidDistributionGraph.Legend.Visible = True
			' Renders the bitmap while the display format and the visible legend are set. Later
			' changes to the graph would not show on the page.
			l_OverlaidGraphBitmap = l_OverlaidDistributionGraph.ConstructBitmap(l_DefinedGraphSize, False)
		End Using

		'Setup PageHeader
		l_PageHeader.Initialize(Me.m_StringServer.ResourceString("PageHeader_Title_Outputs", Nothing, Nothing, Nothing), False)
		l_PageHeader.ReportTypeValue = Me.m_StringServer.ResourceString("PageHeader_Report_OverlaidOutputsReport", Nothing, Nothing, Nothing)
		' Nothing is passed as the result, since this page covers many outputs rather than one.
		Call Me.AddWorksheetName(ReportUniversalLayoutStyle.OutputsLargeGraphs, (Me.ReportSetup.ReportDestination = ReportDestinationType.Media) AndAlso (Me.ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook), Nothing, Nothing, -1, True)
		Me.Bands.AddRange({l_PageHeader})

		Call MyBase.AddResultsReportSubBands(l_ResultBand)

		l_ResultBand.Controls.AddRange(New XR.XRControl() {l_OverlaidDistribution})
		With l_OverlaidDistribution
			.LocationFloat = New PointFloat(0, 10)
			.Name = "PictureBoxDistribution"
			.SizeF = New SizeF(c_LargeGraphWidth, c_LargeGraphHeight)
		End With
		Call SetupGraphPictureBox(l_OverlaidDistribution)

		' Stretches the bitmap to fill the box. The bitmap was rendered at the pixel equivalent of
		' the box size.
		l_OverlaidDistribution.Sizing = ImageSizeMode.StretchImage
		l_OverlaidDistribution.Image = l_OverlaidGraphBitmap

		' Fills the percentile list that every statistics table on this page uses for its
		' percentile rows.
		Call Utilities.GetReportPercentileList(Me.Context, l_ReportPercentiles)

		' When printing to Media outside preview, all outputs go into one table spanning indexes 0
		' to l_Count - 1. Otherwise the outputs are split into six-column tables.
		If Me.ReportSetup.ReportDestination = ReportDestinationType.Media And Me.ReportSetup.PreviewMode = False Then
			'This portion of code deals with printing outputs overlaid reports, which includes statistics and SA graph of the output cells.
			Call AddStatisticsTableSubBand(p_SimulationIndex, l_ReportPercentiles, 0, l_Count - 1, Me.ReportSetup.OutputResultsRef, True)

			'Page width is set arbitrarily high to prevent spanning problems when printing multiple tables
			Me.PageWidth = 8000000
		Else
			' Each pass covers indexes start to start + 5, clamped to the last output. For 14
			' outputs the passes are 0–5, 6–11 and 12–13.
			For position_index As Integer = 1 To l_IterationValue
				Dim l_SimValueStart As Integer = (position_index - 1) * 6
				Dim l_SimValueEnd As Integer = l_SimValueStart + 6 - 1
				If l_SimValueEnd >= (l_Count) Then
					l_SimValueEnd = l_Count - 1
				End If
				'This portion of code deals with The subsequent pages for the outputs overlaid reports, which includes statistics and SA graph of the output cells.

				Call AddStatisticsTableSubBand(p_SimulationIndex, l_ReportPercentiles, l_SimValueStart, l_SimValueEnd, Me.ReportSetup.OutputResultsRef, True)
				' Preview shows only the first table, columns 0–5.
				If Me.ReportSetup.PreviewMode Then
					Exit For
				End If
			Next
		End If

		Me.EndInit()

	End Sub

	''' <summary>
	''' Adds one statistics table, in its own page-breaking sub-band, for results p_StartIndex
	''' through p_StopIndex of p_ResultsRef. The table has one data column per result.
	''' </summary>
	Private Sub AddStatisticsTableSubBand(ByVal p_SimulationIndex As Integer, ByVal p_ReportPercentiles As List(Of Double), ByVal p_StartIndex As Integer, ByVal p_StopIndex As Integer, ByVal p_ResultsRef As List(Of SimulatedResultReference), Optional ByVal p_ForOutput As Boolean = True)
		Dim l_SubBandStatisticsTableStack As New XR.SubBand
		' AfterBand makes each table end its page, so successive six-column tables print on
		' separate pages.
		l_SubBandStatisticsTableStack.PageBreak = PageBreak.AfterBand
		Call Me.AddResultsReportSubBands(l_SubBandStatisticsTableStack)

		' Column count is stop minus start plus one. For 12 to 13 that is 2 columns.
		Dim l_SubBandStatisticsTable = New TableStatistics(ReportTableFormat.Small, (p_StopIndex - p_StartIndex) + 1, True, True)

		l_SubBandStatisticsTableStack.Controls.AddRange({l_SubBandStatisticsTable})

		With l_SubBandStatisticsTable
			.LocationFloat = New PointFloat(0, c_VerticalBandOffset)
			' Labels are written once per table before the per-column loop fills the data.
			Call Me.StatisticsLabelsOverlayOutputs(l_SubBandStatisticsTable, p_ResultsRef, p_ReportPercentiles, p_SimulationIndex, p_ForOutput)

			' TableColIndex restarts at 0 for each table while ResultsIndex keeps its place in the
			' full list. For example, result 6 lands in the first data column of the second table.
			Dim TableColIndex As Integer = 0
			For ResultsIndex As Integer = p_StartIndex To p_StopIndex

				' Row 1 gets the result name and row 2 its worksheet-qualified cell address. Data
				' starts at cell index 1, and cell 0 of these rows is not written here.
				DirectCast(l_SubBandStatisticsTable.Rows(1).Cells(TableColIndex + 1), XRTableCell).Text = Me.m_SimulationResults.SimulatedResult(p_ResultsRef(ResultsIndex), p_SimulationIndex).Name(True)

				DirectCast(l_SubBandStatisticsTable.Rows(2).Cells(TableColIndex + 1), XRTableCell).Text = Me.m_SimulationResults.SimulatedResult(p_ResultsRef(ResultsIndex), p_SimulationIndex).ExcelCellAddressDisplayText(ExcelCellAddressQualification.Worksheet)
				' The full list and the absolute ResultsIndex are passed together with the table
				' column, so the helper reads the right result and writes the right column.
				Call Me.StatisticsDataOverlayOutputs(l_SubBandStatisticsTable, p_ResultsRef, p_ReportPercentiles, p_SimulationIndex, ResultsIndex, TableColIndex)
				TableColIndex += 1
			Next
		End With

	End Sub

	''' <summary>
	''' Media: Make an inputs overlaid report
	''' </summary>
	Friend Sub MakeReportInputsOverlayInputs(ByVal p_SimulationIndex As Integer)
		' Same structure as the outputs overlay, but for every input.
		Me.BeginInit()

		Dim l_inputBitmap As Bitmap
		' The bitmap is rendered 25 units smaller in each direction than the picture box, which is
		' set to the full graph size below.
		Dim l_DefinedGraphSize As Size = GraphicsUnitConverter.Convert(New Size(c_LargeGraphWidth - 25, c_LargeGraphHeight - 25), XR.ReportUnitExtensions.ToDpi(ReportUnit), 96.0F)
		Dim l_PageHeader = New DXPageHeader(Me.Context)
		Dim l_ResultBand = New SubBand
		Dim l_PictureBoxDistribution As New XRPictureBox
		Dim l_ReportPercentiles As New List(Of Double)

		Dim l_Count As Integer
		l_Count = Me.ReportSetup.InputResultsRef.Count

		' Tables needed at six inputs each, rounded up by the remainder check below. For example,
		' 7 inputs gives 1 plus 1, so 2 tables.
		Dim l_IterationValue As Integer = l_Count \ 6
		Dim l_IterationMidValue As Integer = l_Count Mod 6

		Dim l_OverlaySimResults As List(Of SimulatedResultReference)
		l_OverlaySimResults = New List(Of SimulatedResultReference)
		' Every input gets a reference for this simulation, while the graph only takes the first
		' MAX_NUMBER_CURVES of them.
		Me.ReportSetup.InputResultsRef.ForEach(Sub(p) l_OverlaySimResults.Add(New SimulatedResultReference(p, p_SimulationIndex)))

		If l_IterationMidValue > 0 Then
			l_IterationValue += 1
		End If

		Using l_inputGraph As DistributionGraph = Graphs.SimResultDistributionGraph(Context, l_OverlaySimResults.Take(MAX_NUMBER_CURVES), False)
			l_inputGraph.DistributionDisplayFormat = Me.ReportSetup.ParseDistributionDisplayFormat(Me.ReportSetup.GetDistributionFormatForReportType(ReportType.InputsV8))
			l_inputGraph.Legend.InfoPanelActiveView = "Legend"
			l_inputGraph.Legend.Visible = True
			' Sets the graph's own title before rendering, so the title appears in the bitmap.
			l_inputGraph.Title.AutomaticMainText = Me.m_StringServer.ResourceString("GraphOverlaidInputs_Title", Nothing, Nothing, Nothing)

			l_inputBitmap = l_inputGraph.ConstructBitmap(l_DefinedGraphSize, False)
		End Using

		'Setup PageHeader
		l_PageHeader.Initialize(Me.m_StringServer.ResourceString("PageHeader_Title_Inputs", Nothing, Nothing, Nothing), False)
		' The last argument is False here and True in the outputs builders.
		Call Me.AddWorksheetName(ReportUniversalLayoutStyle.InputsOverlaidInputs, (Me.ReportSetup.ReportDestination = ReportDestinationType.Media) AndAlso (Me.ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook), Nothing, Nothing, -1, False)
		l_PageHeader.ReportTypeValue = Me.m_StringServer.ResourceString("PageHeader_Report_OverlaidInputsReport", Nothing, Nothing, Nothing)
		Me.Bands.AddRange({l_PageHeader})

		Call Me.AddResultsReportSubBands(l_ResultBand)

		l_ResultBand.Controls.AddRange(New XR.XRControl() {l_PictureBoxDistribution})
		With l_PictureBoxDistribution
			.LocationFloat = New PointFloat(0, c_VerticalBandOffset)
			.Name = "PictureBoxDistribution"
			.SizeF = New SizeF(c_LargeGraphWidth, c_LargeGraphHeight)
		End With
		Call SetupGraphPictureBox(l_PictureBoxDistribution)
		l_PictureBoxDistribution.Image = l_inputBitmap


		Call Utilities.GetReportPercentileList(Me.Context, l_ReportPercentiles)

		' Media printing outside preview puts all inputs in one table and widens the page.
		' Otherwise the inputs are split into six-column tables.
		If Me.ReportSetup.ReportDestination = ReportDestinationType.Media And Me.ReportSetup.PreviewMode = False Then
			'This portion of code deals with printing inputs overlaid reports, which includes statistics and SA graph of the input cells.
			Call AddStatisticsTableSubBand(p_SimulationIndex, l_ReportPercentiles, 0, l_Count - 1, Me.ReportSetup.InputResultsRef, False)

			'Page width is set arbitrarily high to prevent spanning problems when printing multiple tables
			Me.PageWidth = 8000000

		Else
			' Pages run 0–5, 6–11 and so on, with the final page clamped to l_Count - 1. Preview
			' stops after the first.
			For position_index As Integer = 1 To l_IterationValue
				Dim l_SimValueStart As Integer = (position_index - 1) * 6
				Dim l_SimValueEnd As Integer = l_SimValueStart + 6 - 1
				If l_SimValueEnd >= (l_Count) Then
					l_SimValueEnd = l_Count - 1
				End If
				'This portion of code deals with The subsequent pages for the inputs overlaid reports, which includes statistics and SA graph of the input cells.

				Call AddStatisticsTableSubBand(p_SimulationIndex, l_ReportPercentiles, l_SimValueStart, l_SimValueEnd, Me.ReportSetup.InputResultsRef, False)
				If Me.ReportSetup.PreviewMode Then
					Exit For
				End If
			Next
		End If

		Me.EndInit()

	End Sub

	''' <summary>
	''' Overlays one output across each selected simulation, then lists its statistics with one
	''' column per simulation.
	''' </summary>
	Friend Sub MakeReportOutputsOverlaySimulations(ByVal p_OutputIndex As Integer)
		Dim l_SimList As New List(Of SimulatedResultReference)
		Dim l_OverlaidGraphBitmap As Bitmap
		Dim l_DefinedGraphSize As Size = GraphicsUnitConverter.Convert(New Size(c_LargeGraphWidth, c_LargeGraphHeight), XR.ReportUnitExtensions.ToDpi(ReportUnit), 96.0F)
		Dim l_ResultBand = New SubBand
		Dim l_PageHeader = New DXPageHeader(Me.Context)
		Dim l_OverlaidDistribution As New XRPictureBox

		' Counts all selected simulations, including any beyond the curve limit of the graph.
		Dim l_Count As Integer = Me.ReportSetup.SelectedSimulations.Count

		' Table count at six simulations per table, rounded up below. For example, 8 simulations
		' makes 2 tables.
		Dim l_IterationValue As Integer = l_Count \ 6

		If l_Count Mod 6 > 0 Then
			l_IterationValue += 1
		End If

		Me.BeginInit()

		For Each index In Me.ReportSetup.SelectedSimulations.Take(MAX_NUMBER_CURVES)
			' Pairs the chosen output with each selected simulation index, capped at
			' MAX_NUMBER_CURVES curves.
			l_SimList.Add(New SimulatedResultReference(Me.ReportSetup.OutputResultsRef(p_OutputIndex), index))
		Next

		'Get the actual output's Simulated Result
		Dim outputSimResult As SimulatedResult

		Using l_OverlaidDistributionGraph As DistributionGraph = Graphs.SimResultDistributionGraph(Context, l_SimList, True)
			l_OverlaidDistributionGraph.DistributionDisplayFormat = Me.ReportSetup.ParseDistributionDisplayFormat(Me.ReportSetup.GetDistributionFormatForReportType(ReportType.OutputsV8))
			l_OverlaidDistributionGraph.Legend.InfoPanelActiveView = "Legend"
			l_OverlaidDistributionGraph.Legend.Visible = True
			l_OverlaidGraphBitmap = l_OverlaidDistributionGraph.ConstructBitmap(l_DefinedGraphSize, False)
			l_OverlaidDistributionGraph.DistributionDisplayFormat = Galvator.DT.Graphing.DistributionDisplayFormat.Automatic
		End Using

		' Passes -1 as the simulation argument. The result is used for the name, the title and the
		' worksheet name.
		outputSimResult = Me.m_SimulationResults.SimulatedResult(Me.ReportSetup.OutputResultsRef(p_OutputIndex), -1)

		Call Me.AddWorksheetName(ReportUniversalLayoutStyle.OutputsOverlaidSimulations, (Me.ReportSetup.ReportDestination = ReportDestinationType.Media) AndAlso (Me.ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook), outputSimResult, Nothing, -1, True)
		'Setup PageHeader
		l_PageHeader.Initialize(GetResultNameForTitle(outputSimResult, False), False)
		l_PageHeader.ReportTypeValue = Me.m_StringServer.ResourceString("PageHeader_Report_OverlaidSimulationsReportOutputs", Nothing, Nothing, Nothing)
		Me.Bands.AddRange({l_PageHeader})
		l_ResultBand.Controls.AddRange(New XR.XRControl() {l_OverlaidDistribution})
		With l_OverlaidDistribution
			.LocationFloat = New PointFloat(0, 10)
			.Name = "PictureBoxDistribution"
			.SizeF = New SizeF(c_LargeGraphWidth, c_LargeGraphHeight)
		End With
		Call SetupGraphPictureBox(l_OverlaidDistribution)
		l_OverlaidDistribution.Image = l_OverlaidGraphBitmap
		' Here the picture is added to the band before the band is attached to the report. The
		' other overlay builders do it the other way round.
		Call Me.AddResultsReportSubBands(l_ResultBand)

		' For Media, one table covers every selected simulation and there is no preview check.
		' Other destinations get six-column tables.
		If Me.ReportSetup.ReportDestination = ReportDestinationType.Media Then
			Call AddStatisticsSubBandsForSimulations(p_OutputIndex, outputSimResult.Name(True), 0, l_Count - 1, True)
		Else
			' Builds simulation ranges 0–5, 6–11 and so on, clamped to the last simulation.
			' Preview keeps only the first.
			For position_index As Integer = 1 To l_IterationValue
				Dim l_SimValueStart As Integer = (position_index - 1) * 6
				Dim l_SimValueEnd As Integer = l_SimValueStart + 6 - 1
				If l_SimValueEnd >= l_Count Then
					l_SimValueEnd = l_Count - 1
				End If
				Call AddStatisticsSubBandsForSimulations(p_OutputIndex, outputSimResult.Name(True), l_SimValueStart, l_SimValueEnd, True)
				If Me.ReportSetup.PreviewMode Then
					Exit For
				End If
			Next
		End If
		Me.EndInit()
	End Sub

	''' <summary>
	''' Media: one input overlaid across the selected simulations, with its statistics tables in
	''' six-column pages.
	''' </summary>
	Friend Sub MakeReportInputsOverlaySimulations(ByVal p_InputIndex As Integer)
		' Same steps as the output version but for one input. It pages with a stepped loop instead
		' of a precomputed table count.
		Dim l_SimList As New List(Of SimulatedResultReference)
		Dim l_DefinedGraphSize As Size = GraphicsUnitConverter.Convert(New Size(c_LargeGraphWidth, c_LargeGraphHeight), XR.ReportUnitExtensions.ToDpi(ReportUnit), 96.0F)
		Dim l_ResultBand = New SubBand
		Dim l_PageHeader = New DXPageHeader(Me.Context)
		Dim l_OverlaidDistribution As New XRPictureBox
		Dim l_Count As Integer = Me.ReportSetup.SelectedSimulations.Count

		Me.BeginInit()
		For Each index In Me.ReportSetup.SelectedSimulations.Take(MAX_NUMBER_CURVES)
			l_SimList.Add(New SimulatedResultReference(Me.ReportSetup.InputResultsRef(p_InputIndex), index))
		Next
		Using l_Graph As DistributionGraph = Graphs.SimResultDistributionGraph(Context, l_SimList, True)
			l_Graph.DistributionDisplayFormat = Me.ReportSetup.ParseDistributionDisplayFormat(Me.ReportSetup.GetDistributionFormatForReportType(ReportType.InputsV8))
			l_Graph.Legend.InfoPanelActiveView = "Legend"
			l_Graph.Legend.Visible = True
			' The bitmap goes straight into the picture box while the graph is alive, then the
			' graph is disposed.
			l_OverlaidDistribution.Image = l_Graph.ConstructBitmap(l_DefinedGraphSize, False)
		End Using

		Dim inputSimResult As SimulatedResult = Me.m_SimulationResults.SimulatedResult(Me.ReportSetup.InputResultsRef(p_InputIndex), -1)
		Call Me.AddWorksheetName(ReportUniversalLayoutStyle.InputsOverlaidSimulations, (Me.ReportSetup.ReportDestination = ReportDestinationType.Media) AndAlso (Me.ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook), inputSimResult, Nothing, -1, False)
		l_PageHeader.Initialize(GetResultNameForTitle(inputSimResult, False), False)
		l_PageHeader.ReportTypeValue = Me.m_StringServer.ResourceString("PageHeader_Report_OverlaidSimulationsReportInputs", Nothing, Nothing, Nothing)
		Me.Bands.AddRange({l_PageHeader})
		l_ResultBand.Controls.AddRange(New XR.XRControl() {l_OverlaidDistribution})
		l_OverlaidDistribution.LocationFloat = New PointFloat(0, 10)
		l_OverlaidDistribution.Name = "PictureBoxDistribution"
		l_OverlaidDistribution.SizeF = New SizeF(c_LargeGraphWidth, c_LargeGraphHeight)
		Call SetupGraphPictureBox(l_OverlaidDistribution)
		Call Me.AddResultsReportSubBands(l_ResultBand)

		' Steps through the selected simulations six at a time for every destination. For 8
		' simulations the tables cover 0–5 and 6–7. With none selected, the loop does not run.
		For l_Start As Integer = 0 To l_Count - 1 Step 6
			Call AddStatisticsSubBandsForSimulations(p_InputIndex, inputSimResult.Name(True), l_Start, Math.Min(l_Start + 5, l_Count - 1), False)
			If Me.ReportSetup.PreviewMode Then Exit For
		Next
		Me.EndInit()
	End Sub

	''' <summary>
	''' Media: summary trend graph of one time-series section in one simulation, then the
	''' section's band and centerline values in pages of rows.
	''' </summary>
	Friend Sub MakeReportTimeSeries(ByVal p_TSGroup As ReportTSGroup, ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationIndex As Integer)
		' Each time-series table holds at most this many rows.
		Const c_RowsPerPage As Integer = 20
		Dim l_GraphSize As Size = GraphicsUnitConverter.Convert(New Size(c_LargeGraphWidth, c_LargeGraphHeight), XR.ReportUnitExtensions.ToDpi(ReportUnit), 96.0F)
		Dim l_PageHeader = New DXPageHeader(Me.Context)
		Dim l_GraphBand = New SubBand
		Dim l_TrendPicture As New XRPictureBox

		Me.BeginInit()
		' The trend graph is drawn from the group's time-series input references for one
		' simulation.
		Using l_Graph As SummaryTrendGraph = Graphs.SummaryTrendGraph(Context, p_SimulationIndex, p_TSGroup.TSInputsReferences, True, False)
			l_TrendPicture.Image = l_Graph.ConstructBitmap(l_GraphSize, False)
		End Using
		' Passes the group's category name and the simulation index where the other builders pass
		' Nothing and -1.
		Call Me.AddWorksheetName(DT.Reporting.ReportUniversalLayoutStyle.InputsTimeSeries, (p_ReportSetup.ReportDestination = ReportDestinationType.Media) AndAlso (p_ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook), Nothing, p_TSGroup.CategoryName, p_SimulationIndex, False)
		' The header title is the category name followed by the range reference in parentheses.
		l_PageHeader.Initialize(p_TSGroup.CategoryName & " (" & p_TSGroup.RangeReference & ")", False)
		l_PageHeader.ReportTypeValue = Me.m_StringServer.ResourceString("PageHeader_Report_TimeSeriesReportInputs", Nothing, Nothing, Nothing)
		Me.Bands.AddRange({l_PageHeader})
		l_GraphBand.Controls.AddRange(New XR.XRControl() {l_TrendPicture})
		l_TrendPicture.LocationFloat = New PointFloat(0, 10)
		l_TrendPicture.Name = "PictureBoxTimeSeries"
		l_TrendPicture.SizeF = New SizeF(c_LargeGraphWidth, c_LargeGraphHeight)
		Call SetupGraphPictureBox(l_TrendPicture)
		Call Me.AddResultsReportSubBands(l_GraphBand)

		' Splits the section's results into 20-row tables. For 45 results the tables cover 0–19,
		' 20–39 and 40–44. Preview keeps only the first.
		For l_Start As Integer = 0 To p_TSGroup.SimResults.Count - 1 Step c_RowsPerPage
			Call AddTSStatisticsTableSubBand(p_TSGroup, l_Start, Math.Min(l_Start + c_RowsPerPage - 1, p_TSGroup.SimResults.Count - 1), p_ReportSetup)
			If p_ReportSetup.PreviewMode Then Exit For
		Next
		Me.EndInit()
	End Sub

#Region "Helper Routines for the report"

	''' <summary>
	''' Adds one page-breaking statistics table for one result across selected simulations
	''' l_StartIndex to l_StopIndex, with one column per simulation.
	''' </summary>
	Private Sub AddStatisticsSubBandsForSimulations(ByVal p_OutputIndex As Integer, ByVal p_OutputName As String, ByVal l_StartIndex As Integer, ByVal l_StopIndex As Integer, ByVal p_IsOutput As Boolean)
		Dim l_Resultband = New SubBand
		Dim l_TableStatistics As TableStatistics

		' Column count is stop minus start plus one. Both flags are False here, while
		' AddStatisticsTableSubBand passes True for both.
		l_TableStatistics = New TableStatistics(ReportTableFormat.Small, (l_StopIndex - l_StartIndex) + 1, False, False)

		Call MyBase.AddResultsReportSubBands(l_Resultband)
		l_Resultband.PageBreak = PageBreak.AfterBand
		l_Resultband.Controls.AddRange({l_TableStatistics})
		With l_TableStatistics
			.LocationFloat = New PointFloat(0, 20)
			' The labels use the total number of selected simulations and the m_ReportPercentiles
			' field, not a percentile list built locally.
			Call StatisticsLabelsOverlaySimulations(l_TableStatistics, p_OutputName, Me.ReportSetup.SelectedSimulations.Count, m_ReportPercentiles)

			Dim TableColIndex As Integer = 0
			For simulationIndex As Integer = l_StartIndex To l_StopIndex
				' simulationIndex is a position in SelectedSimulations. Row 1 of the matching
				' column gets that simulation's name.
				DirectCast(l_TableStatistics.Rows(1).Cells(TableColIndex + 1), XRTableCell).Text = GetSimulationName(Me.ReportSetup.SelectedSimulations(simulationIndex))
				' The index and the output flag are passed through unchanged, and the inputs
				' caller passes its input index in the p_OutputIndex slot.
				StatisticsDataOverlaySimulations(l_TableStatistics, Me.ReportSetup, m_ReportPercentiles, p_OutputIndex, p_IsOutput, TableColIndex, simulationIndex)

				TableColIndex += 1
			Next
		End With
	End Sub

	''' <summary>
	''' Adds one page-breaking table for time-series results p_StartIndex to p_StopIndex. Each row
	''' shows a label, the outer and inner band limits, and the centerline value.
	''' </summary>
	Private Sub AddTSStatisticsTableSubBand(ByVal p_TSGroup As ReportTSGroup, ByVal p_StartIndex As Integer, ByVal p_StopIndex As Integer, ByVal p_ReportSetup As ReportSetup)
		Dim l_AllResultsBand As New SubBand
		l_AllResultsBand.PageBreak = PageBreak.AfterBand

		' Rows needed for this table. For 40 to 44 that is 5.
		Dim l_RowCount As Integer = p_StopIndex - p_StartIndex + 1

		Call MyBase.AddResultsReportSubBands(l_AllResultsBand)

		'-----set up the table
		Dim l_iterationValue As Integer = p_TSGroup.SimResults.Count
		' The table is sized to this page's row count and placed at c_VerticalTopBandOffset.
		Dim l_TableTSStatistics As New TableTSStatistics(l_RowCount)
		l_AllResultsBand.Controls.AddRange({l_TableTSStatistics})
		With l_TableTSStatistics
			.LocationFloat = New PointFloat(0, c_VerticalTopBandOffset)
			Call StatisticLabelsTimeSeriesTable(l_TableTSStatistics, p_ReportSetup)
		End With

		' Data rows start at index 2. Rows 0 and 1 are not written by the loop below.
		Dim l_tablerowindex As Integer = 2
		For l_simresultindex = p_StartIndex To p_StopIndex
			Dim l_SimResult = p_TSGroup.SimResults(l_simresultindex)
			' The five values start as NaN before the helpers fill them from the report setup's
			' chosen statistics.
			Dim l_outerLowValue As Double = Double.NaN
			Dim l_outerHighValue As Double = Double.NaN
			Dim l_innerLowValue As Double = Double.NaN
			Dim l_innerHighValue As Double = Double.NaN
			Dim l_centerlineValue As Double = Double.NaN

			'Gets U/L range for inner and outer bands
			Call GetSummaryTrendRangeValues(l_SimResult, l_outerLowValue, l_outerHighValue, p_ReportSetup.TimeSeries_OuterBandStatistic)
			' Note the argument order here: the inner call passes the low variable before the high
			' one, as the outer call above does.
			Call GetSummaryTrendRangeValues(l_SimResult, l_innerLowValue, l_innerHighValue, p_ReportSetup.TimeSeries_InnerBandStatistic)
			'Get summary trend centerline value 
			l_centerlineValue = GetSummaryTrendCenterlineValue(l_SimResult, p_ReportSetup.TimeSeries_CenterlineStatistic)

			' The default row label is the 1-based position in the whole section, so result 0
			' shows "1". A worksheet label found below replaces it.
			Dim l_textCell As String = (l_simresultindex + 1).ToString

			' For a cell in an array with more than one row, the label is looked for on the same
			' row in the first column of the cell's current region, unless the cell is already in
			' column 1. Otherwise it is looked for in the same column on the first row of the
			' region, unless the cell is in row 1.
			If l_SimResult.ExcelCell IsNot Nothing Then
				If l_SimResult.ExcelCell.CurrentArray.Rows.Count > 1 Then
					If l_SimResult.ExcelCell.Column > 1 Then
						' Columns(1) of the current region is its first column, and its Column
						' property gives that column's worksheet number.
						Dim l_minColumn As Integer = DirectCast(l_SimResult.ExcelCell.CurrentArray.CurrentRegion.Columns(1), Microsoft.Office.Interop.Excel.Range).Column
						' Moves left from the cell to the region's first column. For example, a
						' cell in column 5 with a region starting at column 2 moves by -3 columns.
						Dim l_textrange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(l_SimResult.ExcelCell, 0, l_minColumn - l_SimResult.ExcelCell.Column)
						' The found cell's text is used only when it is not part of an array and
						' is not empty. Otherwise the numeric label stays.
						If Not CBool(l_textrange.HasArray) Then
							If Not String.IsNullOrEmpty(l_textrange.Text.ToString) Then
								l_textCell = l_textrange.Text.ToString
							End If
						End If
					End If
				Else
					If l_SimResult.ExcelCell.Row > 1 Then
						' Same lookup as above, but for row-shaped data: it finds the first row of
						' the current region and moves up to it in the same column.
						Dim l_minRow As Integer = DirectCast(l_SimResult.ExcelCell.CurrentArray.CurrentRegion.Rows(1), Microsoft.Office.Interop.Excel.Range).Row
						Dim l_textrange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(l_SimResult.ExcelCell, l_minRow - l_SimResult.ExcelCell.Row, 0)
						If Not CBool(l_textrange.HasArray) Then
							If Not String.IsNullOrEmpty(l_textrange.Text.ToString) Then
								l_textCell = l_textrange.Text.ToString
							End If
						End If
					End If
				End If
			End If

			'set up the label
			DirectCast(l_TableTSStatistics.Rows(l_tablerowindex).Cells(0), XRTableCell).Text = l_textCell
			'set up the data
			Call PutValuesInTableCell(l_TableTSStatistics.Rows(l_tablerowindex).Cells(1), l_outerLowValue, D20s.Minimum, l_SimResult.NumberFormatter, "", "")
			Call PutValuesInTableCell(l_TableTSStatistics.Rows(l_tablerowindex).Cells(2), l_innerLowValue, D20s.Minimum, l_SimResult.NumberFormatter, "", "")
			' Input here for centerline
			Call PutValuesInTableCell(l_TableTSStatistics.Rows(l_tablerowindex).Cells(3), l_centerlineValue, D20s.Mean, l_SimResult.NumberFormatter, "", "")
			Call PutValuesInTableCell(l_TableTSStatistics.Rows(l_tablerowindex).Cells(4), l_innerHighValue, D20s.Minimum, l_SimResult.NumberFormatter, "", "")
			Call PutValuesInTableCell(l_TableTSStatistics.Rows(l_tablerowindex).Cells(5), l_outerHighValue, D20s.Minimum, l_SimResult.NumberFormatter, "", "")

			' Moves to the next table row independently of l_simresultindex, which keeps its
			' position in the full section.
			l_tablerowindex += 1

		Next

	End Sub

#End Region

#End Region

End Class
