' Tests the risk library's report-creation calls against Excel workbooks. Each public Test_ method
' opens a model workbook through the test helper, usually simulating it on open, and passes it to
' private helpers that create one report per subtype and destination. It then closes the workbook
' without saving in a Finally block. Each creation helper builds a fresh temporary path, calls the
' library, asserts that the returned file exists with the extension expected for PDF or Excel, and
' removes it in its own Finally block, closing the matching Excel workbook first. Report sheets
' placed inside the model workbook are instead checked by localized sheet name in the active
' workbook, and cleanup deletes the last worksheet. Tests that need results either open the model
' with simulation on, or change the settings and call Start themselves, before any helper runs.
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.Risk.XDK
Imports Galvator.DT.Core

'Tests for reports creation.
Public Class Test_CreatingReports
    Inherits TestSet

    ''' <summary>
    ''' Prefix that marks template worksheets. CheckAvailableTemplateSheets and GetListOfTemplates
    ''' both match it at the start of the sheet name, and GetListOfTemplates strips it off, so
    ''' changing it changes which sheets are found and which sheet names the template report is
    ''' expected to produce.
    ''' </summary>
    Const c_RiskTemplateSheetNamePrefix As String = "RiskTemplate_"
    ''' <summary>
    ''' Single flag passed in the same argument position to every report-creation call, including
    ''' the multiple-report manager, so one edit changes that argument for all of them at once.
    ''' </summary>
    Const c_OpenGeneratedReport As Boolean = False

#Region "Outputs reports"

    ''' <summary>
    ''' Opens the model with simulation on and runs all eight outputs-report combinations. It closes
    ''' the workbook without saving even if an assertion or a library call throws.
    ''' </summary>
    Public Shared Sub Test_CreateOutputsReport(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of outputs report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Try
            xllWorkbook = OpenSimulateModel(p_TestHelper)
            CreateOutputsReport_AssertOutputsReportCreation(p_TestHelper.Assert, xllWorkbook)
        Finally
            ' The Nothing check covers OpenSimulateModel throwing before a workbook was assigned.
            ' Close(False) discards anything the reports added to the model, so the next test
            ' opens an unchanged file.
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Crosses the four outputs subtypes with both destinations, eight reports in all, each created
    ''' and removed before the next starts. Omitted p_SimIndexes and p_ExcelRanges stay Nothing and
    ''' are passed on unchanged; the next method turns them into the all-simulations flag and the
    ''' All selection mode.
    ''' </summary>
    Private Shared Sub CreateOutputsReport_AssertOutputsReportCreation(p_Assert As IAssert, p_WorkbookWithResults As Excel.Workbook, Optional p_SimIndexes As Integer() = Nothing, Optional p_ExcelRanges As Excel.Range() = Nothing)
        'assert creation of outputs report for all types and destinations
        CreateOutputsReport_AssertOutputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportOutputsSubType.Results, RiskReportDestinationType.PDF, p_SimIndexes, p_ExcelRanges)
        CreateOutputsReport_AssertOutputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportOutputsSubType.Findings, RiskReportDestinationType.PDF, p_SimIndexes, p_ExcelRanges)
        CreateOutputsReport_AssertOutputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportOutputsSubType.StatsAndPercentiles, RiskReportDestinationType.PDF, p_SimIndexes, p_ExcelRanges)
        CreateOutputsReport_AssertOutputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportOutputsSubType.Percentiles, RiskReportDestinationType.PDF, p_SimIndexes, p_ExcelRanges)
        ' The same four subtypes again, now written as Excel workbooks instead of PDF files.
        CreateOutputsReport_AssertOutputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportOutputsSubType.Results, RiskReportDestinationType.Excel, p_SimIndexes, p_ExcelRanges)
        CreateOutputsReport_AssertOutputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportOutputsSubType.Findings, RiskReportDestinationType.Excel, p_SimIndexes, p_ExcelRanges)
        CreateOutputsReport_AssertOutputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportOutputsSubType.StatsAndPercentiles, RiskReportDestinationType.Excel, p_SimIndexes, p_ExcelRanges)
        CreateOutputsReport_AssertOutputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportOutputsSubType.Percentiles, RiskReportDestinationType.Excel, p_SimIndexes, p_ExcelRanges)
    End Sub

    ''' <summary>
    ''' Creates one outputs report and checks its file, turning missing arguments into library flags
    ''' first. Example: the multiple-simulation test passes indexes {2, 1} and no ranges, so
    ''' argsAllSimulations stays False with that array, and selectionMode becomes All while
    ''' p_ExcelRanges is still Nothing.
    ''' </summary>
    Private Shared Sub CreateOutputsReport_AssertOutputsReportExistence(p_Assert As IAssert, p_WorkbookWithResults As Excel.Workbook, p_OutputReportSubType As RiskReportOutputsSubType, p_RiskReportDestinationType As RiskReportDestinationType, p_SimIndexes As Integer(), p_ExcelRanges As Excel.Range())
        Dim destinationFile As String = Nothing
        Dim argsAllSimulations As Boolean = False
        Dim selectionMode As RiskReportSelectionMode = RiskReportSelectionMode.Arguments
        ' Without simulation indexes the report covers every simulation. With indexes given, the
        ' flag stays False and the library receives the array.
        If p_SimIndexes Is Nothing Then
            argsAllSimulations = True
        End If
        ' Ranges decide the selection mode independently of the indexes. The mode is Arguments
        ' only when cells were supplied, otherwise All.
        If p_ExcelRanges Is Nothing Then
            selectionMode = RiskReportSelectionMode.All
        End If

        ' destinationFile stays Nothing if the call throws. RemoveFileIfExist then does nothing,
        ' and the exception still leaves the test.
        Try
            ' GetTempReportFilePath is written without parentheses, which in Visual Basic still
            ' calls it, so each report gets a new random path. The two trailing Nothing arguments
            ' are the same for every outputs report.
            destinationFile = XDK.Risk.Simulation.Results.Reports.CreateOutputReport(p_OutputReportSubType, _
                                                                           RiskDistributionDisplayFormat.Both, _
                                                                           p_RiskReportDestinationType, _
                                                                           GetTempReportFilePath, _
                                                                           c_OpenGeneratedReport, _
                                                                           RiskExcelReportPlacement.NewWorkbook, _
                                                                           p_WorkbookWithResults, _
                                                                           selectionMode, _
                                                                           p_ExcelRanges, _
                                                                           argsAllSimulations, _
                                                                           p_SimIndexes, _
                                                                           Nothing, _
                                                                           Nothing)
            ' The check uses the path the library returns, not the one passed in. It passes only
            ' when that returned path ends in .pdf or .xlsx rather than the .temp suffix built by
            ' GetTempReportFilePath.
            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, p_RiskReportDestinationType)
        Finally
            ' Runs even when creation or the assertion throws. A failed case therefore still
            ' closes the Excel report workbook and deletes its file before the next combination
            ' starts.
            RemoveFileIfExist(p_RiskReportDestinationType, destinationFile, p_Assert)
        End Try
    End Sub

    ''' <summary>Creates file path for temporary report.</summary>
    ''' <returns>Temporary report file path.</returns>
    Private Shared Function GetTempReportFilePath() As String
        ' The file name is TestingReport_, then the two hex parts from MakeNewGUID, then .temp.
        ' When the draws give 500000 and 250000, the name is TestingReport_7A120_3D090.temp,
        ' placed in the system temp folder.
        Return StringUtil.AddTrailingString(System.IO.Path.GetTempPath, "\") & "TestingReport_" & MakeNewGUID() & ".temp"
    End Function

    Private Shared Function MakeNewGUID() As String
        ' Rnd returns a value in [0, 1). Each part is that value times 1000000, rounded by CInt
        ' and written in hex, so it ranges from 0 to F4240. Example: 0.5 gives 500000, printed as
        ' 7A120. The two parts are joined by an underscore, giving a random tag rather than a real
        ' GUID.
        Return (Hex(CInt(1000000 * Rnd())) & "_" & Hex(CInt(1000000 * Rnd())))
    End Function

    ''' <summary>
    ''' Runs four simulations, then builds outputs reports restricted to two of them, which
    ''' exercises the index argument instead of the all-simulations flag.
    ''' </summary>
    Public Shared Sub Test_CreateOutputReportMultipleSimulations(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of outputs report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Dim assert As IAssert = p_TestHelper.Assert
        Try
            ' Opened without simulating, so the settings below are in place before the single
            ' explicit run.
            xllWorkbook = OpenSimulateModel(p_TestHelper, False)
            'setting number of simulation > 1 
            XDK.Risk.Simulation.Settings.NumIterations = 500
            ' Four simulations of 500 iterations each. The indexes 2 and 1 passed later both lie
            ' within these four.
            XDK.Risk.Simulation.Settings.NumSimulations = 4
            XDK.Risk.Simulation.Settings.RandomSeedChangesForMultipleSimulations = True
            ' The report helpers read results from this run, since the workbook was opened without
            ' simulation.
            XDK.Risk.Simulation.Start()
            ' The indexes are given out of order as {2, 1}. No ranges are passed, so every outputs
            ' report uses selection mode All with argsAllSimulations False.
            CreateOutputsReport_AssertOutputsReportCreation(assert, xllWorkbook, New Integer() {2, 1})
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

#End Region

#Region "Input reports"

    ''' <summary>
    ''' Same open, check and close pattern as the outputs test, applied to the inputs-report
    ''' combinations.
    ''' </summary>
    Public Shared Sub Test_CreateInputsReport(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of inputs report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Try
            xllWorkbook = OpenSimulateModel(p_TestHelper)
            CreateInputsReport_AssertInputsReport(p_TestHelper.Assert, xllWorkbook)
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Checks three combinations rather than a full cross product: Distribution and Correlations go
    ''' to PDF, Summary goes to Excel. The optional arguments are forwarded unchanged.
    ''' </summary>
    Private Shared Sub CreateInputsReport_AssertInputsReport(p_Assert As IAssert, p_WorkbookWithResults As Excel.Workbook, Optional p_SimulationIndexes As Integer() = Nothing, Optional p_ExcelRanges As Excel.Range() = Nothing)
        'assert creation of inputs report for all types and destinations
        CreateInputsReport_AssertInputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportInputsSubType.Distribution, RiskReportDestinationType.PDF, p_SimulationIndexes, p_ExcelRanges)
        CreateInputsReport_AssertInputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportInputsSubType.Correlations, RiskReportDestinationType.PDF, p_SimulationIndexes, p_ExcelRanges)
        CreateInputsReport_AssertInputsReportExistence(p_Assert, p_WorkbookWithResults, RiskReportInputsSubType.Summary, RiskReportDestinationType.Excel, p_SimulationIndexes, p_ExcelRanges)
    End Sub

    ''' <summary>
    ''' Inputs counterpart of CreateOutputsReport_AssertOutputsReportExistence. It maps Nothing
    ''' arguments to flags the same way and passes one trailing Nothing instead of two.
    ''' </summary>
    Private Shared Sub CreateInputsReport_AssertInputsReportExistence(p_Assert As IAssert, _
                                                          p_WorkbookWithResults As Excel.Workbook, _
                                                          p_InputReportSubType As RiskReportInputsSubType, _
                                                          p_RiskReportDestinationType As RiskReportDestinationType, _
                                                          p_SimulationIndexes As Integer(), _
                                                          p_ExcelRanges As Excel.Range())
        Dim reportSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.Arguments
        ' A single Boolean expression with the same effect as the If used in the outputs helper:
        ' True only when no indexes were given.
        Dim argsAllSimulations As Boolean = p_SimulationIndexes Is Nothing
        Dim destinationFile As String = Nothing
        If p_ExcelRanges Is Nothing Then
            reportSelectionMode = RiskReportSelectionMode.All
        End If
        Try
            ' GetTempReportFilePath() yields a fresh random path on each call, so the reports
            ' created one after another in a test each get their own name.
            destinationFile = XDK.Risk.Simulation.Results.Reports.CreateInputReport(p_InputReportSubType,
                                                                           RiskDistributionDisplayFormat.Both,
                                                                           p_RiskReportDestinationType,
                                                                           GetTempReportFilePath(),
                                                                           c_OpenGeneratedReport,
                                                                           RiskExcelReportPlacement.NewWorkbook,
                                                                           p_WorkbookWithResults,
                                                                           reportSelectionMode,
                                                                           p_ExcelRanges,
                                                                           argsAllSimulations,
                                                                           p_SimulationIndexes,
                                                                           Nothing)

            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, p_RiskReportDestinationType)
        Finally
            RemoveFileIfExist(p_RiskReportDestinationType, destinationFile, p_Assert)
        End Try
    End Sub

    ''' <summary>
    ''' Uses a separate time-series workbook and creates the TimeSeries inputs report against it
    ''' twice, once as PDF and once as Excel.
    ''' </summary>
    Public Shared Sub Test_CreateInputsTimeSeriesReport(p_TestHelper As ITestHelper)
        Dim xllWorkbook As Excel.Workbook = Nothing
        Dim assert As IAssert = p_TestHelper.Assert
        Try
            ' The True argument is the simulate-on-open flag, the same one OpenSimulateModel
            ' forwards for its own model file.
            xllWorkbook = p_TestHelper.OpenTestFile("GoldMinePriceTimeSeries.xlsx", True)
            CreateInputsReport_TimeSeriesReport(assert, xllWorkbook, RiskReportDestinationType.PDF)
            CreateInputsReport_TimeSeriesReport(assert, xllWorkbook, RiskReportDestinationType.Excel)
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Unlike the other inputs helper, this fixes selection mode All with all simulations and
    ''' places Excel output in the model workbook. It still expects a file at the returned path and
    ''' removes it afterwards.
    ''' </summary>
    Private Shared Sub CreateInputsReport_TimeSeriesReport(p_Assert As IAssert, _
                                p_WorkbookWithInputs As Excel.Workbook, _
                                p_RiskReportDestinationType As RiskReportDestinationType)
        Dim destinationFile As String = Nothing
        Try
            destinationFile = XDK.Risk.Simulation.Results.Reports.CreateInputReport(RiskReportInputsSubType.TimeSeries,
                                                                            RiskDistributionDisplayFormat.Both,
                                                                            p_RiskReportDestinationType,
                                                                            GetTempReportFilePath(),
                                                                            c_OpenGeneratedReport,
                                                                            RiskExcelReportPlacement.InWorkbookWithModel,
                                                                            p_WorkbookWithInputs,
                                                                            RiskReportSelectionMode.All,
                                                                            Nothing,
                                                                            True,
                                                                            Nothing,
                                                                            Nothing)
            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, p_RiskReportDestinationType)
        Finally
            ' For Excel this first closes any open workbook whose full name equals the returned
            ' path. Sheets added to the time-series workbook itself are dropped when the test
            ' closes it without saving.
            RemoveFileIfExist(p_RiskReportDestinationType, destinationFile, p_Assert)
        End Try
    End Sub

    ''' <summary>
    ''' Inputs counterpart of the multiple-simulation outputs test. It also checks selection by cell
    ''' ranges.
    ''' </summary>
    Public Shared Sub Test_CreateInputsReportMultipleSimulations(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of inputs report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Dim assert As IAssert = p_TestHelper.Assert
        Try
            xllWorkbook = OpenSimulateModel(p_TestHelper, False)
            'setting number of simulation > 1 
            XDK.Risk.Simulation.Settings.NumIterations = 500
            XDK.Risk.Simulation.Settings.NumSimulations = 4
            XDK.Risk.Simulation.Settings.RandomSeedChangesForMultipleSimulations = True
            XDK.Risk.Simulation.Start()
            ' First pass: indexes {2, 1} and no ranges, so selection mode is All.
            CreateInputsReport_AssertInputsReport(assert, xllWorkbook, New Integer() {2, 1})
            ' Worksheets is 1-based, so index 1 is the model's first sheet. CType gives typed
            ' access to Range.
            Dim sheet As Excel.Worksheet = CType(xllWorkbook.Worksheets(1), Excel.Worksheet)
            ' Second pass: the same indexes plus two single-cell ranges on that sheet. This
            ' switches every inputs report to selection mode Arguments with those cells.
            CreateInputsReport_AssertInputsReport(assert, xllWorkbook, New Integer() {2, 1}, New Excel.Range() {sheet.Range("N25"), sheet.Range("L32")})
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

#End Region

#Region "Details reports"

    ''' <summary>
    ''' Simulates the model and checks three detailed-statistics reports, closing the workbook
    ''' without saving afterwards.
    ''' </summary>
    Public Shared Sub Test_CreateDetailsReport(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of details report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Try
            xllWorkbook = OpenSimulateModel(p_TestHelper)
            CreateDetailsReport_AssertAlldetailsReport(p_TestHelper.Assert, xllWorkbook)
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Each subtype is tried with one destination only: SideBySide as Excel, the other two as PDF.
    ''' </summary>
    Private Shared Sub CreateDetailsReport_AssertAlldetailsReport(p_Assert As IAssert, _
                     p_WorkbookWithResults As Excel.Workbook)
        'assert creation of details report for all types and destinations
        CreateDetailedStatisticsReport_AssertAllDetailsReportExistence(p_Assert, _
                     p_WorkbookWithResults, _
                     RiskReportDetailedStatisticsSubType.SideBySide, _
                     RiskReportDestinationType.Excel)
        CreateDetailedStatisticsReport_AssertAllDetailsReportExistence(p_Assert, _
                     p_WorkbookWithResults, _
                     RiskReportDetailedStatisticsSubType.PoormanMessyCount, _
                     RiskReportDestinationType.PDF)
        CreateDetailedStatisticsReport_AssertAllDetailsReportExistence(p_Assert, _
                     p_WorkbookWithResults, _
                     RiskReportDetailedStatisticsSubType.Compare, _
                     RiskReportDestinationType.PDF)
    End Sub

    ''' <summary>
    ''' Selection is fixed to All with all simulations and no ranges or indexes. The final True
    ''' argument is the same for every detailed-statistics subtype.
    ''' </summary>
    Private Shared Sub CreateDetailedStatisticsReport_AssertAllDetailsReportExistence(p_Assert As IAssert, _
                  p_WorkbookWithResults As Excel.Workbook, _
                  p_DetailedStatisticReportSubType As RiskReportDetailedStatisticsSubType, _
                  p_RiskReportDestinationType As RiskReportDestinationType)
        Dim destinationFile As String = Nothing
        Try
            destinationFile = XDK.Risk.Simulation.Results.Reports.CreateDetailedStatisticsReport(p_DetailedStatisticReportSubType, _
                                                                                   RiskDistributionDisplayFormat.Both, _
                                                                                   p_RiskReportDestinationType, _
                                                                                   GetTempReportFilePath(), _
                                                                                   c_OpenGeneratedReport, _
                                                                                   RiskExcelReportPlacement.NewWorkbook, _
                                                                                   p_WorkbookWithResults, _
                                                                                   RiskReportSelectionMode.All, _
                                                                                   Nothing, _
                                                                                   True, _
                                                                                   Nothing, _
                                                                                   True)
            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, p_RiskReportDestinationType)
        Finally
            RemoveFileIfExist(p_RiskReportDestinationType, destinationFile, p_Assert)
        End Try
    End Sub

#End Region

#Region "Summary reports"

    ''' <summary>
    ''' Same as the details test but for summary statistics. The destinations are swapped relative
    ''' to it: SideBySide goes to PDF and the other two go to Excel.
    ''' </summary>
    Public Shared Sub Test_CreateSummaryReport(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of summary report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Try
            xllWorkbook = OpenSimulateModel(p_TestHelper)
            CreateSummaryReport_AssertAllSummaryReport(p_TestHelper.Assert, xllWorkbook)
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    Private Shared Sub CreateSummaryReport_AssertAllSummaryReport(p_Assert As IAssert, _
                     p_WorkbookWithResults As Excel.Workbook)
        'assert creation of summary report for all types and destinations
        CreateSummaryReport_AssertAllSummaryReportExistence(p_Assert, _
                     p_WorkbookWithResults, _
                     RiskReportSummaryStatisticsSubType.SideBySide, _
                     RiskReportDestinationType.PDF)
        CreateSummaryReport_AssertAllSummaryReportExistence(p_Assert, _
                     p_WorkbookWithResults, _
                     RiskReportSummaryStatisticsSubType.PoorMansMessy, _
                     RiskReportDestinationType.Excel)
        CreateSummaryReport_AssertAllSummaryReportExistence(p_Assert, _
                     p_WorkbookWithResults, _
                     RiskReportSummaryStatisticsSubType.Compare, _
                     RiskReportDestinationType.Excel)
    End Sub

    ''' <summary>
    ''' Mirrors the detailed-statistics helper argument for argument, calling
    ''' CreateSummaryStatisticsReport instead.
    ''' </summary>
    Private Shared Sub CreateSummaryReport_AssertAllSummaryReportExistence(p_Assert As IAssert, _
                  p_WorkbookWithResults As Excel.Workbook, _
                  p_SummaryReportSubType As RiskReportSummaryStatisticsSubType, _
                  p_RiskReportDestinationType As RiskReportDestinationType)
        Dim destinationFile As String = Nothing
        Try
            destinationFile = XDK.Risk.Simulation.Results.Reports.CreateSummaryStatisticsReport(p_SummaryReportSubType, _
                                                                                   RiskDistributionDisplayFormat.Both, _
                                                                                   p_RiskReportDestinationType, _
                                                                                   GetTempReportFilePath(), _
                                                                                   c_OpenGeneratedReport, _
                                                                                   RiskExcelReportPlacement.NewWorkbook, _
                                                                                   p_WorkbookWithResults, _
                                                                                   RiskReportSelectionMode.All, _
                                                                                   Nothing, _
                                                                                   True, _
                                                                                   Nothing, _
                                                                                   True)
            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, p_RiskReportDestinationType)
        Finally
            RemoveFileIfExist(p_RiskReportDestinationType, destinationFile, p_Assert)
        End Try
    End Sub

#End Region

#Region "Sensitivity reports"

    ''' <summary>
    ''' Simulates the model and checks three sensitivity reports.
    ''' </summary>
    Public Shared Sub Test_CreateSensitivityReport(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of sensitivity report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Try
            xllWorkbook = OpenSimulateModel(p_TestHelper)
            CreateSensitivityReport_AssertAllSensitivityReport(p_TestHelper.Assert, xllWorkbook)
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' StabilitySensitivity and TornadoChart go to Excel, TargetSensitivity goes to PDF.
    ''' </summary>
    Private Shared Sub CreateSensitivityReport_AssertAllSensitivityReport(p_Assert As IAssert, _
                   p_WorkbookWithResults As Excel.Workbook)
        'assert creation of sensitivity report for all types and destinations
        CreateSensitivityReport_AssertAllSensitivityReportExistence(p_Assert, _
                       p_WorkbookWithResults, _
                       RiskReportSensitivitiesSubType.StabilitySensitivity, _
                       RiskReportDestinationType.Excel)
        CreateSensitivityReport_AssertAllSensitivityReportExistence(p_Assert, _
                       p_WorkbookWithResults, _
                       RiskReportSensitivitiesSubType.TargetSensitivity, _
                       RiskReportDestinationType.PDF)
        CreateSensitivityReport_AssertAllSensitivityReportExistence(p_Assert, _
                       p_WorkbookWithResults, _
                       RiskReportSensitivitiesSubType.TornadoChart, _
                       RiskReportDestinationType.Excel)
    End Sub

    ''' <summary>
    ''' CreateSensitivityReport takes no display-format argument, so the destination is its second
    ''' argument here, and one trailing Nothing ends the list.
    ''' </summary>
    Private Shared Sub CreateSensitivityReport_AssertAllSensitivityReportExistence(p_Assert As IAssert, _
                 p_WorkbookWithResults As Excel.Workbook, _
                 p_SensitivityReportSubType As RiskReportSensitivitiesSubType, _
                 p_RiskReportDestinationType As RiskReportDestinationType)
        Dim destinationFile As String = Nothing
        Try
            destinationFile = XDK.Risk.Simulation.Results.Reports.CreateSensitivityReport(p_SensitivityReportSubType, _
                                                                                   p_RiskReportDestinationType, _
                                                                                   GetTempReportFilePath(), _
                                                                                   c_OpenGeneratedReport, _
                                                                                   RiskExcelReportPlacement.NewWorkbook, _
                                                                                   p_WorkbookWithResults, _
                                                                                   RiskReportSelectionMode.All, _
                                                                                   Nothing, _
                                                                                   True, _
                                                                                   Nothing, _
                                                                                   Nothing)
            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, p_RiskReportDestinationType)
        Finally
            RemoveFileIfExist(p_RiskReportDestinationType, destinationFile, p_Assert)
        End Try
    End Sub

#End Region

#Region "Scenarios reports"

    ''' <summary>
    ''' Simulates the model and checks three scenario reports.
    ''' </summary>
    Public Shared Sub Test_CreateScenariosReport(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of scenarios report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Try
            xllWorkbook = OpenSimulateModel(p_TestHelper)
            CreateScenariosReport_AssertAllScenariosReport(p_TestHelper.Assert, xllWorkbook)
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Compare and Difference are written as Excel, Variables as PDF.
    ''' </summary>
    Private Shared Sub CreateScenariosReport_AssertAllScenariosReport(p_Assert As IAssert, _
                   p_WorkbookWithResults As Excel.Workbook)
        'assert creation of scenario report
        CreateScenariosReport_AssertAllScenariosReportExistence(p_Assert, _
                       p_WorkbookWithResults, _
                       RiskReportScenariosSubType.Compare, _
                       RiskReportDestinationType.Excel)
        CreateScenariosReport_AssertAllScenariosReportExistence(p_Assert, _
                       p_WorkbookWithResults, _
                       RiskReportScenariosSubType.Difference, _
                       RiskReportDestinationType.Excel)
        CreateScenariosReport_AssertAllScenariosReportExistence(p_Assert, _
                       p_WorkbookWithResults, _
                       RiskReportScenariosSubType.Variables, _
                       RiskReportDestinationType.PDF)
    End Sub

    ''' <summary>
    ''' After the selection arguments, the scenario call carries a fixed list of display and numeric
    ''' settings. The same values are used for every subtype, so only the subtype and destination
    ''' vary between the three cases.
    ''' </summary>
    Private Shared Sub CreateScenariosReport_AssertAllScenariosReportExistence(p_Assert As IAssert, _
                 p_WorkbookWithResults As Excel.Workbook, _
                 p_ScenariosReportSubtype As RiskReportScenariosSubType, _
                 p_RiskReportDestinationType As RiskReportDestinationType)
        Dim destinationFile As String = Nothing
        Try
            destinationFile = XDK.Risk.Simulation.Results.Reports.CreateScenarioReport(p_ScenariosReportSubtype, _
                                                                                   p_RiskReportDestinationType, _
                                                                                   GetTempReportFilePath(), _
                                                                                   c_OpenGeneratedReport, _
                                                                                   RiskExcelReportPlacement.NewWorkbook, _
                                                                                   p_WorkbookWithResults, _
                                                                                   RiskReportSelectionMode.All, _
                                                                                   Nothing, _
                                                                                   True, _
                                                                                   Nothing, _
                                                                                   RiskScenarioDisplayMode.Default, _
                                                                                   True, _
                                                                                   0.75, _
                                                                                   1, _
                                                                                   True, _
                                                                                   0, _
                                                                                   0.25, _
                                                                                   True, _
                                                                                   0.9, _
                                                                                   1)
            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, p_RiskReportDestinationType)
        Finally
            RemoveFileIfExist(p_RiskReportDestinationType, destinationFile, p_Assert)
        End Try
    End Sub

#End Region

#Region "Simulation data reports"

    ''' <summary>
    ''' Simulates the model and checks the simulation-data report for inputs, outputs and both
    ''' together.
    ''' </summary>
    Public Shared Sub Test_CreateSimulationDataReport(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of simulation data report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Try
            xllWorkbook = OpenSimulateModel(p_TestHelper)
            CreateSimulationDataReport_AssertReportCreation(p_TestHelper.Assert, xllWorkbook)
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' All three subtypes are placed in the model workbook, so they are verified by worksheet names
    ''' rather than by files.
    ''' </summary>
    Private Shared Sub CreateSimulationDataReport_AssertReportCreation(p_Assert As IAssert, _
                     p_WorkbookWithResults As Excel.Workbook)
        'assert creation of simulation data report for all types

        CreateSimulationDataReport_AssertReportWithGraphsAndSummary(p_Assert, p_WorkbookWithResults, RiskReportSimulationDataSubType.Inputs, RiskExcelReportPlacement.InWorkbookWithModel)
        CreateSimulationDataReport_AssertReportWithGraphsAndSummary(p_Assert, p_WorkbookWithResults, RiskReportSimulationDataSubType.Outputs, RiskExcelReportPlacement.InWorkbookWithModel)
        CreateSimulationDataReport_AssertReportWithGraphsAndSummary(p_Assert, p_WorkbookWithResults, RiskReportSimulationDataSubType.InputsOutputs, RiskExcelReportPlacement.InWorkbookWithModel)
    End Sub

    ''' <summary>
    ''' Checks the file only when placement is NewWorkbook, and otherwise looks up the expected
    ''' localized sheet names in the active workbook. Cleanup then deletes either the file or the
    ''' last worksheet, chosen by the same placement argument.
    ''' </summary>
    Private Shared Sub CreateSimulationDataReport_AssertReportWithGraphsAndSummary(p_Assert As IAssert, _
                               p_WorkbookWithResults As Excel.Workbook, _
                               p_SimulationDataReportSubtype As RiskReportSimulationDataSubType, _
                               p_ExcelReportFormat As RiskExcelReportPlacement)
        Dim destinationFile As String = Nothing
        Try
            ' No destination type or open flag is passed to this call. The checks and cleanup
            ' below treat its result as Excel.
            destinationFile = XDK.Risk.Simulation.Results.Reports.CreateSimulationDataReport(p_SimulationDataReportSubtype, _
                                                                                    True, _
                                                                                    True, _
                                                                                    GetTempReportFilePath(), _
                                                                                    p_ExcelReportFormat, _
                                                                                    p_WorkbookWithResults, _
                                                                                    RiskReportSelectionMode.All, _
                                                                                    Nothing, _
                                                                                    True, _
                                                                                    Nothing)
            'check for existence only for the report in new workbook
            If p_ExcelReportFormat = RiskExcelReportPlacement.NewWorkbook Then
                'check worksheets existence
                CreateReport_AssertReportFileExistence(p_Assert, destinationFile, RiskReportDestinationType.Excel)
            End If
            ' Expected sheet names come from localized resources for the product's current
            ' language, so the names looked up follow whatever language the product runs in.
            Dim ss As StringServer = New StringServer(LocalizedStringCategory.Reports, "Reports_ReportSheetName", XDK.Risk.ProductInformation.Language)
            Dim workSheetName As String = Nothing
            ' A single-subtype report is expected to add one named sheet, while InputsOutputs is
            ' expected to add both.
            If p_SimulationDataReportSubtype <> RiskReportSimulationDataSubType.InputsOutputs Then
                Select Case p_SimulationDataReportSubtype
                    Case RiskReportSimulationDataSubType.Inputs
                        workSheetName = ss.ResourceString("SimulationDataInputs", Nothing, Nothing, Nothing)
                    Case RiskReportSimulationDataSubType.Outputs
                        workSheetName = ss.ResourceString("SimulationDataOutputs", Nothing, Nothing, Nothing)
                    Case Else
                        ' Reached only by a subtype other than Inputs or Outputs, since the outer
                        ' If already excludes InputsOutputs. It reports the value through the
                        ' assert object, and workSheetName then stays Nothing for the lookup that
                        ' follows.
                        p_Assert.UnexpectedException(New ArgumentOutOfRangeException("SimulationDataReportSubtype"))
                End Select
                'try to get worksheet by name
                CreateReport_AssertSheetExistence(p_Assert, workSheetName)
            Else
                'try to get both worksheets with data
                CreateReport_AssertSheetExistence(p_Assert, ss.ResourceString("SimulationDataInputs", Nothing, Nothing, Nothing))
                CreateReport_AssertSheetExistence(p_Assert, ss.ResourceString("SimulationDataOutputs", Nothing, Nothing, Nothing))
            End If
        Finally
            ' The placement flag that chose the verification also chooses the cleanup. A
            ' new-workbook report has its file closed and deleted; otherwise the last worksheet of
            ' the active workbook is removed, which relies on the report having been appended
            ' there.
            If p_ExcelReportFormat = RiskExcelReportPlacement.NewWorkbook Then
                RemoveFileIfExist(RiskReportDestinationType.Excel, destinationFile, p_Assert)
            Else
                'in case of report created in the same workbook with data, close will delete active workbook
                RemoveLastWorksheetSilently(XDK.Risk.ExcelApplication.ActiveWorkbook, p_Assert)
            End If
        End Try
    End Sub

#End Region

#Region "Template reports"

    ''' <summary>
    ''' Simulates the model and checks the template report built from its template sheets.
    ''' </summary>
    Public Shared Sub Test_CreateTemplateReport(p_TestHelper As ITestHelper)
        'we need to simulate model for the creation of template report
        Dim xllWorkbook As Excel.Workbook = Nothing
        Try
            xllWorkbook = OpenSimulateModel(p_TestHelper)
            CreateTemplateReport_AssertReportCreation(p_TestHelper.Assert, xllWorkbook)
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    Private Shared Sub CreateTemplateReport_AssertReportCreation(p_Assert As IAssert, _
                     p_ModelWorkbook As Excel.Workbook)

        'check model contains RiskTemplate... sheets
        Dim hasTemplateSheets As Boolean = CheckAvailableTemplateSheets(p_ModelWorkbook)
        ' The model must contain at least one template sheet. Without one, the assertion records
        ' the failure and no template report is attempted.
        p_Assert.IsTrue(hasTemplateSheets, "Template sheet existence check.")
        If hasTemplateSheets Then
            ' Only the in-model placement is exercised from here, though the next helper also
            ' branches for a new workbook.
            CreateTemplateReport_AssertTemplateReportCreation(p_Assert, RiskExcelReportPlacement.InWorkbookWithModel, p_ModelWorkbook)
        End If
    End Sub

    ''' <summary>
    ''' Creates the template report and picks the workbook that should hold it. It then asserts
    ''' that, for every prefixed template sheet in the model, a sheet named with the prefix removed
    ''' exists in that workbook.
    ''' </summary>
    Private Shared Sub CreateTemplateReport_AssertTemplateReportCreation(p_Assert As IAssert, _
                               p_RiskExcelReportPlacement As RiskExcelReportPlacement, _
                               p_ModelWorkbook As Excel.Workbook)

        ' Only the placement is passed to the library. p_ModelWorkbook is used here solely to
        ' choose the report workbook and to list the templates.
        Dim destinationFile As String = XDK.Risk.Simulation.Results.Reports.CreateTemplateSheetReport(p_RiskExcelReportPlacement)
        Dim reportWorkbook As Excel.Workbook = Nothing
        If p_RiskExcelReportPlacement = RiskExcelReportPlacement.InWorkbookWithModel Then
            'template report worksheets added to the model workbook
            reportWorkbook = p_ModelWorkbook
        Else
            'we must have template report in the new workbook
            p_Assert.IsFalse(String.IsNullOrEmpty(destinationFile), "Template report in new workbook check.")
            ' For a new workbook, the returned string is used as the key into the application's
            ' open Workbooks collection.
            reportWorkbook = XDK.Risk.ExcelApplication.Workbooks(destinationFile)
        End If

        'we must have as many template report worksheets in report workbook, as model workbook has template report sheets;
        Dim templateSheetNames As List(Of String) = GetListOfTemplates(p_ModelWorkbook)
        ' Example: a model sheet RiskTemplate_Summary yields the name Summary, which must then
        ' exist in reportWorkbook. With in-model placement, that is the same workbook that holds
        ' the template.
        For Each templateSheet As String In templateSheetNames
            p_Assert.IsTrue(DT.XLUtil.XLWorksheet.Exists(reportWorkbook, templateSheet), "Template sheet """ & templateSheet & """ check.")
        Next

    End Sub

#End Region

#Region "Multiple reports"

    ''' <summary>
    ''' Opens and simulates the model, then checks combined reports built through a multiple-report
    ''' manager. It covers a mixed report to PDF and Excel, a rejected PDF for the Excel-only parts,
    ''' and those parts alone written to Excel.
    ''' </summary>
    Public Shared Sub Test_CreateMultipleReport(p_TestHelper As ITestHelper)
        Dim xllWorkbook As Excel.Workbook = Nothing
        Try
            ' The workbook is kept only so it can be closed. None of the multiple-report helpers
            ' receive it.
            xllWorkbook = OpenSimulateModel(p_TestHelper)
            'Reports good for PDF and XLS
            CreateMultipleReport_AssertReportCreation(p_TestHelper.Assert, RiskReportDestinationType.PDF)
            CreateMultipleReport_AssertReportCreation(p_TestHelper.Assert, RiskReportDestinationType.Excel)
            'Some reports works only for XLS, error if you want to  create them inside PDF single file
            CreateMultipleReport_AssertReportCreationErrorNotAllowedFormat(p_TestHelper.Assert, RiskReportDestinationType.PDF)
            'No XLS report but XLS only reports
            CreateMultipleReport_AssertReportCreationExcelOnlyReports(p_TestHelper.Assert)
        Finally
            If xllWorkbook IsNot Nothing Then
                xllWorkbook.Close(False)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Queues one outputs, one detailed-statistics and one summary-statistics report, writes them
    ''' as a single file of the given destination, and checks that file.
    ''' </summary>
    Private Shared Sub CreateMultipleReport_AssertReportCreation(p_Assert As IAssert, p_RiskReportDestinationType As RiskReportDestinationType)
        Dim destinationFile As String = Nothing
        Dim multipleReportManager As RiskMultipleReportManager = XDK.Risk.Simulation.Results.Reports.NewMultipleReport(Nothing)
        Try
            multipleReportManager.AddOutputReport(RiskReportOutputsSubType.Findings, RiskDistributionDisplayFormat.Both, RiskReportSelectionMode.All, Nothing, True, Nothing, Nothing, Nothing)
            ' Uses GraphOnly here, against Both for the other two, so the one combined file mixes
            ' display formats.
            multipleReportManager.AddDetailedStatisticsReport(RiskReportDetailedStatisticsSubType.SideBySide, RiskDistributionDisplayFormat.GraphOnly, RiskReportSelectionMode.All, Nothing, True, Nothing, True)
            multipleReportManager.AddSummaryStatisticsReport(RiskReportSummaryStatisticsSubType.PoorMansMessy, RiskDistributionDisplayFormat.Both, RiskReportSelectionMode.All, Nothing, True, Nothing, True)
            ' GetTempReportFilePath is again written without parentheses, which still calls it.
            destinationFile = multipleReportManager.CreateMultipleReport(p_RiskReportDestinationType, GetTempReportFilePath, c_OpenGeneratedReport, RiskExcelReportPlacement.NewWorkbook)
            ' Disposed once the file is written, before the file check.
            multipleReportManager.Dispose()
            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, p_RiskReportDestinationType)
        Finally
            RemoveFileIfExist(p_RiskReportDestinationType, destinationFile, p_Assert)
        End Try
    End Sub

    ''' <summary>
    ''' Expects the PDF destination to be rejected with ArgumentException when template-sheet and
    ''' simulation-data reports are queued. The Catch checks the exception type only for PDF; for
    ''' any other destination an exception is caught without an assertion.
    ''' </summary>
    Private Shared Sub CreateMultipleReport_AssertReportCreationErrorNotAllowedFormat(p_Assert As IAssert, p_RiskReportDestinationType As RiskReportDestinationType)
        Dim destinationFile As String = Nothing
        Dim multipleReportManager As RiskMultipleReportManager = XDK.Risk.Simulation.Results.Reports.NewMultipleReport(Nothing)
        Try
            'this method creates multiple worksheets in a single workbook, so only Excel allowed, expect ArgumentException thrown
            multipleReportManager.AddTemplateSheetReports()
            multipleReportManager.AddSimulationDataReport(RiskReportSimulationDataSubType.InputsOutputs, True, True, RiskReportSelectionMode.All, Nothing, True, Nothing)
            ' If no exception occurs, the returned path is checked as for any other report.
            destinationFile = multipleReportManager.CreateMultipleReport(p_RiskReportDestinationType, "", c_OpenGeneratedReport, RiskExcelReportPlacement.NewWorkbook)
            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, p_RiskReportDestinationType)
        Catch ex As Exception
            'report creation is not allowed for PDF destination, for Excel must work
            If p_RiskReportDestinationType = RiskReportDestinationType.PDF Then
                ' TestException compares ex with the expected ArgumentException type. It runs only
                ' when creation actually threw.
                p_Assert.TestException(GetType(ArgumentException), ex, "Report destination exception for Templates and Simulation Data report.")
            End If
        Finally
            ' Disposal and removal run whether creation succeeded, threw the expected exception,
            ' or failed some other way. When creation threw, destinationFile is still Nothing, so
            ' removal is skipped.
            multipleReportManager.Dispose()
            RemoveFileIfExist(p_RiskReportDestinationType, destinationFile, p_Assert)
        End Try
    End Sub

    ''' <summary>
    ''' Queues the same two parts as the rejected case, now written to Excel with a fresh temp path,
    ''' where the combined file must exist.
    ''' </summary>
    Private Shared Sub CreateMultipleReport_AssertReportCreationExcelOnlyReports(p_Assert As IAssert)
        Dim destinationFile As String = Nothing
        Dim multipleReportManager As RiskMultipleReportManager = XDK.Risk.Simulation.Results.Reports.NewMultipleReport(Nothing)
        Dim DestinationType As RiskReportDestinationType = RiskReportDestinationType.Excel
        Try
            'this method creates multiple worksheets in a single workbook, so only Excel allowed
            multipleReportManager.AddTemplateSheetReports()
            multipleReportManager.AddSimulationDataReport(RiskReportSimulationDataSubType.InputsOutputs, True, True, RiskReportSelectionMode.All, Nothing, True, Nothing)
            destinationFile = multipleReportManager.CreateMultipleReport(DestinationType, GetTempReportFilePath(), c_OpenGeneratedReport, RiskExcelReportPlacement.NewWorkbook)
            CreateReport_AssertReportFileExistence(p_Assert, destinationFile, DestinationType)
        Finally
            multipleReportManager.Dispose()
            RemoveFileIfExist(DestinationType, destinationFile, p_Assert)
        End Try
    End Sub
#End Region

#Region "Private auxiliary methods"

    ''' <summary>
    ''' All model-based tests share this one file. The optional flag lets the multiple-simulation
    ''' tests open it without simulating so they can change the settings first.
    ''' </summary>
    Private Shared Function OpenSimulateModel(p_TestHelper As ITestHelper, Optional p_SimulateWhenOpen As Boolean = True) As Excel.Workbook
        Dim xllWorkbook As Excel.Workbook = Nothing
        xllWorkbook = p_TestHelper.OpenTestFile("Finance3.xls", p_SimulateWhenOpen)
        Return xllWorkbook
    End Function

    ''' <summary>
    ''' Maps the destination to its extension and asserts the file exists. It then compares
    ''' extensions case-insensitively through ToUpperInvariant, so .PDF and .pdf both pass.
    ''' </summary>
    Private Shared Sub CreateReport_AssertReportFileExistence(p_Assert As IAssert, _
                         p_DestinationFile As String, _
                         p_Destination As RiskReportDestinationType)

        Dim expectedExtension As String = Nothing
        Dim destinationFileInfo As System.IO.FileInfo = Nothing
        Select Case p_Destination
            Case RiskReportDestinationType.Excel
                expectedExtension = ".xlsx"
            Case RiskReportDestinationType.PDF
                expectedExtension = ".pdf"
            Case Else
                ' Any destination other than Excel or PDF throws before the file is looked at,
                ' because there is no extension to compare.
                Throw New ArgumentException("Unsupported file type.", "p_Destination")
        End Select
        ' A Nothing or empty path makes the FileInfo constructor throw here, instead of failing
        ' the existence assertion.
        destinationFileInfo = New IO.FileInfo(p_DestinationFile)
        p_Assert.IsTrue(destinationFileInfo.Exists, "Generated report file existence")
        p_Assert.EqualStrings(expectedExtension.ToUpperInvariant, destinationFileInfo.Extension.ToUpperInvariant, "Generated report file extension comparison", True)
    End Sub

    ''' <summary>
    ''' Returns True at the first sheet whose name starts with the template prefix and stops
    ''' scanning there. A workbook with no such sheet returns False.
    ''' </summary>
    Private Shared Function CheckAvailableTemplateSheets(p_ModelWorkbook As Excel.Workbook) As Boolean

        Dim templateSheetExists As Boolean = False
        For Each sheet As Excel.Worksheet In p_ModelWorkbook.Worksheets
            'template worksheet starts with c_RiskTemplateSheetNamePrefix
            If sheet.Name.StartsWith(c_RiskTemplateSheetNamePrefix) Then
                templateSheetExists = True
                Exit For
            End If
        Next
        Return templateSheetExists
    End Function

    ''' <summary>
    ''' Collects, in worksheet order, the names of template sheets with the prefix cut off. An empty
    ''' list means the workbook has no template sheets.
    ''' </summary>
    Private Shared Function GetListOfTemplates(p_Workbook As Excel.Workbook) As List(Of String)
        Dim result As New List(Of String)
        Dim position As Integer
        For Each sheet As Excel.Worksheet In p_Workbook.Worksheets
            'template worksheet starts with c_RiskTemplateSheetNamePrefix
            If sheet.Name.StartsWith(c_RiskTemplateSheetNamePrefix) Then
                Dim Name As String = sheet.Name
                ' InStr is 1-based, and StartsWith guarantees the prefix sits at position 1, so
                ' position is 1 plus the 13-character prefix, which is 14. Mid returns the rest of
                ' the name from there. Example: RiskTemplate_Summary gives Summary; a sheet named
                ' exactly RiskTemplate_ gives an empty string.
                position = InStr(Name, c_RiskTemplateSheetNamePrefix) + c_RiskTemplateSheetNamePrefix.Length
                Name = Mid(Name, position)
                result.Add(Name)
            End If
        Next
        Return result
    End Function

    ''' <summary>
    ''' Closes, without saving, the open workbook whose FullName equals p_DestinationFile, so the
    ''' deletion that follows in RemoveFileIfExist acts on a file Excel no longer has open. If no
    ''' open workbook matches, nothing happens.
    ''' </summary>
    Private Shared Sub CloseWorkbook(p_DestinationFile As String)
        Dim workbook As Excel.Workbook = Nothing
        For Each Book As Excel.Workbook In XDK.Risk.ExcelApplication.Workbooks
            ' CompareTo is case-sensitive, so the path returned by the report call must match
            ' Excel's FullName exactly, including letter case, for the workbook to be found.
            If Book.FullName.CompareTo(p_DestinationFile) = 0 Then
                workbook = Book
                Exit For
            End If
        Next
        If workbook IsNot Nothing Then
            workbook.Close(False)
            workbook = Nothing
            ' Runs only when a workbook was actually closed, after the local reference has been
            ' cleared.
            GCUtil.CollectAndRunFinalizers()
        End If
    End Sub

    ''' <summary>Removes file produced in test cases.</summary>
    ''' <param name="p_RiskReportDestinationType">
    ''' If p_RiskReportDestinationType is <c>RiskReportDestinationType.Excel</c>, the associated <c>Excel.Workbook</c> is closed beforehand.
    ''' </param>
    ''' <param name="destinationFile">The full path of the file to be removed.</param>
    ''' <param name="p_Assert">To verify that the file no longer exists.</param>
    ''' <remarks>
    ''' In addition to removing the file pointed by destinationFile argument, it's also verified that file no longer exists as this will be called from a cleaning process.
    ''' Throws Exceptions on file deletion faliure.
    ''' </remarks>
    Private Shared Sub RemoveFileIfExist(p_RiskReportDestinationType As RiskReportDestinationType, destinationFile As String, p_Assert As IAssert)
        ' Nothing or empty means no report path came back, for example when creation threw, so
        ' there is nothing to close or delete.
        If Not String.IsNullOrEmpty(destinationFile) Then
            If p_RiskReportDestinationType = RiskReportDestinationType.Excel Then
                ' Only Excel reports can be open in the application as workbooks, so only they are
                ' closed before deletion.
                CloseWorkbook(destinationFile)
            End If
            Try
                ' File.Delete does not throw when the file is already absent, so the check in
                ' Finally is what confirms the outcome.
                System.IO.File.Delete(destinationFile)
            Finally
                ' Runs even if Delete throws, so a failed deletion is recorded by the assertion
                ' before the exception leaves the method.
                Dim fileInfo As New IO.FileInfo(destinationFile)
                'chek file deletion
                p_Assert.IsFalse(fileInfo.Exists, "Check report file deletion.")
            End Try
        End If
    End Sub
    ''' <summary>
    ''' Deletes the highest-indexed worksheet of p_Workbook and asserts that no sheet with its name
    ''' remains. The caller passes the active workbook, relying on the report having been appended
    ''' as its last sheet.
    ''' </summary>
    Private Shared Sub RemoveLastWorksheetSilently(p_Workbook As Excel.Workbook, p_Assert As IAssert)
        ' Get last worksheet
        Dim lastWorksheetIndex As Integer = p_Workbook.Worksheets.Count
        Dim sheet As Excel.Worksheet = CType(p_Workbook.Worksheets(lastWorksheetIndex), Excel.Worksheet)
        ' The name is read before deletion so the check in Finally can look it up after the sheet
        ' is gone.
        Dim sheetName As String = sheet.Name
        Try
            'Delete worksheet
            DT.XLUtil.XLWorksheet.DeleteSilently(sheet)
        Finally
            ' workbook should no more contains test sheet
            p_Assert.IsFalse(DT.XLUtil.XLWorksheet.Exists(p_Workbook, sheetName), "Check last report worksheet deletion.")
        End Try

    End Sub

    ''' <summary>
    ''' Looks in the active workbook rather than one passed in, so the result depends on the
    ''' report's sheets being in whichever workbook is active at that moment.
    ''' </summary>
    Private Shared Sub CreateReport_AssertSheetExistence(p_Assert As IAssert, p_ExpectedSheetName As String)
        p_Assert.IsTrue(DT.XLUtil.XLWorksheet.Exists(XDK.Risk.ExcelApplication.ActiveWorkbook, p_ExpectedSheetName), "Check sheet exists. (" & p_ExpectedSheetName & ")")
    End Sub
#End Region

End Class
