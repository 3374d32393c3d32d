' Exports optimization results into Excel by way of an intermediate report file. Each public entry
' method builds one or more DXOptimizationReport objects and merges their pages into one main
' report. It hooks the sheet-naming event and a progress reflector, then exports to a temporary
' workbook in the temp folder. CopyWorkbookSheets opens that file and CopyWorkSheets copies each
' sheet into the active workbook or a new one, marking and sizing each copy and calling
' PostDevExUpdateProcess for header and log data. The temporary workbook is then closed and
' deleted. The shared s_ProgressBarWindow must be set by LinkProgressBarToReport before export so
' progress events reach the visible window.
Imports DevExpress.Utils
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.Office.Interop
Imports Galvator.Evolver.Main
Imports Galvator.DT.Reporting
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports System.Windows.Forms
Imports System.Drawing
Imports System.IO
Imports System.Reflection

Public Class ReportServer

    ''' <summary>
    ''' The defined name written to every copied report sheet, with the value "=true";
    ''' RemoveNonReportSheets keeps only sheets that carry it.
    ''' </summary>
    Public Const EVOLVER_REPORTS_INTERNAL_IDENTIFIER As String = "_Evolver_EvolverReport"
    ''' <summary>
    ''' Marker strings placed in exported cells; of these, PostDevExUpdateProcess searches for
    ''' OPT_CELLCOMMENT_PLACEHOLDER and replaces it with a localized title and a cell comment.
    ''' </summary>
    Public Const CELL_REF_PLACEHOLDER As String = "|CellRefPlaceholder"
    Public Const CELL_SIMDATA_PLACEHOLDER As String = "|SimDataPlaceholder"
    Public Const OPT_CELLREF_PLACEHOLDER As String = "|OptDataPlaceholder"
    Public Const OPT_STATS_PLACEHOLDER As String = "|OptData_Stats_Placeholder"
    Public Const OPT_EFCONSTRAINEDVALUE_PLACEHOLDER As String = "|OptData_EFConstrainedValue_Placeholder"
    Public Const OPT_HARDCONSTRAINTS_PLACEHOLDER As String = "|OptData_HardConstraints_Placeholder"
    Public Const OPT_SOFTCONSTRAINTS_PLACEHOLDER As String = "|OptData_SoftConstraints_Placeholder"
    Public Const OPT_CELLCOMMENT_PLACEHOLDER As String = "|Opt_Comment_Placeholder"

    ''' <summary>
    '''    Maximum number of rows of report data that can be exported to Excel
    '''    in a particular worksheet.
    ''' </summary>
    Public Const MAX_NUM_EXPORT_ROWS As Integer = 1000000    ' approx 1 million

    ' Private class-level variable(s)
    Private Shared s_ProgressBarWindow As ISimpleProgressWindow

    ''' <summary>Function to "link" the progress bar in the report to the one provided</summary>
    Private Shared Sub p_SimpleProgressWindow_IncreaseValue(sender As Object, e As EventArgs)
        ' The window is shared across calls, so progress goes to whichever window
        ' LinkProgressBarToReport linked last; with none linked, events are ignored.
        If s_ProgressBarWindow IsNot Nothing Then
            ' The arguments are read as ChangingEventArgs, and their NewValue is converted to an
            ' integer and shown as the percent done.
            s_ProgressBarWindow.PercentDone = CInt(DirectCast(e, ChangingEventArgs).NewValue)
        End If
    End Sub

    ''' <summary>
    ''' Copies every source sheet into the destination in order, each one placed directly after the
    ''' previous copy, starting after p_CurrentWorksheet or after the last worksheet. Progress runs
    ''' from 0 to sheet count times 100, advancing 100 per sheet, and cancellation is checked after
    ''' each sheet.
    ''' </summary>
    Private Shared Sub CopyWorkSheets(
            p_Context As ProductContext,
            ByRef p_SourceWorkBook As Excel.Workbook,
            ByRef p_DestinationWorkBook As Excel.Workbook,
            ByRef p_ExcelSheetNames As List(Of ExcelPage),
            p_SimpleProgressWindow As ISimpleProgressWindow,
            p_CurrentWorksheet As Excel.Worksheet,
            ByRef p_WarningReportWorksheet As Excel.Worksheet)

        ' A Static local is created on the first call only and reused by all later calls, whatever
        ' context they pass.
        Static lookup As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.StringDefinitionReports, "Reports")
        Dim targetWorksheet As Excel.Worksheet = Nothing
        Dim worksheetname As String

        ' The maximum is sheet count times 100; for example, 3 sheets give 300, and CurrentCount
        ' reaches 100, 200 and 300 as each sheet finishes.
        DT.Reporting.Utilities.InitializeProgressWindowIfExist(p_SimpleProgressWindow, lookup.ResourceString("ProgressWindow_Status_ExportingExcelSheets"), p_SourceWorkBook.Worksheets.Count * 100)
        If p_CurrentWorksheet Is Nothing Then
            ' With no starting sheet, as in the new-workbook case, copies go after the
            ' destination's last worksheet.
            p_CurrentWorksheet = CType(p_DestinationWorkBook.Sheets(p_DestinationWorkBook.Worksheets.Count), Excel.Worksheet)
        End If
        targetWorksheet = p_CurrentWorksheet

        ' Copy all worksheets from the source to the destination
        For index = 1 To p_SourceWorkBook.Worksheets.Count
            ' The name is read before copying, and a unique variant is generated when the
            ' destination already has it, because Excel rejects renaming a sheet to a name already
            ' in the workbook.
            worksheetname = CType(p_SourceWorkBook.Sheets(index), Excel.Worksheet).Name
            If XLWorksheet.Exists(p_DestinationWorkBook, worksheetname) Then
                worksheetname = XLWorksheet.GenerateUniqueName(p_DestinationWorkBook, worksheetname)
            End If
            ' Copy with the After argument alone places the copy immediately after
            ' targetWorksheet.
            CType(p_SourceWorkBook.Sheets(index), Excel.Worksheet).Copy(, targetWorksheet)
            ' Only the first p_ExcelSheetNames.Count sheets are renamed, marked and sized; index
            ' is 1-based while the page list is 0-based, hence index - 1 below. Extra sheets stay
            ' unmarked and are removed later in the new-workbook case.
            If index <= p_ExcelSheetNames.Count Then
                ' Steps forward past hidden sheets to the next visible one, normally the copy just
                ' made; it becomes the anchor for the next copy, which keeps the source order.
                Do
                    targetWorksheet = CType(p_DestinationWorkBook.Sheets(targetWorksheet.Index + 1), Excel.Worksheet)
                Loop Until targetWorksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible

                targetWorksheet.Name = worksheetname
                XLWorksheet.DefinedNameSetStringValue(targetWorksheet, EVOLVER_REPORTS_INTERNAL_IDENTIFIER, "=true")
                ' Excel honours FitToPagesWide and FitToPagesTall only when Zoom is False, so this
                ' must be set first.
                targetWorksheet.PageSetup.Zoom = False

                ' Keep the original orientation for the described worksheets
                If Not p_ExcelSheetNames(index - 1).ExcelSheetIsLandscape Then
                    ' Portrait pages are fitted one page wide with any height; landscape pages
                    ' below are fitted one page tall with any width.
                    targetWorksheet.PageSetup.FitToPagesWide = 1
                    targetWorksheet.PageSetup.FitToPagesTall = False
                Else
                    targetWorksheet.PageSetup.FitToPagesWide = False
                    targetWorksheet.PageSetup.FitToPagesTall = 1
                End If

                If p_ExcelSheetNames(index - 1).RequirePostDevExUpdate Then
                    ' Passes 100 as the progress factor; PostDevExUpdateProcess hands 80 of that
                    ' to the log-data step.
                    PostDevExUpdateProcess(p_Context, p_DestinationWorkBook, p_ExcelSheetNames, p_SimpleProgressWindow, index, targetWorksheet, lookup, 100)
                End If
            End If
            p_SimpleProgressWindow.CurrentCount = index * 100
            ' Throwing here unwinds through CopyWorkbookSheets, whose Catch closes and deletes the
            ' temporary file and whose Finally restores the selection.
            If DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
                Throw New OperationCanceledException
            End If
        Next
        ' Forces a collection and finalizer run after the loop, so the wrappers for the many Excel
        ' objects touched in it can be released.
        Galvator.DT.Core.GCUtil.CollectAndRunFinalizers()
    End Sub

    ''' <summary>Delete unwanted worksheets in a workbook for exporting reports to Excel</summary>
    ''' <param name="p_Workbook">Excel workbook</param>
    Private Shared Sub RemoveNonReportSheets(
            p_Workbook As Excel.Workbook)
        For Each worksheet As Excel.Worksheet In p_Workbook.Worksheets
            ' The test reads each sheet's own names, so only sheets without the marker are removed.
            ' The count check keeps one sheet, since a workbook cannot have none.
            If Not XLWorksheet.DefinedNameExists(worksheet, EVOLVER_REPORTS_INTERNAL_IDENTIFIER) AndAlso p_Workbook.Worksheets.Count > 1 Then
                XLWorksheet.DeleteSilently(worksheet)
            End If
        Next
    End Sub

    ''' <summary>Generate file name for a temporary excel files</summary>
    ''' <param name="p_Name">Name of the file</param>
    ''' <param name="p_Folder">Name of the folder where the file will be stored. Default RiskReportFolder</param>
    Private Shared Function TempQualifiedFileName(
            p_Name As String,
            Optional p_Folder As String = "RiskReportFolder") As String
        ' GetTempPath ends with a separator, so the folder is, for example,
        ' <temp>\RiskReportFolder. Repeated calls with the same name return the same path, so each
        ' report reuses one file.
        If Not Directory.Exists(Path.GetTempPath() & p_Folder) Then
            Directory.CreateDirectory(Path.GetTempPath() & p_Folder)
        End If
        Return Path.GetTempPath() & p_Folder & "\" & p_Name
    End Function

    ''' <summary>
    ''' Returns True only when the report goes into the active workbook and that workbook uses one
    ''' of the three legacy .xls formats. Callers then export the temporary file as .xls so source
    ''' and destination formats match for sheet copying; a new workbook always gets .xlsx.
    ''' </summary>
    Private Shared Function DestinationWorkbookIsInOldXLSFormat(
            p_reportWhichExcelWorkbook As ReportExcelWorkbookType,
            p_SourceWorkbook As Excel.Workbook) As Boolean

        If p_reportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook Then
            Select Case p_SourceWorkbook.FileFormat
                Case Excel.XlFileFormat.xlExcel5
                    Return True
                Case Excel.XlFileFormat.xlExcel8
                    Return True
                Case Excel.XlFileFormat.xlExcel9795
                    Return True
                Case Else
                    Return False
            End Select
        Else
            Return False
        End If
    End Function

#Region "Report service"

    ''' <summary>
    ''' Attaches a fresh, never-shown ProgressBarControl as the printing system's progress
    ''' reflector; its position changes feed the shared handler, which forwards them to
    ''' p_SimpleProgressWindow.
    ''' </summary>
    Private Shared Sub LinkProgressBarToReport(p_DXReport As DXReportObject, p_SimpleProgressWindow As ISimpleProgressWindow)
        Dim progressBar = New ProgressBarControl
        CType(p_DXReport, XtraReport).PrintingSystem.ProgressReflector = New DevExpress.XtraPrinting.Native.ReflectorBar(progressBar)
        s_ProgressBarWindow = p_SimpleProgressWindow
        AddHandler progressBar.PositionChanged, AddressOf p_SimpleProgressWindow_IncreaseValue
    End Sub

    ''' <summary>
    ''' Opens the exported temporary file read-only without updating links, chooses the destination,
    ''' and runs CopyWorkSheets. It always closes and deletes the temporary workbook. The ByRef
    ''' parameters return the destination workbook and the sheet left selected.
    ''' </summary>
    Private Shared Sub CopyWorkbookSheets(
            p_Context As EvolverContext,
            p_Report As Report,
            reportWhichExcelWorkbook As ReportExcelWorkbookType,
            tempExcelFilepath As String,
            p_ExcelPages As List(Of ExcelPage),
            p_SimpleProgressWindow As ISimpleProgressWindow,
            ByRef destinationWorkbook As Excel.Workbook,
            ByRef currentWorksheet As Excel.Worksheet,
            ByRef warningReportWorksheet As Excel.Worksheet)

        Dim sourceWorkbook As Excel.Workbook = Nothing

        Try
            ' Export is finished here, so the report's progress reflector is reset; from now on
            ' progress is driven by CopyWorkSheets.
            p_Report.DevExReport.PrintingSystem.ResetProgressReflector()

            ' The active workbook is read before the temporary file is opened, because opening it
            ' makes the temporary workbook active.
            destinationWorkbook = p_Context.ExcelApplication.ActiveWorkbook

            sourceWorkbook = p_Context.ExcelApplication.Workbooks.Open(tempExcelFilepath,
                                                                        UpdateLinks:=False,
                                                                        ReadOnly:=True)

            If reportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook Then
                ' Reactivates the destination, which lost focus when the temporary file opened;
                ' DoEvents lets Excel process the switch before sheets are copied.
                destinationWorkbook.Activate()
                Application.DoEvents()

                Dim workSheetCount = destinationWorkbook.Worksheets.Count

                ' Scans backwards for the last visible sheet, which must exist because Excel keeps
                ' at least one visible. For example, with 5 sheets and sheet 5 hidden, the loop
                ' stops on sheet 4 with workSheetCount = 4.
                Do
                    currentWorksheet = CType(destinationWorkbook.Worksheets(workSheetCount), Excel.Worksheet)
                    If currentWorksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible Then Exit Do
                    workSheetCount -= 1
                Loop

                CopyWorkSheets(p_Context, sourceWorkbook, destinationWorkbook, p_ExcelPages, p_SimpleProgressWindow, currentWorksheet, warningReportWorksheet)

                ' Points at the position right after that last visible sheet, which now holds the
                ' first copied sheet; in the example above this is sheet 5.
                currentWorksheet = CType(destinationWorkbook.Worksheets(workSheetCount + 1), Excel.Worksheet)

            Else    ' existing case was not chosen, paste to a new workbook
                ' The new workbook's default sheets carry no marker, so the Finally block removes
                ' them once the copies exist.
                destinationWorkbook = XLWorkbook.Create(p_Context.ExcelApplication)

                CopyWorkSheets(p_Context, sourceWorkbook, destinationWorkbook, p_ExcelPages, p_SimpleProgressWindow, Nothing, warningReportWorksheet)
            End If
        Catch ex As Exception
            ' Only when the temporary workbook was opened is it closed and its file deleted; it is
            ' set to Nothing so the Finally block does not close it again, and the error is
            ' rethrown.
            If sourceWorkbook IsNot Nothing Then
                XLWorkbook.CloseSilently(sourceWorkbook)
                sourceWorkbook = Nothing
                My.Computer.FileSystem.DeleteFile(tempExcelFilepath)
            End If
            Throw ex
        Finally
            ' Runs on success and failure. In the new-workbook case unmarked sheets are deleted
            ' first, then the first remaining sheet becomes the current one.
            If reportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook AndAlso destinationWorkbook IsNot Nothing Then
                RemoveNonReportSheets(destinationWorkbook)
                currentWorksheet = CType(destinationWorkbook.Worksheets(1), Excel.Worksheet)
            End If

            If sourceWorkbook IsNot Nothing Then CloseTemporalWorkbook(sourceWorkbook)

            Application.DoEvents()
            If destinationWorkbook IsNot Nothing Then
                destinationWorkbook.Activate()
                Application.DoEvents()
            End If

            ' Select is called only on a visible sheet, because Excel cannot select a hidden one.
            If currentWorksheet IsNot Nothing AndAlso
               currentWorksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible Then
                currentWorksheet.Select()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads the full path before closing because the workbook object cannot be used afterwards.
    ''' The file is deleted after closing, and the caller's reference is cleared through ByRef.
    ''' </summary>
    Private Shared Sub CloseTemporalWorkbook(ByRef tempWorkbook As Excel.Workbook)
        If tempWorkbook IsNot Nothing Then
            Dim name = tempWorkbook.FullName
            tempWorkbook.Activate()
            Application.DoEvents()
            ' wait for one second to avoid Excel crash
            Threading.Thread.Sleep(1000)
            DT.XLUtil.XLWorkbook.CloseSilently(tempWorkbook)
            Application.DoEvents()
            tempWorkbook = Nothing
            My.Computer.FileSystem.DeleteFile(name)
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Builds one efficient-frontier log report per run whose log holds progress steps and merges
    ''' each into p_MainReport. isInitialized and isMerged carry the caller's "main report exists"
    ''' and "main document created" flags. It returns False only when the user declines the query
    ''' for more than 10 reports.
    ''' </summary>
    Private Shared Function GenerateEFLogReports(
            p_Context As EvolverContext,
            p_OptModel As OptModelInWorkbook,
            p_ProgressWindow As ISimpleProgressWindow,
            ByRef p_MainReport As DXOptimizationReport,
            ByRef p_PageNames As List(Of ExcelPage),
            p_StringServer As StringServer,
            ByRef isInitialized As Boolean,
            ByRef isMerged As Boolean) As Boolean

        Dim method = MethodBase.GetCurrentMethod()
        Dim res As Boolean = True
        p_Context.DebugLog.WriteText(String.Format("{0} entering", method.Name), False)

        Dim intProgressSteps_D = New Dictionary(Of Integer, Integer)
        ' Subtracts 1 because the loop bound is inclusive and 0-based; for example, 4 constraining
        ' values give runs 0 to 3.
        Dim intCountEFRunsCycles As Integer = p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
        For i = 0 To intCountEFRunsCycles
            Dim intProgressSteps As Integer = OptUtilsGeneral.Log_EFGetProgressStepCount(p_Context, p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, i)
            ' Runs with no progress steps are left out, and each key keeps its original run index,
            ' so only runs with steps become reports.
            If intProgressSteps > 0 Then intProgressSteps_D.Add(i, intProgressSteps)
        Next
        Dim intCountEFRuns = intProgressSteps_D.Count
        ' This is the number of log reports to be produced
        If intCountEFRuns <> 0 Then
            ' Asks first when more than 10 reports would be produced; for example, 12 qualifying
            ' runs show the query with "12".
            If intCountEFRuns > 10 Then
                Dim strMSG = p_Context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_Message_QueryLogReports", CStr(intCountEFRuns))
                If Not p_Context.DisplayAppYesNoQuery(strMSG) Then
                    res = False
                End If
            End If

            If res Then
                Dim d_OptimizationReports = New Dictionary(Of Integer, DXOptimizationReport)(intCountEFRuns)
                For Each kvp In intProgressSteps_D 'this represents the log reports to read and report on
                    Dim LogTrialsReport = New DXOptimizationReport(p_OptModel)
                    Dim pagename As ExcelPage = LogTrialsReport.BuildEfficientFrontierLog(p_ProgressWindow, kvp.Key)
                    ' The first report built becomes the main report. Later ones have their
                    ' documents generated and their pages appended, and the main document is
                    ' created only once, tracked by isMerged.
                    If isInitialized Then
                        LogTrialsReport.CreateDocument()
                        If Not isMerged Then
                            p_MainReport.CreateDocument()
                        End If
                        p_MainReport.ModifyDocument(Sub(x) x.AddPages(LogTrialsReport.Pages))
                        isMerged = True
                    Else
                        p_MainReport = LogTrialsReport
                    End If

                    ' Pages are added in the same order as report pages, so the XlSheetCreated
                    ' index maps each exported sheet to its ExcelPage.
                    p_PageNames.Add(pagename)
                    isInitialized = True
                Next
            End If
        End If

        p_Context.DebugLog.WriteText(String.Format("{0} finishing", method.Name), False)
        Return res
    End Function

    ''' <summary>
    ''' Builds the reports selected by the OptimizationReport flags in a fixed order: summary,
    ''' all-trials log, then progress-steps log. excelPages grows in that same order. The result is
    ''' merged into one report, exported to a temporary file and copied into the chosen workbook.
    ''' </summary>
    Public Shared Sub CreateOptimizationReport(
            p_OptModel As OptModelInWorkbook,
            p_Context As EvolverContext,
            p_OptimizationReportType As OptimizationReport,
            p_ReportExcelWorkbookType As ReportExcelWorkbookType,
            Optional p_DestinationWorkbook As Excel.Workbook = Nothing)

        If p_OptModel Is Nothing Then
            Throw New DT.Core.PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_ErrorMessage_NoInfoAboutPerformedOptimizations"))
        End If

        Dim summaryReportRequired As Boolean
        Dim mergeRequired As Boolean

        Dim mainReport As New DXOptimizationReport(p_OptModel)
        ' These checks compare for equality, so they apply only when a single log flag is
        ' requested; combined flag values skip them.
        If p_OptimizationReportType = OptimizationReport.LogProgressSteps Then
            If p_OptModel.CurrentOptModel.Results.NumValidTrials < 1 Then
                Throw New DT.Core.PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_ErrorMessage_NoLogInformationExist"))
            End If
        Else
            If p_OptimizationReportType = OptimizationReport.LogAllTrials Then
                If p_OptModel.CurrentOptModel.Results.NumTrials < 1 Then
                    Throw New DT.Core.PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_ErrorMessage_NoLogInformationExist"))
                End If
            End If
        End If

        ' The model's workbook is the default destination; it decides the temporary file format
        ' and is checked for sheet-name clashes.
        If p_DestinationWorkbook Is Nothing Then
            p_DestinationWorkbook = p_OptModel.ExcelWorkbook
        End If

        Dim destinationWorkbookIsInOldXLSFormat = ReportServer.DestinationWorkbookIsInOldXLSFormat(p_ReportExcelWorkbookType, p_DestinationWorkbook)
        Dim tempExcelFilepath = TempQualifiedFileName(If(destinationWorkbookIsInOldXLSFormat, "TempOptimizationReport.xls", "TempOptimizationReport.xlsx"))
        Dim excelPages As New List(Of ExcelPage)

        p_Context.CloseAllModelessWindows()

        Static lookup As StringServer = p_Context.CreateStringServer(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports")
        Dim p_SimpleProgressWindow = p_Context.ShowSimpleProgressWindow(lookup.ResourceString("ProgressWindow_Status_Initializing"))
        Dim report = New Report(mainReport)
        ' Excel's interface state is saved here and restored in the Finally block, even on error
        ' or cancellation.
        Dim interfaceState = XLApplication.SetInterfaceState(p_Context.ExcelApplication, lookup.ResourceString("StatusBar_GeneratingResults"), True)
        Try
            If ((p_OptimizationReportType And OptimizationReport.Summary) = OptimizationReport.Summary) Then
                Dim summaryReport = New DXOptimizationReport(p_OptModel)
                Dim pagename As ExcelPage = summaryReport.BuildSummaryReport(p_SimpleProgressWindow)
                mainReport = summaryReport
                excelPages.Add(pagename)
                summaryReportRequired = True
            End If

            If ((p_OptimizationReportType And OptimizationReport.LogAllTrials) = OptimizationReport.LogAllTrials) Then
                Dim logTrialsReport = New DXOptimizationReport(p_OptModel)
                Dim pagename As ExcelPage = logTrialsReport.BuildLogTrialsReport(p_SimpleProgressWindow)

                ' summaryReportRequired is set after every report built and so means "a main
                ' report exists"; mergeRequired means the main document was already created, so it
                ' is not created twice.
                If summaryReportRequired Then
                    logTrialsReport.CreateDocument()
                    mainReport.CreateDocument()
                    mainReport.ModifyDocument(Sub(x) x.AddPages(logTrialsReport.Pages))
                    mergeRequired = True
                Else
                    mainReport = logTrialsReport
                End If

                excelPages.Add(pagename)
                summaryReportRequired = True
            End If

            If ((p_OptimizationReportType And OptimizationReport.LogProgressSteps) = OptimizationReport.LogProgressSteps) Then
                ' Standard analyses get a single progress-steps log; other analysis types go
                ' through GenerateEFLogReports, one report per frontier run.
                If p_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Standard Then
                    Dim logTrialsReport = New DXOptimizationReport(p_OptModel)
                    Dim pagename As ExcelPage = logTrialsReport.BuildLogTrialsReport(p_SimpleProgressWindow, False)

                    If summaryReportRequired Then
                        logTrialsReport.CreateDocument()
                        If Not mergeRequired Then
                            mainReport.CreateDocument()
                        End If
                        mainReport.ModifyDocument(Sub(x) x.AddPages(logTrialsReport.Pages))
                        mergeRequired = True
                    Else
                        mainReport = logTrialsReport
                    End If

                    excelPages.Add(pagename)
                    summaryReportRequired = True
                Else
                    ' When the user declines and no report has been built, the method returns
                    ' without exporting. The Finally block still restores Excel and closes the
                    ' window.
                    If Not GenerateEFLogReports(p_Context, p_OptModel, p_SimpleProgressWindow, mainReport, excelPages, lookup, summaryReportRequired, mergeRequired) Then
                        If Not summaryReportRequired Then Return
                    End If
                End If
            End If

            ' Holds the names already assigned in this export so later sheets are made unique
            ' against them as well as against the destination.
            Dim modelList = New List(Of String)
            ' e.Index is the exported sheet's position, which matches excelPages because pages and
            ' entries were added in the same order.
            AddHandler mainReport.PrintingSystem.XlSheetCreated, Sub(sender As Object, e As XlSheetCreatedEventArgs)
                                                                     Dim sheetname = excelPages(e.Index).ExcelSheetName
                                                                     ' Names longer than 30 characters become the first
                                                                     ' 27 plus "...", 30 in all, within Excel's
                                                                     ' 31-character limit; a 40-character name thus
                                                                     ' becomes 30.
                                                                     If sheetname.Length > 30 Then
                                                                         sheetname = Mid(sheetname, 1, 27) & "..."
                                                                     End If
                                                                     sheetname = DT.Reporting.Utilities.ValidateUniqueSheetName(p_DestinationWorkbook, sheetname, modelList, True)
                                                                     e.SheetName = sheetname
                                                                     modelList.Add(sheetname)
                                                                 End Sub

            LinkProgressBarToReport(mainReport, p_SimpleProgressWindow)
            ' Export runs with the progress bar linked, so its position changes reach the progress
            ' window.
            report.ExportReportToExcel(mainReport, tempExcelFilepath, destinationWorkbookIsInOldXLSFormat)

            ' The ByRef outputs are not needed here, so Nothing is passed and the returned
            ' workbook and sheet are discarded.
            CopyWorkbookSheets(p_Context, report, p_ReportExcelWorkbookType, tempExcelFilepath, excelPages, p_SimpleProgressWindow, Nothing, Nothing, Nothing)
        Finally
            GCUtil.CollectAndRunFinalizers()
            If interfaceState IsNot Nothing Then
                interfaceState.ClearStatusBarOnRestore = True
                interfaceState.Restore(p_Context.ExcelApplication, True)
            End If
            p_SimpleProgressWindow.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Exports the efficient-frontier log of run p_Index as a single sheet; when the log holds no
    ''' progress steps for that run, nothing is done.
    ''' </summary>
    Public Shared Sub GenerateLogsOfProgressSteps_EfficientFrontier_Internal(
            p_Index As Integer,
            p_OptModel As OptModelInWorkbook,
            p_ReportExcelWorkbookType As ReportExcelWorkbookType,
            Optional p_SpecifiedWorkbook As Excel.Workbook = Nothing)

        Dim context = p_OptModel.Context
        Dim intProgressSteps As Integer = OptUtilsGeneral.Log_EFGetProgressStepCount(context, context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, p_Index)

        If p_SpecifiedWorkbook Is Nothing Then
            p_SpecifiedWorkbook = p_OptModel.ExcelWorkbook
        End If

        Dim destinationWorkbookIsInOldXLSFormat = ReportServer.DestinationWorkbookIsInOldXLSFormat(p_ReportExcelWorkbookType, p_SpecifiedWorkbook)
        Dim tempExcelFilepath = TempQualifiedFileName(If(destinationWorkbookIsInOldXLSFormat, "TempOptimizationReport.xls", "TempOptimizationReport.xlsx"))

        If intProgressSteps > 0 Then
            If p_OptModel Is Nothing Then
                Throw New DT.Core.PalDisplayableException(context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_ErrorMessage_NoInfoAboutPerformedOptimizations"))
            End If

            If p_OptModel.CurrentOptModel.Results.NumValidTrials < 1 Then
                Throw New DT.Core.PalDisplayableException(context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_ErrorMessage_NoLogInformationExist"))
            End If

            context.CloseAllModelessWindows()

            Dim logTrialsReport = New DXOptimizationReport(p_OptModel)

            Static lookup As StringServer = context.CreateStringServer(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports")
            Dim p_SimpleProgressWindow = context.ShowSimpleProgressWindow(lookup.ResourceString("ProgressWindow_Status_Initializing"))
            logTrialsReport.BuildEfficientFrontierLog(p_SimpleProgressWindow, p_Index)

            Dim report = New Report(logTrialsReport)
            Dim interfaceState = XLApplication.SetInterfaceState(context.ExcelApplication, lookup.ResourceString("StatusBar_GeneratingResults"), True)
            Try
                Dim excelPages As New List(Of ExcelPage)
                ' Seeds the list with the localized sheet name, against which the naming handler
                ' checks uniqueness.
                Dim logNames As New List(Of String) From {lookup.ResourceString("ReportSheetName_LogReports")}
                ' Describes the single sheet: portrait, needing post-processing, and flagged as an
                ' efficient-frontier log of run p_Index, so PostDevExUpdateProcess adds the log
                ' data for that run.
                excelPages.Add(New ExcelPage() With {.ExcelSheetIsLandscape = False, .ExcelSheetName = logNames(0), .RequirePostDevExUpdate = True, .OptIsLogReport = True, .OptIsEFResult = True, .OptIDForEvLogReadRecordVB = p_Index, .ReportTitle = logTrialsReport.ReportName, .ModelName = p_OptModel.CurrentOptModel.ExcelWorkbook.Name})
                AddHandler logTrialsReport.PrintingSystem.XlSheetCreated, Sub(sender As Object, e As XlSheetCreatedEventArgs)
                                                                              Dim sheetname = excelPages(e.Index).ExcelSheetName
                                                                              If sheetname.Length > 30 Then
                                                                                  sheetname = Mid(sheetname, 1, 27) & "..."
                                                                              End If
                                                                              sheetname = DT.Reporting.Utilities.ValidateUniqueSheetName(p_SpecifiedWorkbook, sheetname, logNames, True)
                                                                              e.SheetName = sheetname
                                                                          End Sub

                LinkProgressBarToReport(logTrialsReport, p_SimpleProgressWindow)
                report.ExportReportToExcel(logTrialsReport, tempExcelFilepath, destinationWorkbookIsInOldXLSFormat)

                ' The same copy path as CreateOptimizationReport; the temporary file is deleted
                ' when its workbook closes.
                CopyWorkbookSheets(context, report, p_ReportExcelWorkbookType, tempExcelFilepath, excelPages, p_SimpleProgressWindow, Nothing, Nothing, Nothing)
            Finally
                GCUtil.CollectAndRunFinalizers()
                If interfaceState IsNot Nothing Then
                    interfaceState.ClearStatusBarOnRestore = True
                    interfaceState.Restore(context.ExcelApplication, True)
                End If
                p_SimpleProgressWindow.Close()
            End Try
        End If
    End Sub


#Region "Optimization Reports"

    ''' <summary>
    ''' Post-processes one copied sheet. It adds a header row with the report title and model name,
    ''' then either appends optimization log data or fills the min/max title cell with a comment. It
    ''' may insert a narrow spacer column A and finally advances progress by 10.
    ''' </summary>
    Private Shared Sub PostDevExUpdateProcess(
            p_Context As ProductContext,
            p_DestinationWorkBook As Excel.Workbook,
            p_ExcelSheetNames As List(Of ExcelPage),
            p_SimpleProgressWindow As ISimpleProgressWindow,
            p_WorkSheetIndex As Integer,
            p_DestinationSheet As Excel.Worksheet,
            p_StringServer As StringServer,
            p_ProgressIncreaseFactor As Integer)

        Dim ExportedReportSheet = New ExcelReportWorkbook(p_Context, p_DestinationWorkBook, True)
        Dim ReportSheet As ExcelReportWorksheet = Nothing

        ReportSheet = ExportedReportSheet.CreateReportWorksheetFromExistingSheet(p_Context, p_DestinationSheet)
        Dim reportTitle = p_ExcelSheetNames(p_WorkSheetIndex - 1).ReportTitle
        ' Shifts the exported content down one row so the header starts at row 1.
        CType(p_DestinationSheet.Rows(1), Excel.Range).Insert(Excel.XlInsertShiftDirection.xlShiftDown)
        ReportSheet.CurrentCell = XLRange.Cell(p_DestinationSheet, 1, 1)

        ' The label and model name are joined with a tab character (Chr(9)).
        Dim modelHeaderText As String = p_Context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_HeaderParameter_Model") &
                                        Chr(9) & p_ExcelSheetNames(p_WorkSheetIndex - 1).ModelName
        ReportSheet.AddHeaderRange(reportTitle, SVGButtonImage.MainlineExcel, {modelHeaderText})

        If p_ExcelSheetNames(p_WorkSheetIndex - 1).OptIsLogReport Then
            Dim IDForEvLogReadRecordVB As Integer = p_ExcelSheetNames(p_WorkSheetIndex - 1).OptIDForEvLogReadRecordVB
            Dim bIsEFResult As Boolean = p_ExcelSheetNames(p_WorkSheetIndex - 1).OptIsEFResult
            ' Passes the progress factor less 20, so the factor of 100 from CopyWorkSheets gives
            ' the log step 80.
            Utilities.AddOptimizationLogDataToExportedSheet(p_Context, CType(p_Context, EvolverContext).OptRunInfo.CurrentOptModel.Results, ReportSheet.ExcelWorksheet, p_SimpleProgressWindow, IDForEvLogReadRecordVB, bIsEFResult, p_ProgressIncreaseFactor - 20)
        Else
            ' The search is case-sensitive over cell values. Starting after the first cell, it
            ' wraps round, so that cell is checked last.
            Dim rngCellCommentPlaceholder = p_DestinationSheet.Cells.Find(OPT_CELLCOMMENT_PLACEHOLDER, p_DestinationSheet.Cells(1),
                                       Excel.XlFindLookIn.xlValues,
                                       , , Excel.XlSearchDirection.xlNext, True)
            If rngCellCommentPlaceholder IsNot Nothing Then
                rngCellCommentPlaceholder.Value2 = p_Context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_TableTitle_MinMaxValues")
                'NOW APPLY A CELLCOMMENT TO OUR CELL
                Dim strCommentTitle As String = p_Context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_TableTitle_MinMaxValues_CommentTitle")
                Dim strCommentText As String = p_Context.ResourceString(LocalizedStringCategory.StringDefinitionReports, "OptimizationReports_TableTitle_MinMaxValues_Comment")
                Dim nChars As Long = 5
                ReportSheet.AddCellCommentInStandarizedFormat(rngCellCommentPlaceholder, strCommentTitle, strCommentText, False, nChars)
            End If
        End If

        Dim hasDataInColumnA As Boolean = False
        ' If evaluation fails, hasDataInColumnA stays False and no column is inserted.
        Try
            ' The workbook is activated before Evaluate so the formula is evaluated against this
            ' sheet's workbook.
            ExportedReportSheet?.ExcelWorkbook.Activate()
            hasDataInColumnA = CBool(ReportSheet?.ExcelWorksheet.Evaluate("=COUNTA(A:A)>0"))
        Catch
        End Try
        If hasDataInColumnA Then
            ' Any content in column A is moved right, and the new column A is narrowed to 0.2 to
            ' act as a margin.
            ReportSheet?.ExcelWorksheet.Range("A:A").Insert(Excel.XlInsertShiftDirection.xlShiftToRight)
            If ReportSheet IsNot Nothing Then
                CType(ReportSheet.ExcelWorksheet, Excel._Worksheet).Range("A1").ColumnWidth = 0.2
            End If
        End If
        ReportSheet?.ExcelWorksheet.Range("A1").Select()

        ' Adds 10 to the progress count after post-processing.
        DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 10)
    End Sub
#End Region
End Class
