' Supplies the localized text and limits that report generation needs, and fills report sheets
' with simulation samples. Header labels and warning messages are looked up in per-category string
' servers by report type, subtype and, for missing inputs or outputs, the selected ranges. The row
' limit for statistics tables comes from a user registry option. The sheet-fill routine finds two
' placeholder cells in the used range and writes one column of samples under each labelled cell.
' It then numbers the iterations down the placeholder's column and copies the placeholder row's
' formats to every data row, reporting progress to an optional window.
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI

Imports Galvator.Risk.Main

Partial Public Class Utilities

    ''' <summary>
    ''' Returns the page-header title in two steps: it switches on the report type, then on the one
    ''' subtype property of p_ReportSetup that belongs to that type. Several subtypes share one
    ''' resource key. Any type or subtype not listed raises PalException instead of returning an
    ''' empty label.
    ''' </summary>
    Public Shared Function GetHeaderLabelForReportType(ByVal p_ReportType As ReportType, ByVal p_ReportSetup As ReportSetup) As String
        ' A Static local in a Shared function is initialized once, on the first call, from that
        ' call's setup context. Later calls reuse the same StringServer whatever setup they pass.
        Static stringServer As StringServer = p_ReportSetup.Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_PageHeader_Report")

        'build header based on appropriate subTypes
        Select Case p_ReportType
            ' Only SubTypeOutputs is read for this type; the other subtype properties of the setup
            ' play no part here.
            Case ReportType.OutputsV8
                Select Case p_ReportSetup.SubTypeOutputs
                    Case ReportOutputsSubType.Graphs
                        Return stringServer.ResourceString("GraphOutputReport", Nothing, Nothing, Nothing)
                    Case ReportOutputsSubType.LegacyQR
                        Return stringServer.ResourceString("CompactOutputReport", Nothing, Nothing, Nothing)
                    Case ReportOutputsSubType.SummaryTables
                        Return stringServer.ResourceString("TableReport", Nothing, Nothing, Nothing)
                    Case ReportOutputsSubType.Sensitivity
                        Return stringServer.ResourceString("SensitivityReport", Nothing, Nothing, Nothing)
                    Case ReportOutputsSubType.OverlayOutputs
                        Return stringServer.ResourceString("OverlaidOutputsReport", Nothing, Nothing, Nothing)
                    Case ReportOutputsSubType.OverlaySimulations
                        Return stringServer.ResourceString("OverlaidSimulationsReportOutputs", Nothing, Nothing, Nothing)
                    Case Else
                        Throw New PalException("Unexpected enumeration.")
                End Select
            Case ReportType.InputsV8
                Select Case p_ReportSetup.SubTypeInputs
                    Case ReportInputsSubType.GraphAndTable
                        Return stringServer.ResourceString("InputReport", Nothing, Nothing, Nothing)
                    Case ReportInputsSubType.OverlayResults
                        Return stringServer.ResourceString("OverlaidInputsReport", Nothing, Nothing, Nothing)
                    Case ReportInputsSubType.OverlaySimulations
                        Return stringServer.ResourceString("OverlaidSimulationsReportInputs", Nothing, Nothing, Nothing)
                    Case ReportInputsSubType.TimeSeries
                        Return stringServer.ResourceString("TimeSeriesReport", Nothing, Nothing, Nothing)
                    Case Else
                        Throw New PalException("Unexpected enumeration.")
                End Select
            Case ReportType.SummaryStatisticsV8
                Select Case p_ReportSetup.SubTypeSummary
                    Case ReportSummarySubType.InputsOutputs
                        Return stringServer.ResourceString("SummaryStatisticsReport", Nothing, Nothing, Nothing)
                    Case ReportSummarySubType.InputsOutputsTable
                        Return stringServer.ResourceString("SummaryStatisticsReport", Nothing, Nothing, Nothing)
                    Case ReportSummarySubType.InputsOutputs
                        Return stringServer.ResourceString("SummaryStatisticsReport", Nothing, Nothing, Nothing)
                    Case Else
                        Throw New PalException("Unexpected enumeration.")
                End Select
            Case ReportType.DetailedStatisticsV8
                Select Case p_ReportSetup.SubTypeDetails
                    Case ReportDetailsSubType.InputsOutputs
                        Return stringServer.ResourceString("DetailedStatisticsReport", Nothing, Nothing, Nothing)
                    Case ReportDetailsSubType.InputsOutputsTable
                        Return stringServer.ResourceString("DetailedStatisticsReport", Nothing, Nothing, Nothing)
                    Case ReportDetailsSubType.InputsOutputs
                        Return stringServer.ResourceString("DetailedStatisticsReport", Nothing, Nothing, Nothing)
                    Case Else
                        Throw New PalException("Unexpected enumeration.")
                End Select
            Case ReportType.SensitivitiesV8
                Select Case p_ReportSetup.SubTypeSensitivities
                    Case ReportSensitivitiesSubType.SensitivityAndGraph
                        Return stringServer.ResourceString("SensitivityReport", Nothing, Nothing, Nothing)
                    Case ReportSensitivitiesSubType.Sensitivity
                        Return stringServer.ResourceString("SensitivityReport", Nothing, Nothing, Nothing)
                    Case ReportSensitivitiesSubType.SensitivityAndGraph
                        Return stringServer.ResourceString("SensitivityReport", Nothing, Nothing, Nothing)
                    Case Else
                        Throw New PalException("Unexpected enumeration.")
                End Select
            Case ReportType.ScenariosV8
                Select Case p_ReportSetup.SubTypeScenarios
                    Case ReportScenariosSubType.ScenariosAndGraph
                        Return stringServer.ResourceString("ScenariosReport", Nothing, Nothing, Nothing)
                    Case ReportScenariosSubType.ScenariosScatters
                        Return stringServer.ResourceString("ScenariosScatterReport", Nothing, Nothing, Nothing)
                    Case ReportScenariosSubType.Scenarios
                        Return stringServer.ResourceString("ScenariosReport", Nothing, Nothing, Nothing)
                    Case Else
                        Throw New PalException("Unexpected enumeration.")
                End Select
            Case ReportType.SimulationData
                Select Case p_ReportSetup.SubTypeSimulationData
                    Case ReportSimulationDataSubType.Outputs
                        Return stringServer.ResourceString("SimulationData", Nothing, Nothing, Nothing)
                    Case ReportSimulationDataSubType.Inputs
                        Return stringServer.ResourceString("SimulationData", Nothing, Nothing, Nothing)
                    Case ReportSimulationDataSubType.InputsOutputs
                        Return stringServer.ResourceString("SimulationData", Nothing, Nothing, Nothing)
                    Case Else
                        Throw New PalException("Unexpected enumeration.")
                End Select
            ' Template sheets are not split by subtype, so their label is returned directly.
            Case ReportType.TemplateSheetV8
                Return stringServer.ResourceString("TemplateReport", Nothing, Nothing, Nothing)
            Case Else
                Throw New PalException("Unexpected enumeration.")
        End Select
    End Function

    ''' <summary>
    ''' Returns a localized warning for one WarningMessageType. Only InputOutputMissing uses the
    ''' report type, setup and range; the other kinds map straight to fixed resource keys. Kinds not
    ''' listed yield an empty string rather than an exception.
    ''' </summary>
    Public Shared Function GetReportWarningMessage(ByVal p_ReportType As ReportType, _
                                                   ByVal p_Reportsetup As ReportSetup, _
                                                   ByVal p_WarningMessageType As WarningMessageType, _
                                                   ByVal p_ExcelRange() As Excel.Range) As String
        ' As in GetHeaderLabelForReportType, this Static server stays bound to the context of the
        ' first call's setup.
        Static stringServer As StringServer = p_Reportsetup.Context.CreateStringServer(LocalizedStringCategory.Reports, "Reports_ReportWarning")

        ' lstrIOTypes becomes the middle of a resource key, so it is set to exactly Inputs,
        ' Outputs or OutputsInputs. Report types not matched below leave it empty, which produces
        ' keys such as NoFoundInModel.
        Dim lstrIOTypes As String = String.Empty        'determine if we need to build message for inputs, outputs or both
        Dim lstrWarningMessage As String

        Select Case p_WarningMessageType
            Case WarningMessageType.InputOutputMissing
                Select Case p_ReportType
                    Case ReportType.OutputsV8, ReportType.SensitivitiesV8, _
                         ReportType.ScenariosV8
                        lstrIOTypes = "Outputs"

                    Case ReportType.InputsV8
                        lstrIOTypes = "Inputs"

                    Case ReportType.DetailedStatisticsV8
                        Select Case p_Reportsetup.SubTypeDetails
                            Case ReportDetailsSubType.InputsOutputs
                                lstrIOTypes = "Outputs"

                            Case ReportDetailsSubType.InputsOutputsTable
                                lstrIOTypes = "Inputs"

                            Case Else
                                ' For other subtypes the message names whichever list is empty,
                                ' checking inputs first. With 0 inputs and 0 outputs it says
                                ' Inputs; with 3 inputs and 0 outputs it says Outputs; with both
                                ' non-empty it uses the combined key.
                                If p_Reportsetup.InputResultRefsSDetails.Count = 0 Then
                                    lstrIOTypes = "Inputs"
                                ElseIf p_Reportsetup.OutputResultRefsDetails.Count = 0 Then
                                    lstrIOTypes = "Outputs"
                                Else
                                    lstrIOTypes = "OutputsInputs"
                                End If
                        End Select
                    Case ReportType.SummaryStatisticsV8
                        Select Case p_Reportsetup.SubTypeSummary
                            Case ReportSummarySubType.InputsOutputs
                                lstrIOTypes = "Outputs"

                            Case ReportSummarySubType.InputsOutputsTable
                                lstrIOTypes = "Inputs"

                            Case Else
                                ' Same rule as for detailed statistics, using the summary
                                ' reference lists.
                                If p_Reportsetup.InputResultRefsSummary.Count = 0 Then
                                    lstrIOTypes = "Inputs"
                                ElseIf p_Reportsetup.OutputResultRefsSummary.Count = 0 Then
                                    lstrIOTypes = "Outputs"
                                Else
                                    lstrIOTypes = "OutputsInputs"
                                End If
                        End Select
                    Case ReportType.SimulationData
                        Select Case p_Reportsetup.SubTypeSimulationData
                            Case ReportSimulationDataSubType.Outputs
                                lstrIOTypes = "Outputs"
                            Case ReportSimulationDataSubType.Inputs
                                lstrIOTypes = "Inputs"
                            Case Else
                                ' Same rule again, applied to the simulation-data reference lists.
                                If p_Reportsetup.SimulationDataInputResultsRef.Count = 0 Then
                                    lstrIOTypes = "Inputs"
                                ElseIf p_Reportsetup.SimulationDataOutputResultsRef.Count = 0 Then
                                    lstrIOTypes = "Outputs"
                                Else
                                    lstrIOTypes = "OutputsInputs"
                                End If
                        End Select
                End Select

                ' Without an explicit range, the setup's own selection for this report type is
                ' used. A Nothing selection yields the model-wide key, e.g. NoOutputsFoundInModel.
                If p_ExcelRange Is Nothing Then
                    Dim larngForReportType() As Excel.Range = p_Reportsetup.GetSelectedRangeForReportType(p_ReportType)
                    If larngForReportType Is Nothing Then
                        Return stringServer.ResourceString("No" & lstrIOTypes & "FoundInModel", Nothing, Nothing, Nothing)
                    Else
                        ' The selected ranges are joined into one text, which becomes the first
                        ' argument of a key such as NoInputsFoundInSelectedRange.
                        lstrWarningMessage = FormulaUtil.ParseRangeOfArrayToString(p_Reportsetup.Context, larngForReportType, True, False)
                        lstrWarningMessage = StringUtil.RemoveLeadingString(lstrWarningMessage, "=")
                        Return stringServer.ResourceString("No" & lstrIOTypes & "FoundInSelectedRange", lstrWarningMessage, Nothing, Nothing)
                    End If
                Else
                    ' An explicit p_ExcelRange takes precedence over the setup's selection for the
                    ' report type.
                    lstrWarningMessage = FormulaUtil.ParseRangeOfArrayToString(p_Reportsetup.Context, p_ExcelRange, True, False)
                    ' The leading "=" is stripped, as in the report-selection branch above.
                    lstrWarningMessage = StringUtil.RemoveLeadingString(lstrWarningMessage, "=")
                    Return stringServer.ResourceString("No" & lstrIOTypes & "FoundInSelectedRange", lstrWarningMessage, Nothing, Nothing)
                End If
            Case WarningMessageType.SimulationMissing
                Return stringServer.ResourceString("TheSelectedSimulationsCouldntBeFound", Nothing, Nothing, Nothing)
            Case WarningMessageType.TooManyOutputs
                Return stringServer.ResourceString("TooManyOutputs", Nothing, Nothing, Nothing)
            Case WarningMessageType.TooManyInputs
                Return stringServer.ResourceString("TooManyInputs", Nothing, Nothing, Nothing)
            Case WarningMessageType.TooManyInputsOutputs
                Return stringServer.ResourceString("TooManyInputsOutputs", Nothing, Nothing, Nothing)
            Case WarningMessageType.TemplatesNotAvailableDueToLicense
                Return stringServer.ResourceString("TemplateReportNotAvailableDueToLicense", Nothing, Nothing, Nothing)
            Case WarningMessageType.TemplatesNotAvailableDueToProtectedWorkbook
                Return stringServer.ResourceString("TemplateReportNotAvailableDueToProtectedWorkbook", Nothing, Nothing, Nothing)
            Case WarningMessageType.CalculationMethodNotSupportedWithLicense
                Return stringServer.ResourceString("CalculatedMethodNotSupportedWithLicense", Nothing, Nothing, Nothing)
            Case Else
                Return String.Empty
        End Select
    End Function

    ''' <summary>
    ''' Inputs and outputs are capped at 100 per report. Summary and detailed statistics instead
    ''' read the cap from the user-options registry value "Custom Table Report Limit", passing 500
    ''' as its default. The value goes through ToString and CInt, so stored non-numeric text raises
    ''' InvalidCastException.
    ''' </summary>
    Public Shared Function GetInputsOutputsLimitForReportType(ByVal p_Context As ProductContext, ByVal p_ReportType As ReportType) As Integer
        Dim lintInputsOutputsLimit As Integer = 100

        If p_ReportType = ReportType.SummaryStatisticsV8 Or p_ReportType = ReportType.DetailedStatisticsV8 Then
            lintInputsOutputsLimit = CInt(RegistryUtil.ReadValue(p_Context.RootRegistryKey(RegistryBranch.UserOptions), "Custom Table Report Limit", 500).ToString)
        End If

        Return lintInputsOutputsLimit
    End Function

    ''' <summary>
    ''' Fills a template sheet with one simulation's samples. Each non-empty cell in the row of
    ''' p_CellRefPlaceholder is read as a fully qualified cell reference. The matching input or
    ''' output result has its samples written down that cell's column, starting at the row of
    ''' p_DataPlaceholder, and the label cell is then replaced with the result's workbook-qualified
    ''' address.
    ''' </summary>
    Public Shared Sub AddSimulationDataResultsToSheet(ByVal p_DestinationSheet As Worksheet, _
                                                ByVal p_SimulationIndex As Integer, _
                                                ByVal p_SimulationResults As SimulationResults, _
                                                ByVal p_CellRefPlaceholder As String, _
                                                ByVal p_PlaceholderReplacement As String, _
                                                ByVal p_DataPlaceholder As String, _
                                                ByVal p_IsOutputData As Boolean, _
                                                ByVal p_SimpleProgressWindow As ISimpleProgressWindow, _
                                                ByRef p_NumIterationsIncluded As Integer, _
                                                ByVal p_ProgressIncreaseFactor As Integer)
        Dim lrngUsedRange As Excel.Range = p_DestinationSheet.UsedRange
        Dim lrngCellRefPlaceholder As Excel.Range
        Dim lrngDataPlaceholder As Excel.Range

        ' Any exception ends the fill and is passed to the caller. Cells written before the failure remain, and
        ' p_NumIterationsIncluded is not updated.
        Try
            ' A placeholder must match a whole cell value with exact case. Only the used range is
            ' searched, and the first hit in row order wins.
            lrngCellRefPlaceholder = lrngUsedRange.Find(What:=p_CellRefPlaceholder, After:=Type.Missing, LookIn:=XlFindLookIn.xlValues, LookAt:=XlLookAt.xlWhole, _
                                                        SearchOrder:=XlSearchOrder.xlByRows, SearchDirection:=XlSearchDirection.xlNext, MatchCase:=True, SearchFormat:=False)
            ' A sheet lacking either placeholder is left untouched, and p_NumIterationsIncluded
            ' keeps its incoming value.
            If lrngCellRefPlaceholder Is Nothing Then
                Return
            End If

            lrngDataPlaceholder = lrngUsedRange.Find(What:=p_DataPlaceholder, After:=Type.Missing, LookIn:=XlFindLookIn.xlValues, LookAt:=XlLookAt.xlWhole, _
                                                     SearchOrder:=XlSearchOrder.xlByRows, SearchDirection:=XlSearchDirection.xlNext, MatchCase:=True, SearchFormat:=False)
            If lrngDataPlaceholder Is Nothing Then
                Return
            End If

            Dim lApp As Excel.Application = p_SimulationResults.Context.ExcelApplication

            ' ToList materializes every cell of the placeholder's entire row when the query is
            ' built. The emptiness filter runs only as the loop enumerates it.
            Dim lrngCellRefCells = From rngCell In lrngCellRefPlaceholder.EntireRow.Cells.Cast(Of Excel.Range)().ToList() _
                                Where Not XLRange.IsEmpty(rngCell)

            Dim lstrLabelString As String = Nothing
            Dim lintLabelStringCellIndex As Integer = 0
            Dim lintLabelCounter As Integer = 1
            ' The rows below the data placeholder, less one, bound the sample count. For example,
            ' a 1,048,576-row sheet with the placeholder in row 6 gives 1,048,569, which is then
            ' capped to 1,000,000 and to the simulation's completed iterations; a run of 5,000
            ' iterations therefore writes 5,000 rows.
            Dim lintAvailableRows As Integer = lrngCellRefPlaceholder.Worksheet.Rows.Count - lrngDataPlaceholder.Row - 1        'Trap maximum number of rows available
            lintAvailableRows = Math.Min(lintAvailableRows, 1000000)                                                            'Trap maximum number of rows available
            Dim lintTotalIterationsToSave As Integer = Math.Min(p_SimulationResults.NumCompletedIterations(p_SimulationIndex), lintAvailableRows) 'Trap maximum number of rows available

            For Each lrngLabelCell In lrngCellRefCells
                ' Consecutive labels naming the same cell get increasing indices, so repeated
                ' references pick successive results for that cell: labels A, A, B give 0, 1, 0.
                ' The first comparison is against Nothing, which String.CompareTo ranks lower, so
                ' the first label gets 0. Only adjacent repeats count, so A, B, A gives 0, 0, 0.
                If lrngLabelCell.Value.ToString.CompareTo(lstrLabelString) = 0 Then
                    lintLabelStringCellIndex += 1
                Else
                    lintLabelStringCellIndex = 0
                End If

                lstrLabelString = lrngLabelCell.Value.ToString
                Dim lenumResultType As SimulatedResultReferenceType

                If p_IsOutputData Then
                    lenumResultType = SimulatedResultReferenceType.SimulatedOutput
                Else
                    lenumResultType = SimulatedResultReferenceType.SimulatedInput
                End If

                ' The label text is resolved to a range in the running Excel application, and
                ' p_IsOutputData fixes which result type is searched. A label that resolves to no
                ' simulated result is skipped and its cell keeps its text.
                Dim lrngItemCell As Excel.Range = XLRange.FromFullyQualifiedString(lrngLabelCell.Value.ToString, lApp)
                Dim lSimulatedResultReference As SimulatedResultReference? = p_SimulationResults.SimulatedResultReferenceFromCell(lrngItemCell, lenumResultType, _
                                                                                                            p_SimulationIndex, lintLabelStringCellIndex, _
                                                                                                            False)

                If Not lSimulatedResultReference Is Nothing Then
                    Dim lSimulatedResult As SimulatedResult

                    ' The reference's own type picks the accessor; any other type skips this label
                    ' and leaves its cell unchanged.
                    If lSimulatedResultReference.Value.Type = SimulatedResultReferenceType.SimulatedInput Then
                        lSimulatedResult = p_SimulationResults.SimulatedInputResult(lSimulatedResultReference.Value.ItemIndex, lSimulatedResultReference.Value.SimIndex)
                    ElseIf lSimulatedResultReference.Value.Type = SimulatedResultReferenceType.SimulatedOutput Then
                        lSimulatedResult = p_SimulationResults.SimulatedOutputResult(lSimulatedResultReference.Value.ItemIndex, lSimulatedResultReference.Value.SimIndex)
                    Else
                        Continue For
                    End If

                    ' Only the first lintTotalIterationsToSave samples are copied, so the
                    ' sheet-row cap also truncates longer sample arrays.
                    Dim ladblIterationValues() As Double = lSimulatedResult.GetSamples(True, False, False)
                    Dim lblnIsDateInput As Boolean = (CType(lSimulatedResult.NativeItem, IInputOrOutput).DateFlag = TriBool.Yes)
                    ' An N-by-1 two-dimensional array lets a single Value assignment write the
                    ' whole column in one Excel call rather than one call per cell.
                    Dim lRowData(,) As Object = New Object(lintTotalIterationsToSave - 1, 0) {}

                    For lintArrayIndex As Integer = 0 To lintTotalIterationsToSave - 1
                        ' NaN samples are replaced by the text FormatSampledDataValue builds from
                        ' the item's date flag and the context language. Other samples are written
                        ' as raw doubles, so the cells' own formats display them.
                        If Double.IsNaN(ladblIterationValues(lintArrayIndex)) Then
                            lRowData(lintArrayIndex, 0) = FormatUtil.FormatSampledDataValue(ladblIterationValues(lintArrayIndex), lblnIsDateInput, _
                                                                            p_SimulationResults.Context.Language)
                        Else
                            lRowData(lintArrayIndex, 0) = ladblIterationValues(lintArrayIndex)
                        End If
                    Next
                    ' The target column is the label cell's column, and the first row is the data
                    ' placeholder's row, reached by offsetting by the row difference. For example,
                    ' a label in C2 with the placeholder in row 6 writes C6 downward.
                    XLRange.Resize(XLRange.Offset(lrngLabelCell, lrngDataPlaceholder.Row - lrngLabelCell.Row, 0), lintTotalIterationsToSave, 1).Value = lRowData

                    'put the custom cell address as the label string for all input/output data
                    lrngLabelCell.Value = lSimulatedResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook)
                End If

                lintLabelCounter += 1
            Next

            ' Iteration numbers 1 to N are written starting at the data placeholder cell itself,
            ' overwriting it. For example, N = 3 puts 1, 2, 3 into the placeholder cell and the
            ' two cells below.
            Dim lAvailableIterationNo(,) As Object = New Object(lintTotalIterationsToSave - 1, 0) {}
            For lintIterationNoIndex As Integer = 0 To lAvailableIterationNo.Length - 1
                lAvailableIterationNo(lintIterationNoIndex, 0) = lintIterationNoIndex + 1
            Next
            XLRange.Resize(lrngDataPlaceholder, lAvailableIterationNo.Length, 1).Value = lAvailableIterationNo

            'Takes every cell's line and enlarge each according to the largest row count within a line
            Dim lrngIterNoRow As Excel.Range = lApp.Intersect(p_DestinationSheet.UsedRange, lrngDataPlaceholder.EntireRow)
            ' The placeholder row's used cells serve as the format template. The data rows are the
            ' N - 1 rows beneath it, obtained by resizing to N - 1 rows and then shifting down
            ' one.
            Dim lrngDataRows As Excel.Range = XLRange.Resize(lrngIterNoRow, lintTotalIterationsToSave - 1, lrngIterNoRow.Columns.Count)
            lrngDataRows = XLRange.Offset(lrngDataRows, 1, 0)

            'Format the data rows.
            If CInt(((lintTotalIterationsToSave - 1) * 0.1)) < 10 Then
                'If the number of iterations are too few copy and paste are done just once for saving time on formatting.
                lrngIterNoRow.Copy()
                ' This single paste is used while CInt((N - 1) * 0.1) stays below 10. N = 95 gives
                ' CInt(9.4) = 9 and pastes once; N = 100 gives CInt(9.9) = 10 and takes the block
                ' loop.
                lrngDataRows.PasteSpecial(Excel.XlPasteType.xlPasteFormats, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                ' DoEvents processes pending Windows messages so the UI can repaint after the
                ' paste.
                System.Windows.Forms.Application.DoEvents()
                ' Setting CutCopyMode to 0 ends Excel's copy mode and removes the marquee around
                ' the template row.
                lApp.CutCopyMode = CType(0, XlCutCopyMode)
                ' Pasting formats does not carry row heights, so the template row's height is
                ' applied to the data rows separately.
                lrngDataRows.EntireRow.RowHeight = lrngIterNoRow.EntireRow.RowHeight
            Else
                'More efficient looping copy and paste
                Dim lintFormatTriggerAmount As Integer = Math.Min(CInt(((lintTotalIterationsToSave - 1) * 0.1)), 5000)  'exponential approach for checking progress window.

                ' Blocks are a tenth of the data rows, capped at 5,000, and each block adds the
                ' integer quotient of p_ProgressIncreaseFactor by the block count. For example, N
                ' = 1,001 gives 1,000 data rows and blocks of 100, so 10 blocks; with a factor of
                ' 50, each block adds 5.
                Dim lintPercentUpdate As Integer = p_ProgressIncreaseFactor \ (lrngDataRows.Rows.Count \ lintFormatTriggerAmount)
                Dim lintCurrentStartRow As Integer
                'Copy formated block of data
                lrngIterNoRow.Copy()
                'Apply formats by the block size on all rows
                Dim lintCurrentBlockSize As Integer
                ' The template stays on the clipboard for the whole loop, so each block needs only
                ' a paste. With 1,000 rows in blocks of 100, the loop starts at rows 1, 101, and
                ' so on up to 901.
                For lintRowCounter As Integer = 1 To lrngDataRows.Rows.Count Step lintFormatTriggerAmount
                    lintCurrentBlockSize = lintFormatTriggerAmount
                    'the last block might be no longer than the remaining number of rows, so figure here if this block is smaller than the usual block size
                    If lintFormatTriggerAmount + lintRowCounter > lrngDataRows.Rows.Count Then
                        ' Example: with 999 data rows and blocks of 100, the loop reaches row 901,
                        ' where 100 + 901 exceeds 999, so the last block shrinks to 99 rows.
                        lintCurrentBlockSize = lrngDataRows.Rows.Count - lintRowCounter + 1
                    End If
                    ' Each block is the first lintCurrentBlockSize data rows shifted down by
                    ' lintRowCounter - 1, so it starts at data row lintRowCounter.
                    Dim lrngCurrentBlock As Excel.Range = XLRange.Offset(XLRange.Resize(lrngDataRows, lintCurrentBlockSize, lrngDataRows.Columns.Count), lintRowCounter - 1, 0)
                    lrngCurrentBlock.PasteSpecial(Excel.XlPasteType.xlPasteFormats, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                    lrngCurrentBlock.EntireRow.RowHeight = lrngIterNoRow.EntireRow.RowHeight
                    'This will increment the simple progress window to show user necessary information that there's progress
                    'in the generation of report.  
                    Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, lintPercentUpdate)
                    ' After the final block, lintCurrentStartRow is one past the last data row
                    ' formatted.
                    lintCurrentStartRow = lintRowCounter + lintCurrentBlockSize
                Next

                If lintCurrentStartRow < lrngDataRows.Rows.Count Then
                    'Catches the last block that might not get formated by increment lintFormatTriggerAmount with the current value of lintRowCounter
                    lrngIterNoRow.Copy()
                    XLRange.Offset(XLRange.Resize(lrngDataRows, lrngDataRows.Rows.Count - lintCurrentStartRow, lrngDataRows.Columns.Count), _
                        lintCurrentStartRow - 1, 0).PasteSpecial(Excel.XlPasteType.xlPasteFormats, Excel.XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                    System.Windows.Forms.Application.DoEvents()
                End If
                ' Copy mode is ended only after every block has been pasted, because the loop
                ' relies on the template staying copied.
                lApp.CutCopyMode = CType(0, XlCutCopyMode)
            End If

            ' The placeholder text is replaced only at the very end, so after a failure that cell
            ' still holds p_CellRefPlaceholder even if label cells were already rewritten.
            lrngCellRefPlaceholder.Value = p_PlaceholderReplacement
            p_NumIterationsIncluded = lintTotalIterationsToSave
        Catch ex As Exception
            ' Throw without an argument rethrows the same exception and keeps its original stack
            ' trace.
            Throw
        End Try
    End Sub
End Class
