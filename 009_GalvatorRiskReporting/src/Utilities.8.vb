#Region "Imports"
Imports System.Runtime.InteropServices
Imports DevExpress.Pdf.Native
Imports DevExpress.XtraExport.Helpers
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.Shell
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native.Excel
Imports Galvator.DT.Native.NativePInvoke
Imports Galvator.DT.Reporting
Imports Galvator.DT.Reporting.Elements
Imports Galvator.DT.Simulation
Imports Galvator.Risk.Main
Imports Galvator.Risk.Schedule
#End Region

Partial Public Class Utilities
    ''' <summary>
    ''' Checks each report kind whose Multi flag is set, in a fixed order: output graphs, input
    ''' graphs, summary, details, sensitivities, scenarios, then simulation data. It stops at
    ''' the first kind that yields a message and returns False, so later kinds are not checked.
    ''' If no kind produces a message, p_ErrorString keeps whatever the caller passed in.
    ''' </summary>
    Public Shared Function ValidateMultipleExcelRanges(ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByRef p_ErrorString As String, Optional ByVal p_ParentForm As System.Windows.Forms.Form = Nothing) As Boolean

        'Make sure that NumberOfSimulations is accurate for the current SimulationResults
        If p_ReportSetup.HasSimulationResults Then
            ' With results present, the completed count is used because a run can stop early.
            ' For example, 1000 planned runs with 640 completed gives 640. Without results,
            ' the planned count from the settings is used.
            p_ReportSetup.NumberOfSimulations = p_SimulationResults.NumCompletedSimulations
        Else
            p_ReportSetup.NumberOfSimulations = p_ReportSetup.SimulationSettings.NumSimulations
        End If

        ' Only the simulation-data block sets this. If SubTypeSimulationData matches none of
        ' the cases there, it keeps the enum's default value.
        Dim oInputOutput As SelectionInputOutputType

        'outputs
        If p_ReportSetup.MultiOutputReports Then
            ' Each report kind reads its own selection. Output graphs use the ScaleGraphs
            ' selection.
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.ScaleGraphs)
            Dim oRROutputs As New ReportRange(aRange, ReportRangeStatus.Other, p_ReportSetup.SelectedOutputMode, ReportType.ScaleGraphs)
            ' Or evaluates both sides, so ValidateReasonableRange runs even in RangeAndAll
            ' mode. RangeAndAll goes on to counting whatever that call returns. When the call
            ' returns False in any other mode, this block is skipped: this kind adds no
            ' message and does not stop the remaining checks.
            If ValidateReasonableRange(oRROutputs, p_ReportSetup.Context, ReportType.ScaleGraphs) Or
                oRROutputs.SelectionMode = ReportSelectionMode.RangeAndAll Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsOutputs As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsOutputs
                    Dim oInputResultRefsOutputs As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsOutputs
                    Dim iNumberOfOutputs As Integer = oRROutputs.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRROutputs.NumberOfInputs

                    ' The helper works on local copies of the counts and reference lists.
                    ' These are written back to the range and the setup before
                    ' ErrorStringFromStatus runs, so the message check sees the recounted
                    ' inputs and outputs.
                    GetOutputsAndInputsForRangeOrAll(oRROutputs, iNumCompletedSimulations, oOutputResultRefsOutputs,
                                                           oInputResultRefsOutputs, iNumberOfOutputs, iNumberOfInputs,
                                                           p_ReportSetup, ReportType.ScaleGraphs)
                    oRROutputs.NumberOfInputs = iNumberOfInputs
                    oRROutputs.NumberOfOutputs = iNumberOfOutputs
                    ' The recounted lists are stored back on the setup, each under the
                    ' properties for this report kind.
                    p_ReportSetup.InputResultRefsOutputs = oInputResultRefsOutputs
                    p_ReportSetup.OutputResultRefsOutputs = oOutputResultRefsOutputs
                End If
                ' Without simulation results this check uses the counts the ReportRange
                ' constructor produced from the selection.
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRROutputs, ReportType.ScaleGraphs)
                If p_ErrorString <> String.Empty Then
                    ' The message is shown only when a parent form is given, but the caller
                    ' always gets it through p_ErrorString.
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'inputs
        If p_ReportSetup.MultiInputReports Then
            ' Input graphs use the TornadoGraphs selection. ErrorStringFromStatus checks
            ' inputs only for this type, whatever the SelectionType.
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.TornadoGraphs)
            Dim oRRInputs As New ReportRange(aRange, ReportRangeStatus.Other, p_ReportSetup.SelectedInputMode, ReportType.TornadoGraphs)
            If ValidateReasonableRange(oRRInputs, p_ReportSetup.Context, ReportType.TornadoGraphs) Or
                oRRInputs.SelectionMode = ReportSelectionMode.RangeAndAll Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsInputs As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsInputs
                    Dim oInputResultRefsInputs As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsInputs
                    Dim iNumberOfOutputs As Integer = oRRInputs.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRInputs.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRInputs, iNumCompletedSimulations, oOutputResultRefsInputs,
                                                           oInputResultRefsInputs, iNumberOfOutputs, iNumberOfInputs,
                                                            p_ReportSetup, ReportType.TornadoGraphs)
                    oRRInputs.NumberOfOutputs = iNumberOfOutputs
                    oRRInputs.NumberOfInputs = iNumberOfInputs
                    p_ReportSetup.OutputResultRefsInputs = oOutputResultRefsInputs
                    p_ReportSetup.InputResultRefsInputs = oInputResultRefsInputs
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRInputs, ReportType.TornadoGraphs)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'summary of simulation results
        If p_ReportSetup.MultiSummaryOutputResults Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.SummaryStatistics)
            Dim oRRSummary As New ReportRange(aRange, ReportRangeStatus.Other, p_ReportSetup.SelectedSummaryMode, ReportType.SummaryStatistics)
            ' Correlation is validated like All, so it needs inputs or outputs. If the subtype
            ' matches no case, SelectionType keeps the value the constructor gave it.
            Select Case p_ReportSetup.SubTypeSummary
                Case ReportSummarySubType.Inputs
                    oRRSummary.SelectionType = SelectionInputOutputType.Input
                Case ReportSummarySubType.Outputs
                    oRRSummary.SelectionType = SelectionInputOutputType.Output
                Case ReportSummarySubType.All, ReportSummarySubType.Correlation
                    oRRSummary.SelectionType = SelectionInputOutputType.InputOutput
            End Select
            If ValidateReasonableRange(oRRSummary, p_ReportSetup.Context, ReportType.SummaryStatistics) Or
                oRRSummary.SelectionMode = ReportSelectionMode.RangeAndAll Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsSummary As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsSummary
                    Dim oInputResultRefsSummary As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsSummary
                    Dim iNumberOfOutputs As Integer = oRRSummary.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRSummary.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRSummary, iNumCompletedSimulations, oOutputResultRefsSummary,
                                                           oInputResultRefsSummary, iNumberOfOutputs, iNumberOfInputs,
                                                            p_ReportSetup, ReportType.SummaryStatistics)
                    oRRSummary.NumberOfInputs = iNumberOfInputs
                    oRRSummary.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.InputResultRefsSummary = oInputResultRefsSummary
                    p_ReportSetup.OutputResultRefsSummary = oOutputResultRefsSummary
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRSummary, ReportType.SummaryStatistics)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'detailed statistics 
        If p_ReportSetup.MultiDetailedStatistics Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.DetailedStatistics)
            Dim oRRDetails As New ReportRange(aRange, ReportRangeStatus.Other, p_ReportSetup.SelectedDetailsMode, ReportType.DetailedStatistics)
            Select Case p_ReportSetup.SubTypeDetails
                Case ReportDetailsSubType.Inputs
                    oRRDetails.SelectionType = SelectionInputOutputType.Input
                Case ReportDetailsSubType.Outputs
                    oRRDetails.SelectionType = SelectionInputOutputType.Output
                Case ReportDetailsSubType.All, ReportDetailsSubType.Correlation
                    oRRDetails.SelectionType = SelectionInputOutputType.InputOutput
            End Select
            If ValidateReasonableRange(oRRDetails, p_ReportSetup.Context, ReportType.DetailedStatistics) Or
                oRRDetails.SelectionMode = ReportSelectionMode.RangeAndAll Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsDetails As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsDetails
                    Dim oInputResultRefsSDetails As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsSDetails
                    Dim iNumberOfOutputs As Integer = oRRDetails.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRDetails.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRDetails, iNumCompletedSimulations, oOutputResultRefsDetails,
                                                           oInputResultRefsSDetails, iNumberOfOutputs, iNumberOfInputs,
                                                            p_ReportSetup, ReportType.DetailedStatistics)
                    oRRDetails.NumberOfInputs = iNumberOfInputs
                    oRRDetails.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.InputResultRefsSDetails = oInputResultRefsSDetails
                    p_ReportSetup.OutputResultRefsDetails = oOutputResultRefsDetails
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRDetails, ReportType.DetailedStatistics)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'sensitivities
        If p_ReportSetup.MultiSensitivities Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.Sensitivities)
            Dim oRRSensitivity As New ReportRange(aRange, ReportRangeStatus.Other, p_ReportSetup.SelectedSensitivityMode, ReportType.Sensitivities)
            ' Sensitivities are always validated against outputs, so a range holding only
            ' inputs yields the no-output message.
            oRRSensitivity.SelectionType = SelectionInputOutputType.Output
            If ValidateReasonableRange(oRRSensitivity, p_ReportSetup.Context, ReportType.Sensitivities) Or
                oRRSensitivity.SelectionMode = ReportSelectionMode.RangeAndAll Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsSensitivity As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsSensitivity
                    Dim oInputResultRefsSensitivity As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsSensitivity
                    Dim iNumberOfOutputs As Integer = oRRSensitivity.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRSensitivity.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRSensitivity, iNumCompletedSimulations, oOutputResultRefsSensitivity,
                                                           oInputResultRefsSensitivity, iNumberOfOutputs, iNumberOfInputs,
                                                           p_ReportSetup, ReportType.Sensitivities)
                    oRRSensitivity.NumberOfInputs = iNumberOfInputs
                    oRRSensitivity.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.InputResultRefsSensitivity = oInputResultRefsSensitivity
                    p_ReportSetup.OutputResultRefsSensitivity = oOutputResultRefsSensitivity
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRSensitivity, ReportType.Sensitivities)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'saved scenarios
        If p_ReportSetup.MultiScenarios Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.Scenarios)
            Dim oRRScenarios As New ReportRange(aRange, ReportRangeStatus.Other, p_ReportSetup.SelectedScenariosMode, ReportType.Scenarios)
            ' Scenarios are also validated as outputs only.
            oRRScenarios.SelectionType = SelectionInputOutputType.Output
            If ValidateReasonableRange(oRRScenarios, p_ReportSetup.Context, ReportType.Scenarios) Or
                oRRScenarios.SelectionMode = ReportSelectionMode.RangeAndAll Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsScenarios As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsScenarios
                    Dim oInputResultRefsScenarios As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsScenarios
                    Dim iNumberOfOutputs As Integer = oRRScenarios.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRScenarios.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRScenarios, iNumCompletedSimulations, oOutputResultRefsScenarios,
                                                           oInputResultRefsScenarios, iNumberOfOutputs, iNumberOfInputs,
                                                           p_ReportSetup, ReportType.Scenarios)
                    oRRScenarios.NumberOfInputs = iNumberOfInputs
                    oRRScenarios.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.InputResultRefsScenarios = oInputResultRefsScenarios
                    p_ReportSetup.OutputResultRefsScenarios = oOutputResultRefsScenarios
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRScenarios, ReportType.Scenarios)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'simulation data
        If p_ReportSetup.MultiSimulationData Then
            ' Simulation data is selected and validated under the Scatters report type.
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.Scatters)
            Dim oRRSimulationData As New ReportRange(aRange, ReportRangeStatus.Other, p_ReportSetup.SelectedSimulationDataMode, ReportType.Scatters)
            Select Case p_ReportSetup.SubTypeSimulationData
                Case ReportSimulationDataSubType.Inputs
                    oInputOutput = SelectionInputOutputType.Input
                Case ReportSimulationDataSubType.Outputs
                    oInputOutput = SelectionInputOutputType.Output
                Case ReportSimulationDataSubType.Both
                    oInputOutput = SelectionInputOutputType.InputOutput
            End Select
            oRRSimulationData.SelectionType = oInputOutput
            If ValidateReasonableRange(oRRSimulationData, p_ReportSetup.Context, ReportType.Scatters) Or
                oRRSimulationData.SelectionMode = ReportSelectionMode.RangeAndAll Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsSimulationData As List(Of SimulatedResultReference) = p_ReportSetup.SimulationDataOutputResultsRef
                    Dim oInputResultRefsSimulationData As List(Of SimulatedResultReference) = p_ReportSetup.SimulationDataInputResultsRef
                    Dim iNumberOfOutputs As Integer = oRRSimulationData.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRSimulationData.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRSimulationData, iNumCompletedSimulations, oOutputResultRefsSimulationData,
                                                           oInputResultRefsSimulationData, iNumberOfOutputs, iNumberOfInputs,
                                                           p_ReportSetup, ReportType.Scatters)
                    oRRSimulationData.NumberOfInputs = iNumberOfInputs
                    oRRSimulationData.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.SimulationDataInputResultsRef = oInputResultRefsSimulationData
                    p_ReportSetup.SimulationDataOutputResultsRef = oOutputResultRefsSimulationData
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRSimulationData, ReportType.Scatters)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        Return True

    End Function

    Public Shared Function ErrorStringFromStatus(ByVal p_Context As ProductContext, ByVal p_ReportRange As ReportRange,
                                                  ByVal p_ReportType As ReportType) As String

        ' Static creates the string server once, on the first call, from that call's context.
        ' Later calls reuse it even if they pass a different context.
        Static sSR As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Message, "Reports_Message")

        ' In RangeAndAll mode only the counts are checked and the status is ignored, so the
        ' limit and blank-range messages below never apply there.
        If p_ReportRange.Status = ReportRangeStatus.Valid Or p_ReportRange.SelectionMode = ReportSelectionMode.RangeAndAll Then
            Select Case p_ReportRange.ReportType
                Case ReportType.TornadoGraphs
                    ' Tornado graphs need at least one input and ignore the output count.
                    If p_ReportRange.NumberOfInputs < 1 Then
                        Return sSR.ResourceString("NoInputCellsSelected")
                    End If
                Case ReportType.ScaleGraphs
                    ' Scale graphs need at least one output and ignore the input count.
                    If p_ReportRange.NumberOfOutputs < 1 Then
                        Return sSR.ResourceString("NoOutputCellsSelected")
                    End If
                Case Else
                    Select Case p_ReportRange.SelectionType
                        Case SelectionInputOutputType.Output
                            If p_ReportRange.NumberOfOutputs < 1 Then
                                Return sSR.ResourceString("NoOutputCellsSelected")
                            End If
                        Case SelectionInputOutputType.Input
                            If p_ReportRange.NumberOfInputs < 1 Then
                                Return sSR.ResourceString("NoInputCellsSelected")
                            End If
                        Case SelectionInputOutputType.InputOutput
                            ' Both counts must be zero to fail. One input or one output is
                            ' enough to pass.
                            If p_ReportRange.NumberOfInputs < 1 And p_ReportRange.NumberOfOutputs < 1 Then
                                Return sSR.ResourceString("NoInputOrOutputCellsSelected")
                            End If
                        ' Any other selection type passes without a message.
                        Case Else
                    End Select
            End Select
        Else
            ' The limit is looked up for every status that is neither Valid nor RangeAndAll,
            ' though only the three limit messages use it.
            Dim lInputsOutputsLimit As Integer = Utilities.GetInputsOutputsLimitForReportType(p_Context, p_ReportType)
            Select Case p_ReportRange.Status
                Case ReportRangeStatus.NoResultsOnRange
                    ' An empty range and a range without results give the same message.
                    Return sSR.ResourceString("NoCellsSelected")
                Case ReportRangeStatus.Blank
                    Return sSR.ResourceString("NoCellsSelected")
                Case ReportRangeStatus.MaximumLimitOfCellsExceeded
                    ' The limit is passed as the message argument. For example, a limit of 50
                    ' lets the message name 50 cells.
                    Return sSR.ResourceString("ExceededMaximumLimitOfCellsInRange", lInputsOutputsLimit.ToString)
                Case ReportRangeStatus.MaximumLimitOfInputsExceeded
                    Return sSR.ResourceString("ExceededMaximumLimitOfCellsInRangeForInputs", lInputsOutputsLimit.ToString)
                Case ReportRangeStatus.MaximumLimitOfOutputsExceeded
                    Return sSR.ResourceString("ExceededMaximumLimitOfCellsInRangeForOutputs", lInputsOutputsLimit.ToString)
                ' The message follows the SelectionType, not which of these two statuses was
                ' set. An Output selection with NoInputCellsSelected status still reports
                ' missing outputs. A SelectionType outside these three returns nothing here.
                Case ReportRangeStatus.NoInputCellsSelected, ReportRangeStatus.NoResultsOnInputs
                    Select Case p_ReportRange.SelectionType
                        Case SelectionInputOutputType.Output
                            Return sSR.ResourceString("NoOutputCellsSelected")
                        Case SelectionInputOutputType.Input
                            Return sSR.ResourceString("NoInputCellsSelected")
                        Case SelectionInputOutputType.InputOutput
                            Return sSR.ResourceString("NoInputOrOutputCellsSelected")
                    End Select
            End Select
        End If
        ' An empty string means no problem. This includes any status not listed above, which
        ' the caller treats as valid.
        Return String.Empty
    End Function

End Class
