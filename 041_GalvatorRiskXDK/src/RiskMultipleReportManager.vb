Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Galvator.Risk.Main
Imports Galvator.Risk.Reporting
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core

''' <summary>
''' Collects several report types into one shared ReportSetup and produces them as a single report.
''' The Add methods only record settings and inclusion flags; nothing is generated until
''' CreateMultipleReport runs.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)>
Public Class RiskMultipleReportManager

    Private m_Disposed As Boolean = False

    '''<exclude />
    Public ReadOnly Property IsDisposed() As Boolean
        Get
            Return m_Disposed
        End Get
    End Property

    ' variable referring to SourceWorkbook used when using set as template in any report added to multiple report
    Private m_SourceWorkbook As Excel.Workbook

    '''<exclude />
    Friend Sub New(ByVal p_SourceWorkbook As Excel.Workbook)
        ' The workbook must be stored before the next line. The shared ReportSetup is built from
        ' m_SourceWorkbook only once, so assigning it afterwards would leave the setup without it.
        m_SourceWorkbook = p_SourceWorkbook
        CheckInitializeMultipleReports()
        m_Disposed = False
    End Sub

    '''<exclude />
    Public Sub Reserved(ByVal param8 As Integer)

    End Sub

    '''<summary>
    '''Adds an Output Report to the multiple report
    '''</summary>
    '''<param name="p_SubType">The report sub-type</param>
    '''<param name="p_OutputSelectionMode">Specify the input selection mode</param>
    '''<param name="p_ArrayOfSelectedRanges">An array of selected ranges if output selection mode is PartialByRanges</param>
    '''<param name="p_IncludeAllSimulations">True to include all simulations, False to populate a list of indices of selected simulations</param>
    '''<param name="p_SelectedSimIndicesArray">An array of selected simulation indices if output selection mode is PartialBySimIndex</param>
    '''<param name="p_DistributionDisplayFormat">A member of the enumeration DistributionDisplayFormat ‑ specifies the format of results displayed in this report</param>
    '''<param name="p_CumulativeOverlayFormat">A member of the enumeration DistributionSecondaryAxisOverlay ‑ specifies the type of Cumulative of Complementary Cumulative Probability overlay on histograms</param>
    '''<param name="p_SensitivitySettings">A sensitivity settings object - if null use default sensitivity settings object</param>
    <ComVisible(False)>
    Public Sub AddOutputReport(p_SubType As RiskReportOutputsSubType, p_DistributionDisplayFormat As RiskDistributionDisplayFormat, Optional p_OutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges() As Excel.Range = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray() As Integer = Nothing, Optional p_CumulativeOverlayFormat As RiskDistributionSecondaryAxisOverlay = RiskDistributionSecondaryAxisOverlay.None, Optional p_SensitivitySettings As RiskSensitivitySettings = Nothing)
        CheckInitializeMultipleReports()

        ' check parameters
        m_SharedReportSetup.SubTypeOutputs = CheckEnumeration.ReportOutputsSubType(p_SubType, "ReportOutputsSubType")

        ' set shared reports setup
        Utilities.SharedReportSetup(m_SharedReportSetup, ReportType.OutputsV8, p_DistributionDisplayFormat, RiskReportDestinationType.Excel, "", False, RiskExcelReportPlacement.NewWorkbook, p_OutputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, p_CumulativeOverlayFormat, p_SensitivitySettings)

        ' The flag is set only after the shared setup call returns, so if a check throws, the
        ' report type is not marked as included. Every Add method keeps this order.
        m_SharedReportSetup.MultiOutputReports = True
    End Sub

    '''<exclude />
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub AddOutputReport(p_SubType As RiskReportOutputsSubType, p_DistributionDisplayFormat As RiskDistributionDisplayFormat, Optional p_OutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges As Object = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray As Object = Nothing, Optional p_CumulativeOverlayFormat As RiskDistributionSecondaryAxisOverlay = RiskDistributionSecondaryAxisOverlay.None, Optional p_SensitivitySettings As RiskSensitivitySettings = Nothing)
        ' COM clients reach only this overload, because the typed one is hidden from COM. The
        ' Object arguments are converted to typed arrays first, and the index conversion is also
        ' given p_IncludeAllSimulations.
        AddOutputReport(p_SubType, p_DistributionDisplayFormat, p_OutputSelectionMode, Utilities.ComObjectToRangeArray(p_ArrayOfSelectedRanges), p_IncludeAllSimulations, Utilities.ComObjectToSimIndexArray(p_SelectedSimIndicesArray, p_IncludeAllSimulations), p_CumulativeOverlayFormat, p_SensitivitySettings)
    End Sub

    '''<summary>
    '''Adds an Input Report to the multiple report
    '''</summary>
    '''<param name="p_SubType">The report sub-type</param>
    '''<param name="p_InputSelectionMode">Specify the input selection mode</param>
    '''<param name="p_ArrayOfSelectedRanges">An array of selected ranges if input selection mode is PartialByRanges</param>
    '''<param name="p_IncludeAllSimulations">True to include all simulations, False to populate a list of indices of selected simulations</param>
    '''<param name="p_SelectedSimIndicesArray">An array of selected simulation indices if inputs selection mode is PartialBySimIndex</param>
    '''<param name="p_DistributionDisplayFormat">A member of the enumeration DistributionDisplayFormat - specifies the format of results displayed in this report</param>
    '''<param name="p_CumulativeOverlayFormat">A member of the enumeration DistributionSecondaryAxisOverlay ‑ specifies the type of Cumulative or Complementary Cumulative Probability overlay on histograms</param>
    <ComVisible(False)>
    Public Sub AddInputReport(p_SubType As RiskReportInputsSubType, p_DistributionDisplayFormat As RiskDistributionDisplayFormat, Optional p_InputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges() As Excel.Range = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray() As Integer = Nothing, Optional p_CumulativeOverlayFormat As RiskDistributionSecondaryAxisOverlay = RiskDistributionSecondaryAxisOverlay.None)
        ' Input reports pass no sensitivity settings to the shared setup call.
        CheckInitializeMultipleReports()

        ' check parameters
        m_SharedReportSetup.SubTypeInputs = CheckEnumeration.ReportInputsSubType(p_SubType, "ReportInputsSubType")

        ' set shared reports setup
        Utilities.SharedReportSetup(m_SharedReportSetup, ReportType.InputsV8, p_DistributionDisplayFormat, RiskReportDestinationType.Excel, "", False, RiskExcelReportPlacement.NewWorkbook, p_InputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, p_CumulativeOverlayFormat, Nothing)
        m_SharedReportSetup.MultiInputReports = True
    End Sub

    '''<exclude />
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub AddInputReport(p_SubType As RiskReportInputsSubType, p_DistributionDisplayFormat As RiskDistributionDisplayFormat, Optional p_InputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges As Object = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray As Object = Nothing, Optional p_CumulativeOverlayFormat As RiskDistributionSecondaryAxisOverlay = RiskDistributionSecondaryAxisOverlay.None)
        AddInputReport(p_SubType, p_DistributionDisplayFormat, p_InputSelectionMode, Utilities.ComObjectToRangeArray(p_ArrayOfSelectedRanges), p_IncludeAllSimulations, Utilities.ComObjectToSimIndexArray(p_SelectedSimIndicesArray, p_IncludeAllSimulations), p_CumulativeOverlayFormat)
    End Sub

    '''<summary>
    '''Adds a Summary Statistics Report to the multiple report
    '''</summary>
    '''<param name="p_SubType">The report sub-type</param>
    '''<param name="p_InputSelectionMode">Specify the input/output selection mode</param>
    '''<param name="p_ArrayOfSelectedRanges">An array of selected ranges if input/output selection mode is PartialByRanges</param>
    '''<param name="p_IncludeAllSimulations">True to include all simulations, False to populate a list of indices of selected simulations</param>
    '''<param name="p_SelectedSimIndicesArray">An array of selected simulation indices if inputs/outputs selection mode is PartialBySimIndex</param>
    '''<param name="p_DistributionDisplayFormat">A member of the enumeration DistributionDisplayFormat ‑ specifies the format of results displayed in this report</param>
    '''<param name="p_IncludeGraphs">True to include Summary Graphs, False otherwise</param>
    <ComVisible(False)>
    Public Sub AddSummaryStatisticsReport(p_SubType As RiskReportSummaryStatisticsSubType, p_DistributionDisplayFormat As RiskDistributionDisplayFormat, Optional p_InputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges() As Excel.Range = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray() As Integer = Nothing, Optional p_IncludeGraphs As Boolean = True)
        ' Summary reports pass no overlay and no sensitivity settings. The graphs flag is stored
        ' as given, without being checked against the sub-type.
        CheckInitializeMultipleReports()

        ' check parameters
        m_SharedReportSetup.SubTypeSummary = CheckEnumeration.ReportSummaryStatisticsSubType(p_SubType, "ReportSummaryStatisticsSubType")

        ' if the macro sets a summary report with no graphs or with nonsense mix of sub-type and graphs.
        m_SharedReportSetup.IncludeGraphsSummary = p_IncludeGraphs

        ' set shared reports setup
        Utilities.SharedReportSetup(m_SharedReportSetup, ReportType.SummaryStatisticsV8, p_DistributionDisplayFormat, RiskReportDestinationType.Excel, "", False, RiskExcelReportPlacement.NewWorkbook, p_InputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, Nothing)
        m_SharedReportSetup.MultiSummaryOutputResults = True
    End Sub

    '''<exclude />
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub AddSummaryStatisticsReport(p_SubType As RiskReportSummaryStatisticsSubType, p_DistributionDisplayFormat As RiskDistributionDisplayFormat, Optional p_InputOutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges As Object = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray As Object = Nothing, Optional p_IncludeGraphs As Boolean = True)
        AddSummaryStatisticsReport(p_SubType, p_DistributionDisplayFormat, p_InputOutputSelectionMode, Utilities.ComObjectToRangeArray(p_ArrayOfSelectedRanges), p_IncludeAllSimulations, Utilities.ComObjectToSimIndexArray(p_SelectedSimIndicesArray, p_IncludeAllSimulations), p_IncludeGraphs)
    End Sub

    '''<summary>
    '''Adds a Detailed Report to the multiple report
    '''</summary>
    '''<param name="p_SubType">The report sub-type</param>
    '''<param name="p_InputSelectionMode">Specify the input/output selection mode</param>
    '''<param name="p_ArrayOfSelectedRanges">An array of selected ranges if input/output selection mode is PartialByRanges</param>
    '''<param name="p_IncludeAllSimulations">True to include all simulations, False to populate a list of indices of selected simulations</param>
    '''<param name="p_SelectedSimIndicesArray">An array of selected simulation indices if inputs/outputs selection mode is PartialBySimIndex</param>
    '''<param name="p_DistributionDisplayFormat">A member of the enumeration DistributionDisplayFormat ‑ specifies the format of results displayed in this report</param>
    '''<param name="p_IncludeGraphs">True to include detailed Statistics graphs, False otherwise</param>
    <ComVisible(False)>
    Public Sub AddDetailedStatisticsReport(p_SubType As RiskReportDetailedStatisticsSubType, p_DistributionDisplayFormat As RiskDistributionDisplayFormat, Optional p_InputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges() As Excel.Range = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray() As Integer = Nothing, Optional p_IncludeGraphs As Boolean = True)
        ' Detailed reports pass no overlay and no sensitivity settings. The graphs flag is stored
        ' as given, without being checked against the sub-type.
        CheckInitializeMultipleReports()

        ' check parameters
        m_SharedReportSetup.SubTypeDetails = CheckEnumeration.ReportDetailedStatisticsSubType(p_SubType, "ReportDetailedStatisticsSubType")

        ' if the macro sets a summary report with no graphs or with nonsense mix of sub-type and graphs.  
        m_SharedReportSetup.IncludeGraphsDetails = p_IncludeGraphs

        ' set shared reports setup
        Utilities.SharedReportSetup(m_SharedReportSetup, ReportType.DetailedStatisticsV8, p_DistributionDisplayFormat, RiskReportDestinationType.Excel, "", False, RiskExcelReportPlacement.NewWorkbook, p_InputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, Nothing)
        m_SharedReportSetup.MultiDetailedStatistics = True
    End Sub

    '''<exclude />
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub AddDetailedStatisticsReport(p_SubType As RiskReportDetailedStatisticsSubType, p_DistributionDisplayFormat As RiskDistributionDisplayFormat, Optional p_InputOutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges As Object = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray As Object = Nothing, Optional p_IncludeGraphs As Boolean = True)
        AddDetailedStatisticsReport(p_SubType, p_DistributionDisplayFormat, p_InputOutputSelectionMode, Utilities.ComObjectToRangeArray(p_ArrayOfSelectedRanges), p_IncludeAllSimulations, Utilities.ComObjectToSimIndexArray(p_SelectedSimIndicesArray, p_IncludeAllSimulations), p_IncludeGraphs)
    End Sub

    '''<summary>
    '''Adds a Sensitivity Report to the multiple report
    '''</summary>
    '''<param name="p_SubType">Specify a member of the enumeration ReportSensitivitiesSubType specifying the type of sensitivity analysis</param>
    '''<param name="p_OutputSelectionMode">Specify a member of the enumeration ReportSelectionMode specifying which outputs to include in the report</param>
    '''<param name="p_ArrayOfSelectedRanges">Use this parameter to specify one or more ranges of outputs to be included in the report.</param>
    '''<param name="p_IncludeAllSimulations">True to include all simulations, False to populate a list of indices of selected simulations</param>
    '''<param name="p_SelectedSimIndicesArray">An array of selected simulation indices if inputs/outputs selection mode is PartialBySimIndex</param>
    '''<param name="p_SensitivitySettings">A sensitivity settings object - if null use default sensitivity settings object</param>
    <ComVisible(False)>
    Public Sub AddSensitivityReport(p_SubType As RiskReportSensitivitiesSubType, Optional p_OutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges() As Excel.Range = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray() As Integer = Nothing, Optional p_SensitivitySettings As RiskSensitivitySettings = Nothing)
        ' Sensitivity reports take no display format or overlay parameter, so ProbabilityDensity
        ' and no overlay are passed below.
        CheckInitializeMultipleReports()

        ' check parameters
        m_SharedReportSetup.SubTypeSensitivities = CheckEnumeration.ReportSensitivitiesSubType(p_SubType, "ReportSensitivitiesSubType")

        ' set shared reports setup
        Utilities.SharedReportSetup(m_SharedReportSetup, ReportType.SensitivitiesV8, RiskDistributionDisplayFormat.ProbabilityDensity, RiskReportDestinationType.Excel, "", False, RiskExcelReportPlacement.NewWorkbook, p_OutputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, p_SensitivitySettings)
        m_SharedReportSetup.MultiSensitivities = True
    End Sub

    '''<exclude />
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub AddSensitivityReport(p_SubType As RiskReportSensitivitiesSubType, Optional p_OutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges As Object = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray As Object = Nothing, Optional p_SensitivitySettings As RiskSensitivitySettings = Nothing)
        AddSensitivityReport(p_SubType, p_OutputSelectionMode, Utilities.ComObjectToRangeArray(p_ArrayOfSelectedRanges), p_IncludeAllSimulations, Utilities.ComObjectToSimIndexArray(p_SelectedSimIndicesArray, p_IncludeAllSimulations), p_SensitivitySettings)
    End Sub

    '''<summary>
    '''Adds a Scenario Report to the multiple report
    '''</summary>
    '''<param name="p_SubType">Specify a member of the enumeration ReportScenariosSubtype specifying the type of Scenarios report to generate</param>
    '''<param name="p_OutputSelectionMode">Specify a member of the enumeration ReportSelectionMode specifying which Inputs to include in the report</param>
    '''<param name="p_ArrayOfSelectedRanges">Use this parameter to specify one or more ranges of inputs to be included in the report.</param>
    '''<param name="p_IncludeAllSimulations">True to include all simulations, False to populate a list of indices of selected simulations</param>
    '''<param name="p_SelectedSimIndicesArray">An array of selected simulation indices if inputs/outputs selection mode is PartialBySimIndex</param>
    '''<param name="p_ScenarioDisplayMode">Specify a member of the enumeration ScenariosDisplayMode specifying how to display Scenarios</param>
    '''<param name="p_Scenario1IsPercentile">Specify whether the first scenario is specified by percentiles</param>
    '''<param name="p_Scenario1LowerBound">Specify the lower value of the first scenario, either in percentiles or in the orresponding display format</param>
    '''<param name="p_Scenario1UpperBound">Specify the upper value of the first scenario, either in percentiles or in the corresponding display format</param>
    '''<param name="p_Scenario2IsPercentile">Specify whether the second scenario is specified by percentiles</param>
    '''<param name="p_Scenario2LowerBound">Specify the lower value of the second scenario, either in percentiles or in the corresponding display format</param>
    '''<param name="p_Scenario2UpperBound">Specify the upper value of the second scenario, either in percentiles or in the corresponding display format</param>
    '''<param name="p_Scenario3IsPercentile">Specify whether the third scenario is specified by percentiles</param>
    '''<param name="p_Scenario3LowerBound">Specify the lower value of the third scenario, either in percentiles or in the corresponding display format</param>
    '''<param name="p_Scenario3UpperBound">Specify the upper value of the third scenario, either in percentiles or in the corresponding display format</param>
    <ComVisible(False)>
    Public Sub AddScenarioReport(p_SubType As RiskReportScenariosSubType, Optional p_OutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges() As Excel.Range = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray() As Integer = Nothing,
                    Optional p_ScenarioDisplayMode As RiskScenarioDisplayMode = RiskScenarioDisplayMode.Automatic,
                    Optional p_Scenario1IsPercentile As Boolean = True, Optional p_Scenario1LowerBound As Double = 0.75, Optional p_Scenario1UpperBound As Double = 1,
                    Optional p_Scenario2IsPercentile As Boolean = True, Optional p_Scenario2LowerBound As Double = 0.0, Optional p_Scenario2UpperBound As Double = 0.25,
                    Optional p_Scenario3IsPercentile As Boolean = True, Optional p_Scenario3LowerBound As Double = 0.9, Optional p_Scenario3UpperBound As Double = 1.0)
        ' Scenario reports take no display format parameter, so ProbabilityDensity and no overlay
        ' are passed to the shared setup call.
        CheckInitializeMultipleReports()

        ' check parameters
        Utilities.CheckPercentileParameters(p_Scenario1IsPercentile, p_Scenario1LowerBound, p_Scenario1UpperBound)
        Utilities.CheckPercentileParameters(p_Scenario2IsPercentile, p_Scenario2LowerBound, p_Scenario2UpperBound)
        Utilities.CheckPercentileParameters(p_Scenario3IsPercentile, p_Scenario3LowerBound, p_Scenario3UpperBound)
        ' The sub-type is written only after all three scenarios pass the percentile check. A bad
        ' bound in any scenario therefore leaves the earlier scenario settings in the shared setup
        ' untouched.
        m_SharedReportSetup.SubTypeScenarios = CheckEnumeration.ReportScenariosSubType(p_SubType, "ReportScenariosSubType")
        ' Automatic is resolved here to DisplayRanges. Other members are assigned across
        ' enumeration types, which relies on RiskScenarioDisplayMode and ScenarioDisplayMode
        ' sharing numeric values.
        If p_ScenarioDisplayMode = RiskScenarioDisplayMode.Automatic Then
            m_SharedReportSetup.ScenariosAnalysisSetting.DisplayMode = ScenarioDisplayMode.ActualValues
        Else
            m_SharedReportSetup.ScenariosAnalysisSetting.DisplayMode = p_ScenarioDisplayMode
        End If

        ' The list is replaced, not appended to, so a later AddScenarioReport call overwrites the
        ' earlier scenarios. The report always gets exactly three scenarios; with the defaults
        ' they are 0.75 to 1, 0 to 0.25 and 0.9 to 1.
        Dim l_ScenarioList As New List(Of ScenarioDefinition)
        l_ScenarioList.Add(New ScenarioDefinition(p_Scenario1IsPercentile, p_Scenario1LowerBound, p_Scenario1UpperBound))
        l_ScenarioList.Add(New ScenarioDefinition(p_Scenario2IsPercentile, p_Scenario2LowerBound, p_Scenario2UpperBound))
        l_ScenarioList.Add(New ScenarioDefinition(p_Scenario3IsPercentile, p_Scenario3LowerBound, p_Scenario3UpperBound))
        m_SharedReportSetup.ScenariosAnalysisSetting.Scenarios = l_ScenarioList

        ' set shared reports setup
        Utilities.SharedReportSetup(m_SharedReportSetup, ReportType.ScenariosV8, RiskDistributionDisplayFormat.ProbabilityDensity, RiskReportDestinationType.Excel, "", False, RiskExcelReportPlacement.NewWorkbook, p_OutputSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations, p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, Nothing)
        m_SharedReportSetup.MultiScenarios = True
    End Sub

    '''<exclude />
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub AddScenarioReport(p_SubType As RiskReportScenariosSubType, Optional p_OutputSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges As Object = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray As Object = Nothing,
                    Optional p_ScenarioDisplayMode As RiskScenarioDisplayMode = RiskScenarioDisplayMode.Automatic,
                    Optional p_Scenario1IsPercentile As Boolean = True, Optional p_Scenario1LowerBound As Double = 0.75, Optional p_Scenario1UpperBound As Double = 1,
                    Optional p_Scenario2IsPercentile As Boolean = True, Optional p_Scenario2LowerBound As Double = 0.0, Optional p_Scenario2UpperBound As Double = 0.25,
                    Optional p_Scenario3IsPercentile As Boolean = True, Optional p_Scenario3LowerBound As Double = 0.9, Optional p_Scenario3UpperBound As Double = 1.0)
        AddScenarioReport(p_SubType, p_OutputSelectionMode, Utilities.ComObjectToRangeArray(p_ArrayOfSelectedRanges), p_IncludeAllSimulations, Utilities.ComObjectToSimIndexArray(p_SelectedSimIndicesArray, p_IncludeAllSimulations),
                            p_ScenarioDisplayMode, p_Scenario1IsPercentile, p_Scenario1LowerBound, p_Scenario1UpperBound, p_Scenario2IsPercentile, p_Scenario2LowerBound, p_Scenario2UpperBound,
                            p_Scenario3IsPercentile, p_Scenario3LowerBound, p_Scenario3UpperBound)
    End Sub

    '''<summary>
    '''Adds a Simulation Data Report to the multiple report
    '''</summary>
    '''<param name="p_SimulationDataReportSubType">Specify a member of the enumeration ReportSimulationDataSubType ‑ specifies the sub-type of Simulation Data Report.
    '''</param>
    '''<param name="p_IncludeGraphs">If true, the report will also include graphs.</param>
    '''<param name="p_IncludeFiltersErrorsSummary">If true, the report will include a table of simulation inputs and outputs with filtering options and errors (if any).</param>
    '''<param name="p_SimulationDataSelectionMode">>Specify a member of the enumeration ReportSelectionMode specifying which inputs and outputs to include in the Simulation Data Report.</param>
    '''<param name="p_ArrayOfSelectedRanges">An array of inputs/outputs to include in the Simulation Data Report if ReportSelectionMode.PartialByRanges is specified for the p_SimulationDataSelectionMode parameter. 
    '''</param>
    '''<param name="p_IncludeAllSimulations">A boolean value ‑ specify True if all Simulations are to be included in the report or False if only a specific set of Simulations are to be included.
    '''</param>
    '''<param name="p_SelectedSimIndicesArray">If IncludeAllSimulations is False, this parameter specifies a set of Simulations to be included in the Simulation Data Report.
    '''<tip &gt;The p_SelectedSimIndicesArray parameter accepts an array of integers.
    '''</param>
    <ComVisible(False)>
    Public Sub AddSimulationDataReport(p_SimulationDataReportSubType As RiskReportSimulationDataSubType, p_IncludeGraphs As Boolean, p_IncludeFiltersErrorsSummary As Boolean, Optional p_SimulationDataSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges() As Excel.Range = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray() As Integer = Nothing)

        ' Simulation data reports use the Automatic display format and no sensitivity settings.
        ' The graphs and filters/errors flags are stored directly on the shared setup, so a second
        ' call replaces them.
        CheckInitializeMultipleReports()
        ' check parameters
        m_SharedReportSetup.SubTypeSimulationData = CheckEnumeration.ReportSimulationDataSubtype(p_SimulationDataReportSubType, "ReportSimulationDataSubtype")
        m_SharedReportSetup.SimulationDataIncludeGraphs = p_IncludeGraphs
        m_SharedReportSetup.SimulationDataIncludeFiltersErrorsSummary = p_IncludeFiltersErrorsSummary
        'Set shared report setup for Simulation Data Report.
        Utilities.SharedReportSetup(m_SharedReportSetup, ReportType.SimulationData, RiskDistributionDisplayFormat.Automatic,
                                    RiskReportDestinationType.Excel, "", False, RiskExcelReportPlacement.NewWorkbook,
                                    p_SimulationDataSelectionMode, p_ArrayOfSelectedRanges, p_IncludeAllSimulations,
                                    p_SelectedSimIndicesArray, RiskDistributionSecondaryAxisOverlay.None, Nothing)

        m_SharedReportSetup.MultiSimulationData = True
    End Sub


    '''<exclude />
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub AddSimulationDataReport(p_SimulationDataReportSubType As RiskReportSimulationDataSubType, p_IncludeGraphs As Boolean, p_IncludeFiltersErrorsSummary As Boolean, Optional p_SimulationDataSelectionMode As RiskReportSelectionMode = RiskReportSelectionMode.All, Optional p_ArrayOfSelectedRanges As Object = Nothing, Optional p_IncludeAllSimulations As Boolean = True, Optional p_SelectedSimIndicesArray As Object = Nothing)
        AddSimulationDataReport(p_SimulationDataReportSubType, p_IncludeGraphs, p_IncludeFiltersErrorsSummary, p_SimulationDataSelectionMode, Utilities.ComObjectToRangeArray(p_ArrayOfSelectedRanges), p_IncludeAllSimulations, Utilities.ComObjectToSimIndexArray(p_SelectedSimIndicesArray, p_IncludeAllSimulations))
    End Sub

    ''' <summary>
    ''' Template reports have no options of their own; the inclusion flag alone controls them.
    ''' </summary>
    Public Sub AddTemplateSheetReports()
        CheckInitializeMultipleReports()

        ' At least one template sheet must exist among the known workbooks. The request is
        ' rejected here rather than when the report is created.
        If g_Context.KnownWorkbooks.NumTemplateSheets = 0 Then
            Throw New InvalidOperationException("There is no template sheet available.")
        End If

        m_SharedReportSetup.MultiTemplate = True
    End Sub

    ''' <summary>
    ''' Only the inclusion flag is cleared. The sub-type and other settings written by the earlier
    ''' Add call stay in the shared setup until another Add call overwrites them. Nothing happens
    ''' when no report has been added yet.
    ''' </summary>
    Public Sub RemoveReportType(p_ReportType As RiskReportType)

        If m_SharedReportSetup IsNot Nothing Then
            Select Case p_ReportType
                Case RiskReportType.OutputsReport
                    m_SharedReportSetup.MultiOutputReports = False
                Case RiskReportType.InputsReport
                    m_SharedReportSetup.MultiInputReports = False
                Case RiskReportType.SummaryReport
                    m_SharedReportSetup.MultiSummaryOutputResults = False
                Case RiskReportType.DetailsReport
                    m_SharedReportSetup.MultiDetailedStatistics = False
                Case RiskReportType.SensitivitiesReport
                    m_SharedReportSetup.MultiSensitivities = False
                Case RiskReportType.ScenariosReport
                    m_SharedReportSetup.MultiScenarios = False
                Case RiskReportType.TemplateReport
                    m_SharedReportSetup.MultiTemplate = False
            End Select
        End If

    End Sub

    ''' <summary>
    ''' This method does not create the shared setup. Calling it before any Add method therefore
    ''' fails in the feasibility check with InvalidOperationException.
    ''' </summary>
    Public Function CreateMultipleReport(p_Destination As RiskReportDestinationType, Optional p_ReportFilePath As String = "", Optional p_OpenGeneratedReport As Boolean = False, Optional p_ExcelPlacement As RiskExcelReportPlacement = RiskExcelReportPlacement.NewWorkbook) As String
        Utilities.CheckSimulationResults()

        ValidateMultipleReportsFeasibility(p_Destination)
        Dim l_ReportFilePath As String
        ' The per-report settings were stored by the Add calls. This final call supplies the
        ' caller's destination, file path, open flag and placement, and its return value is the
        ' path handed back to the caller.
        l_ReportFilePath = Utilities.SharedReportSetup(m_SharedReportSetup, ReportType.MultipleV8, RiskDistributionDisplayFormat.Automatic, p_Destination, p_ReportFilePath, p_OpenGeneratedReport, p_ExcelPlacement, RiskReportSelectionMode.All, Nothing, True, Nothing, RiskDistributionSecondaryAxisOverlay.None, Nothing)
        ' Set after the shared setup call, so the report server always receives Multiple, whatever
        ' type the setup held from the last Add call.
        m_SharedReportSetup.ReportType = ReportType.MultipleV8
        ReportServer.OutputReport(g_Context.SimulationResults, m_SharedReportSetup, False)
        Return l_ReportFilePath
    End Function

    ''' <summary>
    ''' Rules: at least one report type must be flagged, and PDF output cannot include template or
    ''' simulation data reports. Missing reports raise InvalidOperationException; PDF conflicts
    ''' raise ArgumentException naming p_Destination.
    ''' </summary>
    Private Sub ValidateMultipleReportsFeasibility(p_Destination As RiskReportDestinationType)
        Dim l_NoReportAddedError As String = "At least one report must be included to the multiple reports."
        Dim l_Format As String = "It's not possible to generate ""{0}"" reports in PDF. This feature is not implemented."

        If m_SharedReportSetup Is Nothing Then
            Throw New InvalidOperationException(l_NoReportAddedError)
        End If

        ' Every inclusion flag set by an Add method must appear in this test. A flag left out
        ' would make a report containing only that type fail validation.
        If Not (m_SharedReportSetup.MultiOutputReports Or
            m_SharedReportSetup.MultiInputReports Or
            m_SharedReportSetup.MultiDetailedStatistics Or
            m_SharedReportSetup.MultiSummaryOutputResults Or
            m_SharedReportSetup.MultiSensitivities Or
            m_SharedReportSetup.MultiScenarios Or
            m_SharedReportSetup.MultiTemplate Or
            m_SharedReportSetup.MultiSimulationData) Then
            Throw New InvalidOperationException(l_NoReportAddedError)
        End If

        ' Excel destinations accept every report type; only PDF is restricted.
        If p_Destination = RiskReportDestinationType.PDF Then
            If m_SharedReportSetup.MultiTemplate Then
                Throw New ArgumentException(String.Format(l_Format, "Template"), "p_Destination")
            End If

            If m_SharedReportSetup.MultiSimulationData Then
                Throw New ArgumentException(String.Format(l_Format, "Simulation Data"), "p_Destination")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reference equality and hashing are kept as inherited, and hidden from COM so the dual
    ''' interface does not expose them.
    ''' </summary>
    <ComVisible(False)>
    Public Overrides Function GetHashCode() As Integer
        Return MyBase.GetHashCode()
    End Function

    <ComVisible(False)>
    Public Overrides Function Equals(obj As Object) As Boolean
        Return MyBase.Equals(obj)
    End Function

    <ComVisible(False)>
    Private Sub CheckInitializeMultipleReports()
        ' The disposed check must come first. Dispose clears m_SharedReportSetup, so without this
        ' check a call after Dispose would quietly build a new setup instead of failing.
        If m_Disposed Then
            Throw New InvalidOperationException("The object is disposed.")
        End If

        ' Simulation results are checked on every Add call, even when the setup already exists.
        Utilities.CheckSimulationResults()
        ' The setup is created once and reused, so every Add call writes into the same object and
        ' report types accumulate until CreateMultipleReport. ReportType.OutputsV8 is only a starting
        ' value; CreateMultipleReport sets Multiple before output.
        If m_SharedReportSetup Is Nothing Then

            ' Create a ReportSetup and use it for customization of reports
            m_SharedReportSetup = New ReportSetup(g_Context, "Multiple report from XDK", ReportType.OutputsV8, m_SourceWorkbook, True)
        End If

    End Sub

    ' variable referring to m_SharedReportSetup. All required reports added to Multiple reports are populated to m_SharedReportSetup
    '''<exclude />
    Private m_SharedReportSetup As ReportSetup = Nothing

    '''<exclude />
    <EditorBrowsable(EditorBrowsableState.Never)>
    Public Sub Dispose()

        ' No items to be picked up by CGC - use normal dispose pattern.
        m_SharedReportSetup = Nothing
        GCUtil.CollectAndRunFinalizers()
        ' Once this is set, every Add method throws InvalidOperationException from
        ' CheckInitializeMultipleReports.
        m_Disposed = True
    End Sub

End Class
