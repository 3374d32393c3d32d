Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting

Partial Public Class TSBatchReport
    Private m_ReportWorkbook As DT.Reporting.ExcelReportWorkbook
    Private m_Context As RiskContext

    ''' <summary>
    ''' Width applied to every column of the main report and of each detail table, so thumbnails and
    ''' table columns line up.
    ''' </summary>
    Private Const STANDARD_REPORT_COLUMN_WIDTH As Double = 20
    Private Const GRAPH_WIDTH_TO_HEIGHT As Double = 1.732     ' Report graphs (thumbnails) are this many times wider than they are tall
    ''' <summary>
    ''' The detail graph covers 16 rows at this height, giving a 240-point tall area.
    ''' </summary>
    Private Const LARGE_GRAPH_ROW_HEIGHT As Double = 15.0R

    Private m_StringServer As DT.Core.StringServer
    Private m_Settings As TSFittingSetup
    Private m_NumberOfSeries As Integer
    Private m_StartIndex As Integer
    Private m_EndIndex As Integer
    Private m_Names() As String
    Private m_GraphTitle As String
    Private m_ReportWorkbookWindowState As XlWindowState?
    Private m_AnchorCell As Microsoft.Office.Interop.Excel.Range                      ' Top-left cell of report
    Private m_MainReportRange As Microsoft.Office.Interop.Excel.Range
    Private m_CorrelationMatrixRange As Microsoft.Office.Interop.Excel.Range
    Private m_EntireRange As Microsoft.Office.Interop.Excel.Range
    Private m_MainReportHeight As Integer
    Private m_EntireRangeHeight As Integer
    Private m_EntireRangeWidth As Integer
    Private m_MainFieldName As Integer                                         ' Row or column before fit statistic, -1 to exclude
    Private m_MainFieldRange As Integer                                        ' Current range expression for this variable
    Private m_MainFieldBestFit As Integer                                      ' Plain English text describing the best fit
    Private m_MainFieldFitStatistic As Integer                           ' Best fit statistic
    Private m_MainFieldGraph As Integer                                 ' Graph thumbnail
    Private m_MainFieldFunction As Integer                                    ' There will be as many rows or columns as there are data rows or columns
    Private m_MainFieldFunctionLength As Integer
    ' Fields on the detailed sheet
    Private m_DetailedFieldModel As Integer = 0
    Private m_DetailedFieldFunction As Integer = 1
    Private m_DetailedFieldTransformAuto As Integer = 2
    Private m_DetailedFieldTransformFunction As Integer = 3
    Private m_DetailedFieldTransformShift As Integer = 4
    Private m_DetailedFieldTransformDetrend As Integer = 5
    Private m_DetailedFieldTransformDeseasonalize As Integer = 6
    Private m_DetailedFieldTransformPeriod As Integer = 7
    Private m_DetailedFieldAICRank As Integer = 8
    Private m_DetailedFieldAICValue As Integer = 9
    Private m_DetailedFieldBICRank As Integer = 10
    Private m_DetailedFieldBICValue As Integer = 11
    Private m_DetailedFieldNumParameters As Integer = 12
    Private m_DetailedFieldListParameters As Integer = 13
    ''' <summary>
    ''' Twelve rows hold six parameter name/value pairs, so a model can list at most six parameters.
    ''' </summary>
    Private m_DetailedFieldListParametersLength As Integer = 12
    ''' <summary>
    ''' Thirteen fixed fields (rows 0 to 12) plus the twelve parameter rows give the 25 rows of the
    ''' detail table.
    ''' </summary>
    Private m_DetailedReportHeight As Integer = 25

    Friend Sub New(ByVal p_Context As RiskContext, ByVal p_Settings As TSFittingSetup, ByVal p_Num As Integer, p_StartIndex As Integer, p_EndIndex As Integer)
        m_Context = p_Context

        m_StringServer = p_Context.CreateStringServer(DT.Core.LocalizedStringCategory.TimeSeries, "TimeSeries_BatchReport")

        m_Settings = p_Settings
        m_NumberOfSeries = p_Num
        m_StartIndex = p_StartIndex
        m_EndIndex = p_EndIndex

        ' Indexed by the 0-based series index given to the WriteMainReport methods;
        ' WriteCorrelations reads the names back from here.
        ReDim m_Names(0 To p_Num - 1)

        ' Determine the number of rows in the main batch report. The first field is the name,
        ' which is always present. The second has the wording depending on what's actually
        ' being done by the batch. Its name goes into the header field, and the expression will
        ' go into the rows. It's only absent if there are no functions at risk specified.
        If m_Settings.ReportPlacement = TSFittingSetup.ReportPlacementEnum.AfterLastUsedColumn _
          OrElse m_Settings.ReportPlacement = TSFittingSetup.ReportPlacementEnum.QueryForStaringCell Then
            ' This version of the report does not include a full set of stats or graphs - just the formulae.
            m_MainFieldName = 0
            ' Compact layout for in-place placements: a name row, then one forecast row per
            ' period. With ForecastLength 12 the main report is 13 rows high.
            m_MainFieldFunction = m_MainFieldName + 1
            m_MainFieldFunctionLength = m_Settings.ForecastLength
            m_MainReportHeight = m_MainFieldFunction + m_MainFieldFunctionLength

            ' A field offset of -1 drops that row; every writer tests for >= 0 before using an
            ' offset.
            m_MainFieldRange = -1
            m_MainFieldBestFit = -1
            m_MainFieldFitStatistic = -1
            m_MainFieldGraph = -1

        Else
            ' Standard report, with full summary and graphs
            m_MainFieldName = 0
            ' Row order is name, range, best fit, statistic, graph, then the forecast rows. With
            ' ForecastLength 12 the main report is 17 rows high.
            m_MainFieldRange = m_MainFieldName + 1
            m_MainFieldBestFit = m_MainFieldRange + 1
            m_MainFieldFitStatistic = m_MainFieldBestFit + 1
            m_MainFieldGraph = m_MainFieldFitStatistic + 1
            m_MainFieldFunction = m_MainFieldGraph + 1
            m_MainFieldFunctionLength = m_Settings.ForecastLength
            m_MainReportHeight = m_MainFieldFunction + m_MainFieldFunctionLength
        End If
        If m_Settings.ReportIncludesCorrelations Then
            ' The correlation table starts one row below the main report and has a header row plus
            ' one row per series. With a main height of 17 and 3 series this gives 17 + 2 + 3 = 22
            ' rows.
            m_EntireRangeHeight = m_MainReportHeight _
              + 2 _
              + m_NumberOfSeries
        Else
            m_EntireRangeHeight = m_MainReportHeight
        End If
        ' One header column plus one column per series.
        m_EntireRangeWidth = 1 + m_NumberOfSeries

        ' Used both as the best-fit row header and as the graph title, and it includes the fit
        ' statistic name.
        m_GraphTitle = m_StringServer.ResourceString("RowHeader_BestFit", m_Settings.FitStatisticType.ToString, Nothing, Nothing)
    End Sub

    Friend Function GetDestinationWorksheet() As Excel.Worksheet
        Return m_AnchorCell.Worksheet
    End Function

    Friend Function GetCorrelationMatrixRange() As Excel.Range
        ' The user might specify an alternate correlation matrix, save it in m_CorrelationMatrixRange
        '  and return this property from it. If not they get this one, which will be written by the batch.
        Return XLRange.Offset(XLRange.Resize(m_CorrelationMatrixRange, m_NumberOfSeries, m_NumberOfSeries), 1, 1)
    End Function

    Friend Function StartReport() As Boolean
        ' Request range if required and put in framework
        ' Check if protected
        ' If placed on new worksheet we already have the workbook and have disabled screen updating

        If Not ValidateIfProtectedWorkbook() Then Return False

        ' Set up report workbook if required
        If m_Settings.ReportPlacement = TSFittingSetup.ReportPlacementEnum.NewWorkbook Then
            ' A new workbook is kept minimized while the report is built, and its window state is
            ' saved so FinishReport can restore it.
            m_ReportWorkbook = New DT.Reporting.ExcelReportWorkbook(m_Context, Nothing, False)
            m_ReportWorkbookWindowState = m_ReportWorkbook.ExcelWorkbook.Windows(1).WindowState
            m_ReportWorkbook.ExcelWorkbook.Windows(1).WindowState = XlWindowState.xlMinimized
        ElseIf m_Settings.ReportIncludesDetailWorksheets _
          OrElse m_Settings.ReportPlacement = TSFittingSetup.ReportPlacementEnum.ActiveWorkbook _
          OrElse m_Settings.ReportPlacement = TSFittingSetup.ReportPlacementEnum.AfterLastUsedColumn Then
            ' If placing the report after the last column we'll need the workbook set up early
            m_ReportWorkbook = New DT.Reporting.ExcelReportWorkbook(m_Context, m_Context.ExcelApplication.ActiveWorkbook, False)
        Else
            ' We will set up the report workbook later (if at all)
        End If

        If PrepareMainReportArea() Then
            Return True
        Else
            Return False ' PrepareMainReportArea() already warned the user
        End If
    End Function

    ''' <summary>
    ''' Returns False after telling the user when the report would need a new sheet in a workbook
    ''' whose structure is protected.
    ''' </summary>
    Private Function ValidateIfProtectedWorkbook() As Boolean
        Select Case m_Settings.ReportPlacement
            Case TSFittingSetup.ReportPlacementEnum.NewWorkbook
                ' We create a new workbook
                Return True
            Case TSFittingSetup.ReportPlacementEnum.QueryForStaringCell, TSFittingSetup.ReportPlacementEnum.ActiveWorkbook
                ' If there's no report detail sheet (all summary in the main workbook), it's OK, we just check
                ' the protected structure status if we need to put a sheet there
                If Not m_Settings.ReportIncludesDetailWorksheets Then Return True
        End Select
        ' AfterLastUsedColumn always gets here, and so do the other two placements when detail
        ' sheets are requested, because adding sheets needs an unprotected structure.
        If m_Context.ExcelApplication.ActiveWorkbook.ProtectStructure Then
            m_Context.DisplayAppMessage(m_StringServer.ResourceString("Message_ProtectedWorkbook", Nothing, Nothing, Nothing), False, Nothing)
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Works out the report area, clears it, formats it and writes the row headers; it returns
    ''' False if no usable area was found.
    ''' </summary>
    Private Function PrepareMainReportArea() As Boolean
        If Not GetRangeForReport() Then Return False
        ' Formatting
        ' Column widths
        m_EntireRange.ColumnWidth = STANDARD_REPORT_COLUMN_WIDTH
        ' Format the main report header as a table with top (or left) header field
        m_MainReportRange = XLRange.Resize(m_EntireRange, m_MainReportHeight, Integer.MinValue)
        ApplyStandardTableFormatting(m_MainReportRange, False, True, True, True)

        ' The compact layout has no statistic or graph rows, so this formatting is skipped there.
        If m_MainFieldFitStatistic >= 0 Then
            ' Make the fit statistic values show formatting (4 decimal places)
            With XLRange.Offset(XLRange.Resize(m_MainReportRange, 1, m_NumberOfSeries), m_MainFieldFitStatistic, 1)
                .HorizontalAlignment = XlHAlign.xlHAlignRight
                .NumberFormat = "0.0000"
            End With
        End If
        If m_MainFieldGraph >= 0 Then
            With XLRange.Offset(XLRange.Resize(m_MainReportRange, 1, m_NumberOfSeries), m_MainFieldGraph, 1)
                .Borders(XlBordersIndex.xlEdgeTop).Weight = XlBorderWeight.xlMedium
                .Borders(XlBordersIndex.xlEdgeBottom).Weight = XlBorderWeight.xlMedium
            End With
        End If

        MainReportAddFieldNames()

        If m_Settings.ReportIncludesCorrelations Then
            ' Define range for correlation matrix
            ' Add 1 to include a header field
            m_CorrelationMatrixRange = XLRange.Resize(m_EntireRange, m_NumberOfSeries + 1, Integer.MinValue)
            m_CorrelationMatrixRange = XLRange.Offset(m_CorrelationMatrixRange, m_MainReportHeight + 1, 0)
            ApplyStandardTableFormatting(m_CorrelationMatrixRange, True, True, True, True)

            ' For the correlations table we want to bump up the decimal places to 3
            With XLRange.Offset(XLRange.Resize(m_CorrelationMatrixRange, m_NumberOfSeries, m_NumberOfSeries), 1, 1)
                ' This is the same N by N block that GetCorrelationMatrixRange returns.
                .HorizontalAlignment = XlHAlign.xlHAlignRight
                .NumberFormat = "0.000"
            End With
        End If

        Return True
    End Function

    Private Sub MainReportAddFieldNames()
        ' Now put the field names in
        If m_MainFieldName >= 0 Then
            ' Field offsets are 0-based while Cells is 1-based, so 1 is added.
            m_MainReportRange.Cells(1 + m_MainFieldName, 1).Value2 = m_StringServer.ResourceString("RowHeader_Name", Nothing, Nothing, Nothing)
        End If
        If m_MainFieldRange >= 0 Then
            m_MainReportRange.Cells(1 + m_MainFieldRange, 1).Value2 = m_StringServer.ResourceString("RowHeader_Range", Nothing, Nothing, Nothing)
        End If
        If m_MainFieldBestFit >= 0 Then
            m_MainReportRange.Cells(1 + m_MainFieldBestFit, 1).Value2 = m_GraphTitle
        End If
        If m_MainFieldFitStatistic >= 0 Then
            m_MainReportRange.Cells(1 + m_MainFieldFitStatistic, 1).Value2 = m_Settings.FitStatisticType.ToString
        End If
        If m_MainFieldGraph >= 0 Then
            Dim rangeCell As Excel.Range = m_MainReportRange.Cells(1 + m_MainFieldGraph, 1)
            rangeCell.Value2 = m_StringServer.ResourceString("RowHeader_Graph", Nothing, Nothing, Nothing)
            ' Sets the row height from the current column width so each thumbnail cell keeps the
            ' 1.732 width-to-height ratio. A 150-point wide column gives a row about 86.6 points
            ' high.
            rangeCell.RowHeight = Convert.ToDouble(rangeCell.Width) / GRAPH_WIDTH_TO_HEIGHT               ' Changing RowHeight changes the width...
            rangeCell.VerticalAlignment = XlVAlign.xlVAlignTop
        End If
        If m_MainFieldFunction >= 0 Then
            Dim index As Integer = 0
            ' Labels the forecast rows with consecutive period numbers starting at m_StartIndex,
            ' so 5 to 8 writes 5, 6, 7, 8.
            For i As Integer = m_StartIndex To m_EndIndex
                m_MainReportRange.Cells(1 + m_MainFieldFunction + index, 1).Value2 = m_StartIndex + index
                index += 1
            Next
        End If

    End Sub

    ''' <summary>
    ''' Sets m_AnchorCell and m_EntireRange for the chosen placement. It returns False after telling
    ''' the user, or on cancel.
    ''' </summary>
    Private Function GetRangeForReport() As Boolean
        ' The anchor cell was identified earlier - either by the user choice from dialog or
        ' to the right of the auto-detected end of the main worksheet's data
        Select Case m_Settings.ReportPlacement
            Case TSFittingSetup.ReportPlacementEnum.AfterLastUsedColumn
                ' Find last used column on active sheet and anchor cell based on that
                ' If anchor doesn't provide enough space
                ' Warn user and continue wioth dialog
                Dim activeWorksheet As Excel.Worksheet
                Try
                    activeWorksheet = m_Context.ExcelApplication.ActiveSheet
                Catch ex As Exception
                    Throw New Exception("Couldn't find active worksheet.")
                End Try
                ' Check if protected
                If activeWorksheet.ProtectContents AndAlso Not activeWorksheet.ProtectionMode Then
                    ' ProtectionMode True means the protection applies to the user interface only
                    ' and code can still write, so only full protection stops the report.
                    m_Context.DisplayAppMessage(m_StringServer.ResourceString("Message_ProtectedWorkSheet", Nothing, Nothing, Nothing), False, Nothing)
                    Return False
                End If

                Dim lastCol As Integer = FindLastUsedColumn(activeWorksheet)
                Dim colToRight As Integer
                ' An empty sheet puts the report in column A. Otherwise one blank column is left,
                ' so data ending in column 5 puts the anchor in column 7.
                If lastCol = 0 Then
                    colToRight = 1
                Else
                    colToRight = lastCol + 2
                End If
                ' A failing resize is taken to mean the report does not fit to the right of the
                ' data.
                Try
                    m_AnchorCell = activeWorksheet.Cells(1, colToRight)
                    m_EntireRange = XLRange.Resize(m_AnchorCell, m_EntireRangeHeight, m_EntireRangeWidth)
                Catch ex As Exception
                    m_Context.DisplayAppMessage(m_StringServer.ResourceString("Message_NotEnoughSpaceAfterLastColumn", Nothing, Nothing, Nothing), False, Nothing)
                    ' The placement change is made on a new settings object, so the object the
                    ' caller passed in keeps its placement.
                    m_Settings = New TSFittingSetup(m_Settings) ' inherit settings and ranges
                    m_Settings.ReportPlacement = TSFittingSetup.ReportPlacementEnum.ActiveWorkbook
                    If m_ReportWorkbook Is Nothing Then
                        m_ReportWorkbook = New DT.Reporting.ExcelReportWorkbook(m_Context, m_Context.ExcelApplication.ActiveWorkbook, False)
                    Else
                        ' workbook is already set up
                    End If
                    ' The placement is now ActiveWorkbook, so the recursive call goes to Case Else
                    ' and does not come back here.
                    Return GetRangeForReport() ' recurse
                End Try
                Try
                    ' A Clear that fails, for example on part of an array, ends the report instead
                    ' of writing over it.
                    m_EntireRange.Clear()
                Catch ex As Exception
                    m_Context.DisplayAppMessage(m_StringServer.ResourceString("Message_CantWriteToRangeArraysConflict", Nothing, Nothing, Nothing), False, Nothing)
                    Return False
                End Try

            Case TSFittingSetup.ReportPlacementEnum.QueryForStaringCell
                ' Query the user for the ancho4r cell
                Do
                    ' Asks again until a cell passes every check; Nothing from the prompt ends the
                    ' report.
                    m_AnchorCell = XLRange.QueryUser(m_Context.ExcelApplication, m_StringServer.ResourceString("Message_SelectDestinationCell", Nothing, Nothing, Nothing), ProductInfo.ProductName(Product.Risk), "", False, Nothing)
                    If m_AnchorCell Is Nothing Then Return False ' User cancelled

                    ' Only the top-left cell of a multi-cell selection is used as the anchor.
                    If m_AnchorCell.Cells.Count > 1 Then m_AnchorCell = m_AnchorCell.Cells(1)

                    Dim activeWorksheet As Excel.Worksheet = m_AnchorCell.Worksheet
                    ' Check if protected
                    If activeWorksheet.ProtectContents AndAlso Not activeWorksheet.ProtectionMode Then
                        ' The query is repeated on a protected sheet instead of ending the report.
                        m_Context.DisplayAppMessage(m_StringServer.ResourceString("Message_ProtectedWorkSheet", Nothing, Nothing, Nothing), False, Nothing)
                        ' Repeat query
                    Else
                        Try
                            ' A report that does not fit below or to the right of the chosen cell
                            ' sends the user back to the prompt.
                            m_EntireRange = XLRange.Resize(m_AnchorCell, m_EntireRangeHeight, m_EntireRangeWidth)
                        Catch ex As Exception
                            m_Context.DisplayAppMessage(m_StringServer.ResourceString("Message_NotEnoughSpaceInSelectedRange", Nothing, Nothing, Nothing), False, Nothing)
                            Continue Do
                        End Try

                        ' Check for input data overlap
                        If XLRange.Overlap(m_EntireRange, m_Settings.InputDataRange) Then
                            ' Writing over the input data would destroy the series being fitted,
                            ' so an overlapping area is refused.
                            m_Context.DisplayAppMessage(m_StringServer.ResourceString("Message_OverlappingRanges", Nothing, Nothing, Nothing), False, Nothing)
                            Continue Do
                        End If

                        ' The loop exits only once the user accepts overwriting existing content.
                        ' Declining asks for another cell.
                        If TSUtil.WarnIfOverwriteData(m_EntireRange, m_Context) Then
                            Exit Do
                        End If

                    End If
                Loop
                Try
                    m_EntireRange.Clear()
                Catch ex As Exception
                    m_Context.DisplayAppMessage(m_StringServer.ResourceString("Message_CantWriteToRangeArraysConflict", Nothing, Nothing, Nothing), False, Nothing)
                    Return False
                End Try

            Case Else
                ' NewWorkbook and ActiveWorkbook both get a new report sheet, with a header and
                ' two blank rows above the anchor.
                Dim report As DT.Reporting.ExcelReportWorksheet
                report = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("WorksheetName_Main", Nothing, Nothing, Nothing), Nothing)
                report.AddHeaderRange(m_StringServer.ResourceString("Header_Main", m_Settings.Name, Nothing, Nothing), SVGButtonImage.fileRange, New String() {})
                ' The anchor is taken after the separator rows so the table starts below them.
                report.AddSeparatorRows(2)
                m_AnchorCell = report.CurrentCell
                Try
                    m_EntireRange = XLRange.Resize(m_AnchorCell, m_EntireRangeHeight, m_EntireRangeWidth)
                Catch ex As Exception
                    m_Context.DisplayAppMessage("The requested report is too big to fit on a worksheet.", False, Nothing)
                    Return False
                End Try

        End Select

        Return True
    End Function

    ''' <summary>
    ''' Returns 0 for an empty sheet. Otherwise it returns the right-most column holding data or a
    ''' visible shape.
    ''' </summary>
    Private Function FindLastUsedColumn(ByVal p_Worksheet As Microsoft.Office.Interop.Excel.Worksheet) As Integer
        Dim lastCol As Integer = 0

        ' Get the rectangular bounds of the used range
        Try
            p_Worksheet = m_Context.ExcelApplication.ActiveSheet
        Catch ex As Exception
            Throw New Exception("Couldn't find active worksheet.")
        End Try

        Dim usedRange As Microsoft.Office.Interop.Excel.Range = p_Worksheet.UsedRange
        ' The span from A1 to the used range is counted so the result is an absolute column number
        ' even when the used range starts to the right of column A.
        If usedRange IsNot Nothing Then
            ' Get the last column of the used range which contains data.
            ' Use 'p_Worksheet.Cells' rather than 'usedRange.Columns' since the latter is based on the 1st row of the
            ' used range and some columns might not have any cells in that first row but might have cells further down the
            ' sheet.
            lastCol = p_Worksheet.Range(p_Worksheet.Cells(1, 1), usedRange).Columns.Count
        End If

        ' Look for each of the shapes on the active worksheet
        For Each shape As Microsoft.Office.Interop.Excel.Shape In p_Worksheet.Shapes
            Try
                ' A graph or picture past the data also pushes the report right; hidden shapes do
                ' not.
                If shape.Visible = Microsoft.Office.Core.MsoTriState.msoTrue Then
                    lastCol = Math.Max(shape.BottomRightCell.Column, lastCol)
                End If
            Catch ex As Exception
                ' Don't let a shape stop us, even if it doesn't have the properties we expect
            End Try
        Next

        Return lastCol
    End Function

    ''' <summary>
    ''' Writes one series' column of the main report. p_Index is 0-based and must be below the
    ''' series count given to the constructor.
    ''' </summary>
    Friend Sub WriteMainReportSingleColumn(p_Index As Integer, _
                                           p_Name As String, _
                                           p_FunctionAtRisk As String, p_FunctionToShow As String, p_InputDataRange As Excel.Range, _
                                           p_Statistic As Double, _
                                           p_GraphManager As TimeSeriesDefinitionGraphManager)
        ' Column 1 holds the row headers, so series 0 goes in column 2.
        Dim Column As Excel.Range = m_MainReportRange.Columns(2 + p_Index)

        ' This keeps a leading apostrophe in the name visible.
        p_Name = TextToInsert(p_Name)

        ' In this main report we have one field overall regarding the CPD fit, and it's rows which contain the
        ' year, quarter of whatever. The header of these rows is in the anchor column. We put the main fit in the
        ' range N-rows to the right of it, where N-rows is the number of optional fit header items (e.g. row offset to show, which 
        ' we might want to do away with later.
        If m_MainFieldName >= 0 Then
            Column.Cells(1 + m_MainFieldName).Value2 = p_Name
        End If
        ' The name is stored even when the name row is absent, because the correlation headers
        ' need it.
        m_Names(p_Index) = p_Name ' save for correlations report

        If m_MainFieldRange >= 0 Then
            Column.Cells(1 + m_MainFieldRange).Value2 = XLRange.DequalifiedAddress(p_InputDataRange, Column.Worksheet, False, False, False)
        End If
        If m_MainFieldBestFit >= 0 Then
            Column.Cells(1 + m_MainFieldBestFit).Value2 = p_FunctionToShow
        End If
        If m_MainFieldFitStatistic >= 0 Then
            Column.Cells(1 + m_MainFieldFitStatistic).Value2 = p_Statistic
        End If
        If m_MainFieldGraph >= 0 Then
            Dim rangeCell As Excel.Range = Column.Cells(1 + m_MainFieldGraph)
            ' Thumbnail at scale 2 with DPI scaling; the width comes from the cell because no
            ' ratio is passed.
            PutGraphIntoRange(p_GraphManager.Graph, rangeCell, 2.0R, True, 0, True, 0, False)
        End If
        If m_MainFieldFunction >= 0 Then
            PutFunctionIntoRange(Column, p_FunctionAtRisk)
        End If

    End Sub

    Private Sub PutFunctionIntoRange(ByVal p_Column As Excel.Range, ByVal p_FunctionAtRisk As String)
        ' With a forecast length of 0 no formula is written.
        If m_MainFieldFunctionLength > 0 Then
            ' One row per forecast period, starting below the header fields of the main report.
            Dim FunctionRange As Excel.Range = XLRange.Resize(p_Column, m_MainFieldFunctionLength, Integer.MinValue)
            FunctionRange = XLRange.Offset(FunctionRange, m_MainFieldFunction, 0)
            ' 8192 characters is the Excel formula length limit, counted here with the leading
            ' "=".
            Dim FunctionString As String = "=" & p_FunctionAtRisk
            'check for cell limit
            If (FunctionString.Length > 8192) Then
                'display error message in cell
                FunctionRange = XLRange.Cell(FunctionRange, 1)
                ' Too long a formula leaves only a message in the first forecast cell.
                FunctionRange.Value2 = m_StringServer.ResourceString("Message_FormulaTooLong", CStr(FunctionString.Length), CStr(8192), Nothing)
                FunctionRange.WrapText = True
            Else
                ' A single array formula covers all forecast rows of this series.
                DT.XLUtil.Dtools.SetArrayFormulaEnglish(FunctionRange, FunctionString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Marks a series that could not be fitted. It writes no graph, and only the first forecast row
    ''' gets a placeholder.
    ''' </summary>
    Friend Sub WriteMainReportInvalidSingleColumn(p_Index As Integer, p_Name As String, p_InputDataRange As Excel.Range)
        Dim column As Excel.Range = m_MainReportRange.Columns(2 + p_Index)
        p_Name = TextToInsert(p_Name)

        ' In this main report we have one field overall regarding the CPD fit, and it's rows which contain the
        ' year, quarter of whatever. The header of these rows is in the anchor column. We put the main fit in the
        ' range N-rows to the right of it, where N-rows is the number of optional fit header items (e.g. row offset to show, which 
        ' we might want to do away with later.
        If m_MainFieldName >= 0 Then
            column.Cells(1 + m_MainFieldName).Value2 = p_Name
        End If
        m_Names(p_Index) = p_Name ' save for correlations report

        If m_MainFieldRange >= 0 Then
            column.Cells(1 + m_MainFieldRange).Value2 = XLRange.DequalifiedAddress(p_InputDataRange, column.Worksheet, False, False, False)
        End If
        If m_MainFieldBestFit >= 0 Then
            column.Cells(1 + m_MainFieldBestFit).Value2 = m_Context.CommonString(CommonString.na, Nothing, Nothing, Nothing)
        End If
        If m_MainFieldFitStatistic >= 0 Then
            column.Cells(1 + m_MainFieldFitStatistic).Value2 = "---"
        End If
        If m_MainFieldFunction >= 0 Then
            column.Cells(1 + m_MainFieldFunction).Value2 = "---"
        End If
    End Sub

    ''' <summary>
    ''' Same as above, but it shows the caller's message in the best-fit row and still writes the
    ''' statistic.
    ''' </summary>
    Friend Sub WriteMainReportInvalidSingleColumn(p_Index As Integer, p_Name As String, p_InputDataRange As Excel.Range, p_MessageToShow As String, p_Statistic As Double)
        Dim column As Excel.Range = m_MainReportRange.Columns(2 + p_Index)

        p_Name = TextToInsert(p_Name)

        ' In this main report we have one field overall regarding the CPD fit, and it's rows which contain the
        ' year, quarter of whatever. The header of these rows is in the anchor column. We put the main fit in the
        ' range N-rows to the right of it, where N-rows is the number of optional fit header items (e.g. row offset to show, which 
        ' we might want to do away with later.
        If m_MainFieldName >= 0 Then
            column.Cells(1 + m_MainFieldName).Value2 = p_Name
        End If
        m_Names(p_Index) = p_Name ' save for correlations report

        If m_MainFieldRange >= 0 Then
            column.Cells(1 + m_MainFieldRange).Value2 = XLRange.DequalifiedAddress(p_InputDataRange, column.Worksheet, False, False, False)
        End If
        If m_MainFieldBestFit >= 0 Then
            column.Cells(1 + m_MainFieldBestFit).Value2 = p_MessageToShow
        End If
        If m_MainFieldFitStatistic >= 0 Then
            column.Cells(1 + m_MainFieldFitStatistic).Value2 = p_Statistic
        End If

        If m_MainFieldFunction >= 0 Then
            column.Cells(1 + m_MainFieldFunction).Value2 = "---"
        End If
    End Sub

    ''' <summary>
    ''' Adds one sheet per series with a large graph and a table comparing every fitted model.
    ''' m_ReportWorkbook must already exist.
    ''' </summary>
    Friend Sub CreateDetailedReport(p_Name As String, p_Details() As FitDetails, p_Transformation As Galvator.DT.TimeSeries.Transformation, p_GraphManager As TimeSeriesDefinitionGraphManager)
        ' A detailed report is on it's own sheet. It begins with the graph at the top
        ' followed below by listing all parameter values for all model types.
        Dim report As DT.Reporting.ExcelReportWorksheet
        report = m_ReportWorkbook.NewReportWorksheet(p_Name, Nothing)
        report.AddHeaderRange(m_StringServer.ResourceString("Header_Details", p_Name, Nothing, Nothing), SVGButtonImage.fileRange, New String() {})
        report.AddSeparatorRows(1)

        ' Put in the graph
        Dim graphRange As Excel.Range = XLRange.Resize(report.CurrentCell, 16, 4)
        ' Seventeen rows move the current cell past the 16 graph rows plus one blank row.
        report.AddSeparatorRows(17)
        graphRange.RowHeight = LARGE_GRAPH_ROW_HEIGHT
        ' One header column plus one column per model, 25 rows high.
        Dim dataRange As Excel.Range = XLRange.Resize(report.CurrentCell(), m_DetailedReportHeight, 1 + p_Details.Count)
        ApplyStandardTableFormatting(dataRange, False, True, True, True)
        dataRange.ColumnWidth = STANDARD_REPORT_COLUMN_WIDTH

        ' Scale 1 without DPI scaling and with a 2-point margin. The width follows the height
        ' times 1.732, not the four columns, and the picture moves and sizes with its cells.
        PutGraphIntoRange(p_GraphManager.Graph, graphRange, 1, False, GRAPH_WIDTH_TO_HEIGHT, False, 2, True)

        ' Put in the data
        PutDetailedReportData(dataRange, p_Details, p_Transformation)
    End Sub

    Private Sub PutDetailedReportData(p_TableRange As Excel.Range, p_Details() As FitDetails, p_Transformation As Galvator.DT.TimeSeries.Transformation)
        Dim numColumns As Integer = p_Details.Count
        ' Row index is the field offset and column 0 holds the headers. The whole block is written
        ' with one Value2 assignment at the end.
        Dim data(0 To m_DetailedReportHeight - 1, 0 To numColumns) As Object

        ' The transformation is the same for all models, but it's either explicitly specified
        ' or it's automatncally determined from the model, regardless of the type. If it's
        ' determined automatically we'll display the specific values. Otherwise we just
        ' show the user spec
        Dim info As TransformInfo = GetTransformInfo(p_Transformation)

        ' Row headers
        data(m_DetailedFieldModel, 0) = m_StringServer.ResourceString("RowHeader_Model", Nothing, Nothing, Nothing)
        data(m_DetailedFieldFunction, 0) = m_StringServer.ResourceString("RowHeader_Function", Nothing, Nothing, Nothing)
        data(m_DetailedFieldTransformAuto, 0) = m_StringServer.ResourceString("RowHeader_TransformAuto", Nothing, Nothing, Nothing)
        data(m_DetailedFieldTransformFunction, 0) = m_StringServer.ResourceString("RowHeader_TransformFunction", Nothing, Nothing, Nothing)
        data(m_DetailedFieldTransformShift, 0) = m_StringServer.ResourceString("RowHeader_TransformShift", Nothing, Nothing, Nothing)
        data(m_DetailedFieldTransformDetrend, 0) = m_StringServer.ResourceString("RowHeader_TransformDetrend", Nothing, Nothing, Nothing)
        data(m_DetailedFieldTransformDeseasonalize, 0) = m_StringServer.ResourceString("RowHeader_TransformDeseasonalize", Nothing, Nothing, Nothing)
        data(m_DetailedFieldTransformPeriod, 0) = m_StringServer.ResourceString("RowHeader_TransformPeriod", Nothing, Nothing, Nothing)
        data(m_DetailedFieldAICRank, 0) = m_StringServer.ResourceString("RowHeader_AICRank", Nothing, Nothing, Nothing)
        data(m_DetailedFieldAICValue, 0) = m_StringServer.ResourceString("RowHeader_AICValue", Nothing, Nothing, Nothing)
        data(m_DetailedFieldBICRank, 0) = m_StringServer.ResourceString("RowHeader_BICRank", Nothing, Nothing, Nothing)
        data(m_DetailedFieldBICValue, 0) = m_StringServer.ResourceString("RowHeader_BICValue", Nothing, Nothing, Nothing)
        data(m_DetailedFieldNumParameters, 0) = m_StringServer.ResourceString("RowHeader_NumParameters", Nothing, Nothing, Nothing)
        For i As Integer = 1 To m_DetailedFieldListParametersLength \ 2
            ' Row headers alternate parameter number and value, so i = 1 labels rows 13 and 14 and
            ' i = 6 labels rows 23 and 24.
            data(m_DetailedFieldListParameters + 2 * i - 2, 0) = m_StringServer.ResourceString("RowHeader_Parameter", i.ToString, Nothing, Nothing)
            data(m_DetailedFieldListParameters + 2 * i - 1, 0) = m_StringServer.ResourceString("RowHeader_Value", Nothing, Nothing, Nothing)
        Next

        ' Data
        For i As Integer = 1 To numColumns
            ' Column i of the array holds model i - 1.
            data(m_DetailedFieldModel, i) = p_Details(i - 1).ModelType
            If p_Details(i - 1).Valid Then
                Dim formula As String = p_Details(i - 1).AtRiskFunction
                ' The + 1 counts the "=" a formula would need, matching the limit in
                ' PutFunctionIntoRange.
                If (formula.Length + 1) > 8192 Then
                    data(m_DetailedFieldFunction, i) = m_StringServer.ResourceString("Message_FormulaTooLong", CStr(formula.Length + 1), CStr(8192), Nothing)
                    ' Range cells are 1-based, so array row r and column i land in cell (1 + r, 1
                    ' + i).
                    XLRange.Cell(p_TableRange, 1 + m_DetailedFieldFunction, 1 + i).WrapText = True
                Else
                    data(m_DetailedFieldFunction, i) = p_Details(i - 1).AtRiskFunction
                End If
                data(m_DetailedFieldTransformAuto, i) = info.Automatic
                data(m_DetailedFieldTransformFunction, i) = info.FunctionType
                data(m_DetailedFieldTransformShift, i) = info.Shift
                data(m_DetailedFieldTransformDetrend, i) = info.Detrend
                data(m_DetailedFieldTransformDeseasonalize, i) = info.Deseasonalize
                data(m_DetailedFieldTransformPeriod, i) = info.Period
                ' A NaN criterion shows "---" for both the value and the rank.
                If Double.IsNaN(p_Details(i - 1).AICValue) Then
                    data(m_DetailedFieldAICValue, i) = "---"
                    data(m_DetailedFieldAICRank, i) = "---"
                Else
                    data(m_DetailedFieldAICValue, i) = p_Details(i - 1).AICValue
                    data(m_DetailedFieldAICRank, i) = "#" & p_Details(i - 1).AICRank.ToString
                End If
                If Double.IsNaN(p_Details(i - 1).BICValue) Then
                    data(m_DetailedFieldBICValue, i) = "---"
                    data(m_DetailedFieldBICRank, i) = "---"
                Else
                    data(m_DetailedFieldBICValue, i) = p_Details(i - 1).BICValue
                    data(m_DetailedFieldBICRank, i) = "#" & p_Details(i - 1).BICRank.ToString
                End If

                Dim params As List(Of Tuple(Of String, Double)) = p_Details(i - 1).Parameters
                ' Parameters fill rows from 13 downward in name/value pairs. Two parameters use
                ' rows 13 to 16.
                data(m_DetailedFieldNumParameters, i) = params.Count
                For j As Integer = 0 To params.Count - 1
                    data(m_DetailedFieldListParameters + 2 * j, i) = params(j).Item1
                    data(m_DetailedFieldListParameters + 2 * j + 1, i) = params(j).Item2
                Next
            Else
                ' Only the rows this model's parameter list would fill are dashed. Two parameters
                ' give a last row of 16, and none gives 12, the parameter-count row.
                Dim lastRow As Integer = m_DetailedFieldListParameters + 2 * p_Details(i - 1).Parameters.Count - 1
                ' Show error in function field
                data(m_DetailedFieldModel + 1, i) = m_Context.CommonString(CommonString.na, Nothing, Nothing, Nothing)
                ' The function row (Model + 1) gets the n/a text; every row from TransformAuto
                ' down to lastRow gets "---".
                For iRow As Integer = m_DetailedFieldModel + 2 To lastRow
                    data(iRow, i) = "---"
                Next
            End If
        Next
        ' Writes the whole array at once. Parameter rows a model does not use stay empty.
        p_TableRange.Value2 = data
    End Sub

    Private Function GetTransformInfo(p_Transformation As Galvator.DT.TimeSeries.Transformation) As TransformInfo
        If m_Settings.BatchTransformAutomatic Then
            Return GetTransformInfoAutomatic(p_Transformation)
        Else
            Return GetTransformInfoManual()
        End If
    End Function

    ''' <summary>
    ''' Describes the transformation the user set in m_Settings; it is the same for every series. A
    ''' function or detrend type outside the listed cases leaves that field empty.
    ''' </summary>
    Private Function GetTransformInfoManual() As TransformInfo
        Static s_IsInitialized As Boolean = False
        Static s_Info As New TransformInfo
        If Not s_IsInitialized Then
            s_Info.Automatic = m_StringServer.ResourceString("Transform_Manual", Nothing, Nothing, Nothing)

            If m_Settings.FunctionEnabled Then
                Select Case m_Settings.FunctionType
                    Case TSFittingSetup.FunctionTypeEnum.Logarithmic
                        s_Info.FunctionType = m_StringServer.ResourceString("Transform_FunctionLogarithmic", Nothing, Nothing, Nothing)
                    Case TSFittingSetup.FunctionTypeEnum.SquareRoot
                        s_Info.FunctionType = m_StringServer.ResourceString("Transform_FunctionSquareRoot", Nothing, Nothing, Nothing)
                End Select
                s_Info.Shift = m_Settings.Shift
            Else
                s_Info.FunctionType = m_StringServer.ResourceString("Transform_FunctionNone", Nothing, Nothing, Nothing)
                s_Info.Shift = 0
            End If

            If m_Settings.DetrendEnabled Then
                Select Case m_Settings.DetrendType
                    Case TSFittingSetup.DetrendTypeEnum.Difference1
                        s_Info.Detrend = m_StringServer.ResourceString("Transform_DetrendFirstOrder", Nothing, Nothing, Nothing)
                    Case TSFittingSetup.DetrendTypeEnum.Difference2
                        s_Info.Detrend = m_StringServer.ResourceString("Transform_DetrendSecondOrder", Nothing, Nothing, Nothing)
                End Select
            Else
                s_Info.Detrend = m_StringServer.ResourceString("Transform_DetrendNone", Nothing, Nothing, Nothing)
            End If

            If m_Settings.DeseasonalizeEnabled Then
                Select Case m_Settings.DeseasonalizeType
                    Case TSFittingSetup.DeseasonalizeTypeEnum.Difference1
                        s_Info.Deseasonalize = m_StringServer.ResourceString("Transform_DeseasonFirstOrder", Nothing, Nothing, Nothing)
                    Case TSFittingSetup.DeseasonalizeTypeEnum.Difference2
                        s_Info.Deseasonalize = m_StringServer.ResourceString("Transform_DeseasonSecondOrder", Nothing, Nothing, Nothing)
                    Case TSFittingSetup.DeseasonalizeTypeEnum.Additive
                        s_Info.Deseasonalize = m_StringServer.ResourceString("Transform_DeseasonAdditive", Nothing, Nothing, Nothing)
                End Select
                ' Period is an Object so it can hold either this number or the n/a text.
                s_Info.Period = m_Settings.DeseasonalizePeriod
            Else
                s_Info.Deseasonalize = m_StringServer.ResourceString("Transform_DeseasonNone", Nothing, Nothing, Nothing)
                s_Info.Period = m_Context.CommonString(CommonString.na, Nothing, Nothing, Nothing)
            End If

            s_IsInitialized = True
        End If
        Return s_Info
    End Function

    ''' <summary>
    ''' Describes the transformation chosen for this series.
    ''' </summary>
    Private Function GetTransformInfoAutomatic(p_Transformation As Galvator.DT.TimeSeries.Transformation) As TransformInfo
        Dim info As New TransformInfo
        Dim boxCoxFit As Galvator.DT.TimeSeries.TransformBoxCox = Nothing
        Dim diffFit As Galvator.DT.TimeSeries.TransformDiff = Nothing
        Dim seasonFit As Galvator.DT.TimeSeries.TransformDiff = Nothing
        Dim seasonFitAdditive As Galvator.DT.TimeSeries.TransformDeseasonAdditive = Nothing

        ' Any of the four transforms may stay Nothing, and each Nothing is reported as no
        ' transform of that kind.
        p_Transformation.GetTransformationsForAtRisk(boxCoxFit, diffFit, seasonFit, seasonFitAdditive, True)
        info.Automatic = m_StringServer.ResourceString("Transform_Auto", Nothing, Nothing, Nothing)
        If boxCoxFit IsNot Nothing Then
            Dim lambda As Double = boxCoxFit.Lambda
            ' Box-Cox lambda 0 is the logarithm and 0.5 the square root. Any other lambda leaves
            ' the function type empty, though the shift is still shown.
            If lambda = 0.0R Then
                info.FunctionType = m_StringServer.ResourceString("Transform_FunctionLogarithmic", Nothing, Nothing, Nothing)
            ElseIf lambda = 0.5R Then
                info.FunctionType = m_StringServer.ResourceString("Transform_FunctionSquareRoot", Nothing, Nothing, Nothing)
            End If
            info.Shift = boxCoxFit.Shift
        Else
            info.FunctionType = m_StringServer.ResourceString("Transform_FunctionNone", Nothing, Nothing, Nothing)
            info.Shift = 0
        End If

        If diffFit IsNot Nothing Then
            Select Case diffFit.Order
                Case 1
                    info.Detrend = m_StringServer.ResourceString("Transform_DetrendFirstOrder", Nothing, Nothing, Nothing)
                Case 2
                    info.Detrend = m_StringServer.ResourceString("Transform_DetrendSecondOrder", Nothing, Nothing, Nothing)
            End Select
        Else
            info.Detrend = m_StringServer.ResourceString("Transform_DetrendNone", Nothing, Nothing, Nothing)
        End If

        ' A differencing deseasonalization is reported in preference to an additive one.
        If seasonFit IsNot Nothing Then
            Select Case seasonFit.Order
                Case 1
                    info.Deseasonalize = m_StringServer.ResourceString("Transform_DeseasonFirstOrder", Nothing, Nothing, Nothing)
                Case 2
                    info.Deseasonalize = m_StringServer.ResourceString("Transform_DeseasonSecondOrder", Nothing, Nothing, Nothing)
            End Select
            info.Period = seasonFit.Period
        ElseIf seasonFitAdditive IsNot Nothing Then
            info.Deseasonalize = m_StringServer.ResourceString("Transform_DeseasonAdditive", Nothing, Nothing, Nothing)
            info.Period = seasonFitAdditive.Period
        Else
            info.Deseasonalize = m_StringServer.ResourceString("Transform_DeseasonNone", Nothing, Nothing, Nothing)
            info.Period = m_Context.CommonString(CommonString.na, Nothing, Nothing, Nothing)
        End If

        Return info
    End Function

    ''' <summary>
    ''' Fills the correlation table. The names must already be stored by the WriteMainReport
    ''' methods, and both arguments need at least one entry per series.
    ''' </summary>
    Friend Sub WriteCorrelations(p_CorrelationMatrix(,) As Double, p_AreTransformationsApplied() As Boolean)
        ' The report will contain both transformed and non-transformed names. Where
        ' the series is transformed in the correlation analysis this is flagged by further
        ' text appended to the variable name.
        If m_CorrelationMatrixRange Is Nothing Then Throw New ArgumentException("Report doesn't include correlations.")

        ' N + 1 square, with row 0 and column 0 holding the headers.
        Dim correlations(0 To m_NumberOfSeries, 0 To m_NumberOfSeries) As Object

        correlations(0, 0) = m_StringServer.ResourceString("Header_Correlation", Nothing, Nothing, Nothing)
        For iRow As Integer = 0 To m_NumberOfSeries - 1
            ' Row headers add the transformed marker in parentheses, while column headers put it
            ' on a second line.
            If p_AreTransformationsApplied(iRow) Then
                correlations(1 + iRow, 0) = m_Names(iRow) & " (" & m_StringServer.ResourceString("Header_Transformed", Nothing, Nothing, Nothing) & ")"
                correlations(0, 1 + iRow) = m_Names(iRow) & vbNewLine & m_StringServer.ResourceString("Header_Transformed", Nothing, Nothing, Nothing)
            Else
                correlations(1 + iRow, 0) = m_Names(iRow)
                correlations(0, 1 + iRow) = m_Names(iRow)
            End If
            ' Only the lower triangle and the diagonal are written; cells above the diagonal stay
            ' empty.
            For iCol As Integer = 0 To iRow
                correlations(1 + iRow, 1 + iCol) = p_CorrelationMatrix(iRow, iCol)
            Next
        Next
        m_CorrelationMatrixRange.Value2 = correlations
    End Sub

    ''' <summary>
    ''' In-place placements select the anchor without switching windows, while report sheets are
    ''' activated.
    ''' </summary>
    Friend Sub FinishReport()
        ' Set the active cell to ensure something in view
        If m_Settings.ReportPlacement = TSFittingSetup.ReportPlacementEnum.AfterLastUsedColumn _
            OrElse m_Settings.ReportPlacement = TSFittingSetup.ReportPlacementEnum.QueryForStaringCell Then
            ' Don't change the ActiveWindow
            XLRange.SetAsSelection(m_AnchorCell, False)
        Else
            m_AnchorCell.Worksheet.Activate()
        End If

        ' Only NewWorkbook saved a window state, so only that workbook is restored.
        If m_ReportWorkbookWindowState.HasValue Then
            m_ReportWorkbook.ExcelWorkbook.Windows(1).WindowState = m_ReportWorkbookWindowState.Value
        End If
    End Sub

    Private Function TextToInsert(p_Text As String) As String
        ' Textual input into a range might be misinterpreted by Excel even if the formatting is set to text.
        ' Prefixing any ' character with another converts the first ' character to a literal
        ' apostrophe text character.
        If p_Text IsNot Nothing AndAlso p_Text.Length > 0 AndAlso p_Text(0) = "'"c Then
            ' Excel hides a leading apostrophe as a text prefix, so doubling it keeps one visible.
            ' "'07" becomes "''07" and shows as "'07".
            Return "'" & p_Text
        End If
        Return p_Text
    End Function

    Private Sub FormatAsText(p_Range As Excel.Range)
        ' Textual input into a range might be misinterpreted by Excel even if the formatting is set to text.
        p_Range.NumberFormat = "@"
    End Sub

    ''' <summary>
    ''' Themes the top header row and, if requested, the left header column, then themes and
    ''' left-aligns the rest.
    ''' </summary>
    Private Sub ApplyStandardTableFormatting(p_Range As Excel.Range, p_ApplyThemeToLeftHeader As Boolean, Optional p_FormatLeftHeaderAsText As Boolean = True, Optional p_FormatTopHeaderAsText As Boolean = True, Optional p_HideBleeds As Boolean = True)
        Dim topHeader As Excel.Range = XLRange.Resize(p_Range, 1, Integer.MinValue)

        DT.Reporting.ExcelReportThemes.ApplyThemeToTableTopHeader(topHeader, DT.Reporting.InsideBorderType.HorizontalAndVertical, DT.Reporting.TableType.Report)
        If p_FormatTopHeaderAsText Then
            FormatAsText(topHeader)
        End If

        Dim tableInterior As Excel.Range
        If p_ApplyThemeToLeftHeader Then
            Dim leftHeader As Excel.Range = XLRange.Resize(p_Range, Integer.MinValue, 1)
            ' The interior excludes both the header row and the header column.
            tableInterior = XLRange.Resize(p_Range, p_Range.Rows.Count - 1, p_Range.Columns.Count - 1)
            tableInterior = XLRange.Offset(tableInterior, 1, 1)
            DT.Reporting.ExcelReportThemes.ApplyThemeToTableLeftHeader(leftHeader, DT.Reporting.InsideBorderType.HorizontalAndVertical, DT.Reporting.TableType.Report)
            If p_FormatLeftHeaderAsText Then
                FormatAsText(leftHeader)
            End If
        Else
            ' Without a left header only the top row is excluded.
            tableInterior = XLRange.Resize(p_Range, p_Range.Rows.Count - 1, Integer.MinValue)
            tableInterior = XLRange.Offset(tableInterior, 1, 0)
        End If
        DT.Reporting.ExcelReportThemes.ApplyThemeToTableInterior(tableInterior, DT.Reporting.InsideBorderType.HorizontalAndVertical, DT.Reporting.TableType.Report)

        ' Left-justify the data in the interior so that a format change to a column to the left of the table
        ' won't make the ordinl text jump if it switches from current number format to left-justified text.
        tableInterior.HorizontalAlignment = XlHAlign.xlHAlignLeft

        If p_HideBleeds Then
            HideTextBleeds(p_Range)
        End If
    End Sub

    ''' <summary>
    ''' Writes a space into each empty cell of the column just right of the table, so long text from
    ''' the last column does not spill into it.
    ''' </summary>
    Private Sub HideTextBleeds(p_Range As Excel.Range)
        ' Check for empty cells in first column to the right of the table. These will be found
        ' if the columns are wider than the text in them and the text in the column to the left
        ' overlaps into the current cell. Adding any non-space text to the empty cells hides the
        ' bleeds of text entries from the left
        Try
            ' Columns(1 + count) lies outside the range, one column to its right. Any failure here
            ' is ignored because the fill is cosmetic.
            Dim topRightFirst As Excel.Range = p_Range.Columns(1 + p_Range.Columns.Count)
            For Each cell As Excel.Range In topRightFirst.Cells
                If cell.Value2 Is Nothing Then
                    cell.Value2 = " "
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    Friend ReadOnly Property GraphTitle As String
        Get
            Return m_GraphTitle
        End Get
    End Property

    ''' <summary>
    ''' Tells the caller whether the best-fit text is needed.
    ''' </summary>
    Friend ReadOnly Property MainReportIncludesFunctionToShow As Boolean
        Get
            Return m_MainFieldBestFit >= 0
        End Get
    End Property

    ''' <summary>
    ''' Tells the caller whether a graph thumbnail is needed.
    ''' </summary>
    Friend ReadOnly Property MainReportIncludesGraph As Boolean
        Get
            Return m_MainFieldGraph >= 0
        End Get
    End Property

    ''' <summary>
    ''' Saves the graph as a PNG and embeds it over p_Range. A positive p_WidthToHeightRatio sets
    ''' the width from the height; otherwise the range width is used.
    ''' </summary>
    Friend Sub PutGraphIntoRange(ByVal p_Graph As DT.Graphing.Graph, ByVal p_Range As Excel.Range, p_Scale As Double, p_ThumbnailMode As Boolean, Optional p_WidthToHeightRatio As Double = 0, Optional p_DPIScaling As Boolean = True, Optional p_Margin As Single = 0, Optional p_MoveAndSizeWithCells As Boolean = False)
        ' Every graph reuses this one file. AddPicture embeds a copy before the next call
        ' overwrites it.
        Dim tempFile As String = System.IO.Path.GetTempPath & "TimesSeriesFitThumbnail.png"

        Dim left As Single = Convert.ToSingle(p_Range.Left) + p_Margin
        Dim top As Single = Convert.ToSingle(p_Range.Top) + p_Margin
        Dim height As Single = Convert.ToSingle(p_Range.Height) - 2 * p_Margin
        Dim width As Single
        If p_WidthToHeightRatio > 0 Then
            ' Converts to pixels at 4/3 per point, rounds to a whole pixel and converts back. A
            ' height of 236 and a ratio of 1.732 give round(545.003) = 545 pixels, so 408.75
            ' points.
            width = Convert.ToSingle(0.75 * Math.Round(4.0R / 3.0R * height * p_WidthToHeightRatio))
        Else
            width = Convert.ToSingle(p_Range.Width) - 2 * p_Margin
        End If
        If p_DPIScaling Then
            ' Renders more pixels on high-DPI screens so the picture stays sharp at the same size
            ' in points.
            p_Scale = p_Scale * GetDPIScaleFactor()
        End If
        ' Pixel size of the saved image. At 96 DPI with scale 2, a 150-point width becomes 400
        ' pixels.
        Dim scaledWidth As Integer = Convert.ToInt32(4 / 3 * p_Scale * width)
        Dim scaledHeight As Integer = Convert.ToInt32(4 / 3 * p_Scale * height)
        p_Graph.SaveImageFile(tempFile, ImageFileFormat.PNG, scaledWidth, scaledHeight, p_ThumbnailMode)

        ' The picture is embedded rather than linked, so it does not depend on the temp file
        ' afterwards.
        Dim shape As Excel.Shape = p_Range.Worksheet.Shapes.AddPicture(tempFile, Microsoft.Office.Core.MsoTriState.msoFalse, Microsoft.Office.Core.MsoTriState.msoTrue, left, top, width, height)
        If p_MoveAndSizeWithCells Then
            shape.Placement = XlPlacement.xlMoveAndSize
        End If
    End Sub

    Private Function GetDPIScaleFactor() As Double
        ' -1 marks the factor as not yet measured. It is measured once and then reused.
        Static s_Factor As Double = -1.0R
        If s_Factor = -1.0R Then
            Using bm As New System.Drawing.Bitmap(1, 1)
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bm)
                    ' Screen DPI relative to 96, so 144 DPI gives 1.5.
                    s_Factor = g.DpiX / 96.0
                End Using
            End Using
        End If
        Return s_Factor
    End Function

    ''' <summary>
    ''' One fitted model's results for the detail sheet. NaN in AICValue or BICValue means the
    ''' criterion is unavailable.
    ''' </summary>
    Friend Structure FitDetails
        Public Property Valid As Boolean
        Public Property ModelType As String
        Public Property AtRiskFunction As String
        Public Property AICRank As Integer
        Public Property AICValue As Double
        Public Property BICRank As Integer
        Public Property BICValue As Double
        Public Property Parameters As List(Of Tuple(Of String, Double))
    End Structure

    ''' <summary>
    ''' Display text for the transformation columns of the detail sheet.
    ''' </summary>
    Friend Structure TransformInfo
        Public Property Automatic As String
        Public Property FunctionType As String
        Public Property Shift As Double
        Public Property Detrend As String
        Public Property Deseasonalize As String
        Public Property Period As Object
    End Structure
End Class ' TsBatchReport
