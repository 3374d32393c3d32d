' Exports an optimization run's per-trial log into a prepared Excel report sheet. The public
' routine finds a placeholder cell and the marker cells in its row. It reads every trial record
' from the log through GetOptTrialsInfo and lays each trial out as one row of an in-memory object
' array, whose columns depend on which markers exist. It then writes that array to the sheet in
' slices: it copies the placeholder row's formats onto each slice, colours unmet constraint cells
' magenta, advances the shared progress window and checks for cancellation between slices.
' EvaluateValueNA turns NaN values into a localized not-available text for display.
Option Explicit On
Option Strict On

Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class Utilities


#Region "Optimization Reports"

#Region "Support Functions"
    ''' <summary>
    ''' Writes one sheet row per trial, starting at the cell holding "|OptDataPlaceholder". Marker
    ''' cells in that same row switch the optional column blocks on and show where to colour them.
    ''' p_ProgressIncreaseFactor is the total progress budget the routine spends on the window.
    ''' </summary>
    Public Shared Sub AddOptimizationLogDataToExportedSheet(p_Context As ProductContext, p_OptimizationResult As OptResults, p_DestinationSheet As Worksheet, p_SimpleProgressWindow As Galvator.DT.CoreUI.ISimpleProgressWindow, p_IDForEvLogReadRecordVB As Integer, p_IsEFResult As Boolean, p_ProgressIncreaseFactor As Integer)
        Dim ReportRange As Range = p_DestinationSheet.UsedRange
        Dim PlaceHolder As Range = Nothing
        Dim StatsCell As Range = Nothing
        Dim EFConstraintCell As Range = Nothing
        Dim HardConstraintsCell As Range = Nothing
        Dim SoftConstraintsCell As Range = Nothing
        Dim DestinationRange As Range = Nothing
        Try
            ' The search matches the whole cell value, case-sensitively. If no placeholder exists,
            ' the routine leaves without writing anything, but the Finally block still runs and
            ' activates A1.
            PlaceHolder = ReportRange.Find("|OptDataPlaceholder", Type.Missing, XlFindLookIn.xlValues, XlLookAt.xlWhole, XlSearchOrder.xlByRows, XlSearchDirection.xlNext, True, , False)
            If PlaceHolder Is Nothing Then Exit Sub
            ' Intersecting with the used range limits the marker scan to the used cells of the
            ' placeholder's row, not the whole sheet row.
            Dim PlaceHolder1RowRange As Range = p_DestinationSheet.Application.Intersect(ReportRange, PlaceHolder.EntireRow)
            Dim PlaceHolder1RowCellCol As List(Of Range) = PlaceHolder1RowRange.Cells.Cast(Of Range).ToList

            PlaceHolder1RowCellCol.ForEach(
            Sub(x)
                ' Empty cells are skipped. If a marker appears twice, the later cell in the row
                ' wins.
                If Not x.Value2 Is Nothing Then
                    Select Case x.Value2.ToString
                        Case "|OptData_EFConstrainedValue_Placeholder"
                            EFConstraintCell = x
                        Case "|OptData_Stats_Placeholder"
                            StatsCell = x
                        Case "|OptData_HardConstraints_Placeholder"
                            HardConstraintsCell = x
                        Case "|OptData_SoftConstraints_Placeholder"
                            SoftConstraintsCell = x
                    End Select
                End If
            End Sub)

            'Get the data and write the cell values
            Dim topleftXL As Microsoft.Office.Interop.Excel.Application = p_DestinationSheet.Application
            ' Despite its name, currentRow counts columns per trial row, not rows. The four fixed
            ' columns are trial, elapsed time, iterations and objective value.
            Dim currentRow As Integer = 4
            Dim totalConstraintDefinitionsCount As Integer = p_OptimizationResult.ReportInformation.AtomicConstraintHardCount +
                                                             p_OptimizationResult.ReportInformation.AtomicConstraintSoftCount
            Dim constraintColNumbers As New List(Of Integer)
            Dim EFConstraintColNumbers As New List(Of Integer)

            ' Example: with stats, no EF marker, 3 adjustable cells, 2 hard and 1 soft constraint,
            ' the width is 4 + 4 + 3 + 3 = 14 columns.
            If Not StatsCell Is Nothing Then currentRow += 4
            If Not EFConstraintCell Is Nothing Then currentRow += 1
            currentRow += p_OptimizationResult.ReportInformation.AdjustableCellAddressStringsCol.Count
            currentRow += totalConstraintDefinitionsCount

            Dim AllTrialsInfoCol As List(Of OptTrialInfo) = GetOptTrialsInfo(p_Context, p_OptimizationResult.ReportInformation.LogPath, p_IDForEvLogReadRecordVB, p_IsEFResult)
            ' VB array bounds are upper indexes, so the array has one spare row and column beyond
            ' the filled area. Only the first currentRow columns are ever copied out.
            Dim contentsArr(AllTrialsInfoCol.Count, currentRow - 1) As Object
            Dim contentsArrRow As Integer = 1
            ' The context must be a RiskContext, or the cast throws InvalidCastException before
            ' any cell is written.
            Dim IsActualConstraintSolverMode As Boolean = CType(p_Context, Galvator.Risk.Main.RiskContext).OptRunInfo.ConstraintSolverMode
            ' Localized texts for error and met/not-met entries come from this string server.
            Dim CountryCultureInfo As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.OptimizationReports, "OptimizationReports")

            ' Ten units mark the log read; with the ten at the end of the fill loop they make the
            ' 20 subtracted when the slice step is derived.
            Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 10)

            For Each CurrentTrialInfo As OptTrialInfo In AllTrialsInfoCol

                Dim contentsArrCol As Integer = 0
                contentsArr(contentsArrRow - 1, contentsArrCol) = CurrentTrialInfo.Trial
                contentsArrCol += 1

                ' Elapsed time is stored as a fraction of a day, the unit Excel uses for times, so
                ' a time format on the template row can display it directly.
                contentsArr(contentsArrRow - 1, contentsArrCol) = CurrentTrialInfo.ElapsedTime.TotalDays
                contentsArrCol += 1

                contentsArr(contentsArrRow - 1, contentsArrCol) = CurrentTrialInfo.Iterations
                contentsArrCol += 1

                ' In constraint-solver mode the objective is shown as a display string. If its
                ' text does not parse back to a Double, the string for 0.0 is shown instead.
                If IsActualConstraintSolverMode Then
                    Dim objFuncValueWithPenaltiesDouble As Double = CurrentTrialInfo.ValueWithPenalties
                    Dim parsedOK As Boolean
                    Dim objFuncValWithPentatiesParsedDouble As Double
                    parsedOK = Double.TryParse(objFuncValueWithPenaltiesDouble.ToString, objFuncValWithPentatiesParsedDouble)
                    If parsedOK Then contentsArr(contentsArrRow - 1, contentsArrCol) = OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(p_Context, objFuncValWithPentatiesParsedDouble, True) Else contentsArr(contentsArrRow - 1, contentsArrCol) = OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(p_Context, 0.0, True)
                Else
                    contentsArr(contentsArrRow - 1, contentsArrCol) = EvaluateValueNA(CurrentTrialInfo.ValueWithPenalties, p_Context)
                End If

                contentsArrCol += 1

                If Not StatsCell Is Nothing Then
                    contentsArr(contentsArrRow - 1, contentsArrCol) = EvaluateValueNA(CurrentTrialInfo.OutputMean, p_Context)
                    contentsArrCol += 1
                    contentsArr(contentsArrRow - 1, contentsArrCol) = EvaluateValueNA(CurrentTrialInfo.OutputStdDev, p_Context)
                    contentsArrCol += 1
                    contentsArr(contentsArrRow - 1, contentsArrCol) = EvaluateValueNA(CurrentTrialInfo.OutputMin, p_Context)
                    contentsArrCol += 1
                    contentsArr(contentsArrRow - 1, contentsArrCol) = EvaluateValueNA(CurrentTrialInfo.OutputMax, p_Context)
                    contentsArrCol += 1
                End If

                ' One column per adjustable cell, read by position from GeneValues. Each trial
                ' must therefore carry at least as many gene values as there are adjustable cell
                ' addresses.
                For cellCounter As Integer = 0 To p_OptimizationResult.ReportInformation.AdjustableCellAddressStringsCol.Count - 1
                    contentsArr(contentsArrRow - 1, contentsArrCol) = EvaluateValueNA(CurrentTrialInfo.GeneValues(cellCounter), p_Context)
                    contentsArrCol += 1
                Next

                If Not EFConstraintCell Is Nothing Then
                    contentsArr(contentsArrRow - 1, contentsArrCol) = EvaluateValueNA(CurrentTrialInfo.EFConstrainedValue, p_Context)
                    contentsArrCol += 1
                End If

                'Add Hard and Soft constraints columns
                For constraintIndex As Integer = 0 To totalConstraintDefinitionsCount - 1
                    ' Hard constraints form one contiguous block in definition order. When the
                    ' value is reported as a number, NaN shows the localized log-entry error.
                    ' Otherwise a ConstrainValues entry of zero reads as not met and any other
                    ' value as met.
                    If p_OptimizationResult.ReportInformation.AtomicConstraintTypes(constraintIndex) = OptimizerConstraintType.Hard Then 'This is a hard constraint
                        If IsActualConstraintSolverMode = False Then
                            If p_OptimizationResult.ReportInformation.AtomicConstraintReportedAsNumber(constraintIndex) Then
                                Dim constraintvalue As Double = CurrentTrialInfo.ConstrainedCellsValues(constraintIndex)
                                If Double.IsNaN(constraintvalue) Then
                                    contentsArr(contentsArrRow - 1, contentsArrCol) = CountryCultureInfo.ResourceString("LogEntryError", Nothing, Nothing, Nothing)
                                    contentsArrCol += 1
                                Else
                                    contentsArr(contentsArrRow - 1, contentsArrCol) = constraintvalue
                                    contentsArrCol += 1
                                End If
                            Else
                                contentsArr(contentsArrRow - 1, contentsArrCol) = If(CurrentTrialInfo.ConstrainValues(constraintIndex) = 0,
                                CountryCultureInfo.ResourceString("ConstraintEvaluation_NotMet", Nothing, Nothing, Nothing), CountryCultureInfo.ResourceString("ConstraintEvaluation_Met", Nothing, Nothing, Nothing))
                                contentsArrCol += 1
                            End If
                        Else
                            contentsArr(contentsArrRow - 1, contentsArrCol) = If(CurrentTrialInfo.ConstrainValues(constraintIndex) = 0,
                                CountryCultureInfo.ResourceString("ConstraintEvaluation_NotMet", Nothing, Nothing, Nothing), CountryCultureInfo.ResourceString("ConstraintEvaluation_Met", Nothing, Nothing, Nothing))
                            contentsArrCol += 1
                        End If
                        ' Indices are appended once per trial, so the list repeats. The colouring
                        ' step reads only its first AtomicConstraintHardCount entries, which come
                        ' from the first trial.
                        constraintColNumbers.Add(constraintIndex)
                    End If
                Next

                ' Soft constraints follow the hard block and show their raw ConstrainValues
                ' number, again in definition order.
                For constraintIndex As Integer = 0 To totalConstraintDefinitionsCount - 1
                    If p_OptimizationResult.ReportInformation.AtomicConstraintTypes(constraintIndex) = OptimizerConstraintType.Soft Then
                        contentsArr(contentsArrRow - 1, contentsArrCol) = CurrentTrialInfo.ConstrainValues(constraintIndex)
                        contentsArrCol += 1
                        EFConstraintColNumbers.Add(constraintIndex)
                    End If
                Next

                contentsArrRow += 1
            Next
            Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 10)

            'write to the sheet
            DestinationRange = XLRange.Resize(PlaceHolder, AllTrialsInfoCol.Count, currentRow)
            ' The first destination row is the formatting template that is pasted over every
            ' slice.
            Dim DestinationRangeTemplateRow As Range = CType(DestinationRange.Rows(1), Range)


            'Probe only the once large cell range, to avoid having to probe with the same row of the cell range for each new row of optimization data
            Dim totalCells As Integer = AllTrialsInfoCol.Count * (p_OptimizationResult.ReportInformation.AdjustableCellAddressStringsCol.Count + p_OptimizationResult.ReportInformation.AtomicConstraintDefinitions.Count)
            ' Larger exports are written in smaller fractions of the trials per pass. Example:
            ' 50,000 trials × 20 columns = 1,000,000 cells, which picks 0.15. That gives sliceSize
            ' 7,500 and slicecount 6, and the loop runs a seventh, shorter pass of 5,000 rows.
            Dim PercentDivider As Double = 0.1
            Select Case totalCells
                Case < 100000 : PercentDivider = 1
                Case < 1000000 : PercentDivider = 0.2
                Case < 10000000 : PercentDivider = 0.15
                Case >= 10000000 : PercentDivider = 0.1
                Case Else : PercentDivider = 1
            End Select
            Dim sliceSize As Integer = CInt(AllTrialsInfoCol.Count * PercentDivider)
            Dim cellsvalue As Object(,)
            Dim sliceStart As Integer = 0, sliceCutStop As Integer
            Dim slicecount As Integer = CInt(AllTrialsInfoCol.Count \ sliceSize)
            ' Each slice advances progress four times, so the budget left after the fixed 20 units
            ' is split by slices and by four. Example: factor 60 with 2 slices gives 40 / 2 / 4 =
            ' 5 units per step. CInt rounds any fraction.
            Dim progressStepIncrease As Double = CDbl((CDbl(p_ProgressIncreaseFactor) - 20) / slicecount / 4)

            Do
                ' Only the last slice can be shorter than sliceSize; it takes whatever trials
                ' remain.
                If (sliceSize + sliceStart > AllTrialsInfoCol.Count) Then
                    sliceCutStop = AllTrialsInfoCol.Count - sliceStart
                Else
                    sliceCutStop = sliceSize
                End If

                Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, CInt(progressStepIncrease))
                Dim SliceDestinationOffset As Range = DestinationRange.Offset(sliceStart, 0)
                Dim SliceDestinationResized As Range = XLRange.Resize(SliceDestinationOffset, sliceCutStop, currentRow)
                ' Formats are copied from the template row and pasted onto the whole slice.
                ' Resetting CutCopyMode then ends Excel's copy mode, so the source row no longer
                ' stays marked.
                DestinationRangeTemplateRow.Copy()
                'This won't achieve anything, does not prevent/resolve the crash
                'It still crashes at the Pasting special below.
                'The simualtion collection (in theory) does get disposed and release heap allocation
                'by calling SimulationListViewModel.CancelSimulation(.ClearSimulations)
                'However, at there are some COM interop objects which are not released.
                System.Windows.Forms.Application.DoEvents()
                SliceDestinationResized.PasteSpecial(XlPasteType.xlPasteFormats, XlPasteSpecialOperation.xlPasteSpecialOperationNone, False, False)
                topleftXL.CutCopyMode = CType(0, XlCutCopyMode)

                Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, CInt(progressStepIncrease))
                If Not EFConstraintCell Is Nothing Then
                    ' Subtracting the slice's first column and adding one turns the marker's sheet
                    ' column into a 1-based column inside the slice. Example: slice starting in
                    ' column C (3) and marker in H (8) gives column 6.
                    Dim EFConstraintRange As Range = CType(SliceDestinationResized.Columns(EFConstraintCell.Column - SliceDestinationResized.Column + 1), Range)
                    Dim EFConstraintRangeCellCol As List(Of Range) = EFConstraintRange.Cells.Cast(Of Range).ToList
                    Dim trialIndex As Integer = 0
                    For Each cell As Range In EFConstraintRangeCellCol
                        ' trialIndex + sliceStart maps a slice row back to its trial. Cells whose
                        ' EF constraint was met for no constraining value turn magenta, and all
                        ' others are set to black.
                        If AllTrialsInfoCol(trialIndex + sliceStart).EFConstraintMetForSomeConstrainingValue = 0 Then
                            cell.Font.Color = System.Drawing.Color.Magenta
                        Else
                            cell.Font.Color = System.Drawing.Color.Black
                        End If
                        trialIndex += 1
                    Next
                End If

                Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, CInt(progressStepIncrease))
                If Not HardConstraintsCell Is Nothing Then
                    Dim constraintRangeHard As Range = CType(SliceDestinationResized.Columns(HardConstraintsCell.Column - SliceDestinationResized.Column + 1), Range)
                    ' Fonts of unmet cells are gathered over all hard columns first and recoloured
                    ' in one pass afterwards.
                    Dim ConstraintRangeList As New List(Of Microsoft.Office.Interop.Excel.Font)

                    For columnIncrement As Integer = 0 To p_OptimizationResult.ReportInformation.AtomicConstraintHardCount - 1
                        Dim columnInJobSheetCol As Integer = constraintColNumbers(columnIncrement)
                        ' Hard constraint columns sit next to each other, so each one is reached
                        ' by offsetting the marker column by its position in the block.
                        Dim constraintRangeHardCellsForEachColumn As Range = XLRange.Offset(constraintRangeHard, 0, columnIncrement)
                        Dim columnConstraintCol As List(Of Range) = constraintRangeHardCellsForEachColumn.Cells.Cast(Of Range).ToList
                        Dim cellIndex As Integer = 0
                        For Each cell As Range In columnConstraintCol
                            If AllTrialsInfoCol(cellIndex + sliceStart).ConstrainValues(columnInJobSheetCol) = 0 Then
                                ConstraintRangeList.Add(cell.Font)
                            End If
                            cellIndex += 1
                        Next
                    Next
                    If ConstraintRangeList.Count > 0 Then
                        ConstraintRangeList.ForEach(
                            Sub(x)
                                x.Color = System.Drawing.Color.Magenta
                            End Sub)
                    End If
                End If

                ' The buffer copies this slice's rows out of contentsArr, so the whole slice is
                ' written with a single Value2 assignment.
                cellsvalue = CType(Array.CreateInstance(GetType(Object), sliceCutStop + 1, currentRow), System.Object(,))
                For i As Integer = 0 To sliceCutStop - 1
                    For j As Integer = 0 To currentRow - 1
                        cellsvalue(i, j) = contentsArr(i + sliceStart, j)
                    Next
                Next

                SliceDestinationResized.Value2 = cellsvalue

                ' Cancellation is checked only after a full slice has been written, so earlier
                ' slices stay on the sheet.
                If Galvator.DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                    Throw New OperationCanceledException
                End If

                sliceStart += sliceCutStop
                Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, CInt(progressStepIncrease))
            Loop Until sliceStart >= AllTrialsInfoCol.Count()
            ' A final unit marks completion after the last slice.
            Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 1)
        Catch ex As Exception
            ' Cancellation and any other exception reach the caller. The data written so
            ' far stays in the sheet.
            If ex.GetType Is GetType(OperationCanceledException) Then Throw ex
            Throw
        Finally
            ' Row heights are fitted even after a failure or cancellation. Offsetting the
            ' placeholder by -1 row also fits the row just above the data.
            If Not DestinationRange Is Nothing Then DestinationRange.EntireRow.AutoFit()
            If Not PlaceHolder Is Nothing Then XLRange.Offset(PlaceHolder, -1, 0).EntireRow.AutoFit()
            p_DestinationSheet.Range("A1").Activate()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the localized not-available text for NaN and the original Double otherwise. If the
    ''' value's text fails to parse back, Nothing is returned, which leaves the cell empty.
    ''' </summary>
    Private Shared Function EvaluateValueNA(p_CellValue As Double, p_Context As ProductContext) As Object
        Dim OutValue As Object = Nothing
        Dim parsedOK As Boolean
        Dim DoubleValue As Double
        parsedOK = Double.TryParse(p_CellValue.ToString, DoubleValue)
        If parsedOK Then
            If Double.IsNaN(DoubleValue) Then OutValue = p_Context.CommonString(CommonString.NotAvailable, Nothing, Nothing, Nothing) Else OutValue = p_CellValue
        End If
        Return OutValue
    End Function

    'Reads the optimization file to GetOptTrialsInfo incrementally
    Private Shared Function GetOptTrialsInfo(p_Context As ProductContext, p_LogPath As String, p_IDForEvLogReadRecordVB As Integer, p_IsEFResult As Boolean) As List(Of OptTrialInfo)
        ' The record count decides how many log entries are read back.
        Dim normalRecordCount As Integer = 0
        Dim EFRecordCount As Integer = 0
        Dim errCode As Integer = 0
        Dim totalRecords As Integer = 0
        ' An ID of -1 always uses the normal record count. A non-EF result with any other ID uses
        ' the EF record count. An EF result with a real ID asks for that ID's progress step count
        ' instead.
        If p_IsEFResult = False Or p_IDForEvLogReadRecordVB = -1 Then
            errCode = EvLib.EvLogGetRecordCountsWVB(p_Context, p_LogPath, normalRecordCount, EFRecordCount)
            ' A nonzero error code is logged, and reading continues with whatever counts the call
            ' returned.
            If errCode <> 0 Then
                EvLib.LogEvLibError(p_Context, Reflection.MethodBase.GetCurrentMethod().Name, "EvLogGetRecordCountsWVB", errCode, True)
            End If
            totalRecords = If(p_IDForEvLogReadRecordVB = -1, normalRecordCount, EFRecordCount)
        Else
            totalRecords = OptUtilsGeneral.Log_EFGetProgressStepCount(p_Context, p_LogPath, p_IDForEvLogReadRecordVB)
        End If

        Dim trialInfoCol As New List(Of OptTrialInfo)
        ' Records are fetched one by one by index and all held in memory before anything is
        ' written to the sheet.
        For countRecord As Integer = 0 To totalRecords - 1
            trialInfoCol.Add(OptUtilsGeneral.Log_GetRecordFromIndex(p_Context, p_LogPath, countRecord, p_IDForEvLogReadRecordVB))
        Next

        Return trialInfoCol
    End Function
#End Region

#End Region

End Class
