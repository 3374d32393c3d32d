' Builds DevExpress report pages from simulation results: a compact output page that pairs
' distribution, cumulative and tornado graph images with statistics, percentile and sensitivity
' tables, and an input page with one large distribution graph over a wide statistics table. The
' constructor takes the context, string server and results, then registers the per-sheet layout
' parameters. During Excel export, the sheet-created handler reads those parameters by sheet
' index, makes the sheet name unique and appends an ExcelPage record to ReportSetup. Each build
' method renders graphs to bitmaps through the private graph helpers, places them in sub-bands
' added in page order, and brackets the work with BeginInit and EndInit. MergeReport appends
' another report's pages to this document.
Imports DevExpress.XtraReports
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraPrinting
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.DT.Graphing
Imports Galvator.DT.Core
Imports DevExpress.XtraPrinting.Drawing
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation
Imports Galvator.Risk.Main.Graphs

Partial Public Class DXOutputReport

    Inherits DXReportObject

    ''' <summary>
    ''' Vertical offset for controls in the second and later sub-bands; the first sub-band uses the
    ''' smaller c_VerticalTopBandOffset below.
    ''' </summary>
    Private Const c_VerticalBandOffset As Single = 25.0F
    Private Const c_VerticalTopBandOffset As Single = 15.0F
    ''' <summary>
    ''' The large graph size is used by the input report and the small size by the compact output
    ''' report, in report units before DPI conversion.
    ''' </summary>
    Private Const c_LargeGraphWidth As Integer = 690
    Private Const c_LargeGraphHeight As Integer = 400
    Private Const c_SmallGraphWidth As Integer = 350
    Private Const c_SmallGraphHeight As Integer = 250
    Private Const c_GraphFitOffset As Integer = 25
    Private Const MAX_NUMBER_CURVES As Integer = 10

    ''' <summary>
    ''' Parameter names read back by PrintingSystem_XlSheetCreated, which splits each value on '|'
    ''' and picks the entry for the sheet index.
    ''' </summary>
    Public Const REPORT_SHEET_NAME_PARAMETER As String = "ReportSheetName"
    Public Const REPORT_SHEET_ORIENTATION As String = "ReportSheetOrientation"
    Public Const REPORT_REQUIRES_POST_DEVEX_UPDATE As String = "ReportRequiresPostDevExUpdate"
    Public Const REPORT_SHEET_SIMULATION_INDEX As String = "ReportSheetSimulationIndex"
    Public Const REPORT_SHEET_IS_OUTPUT As String = "IsOutputReport"

#Region " Constructor "
    ''' <summary>
    ''' Filled once by the constructor; the compact output report builds its own separate percentile
    ''' list instead of reading this one.
    ''' </summary>
    Private ReadOnly m_ReportPercentiles As New List(Of Double)
    Private m_SimulationResults As SimulationResults
    Private _ReportSetup As ReportSetup
    ''' <summary>
    ''' Context must be assigned first, because the string server and m_SimulationResults are both
    ''' taken from it.
    ''' </summary>
    Public Sub New(p_ReportSetup As ReportSetup, ByRef p_Context As RiskContext)
        MyBase.New()
        Me.Context = p_Context
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.StringCategoryReporting, "Reports")
        m_SimulationResults = Context.SimulationResults
        ReportSetup = p_ReportSetup

        ' Decides where the base report sends its output, for example to Excel, which later raises
        ' XlSheetCreated.
        MyBase.ReportOutput = p_ReportSetup.ReportDestination

        GetReportPercentileList(p_Context, m_ReportPercentiles)
        'Report Layout Parameters
        BaseSheetName = GetReportSheetName(p_Context, p_ReportSetup.ReportUniversalLayoutStyle)
        AddReportParameter(REPORT_SHEET_NAME_PARAMETER, BaseSheetName, False)
        AddReportParameter(REPORT_SHEET_ORIENTATION, GetReportSheetOrientation(p_ReportSetup.ReportUniversalLayoutStyle).ToString, False)
        ' Only the OutputsLargeGraphs, ScenariosTable and ScenariosScatter layouts flag a sheet as
        ' needing an update after DevExpress export; all other layouts store False.
        AddReportParameter(REPORT_REQUIRES_POST_DEVEX_UPDATE, ((p_ReportSetup.ReportUniversalLayoutStyle = ReportUniversalLayoutStyle.OutputsLargeGraphs) Or (p_ReportSetup.ReportUniversalLayoutStyle = ReportUniversalLayoutStyle.ScenariosTable) Or (p_ReportSetup.ReportUniversalLayoutStyle = ReportUniversalLayoutStyle.ScenariosScatter)).ToString, False)
        ' Defaults for a single sheet: simulation index -1 and not an output report.
        AddReportParameter(REPORT_SHEET_SIMULATION_INDEX, (-1).ToString, False)
        AddReportParameter(REPORT_SHEET_IS_OUTPUT, False.ToString, False)

        ' Every sheet the printing system creates during Excel export passes through the handler,
        ' which records it in ReportSetup.ExcelPages.
        AddHandler MyBase.PrintingSystem.XlSheetCreated, AddressOf PrintingSystem_XlSheetCreated

        ' Captures page size and margins as they are now, so later margin changes are not
        ' reflected in UsableWidth or UsableHeight.
        SetPageProperties()
    End Sub
#End Region

#Region " Properties "
    Public Property Context As RiskContext
    Public Property ReportSetup As ReportSetup
        Get
            Return _ReportSetup
        End Get
        Set(value As ReportSetup)
            _ReportSetup = value
        End Set
    End Property
    Public Property UsableWidth As Single
    Public Property UsableHeight As Single
    Public Property ReportPageHeight As Single
    Public Property ReportPageWidth As Single
    Public Property ReportMarginLeft As Single
    Public Property ReportMarginRight As Single
    Public Property ReportMarginTop As Single
    Public Property ReportMarginBottom As Single
    Public Property HasMergedPages As Boolean
    Public Property ExcelReferencedCell As List(Of String)
    Public Property BaseSheetName As String
    Private m_UsedSheetNames As New List(Of String)
#End Region

#Region " Private and Protected routnes "
    Private m_StringServer As StringServer

    ''' <summary>
    ''' Runs once per created worksheet; e.Index selects this sheet's entry from each '|'-separated
    ''' parameter.
    ''' </summary>
    Private Sub PrintingSystem_XlSheetCreated(ByVal sender As System.Object, ByVal e As XlSheetCreatedEventArgs)
        ' This routine makes sure the sheet name is unique.
        Dim lBaseSheet As String = Me.Parameters.Item(0).Value.ToString
        Dim lAllowMultiple As Boolean = False

        'Parse the sheet name paramter
        Dim lSheetNames As String() = Me.Parameters.Item(REPORT_SHEET_NAME_PARAMETER).Value.ToString.Split(New Char() {"|"c})
        Dim lLandscapes As String() = Me.Parameters.Item(REPORT_SHEET_ORIENTATION).Value.ToString.Split(New Char() {"|"c})
        Dim lPostDevexUpdates As String() = Me.Parameters.Item(REPORT_REQUIRES_POST_DEVEX_UPDATE).Value.ToString.Split(New Char() {"|"c})
        Dim lSimulationIndexes As String() = Me.Parameters.Item(REPORT_SHEET_SIMULATION_INDEX).Value.ToString.Split(New Char() {"|"c})
        Dim lIsOutputReport As String() = Me.Parameters.Item(REPORT_SHEET_IS_OUTPUT).Value.ToString.Split(New Char() {"|"c})
        ' When there are more sheets than names, the last name is reused, and the uniqueness check
        ' keeps the repeats distinct. The other four lists are indexed directly, so each needs an
        ' entry for every sheet index.
        If e.Index < lSheetNames.Length Then
            lBaseSheet = lSheetNames(e.Index)
        Else
            lBaseSheet = lSheetNames.Last
        End If
        'Trim sheet names down
        If lBaseSheet.Length > 30 Then
            lBaseSheet = Mid(lBaseSheet, 1, 27) & "..."
        End If
        ' Despite its name, lAllowMultiple holds the orientation flag and is stored as
        ' ExcelSheetIsLandscape.
        lAllowMultiple = CBool(lLandscapes(e.Index))
        Dim lNewPage As ReportSetup.ExcelPage

        ' Checked against every name already recorded in ReportSetup.ExcelPages; since each sheet
        ' is appended at the end of this handler, later sheets also avoid earlier ones.
        lNewPage.ExcelSheetName = ValidateUniqueSheetName(Nothing, lBaseSheet, ReportSetup.ExcelPages.Select(Function(x) x.ExcelSheetName).ToList, False)
        e.SheetName = lNewPage.ExcelSheetName
        lNewPage.ExcelSheetIsLandscape = lAllowMultiple
        lNewPage.RequirePostDevExUpdate = CBool(lPostDevexUpdates(e.Index))
        lNewPage.SimulationIndex = CInt(lSimulationIndexes(e.Index))
        lNewPage.IsOutputReport = CBool(lIsOutputReport(e.Index))

        ' These pages never come from an optimization run, so all optimization fields get fixed
        ' neutral values.
        lNewPage.IsOptimizationReport = False
        lNewPage.OptIsLogReport = False
        lNewPage.OptIsEFResult = False
        lNewPage.OptIDForEvLogReadRecordVB = -1

        ReportSetup.ExcelPages.Add(lNewPage)
    End Sub
    ''' <summary>
    ''' Builds this report's own pages before anything is merged, and sets the flag so MergeReport
    ''' does not build them a second time.
    ''' </summary>
    Public Sub InitializeMergeReport()
        MyBase.CreateDocument()
        Me.HasMergedPages = True
    End Sub
    ''' <summary>
    ''' Appends another report's pages after this one's, creating this document and the other one
    ''' first if either has not been built yet.
    ''' </summary>
    Public Sub MergeReport(p_DXReport As DXReportObject)
        If Not Me.HasMergedPages Then
            InitializeMergeReport()
        End If

        If Not p_DXReport.HasCreated Then
            p_DXReport.CreateDocument()
        End If

        ' Pages must be added inside ModifyDocument to change a document that has already been
        ' created.
        Me.ModifyDocument(Sub(modifier)
                              Me.Pages.AddRange(p_DXReport.Pages)
                          End Sub)
        ' Numbers pages straight through the merged set instead of restarting for each appended
        ' report.
        Me.PrintingSystem.ContinuousPageNumbering = True
    End Sub

    ''' <summary>
    ''' Returns the output's distribution graph for the given simulation, or a placeholder graph
    ''' showing the no-results message when no result exists.
    ''' </summary>
    Private Function GetDistributionGraph(p_OutputIndex As Integer, p_NumberOfSimulations As Integer, p_SimulationIndex As Integer, p_ReportSetup As ReportSetup) As DistributionGraph
        Dim graph As DistributionGraph
        Dim lSR As Main.SimulatedResult = p_ReportSetup.OutputResultByIndexAndSimNumber(Me.m_SimulationResults, p_OutputIndex, p_SimulationIndex)
        Dim lDistributionGraph As DistributionGraph = Nothing

        If lSR Is Nothing Then
            graph = GetNoResultsGraph(lDistributionGraph)
        Else
            lDistributionGraph = SimResultDistributionGraph(lSR, GraphDefaultsMode.ApplyUserPreferences, False)
            ' Outputs take their display format from the OutputsV8 report type and their overlay
            ' from CumulativeOverlayFormat; the input version uses InputsV8 and
            ' CumulativeOverlayInputsFormat.
            lDistributionGraph.DistributionDisplayFormat = p_ReportSetup.ParseDistributionDisplayFormat(p_ReportSetup.GetDistributionFormatForReportType(ReportType.OutputsV8))
            lDistributionGraph.SecondaryAxisDisplay = p_ReportSetup.ParseCumulativeOverlayFormat(p_ReportSetup.CumulativeOverlayFormat)
            graph = lDistributionGraph
        End If

        Return graph

    End Function
    ''' <summary>
    ''' Assigns the new graph to the ByRef argument and also returns it, so the caller's local
    ''' variable and its result are the same object.
    ''' </summary>
    Private Function GetNoResultsGraph(ByRef g As DistributionGraph) As DistributionGraph
        ' Construct the no results error condition graph
        g = New DistributionGraph(GraphUsage.Normal, String.Empty, m_SimulationResults.Context)
        g.CustomErrorText = m_StringServer.ResourceString("Message_NoSimulationResults", Nothing, Nothing, Nothing)

        Return g
    End Function

    ''' <summary>
    ''' Input-side counterpart of GetDistributionGraph, looking the result up with
    ''' InputResultByIndexAndSimNumber.
    ''' </summary>
    Private Function GetDistributionGraphInput(p_InputIndex As Integer, p_NumberOfSimulations As Integer, p_SimulationIndex As Integer, p_ReportSetup As ReportSetup) As DistributionGraph
        Dim graph As DistributionGraph
        Dim lInpResultSet As SimulatedResult = p_ReportSetup.InputResultByIndexAndSimNumber(Me.m_SimulationResults, p_InputIndex, p_SimulationIndex)
        Dim lInpDistributionGraph As DistributionGraph = Nothing

        If lInpResultSet Is Nothing Then
            graph = GetNoResultsGraph(lInpDistributionGraph)
        Else
            lInpDistributionGraph = SimResultDistributionGraph(lInpResultSet, GraphDefaultsMode.ApplyUserPreferences, False)
            lInpDistributionGraph.DistributionDisplayFormat = p_ReportSetup.ParseDistributionDisplayFormat(p_ReportSetup.GetDistributionFormatForReportType(ReportType.InputsV8))
            lInpDistributionGraph.SecondaryAxisDisplay = p_ReportSetup.ParseCumulativeOverlayFormat(p_ReportSetup.CumulativeOverlayInputsFormat)
            graph = lInpDistributionGraph
        End If

        Return graph

    End Function

    ''' <summary>
    ''' Builds the output's tornado graph and can cap the bar count by briefly changing
    ''' GraphMaxTornadoBars on the shared settings object.
    ''' </summary>
    Private Function GetTornadoGraph(p_OutputIndex As Integer, p_NumberOfSimulations As Integer, p_SimulationIndex As Integer, p_ReportSetup As ReportSetup, p_TornadoDisplayFormat As SensitivityTornadoFormat, p_SensitivitySetting As SensitivitySettings, Optional p_TornadoBarsLimit As Integer = -1) As TornadoMultiGraph

        'Setup the correct number of tornado bars for the report
        Dim lOldNumberOfBars As Integer = p_SensitivitySetting.GraphMaxTornadoBars
        Dim OverriddenTornadoBars As Boolean = False
        ' Only a positive limit overrides the setting; the default -1 and 0 both keep the
        ' settings' own count. For example, with 20 configured bars and a limit of 13, the graph
        ' is built with 13 bars and the setting goes back to 20.
        If p_TornadoBarsLimit <> -1 AndAlso p_TornadoBarsLimit > 0 Then
            p_SensitivitySetting.GraphMaxTornadoBars = p_TornadoBarsLimit
            OverriddenTornadoBars = True
        End If

        Dim lGraph As TornadoMultiGraph = SensitivityTornadoGraph(p_ReportSetup.OutputResultByIndexAndSimNumber(Me.m_SimulationResults, p_OutputIndex, p_SimulationIndex), GraphDefaultsMode.ApplyUserPreferences, p_TornadoDisplayFormat, p_SensitivitySetting)

        'Returning tornado bar count to its original value
        If OverriddenTornadoBars Then
            p_SensitivitySetting.GraphMaxTornadoBars = lOldNumberOfBars
        End If

        Return lGraph
    End Function

    ''' <summary>
    ''' Builds a tornado graph for one scenario, chosen by p_ScenarioIndex from
    ''' ScenariosAnalysisSetting, using that setting's display mode.
    ''' </summary>
    Private Function GetScenarioTornadoGraph(p_OutputIndex As Integer, p_NumberOfSimulations As Integer, p_SimulationIndex As Integer, p_ReportSetup As ReportSetup, p_ScenarioIndex As Integer) As TornadoMultiGraph
        Return ScenarioTornadoGraph(p_ReportSetup.OutputResultByIndexAndSimNumber(Me.m_SimulationResults, p_OutputIndex, p_SimulationIndex), GraphDefaultsMode.ApplyUserPreferences, p_ReportSetup.ScenariosAnalysisSetting.DisplayMode, p_ReportSetup.ScenariosAnalysisSetting.Scenarios(p_ScenarioIndex))
    End Function

    ''' <summary>
    ''' UsableWidth is page width minus the left and right margins; for example, 850 - 100 - 100 =
    ''' 650 report units.
    ''' </summary>
    Private Sub SetPageProperties()
        Me.ReportPageHeight = Me.PageHeight
        Me.ReportPageWidth = Me.PageWidth
        Me.ReportMarginLeft = Me.Margins.Left
        Me.ReportMarginRight = Me.Margins.Right
        Me.ReportMarginTop = Me.Margins.Top
        Me.ReportMarginBottom = Me.Margins.Bottom
        Me.UsableWidth = Me.ReportPageWidth - Me.ReportMarginLeft - Me.ReportMarginRight
        Me.UsableHeight = Me.ReportPageHeight - Me.ReportMarginTop - Me.ReportMarginBottom
    End Sub
#End Region

#Region " Public format functions "
    ''' <summary>
    ''' Builds the one-page compact output report in three sub-bands: PDF graph with summary
    ''' statistics, cumulative graph with percentiles, and tornado graph with the sensitivity table.
    ''' </summary>
    Public Sub MakeReportOutputsCompact(p_OutputIndex As Integer, p_SimulationIndeX As Integer)
        Me.BeginInit()
        ' This preference value is replaced further down by the report setup's own calculation
        ' method.
        Dim lSensitivityMethod As SensitivityTornadoFormat = Me.Context.Preferences.SensitivityPreferredMethod
        ' Set up the report and store it. 
        Dim lLayoutPictureSize As New Size(c_SmallGraphWidth, c_SmallGraphHeight)
        ' Turns the layout size into a bitmap pixel size at 96 DPI; if the report unit were
        ' hundredths of an inch (100 DPI), 350x250 would become 336x240 pixels.
        Dim lGraphSize As System.Drawing.Size = GraphicsUnitConverter.Convert(lLayoutPictureSize, Me.ReportUnit.ToDpi, 96.0F)
        ' Sensitivity results
        Dim lSensitivityResult As SimulatedResult = Nothing
        Dim lTornadoData As List(Of TornadoBar)
        ' The individual images
        Dim lPdfImage As System.Drawing.Bitmap
        Dim lCDfImage As System.Drawing.Bitmap
        Dim lTornadoImage As System.Drawing.Bitmap
        ' Summary Statistics
        Dim lStatisticsDataTable As New TableStatisticsCompact
        ' Percentile table
        Dim lPercentileDataTable As New TablePercentilesCompact
        Dim lPercentileList As New List(Of Double)
        ' Sensituvoty table
        Dim lSensitivityDataTable As TableSensitivity

        'Report paging 
        Dim lReportHeader As New DXPageHeader(Me.Context)

        ' Declare pictureboxes for the charts.  
        Dim lPictureBoxPdfChart As New XRPictureBox
        Dim lPictureBoxCdfChart As New XRPictureBox
        Dim lPictureBoxTornadoChart As New XRPictureBox

        ' Build up the bands. 
        Dim lSubBandSummaryTable As New SubBand
        Dim lSubBandStatisticsTables As New SubBand
        Dim lSubBandSensitivityTable As New SubBand

        lSensitivityMethod = Me.ReportSetup.SensitivitySettingsOutputs.CalculationMethod

        ' One graph object gives two images: first rendered in its configured format, then
        ' switched to ascending or descending cumulative per the preference and rendered again.
        ' The bitmaps outlive the disposed graph.
        Using lPdfChart As DistributionGraph = Me.GetDistributionGraph(p_OutputIndex, Me.ReportSetup.NumberOfSimulations, p_SimulationIndeX, Me.ReportSetup)
            lPdfImage = lPdfChart.ConstructBitmap(lGraphSize, False) 'Pdf Chart for report.
            lPdfChart.DistributionDisplayFormat = If(Me.Context.Preferences.CumulativeDescendingPercentiles, DistributionDisplayFormat.CumulativeDescending, DistributionDisplayFormat.CumulativeAscending) 'Order of Preference. Defaults to Ascending CDF
            lCDfImage = lPdfChart.ConstructBitmap(lGraphSize, False)
        End Using
        Using lTornadoGraph As TornadoMultiGraph = Me.GetTornadoGraph(p_OutputIndex,
            Me.ReportSetup.NumberOfSimulations, p_SimulationIndeX, Me.ReportSetup, Me.ReportSetup.SensitivitySettingsOutputs.CalculationMethod,
            Me.ReportSetup.SensitivitySettingsOutputs, 13) 'Specific override of 13 tornado bars on compact report type only instead of ReportSetup.SensitivitySettingsOutputs.GraphMaxTornadoBars.
            lTornadoImage = lTornadoGraph.ConstructBitmap(lGraphSize, False)
        End Using
        ' The same result feeds the header title, worksheet name and all three tables.
        lSensitivityResult = Me.ReportSetup.OutputResultByIndexAndSimNumber(Me.m_SimulationResults, p_OutputIndex, p_SimulationIndeX)

        'Add Worksheet Name
        AddWorksheetName(ReportUniversalLayoutStyle.OutputsLegacyQuickReportV7, ReportSetup.ReportDestination = ReportDestinationType.Excel AndAlso ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook, lSensitivityResult, Nothing, -1, True) 'Added to differentiate sheet names from rtOutputsStandard.

        'Bands/Subbands
        'NOTE: These need to be added in order or appear on different pages
        lReportHeader.Initialize(GetResultNameForTitle(lSensitivityResult, True), False)
        ' The report-type caption comes from the localized string server.
        lReportHeader.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_CompactOutputReport", Nothing, Nothing, Nothing)
        Me.Bands.AddRange(New Band() {lReportHeader})
        ' Sub-bands are added in summary, statistics, sensitivity order, which is the order they
        ' print in.
        AddOutputReportSubBands(lSubBandSummaryTable, lSubBandStatisticsTables, lSubBandSensitivityTable)

        'Add Pictures/Tables to Report
        lSubBandSummaryTable.Controls.AddRange(New XRControl() {lStatisticsDataTable, lPictureBoxPdfChart})

        ' In every band the 350-wide graph sits at x = 0 and its table at x = 360, leaving a
        ' 10-unit gap.
        lPictureBoxPdfChart.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalTopBandOffset)
        lPictureBoxPdfChart.Name = "PictureBoxSummary"
        lPictureBoxPdfChart.SizeF = New SizeF(350, 250)
        lPictureBoxPdfChart.ImageSource = New ImageSource(lPdfImage, False)
        DT.Reporting.Utilities.SetupGraphPictureBox(lPictureBoxPdfChart)
        lStatisticsDataTable.LocationFloat = New DevExpress.Utils.PointFloat(360, c_VerticalTopBandOffset)
        StatisticsCompactLabels(lStatisticsDataTable, lSensitivityResult, "")
        StatisticsDataCompact(lStatisticsDataTable, lSensitivityResult)

        lSubBandStatisticsTables.Controls.AddRange(New XRControl() {lPercentileDataTable, lPictureBoxCdfChart})

        ' The second and third bands start 25 units down, against 15 for the first band.
        lPictureBoxCdfChart.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalBandOffset)
        lPictureBoxCdfChart.Name = "PictureBoxStatistics"
        lPictureBoxCdfChart.SizeF = New SizeF(350, 250)
        DT.Reporting.Utilities.SetupGraphPictureBox(lPictureBoxCdfChart)
        lPictureBoxCdfChart.Image = lCDfImage

        'Determine Percentiles to display
        GetReportPercentileList(Context, lPercentileList)
        lPercentileDataTable.LocationFloat = New DevExpress.Utils.PointFloat(360, c_VerticalBandOffset)
        PercentileLabelsCompact(lPercentileDataTable, lSensitivityResult, lPercentileList)
        PercentileDataCompact(lPercentileDataTable, lSensitivityResult, lPercentileList)

        'Initialise Tornado data -
        lTornadoData = SensitivityTornadoBarInformation(lSensitivityResult, lSensitivityMethod, ReportSetup.SensitivitySettingsOutputs)

        ' The sensitivity table is created for the chosen method, and its labels and data are
        ' filled using that same method.
        lSensitivityDataTable = New TableSensitivity(lSensitivityMethod)

        lSubBandSensitivityTable.Controls.AddRange(New XRControl() {lSensitivityDataTable, lPictureBoxTornadoChart})

        lPictureBoxTornadoChart.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalBandOffset)
        lPictureBoxTornadoChart.Name = "PictureBoxSensitivity"
        lPictureBoxTornadoChart.SizeF = New SizeF(350, 250)
        DT.Reporting.Utilities.SetupGraphPictureBox(lPictureBoxTornadoChart)
        lPictureBoxTornadoChart.Image = lTornadoImage

        lSensitivityDataTable.LocationFloat = New DevExpress.Utils.PointFloat(360, c_VerticalBandOffset)
        SensitivityLabels(lSensitivityDataTable, lSensitivityMethod, lSensitivityResult)
        SensitivityData(lSensitivityDataTable, lSensitivityMethod, lTornadoData, lSensitivityResult)

        ' Setup complete
        Me.EndInit()
        ' Clearing the bold lists means later reports built from this ReportSetup start with no
        ' highlighted inputs or outputs.
        Me.ReportSetup.BoldInputs.Clear()
        Me.ReportSetup.BoldOutputs.Clear()
    End Sub
    ''' <summary>
    ''' Builds the input report: a full-width distribution graph in the first sub-band and a wide
    ''' statistics table in the second.
    ''' </summary>
    Public Sub MakeReportInputsTheoretical(pInputIndex As Integer, p_SimulationIndeX As Integer)
        Me.BeginInit()

        Dim lPictureBoxSize As New Size(c_LargeGraphWidth, c_LargeGraphHeight)
        ' Same DPI conversion as the compact report, applied to the 690x400 large graph size.
        Dim lGraphSize As System.Drawing.Size = GraphicsUnitConverter.Convert(lPictureBoxSize, Me.ReportUnit.ToDpi, 96.0F)

        ' Build up the main header aslso sets up the titles.
        Dim lReportHeader As New DXPageHeader(Me.Context)

        ' The individual images
        Dim lTheoreticalDistImage As System.Drawing.Bitmap

        ' Declare the pciturebox and table for the charts
        Dim lSubBandTheoretical As New SubBand
        Dim lSubBandStatistics As New SubBand

        Dim lPictureBoxTheoretical As New XRPictureBox

        Dim lStatisticsDataTable As New TableStatistics(ReportTableFormat.Wide, True)

        Using lTheoreticalDistChart As DistributionGraph = Me.GetDistributionGraphInput(pInputIndex, Me.ReportSetup.NumberOfSimulations, p_SimulationIndeX, Me.ReportSetup)
            ' Sets the cumulative overlay from the inputs format again before rendering, matching
            ' what GetDistributionGraphInput already applied.
            lTheoreticalDistChart.SecondaryAxisDisplay = ReportSetup.ParseCumulativeOverlayFormat(ReportSetup.CumulativeOverlayInputsFormat)
            lTheoreticalDistImage = lTheoreticalDistChart.ConstructBitmap(lGraphSize, False)
        End Using

        Dim lSimulatedResultInput = ReportSetup.InputResultByIndexAndSimNumber(Me.m_SimulationResults, pInputIndex, p_SimulationIndeX)

        AddWorksheetName(ReportUniversalLayoutStyle.InputsDistributionGraphAndTable, ReportSetup.ReportDestination = ReportDestinationType.Excel AndAlso ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook, lSimulatedResultInput, Nothing, -1, False)

        ' Initialize the report header. 
        lReportHeader.Initialize(GetResultNameForTitle(lSimulatedResultInput, True), False)
        lReportHeader.ReportTypeValue = m_StringServer.ResourceString("PageHeader_Report_InputReport", Nothing, Nothing, Nothing)


        ' Add the bands and and subbands.
        ' NOTE: These need to be added in order or appear on different pages
        Me.Bands.AddRange(New Band() {lReportHeader})
        ' Two sub-bands, graph then table, added in that order so they print in sequence.
        Me.AddSubBands2(lSubBandTheoretical, lSubBandStatistics)
        lSubBandTheoretical.Controls.AddRange(New XRControl() {lPictureBoxTheoretical})
        lPictureBoxTheoretical.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalTopBandOffset)
        lPictureBoxTheoretical.Name = "PictureBoxTheoretical"
        lPictureBoxTheoretical.SizeF = New SizeF(690, 400)
        lPictureBoxTheoretical.Image = lTheoreticalDistImage
        DT.Reporting.Utilities.SetupGraphPictureBox(lPictureBoxTheoretical)

        ' Add the table to the subband. 
        lSubBandStatistics.Controls.AddRange(New XRControl() {lStatisticsDataTable})

        ' Set the table location and then print it. 
        lStatisticsDataTable.LocationFloat = New DevExpress.Utils.PointFloat(0, c_VerticalTopBandOffset)

        ' Theoretical statistics come from InputResultsRef and the input index, not from the
        ' per-simulation result fetched above.
        StatisticsLabelsTheoretical(lStatisticsDataTable, ReportSetup.InputResultsRef)
        StatisticsDataTheoretical(lStatisticsDataTable, ReportSetup.InputResultsRef, pInputIndex)

        ' As in the compact report, bold inputs and outputs are cleared once initialization ends.
        Me.EndInit()
        Me.ReportSetup.BoldInputs.Clear()
        Me.ReportSetup.BoldOutputs.Clear()
    End Sub
#End Region


End Class
