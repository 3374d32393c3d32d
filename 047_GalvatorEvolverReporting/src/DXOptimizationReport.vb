' Builds DevExpress report layouts for a finished optimization run held in an OptModelInWorkbook.
' There are three layouts: a summary (graphs, goal, results, constraints, adjustable cells,
' settings), a log of trials, and a log of progress steps for one efficient-frontier point. Each
' public Build method fills the report's bands with XRTable objects made by private builders and
' returns an ExcelPage that describes the target worksheet. All builders read the same model
' through ModelInMemory, ModelResults and Context, and most rows come from the two
' GenerateGenericRowVerticalTable overloads. The log builders must fill m_LogTrialsSource before
' AddConstraintCells runs, because that method reads the first record to choose number formats.
Imports System.Drawing.Printing
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Drawing
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.CoreUI
Imports System.IO
Imports Galvator.DT.Core
Imports Galvator.Evolver.Main
Imports System.Reflection
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports OptimizationNumberFormatter = Galvator.DT.XLUtil.OptimizationNumberFormatter

''' <summary>
''' Derives from DXReportObject, whose Bands, DataSource, ReportName, BeginInit, EndInit and
''' FillDataSource members the builders below use directly. An instance is tied to the one
''' OptModelInWorkbook given to the constructor. Every Build method adds bands to the same report,
''' so each instance is meant to be filled by a single Build call.
''' </summary>
Public Class DXOptimizationReport
    Inherits DXReportObject

    ''' <summary>
    ''' Single source for the workbook, the current in-memory model and the EvolverContext. Every
    ''' property below reads through it, so it must be set before any builder runs; the constructor
    ''' does that before anything else.
    ''' </summary>
    Private m_OptModel As OptModelInWorkbook
    ''' <summary>
    ''' Copied once in the constructor from Context.OptRunInfo, so a later change to the run info
    ''' does not change which tables the builders pick. The summary title is the one place that
    ''' reads the context value directly instead of this copy.
    ''' </summary>
    Private m_ConstraintSolverMode As Boolean       'flag that determines if the report should show Constraint Solver parameters


    ''' <summary>
    ''' Offset between levels
    ''' </summary>
    Const INDENT_OFFSET As Integer = 10

    Private Const cell_height As Single = 35.0F

    ''' <summary>
    ''' Excel-style format for a percent with one decimal, e.g. 0.125 shows as 12.5%; it is passed
    ''' to the percent formatter created in BuildOptimizationSummaryTable.
    ''' </summary>
    Private Const percentFormat As String = "0.0%"

    'Main table columns widths
    Private Const descriptiveColumnsWidth As Single = 100.0F
    ''' <summary>
    ''' Width for the valid-trials column of the efficient-frontier results table, the only header
    ''' cell in that table set to wrap over several lines.
    ''' </summary>
    Private Const descriptiveColumnsWidthExtra As Single = 125.0F
    ''' <summary>
    ''' Width of the result column in the efficient-frontier results table and in both log reports.
    ''' These widths are also summed to size whole tables, so changing one changes the totals
    ''' computed in BuildEFResultsTable, BuildLogTrialsReport and BuildEfficientFrontierLog.
    ''' </summary>
    Private Const resultsColumnsWidth As Single = 120.0F
    ''' <summary>
    ''' Width of each adjustable-cell column, also used for the EF constrained-value column and the
    ''' constraint columns of the EF results table. Several header and data cells use the literal
    ''' 105 instead of this constant, so both must change together to keep headers aligned with data
    ''' cells.
    ''' </summary>
    Private Const adjCellsColumnsWidth As Single = 105.0F
    ''' <summary>
    ''' Width of each constraint column in the log-trials template and of each constraint in the EF
    ''' results table's total width.
    ''' </summary>
    Private Const constraintsColumnsWidth As Single = 105.0F

    ''' <summary>
    ''' Trial records read from the run log by the two log builders. BuildEfficientFrontierLog also
    ''' makes them the report DataSource, and AddConstraintCells reads the first element, so the
    ''' list must be filled and non-empty before constraint cells are added.
    ''' </summary>
    Private m_LogTrialsSource As List(Of OptTrialInfo)

    ''' <summary>
    ''' Stores the model and sets a custom page size before any band is built. The solver-mode flag
    ''' is read here, so the model's Context and its OptRunInfo must be available at construction.
    ''' </summary>
    Public Sub New(ByVal p_OptModel As OptModelInWorkbook)
        MyBase.New()
        m_OptModel = p_OptModel
        '8 million inches
        PaperKind = PaperKind.Custom
        ' PaperKind must be Custom for the explicit PageWidth and PageHeight to apply.
        PageWidth = 8000000
        ' Integer.MaxValue is the largest value the Integer height property can hold.
        PageHeight = Integer.MaxValue
        m_ConstraintSolverMode = Context.OptRunInfo.ConstraintSolverMode
    End Sub

    'Cache for opt results
    Private ReadOnly Property ModelResults As OptResults
        Get
            ' Returns Nothing when no in-memory model is loaded. Some builders test ModelResults
            ' IsNot Nothing before use, while most others dereference it directly and so require a
            ' model with results.
            If m_OptModel.CurrentOptModel Is Nothing Then Return Nothing
            Return m_OptModel.CurrentOptModel.Results
        End Get
    End Property

    ''' <summary>
    ''' The in-memory model being reported; its AnalysisType decides between the standard and
    ''' efficient-frontier layouts throughout the class.
    ''' </summary>
    Public ReadOnly Property ModelInMemory As OptModelInMemory
        Get
            Return m_OptModel.CurrentOptModel
        End Get
    End Property

    ''' <summary>
    ''' Supplies localized resource strings, common strings such as None and Automatic, and the
    ''' debug log used by the builders.
    ''' </summary>
    Public ReadOnly Property Context As EvolverContext
        Get
            Return m_OptModel.Context
        End Get
    End Property

    Public ReadOnly Property ConstraintSolverMode As Boolean
        Get
            Return m_ConstraintSolverMode
        End Get
    End Property


    ''' <summary>
    ''' Main method that builds the complete summary report
    ''' </summary>
    Public Function BuildSummaryReport(p_ProgressWindow As ISimpleProgressWindow) As ExcelPage

        ' Running vertical offset inside the report header. Each section is placed at this y value
        ' and then pushes it down by its own height plus a gap, so the order of the code below is
        ' the top-to-bottom order in the header.
        Dim bandHeight As Single = 0
        Dim reportTitle As String

        ' The title chooses the constraint-solver variant from the live run info rather than from
        ' the cached m_ConstraintSolverMode field.
        If (Context.OptRunInfo.ConstraintSolverMode = True) Then
            reportTitle = GetReportLocalizedString("SummaryReportTitle_ConstraintSolver")
        Else
            reportTitle = GetReportLocalizedString("SummaryReportTitle")
        End If



        ' Describes the worksheet for the summary: portrait, the summary sheet name, not a log and
        ' not an EF result, with -1 as the log id. The model name is the workbook's name.
        Dim epage As New ExcelPage() With {
            .ExcelSheetIsLandscape = False,
            .ExcelSheetName = GetReportLocalizedString("ReportSheetName_OptimizationSummary"),
            .RequirePostDevExUpdate = True,
            .OptIsLogReport = False,
            .OptIsEFResult = False,
            .OptIDForEvLogReadRecordVB = -1,
            .ReportTitle = reportTitle,
            .ModelName = ModelInMemory.ExcelWorkbook.Name
        }

        'Initializes the Progress Window with the number of units obtained in the formula + 1 for each field in dictionary
        Utilities.InitializeProgressWindowIfExist(p_ProgressWindow, GetReportLocalizedString("SummaryReportTitle"),
                                        11 + ModelResults.ReportInformation.AdjustableCellNumberFormatCol.Count)


        'Title
        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)


        'Graph sizes
        Dim maxImgHeight As Short = 400
        ' Graph area is 650 wide and 400 high; the summary tables take three quarters of the
        ' width, 650 × 0.75 = 487.5.
        Dim maxImgWidth As Single = 650

        ' The same SizeF goes to every picture box, so each graph is drawn at this size whatever
        ' the image file's pixel size.
        Dim sizeF As New SizeF(maxImgWidth, maxImgHeight)

        'Main bands
        Dim reportHeader As New ReportHeaderBand
        ' Reuses the band already present in Bands under the name "Detail" instead of creating
        ' one. The header and footer bands are new and are added to Bands at the end.
        Dim reportDetailBand As Band = Bands("Detail")
        Dim reportFooter As New ReportFooterBand

        'Tables widths
        Dim tablesWidth As Single = sizeF.Width * 0.75

        Dim graphSection As XRTable
        Dim goalSummaryTable As XRTable
        Dim efResultsTable As XRTable

        Const SpaceBetweenSections As Single = 15.0F


        ' Graphs appear only when more than one trial was valid. A standard run gets up to three
        ' images and an efficient-frontier run only its progress graph. With zero or one valid
        ' trial nothing is added and bandHeight stays 0, so the next table starts at the top of
        ' the header.
        If ModelResults IsNot Nothing AndAlso ModelResults.NumValidTrials > 1 AndAlso Not ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            graphSection = GenerateGraphsSection(sizeF, SpaceBetweenSections)
            reportHeader.Controls.AddRange(New XRControl() {graphSection})
            bandHeight += graphSection.HeightF + SpaceBetweenSections
        End If

        ' Same rule as above for the efficient-frontier case; exactly one of the two graph
        ' branches can run, since they test opposite analysis types.
        If ModelResults IsNot Nothing AndAlso ModelResults.NumValidTrials > 1 AndAlso ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Dim efGraphSection As XRTable
            efGraphSection = GenerateEFGraphTable(sizeF, SpaceBetweenSections)
            reportHeader.Controls.AddRange(New XRControl() {efGraphSection})
            bandHeight += efGraphSection.HeightF + SpaceBetweenSections
        End If

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        ' bandHeight is passed ByRef: the EF results grid is placed at the current offset and the
        ' callee moves bandHeight past it plus the section gap, so the goal table lands below the
        ' grid.
        If ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            BuildEFResultsTable(reportHeader, bandHeight, SpaceBetweenSections)
        End If

        ' Add the Goal Table
        If ConstraintSolverMode = True Then
            ' In solver mode the goal table shows how many hard constraints must be met, instead
            ' of the cell to optimize and the goal type.
            goalSummaryTable = BuildGoalTable_ConstraintSolver()
        Else
            goalSummaryTable = BuildGoalSummaryTable()
        End If

        ' The goal table goes at the current offset and is followed by a fixed 15-unit gap.
        ApplyTableDefaults(tablesWidth, goalSummaryTable, bandHeight)
        reportHeader.Controls.Add(goalSummaryTable)
        bandHeight += goalSummaryTable.HeightF + 15.0F

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
        ' Add the Optimization/EF Results table
        Dim adjCellsCurrentValueSummaryTable As XRTable
        adjCellsCurrentValueSummaryTable = Nothing
        ' Standard runs get a results table plus the three-row adjustable-cell summary;
        ' efficient-frontier runs get the trial summary plus an address-only adjustable-cell list.
        If ModelInMemory.AnalysisType <> OptimizerAnalysisType.EfficientFrontier Then
            If ConstraintSolverMode = True Then
                efResultsTable = BuildConstraintSolverSummaryTable(p_ProgressWindow)
                adjCellsCurrentValueSummaryTable = GenerateAdjustableCellsSummaryTable()
            Else
                efResultsTable = BuildOptimizationSummaryTable(p_ProgressWindow)
                adjCellsCurrentValueSummaryTable = GenerateAdjustableCellsSummaryTable()
            End If
        Else
            efResultsTable = BuildEFSummaryTable()
            adjCellsCurrentValueSummaryTable = GenerateAdjustableCellsSummaryTableEF()
        End If

        ApplyTableDefaults(tablesWidth, efResultsTable, bandHeight)
        reportHeader.Controls.Add(efResultsTable)
        ' The header ends right below the results table with no extra gap. For example, a 400-high
        ' graph table plus 15 gives 415, a 60-high goal table plus 15 gives 490, and a 300-high
        ' results table makes the header 790 high.
        reportHeader.HeightF = bandHeight + efResultsTable.HeightF

        ' Both adjustable-cell builders set the report DataSource to one record per adjustable
        ' cell, so this table sits at y 0 in the detail band and is repeated once per record.
        If adjCellsCurrentValueSummaryTable IsNot Nothing Then
            ApplyTableDefaults(tablesWidth, adjCellsCurrentValueSummaryTable, 0)
            adjCellsCurrentValueSummaryTable.LocationF = New PointFloat(0, 0)
            reportDetailBand.Controls.Add(adjCellsCurrentValueSummaryTable)
            reportDetailBand.HeightF = adjCellsCurrentValueSummaryTable.HeightF
        End If
        ' Footer tables use the footer band's own coordinates, so the offset restarts at 15
        ' instead of continuing from the header.
        bandHeight = 15.0F

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
        ' Add the Constraints table
        If ModelResults IsNot Nothing AndAlso (ModelResults.ReportInformation.AtomicConstraintHardCount > 0 Or ModelResults.ReportInformation.AtomicConstraintSoftCount > 0) Then
            Dim constraintTable As XRTable = BuildConstraintsTable()
            ApplyTableDefaults(tablesWidth, constraintTable, bandHeight)
            reportFooter.Controls.Add(constraintTable)
            bandHeight += constraintTable.HeightF + 15.0F
        End If

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
        Dim adjCellsTable As XRTable
        ' The adjustable-cells and settings tables are always added, each followed by a 15-unit
        ' gap.
        adjCellsTable = BuildAdjustableCellsTable()
        ApplyTableDefaults(tablesWidth, adjCellsTable, bandHeight)
        reportFooter.Controls.Add(adjCellsTable)
        bandHeight += adjCellsTable.HeightF + 15.0F

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
        Dim optSettingsTable As XRTable
        optSettingsTable = BuildOptimizationSettingsTable()
        ApplyTableDefaults(tablesWidth, optSettingsTable, bandHeight)
        reportFooter.Controls.Add(optSettingsTable)
        bandHeight += optSettingsTable.HeightF + 15.0F

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
        Dim adjCellsValuesTable As XRTable
        ' The cell-values table appears only when there are min/max bound cells or
        ' simple-constraint defining cells to list.
        If ModelResults IsNot Nothing AndAlso (ModelResults.ReportInformation.AdjustableCellMinMaxCells.Count > 0 Or ModelResults.ReportInformation.SimpleConstraintDefiningCells.Count > 0) Then
            adjCellsValuesTable = BuildAdjustableCellsValuesTable()
            ApplyTableDefaults(tablesWidth, adjCellsValuesTable, bandHeight)
            reportFooter.Controls.Add(adjCellsValuesTable)
            bandHeight += adjCellsValuesTable.HeightF + 15.0F
        End If

        'Adds header and footer to bands and bands to datasource
        reportHeader.KeepTogether = True
        ' KeepTogether is set on all three bands so each band's content is kept in one piece when
        ' the report is laid out.
        reportDetailBand.KeepTogether = True
        reportFooter.KeepTogether = True
        ' Only the header and footer are added here; the detail band is already part of Bands.
        Bands.AddRange(New Band() {reportHeader, reportFooter})

        ' Closes the remaining progress units. This method adds 12 units itself, plus whatever the
        ' chosen results-table builder adds.
        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 5)
        Return epage

    End Function

    ''' <summary>
    ''' Builds a three-row block bound to AdjustableCellsSummaryInfo records: the address, the
    ''' original value and the best value. Because DataSource is set here, the detail band prints
    ''' the block once per adjustable cell, and the bound cell takes that record's Address,
    ''' OriginalValue or BestValue.
    ''' </summary>
    Private Function GenerateAdjustableCellsSummaryTable() As XRTable
        Dim table As XRTable = New DXTable(True)
        Dim info As List(Of AdjustableCellsSummaryInfo) =
                GetAdjustableCellsSummaryInformation()
        ' DataSource belongs to the whole report, so this replaces any earlier source. The field
        ' names bound below resolve against the properties of AdjustableCellsSummaryInfo.
        DataSource = info
        FillDataSources(False)

        table.BeginInit()

        'Row 01 - Header - Adjustable cell values
        Dim row As XRTableRow = New XRTableRow()
        With table
            With row.Cells
                .Add(New DXCell(CellType.Descriptive) With {
                         .Text = GetReportLocalizedString("TableItem_AdjustableCellValues")
                     })
            End With
            ' The field names given to AddBindAdjustableCellToRow must match the property names of
            ' AdjustableCellsSummaryInfo exactly. They also select the formatting branch inside
            ' that method's BeforePrint handler.
            AddBindAdjustableCellToRow(row, "Address", CellType.Descriptive)
            .Rows.Add(row)
        End With

        'Row 02 - Original
        row = New XRTableRow()
        With table
            With row.Cells
                .Add(New DXCell(CellType.Descriptive) With {
                         .Text = "    " & GetReportLocalizedString("TableItem_Original")
                     })
            End With
            ' The original value is formatted through the record's own formatter, or shown blank
            ' when the model stored no original values at all.
            AddBindAdjustableCellToRow(row, "OriginalValue", CellType.XlUsValue)
            .Rows.Add(row)
        End With

        'Row 03 - Best
        row = New XRTableRow()
        With table
            With row.Cells
                .Add(New DXCell(CellType.Descriptive) With {
                         .Text = "    " & GetReportLocalizedString("TableItem_Best")
                     })
            End With
            ' The best value shows the common None text when the run had no valid trials.
            AddBindAdjustableCellToRow(row, "BestValue", CellType.XlUsValue)
            .Rows.Add(row)
        End With

        ' AdjustSize fits the table to its rows before EndInit closes the batch of changes opened
        ' by BeginInit.
        table.AdjustSize()
        table.EndInit()

        Return table

    End Function

    ''' <summary>
    ''' Efficient-frontier variant: one row per record, with a caption column and the bound address.
    ''' Only the first record shows the caption, because the expression tests the data source's
    ''' current row index.
    ''' </summary>
    Private Function GenerateAdjustableCellsSummaryTableEF() As XRTable
        Dim table As New DXTable(True)
        Dim info As List(Of AdjustableCellsSummaryInfo) = GetAdjustableCellsSummaryInformation()
        DataSource = info
        FillDataSources(False)


        With table
            .BeginInit()

            Dim firstRow As New XRTableRow()
            ' The caption cell has no static text; its text comes from the expression binding
            ' below. Row index 0 gives the localized caption and every later row an empty string.
            Dim firstColumnCell As New DXCell(CellType.Descriptive) With {
                    .XlsxFormatString = "General"
                }
            ' The localized caption sits between single quotes inside the expression, so a single
            ' quote in it is doubled.
            firstColumnCell.ExpressionBindings.Add(
                New ExpressionBinding("Text",
                                      "Iif([DataSource.CurrentRowIndex] = 0, '" &
                                      GetReportLocalizedString("TableItem_AdjustableCellValues").Replace("'", "''") & "','')"))

            ' The address comes through classic DataBindings from the Address property of the
            ' current record.
            Dim secondColumnCell As New DXCell(CellType.XUs) With {
                    .XlsxFormatString = "General",
                    .TextAlignment = TextAlignment.MiddleRight
                }
            With secondColumnCell
                .DataBindings.Add("Text", Nothing, "Address")
            End With

            firstRow.Cells.AddRange(New XRControl() {firstColumnCell, secondColumnCell})
            .Rows.AddRange(New XRControl() {firstRow})

            .AdjustSize()
            .EndInit()

        End With
        Return table
    End Function


    ''' <summary>
    ''' Builds one record per adjustable-cell address, taking the number format, original value and
    ''' best value at the same index i. The report-information collections are therefore treated as
    ''' parallel lists that are indexed together.
    ''' </summary>
    Private Function GetAdjustableCellsSummaryInformation() _
        As List(Of AdjustableCellsSummaryInfo)

        Dim adjustableCells As New List(Of AdjustableCellsSummaryInfo)()

        For i As Integer = 0 To ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count - 1

            ' Each cell gets its own general-number formatter built from its Excel number format.
            ' AddBindAdjustableCellToRow later turns that formatter back into an Excel format for
            ' the actual value.
            Dim formatter As New OptimizationNumberFormatter(
                    Context,
                    OptQuantityType.GeneralNumber,
                    False,
                    False,
                    ModelResults.ReportInformation.AdjustableCellNumberFormatCol(i))

            Dim adjustableCell As New AdjustableCellsSummaryInfo With {
                    .Address = ModelResults.ReportInformation.AdjustableCellAddressStringsCol(i),
                    .Formatter = formatter
                }

            With adjustableCell
                ' This flag describes the whole collection, not one cell: it is true only when no
                ' original values were stored at all, and then every record gets NaN.
                .HasEmptyOriginalValue = ModelResults.ReportInformation.AdjustableCellOriginalValCol.Count <= 0
                .HasValidTrials = ModelResults.NumValidTrials > 0

                If .HasEmptyOriginalValue Then
                    .OriginalValue = Double.NaN
                Else
                    ' ElementAt(i) requires the original-value collection to have at least as many
                    ' entries as there are addresses once it is non-empty; unlike the best value,
                    ' there is no length test here.
                    .OriginalValue = ModelResults.ReportInformation.AdjustableCellOriginalValCol.ElementAt(i)
                End If

                ' The best value needs both a valid trial and an entry at index i. With three
                ' addresses but only two stored best values, the third record gets NaN, which the
                ' print handler then shows as None.
                If .HasValidTrials AndAlso
                   ModelResults.ReportInformation.AdjustableCellBestValCol.Count > i Then
                    .BestValue = ModelResults.ReportInformation.AdjustableCellBestValCol.ElementAt(i)
                Else
                    .BestValue = Double.NaN
                End If
            End With

            adjustableCells.Add(adjustableCell)
        Next

        Return adjustableCells
    End Function


    ''' <summary>
    ''' Apply a set of default values to the table
    ''' </summary>
    ''' <param name="p_TablesWidth">The width of the table</param>
    ''' <param name="p_Table">The table to which we apply the defaults</param>
    ''' <param name="p_TableLocation">Location of the table</param>
    Private Shared Sub ApplyTableDefaults(
        ByVal p_TablesWidth As Single,
        ByVal p_Table As XRTable,
        ByVal p_TableLocation As Single)

        ' Only position and width are set: x is always 0, y is the caller's running offset, and
        ' every summary table is given the same width.
        p_Table.LocationFloat = New PointFloat(0, p_TableLocation)
        p_Table.WidthF = p_TablesWidth

    End Sub

    ''' <summary>
    ''' Creates the table which will hold the graphs
    ''' </summary>
    ''' <param name="p_ImageSize">Size of the images to rezize</param>
    ''' <param name="p_SpaceBetweenGraphs">Space between the graphs</param>
    ''' <returns>The table with the graphs</returns>
    Private Function GenerateGraphsSection(ByVal p_ImageSize As SizeF,
                                           ByVal p_SpaceBetweenGraphs As Single) As XRTable

        'Allow to create a table in both Report and .ascx
        Dim table As New XRTable
        ' Each graph file that exists becomes one row of a borderless table, in the fixed order
        ' progress, BestGraphPath(False), BestGraphPath(True). A missing file is skipped without
        ' error, so the table can end with zero to three rows.
        Dim rowElem As XRTableRow

        Dim filepath As String
        Dim pic As XRPictureBox

        'Sets the table borders to 0 and transparent background
        table.Borders = BorderSide.None
        table.BackColor = Color.Transparent
        table.WidthF = p_ImageSize.Width

        table.BeginInit()

        'Progress table
        filepath = ModelResults.ReportInformation.ProgressGraphPath
        ' File.Exists also returns False for a null or empty path, so an unset graph path just
        ' leaves that graph out.
        If System.IO.File.Exists(filepath) Then

            ' Cover sizing fills the whole p_ImageSize box while keeping the image's proportions,
            ' clipping what overflows. With UseImageResolution off, SizeF rather than the file's
            ' resolution decides the drawn size; the y location is the gap between graphs.
            pic = New XRPictureBox With {
                    .ImageSource = New ImageSource(Image.FromFile(filepath)),
                    .LocationFloat = New PointFloat(0, p_SpaceBetweenGraphs),
                    .SizeF = p_ImageSize,
                    .Sizing = DevExpress.XtraPrinting.ImageSizeMode.Cover,
                    .UseImageResolution = False
                }
            Utilities.SetupGraphPictureBox(pic)

            ' GenerateGraphTableRow wraps the picture in a one-cell row with a frame table that is
            ' sized to the picture at print time.
            rowElem = GenerateGraphTableRow(pic)
            table.Rows.Add(rowElem)
        End If

        'Best table
        filepath = ModelResults.ReportInformation.BestGraphPath(False)
        If System.IO.File.Exists(filepath) Then

            pic = New XRPictureBox With {
                    .ImageSource = New ImageSource(Image.FromFile(filepath)),
                    .LocationFloat = New PointFloat(0, p_SpaceBetweenGraphs),
                    .SizeF = p_ImageSize,
                    .Sizing = DevExpress.XtraPrinting.ImageSizeMode.Cover,
                    .UseImageResolution = False
                }
            Utilities.SetupGraphPictureBox(pic)

            rowElem = GenerateGraphTableRow(pic)
            table.Rows.Add(rowElem)
        End If


        'Adjustable table
        filepath = ModelResults.ReportInformation.BestGraphPath(True)
        If System.IO.File.Exists(filepath) Then

            pic = New XRPictureBox With {
                    .ImageSource = New ImageSource(Image.FromFile(filepath)),
                    .LocationFloat = New PointFloat(0, p_SpaceBetweenGraphs),
                    .SizeF = p_ImageSize,
                    .Sizing = DevExpress.XtraPrinting.ImageSizeMode.Cover,
                    .UseImageResolution = False
                }
            Utilities.SetupGraphPictureBox(pic)

            rowElem = GenerateGraphTableRow(pic)
            table.Rows.Add(rowElem)
        End If

        table.EndInit()

        Return table

    End Function


    ''' <summary>
    ''' Same layout as GenerateGraphsSection but with only the progress graph, so the table has one
    ''' row, or none when the file is missing.
    ''' </summary>
    Private Function GenerateEFGraphTable(ByVal p_ImageSize As SizeF,
                                          ByVal p_SpaceBetweenGraphs As Single) _
        As XRTable


        'Allow to create a table in both Report and .ascx
        Dim table As New XRTable
        Dim rowElem As XRTableRow

        'Sets the table borders to 0 and transparent background
        Dim filepath As String = ModelResults.ReportInformation.ProgressGraphPath
        table.Borders = BorderSide.None
        table.BackColor = Color.Transparent
        table.WidthF = p_ImageSize.Width

        table.BeginInit()

        'Progress table
        If System.IO.File.Exists(filepath) Then
            Dim pic As New XRPictureBox With {
                    .ImageSource = New ImageSource(Image.FromFile(filepath)),
                    .LocationFloat = New PointFloat(0, p_SpaceBetweenGraphs),
                    .SizeF = p_ImageSize,
                    .Sizing = DevExpress.XtraPrinting.ImageSizeMode.Cover,
                    .UseImageResolution = False
                }

            Utilities.SetupGraphPictureBox(pic)
            rowElem = GenerateGraphTableRow(pic)
            table.Rows.Add(rowElem)
        End If

        table.EndInit()
        Return table

    End Function


    ''' <summary>
    ''' Build the "Goal" table
    ''' </summary>
    ''' <returns>The created table</returns>
    Private Function BuildGoalSummaryTable() As DXTable

        ' Text rows use the string overload of GenerateGenericRowVerticalTable. The target row
        ' uses the value/formatter overload, so the target keeps an Excel number format derived
        ' from the target cell's format.
        Dim result As New DXTable(True)

        With result
            .BeginInit()

            'Row 01 - Title - Goal
            .Rows.Add(GenerateGenericRowVerticalTable({GetReportLocalizedString("TableTitle_Goal")}, {CellType.Title}))

            'Row 02 - Goal (Cell to optimize)
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableItem_CellToOptimize"),
                           XLRange.GetWorkbookDequalifiedAddress(
                                ModelInMemory.Goal.CellToOptimize,
                                ModelInMemory.ExcelWorkbook, True, False, False)},
                            {CellType.Descriptive, CellType.XlUsValue}))

            'Row 03 - Goal (Optimization goal)
            .Rows.Add(
                GenerateGenericRowVerticalTable(
                    {
                        GetReportLocalizedString("TableItem_TypeOfGoal"),
                        OptUtilsGeneral.GoalTypeToDisplayString(
                            Context, ModelInMemory.Goal.GoalType)
                    },
                    {CellType.Descriptive, CellType.XlUsValue}))

            'Row 04 - GoalTarget only for target goal 
            If ModelInMemory.Goal.GoalType = OptimizerGoalType.TargetValue Then
                ' Only a target-value goal has a target. The value goes through
                ' TargetCellNumberFormatter, so the cell stores a number with an Excel format
                ' instead of preformatted text.
                .Rows.Add(
                    GenerateGenericRowVerticalTable(
                        {
                            GetReportLocalizedString("TableItem_Target"),
                            ModelInMemory.Goal.TargetValue
                        },
                        {
                            Nothing,
                            ModelResults.ReportInformation.TargetCellNumberFormatter
                        },
                        {CellType.Descriptive, CellType.XlUsValue}))
            End If

            .EndInit()
        End With

        Return result

    End Function

    ''' <summary>
    ''' Solver goal table: no cell to optimize, only the goal type text, with the hard-constraint
    ''' count substituted into the localized message. For example, a count of 4 fills the message's
    ''' first argument with "4".
    ''' </summary>
    Private Function BuildGoalTable_ConstraintSolver() As XRTable

        Dim result As New DXTable(True)

        With result
            .BeginInit()

            'Row 01 - Title - Goal
            .Rows.Add(GenerateGenericRowVerticalTable({GetReportLocalizedString("TableTitle_Goal")}, {CellType.Title}))

            .Rows.Add(
                GenerateGenericRowVerticalTable(
                    {
                        GetReportLocalizedString("TableItem_TypeOfGoal"),
                        GetReportLocalizedString("TableItem_MultipleConstraintsMet", CStr(ModelResults.ReportInformation.AtomicConstraintHardCount))
                    },
                    {CellType.Descriptive, CellType.XlUsValue}))


            .EndInit()
        End With

        Return result

    End Function

    ''' <summary>
    ''' Build the "Optimization Results" table
    ''' </summary>
    ''' <param name="p_ProgressWindow">Main ProgressWindow</param>
    Private Function BuildOptimizationSummaryTable(p_ProgressWindow As ISimpleProgressWindow) As DXTable

        ' Original and best results each get three rows: the value without penalties, the penalty
        ' amount, and the penalized result. The last two are indented one level. This builder adds
        ' three progress units along the way.
        Dim result As New DXTable(True)

        ' The nested With blocks only shorten access. Rows still name ModelInMemory.Results and
        ' ModelResults in full, and both refer to the results of the same current model.
        With ModelInMemory.Results
            With .ReportInformation
                ' Formats objective values the way the workbook formats the target cell; shared by
                ' the original, best and result rows.
                Dim targetFormatter As OptimizationNumberFormatter = .TargetCellNumberFormatter
                With result
                    .BeginInit()

                    Dim percentFormatter As New OptimizationNumberFormatter(
                        Context, OptQuantityType.Percent, False, False, percentFormat)

                    'Row 01 - Title - Results
                    .Rows.Add(GenerateGenericRowVerticalTable({GetReportLocalizedString("TableTitle_Results")},
                                                              {CellType.Title}))

                    'Row 02 - Valid trials
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_ValidTrials"),
                                FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumValidTrials, False, Context, "#,##0", False, True)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 02a - Total trials
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TotalTrials"),
                                FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumTrials, False, Context, "#,##0", False, True)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 03 - Original Value without penalties on Components
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_OriginalValue"),
                                ModelInMemory.Results.OriginalValueWithoutPenalties
                            },
                            {
                                Nothing,
                                targetFormatter
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 04 - Penalties on the Original Value
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_SoftConstraintsPenalties"),
                                FormatUtil.FormatSimpleValue(ModelInMemory.Results.OriginalValueWithPenalties - ModelInMemory.Results.OriginalValueWithoutPenalties, False, Context, "0.00", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 05 - Result on Original Values has both Soft Components and Penlties
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_Result"),
                                ModelInMemory.Results.OriginalValueWithPenalties
                            },
                            {
                                Nothing,
                                targetFormatter
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    ' Penalty rows show penalized minus unpenalized value with "0.00"; e.g. 105.5
                    ' − 100 gives "5.50". Indent level 1 prints the label after four spaces.
                    Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

                    'Row 06 - Best Value without penalties on Components
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_BestValueFound"),
                                ModelInMemory.Results.BestValueWithoutPenalties
                            },
                            {
                                Nothing,
                                targetFormatter
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 07 - Penalties on Best Value
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_SoftConstraintsPenalties"),
                                FormatUtil.FormatSimpleValue(ModelInMemory.Results.BestValueWithPenalties - ModelInMemory.Results.BestValueWithoutPenalties, False, Context, "0.00", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 08 - Best Value with Components and Penalties
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_Result"),
                                ModelInMemory.Results.BestValueWithPenalties
                            },
                            {
                                Nothing,
                                targetFormatter
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    ' Elapsed times below print the whole number of hours, then minutes and
                    ' seconds. For 3725 seconds, Math.Floor(1.03) = 1 gives "01" and the span
                    ' gives "02:05", so "01:02:05". Hours do not wrap at 24, so 90000 seconds
                    ' shows "25:00:00".
                    Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

                    'Row 09 - Best trial number
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_BestTrialNumber"),
                                FormatUtil.FormatSimpleValue(ModelInMemory.Results.BestTrialNumber, False, Context, "", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 10 - Time taken to find Best values
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TimeBestValue"),
                                String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(ModelInMemory.Results.BestTrialSecondsToGet).TotalHours), TimeSpan.FromSeconds(ModelInMemory.Results.BestTrialSecondsToGet))
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 11 - ReasonOptimizationStopped
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_ReasonOptimizationStopped"),
                                OptUtilsGeneral.StopReasonToDisplayString(
                                     Context, ModelInMemory.Results.StopReason)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 12 - TimeOptimizationStarted
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TimeOptimizationStarted"),
                                FormatUtil.FormatSimpleValue(ModelResults.StartTime.ToOADate, True, Language.English, "", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 13 - TimeOptimizationFinished
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TimeOptimizationFinished"),
                                FormatUtil.FormatSimpleValue(ModelResults.FinishTime.ToOADate, True, Language.English, "", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 14 - TotalOptimizationTime
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TotalOptimizationTime"),
                                String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(ModelResults.OptimizationTimeInSeconds).TotalHours), TimeSpan.FromSeconds(ModelResults.OptimizationTimeInSeconds))
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Ends Initialization
                    .EndInit()

                    ' The last of this builder's three progress units, added once the table is
                    ' complete.
                    Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

                End With
            End With
        End With

        Return result

    End Function

    ''' <summary>
    ''' Build the "Constraint Solver Results" table
    ''' </summary>
    ''' <param name="p_ProgressWindow">Main ProgressWindow</param>
    Private Function BuildConstraintSolverSummaryTable(p_ProgressWindow As ISimpleProgressWindow) As XRTable

        ' Solver variant of the results table: total trials only, objective values turned into
        ' display strings by ConstraintSolver_ObjFuncValToDisplayString, and no penalty rows.
        ' Those strings pass through the value/formatter overload: a string that parses as a
        ' number gets an Excel format from the target formatter, and any other string becomes
        ' General text.
        Dim result As New DXTable(True)

        With ModelInMemory.Results
            With .ReportInformation
                Dim targetFormatter As OptimizationNumberFormatter = .TargetCellNumberFormatter
                With result
                    .BeginInit()

                    'Row 01 - Title - Results
                    .Rows.Add(GenerateGenericRowVerticalTable({GetReportLocalizedString("TableTitle_Results")},
                                                              {CellType.Title}))

                    'Row 02a - Total trials
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TotalTrials"),
                                FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumTrials, False, Context, "#,##0", False, True)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 03 - Original Value without penalties on Components
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_OriginalValue"),
                                OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(Context,
                                                                                           ModelInMemory.Results.OriginalValueWithoutPenalties, True)
                            },
                            {
                                Nothing,
                                targetFormatter
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 08 - Best Value with Components and Penalties
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_BestValueFound"),
                                OptUtilsGeneral.ConstraintSolver_ObjFuncValToDisplayString(Context,
                                                                                           ModelInMemory.Results.BestValueWithoutPenalties, True)
                            },
                            {
                                Nothing,
                                targetFormatter
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 09 - Best trial number
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_BestTrialNumber"),
                                FormatUtil.FormatSimpleValue(ModelInMemory.Results.BestTrialNumber, False, Context, "", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 10 - Time taken to find Best values
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TimeBestValue"),
                                String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(ModelInMemory.Results.BestTrialSecondsToGet).TotalHours), TimeSpan.FromSeconds(ModelInMemory.Results.BestTrialSecondsToGet))
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 11 - ReasonOptimizationStopped
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_ReasonOptimizationStopped"),
                                OptUtilsGeneral.StopReasonToDisplayString(
                                     Context, ModelInMemory.Results.StopReason)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 12 - TimeOptimizationStarted
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TimeOptimizationStarted"),
                                FormatUtil.FormatSimpleValue(ModelResults.StartTime.ToOADate, True, Language.English, "", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 13 - TimeOptimizationFinished
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TimeOptimizationFinished"),
                                FormatUtil.FormatSimpleValue(ModelResults.FinishTime.ToOADate, True, Language.English, "", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 14 - TotalOptimizationTime
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TotalOptimizationTime"),
                                String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(ModelResults.OptimizationTimeInSeconds).TotalHours), TimeSpan.FromSeconds(ModelResults.OptimizationTimeInSeconds))
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

                    'Ends Initialization
                    .EndInit()

                    ' This builder adds two progress units in total, one fewer than
                    ' BuildOptimizationSummaryTable.
                    Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

                End With
            End With
        End With

        Return result

    End Function



    ''' <summary>
    ''' Build the "EF Summary" table
    ''' </summary>
    Private Function BuildEFSummaryTable() As XRTable

        ' Efficient-frontier summary: the trial counts and timing rows of the results table, with
        ' no objective values. Valid trials and total trials sit one level in under a Trials
        ' heading row.
        Dim result As New DXTable(True)

        With ModelInMemory.Results
            With .ReportInformation
                With result
                    .BeginInit()

                    'Row 01 - Title
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {GetReportLocalizedString("TableItem_Summary")},
                                  {CellType.Title}))

                    'Row 02 - Trials
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {GetReportLocalizedString("TableItem_Trials")},
                                  {CellType.Descriptive}))

                    'Row 03 - Valid Trials
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_ValidSomeConstraining"),
                                FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumValidTrials, False, Context, "#,##0", False, True)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 04 - Total Trials
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TotalTrials"),
                                FormatUtil.FormatSimpleValue(ModelInMemory.Results.NumTrials, False, Context, "#,##0", False, True)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 05 - ReasonOptimizationStopped
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_ReasonOptimizationStopped"),
                                OptUtilsGeneral.StopReasonToDisplayString(
                                     Context, ModelInMemory.Results.StopReason)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 06 - TimeOptimizationStarted
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TimeOptimizationStarted"),
                                FormatUtil.FormatSimpleValue(ModelResults.StartTime.ToOADate, True, Language.English, "", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 07 - TimeOptimizationFinished
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TimeOptimizationFinished"),
                                FormatUtil.FormatSimpleValue(ModelResults.FinishTime.ToOADate, True, Language.English, "", False, False)
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Row 08 - TotalOptimizationTime
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_TotalOptimizationTime"),
                                String.Format("{0:00}:{1:mm\:ss}", Math.Floor(TimeSpan.FromSeconds(ModelResults.OptimizationTimeInSeconds).TotalHours), TimeSpan.FromSeconds(ModelResults.OptimizationTimeInSeconds))
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))

                    'Ends Initialization
                    .EndInit()
                End With
            End With
        End With

        Return result

    End Function
    ''' <summary>
    ''' Builds the efficient-frontier results grid: two header rows, then one data row per
    ''' constraining value in Initial order, filled from the run log. The grid is added to
    ''' p_DetailBand at p_ReportLocation, and that ByRef offset is moved past it plus
    ''' p_SpaceBetweenSections.
    ''' </summary>
    Private Sub BuildEFResultsTable(ByVal p_DetailBand As Band,
                                       ByRef p_ReportLocation As Single,
                                       ByVal p_SpaceBetweenSections As Single)

        'Get counts using the ModelResults.ReportInformation
        '
        'Constraining Values column is defined by default
        'Valid Trials Constraining Value must be added by coded if > 1
        '
        'The Best Value Column is always added
        '
        'Trial number column always starts at '1'
        '
        'The adjustable cells columns must be added based on number of adjustable cells
        '
        ' All constraints are defined by default

        'Constraint Solver Has next structure:
        '~Constraining Value => where should be defined by default
        '~Valid Trial # Constraining a Value => where should be defined if < than the number of Valid trials <> 1
        '~Best Value # => obtained with the smallest value on Valid Trial Constraining a Value
        '~Trial # => where starts in 1
        '~Adjustable Cells # => based on # adjustable cells
        '~Constraints => All defined by default

        Dim numAdjustableCells As Integer = ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count
        Dim numHardConstraints As Integer = ModelResults.ReportInformation.AtomicConstraintHardCount
        Dim numSoftConstraints As Integer = ModelResults.ReportInformation.AtomicConstraintSoftCount
        ' Number of constraining values in Initial order minus those in Final order; that many
        ' leading rows hold only None cells. With Initial 5 and Final 3, two None rows come first,
        ' then points 3 to 5 read the log at EF indices 0, 1 and 2.
        Dim numOptimizations As Integer = ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count - ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count
        Dim numEfficientFrontierPoints As Integer = ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count
        ' Used only in the width sum below: three descriptive-width columns added to the results
        ' column.
        Dim numColsPerConstrainingValue As Integer = 3
        Dim efRow As XRTableRow

        'Comments
        'No displayed in this report version
        'Build table
        Dim efBoundedTable As New DXTable(True)
        Dim columnsWidth As Single

        'Build Column Headers
        Dim tmpRow As New XRTableRow
        ' Total width is 120 + 3 × 100 + 105 per adjustable cell + 105 per constraint. For 2
        ' adjustable cells and 1 hard constraint: 120 + 300 + 210 + 105 = 735.
        columnsWidth = resultsColumnsWidth
        columnsWidth += descriptiveColumnsWidth * numColsPerConstrainingValue
        columnsWidth += adjCellsColumnsWidth * numAdjustableCells
        columnsWidth += (constraintsColumnsWidth * (numHardConstraints + numSoftConstraints))
        With efBoundedTable
            .BeginInit()

            With tmpRow
                With .Cells
                    ' First header row: four titles that will span both header rows, one group
                    ' title each for adjustable cells and hard constraints, and a soft-constraint
                    ' title only when soft constraints exist.
                    .Add(New DXCell(CellType.ColumnHead) With {.Text = GetReportLocalizedString("ColumnHeader_ConstrainingValue")})

                    .Add(
                        New DXCell(CellType.ColumnHead) With {.Text = GetReportLocalizedString("ColumnHeader_ValidTrialsConstrainingValue"), .WordWrap = True, .Multiline = True})
                    .Add(New DXCell(CellType.ColumnHead) With {.Text = GetReportLocalizedString("ColumnHeader_BestValue")})
                    .Add(New DXCell(CellType.ColumnHead) With {.Text = GetReportLocalizedString("ColumnHeader_Trial")})
                    .Add(New DXCell(CellType.ColumnHead) With {.Text = GetReportLocalizedString("ColumnHeader_AdjustableCells")})
                    .Add(New DXCell(CellType.ColumnHead) With {.Text = GetReportLocalizedString("ColumnHeader_HardConstraints")})
                    If numSoftConstraints > 0 Then
                        .Add(New DXCell(CellType.ColumnHead) With {.Text = GetReportLocalizedString("ColumnHeader_SoftConstraints")})
                    End If
                End With
            End With

            .Rows.Add(tmpRow)

            efRow = New XRTableRow
            Dim headerColumnIndex As Integer = 0

            With efRow
                With .Cells
                    ' Second header row. Under each of the first four titles a blank cell is
                    ' added, and the title above gets the same width and RowSpan 2 so it covers
                    ' that blank cell. headerColumnIndex walks the first-row cells in step with
                    ' this.
                    .Add(New DXCell(CellType.ColumnHead) With {.Text = "", .WidthF = descriptiveColumnsWidth})
                    tmpRow.Cells(headerColumnIndex).WidthF = descriptiveColumnsWidth
                    tmpRow.Cells(headerColumnIndex).RowSpan = 2
                    headerColumnIndex += 1

                    .Add(New DXCell(CellType.ColumnHead) With {.Text = "", .WidthF = descriptiveColumnsWidthExtra})
                    tmpRow.Cells(headerColumnIndex).WidthF = descriptiveColumnsWidthExtra
                    tmpRow.Cells(headerColumnIndex).RowSpan = 2
                    headerColumnIndex += 1

                    .Add(New DXCell(CellType.ColumnHead) With {.Text = "", .WidthF = resultsColumnsWidth})
                    tmpRow.Cells(headerColumnIndex).WidthF = resultsColumnsWidth
                    tmpRow.Cells(headerColumnIndex).RowSpan = 2
                    headerColumnIndex += 1

                    .Add(New DXCell(CellType.ColumnHead) With {.Text = "", .WidthF = descriptiveColumnsWidth})
                    tmpRow.Cells(headerColumnIndex).WidthF = descriptiveColumnsWidth
                    tmpRow.Cells(headerColumnIndex).RowSpan = 2
                    headerColumnIndex += 1

                    'Adjustables Columns Headers
                    If numAdjustableCells > 0 Then

                        ' One column per adjustable cell, labelled with its address. The group
                        ' title above is then widened to cover all of them; three cells give 315.
                        For Each adjustableCellAddress As String In ModelResults.ReportInformation.AdjustableCellAddressStringsCol
                            .Add(
                                New DXCell(CellType.Descriptive) With {
                                    .Text = adjustableCellAddress,
                                    .WidthF = adjCellsColumnsWidth
                                })
                        Next
                        tmpRow.Cells(headerColumnIndex).WidthF = numAdjustableCells * adjCellsColumnsWidth
                        headerColumnIndex += 1
                    End If

                    'Now also Constraint Values User Formullae
                    .Add(New DXCell(CellType.Descriptive) With {.Text = m_OptModel.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula_LHSide(True, True), .WidthF = adjCellsColumnsWidth})

                    'Constraint columns section
                    ' Hard constraints come first, soft constraints second.  For historical reasons, when an EF
                    ' has only hard constraints in addition to EF constraint, 4 batches of constraint cells are
                    ' generated:
                    ' hard constraint, empty soft constraint, hard constraint again, empty soft constraint.
                    'Fixing this would result in a change in the number of columns in the log report, and some macros
                    ' written by users initially may distinguish hard from soft constraint columns based on column
                    ' number.
                    'Code below prepares lists for hard and soft constraint cells.

                    Dim l_HardConstraintCells As New List(Of DXCell)
                    Dim l_SoftConstraintCells As New List(Of DXCell)

                    ' One pass over the constraints builds both lists, so hard and soft columns
                    ' each keep the order of AtomicConstraintDefinitions.
                    For c As Integer = 0 To ModelResults.ReportInformation.AtomicConstraintDefinitions.Count - 1
                        Dim l_ConstraintName As String = ModelResults.ReportInformation.AtomicConstraintDescriptions(c)
                        ' An empty description falls back to the constraint's definition text, so
                        ' every column gets a label.
                        If Len(l_ConstraintName) = 0 Then
                            l_ConstraintName = ModelResults.ReportInformation.AtomicConstraintDefinitions(c)
                        End If

                        Dim l_DXCell As New DXCell(CellType.Descriptive) With {.Text = l_ConstraintName, .WidthF = adjCellsColumnsWidth, .CanGrow = False, .CanShrink = False}

                        If ModelResults.ReportInformation.AtomicConstraintTypes(c) = OptimizerConstraintType.Hard Then
                            l_HardConstraintCells.Add(l_DXCell)
                        Else
                            l_SoftConstraintCells.Add(l_DXCell)
                        End If
                    Next

                    ' The hard-constraint title covers the EF constraint column added above plus
                    ' each hard column, hence the +1; two hard constraints give 3 × 105 = 315.
                    ' With no hard constraints it still spans the EF constraint column.
                    If numHardConstraints > 0 Then
                        .AddRange(l_HardConstraintCells.ToArray())
                        tmpRow.Cells(headerColumnIndex).WidthF = (numHardConstraints + 1) * adjCellsColumnsWidth
                    Else
                        tmpRow.Cells(headerColumnIndex).WidthF = adjCellsColumnsWidth
                    End If
                    headerColumnIndex += 1

                    ' The soft title covers one column per soft constraint, with no extra column,
                    ' since the EF column sits under the hard title.
                    If numSoftConstraints > 0 Then
                        .AddRange(l_SoftConstraintCells.ToArray())
                        tmpRow.Cells(headerColumnIndex).WidthF = (numSoftConstraints) * adjCellsColumnsWidth
                        headerColumnIndex += 1
                    End If

                End With
            End With

            .Rows.Add(efRow)

            'adds a row for each constraint point
            Dim numCells As Integer
            Dim colWidths() As Single
            Dim trialNumber As Integer = 0
            Dim efTrialNumber As Integer = 0
            Dim resultWithoutPenalties As Double = 0
            Dim resultWithPenalties As Double = 0
            Dim adjustableCellValues() As Double = Nothing
            Dim constraintValues() As Double = Nothing
            Dim binding0 As Double() = Nothing
            Dim binding1 As Double() = Nothing
            Dim l_ExtraLogData As New EvLib.ExtraLogDataType
            Dim countRecords As Integer = 0
            Dim efTargetFormatter As OptimizationNumberFormatter = ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter
            Dim targetFormatter As OptimizationNumberFormatter = ModelInMemory.Results.ReportInformation.TargetCellNumberFormatter

            ' Every data row copies these widths by index, so each row must end up with exactly
            ' numCells cells, one under each cell of the second header row.
            numCells = efRow.Cells.Count
            ReDim colWidths(numCells - 1)
            For col As Integer = 0 To numCells - 1
                colWidths(col) = efRow.Cells(col).WidthF
            Next

            ' One row per constraining value. efTrialNumber counts only the points filled from the
            ' log, so it trails cvIndex by the number of leading None rows.
            For cvIndex As Integer = 0 To numEfficientFrontierPoints - 1  'FOR EACH CONSTRAINING VALUE ROW

                Dim tr As New XRTableRow
                Dim tableCollection As New List(Of XRTableCell)

                'First column => ef point
                Dim l_ConstrainingValue As Double = ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial(cvIndex)
                ' The constraining value uses the formatter overload of SetRowCellWithFormat, so
                ' the EF formatter supplies both the display text and the matching Excel format.
                tableCollection.Add(SetRowCellWithFormat(l_ConstrainingValue, CellType.Descriptive, efTargetFormatter))

                'Starts n than 2nd column to fill rows with constrained values
                If numOptimizations > 0 Then
                    ' if any EF points optimized, the trial number on the Efficient Frontier column does not make sense
                    ' This means, for example that no optimizations were done, so (cv_index + 1) does not mean efficient frontier trial number
                    For i As Integer = 1 To numCells - 1
                        ' Fills the other numCells − 1 columns with the common None text, so the
                        ' row still matches the width array.
                        tableCollection.Add(New DXCell(CellType.XlUsValue) With {.Text = Context.CommonString(CommonString.None, Nothing, Nothing, Nothing), .XlsxFormatString = "General"})
                    Next

                    numOptimizations -= 1
                Else
                    ' Valid trials for this point come from the run info by EF index. The
                    ' four-argument call resolves to the second SetRowCellWithFormat overload, so
                    ' the text stays a single space and the number is stored as Value with the
                    ' "#,##0" format.
                    Dim numValidTrialsAtEfPoint As Integer = ModelInMemory.EFRunInfo.NumTrialsOnWhichAllConstraintsMet(efTrialNumber)
                    tableCollection.Add(SetRowCellWithFormat(numValidTrialsAtEfPoint, CellType.XlUsValue, Nothing, "#,##0"))

                    ' Number of progress steps logged for this EF point; below 1 means nothing was
                    ' logged and the row is filled with None.
                    Dim numTrialsAtEfPoint As Integer = OptUtilsGeneral.Log_EFGetProgressStepCount(Context, ModelResults.ReportInformation.LogPath, efTrialNumber)
                    If numTrialsAtEfPoint >= 1 Then 'INFO available

                        Context.DebugLog.WriteText("AddEfficientFrontierTable, about to call EvLogGetRecord with LogPath=" & ModelInMemory.Results.ReportInformation.LogPath & ", l_TrialNumber=" & trialNumber, False)
                        ' Reads the last progress-step record of this point, at index
                        ' numTrialsAtEfPoint − 1. The ByRef arguments receive the objective
                        ' values, trial number, constraint values, binding arrays, adjustable-cell
                        ' values and extra data, including the EF constrained value used below.
                        Dim result As Integer = EvLib.EvLogReadRecordWVB(Context, ModelInMemory.Results.ReportInformation.LogPath, numTrialsAtEfPoint - 1, efTrialNumber,
                                                              countRecords,
                                                              resultWithoutPenalties,
                                                              resultWithPenalties,
                                                              trialNumber,
                                                              constraintValues,
                                                              binding0,
                                                              binding1,
                                                              adjustableCellValues,
                                                              l_ExtraLogData)
                        ' The debug lines record the return code and up to the first 20 values of
                        ' each returned array, joined with spaces.
                        Context.DebugLog.WriteText("AddEfficientFrontierTable, EvLogReadRecordVB returned l_ResultWithPenalties=" & resultWithPenalties &
                                                   ", resultWithoutPenalties=" & resultWithoutPenalties &
                                                   ", trialNumber=" & trialNumber & ", rc=" & result, False)
                        If Not (adjustableCellValues Is Nothing) AndAlso adjustableCellValues.Length > 0 Then
                            Context.DebugLog.WriteText("adjustableCellValues returned by EvLogReadRecordVB: " & New String(String.Join(" ", adjustableCellValues.Take(20).Select(Function(x) CStr(x))).ToArray()), False)
                        End If

                        If Not (constraintValues Is Nothing) AndAlso constraintValues.Length > 0 Then
                            Context.DebugLog.WriteText("constraintValues returned by EvLogReadRecordVB: " & New String(String.Join(" ", constraintValues.Take(20).Select(Function(x) CStr(x))).ToArray()), False)
                        End If

                        If Not (binding0 Is Nothing) AndAlso binding0.Length > 0 Then
                            Context.DebugLog.WriteText("constrainedCellValues returned by EvLogReadRecordVB: " & New String(String.Join(" ", binding0.Take(20).Select(Function(x) CStr(x))).ToArray()), False)
                        End If


                        ' A nonzero return code is passed to LogEvLibError, and the row is still
                        ' built from whatever the variables hold.
                        If result <> 0 Then
                            EvLib.LogEvLibError(Context, "LogRecords", "EvLogReadRecordVB", result, True)
                        End If

                        Dim columnsStartIndex As Integer = 2

                        'Result with Original Components values
                        tableCollection.Add(SetRowCellWithFormat(resultWithoutPenalties, CellType.XlUsValue, targetFormatter))
                        ' Log trial numbers start at 0, so the trial cell shows trialNumber + 1; a
                        ' logged 41 prints as 42.
                        columnsStartIndex += 1

                        'Trial # at the EF point
                        tableCollection.Add(SetRowCellWithFormat(trialNumber + 1, CellType.XlUsValue, Nothing, "#,##0"))

                        'Adjustables cells on the Trial# at the EF point
                        For i As Integer = 0 To numAdjustableCells - 1
                            ' Each adjustable value uses that cell's own Excel format string;
                            ' adjustableCellValues must hold at least numAdjustableCells entries.
                            tableCollection.Add(
                                SetRowCellWithFormat(adjustableCellValues(i),
                                                     CellType.XlUsValue,
                                                     Nothing,
                                                     ModelInMemory.Results.ReportInformation.AdjustableCellNumberFormatCol(i)))
                            columnsStartIndex += 1
                        Next

                        'EF constrained cell value on the Trial# at the EF point
                        tableCollection.Add(
                            SetRowCellWithFormat(l_ExtraLogData.EFConstrainedValue,
                                                 CellType.XlUsValue,
                                                 ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter))
                        ' Up to here the row holds the constraining value, valid trials, result,
                        ' trial, one cell per adjustable cell and the EF value; the constraint
                        ' cells follow.
                        columnsStartIndex += 1

                        ' Constraint column.  Code written this way to avoid changing the number of columns in log reports between
                        ' software versions, leaving enough room to delete full columns in the future if this is desired.

                        Dim firstSoftColumnIndex As Integer = columnsStartIndex
                        Dim firstBindingColumnIndex As Integer = columnsStartIndex + numHardConstraints

                        ' binding0 is indexed like AtomicConstraintTypes, one entry per atomic
                        ' constraint, and one cell is added per entry. The row reaches numCells
                        ' only when its length equals the hard plus soft count.
                        If Not binding0 Is Nothing Then
                            For i As Integer = 0 To binding0.Count - 1
                                If ModelResults.ReportInformation.AtomicConstraintTypes(i) = OptimizerConstraintType.Hard Then

                                    ' Hard constraints reported as numbers show the logged value
                                    ' with that constraint's formatter, or the LogEntryError text
                                    ' when the log stored NaN.
                                    If ModelResults.ReportInformation.AtomicConstraintReportedAsNumber(i) Then
                                        If Double.IsNaN(binding0(i)) Then
                                            tableCollection.Add(New DXCell(CellType.XlUsValue) With {.Value = GetReportLocalizedString("LogEntryError"), .XlsxFormatString = "General"})
                                        Else
                                            tableCollection.Add(SetRowCellWithFormat(binding0(i), CellType.XlUsValue, ModelInMemory.Results.ReportInformation.AtomicConstraintNumberFormatters(i)))
                                        End If
                                    Else
                                        ' Other hard constraints show Met or Not met: a stored 0.0
                                        ' means not met, and any other value means met.
                                        Dim constraintMetAsString As String = If(binding0(i) = 0.0, GetReportLocalizedString("ConstraintEvaluation_NotMet"), GetReportLocalizedString("ConstraintEvaluation_Met"))
                                        tableCollection.Add(New DXCell(CellType.XlUsValue) With {.Value = constraintMetAsString, .XlsxFormatString = "General"})
                                    End If

                                    firstSoftColumnIndex += 1

                                Else
                                    ' Soft constraints always show the logged number with their
                                    ' own formatter, without a NaN test.
                                    tableCollection.Add(SetRowCellWithFormat(binding0(i), CellType.XlUsValue, ModelInMemory.Results.ReportInformation.AtomicConstraintNumberFormatters(i)))
                                    firstBindingColumnIndex += 1
                                End If
                            Next
                        End If
                    Else
                        'INFO NOT available
                        For j As Integer = 2 To numCells - 1
                            ' Fills columns 2 to numCells − 1 with None after the constraining
                            ' value and valid-trials cells, keeping the row at numCells cells.
                            tableCollection.Add(New DXCell(CellType.XlUsValue) With {.Text = Context.CommonString(CommonString.None, Nothing, Nothing, Nothing), .XlsxFormatString = "General"})
                        Next
                    End If

                    ' Advances only after a log-backed point, so the next such point reads the
                    ' next EF index.
                    efTrialNumber += 1
                End If
                tr.Cells.AddRange(tableCollection.ToArray())

                'sets cells width
                For i As Integer = 0 To numCells - 1
                    ' Applies the widths taken from the second header row, so each data cell sits
                    ' under its header cell.
                    tr.Cells(i).WidthF = colWidths(i)
                Next
                efBoundedTable.Rows.AddRange(New XRControl() {tr})
            Next

            .AdjustSize()
            .EndInit()
        End With

        ' The grid gets the full width computed above, is placed at the running offset in the band
        ' passed in, and the offset then moves past it.
        ApplyTableDefaults(columnsWidth, efBoundedTable, p_ReportLocation)
        p_DetailBand.Controls.Add(efBoundedTable)
        p_ReportLocation += efBoundedTable.HeightF + p_SpaceBetweenSections

    End Sub

    ''' <summary>
    ''' Builds the "Constraints" table
    ''' </summary>
    ''' <returns>The built table</returns>
    Private Function BuildConstraintsTable() As XRTable

        'Allow to create a table in both Report and .ascx
        Dim table As New XRTable

        With table
            .BeginInit()

            'Row 01 - Header - Constraints
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableTitle_Constraints")},
                          {CellType.Title}))

            'Adds the constraints details
            Dim hardConstraint As New List(Of XRTableRow)
            ' Rows are gathered per constraint and appended at the end, so every hard-constraint
            ' block prints before every soft one, even though the loop follows
            ' AtomicConstraintTypes order.
            Dim softConstraint As New List(Of XRTableRow)
            For i As Integer = 0 To ModelResults.ReportInformation.AtomicConstraintTypes.Count - 1
                ' Each constraint's rows go into a fresh list first. For types Soft, Hard, Soft,
                ' the Hard block prints first unshaded, then both Soft blocks are shaded because a
                ' hard constraint exists.
                Dim list As New List(Of XRTableRow)
                ' The first row of every block after the first printed one is shaded as a separator.
                Dim isSeparatorRow = If(ModelResults.ReportInformation.AtomicConstraintTypes(i) = OptimizerConstraintType.Hard,
                    hardConstraint.Count > 0, softConstraint.Count > 0 OrElse ModelResults.ReportInformation.AtomicConstraintTypes.Contains(OptimizerConstraintType.Hard))
                'Row 02 - Constraints Description
                list.Add(
                    GenerateGenericRowVerticalTable(
                        {
                            GetReportLocalizedString("TableItem_ConstraintsDescription"),
                            ModelResults.ReportInformation.AtomicConstraintDescriptions(i)
                        },
                        {CellType.Descriptive, CellType.XlUsValue},
                        isSeparatorRow:=isSeparatorRow))


                'Row 03 - Constraints Definitions
                list.Add(
                    GenerateGenericRowVerticalTable(
                        {
                            GetReportLocalizedString("TableItem_ConstraintsDefinition"),
                            ModelResults.ReportInformation.AtomicConstraintDefinitions(i)
                        },
                        {CellType.Descriptive, CellType.XlUsValue}))

                'Row 04 - Constraint types
                list.Add(
                    GenerateGenericRowVerticalTable(
                        {
                            GetReportLocalizedString("TableItem_ConstraintsConstraintType"),
                            OptUtilsGeneral.ConstraintTypeToDisplayString(
                             Context, ModelResults.ReportInformation.AtomicConstraintTypes(i))
                        },
                        {CellType.Descriptive, CellType.XlUsValue}))

                'Row 05 - Precision (only for hard constraints and if not Constraint Solver)
                If ModelResults.ReportInformation.AtomicConstraintTypes(i) = OptimizerConstraintType.Hard AndAlso
                   ConstraintSolverMode = False Then
                    ' Precision is listed only for hard constraints, and only outside solver mode.
                    list.Add(
                        GenerateGenericRowVerticalTable(
                            {GetReportLocalizedString("TableItem_Precision"),
                             FormatUtil.FormatSimpleValue(ModelResults.ReportInformation.AtomicConstraintPrecision(i), False, Context, "", False, False)},
                            {CellType.Descriptive, CellType.XlUsValue}))
                End If

                'Row 06 - Satisfied/Met % (if not Constraint Solver)
                If ConstraintSolverMode = False Then
                    ' NaN marks that no trials ran; the value/formatter overload then shows the
                    ' common None text instead of a percent.
                    Dim pctFixed As Double = Double.NaN

                    If ModelInMemory.Results.NumTrials > 0 Then
                        pctFixed = ModelResults.ReportInformation.AtomicConstraintSatisfiedPercentTrials(i)
                    Else
                        'No trials run; can't report percentage so just give nan as "can't determine" flag.
                    End If

                    ' Percent with a thousands separator and two decimals; 0.8765 shows as 87.65%.
                    Dim pctFormatter As New OptimizationNumberFormatter(Context, OptQuantityType.Percent, False, False, "#,0.00%")
                    list.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_ConstraintsSatisfiedPctTrials"),
                                pctFixed
                            },
                            {
                                Nothing,
                                pctFormatter
                            },
                            {CellType.Descriptive, CellType.XlUsValue}))
                End If

                'Row 07 - Penalty Function
                If ModelResults.ReportInformation.AtomicConstraintTypes(i) = OptimizerConstraintType.Soft Then
                    ' Soft constraints also list their penalty function text.
                    list.Add(
                        GenerateGenericRowVerticalTable(
                            {GetReportLocalizedString("TableItem_PenaltyFunction"),
                             ModelResults.ReportInformation.AtomicConstraintPenaltyFunctions(i)},
                            {CellType.Descriptive, CellType.XlUsValue}))
                End If

                If ModelResults.ReportInformation.AtomicConstraintTypes(i) = OptimizerConstraintType.Hard Then
                    hardConstraint.AddRange(list)
                Else
                    softConstraint.AddRange(list)
                End If
            Next

            ' Hard blocks first, then soft blocks, after the title row.
            .Rows.AddRange(hardConstraint.ToArray())
            .Rows.AddRange(softConstraint.ToArray())

            .EndInit()
        End With

        Return table
    End Function

    ''' <summary>
    ''' Builds the "Adjustable cells" table
    ''' </summary>
    ''' <returns>The table with adjustable cells</returns>
    Private Function BuildAdjustableCellsTable() As XRTable

        'Allow to create a table in both Report and .ascx
        Dim table As New XRTable
        With table

            .BeginInit()

            'Row 01 - Header = "Adjustable Cells"
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableTitle_AdjustableCells")},
                          {CellType.Title}))

            'variable used several times in the table builder
            Dim adjCellGroup As OptAdjustableCellGroup

            'Adds the adjustable cells groups
            For i As Integer = 0 To ModelInMemory.AdjustableCellGroups.Count - 1
                ' Disabled groups are skipped entirely, ranges included. The description row's
                ' shading depends on the group's position: every group except the one at index 0
                ' gets a shaded description row.
                adjCellGroup = ModelInMemory.AdjustableCellGroups(i)

                'Do not export disabled groups
                If adjCellGroup.Enabled = True Then

                    'Row x - Group description
                    Dim isSeparatorRow = i > 0
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {
                                      GetReportLocalizedString("TableItem_GroupDescription"),
                                      adjCellGroup.Description
                                  },
                                  {CellType.Descriptive, CellType.XlUsValue},
                                  isSeparatorRow:=isSeparatorRow
                                  ))

                    'Row x+1 - Solving Method
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {
                                      GetReportLocalizedString("TableItem_SolvingMethod"),
                                      OptUtilsGeneral.SolvingMethodToDisplayString(
                                        Context, adjCellGroup.SolvingMethod)
                                  },
                                  {CellType.Descriptive, CellType.XlUsValue}))

                    'Row x+2 - Only for category solving method
                    If adjCellGroup.SolvingMethod = OptimizerSolvingMethod.Grouping Then

                        'local variable for the range
                        Dim rangeString As String = ""
                        ' A missing group-name range leaves the value blank instead of failing.
                        If Not (adjCellGroup.GroupNameRange Is Nothing) Then _
                            rangeString = XLRange.GetWorkbookDequalifiedAddress(
                                adjCellGroup.GroupNameRange,
                                ModelInMemory.ExcelWorkbook, True, False, False)

                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_GroupNames"),
                                          rangeString
                                      },
                                      {CellType.Descriptive, CellType.XlUsValue}))

                    End If

                    'Row x+2 or x+3 - Facilities ranges on "k out of n" solving method
                    If adjCellGroup.SolvingMethod = OptimizerSolvingMethod.Schedule Or
                        adjCellGroup.SolvingMethod = OptimizerSolvingMethod.Project Then

                        Dim constraints As String = ""
                        ' Schedule and Project groups list their constraint range, left blank when
                        ' none is set.
                        If adjCellGroup.ConstraintRange IsNot Nothing Then _
                            constraints = XLRange.GetWorkbookDequalifiedAddress(
                                adjCellGroup.ConstraintRange,
                                ModelInMemory.ExcelWorkbook, True, False, False)

                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_ProjectOrScheduleConstraints"),
                                          constraints
                                      },
                                      {CellType.Descriptive, CellType.XlUsValue}))

                    End If

                    'Row x+3 - Only for Schedule solving method
                    If adjCellGroup.SolvingMethod = OptimizerSolvingMethod.Project Then


                        ' Project groups also list their number of time blocks with "#,#00", which
                        ' pads to at least two digits, so 5 shows as 05.
                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_NumberTimeBlocks"),
                                          FormatUtil.FormatSimpleValue(
                                              CDbl(adjCellGroup.NumTimeBlocks), False, Context, "#,#00", False, True)
                                      },
                                      {CellType.Descriptive, CellType.XlUsValue}))


                    End If


                    'Row x+4 to ... - foreach valid range
                    For Each range As OptAdjustableCellRangeInMemory In adjCellGroup.AdjustableCellRanges
                        ' Only enabled ranges are listed, one row each, with the bounds text from
                        ' GetReportDisplayString.
                        If Not (range.Enabled = False) Then
                            Dim strRange = GetReportDisplayString(range, adjCellGroup)

                            .Rows.Add(GenerateGenericRowVerticalTable(
                                          {
                                              GetReportLocalizedString("TableItem_CellRange"),
                                              strRange
                                          },
                                          {CellType.Descriptive, CellType.XlUsValue}))

                        End If
                    Next range

                End If
            Next i

            .EndInit()

        End With

        Return table

    End Function

    ''' <summary>
    ''' Builds the "Optimization settings table"
    ''' </summary>
    ''' <returns>The table with the optimization settings</returns>
    Private Function BuildOptimizationSettingsTable() As XRTable

        'Allow to create a table in both Report and .ascx
        Dim table As New XRTable
        With table
            .BeginInit()

            'Row 01 - Title - Optimization Settings
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableTitle_OptimizationSettings")},
                          {CellType.Title}))

            'Row 02 - Runtime 
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableSection_Runtime")},
                          {CellType.Descriptive}))

            'Runtime options
            Dim settings As OptOptimizationSettings = ModelInMemory.OptimizationSettings
            ' Outside solver mode, the stopping conditions come from the standard runtime settings
            ' for a Standard analysis, and from the efficient-frontier runtime settings otherwise.
            ' Solver mode prints each condition as a fixed FALSE row.
            If Not m_ConstraintSolverMode Then

                ' Flags are passed as "TRUE" or "FALSE". Boolean.TryParse in the string overload
                ' accepts them regardless of case and stores a Boolean in the cell's Value,
                ' keeping the string as Text.
                If ModelInMemory.AnalysisType = OptimizerAnalysisType.Standard Then
                    'Row 03 - Trials
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {
                                      GetReportLocalizedString("TableItem_Trials"),
                                      If(settings.Runtime.TrialCountStoppingCondition, "TRUE", "FALSE")
                                  },
                                  {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 04 - Trials Value (Optional)
                    If settings.Runtime.TrialCountStoppingCondition = True Then
                        ' The trial count row appears only when that stopping condition is on,
                        ' indented one level deeper than its flag row.
                        .Rows.Add(GenerateGenericRowVerticalTable(
                                     {
                                         GetReportLocalizedString("TableItem_TrialCount"),
                                         settings.Runtime.TrialCount.ToString()
                                     },
                                     {CellType.Descriptive, CellType.XlUsValue}, 2))
                    End If

                    'Row 05 - Time span
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {
                                      GetReportLocalizedString("TableItem_Time"),
                                      If(settings.Runtime.TimeSpanStoppingCondition, "TRUE", "FALSE")
                                  },
                                  {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 06 - Po Value and TimeSpan (Optional)
                    If settings.Runtime.TimeSpanStoppingCondition = True Then
                        Dim tempString As String = ""
                        ' The span is stored in milliseconds and shown in the configured unit;
                        ' 90000 ms with Minutes gives 1.5. A unit outside the three cases leaves
                        ' the text empty.
                        Select Case settings.Runtime.TimeSpanUnit
                            Case OptimizerTimeSpanUnit.Seconds : tempString = TimeSpan.FromMilliseconds(settings.Runtime.TimeSpanInMilliseconds).TotalSeconds.ToString()
                            Case OptimizerTimeSpanUnit.Minutes : tempString = TimeSpan.FromMilliseconds(settings.Runtime.TimeSpanInMilliseconds).TotalMinutes.ToString()
                            Case OptimizerTimeSpanUnit.Hours : tempString = TimeSpan.FromMilliseconds(settings.Runtime.TimeSpanInMilliseconds).TotalHours.ToString()
                        End Select

                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_LengthTime"),
                                          tempString
                                      },
                                      {CellType.Descriptive, CellType.XlUsValue}, 2))

                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_TimeUnit"),
                                          OptUtilsGeneral.TimeSpanUnitToDisplayText(Context, settings.Runtime.TimeSpanUnit)
                                      },
                                      {CellType.Descriptive, CellType.XlUsValue}, 2))
                    End If

                    'Row 07 - Progress
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {
                                      GetReportLocalizedString("TableItem_Progress"),
                                      If(settings.Runtime.ProgressStoppingCondition, "TRUE", "FALSE")
                                  },
                                  {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 08 - Max change and Trails (Optional)
                    If settings.Runtime.ProgressStoppingCondition = True Then
                        'Row XX - Max percent change (Optional)
                        If settings.Runtime.ProgressMaxChangeIsPercent = True Then
                            ' The maximum change is stored as a percent number and divided by 100
                            ' before percent formatting; 0.5 becomes 0.005 and prints as 0.5% with
                            ' "#0.0##%".
                            Dim pctFormatter As New OptimizationNumberFormatter(Context, OptQuantityType.Percent, False, False, "#0.0##%")
                            .Rows.Add(
                               GenerateGenericRowVerticalTable(
                                    {
                                        GetReportLocalizedString("TableItem_MaximumChange"),
                                        (settings.Runtime.ProgressMaxChange / 100)
                                    },
                                    {
                                        Nothing,
                                        pctFormatter
                                    },
                                    {CellType.Descriptive, CellType.XlUsValue}, 2))
                        Else
                            ' A non-percent maximum change is preformatted by FormatSimpleValue
                            ' and passed as text.
                            .Rows.Add(GenerateGenericRowVerticalTable(
                                          {
                                              GetReportLocalizedString("TableItem_MaximumChange"),
                                              FormatUtil.FormatSimpleValue(settings.Runtime.ProgressMaxChange, False, Context, "", False, False)
                                          },
                                                  {CellType.Descriptive, CellType.XlUsValue}, 2))

                        End If

                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_NumberTrials"),
                                          settings.Runtime.ProgressTrialCount.ToString()
                                      },
                                      {CellType.Descriptive, CellType.XlUsValue}, 2))
                    End If
                Else
                    'Row 03 - Trials
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_Trials"),
                                If(settings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled, "TRUE", "FALSE")
                            },
                                                  {CellType.Descriptive, CellType.XlUsValue},
                            1))

                    'Row 04 - Trials Value (Optional)
                    If settings.EfficientFrontierRuntime.EFTrialCountStoppingConditionEnabled = True Then
                        ' The efficient-frontier trial total is the per-value count times the
                        ' number of constraining values; 1000 × 5 gives 5000, shown through CStr.
                        Dim numberOfTrials As Double = settings.EfficientFrontierRuntime.EFTrialCountPerConstrainingValue * ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count
                        .Rows.Add(
                            GenerateGenericRowVerticalTable(
                                {
                                    GetReportLocalizedString("TableItem_TrialCount"),
                                    CStr(numberOfTrials)
                                },
                                {CellType.Descriptive, CellType.XlUsValue},
                                2))
                    End If

                    'Row 05 - Time span
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {
                                      GetReportLocalizedString("TableItem_Time"),
                                      If(settings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled, "TRUE", "FALSE")
                                  },
                                  {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 06 - Po Value and TimeSpan (Optional)
                    If settings.EfficientFrontierRuntime.EFTimeSpanStoppingConditionEnabled = True Then
                        Dim tempString As String = ""
                        Select Case settings.EfficientFrontierRuntime.EFTimeSpanUnit
                            Case OptimizerTimeSpanUnit.Seconds : tempString = TimeSpan.FromMilliseconds(settings.EfficientFrontierRuntime.EFTimeSpanInMilliseconds).TotalSeconds.ToString()
                            Case OptimizerTimeSpanUnit.Minutes : tempString = TimeSpan.FromMilliseconds(settings.EfficientFrontierRuntime.EFTimeSpanInMilliseconds).TotalMinutes.ToString()
                            ' Same millisecond-to-unit conversion as the standard branch, using
                            ' the efficient-frontier settings.
                            Case OptimizerTimeSpanUnit.Hours : tempString = TimeSpan.FromMilliseconds(settings.EfficientFrontierRuntime.EFTimeSpanInMilliseconds).TotalHours.ToString()
                        End Select

                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_LengthTime"),
                                          tempString
                                      },
                                      {CellType.Descriptive, CellType.XlUsValue}, 2))

                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_TimeUnit"),
                                          OptUtilsGeneral.TimeSpanUnitToDisplayText(Context, settings.EfficientFrontierRuntime.EFTimeSpanUnit)
                                      },
                                      {CellType.Descriptive, CellType.XlUsValue}, 2))
                    End If


                    'Row 07 - Progress
                    .Rows.Add(
                        GenerateGenericRowVerticalTable(
                            {
                                GetReportLocalizedString("TableItem_Progress"),
                                If(settings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled, "TRUE", "FALSE")
                            },
                            {CellType.Descriptive, CellType.XlUsValue},
                            1))

                    'Row 08 - Max change and Trails (Optional)
                    If settings.EfficientFrontierRuntime.EFProgressStoppingConditionEnabled = True Then
                        'Row XX - Max percent change (Optional)
                        If settings.EfficientFrontierRuntime.EFProgressMaxChangeIsPercent = True Then
                            ' Same divide-by-100 percent handling as the standard branch.
                            Dim pctFormatter As New OptimizationNumberFormatter(Context, OptQuantityType.Percent, False, False, "#0.0##%")
                            .Rows.Add(
                                GenerateGenericRowVerticalTable(
                                    {
                                        GetReportLocalizedString("TableItem_MaximumChange"),
                                        (settings.EfficientFrontierRuntime.EFProgressMaxChange / 100)
                                    },
                                                    {
                                                        Nothing,
                                                        pctFormatter
                                                    },
                                    {CellType.Descriptive, CellType.XlUsValue}, 2))
                        Else
                            Dim strQuantity As String = FormatUtil.FormatSimpleValue(settings.EfficientFrontierRuntime.EFProgressMaxChange, False, Context, "", False, False)
                            .Rows.Add(
                                GenerateGenericRowVerticalTable(
                                    {
                                        GetReportLocalizedString("TableItem_MaximumChange"),
                                        strQuantity
                                    },
                                    {CellType.Descriptive, CellType.XlUsValue},
                                                    2))
                        End If

                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_NumberTrials"),
                                          settings.EfficientFrontierRuntime.EFProgressTrialCount.ToString()
                                      },
                                      {CellType.Descriptive, CellType.XlUsValue}, 2))
                    End If
                End If

                'Row 09 - Trials Formula
                If ModelInMemory.AnalysisType = OptimizerAnalysisType.Standard Then
                    ' The formula and stop-on-error rows are added only for a Standard analysis.
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {
                                      GetReportLocalizedString("TableItem_Formula"),
                                      If(settings.Runtime.FormulaStoppingCondition, "TRUE", "FALSE")
                                  },
                                  {CellType.Descriptive, CellType.XlUsValue}, 1))

                    'Row 10 - Formula defination (Optional)
                    If settings.Runtime.FormulaStoppingCondition = True Then
                        .Rows.Add(GenerateGenericRowVerticalTable(
                                      {
                                          GetReportLocalizedString("TableItem_FormulaDefinition"),
                                          settings.Runtime.FormulaLocal
                                      },
                    {CellType.Descriptive, CellType.XlUsValue}, 2))
                    End If

                    'Row 11 - ReasonOptimizationStopped
                    .Rows.Add(GenerateGenericRowVerticalTable(
                                  {
                                      GetReportLocalizedString("TableItem_StopOnError"),
                                      If(settings.Runtime.StopOnErrors, "TRUE", "FALSE")
                                  },
                                  {CellType.Descriptive, CellType.XlUsValue}, 1))
                End If
            Else
                '    Trial progress stopping condition
                .Rows.Add(GenerateGenericRowVerticalTable(
                         {GetReportLocalizedString("TableItem_Trials"), "FALSE"},
                         {CellType.Descriptive, CellType.XlUsValue}, 1))

                '    Time progress stopping condition
                .Rows.Add(GenerateGenericRowVerticalTable(
                         {GetReportLocalizedString("TableItem_Time"), "FALSE"},
                         {CellType.Descriptive, CellType.XlUsValue}, 1))

                '    Improvement progress stopping condition
                .Rows.Add(GenerateGenericRowVerticalTable(
                         {GetReportLocalizedString("TableItem_Progress"), "FALSE"},
                         {CellType.Descriptive, CellType.XlUsValue}, 1))

                '    Formula progress stopping condition
                .Rows.Add(GenerateGenericRowVerticalTable(
                         {GetReportLocalizedString("TableItem_Formula"), "FALSE"},
                         {CellType.Descriptive, CellType.XlUsValue}, 1))

                '  Make sure random macro errors do not stop everything.
                .Rows.Add(GenerateGenericRowVerticalTable(
                         {GetReportLocalizedString("TableItem_StopOnError"), "FALSE"},
                         {CellType.Descriptive, CellType.XlUsValue}, 1))

            End If

            'Row 12 - Engine
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableSection_Engine")},
                          {CellType.Descriptive}))

            'Row 13 - Random generator seed
            Dim seedString As String = ""
            ' An automatic seed still shows the seed that was used, wrapped in a localized
            ' message; a fixed seed shows the bare number.
            If ModelInMemory.Results.ReportInformation.RandomNumberSeedIsAuto Then
                seedString = GetReportLocalizedString("TableValue_RandomSeed", ModelInMemory.Results.ReportInformation.RandomNumberSeed.ToString())
            Else
                seedString = ModelInMemory.Results.ReportInformation.RandomNumberSeed.ToString()
            End If
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableItem_RandomGeneratorSeed"),
                           seedString},
                          {CellType.Descriptive, CellType.XlUsValue}, 1))

            'Row 14 - Optimization engine
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableItem_OptimizationEngine"),
                           If(ModelResults.ReportInformation.OptimizedWithLinearProgramming, GetReportLocalizedString("TableItem_LinearProgramming"), OptUtilsGeneral.OptimizationEngineToDisplayString(Context, ModelResults.ReportInformation.RuntimeOptimizationEngine))},
                          {CellType.Descriptive, CellType.XlUsValue}, 1))

            'Engine options
            If (ModelResults.ReportInformation.RuntimeOptimizationEngine = OptimizerEngine.GeneticAlgorithm) Then

                'Row 15 - Population size
                .Rows.Add(GenerateGenericRowVerticalTable(
                              {GetReportLocalizedString("TableItem_PopulationSize"),
                               settings.Engine.GAPopulationSize.ToString()},
                              {CellType.Descriptive, CellType.XlUsValue}, 2))

                'Row 16 - Mutation Size
                .Rows.Add(GenerateGenericRowVerticalTable(
                              {GetReportLocalizedString("TableItem_MutationRate"),
                               If(settings.Engine.GAMutationRateIsAuto, Context.CommonString(CommonString.Automatic, Nothing, Nothing, Nothing), settings.Engine.GAMutationRate.ToString())},
                              {CellType.Descriptive, CellType.XlUsValue}, 2))

                'Row 17 - CrossoverRate
                .Rows.Add(GenerateGenericRowVerticalTable(
                              {GetReportLocalizedString("TableItem_CrossoverRate"),
                               settings.Engine.GACrossoverRate.ToString()},
                              {CellType.Descriptive, CellType.XlUsValue}, 2))

                'Row 17.1 - Operators
                If m_OptModel.AdjustableCellGroups.CountEnabledGroupsWithGivenSolvingMethod(OptimizerSolvingMethod.Recipe) > 0 Then
                    Dim optOperators As Array
                    optOperators = System.Enum.GetValues(GetType(OptimizerOperator))

                    Dim firstOperator As Boolean = True
                    ' Values 1 to 11 are cast to OptimizerOperator and each selected one gets a
                    ' row. Only the first selected row carries the "Operators" label; the rest
                    ' leave it blank so they read as one list.
                    For ix As Integer = 1 To 11
                        If ModelInMemory.OptimizationSettings.Engine.GAOperatorIsSelected(CType(ix, OptimizerOperator)) Then
                            Dim text = ""
                            If firstOperator Then
                                text = "Operators"
                                firstOperator = False
                            End If
                            Dim selectedOperator As OptimizerOperator = CType(ix, OptimizerOperator)
                            .Rows.Add(GenerateGenericRowVerticalTable(
                                 {text,
                                   OptUtilsGeneral.OperatorToDisplayString(Context, selectedOperator)},
                                 {CellType.Descriptive, CellType.XlUsValue}, 0))
                        End If
                    Next
                End If
            End If

            'Row 18 - Macros 
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableSection_Macros")},
                          {CellType.Descriptive}))

            'StartMacro
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableItem_AtStartOptimization"),
                            If(settings.Macro.StartMacroEnabled, settings.Macro.StartMacro, Context.CommonString(CommonString.None, Nothing, Nothing, Nothing))},
                          {CellType.Descriptive, CellType.XlUsValue}, 1))

            'BeforeRecalculationMacro
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableItem_BeforeRecalculationTrial"),
                            If(settings.Macro.BeforeRecalculationMacroEnabled, settings.Macro.BeforeRecalculationMacro, Context.CommonString(CommonString.None, Nothing, Nothing, Nothing))},
                          {CellType.Descriptive, CellType.XlUsValue}, 1))

            'AfterRecalculationMacro
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableItem_AfterRecalculationTrial"),
                            If(settings.Macro.AfterRecalculationMacroEnabled, settings.Macro.AfterRecalculationMacro, Context.CommonString(CommonString.None, Nothing, Nothing, Nothing))},
                          {CellType.Descriptive, CellType.XlUsValue}, 1))

            'AfterStorageMacro
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableItem_AfterStorage"),
                            If(settings.Macro.AfterStorageMacroEnabled, settings.Macro.AfterStorageMacro, Context.CommonString(CommonString.None, Nothing, Nothing, Nothing))},
                          {CellType.Descriptive, CellType.XlUsValue}, 1))

            'FinishMacro
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {GetReportLocalizedString("TableItem_AtEndOptimization"),
                            If(settings.Macro.FinishMacroEnabled, settings.Macro.FinishMacro, Context.CommonString(CommonString.None, Nothing, Nothing, Nothing))},
                          {CellType.Descriptive, CellType.XlUsValue}, 1))


            .EndInit()
        End With

        Return table

    End Function

    ''' <summary>
    ''' Builds the "Adjustable Cells Values" table
    ''' </summary>
    ''' <returns>The built table</returns>
    Private Function BuildAdjustableCellsValuesTable() As XRTable

        'Allow to create a table in both Report and .ascx
        Dim table As New XRTable
        Dim row As XRTableRow

        With table

            ' The header's first cell holds the "|Opt_Comment_Placeholder" marker text instead of
            ' a caption.
            .BeginInit()

            'Row 01 - Header
            .Rows.Add(GenerateGenericRowVerticalTable(
                          {"|Opt_Comment_Placeholder", GetReportLocalizedString("TableTitle_CellValue")},
                          {CellType.Title, CellType.Title}))


            'Add the Hard/Soft simple constraint Defining Cells values
            Dim index As Integer = 0
            ' Dictionary values give the display text of each defining cell. index follows
            ' enumeration order, so SimpleConstraintDefiningValues and the local format strings
            ' must be in the order the dictionary enumerates.
            For Each row1 As KeyValuePair(Of String, String) In ModelResults.ReportInformation.SimpleConstraintDefiningCells
                row = New XRTableRow()
                .Rows.Add(row)

                Dim cellAddress As New DXCell(CellType.Descriptive) With {
                        .Text = row1.Value
                    }

                ' The value is stored as a number with the defining cell's local format string as
                ' its Excel format, aligned right.
                Dim cellValue As New DXCell(CellType.XUs) With {
                        .Value = ModelResults.ReportInformation.SimpleConstraintDefiningValues(index),
                        .XlsxFormatString = ModelResults.ReportInformation.SimpleConstraintDefiningCellNumFormatStringsLocal(index),
                        .TextAlignment = TextAlignment.MiddleRight
                    }

                row.Cells.AddRange(New XRControl() {cellAddress, cellValue})

                index += 1
            Next row1


            'Then the Min/Max values
            Dim reportInfo As OptReportInformation = ModelInMemory.Results.ReportInformation
            ' Min/max rows follow, indexed over three parallel lists: the cell text, the value
            ' converted with CDbl, and the local format string.
            For i As Integer = 0 To reportInfo.AdjustableCellMinMaxCells.Count - 1
                row = New XRTableRow()

                Dim cellAddress As New DXCell(CellType.Descriptive) With {
                        .Text = reportInfo.AdjustableCellMinMaxCells(i)
                    }

                Dim cellValue As New DXCell(CellType.XUs) With {
                        .Value = CDbl(reportInfo.AdjustableCellMinMaxValues(i)),
                        .XlsxFormatString = reportInfo.AdjustableCellMinMaxCellNumFormatStringsLocal(i),
                        .TextAlignment = TextAlignment.MiddleRight
                    }

                row.Cells.AddRange(New XRControl() {cellAddress, cellValue})

                table.Rows.Add(row)
            Next

            .EndInit()

        End With

        Return table

    End Function

    ''' <summary>
    ''' Builds the log report with the trials read from the log
    ''' </summary>
    ''' <param name="p_ProgressWindow">Main ProgressWindow</param>
    ''' <param name="p_AllTrials">True for all trials, False for the progress steps only</param>
    ''' <returns>The Excel page description of the report</returns>
    Public Function BuildLogTrialsReport(p_ProgressWindow As ISimpleProgressWindow,
                                         Optional p_AllTrials As Boolean = True) As ExcelPage

        ' -1 asks GetOptimizationData for all-trials records and 0 for progress steps; the same id
        ' is written to the ExcelPage. The records are kept so AddConstraintCells can take its
        ' sample values from them.
        m_LogTrialsSource = GetOptimizationData(If(p_AllTrials, -1, 0), False, 1)

        Dim l_hasHardConstraints As Boolean = False
        Dim l_hasSoftConstraints As Boolean = False

        Dim p_SheetName As String = GetReportLocalizedString("ReportSheetName_LogReports")
        ReportName = If(p_AllTrials, GetReportLocalizedString("ReportTitle_LogAllTrials"), GetReportLocalizedString("ReportTitle_LogProgressSteps"))

        'init epage and configure parameters
        Dim epage As New ExcelPage() With {
            .ExcelSheetIsLandscape = False,
            .ExcelSheetName = p_SheetName,
            .RequirePostDevExUpdate = True,
            .OptIsLogReport = True,
            .OptIsEFResult = False,
            .OptIDForEvLogReadRecordVB = If(p_AllTrials, -1, 0),
            .ModelName = ModelInMemory.ExcelWorkbook.Name,
            .ReportTitle = ReportName
        }

        ' Opens a batch of changes that EndInit closes after both bands are complete.
        BeginInit()

        'Initializes the Progress Window with the number of units obtained in the formula + 1 for each field in dictionary
        Utilities.InitializeProgressWindowIfExist(p_ProgressWindow, ReportName,
                                        7 +
                                            ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count +
                                            ModelResults.ReportInformation.AtomicConstraintHardCount +
                                            ModelResults.ReportInformation.AtomicConstraintSoftCount)

        'add header band template
        Dim numAdjustableCells As Integer = ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count
        Dim numConstraints As Integer = ModelResults.ReportInformation.AtomicConstraintHardCount +
                                        ModelResults.ReportInformation.AtomicConstraintSoftCount

        ' Width is 400 for the trial, time and result columns, plus 105 per adjustable cell and
        ' per constraint, plus one 105 column for the EF value. Three adjustable cells and two
        ' constraints in a standard run give 400 + 315 + 210 = 925.
        Dim tableWidth As Single = 400.0F +
                                   (adjCellsColumnsWidth * numAdjustableCells) +
                                   (numConstraints * constraintsColumnsWidth) +
                                   If(ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier, adjCellsColumnsWidth, 0)

        Dim xrtblTemplate As New XRTable()
        ' Adds a group header band to hold both header rows; Bands(BandKind.GroupHeader) then
        ' finds that band.
        Bands.Add(New GroupHeaderBand())
        With Bands(BandKind.GroupHeader)
            .Controls.Add(xrtblTemplate)
            .HeightF = xrtblTemplate.HeightF
        End With

        'Configures cells headers
        With xrtblTemplate
            .BeginInit()
            .WidthF = tableWidth

            'Creates a collection of columns headers
            Dim hCols As New List(Of String) From {
                    GetReportLocalizedString("ColumnHeader_Trial"),
                    GetReportLocalizedString("ColumnHeader_ElapsedTime"),
                    GetReportLocalizedString("ColumnHeader_Result"),
                    GetReportLocalizedString("ColumnHeader_AdjustableCells")
                    }

            'Creates a collection of columns types
            Dim ColTypes As New List(Of CellType) From {
                    CellType.ColumnHead,
                    CellType.ColumnHead,
                    CellType.ColumnHead,
                    CellType.ColumnHead
                    }

            'Adds the constraint cell in the same way as the adj cells => with the range, Not individually
            If numConstraints > 0 Then
                ' A hard-constraint header is added when there are hard constraints or the run is
                ' an efficient frontier, whose constrained value column sits under it. Soft
                ' constraints get their own header only when some exist.
                If ModelResults.ReportInformation.AtomicConstraintHardCount > 0 Or ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                    hCols.Add(GetReportLocalizedString("ColumnHeader_HardConstraints"))
                    ColTypes.Add(CellType.ColumnHead)
                    l_hasHardConstraints = True
                End If

                If ModelResults.ReportInformation.AtomicConstraintSoftCount > 0 Then
                    hCols.Add(GetReportLocalizedString("ColumnHeader_SoftConstraints"))
                    ColTypes.Add(CellType.ColumnHead)
                    l_hasSoftConstraints = True
                End If
            ElseIf ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                hCols.Add(GetReportLocalizedString("ColumnHeader_HardConstraints"))
                ColTypes.Add(CellType.ColumnHead)
                l_hasHardConstraints = True
            End If


            'Generate the generic header
            Dim headerRow As XRTableRow = GenerateGenericRowVerticalTable(hCols.ToArray(), ColTypes.ToArray())
            'Add adjustable cells name
            With headerRow
                For Each tCell As XRTableCell In .Cells
                    With tCell
                        .CanGrow = False
                        .CanShrink = False

                        ' Headers 0 to 2 (trial, elapsed time, result) span both header rows; the
                        ' result header uses the wider results width.
                        If tCell.Index <= 2 Then
                            'Error is good
                            .RowSpan = 2
                            .WidthF = If(tCell.Index = 2, resultsColumnsWidth, descriptiveColumnsWidth)
                        ElseIf tCell.Index = 3 Then
                            ' Index 3 covers every adjustable-cell column, and index 4 the hard
                            ' header, which covers each hard constraint plus the EF column when
                            ' present. The soft header follows; with 2 hard and 1 soft in a
                            ' standard run they get 210 and 105.
                            .WidthF = 105.0F * numAdjustableCells
                        ElseIf (tCell.Index = 4 And l_hasHardConstraints) Then
                            .WidthF = 105.0F * (ModelResults.ReportInformation.AtomicConstraintHardCount + If(ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier, 1, 0))
                        ElseIf (tCell.Index = 5 Or (tCell.Index = 6 And l_hasHardConstraints = False And l_hasSoftConstraints)) Then
                            .WidthF = 105.0F * ModelResults.ReportInformation.AtomicConstraintSoftCount
                        End If

                        .TextAlignment = TextAlignment.MiddleLeft
                    End With
                Next
            End With

            .Rows.Add(headerRow)

            'Adds the following information
            Dim testRow As New XRTableRow
            With testRow
                With .Cells
                    ' Second header row: blank cells under the three spanned headers, then
                    ' addresses, the EF constraint text, hard constraint names and soft constraint
                    ' names. This order must match the data cells added to the template below.
                    .Add(New DXCell(CellType.Descriptive) With {
                        .Text = "",
                        .WidthF = descriptiveColumnsWidth,
                        .CanGrow = False,
                        .CanShrink = False})

                    .Add(New DXCell(CellType.Descriptive) With {
                        .Text = "",
                        .WidthF = descriptiveColumnsWidth,
                        .CanGrow = False,
                        .CanShrink = False})

                    .Add(New DXCell(CellType.Descriptive) With {
                        .Text = "",
                        .WidthF = resultsColumnsWidth,
                        .CanGrow = False,
                        .CanShrink = False})

                    'Adds the adj cells columns
                    For Each adjustableCellAddress As String In ModelResults.ReportInformation.AdjustableCellAddressStringsCol
                        .Add(
                            New DXCell(CellType.Descriptive) With {
                                .Text = adjustableCellAddress,
                                .WidthF = 105,
                                .CanGrow = False,
                                .CanShrink = False
                            })
                    Next

                    If m_OptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                        .Add(New DXCell(CellType.Descriptive) With {
                            .Text = m_OptModel.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula_LHSide(True, True),
                            .WidthF = 105})
                    End If

                    'Adds the constraints depending upon they type
                    Dim l_HardConstraintCells As New List(Of DXCell)
                    Dim l_SoftConstraintCells As New List(Of DXCell)

                    ' An empty description falls back to the definition; the names go into
                    ' separate hard and soft lists so hard columns come first.
                    For c As Integer = 0 To numConstraints - 1
                        Dim constraintDescription As String = ModelResults.ReportInformation.AtomicConstraintDescriptions(c)
                        If Len(constraintDescription) = 0 Then
                            constraintDescription = ModelResults.ReportInformation.AtomicConstraintDefinitions(c)
                        End If

                        Dim l_DXCell As New DXCell(CellType.Descriptive) With {
                            .Text = constraintDescription,
                            .WidthF = constraintsColumnsWidth,
                            .CanGrow = False,
                            .CanShrink = False}

                        If ModelResults.ReportInformation.AtomicConstraintTypes(c) = OptimizerConstraintType.Hard Then
                            l_HardConstraintCells.Add(l_DXCell)
                        Else
                            l_SoftConstraintCells.Add(l_DXCell)
                        End If
                    Next

                    .AddRange(l_HardConstraintCells.ToArray())
                    .AddRange(l_SoftConstraintCells.ToArray())
                End With
            End With

            .Rows.Add(testRow)

            .AdjustSize()
            .EndInit()
        End With

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        ' The detail template holds one row that is filled per record: trial number with "#0",
        ' elapsed time with "hh:mm:ss", the result, one cell per adjustable cell, the EF value,
        ' then hard and soft constraint cells.
        Dim template As New XRTable()
        With template
            .BeginInit()
            .WidthF = tableWidth
            .Rows.Add(New XRTableRow())
            AddBindCellToRow(.Rows(0), CellType.XUs, "#0", descriptiveColumnsWidth)
            AddBindCellToRow(.Rows(0), CellType.XUs, "hh:mm:ss", descriptiveColumnsWidth)
            Dim targetFormatter As OptimizationNumberFormatter = ModelInMemory.Results.ReportInformation.TargetCellNumberFormatter
            Dim bestValue As Double = ModelResults.BestValueWithoutPenalties
            ' The result column's Excel format is derived from the best value without penalties,
            ' used as a sample value for the whole column.
            Dim bestValueFormat As String = targetFormatter.ExcelNumberFormatEquivalent(bestValue)
            AddBindCellToRow(.Rows(0), CellType.XUs, bestValueFormat, resultsColumnsWidth)
            Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
            ' Configures the adjustable cells, custom by report
            For i As Integer = 0 To ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count - 1
                AddBindCellToRow(.Rows(0), CellType.XUs, ModelResults.ReportInformation.AdjustableCellNumberFormatCol(i), adjCellsColumnsWidth) 'for adjust range cells
                Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
            Next

            ' EF constrained cell value
            If ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                ' For efficient-frontier runs the constrained value's format is derived from the
                ' first constraining value in Final order, so that list must not be empty.
                Dim intConstraintValueFormatted As String = ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter.ExcelNumberFormatEquivalent(ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final(0))
                AddBindCellToRow(.Rows(0), CellType.XUs, intConstraintValueFormatted, adjCellsColumnsWidth, "|OptData_EFConstrainedValue_Placeholder")
            End If


            ' Hard cells are added before soft cells, in the same order as the header.
            AddConstraintCells(OptimizerConstraintType.Hard, .Rows(0), constraintsColumnsWidth, p_ProgressWindow)
            ' After both passes the first cell gets the "|OptDataPlaceholder" marker as its text.
            AddConstraintCells(OptimizerConstraintType.Soft, .Rows(0), constraintsColumnsWidth, p_ProgressWindow)

            'Adds the Custom info place holder
            .Rows(0).Cells(0).Text = "|OptDataPlaceholder"

            .AdjustSize()
            .EndInit()

            'Add it to the proper band 
            With Bands(BandKind.Detail)

                .Controls.Add(template)
                ' The template sits at the band's top-left corner, and the band takes the
                ' template's height, so each record prints as one table row.
                template.LocationF = New PointF(0, 0)
                .HeightF = template.HeightF

            End With
        End With
        EndInit()
        ' FillDataSource runs after EndInit, once all bands and cells are in place.
        FillDataSource()

        Return epage

    End Function

    ''' <summary>
    ''' Appends one data cell per atomic constraint of the given type to p_DataRow, scanning all
    ''' hard plus soft constraints so cells keep AtomicConstraintTypes order within that type. The
    ''' callers run it twice, hard then soft, so hard cells come first.
    ''' </summary>
    Private Sub AddConstraintCells(
        ByVal p_ConstraintType As OptimizerConstraintType,
        ByVal p_DataRow As XRTableRow,
        ByVal p_ColumnWidth As Single,
        p_ProgressWindow As ISimpleProgressWindow)


        Dim numConstraints As Integer = ModelResults.ReportInformation.AtomicConstraintHardCount +
                                        ModelResults.ReportInformation.AtomicConstraintSoftCount

        With p_DataRow

            ' Configures the constraint cells, custom by report
            For i As Integer = 0 To numConstraints - 1

                If (ModelResults.ReportInformation.AtomicConstraintTypes(i) = p_ConstraintType) Then
                    Dim theCell As DXCell = New DXCell(CellType.XUs) With {
                            .WidthF = p_ColumnWidth,
                            .Multiline = True, 'to be able to display more than one line
                            .TextFitMode = TextFitMode.GrowOnly,
                            .WordWrap = True,
                            .TextAlignment = TextAlignment.MiddleRight,
                            .CanGrow = False,
                            .CanShrink = False
                        }


                    ' Correctly format numeric readouts.
                    If ModelResults.ReportInformation.AtomicConstraintReportedAsNumber(i) = True And
                       Not p_ConstraintType = OptimizerConstraintType.Soft Then
                        ' Numeric hard constraints get an Excel format from their formatter, using
                        ' that constraint's value in the first log record, m_LogTrialsSource(0),
                        ' as the sample. All other cells use General.
                        theCell.XlsxFormatString =
                                ModelResults.ReportInformation.AtomicConstraintNumberFormatters(i).ExcelNumberFormatEquivalent(m_LogTrialsSource(0).ConstrainedCellsValues(i))
                    ElseIf p_ConstraintType <> OptimizerConstraintType.Soft Then
                        theCell.XlsxFormatString = "General"
                    Else
                        theCell.XlsxFormatString = "General"
                    End If

                    ' Only the cell for constraint index 0 receives a placeholder marker, the hard
                    ' or soft one according to the type of this pass.
                    If i = 0 Then
                        'Hack to get the formatting for the constraint header correct, since must be merged
                        If p_ConstraintType = OptimizerConstraintType.Hard Then
                            theCell.Text = "|OptData_HardConstraints_Placeholder"
                        Else
                            theCell.Text = "|OptData_SoftConstraints_Placeholder"
                        End If
                    End If

                    p_DataRow.Cells.Add(theCell)

                    Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
                End If
            Next
        End With
    End Sub


    ''' <summary>
    ''' Obtains all opt data from a log
    ''' </summary>
    ''' <returns>The list of object that represent the trials</returns>
    Private Function GetOptimizationData(
        Optional p_IDForEvLogReadRecordVB As Integer = -1,
        Optional p_IsEFResult As Boolean = False,
                                  Optional p_NumElements As Integer = -1) As List(Of OptTrialInfo)

        ' Reads trial records from the log at LogPath into OptTrialInfo objects through
        ' Log_GetRecordFromIndex, one per index, passing p_IDForEvLogReadRecordVB on to select
        ' which kind of records are read.
        Dim l_NumEfficientFrontierTrials As Integer = 0
        Dim l_NumOptimizationTrials As Integer = 0
        Dim l_RC As Integer = 0
        Dim numElements As Integer = 0

        ' Record counts come from the log unless this is an efficient-frontier result for a
        ' specific point, in which case the count is that point's progress steps. With id -1 the
        ' efficient-frontier count is used, and with any other id the optimization count.
        If p_IsEFResult = False Or p_IDForEvLogReadRecordVB = -1 Then
            l_RC = EvLib.EvLogGetRecordCountsWVB(
                Context, ModelResults.ReportInformation.LogPath,
                l_NumEfficientFrontierTrials,
                l_NumOptimizationTrials)

            If (l_RC <> 0) Then
                ' A nonzero return code is logged with this method's name, and the count variables
                ' are used as they stand.
                EvLib.LogEvLibError(Context, MethodBase.GetCurrentMethod.Name, "EvLogGetRecordCountsWVB", l_RC, True)
            End If
            numElements = If(p_IDForEvLogReadRecordVB = -1,
                                l_NumEfficientFrontierTrials,
                                l_NumOptimizationTrials)
        Else
            numElements = OptUtilsGeneral.Log_EFGetProgressStepCount(Context, ModelResults.ReportInformation.LogPath, p_IDForEvLogReadRecordVB)

        End If

        Dim result As New List(Of OptTrialInfo)
        For i As Integer = 0 To numElements - 1
            'first one gets all records, second gets only 1 trial for the EF progress steps
            result.Add(OptUtilsGeneral.Log_GetRecordFromIndex(Context, ModelInMemory.Results.ReportInformation.LogPath, i, p_IDForEvLogReadRecordVB))
            If i <> -1 Then
                If i >= p_NumElements Then
                    Exit For
                End If
            End If
        Next

        Return result

    End Function

    ''' <summary>
    ''' Builds the progress-step log for one efficient-frontier point, given by its index in Final
    ''' order. The records become the report DataSource, and the page is flagged as an EF log for
    ''' that index.
    ''' </summary>
    Public Function BuildEfficientFrontierLog(p_ProgressWindow As ISimpleProgressWindow,
                                              ByVal p_ConstrainingValueIndex As Integer) _
        As ExcelPage

        m_LogTrialsSource = GetOptimizationData(p_ConstrainingValueIndex, True, 1)

        ' With no records for the point, the build stops with a displayable exception before
        ' anything is added to the report.
        If m_LogTrialsSource.Count = 0 Then
            Throw New PalDisplayableException(Context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_ErrorMessage_NoLogInformationExist", Nothing, Nothing, Nothing, Nothing))
        End If

        DataSource = m_LogTrialsSource
        BeginInit()

        Dim p_SheetName As String = GetReportLocalizedString("ReportSheetName_LogReports")
        ' The point's constraining value is formatted twice: as display text for the title and as
        ' an Excel format for the constrained-value column. p_ConstrainingValueIndex must be a
        ' valid index into the Final list.
        Dim intConstraintValue As String = ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter _
                                                        .FormatValue(ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_ConstrainingValueIndex), True, False)

        Dim intConstraintValueFormatted As String = ModelInMemory.EFRunInfo.EFConstrainedCellNumberFormatter _
                                                        .ExcelNumberFormatEquivalent(ModelInMemory.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final(p_ConstrainingValueIndex))

        Dim p_ReportTitle As String = GetReportLocalizedString("ReportTitle_EFLogProgressSteps", intConstraintValue)
        ReportName = p_ReportTitle

        'init epage and configure parameters
        Dim epage As New ExcelPage() With {
            .ExcelSheetIsLandscape = False,
            .ExcelSheetName = p_SheetName,
            .RequirePostDevExUpdate = True,
            .OptIsLogReport = True,
            .OptIsEFResult = True,
            .OptIDForEvLogReadRecordVB = p_ConstrainingValueIndex,
            .ModelName = ModelInMemory.ExcelWorkbook.Name,
            .ReportTitle = p_ReportTitle
        }

        'Initializes the Progress Window with the number of units obtained in the formula + 1 for each field in dictionary
        Utilities.InitializeProgressWindowIfExist(p_ProgressWindow, p_ReportTitle,
                                        7 + ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count +
                                        ModelResults.ReportInformation.AtomicConstraintHardCount +
                                        ModelResults.ReportInformation.AtomicConstraintSoftCount)

        'add header band template
        Dim numAdjustableCells As Integer = ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count

        Dim numConstraints = ModelResults.ReportInformation.AtomicConstraintHardCount +
                             ModelResults.ReportInformation.AtomicConstraintSoftCount

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        ' Width is 880 plus 105 per adjustable cell and per constraint, plus one more 105 for the
        ' EF column. Two adjustable cells and three constraints give 880 + 210 + 420 = 1510.
        Dim tableWidth As Single = 880.0F +
                                   (adjCellsColumnsWidth * numAdjustableCells) +
                                   ((numConstraints + 1) * 105.0F)

        Dim xrtblTemplate As New XRTable()
        Bands.Add(New GroupHeaderBand())
        With Bands(BandKind.GroupHeader)
            .Controls.Add(xrtblTemplate)
            .HeightF = xrtblTemplate.HeightF
        End With

        'Configures cells headers
        With xrtblTemplate
            .BeginInit()
            .WidthF = tableWidth

            'Creates a collection of columns headers
            Dim hCols As New List(Of String)
            hCols.Add(GetReportLocalizedString("ColumnHeader_Trial"))
            hCols.Add(GetReportLocalizedString("ColumnHeader_ElapsedTime"))
            hCols.Add(GetReportLocalizedString("ColumnHeader_Result"))
            hCols.Add(GetReportLocalizedString("ColumnHeader_AdjustableCells"))

            'Creates a collection of columns types
            Dim ColTypes As New List(Of CellType)
            ColTypes.Add(CellType.ColumnHead)
            ColTypes.Add(CellType.ColumnHead)
            ColTypes.Add(CellType.ColumnHead)
            ColTypes.Add(CellType.ColumnHead)


            ' The hard-constraint header is always present here, above the constrained value
            ' column and any hard constraints.
            hCols.Add(GetReportLocalizedString("ColumnHeader_HardConstraints"))
            ColTypes.Add(CellType.ColumnHead)

            If numConstraints > 0 Then
                If ModelResults.ReportInformation.AtomicConstraintSoftCount > 0 Then
                    hCols.Add(GetReportLocalizedString("ColumnHeader_SoftConstraints"))
                    ColTypes.Add(CellType.ColumnHead)
                End If
            End If

            'Generate the generic header
            Dim headerRow As XRTableRow = GenerateGenericRowVerticalTable(hCols.ToArray(), ColTypes.ToArray())
            'Add adjustable cells name
            With headerRow
                For Each tCell As XRTableCell In .Cells
                    With tCell
                        If tCell.Index <= 2 Then
                            'Error is good
                            .RowSpan = 2
                            .WidthF = If(tCell.Index = 2, resultsColumnsWidth, descriptiveColumnsWidth)
                        ElseIf tCell.Index = 3 Then
                            .WidthF = 105.0F * numAdjustableCells
                        ElseIf tCell.Index = 4 Then
                            ' The hard header width includes the EF column when the model's
                            ' analysis type is efficient frontier; 2 hard constraints give 315.
                            .WidthF = 105.0F * (ModelResults.ReportInformation.AtomicConstraintHardCount + If(ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier, 1, 0))
                        ElseIf tCell.Index = 5 Then
                            .WidthF = 105.0F * ModelResults.ReportInformation.AtomicConstraintSoftCount
                        End If
                        .TextAlignment = TextAlignment.MiddleLeft
                        .CanShrink = False
                        .CanGrow = False
                    End With
                Next
            End With

            .Rows.Add(headerRow)

            'Adds the following information
            Dim testRow As New XRTableRow
            With testRow
                With .Cells
                    .Add(
                        New DXCell(CellType.Descriptive) With {
                            .Text = "",
                            .WidthF = descriptiveColumnsWidth,
                            .CanGrow = False,
                            .CanShrink = False})

                    .Add(
                        New DXCell(CellType.Descriptive) With {
                            .Text = "",
                            .WidthF = descriptiveColumnsWidth,
                            .CanGrow = False,
                            .CanShrink = False})

                    .Add(
                        New DXCell(CellType.Descriptive) With {
                            .Text = "",
                            .WidthF = resultsColumnsWidth,
                            .CanGrow = False,
                            .CanShrink = False})


                    'Adds the adj cells columns
                    For Each adjustableCellAddress As String In ModelResults.ReportInformation.AdjustableCellAddressStringsCol
                        .Add(
                            New DXCell(CellType.Descriptive) With {
                                .Text = adjustableCellAddress,
                                .WidthF = 105,
                                .CanGrow = False,
                                .CanShrink = False
                            })
                    Next

                    If m_OptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                        .Add(
                            New DXCell(CellType.Descriptive) With {
                                .Text = m_OptModel.CurrentOptModel.EFRunInfo.TheEFConstraint.EFDisplayFormula_LHSide(True, True),
                                .WidthF = 105,
                                .CanGrow = False,
                                .CanShrink = False})
                    End If

                    'Adds the constraints depending upon they type
                    Dim hardConstraintCells As New List(Of DXCell)
                    Dim softConstraintCells As New List(Of DXCell)

                    For c As Integer = 0 To numConstraints - 1
                        Dim constraintName As String = ModelResults.ReportInformation.AtomicConstraintDescriptions(c)
                        If Len(constraintName) = 0 Then
                            constraintName = ModelResults.ReportInformation.AtomicConstraintDefinitions(c)
                        End If

                        Dim dxCell As New DXCell(CellType.Descriptive) With {
                            .Text = constraintName,
                            .WidthF = 105,
                            .CanGrow = False,
                            .CanShrink = False}

                        If ModelResults.ReportInformation.AtomicConstraintTypes(c) = OptimizerConstraintType.Hard Then
                            hardConstraintCells.Add(dxCell)
                        Else
                            softConstraintCells.Add(dxCell)
                        End If
                    Next

                    .AddRange(hardConstraintCells.ToArray())
                    .AddRange(softConstraintCells.ToArray())
                End With
            End With

            .Rows.Add(testRow)

            .AdjustSize()
            .EndInit()
        End With

        ' The group header's height is set again now that the header table has its rows.
        Bands(BandKind.GroupHeader).HeightF = xrtblTemplate.HeightF

        Dim template As New XRTable()
        With template
            .BeginInit()
            .WidthF = tableWidth
            .Rows.Add(New XRTableRow())
            ' Here the trial cell gets its placeholder through the optional argument, instead of
            ' having Text assigned afterwards.
            AddBindCellToRow(.Rows(0), CellType.XUs, "#0", descriptiveColumnsWidth, "|OptDataPlaceholder") 'Correct later in a post-process step.
            AddBindCellToRow(.Rows(0), CellType.XUs, "hh:mm:ss", descriptiveColumnsWidth)

            Dim newFormat As String

            ' The result column uses the target cell's own format string as it stands, whereas
            ' BuildLogTrialsReport derives one from the best value.
            newFormat = ModelInMemory.Results.ReportInformation.TargetCellNumberFormat

            AddBindCellToRow(.Rows(0), CellType.XUs, newFormat, resultsColumnsWidth) 'for best value

            ' Configures the adjustable cells, custom by report
            For i As Integer = 0 To ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count - 1
                AddBindCellToRow(.Rows(0), CellType.XUs, ModelResults.ReportInformation.AdjustableCellNumberFormatCol(i), adjCellsColumnsWidth) 'for adjust range cells
                Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)
            Next

            ' EF constrained cell value
            If m_OptModel.CurrentOptModel.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
                AddBindCellToRow(.Rows(0), CellType.XUs, intConstraintValueFormatted, adjCellsColumnsWidth, "|OptData_EFConstrainedValue_Placeholder")
            End If

            ' Constraint data cells here use the adjustable-cell width constant.
            AddConstraintCells(OptimizerConstraintType.Hard, .Rows(0), adjCellsColumnsWidth, p_ProgressWindow)
            AddConstraintCells(OptimizerConstraintType.Soft, .Rows(0), adjCellsColumnsWidth, p_ProgressWindow)

            .AdjustSize()
            .EndInit()

            'Add it to the proper band 
            With Bands(BandKind.Detail)

                .Controls.Add(template)
                .HeightF = template.HeightF

            End With
        End With
        EndInit()
        FillDataSource()

        Return epage

    End Function
    ''' <summary>
    ''' Turns parallel arrays of texts and cell types into one row, one DXCell per entry. Each text
    ''' is also stored as Value: a Double if it parses as a number under the current culture, a
    ''' Boolean if it parses as true or false, otherwise the string. For example, "1,234" gives 1234
    ''' and "TRUE" gives True, while Text keeps the original string.
    ''' </summary>
    Private Function GenerateGenericRowVerticalTable(
        ByVal p_ColumnsText() As String,
        ByVal p_CellsType() As CellType,
        Optional ByVal p_IndentLevel As Integer = 0,
        Optional ByVal isSeparatorRow As Boolean = False) As XRTableRow

        'REMARK: Maybe should implement an optimization for more than 2 items in arrays
        If p_ColumnsText.Length = 0 And p_CellsType.Length = 0 OrElse
           Not p_ColumnsText.Length = p_CellsType.Length Then _
            Throw New ArgumentException("The parameters should have the same size.",
                                        MethodBase.GetCurrentMethod.GetParameters()(0).Name)

        ' The guard above throws an ArgumentException naming the first parameter when the two
        ' arrays differ in length or are both empty.
        Dim tr As New XRTableRow

        For i As Integer = 0 To p_ColumnsText.Length - 1
            'First cell is the descriptive
            'Adds the descriptive cell
            Dim tCell As New DXCell(p_CellsType(i))

            ' ************** Indented cells started ********************
            ' The first cells may be special indentation format. 
            If p_CellsType(i) = CellType.Title And p_IndentLevel > 0 Then

                'Create & set TXT control
                Dim txtLabel As New XRLabel
                ' Title cells with an indent hold an XRLabel carrying the text and value, with
                ' top, right and bottom borders and the indent level in Tag.
                tCell.Controls.Add(txtLabel)
                With txtLabel
                    .Text = p_ColumnsText(i)
                    ' If the value is treated as a number it will be printed as number 
                    Dim dblVal As Double
                    Dim boolVal As Boolean
                    If Double.TryParse(p_ColumnsText(i), dblVal) Then
                        .Value = CDbl(p_ColumnsText(i))
                    ElseIf Boolean.TryParse(p_ColumnsText(i), boolVal) Then
                        .Value = CBool(p_ColumnsText(i))
                    Else
                        .Value = p_ColumnsText(i)
                    End If
                    .XlsxFormatString = "General"
                    .Borders = BorderSide.Top Or
                                   BorderSide.Right Or
                                   BorderSide.Bottom

                    .Tag = p_IndentLevel

                    'Update style according to the type of row
                    If p_CellsType(i) = CellType.XUs Then
                        .TextAlignment = TextAlignment.MiddleRight '  GlobalTextAlign;
                    End If

                End With
                ' ************** Indented cells part ends ********************
            Else
                'Continue normal processing
                With tCell
                    ' Normal cells carry the text themselves, with a General Excel format.
                    .Text = p_ColumnsText(i)
                    ' If the value is treated as a number it will be printed as number 
                    Dim dblVal As Double
                    Dim boolVal As Boolean
                    If Double.TryParse(p_ColumnsText(i), dblVal) Then
                        .Value = CDbl(p_ColumnsText(i))
                    ElseIf Boolean.TryParse(p_ColumnsText(i), boolVal) Then
                        .Value = CBool(p_ColumnsText(i))
                    Else
                        .Value = p_ColumnsText(i)
                    End If
                    .XlsxFormatString = "General"

                    'Update style according to the type of row
                    If p_CellsType(i) = CellType.XUs Then
                        .TextAlignment = TextAlignment.MiddleRight '  GlobalTextAlign;
                    End If

                    ' Descriptive and title cells with an indent get a BeforePrint handler that
                    ' puts four spaces per level before both Text and Value; level 2 adds eight.
                    ' The lambda captures p_IndentLevel for this row.
                    If (p_CellsType(i) = CellType.Title Or p_CellsType(i) = CellType.Descriptive) And p_IndentLevel > 0 Then
                        'Indent the cell text with spaces when printed
                        AddHandler .BeforePrint, Sub(sender As Object, e As PrintEventArgs)
                                                     Dim indentedCell As DXCell = CType(sender, DXCell)
                                                     Dim level As Integer = p_IndentLevel
                                                     indentedCell.Text = StrDup(level * 4, " ") & indentedCell.Text
                                                     indentedCell.Value = StrDup(level * 4, " ") & CStr(indentedCell.Value)
                                                 End Sub
                    End If
                End With
            End If

            'Addds the cells to the row
            tr.Cells.AddRange(New XRControl() {tCell})
        Next

        ' Separator rows get a light grey background (230, 230, 230 at full alpha) on every cell.
        If isSeparatorRow Then
            For Each control As XRControl In tr
                control.BackColor = Color.FromArgb(255, 230, 230, 230)
            Next
        End If

        Return tr

    End Function


    ''' <summary>
    ''' Value/formatter variant: each value is paired with an optional OptimizationNumberFormatter.
    ''' With a formatter, a numeric value keeps its number in Value and gets an Excel format from
    ''' the formatter, NaN becomes the common None text, and a non-numeric value becomes General
    ''' text. Without a formatter, the value's ToString is the text.
    ''' </summary>
    Private Function GenerateGenericRowVerticalTable(
        ByVal p_ColumnsValue() As Object,
        ByVal p_ColumnsFormatter() As OptimizationNumberFormatter,
        ByVal p_CellsType() As CellType,
        Optional ByVal p_IndentLevel As Integer = 0) As XRTableRow

        'REMARK: Maybe should implement an optimization for more than 2 items in arrays
        If p_ColumnsValue.Length = 0 And p_ColumnsFormatter.Length = 0 OrElse
           Not p_ColumnsValue.Length = p_ColumnsFormatter.Length Then _
            Throw New ArgumentException("The parameters should have the same size.",
                                        MethodBase.GetCurrentMethod.GetParameters()(0).Name)

        ' The guard compares values with formatters only; p_CellsType is indexed in step with
        ' them, so it must be at least as long.
        Dim tr As New XRTableRow

        For i As Integer = 0 To p_ColumnsValue.Length - 1
            'First cell is the descriptive
            'Adds the descriptive cell
            Dim tCell As New DXCell(p_CellsType(i))

            ' ************** Indented cells started ********************
            ' The first cells may be special indentation format. 
            If p_CellsType(i) = CellType.Title And p_IndentLevel > 0 Then
                'Create & set XRLabel control
                Dim xrLbl1 As New XRLabel
                tCell.Controls.Add(xrLbl1)
                With xrLbl1
                    ' If the value is treated as a number it will be printed as number 
                    .Value = p_ColumnsValue(i)
                    If (Not (p_ColumnsFormatter(i) Is Nothing)) Then
                        ' In the indented title path the label text is preformatted by the
                        ' formatter, so the value must convert with CDbl.
                        .Text = p_ColumnsFormatter(i).FormatValue(CDbl(p_ColumnsValue(i)), True, False)

                        .XlsxFormatString =
                            p_ColumnsFormatter(i).ExcelNumberFormatEquivalent(CDbl(p_ColumnsValue(i)))

                    Else
                        .Text = p_ColumnsValue(i).ToString()
                        .XlsxFormatString = "General"
                    End If
                    .Borders = BorderSide.Top Or
                                   BorderSide.Right Or
                                   BorderSide.Bottom

                    If (p_CellsType(i) = CellType.XUs) Then

                        .TextAlignment = TextAlignment.MiddleRight ' GlobalTextAlign;
                    End If

                    'Define indent level

                    xrLbl1.Tag = p_IndentLevel

                    'Postpone cell's width change until printed
                End With
                ' The label's width and position are adjusted at print time by
                ' IndentedLabels_BeforePrint, using the level stored in Tag.
                AddHandler xrLbl1.BeforePrint, AddressOf IndentedLabels_BeforePrint
                ' ************** Indented cells stop part ends ********************
            Else
                'Continue normal processing
                With tCell
                    ' If we have a formatter, use it to export the properly formatted string and the matching XL formatter
                    ' Otherwise, Value uses object.ToString() which yields a generally unformatted value.
                    If (Not (p_ColumnsFormatter(i) Is Nothing)) Then

                        ' Keep formatters from breaking reporting and crashing Excel for NaN entries.
                        Dim l_ValAsString As String = p_ColumnsValue(i).ToString()
                        Dim l_ValAsDouble As Double

                        ' A Double NaN's ToString parses back to NaN, which routes it to the None
                        ' branch; Value is not set there, so no NaN reaches the cell.
                        If Double.TryParse(l_ValAsString, l_ValAsDouble) = True Then
                            If Double.IsNaN(l_ValAsDouble) = True Then
                                .Text = Context.CommonString(CommonString.None, Nothing, Nothing, Nothing)
                            Else
                                .Value = p_ColumnsValue(i)
                                .XlsxFormatString =
                                    p_ColumnsFormatter(i).ExcelNumberFormatEquivalent(CDbl(p_ColumnsValue(i)))
                            End If
                        Else
                            ' Values whose text does not parse, such as display strings, fall back
                            ' to General text even when a formatter was given.
                            .Value = p_ColumnsValue(i)
                            .Text = p_ColumnsValue(i).ToString()
                            .XlsxFormatString = "General"
                        End If
                    Else
                        .Value = p_ColumnsValue(i)
                        .Text = p_ColumnsValue(i).ToString()
                        .XlsxFormatString = "General"
                    End If

                    'Update style according to the type of row
                    If p_CellsType(i) = CellType.XUs Then
                        .TextAlignment = TextAlignment.MiddleRight '  GlobalTextAlign;
                    End If

                    ' Same print-time indentation as in the string overload: four spaces per level
                    ' before Text and Value.
                    If (p_CellsType(i) = CellType.Title Or p_CellsType(i) = CellType.Descriptive) And p_IndentLevel > 0 Then

                        'Indent the cell text with spaces when printed
                        AddHandler .BeforePrint, Sub(sender As Object, e As PrintEventArgs)
                                                     Dim indentedCell As DXCell = CType(sender, DXCell)
                                                     Dim level As Integer = p_IndentLevel
                                                     indentedCell.Text = StrDup(level * 4, " ") & indentedCell.Text
                                                     indentedCell.Value = StrDup(level * 4, " ") & CStr(indentedCell.Value)
                                                 End Sub
                    End If
                End With
            End If

            'Addds the cells to the row
            tr.Cells.AddRange(New XRControl() {tCell})
        Next

        Return tr

    End Function

    ''' <summary>
    ''' Narrows and shifts a label inside its parent by INDENT_OFFSET per level read from Tag, with
    ''' level 1 when Tag is empty. Level 2 in a 200-wide cell gives width 180 and moves LeftF right
    ''' by 20. The height is set to the parent's height.
    ''' </summary>
    Private Sub IndentedLabels_BeforePrint(sender As Object, e As PrintEventArgs)
        Dim label As XRLabel = CType(sender, XRLabel)
        Dim level As Integer = 1
        If Not label.Tag Is Nothing Then
            level = CInt(label.Tag)
        End If

        Dim offset = level * INDENT_OFFSET
        label.WidthF = label.Parent.WidthF - offset
        label.HeightF = label.Parent.HeightF
        label.LeftF += offset
    End Sub

    ''' <summary>
    ''' Wraps a picture in a one-cell row together with a six-row nested table that draws a frame.
    ''' The top row has top, left and right borders, the bottom row bottom, left and right, and the
    ''' middle rows left and right only.
    ''' </summary>
    Private Function GenerateGraphTableRow(p_PictureBox As XRPictureBox) As XRTableRow

        'Add a table cell to the row
        Dim tr As New XRTableRow
        Dim tdCell As New XRTableCell
        tr.Cells.Add(tdCell)

        With tdCell
            .Borders = BorderSide.None
            ' The cell is as wide as the picture plus the cell's left and right padding.
            .WidthF = p_PictureBox.WidthF + .Padding.Left + .Padding.Right
        End With

        Dim tdLongestCell As XRTableCell = New XRTableCell(),
        nestedTable As XRTable,
        detailEntryCount As Integer

        With tdLongestCell

            'Add Nested table to deal with cell height grow ablities in the row
            nestedTable = New XRTable()
            nestedTable.BeginInit()
            ' The frame is split into six rows, which the BeforePrint handler resizes to fill the
            ' picture's height.
            detailEntryCount = 6
            For i As Integer = 0 To detailEntryCount - 1
                'Add a row to nested table
                Dim tr1 As New XRTableRow

                nestedTable.Rows.Add(tr1)

                tr1.CanShrink = False
                ' Each row may grow but not shrink and holds a single-space cell that cannot grow,
                ' so the row's height is driven by the height set at print time.
                tr1.CanGrow = True

                'add cell so we can set can grow false 
                'but still have cell work as "multi-line" when it grows other cells to its height
                'Set the text for each cell of the first row
                Dim tempCell As New XRTableCell With {
                    .Text = " ",
                    .CanGrow = False
                    }

                tr1.Cells.Add(tempCell)

                'configure cell borders
                'Add a border to cell
                If i = 0 Then
                    'Top border
                    tr1.Borders = BorderSide.Top Or BorderSide.Right Or BorderSide.Left
                ElseIf i = detailEntryCount - 1 Then
                    'last border border
                    tr1.Borders = BorderSide.Bottom Or BorderSide.Right Or BorderSide.Left
                Else
                    tr1.Borders = BorderSide.Right Or BorderSide.Left
                End If
            Next i

            .Controls.Add(nestedTable)

            ' The frame takes the picture's location and the outer cell's width, so it overlaps
            ' the picture's area inside the cell.
            nestedTable.LocationFloat = p_PictureBox.LocationFloat
            nestedTable.WidthF = tdCell.WidthF

            'Set its border to none, use rows for effect
            nestedTable.Borders = BorderSide.All
            p_PictureBox.Borders = BorderSide.None
            p_PictureBox.CanGrow = True
            p_PictureBox.CanShrink = True

            AddHandler nestedTable.BeforePrint,
                Sub()
                    'Resize the table rows to fill the picture height
                    Dim innerCellHeight As Single = CSng(Math.Ceiling(p_PictureBox.HeightF / detailEntryCount))
                    nestedTable.SuspendLayout()
                    For Each row As XRTableRow In nestedTable.Rows
                        row.HeightF = innerCellHeight
                    Next

                    nestedTable.Rows.LastRow.HeightF = p_PictureBox.HeightF - (innerCellHeight * (detailEntryCount - 1))

                    nestedTable.ResumeLayout()
                End Sub

            nestedTable.EndInit()

        End With

        tdCell.Controls.AddRange(New XRControl() {nestedTable, p_PictureBox}) 'order of adding these is important

        Return tr

    End Function

    ''' <summary>
    ''' For Budget and Recipe groups, returns a bounds expression "min &lt;= range &lt;= max", with
    ''' " &lt; " for an excluded bound. Each bound is another range's address or the numeric bound
    ''' formatted like the adjustable cells with their number format. Min 0, max 10 and no
    ''' exclusions give "0 &lt;= &lt;address&gt; &lt;= 10". Other methods return only the range
    ''' address.
    ''' </summary>
    Private Function GetReportDisplayString(
        ByVal p_AdjustableCellRange As OptAdjustableCellRange,
        ByVal p_ParentGroup As OptAdjustableCellGroup) As String

        'local var
        Dim result As String = ""

        If p_ParentGroup.SolvingMethod = OptimizerSolvingMethod.Budget Or
           p_ParentGroup.SolvingMethod = OptimizerSolvingMethod.Recipe Then
            ' CollectionIndex picks this range's entry in the adjustable-cell number-format
            ' collection.
            Dim numberFormat As String =
                    ModelInMemory.Results.ReportInformation.AdjustableCellNumberFormatCol.ElementAt(p_AdjustableCellRange.CollectionIndex)

            If (p_AdjustableCellRange.MinRange Is Nothing) Then
                result += m_OptModel.HiddenSheet(True).FormatNumberLikeRange(p_AdjustableCellRange.MinValue, p_AdjustableCellRange.AdjustableCells, numberFormat)
            Else
                result += XLRange.GetWorkbookDequalifiedAddress(p_AdjustableCellRange.MinRange, ModelInMemory.ExcelWorkbook, True, False, True)
            End If

            result += If(p_AdjustableCellRange.ExcludeMinValue, " < ", " <= ")
            result += XLRange.GetWorkbookDequalifiedAddress(p_AdjustableCellRange.AdjustableCells, ModelInMemory.ExcelWorkbook, True, False, True)
            result += If(p_AdjustableCellRange.ExcludeMaxValue, " < ", " <= ")

            If (p_AdjustableCellRange.MaxRange Is Nothing) Then
                result += m_OptModel.HiddenSheet(True).FormatNumberLikeRange(p_AdjustableCellRange.MaxValue, p_AdjustableCellRange.AdjustableCells, numberFormat)
            Else
                result += XLRange.GetWorkbookDequalifiedAddress(p_AdjustableCellRange.MaxRange, ModelInMemory.ExcelWorkbook, True, False, True)
            End If

            ' An integer range gets the localized integer suffix after the upper bound.
            If p_AdjustableCellRange.IsInteger Then
                result += GetReportLocalizedString("AdjustableCells_Integers")
            End If

        Else
            result = XLRange.GetWorkbookDequalifiedAddress(p_AdjustableCellRange.AdjustableCells, ModelInMemory.ExcelWorkbook, True, False, True)
        End If

        Return result
    End Function

    ''' <summary>
    ''' Creates a page header band with the given report name and the workbook name as the model
    ''' value, and appends it to Bands.
    ''' </summary>
    Private Sub AddReportHeader(ByVal p_ReportName As String)
        Dim tReportHead As New DXPageHeader(m_OptModel.Context)
        tReportHead.Initialize(p_ReportName, False)
        tReportHead.ReportTypeLabel = GetReportLocalizedString("HeaderParameter_Model")
        tReportHead.ReportTypeValue = m_OptModel.ExcelWorkbook.Name
        Bands.AddRange(New Band() {tReportHead})
    End Sub

    ''' <summary>
    ''' Adds one data cell for the log templates: fixed width, no shrinking or growing, wrapped
    ''' right-aligned text and the given Excel format. A placeholder, when given, becomes the cell's
    ''' text.
    ''' </summary>
    Private Sub AddBindCellToRow(
        ByVal p_TableRow As XRTableRow,
        ByVal p_Celltype As CellType,
        ByVal p_XlsFormat As String,
        ByVal p_ColumnWidth As Single,
        Optional p_Placeholder As String = Nothing)

        Dim cell As New DXCell(p_Celltype)
        With cell

            .XlsxFormatString = p_XlsFormat
            .WidthF = p_ColumnWidth
            .CanShrink = False
            .CanGrow = False
            .WordWrap = True
            .TextFitMode = TextFitMode.GrowOnly
            .TextAlignment = TextAlignment.MiddleRight
            .Multiline = True

            If Not p_Placeholder Is Nothing Then
                .Text = p_Placeholder
            End If

        End With
        p_TableRow.Cells.Add(cell)
    End Sub

    ''' <summary>
    ''' Adds a cell bound to one property of AdjustableCellsSummaryInfo, with a BeforePrint handler
    ''' that formats it for the current record.
    ''' </summary>
    Private Sub AddBindAdjustableCellToRow(
        ByVal p_TableRow As XRTableRow,
        ByVal p_BindField As String,
        ByVal p_Celltype As CellType)

        Dim adjustableCell As DXCell = New DXCell(p_Celltype)
        With adjustableCell

            .CanShrink = True
            .WordWrap = True
            .TextFitMode = TextFitMode.GrowOnly
            .TextAlignment = TextAlignment.MiddleRight
            .Multiline = True

            .DataBindings.Add("Value", Nothing, p_BindField)
            ' At print time the current data row is cast to AdjustableCellsSummaryInfo, so the
            ' report DataSource must be a list of those records when this handler runs.
            AddHandler .BeforePrint, Sub()
                                         Dim tcAdjCellInfo As AdjustableCellsSummaryInfo =
                                                                CType(Me.GetCurrentRow(), AdjustableCellsSummaryInfo)

                                         ' The text is captured before the Select Case changes
                                         ' Value, so the NaN test below sees the bound value.
                                         Dim dxcText As String = adjustableCell.Value.ToString()
                                         Dim parsedValue As Double

                                         Select Case p_BindField
                                             Case "OriginalValue"
                                                 ' When the model stored no original values the cell
                                                 ' is blanked; otherwise the Excel format comes from
                                                 ' the record's formatter for that value.
                                                 If tcAdjCellInfo.HasEmptyOriginalValue = True Then
                                                     adjustableCell.Text = ""
                                                 Else
                                                     adjustableCell.XlsxFormatString =
                                                         tcAdjCellInfo.Formatter.ExcelNumberFormatEquivalent(tcAdjCellInfo.OriginalValue)
                                                 End If
                                             Case "BestValue"
                                                 If (tcAdjCellInfo.HasValidTrials = True) Then
                                                     adjustableCell.XlsxFormatString =
                                                         tcAdjCellInfo.Formatter.ExcelNumberFormatEquivalent(tcAdjCellInfo.BestValue)
                                                 Else
                                                     ' With no valid trials the cell shows the None text.
                                                     adjustableCell.Value = Double.NaN
                                                     adjustableCell.Text = Context.CommonString(CommonString.None, Nothing, Nothing, Nothing)
                                                 End If
                                             Case Else
                                                 ' Address and any other field use the General
                                                 ' format.
                                                 adjustableCell.XlsxFormatString = "General"
                                         End Select

                                         ' A bound NaN, such as a best value missing at a later
                                         ' index, has its Value replaced by the None text.
                                         If Double.TryParse(dxcText, parsedValue) AndAlso Double.IsNaN(parsedValue) Then
                                             adjustableCell.Value = Context.CommonString(CommonString.None, Nothing, Nothing, Nothing)
                                         End If
                                     End Sub
            p_TableRow.Cells.Add(adjustableCell)
        End With

    End Sub

    Private Function GetReportLocalizedString(
        ByVal p_Text As String,
        Optional ByVal p_SubstitutionArg0 As String = Nothing,
        Optional ByVal p_SubstitutionArg1 As String = Nothing,
        Optional ByVal p_SubstitutionArg2 As String = Nothing,
        Optional ByVal p_SubstitutionArg3 As String = Nothing) As String

        ' Looks up a report resource by putting "OptimizationReports_" before the key, so
        ' "TableTitle_Goal" becomes "OptimizationReports_TableTitle_Goal". Up to four substitution
        ' arguments are passed through unchanged.
        Return Context.ResourceString(
            LocalizedStringCategory.OptimizationReports,
            "OptimizationReports_" & p_Text,
            p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

    'Sets a row's cell with custom format
    Private Function SetRowCellWithFormat(
        ByVal p_Value As Double,
        ByVal p_CellType As CellType,
        Optional ByVal p_Formatter As OptimizationNumberFormatter = Nothing) As DXCell

        ' First overload: with a formatter, both the Excel format and the display text come from
        ' it for this value. Without one, the format stays General and the text Nothing, which the
        ' second overload turns into a single space.
        Dim format = "General"
        Dim formattedString As String = Nothing

        If (Not (p_Formatter Is Nothing)) Then
            format = p_Formatter.ExcelNumberFormatEquivalent(p_Value)
            formattedString = p_Formatter.FormatValue(p_Value, True, False)
        End If

        Return SetRowCellWithFormat(p_Value, p_CellType, formattedString, format)
    End Function

    Private Function SetRowCellWithFormat(
        ByVal p_Value As Double,
        ByVal p_CellType As CellType,
        Optional ByVal p_FormattedValue As String = Nothing,
        Optional ByVal p_Format As String = "General") As DXCell

        ' Second overload: stores the number as Value, uses the given text or a single space, and
        ' sets the Excel format. Calls with four arguments, or with a String third argument,
        ' resolve here.
        Dim cellResult As DXCell = New DXCell(p_CellType)
        With cellResult
            .Value = p_Value
            If (p_FormattedValue IsNot Nothing) Then
                .Text = p_FormattedValue
            Else
                .Text = " "
            End If
            .XlsxFormatString = p_Format
        End With

        Return cellResult

    End Function

    Private Class ConstraintReportInfo
        Public Property ConstraintIndex As Integer
        Public Property ReportAsNumber As Boolean
        Public Property ConstraintType As OptimizerConstraintType
    End Class

    ''' <summary>
    ''' Record type behind the adjustable-cell summary bindings. The names Address, OriginalValue
    ''' and BestValue are used as binding field strings, so renaming these properties breaks the
    ''' bindings and the print handler's Select Case.
    ''' </summary>
    Private Class AdjustableCellsSummaryInfo
        Public Property Address As String
        Public Property OriginalValue As Double
        Public Property Formatter As OptimizationNumberFormatter
        Public Property IsHeader As Boolean
        Public Property BestValue As Double

        Public ReadOnly Property ExcelFormat As String
            Get
                Return "General"
            End Get
        End Property

        ''' <summary>
        ''' Both flags are set per record in GetAdjustableCellsSummaryInformation and read by the
        ''' BeforePrint handler in AddBindAdjustableCellToRow.
        ''' </summary>
        Public Property HasEmptyOriginalValue As Boolean
        Public Property HasValidTrials As Boolean

    End Class

End Class
