' Fills an Excel report sheet with one row per trial read from an optimization log.
' GetOptTrialsInfo reads every record; the main method then builds the whole table in memory, with
' a column layout that depends on which placeholder cells the template row holds. It writes the
' table in chunks. For each chunk it first copies the template row's formatting, then colours
' unmet EF and hard-constraint cells magenta, then assigns the values. EvaluateValueNA turns NaN
' values into the localized "not available" text. Progress is advanced and cancellation is checked
' once per chunk.
Imports DT = Galvator.DT
Imports Microsoft.Office.Interop.Excel


''' <summary>
''' Holds only shared helpers; no instance state is kept between calls.
''' </summary>
Public Class Utilities

    ''' <summary>
    ''' Writes one row per logged trial, starting at the |OptDataPlaceholder cell and overwriting
    ''' it, then formats and highlights the rows chunk by chunk. Any exception, cancellation
    ''' included, reaches the caller.
    ''' </summary>
    Public Shared Sub AddOptimizationLogDataToExportedSheet(ByVal p_Context As DT.Core.ProductContext, ByVal p_OptimizationResult As Evolver.Main.OptResults, _
                                                     ByVal p_DestinationSheet As Microsoft.Office.Interop.Excel.Worksheet, _
                                                     ByVal p_SimpleProgressWindow As DT.CoreUI.ISimpleProgressWindow, ByVal p_IDForEvLogReadRecordVB As Integer, _
                                                     ByVal p_IsEFResult As Boolean, p_ProgressIncreaseFactor As Integer)
 
        ' The placeholder search and the side-placeholder scan are both limited to the used range,
        ' so placeholders outside it are not found.
        Dim l_UsedRange As Range = p_DestinationSheet.UsedRange
        Dim l_OptimizatonDataRange As Range = Nothing
        Dim l_EFConstrainedValueRange As Range = Nothing
        Dim l_OptStatsRange As Range = Nothing
        Dim l_HardConstraintsRange As Range = Nothing
        Dim l_SoftConstraintsRange As Range = Nothing
        Dim l_ExportRange As Range = Nothing
        Dim l_ProgressIncreaseFactor As Double
        Try
            ' Matches the whole cell text, searching by rows and case-sensitively.
            l_OptimizatonDataRange = l_UsedRange.Find("|OptDataPlaceholder", Type.Missing, XlFindLookIn.xlValues, XlLookAt.xlWhole, XlSearchOrder.xlByRows, _
                        XlSearchDirection.xlNext, True, System.Reflection.Missing.Value, False)

            ' Without the anchor cell there is nothing to fill, but the Finally block still runs
            ' and activates A1.
            If l_OptimizatonDataRange Is Nothing Then
                Exit Sub
            End If
            ' Scans only the anchor's own row for the optional side placeholders, so their columns
            ' must be on that row. Each one found turns on an extra column or a highlight pass
            ' further down.
            p_DestinationSheet.Application.Intersect(l_UsedRange, l_OptimizatonDataRange.EntireRow).Cells.Cast(Of Microsoft.Office.Interop.Excel.Range).ToList.ForEach(Sub(x As Microsoft.Office.Interop.Excel.Range)
                                                                                             If x.Value2 Is Nothing = False Then
                                                                                                 Select Case x.Value2.ToString
                                                                                                     Case "|OptData_EFConstrainedValue_Placeholder"
                                                                                                         l_EFConstrainedValueRange = x
                                                                                                     Case "|OptData_Stats_Placeholder"
                                                                                                         l_OptStatsRange = x
                                                                                                     Case "|OptData_HardConstraints_Placeholder"
                                                                                                         l_HardConstraintsRange = x
                                                                                                     Case "|OptData_SoftConstraints_Placeholder"
                                                                                                         l_SoftConstraintsRange = x
                                                                                                 End Select
                                                                                             End If
                                                                                         End Sub)

            Dim l_ExcelApp As Microsoft.Office.Interop.Excel.Application = p_DestinationSheet.Application
            ' Starts at 4 fixed columns, then grows with the optional columns, one per gene and
            ' one per atomic constraint. Example: stats present, no EF, 3 genes, 2 constraints
            ' gives 4+4+3+2 = 13 columns.
            Dim l_Offset_FixedDataColumnCount As Integer = 4

            ' The hard and soft constraints together get one column each. It is also the range of
            ' indices walked in AtomicConstraintTypes.
            Dim l_ExtraColumn_ApputToUse As Integer = p_OptimizationResult.ReportInformation.AtomicConstraintHardCount + p_OptimizationResult.ReportInformation.AtomicConstraintSoftCount

            ' Filled inside the trial loop. Each trial appends the hard indices again, so the list
            ' repeats them once per trial. The highlight pass reads only its first
            ' AtomicConstraintHardCount entries.
            Dim l_HardBoundConstraintsInputListIndex As List(Of Integer) = New List(Of Integer)
            Dim l_SoftBoundConstraintsInputListIndex As List(Of Integer) = New List(Of Integer)

            'increase ColumnOffset accordingly to fit special columns if used in the report
            If l_OptStatsRange Is Nothing = False Then
                l_Offset_FixedDataColumnCount = l_Offset_FixedDataColumnCount + 4
            End If
            If l_EFConstrainedValueRange Is Nothing = False Then
                l_Offset_FixedDataColumnCount = l_Offset_FixedDataColumnCount + 1
            End If
            'increase ColumnOffset accordingly to the adjustable params (genes) count
            l_Offset_FixedDataColumnCount = l_Offset_FixedDataColumnCount + p_OptimizationResult.ReportInformation.AdjustableCellAddressStringsCol.Count
            'increase ColumnOffset accordingly to the reports constraints count
            l_Offset_FixedDataColumnCount = l_Offset_FixedDataColumnCount + l_ExtraColumn_ApputToUse

            ' This is the last zero-based column index, so it serves as the upper bound in the
            ' array declarations.
            Dim l_EndOfColumnCount As Integer = l_Offset_FixedDataColumnCount - 1
            ' Every trial record is read before any cell is written, so the whole log is held in
            ' memory.
            Dim l_OptTrialsInfo As List(Of Evolver.Main.OptTrialInfo) = GetOptTrialsInfo(p_Context, p_OptimizationResult.ReportInformation.LogPath, p_IDForEvLogReadRecordVB, p_IsEFResult)
            ' VB array bounds are upper bounds, so this array has Count+1 rows and
            ' l_Offset_FixedDataColumnCount columns. The final row is never written.
            Dim l_DataToExportArray(l_OptTrialsInfo.Count, l_EndOfColumnCount) As Object
            ' This index is 1-based and one ahead of the array row it fills.
            Dim l_ExtraColumn_CurrentIndex As Integer = 1

            ' added additional check to see if in constraint solver mode
            Dim l_ConstraintSolverMode As Boolean = CType(p_Context, Evolver.Main.EvolverContext).OptRunInfo.ConstraintSolverMode
            ' Supplies the localized error and met/not-met texts for the constraint cells.
            Dim l_StringServer As DT.Core.StringServer = p_Context.CreateStringServer(DT.Core.LocalizedStringCategory.OptimizationReports, "OptimizationReports")

            ' The first of two fixed 10-step progress increments. The chunk loop spends
            ' p_ProgressIncreaseFactor minus these 20.
            DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 10)

            For Each l_CurrentOptTrialInfo In l_OptTrialsInfo
                ' Each row is written left to right: trial, elapsed time, objective, genes, the
                ' optional EF value, hard constraints, then soft constraints. The column index is
                ' advanced after every write.
                Dim l_Index_CurrentLine As Integer = l_ExtraColumn_CurrentIndex - 1
                Dim l_Index_CurrentColumn As Integer = 0
                l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = l_CurrentOptTrialInfo.Trial
                l_Index_CurrentColumn = l_Index_CurrentColumn + 1
                ' Written as a fraction of a day, which is Excel's time unit, so a time format on
                ' the template cell can show it as a duration.
                l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = l_CurrentOptTrialInfo.ElapsedTime.TotalDays
                l_Index_CurrentColumn = l_Index_CurrentColumn + 1

                ' only convert objective to number if not in constraint solver mode
                If l_ConstraintSolverMode Then
                    ' if in constraint solver mode, want the sum of the constraint function values
                    ' need to parse out the value in case it is not a number
                    Dim l_objFuncVal As Double
                    Dim l_valWithPenaltiesTest As Double = l_CurrentOptTrialInfo.ValueWithPenalties
                    ' The value goes through its string form; if that string does not parse back,
                    ' the display text for 0 is used instead.
                    If Double.TryParse(l_valWithPenaltiesTest.ToString, l_objFuncVal) Then
                        l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = Evolver.Main.OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(p_Context, l_objFuncVal, True)
                    Else
                        l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = Evolver.Main.OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(p_Context, 0, True)
                    End If
                Else
                    ' In normal mode NaN becomes the "not available" text. A value whose string
                    ' fails to parse leaves the cell empty.
                    l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = EvaluateValueNA(l_CurrentOptTrialInfo.ValueWithPenalties, p_Context)
                End If

                l_Index_CurrentColumn = l_Index_CurrentColumn + 1

                ' Reads one gene value per adjustable cell address, so GeneValues must have at
                ' least that many entries.
                For l_GeneValueIndex = 0 To p_OptimizationResult.ReportInformation.AdjustableCellAddressStringsCol.Count - 1
                    l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = EvaluateValueNA(l_CurrentOptTrialInfo.GeneValues(l_GeneValueIndex), p_Context)
                    l_Index_CurrentColumn = l_Index_CurrentColumn + 1
                Next

                ' This column exists only when the template row holds the EF placeholder, which
                ' keeps it in step with the width counted above.
                If l_EFConstrainedValueRange Is Nothing = False Then
                    l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = EvaluateValueNA(l_CurrentOptTrialInfo.EFConstrainedValue, p_Context)
                    l_Index_CurrentColumn = l_Index_CurrentColumn + 1
                End If

                ' Makes a first pass over all constraint indices and writes only the hard ones, so
                ' hard columns come before soft ones whatever their order in the definitions.
                For l_SpecificIndex = 0 To l_ExtraColumn_ApputToUse - 1
                    If p_OptimizationResult.ReportInformation.AtomicConstraintTypes(l_SpecificIndex) = Evolver.Main.OptimizerConstraintType.Hard Then
                        'tells if it is not in constraint solver mode
                        If l_ConstraintSolverMode = False Then
                            If p_OptimizationResult.ReportInformation.AtomicConstraintReportedAsNumber(l_SpecificIndex) Then
                                Dim dblCurrentResultantValue As Double = l_CurrentOptTrialInfo.ConstrainedCellsValues(l_SpecificIndex)
                                ' A NaN constrained-cell value is shown as the localized log-entry
                                ' error text rather than a number.
                                If Double.IsNaN(dblCurrentResultantValue) Then
                                    l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = l_StringServer.ResourceString("LogEntryError")
                                    l_Index_CurrentColumn = l_Index_CurrentColumn + 1
                                Else
                                    l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = dblCurrentResultantValue
                                    l_Index_CurrentColumn = l_Index_CurrentColumn + 1
                                End If
                            Else
                                ' A constraint value of 0 means not met; any other value means
                                ' met.
                                l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = _
                                If(l_CurrentOptTrialInfo.ConstrainValues(l_SpecificIndex) = 0, l_StringServer.ResourceString("ConstraintEvaluation_NotMet"), l_StringServer.ResourceString("ConstraintEvaluation_Met"))
                                l_Index_CurrentColumn = l_Index_CurrentColumn + 1
                            End If
                        Else
                            ' In constraint solver mode, hard constraints are always shown as met
                            ' or not met, never as numbers.
                            l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = _
                                If(l_CurrentOptTrialInfo.ConstrainValues(l_SpecificIndex) = 0, l_StringServer.ResourceString("ConstraintEvaluation_NotMet"), l_StringServer.ResourceString("ConstraintEvaluation_Met"))
                            l_Index_CurrentColumn = l_Index_CurrentColumn + 1
                        End If

                        l_HardBoundConstraintsInputListIndex.Add(l_SpecificIndex)
                    End If
                Next

                ' Makes a second pass for the soft constraints, which are written as raw values
                ' with no NaN handling.
                For l_SpecificIndex = 0 To l_ExtraColumn_ApputToUse - 1
                    If p_OptimizationResult.ReportInformation.AtomicConstraintTypes(l_SpecificIndex) = Evolver.Main.OptimizerConstraintType.Soft Then
                        l_DataToExportArray(l_Index_CurrentLine, l_Index_CurrentColumn) = l_CurrentOptTrialInfo.ConstrainValues(l_SpecificIndex)
                        l_Index_CurrentColumn = l_Index_CurrentColumn + 1
                        l_SoftBoundConstraintsInputListIndex.Add(l_SpecificIndex)
                    End If
                Next

                l_ExtraColumn_CurrentIndex = l_ExtraColumn_CurrentIndex + 1
            Next

            ' The second fixed 10-step increment, made once the in-memory table is complete.
            DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 10)

            ' put the array into the excel worksheet
            l_ExportRange = DT.XLUtil.XLRange.Resize(l_OptimizatonDataRange, l_OptTrialsInfo.Count, l_Offset_FixedDataColumnCount)
            ' The template row's first line is the source of the cell formats pasted onto every
            ' chunk.
            Dim l_CopyRange As Range = l_ExportRange.Rows(1)
            ' Despite its name, this is an estimate of the total cell count across all trials, and
            ' it picks the chunk size. Example: 20,000 trials × 30 genes and constraints = 600,000
            ' cells, which gives a factor of 0.2.
            Dim l_PasteCellCountPerTrial As Integer = (l_OptTrialsInfo.Count * (p_OptimizationResult.ReportInformation.AdjustableCellAddressStringsCol.Count + p_OptimizationResult.ReportInformation.AtomicConstraintDefinitions.Count))
            'must determine how many "passes" there will be based on the estimated cell count
            Dim l_CellChunkingFactor As Double = 0.1
            Dim l_MaxExcelCellsToCopyAtATime As Integer
            Select Case True
                Case l_PasteCellCountPerTrial < 100000
                    l_CellChunkingFactor = 1
                Case l_PasteCellCountPerTrial < 1000000
                    l_CellChunkingFactor = 0.2 'divides data into 5 chunks
                Case l_PasteCellCountPerTrial < 10000000
                    l_CellChunkingFactor = 0.15 'divides data into about 7 chunks
                Case l_PasteCellCountPerTrial >= 10000000
                    l_CellChunkingFactor = 0.1 'divides data into 10 chunks
                Case Else
                    l_CellChunkingFactor = 1
            End Select
            ' Rows per chunk. Example: 20,000 trials × 0.2 = 4,000 rows per paste.
            l_MaxExcelCellsToCopyAtATime = CInt(l_OptTrialsInfo.Count * l_CellChunkingFactor)
            'determines the estimated number of chunks used for performing the paste operation
            Dim l_PasteEventIterations As Integer = l_OptTrialsInfo.Count \ l_MaxExcelCellsToCopyAtATime
            ' Splits the remaining progress across the chunks and the four increments made in each
            ' one. Example: factor 100 and 5 chunks gives (80/5)/4 = 4 per increment, 16 per
            ' chunk, 80 in total.
            l_ProgressIncreaseFactor = ((p_ProgressIncreaseFactor - 20) / l_PasteEventIterations) / 4
            Dim l_TrialsCountCopied As Integer = 0
            Dim l_RowCountToPasteCurrently As Integer
            Do
                'copy data by increasing ranges of count l_MaxExcelCellsToCopyAtATime (it will loop a few times if "big" data)
                Dim l_Paste As Microsoft.Office.Interop.Excel.Range
                ' The last chunk takes only the rows that remain, so the paste never reaches past
                ' the final trial.
                If l_TrialsCountCopied + l_MaxExcelCellsToCopyAtATime > l_OptTrialsInfo.Count Then
                    l_RowCountToPasteCurrently = l_OptTrialsInfo.Count - l_TrialsCountCopied
                Else
                    l_RowCountToPasteCurrently = l_MaxExcelCellsToCopyAtATime
                End If
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, CInt(l_ProgressIncreaseFactor))
                ' This chunk's target block starts l_TrialsCountCopied rows below the anchor and
                ' is as wide as the full table.
                l_Paste = DT.XLUtil.XLRange.Resize(l_ExportRange.Offset(l_TrialsCountCopied, 0), l_RowCountToPasteCurrently, l_Offset_FixedDataColumnCount)
                ' The clipboard copy and paste carry formats only; the values are assigned later
                ' from an array.
                l_CopyRange.Copy()
                'call update screen after every copy event
                System.Windows.Forms.Application.DoEvents()
                l_Paste.PasteSpecial(XlPasteType.xlPasteFormats, XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                ' Clears copy mode so the source row is no longer marked and later pastes start
                ' fresh.
                l_ExcelApp.CutCopyMode = False
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, CInt(l_ProgressIncreaseFactor))
                'in this case change the font for the EF "Constrained Value" where it is INVALID and for which invalidity propagated...
                '... to the next valid MAX value as magenta.    
                If l_EFConstrainedValueRange Is Nothing = False Then
                    Dim l_Cells As List(Of Microsoft.Office.Interop.Excel.Range)
                    ' Columns() is 1-based and relative to the chunk, hence the subtraction of the
                    ' chunk's first column plus one.
                    l_Cells = CType(l_Paste.Columns(l_EFConstrainedValueRange.Column - l_Paste.Column + 1), Microsoft.Office.Interop.Excel.Range).Cells.Cast(Of Microsoft.Office.Interop.Excel.Range).ToList()
                    Dim l_CellIndex As Integer = 0
                    For Each l_CurrentCell As Microsoft.Office.Interop.Excel.Range In l_Cells
                        ' Row k of this chunk belongs to trial k + l_TrialsCountCopied. A 0 flag
                        ' gets magenta and any other value gets black, so every cell is set
                        ' explicitly.
                        If l_OptTrialsInfo(l_CellIndex + l_TrialsCountCopied).EFConstraintMetForSomeConstrainingValue = 0 Then
                            l_CurrentCell.Font.Color = Drawing.Color.Magenta
                        Else
                            l_CurrentCell.Font.Color = Drawing.Color.Black
                        End If
                        l_CellIndex = l_CellIndex + 1
                    Next
                End If
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, CInt(l_ProgressIncreaseFactor))

                'in this case change the font for the MIN constraint "violation values" that are positive
                If l_HardConstraintsRange Is Nothing = False Then
                    ' The hard-constraint columns are taken to start at the placeholder's column
                    ' and lie side by side, one column per hard constraint.
                    Dim l_Cells As Microsoft.Office.Interop.Excel.Range = l_Paste.Columns(l_HardConstraintsRange.Column - l_Paste.Column + 1)
                    Dim l_FontsToChange As List(Of Microsoft.Office.Interop.Excel.Font) = New List(Of Microsoft.Office.Interop.Excel.Font)
                    For l_ListOfConstraintsCounter = 0 To (p_OptimizationResult.ReportInformation.AtomicConstraintHardCount - 1)
                        ' Maps the n-th hard column back to its atomic constraint index. This
                        ' relies on the first trial's entries in the list.
                        Dim l_CurrentSpecificTrialInfoConstraintIndex As Integer = l_HardBoundConstraintsInputListIndex(l_ListOfConstraintsCounter)
                        ' tells if it is not in constraint solver mode
                        If l_ConstraintSolverMode = False Then
                            ' Shifts n columns right of the first hard column to reach the n-th
                            ' hard constraint.
                            Dim lOffsetCells = l_Cells.Offset(0, l_ListOfConstraintsCounter)
                            Dim lOffsetCellsToList As List(Of Microsoft.Office.Interop.Excel.Range) = lOffsetCells.Cells.Cast(Of Microsoft.Office.Interop.Excel.Range).ToList
                            Dim l_CellIndexForTrialsInfoList As Integer = 0
                            For Each l_CurrentCell As Microsoft.Office.Interop.Excel.Range In lOffsetCellsToList
                                ' A constraint value of 0 marks the cell as not met, so its font
                                ' is queued for magenta.
                                If l_OptTrialsInfo(l_CellIndexForTrialsInfoList + l_TrialsCountCopied).ConstrainValues(l_CurrentSpecificTrialInfoConstraintIndex) = 0 Then
                                    l_FontsToChange.Add(l_CurrentCell.Font)
                                End If
                                l_CellIndexForTrialsInfoList = l_CellIndexForTrialsInfoList + 1
                            Next
                        End If
                    Next
                    ' Fonts are gathered first and recoloured afterwards. In constraint solver
                    ' mode nothing is queued.
                    If l_FontsToChange.Count > 0 Then
                        l_FontsToChange.ForEach(Sub(x As Microsoft.Office.Interop.Excel.Font)
                                                    x.Color = Drawing.Color.Magenta
                                                End Sub)
                    End If
                End If

                ' Holds just this chunk's rows so they can be assigned in one interop call; it is
                ' one row larger than the chunk.
                Dim l_SourceArray(l_RowCountToPasteCurrently, l_EndOfColumnCount) As Object

                For x = 0 To l_RowCountToPasteCurrently - 1
                    For y = 0 To l_EndOfColumnCount
                        l_SourceArray(x, y) = l_DataToExportArray(x + l_TrialsCountCopied, y)
                    Next
                Next
                ' Values are set after the formatting, so the pasted formats do not overwrite
                ' them.
                l_Paste.Value2 = l_SourceArray
                ' Cancellation is checked only once a chunk has been fully written, so the sheet
                ' always ends on a whole chunk.
                If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Throw New OperationCanceledException
                End If
                ' The loop ends once every trial row has been written.
                l_TrialsCountCopied = l_TrialsCountCopied + l_RowCountToPasteCurrently
                DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, CInt(l_ProgressIncreaseFactor))
            Loop While l_TrialsCountCopied < l_OptTrialsInfo.Count
            DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
        Catch ex As Exception
            ' Any other exception reaches the caller too. The sheet may then be partly filled, and
            ' Finally still autofits it.
            If ex.GetType() Is GetType(OperationCanceledException) Then
                ' Rethrows the same cancellation object. Because of Throw ex, its stack trace
                ' restarts here.
                Throw ex
            End If
            Throw
        Finally
            ' Runs on success, on cancellation and on errors, so any rows already written are
            ' resized.
            If l_ExportRange Is Nothing = False Then
                l_ExportRange.EntireRow.AutoFit()
            End If
            If l_OptimizatonDataRange Is Nothing = False Then
                ' Also autofits the row just above the anchor.
                DT.XLUtil.XLRange.Offset(l_OptimizatonDataRange, -1, 0).EntireRow.AutoFit()
            End If
            ' Moves the selection back to A1, away from the pasted block.
            p_DestinationSheet.Range("A1").Activate() 'we take the activation off the last page of the ranges that were copied
        End Try
    End Sub

    ''' <summary>
    ''' Returns the value unchanged, the localized "not available" text for NaN, or Nothing when its
    ''' string form does not parse, which leaves the cell empty.
    ''' </summary>
    Private Shared Function EvaluateValueNA(ByVal p_CellValue As Double, ByVal p_Context As DT.Core.ProductContext) As Object
        Dim l_DoubleValue As Double
        Dim l_ValueToReturn As Object = Nothing

        ' Round-trips the value through its string form, so only values that parse back are kept.
        If Double.TryParse(p_CellValue.ToString, l_DoubleValue) Then
            If Double.IsNaN(l_DoubleValue) Then
                l_ValueToReturn = p_Context.CommonString(DT.Core.CommonString.NotAvailable)
            Else
                l_ValueToReturn = p_CellValue
            End If
        End If

        Return l_ValueToReturn
    End Function

    ''' <summary>
    ''' Reads one record per step from the log at p_LogPath, in index order, and returns them in
    ''' that order.
    ''' </summary>
    Private Shared Function GetOptTrialsInfo(ByVal p_Context As DT.Core.ProductContext, p_LogPath As String, ByVal p_IDForEvLogReadRecordVB As Integer, p_IsEFResult As Boolean) As List(Of Evolver.Main.OptTrialInfo)
        Dim lFullStepCount As Integer = 0
        Dim lStepCount As Integer = 0
        Dim lRetVal As Integer = 0
        Dim lReadStepCount As Integer = 0

        ' Uses the general record counts unless this is an EF result with a specific record ID. Or
        ' evaluates both tests.
        If p_IsEFResult = False Or p_IDForEvLogReadRecordVB = -1 Then
            lRetVal = DT.Core.EvLib.EvLogGetRecordCountsWVB(p_Context, p_LogPath, lFullStepCount, lStepCount)
            ' A nonzero return code is passed to LogEvLibError. If that call returns, the method
            ' goes on with whatever counts were set.
            If lRetVal <> 0 Then
                DT.Core.EvLib.LogEvLibError(p_Context, System.Reflection.MethodBase.GetCurrentMethod.Name, "EvLogGetRecordCountsWVB", lRetVal, True)
            End If

            ' An ID of -1 selects the full step count; otherwise the plain step count is used.
            lReadStepCount = If(p_IDForEvLogReadRecordVB = -1, lFullStepCount, lStepCount)
        Else
            ' For an EF result with a given ID, the number of steps comes from that ID's progress
            ' step count.
            lReadStepCount = Evolver.Main.OptUtilsGeneral.Log_EFGetProgressStepCount(p_Context, p_LogPath, p_IDForEvLogReadRecordVB)
        End If

        Dim l_ReturnList As List(Of Evolver.Main.OptTrialInfo) = New List(Of Evolver.Main.OptTrialInfo)
        ' A step count of zero or less gives an empty list.
        For lIndexTrial = 0 To lReadStepCount - 1
            l_ReturnList.Add(Evolver.Main.OptUtilsGeneral.Log_GetRecordFromIndex(p_Context, p_LogPath, lIndexTrial, p_IDForEvLogReadRecordVB))
        Next

        Return l_ReturnList
    End Function
End Class
