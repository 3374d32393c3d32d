' Builds a DevExpress table report of an optimization log and returns an ExcelPage that describes
' it. The report lists either every trial or only the progress steps. BuildLogTrialsReport first
' reads the leading log records through GetOptimizationData into m_LogTrialsSource; the first
' record supplies the sample values used to pick number formats. It then builds a two-row header
' table in a group header band and a single bound data row in the detail band. AddConstraintCells
' is called for hard constraints and then for soft ones, so the data columns follow the same
' hard-then-soft order as the header names. Several cells carry text tags beginning with "|" that
' mark where the log data goes.
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Partial Public Class DXOptimizationReport
    Inherits DXReportObject

    ''' <summary>
    ''' Width of the Trial, Elapsed time and Iterations columns; the table width estimate below
    ''' counts four of these for the fixed leading columns.
    ''' </summary>
    Private Const descriptiveColumnsWidth As Single = 100.0
    ''' <summary>
    ''' Width of the Result column and of each statistic column (Mean, Std dev, Min, Max), so the
    ''' statistics header spans 4 × 120 = 480.
    ''' </summary>
    Private Const resultsColumnsWidth As Single = 120.0

#Region "BuildLogTrialsReport"


    ''' <summary>
    ''' p_AllTrials True lists every trial and False lists progress steps. Column counts come from
    ''' ModelResults.ReportInformation and ModelInMemory. The log must hold at least one record of
    ''' the chosen kind, because m_LogTrialsSource(0) is read to choose several number formats.
    ''' </summary>
    Public Function BuildLogTrialsReport(p_ProgressWindow As ISimpleProgressWindow,
                                         Optional p_AllTrials As Boolean = True) As ReportSetup.ExcelPage
        'gets the optimization data from the log
        m_LogTrialsSource = GetOptimizationData(If(p_AllTrials, -1, 0), False, 1)
        Dim letterWorkbookSheetName As String = GetReportLocalizedString("ReportSheetName_LogReports")

        ' The title depends on p_AllTrials and is reused as the page title and as the progress
        ' window caption.
        ReportName = If(p_AllTrials, GetReportLocalizedString("ReportTitle_LogAllTrials"), GetReportLocalizedString("ReportTitle_LogProgressSteps"))

        Dim Page As New ReportSetup.ExcelPage
        Page.ExcelSheetIsLandscape = False
        Page.IsOutputReport = False
        Page.ExcelSheetName = letterWorkbookSheetName
        Page.RequirePostDevExUpdate = True
        Page.SimulationIndex = -1
        Page.IsOptimizationReport = True
        Page.OptIsLogReport = True
        Page.OptIsEFResult = False
        Page.OptIDForEvLogReadRecordVB = If(p_AllTrials, -1, 0)  'On the datasource that is being uploaded into the data model, an ID of -1 specifies all trials. 0 is used for progress steps.
        Page.ModelName = ModelInMemory.ExcelWorkbook.Name
        Page.ReportTitle = ReportName

        ' Paired with EndInit near the end; every band and table is built between the two calls,
        ' and FillDataSource runs only after EndInit.
        BeginInit()

        ' The progress maximum is 7 fixed steps plus one per adjustable cell and one per hard and
        ' soft constraint, matching the per-cell increments made while the data row is built.
        InitializeProgressWindowIfExist(p_ProgressWindow, ReportName, 7 + ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count +
                                        ModelResults.ReportInformation.AtomicConstraintHardCount +
                                        ModelResults.ReportInformation.AtomicConstraintSoftCount)

        'create the headers group band
        Dim headersTable As New XRTable
        Dim numberOfCells As Integer = ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count
        Dim numberOfConstraintValues = ModelResults.ReportInformation.AtomicConstraintHardCount + ModelResults.ReportInformation.AtomicConstraintSoftCount
        ' A Regression goal has no statistic columns; any other statistic adds Mean, Std dev, Min
        ' and Max under one shared header.
        Dim hasStatistics As Boolean = ModelInMemory.Goal.StatisticToOptimize <> OptimizerStatistic.Regression
        ' Example: with statistics, 3 adjustable cells, 2 hard and 1 soft constraint and no
        ' efficient frontier, width = 4×100 + 4×120 + 3×105 + 3×105 = 1510. An efficient-frontier
        ' run adds one more 105-wide boundary column.
        Dim tableWidth As Single = descriptiveColumnsWidth * 4 + resultsColumnsWidth * If(hasStatistics, 4, 0) + 105.0 * numberOfCells + numberOfConstraintValues * 105.0 + If(ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier, 105.0, 0.0)
        ' The header table goes into a new group header band, separate from the detail band that
        ' holds the bound data row.
        Bands.Add(New GroupHeaderBand())
        With Bands(BandKind.GroupHeader)
            .Controls.Add(headersTable)
            .HeightF = headersTable.HeightF
            With headersTable
                .BeginInit()
                .WidthF = tableWidth
                'row 1 with the headers
                Dim headerList As New List(Of String)({GetReportLocalizedString("ColumnHeader_Trial"), GetReportLocalizedString("ColumnHeader_ElapsedTime"),
                  GetReportLocalizedString("ColumnHeader_Iterations"), GetReportLocalizedString("ColumnHeader_Result"),
                  GetReportLocalizedString("ColumnHeader_GoalCellStatistics"), GetReportLocalizedString("ColumnHeader_AdjustableCells")})
                ' Once the statistics header is removed, deltaCell shifts every later header index
                ' down by one, so the width rules below still reach the adjustable-cell and
                ' constraint headers.
                Dim deltaCell As Integer = 0
                If hasStatistics = False Then
                    headerList.RemoveAt(4)
                    deltaCell = 1
                End If
                ' Kept parallel to headerList: each removal or addition to headerList is mirrored
                ' here, because both are passed together as arrays to
                ' GenerateGenericRowVerticalTable.
                Dim cellTypeList As New List(Of CellType)({CellType.Label, CellType.Label, CellType.Label, CellType.Label, CellType.Label, CellType.Label})
                If Not hasStatistics Then cellTypeList.RemoveAt(4)
                Dim setHardRowSpan As Boolean = False
                Dim setSoftRowSpan As Boolean = False
                'For the first 4 columns a rowspan of 2. Identify if there are values for hard and/or soft vectors and size the header accordingly
                If numberOfConstraintValues > 0 Then
                    ' A hard-constraints header appears when there are hard constraints or the run
                    ' is an efficient frontier, because the frontier's boundary column sits under
                    ' that header in row 2.
                    If ModelResults.ReportInformation.AtomicConstraintHardCount > 0 Or ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                        headerList.Add(GetReportLocalizedString("ColumnHeader_HardConstraints"))
                        cellTypeList.Add(CellType.Label)
                        setHardRowSpan = True
                    End If
                    If ModelResults.ReportInformation.AtomicConstraintSoftCount > 0 Then
                        headerList.Add(GetReportLocalizedString("ColumnHeader_SoftConstraints"))
                        cellTypeList.Add(CellType.Label)
                        setSoftRowSpan = True
                    End If
                Else
                    ' With no constraints at all, only an efficient frontier still needs the hard
                    ' header, to cover its boundary column.
                    If ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                        headerList.Add(GetReportLocalizedString("ColumnHeader_HardConstraints"))
                        cellTypeList.Add(CellType.Label)
                        setHardRowSpan = True
                    End If
                End If

                ' One header cell is built per text; widths and row spans are then set by each
                ' cell's index.
                Dim headerRow As XRTableRow = GenerateGenericRowVerticalTable(headerList.ToArray, cellTypeList.ToArray)
                For Each cellItem As XRTableCell In headerRow.Cells
                    With cellItem
                        .CanGrow = Nothing 'set as Nothing rather than False to avoid a red-line in the Report Designer
                        .CanShrink = Nothing
                        ' Indexes 0 to 3 (Trial, Elapsed time, Iterations, Result) span both
                        ' header rows; row 2 supplies empty cells of matching width beneath them.
                        If cellItem.Index <= 3 Then
                            .RowSpan = 2
                            'Specify a fixed column width for each of these
                            .WidthF = If(cellItem.Index = 3, resultsColumnsWidth, descriptiveColumnsWidth)
                            'Next column width depends if header has statistics
                        ElseIf cellItem.Index = 4 - deltaCell Then
                            If hasStatistics Then
                                .WidthF = (resultsColumnsWidth) * 4
                            Else
                                .WidthF = resultsColumnsWidth
                            End If
                            'Next column width depends on the number of numbers it will contain, which simply is the number of adjustable cells
                        ElseIf cellItem.Index = 5 - deltaCell Then
                            .WidthF = numberOfCells * 105.0
                            'Hard constraints column width depends on the number of constraints on the first row (Each one occupies 1 column for a total of 105 points)
                        ElseIf cellItem.Index = 6 - deltaCell And setHardRowSpan Then
                            ' Example: 2 hard constraints on an efficient-frontier run give (2 +
                            ' 1) × 105 = 315, one column for the boundary plus one per hard
                            ' constraint.
                            .WidthF = (ModelResults.ReportInformation.AtomicConstraintHardCount + If(ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier, 1, 0)) * 105.0
                        ElseIf cellItem.Index = 7 - deltaCell Or ((cellItem.Index = 6 - deltaCell) And Not setHardRowSpan And setSoftRowSpan) Then
                            ' Reached for index 7 - deltaCell, or for 6 - deltaCell when there is
                            ' no hard header. For example, with no statistics and only soft
                            ' constraints, the soft header sits at index 5 = 6 - 1.
                            .WidthF = ModelResults.ReportInformation.AtomicConstraintSoftCount * 105.0
                        End If
                        .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleLeft
                    End With
                Next

                .Rows.Add(headerRow)
                'row 2 with statistics headers
                Dim statisticsHeaderRow As New XRTableRow
                With statisticsHeaderRow
                    ' These four empty cells sit under the row-spanned Trial, Elapsed time,
                    ' Iterations and Result headers, and keep the same widths so the columns of
                    ' row 2 line up with row 1.
                    .Cells.Add(New DXCell(CellType.Label) With {.Text = "",
                                                               .WidthF = descriptiveColumnsWidth,
                                                               .CanGrow = False,
                                                               .CanShrink = False})
                    .Cells.Add(New DXCell(CellType.Label) With {.Text = "",
                                                               .WidthF = descriptiveColumnsWidth,
                                                               .CanGrow = False,
                                                               .CanShrink = False})
                    .Cells.Add(New DXCell(CellType.Label) With {.Text = "",
                                                               .WidthF = descriptiveColumnsWidth,
                                                               .CanGrow = False,
                                                               .CanShrink = False})
                    .Cells.Add(New DXCell(CellType.Label) With {.Text = "",
                                                               .WidthF = resultsColumnsWidth,
                                                               .CanGrow = False,
                                                               .CanShrink = False})
                    ' These four labels sit under the single statistics header, 120 each, and
                    ' match the four statistic cells of the data row.
                    If hasStatistics Then
                        .Cells.Add(New DXCell(CellType.Label) With {.Text = GetReportLocalizedString("ColumnHeader_Mean"),
                                                               .WidthF = resultsColumnsWidth,
                                                               .CanGrow = False,
                                                               .CanShrink = False})
                        .Cells.Add(New DXCell(CellType.Label) With {.Text = GetReportLocalizedString("ColumnHeader_StdDev"),
                                                               .WidthF = resultsColumnsWidth,
                                                               .CanGrow = False,
                                                               .CanShrink = False})
                        .Cells.Add(New DXCell(CellType.Label) With {.Text = GetReportLocalizedString("ColumnHeader_Min"),
                                                               .WidthF = resultsColumnsWidth,
                                                               .CanGrow = False,
                                                               .CanShrink = False})
                        .Cells.Add(New DXCell(CellType.Label) With {.Text = GetReportLocalizedString("ColumnHeader_Max"),
                                                               .WidthF = resultsColumnsWidth,
                                                               .CanGrow = False,
                                                               .CanShrink = False})
                    End If
                    'Now let's add the names of the adjustable cells
                    For Each cellReference As String In ModelResults.ReportInformation.AdjustableCellAddressStringsCol
                        ' One label per adjustable cell address, each 105 wide, in the same order
                        ' as the adjustable-cell data columns.
                        .Cells.Add(New DXCell(CellType.Label) With {.Text = cellReference,
                                                                   .WidthF = 105.0,
                                                                   .CanGrow = False,
                                                                   .CanShrink = False})
                    Next

                    'Adding the Boundary column with EF result for TOR Supported throughout
                    If m_OptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                        ' The boundary column's caption is the left-hand side of the
                        ' efficient-frontier constraint. It is placed before the hard constraint
                        ' names, matching the extra column in the hard header width and the data
                        ' row's order.
                        .Cells.Add(New DXCell(CellType.Label) With {.Text = m_OptModel.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula_LHSide(True, True), .WidthF = 105.0})
                    End If
                    'Calculate the addresses of the hard constraint names
                    Dim lNameHardConstraintTopRow As New List(Of DXCell)
                    Dim lNameSoftConstraintTopRow As New List(Of DXCell)
                    ' Constraints are indexed from 0 to hard + soft - 1 across both types. Names
                    ' are split into two lists so that all hard names come before all soft names,
                    ' the same order AddConstraintCells uses for the data cells. Any type other
                    ' than Hard goes to the soft list.
                    For i As Integer = 0 To numberOfConstraintValues - 1
                        'Get the name, or the formula
                        Dim constraintDescription As String
                        constraintDescription = ModelResults.ReportInformation.AtomicConstraintDescriptions(i)
                        'If a constraint name was not specified, put the formula
                        If Len(constraintDescription) = 0 Then
                            ' An empty description falls back to the constraint's definition text,
                            ' so the column is never left without a caption.
                            constraintDescription = ModelResults.ReportInformation.AtomicConstraintDefinitions(i)
                        End If
                        'The inner cells has to be generic cells where I can set the location, so passing on to a generic cell
                        Dim cellToAddCreatorCell As New DXCell(CellType.Label) With {.Text = constraintDescription,
                                                                                    .WidthF = 105.0,
                                                                                    .CanGrow = False,
                                                                                    .CanShrink = False}
                        Select Case ModelResults.ReportInformation.AtomicConstraintTypes(i)
                            Case OptimizerConstraintType.Hard
                                lNameHardConstraintTopRow.Add(cellToAddCreatorCell)
                            Case Else
                                lNameSoftConstraintTopRow.Add(cellToAddCreatorCell)
                        End Select
                    Next
                    'Add in top row
                    .Cells.AddRange(lNameHardConstraintTopRow.ToArray)
                    .Cells.AddRange(lNameSoftConstraintTopRow.ToArray)
                End With
                ' Row 2 completes the header; the table is then resized to its rows before EndInit
                ' closes its initialisation.
                .Rows.Add(statisticsHeaderRow)
                'adjust the table size
                .AdjustSize()
                .EndInit()
            End With
        End With

        ' One progress step for the finished header table.
        IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        'create the detail group band
        Dim dataTable As New XRTable
        With dataTable
            .BeginInit()
            .WidthF = tableWidth
            ' A single bound row serves as the repeated detail line. Its cells are added in the
            ' same column order as the header's second row.
            Dim dataTableRow As New XRTableRow()
            .Rows.Add(dataTableRow)
            With dataTableRow
                ' Trial number and iteration count use the integer format "#0"; elapsed time uses
                ' "hh:mm:ss".
                AddBindCellToRow(dataTableRow, CellType.Label, "#0", descriptiveColumnsWidth)
                AddBindCellToRow(dataTableRow, CellType.Label, "hh:mm:ss", descriptiveColumnsWidth)
                AddBindCellToRow(dataTableRow, CellType.Label, "#0", descriptiveColumnsWidth)
                'do a calculation to keep track of the digits shown on the target cell window of the model. It applies to both the Excel Workbook (via numberFormatStyle) or Custom string (via customNumberFormatString)
                Dim numberFormatters As DT.XLUtil.OptimizationNumberFormatter = ModelInMemory.Results.ReportInformation.TargetCellNumberFormatter
                ' The result column's format is derived from the best value without penalties, so
                ' it shows the digits the target cell formatter picks for that value.
                Dim numberFormatStyle As String = numberFormatters.ExcelNumberFormatEquivalent(ModelResults.BestValueWithoutPenalties)
                Dim customNumberFormatString As String = ModelResults.ReportInformation.TargetCellNumberFormat
                Dim targetCellValueTreatedAsDate As Boolean = ModelResults.ReportInformation.TargetCellValuesTreatedAsDates
                ' Mean, Min and Max share the mean formatter; only the standard deviation gets its
                ' own. Both reuse the target cell's distributed range, custom format string and
                ' date setting.
                Dim meanNumberFormatter As New DT.XLUtil.OptimizationNumberFormatter(OptimizerStatistic.Mean, Me.Context, OptQuantityType.TargetCell,
                                                           targetCellValueTreatedAsDate, numberFormatters.DistributedRange, customNumberFormatString)
                Dim stdDevNumberFormatter As New DT.XLUtil.OptimizationNumberFormatter(OptimizerStatistic.StdDeviation, Me.Context, OptQuantityType.TargetCell,
                                                           targetCellValueTreatedAsDate, numberFormatters.DistributedRange, customNumberFormatString)

                ' When the goal statistic is Target, the result column uses percentFormat instead
                ' of the target cell's own format.
                If ModelInMemory.Goal.StatisticToOptimize = OptimizerStatistic.Target Then
                    AddBindCellToRow(dataTableRow, CellType.Label, percentFormat, resultsColumnsWidth)
                Else
                    AddBindCellToRow(dataTableRow, CellType.Label, numberFormatStyle, resultsColumnsWidth)
                End If
                If hasStatistics Then
                    ' The formats come from the first log record's mean, std dev, min and max, so
                    ' every row uses the format chosen for those sample values. The mean cell also
                    ' carries the statistics placeholder tag.
                    AddBindCellToRow(dataTableRow, CellType.Label, meanNumberFormatter.ExcelNumberFormatEquivalent(m_LogTrialsSource(0).OutputMean), resultsColumnsWidth, "|OptData_Stats_Placeholder")
                    AddBindCellToRow(dataTableRow, CellType.Label, stdDevNumberFormatter.ExcelNumberFormatEquivalent(m_LogTrialsSource(0).OutputStdDev), resultsColumnsWidth)
                    AddBindCellToRow(dataTableRow, CellType.Label, meanNumberFormatter.ExcelNumberFormatEquivalent(m_LogTrialsSource(0).OutputMin), resultsColumnsWidth)
                    AddBindCellToRow(dataTableRow, CellType.Label, meanNumberFormatter.ExcelNumberFormatEquivalent(m_LogTrialsSource(0).OutputMax), resultsColumnsWidth)
                End If

                IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

                ' Each adjustable-cell column reuses that cell's own number format, in the same
                ' order as the address labels in header row 2, with one progress step per cell.
                For i = 0 To ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count - 1
                    AddBindCellToRow(dataTableRow, CellType.Label, ModelResults.ReportInformation.AdjustableCellNumberFormatCol(i), 105.0)
                    IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
                Next

                'Adding the Boundary result for TOR Supported throughout
                If ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    ' The boundary column's format comes from the first final constraining value,
                    ' and its cell carries the efficient-frontier placeholder tag.
                    Dim constrainingValueNumberFormat As String = ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter.ExcelNumberFormatEquivalent(ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final(0))
                    AddBindCellToRow(dataTableRow, CellType.Label, constrainingValueNumberFormat, 105.0, "|OptData_EFConstrainedValue_Placeholder")
                End If

                'add all hard constraints values
                AddConstraintCells(OptimizerConstraintType.Hard, dataTableRow, 105.0, p_ProgressWindow)

                'add all soft constraints values
                AddConstraintCells(OptimizerConstraintType.Soft, dataTableRow, 105.0, p_ProgressWindow)

                'Add the text field that we will populate with the code C# when generating the report
                DirectCast(.Cells(0), XRTableCell).Text = "|OptDataPlaceholder"
            End With    'with DataTableRow
            .AdjustSize()
            .EndInit()
        End With    'with DataTable 
        'Initializing the detail band and appending the datatable
        With Bands(BandKind.Detail)
            ' The detail table starts at the band's top-left corner and the band takes the table's
            ' height, so no gap is left around each printed row.
            .Controls.Add(dataTable)
            dataTable.LocationF = New System.Drawing.PointF(0.0, 0.0)
            .HeightF = dataTable.HeightF
        End With

        EndInit()
        ' Runs after EndInit, on the finished header and detail layout.
        FillDataSource()

        Return Page
    End Function

    ''' <summary>
    ''' Appends one data cell of p_ColumnWidth per constraint of the given type. It walks every
    ''' constraint index in order, so the cells keep the order of the header names. It is called for
    ''' Hard and then for Soft, and each cell it adds advances the progress window by one.
    ''' </summary>
    Private Sub AddConstraintCells(p_ConstraintType As OptimizerConstraintType,
                                   p_DataRow As XRTableRow,
                                   p_ColumnWidth As Single,
                                   p_ProgressWindow As ISimpleProgressWindow)
        Dim totalValues As Integer = ModelResults.ReportInformation.AtomicConstraintHardCount + ModelResults.ReportInformation.AtomicConstraintSoftCount
        With p_DataRow
            For i As Integer = 0 To totalValues - 1
                If ModelResults.ReportInformation.AtomicConstraintTypes(i) = p_ConstraintType Then
                    Dim constraintCell As New DXCell(CellType.Label)
                    With constraintCell
                        .WidthF = p_ColumnWidth
                        .Multiline = True
                        .TextFitMode = TextFitMode.GrowOnly
                        .WordWrap = True
                        .TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
                        .CanGrow = False
                        .CanShrink = False
                        ' Only hard constraints reported as numbers get a number format, derived
                        ' from the first log record's value for constraint i. Soft constraints and
                        ' non-numeric hard constraints use "General".
                        If ModelResults.ReportInformation.AtomicConstraintReportedAsNumber(i) And Not p_ConstraintType = OptimizerConstraintType.Soft Then
                            .XlsxFormatString = ModelResults.ReportInformation.AtomicConstraintNumberFormatters(i).ExcelNumberFormatEquivalent(m_LogTrialsSource(0).ConstrainedCellsValues(i))
                        ElseIf p_ConstraintType <> OptimizerConstraintType.Soft Then
                            .XlsxFormatString = "General"
                        Else
                            .XlsxFormatString = "General"
                        End If
                        ' Only the cell for constraint index 0 carries a placeholder tag, named
                        ' after the type being added.
                        If i = 0 Then
                            If p_ConstraintType = OptimizerConstraintType.Hard Then
                                .Text = "|OptData_HardConstraints_Placeholder"
                            Else
                                .Text = "|OptData_SoftConstraints_Placeholder"
                            End If
                        End If
                    End With

                    .Cells.Add(constraintCell)
                    IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' Reads log records into OptTrialInfo objects. An ID of -1 selects trials and other IDs select
    ''' progress steps; p_IsEFResult switches to an efficient-frontier step count; p_NumElements
    ''' caps the loop, and -1 means no cap.
    ''' </summary>
    Private Function GetOptimizationData(Optional p_IDForEvLogReadRecordVB As Integer = -1,
                                         Optional p_IsEFResult As Boolean = False,
                                         Optional p_NumElements As Integer = -1) As List(Of OptTrialInfo)
        'Need to compute the number of steps taken and trials run to know the length of the array
        Dim numberOfTrials As Integer = 0
        Dim numberOfProgressSteps As Integer = 0
        Dim lResultCode As Integer = 0
        Dim NumElements As Integer = 0
        'If the report is called from the efficient frontier (p_IsEFResult = True) and the p_IDForEvLogReadRecordVB is not -1 (last progress step), we need to calculate the number of steps
        If Not p_IsEFResult Or p_IDForEvLogReadRecordVB = -1 Then
            ' The plain log counts are used unless this is an efficient-frontier result with a
            ' specific ID. The call in BuildLogTrialsReport passes False for p_IsEFResult, so it
            ' takes this branch.
            lResultCode = Galvator.DT.Core.EvLib.EvLogGetRecordCountsWVB(Context, ModelResults.ReportInformation.LogPath, numberOfTrials, numberOfProgressSteps)
            ' A nonzero result code is passed to LogEvLibError together with this method's name,
            ' and execution continues with the counts that were returned.
            If lResultCode <> 0 Then
                Galvator.DT.Core.EvLib.LogEvLibError(Context, System.Reflection.MethodBase.GetCurrentMethod.Name, "EvLogGetRecordCountsWVB", lResultCode, True)
            End If
            ' An ID of -1 selects the trial count; any other ID, such as 0 for progress steps,
            ' selects the step count.
            NumElements = If(p_IDForEvLogReadRecordVB = -1, numberOfTrials, numberOfProgressSteps)
        Else
            ' For efficient-frontier results, the step count is taken for the given ID from the
            ' same log path.
            NumElements = Galvator.Risk.Main.OptUtilsGeneral.Log_EFGetProgressStepCount(Context, ModelResults.ReportInformation.LogPath, p_IDForEvLogReadRecordVB)
        End If

        'I can't truly thread this, because the trial report generating code's output is loaded into the datamodel and in there I would either have a race condition
        'or I would need to lock on the loading to ensure that all trials are queued on the datamodel all together.
        Dim returnList As New List(Of Galvator.Risk.Main.OptTrialInfo)
        ' Records are read in index order with the same ID, until NumElements is reached or the
        ' p_NumElements cap ends the loop.
        For i As Integer = 0 To NumElements - 1
            returnList.Add(OptUtilsGeneral.Log_GetRecordFromIndex(Context, ModelInMemory.Results.ReportInformation.LogPath, i, p_IDForEvLogReadRecordVB))
            If p_NumElements <> -1 Then
                If i >= p_NumElements Then
                    Exit For
                End If
            End If
        Next

        'return the list
        Return returnList
    End Function

#End Region

End Class
