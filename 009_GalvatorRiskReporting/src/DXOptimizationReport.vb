' Builds the optimization summary report from the workbook's current optimization model and
' results, and returns an ExcelPage that describes the output sheet. The constructor keeps the
' model and caches the constraint-solver flag. BuildSummaryReport then fills three bands. The
' header band gets graphs, efficient-frontier results, the goal table and a summary table. The
' template's detail band gets an adjustable-cells table bound to a per-cell data list. A new
' footer band gets the constraints, adjustable cells, settings and locations tables. Tables are
' stacked by a running vertical offset that restarts for each band, and the progress window
' advances between steps.
Imports System.Drawing.Printing
Imports DevExpress.Data.Helpers
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraPrinting.Drawing
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Main.ReportSetup

Partial Public Class DXOptimizationReport
    Inherits DXReportObject

    ''' <summary>
    ''' Source of the current in-memory model, its results and the risk context, reached through the
    ''' properties below.
    ''' </summary>
    Private m_OptModel As OptModelInWorkbook
    ''' <summary>
    ''' Read once in the constructor, so later changes to the run info do not affect which goal and
    ''' summary tables are built.
    ''' </summary>
    Private m_ConstraintSolverMode As Boolean

#Region "Constants"
    Private Const INDENT_OFFSET As Integer = 10
    Private Const cell_height As Single = 35.0F
    ''' <summary>
    ''' Display format for the percentile statistic parameter in the goal table.
    ''' </summary>
    Private Const percentFormat As String = "0.0%"
    Private Const descriptiveColumnsWidthExtra As Single = 125.0F
    Private Const adjCellsColumnsWidth As Single = 105.0F
    Private Const constraintsColumnsWidth As Single = 105.0F
#End Region

    Private m_LogTrialsSource As List(Of OptTrialInfo)

    ''' <summary>
    ''' m_OptModel must be assigned before the last line, because Context reads through it.
    ''' </summary>
    Public Sub New(p_OptModel As OptModelInWorkbook)
        m_OptModel = p_OptModel

        ' A custom, very wide page with maximum height lets bands grow to the full length of their
        ' content instead of being limited by a standard paper size.
        PaperKind = PaperKind.Custom
        PageWidth = 8000000
        PageHeight = Integer.MaxValue

        m_ConstraintSolverMode = Context.OptRunInfo.ConstraintSolverMode
    End Sub

#Region "Properties"

    Private ReadOnly Property ModelResults As OptResults
        Get
            Return m_OptModel.CurrentOptModel?.Results 'optional question mark syntax is replacement for Iif
        End Get
    End Property

    Public ReadOnly Property ModelInMemory As OptModelInMemory
        Get
            Return m_OptModel.CurrentOptModel
        End Get
    End Property

    Public ReadOnly Property Context As RiskContext
        Get
            Return m_OptModel.Context
        End Get
    End Property

    Public ReadOnly Property ConstraintSolverMode As Boolean
        Get
            Return m_ConstraintSolverMode
        End Get
    End Property

#End Region

#Region "Build"

    ''' <summary>
    ''' Lays out all summary tables on this report's bands and returns the page metadata.
    ''' ModelResults, ModelInMemory and Context are dereferenced directly in several places, so a
    ''' current model with results must exist before this is called.
    ''' </summary>
    Public Function BuildSummaryReport(p_ProgressWindow As ISimpleProgressWindow) As ExcelPage
        ' Running vertical offset inside the band being filled. Each table is placed at this
        ' offset, which then grows by the table height plus a 15-unit gap.
        Dim plotHeight As Single = 0
        Dim reportTitle As String
        If Context.OptRunInfo.ConstraintSolverMode Then
            reportTitle = GetReportLocalizedString("SummaryReportTitle_ConstraintSolver", Nothing, Nothing, Nothing, Nothing)
        Else
            reportTitle = GetReportLocalizedString("SummaryReportTitle", Nothing, Nothing, Nothing, Nothing)
        End If
        Const adjCellsTableHeight As Single = 15.0F

        Dim optSummary As ExcelPage = New ExcelPage() With {
                .ExcelSheetIsLandscape = False,
                .IsOutputReport = False,
                .ExcelSheetName = GetReportLocalizedString("ReportSheetName_OptimizationSummary", Nothing, Nothing, Nothing, Nothing),
                .RequirePostDevExUpdate = True,
                .SimulationIndex = -1, 'This is not a simulation report
                .IsOptimizationReport = True,
                .OptIsLogReport = False,
                .OptIsEFResult = False,
                .OptIDForEvLogReadRecordVB = -1, 'This is not the report for accessing the error record
                .ReportTitle = reportTitle,
                .ModelName = ModelInMemory.ExcelWorkbook.Name
        }

        ' The progress total is 11 plus one per adjustable-cell number format. This method itself
        ' advances by 1 eight times and by 5 at the end, and the summary-table builders also
        ' receive the window.
        Utilities.InitializeProgressWindowIfExist(p_ProgressWindow, GetReportLocalizedString("SummaryReportTitle", Nothing, Nothing, Nothing, Nothing), 11 + ModelResults.ReportInformation.AdjustableCellNumberFormatCol.Count)

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        ' The tables below are three quarters of the graph width: 650 × 0.75 = 487.5.
        Dim graphsSize As New SizeF(650, 400)

        'Grab detail band of report template
        Dim summaryChartsAndTableTitleHeader As New ReportHeaderBand
        ' The detail band comes from the report template, found by its kind name. The header and
        ' footer bands are created here and added at the end.
        Dim adjCellSummaryDetail As Band = Bands.Item(NameOf(BandKind.Detail))
        Dim summaryParametersAndAdjustableCellsFooterHeader As New ReportFooterBand

        Dim adjCellsTablesWidth As Single = CSng(graphsSize.Width * 0.75)

        ' Graphs are shown only when more than one trial is valid. Non-frontier analyses get the
        ' progress and best-value graphs, and efficient-frontier analyses get only the progress
        ' graph.
        If Not ModelResults Is Nothing AndAlso ModelResults.NumValidTrials > 1 AndAlso ModelInMemory.AnalysisType <> OptimizerAnalysisType.EfficientFrontier Then
            Dim graphsTable As XRTable = GenerateGraphsSection(graphsSize, 15.0F)
            summaryChartsAndTableTitleHeader.Controls.AddRange({graphsTable})
            plotHeight = plotHeight + graphsTable.HeightF + 15.0F
        End If
        If Not ModelResults Is Nothing AndAlso ModelResults.NumValidTrials > 1 AndAlso ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            Dim graphsTable As XRTable = GenerateEFGraphTable(graphsSize, 15.0F)
            summaryChartsAndTableTitleHeader.Controls.AddRange({graphsTable})
            plotHeight = plotHeight + graphsTable.HeightF + 15.0F
        End If

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        If ModelInMemory.AnalysisType = OptimizerAnalysisType.EfficientFrontier Then
            'Build a table of the results
            BuildEFResultsTable(summaryChartsAndTableTitleHeader, plotHeight, 15.0F)
        End If

        'Build the goal table
        Dim goalTable As XRTable
        ' The goal table is placed at the current offset, so it sits below any graphs. In
        ' constraint-solver mode it shows only the goal type with the hard-constraint count.
        If ConstraintSolverMode Then
            goalTable = BuildGoalTable_ConstraintSolver()
        Else
            goalTable = BuildGoalSummaryTable()
        End If

        ApplyTableDefaults(adjCellsTablesWidth, goalTable, plotHeight)

        summaryChartsAndTableTitleHeader.Controls.Add(goalTable)
        plotHeight = plotHeight + goalTable.HeightF + 15.0F

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        Dim adjCellsSummaryTable As XRTable = Nothing
        Dim constraintSummaryTable As XRTable
        ' Efficient-frontier analyses use their own summary and single-row adjustable-cells
        ' tables. Other analyses choose the summary builder by constraint-solver mode and share
        ' one adjustable-cells table.
        If ModelInMemory.AnalysisType <> OptimizerAnalysisType.EfficientFrontier Then
            'Build a summary table of the final results (i.e. V.A.R, mean, etc)
            If ConstraintSolverMode Then
                constraintSummaryTable = BuildConstraintSolverSummaryTable(p_ProgressWindow)
                adjCellsSummaryTable = GenerateAdjustableCellsSummaryTable()
            Else
                constraintSummaryTable = BuildOptimizationSummaryTable(p_ProgressWindow)
                adjCellsSummaryTable = GenerateAdjustableCellsSummaryTable()

            End If
        Else
            constraintSummaryTable = BuildEFSummaryTable()
            adjCellsSummaryTable = GenerateAdjustableCellsSummaryTableEF()
        End If

        ApplyTableDefaults(adjCellsTablesWidth, constraintSummaryTable, plotHeight)
        summaryChartsAndTableTitleHeader.Controls.Add(constraintSummaryTable)
        ' The header band ends exactly at the bottom of the summary table, without the 15-unit gap
        ' that follows other tables.
        summaryChartsAndTableTitleHeader.HeightF = plotHeight + constraintSummaryTable.HeightF

        ' The adjustable-cells table goes at the top of the detail band, which repeats for each
        ' item of the data source set by the generator. The band height therefore matches one
        ' table.
        If Not adjCellsSummaryTable Is Nothing Then
            ApplyTableDefaults(adjCellsTablesWidth, adjCellsSummaryTable)

            adjCellsSummaryTable.LocationF = New PointFloat(0, 0)
            adjCellSummaryDetail.Controls.Add(adjCellsSummaryTable)
            adjCellSummaryDetail.HeightF = adjCellsSummaryTable.HeightF
        End If

        ' Offsets are relative to each band, so the footer layout starts again near the top at 15.
        plotHeight = adjCellsTableHeight
        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        'Build the Constraints Table
        If Not ModelResults Is Nothing AndAlso (ModelResults.ReportInformation.AtomicConstraintHardCount > 0 Or ModelResults.ReportInformation.AtomicConstraintSoftCount > 0) Then

            Dim constraintsTable As XRTable = BuildConstraintsTable()

            ApplyTableDefaults(adjCellsTablesWidth, constraintsTable, plotHeight)
            summaryParametersAndAdjustableCellsFooterHeader.Controls.Add(constraintsTable)

            plotHeight = plotHeight + constraintsTable.HeightF + 15.0F
        End If

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        Dim adjustableCellsTable As XRTable = BuildAdjustableCellsTable()

        ApplyTableDefaults(adjCellsTablesWidth, adjustableCellsTable, plotHeight)

        summaryParametersAndAdjustableCellsFooterHeader.Controls.Add(adjustableCellsTable)
        plotHeight = plotHeight + adjustableCellsTable.HeightF + 15.0F

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        'Build the Simulation Settings Table
        Dim simulationSettingsTable As XRTable = BuildSimulationSettingsTable()

        ApplyTableDefaults(adjCellsTablesWidth, simulationSettingsTable, plotHeight)

        summaryParametersAndAdjustableCellsFooterHeader.Controls.Add(simulationSettingsTable)
        plotHeight = plotHeight + simulationSettingsTable.HeightF + 15.0F

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        'Build the Optimization Settings Table
        Dim optimizationSettingsTable As XRTable = BuildOptimizationSettingsTable()

        ApplyTableDefaults(adjCellsTablesWidth, optimizationSettingsTable, plotHeight)

        summaryParametersAndAdjustableCellsFooterHeader.Controls.Add(optimizationSettingsTable)
        plotHeight = plotHeight + optimizationSettingsTable.HeightF + 15.0F

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 1)

        'Build the adjustable cells location table
        If Not ModelResults Is Nothing AndAlso (ModelResults.ReportInformation.AdjustableCellMinMaxCells.Count > 0 Or ModelResults.ReportInformation.SimpleConstraintDefiningCells.Count > 0) Then
            Dim adjustableCellsLocationsTable As XRTable = BuildAdjustableCellsValuesTable()

            ApplyTableDefaults(adjCellsTablesWidth, adjustableCellsLocationsTable, plotHeight)

            summaryParametersAndAdjustableCellsFooterHeader.Controls.Add(adjustableCellsLocationsTable)
            plotHeight = plotHeight + adjustableCellsLocationsTable.HeightF + 15.0F
        End If

        ' KeepTogether asks the printing engine not to split any of the three bands across pages.
        summaryChartsAndTableTitleHeader.KeepTogether = True
        adjCellSummaryDetail.KeepTogether = True
        summaryParametersAndAdjustableCellsFooterHeader.KeepTogether = True

        ' Only the header and footer are added because the detail band already belongs to the
        ' template.
        Bands.AddRange({summaryChartsAndTableTitleHeader, summaryParametersAndAdjustableCellsFooterHeader})

        Utilities.IncreaseProgressWindowCountIfExist(p_ProgressWindow, 5)

        ' The tables live on this report's bands. The returned page carries only sheet metadata
        ' and title for the export step.
        Return optSummary
    End Function

    ''' <summary>
    ''' Sets the report's DataSource to one item per adjustable cell, then builds a three-row table:
    ''' address, then original value, then best value. Each row pairs a label cell with cells bound
    ''' to the matching field. The four leading spaces on the second and third labels indent them
    ''' under the first row's title.
    ''' </summary>
    Private Function GenerateAdjustableCellsSummaryTable() As XRTable
        Dim adjCellsTable As XRTable = New DXTable(True)

        Dim adjCellsInformation As List(Of AdjustableCellsSummaryInfo) = GetAdjustableCellsSummaryInformation()
        ' Assigning DataSource replaces any earlier data source on the report, so the last table
        ' generator called decides what the detail band is bound to.
        DataSource = adjCellsInformation
        FillDataSources(False)

        adjCellsTable.BeginInit()
        Dim headerCellsRow As New XRTableRow()


        With adjCellsTable
            Dim addressRowHeader As DXCell = New DXCell(CellType.Label) With {.Text = GetReportLocalizedString("TableItem_AdjustableCellValues", Nothing, Nothing, Nothing, Nothing)}
            headerCellsRow.Cells.Add(addressRowHeader)
            AddBindAdjustableCellToRow(headerCellsRow, "Address", CellType.Label)
            .Rows.Add(headerCellsRow)
            headerCellsRow = New XRTableRow()

            Dim originalValueRowHeader As DXCell = New DXCell(CellType.Label) With {.Text = "    " + GetReportLocalizedString("TableItem_Original", Nothing, Nothing, Nothing, Nothing)}
            headerCellsRow.Cells.Add(originalValueRowHeader)
            AddBindAdjustableCellToRow(headerCellsRow, "OriginalValue", CellType.Value)
            .Rows.Add(headerCellsRow)
            headerCellsRow = New XRTableRow()

            Dim bestValueRowHeader As DXCell = New DXCell(CellType.Label) With {.Text = "    " + GetReportLocalizedString("TableItem_Best", Nothing, Nothing, Nothing, Nothing)}
            headerCellsRow.Cells.Add(bestValueRowHeader)
            AddBindAdjustableCellToRow(headerCellsRow, "BestValue", CellType.Value)
            .Rows.Add(headerCellsRow)

            .AdjustSize()
            .EndInit()

        End With

        Return adjCellsTable
    End Function

    'Modified just for EF
    Private Function GenerateAdjustableCellsSummaryTableEF() As XRTable
        Dim adjCellsTable As DXTable = New DXTable(True)

        Dim adjCellsInformation As List(Of AdjustableCellsSummaryInfo) = GetAdjustableCellsSummaryInformation()
        DataSource = adjCellsInformation
        FillDataSources(False)

        With adjCellsTable
            .BeginInit()
            Dim headerCellsRow As New XRTableRow()

            Dim cellValueLabel As DXCell = New DXCell(CellType.Label)
            cellValueLabel.XlsxFormatString = "General"
            ' Single quotes in the localized title are doubled because the text is embedded in a
            ' single-quoted literal inside the expression.
            cellValueLabel.ExpressionBindings.Add(
                New DevExpress.XtraReports.UI.ExpressionBinding("Text", $"Iif([DataSource.CurrentRowIndex] = 0, '{GetReportLocalizedString("TableItem_AdjustableCellValues", Nothing, Nothing, Nothing, Nothing).Replace("'", "''")}','')"))

            Dim addressRowHeader As DXCell = New DXCell(CellType.Value)
            addressRowHeader.XlsxFormatString = "General"
            addressRowHeader.TextAlignment = DevExpress.XtraPrinting.TextAlignment.MiddleRight
            ' The address cell uses a plain field binding with no data member, so it reads the
            ' Address property of the current data-source item.
            addressRowHeader.DataBindings.Add("Text", Nothing, "Address")

            headerCellsRow.Cells.AddRange({cellValueLabel, addressRowHeader})
            .Rows.AddRange({headerCellsRow})
            .AdjustSize()
            .EndInit()

        End With

        Return adjCellsTable
    End Function

    ''' <summary>
    ''' Builds one summary item per adjustable-cell address, with that cell's number formatter and
    ''' its original and best values. The number-format list must have at least as many entries as
    ''' the address list, because it is indexed by the same position.
    ''' </summary>
    Private Function GetAdjustableCellsSummaryInformation() As List(Of AdjustableCellsSummaryInfo)
        Dim listOfSummaryItems As New List(Of AdjustableCellsSummaryInfo)

        For x As Integer = 0 To ModelResults.ReportInformation.AdjustableCellAddressStringsCol.Count - 1
            Dim adjustableCellNumberFormatter As DT.XLUtil.OptimizationNumberFormatter = New DT.XLUtil.OptimizationNumberFormatter(Context, OptQuantityType.TargetCell, False, False, ModelResults.ReportInformation.AdjustableCellNumberFormatCol(x))
            Dim newSummaryInformation As New AdjustableCellsSummaryInfo With {
                    .Address = ModelResults.ReportInformation.AdjustableCellAddressStringsCol(x),
                    .Formatter = adjustableCellNumberFormatter
            }

            With newSummaryInformation
                ' An empty original-value list marks every item as having no original value (NaN).
                ' A non-empty list is indexed by position, so it must be as long as the address
                ' list.
                .HasEmptyOriginalValue = ModelResults.ReportInformation.AdjustableCellOriginalValCol.Count <= 0
                .HasValidTrials = ModelResults.NumValidTrials > 0

                If .HasEmptyOriginalValue Then
                    .OriginalValue = Double.NaN
                Else
                    .OriginalValue = ModelResults.ReportInformation.AdjustableCellOriginalValCol(x)
                End If

                ' The best value is NaN when no trial is valid or the best-value list is shorter
                ' than the address list. For example, with three addresses and two best values,
                ' the third item gets NaN.
                If .HasValidTrials AndAlso ModelResults.ReportInformation.AdjustableCellBestValCol.Count > x Then
                    .BestValue = ModelResults.ReportInformation.AdjustableCellBestValCol(x)
                Else
                    .BestValue = Double.NaN
                End If
            End With

            listOfSummaryItems.Add(newSummaryInformation)
        Next

        Return listOfSummaryItems
    End Function

    ''' <summary>
    ''' Places a table at the left edge and at the given vertical offset, and fixes its width. The
    ''' offset defaults to 0 for tables placed at the top of their band.
    ''' </summary>
    Private Shared Sub ApplyTableDefaults(p_TablesWidth As Single, p_Table As XRTable, Optional p_TableLocation As Single = 0.0F)
        p_Table.LocationFloat = New PointFloat(0, p_TableLocation)
        p_Table.WidthF = p_TablesWidth
    End Sub

    ''' <summary>
    ''' Returns a borderless table with one row per graph image file found on disk: the progress
    ''' graph, then the best-value graph for False and for True. A missing file just skips its row,
    ''' and if none exists the table has no rows.
    ''' </summary>
    Private Function GenerateGraphsSection(p_ImageSize As SizeF, p_SpaceBetweenGraphs As Single) As XRTable
        Dim optimizationGraphsTable As New XRTable() With {
                .Borders = BorderSide.None,
                .BackColor = Color.Transparent,
                .WidthF = p_ImageSize.Width
        }

        optimizationGraphsTable.BeginInit()


        If IO.File.Exists(ModelResults.ReportInformation.ProgressGraphPath) Then
            ' The image is loaded from disk with Image.FromFile. Squeeze sizing shrinks it into
            ' 650 × 400 without enlarging smaller images, and UseImageResolution off sizes it by
            ' the control and not by the file's DPI.
            Dim targetCellGraph As New XRPictureBox() With {
                    .ImageSource = New ImageSource(System.Drawing.Image.FromFile(ModelResults.ReportInformation.ProgressGraphPath)),
                    .LocationFloat = New PointFloat(0, p_SpaceBetweenGraphs),
                    .SizeF = p_ImageSize,
                    .Sizing = ImageSizeMode.Squeeze,
                    .UseImageResolution = False
            }

            Utilities.SetupGraphPictureBox(targetCellGraph)

            optimizationGraphsTable.Rows.Add(GenerateGraphTableRow(targetCellGraph))
        End If

        If IO.File.Exists(ModelResults.ReportInformation.BestGraphPath(False)) Then
            Dim bestValues As New XRPictureBox() With {
                .ImageSource = New ImageSource(System.Drawing.Image.FromFile(ModelResults.ReportInformation.BestGraphPath(False))),
                .LocationFloat = New PointFloat(0, p_SpaceBetweenGraphs),
                .SizeF = p_ImageSize,
                .Sizing = ImageSizeMode.Squeeze,
                .UseImageResolution = False
            }
            Utilities.SetupGraphPictureBox(bestValues)

            optimizationGraphsTable.Rows.Add(GenerateGraphTableRow(bestValues))
        End If

        If IO.File.Exists(ModelResults.ReportInformation.BestGraphPath(True)) Then
            Dim bestValues As New XRPictureBox() With {
                .ImageSource = New ImageSource(System.Drawing.Image.FromFile(ModelResults.ReportInformation.BestGraphPath(True))),
                .LocationFloat = New PointFloat(0, p_SpaceBetweenGraphs),
                .SizeF = p_ImageSize,
                .Sizing = ImageSizeMode.Squeeze,
                .UseImageResolution = False
            }
            Utilities.SetupGraphPictureBox(bestValues)

            optimizationGraphsTable.Rows.Add(GenerateGraphTableRow(bestValues))
        End If

        optimizationGraphsTable.EndInit()

        Return optimizationGraphsTable
    End Function

    ''' <summary>
    ''' Frontier version of the graphs section. It adds a row only for the progress graph, and only
    ''' when that file exists.
    ''' </summary>
    Private Function GenerateEFGraphTable(p_ImageSize As SizeF, p_SpaceBetweenGraphs As Single) As XRTable
        Dim optimizationGraphsTable As New XRTable()
        Dim progressGraphPath = ModelResults.ReportInformation.ProgressGraphPath

        optimizationGraphsTable.Borders = BorderSide.None
        optimizationGraphsTable.BackColor = Color.Transparent
        optimizationGraphsTable.WidthF = p_ImageSize.Width

        optimizationGraphsTable.BeginInit()


        If IO.File.Exists(progressGraphPath) Then
            Dim targetCellGraph As New XRPictureBox() With {
                .ImageSource = New ImageSource(System.Drawing.Image.FromFile(progressGraphPath)),
                .LocationFloat = New PointFloat(0, p_SpaceBetweenGraphs),
                .SizeF = p_ImageSize,
                .Sizing = ImageSizeMode.Squeeze,
                .UseImageResolution = False
            }
            Utilities.SetupGraphPictureBox(targetCellGraph)

            optimizationGraphsTable.Rows.Add(GenerateGraphTableRow(targetCellGraph))
        End If


        optimizationGraphsTable.EndInit()

        Return optimizationGraphsTable
    End Function

    ''' <summary>
    ''' Builds the goal table as one column of label/value rows: the header, the cell to optimize,
    ''' the statistic, and the goal type. A parameter row follows the statistic for Percentile or
    ''' CVaR, and a target row follows the goal type when it is TargetValue.
    ''' </summary>
    Private Function BuildGoalSummaryTable() As DXTable
        Dim goalTable As DXTable = New DXTable(True)

        With goalTable
            .BeginInit()

            .Rows.Add(GenerateGenericRowVerticalTable({GetReportLocalizedString("TableTitle_Goal", Nothing, Nothing, Nothing, Nothing)}, {CellType.Header}, 0, False))

            ' The optimized cell's address is shown dequalified against the model's workbook.
            .Rows.Add(GenerateGenericRowVerticalTable({
                GetReportLocalizedString("TableItem_CellToOptimize", Nothing, Nothing, Nothing, Nothing),
                XLRange.GetWorkbookDequalifiedAddress(ModelInMemory.Goal.CellToOptimize, ModelInMemory.ExcelWorkbook, True, False, False)
            }, {CellType.Label, CellType.Value}, 0, False))

            .Rows.Add(GenerateGenericRowVerticalTable({
                GetReportLocalizedString("TableItem_StatisticToOptimize", Nothing, Nothing, Nothing, Nothing),
                OptUtilsGeneral.StatisticToDisplayString(Context, ModelInMemory.Goal.StatisticToOptimize)
            }, {CellType.Label, CellType.Value}, 0, False))

            If ModelInMemory.Goal.StatisticToOptimize = OptimizerStatistic.Percentile Or ModelInMemory.Goal.StatisticToOptimize = OptimizerStatistic.CVaR Then
                If ModelInMemory.Goal.StatisticToOptimize = OptimizerStatistic.Percentile Then
                    ' The percentile parameter is shown with the 0.0% format.
                    Dim percentileDisplayFormatter As DT.XLUtil.OptimizationNumberFormatter =
                        New DT.XLUtil.OptimizationNumberFormatter(Context, OptQuantityType.TargetCell, False, False, percentFormat)
                    .Rows.Add(GenerateGenericRowVerticalTable({
                        GetReportLocalizedString("TableItem_StatisticParameter", Nothing, Nothing, Nothing, Nothing),
                        ModelInMemory.Goal.StatisticParameter
                    }, {Nothing, percentileDisplayFormatter}, {CellType.Label, CellType.Value}, 0))
                ElseIf ModelInMemory.Goal.StatisticToOptimize = OptimizerStatistic.CVaR Then
                    ' The CVaR parameter is formatted with the target cell's number format,
                    ' through a formatter built for the Mean statistic.
                    Dim cVaRPercentileDisplayFormatter As DT.XLUtil.OptimizationNumberFormatter =
                        New DT.XLUtil.OptimizationNumberFormatter(OptimizerStatistic.Mean, Context, OptQuantityType.TargetCell, False, Double.NaN,
                                                        ModelResults.ReportInformation.TargetCellNumberFormat)
                    .Rows.Add(GenerateGenericRowVerticalTable({
                        GetReportLocalizedString("TableItem_StatisticParameter", Nothing, Nothing, Nothing, Nothing),
                        ModelInMemory.Goal.StatisticParameter
                    }, {Nothing, cVaRPercentileDisplayFormatter}, {CellType.Label, CellType.Value}, 0))
                Else
                    .Rows.Add(GenerateGenericRowVerticalTable({
                        GetReportLocalizedString("TableItem_StatisticParameter", Nothing, Nothing, Nothing, Nothing),
                        ModelInMemory.Goal.StatisticParameter
                    }, {Nothing, ModelResults.ReportInformation.TargetCellNumberFormatter}, {CellType.Label, CellType.Value}, 0))
                End If
            End If

            .Rows.Add(GenerateGenericRowVerticalTable({
                GetReportLocalizedString("TableItem_TypeOfGoal", Nothing, Nothing, Nothing, Nothing),
                OptUtilsGeneral.GoalTypeToDisplayString(Context, ModelInMemory.Goal.GoalType)
            }, {CellType.Label, CellType.Value}, 0, False))

            ' Only target-value goals have a target. It is shown with the target cell's formatter
            ' so it matches how the optimized cell is displayed.
            If ModelInMemory.Goal.GoalType = OptimizerGoalType.TargetValue Then
                .Rows.Add(GenerateGenericRowVerticalTable({GetReportLocalizedString("TableItem_Target", Nothing, Nothing, Nothing, Nothing), ModelInMemory.Goal.TargetValue},
                                                            {Nothing, ModelResults.ReportInformation.TargetCellNumberFormatter},
                                                            {CellType.Label, CellType.Value}, 0))
            End If

            .EndInit()
        End With

        Return goalTable
    End Function

    ''' <summary>
    ''' Goal table for constraint-solver mode. Under the header it has one row that puts the hard
    ''' atomic constraint count into the localized goal description.
    ''' </summary>
    Private Function BuildGoalTable_ConstraintSolver() As XRTable
        Dim goalTable As DXTable = New DXTable(True)

        With goalTable
            .BeginInit()

            .Rows.Add(GenerateGenericRowVerticalTable({GetReportLocalizedString("TableTitle_Goal", Nothing, Nothing, Nothing, Nothing)}, {CellType.Header}, 0, False))


            .Rows.Add(GenerateGenericRowVerticalTable({
                GetReportLocalizedString("TableItem_TypeOfGoal", Nothing, Nothing, Nothing, Nothing),
                GetReportLocalizedString("TableItem_MultipleConstraintsMet", CStr(ModelResults.ReportInformation.AtomicConstraintHardCount), Nothing, Nothing, Nothing)
            }, {CellType.Label, CellType.Value}, 0, False))


            .EndInit()
        End With

        Return goalTable
    End Function

#End Region

End Class
