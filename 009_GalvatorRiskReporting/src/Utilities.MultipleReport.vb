' Builds one combined report from whichever report sections are switched on: outputs, inputs,
' summary statistics, detailed statistics, sensitivities, scenarios and simulation data. Each
' section is rendered into its own DXOutputReport and then appended to the caller's report. Before
' it calls a generator, every section points the shared ReportSetup's working fields
' (InputResultsRef, OutputResultsRef, their counts and SelectedSimulations) at that section's own
' selections, so the order of the sections matters. Missing cells, empty simulation selections,
' partial selections and unlicensed calculation methods are gathered as warnings and rendered into
' one extra report, which is appended after all the sections. Last, the entries in
' ReportSetup.ExcelPages are flattened into pipe-separated report parameters and the list is
' cleared.
Option Explicit On
Option Infer Off
Imports System.Runtime.InteropServices
Imports System.Windows.Forms
Imports System.Drawing

Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting

Imports Microsoft.Office.Interop
Imports Excel = Microsoft.Office.Interop.Excel

Partial Public Class Utilities


#Region "Methods"


#Region "Report Creation"

    ''' <summary>
    ''' Every section is appended to p_DXOutputReport, and its sheet parameters are filled at the
    ''' end. The returned Report wraps that same object. p_ReportSetup is written as well as read:
    ''' its working reference lists, counts, SelectedSimulations, ExcelPages and possibly
    ''' MultiTemplate differ after the call.
    ''' </summary>
    Friend Overloads Shared Function MakeMultipleReport(ByRef p_DXOutputReport As DXOutputReport, p_ReportSetup As ReportSetup, p_SimulationResults As SimulationResults,
                                                      p_Context As RiskContext, p_ProgressWindow As ISimpleProgressWindow) As Report

        'If the report is more than one report of multiple types then all reports are added to the same report but on different pages

        Dim RiskAutomaticWarningList As New List(Of AutomaticReportWarningItem)

        ' A blank placeholder for the outputs section. It is replaced only when a generator runs
        ' below. Otherwise it stays blank and is still appended later whenever MultiOutputReports
        ' is set.
        Dim DXOutputsReport As New DXOutputReport(p_ReportSetup, p_Context)

        p_ReportSetup.GetNumberOfMultipleSelected()

        'If the correlation and/or coefficient are not available the related individual report should fail, not the whole multi-report
        Dim IsSpearmanLicensed As Boolean = p_Context.PackFeatureIsLicensed(PackFeature.SpearmanRankCorrelation)
        ' The two licence lookups are done once and reused by the outputs section, which reads
        ' SensitivitySettingsOutputs, and by the sensitivity section, which reads
        ' SensitivitySettings.
        Dim IsPearsonLicensed As Boolean = p_Context.PackFeatureIsLicensed(PackFeature.PearsonProductMomentCorrelation)

        ' These two flags end up True only when the outputs section's chosen method is the
        ' matching correlation and that feature is not licensed. Any other method leaves both
        ' False.
        Dim IsSpearmanRankCorrelation As Boolean = False
        Dim IsPearsonProductMomentCorrelation As Boolean = False

        '***********
        'Note the sensitivity settings for tornado reports are in h those used for sensitivity reports
        '***********

        Select Case p_ReportSetup.SensitivitySettingsOutputs.CalculationMethod
            ' Example: with CorrelationCoefficients chosen and Spearman not licensed,
            ' IsSpearmanRankCorrelation becomes True. The condition below then fails and the
            ' section yields a CalculationMethodNotSupportedWithLicense warning instead of a
            ' report.
            Case SensitivityTornadoFormat.CorrelationCoefficients
                IsSpearmanRankCorrelation = Not IsSpearmanLicensed
            Case SensitivityTornadoFormat.Pearson
                IsPearsonProductMomentCorrelation = Not IsPearsonLicensed
        End Select

        'Outputs reports
        If p_ReportSetup.MultiOutputReports Then
            ' The licence test blocks the whole outputs section for every sub-type, not only
            ' Sensitivity, once the chosen method is unlicensed.
            If p_ReportSetup.OutputResultRefsOutputs.Count > 0 AndAlso Not IsSpearmanRankCorrelation AndAlso Not IsPearsonProductMomentCorrelation Then
                ' The generators read the working fields, not the Outputs-specific lists, so these
                ' assignments have to happen before the Select Case below.
                p_ReportSetup.OutputResultsRef = p_ReportSetup.OutputResultRefsOutputs
                p_ReportSetup.NumberOfOutputs = p_ReportSetup.OutputResultsRef.Count
                p_ReportSetup.SelectedSimulations = p_ReportSetup.SelectedSimulationsOutputs

                ' If no simulation is selected, no generator runs and the placeholder stays blank,
                ' with a SimulationMissing warning filed at 88.
                If p_ReportSetup.SelectedSimulations.Count > 0 Then

                    ' A sub-type that matches no case runs no generator, so the blank placeholder
                    ' from 34 is what gets appended. OverlaySimulations is the only outputs
                    ' generator here that is not given the simulation results.
                    Select Case p_ReportSetup.SubTypeOutputs
                        Case ReportOutputsSubType.Graphs
                            DXOutputsReport = GenerateOutputsLargeGraphsReport(DXOutputsReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportOutputsSubType.LegacyQR
                            DXOutputsReport = GenerateOutputsCompactReport(DXOutputsReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportOutputsSubType.OverlayOutputs
                            DXOutputsReport = GenerateOutputsOverlaidReport(DXOutputsReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportOutputsSubType.OverlaySimulations
                            DXOutputsReport = GenerateOutputsOverlaidSimulationsReport(DXOutputsReport, p_ReportSetup, p_Context, p_ProgressWindow)
                        Case ReportOutputsSubType.SummaryTables
                            DXOutputsReport = GenerateOutputLargeTablesReport(DXOutputsReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportOutputsSubType.Sensitivity
                            DXOutputsReport = GenerateOutputsTornadoTableReport(DXOutputsReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                    End Select

                    ' A non-null list of missing output cells takes priority. At most one of these
                    ' two warnings is filed for the section, and the missing cells travel with the
                    ' warning.
                    If p_ReportSetup.OutputNoOutputCells IsNot Nothing Then
                        RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.OutputsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, p_ReportSetup.OutputNoOutputCells))
                    ElseIf p_ReportSetup.NumberOfOutputs < p_SimulationResults.NumOutputs And p_ReportSetup.SelectedOutputMode = ReportSelectionMode.Selection Then
                        'No Outputs are valid
                        RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.OutputsV8, p_ReportSetup, WarningMessageType.TooManyOutputs, Nothing))
                    End If

                Else
                    ' The generator never ran, so only this warning stands for the outputs section
                    ' in the final report.
                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.OutputsV8, p_ReportSetup, WarningMessageType.SimulationMissing, Nothing))
                End If
            ElseIf IsSpearmanRankCorrelation Or IsPearsonProductMomentCorrelation Then
                ' Reached when the licence test failed, whatever the reference count is. With no
                ' outputs selected and an unlicensed method, only the licence warning is filed,
                ' not InputOutputMissing.
                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.OutputsV8, p_ReportSetup, WarningMessageType.CalculationMethodNotSupportedWithLicense, Nothing))
            Else
                ' No output references and a licensed method: the section is reported as missing
                ' its outputs.
                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.OutputsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
            End If
        End If

        'Inputs Reports
        Dim DXInputsReport As New DXOutputReport(p_ReportSetup, p_Context)
        ' The inputs section has no licence test. It resets only the input-side working fields, so
        ' OutputResultsRef and NumberOfOutputs keep whatever an earlier section assigned.
        If p_ReportSetup.MultiInputReports Then
            ' With no input references, the working fields are left untouched and the
            ' InputOutputMissing warning at 127 is filed.
            If p_ReportSetup.InputResultRefsInputs.Count > 0 Then
                p_ReportSetup.InputResultsRef = p_ReportSetup.InputResultRefsInputs
                p_ReportSetup.NumberOfInputs = p_ReportSetup.InputResultsRef.Count
                p_ReportSetup.SelectedSimulations = p_ReportSetup.SelectedSimulationsInputs

                ' Same guard as the outputs section: no simulations means no generator call and a
                ' SimulationMissing warning.
                If p_ReportSetup.SelectedSimulations.Count > 0 Then
                    Select Case p_ReportSetup.SubTypeInputs
                        Case ReportInputsSubType.GraphAndTable
                            ' Each generator takes the placeholder and returns the report that
                            ' replaces it. An unmatched sub-type leaves the placeholder blank.
                            DXInputsReport = GenerateInputDistributionTableReport(DXInputsReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportInputsSubType.OverlayResults
                            DXInputsReport = GenerateInputsOverlaidReport(DXInputsReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportInputsSubType.OverlaySimulations
                            DXInputsReport = GenerateInputsOverlaidSimulationsReport(DXInputsReport, p_ReportSetup, p_Context, p_ProgressWindow)
                        Case ReportInputsSubType.TimeSeries
                            ' The time-series generator is given neither the simulation results
                            ' nor the context, only the setup and progress window.
                            DXInputsReport = GenerateInputsTimeSeriesReport(DXInputsReport, p_ReportSetup, p_ProgressWindow)
                    End Select

                    ' The missing-cells warning wins over the partial-selection warning, mirroring
                    ' the outputs section.
                    If p_ReportSetup.InputNoInputCells IsNot Nothing Then
                        RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.InputsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, p_ReportSetup.InputNoInputCells))
                    ElseIf p_ReportSetup.NumberOfInputs < p_SimulationResults.NumInputs And p_ReportSetup.SelectedInputMode = ReportSelectionMode.Selection Then
                        'No Inputs are valid
                        RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.InputsV8, p_ReportSetup, WarningMessageType.TooManyInputs, Nothing))
                    End If
                Else
                    ' No simulations selected for the inputs section.
                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.InputsV8, p_ReportSetup, WarningMessageType.SimulationMissing, Nothing))
                End If
            Else
                ' Input references are empty, so no inputs report is generated.
                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.InputsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
            End If
        End If

        'Summary Reports 
        Dim DXSummaryReport As New DXOutputReport(p_ReportSetup, p_Context) 'just done so that generate no output works properly
        ' Unlike the outputs and inputs sections, the summary section assigns all the working
        ' fields before checking anything, so later sections see the Summary lists even if nothing
        ' is generated here.
        If p_ReportSetup.MultiSummaryOutputResults Then
            ' Set when the chosen sub-type has nothing to report. It suppresses the simulation and
            ' partial-selection checks below, so only one warning is filed.
            Dim NoInputOutputDXReport As Boolean = False
            p_ReportSetup.InputResultsRef = p_ReportSetup.InputResultRefsSummary
            p_ReportSetup.NumberOfInputs = p_ReportSetup.InputResultsRef.Count
            p_ReportSetup.OutputResultsRef = p_ReportSetup.OutputResultRefsSummary
            p_ReportSetup.NumberOfOutputs = p_ReportSetup.OutputResultsRef.Count
            p_ReportSetup.SelectedSimulations = p_ReportSetup.SelectedSimulationsSummary

            ' Each sub-type needs its own list to be non-empty. InputsOutputs needs at least one
            ' of the two lists.
            Select Case p_ReportSetup.SubTypeSummary
                Case ReportSummarySubType.Outputs
                    If p_ReportSetup.OutputResultRefsSummary.Count > 0 Then
                        DXSummaryReport = GenerateSummaryOutputsReport(DXSummaryReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                    Else
                        NoInputOutputDXReport = True
                    End If
                Case ReportSummarySubType.Inputs
                    If p_ReportSetup.InputResultRefsSummary.Count > 0 Then
                        DXSummaryReport = GenerateSummaryInputsReport(DXSummaryReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                    Else
                        NoInputOutputDXReport = True
                    End If
                Case ReportSummarySubType.InputsOutputs
                    ' Or evaluates both counts. Example: 0 inputs and 2 outputs still generate a
                    ' combined report.
                    If p_ReportSetup.InputResultRefsSummary.Count > 0 Or p_ReportSetup.OutputResultRefsSummary.Count > 0 Then
                        DXSummaryReport = GenerateSummaryInputsOutputsReport(DXSummaryReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        ' When one side is empty, the combined report is still built, and a
                        ' warning carrying SummaryNoInputOutputCells notes the missing side.
                        If p_ReportSetup.InputResultRefsSummary.Count = 0 Or p_ReportSetup.OutputResultRefsSummary.Count = 0 Then
                            RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SummaryStatisticsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, p_ReportSetup.SummaryNoInputOutputCells))
                        End If
                    Else
                        NoInputOutputDXReport = True
                    End If
            End Select

            ' Nothing was generated, so a single InputOutputMissing warning stands for the
            ' section.
            If NoInputOutputDXReport Then
                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SummaryStatisticsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
            Else
                ' The generator has already run by this point, so an empty simulation selection
                ' here gives both the generated report and a SimulationMissing warning, unlike the
                ' outputs and inputs sections.
                If p_ReportSetup.SelectedSimulations.Count <= 0 Then
                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SummaryStatisticsV8, p_ReportSetup, WarningMessageType.SimulationMissing, Nothing))
                Else 'cehck to see if some, but not all, summary items selected
                    Select Case p_ReportSetup.SubTypeSummary
                        Case ReportSummarySubType.Inputs
                            ' Example: 2 of 4 inputs in Selection mode gives 2 < 4 and a
                            ' TooManyInputs warning.
                            If p_ReportSetup.InputResultRefsSummary.Count < p_SimulationResults.NumInputs And p_ReportSetup.SelectedSummaryMode = ReportSelectionMode.Selection Then
                                'No Inputs are valid
                                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SummaryStatisticsV8, p_ReportSetup, WarningMessageType.TooManyInputs, Nothing))
                            End If
                        ' Same partial-selection check on the output side, again only in Selection
                        ' mode.
                        Case ReportSummarySubType.Outputs
                            If p_ReportSetup.OutputResultRefsSummary.Count < p_SimulationResults.NumOutputs And p_ReportSetup.SelectedSummaryMode = ReportSelectionMode.Selection Then
                                'No Outputs are valid
                                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SummaryStatisticsV8, p_ReportSetup, WarningMessageType.TooManyOutputs, Nothing))
                            End If
                        Case ReportSummarySubType.InputsOutputs
                            ' The combined sub-type is only checked for partial selection in
                            ' Selection mode.
                            If p_ReportSetup.SelectedSummaryMode = ReportSelectionMode.Selection Then
                                ' Example: 2 of 5 outputs and 3 of 4 inputs are both short, so one
                                ' InputOutputMissing warning is filed. With 5 of 5 outputs and 3
                                ' of 4 inputs, the first two tests fail and TooManyInputs is
                                ' filed.
                                If p_ReportSetup.OutputResultRefsSummary.Count < p_SimulationResults.NumOutputs And p_ReportSetup.InputResultRefsSummary.Count < p_SimulationResults.NumInputs Then
                                    'No Inputs or Outputs are valid
                                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SummaryStatisticsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
                                ElseIf p_ReportSetup.OutputResultRefsSummary.Count < p_SimulationResults.NumOutputs Then
                                    ' Only outputs are short. Inputs are fully selected, or the
                                    ' first test would have matched.
                                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SummaryStatisticsV8, p_ReportSetup, WarningMessageType.TooManyOutputs, Nothing))
                                ElseIf p_ReportSetup.InputResultRefsSummary.Count < p_SimulationResults.NumInputs Then
                                    ' Only inputs are short. With 0 inputs, this can be filed in
                                    ' addition to the warning at 158.
                                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SummaryStatisticsV8, p_ReportSetup, WarningMessageType.TooManyInputs, Nothing))
                                End If
                            End If
                    End Select
                End If
            End If

        End If

        'Detail Reports 
        Dim DXDetailReport As New DXOutputReport(p_ReportSetup, p_Context) 'just done so that generate no output works properly
        ' The detailed statistics section follows the same pattern as the summary section, using
        ' the Details lists and SelectedDetailsMode.
        If p_ReportSetup.MultiDetailedStatistics Then
            Dim NoInputOutputDXReport As Boolean = False
            ' All working fields are overwritten before any check, replacing whatever the summary
            ' section left.
            p_ReportSetup.InputResultsRef = p_ReportSetup.InputResultRefsSDetails
            p_ReportSetup.NumberOfInputs = p_ReportSetup.InputResultsRef.Count
            p_ReportSetup.OutputResultsRef = p_ReportSetup.OutputResultRefsDetails
            p_ReportSetup.NumberOfOutputs = p_ReportSetup.OutputResultsRef.Count
            p_ReportSetup.SelectedSimulations = p_ReportSetup.SelectedSimulationsDetails 'This is just the parme 'borrowed'

            ' Each sub-type is guarded by its own list being non-empty. An empty list sets the
            ' flag instead of calling a generator.
            Select Case p_ReportSetup.SubTypeDetails
                Case ReportDetailsSubType.Outputs
                    If p_ReportSetup.OutputResultRefsDetails.Count > 0 Then
                        DXDetailReport = GenerateDetailOutputsReport(DXDetailReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                    Else
                        NoInputOutputDXReport = True
                    End If
                Case ReportDetailsSubType.Inputs
                    If p_ReportSetup.InputResultRefsSDetails.Count > 0 Then
                        DXDetailReport = GenerateDetailInputsReport(DXDetailReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                    Else
                        NoInputOutputDXReport = True
                    End If
                Case ReportDetailsSubType.InputsOutputs
                    ' At least one of the two lists must have entries for the combined detail
                    ' report to be built.
                    If p_ReportSetup.InputResultRefsSDetails.Count > 0 Or p_ReportSetup.OutputResultRefsDetails.Count > 0 Then
                        DXDetailReport = GenerateDetailInputsOutputsReport(DXDetailReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        ' One side is empty: the report is kept and a warning with
                        ' DetailsNoInputOutputCells is added.
                        If p_ReportSetup.InputResultRefsSDetails.Count = 0 Or p_ReportSetup.OutputResultRefsDetails.Count = 0 Then
                            RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.DetailedStatisticsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, p_ReportSetup.DetailsNoInputOutputCells))
                        End If
                    Else
                        NoInputOutputDXReport = True
                    End If
            End Select

            ' One warning only, with the later checks skipped.
            If NoInputOutputDXReport Then
                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.DetailedStatisticsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
            Else
                ' The detail generator has already been called, so an empty simulation selection
                ' adds a warning next to the generated report.
                If p_ReportSetup.SelectedSimulations.Count <= 0 Then
                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.DetailedStatisticsV8, p_ReportSetup, WarningMessageType.SimulationMissing, Nothing))
                Else
                    Select Case p_ReportSetup.SubTypeDetails
                        Case ReportDetailsSubType.Inputs
                            ' Partial input selection counts only in Selection mode. Example: 1 of
                            ' 3 inputs gives TooManyInputs.
                            If p_ReportSetup.InputResultRefsSDetails.Count < p_SimulationResults.NumInputs And p_ReportSetup.SelectedDetailsMode = ReportSelectionMode.Selection Then
                                'No Inputs are valid
                                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.DetailedStatisticsV8, p_ReportSetup, WarningMessageType.TooManyInputs, Nothing))
                            End If
                        Case ReportDetailsSubType.Outputs
                            ' Partial output selection, same rule as for inputs.
                            If p_ReportSetup.OutputResultRefsDetails.Count < p_SimulationResults.NumOutputs And p_ReportSetup.SelectedDetailsMode = ReportSelectionMode.Selection Then
                                'No Outputs are valid
                                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.DetailedStatisticsV8, p_ReportSetup, WarningMessageType.TooManyOutputs, Nothing))
                            End If
                        Case ReportDetailsSubType.InputsOutputs
                            ' Both lists are compared with the simulation's totals, and the checks
                            ' are ordered so that at most one of the three warnings is filed here.
                            If p_ReportSetup.SelectedDetailsMode = ReportSelectionMode.Selection Then
                                ' Both sides short gives the combined InputOutputMissing warning
                                ' rather than two separate ones.
                                If p_ReportSetup.OutputResultRefsDetails.Count < p_SimulationResults.NumOutputs And p_ReportSetup.InputResultRefsSDetails.Count < p_SimulationResults.NumInputs Then
                                    'No Inputs or Outputs are valid
                                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.DetailedStatisticsV8, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
                                ElseIf p_ReportSetup.OutputResultRefsDetails.Count < p_SimulationResults.NumOutputs Then
                                    ' Outputs short, inputs complete.
                                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.DetailedStatisticsV8, p_ReportSetup, WarningMessageType.TooManyOutputs, Nothing))
                                ElseIf p_ReportSetup.InputResultRefsSDetails.Count < p_SimulationResults.NumInputs Then
                                    ' Inputs short, outputs complete.
                                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.DetailedStatisticsV8, p_ReportSetup, WarningMessageType.TooManyInputs, Nothing))
                                End If
                            End If
                    End Select
                End If
            End If

        End If

        'Sensitivity reports 
        Dim DXSensitivityReport As New DXOutputReport(p_ReportSetup, p_Context)
        ' True only when the sensitivity section's own method (SensitivitySettings, not
        ' SensitivitySettingsOutputs) is a correlation whose feature is not licensed, so the
        ' outputs and sensitivity sections can block independently.
        Dim IsSensTornadoOrScatter As Boolean = False

        ' Example: the Pearson method with Pearson unlicensed sets the flag, which stops every
        ' sensitivity sub-type at 285.
        Select Case p_ReportSetup.SensitivitySettings.CalculationMethod
            Case SensitivityTornadoFormat.CorrelationCoefficients
                IsSensTornadoOrScatter = Not IsSpearmanLicensed
            Case SensitivityTornadoFormat.Pearson
                IsSensTornadoOrScatter = Not IsPearsonLicensed
        End Select

        ' Working fields are reassigned before the checks, like the summary and detail sections.
        If p_ReportSetup.MultiSensitivities Then
            p_ReportSetup.InputResultsRef = p_ReportSetup.InputResultRefsSensitivity
            p_ReportSetup.NumberOfInputs = p_ReportSetup.InputResultsRef.Count
            p_ReportSetup.OutputResultsRef = p_ReportSetup.OutputResultRefsSensitivity
            p_ReportSetup.NumberOfOutputs = p_ReportSetup.OutputResultsRef.Count
            p_ReportSetup.SelectedSimulations = p_ReportSetup.SelectedSimulationsSensitivities

            ' Output references are required. Input references are assigned but not checked here.
            If p_ReportSetup.OutputResultRefsSensitivity.Count > 0 AndAlso Not IsSensTornadoOrScatter Then
                ' Simulations are checked before any generator runs, so an empty selection leaves
                ' the placeholder blank.
                If p_ReportSetup.SelectedSimulations.Count > 0 Then
                    ' An unmatched sub-type leaves DXSensitivityReport as the blank instance
                    ' created above.
                    Select Case p_ReportSetup.SubTypeSensitivities
                        Case ReportSensitivitiesSubType.SensitivityAndGraph
                            DXSensitivityReport = GenerateSensitivityGraphTableReport(DXSensitivityReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportSensitivitiesSubType.Sensitivity
                            DXSensitivityReport = GenerateSensitivityTableReport(DXSensitivityReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportSensitivitiesSubType.SensitivityScatters
                            DXSensitivityReport = GenerateSensitivityScattersReport(DXSensitivityReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                    End Select
                    ' The missing-cells warning takes priority over the partial-selection warning.
                    If p_ReportSetup.SensitivityNoOutputCells IsNot Nothing Then
                        RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SensitivitiesV8, p_ReportSetup, WarningMessageType.InputOutputMissing, p_ReportSetup.SensitivityNoOutputCells))
                    ElseIf p_ReportSetup.OutputResultRefsSensitivity.Count < p_SimulationResults.NumOutputs And p_ReportSetup.SelectedSensitivityMode = ReportSelectionMode.Selection Then
                        'No Outputs are valid
                        RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SensitivitiesV8, p_ReportSetup, WarningMessageType.TooManyOutputs, Nothing))
                    End If
                Else
                    ' No simulations: only a SimulationMissing warning for the sensitivity
                    ' section.
                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SensitivitiesV8, p_ReportSetup, WarningMessageType.SimulationMissing, Nothing))
                End If
            ElseIf IsSensTornadoOrScatter Then
                ' Reached whenever the licence flag is set, even if output references exist.
                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SensitivitiesV8, p_ReportSetup, WarningMessageType.CalculationMethodNotSupportedWithLicense, Nothing))
            Else
                ' Licensed method but no output references.
                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SensitivitiesV8, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
            End If
        End If

        'Scenario reports 
        Dim DXScenarioReport As New DXOutputReport(p_ReportSetup, p_Context)
        ' The scenario section has no licence test. Like the sensitivity section, it requires only
        ' output references and checks simulations before generating.
        If p_ReportSetup.MultiScenarios Then
            p_ReportSetup.InputResultsRef = p_ReportSetup.InputResultRefsScenarios
            p_ReportSetup.NumberOfInputs = p_ReportSetup.InputResultsRef.Count
            p_ReportSetup.OutputResultsRef = p_ReportSetup.OutputResultRefsScenarios
            p_ReportSetup.NumberOfOutputs = p_ReportSetup.OutputResultsRef.Count
            p_ReportSetup.SelectedSimulations = p_ReportSetup.SelectedSimulationsScenarios

            ' Input references were assigned above but do not gate this section.
            If p_ReportSetup.OutputResultRefsScenarios.Count > 0 Then
                If p_ReportSetup.SelectedSimulations.Count > 0 Then
                    ' An unmatched sub-type keeps the blank placeholder.
                    Select Case p_ReportSetup.SubTypeScenarios
                        Case ReportScenariosSubType.Scenarios
                            DXScenarioReport = GenerateScenariosTableReport(DXScenarioReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportScenariosSubType.ScenariosScatters
                            DXScenarioReport = GenerateScenariosScatterReport(DXScenarioReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        Case ReportScenariosSubType.ScenariosAndGraph
                            DXScenarioReport = GenerateScenariosGraphTableReport(DXScenarioReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                    End Select
                    ' Same priority as the other single-list sections: missing cells first, then
                    ' partial selection.
                    If p_ReportSetup.ScenarioNoOutputCells IsNot Nothing Then
                        RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.ScenariosV8, p_ReportSetup, WarningMessageType.InputOutputMissing, p_ReportSetup.ScenarioNoOutputCells))
                    ElseIf p_ReportSetup.OutputResultRefsScenarios.Count < p_SimulationResults.NumOutputs And p_ReportSetup.SelectedScenariosMode = ReportSelectionMode.Selection Then
                        'No Outputs are valid
                        RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.ScenariosV8, p_ReportSetup, WarningMessageType.TooManyOutputs, Nothing))
                    End If
                Else
                    ' No simulations: no scenario generator call.
                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.ScenariosV8, p_ReportSetup, WarningMessageType.SimulationMissing, Nothing))
                End If
            Else
                ' Scenario output references are empty.
                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.ScenariosV8, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
            End If

        End If

        'Simulation Data reports 
        Dim DxSmltnDataReport As New DXOutputReport(p_ReportSetup, p_Context)
        ' The simulation data section mirrors the summary section, using the SimulationData lists
        ' and SelectedSimulationDataMode.
        If p_ReportSetup.MultiSimulationData Then
            Dim NoInputOutputDXReport As Boolean = False
            ' These lists have their own names (SimulationDataInputResultsRef and
            ' SimulationDataOutputResultsRef) but feed the same working fields.
            p_ReportSetup.InputResultsRef = p_ReportSetup.SimulationDataInputResultsRef
            p_ReportSetup.NumberOfInputs = p_ReportSetup.InputResultsRef.Count
            p_ReportSetup.OutputResultsRef = p_ReportSetup.SimulationDataOutputResultsRef
            p_ReportSetup.NumberOfOutputs = p_ReportSetup.OutputResultsRef.Count
            p_ReportSetup.SelectedSimulations = p_ReportSetup.SelectedSimulationsSimulationData

            ' An empty list for the chosen sub-type sets the flag instead of generating.
            Select Case p_ReportSetup.SubTypeSimulationData
                Case ReportSimulationDataSubType.Inputs
                    If p_ReportSetup.SimulationDataInputResultsRef.Count > 0 Then
                        DxSmltnDataReport = GenerateSimulationDataInputsReport(DxSmltnDataReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                    Else
                        NoInputOutputDXReport = True
                    End If
                Case ReportSimulationDataSubType.Outputs
                    If p_ReportSetup.SimulationDataOutputResultsRef.Count > 0 Then
                        DxSmltnDataReport = GenerateSimulationDataOutputsReport(DxSmltnDataReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                    Else
                        NoInputOutputDXReport = True
                    End If
                Case ReportSimulationDataSubType.InputsOutputs
                    ' At least one non-empty list allows the combined report. Example: 4 outputs
                    ' and 0 inputs still build it.
                    If p_ReportSetup.SimulationDataOutputResultsRef.Count > 0 Or p_ReportSetup.SimulationDataInputResultsRef.Count > 0 Then
                        DxSmltnDataReport = GenerateSimulationDataOutputsInputsReport(DxSmltnDataReport, p_ReportSetup, p_SimulationResults, p_Context, p_ProgressWindow)
                        ' One side empty: the report is kept and a warning with
                        ' SimulationDataNoInputOutputCells is added.
                        If p_ReportSetup.SimulationDataOutputResultsRef.Count = 0 Or p_ReportSetup.SimulationDataInputResultsRef.Count = 0 Then
                            RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SimulationData, p_ReportSetup, WarningMessageType.InputOutputMissing, p_ReportSetup.SimulationDataNoInputOutputCells))
                        End If
                    Else
                        NoInputOutputDXReport = True
                    End If
            End Select

            ' Nothing was generated, so one warning stands for the section.
            If NoInputOutputDXReport Then
                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SimulationData, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
            Else
                ' The generator already ran, so an empty simulation selection adds a warning next
                ' to the report.
                If p_ReportSetup.SelectedSimulations.Count <= 0 Then
                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SimulationData, p_ReportSetup, WarningMessageType.SimulationMissing, Nothing))
                Else
                    Select Case p_ReportSetup.SubTypeSimulationData
                        Case ReportSimulationDataSubType.Inputs
                            ' Partial input selection, only in Selection mode.
                            If p_ReportSetup.SimulationDataInputResultsRef.Count < p_SimulationResults.NumInputs And p_ReportSetup.SelectedSimulationDataMode = ReportSelectionMode.Selection Then
                                'No Inputs are valid
                                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SimulationData, p_ReportSetup, WarningMessageType.TooManyInputs, Nothing))
                            End If
                        Case ReportSimulationDataSubType.Outputs
                            ' Partial output selection, only in Selection mode.
                            If p_ReportSetup.SimulationDataOutputResultsRef.Count < p_SimulationResults.NumOutputs And p_ReportSetup.SelectedSimulationDataMode = ReportSelectionMode.Selection Then
                                'No Outputs are valid
                                RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SimulationData, p_ReportSetup, WarningMessageType.TooManyOutputs, Nothing))
                            End If
                        Case ReportSimulationDataSubType.InputsOutputs
                            ' Combined checks are limited to Selection mode.
                            If p_ReportSetup.SelectedSimulationDataMode = ReportSelectionMode.Selection Then
                                ' Both sides short collapse into one InputOutputMissing warning.
                                If p_ReportSetup.SimulationDataOutputResultsRef.Count < p_SimulationResults.NumOutputs And p_ReportSetup.SimulationDataInputResultsRef.Count < p_SimulationResults.NumInputs Then
                                    'No Inputs or Outputs are valid
                                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SimulationData, p_ReportSetup, WarningMessageType.InputOutputMissing, Nothing))
                                ElseIf p_ReportSetup.SimulationDataOutputResultsRef.Count < p_SimulationResults.NumOutputs Then
                                    ' Outputs short, inputs complete.
                                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SimulationData, p_ReportSetup, WarningMessageType.TooManyOutputs, Nothing))
                                ElseIf p_ReportSetup.SimulationDataInputResultsRef.Count < p_SimulationResults.NumInputs Then
                                    ' Inputs short, outputs complete.
                                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SimulationData, p_ReportSetup, WarningMessageType.TooManyInputs, Nothing))
                                End If
                            End If
                    End Select
                End If
            End If

        End If

        'Mutliple excel templates
        If p_ReportSetup.MultiTemplate And p_ReportSetup.ReportDestination = ReportDestinationType.ExcelTemplate Then
            ' Without the Reporting feature, MultiTemplate is switched off whether or not reports
            ' are generated automatically. Only the warning depends on
            ' AutomaticallyGenerateReports.
            If Not p_Context.PackFeatureIsLicensed(PackFeature.Reporting) Then
                If p_ReportSetup.AutomaticallyGenerateReports Then
                    ' Template warnings are filed under ReportType.TemplateSheetV8, whatever sections were
                    ' selected.
                    RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SensitivitiesV8, p_ReportSetup, WarningMessageType.TemplatesNotAvailableDueToLicense, Nothing))
                End If
                ' Later code that reads MultiTemplate sees it cleared for the rest of this run.
                p_ReportSetup.MultiTemplate = False
            ElseIf p_ReportSetup.SourceWorkbook.ProtectStructure Then 'this doesn't rely on the HasRiskInternal Flag
                ' Set by the first worksheet whose name starts with "RiskTemplate_" and that is
                ' hidden or very hidden, meaning anything other than xlSheetVisible.
                Dim IvisibleSheets As Boolean = False
                ' Enumerates every worksheet of the source workbook through Excel interop.
                For Each Sheet As Excel.Worksheet In p_ReportSetup.SourceWorkbook.Worksheets
                    ' And evaluates both parts, so Visible is read for every sheet, not only the
                    ' matching ones.
                    If Sheet.Name.StartsWith("RiskTemplate_") And Sheet.Visible <> Excel.XlSheetVisibility.xlSheetVisible Then
                        IvisibleSheets = True
                        ' One hidden template sheet is enough, so the scan stops there.
                        Exit For
                    End If
                Next Sheet
                ' Hidden template sheets in a protected workbook are handled only when reports are
                ' generated automatically.
                If IvisibleSheets Then
                    ' When reports are not generated automatically, hidden template sheets add no
                    ' warning and leave MultiTemplate as it was.
                    If p_ReportSetup.AutomaticallyGenerateReports Then
                        RiskAutomaticWarningList.Add(New AutomaticReportWarningItem(ReportType.SensitivitiesV8, p_ReportSetup, WarningMessageType.TemplatesNotAvailableDueToLicense, Nothing))
                        ' Templates are switched off for this run along with the warning.
                        p_ReportSetup.MultiTemplate = False
                    End If
                End If
            End If
        End If

        ' Stays Nothing when no section raised a warning, and in that case no warning page is
        ' appended.
        Dim WarningInputOutputDXReport As DXOutputReport = Nothing
        If RiskAutomaticWarningList.Count > 0 Then
            ' Every collected warning, from all sections and the template checks, is rendered into
            ' one report here. It is appended last, after the sections.
            WarningInputOutputDXReport = GenerateEmptyReport(RiskAutomaticWarningList, p_ReportSetup)
        End If

        'Add all the reports into the output report
        Dim DXOutputReportsHaveBeenAdded As Boolean = False
        ' Sections are appended in a fixed order: outputs, inputs, summary, details,
        ' sensitivities, scenarios, simulation data. Each is gated only by its Multi flag, so a
        ' section that failed its checks still contributes its blank placeholder.
        If p_ReportSetup.MultiOutputReports Then
            ' The same DXOutputReportsHaveBeenAdded variable is handed to every
            ' AddReportToMainReport call below.
            AddReportToMainReport(p_DXOutputReport, p_ReportSetup, DXOutputsReport, DXOutputReportsHaveBeenAdded)
        End If
        ' Inputs come after outputs whenever both are selected.
        If p_ReportSetup.MultiInputReports Then
            AddReportToMainReport(p_DXOutputReport, p_ReportSetup, DXInputsReport, DXOutputReportsHaveBeenAdded)
        End If
        ' A summary section that produced only warnings still appends its blank placeholder.
        If p_ReportSetup.MultiSummaryOutputResults Then
            AddReportToMainReport(p_DXOutputReport, p_ReportSetup, DXSummaryReport, DXOutputReportsHaveBeenAdded)
        End If
        ' Detailed statistics follow the summary.
        If p_ReportSetup.MultiDetailedStatistics Then
            AddReportToMainReport(p_DXOutputReport, p_ReportSetup, DXDetailReport, DXOutputReportsHaveBeenAdded)
        End If
        ' The sensitivity report, or its blank placeholder when the licence or simulation checks
        ' stopped it.
        If p_ReportSetup.MultiSensitivities Then
            AddReportToMainReport(p_DXOutputReport, p_ReportSetup, DXSensitivityReport, DXOutputReportsHaveBeenAdded)
        End If
        ' The scenario report, or its placeholder.
        If p_ReportSetup.MultiScenarios Then
            AddReportToMainReport(p_DXOutputReport, p_ReportSetup, DXScenarioReport, DXOutputReportsHaveBeenAdded)
        End If
        ' Simulation data is the last section before the warnings.
        If p_ReportSetup.MultiSimulationData Then
            AddReportToMainReport(p_DXOutputReport, p_ReportSetup, DxSmltnDataReport, DXOutputReportsHaveBeenAdded)
        End If

        ' Both conditions hold together whenever the list is non-empty, since the warning report
        ' was built from that same list at 441.
        If RiskAutomaticWarningList.Count > 0 And WarningInputOutputDXReport IsNot Nothing Then
            AddReportToMainReport(p_DXOutputReport, p_ReportSetup, WarningInputOutputDXReport, DXOutputReportsHaveBeenAdded)
        End If

        ' The five strings below are built from the same ExcelPages list in the same order, so the
        ' nth field of each describes the same sheet. Example: two pages named Out and In give
        ' "Out|In".
        Dim TheSheetNames As String = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.ExcelSheetName))
        ' Booleans become "True" or "False". Example: a landscape first page and a portrait second
        ' page give "True|False".
        Dim TheSheetOrientation As String = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.ExcelSheetIsLandscape.ToString))
        ' Per-page flag, joined in the same page order as the sheet names.
        Dim TheRequirePostDevExUpdate As String = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.RequirePostDevExUpdate.ToString))
        ' Per-page simulation index as text. Example: "0|1" for two pages from different
        ' simulations.
        Dim TheSimulationIndex As String = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.SimulationIndex.ToString))
        ' Per-page flag that marks output report pages.
        Dim TheIsOutputReport As String = String.Join("|", p_ReportSetup.ExcelPages.Select(Function(x) x.IsOutputReport.ToString))

        ' The flattened lists are stored as named parameters on the caller's report, so each
        ' page's settings travel with the report itself.
        p_DXOutputReport.Parameters("ReportSheetName").Value = TheSheetNames
        p_DXOutputReport.Parameters("ReportSheetOrientation").Value = TheSheetOrientation
        p_DXOutputReport.Parameters("ReportRequiresPostDevExUpdate").Value = TheRequirePostDevExUpdate
        p_DXOutputReport.Parameters("ReportSheetSimulationIndex").Value = TheSimulationIndex
        p_DXOutputReport.Parameters("IsOutputReport").Value = TheIsOutputReport
        ' Clearing prevents these pages from being carried into the next report built from the
        ' same setup.
        p_ReportSetup.ExcelPages.Clear()

        ' Wraps the caller's report, which now holds every appended section, the warning page and
        ' the sheet parameters.
        Return New Report(p_DXOutputReport)

    End Function


#End Region 'Report creation


#End Region


End Class
