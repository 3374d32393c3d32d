' Builds the efficient-frontier results table for the optimization report, as one part of
' DXOptimizationReport. BuildEFResultsTable lays out a two-row header and then one data row per
' constraining value, and places the finished table in the detail band it is given. Row data comes
' from two places: the model in memory (constraining values, valid-trial counts, number
' formatters) and the optimizer log, read through OptUtilsGeneral and EvLib. Log entries are
' consumed by a report index that advances once per reported row. The caller passes its vertical
' position by reference and gets back the position below the table plus the section spacing, so
' report sections stack one after another.
#Region " Imports "

Imports System.Drawing
Imports System.Drawing.Printing
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

#End Region ' "Imports"

Partial Public Class DXOptimizationReport
    Inherits DXReportObject

#Region " Fields "


#End Region 'Fields

#Region " Constants "

#End Region 'Constants

#Region " Methods Not Called by XLOM "

    ''' <summary>
    ''' Appends the efficient-frontier table at p_ReportLocation and then moves p_ReportLocation
    ''' past it. The header's second row fixes the column count and widths. Every data row is then
    ''' forced to those widths, so each row must end up with exactly as many cells as that second
    ''' row.
    ''' </summary>
    Private Sub BuildEFResultsTable(ByVal p_DetailBand As Band, ByRef p_ReportLocation As Single, ByVal p_SpaceBetweenSections As Single)
        Dim l_ColumnsPerStat As Integer
        Dim l_AdjustableCellCount As Integer = ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count
        Dim l_AtomicConstraintHardCount As Integer = ModelResults.ReportInformation.AtomicConstraintHardCount
        Dim l_AtomicConstraintSoftCount As Integer = ModelResults.ReportInformation.AtomicConstraintSoftCount
        ' Counts the constraining values that have no logged result. For example, 10 initial
        ' values and 7 final ones leave 3 rows shown as not available.
        Dim l_NumRowsNotReported As Integer = ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count
        Dim l_NumRangesInModel As Integer = ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count

        ' l_ColumnsPerStat only feeds the total-width estimate below. A non-mean goal adds the
        ' four-column statistics block, which accounts for the difference.
        If ModelInMemory.Goal.StatisticToOptimize = OptimizerStatistic.Mean Then
            l_ColumnsPerStat = 3
        Else
            l_ColumnsPerStat = 7
        End If

        ' Only goals on a statistic other than the mean get the goal-cell statistics columns
        ' (mean, standard deviation, min, max), in both the header and the data rows.
        Dim l_AddStatisticsColumns As Boolean = (ModelInMemory.Goal.StatisticToOptimize <> OptimizerStatistic.Mean)

        Dim l_ReportTable As New DXTable(True)

        '#Region " Column & Header Definition "
        Dim l_TopRow As New XRTableRow
        ' Estimated overall table width, passed to ApplyTableDefaults at the end. Each adjustable
        ' cell and each atomic constraint counts 105 units, matching the fixed sub-column width
        ' used below.
        Dim l_Width As Single = resultsColumnsWidth
        l_Width += (descriptiveColumnsWidth * l_ColumnsPerStat)
        l_Width += 105.0F * l_AdjustableCellCount
        l_Width += 105.0F * (l_AtomicConstraintHardCount + l_AtomicConstraintSoftCount)

        With l_ReportTable
            ' Paired with EndInit after all rows are added, so the table is built in a single
            ' initialization pass.
            .BeginInit()

            ' The top row holds one group header per column group. Later, l_CurrentColumn walks
            ' these cells in this same order to set each group's width from its sub-columns.
            With l_TopRow
                .Cells.Add(New DXCell(CellType.Header) With {
                    .Text = GetReportLocalizedString("ColumnHeader_ConstrainingValue")
                })
                .Cells.Add(New DXCell(CellType.Header) With {
                    .Text = GetReportLocalizedString("ColumnHeader_ValidTrialsConstrainingValue"),
                     .WordWrap = True,
                     .Multiline = True
                })
                .Cells.Add(New DXCell(CellType.Header) With {
                    .Text = GetReportLocalizedString("ColumnHeader_BestValue")
                })
                .Cells.Add(New DXCell(CellType.Header) With {
                    .Text = GetReportLocalizedString("ColumnHeader_Trial")
                })
                If l_AddStatisticsColumns Then
                    .Cells.Add(New DXCell(CellType.Header) With {
                        .Text = GetReportLocalizedString("ColumnHeader_GoalCellStatistics")
                    })
                End If
                ' The adjustable-cells and hard-constraints headers are always added. The
                ' statistics and soft-constraints headers appear only when those groups have
                ' content.
                .Cells.Add(New DXCell(CellType.Header) With {
                    .Text = GetReportLocalizedString("ColumnHeader_AdjustableCells")
                })
                .Cells.Add(New DXCell(CellType.Header) With {
                    .Text = GetReportLocalizedString("ColumnHeader_HardConstraints")
                })
                If l_AtomicConstraintSoftCount > 0 Then
                    .Cells.Add(New DXCell(CellType.Header) With {
                        .Text = GetReportLocalizedString("ColumnHeader_SoftConstraints")
                    })
                End If
            End With
            .Rows.Add(l_TopRow)

            ' The second row holds one cell per real column. The first four top headers span both
            ' rows, so blank cells sit under them here.
            Dim l_SecondSubRow As New XRTableRow
            Dim l_CurrentColumn As Integer = 0

            With l_SecondSubRow
                ' Each of the four fixed columns gets the same width in both rows, and its top
                ' cell gets RowSpan 2, so the top cell covers the blank cell beneath it.
                .Cells.Add(New DXCell(CellType.Header) With {.Text = "", .WidthF = descriptiveColumnsWidth})
                l_TopRow.Cells(l_CurrentColumn).WidthF = descriptiveColumnsWidth
                l_TopRow.Cells(l_CurrentColumn).RowSpan = 2
                l_CurrentColumn += 1

                .Cells.Add(New DXCell(CellType.Header) With {.Text = "", .WidthF = descriptiveColumnsWidthExtra})
                l_TopRow.Cells(l_CurrentColumn).WidthF = descriptiveColumnsWidthExtra
                l_TopRow.Cells(l_CurrentColumn).RowSpan = 2
                l_CurrentColumn += 1

                .Cells.Add(New DXCell(CellType.Header) With {.Text = "", .WidthF = resultsColumnsWidth})
                l_TopRow.Cells(l_CurrentColumn).WidthF = resultsColumnsWidth
                l_TopRow.Cells(l_CurrentColumn).RowSpan = 2
                l_CurrentColumn += 1

                .Cells.Add(New DXCell(CellType.Header) With {.Text = "", .WidthF = descriptiveColumnsWidth})
                l_TopRow.Cells(l_CurrentColumn).WidthF = descriptiveColumnsWidth
                l_TopRow.Cells(l_CurrentColumn).RowSpan = 2
                l_CurrentColumn += 1

                ' Four sub-headers sit under the single statistics group header, so that header is
                ' widened to four result-column widths.
                If l_AddStatisticsColumns Then
                    .Cells.Add(New DXCell(CellType.Value) With {
                        .Text = GetReportLocalizedString("ColumnHeader_Mean"),
                        .WidthF = resultsColumnsWidth})

                    .Cells.Add(New DXCell(CellType.Value) With {
                        .Text = GetReportLocalizedString("ColumnHeader_StdDev"),
                        .WidthF = resultsColumnsWidth})

                    .Cells.Add(New DXCell(CellType.Value) With {
                        .Text = GetReportLocalizedString("ColumnHeader_Min"),
                        .WidthF = resultsColumnsWidth})

                    .Cells.Add(New DXCell(CellType.Value) With {
                        .Text = GetReportLocalizedString("ColumnHeader_Max"),
                        .WidthF = resultsColumnsWidth})

                    l_TopRow.Cells(l_CurrentColumn).WidthF = resultsColumnsWidth * 4
                    l_CurrentColumn += 1
                End If

                ' One sub-column per adjustable cell address, in collection order. Data rows fill
                ' values in this same order using the matching number format.
                If l_AdjustableCellCount > 0 Then
                    For Each l_AddressString As String In ModelResults.ReportInformation.AdjustableCellAddressStringsCol
                        .Cells.Add(New DXCell(CellType.Value) With {
                            .Text = l_AddressString,
                            .WidthF = 105.0F})
                    Next l_AddressString

                    l_TopRow.Cells(l_CurrentColumn).WidthF = l_AdjustableCellCount * 105.0F
                    l_CurrentColumn += 1
                End If
                ' The left-hand side of the efficient-frontier constraint always takes the first
                ' sub-column under the hard-constraints header. That is why the hard group is one
                ' column wider than its constraint count.
                .Cells.AddRange(New XRControl() {
                        New DXCell(CellType.Value) With {.Text = m_OptModel.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula_LHSide(True, True), .WidthF = 105.0F}})

                Dim l_ConstraintHardCells As New List(Of DXCell)
                Dim l_ConstraintSoftCells As New List(Of DXCell)
                ' Header text is the constraint's description, or its definition when the
                ' description is empty. Hard and soft cells are collected separately so all hard
                ' columns can precede all soft columns, whatever order they are defined in.
                For l_ChanceConstraintIndex As Integer = 0 To ModelResults.ReportInformation.AtomicConstraintDefinitions.Count - 1
                    Dim l_ConstraintHeaderString As String = ModelResults.ReportInformation.AtomicConstraintDescriptions(l_ChanceConstraintIndex)
                    If Len(l_ConstraintHeaderString) = 0 Then
                        l_ConstraintHeaderString = ModelResults.ReportInformation.AtomicConstraintDefinitions(l_ChanceConstraintIndex)
                    End If
                    Dim l_ConstraintCell As New DXCell(CellType.Value) With {.Text = l_ConstraintHeaderString, .WidthF = 105.0F}
                    ' Fixed-size cells keep long constraint descriptions from changing the header
                    ' row's height.
                    l_ConstraintCell.CanGrow = False
                    l_ConstraintCell.CanShrink = False
                    If (ModelResults.ReportInformation.AtomicConstraintTypes(l_ChanceConstraintIndex) = OptimizerConstraintType.Hard) Then
                        l_ConstraintHardCells.Add(l_ConstraintCell)
                    Else
                        l_ConstraintSoftCells.Add(l_ConstraintCell)
                    End If
                Next
                ' With 2 hard constraints the group spans (2 + 1) × 105 = 315. With none it still
                ' covers the 105-wide constraint left-hand-side column.
                If (l_AtomicConstraintHardCount > 0) Then
                    .Cells.AddRange(l_ConstraintHardCells.ToArray())
                    l_TopRow.Cells(l_CurrentColumn).WidthF = (l_AtomicConstraintHardCount + 1) * 105.0F
                    l_CurrentColumn += 1
                Else
                    l_TopRow.Cells(l_CurrentColumn).WidthF = 105.0F
                    l_CurrentColumn += 1
                End If

                If l_AtomicConstraintSoftCount > 0 Then
                    .Cells.AddRange(l_ConstraintSoftCells.ToArray())
                    l_TopRow.Cells(l_CurrentColumn).WidthF = l_AtomicConstraintSoftCount * 105.0F
                    l_CurrentColumn += 1
                End If

            End With
            .Rows.Add(l_SecondSubRow)

            '#End Region ' "Column & Header Definition"

            '#Region " Efficient Frontier Row Definitions "
            'Initialize the number of rows not reported in the report
            'This is an important figure, used for displaying results if we didn't report any of them
            Dim l_NotReportedRowCount As Integer = l_NumRowsNotReported

            ' Set the report column widths to be the same as the second row 
            ' dimensions.
            Dim l_ColumnWidthNumber As Integer = l_SecondSubRow.Cells.Count
            ' Widths are captured from the second header row. Every data row is later forced to
            ' match them cell by cell.
            Dim l_ColumnWidths(l_ColumnWidthNumber - 1) As Single
            For l_CellCount = 0 To l_ColumnWidthNumber - 1
                l_ColumnWidths(l_CellCount) = l_SecondSubRow.Cells(l_CellCount).WidthF
            Next l_CellCount

            ' These values are declared outside the row loop. The log reader writes into them for
            ' each reported row, and the row's cells are built from them right after the read.
            Dim l_NumReports As Integer
            Dim l_TrialNumber As Integer = 0
            Dim l_ValidTrialsCount As Integer = 0
            Dim l_ResultWithoutPenalties As Double = 0.0F
            Dim l_ResultWithPenalties As Double = 0.0F
            Dim l_ConstraintValues() As Double = Nothing
            Dim l_ConstrainedCellValues() As Double = Nothing
            Dim l_ConstraintValueIsValid() As Double = Nothing
            Dim l_AdjustableCellValues() As Double = Nothing
            Dim l_ConstraintStats As EvLib.ExtraLogDataType = Nothing
            Dim l_CurrentReportIndex As Integer = 0

            ' set up formatter
            Dim l_ConstrainedCellFormatter As DT.XLUtil.OptimizationNumberFormatter = ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter
            Dim l_ResultFormatter As DT.XLUtil.OptimizationNumberFormatter = ModelInMemory.Results.ReportInformation.TargetCellNumberFormatter
            ' One row per initial constraining value. The first l_NumRowsNotReported rows get only
            ' placeholder text. Every later row takes the next report index, starting from 0.
            For l_ConstrainingValueIndex As Integer = 0 To l_NumRangesInModel - 1

                Dim l_NewEFTrialRow As New XRTableRow
                Dim l_Cells As New List(Of XRTableCell)

                ' First cell of the row gets the constraining value for this row
                l_Cells.Add(SetRowCellWithFormat(ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(l_ConstrainingValueIndex), CellType.Value, l_ConstrainedCellFormatter))

                ' Every cell after the constraining value shows the common not-available text, so
                ' the row still has the full column count.
                If l_NotReportedRowCount > 0 Then
                    ' not reported, no valid trial populated
                    For l_CellNumber As Integer = 1 To l_ColumnWidthNumber - 1
                        l_Cells.Add(New DXCell(CellType.Label) With {.Text = Context.CommonString(CommonString.NA), .XlsxFormatString = "General"})
                    Next
                    l_NotReportedRowCount -= 1
                Else
                    ' valid trial populated
                    l_Cells.Add(SetRowCellWithFormat(ModelInMemory.EFRunInfo.NumTrialsOnWhichAllConstraintsMet(l_CurrentReportIndex), CellType.Label, Nothing, "#,##0"))
                    ' The valid-trials count is filled from the model even when the log has no
                    ' steps for this index. l_NumReports is the number of progress steps logged
                    ' for this report index.
                    l_NumReports = OptUtilsGeneral.Log_EFGetProgressStepCount(Context, ModelResults.ReportInformation.LogPath, l_CurrentReportIndex)
                    If (l_NumReports >= 1) Then
                        Context.DebugLog.WriteText("AddEfficientFrontierTable, about to call EvLogGetRecord with LogPath=" & ModelInMemory.Results.ReportInformation.LogPath &
                            ", l_TrialNumber=" & l_TrialNumber)
                        ' Reads the last logged step (l_NumReports - 1) for this report index. It
                        ' supplies the best result with and without penalties, the trial number,
                        ' the adjustable-cell values, the constraint values and the goal
                        ' statistics.
                        Dim l_RC As Integer = EvLib.EvLogReadRecordWVB(Context, ModelInMemory.Results.ReportInformation.LogPath, l_NumReports - 1, l_CurrentReportIndex, l_ValidTrialsCount, l_ResultWithoutPenalties, l_ResultWithPenalties, l_TrialNumber, l_ConstraintValues, l_ConstrainedCellValues, l_ConstraintValueIsValid, l_AdjustableCellValues, l_ConstraintStats)
                        Context.DebugLog.WriteText("AddEfficientFrontierTable, EvLogReadRecordVB returned l_ResultWithPenalties=" & l_ResultWithPenalties &
                                                                                ", resultWithoutPenalties=" & l_ResultWithoutPenalties &
                                                                                ", trialNumber=" & l_TrialNumber &
                                                                                ", rc=" & l_RC)
                        ' Each debug line shows at most the first 20 values of an array, which
                        ' keeps log entries short for large models.
                        If (Not l_AdjustableCellValues Is Nothing) AndAlso (l_AdjustableCellValues.Length > 0) Then Context.DebugLog.WriteText("adjustableCellValues returned by EvLogReadRecordVB: " & New String(String.Join(" ", l_AdjustableCellValues.Take(20).Select(Function(x) CStr(x))).ToArray))
                        If (Not l_ConstraintValues Is Nothing) AndAlso (l_ConstraintValues.Length > 0) Then Context.DebugLog.WriteText("constraintValues returned by EvLogReadRecordVB: " & New String(String.Join(" ", l_ConstraintValues.Take(20).Select(Function(x) CStr(x))).ToArray))
                        If (Not l_ConstrainedCellValues Is Nothing) AndAlso (l_ConstrainedCellValues.Length > 0) Then Context.DebugLog.WriteText("constrainedCellValues returned by EvLogReadRecordVB: " & New String(String.Join(" ", l_ConstrainedCellValues.Take(20).Select(Function(x) CStr(x))).ToArray))

                        ' Any nonzero return code is logged as an EvLib error. The row is still
                        ' built from whatever values the read left in the variables.
                        If (l_RC) Then EvLib.LogEvLibError(Context, "LogRecords", "EvLogReadRecordVB", l_RC)

                        ' l_NextCell tracks l_Cells.Count. Two cells (the constraining value and
                        ' the valid-trials count) already exist at this point.
                        Dim l_NextCell As Integer = 2
                        ' The best-value column shows the result without penalties, formatted like
                        ' the target cell.
                        l_Cells.Add(SetRowCellWithFormat(l_ResultWithoutPenalties, CellType.Label, l_ResultFormatter))
                        l_NextCell += 1
                        l_Cells.Add(SetRowCellWithFormat(l_TrialNumber, CellType.Label, Nothing, "#,##0"))
                        l_NextCell += 1
                        ' These four cells come from the same statistics record that later
                        ' supplies the constrained value. They line up with the Mean, StdDev, Min
                        ' and Max sub-headers.
                        If l_AddStatisticsColumns Then
                            ' Mean
                            l_Cells.Add(SetRowCellWithFormat(l_ConstraintStats.Mean, CellType.Label, l_ResultFormatter))
                            l_NextCell += 1
                            ' Standard Deviation
                            l_Cells.Add(SetRowCellWithFormat(l_ConstraintStats.Stdev, CellType.Label, l_ResultFormatter))
                            l_NextCell += 1
                            ' Min
                            l_Cells.Add(SetRowCellWithFormat(l_ConstraintStats.Min, CellType.Label, l_ResultFormatter))
                            l_NextCell += 1
                            ' Max
                            l_Cells.Add(SetRowCellWithFormat(l_ConstraintStats.Max, CellType.Label, l_ResultFormatter))
                            l_NextCell += 1
                        End If

                        ' The log array must hold at least l_AdjustableCellCount values. Each
                        ' value is formatted with the number format stored at the same position as
                        ' its address header.
                        For l_AdjustableCell As Integer = 0 To l_AdjustableCellCount - 1
                            l_Cells.Add(SetRowCellWithFormat(l_AdjustableCellValues(l_AdjustableCell), CellType.Label, Nothing, ModelInMemory.Results.ReportInformation.AdjustableCellNumberFormatCol.Item(l_AdjustableCell)))
                            l_NextCell += 1
                        Next l_AdjustableCell

                        ' Fills the constraint left-hand-side column, the first sub-column of the
                        ' hard group.
                        l_Cells.Add(SetRowCellWithFormat(l_ConstraintStats.EFConstrainedValue, CellType.Label, ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter))
                        l_NextCell += 1
                        ' Hard cells are inserted at l_FirstHardConstraintCell, which starts right
                        ' after the constrained-value cell. For example, with no statistics and 2
                        ' adjustable cells, l_NextCell is 2 + 2 + 2 = 6, so the first hard value
                        ' goes to index 6.
                        Dim l_FirstHardConstraintCell As Integer = l_NextCell
                        Dim l_FirstSoftConstraintCell As Integer = l_NextCell + l_AtomicConstraintHardCount
                        If ((Not l_ConstrainedCellValues Is Nothing)) Then
                            ' Types and formatters are looked up by position in the log array,
                            ' so the log order must match the order of AtomicConstraintTypes.
                            ' Hard cells are inserted after the hard cells before them and soft
                            ' cells appended, so all hard values come before all soft values, as
                            ' the headers do.
                            For l_ChanceConstraintIndex As Integer = 0 To l_ConstrainedCellValues.Count - 1
                                If (ModelResults.ReportInformation.AtomicConstraintTypes(l_ChanceConstraintIndex) = OptimizerConstraintType.Hard) Then
                                    If ModelResults.ReportInformation.AtomicConstraintReportedAsNumber(l_ChanceConstraintIndex) Then
                                        ' NaN is the marker for a constraint whose evaluation
                                        ' failed. Such a value is shown as the localized error
                                        ' text instead of a number.
                                        If Double.IsNaN(l_ConstrainedCellValues(l_ChanceConstraintIndex)) Then
                                            ' The evaluation of this constraint generated an error, so it is reported as "Error"
                                            l_Cells.Insert(l_FirstHardConstraintCell, New DXCell(CellType.Label) With {.Value = GetReportLocalizedString("LogEntryError"), .XlsxFormatString = "General"})
                                        Else
                                            l_Cells.Insert(l_FirstHardConstraintCell, SetRowCellWithFormat(l_ConstrainedCellValues(l_ChanceConstraintIndex), CellType.Label, ModelInMemory.Results.ReportInformation.AtomicConstraintNumberFormatters.Item(l_ChanceConstraintIndex)))
                                        End If
                                    Else
                                        Dim l_ConstraintEvaluation As String
                                        ' Constraints that are not reported as numbers are shown
                                        ' as met or not met. Zero means not met, and any other
                                        ' value, including NaN, means met.
                                        If l_ConstrainedCellValues(l_ChanceConstraintIndex) = 0 Then
                                            l_ConstraintEvaluation = GetReportLocalizedString("ConstraintEvaluation_NotMet")
                                        Else
                                            l_ConstraintEvaluation = GetReportLocalizedString("ConstraintEvaluation_Met")
                                        End If
                                        l_Cells.Insert(l_FirstHardConstraintCell, New DXCell(CellType.Label) With {.Value = l_ConstraintEvaluation, .XlsxFormatString = "General"})
                                    End If
                                    l_FirstHardConstraintCell += 1
                                Else
                                    ' Soft values always go to the end of the list, after every
                                    ' inserted hard value. They use the number formatter at the
                                    ' same log position.
                                    l_Cells.Add(SetRowCellWithFormat(l_ConstrainedCellValues(l_ChanceConstraintIndex), CellType.Label, ModelInMemory.Results.ReportInformation.AtomicConstraintNumberFormatters.Item(l_ChanceConstraintIndex)))
                                    l_FirstSoftConstraintCell += 1
                                End If
                            Next
                        End If
                    Else
                        ' With no logged steps, the columns from best value onward get
                        ' placeholders, and the valid-trials cell already added stays.
                        For l_CellNumber As Integer = 2 To l_ColumnWidthNumber - 1
                            l_Cells.Add(New DXCell(CellType.Label) With {.Text = Context.CommonString(CommonString.NA), .XlsxFormatString = "General"})
                        Next
                    End If
                    ' The report index advances only on rows that are not placeholder rows,
                    ' whether or not the log had steps for the index.
                    l_CurrentReportIndex += 1
                End If
                l_NewEFTrialRow.Cells.AddRange(l_Cells.ToArray())
                ' Assigning widths by index needs at least l_ColumnWidthNumber cells in the row.
                ' It gives every data cell the width of the header column above it.
                For l_CellNumber As Integer = 0 To l_ColumnWidthNumber - 1
                    l_NewEFTrialRow.Cells(l_CellNumber).WidthF = l_ColumnWidths(l_CellNumber)
                Next l_CellNumber
                l_ReportTable.Rows.AddRange(New XRControl() {
                    l_NewEFTrialRow
             })
            Next

            ' The table size is recalculated from all rows before initialization ends.
            .AdjustSize()
            .EndInit()
        End With
        '#End Region ' "Efficient Frontier Row Definitions"

        ApplyTableDefaults(l_Width, l_ReportTable, p_ReportLocation)
        ' ApplyTableDefaults receives the estimated width and the current location before the
        ' table is added to the band.
        p_DetailBand.Controls.Add(l_ReportTable)

        ' Because p_ReportLocation is passed by reference, the caller's next section starts below
        ' this table's final height plus the requested spacing.
        p_ReportLocation += l_ReportTable.HeightF + p_SpaceBetweenSections

    End Sub

#End Region 'Methods Not Called by XLOM

End Class 'DXOptimizationReport
