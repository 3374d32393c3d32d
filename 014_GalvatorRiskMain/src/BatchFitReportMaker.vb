' Builds a batch fit report in Excel with one summary column per fitted data range, an optional
' correlation matrix below it, and optional detail worksheets per fit. The constructor chooses the
' workbook and loads localized strings. SetupSummarySheet must run first, because it creates
' m_SummaryRange and m_CorrelationMatrixRange, which every per-fit writer indexes. Each fit then
' goes through either the Standard writer, which stores computed values and a thumbnail graph, or
' the Live writer, which stores worksheet formulas that recompute from the source range.
' WriteCorrelationCoefficents fills the matrix interior, and FinishReport selects the top-left
' summary cell.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Graphing
Imports Excel = Microsoft.Office.Interop.Excel

Partial Friend Class BatchFitReportMaker
    ''' <summary>
    ''' Owns the report worksheets; the summary sheet and every detail sheet are created through it,
    ''' in the workbook chosen in the constructor.
    ''' </summary>
    Private m_ReportWorkbook As ExcelReportWorkbook
    Private m_Context As RiskContext
    Private m_FitDefinition As FitDefinition
    ''' <summary>
    ''' Number of fits in the batch. It fixes the summary width (m_NumFits + 1 columns, one of them
    ''' for labels) and the correlation matrix size (m_NumFits + 1 square, including its label row
    ''' and column).
    ''' </summary>
    Private m_NumFits As Integer

    ''' <summary>
    ''' Supplies every localized label, header and note text used by this report from the
    ''' Fitting_BatchReport strings of the fitting category.
    ''' </summary>
    Private m_StringServer As StringServer

    ''' <summary>
    ''' Only prepares state and no sheet is written here. The report goes into a new workbook when
    ''' the fit definition asks for one, otherwise into the active workbook.
    ''' </summary>
    Public Sub New(p_FitDefinition As FitDefinition, p_NumFits As Integer)
        m_Context = p_FitDefinition.Context
        m_FitDefinition = p_FitDefinition
        m_NumFits = p_NumFits
        m_StringServer = m_Context.CreateStringServer(LocalizedStringCategory.FittingAndBootstrap, "Fitting_BatchReport")
        m_ReportWorkbook = New ExcelReportWorkbook(m_Context, If(m_FitDefinition.BatchFitReportInNewWorkbook, ReportExcelWorkbookType.NewWorkbook, ReportExcelWorkbookType.ActiveWorkbook))
    End Sub

    ''' <summary>
    ''' Must be called once, before any WriteInformationForOneFit_* or WriteCorrelationCoefficents
    ''' call, because those write into ranges created here.
    ''' </summary>
    Public Sub SetupSummarySheet()
        SummaryTable_Setup()
    End Sub
    ''' <summary>
    ''' p_FitIndex is 1-based and selects summary column 1 + p_FitIndex, so the first fit is 1 and
    ''' fills column 2. p_FitResults may be Nothing; the summary column then shows N/A text.
    ''' </summary>
    Public Sub WriteInformationForOneFit_StandardReport(p_Name As String, p_SourceRange As Excel.Range, p_FitIndex As Integer, p_FitResults As FitResultCollection)
        SummaryTable_StandardReport_AddOneFit(p_Name, p_SourceRange, p_FitIndex, p_FitResults)
        ' A detail sheet needs actual results, so a fit with no results gets only its summary
        ' column even when detail worksheets are requested.
        If m_FitDefinition.BatchFitReportIncludeDetailWorksheets AndAlso p_FitResults IsNot Nothing Then
            DetailedReports_AddOneFit(p_FitResults)
        End If
    End Sub
    ''' <summary>
    ''' Writes formulas rather than fitted values, so no FitResultCollection is needed. No detail
    ''' worksheet or graph is produced on this path.
    ''' </summary>
    Public Sub WriteInformationForOneFit_LiveReport(p_Name As String, p_SourceRange As Excel.Range, p_FitIndex As Integer)
        SummaryTable_LiveReport_AddOneFit(p_Name, p_SourceRange, p_FitIndex)
    End Sub
    ''' <summary>
    ''' Summary block on the main sheet: 11 rows (12 for the Standard style), with column 1 holding
    ''' row labels and column 1 + k holding fit k.
    ''' </summary>
    Private m_SummaryRange As Excel.Range
    ''' <summary>
    ''' Set only when correlations are included; the header row and header column hold fit names and
    ''' the inner m_NumFits by m_NumFits block holds coefficients.
    ''' </summary>
    Private m_CorrelationMatrixRange As Excel.Range

    ''' <summary>
    ''' The coefficient array is 0-based and must be at least m_NumFits by m_NumFits. The
    ''' correlation matrix range must exist, which holds only when SetupSummarySheet ran with
    ''' correlations included.
    ''' </summary>
    Public Sub WriteCorrelationCoefficents(ByRef p_MatrixCoefficients As Object(,))
        For RowCounter = 0 To m_NumFits - 1
            For ColCounter = 0 To m_NumFits - 1
                ' The +2 skips the name row and column and converts from 0-based to 1-based.
                ' Example: coefficient (0, 1) goes to matrix cell (2, 3), where row 2 is fit 1 and
                ' column 3 is fit 2.
                XLRange.Cell(m_CorrelationMatrixRange, RowCounter + 2, ColCounter + 2).Value = p_MatrixCoefficients(RowCounter, ColCounter)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Leaves the report with the first cell of the summary table selected.
    ''' </summary>
    Public Sub FinishReport()
        XLRange.SetAsSelection(XLRange.Cell(m_SummaryRange, 1), False)
    End Sub

    ''' <summary>
    ''' Creates the main worksheet, then lays out the labels and formatting of the summary table
    ''' and, when correlations are on, the empty correlation matrix two rows below it. The per-fit
    ''' writers fill in the values later.
    ''' </summary>
    Private Sub SummaryTable_Setup()
        Dim ReportSheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("WorksheetName_Main"))
        ReportSheet.AddHeaderRange(m_StringServer.ResourceString("Header_Main", m_FitDefinition.Name), SVGButtonImage.Fit)
        ReportSheet.AddSeparatorRows(1)
        ' The size starts at the sheet's current cell after the header and one separator row.
        ' Example: 4 fits in Standard style give 12 rows by 5 columns; in Live style they give 11
        ' rows by 5 columns.
        m_SummaryRange = ReportSheet.CurrentCell.Resize(11 + If(m_FitDefinition.BatchFitReportStyle = BatchFitReportStyle.Standard, 1, 0), m_NumFits + 1)
        ' The abbreviated best-fit statistic name appears in two places: inside the row 3 header
        ' text and as the whole label of row 5, where its value is shown.
        Dim BestFitStatisticTag = EnumText.FitStatistic(m_Context, m_FitDefinition.BestFitSelectorStatistic, FitStatisticDescriptionFormat.Abbreviation, False)
        ApplyStandardTableFormatting(ReportSheet, m_SummaryRange, False, TableType.Report)
        With m_SummaryRange
            .ColumnWidth = 20
            ConfigureTableRow(.Rows(1), m_StringServer.ResourceString("RowHeader_Name"), Excel.XlHAlign.xlHAlignCenter)
            ConfigureTableRow(.Rows(2), m_StringServer.ResourceString("RowHeader_Range"), Excel.XlHAlign.xlHAlignLeft)
            ConfigureTableRow(.Rows(3), m_StringServer.ResourceString("RowHeader_BestFit", BestFitStatisticTag), Excel.XlHAlign.xlHAlignLeft)
            ConfigureTableRow(.Rows(4), m_StringServer.ResourceString("RowHeader_Function"), Excel.XlHAlign.xlHAlignLeft)
            ' The thin top border on rows 5, 6 and 12 separates the statistic value, the
            ' distribution statistics and the graph into visual groups.
            ConfigureTableRow(.Rows(5), BestFitStatisticTag, Excel.XlHAlign.xlHAlignRight, True)
            ConfigureTableRow(.Rows(6), EnumText.DistributionStatistic(m_Context, DistributionStatistic.Minimum), Excel.XlHAlign.xlHAlignRight, True)
            ConfigureTableRow(.Rows(7), EnumText.DistributionStatistic(m_Context, DistributionStatistic.Maximum), Excel.XlHAlign.xlHAlignRight)
            ConfigureTableRow(.Rows(8), EnumText.DistributionStatistic(m_Context, DistributionStatistic.Mean), Excel.XlHAlign.xlHAlignRight)
            ConfigureTableRow(.Rows(9), EnumText.DistributionStatistic(m_Context, DistributionStatistic.Mode), Excel.XlHAlign.xlHAlignRight)
            ConfigureTableRow(.Rows(10), EnumText.DistributionStatistic(m_Context, DistributionStatistic.Median), Excel.XlHAlign.xlHAlignRight)
            ConfigureTableRow(.Rows(11), EnumText.DistributionStatistic(m_Context, DistributionStatistic.StdDeviation), Excel.XlHAlign.xlHAlignRight)
            ' Only the Standard writer places graphs, in row 12 of each fit column, so the Live
            ' style table stops at row 11.
            If m_FitDefinition.BatchFitReportStyle = BatchFitReportStyle.Standard Then   '+ if Standard report then add graph
                Dim GraphRow As Excel.Range = .Rows(12)
                ' Graph row labels are right aligned with a divider, and the row is made tall so
                ' that the thumbnail graph fits inside it.
                ConfigureTableRow(GraphRow, m_StringServer.ResourceString("RowHeader_Graph"), Excel.XlHAlign.xlHAlignRight, True, 60)
                GraphRow.VerticalAlignment = Excel.XlVAlign.xlVAlignCenter
            End If
        End With

        With m_SummaryRange
            ' Writes a space into the column just right of the table on every row. Excel does not
            ' let text overflow into non-empty cells, so long text in the last fit column stays
            ' inside the table.
            CType(.Columns(1), Excel.Range).Offset( , .Columns.Count).Value = " "
        End With

        '+Create a Correlation table under the regular results
        If m_FitDefinition.BatchFitReportREALLYIncludesCorrelations Then
            ' The matrix starts two rows below the last summary row, leaving one blank row between
            ' them. Example: a summary covering rows 3 to 14 with 4 fits gives a 5 by 5 matrix
            ' starting at row 16.
            m_CorrelationMatrixRange = XLRange.Cell(m_SummaryRange, m_SummaryRange.Rows.Count, 1).Offset(2, 0).Resize(1 + m_NumFits, 1 + m_NumFits)
            ApplyStandardTableFormatting(ReportSheet, m_CorrelationMatrixRange, True, TableType.Report)
            ' Only the coefficient block, without the name row and column, is right aligned with
            ' three decimals, so 0.81234 displays as 0.812.
            With m_CorrelationMatrixRange.Offset(1, 1).Resize(m_NumFits, m_NumFits)
                .HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
                .NumberFormat = "0.000"
            End With
            ' The top-left corner cell, which belongs to neither a fit row nor a fit column,
            ' carries the table title.
            m_CorrelationMatrixRange.Cells(1, 1) = m_StringServer.ResourceString("RowHeader_Correlation")
        End If

    End Sub


    ''' <summary>
    ''' Each cell in the fit's column is a formula, so the report follows later changes to the
    ''' source data. Rows 3 and 5 to 11 all refer to the fitted distribution formula in row 4 of the
    ''' same column.
    ''' </summary>
    Private Sub SummaryTable_LiveReport_AddOneFit(p_Name As String, p_SourceRange As Excel.Range, p_FitIndex As Integer)
        m_Context.DebugLog.WriteText("SummaryTable_LiveReport_AddOneFit " & p_Name)
        ' With p_FitIndex = 1 this is summary column 2, the first one to the right of the labels.
        Dim OutputRange As Excel.Range = m_SummaryRange.Columns(1 + p_FitIndex)
        Dim UseWorksheet = XLRange.ParentWorksheet(m_SummaryRange)
        Dim FormulaSourceRangeRef = m_FitDefinition.BestFitSelectorStatistic
        ' Builds the fit-distribution function text without a leading "="; the prefix is added
        ' when it is written to row 4.
        Dim FormulaBase As String = m_FitDefinition.ConstructRiskFitDistributionFunction(FormulaSourceRangeRef, False, XLRange.ParentWorkbook(OutputRange), Nothing, p_SourceRange)
        '+ add the correlation matrix
        If m_FitDefinition.BatchFitReportREALLYIncludesCorrelations Then
            ' The absolute A1 address keeps the reference to the coefficient block fixed.
            ' p_FitIndex is passed unchanged as the 1-based position of this fit inside the
            ' matrix.
            Dim CorrMatFunction As String = $"RiskCorrmat({m_CorrelationMatrixRange.Offset(1, 1).Resize(m_NumFits, m_NumFits).Address(True, True, Excel.XlReferenceStyle.xlA1)}, {p_FitIndex})"
            ' Appends the RiskCorrmat call as an extra argument of the distribution function,
            ' which ties this fit's samples to the matrix.
            FormulaBase = FormulaUtil.AddParameterToFunction(m_Context, False, FormulaBase, CorrMatFunction)
        End If

        ' Absolute address of row 4, the cell holding the fit-distribution formula, which is the
        ' argument of every statistic formula below.
        Dim FitReference As String = XLRange.Cell(OutputRange, 4).Address(True, True, Excel.XlReferenceStyle.xlA1)
        ' In Excel versions with dynamic arrays, a leading @ forces implicit intersection, so each
        ' formula yields a single value in its own cell rather than spilling.
        Dim FormulaPrefix = If(m_Context.ExcelSupportsDynamicArrays, "=@", "=")
        XLRange.Cell(OutputRange, 1).Value = p_Name
        ' Stored as plain text in the form Sheet!A1:A100 so that row 2 names the source data
        ' without creating a live reference to it.
        XLRange.Cell(OutputRange, 2).Value = $"{XLRange.ParentWorksheet(p_SourceRange).Name}!{p_SourceRange.Address(False, False, Excel.XlReferenceStyle.xlA1)}"
        XLRange.Cell(OutputRange, 3).Formula = $"{FormulaPrefix}RiskFitDescription({FitReference})"
        XLRange.Cell(OutputRange, 4).Formula = $"{FormulaPrefix}{FormulaBase}"
        XLRange.Cell(OutputRange, 5).Formula = $"{FormulaPrefix}RiskFitStatistic({FitReference},{FitTestStatistic.FitStatisticUDFArgument(m_FitDefinition.BestFitSelectorStatistic, True)})"
        XLRange.Cell(OutputRange, 6).Formula = $"{FormulaPrefix}RiskTheoMin({FitReference})"
        XLRange.Cell(OutputRange, 7).Formula = $"{FormulaPrefix}RiskTheoMax({FitReference})"
        XLRange.Cell(OutputRange, 8).Formula = $"{FormulaPrefix}RiskTheoMean({FitReference})"
        XLRange.Cell(OutputRange, 9).Formula = $"{FormulaPrefix}RiskTheoMode({FitReference})"
        ' The median is read as the value at cumulative probability 0.5.
        XLRange.Cell(OutputRange, 10).Formula = $"{FormulaPrefix}RiskTheoPToX({FitReference}, .5)"
        XLRange.Cell(OutputRange, 11).Formula = $"{FormulaPrefix}RiskTheoStdDev({FitReference})"

        '+Add name to the correlation matrix table
        If m_FitDefinition.BatchFitReportREALLYIncludesCorrelations Then
            ' Fit k's name goes into header row cell (1, k + 1) and header column cell (k + 1, 1),
            ' matching where WriteCorrelationCoefficents puts that fit's coefficients.
            XLRange.Cell(m_CorrelationMatrixRange, 1, p_FitIndex + 1).Value = p_Name
            XLRange.Cell(m_CorrelationMatrixRange, p_FitIndex + 1, 1).Value = p_Name
        End If
    End Sub

    ''' <summary>
    ''' Writes fixed values computed from the best fit by the selector statistic, plus a thumbnail
    ''' graph in row 12. Every row falls back to N/A text when there is no best fit, so the column
    ''' stays complete for failed fits.
    ''' </summary>
    Private Sub SummaryTable_StandardReport_AddOneFit(p_Name As String, p_SourceRange As Excel.Range, p_FitIndex As Integer, p_FitResults As FitResultCollection)
        ' BestFit is Nothing both when no results were passed and when the collection yields no
        ' best fit for the selector statistic.
        Dim BestFit As FitResult = If(p_FitResults Is Nothing, Nothing, p_FitResults.BestFit(m_FitDefinition.BestFitSelectorStatistic))
        Dim OutputRange As Excel.Range = m_SummaryRange.Columns(1 + p_FitIndex)
        XLRange.Cell(OutputRange, 1).Value = p_Name
        XLRange.Cell(OutputRange, 2).Value = $"{XLRange.ParentWorksheet(p_SourceRange).Name}!{p_SourceRange.Address(False, False, Excel.XlReferenceStyle.xlA1)}"
        ' Row 3 receives the displayable form of the distribution function; row 4 receives the
        ' working formula.
        XLRange.Cell(OutputRange, 3).Value = If(BestFit Is Nothing, m_Context.ExcelLocalization.NAErrorText, BestFit.DistributionFunction(True))
        Dim DistributionFunctionCell As Excel.Range = XLRange.Cell(OutputRange, 4)
        If BestFit Is Nothing Then
            ' The leading apostrophe makes Excel store the dashes as literal text rather than try
            ' to interpret them.
            DistributionFunctionCell.Value = "'---"
        Else
            Dim DistributionFunctionText As String = $"={BestFit.DistributionFunction(False)}"
            If m_FitDefinition.BatchFitReportREALLYIncludesCorrelations Then
                Dim CorrMatFunction As String = $"RiskCorrmat({m_CorrelationMatrixRange.Offset(1, 1).Resize(m_NumFits, m_NumFits).Address(True, True, Excel.XlReferenceStyle.xlA1)},{p_FitIndex})"
                DistributionFunctionText = FormulaUtil.AddParameterToFunction(m_Context, False, DistributionFunctionText, CorrMatFunction)
            End If
            ' The text already starts with "=", so the cell becomes a live distribution function,
            ' extended with RiskCorrmat when correlations are on.
            XLRange.SetFormulaX(m_Context, DistributionFunctionCell, DistributionFunctionText)
            If m_FitDefinition.ValuesAreDates Then
                ' Date-valued data would otherwise show the function result as a serial number.
                DistributionFunctionCell.NumberFormat = "m/d/yyyy"
            End If
        End If
        ' The formatted test value is written as a Double when it parses as a number, so Excel
        ' stores a number rather than text.
        XLRange.Cell(OutputRange, 5).Value = If(BestFit Is Nothing, m_Context.ExcelLocalization.NAErrorText, NumericifyValues(BestFit.TestStatistic(m_FitDefinition.BestFitSelectorStatistic).FormattedTestValue))
        ' Rows 6 to 11 use the same rule: N/A text when there is no best fit, otherwise the
        ' statistic's display string converted to a number where possible.
        Dim ValueFunc As Func(Of DistributionStatistic, Object) = Function(stat) If(BestFit Is Nothing,
                                                                                     m_Context.ExcelLocalization.NAErrorText,
                                                                                     NumericifyValues(BestFit.DistributionStatisticDisplayString(stat)))
        XLRange.Cell(OutputRange, 6).Value = ValueFunc(DistributionStatistic.Minimum)
        XLRange.Cell(OutputRange, 7).Value = ValueFunc(DistributionStatistic.Maximum)
        XLRange.Cell(OutputRange, 8).Value = ValueFunc(DistributionStatistic.Mean)
        XLRange.Cell(OutputRange, 9).Value = ValueFunc(DistributionStatistic.Mode)
        XLRange.Cell(OutputRange, 10).Value = ValueFunc(DistributionStatistic.Median)
        XLRange.Cell(OutputRange, 11).Value = ValueFunc(DistributionStatistic.StdDeviation)

        ' Row 12 is the graph row, which SummaryTable_Setup adds for the Standard style. The graph
        ' is fitted into this single cell as a thumbnail.
        Dim Outputcell As Excel.Range = XLRange.Cell(OutputRange, 12)
        If BestFit IsNot Nothing Then
            CreateGraph(BestFit, Outputcell, True)
        Else
            Outputcell.Value = m_Context.ExcelLocalization.NAErrorText
        End If
        '+Add name to the correlation matrix table
        If m_FitDefinition.BatchFitReportREALLYIncludesCorrelations Then
            XLRange.Cell(m_CorrelationMatrixRange, 1, p_FitIndex + 1).Value = p_Name
            XLRange.Cell(m_CorrelationMatrixRange, p_FitIndex + 1, 1).Value = p_Name
        End If
    End Sub

    ''' <summary>
    ''' Returns a Double for numeric text and the original string otherwise. Example: "12.5" becomes
    ''' 12.5 while "+Infinity" stays text.
    ''' </summary>
    Private Function NumericifyValues(s As String) As Object
        If IsNumeric(s) Then
            Return CDbl(s)
        Else
            Return s
        End If
    End Function
    ''' <summary>
    ''' Adds one worksheet named after the fit input, holding a full-size graph of the best fit and
    ''' a table comparing every fit in the collection.
    ''' </summary>
    Private Sub DetailedReports_AddOneFit(p_FitResults As FitResultCollection)
        Try
            Dim ReportSheet = m_ReportWorkbook.NewReportWorksheet(p_FitResults.FitInput.Name)
            ReportSheet.AddHeaderRange(m_StringServer.ResourceString("Header_Details", p_FitResults.FitInput.Name), SVGButtonImage.Fit)
            ReportSheet.AddSpacingColumn()
            ReportSheet.AddSeparatorRows(1)
            Dim BestFit As FitResult = p_FitResults.BestFit(m_FitDefinition.BestFitSelectorStatistic)
            If BestFit IsNot Nothing Then
                Dim GraphImageBaseRange As Excel.Range
                ' The graph takes a 16-row by 4-column area at the current cell, widened to 20 per
                ' column.
                GraphImageBaseRange = XLRange.Resize(ReportSheet.CurrentCell, 16, 4)
                GraphImageBaseRange.ColumnWidth = 20
                CreateGraph(BestFit, GraphImageBaseRange, False)
                ' Moves the current cell past the 16 graph rows plus one gap row, so the table
                ' starts below the graph. Without a best fit no space is reserved.
                ReportSheet.AddSeparatorRows(17)
            End If
            ' Sorting by the default statistic fixes the left-to-right column order of the table.
            ' The graph's best fit was chosen earlier by the selector statistic.
            p_FitResults.Sort(p_FitResults.DefaultFitStatistic, True)
            Dim TableRange As Excel.Range = CreateFitResultsTable(p_FitResults, ReportSheet.CurrentCell)
            With TableRange
                Dim TopRow As Excel.Range = .Rows(1)
                Dim LeftCol As Excel.Range = .Columns(1)
                ' All rows below the header row, used for hairline inner borders and the interior
                ' theme.
                Dim InteriorRange As Excel.Range = XLRange.Offset(XLRange.Resize(TableRange, TableRange.Rows.Count - 1), 1, 0)
                .ColumnWidth = 20
                .Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlMedium
                .Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = Excel.XlBorderWeight.xlMedium
                .Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlMedium
                .Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlMedium
                .HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                InteriorRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline
                InteriorRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                ExcelReportThemes.ApplyThemeToTableTopHeader(TopRow, InsideBorderType.Vertical)
                ExcelReportThemes.ApplyThemeToTableLeftHeader(LeftCol, InsideBorderType.Horizontal)
                ExcelReportThemes.ApplyThemeToTableInterior(InteriorRange, InsideBorderType.HorizontalAndVertical)

                ' A row holding exactly one constant cell, such as a section header row with only
                ' its label in column 1, is merged across the table so the label can span the full
                ' width.
                For Each RangeRow As Excel.Range In .Rows
                    Dim FirstCell As Excel.Range = XLRange.SpecialCells(RangeRow, Excel.XlCellType.xlCellTypeConstants, Nothing)
                    If FirstCell IsNot Nothing AndAlso FirstCell.Count = 1 Then RangeRow.Merge()
                Next
            End With
            ReportSheet.ApplyStandardFont(TableRange)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Shared layout for the summary and correlation tables: 9-point font, hairline inner borders,
    ''' a double-lined and themed header row, a left-aligned first column, a themed interior and a
    ''' darker bottom border. p_ApplyHeaderColorToFirstColumn themes column 1 as a header as well,
    ''' which the correlation matrix needs for its name column.
    ''' </summary>
    Private Sub ApplyStandardTableFormatting(p_ReportWorksheet As ExcelReportWorksheet, p_Range As Excel.Range, p_ApplyHeaderColorToFirstColumn As Boolean, p_TableType As TableType)
        With p_Range
            .Font.Size = 9
            .Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline
            .Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline
        End With
        Dim HeaderRow As Excel.Range = p_Range.Rows(1)
        With HeaderRow
            .Borders(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlDouble
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter
            ExcelReportThemes.ApplyThemeToTableTopHeader(HeaderRow, InsideBorderType.Vertical, p_TableType)
        End With
        Dim FirstColumn As Excel.Range = p_Range.Columns(1)
        With FirstColumn
            .HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
            If p_ApplyHeaderColorToFirstColumn Then ExcelReportThemes.ApplyThemeToTableLeftHeader(FirstColumn, InsideBorderType.Horizontal, p_TableType)
        End With
        ' The interior excludes the header row and the first column. Example: a 12 by 5 table
        ' gives an 11 by 4 block starting at cell (2, 2).
        Dim InteriorRange As Excel.Range = p_Range.Resize(p_Range.Rows.Count - 1, p_Range.Columns.Count - 1).Offset(1, 1)
        ExcelReportThemes.ApplyThemeToTableInterior(InteriorRange, InsideBorderType.Horizontal, p_TableType)

        ' Applied last so that the darker bottom edge is not overwritten by the themes applied
        ' before it.
        ExcelReportThemes.ApplyThemeToBorder(p_Range, ThemeItem.TableDarkerBorder, Excel.XlBordersIndex.xlEdgeBottom)
    End Sub

    ''' <summary>
    ''' Writes the row label into the first cell and applies p_Alignment to the block that begins
    ''' one column to its right. An optional thin top divider can be added, and any positive
    ''' p_RowHeight changes the row height.
    ''' </summary>
    Private Sub ConfigureTableRow(p_RowRange As Excel.Range, p_Name As String, p_Alignment As Excel.XlHAlign, Optional p_AddTopDivider As Boolean = False, Optional p_RowHeight As Double = -1)
        XLRange.Cell(p_RowRange, 1).Value = p_Name
        p_RowRange.Offset(0, 1).Resize(p_RowRange.Columns.Count, ).HorizontalAlignment = p_Alignment
        If p_AddTopDivider Then p_RowRange.Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlThin
        If p_RowHeight > 0 Then p_RowRange.EntireRow.RowHeight = 60
    End Sub

    ''' <summary>
    ''' Builds a fit comparison graph for a single fit and places it as an Excel shape over
    ''' p_DestRange. p_Thumbnail is True for the summary cell and False for the detail sheet. Any
    ''' exception makes the function return Nothing and leaves the destination without a graph.
    ''' </summary>
    Private Function CreateGraph(p_FitResult As FitResult, p_DestRange As Excel.Range, p_Thumbnail As Boolean) As Excel.Shape
        Dim Graph As DT.Graphing.Graph = Nothing
        Try
            Graph = Graphs.FitComparisonGraph(m_Context, p_FitResult.FitInput, {p_FitResult}, True)
            Graph.Title.AutomaticMainText = m_StringServer.ResourceString("RowHeader_BestFit", EnumText.FitStatistic(m_Context, m_FitDefinition.BestFitSelectorStatistic, FitStatisticDescriptionFormat.Abbreviation, False))
            Graph.Delimiters.Visible = False
            Graph.Legend.Visible = False    '+added this, as the legend does not add much
            ' The graph is only needed while the shape is built; the Finally block disposes it
            ' whether creation succeeded or failed.
            Return Graphs.MakeExcelShapeContainingGraph(m_Context, p_DestRange, Graph, p_Thumbnail)
        Catch ex As Exception
            Return Nothing
        Finally
            If Graph IsNot Nothing Then
                Graph.Dispose()
                Graph = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Maps a row key from CreateFitResultsTable to the cell value for one fit, or returns Nothing
    ''' so the cell stays empty. Fixed keys are matched directly. Keys that combine a section name
    ''' and a suffix fall to Case Else, which removes p_ParentName and reads the remainder as a
    ''' probability or a bin field.
    ''' </summary>
    Private Function GetFieldValue(p_FitResult As FitResult, p_FieldName As String, Optional p_ParentName As String = Nothing) As Object
        Dim Value As Object = Nothing
        ' The parameter count guards every indexed parameter lookup below, since fits with fewer
        ' parameters get empty cells in the higher-numbered parameter rows.
        Dim NumFitParameters = p_FitResult.Parameters.Count
        Dim Formatter As DistributionNumberFormatter = p_FitResult.NumberFormatter
        Select Case p_FieldName
            Case "Name"
                Value = p_FitResult.FitName
            ' No table value is produced for "Graph"; graphs are placed as shapes, not as cell
            ' values.
            Case "Graph"
                'nothing
            Case "Function"
                Value = If(p_FitResult.ValidFit, p_FitResult.DisplayFunction, p_FitResult.InvalidFitDescription)
            Case "Method"
                Value = EnumText.FitEstimationMethod(p_FitResult.Context, p_FitResult.EstimationMethod)
            ' The key minus "Rank" must parse as a FitStatistic. Example: "RankChiSq" becomes
            ' ChiSq.
            Case "RankAIC", "RankBIC", "RankAvLogL", "RankChiSq", "RankKolmogorovSmirnov", "RankAndersonDarling"
                Dim Stat As FitStatistic = FitStatistic.None
                If [Enum].TryParse(p_FieldName.Replace("Rank", ""), Stat) Then
                    Dim TieExists As Boolean
                    Dim Rank = p_FitResult.TestStatisticRank(Stat, TieExists)
                    ' A rank of 0 or less leaves the cell empty. A rank shared with another fit
                    ' uses the tie wording.
                    If Rank > 0 Then Value = If(TieExists, m_StringServer.ResourceString("MiscText_RankWithTie", Rank.ToString("N0")), m_StringServer.ResourceString("MiscText_RankWithoutTie", Rank.ToString("N0")))
                End If
            ' Each key here is the exact name of a DistributionStatistic member, so TryParse maps
            ' it directly. A fit without a number formatter shows N/A text.
            Case "Minimum", "Maximum", "Mean", "Mode", "Median", "StdDeviation", "Skewness", "Kurtosis"
                Dim Stat As DistributionStatistic
                If [Enum].TryParse(p_FieldName, Stat) Then
                    If Formatter IsNot Nothing Then
                        Dim Statistic As FitLib.Statistic = p_FitResult.Statistic(Stat)
                        Value = Formatter.FormatStatistic(Statistic, Stat)
                    Else
                        Value = m_Context.ExcelLocalization.NAErrorText
                    End If
                End If
            Case "NumEstParams"
                Value = NumFitParameters
            Case "FittedParam1", "FittedParam2", "FittedParam3", "FittedParam4"
                ' The trailing digit gives the 0-based parameter index. Example: "FittedParam2"
                ' gives index 1, which is empty for a one-parameter fit.
                Dim index = CInt(p_FieldName.Last.ToString) - 1
                If NumFitParameters > 0 And index < NumFitParameters Then
                    Value = p_FitResult.Parameters(index).Name
                End If
            Case "FittedValue1", "FittedValue2", "FittedValue3", "FittedValue4"
                Dim index = CInt(p_FieldName.Last.ToString) - 1
                If NumFitParameters > 0 And index < NumFitParameters Then
                    Dim FitValue = p_FitResult.Parameters(index).FitValue
                    Value = Formatter.FormatDistributedValue(FitValue)
                End If
            Case "CILowerLimit1", "CILowerLimit2", "CILowerLimit3", "CILowerLimit4"
                Dim index = CInt(p_FieldName.Last.ToString) - 1
                If NumFitParameters > 0 And index < NumFitParameters Then
                    Value = Formatter.FormatDistributedValue(p_FitResult.Parameters(index).ConfidenceLowerLimit)
                End If
            Case "CIUpperLimit1", "CIUpperLimit2", "CIUpperLimit3", "CIUpperLimit4"
                Dim index = CInt(p_FieldName.Last.ToString) - 1
                If NumFitParameters > 0 And index < NumFitParameters Then
                    Value = Formatter.FormatDistributedValue(p_FitResult.Parameters(index).ConfidenceUpperLimit)
                End If
            Case "CIWidth1", "CIWidth2", "CIWidth3", "CIWidth4"
                Dim index = CInt(p_FieldName.Last.ToString) - 1
                If NumFitParameters > 0 And index < NumFitParameters Then
                    Value = Formatter.FormatDistributedValue(p_FitResult.Parameters(index).ConfidenceIntervalWidth, True, True)
                End If
            ' The criteria and test-statistic keys match by exact name. The "Criteria" parent name
            ' passed by the caller is not needed here because these keys never reach Case Else.
            Case "CriteriaAIC", "CriteriaBIC", "CriteriaAvLogL"
                Dim Stat As FitStatistic = FitStatistic.None
                If [Enum].TryParse(p_FieldName.Replace("Criteria", ""), Stat) Then
                    Dim FitTestStat As FitTestStatistic = p_FitResult.TestStatistic(Stat)
                    If FitTestStat IsNot Nothing Then Value = Formatter.FormatDistributedValue(FitTestStat.TestValue)
                End If
            Case "TestStatisticChiSq", "TestStatisticAndersonDarling", "TestStatisticKolmogorovSmirnov"
                Dim Stat As FitStatistic = FitStatistic.None
                If [Enum].TryParse(p_FieldName.Replace("TestStatistic", ""), Stat) Then
                    Dim FitTestStat As FitTestStatistic = p_FitResult.TestStatistic(Stat)
                    If FitTestStat IsNot Nothing Then Value = Formatter.FormatDistributedValue(FitTestStat.TestValue)
                End If
            Case "TestPValueChiSq", "TestPValueAndersonDarling", "TestPValueKolmogorovSmirnov"
                Dim Stat As FitStatistic = FitStatistic.None
                If [Enum].TryParse(p_FieldName.Replace("TestPValue", ""), Stat) Then
                    Dim FitTestStat As FitTestStatistic = p_FitResult.TestStatistic(Stat)
                    If FitTestStat IsNot Nothing Then Value = Formatter.FormatDistributedValue(FitTestStat.PValue)
                End If
            ' Example: key "Percentiles0.05" with parent "Percentiles" leaves suffix "0.05", which
            ' is numeric and is read as a probability. Key "BinningFit3" with parent "Binning"
            ' leaves "Fit3", which is a bin field.
            Case Else
                Dim ParameterSuffix As String = p_FieldName.Replace(p_ParentName, "")
                If IsNumeric(ParameterSuffix) Then
                    Dim Probability As Double = CDbl(ParameterSuffix)
                    If Not Double.IsNaN(Probability) Then
                        Select Case p_ParentName
                            Case "Percentiles"
                                Dim Quantile = p_FitResult.PToX(Probability)
                                If Double.IsNaN(Quantile) Then
                                    Value = m_Context.ExcelLocalization.NAErrorText
                                Else
                                    Value = Formatter.FormatDistributedValue(Quantile)
                                End If
                            ' Critical value keys are a section name plus a probability. Example:
                            ' "AndersonDarling0.05" with that parent gives the critical value at
                            ' 0.05.
                            Case "ChiSq", "AndersonDarling", "KolmogorovSmirnov"
                                Dim Stat As FitStatistic = FitStatistic.None
                                If [Enum].TryParse(p_ParentName, Stat) Then
                                    Dim FitTestStat As FitTestStatistic = p_FitResult.TestStatistic(Stat)
                                    If FitTestStat IsNot Nothing Then Value = Formatter.FormatDistributedValue(FitTestStat.CriticalValue(Probability))
                                End If
                        End Select
                    End If
                ElseIf ParameterSuffix.StartsWith("Minimum") Then
                    ' The digit after the field name is a 1-based bin number. Example: "Minimum1"
                    ' reads the lower bound of the first chi-square bin, bin index 0.
                    Dim Index = CInt(ParameterSuffix.Replace("Minimum", "")) - 1
                    Value = Formatter.FormatDistributedValue(p_FitResult.ChiSqBinInformation(Index).BinMinimum)
                ElseIf ParameterSuffix.StartsWith("Maximum") Then
                    Dim Index = CInt(ParameterSuffix.Replace("Maximum", "")) - 1
                    Value = Formatter.FormatDistributedValue(p_FitResult.ChiSqBinInformation(Index).BinMaximum)
                ElseIf ParameterSuffix.StartsWith("Input") Then
                    Dim Index = CInt(ParameterSuffix.Replace("Input", "")) - 1
                    Value = Formatter.FormatDistributedValue(p_FitResult.ChiSqBinInformation(Index).InputOccupation)
                ElseIf ParameterSuffix.StartsWith("Fit") Then
                    Dim Index = CInt(ParameterSuffix.Replace("Fit", "")) - 1
                    Value = Formatter.FormatDistributedValue(p_FitResult.ChiSqBinInformation(Index).FitOccupation)
                End If
        End Select
        Return Value
    End Function

    ''' <summary>
    ''' Builds the whole detail comparison table in one Object array and writes it to the sheet with
    ''' a single assignment. Column 0 holds the labels and columns 1 to CountValid hold the first
    ''' CountValid fits of the collection in its current order. Rows are grouped into general,
    ''' ranking, parameter, statistic, percentile, criteria, binning and per-test sections.
    ''' </summary>
    Private Function CreateFitResultsTable(p_FitResults As FitResultCollection, p_OutputCell As Excel.Range) As Excel.Range
        '+Statics
        Dim ConfidenceNote = FormatUtil.FormatDistributedValue(p_FitResults.BootstrapConfidenceLevel, 0, NumberFormatCategory.Percentage, m_Context.Language, True, "$", False)
        ' In each pair, Item1 is the key passed to GetFieldValue and Item2 is the row label.
        ' ConfidenceNote is the bootstrap confidence level shown as a whole percentage inside the
        ' confidence-limit labels.
        Dim GeneralStatsToReport As Tuple(Of String, String)() = {Tuple.Create("Name", m_StringServer.ResourceString("RowHeader_Name")),
                                                                  Tuple.Create("Function", m_StringServer.ResourceString("RowHeader_Function")),
                                                                  Tuple.Create("Method", m_StringServer.ResourceString("RowHeader_Method"))}
        Dim RankingStatsToReport As Tuple(Of String, String)() = {Tuple.Create("RankAIC", m_StringServer.ResourceString("RowHeader_RankAIC")),
                                                                  Tuple.Create("RankBIC", m_StringServer.ResourceString("RowHeader_RankBIC")),
                                                                  Tuple.Create("RankAvLogL", m_StringServer.ResourceString("RowHeader_RankAvLogL")),
                                                                  Tuple.Create("RankChiSq", m_StringServer.ResourceString("RowHeader_RankChiSq")),
                                                                  Tuple.Create("RankKolmogorovSmirnov", m_StringServer.ResourceString("RowHeader_RankKolmogorovSmirnov")),
                                                                  Tuple.Create("RankAndersonDarling", m_StringServer.ResourceString("RowHeader_RankAndersonDarling"))}
        ' Keys and labels containing {0} are templates filled in with the parameter number.
        ' Example: "CILowerLimit{0}" becomes "CILowerLimit2" for the second parameter.
        Dim ParamsToReport As Tuple(Of String, String)() = {Tuple.Create("NumEstParams", m_StringServer.ResourceString("RowHeader_NumEstParams")),
                                                            Tuple.Create("FittedParam{0}", m_StringServer.ResourceString("RowHeader_FittedParamX", "{0}")),
                                                            Tuple.Create("FittedValue{0}", m_StringServer.ResourceString("RowHeader_FittedValue")),
                                                            Tuple.Create("CILowerLimit{0}", m_StringServer.ResourceString("RowHeader_CILowerLimitX", ConfidenceNote)),
                                                            Tuple.Create("CIUpperLimit{0}", m_StringServer.ResourceString("RowHeader_CIUpperLimitX", ConfidenceNote)),
                                                            Tuple.Create("CIWidth{0}", m_StringServer.ResourceString("RowHeader_CIWidth"))}
        Dim StatsToReport As Tuple(Of String, String)() = {Tuple.Create("Minimum", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Minimum)),
                                                           Tuple.Create("Maximum", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Maximum)),
                                                           Tuple.Create("Mean", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Mean)),
                                                           Tuple.Create("Mode", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Mode)),
                                                           Tuple.Create("Median", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Median)),
                                                           Tuple.Create("StdDeviation", EnumText.DistributionStatistic(m_Context, DistributionStatistic.StdDeviation)),
                                                           Tuple.Create("Skewness", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Skewness)),
                                                           Tuple.Create("Kurtosis", EnumText.DistributionStatistic(m_Context, DistributionStatistic.Kurtosis))}

        Dim TestStatCriteriaToReport As Tuple(Of String, String)() = {Tuple.Create("CriteriaAIC", m_StringServer.ResourceString("RowHeader_CriteriaAIC")),
                                                                      Tuple.Create("CriteriaBIC", m_StringServer.ResourceString("RowHeader_CriteriaBIC")),
                                                                      Tuple.Create("CriteriaAvLogL", m_StringServer.ResourceString("RowHeader_CriteriaAvLogL"))}

        Dim TestStatsSectionsToReport As Tuple(Of String, String)() = {Tuple.Create("ChiSq", m_StringServer.ResourceString("SectionHeader_ChiSq")),
                                                                      Tuple.Create("AndersonDarling", m_StringServer.ResourceString("SectionHeader_AndersonDarling")),
                                                                      Tuple.Create("KolmogorovSmirnov", m_StringServer.ResourceString("SectionHeader_KolmogorovSmirnov"))}
        Dim TestStatsFieldsToReport As Tuple(Of String, String)() = {Tuple.Create("TestStatistic{0}", m_StringServer.ResourceString("RowHeader_TestStatisticX")),
                                                                     Tuple.Create("TestPValue{0}", m_StringServer.ResourceString("RowHeader_TestPValueX"))}

        ' The key is filled in with the bin number and then stripped of "Binning" by
        ' GetFieldValue. Example: "BinningInput{0}" for bin 4 is looked up as "Input4".
        Dim ChiSqSectionFieldsToReport As Tuple(Of String, String)() = {Tuple.Create("BinningMinimum{0}", m_StringServer.ResourceString("RowHeader_BinningMinimumX", "{0}")),
                                                                        Tuple.Create("BinningMaximum{0}", m_StringServer.ResourceString("RowHeader_BinningMaximumX", "{0}")),
                                                                        Tuple.Create("BinningInput{0}", m_StringServer.ResourceString("RowHeader_BinningInputX", "{0}")),
                                                                        Tuple.Create("BinningFit{0}", m_StringServer.ResourceString("RowHeader_BinningFitX", "{0}"))
                                                                        }


        '+Metrics
        Dim NumColumns = p_FitResults.CountValid
        ' Parameter rows are sized for the fit with the most parameters; fits with fewer
        ' parameters leave those cells empty.
        Dim NumParams = p_FitResults.Max(Function(x) x.Parameters.Count)
        ' The bin count is taken from the best fit by the default statistic, and that bin count is
        ' used for every column of the table.
        Dim NumBins = p_FitResults.BestFit(p_FitResults.DefaultFitStatistic).ChiSqNumBins
        ' The preferred percentiles are sorted ascending, so the percentile rows appear in
        ' increasing order whatever order the preferences hold.
        Dim ExplicitPercentiles() As Double = m_Context.PreferredPercentiles.OrderBy(Function(x) x).ToArray()
        ' Reversed, the critical-value rows run from 0.75 down to 0.001 in every test section.
        Dim ExtraPercentiles As IEnumerable(Of Double) = New Double() {0.001, 0.005, 0.01, 0.025, 0.05, 0.1, 0.15, 0.25, 0.5, 0.75}.Reverse

        ' The note appended to the parameter and test section headers says whether bootstrapping
        ' was used and, when it was, how many resamples it took.
        Dim BootstrapNote As String = If(p_FitResults.BootstrapEnabled = False, m_StringServer.ResourceString("MiscText_BootstrapDisabledNote"), m_StringServer.ResourceString("MiscText_BootstrapEnabledNote", p_FitResults.BootstrapNumResamples.ToString("N0")))
        ' The 9 covers the section header rows: six single sections plus one for each of the three
        ' tests. Parameter rows count 6 per parameter minus the repeated NumEstParams rows, which
        ' is 5N + 1. Example: 2 parameters, 5 percentiles and 10 bins give 9+3+6+11+8+5+3+36+40 =
        ' 121 rows.
        Dim NumRows = 9 + GeneralStatsToReport.Length + RankingStatsToReport.Length +
                          (ParamsToReport.Length * NumParams - (NumParams - 1)) +
                          StatsToReport.Length + ExplicitPercentiles.Length + TestStatCriteriaToReport.Length +
                           TestStatsSectionsToReport.Length * (TestStatsFieldsToReport.Length + ExtraPercentiles.Count) +
                           ChiSqSectionFieldsToReport.Length * NumBins
        ' One extra column for the row labels.
        Dim NumCols = NumColumns + 1

        '+Build the output range
        Dim TotalRange As Excel.Range = XLRange.Resize(p_OutputCell, NumRows, NumCols)
        ' Filling a local array and assigning it once avoids a separate Excel call for every cell.
        ' Entries left as Nothing become empty cells.
        Dim TableOutput(NumRows - 1, NumCols - 1) As Object
        Dim RowNum = 0

        ' Every section loop advances RowNum once per written row; the total must match NumRows or
        ' the array index goes out of range.
        For Each ElementToReport In GeneralStatsToReport
            TableOutput(RowNum, 0) = ElementToReport.Item2
            For Colnum As Integer = 1 To NumColumns
                TableOutput(RowNum, Colnum) = GetFieldValue(p_FitResults(Colnum - 1), ElementToReport.Item1)
            Next
            RowNum += 1
        Next

        '+Rankings
        TableOutput(RowNum, 0) = m_StringServer.ResourceString("SectionHeader_Ranking", NumColumns.ToString("N0"))
        RowNum += 1

        ' Rank rows read the rank of each fit's test statistic among the fits, in the wording
        ' GetFieldValue produces.
        For Each ElementToReport In RankingStatsToReport
            TableOutput(RowNum, 0) = ElementToReport.Item2
            For Colnum As Integer = 1 To NumColumns
                TableOutput(RowNum, Colnum) = GetFieldValue(p_FitResults(Colnum - 1), ElementToReport.Item1)
            Next
            RowNum += 1
        Next

        '+Parameters
        TableOutput(RowNum, 0) = $"{m_StringServer.ResourceString("SectionHeader_Parameters")} - {BootstrapNote}"
        ' Parameter rows are grouped by parameter number, and inside each group the ParamsToReport
        ' order applies.
        RowNum += 1
        For ParamNumber As Integer = 1 To NumParams
            For Each ElementToReport In ParamsToReport
                ' The parameter count row is written only in the first group, which is why NumRows
                ' subtracts NumParams - 1 rows.
                If ParamNumber > 1 And ElementToReport.Item1 = "NumEstParams" Then
                    'Just do nothing if there is more than one parameter.
                Else
                    ' Example: for parameter 3, a label template holding {0} becomes its text with
                    ' 3 filled in.
                    TableOutput(RowNum, 0) = String.Format(ElementToReport.Item2, ParamNumber)
                    For Colnum As Integer = 1 To NumColumns
                        TableOutput(RowNum, Colnum) = GetFieldValue(p_FitResults(Colnum - 1), String.Format(ElementToReport.Item1, ParamNumber))

                    Next
                    RowNum += 1
                End If
            Next
        Next

        '+Statistics
        TableOutput(RowNum, 0) = m_StringServer.ResourceString("SectionHeader_Statistics")   'Computed Statistics"
        RowNum += 1

        For Each ElementToReport In StatsToReport
            TableOutput(RowNum, 0) = ElementToReport.Item2
            For Colnum As Integer = 1 To NumColumns
                TableOutput(RowNum, Colnum) = GetFieldValue(p_FitResults(Colnum - 1), ElementToReport.Item1)
            Next
            RowNum += 1
        Next

        '+Percentiles
        TableOutput(RowNum, 0) = m_StringServer.ResourceString("SectionHeader_Percentiles")   'Computed Percentiles"
        RowNum += 1

        ' Percentile.ToString forms both the key suffix and, through GetFieldValue, the
        ' probability passed to PToX. Example: 0.95 gives key "Percentiles0.95".
        For Each Percentile As Double In ExplicitPercentiles
            Dim PercentileText As String = Percentile.ToString
            Dim PercentileLabel = FormatUtil.FormatPercentileLabel(Percentile, m_Context.Preferences.CumulativeDescendingPercentiles)
            Dim PercentileField = $"Percentiles{PercentileText}"
            TableOutput(RowNum, 0) = PercentileLabel
            For Colnum As Integer = 1 To NumColumns
                TableOutput(RowNum, Colnum) = GetFieldValue(p_FitResults(Colnum - 1), PercentileField, "Percentiles")
            Next
            RowNum += 1
        Next

        '+Criteria
        TableOutput(RowNum, 0) = m_StringServer.ResourceString("SectionHeader_Criteria")  '"Goodness of Fit Criteria"
        RowNum += 1

        ' These keys match GetFieldValue cases directly, so the raw AIC, BIC and average
        ' log-likelihood values are returned.
        For Each ElementToReport In TestStatCriteriaToReport
            TableOutput(RowNum, 0) = ElementToReport.Item2
            For Colnum As Integer = 1 To NumColumns
                TableOutput(RowNum, Colnum) = GetFieldValue(p_FitResults(Colnum - 1), ElementToReport.Item1, "Criteria")
            Next
            RowNum += 1
        Next

        '+Binning
        'iterate over the number of bins
        TableOutput(RowNum, 0) = m_StringServer.ResourceString("SectionHeader_Binning")   'Chi-Square Binning Options
        RowNum += 1

        ' Bins form the outer loop, so the four rows for bin 1 come before the four rows for bin
        ' 2.
        For BinNum As Integer = 1 To NumBins
            For Each ElementToReport In ChiSqSectionFieldsToReport
                ' Example: bin 2 with "BinningMaximum{0}" gives "BinningMaximum2", which
                ' GetFieldValue reduces to "Maximum2", the upper bound of the second bin.
                Dim SearchParamName As String = String.Format(ElementToReport.Item1, BinNum)
                TableOutput(RowNum, 0) = String.Format(ElementToReport.Item2, BinNum)
                For Colnum = 1 To NumColumns
                    TableOutput(RowNum, Colnum) = GetFieldValue(p_FitResults(Colnum - 1), SearchParamName, "Binning")
                Next
                RowNum += 1
            Next
        Next


        '+Test Statistics
        For Each ElementTypeToReport In TestStatsSectionsToReport
            ' Each test gets its own header row, followed by a test statistic row, a p-value row
            ' and ten critical value rows.
            TableOutput(RowNum, 0) = $"{ElementTypeToReport.Item2} - {BootstrapNote}"
            RowNum += 1
            For Each ElementToReport In TestStatsFieldsToReport
                ' Example: "TestPValue{0}" with "KolmogorovSmirnov" gives
                ' "TestPValueKolmogorovSmirnov", which GetFieldValue matches by name.
                Dim SearchParamName As String = String.Format(ElementToReport.Item1, ElementTypeToReport.Item1)
                TableOutput(RowNum, 0) = ElementToReport.Item2
                For Colnum = 1 To NumColumns
                    TableOutput(RowNum, Colnum) = GetFieldValue(p_FitResults(Colnum - 1), SearchParamName, ElementTypeToReport.Item1)
                Next
                RowNum += 1
            Next

            '+Special Values...using a loop by using the pre-defined test statistic critical values...
            For Each ProbabilityToReport In ExtraPercentiles
                ' The test name followed by the probability. Example: "ChiSq" and 0.1 give
                ' "ChiSq0.1", whose numeric suffix is read as the probability for CriticalValue.
                Dim SearchParamName As String = ElementTypeToReport.Item1 & ProbabilityToReport
                TableOutput(RowNum, 0) = m_StringServer.ResourceString("RowHeader_CriticalValueX", ProbabilityToReport.ToString)
                For Colnum As Integer = 1 To NumColumns
                    TableOutput(RowNum, Colnum) = GetFieldValue(p_FitResults(Colnum - 1), SearchParamName, ElementTypeToReport.Item1)
                Next
                RowNum += 1
            Next

        Next

        With TotalRange
            ' Text format is set before the values are assigned, so Excel stores each string as
            ' written instead of parsing it as a date or number. XLRange.ConvertNumberStoredAsText
            ' then runs on the same range after the values are written.
            .NumberFormatLocal = "@"
            .Value2 = TableOutput
            XLRange.ConvertNumberStoredAsText(m_Context, TotalRange)
        End With
        Return TotalRange
    End Function

End Class
