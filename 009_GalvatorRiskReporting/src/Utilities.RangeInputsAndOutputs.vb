' Works out which simulated inputs and outputs a report should cover, either from the Excel cells
' the user selected or from every result in the simulation.
' StoreInfoAboutSelectedRangeInReportSetupObject maps the report type and sub-type to an
' input/output selection type and wraps the range in a ReportRange. It then calls
' GetOutputsAndInputsForRangeOrAll, which either takes everything through SetListIfAllSelected or
' checks cell counts and classifies each cell through GetOutputsAndInputsForRange. Problems come
' back only through ReportRange.Status, which the caller turns into an exception with a localized
' message; otherwise the lists and counts are written into the ReportSetup.
' SetListIfAllSelectedByVal fills a setup directly from the active workbook, and
' GetInputsCollectionForTS collects time-series inputs.
Imports System.Diagnostics.CodeAnalysis
Imports DevExpress.Data.Filtering.Helpers
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.CoreUI
Imports Microsoft.Office.Interop
Imports System.Collections.Generic
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Partial Public Class Utilities

    ''' <summary>
    ''' Classifies each cell of the given ranges by first asking the simulation results for a
    ''' reference of type Auto, then asking again with the explicit output or input type and keeping
    ''' that reference. The lists are cleared and the counts zeroed first, so afterwards they hold
    ''' only this call's cells. Input cells whose formula contains "risksimtable", or whose samples
    ''' were not collected, are dropped and counted neither as inputs nor as unmatched cells.
    ''' </summary>
    Friend Shared Sub GetOutputsAndInputsForRange(ByVal p_Range() As Microsoft.Office.Interop.Excel.Range,
                                                  ByVal p_SimulatedResults As SimulationResults,
                                                  ByRef p_OutputResultsRef As List(Of SimulatedResultReference),
                                                  ByRef p_InputResultsRef As List(Of SimulatedResultReference),
                                                  ByRef p_NumberOfOutputs As Integer,
                                                  ByRef p_NumberOfInputs As Integer,
                                                  ByVal p_MaximumNumberCells As Integer,
                                                  Optional ByRef p_NoInputOutputRange As Microsoft.Office.Interop.Excel.Range() = Nothing)
        Dim xlCell As Microsoft.Office.Interop.Excel.Range
        Dim xlRange As Microsoft.Office.Interop.Excel.Range
        Dim CellCount As Integer = 0
        p_OutputResultsRef.Clear()
        p_InputResultsRef.Clear()
        p_NumberOfOutputs = 0
        p_NumberOfInputs = 0
        ' The optional array is reset so cells from earlier calls never carry over. It is then
        ' built only from cells that have no result reference at all.
        p_NoInputOutputRange = Nothing
        If p_Range IsNot Nothing AndAlso p_SimulatedResults IsNot Nothing Then
            For Each xlRange In p_Range
                ' The check on inputs with saved samples also gates outputs: when no input has
                ' saved samples, no cell of any range is examined and both lists stay empty.
                If xlRange.Cells.Count >= 1 AndAlso p_SimulatedResults.NumInputsWithSavedSamples > 0 Then
                    For Each xlCell In xlRange.Cells
                        ' CellCount runs across all ranges together and is never reset between
                        ' ranges.
                        CellCount += 1
                        Dim cellRef = p_SimulatedResults.SimulatedResultReferenceFromCell(xlCell, SimulatedResultReferenceType.Auto)
                        If cellRef.HasValue Then
                            If cellRef.Value.Type = SimulatedResultReferenceType.SimulatedOutput Then
                                p_OutputResultsRef.Add(p_SimulatedResults.SimulatedResultReferenceFromCell(xlCell, SimulatedResultReferenceType.SimulatedOutput).Value)
                                p_NumberOfOutputs += 1
                            ElseIf cellRef.Value.Type = SimulatedResultReferenceType.SimulatedInput Then
                                ' The formula is lowercased before the search, so any
                                ' capitalisation of "risksimtable" is skipped.
                                If xlCell.Formula.ToString.ToLower.Contains("risksimtable") Then
                                    Continue For
                                End If
                                Dim SRF As SimulatedResultReference = p_SimulatedResults.SimulatedResultReferenceFromCell(xlCell, SimulatedResultReferenceType.SimulatedInput).Value
                                Dim indexSimForSims As Integer = SRF.SimIndex
                                ' A SimIndex of -1 is read as simulation 0, but only to look up
                                ' the input's sample state; the reference added to the list still
                                ' carries -1.
                                If indexSimForSims = -1 Then indexSimForSims = 0
                                Dim simInput As SimulatedInput = p_SimulatedResults.SimulatedInputResult(SRF.ItemIndex, indexSimForSims)


                                If Not simInput.SamplesWereCollected Then Continue For
                                p_InputResultsRef.Add(SRF)
                                p_NumberOfInputs += 1
                            End If
                        Else
                            ' The array grows by one element per unmatched cell through ReDim
                            ' Preserve, and the first unmatched cell creates a one-element array.
                            If p_NoInputOutputRange Is Nothing Then
                                ReDim p_NoInputOutputRange(0)
                            Else
                                ReDim Preserve p_NoInputOutputRange(0 To UBound(p_NoInputOutputRange, 1) + 1)
                            End If
                            p_NoInputOutputRange(UBound(p_NoInputOutputRange, 1)) = xlCell
                        End If
                        ' The limit is checked after the cell has been classified. With a limit of
                        ' 10, the 11th cell is still processed before the loop exits. Because
                        ' CellCount carries over, each later range then processes exactly one cell
                        ' before exiting.
                        If CellCount > p_MaximumNumberCells Then Exit For
                    Next
                End If
            Next
        End If
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Fills the caller's lists and counts for a ReportRange, either from all results or from its
    ''' selected ranges. Problems are reported by setting p_ReportRange.Status and returning early;
    ''' on an early return the counts stay zero and the ReportRange's own counts are not updated.
    ''' Lists passed as Nothing are first created as copies of the setup's current lists, and
    ''' caller-supplied lists are cleared.
    ''' </summary>
    Public Shared Sub GetOutputsAndInputsForRangeOrAll(ByRef p_ReportRange As ReportRange,
                                                               ByVal p_NumberOfSimulations As Integer,
                                                               ByRef p_OutputResultsRef As List(Of SimulatedResultReference),
                                                               ByRef p_InputResultsRef As List(Of SimulatedResultReference),
                                                               ByRef p_NumberOfOutputs As Integer,
                                                               ByRef p_NumberOfInputs As Integer,
                                                               ByRef m_ReportSetup As ReportSetup,
                                                               ByVal p_ReportType As ReportType,
                                                               Optional ByRef p_NoInputOutputCells() As Microsoft.Office.Interop.Excel.Range = Nothing)
#Enable Warning IDE1006 ' Naming Styles
        Dim rangeOK As Boolean = True
        Dim localNumInputs As Integer = Integer.MinValue
        Dim localNumOutputs As Integer = Integer.MinValue
        Dim localInputsRef As New List(Of SimulatedResultReference)
        Dim localOutputsRef As New List(Of SimulatedResultReference)
        ' The per-report-type limit serves both as the cap for each kind of result and as the cap
        ' on how many cells are scanned.
        Dim numberInputOutputMax As Integer = GetInputsOutputsLimitForReportType(m_ReportSetup.Context, p_ReportType)
        Dim numberInputOutputWithLimit As Integer = numberInputOutputMax
        If p_OutputResultsRef IsNot Nothing Then
            p_OutputResultsRef.Clear()
        Else
            p_OutputResultsRef = New List(Of SimulatedResultReference)(m_ReportSetup.OutputResultsRef)
        End If
        If p_InputResultsRef IsNot Nothing Then
            p_InputResultsRef.Clear()
        Else
            p_InputResultsRef = New List(Of SimulatedResultReference)(m_ReportSetup.InputResultsRef)
        End If
        p_NumberOfOutputs = 0
        p_NumberOfInputs = 0
        ' In All mode the limit only bounds how many result indexes are examined, and no status is
        ' ever set.
        If p_ReportRange.SelectionMode = ReportSelectionMode.All Then
            SetListIfAllSelected(numberInputOutputMax, p_OutputResultsRef, p_InputResultsRef, p_NumberOfOutputs, p_NumberOfInputs, m_ReportSetup)
        Else
            ' A combined input/output selection may hold twice the limit in cells per range. For
            ' example, a limit of 50 allows 100 cells, while the input and output counts are each
            ' still checked against 50 below.
            If p_ReportRange.SelectionType = SelectionInputOutputType.InputOutput Then
                numberInputOutputWithLimit *= 2
            End If

            ' Each range is checked on its own. A Nothing or empty range sets NoCells and stops at
            ' once, and the first range over the limit ends the loop with rangeOK False.
            For Each rng In p_ReportRange.SelectedExcelRange
                If rng Is Nothing Then
                    p_ReportRange.Status = ReportRangeStatus.NoCells
                    Return
                End If
                If rng.Cells.Count < 1 Then
                    p_ReportRange.Status = ReportRangeStatus.NoCells
                    Return
                End If
                rangeOK = rng.Cells.Count <= numberInputOutputWithLimit
                If Not rangeOK Then Exit For
            Next

            If Not rangeOK Then
                p_ReportRange.Status = ReportRangeStatus.TooManyCells
                Return
            End If

            ' Results go into local lists so the caller's lists are replaced only after the checks
            ' below pass. The scan cap passed here is the undoubled limit.
            GetOutputsAndInputsForRange(p_ReportRange.SelectedExcelRange,
                                        m_ReportSetup.Context.SimulationResults,
                                        localOutputsRef,
                                        localInputsRef,
                                        localNumOutputs,
                                        localNumInputs,
                                        numberInputOutputMax,
                                        p_NoInputOutputCells)

            ' These empty-result statuses do not return. A later too-many check can overwrite
            ' them, and the local lists are still copied out. For InputOutput, NoOutputs is set
            ' only when both kinds are empty.
            Select Case p_ReportRange.SelectionType
                Case SelectionInputOutputType.Output
                    If localNumOutputs < 1 Then
                        p_ReportRange.Status = ReportRangeStatus.NoOutputs
                    End If
                Case SelectionInputOutputType.Input
                    If localNumInputs < 1 Then
                        p_ReportRange.Status = ReportRangeStatus.NoInputs
                    End If
                Case SelectionInputOutputType.InputOutput
                    If localNumInputs < 1 AndAlso localNumOutputs < 1 Then
                        p_ReportRange.Status = ReportRangeStatus.NoOutputs
                    End If
            End Select
            ' The scan can classify more cells than the limit, so counts can exceed it here. When
            ' both counts are over the limit, inputs are checked first and win, giving
            ' TooManyCellsInputs.
            If localNumInputs > numberInputOutputMax Then
                p_ReportRange.Status = ReportRangeStatus.TooManyCellsInputs
                Return
            End If
            If localNumOutputs > numberInputOutputMax Then
                p_ReportRange.Status = ReportRangeStatus.TooManyCellsOutputs
                Return
            End If
            ' Because these parameters are ByRef, the caller's variables now refer to the local
            ' lists rather than to the lists it passed in.
            p_OutputResultsRef = localOutputsRef
            p_InputResultsRef = localInputsRef
            p_NumberOfInputs = localNumInputs
            p_NumberOfOutputs = localNumOutputs
        End If
        ' Both modes end here, mirroring the final counts into the ReportRange.
        p_ReportRange.NumberOfInputs = p_NumberOfInputs
        p_ReportRange.NumberOfOutputs = p_NumberOfOutputs
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Takes every simulated output and input up to the cap, keeping only results whose Excel cell
    ''' is in the setup's SourceWorkbook. Only indexes 0 to min(count, cap) - 1 are considered, so
    ''' workbook filtering can leave fewer entries than the cap. For example, with a cap of 3, five
    ''' outputs, and index 1 on another workbook, only indexes 0 and 2 are kept. Every reference
    ''' uses simulation index 0.
    ''' </summary>
    Public Shared Sub SetListIfAllSelected(ByVal p_MaxInsOrOuts As Integer, ByRef p_OutputResultsRef As List(Of SimulatedResultReference),
        ByRef p_InputResultsRef As List(Of SimulatedResultReference), ByRef p_NumberOfOutputs As Integer, ByRef p_NumberOfInputs As Integer, ByVal p_ReportSetup As ReportSetup)
#Enable Warning IDE1006 ' Naming Styles
        Dim TotalThresholdCounter As Integer
        Dim resultRef As SimulatedResultReference
        p_OutputResultsRef.Clear()
        p_NumberOfOutputs = 0
        For i = 0 To Math.Min(p_ReportSetup.Context.SimulationResults.NumOutputs, p_MaxInsOrOuts) - 1
            resultRef = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, i, 0)
            ' The workbook is matched by object identity on the worksheet's parent.
            If p_ReportSetup.Context.SimulationResults.SimulatedResult(resultRef).ExcelCell.Worksheet.Parent Is p_ReportSetup.SourceWorkbook Then
                p_OutputResultsRef.Add(resultRef)
                p_NumberOfOutputs += 1
            End If
        Next

        p_InputResultsRef.Clear()
        p_NumberOfInputs = 0
        TotalThresholdCounter = Math.Min(p_ReportSetup.Context.SimulationResults.NumInputs, p_MaxInsOrOuts)
        ' Inputs are added only when some input has saved samples; the output list does not depend
        ' on this.
        If p_ReportSetup.Context.SimulationResults.NumInputsWithSavedSamples > 0 Then
            For i = 0 To TotalThresholdCounter - 1
                Dim simInput As SimulatedInput = p_ReportSetup.Context.SimulationResults.SimulatedInputResult(i, 0)

                ' AndAlso short-circuits, so an input with no Excel cell is skipped before its
                ' Worksheet is touched.
                If simInput.ExcelCell IsNot Nothing AndAlso simInput.ExcelCell.Worksheet.Parent Is p_ReportSetup.SourceWorkbook AndAlso
                   Not simInput.FormulaLocal.ToLower.Contains("risksimtable") AndAlso
                   simInput.SamplesWereCollected Then
                    p_InputResultsRef.Add(New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, i, 0))
                    p_NumberOfInputs += 1
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Resolves a single selected range for one report type and stores the result in the setup. The
    ''' report type, and for some types the setup's sub-type, decide whether inputs, outputs or both
    ''' are wanted. Any non-None range status becomes an InvalidOperationException carrying a
    ''' localized message; on success the lists go into the per-report-type properties and into the
    ''' general ones.
    ''' </summary>
    Public Shared Sub StoreInfoAboutSelectedRangeInReportSetupObject(ByVal p_ReportSetup As ReportSetup,
                                              ByVal p_Range As Microsoft.Office.Interop.Excel.Range, ByVal p_SimulationResults As SimulationResults,
                                              ByRef p_NumberOfOutputs As Integer, ByRef p_NumberOfInputs As Integer,
                                              ByVal p_ReportType As ReportType, ByVal p_ReportSelectionMode As ReportSelectionMode)
        Dim ListOfInputsRef As New List(Of SimulatedResultReference)
        Dim ListOfOutputsRef As New List(Of SimulatedResultReference)
        ' Input is the default for report types not listed below and for sub-types without a
        ' matching case.
        Dim SelectionType As SelectionInputOutputType = SelectionInputOutputType.Input

        Dim xlRange As Microsoft.Office.Interop.Excel.Range() = New Microsoft.Office.Interop.Excel.Range() {Nothing}
        Dim NumberInputOutputMax As Integer = GetInputsOutputsLimitForReportType(p_ReportSetup.Context, p_ReportType)
        xlRange(0) = p_Range
        ' The status starts as None, and only a detected problem changes it.
        Dim ReportRange As New ReportRange(xlRange, ReportRangeStatus.None, p_ReportSelectionMode, p_ReportType)

        Select Case p_ReportType
            Case ReportType.OutputsV8, ReportType.SensitivitiesV8, ReportType.ScenariosV8
                SelectionType = SelectionInputOutputType.Output
            Case ReportType.InputsV8
                SelectionType = SelectionInputOutputType.Input
            Case ReportType.SummaryStatisticsV8
                Select Case p_ReportSetup.SubTypeSummary
                    Case ReportSummarySubType.Inputs
                        SelectionType = SelectionInputOutputType.Input
                    Case ReportSummarySubType.Outputs
                        SelectionType = SelectionInputOutputType.Output
                    Case ReportSummarySubType.InputsOutputs
                        SelectionType = SelectionInputOutputType.InputOutput
                    Case ReportSummarySubType.InputsOutputs
                        SelectionType = SelectionInputOutputType.InputOutput
                End Select
            Case ReportType.DetailedStatisticsV8
                Select Case p_ReportSetup.SubTypeDetails
                    Case ReportDetailsSubType.Inputs
                        SelectionType = SelectionInputOutputType.Input
                    Case ReportDetailsSubType.Outputs
                        SelectionType = SelectionInputOutputType.Output
                    Case ReportDetailsSubType.InputsOutputs
                        SelectionType = SelectionInputOutputType.InputOutput
                    Case ReportDetailsSubType.InputsOutputs
                        SelectionType = SelectionInputOutputType.InputOutput
                End Select
            Case ReportType.SimulationData
                Select Case p_ReportSetup.SubTypeSimulationData
                    Case ReportSimulationDataSubType.Inputs
                        SelectionType = SelectionInputOutputType.Input
                    Case ReportSimulationDataSubType.Outputs
                        SelectionType = SelectionInputOutputType.Output
                    Case ReportSimulationDataSubType.InputsOutputs
                        SelectionType = SelectionInputOutputType.InputOutput
                End Select
        End Select
        ReportRange.SelectionType = SelectionType

        ' Freshly created lists are passed in, so they are cleared rather than seeded from the
        ' setup's lists.
        GetOutputsAndInputsForRangeOrAll(ReportRange, 1, ListOfOutputsRef, ListOfInputsRef, p_NumberOfOutputs, p_NumberOfInputs, p_ReportSetup, p_ReportType)

        If ReportRange.Status <> ReportRangeStatus.None Then
            ' Because this variable is Static, the string server is created on the first failing
            ' call and reused by all later calls of this method, whichever setup they pass.
            Static s_MessageStringServer As StringServer = p_ReportSetup.Context.CreateStringServer(LocalizedStringCategory.Reports_Message, "Reports_Message")
            Dim ErrorMessage As String = Nothing
            Select Case ReportRange.Status
                Case ReportRangeStatus.NoOutputs
                    ErrorMessage = s_MessageStringServer.ResourceString(NameOf(LocalizedReports.XDKNoOutputsInSpecifiedCells))

                Case ReportRangeStatus.NoInputs
                    ErrorMessage = s_MessageStringServer.ResourceString(NameOf(LocalizedReports.XDKNoInputsInSpecifiedCells))

                Case ReportRangeStatus.TooManyCells
                    ' For the three too-many statuses, the limit for the report type is passed as
                    ' the message argument.
                    ErrorMessage = s_MessageStringServer.ResourceString(NameOf(LocalizedReports.XDKTooManyCells), NumberInputOutputMax.ToString)
                Case ReportRangeStatus.TooManyCellsInputs
                    ErrorMessage = s_MessageStringServer.ResourceString(NameOf(LocalizedReports.XDKTooManyCellsForInputs), NumberInputOutputMax.ToString)
                Case ReportRangeStatus.TooManyCellsOutputs
                    ErrorMessage = s_MessageStringServer.ResourceString(NameOf(LocalizedReports.XDKTooManyCellsForOutputs), NumberInputOutputMax.ToString)
                Case ReportRangeStatus.NoCells
                    ErrorMessage = s_MessageStringServer.ResourceString(NameOf(LocalizedReports.XDKNoCellsSpecified))
            End Select
            ' If the status matches none of the cases above, ErrorMessage is still Nothing when
            ' the exception is thrown.
            Throw New InvalidOperationException(ErrorMessage)
        Else
            ' The same list instances are assigned to the per-type property and to the general
            ' OutputResultsRef and InputResultsRef below, so later changes through one are seen
            ' through the other.
            Select Case p_ReportType
                Case ReportType.OutputsV8
                    p_ReportSetup.InputResultRefsOutputs = ListOfInputsRef
                    p_ReportSetup.OutputResultRefsOutputs = ListOfOutputsRef
                Case ReportType.InputsV8
                    p_ReportSetup.InputResultRefsInputs = ListOfInputsRef
                    p_ReportSetup.OutputResultRefsInputs = ListOfOutputsRef
                Case ReportType.DetailedStatisticsV8
                    p_ReportSetup.InputResultRefsSDetails = ListOfInputsRef
                    p_ReportSetup.OutputResultRefsDetails = ListOfOutputsRef
                Case ReportType.SummaryStatisticsV8
                    p_ReportSetup.InputResultRefsSummary = ListOfInputsRef
                    p_ReportSetup.OutputResultRefsSummary = ListOfOutputsRef
                Case ReportType.SensitivitiesV8
                    p_ReportSetup.InputResultRefsSensitivity = ListOfInputsRef
                    p_ReportSetup.OutputResultRefsSensitivity = ListOfOutputsRef
                Case ReportType.ScenariosV8
                    p_ReportSetup.InputResultRefsScenarios = ListOfInputsRef
                    p_ReportSetup.OutputResultRefsScenarios = ListOfOutputsRef
                Case ReportType.SimulationData
                    p_ReportSetup.SimulationDataInputResultsRef = ListOfInputsRef
                    p_ReportSetup.SimulationDataOutputResultsRef = ListOfOutputsRef
            End Select
            p_ReportSetup.OutputResultsRef = ListOfOutputsRef
            p_ReportSetup.InputResultsRef = ListOfInputsRef
            p_ReportSetup.NumberOfInputs = p_NumberOfInputs
            p_ReportSetup.NumberOfOutputs = p_NumberOfOutputs
        End If

    End Sub


#Disable Warning IDE1006 ' Naming Styles
    ''' <summary>
    ''' Clears and refills the setup's own lists in place, keeping results whose cell is in the
    ''' Excel application's active workbook rather than in a SourceWorkbook. When the setup has no
    ''' simulation results, only the outputs are cleared; the input list and input count keep their
    ''' previous values.
    ''' </summary>
    Friend Shared Sub SetListIfAllSelectedByVal(ByRef p_ReportSetup As ReportSetup, ByVal p_MaxInsOrOuts As Integer, ByVal p_RiskContext As RiskContext)
#Enable Warning IDE1006 ' Naming Styles
        Dim TotalThresholdCounter As Integer
        Dim resultRef As SimulatedResultReference
        Dim listOfOutputs As New List(Of SimulatedResultReference)
        p_ReportSetup.OutputResultsRef.Clear()
        p_ReportSetup.NumberOfOutputs = 0
        If p_ReportSetup.HasSimulationResults Then
            For i = 0 To Math.Min(p_RiskContext.SimulationResults.NumOutputs, p_MaxInsOrOuts) - 1
                ' The cell is checked for Nothing before its worksheet's parent is compared with
                ' the active workbook by identity.
                If p_RiskContext.SimulationResults.SimulatedOutputResult(i, 0).ExcelCell IsNot Nothing AndAlso
                p_RiskContext.ExcelApplication.ActiveWorkbook Is p_RiskContext.SimulationResults.SimulatedOutputResult(i, 0).ExcelCell.Worksheet.Parent Then
                    resultRef = New SimulatedResultReference(SimulatedResultReferenceType.SimulatedOutput, i, 0)
                    p_ReportSetup.OutputResultsRef.Add(resultRef)
                    p_ReportSetup.NumberOfOutputs += 1
                End If
            Next

            p_ReportSetup.InputResultsRef.Clear()
            p_ReportSetup.NumberOfInputs = 0
            TotalThresholdCounter = Math.Min(p_RiskContext.SimulationResults.NumInputs, p_MaxInsOrOuts)
            If p_RiskContext.SimulationResults.NumInputsWithSavedSamples > 0 Then
                For i = 0 To TotalThresholdCounter - 1
                    If p_RiskContext.SimulationResults.SimulatedInputResult(i, 0).ExcelCell IsNot Nothing AndAlso
                        p_RiskContext.ExcelApplication.ActiveWorkbook Is p_RiskContext.SimulationResults.SimulatedInputResult(i, 0).ExcelCell.Worksheet.Parent Then
                        Dim simInput As SimulatedInput = p_RiskContext.SimulationResults.SimulatedInputResult(i, 0)
                        ' The input filter matches SetListIfAllSelected: formulas containing
                        ' "risksimtable" in any case, or inputs without collected samples, are
                        ' left out.
                        If Not simInput.FormulaLocal.ToLower.Contains("risksimtable") AndAlso
                            simInput.SamplesWereCollected Then
                            p_ReportSetup.InputResultsRef.Add(New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, i, 0))
                            p_ReportSetup.NumberOfInputs += 1
                        End If
                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Collects the time-series inputs of one simulation, scanning item indexes 0 to
    ''' NumInputsWithSavedSamples - 1. When the setup's input mode is Selection, an input is kept
    ''' only if its cell's array range overlaps one of the ranges selected for the inputs report; in
    ''' other modes every time-series input is kept.
    ''' </summary>
    Private Shared Function GetInputsCollectionForTS(ByVal p_ReportSetup As ReportSetup, ByVal p_SimulationIndex As Integer) As List(Of SimulatedResult)
        Dim simulationResults As SimulationResults = p_ReportSetup.Context.SimulationResults
        Dim inputs As New List(Of SimulatedResult)
        Dim simulatedInput As SimulatedInput

        Dim rangeSelected As Microsoft.Office.Interop.Excel.Range() = p_ReportSetup.GetSelectedRangeForReportType(ReportType.InputsV8)
        For i = 0 To simulationResults.NumInputsWithSavedSamples - 1
            Dim resultReference As New SimulatedResultReference(SimulatedResultReferenceType.SimulatedInput, i, p_SimulationIndex)
            ' The reference's ItemIndex equals i, so this reads input i of the requested
            ' simulation.
            simulatedInput = simulationResults.SimulatedInputResult(resultReference.ItemIndex, p_SimulationIndex)

            If simulatedInput.IsTimeSeriesInput Then
                If p_ReportSetup.SelectedInputMode = ReportSelectionMode.Selection Then
                    Dim TSrangeToCheck As Microsoft.Office.Interop.Excel.Range = Nothing

                    For Each currentRange In rangeSelected
                        ' CurrentArray is the whole array-formula range containing the input's
                        ' cell, so overlap with any part of that array is enough. The first
                        ' overlapping selected range stops the search.
                        TSrangeToCheck = XLRange.Intersect(currentRange, simulatedInput.ExcelCell.CurrentArray)
                        If TSrangeToCheck IsNot Nothing Then Exit For
                    Next

                    ' A time-series input whose array overlaps none of the selected ranges is
                    ' skipped.
                    If TSrangeToCheck Is Nothing Then
                        Continue For
                    End If

                End If
                inputs.Add(simulatedInput)
            End If
        Next
        Return inputs
    End Function

End Class

''' <summary>
''' Keys of the XDK report range messages in the reports string table.
''' </summary>
Friend Enum LocalizedReports
    ''' <summary>
    ''' Members are passed through NameOf to ResourceString, so each member name is itself the
    ''' lookup key; renaming a member changes the key that is looked up.
    ''' </summary>
    XDKNoCellsSpecified
    XDKNoInputsInSpecifiedCells
    XDKNoOutputsInSpecifiedCells
    XDKTooManyCells
    XDKTooManyCellsForInputs
    XDKTooManyCellsForOutputs
End Enum
