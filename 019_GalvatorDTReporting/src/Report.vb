' Produces reports from DevExpress grid views, vertical grids and prefixed template worksheets,
' and sends them to Excel, PDF or print. For Excel output of grids, DevExpress first exports each
' grid to a temporary xls or xlsx file. That file is opened in Excel, copied into a report
' worksheet through ExcelReportWorkbook, styled by the ApplyCustomizations methods, then closed
' and deleted. For PDF and print, BuildMainReport wraps each grid in its own report: the first
' becomes the main report, GridReport_AfterPrint appends the other reports' pages to it, and
' ReportPreview.QueryUser presents the result. The DevExReport settings (output, target workbook,
' color scheme, value mode and name) select the path in every method, and m_GridReports is shared
' between BuildMainReport, GridReport_AfterPrint and the cleanup blocks.
Imports DevExpress.Export
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraEditors.Repository
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports DevExpress.Export.Xl
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Base
Imports Galvator.DT.Core
Imports DevExpress.XtraGrid
Imports DevExpress.XtraBars
Imports System.Drawing
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.Utils

''' <summary>
''' One instance holds one DXReportObject whose settings drive all generate and export methods. Grid
''' reporting state (m_GridReports, ShowProgress) lives on the instance, so a single instance should
''' not run two reports at once.
''' </summary>
Public Class Report

    ''' <summary>
    ''' Settings source for every path: ReportOutput, ReportWhichExcelWorkbook, ColorScheme,
    ''' ExportAsValue, ReportName and, for vertical grid Excel export, its ExportOptions.
    ''' </summary>
    Private m_DXReport As DXReportObject
    ''' <summary>
    ''' Reports for the second and later grids only. The first grid's report is returned by
    ''' BuildMainReport instead. The list is replaced on each BuildMainReport call, read by
    ''' GridReport_AfterPrint, and disposed in the generate methods' Finally blocks.
    ''' </summary>
    Private m_GridReports As List(Of DXReportObject)

    'Control which rows are shown/hidden per report generation
    Private Const MAX_NUM_EXPORTABLE_ROWS_EXCEL As Integer = 10000
    ''' <summary>
    ''' Grid row caps used when a RowSelect grid is too large: only the first N visible rows are
    ''' selected and exported, and the header label reports N. Excel uses 10,000 and PDF/print uses
    ''' 1,000, so a 2,500-row grid is cut only for PDF and print.
    ''' </summary>
    Private Const MAX_NUM_EXPORTABLE_ROWS_PDF_AND_PRINT As Integer = 1000

    ''' <summary>
    ''' True if you wish to have a progress dialog show during the producing 
    ''' of individual GridReports (Default = True)
    ''' </summary>
    Public Property ShowProgress As Boolean
    ''' <summary>
    ''' Sets or returns the simple progress to be used during the display of
    ''' individual Grid Reports
    ''' </summary>
    Public Property ProgressDialog As CoreUI.ISimpleProgressWindow

    ''' <summary>
    ''' ShowProgress starts True. ProgressDialog stays Nothing, so each report creates, and later
    ''' closes, its own progress window unless the caller assigns one.
    ''' </summary>
    Sub New(ByVal p_DXReport As DXReportObject)
        m_DXReport = p_DXReport
        Me.ShowProgress = True
    End Sub

#Region "Grid Reporting"

    Public Property DevExReport As DXReportObject
        Get
            Return m_DXReport
        End Get
        Set(value As DXReportObject)
            Me.m_DXReport = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the given report, not DevExReport, straight to a file in single-file page-by-page
    ''' mode. The options are changed on the report's own ExportOptions, so the settings persist on
    ''' that report after the call. Grid lines are turned off and text is exported as values in both
    ''' formats.
    ''' </summary>
    Public Sub ExportReportToExcel(ByVal p_Report As DXReportObject, ByVal p_ReportFile As String, ByVal p_UseOldXLSFormat As Boolean)
        ' Excel file format
        If p_UseOldXLSFormat Then
            ' The xls options are cast to the shared Excel base type to set sheet, grid line and
            ' text mode settings. XlsExportMode is set on the derived type because it exists only
            ' there.
            Dim xlsOptions As XlsExportOptions = p_Report.ExportOptions.Xls
            Dim xlsxOptions = CType(xlsOptions, XlExportOptionsBase)
            xlsxOptions.SheetName = "Test" & "," & "Test2"
            xlsxOptions.ShowGridLines = False
            xlsxOptions.TextExportMode = TextExportMode.Value
            xlsOptions.ExportMode = XlsExportMode.SingleFilePageByPage

            p_Report.ExportToXls(p_ReportFile, xlsOptions)
        Else
            Dim xlsxOptions As XlsxExportOptions = p_Report.ExportOptions.Xlsx
            Dim xlsxOptionsBase = CType(xlsxOptions, XlExportOptionsBase)
            xlsxOptionsBase.SheetName = "Test" & "," & "Test2"
            xlsxOptionsBase.ShowGridLines = False
            xlsxOptionsBase.TextExportMode = TextExportMode.Value
            xlsxOptions.ExportMode = XlsxExportMode.SingleFilePageByPage

            p_Report.ExportToXlsx(p_ReportFile, xlsxOptions)
        End If
    End Sub

    ''' <summary>
    ''' The Using block disposes p_Report when the export ends or throws, so the caller must not
    ''' reuse the report after this call. Document metadata comes from the product context, and the
    ''' keywords, subject and title are localized.
    ''' </summary>
    Public Sub ExportReportToPDF(ByVal p_Context As ProductContext, ByVal p_Report As DXReportObject, ByVal p_ReportFileName As String)
        Dim l_reportFile As String = p_ReportFileName

        Using p_Report

            Dim options As PdfExportOptions = p_Report.ExportOptions.Pdf
            options.ConvertImagesToJpeg = False
            options.ImageQuality = DevExpress.XtraPrinting.PdfJpegImageQuality.Medium
            ' PDF/A-3a is requested, and Validate below reports any option combinations that
            ' conflict with that standard.
            options.PdfACompatibility = DevExpress.XtraPrinting.PdfACompatibility.PdfA3a

            options.DocumentOptions.Application = p_Context.ProductName
            options.DocumentOptions.Author = p_Context.RegisteredCompany
            options.DocumentOptions.Keywords = LocalizationMiscText(p_Context, "PDFReportKeywords", p_Context.ProductName)
            ' The producer field holds the Windows user name of the current process, not a product
            ' name.
            options.DocumentOptions.Producer = System.Environment.UserName.ToString
            options.DocumentOptions.Subject = LocalizationMiscText(p_Context, "PDFReportSubject")
            options.DocumentOptions.Title = LocalizationMiscText(p_Context, "PDFReportTitle")

            ' Validate returns a list of problems. Any entry aborts before a file is written, so
            ' no partial PDF is left behind.
            If options.Validate.Count > 0 Then
                Throw New InvalidProgramException("Report: Unable to validate PDF options")
            End If

            p_Report.ExportToPdf(l_reportFile, options)

        End Using

    End Sub

#End Region

#Region "Workbook Template Report"

    ''' <summary>
    ''' Copies every worksheet whose name starts with p_ReportPrefix, and is longer than it, into
    ''' report worksheets, freezing formulas as values. It returns the saved file path when a new
    ''' workbook is targeted, and an empty string otherwise or when there is nothing to do. Errors
    ''' and cancellation are displayed through DisplayAppException, not thrown. The interface lock
    ''' and any progress window the method creates are released in Finally.
    ''' </summary>
    Public Function GenerateTemplateReport(p_Context As XLUtil.AddinContext, p_ReportPrefix As String,
                                           Optional p_LockInterfaceState As Boolean = True,
                                           Optional p_SourceWorkbook As Excel.Workbook = Nothing) As String

        If p_Context Is Nothing Then
            Throw New ArgumentNullException(NameOf(p_Context))
        End If

        Dim l_progressText As String = LocalizationMessage(p_Context, "GeneratingTemplateReport")
        Dim l_interfaceState As InterfaceState = Nothing
        Dim l_reportWorksheets As New List(Of Excel.Worksheet)

        Dim l_useProgressDialog As Boolean = False
        Dim l_progressDialog As CoreUI.ISimpleProgressWindow = Nothing

        Dim l_xlApplication As Excel.Application = p_Context.ExcelApplication

        Dim l_ReportName = String.Empty
        Dim l_reportPath As String = String.Empty
        Dim l_protectedWorkbook As Boolean = False
        Dim l_mHiddenWorkbook As Boolean = False

        Try

            ' Locking is optional so a caller that already holds the interface state can pass
            ' False. When the lock is skipped, l_interfaceState stays Nothing and Finally restores
            ' nothing.
            If p_LockInterfaceState Then
                l_interfaceState = XLApplication.SetInterfaceState(l_xlApplication, l_progressText, False, True, True, True, True, False)
            End If

            Dim l_InstructionsSheet As Excel.Worksheet
            Dim l_ReportPrefix As String = p_ReportPrefix

            ' Every open workbook is scanned, not only the active one, so matching sheets from
            ' several workbooks can end up in one report.
            For Each l_XLWorkbook As Excel.Workbook In l_xlApplication.Workbooks
                For Each l_XLWorksheet As Excel.Worksheet In l_XLWorkbook.Worksheets
                    Dim l_SheetName As String
                    l_SheetName = l_XLWorksheet.Name
                    Dim l_SheetNameLength As Integer
                    l_SheetNameLength = l_SheetName.Length

                    ' In ActiveWorkbook mode, any workbook with a protected structure stops the
                    ' scan of that workbook's sheets and raises the protected-workbook error after
                    ' the loops. Exit For leaves only the inner sheet loop, but the flag still
                    ' forces the throw below.
                    If DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook Then
                        If XLWorksheet.ParentWorkbook(l_XLWorksheet).ProtectStructure Then
                            l_protectedWorkbook = True
                            Exit For
                        End If
                        ' The length test excludes a sheet named exactly the prefix, which would
                        ' otherwise produce an empty report sheet name at the Right call below.
                        If (l_SheetName.StartsWith(l_ReportPrefix)) AndAlso (l_SheetNameLength > l_ReportPrefix.Length) Then
                            l_InstructionsSheet = l_XLWorksheet
                            l_reportWorksheets.Add(l_InstructionsSheet)
                        End If
                    Else
                        If (l_SheetName.StartsWith(l_ReportPrefix)) AndAlso (l_SheetNameLength > l_ReportPrefix.Length) Then
                            ' A hidden template in a structure-protected workbook is refused
                            ' because the copy loop below must make each template visible, and
                            ' Excel does not allow sheet visibility to change under structure
                            ' protection. Both operands of And are always evaluated.
                            If l_XLWorkbook.ProtectStructure And Not l_XLWorksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible Then
                                l_mHiddenWorkbook = True
                                Exit For
                            End If
                            l_InstructionsSheet = l_XLWorksheet
                            l_reportWorksheets.Add(l_InstructionsSheet)
                        End If
                    End If
                Next
            Next

            ' Both protection errors are raised before the empty-list and output checks, so a
            ' protected workbook is reported even when no report would have been produced.
            If l_protectedWorkbook Then
                Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Reporting, "Report_Message_TemplateReports_ProtectedWorkbookError", Nothing, Nothing, Nothing, Nothing))
            End If

            If l_mHiddenWorkbook Then
                Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Reporting, "Report_Message_TemplateReports_HiddenTemplateProtectedWorkbookError", Nothing, Nothing, Nothing, Nothing))
            End If

            If l_reportWorksheets.Count = 0 Then
                Return String.Empty
            End If

            ' Template reports exist only for Excel output. For PDF or print, the method returns
            ' an empty string after the scan and produces nothing.
            If Me.DevExReport.ReportOutput <> ReportDestinationType.Excel Then
                Return String.Empty
            End If

            ' A window created here is marked as owned (l_useProgressDialog) so Finally closes it.
            ' A caller-supplied ProgressDialog is used for percentages but is never closed here.
            If ShowProgress Then
                If Me.ProgressDialog Is Nothing Then
                    l_progressDialog = p_Context.ShowSimpleProgressWindow(l_progressText, Nothing, Nothing, Nothing, True)
                    l_useProgressDialog = True
                Else
                    l_progressDialog = Me.ProgressDialog
                    l_useProgressDialog = False
                End If
            End If

            Dim l_excelReportWorkbook As ExcelReportWorkbook = New ExcelReportWorkbook(p_Context, Me.DevExReport.ReportWhichExcelWorkbook)

            ' Only a new workbook needs a file path. In ActiveWorkbook mode l_reportPath stays
            ' empty, which is what the method returns.
            If Me.DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook Then

                Dim l_AppendString As String = Utilities.GetValidReportDirectory(p_Context)

                ' When no source workbook is passed, the active workbook's name feeds the default
                ' report file name.
                If p_SourceWorkbook Is Nothing Then
                    p_SourceWorkbook = p_Context.ExcelApplication.ActiveWorkbook
                End If

                l_reportPath = l_AppendString & Utilities.GetDefaultReportFileName(p_Context, DevExReport.ReportOutput, p_SourceWorkbook.Name)
                l_reportPath = Utilities.CheckFileAvailability(l_reportPath)

            End If

            ' The report includes only the worksheets copied before cancellation. Percent is taken
            ' before each sheet, so with 4 sheets the window shows 0, 25, 50, then 75.
            For l_itemIndex = 0 To l_reportWorksheets.Count - 1

                If l_progressDialog IsNot Nothing Then
                    l_progressDialog.PercentDone = CInt(100 * l_itemIndex / l_reportWorksheets.Count)
                    If l_progressDialog.Canceled Then
                        Exit For
                    End If
                End If

                Dim l_XLWorksheet As Excel.Worksheet = l_reportWorksheets(l_itemIndex)
                Dim l_SheetName As String
                l_SheetName = l_XLWorksheet.Name
                Dim l_sheetVisibility As Excel.XlSheetVisibility = l_XLWorksheet.Visible
                ' The template is made visible for the copy and set back to its saved visibility
                ' at the end of the iteration. An exception in between leaves it visible.
                If l_sheetVisibility <> Excel.XlSheetVisibility.xlSheetVisible Then
                    l_XLWorksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible
                End If
                ' Strips the prefix to get the report sheet name. For example, prefix "RPT_" and
                ' sheet "RPT_Sales" give Len 9 - 4 = 5 rightmost characters, "Sales".
                Dim l_reportWorksheetName As String = Right(l_SheetName, Len(l_SheetName) - Len(p_ReportPrefix))

                Dim l_excelReportWorksheet As ExcelReportWorksheet = l_excelReportWorkbook.NewReportWorksheet(l_reportWorksheetName, l_XLWorksheet)
                Dim l_UsedRange As Excel.Range
                l_UsedRange = XLWorksheet.UsedRange(l_XLWorksheet, True)
                Dim l_NewRange As Excel.Range
                ' The used range address is taken from the template and applied to the new sheet,
                ' so the same cells are addressed in the copy.
                l_NewRange = l_excelReportWorksheet.ExcelWorksheet.Range(l_UsedRange.Address)
                ' Assigning a range's Value to itself replaces formulas with their current
                ' results, so the report holds static values that no longer depend on the
                ' template.
                l_NewRange.Value = l_NewRange.Value
                ' The cursor is left at A1 of each new report sheet.
                l_excelReportWorksheet.CurrentCell = l_excelReportWorksheet.ExcelWorksheet.Range("A1")
                l_excelReportWorksheet.CurrentCell.Select()

                l_XLWorksheet.Visible = l_sheetVisibility

            Next

            ' After the loop, the first report sheet created is brought forward.
            l_excelReportWorkbook.ActivateFirstWorksheetCreated()

            If DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook Then
                'Save the workbook
                l_excelReportWorkbook.ExcelWorkbook.SaveAs(Filename:=l_reportPath, FileFormat:=Excel.XlFileFormat.xlOpenXMLWorkbook)
            End If

        Catch ex As Exception
            ' Unexpected error Or user-cancellation
            p_Context.DisplayAppException(ex, p_Context.CommonString(CommonString.CommandProcessingError, Nothing, Nothing, Nothing), True)
        Finally
            ' Only a window this method opened is closed. And evaluates both sides, which is
            ' harmless here because both are plain reads.
            If l_progressDialog IsNot Nothing And l_useProgressDialog Then
                l_progressDialog.Close()
                l_progressDialog = Nothing
            End If
            If l_interfaceState IsNot Nothing Then
                l_interfaceState.Restore(l_xlApplication, False)
            End If
            ' Runs on every exit path, after the interface is restored.
            GCUtil.CollectAndRunFinalizers()
        End Try


        ' Reached after success and after a displayed exception alike. A failure after the path
        ' was computed therefore still returns that path.
        Return l_reportPath
    End Function

#End Region

#Region "DevEx Grid Reporting"

    ''' <summary>
    ''' This method generates a grid report from all of the supplied GridControls
    ''' </summary>
    ''' <param name="p_Context">The ProductContext</param>
    ''' <param name="p_Form">The parent form of the grid.</param>
    ''' <param name="p_Grids">The DevEx WinForms grids</param>
    Public Sub GenerateGridReport(p_Context As XLUtil.AddinContext, p_Form As System.Windows.Forms.Form,
                                  ParamArray p_Grids() As GridView)

        ' Three lists feed the Finally block. l_validGridsForExport drives handler removal,
        ' l_allColumns lists the columns hidden for export that must be shown again, and
        ' l_dxWorkbookPaths lists the temporary files to delete, with one entry per grid and
        ' Nothing for empty grids.
        Dim l_validGridsForExport As List(Of GridView) = New List(Of GridView)
        Dim l_dxWorkbookPaths As List(Of String) = New List(Of String)
        Dim l_allColumns As List(Of GridColumn) = New List(Of GridColumn)

        Dim l_xlApplication As Excel.Application = p_Context.ExcelApplication

        Dim l_useProgressDialog As Boolean = False

        Dim l_progressDialog As CoreUI.ISimpleProgressWindow = Nothing

        Dim l_progressHandler As ProgressChangedEventHandler = Nothing

        Dim l_interfaceState As InterfaceState = Nothing

        'Setup an exception handler that means that the Restore and Close will always happen
        'even if there is an OperationCanceled or other exception
        Try

            Dim l_ProgressText As String = Nothing
            ' The progress text also doubles as the interface-lock message. An unsupported output
            ' value throws here, before the interface is locked.
            Select Case DevExReport.ReportOutput
                Case ReportDestinationType.PDF
                    l_ProgressText = CoreUI.PalTable.ProgressText(p_Context, CoreUI.PalTableProgressText.GeneratingPDFReport, Nothing, Nothing, Nothing)
                Case ReportDestinationType.Print
                    l_ProgressText = CoreUI.PalTable.ProgressText(p_Context, CoreUI.PalTableProgressText.GeneratingPrintReport, Nothing, Nothing, Nothing)
                Case ReportDestinationType.Excel
                    l_ProgressText = CoreUI.PalTable.ProgressText(p_Context, CoreUI.PalTableProgressText.GeneratingExcelReport, Nothing, Nothing, Nothing)
                Case Else
                    Throw New ArgumentOutOfRangeException(DevExReport.ReportOutput.ToString)
            End Select

            l_interfaceState = XLApplication.SetInterfaceState(l_xlApplication, l_ProgressText, False, True, True, True, True, False)

            ' Nothing entries in p_Grids are skipped silently. A grid that cannot print, or that
            ' exceeds the caps, aborts the whole report before any output starts.
            For Each l_Grid As GridView In p_Grids
                If l_Grid IsNot Nothing Then
                    If Not l_Grid.GridControl.IsPrintingAvailable Then
                        Throw New System.Exception(p_Context.CommonString(CommonString.CommandRequires, "DevExpress.XtraPrinting", Nothing, Nothing))
                    End If
                    '8/2017: Changing MAX_NUM_EXPORTABLE_ROWS_EXCEL from 100000 to 1000010 and message appropriately
                    If l_Grid.RowCount > 1000000 + 10 Then
                        Throw New System.Exception(CoreUI.PalTable.Message(p_Context, CoreUI.PalTableMessage.DataExportExcessiveData, 1000000.ToString("N0"), Nothing, Nothing))
                    End If
                    '9/2017: Adding string length constraint for exporting gridviews
                    If l_Grid.VisibleColumns.Count > 16000 + 10 Then
                        Throw New System.Exception(CoreUI.PalTable.Message(p_Context, CoreUI.PalTableMessage.DataExportExcessiveStringLength, 16000.ToString("N0"), Nothing, Nothing))
                    End If
                    l_validGridsForExport.Add(l_Grid)
                End If
            Next

            ' Holding Shift when the report starts turns progress off. This assigns the instance
            ' property, so later reports from the same Report object also run without a progress
            ' window until ShowProgress is set again.
            If System.Windows.Forms.Control.ModifierKeys = System.Windows.Forms.Keys.Shift Then ShowProgress = False

            If ShowProgress Then

                If Me.DevExReport.ReportOutput = ReportDestinationType.Excel Then

                    ' The Excel export runs grid by grid, so each grid's own percentage is scaled
                    ' into its slice of the bar. For example, with 3 grids, the second grid
                    ' (position 1) at 50% gives (0.5 × 1/3 + 1/3) × 100 = 50.
                    l_progressHandler = Sub(sender, e)
                                            If l_progressDialog IsNot Nothing Then

                                                Dim l_gridPosition As Integer = l_validGridsForExport.IndexOf(CType(sender, GridView))
                                                Dim l_gridCount As Integer = l_validGridsForExport.Count

                                                l_progressDialog.PercentDone = CInt(((e.ProgressPercentage / 100 * (1 / l_gridCount)) + (l_gridPosition / l_gridCount)) * 100)
                                                ' Throwing from inside the export event unwinds out
                                                ' of the DevExpress export call to the outer Catch,
                                                ' which displays the cancellation.
                                                If l_progressDialog.Canceled Then Throw New System.OperationCanceledException
                                            End If
                                        End Sub

                Else

                    ' PDF and print build one combined document, so the event's percentage is
                    ' shown as it is.
                    l_progressHandler = Sub(sender, e)
                                            If l_progressDialog IsNot Nothing Then

                                                l_progressDialog.PercentDone = e.ProgressPercentage
                                                If l_progressDialog.Canceled Then Throw New System.OperationCanceledException
                                            End If
                                        End Sub

                End If

                ' The handler is attached before the dialog variable is set. Until then the
                ' lambdas see l_progressDialog as Nothing and do nothing.
                For Each l_Grid As GridView In l_validGridsForExport
                    AddHandler l_Grid.PrintExportProgress, l_progressHandler
                Next

                If Me.ProgressDialog Is Nothing Then
                    l_progressDialog = p_Context.ShowSimpleProgressWindow(l_ProgressText, Nothing, p_Form, Nothing, True)
                    l_useProgressDialog = True
                Else
                    l_progressDialog = Me.ProgressDialog
                    l_useProgressDialog = False
                End If

            End If

            Select Case Me.DevExReport.ReportOutput

                Case ReportDestinationType.Excel

                    ' Captured before any report workbook is created. Its FileFormat decides
                    ' between xls and xlsx for the temporary exports, and it is re-activated
                    ' below.
                    Dim l_excelWorkbook = l_xlApplication.ActiveWorkbook

                    If l_progressDialog IsNot Nothing Then
                        l_progressDialog.AllowWindowingOperations(True)
                    End If

                    ' The first pass exports every non-empty grid to a temporary file. The second
                    ' pass copies those files into report worksheets, so the progress bar runs
                    ' twice from 0.
                    For Each l_gridView In l_validGridsForExport

                        ' An empty grid adds Nothing so that l_dxWorkbookPaths(i) stays aligned
                        ' with l_validGridsForExport(i) in the second pass.
                        If l_gridView.RowCount > 0 Then

                            'Find out if we have any non-printable columns
                            'and set them not to show in the workbook
                            Dim l_GVColumns As Columns.GridColumn() = l_gridView.VisibleColumns.ToArray
                            ' Columns are hidden rather than filtered in the export, because the
                            ' DevExpress export follows column visibility. Each hidden column is
                            ' recorded so it can be shown again after the copy and, as a fallback,
                            ' in Finally.
                            For i As Integer = 0 To l_GVColumns.Length - 1
                                Dim l_gridCol As GridColumn = l_GVColumns(i)
                                'Hide any non-printable columns
                                If l_gridCol.OptionsColumn.Printable = DefaultBoolean.False Then
                                    l_gridCol.Visible = False
                                    l_allColumns.Add(l_gridCol)
                                End If
                            Next

                            Dim l_dxWorkbookPath As String = GenerateDXWorkbook(l_gridView, l_excelWorkbook.FileFormat)
                            l_dxWorkbookPaths.Add(l_dxWorkbookPath)
                        Else
                            l_dxWorkbookPaths.Add(Nothing)
                        End If
                    Next

                    If l_progressDialog IsNot Nothing Then
                        l_progressDialog.ProgressText = CoreUI.PalTable.ProgressText(p_Context, CoreUI.PalTableProgressText.CreatingExcelWorkbook, Nothing, Nothing, Nothing)
                        l_progressDialog.PercentDone = 0
                    End If

                    ' The target workbook is activated before the report workbook object is built
                    ' when the report goes into the active workbook. For a new workbook it is
                    ' activated afterwards, returning focus to the original workbook.
                    If Me.DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook Then
                        l_excelWorkbook.Activate()
                    End If

                    Dim l_excelReportWorkbook As ExcelReportWorkbook = New ExcelReportWorkbook(p_Context, Me.DevExReport.ReportWhichExcelWorkbook)

                    If Me.DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook Then
                        l_excelWorkbook.Activate()
                    End If

                    For i As Integer = 0 To l_validGridsForExport.Count - 1

                        Dim l_gridView As GridView = l_validGridsForExport(i)

                        Dim l_dxWorkbook As Excel.Workbook = Nothing
                        Try

                            Dim l_excelReportWorksheet As ExcelReportWorksheet = Nothing

                            ' Falls back to "Sheet" when the view has no caption or only
                            ' whitespace.
                            Dim l_SheetName As String = If(String.IsNullOrWhiteSpace(l_gridView.ViewCaption), "Sheet", l_gridView.ViewCaption)

                            If l_gridView.RowCount > 0 Then

                                ' Each temporary file is opened read-only without notification,
                                ' and only its first worksheet is copied. The file is closed and
                                ' deleted in the inner Finally even when the copy or styling
                                ' fails.
                                l_dxWorkbook = l_xlApplication.Workbooks.Open(l_dxWorkbookPaths(i), ReadOnly:=True, Notify:=False)

                                Dim l_XLWorksheet As Excel.Worksheet = l_dxWorkbook.Worksheets(1)
                                l_excelReportWorksheet = l_excelReportWorkbook.NewReportWorksheet(l_SheetName, l_XLWorksheet)
                            Else
                                ' An empty grid still gets a report sheet, with no source sheet.
                                ' ApplyCustomizationsForGridExcelReport then writes the no-rows
                                ' message into it.
                                l_excelReportWorksheet = l_excelReportWorkbook.NewReportWorksheet(l_SheetName, Nothing)
                            End If

                            ApplyCustomizationsForGridExcelReport(p_Context, l_excelReportWorksheet, l_gridView)

                        Finally

                            If l_dxWorkbook IsNot Nothing Then
                                ' CloseDXWorkbook deletes the file here. The later File.Delete
                                ' pass in the outer Finally then finds nothing, which File.Delete
                                ' accepts without error.
                                CloseDXWorkbook(l_dxWorkbook, True)
                                l_dxWorkbook = Nothing
                            End If

                        End Try

                        If l_progressDialog IsNot Nothing Then
                            ' The second pass counts whole grids. For example, with 2 grids the
                            ' bar shows 50 after the first and 100 after the second. Cancellation
                            ' is checked only between grids.
                            l_progressDialog.PercentDone = CInt(((i + 1) / l_validGridsForExport.Count) * 100)
                            If l_progressDialog.Canceled Then Throw New OperationCanceledException
                        End If
                    Next

                    ' Columns are shown again as soon as the copy finishes, so the grids look
                    ' normal before the worksheet is activated. The Finally block repeats this for
                    ' the error path.
                    For Each c In l_allColumns
                        c.Visible = True
                    Next

                    l_excelReportWorkbook.ActivateFirstWorksheetCreated()

                    If Me.DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook Then
                        ' DIM 693 - Grid export focus
                        p_Context.ReparentModelessWindowsIfAppropriate(False, IntPtr.Zero)
                    End If

                Case ReportDestinationType.PDF, ReportDestinationType.Print

                    Dim l_DXReport As XtraReport = Nothing
                    Dim l_RowCellStyleEventHandler As RowCellStyleEventHandler = Nothing
                    Try
                        For Each l_gridView In l_validGridsForExport

                            Dim l_gv As GridView = l_gridView
                            ' In RowSelect mode, grids above 1,000 rows are cut to the first 1,000
                            ' visible rows by selecting them and printing selected rows only. For
                            ' example, 2,500 rows print visible rows 0 to 999. BeginSelection here
                            ' is paired with EndSelection in the Finally block.
                            If l_gv.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect Then
                                'Only if select mode
                                If l_gv.RowCount > MAX_NUM_EXPORTABLE_ROWS_PDF_AND_PRINT Then
                                    'Only do this for large grids, so incase some hidden rows, it won't exceed 1000.
                                    Dim l_FirstRowHandle As Integer = l_gv.GetVisibleRowHandle(0)
                                    Dim l_LastRowHandle As Integer = l_gv.GetVisibleRowHandle(MAX_NUM_EXPORTABLE_ROWS_PDF_AND_PRINT - 1)
                                    l_gv.OptionsPrint.PrintSelectedRowsOnly = True
                                    l_gv.BeginSelection()
                                    l_gv.ClearSelection()
                                    l_gv.SelectRows(l_FirstRowHandle, l_LastRowHandle)
                                End If
                            End If

                            If Me.DevExReport.ReportOutput = ReportDestinationType.PDF Then

                                ' In PDF output, each string cell's font is replaced through
                                ' CorrectPDFFont based on its content, while cells holding other
                                ' types keep their font. The handler is a new lambda for each
                                ' grid.
                                l_RowCellStyleEventHandler = Sub(s, e)
                                                                 If e.CellValue IsNot Nothing AndAlso e.CellValue.GetType = GetType(String) Then
                                                                     Dim l_content As String = e.CellValue.ToString
                                                                     Dim l_font As Font = e.Appearance.Font
                                                                     e.Appearance.Font = DXReportObject.CorrectPDFFont(l_content, l_font)
                                                                 End If
                                                             End Sub
                                AddHandler l_gridView.RowCellStyle, l_RowCellStyleEventHandler

                                '8/27/2019: Fix for Chinese characters in column headings for PDF    
                                For Each l_ColumnView As GridColumn In l_gridView.VisibleColumns
                                    ' Only the first caption containing Chinese characters is
                                    ' used, because the header panel has a single font for all
                                    ' column headers. UsePrintStyles makes the print appearance
                                    ' apply at all.
                                    If Galvator.DT.Core.StringUtil.ContainsChineseCharacters(l_ColumnView.Caption) Then
                                        Dim ChineseFont = l_gridView.AppearancePrint.HeaderPanel.Font
                                        l_gridView.AppearancePrint.HeaderPanel.Font = DXReportObject.CorrectPDFFont(l_ColumnView.Caption, ChineseFont)
                                        l_gridView.AppearancePrint.HeaderPanel.Options.UseFont = True
                                        l_gridView.OptionsPrint.UsePrintStyles = True
                                        Exit For
                                    End If
                                Next
                                ' Group rows have negative handles (-1, -2, ...), and RowCount -
                                ' DataRowCount gives how many are visible. For example, 12 rows
                                ' with 9 data rows checks handles -1 to -3, stopping at the first
                                ' group text with Chinese characters.
                                For GroupIndex As Integer = 1 To (l_gridView.RowCount - l_gridView.DataRowCount)
                                    Dim GroupRow = 0 - GroupIndex
                                    Dim GroupDisplayText = l_gridView.GetGroupRowDisplayText(GroupRow)
                                    If Galvator.DT.Core.StringUtil.ContainsChineseCharacters(GroupDisplayText) Then
                                        Dim ChineseFont = l_gridView.AppearancePrint.GroupRow.Font
                                        l_gridView.AppearancePrint.GroupRow.Font = DXReportObject.CorrectPDFFont(GroupDisplayText, ChineseFont)
                                        l_gridView.AppearancePrint.GroupRow.Options.UseFont = True
                                        l_gridView.OptionsPrint.UsePrintStyles = True
                                        Exit For
                                    End If
                                Next
                            End If
                            l_gv = Nothing
                        Next

                        ' The first grid's report becomes l_DXReport. The others go to
                        ' m_GridReports and are merged into it by GridReport_AfterPrint.
                        l_DXReport = BuildMainReport(l_validGridsForExport, p_Context)

                        ' The handler is attached before CreateDocument so the pages of the other
                        ' grids' reports are appended when the main document is built. It is
                        ' detached in the Finally block below.
                        AddHandler l_DXReport.AfterPrint, AddressOf GridReport_AfterPrint

                        l_DXReport.CreateDocument()

                        If Me.DevExReport.ReportOutput = ReportDestinationType.Print Then
                            ' For printing, an owned progress window is closed before the user is
                            ' queried. Setting it to Nothing keeps the outer Finally from closing
                            ' it a second time.
                            If l_progressDialog IsNot Nothing And l_useProgressDialog Then
                                l_progressDialog.Close()
                                l_progressDialog = Nothing
                            End If
                        End If

                        ' Exit Sub still runs this Finally block and the outer one, so selections,
                        ' handlers, column visibility and the interface state are restored when
                        ' the user declines.
                        If Not ReportPreview.QueryUser(p_Context, l_DXReport, p_Form, Me.DevExReport.ReportOutput) Then Exit Sub
                    Finally
                        ' Disposal needs l_DXReport, which is set only after BuildMainReport has
                        ' filled m_GridReports, so the list is current here.
                        If l_DXReport IsNot Nothing Then
                            RemoveHandler l_DXReport.AfterPrint, AddressOf GridReport_AfterPrint

                            For Each l_DXObject In m_GridReports
                                l_DXObject.Dispose()
                            Next

                            l_DXReport.Dispose()
                        End If
                        For Each l_gridView In l_validGridsForExport
                            Dim l_gv As GridView = l_gridView
                            ' Mirrors the condition used before export, so only grids that were
                            ' cut have their selection cleared, EndSelection called and
                            ' PrintSelectedRowsOnly turned off.
                            If l_gv.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect Then
                                'Only if select mode
                                If l_gv.RowCount > MAX_NUM_EXPORTABLE_ROWS_PDF_AND_PRINT Then
                                    l_gv.ClearSelection()
                                    l_gv.EndSelection()
                                    l_gv.OptionsPrint.PrintSelectedRowsOnly = False
                                End If
                            End If
                            l_gv = Nothing
                            If Me.DevExReport.ReportOutput = ReportDestinationType.PDF Then
                                RemoveHandler l_gridView.RowCellStyle, l_RowCellStyleEventHandler
                            End If
                        Next
                    End Try


                Case Else
                    Throw New ArgumentOutOfRangeException("ReportDestinationType")
            End Select

        Catch ex As Exception
            ' Unexpected error Or user-cancellation
            p_Context.DisplayAppException(ex, p_Context.CommonString(CommonString.CommandProcessingError, Nothing, Nothing, Nothing), True)
        Finally
            ' The cleanup order matters: the dialog closes and handlers are removed before columns
            ' are shown again. Temporary files are deleted only after the collection, and a file
            ' still locked just raises IOException, which is ignored.
            If l_progressDialog IsNot Nothing And l_useProgressDialog Then
                l_progressDialog.Close()
                l_progressDialog = Nothing
            End If
            ' Handlers were attached only when ShowProgress was True. The flag cannot change after
            ' that point, so the same condition matches the grids that received them.
            If ShowProgress Then
                For Each l_Grid As GridView In l_validGridsForExport
                    RemoveHandler l_Grid.PrintExportProgress, l_progressHandler
                Next
            End If
            For Each l_col In l_allColumns
                l_col.Visible = True
            Next
            If l_interfaceState IsNot Nothing Then
                l_interfaceState.Restore(l_xlApplication, False)
            End If
            GCUtil.CollectAndRunFinalizers()
            For Each l_path In l_dxWorkbookPaths
                If l_path IsNot Nothing Then
                    Try
                        IO.File.Delete(l_path)
                    Catch ex As IO.IOException
                    End Try
                End If
            Next
        End Try

    End Sub

    ''' <summary>
    ''' Exports one grid to a randomly named file in the temp folder and returns its full path; the
    ''' caller deletes it. Three lambdas hook the DevExpress export events. They apply column number
    ''' formats, merge group rows, insert pictures, and forward each event to this class's public
    ''' events with the grid as sender.
    ''' </summary>
    Private Function GenerateDXWorkbook(ByVal p_GridView As GridView, ByVal p_ExcelFileFormat As Excel.XlFileFormat) As String
        Dim l_destDir As String = IO.Path.GetTempPath
        Dim l_destFileName As String = IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName)

        ' Counted on entry, after the caller has hidden non-printable columns, so a group row
        ' merge spans exactly the exported columns.
        Dim gridColumns As Integer = p_GridView.VisibleColumns.Count
        Dim pictureColumns As New List(Of GridColumn)

        ' Runs once per exported column, before any rows. A text editor's XlsxFormatString becomes
        ' the Excel number format. Picture editor columns are collected here so AfterAddRow can
        ' insert their images.
        Dim l_CustomizeDocumentColumnHandler = Sub(e As DevExpress.Export.CustomizeDocumentColumnEventArgs)
                                                   Dim col As Columns.GridColumn = p_GridView.Columns.ColumnByFieldName(e.ColumnFieldName)
                                                   If col.ColumnEdit IsNot Nothing Then
                                                       Dim edit As RepositoryItemTextEdit = TryCast(col.ColumnEdit, RepositoryItemTextEdit)
                                                       If edit IsNot Nothing AndAlso Not String.IsNullOrEmpty(edit.XlsxFormatString) Then
                                                           e.DocumentColumn.Formatting.NumberFormat = edit.XlsxFormatString
                                                       End If
                                                       ' The editor's exact type is compared, so an editor
                                                       ' derived from RepositoryItemPictureEdit is not
                                                       ' treated as a picture column.
                                                       If col.ColumnEdit.GetType Is GetType(RepositoryItemPictureEdit) Then
                                                           pictureColumns.Add(col)
                                                       End If
                                                   End If
                                                   RaiseEvent CustomizeDocumentColumn(p_GridView, e)
                                               End Sub

        Dim l_CustomizeCellHandler = Sub(e As DevExpress.Export.CustomizeCellEventArgs)
                                         RaiseEvent CustomizeCell(p_GridView, e)
                                     End Sub

        Dim l_AfterAddRowHandler = Sub(e As DevExpress.Export.AfterAddRowEventArgs)
                                       If p_GridView.IsGroupRow(e.RowHandle) Then
                                           ' A group row is merged from column 0 to gridColumns -
                                           ' 1 on document row DocumentRow - 1. For example, 5
                                           ' exported columns merge columns 0 to 4 into one cell
                                           ' for the group caption.
                                           e.ExportContext.MergeCells(New XlCellRange(New XlCellPosition(0, e.DocumentRow - 1), New XlCellPosition(gridColumns - 1, e.DocumentRow - 1)))
                                       End If
                                       ' Rows with a negative data-source index get no
                                       ' picture and no AfterAddRow event.
                                       If e.DataSourceRowIndex >= 0 Then
                                           If p_GridView.IsDataRow(e.RowHandle) Then
                                               ' Each picture column's value is turned into an
                                               ' image: a Bitmap is used directly, a byte array is
                                               ' decoded through ImageConverter, and any other type
                                               ' is skipped. A null value or a decoding failure
                                               ' lands in the empty Catch, so that cell simply gets
                                               ' no picture.
                                               For Each picCol As GridColumn In pictureColumns
                                                   Try
                                                       Dim val As Object = p_GridView.GetRowCellValue(e.RowHandle, picCol)

                                                       'Image Size is not automatically specified
                                                       Dim image As Image
                                                       Dim imgType As Type = val.GetType
                                                       If imgType Is GetType(Bitmap) Then
                                                           image = CType(val, Image)
                                                       ElseIf imgType Is GetType(Byte()) Then
                                                           image = CType(New ImageConverter().ConvertFrom(val), Bitmap)
                                                       Else
                                                           Continue For
                                                       End If
                                                       ' The column position comes from the grid's
                                                       ' VisibleIndex, which matches the export column only
                                                       ' while the export keeps the visible column order.
                                                       e.ExportContext.InsertImage(image, New XlCellRange(New XlCellPosition(picCol.VisibleIndex, e.DocumentRow - 1)))
                                                   Catch ex As Exception

                                                   End Try
                                               Next
                                           End If
                                           RaiseEvent AfterAddRow(p_GridView, e)
                                       End If
                                   End Sub

        Dim l_gridView As GridView = p_GridView

        ' Same cut as PDF and print, but at 10,000 rows. For example, a RowSelect grid of 25,000
        ' rows exports only the first 10,000 visible rows. Finally restores the selection state
        ' whether or not the export succeeds.
        Dim l_ApplyRowRestriction As Boolean = (p_GridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect AndAlso
                                               p_GridView.RowCount > MAX_NUM_EXPORTABLE_ROWS_EXCEL)
        Try

            '8/7/2019: Export-to-Excel File Size Larger than for Original Grid
            'Limit the row constraints to the first 10,000 rows
            If l_ApplyRowRestriction Then
                Dim l_FirstRowHandle = l_gridView.GetVisibleRowHandle(0)
                Dim l_LastRowHandle = l_gridView.GetVisibleRowHandle(MAX_NUM_EXPORTABLE_ROWS_EXCEL - 1)

                l_gridView.OptionsPrint.PrintSelectedRowsOnly = True
                l_gridView.BeginSelection()
                l_gridView.ClearSelection()
                l_gridView.SelectRows(l_FirstRowHandle, l_LastRowHandle)
            End If

            ' xls options are used for the Excel 97-2003 and add-in formats, and xlsx options for
            ' any other format. The two option blocks set the same values.
            Select Case p_ExcelFileFormat
                Case Excel.XlFileFormat.xlExcel8, Excel.XlFileFormat.xlAddIn
                    Dim l_Options As XlsExportOptionsEx = New XlsExportOptionsEx
                    With l_Options
                        ' OfficeTheme exports raw, data-aware content so the later theme styling
                        ' supplies the look. ActualColors exports WYSIWYG so the grid's own colors
                        ' appear in the file.
                        .ExportType = If(Me.DevExReport.ColorScheme = ReportColorScheme.OfficeTheme, DevExpress.Export.ExportType.DataAware, DevExpress.Export.ExportType.WYSIWYG)
                        CType(l_Options, XlExportOptionsBase).RawDataMode = Me.DevExReport.ColorScheme = ReportColorScheme.OfficeTheme

                        ' With ExportAsValue, cells receive their underlying values. Otherwise
                        ' they receive display text, which ApplyCustomizationsForGridExcelReport
                        ' may later convert back to numbers.
                        CType(l_Options, XlExportOptionsBase).TextExportMode = If(Me.DevExReport.ExportAsValue, TextExportMode.Value, TextExportMode.Text)
                        CType(l_Options, XlsExportOptions).ExportMode = XlsExportMode.SingleFile

                        '8/2017 - N0001952: Handle grid View exports with error values
                        CType(l_Options, XlExportOptionsBase).IgnoreErrors = XlIgnoreErrors.NumberStoredAsText

                        .GroupState = DevExpress.Export.GroupState.Default
                        .AllowFixedColumns = DefaultBoolean.True
                        .AllowGrouping = DefaultBoolean.True
                        ' Sorting and filtering are turned off in the file, while grouping, fixed
                        ' columns and cell merging are kept.
                        .AllowSortingAndFiltering = DefaultBoolean.False
                        .ApplyFormattingToEntireColumn = DefaultBoolean.True
                        .AllowCellMerge = DefaultBoolean.True
                        .LayoutMode = DevExpress.Export.LayoutMode.Standard
                        CType(l_Options, XlExportOptionsBase).ShowGridLines = False
                    End With

                    AddHandler l_Options.CustomizeDocumentColumn, l_CustomizeDocumentColumnHandler
                    AddHandler l_Options.CustomizeCell, l_CustomizeCellHandler
                    AddHandler l_Options.AfterAddRow, l_AfterAddRowHandler

                    l_destFileName = IO.Path.Combine(l_destDir, l_destFileName & ".xls")

                    l_gridView.ExportToXls(l_destFileName, l_Options)

                Case Else
                    Dim l_Options As XlsxExportOptionsEx = New XlsxExportOptionsEx
                    With l_Options
                        .ExportType = If(Me.DevExReport.ColorScheme = ReportColorScheme.OfficeTheme, DevExpress.Export.ExportType.DataAware, DevExpress.Export.ExportType.WYSIWYG)
                        CType(l_Options, XlExportOptionsBase).RawDataMode = Me.DevExReport.ColorScheme = ReportColorScheme.OfficeTheme

                        CType(l_Options, XlExportOptionsBase).TextExportMode = If(Me.DevExReport.ExportAsValue, TextExportMode.Value, TextExportMode.Text)
                        CType(l_Options, XlsxExportOptions).ExportMode = XlsxExportMode.SingleFile

                        '8/2017 - N0001952: Handle grid View exports with error values
                        CType(l_Options, XlExportOptionsBase).IgnoreErrors = XlIgnoreErrors.NumberStoredAsText

                        .GroupState = DevExpress.Export.GroupState.Default
                        .AllowFixedColumns = DefaultBoolean.True
                        .AllowGrouping = DefaultBoolean.True
                        .AllowSortingAndFiltering = DefaultBoolean.False
                        .ApplyFormattingToEntireColumn = DefaultBoolean.True
                        .AllowCellMerge = DefaultBoolean.True
                        .LayoutMode = DevExpress.Export.LayoutMode.Standard
                        CType(l_Options, XlExportOptionsBase).ShowGridLines = False
                    End With

                    AddHandler l_Options.CustomizeDocumentColumn, l_CustomizeDocumentColumnHandler
                    AddHandler l_Options.CustomizeCell, l_CustomizeCellHandler
                    AddHandler l_Options.AfterAddRow, l_AfterAddRowHandler

                    ' The extension is added here, so the returned path always ends in .xls or
                    ' .xlsx, matching the branch taken.
                    l_destFileName = IO.Path.Combine(l_destDir, l_destFileName & ".xlsx")
                    l_gridView.ExportToXlsx(l_destFileName, l_Options)

            End Select

        Catch ex As Exception
            'Throw an exception immediately
            Throw ex

        Finally
            'Reset the GridView selection
            If l_ApplyRowRestriction Then
                l_gridView.ClearSelection()
                l_gridView.EndSelection()
                l_gridView.OptionsPrint.PrintSelectedRowsOnly = False
            End If
        End Try

        l_gridView = Nothing
        Return l_destFileName
    End Function

    ''' <summary>
    ''' Wraps each grid control in its own DXReportObject. The first becomes the returned main
    ''' report and the rest go into a fresh m_GridReports. With no grids, l_MainDXReport stays
    ''' Nothing and the export options access below throws, which the caller's Catch displays.
    ''' </summary>
    Private Function BuildMainReport(ByVal validGrids As IEnumerable(Of GridView), ByVal p_Context As ProductContext) As XtraReport

        Dim l_MainDXReport As DXReportObject = Nothing

        m_GridReports = New List(Of DXReportObject)

        For Each l_gridView In validGrids

            Dim l_NewDXReport As DXReportObject = New DXReportObject With {.ReportOutput = Me.DevExReport.ReportOutput}
            Dim l_reportHeader As DXPageHeader = New DXPageHeader(p_Context)

            If Me.DevExReport.ReportOutput <> ReportDestinationType.Excel Then

                l_NewDXReport.Bands.AddRange(New Band() {l_reportHeader})
                ' Every page header band after the first starts a new page, so each grid's report
                ' begins on its own page once the pages are merged.
                l_NewDXReport.Bands(BandKind.PageHeader).PageBreak = PageBreak.BeforeBandExceptFirstEntry

                'Limit the row constraints to the first 1,000 rows
                Dim l_ApplyRowRestriction As Boolean = (l_gridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect AndAlso
                                                       l_gridView.RowCount > MAX_NUM_EXPORTABLE_ROWS_PDF_AND_PRINT)


                'Calculate the Label name.
                Dim l_ReportName = Me.DevExReport.ReportName & If(l_ApplyRowRestriction,
                                                                   LocalizationMiscText(p_Context, "HeaderLabel", MAX_NUM_EXPORTABLE_ROWS_PDF_AND_PRINT.ToString("N0")),
                                                                   "")

                'Setup Report Header Title
                l_reportHeader.Initialize(l_ReportName, False)

                l_reportHeader.ReportTypeValue = l_gridView.ViewCaption

            Else
                ' For Excel output there is no header, and the page is made 50000 by 50000 so the
                ' grid is not split across pages.
                l_NewDXReport.PaperKind = PaperKind.Custom
                l_NewDXReport.PageHeight = 50000
                l_NewDXReport.PageWidth = 50000
            End If

            ' Create winforms control to host Devextreme control
            Dim winformsControl = New DevExpress.XtraReports.UI.WinControlContainer
            ' The print options are set on the grid itself, so they persist on the view after the
            ' report. SplitDataCellAcrossPages allows a tall cell to break across pages instead of
            ' being pushed to the next page.
            With l_gridView.OptionsPrint
                .AutoWidth = False
                .SplitDataCellAcrossPages = True
                .PrintHeader = True ' Applies to Column Header
            End With

            ' Set gridcontrol as winformsControl data container
            ' Add winformcontrol into report
            winformsControl.WinControl = l_gridView.GridControl
            l_NewDXReport.Bands(BandKind.Detail).Controls.AddRange(New XRControl() {winformsControl})
            ' Offsets the hosted grid 25 units down in the detail band.
            winformsControl.TopF = 25.0F

            If l_MainDXReport Is Nothing Then
                l_MainDXReport = l_NewDXReport
            Else
                m_GridReports.Add(l_NewDXReport)
            End If
        Next

        ' The PDF title and the preview's default save name come from ReportName.
        ' GridReport_AfterPrint sets them again on the report that raised the event.
        Dim opts As ExportOptions = l_MainDXReport.PrintingSystem.ExportOptions
        opts.Pdf.DocumentOptions.Title = Me.DevExReport.ReportName
        opts.PrintPreview.DefaultFileName = Me.DevExReport.ReportName

        Return l_MainDXReport
    End Function

    ''' <summary>
    ''' Styles a report worksheet after the grid data has been copied into it, then inserts two rows
    ''' at the top for the report header. On Error Resume Next makes every failing statement be
    ''' skipped silently. A missing range or shape therefore leaves that styling step undone instead
    ''' of stopping the report.
    ''' </summary>
    Private Sub ApplyCustomizationsForGridExcelReport(ByVal p_Context As XLUtil.AddinContext, ByVal p_ReportWS As ExcelReportWorksheet, ByVal p_GridView As GridView)

        On Error Resume Next

        With p_GridView

            If .RowCount > 0 Then

                p_ReportWS.ApplyDefaults(False, False, False)
                Dim l_reportRange As Excel.Range = XLWorksheet.UsedRange(p_ReportWS.ExcelWorksheet, False)
                p_ReportWS.ApplyStandardFont(l_reportRange)

                Select Case Me.DevExReport.ColorScheme
                    Case ReportColorScheme.OfficeTheme

                        With l_reportRange
                            Dim l_TableRange As Excel.Range = l_reportRange
                            ' The body is the used range minus its first row. For example, A1:E11
                            ' has 11 rows, is resized to 10 rows (A1:E10), and offset down one row
                            ' to give A2:E11.
                            Dim l_HeaderRange As Excel.Range = XLRange.Offset(XLRange.Resize(l_reportRange, .Rows.Count - 1, Integer.MinValue), 1, 0)
                            Dim l_TopHeaderRangeRow As Excel.Range = l_TableRange.Rows(1)
                            Dim l_LeftHeaderRange As Excel.Range = Nothing

                            Dim l_FixedColumnCount As Integer = 0
                            ' Only left-fixed columns are counted. They are then taken as the
                            ' first l_FixedColumnCount columns of the table, so the left header range assumes
                            ' those columns come out leftmost in the export. With no fixed
                            ' columns the range stays Nothing.
                            For Each c As GridColumn In p_GridView.VisibleColumns

                                If Not CoreUI.DXGridUtil.IsFixedColumn(c, FixedStyle.Left) Then
                                    ' Watch out, fixed columns may not be ordered at start
                                    Continue For
                                End If

                                ' The counter doubles as the table column index, so the n-th
                                ' left-fixed column found is styled as table column n. For
                                ' example, two left-fixed columns give columns 1 and 2.
                                l_FixedColumnCount += 1
                                Dim l_ColRng As Excel.Range = l_TableRange.Columns(l_FixedColumnCount)

                                l_LeftHeaderRange = XLRange.Union(l_LeftHeaderRange, l_ColRng)


                            Next

                            ' A medium outer border and hairline inner borders are set first. The
                            ' theme calls then style the top header row, the left fixed-column
                            ' block and the body.
                            XLRange.BorderAround(l_reportRange, Excel.XlBorderWeight.xlMedium)
                            l_HeaderRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline
                            l_HeaderRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline
                            .HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft
                            ExcelReportThemes.ApplyThemeToTableTopHeader(l_TopHeaderRangeRow, InsideBorderType.Vertical, TableType.Report)
                            ExcelReportThemes.ApplyThemeToTableLeftHeader(l_LeftHeaderRange, InsideBorderType.Horizontal, TableType.Report)
                            ExcelReportThemes.ApplyThemeToTableInterior(l_HeaderRange, InsideBorderType.HorizontalAndVertical, TableType.Report)

                            ' check first shape and align height of all others with first one
                            Dim l_FirstShapeTopLeftCellRow As Integer = -1
                            Dim l_FirstShapeHeight As Single = -1
                            Dim l_NewRowRange As Excel.Range = Nothing
                            For Each shape As Excel.Shape In .Worksheet.Shapes
                                Dim shapeTopLeftCellRow As Integer = shape.TopLeftCell.Row
                                If l_FirstShapeHeight < 0 Then
                                    'Only check height for first shape (they are all the same).
                                    'The trick is to un-scale (or scale down) the shape to Actual Size (100%) before reading its height.

                                    Dim l_PriorHeight As Single = shape.Height

                                    shape.Placement = Excel.XlPlacement.xlFreeFloating
                                    shape.ScaleHeight(1, Microsoft.Office.Core.MsoTriState.msoTrue)
                                    l_FirstShapeHeight = shape.Height

                                    shape.Height = l_PriorHeight
                                End If

                                ' This variable holds the row of the previous shape, so a row is
                                ' added to the union each time the row changes. For example,
                                ' pictures on rows 3, 3, 4 and 5 add rows 3, 4 and 5.
                                If l_FirstShapeTopLeftCellRow <> shapeTopLeftCellRow Then
                                    l_NewRowRange = XLRange.Union(l_NewRowRange, shape.TopLeftCell)
                                    l_FirstShapeTopLeftCellRow = shapeTopLeftCellRow
                                End If

                                shape.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
                                ' After measuring, each shape is locked to its aspect ratio and
                                ' set to move and size with its cell, so the row height change
                                ' below scales the pictures with the rows.
                                shape.Placement = Excel.XlPlacement.xlMoveAndSize

                            Next

                            If l_NewRowRange IsNot Nothing Then
                                l_NewRowRange.RowHeight = l_FirstShapeHeight
                            End If
                        End With

                    Case ReportColorScheme.ActualColors

                        For Each shape As Excel.Shape In l_reportRange.Worksheet.Shapes
                            shape.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
                            shape.Placement = Excel.XlPlacement.xlMoveAndSize

                        Next

                        'This function can cause problems with big historical processing report with lots of blank cells
                        'and is also quite slow. The reward is getting in some circumstances the Number Stored As Text
                        'error indicator but this is quite trivial and the user can easily recognize it and deal with it
                        If Not Me.DevExReport.ExportAsValue AndAlso l_reportRange.Cells.Count <= 1000000 Then
                            XLRange.ConvertNumberStoredAsText(p_Context, l_reportRange)
                        End If

                    Case Else
                        Throw New ArgumentOutOfRangeException("Color Scheme")
                End Select

            Else
                ' An empty grid gets the localized no-rows message in the sheet's current cell
                ' instead of a table.
                p_ReportWS.CurrentCell.Value = (CoreUI.PalTable.Message(p_Context, CoreUI.PalTableMessage.NoRowsAvailable, Nothing, Nothing, Nothing))
            End If

            ' Two blank rows are inserted above everything, pushing the table down so
            ' AddHeaderRange can write the title block starting at A1.
            p_ReportWS.ExcelWorksheet.Rows(1).EntireRow.Resize(2).Insert()

            ' Same test as the 10,000-row export cut, so the header notes the limit exactly when
            ' GenerateDXWorkbook exported a partial grid.
            Dim l_HideCheckboxCell As Boolean = p_GridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect AndAlso
                                           p_GridView.RowCount > MAX_NUM_EXPORTABLE_ROWS_EXCEL

            Dim l_ReportName = Me.DevExReport.ReportName & If(l_HideCheckboxCell,
                                                           LocalizationMiscText(p_Context, "HeaderLabel", MAX_NUM_EXPORTABLE_ROWS_EXCEL.ToString("N0")),
                                                           "")

            p_ReportWS.CurrentCell = p_ReportWS.ExcelWorksheet.Range("A1")
            p_ReportWS.AddHeaderRange(l_ReportName, CoreUI.SVGButtonImage.GridExport)
            p_ReportWS.AddSpacingColumn()

        End With

        On Error GoTo 0

    End Sub

    ''' <summary>
    ''' The full path is read before closing, because the workbook object cannot be queried
    ''' afterwards. FinalReleaseComObject drops the runtime's COM reference so Excel can release the
    ''' file before the optional delete.
    ''' </summary>
    Private Sub CloseDXWorkbook(p_XLWorkbook As Excel.Workbook, p_Delete As Boolean)
        Dim l_FilePath = IO.Path.Combine(p_XLWorkbook.Path, p_XLWorkbook.Name)
        XLWorkbook.CloseSilently(p_XLWorkbook)
        System.Runtime.InteropServices.Marshal.FinalReleaseComObject(p_XLWorkbook)
        If p_Delete Then My.Computer.FileSystem.DeleteFile(l_FilePath)
    End Sub

    ''' <summary>
    ''' Copies the main report's page setup onto each sub report, since those reports do not take it
    ''' on their own. It then builds each sub report's document and appends its pages to the main
    ''' document, in the order the grids were passed.
    ''' </summary>
    Private Sub GridReport_AfterPrint(sender As Object, e As System.EventArgs)
        ' The sender is cast to DXReportObject, so the handler must only be attached to a main
        ' report built by BuildMainReport.
        Dim newReport = CType(sender, DXReportObject)

        For Each l_DXReportObject In m_GridReports

            With l_DXReportObject
                Dim l_originalReport As DXReportObject = newReport

                'Cloning the Report Options because they don't automatically bind afterwards
                .Landscape = l_originalReport.Landscape
                .PaperKind = l_originalReport.PaperKind
                .PageSize = l_originalReport.PageSize
                .Margins = l_originalReport.Margins
                .PrintingSystem.Document.AutoFitToPagesWidth = l_originalReport.PrintingSystem.Document.AutoFitToPagesWidth
                .PrintingSystem.Document.ScaleFactor = l_originalReport.PrintingSystem.Document.ScaleFactor
                l_originalReport = Nothing

                ' The sub report has to be rebuilt after the page settings are copied, or its
                ' pages would keep their own paper size and scale.
                .CreateDocument(False)

            End With
            newReport.ModifyDocument(Sub(x) x.AddPages(l_DXReportObject.Pages))

        Next

        Dim opts As ExportOptions = newReport.PrintingSystem.ExportOptions
        opts.Pdf.DocumentOptions.Title = Me.DevExReport.ReportName
        opts.PrintPreview.DefaultFileName = Me.DevExReport.ReportName

    End Sub

    ''' <summary>
    ''' Raised from GenerateDXWorkbook's export lambdas with the grid being exported as sender. This
    ''' lets callers change column formats, cells or rows of the temporary workbook before it is
    ''' copied into the report.
    ''' </summary>
    Public Event CustomizeDocumentColumn(ByVal s As Views.Grid.GridView, ByVal e As DevExpress.Export.CustomizeDocumentColumnEventArgs)

    Public Event CustomizeCell(ByVal s As Views.Grid.GridView, ByVal e As DevExpress.Export.CustomizeCellEventArgs)

    Public Event AfterAddRow(ByVal s As Views.Grid.GridView, ByVal e As DevExpress.Export.AfterAddRowEventArgs)

#End Region

#Region "Vertical Grid Reporting"

    ''' <summary>
    ''' This overloaded method generates a grid report from all of the supplied VerticalGridControls
    ''' </summary>
    ''' <param name="p_Context">The ProductContext</param>
    ''' <param name="p_Form">The parent form of the grid.</param>
    ''' <param name="p_Grids">The DevEx WinForms grids</param>
    Public Sub GenerateVGridReport(p_Context As XLUtil.AddinContext, p_Form As System.Windows.Forms.Form,
                                  ParamArray p_Grids() As VGridControl)

        Dim l_progressText As String = Nothing

        Dim l_interfaceState As InterfaceState = Nothing

        Dim l_validVGridsForExport As List(Of VGridControl) = New List(Of VGridControl)

        Dim l_xlApplication As Excel.Application = p_Context.ExcelApplication

        Dim l_DXReport As XtraReport = Nothing

        'Setup an exception handler that means that the Restore and Close will always happen
        'even if there is an OperationCanceled or other exception
        Try

            Select Case DevExReport.ReportOutput
                Case ReportDestinationType.PDF
                    l_progressText = CoreUI.PalTable.ProgressText(p_Context, CoreUI.PalTableProgressText.GeneratingPDFReport, Nothing, Nothing, Nothing)
                Case ReportDestinationType.Print
                    l_progressText = CoreUI.PalTable.ProgressText(p_Context, CoreUI.PalTableProgressText.GeneratingPrintReport, Nothing, Nothing, Nothing)
                Case ReportDestinationType.Excel
                    l_progressText = CoreUI.PalTable.ProgressText(p_Context, CoreUI.PalTableProgressText.GeneratingExcelReport, Nothing, Nothing, Nothing)
                Case Else
                    Throw New ArgumentOutOfRangeException(DevExReport.ReportOutput.ToString)
            End Select

            l_interfaceState = XLApplication.SetInterfaceState(l_xlApplication, l_progressText, False, True, True, True, True, False)

            For Each l_Grid In p_Grids
                If l_Grid IsNot Nothing Then
                    If Not l_Grid.IsPrintingAvailable Then
                        Throw New Exception(p_Context.CommonString(CommonString.CommandRequires, "DevExpress.XtraPrinting", Nothing, Nothing))
                    End If
                    '9/2017: Adding string length constraint for exporting vertical gridcontrol
                    'Maximum row is ~16000. Some rows may be populated with long strings whilst other rows are not.
                    If l_Grid.RecordCount > 16000 + 10 Then
                        Throw New Exception(CoreUI.PalTable.Message(p_Context, CoreUI.PalTableMessage.DataExportExcessiveStringLength, 16000.ToString("N0"), Nothing, Nothing))
                    End If
                    'Check for excess data
                    If l_Grid.VisibleRows.Count > 1000000 + 10 Then
                        Throw New Exception(CoreUI.PalTable.Message(p_Context, CoreUI.PalTableMessage.DataExportExcessiveData, 1000000.ToString("N0"), Nothing, Nothing))
                    End If
                    l_validVGridsForExport.Add(l_Grid)
                End If
            Next

            ' Built for every output. For Excel the report's pages are not used; the report is
            ' only the export source.
            l_DXReport = BuildMainReport(l_validVGridsForExport, p_Context)

            If Me.DevExReport.ReportOutput <> ReportDestinationType.Excel Then

                ' Only PDF and print attach the merge handler. The Finally block removes it on
                ' every path, and removing a handler that was never attached does nothing.
                AddHandler l_DXReport.AfterPrint, AddressOf GridReport_AfterPrint
                l_DXReport.CreateDocument()

                If Not ReportPreview.QueryUser(p_Context, l_DXReport, p_Form, Me.DevExReport.ReportOutput) Then Exit Sub

            Else

                Dim l_excelWorkbook As Excel.Workbook = l_xlApplication.ActiveWorkbook

                Dim l_dxWorkbook As Excel.Workbook = Nothing

                Dim l_dxWorkbookPath As String = Nothing

                Try

                    ' All vertical grids share one temporary file. Grid i is read from worksheet i
                    ' + 1 of that file, and its index is kept even for empty grids.
                    l_dxWorkbookPath = GenerateDXWorkbook(l_DXReport, l_excelWorkbook.FileFormat)

                    If Me.DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook Then
                        l_excelWorkbook.Activate()
                    End If

                    Dim l_excelReportWorkbook As ExcelReportWorkbook = New ExcelReportWorkbook(p_Context, Me.DevExReport.ReportWhichExcelWorkbook)

                    If Me.DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook Then
                        l_excelWorkbook.Activate()
                    End If

                    l_dxWorkbook = l_xlApplication.Workbooks.Open(l_dxWorkbookPath, ReadOnly:=True, Notify:=False)

                    For i As Integer = 0 To l_validVGridsForExport.Count - 1

                        Dim l_vgridControl As VGridControl = l_validVGridsForExport(i)
                        Dim l_excelReportWorksheet As ExcelReportWorksheet = Nothing
                        Dim l_SheetName As String = If(String.IsNullOrWhiteSpace(l_vgridControl.Text), "Sheet", l_vgridControl.Text)

                        If l_vgridControl.RecordCount > 0 Then

                            Dim l_XLWorksheet As Excel.Worksheet = l_dxWorkbook.Worksheets(i + 1)

                            l_excelReportWorksheet = l_excelReportWorkbook.NewReportWorksheet(l_SheetName, l_XLWorksheet)

                        Else
                            l_excelReportWorksheet = l_excelReportWorkbook.NewReportWorksheet(l_SheetName, Nothing)
                        End If

                        ApplyCustomizationsForVGridExcelReport(p_Context, l_excelReportWorksheet, l_vgridControl)

                    Next

                    l_excelReportWorkbook.ActivateFirstWorksheetCreated()

                    If Me.DevExReport.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook Then
                        ' DIM 693 - Grid export focus
                        p_Context.ReparentModelessWindowsIfAppropriate(False, IntPtr.Zero)
                    End If

                Finally
                    If l_dxWorkbook IsNot Nothing Then
                        ' The temporary file is kept when InDevelopmentMode is True, otherwise it
                        ' is deleted on close.
                        CloseDXWorkbook(l_dxWorkbook, Not p_Context.InDevelopmentMode)
                        l_dxWorkbook = Nothing
                    End If
                End Try

            End If

        Catch ex As Exception
            ' Unexpected error Or user-cancellation
            p_Context.DisplayAppException(ex, p_Context.CommonString(CommonString.CommandProcessingError, Nothing, Nothing, Nothing), True)
        Finally
            ' Sub reports are disposed only when the main report was built, so m_GridReports is
            ' the list filled by that same BuildMainReport call.
            If l_DXReport IsNot Nothing Then
                RemoveHandler l_DXReport.AfterPrint, AddressOf GridReport_AfterPrint

                For Each l_DXObject In m_GridReports
                    l_DXObject.Dispose()
                Next

                l_DXReport.Dispose()
            End If
            If l_interfaceState IsNot Nothing Then
                l_interfaceState.Restore(l_xlApplication, False)
            End If
            GCUtil.CollectAndRunFinalizers()
        End Try

    End Sub

    ''' <summary>
    ''' Exports a whole report to a random temp file in page-by-page single-file mode and returns
    ''' the path. The settings are written into DevExReport's own ExportOptions, so they persist
    ''' there after the call.
    ''' </summary>
    Private Function GenerateDXWorkbook(ByVal p_DXReport As XtraReport, ByVal p_ExcelFileFormat As Excel.XlFileFormat) As String
        Dim l_destDir As String = IO.Path.GetTempPath
        Dim l_destFileName As String = IO.Path.GetFileNameWithoutExtension(IO.Path.GetRandomFileName)

        Select Case p_ExcelFileFormat
            Case Excel.XlFileFormat.xlExcel8, Excel.XlFileFormat.xlAddIn
                Dim l_Options As XlsExportOptions = Me.DevExReport.ExportOptions.Xls
                With l_Options
                    CType(l_Options, XlExportOptionsBase).TextExportMode = If(Me.DevExReport.ExportAsValue, TextExportMode.Value, TextExportMode.Text)
                    CType(l_Options, XlsExportOptions).ExportMode = XlsExportMode.SingleFilePageByPage
                    ' RawDataMode is always off here, whatever the color scheme, so the export
                    ' keeps the report's layout.
                    CType(l_Options, XlExportOptionsBase).RawDataMode = False

                    '8/2017 - N0001952: Handle grid View exports with error values
                    CType(l_Options, XlExportOptionsBase).IgnoreErrors = XlIgnoreErrors.NumberStoredAsText
                End With

                l_destFileName = IO.Path.Combine(l_destDir, l_destFileName & ".xls")
                p_DXReport.ExportToXls(l_destFileName, l_Options)

            Case Else
                Dim l_Options As XlsxExportOptions = Me.DevExReport.ExportOptions.Xlsx
                With l_Options
                    CType(l_Options, XlExportOptionsBase).TextExportMode = If(Me.DevExReport.ExportAsValue, TextExportMode.Value, TextExportMode.Text)
                    CType(l_Options, XlsxExportOptions).ExportMode = XlsxExportMode.SingleFilePageByPage
                    CType(l_Options, XlExportOptionsBase).RawDataMode = False

                    '8/2017 - N0001952: Handle grid View exports with error values
                    CType(l_Options, XlExportOptionsBase).IgnoreErrors = XlIgnoreErrors.NumberStoredAsText
                End With

                l_destFileName = IO.Path.Combine(l_destDir, l_destFileName & ".xlsx")
                p_DXReport.ExportToXlsx(l_destFileName, l_Options)

        End Select

        Return l_destFileName
    End Function

    ''' <summary>
    ''' Same wrapping as the grid overload, without the row-limit title or the PDF title options. In
    ''' the Excel case, the page size reuses the 10,000 Excel row constant as its height and width.
    ''' </summary>
    Private Function BuildMainReport(ByVal validGrids As List(Of VGridControl), ByVal p_Context As ProductContext) As XtraReport

        Dim l_MainDXReport As XtraReport = Nothing

        'Setup the list of sub report objects
        m_GridReports = New List(Of DXReportObject)

        For Each l_gridControl In validGrids

            Dim l_NewDXReport As DXReportObject = New DXReportObject With {.ReportOutput = Me.DevExReport.ReportOutput}
            Dim l_reportHeader As DXPageHeader = New DXPageHeader(p_Context)

            If Me.DevExReport.ReportOutput <> ReportDestinationType.Excel Then

                l_NewDXReport.Bands.AddRange(New Band() {l_reportHeader})
                l_NewDXReport.Bands(BandKind.PageHeader).PageBreak = PageBreak.BeforeBandExceptFirstEntry

                'Setup Report Header Title
                l_reportHeader.Initialize(Me.DevExReport.ReportName, False)

                l_reportHeader.ReportTypeValue = l_gridControl.Text

            Else
                l_NewDXReport.PaperKind = PaperKind.Custom
                l_NewDXReport.PageHeight = MAX_NUM_EXPORTABLE_ROWS_EXCEL
                l_NewDXReport.PageWidth = MAX_NUM_EXPORTABLE_ROWS_EXCEL
            End If

            ' Create winforms control to host Devextreme control
            Dim winformsControl = New DevExpress.XtraReports.UI.WinControlContainer

            l_NewDXReport.Bands(BandKind.Detail).Controls.AddRange(New XRControl() {winformsControl})
            winformsControl.WinControl = l_gridControl
            winformsControl.TopF = 25.0F

            If l_MainDXReport Is Nothing Then
                l_MainDXReport = l_NewDXReport
            Else
                m_GridReports.Add(l_NewDXReport)
            End If
        Next

        Return l_MainDXReport
    End Function

    ''' <summary>
    ''' Vertical grid counterpart of ApplyCustomizationsForGridExcelReport. It removes the first
    ''' copied row, styles the table with the first row as top header and the first column as left
    ''' header, then inserts the header rows. On Error Resume Next makes every failing statement be
    ''' skipped silently.
    ''' </summary>
    Private Sub ApplyCustomizationsForVGridExcelReport(ByVal p_Context As XLUtil.AddinContext, ByVal p_ReportWS As ExcelReportWorksheet, ByVal p_Grid As VGridControl)

        On Error Resume Next

        With p_Grid

            If .RecordCount > 0 Then

                ' The first row is deleted before the used range is measured, so the styled table
                ' starts with what was the second exported row.
                Dim l_excelRange As Excel.Range = p_ReportWS.ExcelWorksheet.Rows(1)
                l_excelRange.Delete(Excel.XlDeleteShiftDirection.xlShiftUp)

                p_ReportWS.ApplyDefaults(False, False, False)
                Dim l_reportRange As Excel.Range = XLWorksheet.UsedRange(p_ReportWS.ExcelWorksheet, False)
                p_ReportWS.ApplyStandardFont(l_reportRange)

                If Me.DevExReport.ColorScheme = ReportColorScheme.OfficeTheme Then

                    With l_reportRange
                        Dim l_TableRange As Excel.Range = l_reportRange
                        Dim l_HeaderRange As Excel.Range
                        Dim l_TopHeaderRangeRow As Excel.Range = l_TableRange.Rows(1)
                        Dim l_LeftHeaderRangeColumn As Excel.Range = l_TableRange.Columns(1)
                        ' The body is the table minus its first row. For example, A1:D8 becomes
                        ' A2:D8.
                        l_HeaderRange = XLRange.Offset(XLRange.Resize(l_reportRange, .Rows.Count - 1, Integer.MinValue), 1, 0)

                        l_TableRange.Borders(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlMedium
                        l_TableRange.Borders(Excel.XlBordersIndex.xlEdgeLeft).Weight = Excel.XlBorderWeight.xlMedium
                        l_TableRange.Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlMedium
                        l_TableRange.Borders(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlMedium
                        l_TableRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

                        l_HeaderRange.Borders(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlHairline
                        l_HeaderRange.Borders(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlHairline

                        ExcelReportThemes.ApplyThemeToTableTopHeader(l_TopHeaderRangeRow, InsideBorderType.Vertical, TableType.Report)
                        ExcelReportThemes.ApplyThemeToTableLeftHeader(l_LeftHeaderRangeColumn, InsideBorderType.Horizontal, TableType.Report)
                        ExcelReportThemes.ApplyThemeToTableInterior(l_HeaderRange, InsideBorderType.HorizontalAndVertical, TableType.Report)

                    End With

                End If

                ' Shapes are anchored to move and size with their cells for both color schemes.
                ' Unlike the grid version, row heights are not adjusted.
                For Each shape As Excel.Shape In l_reportRange.Worksheet.Shapes
                    shape.LockAspectRatio = Microsoft.Office.Core.MsoTriState.msoTrue
                    shape.Placement = Excel.XlPlacement.xlMoveAndSize

                Next

                'This function can cause problems with big grids full of null values (such as percentages)
                'This function can cause problems with big historical processing report with lots of blank cells
                'and is also quite slow. The reward is getting in some circumstances the Number Stored As Text
                'error indicator but this is quite trivial and the user can easily recognize it and deal with it
                If Not Me.DevExReport.ExportAsValue AndAlso l_reportRange.Cells.Count <= 1000000 Then XLRange.ConvertNumberStoredAsText(p_Context, l_reportRange)

            Else
                p_ReportWS.CurrentCell.Value = (CoreUI.PalTable.Message(p_Context, CoreUI.PalTableMessage.NoRowsAvailable, Nothing, Nothing, Nothing))
            End If

            p_ReportWS.ExcelWorksheet.Rows(1).EntireRow.Resize(2).Insert()

            p_ReportWS.CurrentCell = p_ReportWS.ExcelWorksheet.Range("A1")
            p_ReportWS.AddHeaderRange(Me.DevExReport.ReportName, CoreUI.SVGButtonImage.GridExport)
            p_ReportWS.AddSpacingColumn()

        End With

        On Error GoTo 0

    End Sub

#End Region

#Region "Report Helpers"

    ''' <summary>
    ''' Looks up a reporting resource under the "Report_MiscText_" prefix. For example,
    ''' "PDFReportTitle" reads "Report_MiscText_PDFReportTitle", with up to three substitution
    ''' arguments.
    ''' </summary>
    Private Function LocalizationMiscText(ByVal p_Context As Galvator.DT.Core.ProductContext, ByVal p_Value As String, Optional ByVal p_SubstitutionArg0 As String = Nothing, Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing) As String
        Return p_Context.ResourceString(LocalizedStringCategory.Reporting, "Report_MiscText_" & p_Value, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

    ''' <summary>
    ''' Same lookup with the "Report_Message_" prefix. For example, "GeneratingTemplateReport" reads
    ''' "Report_Message_GeneratingTemplateReport".
    ''' </summary>
    Private Function LocalizationMessage(ByVal p_Context As Galvator.DT.Core.ProductContext, ByVal p_Value As String, Optional ByVal p_SubstitutionArg0 As String = Nothing, Optional ByVal p_SubstitutionArg1 As String = Nothing, Optional ByVal p_SubstitutionArg2 As String = Nothing) As String
        Return p_Context.ResourceString(LocalizedStringCategory.Reporting, "Report_Message_" & p_Value, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, Nothing)
    End Function

#End Region

End Class
