' Saves and restores a ReportSetup's report configuration, either in defined names inside an Excel
' workbook or, when no workbook is given, in the registry as user defaults. It also resolves the
' selected ranges of each sub-report before a multi-report run. Each settings group has a writer
' and a parser for a compact tagged string: a four-character tag such as "RAP:" or "OUT:" is
' followed by fixed-width digits or T/F flags, and variable-length payloads are framed as length,
' "DAT:", payload. SaveReportSettings and GetReportSettings run the five groups in the same order,
' and workbook reads fall back to the registry when a name is missing. The multi-selection and
' graph parsers take values from the setup's defaults object for absent tags, while selected
' ranges and Base64 simulation bitmaps are kept only in workbooks.
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

''' <summary>
''' All members are Shared and the class keeps no state. Everything it reads or writes lives in the
''' ReportSetup, the workbook's defined names or the registry.
''' </summary>
Public Class Settings
    ''' <summary>
    ''' Passed as the visibility argument to every defined-name write in this class, so changing it
    ''' changes how all stored report names are created in workbooks.
    ''' </summary>
    Private Const DEBUG_FORCE_EXCEL_NAMES_VISIBLE As Boolean = False

    ''' <summary>
    ''' Subkey appended to the path from SettingDefaults.RegistryPersistencePath in
    ''' GetReportsRegistryPath. The registry defaults for options, multi-selections and graph
    ''' options all live under it.
    ''' </summary>
    Private Const REPORTS_REGISTRY_PATH As String = "Report Settings"
    ''' <summary>
    ''' Prefix put in front of every defined name this class writes to or reads from a workbook.
    ''' Registry values use the bare constant names without it, and changing the prefix makes names
    ''' saved earlier unreachable.
    ''' </summary>
    Private Const NEW_STANDARD_PREFIX As String = "_AtRisk_ReportsSetting_"
    Private Const REPORT_OPTIONS As String = "ReportOptions"
    ''' <summary>
    ''' The string value, not the constant's name, is the stored key in both the workbook name and
    ''' the registry value. Its spelling must stay as it is for existing saved selections to be
    ''' found.
    ''' </summary>
    Private Const c_ReportMuliSelections As String = "ReportMulitSelections"
    Private Const c_ReportGraphOptions As String = "ReportGraphOptions"
    ''' <summary>
    ''' The seven c_ReportSelectedRange* names each hold one report type's selected ranges.
    ''' SaveReportRanges, ResetSelectedExcelRanges and GetReportRanges must all use the same pairing
    ''' of constant and ReportType.
    ''' </summary>
    Private Const c_ReportSelectedRangeOutputs As String = "ReportSelectedRangeOutputs"
    Private Const c_ReportSelectedRangeInputs As String = "ReportSelectedRangeInputs"
    Private Const c_ReportSelectedRangeSummary As String = "ReportSelectedRangeSummary"
    Private Const c_ReportSelectedRangeDetails As String = "ReportSelectedRangeDetails"
    Private Const c_ReportSelectedRangeSensitivity As String = "ReportSelectedRangeSensitivity"
    Private Const c_ReportSelectedRangeScenarios As String = "ReportSelectedRangeScenarios"
    Private Const c_ReportSelectedRangeSimulationData As String = "ReportSelectedRangeSimulationData"
    ''' <summary>
    ''' Base name for the selection bitmaps. SerializeSimulationSelection and
    ''' DeserializeSimulationSelection append a three-letter suffix (OUT, INS, DET, SUM, SEN, SCE or
    ''' SDA), giving one defined name per report type.
    ''' </summary>
    Private Const c_ReportSelectedSimulations As String = "ReportSelectedSimulations"

    ''' <summary>
    ''' Refreshes the setup's simulation count from the results. Only for a MultipleV8 report does
    ''' it then resolve the referenced outputs and inputs of every sub-report whose Multi* flag is
    ''' set; other report types just get the count updated. Each enabled sub-report is handled by
    ''' its own ValidateReportType call, so an error message for one does not skip the later ones.
    ''' </summary>
    Friend Shared Sub ValidateMultipleExcelRanges(ByVal p_ReportSetup As ReportSetup, ByVal p_SimulatedResults As SimulationResults, ByVal p_RiskContext As RiskContext)
        ' Runs before the report-type check so the count is current even when no sub-report is
        ' validated.
        p_ReportSetup.NumberOfSimulations = p_SimulatedResults.NumCompletedSimulations

        If (p_ReportSetup.ReportType = ReportType.MultipleV8) Then
            ' Each set flag triggers one ValidateReportType call for the matching type.
            ' SimulationData has no V8 suffix but goes through the same path.
            If (p_ReportSetup.MultiOutputReports = True) Then ValidateReportType(ReportType.OutputsV8, p_ReportSetup, p_RiskContext)
            If (p_ReportSetup.MultiInputReports = True) Then ValidateReportType(ReportType.InputsV8, p_ReportSetup, p_RiskContext)
            If (p_ReportSetup.MultiSummaryOutputResults = True) Then ValidateReportType(ReportType.SummaryStatisticsV8, p_ReportSetup, p_RiskContext)
            If (p_ReportSetup.MultiDetailedStatistics = True) Then ValidateReportType(ReportType.DetailedStatisticsV8, p_ReportSetup, p_RiskContext)
            If (p_ReportSetup.MultiSensitivities = True) Then ValidateReportType(ReportType.SensitivitiesV8, p_ReportSetup, p_RiskContext)
            If (p_ReportSetup.MultiScenarios = True) Then ValidateReportType(ReportType.ScenariosV8, p_ReportSetup, p_RiskContext)
            If (p_ReportSetup.MultiSimulationData = True) Then ValidateReportType(ReportType.SimulationData, p_ReportSetup, p_RiskContext)
        End If
    End Sub

    ''' <summary>
    ''' Builds a ReportRange for one report type from the setup's stored selection and mode, then
    ''' resolves it into output references, input references and a range array. Those three results
    ''' are written into the setup fields belonging to that type. When the resolver's status yields
    ''' an error string, the message is shown and that type's fields keep their previous values.
    ''' </summary>
    Private Shared Sub ValidateReportType(ByVal p_reportType As ReportType, ByVal p_ReportSetup As ReportSetup, ByVal p_RiskContext As RiskContext)
        Dim rr As New ReportRange

        ' Comes from the per-type store that GetReportRanges fills from the workbook's defined
        ' names.
        rr.SelectedExcelRange = p_ReportSetup.GetSelectedRangeForReportType(p_reportType)
        ' Receive the resolved output and input references. They are assigned to the setup only
        ' when no error string is produced.
        Dim l_temp_one As New List(Of SimulatedResultReference)
        Dim l_temp_two As New List(Of SimulatedResultReference)

        ' Each type copies its own selection mode. SelectionType is changed only for the sub-types
        ' tested below; otherwise the ReportRange keeps the value it was constructed with.
        Select Case p_reportType
            Case ReportType.OutputsV8
                rr.SelectionMode = p_ReportSetup.SelectedOutputMode
            Case ReportType.InputsV8
                rr.SelectionMode = p_ReportSetup.SelectedInputMode
            Case ReportType.SummaryStatisticsV8
                rr.SelectionMode = p_ReportSetup.SelectedSummaryMode
                If p_ReportSetup.SubTypeSummary = ReportSummarySubType.InputsOutputs Then
                    rr.SelectionType = SelectionInputOutputType.InputOutput
                End If
            Case ReportType.DetailedStatisticsV8
                rr.SelectionMode = p_ReportSetup.SelectedDetailsMode
                If p_ReportSetup.SubTypeDetails = ReportDetailsSubType.InputsOutputs Then
                    rr.SelectionType = SelectionInputOutputType.InputOutput
                End If
            Case ReportType.SensitivitiesV8
                rr.SelectionMode = p_ReportSetup.SelectedSensitivityMode
            Case ReportType.ScenariosV8
                rr.SelectionMode = p_ReportSetup.SelectedScenariosMode
            Case ReportType.SimulationData
                rr.SelectionMode = p_ReportSetup.SelectedSimulationDataMode
                If p_ReportSetup.SubTypeSimulationData = ReportSimulationDataSubType.Outputs Then
                    rr.SelectionType = SelectionInputOutputType.InputOutput
                End If
        End Select

        ' Or evaluates both operands, so ValidateReasonableRange runs even when the mode is All.
        ' The block is entered when either the range passes or everything is selected.
        If (Utilities.ValidateReasonableRange(rr, p_RiskContext, p_reportType) Or (rr.SelectionMode = ReportSelectionMode.All)) Then
            ' Starts as Nothing and is handed to the resolver alongside the two lists. Whatever it
            ' holds afterwards is stored in the per-type field, for example InputNoInputCells for
            ' InputsV8.
            Dim NoOutputs() As Range = Nothing

            ' Uses the context's completed-simulation count, the same value
            ' ValidateMultipleExcelRanges copies into NumberOfSimulations.
            Utilities.GetOutputsAndInputsForRangeOrAll(rr, p_RiskContext.SimulationResults.NumCompletedSimulations, l_temp_one, l_temp_two, 0, 0, p_ReportSetup, p_reportType, NoOutputs)
            ' An empty string means the range resolved without problems; any other text is the
            ' user message built from the range's status.
            Dim l_errString As String = Utilities.ErrorStringFromStatus(p_ReportSetup.Context, rr, p_reportType)
            If l_errString <> "" Then
                p_RiskContext.DisplayAppMessage(l_errString, False, Nothing)
            Else
                ' The first list always goes to the Output* field and the second to the Input*
                ' field of the matching type, keeping the pair together for report generation.
                Select Case p_reportType
                    Case ReportType.OutputsV8
                        p_ReportSetup.OutputResultRefsOutputs = l_temp_one
                        p_ReportSetup.InputResultRefsOutputs = l_temp_two
                        p_ReportSetup.OutputNoOutputCells = NoOutputs
                    Case ReportType.InputsV8
                        p_ReportSetup.OutputResultRefsInputs = l_temp_one
                        p_ReportSetup.InputResultRefsInputs = l_temp_two
                        p_ReportSetup.InputNoInputCells = NoOutputs
                    Case ReportType.SummaryStatisticsV8
                        p_ReportSetup.OutputResultRefsSummary = l_temp_one
                        p_ReportSetup.InputResultRefsSummary = l_temp_two
                        p_ReportSetup.SummaryNoInputOutputCells = NoOutputs
                    Case ReportType.DetailedStatisticsV8
                        p_ReportSetup.OutputResultRefsDetails = l_temp_one
                        p_ReportSetup.InputResultRefsSDetails = l_temp_two
                        p_ReportSetup.DetailsNoInputOutputCells = NoOutputs
                    Case ReportType.SensitivitiesV8
                        p_ReportSetup.OutputResultRefsSensitivity = l_temp_one
                        p_ReportSetup.InputResultRefsSensitivity = l_temp_two
                        p_ReportSetup.SensitivityNoOutputCells = NoOutputs
                    Case ReportType.ScenariosV8
                        p_ReportSetup.OutputResultRefsScenarios = l_temp_one
                        p_ReportSetup.InputResultRefsScenarios = l_temp_two
                        p_ReportSetup.ScenarioNoOutputCells = NoOutputs
                    Case ReportType.SimulationData
                        p_ReportSetup.SimulationDataOutputResultsRef = l_temp_one
                        p_ReportSetup.SimulationDataInputResultsRef = l_temp_two
                        p_ReportSetup.SimulationDataNoInputOutputCells = NoOutputs
                End Select
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the OPT: block: six enum values, each written after its tag as "0" plus the enum's
    ''' decimal value, then T/F flags and the length-prefixed automatic file name. For example, a
    ''' ReportDestination of 2 becomes "RAP:02", which the reader recovers by taking the two
    ''' characters after the tag. When p_StoringAsDefaults is True, AGR is forced to F so saved
    ''' defaults never switch automatic generation on.
    ''' </summary>
    Friend Shared Function ReportOptionsToSerialString(ByRef p_ReportSetup As ReportSetup, ByVal p_StoringAsDefaults As Boolean) As String
        Dim result As String = ""

        result = "OPT:"
        ' ToString("d") writes the enum as its number rather than its name, so renumbering these
        ' enums changes how stored strings decode.
        result += "RAP:0" & CType(p_ReportSetup.ReportDestination, ReportDestinationType).ToString("d")
        result += "RWE:0" & CType(p_ReportSetup.ReportWhichExcelWorkbook, ReportExcelWorkbookType).ToString("d")
        result += "RLS:0" & CType(p_ReportSetup.ReportLayoutStyle, ReportLayoutStyle).ToString("d")
        result += "ROT:0" & CType(p_ReportSetup.ReportOutputsType, ReportOutputsType).ToString("d")
        result += "RST:0" & CType(p_ReportSetup.ReportSimulationsType, ReportSimulationsType).ToString("d")
        result += "RRT:0" & CType(p_ReportSetup.ReportType, ReportType).ToString("d")
        ' SaveReportOptions passes True here when no workbook is given, which is the registry
        ' save.
        If (p_StoringAsDefaults = True) Then
            result += "AGR:" & "F"
        Else
            result += "AGR:" & CStr(IIf(p_ReportSetup.AutomaticallyGenerateReports = True, "T", "F"))
        End If
        ' The AFN payload carries its own length, so the reader knows exactly where the name ends
        ' without a terminator.
        result += "AFN:" & ReportAutomaticFileNameToSerialString(p_ReportSetup)
        result += "OGR:" & CStr(IIf(p_ReportSetup.OpenGeneratedReport = True, "T", "F"))

        Return result
    End Function

    ''' <summary>
    ''' Parses a string made by ReportOptionsToSerialString, including the "REP:VER:" envelope added
    ''' when saving, into p_ReportSetup. Each tag is found with InStr anywhere in the string, so tag
    ''' order does not matter. A missing tag leaves that property unchanged, except OGR, which then
    ''' defaults to True. Returns False only when the input compares equal to Nothing, otherwise
    ''' True.
    ''' </summary>
    Friend Shared Function ReportOptionsFromSerialString(ByVal p_SerialString As String, ByRef p_ReportSetup As ReportSetup) As Boolean
        If p_SerialString = Nothing Then
            Return False
        End If

        Dim l_temp As String = p_SerialString
        Dim l_idx As Integer
        ' Parsing continues on l_temp, the variable handed to GetNextSubString. The function's
        ' return value is overwritten on the next line.
        Dim l_objStr = StringUtil.GetNextSubString(l_temp, "OPT:")
        l_objStr = l_temp

        l_idx = InStr(1, l_objStr, "RAP:")
        If (l_idx <> 0) Then
            ' Reads two characters after the tag to match the zero-padded writer; for example,
            ' "RAP:02" gives CInt("02") = 2.
            p_ReportSetup.ReportDestination = CInt(Mid(l_objStr, l_idx + 4, 2))
        End If
        l_idx = InStr(1, l_objStr, "RWE:")
        If (l_idx <> 0) Then
            p_ReportSetup.ReportWhichExcelWorkbook = CInt(Mid(l_objStr, l_idx + 4, 2))
        End If
        l_idx = InStr(1, l_objStr, "RLS:")
        If (l_idx <> 0) Then
            p_ReportSetup.ReportLayoutStyle = CInt(Mid(l_objStr, l_idx + 4, 2))
        End If
        l_idx = InStr(1, l_objStr, "ROT:")
        If (l_idx <> 0) Then
            p_ReportSetup.ReportOutputsType = CInt(Mid(l_objStr, l_idx + 4, 2))
        End If
        l_idx = InStr(1, l_objStr, "RST:")
        If (l_idx <> 0) Then
            p_ReportSetup.ReportSimulationsType = CInt(Mid(l_objStr, l_idx + 4, 2))
        End If
        l_idx = InStr(1, l_objStr, "RRT:")
        If (l_idx <> 0) Then
            ' Restored into SavedReportType rather than ReportType, so the active report type is
            ' not replaced by the stored one here.
            p_ReportSetup.SavedReportType = CInt(Mid(l_objStr, l_idx + 4, 2))
        End If

        l_idx = InStr(1, l_objStr, "AGR:")
        If (l_idx <> 0) Then
            ' Any character other than T after the tag reads as False.
            p_ReportSetup.AutomaticallyGenerateReports = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
        End If

        l_idx = InStr(1, l_objStr, "OGR:")
        If (l_idx <> 0) Then
            p_ReportSetup.OpenGeneratedReport = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
        Else
            ' A stored string without OGR: switches opening the generated report on.
            p_ReportSetup.OpenGeneratedReport = True
        End If

        ' For "AFN:10DAT:Report.pdf" with AFN: at position 1, DAT: is found at 7. Mid(s, 5, 2) =
        ' "10" gives the length, and 10 characters are taken from position 11. A length of 0
        ' leaves AutomaticReportName unchanged.
        l_idx = InStr(1, l_objStr, "AFN:")
        If (l_idx <> 0) Then
            ' The search for DAT: starts at the AFN tag, so the frame belonging to this tag is the
            ' one found.
            Dim l_datIdx = InStr(l_idx, l_objStr, "DAT:")
            If (l_datIdx <> 0) Then
                Dim l_len = CInt(Mid(l_objStr, l_idx + 4, l_datIdx - (l_idx + 4)))
                If l_len <> 0 Then
                    Dim l_Name = Mid(l_objStr, l_datIdx + 4, l_len)
                    p_ReportSetup.AutomaticReportName = l_Name
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the MUL: block with one tag per sub-report. Each tag holds T/F for whether the
    ''' sub-report is enabled, then the selection mode and sub-type as decimal integers; for
    ''' example, outputs enabled with mode 1 and sub-type 0 give "OUT:T10". TEM: carries only the
    ''' template flag.
    ''' </summary>
    Friend Shared Function ReportMultiSelectionToSerialString(ByRef p_ReportSetup As ReportSetup) As String
        Dim result As String = "MUL:"
        result += "OUT:" & CStr(IIf(p_ReportSetup.MultiOutputReports = True, "T", "F")) & CInt(p_ReportSetup.SelectedOutputMode).ToString() & CInt(p_ReportSetup.SubTypeOutputs).ToString()
        result += "INS:" & CStr(IIf(p_ReportSetup.MultiInputReports = True, "T", "F")) & CInt(p_ReportSetup.SelectedInputMode).ToString() & CInt(p_ReportSetup.SubTypeInputs).ToString()
        result += "SUM:" & CStr(IIf(p_ReportSetup.MultiSummaryOutputResults = True, "T", "F")) & CInt(p_ReportSetup.SelectedSummaryMode).ToString() & CInt(p_ReportSetup.SubTypeSummary).ToString()
        result += "DET:" & CStr(IIf(p_ReportSetup.MultiDetailedStatistics = True, "T", "F")) & CInt(p_ReportSetup.SelectedDetailsMode).ToString() & CInt(p_ReportSetup.SubTypeDetails).ToString()
        result += "SEN:" & CStr(IIf(p_ReportSetup.MultiSensitivities = True, "T", "F")) & CInt(p_ReportSetup.SelectedSensitivityMode).ToString() & CInt(p_ReportSetup.SubTypeSensitivities).ToString()
        result += "SCE:" & CStr(IIf(p_ReportSetup.MultiScenarios = True, "T", "F")) & CInt(p_ReportSetup.SelectedScenariosMode).ToString() & CInt(p_ReportSetup.SubTypeScenarios).ToString()
        result += "TEM:" & CStr(IIf(p_ReportSetup.MultiTemplate = True, "T", "F"))
        result += "SDA:" & CStr(IIf(p_ReportSetup.MultiSimulationData = True, "T", "F")) & CInt(p_ReportSetup.SelectedSimulationDataMode).ToString() & CInt(p_ReportSetup.SubTypeSimulationData).ToString()

        Return result
    End Function

    ''' <summary>
    ''' Restores the multi-report flags, modes and sub-types, reading the flag at offset 4 and
    ''' single digits at offsets 5 and 6 after each tag. When a tag other than TEM: is missing, mode
    ''' and sub-type come from the defaults object but the Multi* flag is left as it was. Sub-types
    ''' that need the Advanced pack feature are downgraded afterwards, and the function returns True
    ''' in every case.
    ''' </summary>
    Friend Shared Function ReportMultiSelectionsFromSerialString(ByVal p_SerialString As String, ByRef p_ReportSetup As ReportSetup) As Boolean
        Dim l_objStr As String
        Dim l_idx As Integer
        Dim l_temp As String
        ' Fetched once and only read from, supplying the value for every absent tag.
        Dim l_startingValueReport As ReportSetup = p_ReportSetup.GetDefaultsObject

        l_temp = p_SerialString
        ' As in ReportOptionsFromSerialString, parsing uses l_temp rather than the call's return
        ' value.
        l_objStr = StringUtil.GetNextSubString(l_temp, "MUL:")
        l_objStr = l_temp

        l_idx = InStr(1, l_objStr, "OUT:")
        If (l_idx <> 0) Then
            p_ReportSetup.MultiOutputReports = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            ' Each field is one character, so "OUT:T10" gives mode 1 and sub-type 0. The writer's
            ' values must stay single digits for these offsets to line up.
            p_ReportSetup.SelectedOutputMode = CInt(Mid(l_objStr, l_idx + 5, 1))
            p_ReportSetup.SubTypeOutputs = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            p_ReportSetup.SelectedOutputMode = l_startingValueReport.SelectedOutputMode
            p_ReportSetup.SubTypeOutputs = l_startingValueReport.SubTypeOutputs
        End If

        l_idx = InStr(1, l_objStr, "INS:")
        If (l_idx <> 0) Then
            p_ReportSetup.MultiInputReports = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            p_ReportSetup.SelectedInputMode = CInt(Mid(l_objStr, l_idx + 5, 1))
            p_ReportSetup.SubTypeInputs = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            p_ReportSetup.SelectedInputMode = l_startingValueReport.SelectedInputMode
            p_ReportSetup.SubTypeInputs = l_startingValueReport.SubTypeInputs
        End If

        l_idx = InStr(1, l_objStr, "SUM:")
        If (l_idx <> 0) Then
            p_ReportSetup.MultiSummaryOutputResults = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            p_ReportSetup.SelectedSummaryMode = CInt(Mid(l_objStr, l_idx + 5, 1))
            p_ReportSetup.SubTypeSummary = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            p_ReportSetup.SelectedSummaryMode = l_startingValueReport.SelectedSummaryMode
            p_ReportSetup.SubTypeSummary = l_startingValueReport.SubTypeSummary
        End If

        l_idx = InStr(1, l_objStr, "DET:")
        If (l_idx <> 0) Then
            p_ReportSetup.MultiDetailedStatistics = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            p_ReportSetup.SelectedDetailsMode = CInt(Mid(l_objStr, l_idx + 5, 1))
            p_ReportSetup.SubTypeDetails = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            p_ReportSetup.SelectedDetailsMode = l_startingValueReport.SelectedDetailsMode
            p_ReportSetup.SubTypeDetails = l_startingValueReport.SubTypeDetails
        End If

        l_idx = InStr(1, l_objStr, "SEN:")
        If (l_idx <> 0) Then
            p_ReportSetup.MultiSensitivities = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            p_ReportSetup.SelectedSensitivityMode = CInt(Mid(l_objStr, l_idx + 5, 1))
            p_ReportSetup.SubTypeSensitivities = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            p_ReportSetup.SelectedSensitivityMode = l_startingValueReport.SelectedSensitivityMode
            p_ReportSetup.SubTypeSensitivities = l_startingValueReport.SubTypeSensitivities
        End If

        l_idx = InStr(1, l_objStr, "SCE:")
        If (l_idx <> 0) Then
            p_ReportSetup.MultiScenarios = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            p_ReportSetup.SelectedScenariosMode = CInt(Mid(l_objStr, l_idx + 5, 1))
            p_ReportSetup.SubTypeScenarios = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            p_ReportSetup.SelectedScenariosMode = l_startingValueReport.SelectedScenariosMode
            p_ReportSetup.SubTypeScenarios = l_startingValueReport.SubTypeScenarios
        End If

        l_idx = InStr(1, l_objStr, "TEM:")
        If (l_idx <> 0) Then
            p_ReportSetup.MultiTemplate = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
        Else
            ' TEM: is the one tag whose flag is also reset from defaults when absent.
            p_ReportSetup.MultiTemplate = l_startingValueReport.MultiTemplate
        End If

        l_idx = InStr(1, l_objStr, "SDA:")
        If (l_idx <> 0) Then
            p_ReportSetup.MultiSimulationData = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            p_ReportSetup.SelectedSimulationDataMode = CInt(Mid(l_objStr, l_idx + 5, 1))
            p_ReportSetup.SubTypeSimulationData = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            p_ReportSetup.SelectedSimulationDataMode = l_startingValueReport.SelectedSimulationDataMode
            p_ReportSetup.SubTypeSimulationData = l_startingValueReport.SubTypeSimulationData
        End If

        ' Licensing checks
        If (p_ReportSetup.SubTypeSensitivities = ReportSensitivitiesSubType.SensitivityAndGraph) _
                AndAlso Not p_ReportSetup.Context.PackFeatureIsLicensed(DT.Core.PackFeature.Advanced) Then
            ' Without the Advanced pack feature, a stored SensitivityAndGraph is reduced to the
            ' plain Sensitivity sub-type instead of being kept.
            p_ReportSetup.SubTypeSensitivities = ReportSensitivitiesSubType.Sensitivity
        End If

        If (p_ReportSetup.SubTypeScenarios = ReportScenariosSubType.Scenarios Or p_ReportSetup.SubTypeScenarios = ReportScenariosSubType.ScenariosAndGraph) _
                AndAlso Not p_ReportSetup.Context.PackFeatureIsLicensed(DT.Core.PackFeature.Advanced) Then
            p_ReportSetup.SubTypeScenarios = ReportScenariosSubType.Scenarios
        End If

        Return True
    End Function

    ''' <summary>
    ''' Builds the GRA: block. Distribution and cumulative-overlay formats are single digits per
    ''' report type, and summary and details put an include-graphs T/F in front of them. Scenario
    ''' and sensitivity settings are nested as length-prefixed payloads under SC1:, SE1: and SE2:.
    ''' For example, outputs with distribution format 2 and overlay 0 give "OUT:20".
    ''' </summary>
    Friend Shared Function ReportGraphOptionsToSerialString(ByRef p_ReportSetup As ReportSetup) As String
        Dim result As String = "GRA:"
        result += "OUT:" & CInt(p_ReportSetup.GetDistributionFormatForReportType(ReportType.OutputsV8)).ToString() & CInt(p_ReportSetup.CumulativeOverlayFormat).ToString()
        result += "INS:" & CInt(p_ReportSetup.GetDistributionFormatForReportType(ReportType.InputsV8)).ToString() & CInt(p_ReportSetup.CumulativeOverlayInputsFormat).ToString()
        result += "SUM:" & CStr(IIf(p_ReportSetup.IncludeGraphsSummary = True, "T", "F")) & CInt(p_ReportSetup.GetDistributionFormatForReportType(ReportType.SummaryStatisticsV8)).ToString() & CInt(p_ReportSetup.CumulativeOverlaySummaryFormat).ToString()
        result += "DET:" & CStr(IIf(p_ReportSetup.IncludeGraphsDetails = True, "T", "F")) & CInt(p_ReportSetup.GetDistributionFormatForReportType(ReportType.DetailedStatisticsV8)).ToString() & CInt(p_ReportSetup.CumulativeOverlayDetailsFormat).ToString()

        ' The 0 after SCE: is a fixed filler digit. ReportGraphOptionsFromSerialString skips it
        ' and reads the display mode at offset 5.
        result += "SCE:" & CInt(0).ToString() & CInt(p_ReportSetup.ScenariosAnalysisSetting.DisplayMode).ToString()
        ' SC1: is written before SE1: and SE2:, and each reader finds its DAT: by searching
        ' forward from its own tag.
        result += "SC1:" & ReportScenarioSettingsToSerialString(p_ReportSetup)
        result += "SE1:" & ReportSensitivitySettingsToSerialString(p_ReportSetup)
        result += "SE2:" & ReportSensitivityOutputSettingsToSerialString(p_ReportSetup)
        ' Three single digits: centerline, inner band and outer band statistics, read back at
        ' offsets 4, 5 and 6.
        result += "TSI:" & CInt(p_ReportSetup.TimeSeries_CenterlineStatistic).ToString() & CInt(p_ReportSetup.TimeSeries_InnerBandStatistic).ToString() & CInt(p_ReportSetup.TimeSeries_OuterBandStatistic).ToString()
        ' Two T/F flags: the filters and errors summary first, then graphs.
        result += "SDA:" & CStr(IIf(p_ReportSetup.SimulationDataIncludeFiltersErrorsSummary = True, "T", "F")) & CStr(IIf(p_ReportSetup.SimulationDataIncludeGraphs = True, "T", "F"))

        Return result
    End Function

    ''' <summary>
    ''' Returns length, "DAT:", name, replacing an empty name with "DefaultFile.PDF" so the written
    ''' length is never 0. For example, "DefaultFile.PDF" gives "15DAT:DefaultFile.PDF".
    ''' </summary>
    Friend Shared Function ReportAutomaticFileNameToSerialString(ByRef p_ReportSetup As ReportSetup) As String

        Dim l_name As String = p_ReportSetup.AutomaticReportName
        If l_name = "" Then
            l_name = "DefaultFile.PDF"
        End If

        Return "" & CStr(l_name.Length) & "DAT:" & l_name
    End Function

    ''' <summary>
    ''' Wraps the scenario settings' persistence string in the same length, DAT:, payload frame, so
    ''' the reader takes exactly the payload's characters.
    ''' </summary>
    Friend Shared Function ReportScenarioSettingsToSerialString(ByRef p_ReportSetup As ReportSetup) As String
        Dim l_settingsString As String = p_ReportSetup.ScenariosAnalysisSetting.PersistenceString
        Return "" & CStr(l_settingsString.Length) & "DAT:" & l_settingsString
    End Function

    ''' <summary>
    ''' Same framing for the general sensitivity settings, read back under SE1: into a new
    ''' SensitivitySettings.
    ''' </summary>
    Friend Shared Function ReportSensitivitySettingsToSerialString(ByRef p_ReportSetup As ReportSetup) As String
        Dim l_settingsString As String = p_ReportSetup.SensitivitySettings.SerializeToString()
        Return "" & CStr(l_settingsString.Length) & "DAT:" & l_settingsString
    End Function

    ''' <summary>
    ''' Same framing for the output sensitivity settings, stored under SE2:.
    ''' </summary>
    Friend Shared Function ReportSensitivityOutputSettingsToSerialString(ByRef p_ReportSetup As ReportSetup) As String
        Dim l_settingsString As String = p_ReportSetup.SensitivitySettingsOutputs.SerializeToString()
        Return "" & CStr(l_settingsString.Length) & "DAT:" & l_settingsString
    End Function

    ''' <summary>
    ''' Restores graph, scenario, sensitivity, time-series and simulation-data options from a GRA:
    ''' string. Single-character fields are read at fixed offsets after each tag, and absent tags
    ''' take values from the defaults object. The exception is SC1:, whose absence leaves
    ''' ScenariosAnalysisSetting as it is. p_Context is used only to rebuild scenario settings from
    ''' their persistence string.
    ''' </summary>
    Friend Shared Function ReportGraphOptionsFromSerialString(p_Context As RiskContext, ByVal p_SerialString As String, ByRef p_ReportSetup As ReportSetup) As Boolean
        Dim l_objStr As String
        Dim l_idx As Integer
        Dim l_temp As String
        Dim l_startingValueReport As ReportSetup = p_ReportSetup.GetDefaultsObject

        l_temp = p_SerialString
        l_objStr = StringUtil.GetNextSubString(l_temp, "GRA:")
        l_objStr = l_temp

        l_idx = InStr(1, l_objStr, "OUT:")
        If l_idx <> 0 Then
            ' One character each, so "OUT:20" gives distribution format 2 and overlay 0.
            p_ReportSetup.SetDistributionFormatForReportType(ReportType.OutputsV8, CInt(Mid(l_objStr, l_idx + 4, 1)))
            p_ReportSetup.CumulativeOverlayFormat = CInt(Mid(l_objStr, l_idx + 5, 1))
        Else
            p_ReportSetup.SetDistributionFormatForReportType(ReportType.OutputsV8, l_startingValueReport.GetDistributionFormatForReportType(ReportType.OutputsV8))
            p_ReportSetup.CumulativeOverlayFormat = l_startingValueReport.CumulativeOverlayFormat
        End If

        l_idx = InStr(1, l_objStr, "INS:")
        If l_idx <> 0 Then
            p_ReportSetup.SetDistributionFormatForReportType(ReportType.InputsV8, CInt(Mid(l_objStr, l_idx + 4, 1)))
            p_ReportSetup.CumulativeOverlayInputsFormat = CInt(Mid(l_objStr, l_idx + 5, 1))
        Else
            p_ReportSetup.SetDistributionFormatForReportType(ReportType.InputsV8, l_startingValueReport.GetDistributionFormatForReportType(ReportType.InputsV8))
            p_ReportSetup.CumulativeOverlayInputsFormat = l_startingValueReport.CumulativeOverlayInputsFormat
        End If

        l_idx = InStr(1, l_objStr, "SUM:")
        If l_idx <> 0 Then
            p_ReportSetup.IncludeGraphsSummary = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            p_ReportSetup.SetDistributionFormatForReportType(ReportType.SummaryStatisticsV8, CInt(Mid(l_objStr, l_idx + 5, 1)))
            p_ReportSetup.CumulativeOverlaySummaryFormat = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            ' When SUM: is absent only the two formats are reset. IncludeGraphsSummary keeps its
            ' current value, and DET: below behaves the same way for IncludeGraphsDetails.
            p_ReportSetup.SetDistributionFormatForReportType(ReportType.SummaryStatisticsV8, l_startingValueReport.GetDistributionFormatForReportType(ReportType.SummaryStatisticsV8))
            p_ReportSetup.CumulativeOverlaySummaryFormat = l_startingValueReport.CumulativeOverlaySummaryFormat
        End If

        l_idx = InStr(1, l_objStr, "DET:")
        If l_idx <> 0 Then
            p_ReportSetup.IncludeGraphsDetails = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            p_ReportSetup.SetDistributionFormatForReportType(ReportType.DetailedStatisticsV8, CInt(Mid(l_objStr, l_idx + 5, 1)))
            p_ReportSetup.CumulativeOverlayDetailsFormat = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            p_ReportSetup.SetDistributionFormatForReportType(ReportType.DetailedStatisticsV8, l_startingValueReport.GetDistributionFormatForReportType(ReportType.DetailedStatisticsV8))
            p_ReportSetup.CumulativeOverlayDetailsFormat = l_startingValueReport.CumulativeOverlayDetailsFormat
        End If


        l_idx = InStr(1, l_objStr, "SCE:")
        If l_idx <> 0 Then
            ' Offset 5 skips the filler 0 written after SCE:. SC1: is handled later and replaces
            ' the whole ScenariosAnalysisSetting object when its payload is non-empty, so this
            ' assignment lands on the object that is then replaced.
            p_ReportSetup.ScenariosAnalysisSetting.DisplayMode = CInt(Mid(l_objStr, l_idx + 5, 1))
        Else
            p_ReportSetup.ScenariosAnalysisSetting.DisplayMode = l_startingValueReport.ScenariosAnalysisSetting.DisplayMode
        End If

        l_idx = InStr(1, l_objStr, "SE1:")
        If l_idx <> 0 Then
            ' DAT: is searched from SE1: onward. SC1: is written earlier in the string, so its
            ' frame is not matched here.
            Dim l_datIdx = InStr(l_idx, l_objStr, "DAT:")
            If (l_datIdx <> 0) Then
                ' For "SE1:5DAT:abcde" with the tag at position p, DAT: is found at p+5. Mid(s,
                ' p+4, 1) = "5" gives the length, and five characters are taken from p+9.
                Dim l_len = CInt(Mid(l_objStr, l_idx + 4, l_datIdx - (l_idx + 4)))
                ' A zero length keeps the current SensitivitySettings rather than building one
                ' from an empty payload.
                If l_len <> 0 Then
                    Dim l_settingsString = Mid(l_objStr, l_datIdx + 4, l_len)
                    p_ReportSetup.SensitivitySettings = New SensitivitySettings(l_settingsString)
                End If
            End If
        Else
            ' With the tag absent, the defaults object's SensitivitySettings instance is assigned
            ' directly.
            p_ReportSetup.SensitivitySettings = l_startingValueReport.SensitivitySettings
        End If

        l_idx = InStr(1, l_objStr, "SE2:")
        If l_idx <> 0 Then
            Dim l_datIdx = InStr(l_idx, l_objStr, "DAT:")
            If (l_datIdx <> 0) Then
                Dim l_len = CInt(Mid(l_objStr, l_idx + 4, l_datIdx - (l_idx + 4)))
                If l_len <> 0 Then
                    Dim l_settingsString = Mid(l_objStr, l_datIdx + 4, l_len)
                    p_ReportSetup.SensitivitySettingsOutputs = New SensitivitySettings(l_settingsString)
                End If
            End If
        Else
            ' Same rule as SE1:, applied to the output sensitivity settings.
            p_ReportSetup.SensitivitySettingsOutputs = l_startingValueReport.SensitivitySettingsOutputs
        End If

        l_idx = InStr(1, l_objStr, "SC1:")
        If l_idx <> 0 Then
            Dim l_datIdx = InStr(l_idx, l_objStr, "DAT:")
            If (l_datIdx <> 0) Then
                Dim l_len = CInt(Mid(l_objStr, l_idx + 4, l_datIdx - (l_idx + 4)))
                If l_len <> 0 Then
                    Dim l_settingsString = Mid(l_objStr, l_datIdx + 4, l_len)
                    ' Replaces the whole scenario settings object, built with the risk context
                    ' from the framed payload.
                    p_ReportSetup.ScenariosAnalysisSetting = ScenarioSettings.CreateFromPersistenceString(p_Context, l_settingsString)
                End If
            End If
        End If

        l_idx = InStr(1, l_objStr, "TSI:")
        If l_idx <> 0 Then
            ' Three consecutive digits in the writer's order: centerline, inner band, outer band.
            p_ReportSetup.TimeSeries_CenterlineStatistic = CInt(Mid(l_objStr, l_idx + 4, 1))
            p_ReportSetup.TimeSeries_InnerBandStatistic = CInt(Mid(l_objStr, l_idx + 5, 1))
            p_ReportSetup.TimeSeries_OuterBandStatistic = CInt(Mid(l_objStr, l_idx + 6, 1))
        Else
            p_ReportSetup.TimeSeries_CenterlineStatistic = l_startingValueReport.TimeSeries_CenterlineStatistic
            p_ReportSetup.TimeSeries_InnerBandStatistic = l_startingValueReport.TimeSeries_InnerBandStatistic
            p_ReportSetup.TimeSeries_OuterBandStatistic = l_startingValueReport.TimeSeries_OuterBandStatistic
        End If

        l_idx = InStr(1, l_objStr, "SDA:")
        If l_idx <> 0 Then
            p_ReportSetup.SimulationDataIncludeFiltersErrorsSummary = CBool(IIf(Mid(l_objStr, l_idx + 4, 1) = "T", True, False))
            ' Offsets 4 and 5 match the writer's order: the filters and errors summary flag, then
            ' graphs.
            p_ReportSetup.SimulationDataIncludeGraphs = CBool(IIf(Mid(l_objStr, l_idx + 5, 1) = "T", True, False))
        Else
            p_ReportSetup.SimulationDataIncludeFiltersErrorsSummary = l_startingValueReport.SimulationDataIncludeFiltersErrorsSummary
            p_ReportSetup.SimulationDataIncludeGraphs = l_startingValueReport.SimulationDataIncludeGraphs
        End If

        Return True
    End Function

    ''' <summary>
    ''' Writes all five settings groups for the setup. With a workbook, every group goes to prefixed
    ''' defined names in it. With Nothing, options, multi-selections and graph options go to the
    ''' registry as defaults, while ranges and simulation selections are not saved anywhere.
    ''' </summary>
    Public Shared Sub SaveReportSettings(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        SaveReportOptions(p_Context, p_ReportSetup, p_Workbook)
        SaveReportMultiOptions(p_Context, p_ReportSetup, p_Workbook)
        SaveReportGraphOptions(p_Context, p_ReportSetup, p_Workbook)
        SaveReportRanges(p_Context, p_ReportSetup, p_Workbook)
        SaveReportSimulationSelection(p_Context, p_ReportSetup, p_Workbook)
    End Sub

    ''' <summary>
    ''' Reads the groups in the same order as SaveReportSettings. Ranges are read only from a
    ''' workbook, and each simulation selection falls back to a list holding just 0 when no workbook
    ''' or no valid stored value is available.
    ''' </summary>
    Public Shared Sub GetReportSettings(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        GetReportOptions(p_Context, p_ReportSetup, p_Workbook)
        GetReportMultiOptions(p_Context, p_ReportSetup, p_Workbook)
        GetReportGraphOptions(p_Context, p_ReportSetup, p_Workbook)
        GetReportRanges(p_Context, p_ReportSetup, p_Workbook)
        GetReportSimulationSelection(p_Context, p_ReportSetup, p_Workbook)
    End Sub

    ''' <summary>
    ''' Builds a new SettingDefaults for the context on each call to obtain the base registry path.
    ''' </summary>
    Public Shared Function GetReportsRegistryPath(ByVal p_Context As Main.RiskContext) As String
        Dim l_defaults As Main.SettingDefaults = New Main.SettingDefaults(p_Context)
        Dim l_path = l_defaults.RegistryPersistencePath(False)
        Return l_path & "\" & REPORTS_REGISTRY_PATH
    End Function

    ''' <summary>
    ''' Stores "REP:VER:" plus the product version string, followed by the OPT: block. The workbook
    ''' copy is converted into a local Excel formula string and saved with
    ''' DefinedNameSetLocalFormula, while the other groups use DefinedNameSetStringValue. The
    ''' registry copy is the raw string.
    ''' </summary>
    Friend Shared Sub SaveReportOptions(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        Dim l_versionString As String
        Dim l_versionString2 As String
        Dim l_optionsString As String
        l_versionString = p_Context.Version.VersionString(False)

        l_versionString2 = "REP:VER:" & l_versionString
        ' Passing p_Workbook Is Nothing marks a registry save, which forces AGR to F.
        l_optionsString = ReportOptionsToSerialString(p_ReportSetup, p_Workbook Is Nothing)
        l_versionString2 += l_optionsString
        If (p_Workbook IsNot Nothing) Then
            l_versionString2 = FormulaUtil.ConvertStringIntoLocalExcelFormula(p_Context, l_versionString2, True)
            XLWorkbook.DefinedNameSetLocalFormula(p_Workbook, NEW_STANDARD_PREFIX & REPORT_OPTIONS, l_versionString2, DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
        Else
            RegistryUtil.WriteValue(GetReportsRegistryPath(p_Context), REPORT_OPTIONS, l_versionString2)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same "REP:VER:" and version envelope around the MUL: block, saved as a plain string
    ''' value or a registry value.
    ''' </summary>
    Friend Shared Sub SaveReportMultiOptions(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        Dim l_versionString As String
        Dim l_versionString2 As String
        Dim l_optionsString As String
        l_versionString = p_Context.Version.VersionString(False)

        l_versionString2 = "REP:VER:" & l_versionString
        l_optionsString = ReportMultiSelectionToSerialString(p_ReportSetup)
        l_versionString2 += l_optionsString
        If (p_Workbook IsNot Nothing) Then
            XLWorkbook.DefinedNameSetStringValue(p_Workbook, NEW_STANDARD_PREFIX & c_ReportMuliSelections, l_versionString2, DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
        Else
            RegistryUtil.WriteValue(GetReportsRegistryPath(p_Context), c_ReportMuliSelections, l_versionString2)
        End If
    End Sub

    ''' <summary>
    ''' Uses the same envelope around the GRA: block; the scenario and sensitivity settings travel
    ''' inside it.
    ''' </summary>
    Friend Shared Sub SaveReportGraphOptions(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        Dim l_versionString As String
        Dim l_versionString2 As String
        Dim l_optionsString As String

        l_versionString = p_Context.Version.VersionString(False)

        l_versionString2 = "REP:VER:" & l_versionString
        l_optionsString = ReportGraphOptionsToSerialString(p_ReportSetup)
        l_versionString2 += l_optionsString
        If (p_Workbook IsNot Nothing) Then
            XLWorkbook.DefinedNameSetStringValue(p_Workbook, NEW_STANDARD_PREFIX & c_ReportGraphOptions, l_versionString2, DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
        Else
            RegistryUtil.WriteValue(GetReportsRegistryPath(p_Context), c_ReportGraphOptions, l_versionString2)
        End If
    End Sub

    ''' <summary>
    ''' Writes the full graph-options string, including the SC1: scenario payload, to the active
    ''' workbook under the name SaveReportGraphOptions uses. It overwrites that group rather than a
    ''' separate scenario entry and has no registry branch.
    ''' </summary>
    Friend Shared Sub SaveReportScenarioOptions(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup)
        Dim l_versionString As String
        Dim l_versionString2 As String
        Dim l_optionsString As String

        l_versionString = p_Context.Version.VersionString(False)

        l_versionString2 = "REP:VER:" & l_versionString
        l_optionsString = ReportGraphOptionsToSerialString(p_ReportSetup)
        l_versionString2 += l_optionsString
        XLWorkbook.DefinedNameSetStringValue(p_Context.ExcelApplication.ActiveWorkbook, NEW_STANDARD_PREFIX & c_ReportGraphOptions, l_versionString2, DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
    End Sub

    ''' <summary>
    ''' For each report type, stores the selected range array as a range-reference string, or
    ''' deletes the name when the selection is Nothing so a range from an earlier save is not read
    ''' back. Nothing is written when no workbook is given.
    ''' </summary>
    Friend Shared Sub SaveReportRanges(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        If (p_Workbook IsNot Nothing) Then
            If Not IsNothing(p_ReportSetup.GetSelectedRangeForReportType(ReportType.OutputsV8)) Then
                StoreArrayRangeAsStringReference(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeOutputs, p_ReportSetup.GetSelectedRangeForReportType(ReportType.OutputsV8), DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
            Else
                XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeOutputs)
            End If

            If Not IsNothing(p_ReportSetup.GetSelectedRangeForReportType(ReportType.InputsV8)) Then
                StoreArrayRangeAsStringReference(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeInputs, p_ReportSetup.GetSelectedRangeForReportType(ReportType.InputsV8), DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
            Else
                XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeInputs)
            End If

            If Not IsNothing(p_ReportSetup.GetSelectedRangeForReportType(ReportType.SummaryStatisticsV8)) Then
                StoreArrayRangeAsStringReference(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSummary, p_ReportSetup.GetSelectedRangeForReportType(ReportType.SummaryStatisticsV8), DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
            Else
                XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSummary)
            End If

            If Not IsNothing(p_ReportSetup.GetSelectedRangeForReportType(ReportType.DetailedStatisticsV8)) Then
                StoreArrayRangeAsStringReference(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeDetails, p_ReportSetup.GetSelectedRangeForReportType(ReportType.DetailedStatisticsV8), DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
            Else
                XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeDetails)
            End If

            If Not IsNothing(p_ReportSetup.GetSelectedRangeForReportType(ReportType.SensitivitiesV8)) Then
                StoreArrayRangeAsStringReference(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSensitivity, p_ReportSetup.GetSelectedRangeForReportType(ReportType.SensitivitiesV8), DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
            Else
                XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSensitivity)
            End If

            If Not IsNothing(p_ReportSetup.GetSelectedRangeForReportType(ReportType.ScenariosV8)) Then
                StoreArrayRangeAsStringReference(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeScenarios, p_ReportSetup.GetSelectedRangeForReportType(ReportType.ScenariosV8), DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
            Else
                XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeScenarios)
            End If

            If Not IsNothing(p_ReportSetup.GetSelectedRangeForReportType(ReportType.SimulationData)) Then
                StoreArrayRangeAsStringReference(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSimulationData, p_ReportSetup.GetSelectedRangeForReportType(ReportType.SimulationData), DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
            Else
                XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSimulationData)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Deletes the seven per-type range names. Simulation-selection bitmaps and option strings stay
    ''' in the workbook.
    ''' </summary>
    Public Shared Sub ResetSelectedExcelRanges(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        If (p_Workbook IsNot Nothing) Then
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeOutputs)
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeInputs)
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSummary)
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeDetails)
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSensitivity)
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeScenarios)
            XLWorkbook.DefinedNameDeleteIfExists(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSimulationData)
        End If
    End Sub

    ''' <summary>
    ''' Applies ResetSelectedExcelRanges to each workbook open in the context's Excel application.
    ''' </summary>
    Public Shared Sub ResetAllSelectedExcelRanges(ByVal p_Context As Main.RiskContext)
        For Each eachWb As Workbook In p_Context.ExcelApplication.Workbooks
            ResetSelectedExcelRanges(eachWb)
        Next
    End Sub


    ''' <summary>
    ''' Chooses the bitmap width: the number of completed simulations when results exist, otherwise
    ''' the configured simulation count. It then saves one bitmap per report type, and indices at or
    ''' above that width are dropped during encoding.
    ''' </summary>
    Friend Shared Sub SaveReportSimulationSelection(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        Dim l_numSimulations As Integer = 1

        If (p_ReportSetup.HasSimulationResults) Then
            l_numSimulations = p_Context.SimulationResults.NumCompletedSimulations
        Else
            l_numSimulations = p_ReportSetup.SimulationSettings.NumSimulations
        End If

        SerializeSimulationSelection(p_Context, p_ReportSetup.SelectedSimulationsOutputs, "OUT", p_Workbook, l_numSimulations)
        SerializeSimulationSelection(p_Context, p_ReportSetup.SelectedSimulationsInputs, "INS", p_Workbook, l_numSimulations)
        SerializeSimulationSelection(p_Context, p_ReportSetup.SelectedSimulationsDetails, "DET", p_Workbook, l_numSimulations)
        SerializeSimulationSelection(p_Context, p_ReportSetup.SelectedSimulationsSummary, "SUM", p_Workbook, l_numSimulations)
        SerializeSimulationSelection(p_Context, p_ReportSetup.SelectedSimulationsSensitivities, "SEN", p_Workbook, l_numSimulations)
        SerializeSimulationSelection(p_Context, p_ReportSetup.SelectedSimulationsScenarios, "SCE", p_Workbook, l_numSimulations)
        SerializeSimulationSelection(p_Context, p_ReportSetup.SelectedSimulationsSimulationData, "SDA", p_Workbook, l_numSimulations)
    End Sub

    ''' <summary>
    ''' Encodes a list of zero-based simulation indices as a bit array of p_CompletedSimulations
    ''' bits, packs it into bytes and stores the Base64 text under the selection name plus p_Prefix.
    ''' A Nothing list leaves any stored name unchanged, and without a workbook nothing is saved.
    ''' </summary>
    Private Shared Sub SerializeSimulationSelection(ByVal p_Context As Main.RiskContext, ByVal p_SelectedList As List(Of Integer), ByVal p_Prefix As String, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_CompletedSimulations As Integer)
        If (Not IsNothing(p_SelectedList)) Then
            Dim l_BitMap As New System.Collections.BitArray(p_CompletedSimulations)
            ' The division gives a fractional upper bound that is converted to an integer, leaving
            ' at least one spare byte. For example, 100 simulations give (7+100)/8 = 13.375,
            ' converted to 13, so the array has 14 bytes, enough for the 13 that CopyTo needs.
            Dim l_ByteArray((7 + l_BitMap.Length) / 8) As Byte
            ' Out-of-range indices are skipped rather than raising, and a duplicate just sets the
            ' same bit again. For example, {0, 2} with 4 simulations sets bits 0 and 2, giving
            ' bytes {5, 0} and the text "BQA=".
            p_SelectedList.ForEach(Sub(x As Integer) If x < l_BitMap.Count Then l_BitMap(x) = True)

            ' CopyTo puts bit 0 into the lowest bit of byte 0. Unused trailing bits and the spare
            ' byte stay zero.
            l_BitMap.CopyTo(l_ByteArray, 0)
            Dim l_Result = Convert.ToBase64String(l_ByteArray)

            If (p_Workbook IsNot Nothing) Then
                XLWorkbook.DefinedNameSetStringValue(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedSimulations & p_Prefix, l_Result, DEBUG_FORCE_EXCEL_NAMES_VISIBLE)
            End If
        End If

    End Sub


    ''' <summary>
    ''' Every type is assigned whatever ParseStringToRangeOfArray returns, even for names that do
    ''' not exist, so the setup's previous selections are always replaced when a workbook is given.
    ''' </summary>
    Friend Shared Sub GetReportRanges(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        If (p_Workbook IsNot Nothing) Then
            p_ReportSetup.SetSelectedRangeForReportType(ReportType.OutputsV8, GetStoredRangeArrayFromDefinedRangeName(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeOutputs))
            p_ReportSetup.SetSelectedRangeForReportType(ReportType.InputsV8, GetStoredRangeArrayFromDefinedRangeName(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeInputs))
            p_ReportSetup.SetSelectedRangeForReportType(ReportType.SummaryStatisticsV8, GetStoredRangeArrayFromDefinedRangeName(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSummary))
            p_ReportSetup.SetSelectedRangeForReportType(ReportType.DetailedStatisticsV8, GetStoredRangeArrayFromDefinedRangeName(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeDetails))
            p_ReportSetup.SetSelectedRangeForReportType(ReportType.SensitivitiesV8, GetStoredRangeArrayFromDefinedRangeName(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSensitivity))
            p_ReportSetup.SetSelectedRangeForReportType(ReportType.ScenariosV8, GetStoredRangeArrayFromDefinedRangeName(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeScenarios))
            p_ReportSetup.SetSelectedRangeForReportType(ReportType.SimulationData, GetStoredRangeArrayFromDefinedRangeName(p_Context, p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedRangeSimulationData))
        End If
    End Sub

    ''' <summary>
    ''' Prefers the workbook's own name and falls back to the registry defaults when it is missing,
    ''' so a workbook without saved report options inherits the stored defaults. If neither source
    ''' has a value, the setup is left untouched.
    ''' </summary>
    Friend Shared Sub GetReportOptions(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        Dim l_Result As String = Nothing

        If (p_Workbook IsNot Nothing) Then
            l_Result = XLWorkbook.DefinedNameGetStringValue(p_Workbook, NEW_STANDARD_PREFIX & REPORT_OPTIONS, Nothing)
            If l_Result = Nothing Then
                l_Result = RegistryUtil.ReadValue(GetReportsRegistryPath(p_Context), REPORT_OPTIONS, DirectCast(Nothing, String))
            End If
        Else
            l_Result = RegistryUtil.ReadValue(GetReportsRegistryPath(p_Context), REPORT_OPTIONS, DirectCast(Nothing, String))
        End If
        If (l_Result <> Nothing) Then
            ReportOptionsFromSerialString(l_Result, p_ReportSetup)
        End If
    End Sub

    ''' <summary>
    ''' Same workbook-then-registry lookup as GetReportOptions, for the MUL: string.
    ''' </summary>
    Friend Shared Sub GetReportMultiOptions(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        Dim l_Result As String

        If (p_Workbook IsNot Nothing) Then
            l_Result = XLWorkbook.DefinedNameGetStringValue(p_Workbook, NEW_STANDARD_PREFIX & c_ReportMuliSelections, Nothing)
            If l_Result = Nothing Then
                l_Result = RegistryUtil.ReadValue(GetReportsRegistryPath(p_Context), c_ReportMuliSelections, DirectCast(Nothing, String))
            End If
        Else
            l_Result = RegistryUtil.ReadValue(GetReportsRegistryPath(p_Context), c_ReportMuliSelections, DirectCast(Nothing, String))
        End If
        If (l_Result <> Nothing) Then
            ReportMultiSelectionsFromSerialString(l_Result, p_ReportSetup)
        End If
    End Sub

    ''' <summary>
    ''' Same workbook-then-registry lookup for the GRA: string. The context is passed on so scenario
    ''' settings can be rebuilt.
    ''' </summary>
    Friend Shared Sub GetReportGraphOptions(ByVal p_Context As Main.RiskContext, ByRef p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        Dim l_Result As String

        If (p_Workbook IsNot Nothing) Then
            l_Result = XLWorkbook.DefinedNameGetStringValue(p_Workbook, NEW_STANDARD_PREFIX & c_ReportGraphOptions, Nothing)
            If l_Result = Nothing Then
                l_Result = RegistryUtil.ReadValue(GetReportsRegistryPath(p_Context), c_ReportGraphOptions, DirectCast(Nothing, String))
            End If
        Else
            l_Result = RegistryUtil.ReadValue(GetReportsRegistryPath(p_Context), c_ReportGraphOptions, DirectCast(Nothing, String))
        End If
        If (l_Result <> Nothing) Then
            ReportGraphOptionsFromSerialString(p_Context, l_Result, p_ReportSetup)
        End If
    End Sub

    ''' <summary>
    ''' Replaces all seven selection lists. Each falls back to a list holding only simulation 0 when
    ''' nothing usable is stored.
    ''' </summary>
    Private Shared Sub GetReportSimulationSelection(ByVal p_Context As Main.RiskContext, ByVal p_ReportSetup As Main.ReportSetup, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        p_ReportSetup.SelectedSimulationsOutputs = DeserializeSimulationSelection(p_Context, "OUT", p_Workbook)
        p_ReportSetup.SelectedSimulationsInputs = DeserializeSimulationSelection(p_Context, "INS", p_Workbook)
        p_ReportSetup.SelectedSimulationsDetails = DeserializeSimulationSelection(p_Context, "DET", p_Workbook)
        p_ReportSetup.SelectedSimulationsSummary = DeserializeSimulationSelection(p_Context, "SUM", p_Workbook)
        p_ReportSetup.SelectedSimulationsSensitivities = DeserializeSimulationSelection(p_Context, "SEN", p_Workbook)
        p_ReportSetup.SelectedSimulationsScenarios = DeserializeSimulationSelection(p_Context, "SCE", p_Workbook)
        p_ReportSetup.SelectedSimulationsSimulationData = DeserializeSimulationSelection(p_Context, "SDA", p_Workbook)
    End Sub

    ''' <summary>
    ''' Reverses SerializeSimulationSelection by decoding the Base64 bitmap and returning the
    ''' indices of set bits in ascending order. The fallback "0" used for a missing name is not
    ''' valid Base64, so FromBase64String throws and the method returns a list holding 0. The same
    ''' happens for a corrupt value and when no workbook is given.
    ''' </summary>
    Private Shared Function DeserializeSimulationSelection(ByVal p_Context As Main.RiskContext, ByVal p_Suffix As String, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook) As List(Of Integer)
        Dim Result As New List(Of Integer)

        If (p_Workbook IsNot Nothing) Then
            Dim l_Result As String
            Dim l_BinaryStr As Byte()

            l_Result = XLWorkbook.DefinedNameGetStringValue(p_Workbook, NEW_STANDARD_PREFIX & c_ReportSelectedSimulations & p_Suffix, "0")

            Try
                l_BinaryStr = Convert.FromBase64String(l_Result)
            Catch ex As Exception
                Result.Add(0)
                Return Result
            End Try

            ' The padding bits written by SerializeSimulationSelection are clear, so the spare
            ' byte adds no indices.
            Dim l_BitArray As New System.Collections.BitArray(l_BinaryStr)
            For idx As Integer = 0 To l_BitArray.Length - 1
                If l_BitArray.Get(idx) Then
                    Result.Add(idx)
                End If
            Next
        Else
            Result.Add(0)
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Resets the setup to its built-in defaults, then overlays the registry-stored options,
    ''' multi-selections and graph options. With no workbook, ranges are skipped and every
    ''' simulation selection becomes a list holding 0.
    ''' </summary>
    Public Shared Sub GetReportDefaultSettings(ByRef setting As Main.ReportSetup)
        setting.SetDefaults()
        GetReportSettings(setting.Context, setting, Nothing)
    End Sub

    ''' <summary>
    ''' Tries the local-formula form first. If either parsing or storing throws, it retries with the
    ''' US form, and a second failure is rethrown to the caller.
    ''' </summary>
    Private Shared Sub StoreArrayRangeAsStringReference(ByVal p_AddinContext As DT.XLUtil.AddinContext, p_Workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_RangeName As String, ByVal p_RangeArray() As Microsoft.Office.Interop.Excel.Range, ByVal p_Visible As Boolean)
        Dim l_ResultantString As String

        Try
            l_ResultantString = DT.XLUtil.FormulaUtil.ParseRangeOfArrayToString(p_AddinContext, p_RangeArray, True, True)
            XLWorkbook.DefinedNameSetStringRangeReferenceLocal(p_Workbook, p_RangeName, l_ResultantString, p_Visible)
        Catch localEx As Exception
            Try
                l_ResultantString = DT.XLUtil.FormulaUtil.ParseRangeOfArrayToString(p_AddinContext, p_RangeArray, False, True)
                XLWorkbook.DefinedNameSetStringRangeReferenceUS(p_Workbook, p_RangeName, l_ResultantString, p_Visible)
            Catch ex As Exception
                Throw ex
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Reads the stored reference text, passing Nothing as the fallback for a missing name, and
    ''' parses it into a range array. How an absent or unparseable reference turns out is left to
    ''' ParseStringToRangeOfArray.
    ''' </summary>
    Private Shared Function GetStoredRangeArrayFromDefinedRangeName(ByVal p_AddinContext As DT.XLUtil.AddinContext, ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, ByVal p_RangeName As String) As Microsoft.Office.Interop.Excel.Range()
        Dim l_ResultantString As String

        l_ResultantString = DT.XLUtil.XLWorkbook.DefinedNameGetStringValue(p_Workbook, p_RangeName, Nothing)
        Return DT.XLUtil.FormulaUtil.ParseStringToRangeOfArray(p_AddinContext, l_ResultantString)
    End Function
End Class
