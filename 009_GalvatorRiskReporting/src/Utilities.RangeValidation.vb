' Checks that the Excel ranges chosen for each enabled multi-report section of a ReportSetup hold
' usable inputs or outputs, and turns any problem into a localized message.
' ValidateMultipleExcelRanges walks the sections in a fixed order: outputs, inputs, summary,
' detailed statistics, sensitivities, scenarios and simulation data. For each section it builds a
' ReportRange, passes it through ValidateReasonableRange, refreshes the setup's result-reference
' lists and counts when simulation results exist, and then asks ErrorStringFromStatus for a
' message. The first non-empty message stops the walk and returns False, so later sections stay
' unvalidated and unchanged. ErrorStringFromStatus picks its message from the range's status,
' selection mode, report type, selection type and counts.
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
    ''' Returns True when every enabled section passes, and False at the first section whose message
    ''' is non-empty. In that case p_ErrorString carries the message, and it is also shown on
    ''' p_ParentForm when a form is given. The method changes p_ReportSetup: it sets
    ''' NumberOfSimulations and, for each section it reaches with simulation results, the input and
    ''' output result-reference lists. Only sections that reach ErrorStringFromStatus assign
    ''' p_ErrorString, so if none do, it keeps whatever the caller passed in.
    ''' </summary>
    Public Shared Function ValidateMultipleExcelRanges(ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationResults As SimulationResults, ByRef p_ErrorString As String, Optional ByVal p_ParentForm As System.Windows.Forms.Form = Nothing) As Boolean

        'Make sure that NumberOfSimulations is accurate for the current SimulationResults
        If p_ReportSetup.HasSimulationResults Then
            ' With results present, the count that actually finished wins over the configured
            ' count; for example, 1000 configured but 640 completed gives 640. This is set before
            ' any section is examined.
            p_ReportSetup.NumberOfSimulations = p_SimulationResults.NumCompletedSimulations
        Else
            ' Without results, the configured simulation count from SimulationSettings is the only
            ' figure available.
            p_ReportSetup.NumberOfSimulations = p_ReportSetup.SimulationSettings.NumSimulations
        End If

        ' Only the simulation-data section uses this; the other sections assign SelectionType on
        ' their range directly.
        Dim oInputOutput As SelectionInputOutputType

        'outputs
        If p_ReportSetup.MultiOutputReports Then
            ' Each section follows the same pattern: fetch the ranges picked for its report type,
            ' wrap them in a ReportRange that starts at status None with the section's selected
            ' mode, validate, refresh references, then map the result to a message.
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.OutputsV8)
            Dim oRROutputs As New ReportRange(aRange, ReportRangeStatus.None, p_ReportSetup.SelectedOutputMode, ReportType.OutputsV8)
            ' The Or operator evaluates both operands, so ValidateReasonableRange runs even in
            ' Selection mode, and a range in Selection mode goes on regardless of its result. When
            ' neither condition holds, the section is passed over without setting p_ErrorString
            ' and the walk continues.
            If ValidateReasonableRange(oRROutputs, p_ReportSetup.Context, ReportType.OutputsV8) Or
                oRROutputs.SelectionMode = ReportSelectionMode.Selection Then
                If p_ReportSetup.HasSimulationResults Then
                    ' The completed count comes straight from p_SimulationResults; after the step
                    ' at the top it equals NumberOfSimulations whenever results exist.
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    ' The current lists and counts are copied into locals and handed to
                    ' GetOutputsAndInputsForRangeOrAll. Whatever the locals hold afterwards is
                    ' written back, so the range's counts and the setup's lists end up as that
                    ' call leaves them.
                    Dim oOutputResultRefsOutputs As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsOutputs
                    Dim oInputResultRefsOutputs As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsOutputs
                    Dim iNumberOfOutputs As Integer = oRROutputs.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRROutputs.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRROutputs, iNumCompletedSimulations, oOutputResultRefsOutputs,
                                                           oInputResultRefsOutputs, iNumberOfOutputs, iNumberOfInputs,
                                                           p_ReportSetup, ReportType.OutputsV8)
                    ' The refreshed counts must be on the range before ErrorStringFromStatus runs,
                    ' because that method tests NumberOfInputs and NumberOfOutputs against 1.
                    oRROutputs.NumberOfInputs = iNumberOfInputs
                    oRROutputs.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.InputResultRefsOutputs = oInputResultRefsOutputs
                    p_ReportSetup.OutputResultRefsOutputs = oOutputResultRefsOutputs
                End If
                ' An empty string means this section passed; anything else is a user-facing
                ' message from the Reports_Message strings.
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRROutputs, ReportType.OutputsV8)
                If p_ErrorString <> String.Empty Then
                    ' The message is shown only when a parent form was supplied; callers without a
                    ' form rely on p_ErrorString alone.
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    ' Returning here leaves later sections unchecked, while the result references
                    ' of earlier sections have already been written to the setup.
                    Return False
                End If
            End If
        End If

        'inputs
        If p_ReportSetup.MultiInputReports Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.InputsV8)
            Dim oRRInputs As New ReportRange(aRange, ReportRangeStatus.None, p_ReportSetup.SelectedInputMode, ReportType.SensitivitiesV8)
            ' Same flow as the outputs section, using the inputs lists and InputsV8 for validation
            ' and message lookup.
            If ValidateReasonableRange(oRRInputs, p_ReportSetup.Context, ReportType.InputsV8) Or
                oRRInputs.SelectionMode = ReportSelectionMode.Selection Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsInputs As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsInputs
                    Dim oInputResultRefsInputs As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsInputs
                    Dim iNumberOfOutputs As Integer = oRRInputs.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRInputs.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRInputs, iNumCompletedSimulations, oOutputResultRefsInputs,
                                                           oInputResultRefsInputs, iNumberOfOutputs, iNumberOfInputs,
                                                            p_ReportSetup, ReportType.InputsV8)
                    oRRInputs.NumberOfOutputs = iNumberOfOutputs
                    oRRInputs.NumberOfInputs = iNumberOfInputs
                    p_ReportSetup.OutputResultRefsInputs = oOutputResultRefsInputs
                    p_ReportSetup.InputResultRefsInputs = oInputResultRefsInputs
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRInputs, ReportType.InputsV8)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'summary of simulation results
        If p_ReportSetup.MultiSummaryOutputResults Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.SummaryStatisticsV8)
            Dim oRRSummary As New ReportRange(aRange, ReportRangeStatus.None, p_ReportSetup.SelectedSummaryMode, ReportType.SummaryStatisticsV8)
            ' Summary and details ranges take their SelectionType from the setup's sub-type.
            ' ErrorStringFromStatus consults it when the range's report type is neither InputsV8
            ' nor OutputsV8, and when choosing the message for a NoInputs status.
            Select Case p_ReportSetup.SubTypeSummary
                Case ReportSummarySubType.Inputs
                    oRRSummary.SelectionType = SelectionInputOutputType.Input
                Case ReportSummarySubType.Outputs
                    oRRSummary.SelectionType = SelectionInputOutputType.Output
                Case ReportSummarySubType.InputsOutputs, ReportSummarySubType.InputsOutputs
                    oRRSummary.SelectionType = SelectionInputOutputType.InputOutput
            End Select
            If ValidateReasonableRange(oRRSummary, p_ReportSetup.Context, ReportType.SummaryStatisticsV8) Or
                oRRSummary.SelectionMode = ReportSelectionMode.Selection Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsSummary As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsSummary
                    Dim oInputResultRefsSummary As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsSummary
                    Dim iNumberOfOutputs As Integer = oRRSummary.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRSummary.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRSummary, iNumCompletedSimulations, oOutputResultRefsSummary,
                                                           oInputResultRefsSummary, iNumberOfOutputs, iNumberOfInputs,
                                                            p_ReportSetup, ReportType.SummaryStatisticsV8)
                    oRRSummary.NumberOfInputs = iNumberOfInputs
                    oRRSummary.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.InputResultRefsSummary = oInputResultRefsSummary
                    p_ReportSetup.OutputResultRefsSummary = oOutputResultRefsSummary
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRSummary, ReportType.SummaryStatisticsV8)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'detailed statistics 
        If p_ReportSetup.MultiDetailedStatistics Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.DetailedStatisticsV8)
            Dim oRRDetails As New ReportRange(aRange, ReportRangeStatus.None, p_ReportSetup.SelectedDetailsMode, ReportType.DetailedStatisticsV8)
            ' The sub-type mapping mirrors the summary section, using the details sub-type
            ' instead.
            Select Case p_ReportSetup.SubTypeDetails
                Case ReportDetailsSubType.Inputs
                    oRRDetails.SelectionType = SelectionInputOutputType.Input
                Case ReportDetailsSubType.Outputs
                    oRRDetails.SelectionType = SelectionInputOutputType.Output
                Case ReportDetailsSubType.InputsOutputs, ReportDetailsSubType.InputsOutputs
                    oRRDetails.SelectionType = SelectionInputOutputType.InputOutput
            End Select
            If ValidateReasonableRange(oRRDetails, p_ReportSetup.Context, ReportType.DetailedStatisticsV8) Or
                oRRDetails.SelectionMode = ReportSelectionMode.Selection Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsDetails As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsDetails
                    Dim oInputResultRefsSDetails As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsSDetails
                    Dim iNumberOfOutputs As Integer = oRRDetails.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRDetails.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRDetails, iNumCompletedSimulations, oOutputResultRefsDetails,
                                                           oInputResultRefsSDetails, iNumberOfOutputs, iNumberOfInputs,
                                                            p_ReportSetup, ReportType.DetailedStatisticsV8)
                    oRRDetails.NumberOfInputs = iNumberOfInputs
                    oRRDetails.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.InputResultRefsSDetails = oInputResultRefsSDetails
                    p_ReportSetup.OutputResultRefsDetails = oOutputResultRefsDetails
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRDetails, ReportType.DetailedStatisticsV8)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'sensitivities
        If p_ReportSetup.MultiSensitivities Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.SensitivitiesV8)
            Dim oRRSensitivity As New ReportRange(aRange, ReportRangeStatus.None, p_ReportSetup.SelectedSensitivityMode, ReportType.SensitivitiesV8)
            ' Sensitivity ranges are set as output selections, so when ErrorStringFromStatus falls
            ' to the selection-type check it judges them by NumberOfOutputs.
            oRRSensitivity.SelectionType = SelectionInputOutputType.Output
            If ValidateReasonableRange(oRRSensitivity, p_ReportSetup.Context, ReportType.SensitivitiesV8) Or
                oRRSensitivity.SelectionMode = ReportSelectionMode.Selection Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsSensitivity As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsSensitivity
                    Dim oInputResultRefsSensitivity As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsSensitivity
                    Dim iNumberOfOutputs As Integer = oRRSensitivity.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRSensitivity.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRSensitivity, iNumCompletedSimulations, oOutputResultRefsSensitivity,
                                                           oInputResultRefsSensitivity, iNumberOfOutputs, iNumberOfInputs,
                                                           p_ReportSetup, ReportType.SensitivitiesV8)
                    oRRSensitivity.NumberOfInputs = iNumberOfInputs
                    oRRSensitivity.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.InputResultRefsSensitivity = oInputResultRefsSensitivity
                    p_ReportSetup.OutputResultRefsSensitivity = oOutputResultRefsSensitivity
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRSensitivity, ReportType.SensitivitiesV8)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'saved scenarios
        If p_ReportSetup.MultiScenarios Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.ScenariosV8)
            Dim oRRScenarios As New ReportRange(aRange, ReportRangeStatus.None, p_ReportSetup.SelectedScenariosMode, ReportType.ScenariosV8)
            ' Scenario ranges are likewise set as output selections and judged by their output
            ' count.
            oRRScenarios.SelectionType = SelectionInputOutputType.Output
            If ValidateReasonableRange(oRRScenarios, p_ReportSetup.Context, ReportType.ScenariosV8) Or
                oRRScenarios.SelectionMode = ReportSelectionMode.Selection Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsScenarios As List(Of SimulatedResultReference) = p_ReportSetup.OutputResultRefsScenarios
                    Dim oInputResultRefsScenarios As List(Of SimulatedResultReference) = p_ReportSetup.InputResultRefsScenarios
                    Dim iNumberOfOutputs As Integer = oRRScenarios.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRScenarios.NumberOfInputs

                    GetOutputsAndInputsForRangeOrAll(oRRScenarios, iNumCompletedSimulations, oOutputResultRefsScenarios,
                                                           oInputResultRefsScenarios, iNumberOfOutputs, iNumberOfInputs,
                                                           p_ReportSetup, ReportType.ScenariosV8)
                    oRRScenarios.NumberOfInputs = iNumberOfInputs
                    oRRScenarios.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.InputResultRefsScenarios = oInputResultRefsScenarios
                    p_ReportSetup.OutputResultRefsScenarios = oOutputResultRefsScenarios
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRScenarios, ReportType.ScenariosV8)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        'simulation data
        If p_ReportSetup.MultiSimulationData Then
            Dim aRange() As Excel.Range = p_ReportSetup.GetSelectedRangeForReportType(ReportType.SimulationData)
            Dim oRRSimulationData As New ReportRange(aRange, ReportRangeStatus.None, p_ReportSetup.SelectedSimulationDataMode, ReportType.SimulationData)
            ' The sub-type is mapped into the shared local and then copied to the range. The
            ' summary and details sections instead set SelectionType inside their Select.
            Select Case p_ReportSetup.SubTypeSimulationData
                Case ReportSimulationDataSubType.Inputs
                    oInputOutput = SelectionInputOutputType.Input
                Case ReportSimulationDataSubType.Outputs
                    oInputOutput = SelectionInputOutputType.Output
                Case ReportSimulationDataSubType.InputsOutputs
                    oInputOutput = SelectionInputOutputType.InputOutput
            End Select
            oRRSimulationData.SelectionType = oInputOutput
            If ValidateReasonableRange(oRRSimulationData, p_ReportSetup.Context, ReportType.SimulationData) Or
                oRRSimulationData.SelectionMode = ReportSelectionMode.Selection Then
                If p_ReportSetup.HasSimulationResults Then
                    Dim iNumCompletedSimulations As Integer = p_SimulationResults.NumCompletedSimulations

                    Dim oOutputResultRefsSimulationData As List(Of SimulatedResultReference) = p_ReportSetup.SimulationDataOutputResultsRef
                    Dim oInputResultRefsSimulationData As List(Of SimulatedResultReference) = p_ReportSetup.SimulationDataInputResultsRef
                    Dim iNumberOfOutputs As Integer = oRRSimulationData.NumberOfOutputs
                    Dim iNumberOfInputs As Integer = oRRSimulationData.NumberOfInputs

                    ' This section reads and writes the setup's SimulationData result-reference
                    ' properties, following the same copy, call and write-back order as the
                    ' others.
                    GetOutputsAndInputsForRangeOrAll(oRRSimulationData, iNumCompletedSimulations, oOutputResultRefsSimulationData,
                                                           oInputResultRefsSimulationData, iNumberOfOutputs, iNumberOfInputs,
                                                           p_ReportSetup, ReportType.SimulationData)
                    oRRSimulationData.NumberOfInputs = iNumberOfInputs
                    oRRSimulationData.NumberOfOutputs = iNumberOfOutputs
                    p_ReportSetup.SimulationDataInputResultsRef = oInputResultRefsSimulationData
                    p_ReportSetup.SimulationDataOutputResultsRef = oOutputResultRefsSimulationData
                End If
                p_ErrorString = ErrorStringFromStatus(p_ReportSetup.Context, oRRSimulationData, ReportType.SimulationData)
                If p_ErrorString <> String.Empty Then
                    If p_ParentForm IsNot Nothing Then p_ReportSetup.Context.DisplayFormMessage(p_ParentForm, p_ErrorString)
                    Return False
                End If
            End If
        End If

        ' Reached only when no enabled section produced a message, including when no section is
        ' enabled at all.
        Return True

    End Function

    ''' <summary>
    ''' Maps a ReportRange to a localized message, or to String.Empty when the range is acceptable.
    ''' Two regimes apply. When the status is None or the range is in Selection mode, only the
    ''' counts are checked; otherwise the status alone picks the message.
    ''' </summary>
    Public Shared Function ErrorStringFromStatus(ByVal p_Context As ProductContext, ByVal p_ReportRange As ReportRange,
                                                  ByVal p_ReportType As ReportType) As String

        ' A Static local is initialized once, on the first call, and shared by every later call.
        ' The string server is therefore built from the first caller's context and is not rebuilt
        ' per call.
        Static sSR As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Message, "Reports_Message")

        ' Selection mode bypasses the status entirely, so a range in that mode is judged only by
        ' how many inputs or outputs it holds.
        If p_ReportRange.Status = ReportRangeStatus.None Or p_ReportRange.SelectionMode = ReportSelectionMode.Selection Then
            ' Input and output report types test their own count directly; any other report type
            ' defers to SelectionType.
            Select Case p_ReportRange.ReportType
                Case ReportType.InputsV8
                    ' For example, an InputsV8 range with NumberOfInputs 0 returns
                    ' NoInputCellsSelected, while one with 2 inputs falls through to String.Empty.
                    If p_ReportRange.NumberOfInputs < 1 Then
                        Return sSR.ResourceString("NoInputCellsSelected")
                    End If
                Case ReportType.OutputsV8
                    If p_ReportRange.NumberOfOutputs < 1 Then
                        Return sSR.ResourceString("NoOutputCellsSelected")
                    End If
                ' An unmatched selection type reaches the empty Case Else and produces no message.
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
                            ' Both counts must be zero to fail. Zero inputs with 3 outputs passes,
                            ' while zero of each returns NoInputOrOutputCellsSelected.
                            If p_ReportRange.NumberOfInputs < 1 And p_ReportRange.NumberOfOutputs < 1 Then
                                Return sSR.ResourceString("NoInputOrOutputCellsSelected")
                            End If
                        Case Else
                    End Select
            End Select
        Else
            ' The limit is looked up for the report type passed in, not the range's own
            ' ReportType, and is inserted as text into the three too-many-cells messages.
            Dim lInputsOutputsLimit As Integer = Utilities.GetInputsOutputsLimitForReportType(p_Context, p_ReportType)
            ' NoOutputs and NoCells share one message; statuses with no case here fall through to
            ' String.Empty.
            Select Case p_ReportRange.Status
                Case ReportRangeStatus.NoOutputs
                    Return sSR.ResourceString("NoCellsSelected")
                Case ReportRangeStatus.NoCells
                    Return sSR.ResourceString("NoCellsSelected")
                Case ReportRangeStatus.TooManyCells
                    Return sSR.ResourceString("ExceededMaximumLimitOfCellsInRange", lInputsOutputsLimit.ToString)
                Case ReportRangeStatus.TooManyCellsInputs
                    Return sSR.ResourceString("ExceededMaximumLimitOfCellsInRangeForInputs", lInputsOutputsLimit.ToString)
                Case ReportRangeStatus.TooManyCellsOutputs
                    Return sSR.ResourceString("ExceededMaximumLimitOfCellsInRangeForOutputs", lInputsOutputsLimit.ToString)
                ' For NoInputs the message follows the range's SelectionType rather than the
                ' status name, so an output-type range with this status reports no output cells.
                Case ReportRangeStatus.NoInputs, ReportRangeStatus.NoInputs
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
        ' Reached when no rule produced a message, which ValidateMultipleExcelRanges reads as
        ' success for that section.
        Return String.Empty
    End Function

End Class
