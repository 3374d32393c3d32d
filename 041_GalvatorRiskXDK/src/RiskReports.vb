Imports System.Runtime.InteropServices
Imports Galvator.Risk.Main
Imports Galvator.Risk.Reporting

''' <summary>
''' The reports on the last simulation's results, one report a call (the same reports a multiple
''' report puts together). Each returns the path of the report it made.
''' </summary>
<ComVisible(True)> _
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class RiskReports

    Friend Sub New()
    End Sub

    Public Sub Reserved(ByVal param8 As Integer)
    End Sub

    <ComVisible(False)> _
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)> _
    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    ''' <summary>Sets up a report of p_ReportType on the results of p_SourceWorkbook (or the active one), lets p_Configure fill its own part, and makes it.</summary>
    Private Shared Function Create(ByVal p_ReportType As ReportType, ByVal p_Configure As Action(Of ReportSetup), ByVal p_DisplayFormat As RiskDistributionDisplayFormat,
                                   ByVal p_Destination As RiskReportDestinationType, ByVal p_ReportFilePath As String, ByVal p_OpenGeneratedReport As Boolean,
                                   ByVal p_ExcelPlacement As RiskExcelReportPlacement, ByVal p_SourceWorkbook As Object, ByVal p_SelectionMode As RiskReportSelectionMode,
                                   ByVal p_SelectedRanges As Object, ByVal p_IncludeAllSimulations As Boolean, ByVal p_SelectedSimIndices As Object,
                                   ByVal p_CumulativeOverlayFormat As RiskDistributionSecondaryAxisOverlay, ByVal p_SensitivitySettings As RiskSensitivitySettings) As String
        ' Simulation results are checked before the setup is built from the workbook, so a missing
        ' simulation fails before any workbook is read.
        Utilities.CheckSimulationResults()
        ' The setup is built for the report type from p_SourceWorkbook. Every public Create*
        ' method passes its source workbook through unchanged.
        Dim l_Setup As ReportSetup = Utilities.CheckInitializeReportSetup(p_SourceWorkbook, p_ReportType)
        ' The caller's lambda runs before SharedReportSetup and sets only the fields of its own
        ' report type, such as the subtype, graph flags or scenarios. A bad subtype is therefore
        ' only rejected after the simulation check and the setup initialization.
        p_Configure(l_Setup)
        ' Applies the settings shared by all report types and returns the path that Create hands
        ' back. The COM range and simulation-index arguments are converted to arrays here, and the
        ' index conversion also receives p_IncludeAllSimulations.
        Dim l_Path As String = Utilities.SharedReportSetup(l_Setup, p_ReportType, p_DisplayFormat, p_Destination, p_ReportFilePath, p_OpenGeneratedReport, p_ExcelPlacement,
                                                           p_SelectionMode, Utilities.ComObjectToRangeArray(p_SelectedRanges), p_IncludeAllSimulations,
                                                           Utilities.ComObjectToSimIndexArray(p_SelectedSimIndices, p_IncludeAllSimulations), p_CumulativeOverlayFormat, p_SensitivitySettings)
        ' The report is produced from the context's simulation results with the finished setup.
        ' The path returned is the one computed by SharedReportSetup before output.
        ReportServer.OutputReport(g_Context.SimulationResults, l_Setup, False)
        Return l_Path
    End Function

    Public Function CreateOutputReport(ByVal p_SubType As RiskReportOutputsSubType, ByVal p_DistributionDisplayFormat As RiskDistributionDisplayFormat, ByVal p_Destination As RiskReportDestinationType,
                                       Optional ByVal p_ReportFilePath As String = "", Optional ByVal p_OpenGeneratedReport As Boolean = False,
                                       Optional ByVal p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook, Optional ByVal p_SourceWorkbook As Object = Nothing,
                                       Optional ByVal p_OutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional ByVal p_ArrayOfSelectedRanges As Object = Nothing,
                                       Optional ByVal p_IncludeAllSimulations As Boolean = True, Optional ByVal p_SelectedSimIndicesArray As Object = Nothing,
                                       Optional ByVal p_CumulativeOverlayFormat As RiskDistributionSecondaryAxisOverlay = RiskDistributionSecondaryAxisOverlay.None,
                                       Optional ByVal p_SensitivitySettings As RiskSensitivitySettings = Nothing) As String
        ' The subtype is checked by CheckEnumeration inside the lambda, with the parameter name
        ' given for its error message. This is the only report type here besides the sensitivity
        ' report that passes the caller's sensitivity settings through.
        Return Create(ReportType.OutputsV8, Sub(s) s.SubTypeOutputs = CheckEnumeration.ReportOutputsSubType(p_SubType, "ReportOutputsSubType"), p_DistributionDisplayFormat, p_Destination,
                      p_ReportFilePath, p_OpenGeneratedReport, p_ExcelPlacement, p_SourceWorkbook, p_OutputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations,
                      p_SelectedSimIndicesArray, p_CumulativeOverlayFormat, p_SensitivitySettings)
    End Function

    Public Function CreateInputReport(ByVal p_SubType As RiskReportInputsSubType, ByVal p_DistributionDisplayFormat As RiskDistributionDisplayFormat, ByVal p_Destination As RiskReportDestinationType,
                                      Optional ByVal p_ReportFilePath As String = "", Optional ByVal p_OpenGeneratedReport As Boolean = False,
                                      Optional ByVal p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook, Optional ByVal p_SourceWorkbook As Object = Nothing,
                                      Optional ByVal p_InputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional ByVal p_ArrayOfSelectedRanges As Object = Nothing,
                                      Optional ByVal p_IncludeAllSimulations As Boolean = True, Optional ByVal p_SelectedSimIndicesArray As Object = Nothing,
                                      Optional ByVal p_CumulativeOverlayFormat As RiskDistributionSecondaryAxisOverlay = RiskDistributionSecondaryAxisOverlay.None) As String
        ' Same path as the output report, but with the inputs subtype, and with Nothing always
        ' passed for the sensitivity settings.
        Return Create(ReportType.InputsV8, Sub(s) s.SubTypeInputs = CheckEnumeration.ReportInputsSubType(p_SubType, "ReportInputsSubType"), p_DistributionDisplayFormat, p_Destination,
                      p_ReportFilePath, p_OpenGeneratedReport, p_ExcelPlacement, p_SourceWorkbook, p_InputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations,
                      p_SelectedSimIndicesArray, p_CumulativeOverlayFormat, Nothing)
    End Function

    Public Function CreateSummaryStatisticsReport(ByVal p_SubType As RiskReportSummaryStatisticsSubType, ByVal p_DistributionDisplayFormat As RiskDistributionDisplayFormat, ByVal p_Destination As RiskReportDestinationType,
                                                  Optional ByVal p_ReportFilePath As String = "", Optional ByVal p_OpenGeneratedReport As Boolean = False,
                                                  Optional ByVal p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook, Optional ByVal p_SourceWorkbook As Object = Nothing,
                                                  Optional ByVal p_SelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional ByVal p_ArrayOfSelectedRanges As Object = Nothing,
                                                  Optional ByVal p_IncludeAllSimulations As Boolean = True, Optional ByVal p_SelectedSimIndicesArray As Object = Nothing,
                                                  Optional ByVal p_IncludeGraphs As Boolean = True) As String
        ' The lambda sets the subtype and graph flag. The overlay is fixed to None and the
        ' sensitivity settings to Nothing, since this method takes neither.
        Return Create(ReportType.SummaryStatisticsV8, Sub(s)
                                                          s.SubTypeSummary = CheckEnumeration.ReportSummaryStatisticsSubType(p_SubType, "ReportSummaryStatisticsSubType")
                                                          s.IncludeGraphsSummary = p_IncludeGraphs
                                                      End Sub, p_DistributionDisplayFormat, p_Destination, p_ReportFilePath, p_OpenGeneratedReport, p_ExcelPlacement,
                      p_SourceWorkbook, p_SelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, Nothing)
    End Function

    Public Function CreateDetailedStatisticsReport(ByVal p_SubType As RiskReportDetailedStatisticsSubType, ByVal p_DistributionDisplayFormat As RiskDistributionDisplayFormat, ByVal p_Destination As RiskReportDestinationType,
                                                   Optional ByVal p_ReportFilePath As String = "", Optional ByVal p_OpenGeneratedReport As Boolean = False,
                                                   Optional ByVal p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook, Optional ByVal p_SourceWorkbook As Object = Nothing,
                                                   Optional ByVal p_SelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional ByVal p_ArrayOfSelectedRanges As Object = Nothing,
                                                   Optional ByVal p_IncludeAllSimulations As Boolean = True, Optional ByVal p_SelectedSimIndicesArray As Object = Nothing,
                                                   Optional ByVal p_IncludeGraphs As Boolean = True) As String
        ' Mirrors the summary statistics report, with the detailed subtype and graph fields, the
        ' overlay fixed to None and no sensitivity settings.
        Return Create(ReportType.DetailedStatisticsV8, Sub(s)
                                                           s.SubTypeDetails = CheckEnumeration.ReportDetailedStatisticsSubType(p_SubType, "ReportDetailedStatisticsSubType")
                                                           s.IncludeGraphsDetails = p_IncludeGraphs
                                                       End Sub, p_DistributionDisplayFormat, p_Destination, p_ReportFilePath, p_OpenGeneratedReport, p_ExcelPlacement,
                      p_SourceWorkbook, p_SelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, Nothing)
    End Function

    Public Function CreateSensitivityReport(ByVal p_SubType As RiskReportSensitivitiesSubType, ByVal p_Destination As RiskReportDestinationType,
                                            Optional ByVal p_ReportFilePath As String = "", Optional ByVal p_OpenGeneratedReport As Boolean = False,
                                            Optional ByVal p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook, Optional ByVal p_SourceWorkbook As Object = Nothing,
                                            Optional ByVal p_OutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional ByVal p_ArrayOfSelectedRanges As Object = Nothing,
                                            Optional ByVal p_IncludeAllSimulations As Boolean = True, Optional ByVal p_SelectedSimIndicesArray As Object = Nothing,
                                            Optional ByVal p_SensitivitySettings As RiskSensitivitySettings = Nothing) As String
        ' The caller gives no display format, so ProbabilityDensity is passed and the overlay is
        ' fixed to None. The caller's sensitivity settings pass through.
        Return Create(ReportType.SensitivitiesV8, Sub(s) s.SubTypeSensitivities = CheckEnumeration.ReportSensitivitiesSubType(p_SubType, "ReportSensitivitiesSubType"),
                      RiskDistributionDisplayFormat.ProbabilityDensity, p_Destination, p_ReportFilePath, p_OpenGeneratedReport, p_ExcelPlacement, p_SourceWorkbook,
                      p_OutputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, p_SensitivitySettings)
    End Function

    Public Function CreateScenarioReport(ByVal p_SubType As RiskReportScenariosSubType, ByVal p_Destination As RiskReportDestinationType,
                                         Optional ByVal p_ReportFilePath As String = "", Optional ByVal p_OpenGeneratedReport As Boolean = False,
                                         Optional ByVal p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook, Optional ByVal p_SourceWorkbook As Object = Nothing,
                                         Optional ByVal p_OutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional ByVal p_ArrayOfSelectedRanges As Object = Nothing,
                                         Optional ByVal p_IncludeAllSimulations As Boolean = True, Optional ByVal p_SelectedSimIndicesArray As Object = Nothing,
                                         Optional ByVal p_ScenarioDisplayMode As RiskScenarioDisplayMode = RiskScenarioDisplayMode.Automatic,
                                         Optional ByVal p_Scenario1IsPercentile As Boolean = True, Optional ByVal p_Scenario1LowerBound As Double = 0.75, Optional ByVal p_Scenario1UpperBound As Double = 1,
                                         Optional ByVal p_Scenario2IsPercentile As Boolean = True, Optional ByVal p_Scenario2LowerBound As Double = 0.0, Optional ByVal p_Scenario2UpperBound As Double = 0.25,
                                         Optional ByVal p_Scenario3IsPercentile As Boolean = True, Optional ByVal p_Scenario3LowerBound As Double = 0.9, Optional ByVal p_Scenario3UpperBound As Double = 1.0) As String
        ' All three scenarios are checked before Create, so bad bounds throw before the simulation
        ' results are checked. The defaults, when read as percentiles, are 0.75 to 1, 0 to 0.25
        ' and 0.9 to 1.
        Utilities.CheckPercentileParameters(p_Scenario1IsPercentile, p_Scenario1LowerBound, p_Scenario1UpperBound)
        Utilities.CheckPercentileParameters(p_Scenario2IsPercentile, p_Scenario2LowerBound, p_Scenario2UpperBound)
        Utilities.CheckPercentileParameters(p_Scenario3IsPercentile, p_Scenario3LowerBound, p_Scenario3UpperBound)
        ' The lambda sets the subtype, display mode and scenario list together, after the setup is
        ' initialized.
        Return Create(ReportType.ScenariosV8, Sub(s)
                                                  s.SubTypeScenarios = CheckEnumeration.ReportScenariosSubType(p_SubType, "ReportScenariosSubType")
                                                  ' Automatic shows the scenarios in actual values, as a multiple report does.
                                                  s.ScenariosAnalysisSetting.DisplayMode = If(p_ScenarioDisplayMode = RiskScenarioDisplayMode.Automatic, ScenarioDisplayMode.ActualValues, CType(p_ScenarioDisplayMode, ScenarioDisplayMode))
                                                  ' The list always holds exactly three scenarios, in
                                                  ' the order 1, 2, 3, each built from the arguments
                                                  ' already checked above. A display mode other than
                                                  ' Automatic is cast to ScenarioDisplayMode by
                                                  ' numeric value.
                                                  s.ScenariosAnalysisSetting.Scenarios = New List(Of ScenarioDefinition) From {
                                                      New ScenarioDefinition(p_Scenario1IsPercentile, p_Scenario1LowerBound, p_Scenario1UpperBound),
                                                      New ScenarioDefinition(p_Scenario2IsPercentile, p_Scenario2LowerBound, p_Scenario2UpperBound),
                                                      New ScenarioDefinition(p_Scenario3IsPercentile, p_Scenario3LowerBound, p_Scenario3UpperBound)}
                                              End Sub, RiskDistributionDisplayFormat.ProbabilityDensity, p_Destination, p_ReportFilePath, p_OpenGeneratedReport, p_ExcelPlacement,
                      p_SourceWorkbook, p_OutputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, Nothing)
    End Function

    ''' <summary>The simulation data report is made in Excel only.</summary>
    Public Function CreateSimulationDataReport(ByVal p_SubType As RiskReportSimulationDataSubType, ByVal p_IncludeGraphs As Boolean, ByVal p_IncludeFiltersErrorsSummary As Boolean,
                                               Optional ByVal p_ReportFilePath As String = "",
                                               Optional ByVal p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook, Optional ByVal p_SourceWorkbook As Object = Nothing,
                                               Optional ByVal p_SelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional ByVal p_ArrayOfSelectedRanges As Object = Nothing,
                                               Optional ByVal p_IncludeAllSimulations As Boolean = True, Optional ByVal p_SelectedSimIndicesArray As Object = Nothing) As String
        ' The destination is fixed to Excel, opening the report is fixed to False and the display
        ' format to Automatic. The three subtype and flag fields are set by the lambda.
        Return Create(ReportType.SimulationData, Sub(s)
                                                     s.SubTypeSimulationData = CheckEnumeration.ReportSimulationDataSubtype(p_SubType, "ReportSimulationDataSubtype")
                                                     s.SimulationDataIncludeGraphs = p_IncludeGraphs
                                                     s.SimulationDataIncludeFiltersErrorsSummary = p_IncludeFiltersErrorsSummary
                                                 End Sub, RiskDistributionDisplayFormat.Automatic, RiskReportDestinationType.Excel, p_ReportFilePath, False, p_ExcelPlacement,
                      p_SourceWorkbook, p_SelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, Nothing)
    End Function

    ''' <summary>Fills the template sheets of the open workbooks with the results, in Excel.</summary>
    Public Function CreateTemplateSheetReport(Optional ByVal p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook) As String
        ' Checked before Create, so with no template sheet this throws InvalidOperationException
        ' even before the simulation results are checked.
        If g_Context.KnownWorkbooks.NumTemplateSheets = 0 Then Throw New InvalidOperationException("There is no template sheet available.")
        ' No source workbook, all items, all simulations and an empty file path. Only the
        ' placement comes from the caller, and the lambda sets MultiTemplate.
        Return Create(ReportType.TemplateSheetV8, Sub(s) s.MultiTemplate = True, RiskDistributionDisplayFormat.Automatic, RiskReportDestinationType.Excel, "", False, p_ExcelPlacement,
                      Nothing, RiskReportSelectionMode.All, Nothing, True, Nothing, RiskDistributionSecondaryAxisOverlay.None, Nothing)
    End Function

    ''' <summary>A multiple report on the results of p_SourceWorkbook (or the active workbook).</summary>
    Public Function NewMultipleReport(Optional ByVal p_SourceWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing) As RiskMultipleReportManager
        ' The workbook is passed to the manager as given, Nothing included. Unlike the Create*
        ' methods, no simulation-results check is made here.
        Return New RiskMultipleReportManager(p_SourceWorkbook)
    End Function

End Class
