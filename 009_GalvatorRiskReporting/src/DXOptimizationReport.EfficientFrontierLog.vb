' Builds the progress-steps log report for one constraining value of an efficient frontier run and
' returns the Excel page record that goes with it. BuildEfficientFrontierLog loads the trial
' records and binds them as the report data source. It then adds a group-header table of two
' header rows and a detail table with one row of bound cells that prints once per trial. Both
' tables must list their columns in the same order: trial, elapsed time, iterations, result, the
' optional mean/std dev/min/max group, adjustable cells, the optional frontier constraint, then
' hard and soft constraints. GenerateGenericRowVerticalTable turns parallel arrays of text and
' cell types into the first header row, and the progress window, if there is one, is sized up
' front and advanced as columns are built.
Imports System.Windows.Forms
Imports DevExpress.XtraReports.UI
Imports Galvator.Risk.Main
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports DevExpress.XtraPrinting


Partial Public Class DXOptimizationReport
    Inherits DXReportObject


    ''' <summary>
    ''' Build a progress steps log
    ''' </summary>
    Public Function BuildEfficientFrontierLog(p_ProgressWindow As ISimpleProgressWindow,
                                              p_ConstrainingValueIndex As Integer) As ReportSetup.ExcelPage

        Dim thisDivision As Galvator.Risk.Main.ReportSetup.ExcelPage

        ' Loads the trial records for the constraining value at p_ConstrainingValueIndex. They are
        ' kept in m_LogTrialsSource because the first record later sets the number formats of the
        ' statistics columns.
        m_LogTrialsSource = GetOptimizationData(p_ConstrainingValueIndex, True)

        'Throw an exception if the provided data is empty as we wouldn't be able to display it.
        If m_LogTrialsSource.Count = 0 Then
            ' Stopping here also makes sure that m_LogTrialsSource(0), which is read when the
            ' statistics columns are built, exists.
            Throw New PalDisplayableException(Context.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_ErrorMessage_NoLogInformationExist"))
        End If

        ' Binding the trial list makes the detail band print its single template row once for each
        ' trial record.
        DataSource = m_LogTrialsSource

        ' Layout changes between here and the matching EndInit near the end are applied together,
        ' and FillDataSource runs only after that EndInit.
        BeginInit()

        'Table formatting strings
        Dim thisConstraintValueString As String = ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter.FormatValue(ModelInMemory.EFRunInfo.
                                               EFCollectionOfConstrainingValues_OptimizationOrder_Final.Item(p_ConstrainingValueIndex), True, False)
        ' The same constraining value is formatted twice: as display text for the report title,
        ' and as an Excel number format that the frontier constraint column of the detail row
        ' uses.
        Dim thisExcelNumberFormat As String = ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter.ExcelNumberFormatEquivalent(ModelInMemory.EFRunInfo.
                                               EFCollectionOfConstrainingValues_OptimizationOrder_Final.Item(p_ConstrainingValueIndex))


        'Set the information to communicate to EX
        ReportName = GetReportLocalizedString("ReportTitle_EFLogProgressSteps", thisConstraintValueString)


        'Excel Division Information
        thisDivision = New ReportSetup.ExcelPage
        ' The page record places this report in the workbook as a portrait log sheet that is not
        ' an output report. It is flagged as an efficient frontier optimization log, uses
        ' SimulationIndex -1 instead of a simulation position, and stores the constraining value
        ' index that was used to load the trials.
        thisDivision.ExcelSheetIsLandscape = False
        thisDivision.IsOutputReport = False
        thisDivision.ExcelSheetName = GetReportLocalizedString("ReportSheetName_LogReports")
        thisDivision.RequirePostDevExUpdate = True
        thisDivision.SimulationIndex = -1
        thisDivision.IsOptimizationReport = True
        thisDivision.OptIsLogReport = True
        thisDivision.OptIsEFResult = True
        thisDivision.OptIDForEvLogReadRecordVB = p_ConstrainingValueIndex
        thisDivision.ModelName = ModelInMemory.ExcelWorkbook.Name
        thisDivision.ReportTitle = ReportName

        ' The total is 7 fixed steps plus one per adjustable cell and one per hard or soft
        ' constraint. For example, 3 adjustable cells, 2 hard constraints and 1 soft constraint
        ' give 13 steps. One step is counted right away and one more for each adjustable cell
        ' further down.
        Utilities.InitializeProgressWindowIfExist(p_ProgressWindow, ReportName, 7 + ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count +
                                      ModelResults.ReportInformation.AtomicConstraintHardCount + ModelResults.ReportInformation.AtomicConstraintSoftCount)
        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)


        'DIRECTLY ADD TABLES IN BANDS

        Dim thisTable_ConstraintsValues As XRTable
        Dim LastColumnApproximateWidth As Single

        Dim AdjVLCells As Integer = ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count
        ' The combined number of hard and soft constraints, used as the upper bound when reading
        ' constraint descriptions, definitions and types.
        Dim ConstraintsCount As Integer = ModelResults.ReportInformation.AtomicConstraintHardCount + ModelResults.ReportInformation.AtomicConstraintSoftCount


        'BANDS ADDITION
        'PROGRESS STEP + ADJ + CONSTR CELLS
        thisTable_ConstraintsValues = New XRTable
        ' Both tables get this width: 880 for the fixed columns, 105 per adjustable cell, 105 per
        ' constraint and one more 105 slot. For example, 4 adjustable cells and 3 constraints give
        ' 880 + 420 + 420 = 1720.
        LastColumnApproximateWidth = 880 + 105 * AdjVLCells + (ConstraintsCount + 1) * 105

        Bands.Add(New GroupHeaderBand)
        With Bands.Item(BandKind.GroupHeader)
            .Controls.Add(thisTable_ConstraintsValues)
            ' The table is still empty here, so the band height is set again once the header rows
            ' are added and the table has been resized.
            .HeightF = thisTable_ConstraintsValues.HeightF
        End With

        ' Every goal statistic except Value adds a statistics group with mean, standard deviation,
        ' minimum and maximum. With Value, those columns are left out of both header rows and the
        ' detail row.
        Dim isMeanStatistic = ModelInMemory.Goal.StatisticToOptimize <> OptimizerStatistic.Value

        'Format the table
        With thisTable_ConstraintsValues
            .BeginInit()
            .WidthF = LastColumnApproximateWidth

            'First Header Table Row, with values only
            Dim thisFirstHeaderTableRowValues As XRTableRow

            Dim columnsText As New List(Of String) From {
                GetReportLocalizedString("ColumnHeader_Trial"),
                GetReportLocalizedString("ColumnHeader_ElapsedTime"),
                GetReportLocalizedString("ColumnHeader_Iterations"),
                GetReportLocalizedString("ColumnHeader_Result"),
                GetReportLocalizedString("ColumnHeader_GoalCellStatistics"),
                GetReportLocalizedString("ColumnHeader_AdjustableCells")
            }

            Dim indexOffset = 0
            ' Without the statistics group, entry 4 is removed and every later column moves left
            ' by one. indexOffset records that shift for the width rules in the loop below.
            If Not isMeanStatistic Then
                columnsText.RemoveAt(4)
                indexOffset = 1
            End If

            Dim cellsType As New List(Of CellType) From {
                CellType.SubHeader,
                CellType.SubHeader,
                CellType.SubHeader,
                CellType.SubHeader,
                CellType.SubHeader,
                CellType.SubHeader
            }

            If Not isMeanStatistic Then
                ' cellsType must stay the same length as columnsText, or
                ' GenerateGenericRowVerticalTable throws.
                cellsType.RemoveAt(4)
            End If


            ' The hard constraints group header is always present. The soft group header appears
            ' only when there are soft constraints.
            columnsText.Add(GetReportLocalizedString("ColumnHeader_HardConstraints"))
            cellsType.Add(CellType.SubHeader)

            If ConstraintsCount > 0 AndAlso ModelResults.ReportInformation.AtomicConstraintSoftCount > 0 Then
                columnsText.Add(GetReportLocalizedString("ColumnHeader_SoftConstraints"))
                cellsType.Add(CellType.SubHeader)
            End If

            thisFirstHeaderTableRowValues = GenerateGenericRowVerticalTable(columnsText.ToArray, cellsType.ToArray, isSeparatorRow:=False)


            For Each c As XRTableCell In thisFirstHeaderTableRowValues.Cells
                Dim tableCell As XRTableCell = c
                ' The first four headers span both header rows, so the second row has blank cells
                ' under them. Each group header is as wide as the columns it covers: 480 for the
                ' four statistics, 105 per adjustable cell, 105 per hard constraint plus one for
                ' the frontier constraint column, and 105 per soft constraint. With indexOffset 1,
                ' the adjustable group is matched at index 4 instead of 5.
                If tableCell.Index <= 3 Then
                    tableCell.RowSpan = 2
                    tableCell.WidthF = If(tableCell.Index = 3, resultsColumnsWidth, descriptiveColumnsWidth)
                ElseIf tableCell.Index = 4 And isMeanStatistic Then
                    tableCell.WidthF = 480
                ElseIf tableCell.Index = 5 - indexOffset Then
                    tableCell.WidthF = 105 * AdjVLCells
                ElseIf tableCell.Index = 6 - indexOffset Then
                    tableCell.WidthF = 105 * (ModelResults.ReportInformation.AtomicConstraintHardCount + If(ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier, 1, 0))
                ElseIf tableCell.Index = 7 - indexOffset Then
                    tableCell.WidthF = 105 * ModelResults.ReportInformation.AtomicConstraintSoftCount
                End If

                tableCell.TextAlignment = TextAlignment.MiddleLeft
                ' Growing and shrinking are turned off so each header keeps its set size whatever
                ' the length of its text.
                tableCell.CanShrink = False
                tableCell.CanGrow = False
            Next

            .Rows.Add(thisFirstHeaderTableRowValues)

            'Second Header Table Row, with cell's description only
            Dim thisSecondHeaderTableRowDescr As New XRTableRow

            With thisSecondHeaderTableRowDescr.Cells
                ' These four blank cells sit under the row-spanned trial, elapsed time, iterations
                ' and result headers, and they use the same widths as those headers.
                Dim riloStatTypeCell As New DXCell(CellType.Header)
                riloStatTypeCell.Text = ""
                riloStatTypeCell.WidthF = descriptiveColumnsWidth
                riloStatTypeCell.CanGrow = False
                riloStatTypeCell.CanShrink = False
                .Add(riloStatTypeCell)

                Dim RiloPSCell As New DXCell(CellType.Header)
                RiloPSCell.Text = ""
                RiloPSCell.WidthF = descriptiveColumnsWidth
                RiloPSCell.CanGrow = False
                RiloPSCell.CanShrink = False
                .Add(RiloPSCell)

                Dim RiloNOECell As New DXCell(CellType.Header)
                RiloNOECell.Text = ""
                RiloNOECell.WidthF = descriptiveColumnsWidth
                RiloNOECell.CanGrow = False
                RiloNOECell.CanShrink = False
                .Add(RiloNOECell)

                Dim RiloResCell As New DXCell(CellType.Header)
                RiloResCell.Text = ""
                RiloResCell.WidthF = resultsColumnsWidth
                RiloResCell.CanGrow = False
                RiloResCell.CanShrink = False
                .Add(RiloResCell)

                If isMeanStatistic Then 'Only if stats is NOT tornado sensitivity.
                    ' The statistic sub-headers follow the order in which the detail row binds
                    ' them: mean, standard deviation, minimum, maximum.
                    Dim meanCell As New DXCell(CellType.Header)
                    meanCell.Text = GetReportLocalizedString("ColumnHeader_Mean")
                    meanCell.WidthF = resultsColumnsWidth
                    meanCell.CanGrow = False
                    meanCell.CanShrink = False
                    .Add(meanCell)

                    Dim stdDevCell As New DXCell(CellType.Header)
                    stdDevCell.Text = GetReportLocalizedString("ColumnHeader_StdDev")
                    stdDevCell.WidthF = resultsColumnsWidth
                    stdDevCell.CanGrow = False
                    stdDevCell.CanShrink = False
                    .Add(stdDevCell)

                    Dim minCell As New DXCell(CellType.Header)
                    minCell.Text = GetReportLocalizedString("ColumnHeader_Min")
                    minCell.WidthF = resultsColumnsWidth
                    minCell.CanGrow = False
                    minCell.CanShrink = False
                    .Add(minCell)

                    Dim maxCell As New DXCell(CellType.Header)
                    maxCell.Text = GetReportLocalizedString("ColumnHeader_Max")
                    maxCell.WidthF = resultsColumnsWidth
                    maxCell.CanGrow = False
                    maxCell.CanShrink = False
                    .Add(maxCell)
                End If

                ' Each adjustable cell gets one 105-wide column labelled with its address, in the
                ' same order as the number formats used in the detail row.
                For Each strCellAdd As String In ModelResults.ReportInformation.AdjustableCellAddressStringsCol
                    Dim CellAddressDescriptionCell As New DXCell(CellType.Header)
                    CellAddressDescriptionCell.Text = strCellAdd
                    CellAddressDescriptionCell.WidthF = 105
                    CellAddressDescriptionCell.CanGrow = False
                    CellAddressDescriptionCell.CanShrink = False
                    .Add(CellAddressDescriptionCell)
                Next

                If m_OptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    ' The frontier constraint column is headed by the left-hand side of the
                    ' frontier constraint formula.
                    Dim EFConstraintFormulaCell As New DXCell(CellType.Header)
                    EFConstraintFormulaCell.Text = m_OptModel.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula_LHSide(True)
                    EFConstraintFormulaCell.WidthF = 105
                    EFConstraintFormulaCell.CanGrow = False
                    EFConstraintFormulaCell.CanShrink = False
                    .Add(EFConstraintFormulaCell)
                End If

                'Constraint cells are a bit more complex, need to find out which are Hard and which are Soft
                Dim listHardCells As New List(Of DXCell)
                Dim listSoftCells As New List(Of DXCell)

                ' Each constraint is labelled by its description, or by its definition if the
                ' description is empty. It then goes into the hard list or the soft list, and any
                ' type other than Hard goes to the soft list.
                For constraintindex As Integer = 0 To ConstraintsCount - 1
                    'Find if constraint description is filled in or not
                    Dim constraintDescription As String = ModelResults.ReportInformation.AtomicConstraintDescriptions(constraintindex)
                    If Len(constraintDescription) = 0 Then
                        constraintDescription = ModelResults.ReportInformation.AtomicConstraintDefinitions(constraintindex)
                    End If

                    Dim thisConstraintCell As New DXCell(CellType.Header)
                    thisConstraintCell.Text = constraintDescription
                    thisConstraintCell.WidthF = 105
                    thisConstraintCell.CanGrow = False
                    thisConstraintCell.CanShrink = False
                    Dim constraintType As OptimizerConstraintType = ModelResults.ReportInformation.AtomicConstraintTypes(constraintindex)

                    If constraintType = OptimizerConstraintType.Hard Then
                        listHardCells.Add(thisConstraintCell)
                    Else
                        listSoftCells.Add(thisConstraintCell)
                    End If

                Next

                ' Hard cells are added before soft cells whatever their original order. This
                ' matches the group headers above and the hard-then-soft order used by
                ' AddConstraintCells in the detail row.
                .AddRange(listHardCells.ToArray)
                .AddRange(listSoftCells.ToArray)
            End With

            .Rows.Add(thisSecondHeaderTableRowDescr)

            ' AdjustSize works out the table height from its two rows, and the band then takes
            ' that height.
            .AdjustSize()
            .EndInit()
        End With

        Bands.Item(BandKind.GroupHeader).HeightF = thisTable_ConstraintsValues.HeightF

        'Results table
        Dim thisTable_StageResults As New XRTable

        With thisTable_StageResults
            .BeginInit()
            ' Giving the detail table the same width as the header table keeps its columns under
            ' the matching headers.
            .WidthF = LastColumnApproximateWidth

            'First: the Format Table Row, with placeholders for the BindXXXX methods
            Dim thisFormatTableRowPlaceholder As XRTableRow = New XRTableRow
            ' This single row is the template that prints for each trial. Each AddBindCellToRow
            ' call appends one cell with the given Excel format and width, and some calls also
            ' pass a placeholder string.
            .Rows.Add(thisFormatTableRowPlaceholder)

            'Trial #
            AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, "#0", descriptiveColumnsWidth, "|OptDataPlaceholder")

            'Elapsed, iterations
            AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, "hh:mm:ss", descriptiveColumnsWidth)
            AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, "#0", descriptiveColumnsWidth)

            'Output cell
            With ModelInMemory.Results.ReportInformation
                Dim nfEach As DT.XLUtil.OptimizationNumberFormatter = .TargetCellNumberFormatter
                Dim bestValNoPenalty As Object = ModelResults.BestValueWithoutPenalties
                Dim targetExcelNumberFormat As String = ModelInMemory.Results.ReportInformation.TargetCellNumberFormat
                Dim treatAsADate As Boolean = ModelResults.ReportInformation.TargetCellValuesTreatedAsDates
                ' The mean and standard deviation formatters are built from the target cell
                ' formatter's distributed range, the target cell's Excel format and its date flag,
                ' so the statistics take on the target cell's formatting.
                Dim nfEachMean As DT.XLUtil.OptimizationNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(OptimizerStatistic.Mean, Context, OptQuantityType.TargetCell, treatAsADate, nfEach.DistributedRange, targetExcelNumberFormat)
                Dim nfEachStdDev As DT.XLUtil.OptimizationNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(OptimizerStatistic.StdDeviation, Context, OptQuantityType.TargetCell, treatAsADate, nfEach.DistributedRange, targetExcelNumberFormat)

                ' When the goal statistic is Target, the result column uses percentFormat.
                ' Otherwise it uses the target cell's Excel format.
                If ModelInMemory.Goal.StatisticToOptimize = OptimizerStatistic.Target Then
                    AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, percentFormat, resultsColumnsWidth)
                Else
                    AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, targetExcelNumberFormat, resultsColumnsWidth)
                End If

                If isMeanStatistic Then 'Only if stats is NOT tornado sensitivity.
                    ' The statistics formats come from the first trial's values, and the template
                    ' row applies them to every trial. Minimum and maximum reuse the mean
                    ' formatter.
                    AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, nfEachMean.ExcelNumberFormatEquivalent(m_LogTrialsSource(0).OutputMean), resultsColumnsWidth, "|OptData_Stats_Placeholder")
                    AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, nfEachStdDev.ExcelNumberFormatEquivalent(m_LogTrialsSource(0).OutputStdDev), resultsColumnsWidth)
                    AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, nfEachMean.ExcelNumberFormatEquivalent(m_LogTrialsSource(0).OutputMin), resultsColumnsWidth)
                    AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, nfEachMean.ExcelNumberFormatEquivalent(m_LogTrialsSource(0).OutputMax), resultsColumnsWidth)
                End If
            End With

            'Adjustable cells
            For cellIndex As Integer = 0 To ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count - 1

                ' Each adjustable cell uses the number format at the same index as its address,
                ' and each one advances the progress window by one step.
                AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, ModelResults.ReportInformation.AdjustableCellNumberFormatCol.Item(cellIndex), 105)
                Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
            Next

            'Efficient Frontier constraint
            If m_OptModel.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                ' Uses the Excel format worked out from the constraining value at the start.
                AddBindCellToRow(thisFormatTableRowPlaceholder, CellType.Value, thisExcelNumberFormat, 105, "|OptData_EFConstrainedValue_Placeholder")
            End If

            'Constraint cells - HARD
            AddConstraintCells(OptimizerConstraintType.Hard, thisFormatTableRowPlaceholder, 105, p_ProgressWindow)

            'Constraint cells - SOFT
            AddConstraintCells(OptimizerConstraintType.Soft, thisFormatTableRowPlaceholder, 105, p_ProgressWindow)

            ' AdjustSize sets the table height from its single template row, and the detail band
            ' then takes that height.
            .AdjustSize()
            .EndInit()
        End With

        With Bands.Item(BandKind.Detail)
            .Controls.Add(thisTable_StageResults)
            .HeightF = thisTable_StageResults.HeightF
        End With

        EndInit()
        FillDataSource()

        ' Only the page record is returned to the caller; the layout built above is kept on this
        ' report object.
        Return thisDivision

    End Function

    ''' <summary>
    ''' Builds one table row from parallel arrays, with one DXCell per entry. Each text is kept as
    ''' display text and is also stored as a typed value: a Double if it parses as a number,
    ''' otherwise a Boolean if it parses as one, otherwise the string. So "12.5" becomes 12.5 and
    ''' "True" becomes True. When p_IndentLevel is above zero, sub-header text goes into a nested
    ''' label that keeps the indent level in its Tag and has borders on three sides.
    ''' </summary>
    Private Function GenerateGenericRowVerticalTable(ByVal p_ColumnsText As String(), ByVal p_CellsType() As CellType, Optional ByVal p_IndentLevel As Integer = 0, Optional ByVal isSeparatorRow As Boolean = False) As XRTableRow

        Dim thisRow As New XRTableRow
        ' Raises an ArgumentException naming p_ColumnsText if both arrays are empty or if their
        ' lengths differ.
        If (p_ColumnsText.Length = 0 And p_CellsType.Length = 0) OrElse p_ColumnsText.Length <> p_CellsType.Length Then
            Throw New ArgumentException("The parameters should have the same size.", System.Reflection.MethodBase.GetCurrentMethod().GetParameters()(0).Name)
        End If

        For i As Integer = 0 To p_ColumnsText.Length - 1
            ' Add the first column of the vertical table
            Dim firstColumnCell As XRTableCell = New DXCell(p_CellsType(i))

            If p_CellsType(i) = CellType.SubHeader AndAlso p_IndentLevel > 0 Then
                ' Additional indentation.
                Dim tableCellLabel As XRLabel = New XRLabel()

                firstColumnCell.Controls.Add(tableCellLabel)
                With tableCellLabel
                    ' Set label's properties.
                    .Text = p_ColumnsText(i)
                    If Double.TryParse(p_ColumnsText(i), Nothing) Then
                        .Value = CType(p_ColumnsText(i), Double)
                    ElseIf Boolean.TryParse(p_ColumnsText(i), Nothing) Then
                        .Value = CType(p_ColumnsText(i), Boolean)
                    Else
                        .Value = p_ColumnsText(i)
                    End If

                    .XlsxFormatString = "General"

                    .Borders = BorderSide.Top Or BorderSide.Right Or BorderSide.Bottom

                    .Tag = p_IndentLevel

                    If p_CellsType(i) = CellType.Value Then
                        .TextAlignment = TextAlignment.MiddleRight
                    End If
                End With

            Else
                With firstColumnCell
                    .Text = p_ColumnsText(i)
                    If Double.TryParse(p_ColumnsText(i), Nothing) Then
                        CType(firstColumnCell, XRLabel).Value = CType(p_ColumnsText(i), Double)
                    ElseIf Boolean.TryParse(p_ColumnsText(i), Nothing) Then
                        CType(firstColumnCell, XRLabel).Value = CType(p_ColumnsText(i), Boolean)
                    Else
                        CType(firstColumnCell, XRLabel).Value = p_ColumnsText(i)
                    End If

                    ' Every cell gets the Excel General format, whatever the type of its stored
                    ' value.
                    .XlsxFormatString = "General"

                    ' Value cells are right-aligned; other cell types keep the default alignment.
                    If p_CellsType(i) = CellType.Value Then
                        .TextAlignment = TextAlignment.MiddleRight
                    End If
                End With

                If (p_CellsType(i) = CellType.SubHeader Or p_CellsType(i) = CellType.Header) _
                        AndAlso p_IndentLevel > 0 Then

                    AddHandler firstColumnCell.BeforePrint,
                        Sub(sender As Object, e As System.Drawing.Printing.PrintEventArgs)
                            Dim xrCell As XRTableCell = CType(sender, XRTableCell)
                        End Sub

                End If

            End If

            With thisRow.Cells
                ' Cells are appended in array order, so column positions follow the order of the
                ' input.
                .AddRange(New XRControl() {firstColumnCell})

            End With
        Next

        ' A separator row gets a light grey background on each of its controls; the report builder
        ' above passes False.
        If isSeparatorRow Then
            Dim myControl As XRControl
            For Each myControl In thisRow
                myControl.BackColor = System.Drawing.Color.FromArgb(255, 230, 230, 230)
            Next myControl
        End If

        Return thisRow
    End Function


End Class
