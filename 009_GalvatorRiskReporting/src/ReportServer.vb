' Builds reports from simulation results, optimization results and probabilistic schedule data,
' and delivers them as a PDF, a printout or worksheets in Excel. For Excel, a DevExpress report is
' exported to a temporary workbook in a temp folder. That workbook is opened read-only, and its
' sheets are copied after the last visible sheet of the active workbook or into a new one. Each
' copied sheet is tagged with a defined name and, where flagged, post-processed with headers and
' data. The temporary workbook is then closed and its file deleted. Export progress reaches the
' caller's progress window through the shared s_ProgressBarWindow field, which
' LinkProgressBarToReport sets and the PositionChanged handler reads. Every entry point restores
' the Excel interface state it changed in a Finally block.
Imports System.ComponentModel
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports DevExpress.Utils
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.Schedule
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' Every member is Shared, so nothing here holds per-instance state; s_ProgressBarWindow is the
''' only shared field that changes at run time.
''' </summary>
Public Class ReportServer
#Region "Constants"

  ''' <summary>
  ''' Defined name written with the value "=true" onto each copied report sheet in CopyWorkSheets.
  ''' RemoveNonReportSheets looks for it to decide which sheets of a new workbook to keep.
  ''' </summary>
  Public Const RISK_REPORTS_INTERNAL_IDENTIFIER As String = "_AtRisk_RiskReport"
  ''' <summary>
  ''' Marker passed to Utilities.AddSimulationDataResultsToSheet, together with the localized
  ''' cell-reference header, when a simulation data sheet is filled in after copying.
  ''' </summary>
  Public Const CELL_REF_PLACEHOLDER As String = "|CellRefPlaceholder"
  ''' <summary>
  ''' Second marker passed to the same call as CELL_REF_PLACEHOLDER, for the simulation data columns
  ''' of the exported sheet.
  ''' </summary>
  Public Const CELL_SIMDATA_PLACEHOLDER As String = "|SimDataPlaceholder"

  'Optimization Platform 
  Public Const OPT_CELLREF_PLACEHOLDER As String = "|OptDataPlaceholder"
  Public Const OPT_STATS_PLACEHOLDER As String = "|OptData_Stats_Placeholder"
  Public Const OPT_EFCONSTRAINEDVALUE_PLACEHOLDER As String = "|OptData_EFConstrainedValue_Placeholder"
  Public Const OPT_HARDCONSTRAINTS_PLACEHOLDER As String = "|OptData_HardConstraints_Placeholder"
  Public Const OPT_SOFTCONSTRAINTS_PLACEHOLDER As String = "|OptData_SoftConstraints_Placeholder"
  ''' <summary>
  ''' PostDevExUpdateProcess searches optimization summary sheets for this exact value
  ''' (case-sensitive). It replaces the value with a localized table title and attaches a formatted
  ''' cell comment to that cell.
  ''' </summary>
  Public Const OPT_CELLCOMMENT_PLACEHOLDER As String = "|Opt_Comment_Placeholder"

  ''' <summary>
  ''' Cap on exported simulation rows. When PostDevExUpdateProcess exported exactly this many rows
  ''' and fewer than the iteration count, the header warns about the sample limit instead of the
  ''' Excel limit.
  ''' </summary>
  Public Const MAX_NUM_EXPORT_ROWS As Integer = 1000000

  ''' <summary>
  ''' Lets the static PositionChanged handler reach the progress window, because that handler gets
  ''' no reference to it. Each LinkProgressBarToReport call overwrites it, so progress is forwarded
  ''' to only one window at a time.
  ''' </summary>
  Private Shared s_ProgressBarWindow As ISimpleProgressWindow
#End Region

  ''' <summary>
  ''' Converts a double for writing to a cell. Non-finite values become the text "#N/A", so 0/0 or
  ''' 1/0 shows as "#N/A". Any finite value, such as 3.5, is returned boxed and unchanged.
  ''' </summary>
  Public Shared Function DoubleToExcel(ByVal p_Value As Double) As Object

    If (Double.IsNaN(p_Value) OrElse Double.IsInfinity(p_Value)) Then
      Return "#N/A"
    Else
      Return p_Value
    End If

  End Function

  ''' <summary>
  ''' Summary reports assumes that the table will replace itself at the current cell location in a predefined workbook.
  ''' </summary>
  ''' <param name="p_ReportPage">The report page in which the table will be copied</param>
  ''' <param name="p_TableValues">The table values to be copied in the report page, after the title, starting in the Current Cell of the report page</param>
  ''' <param name="p_DividerPosition">The position which represent the end of the labels</param>
  ''' <param name="p_GroupSize">The number of columns for each groups of information</param>
  ''' <param name="p_GroupCount">The total number of groups that will be copied to the report</param>
  ''' <param name="p_NumberFormatFields">A list of information of the number format fields that need to be changed, defined by <para>zeroIndex row</para>, <para>zeroIndex column</para>,
  ''' <para>number of rows</para>,<para>number of columns</para> and the <para>number format string (localized or unlocalized)</para> plus a flag to
  ''' specify if the given string is localized (True) or unlocalized (False)</param>
  ''' <param name="p_RightAlignedColumns">A list of two item Tuplas, Where the first item is for the first column and the second for the last Right Aligned Column</param>
  ''' <param name="p_HeaderRows">Specifies the number of rows in the header. The default value is 2.</param>
  ''' <param name="p_TableRange">The range of cells that comprise the table.</param>
  ''' <remarks>The table range is merged and has centered line text if it has the title of the groups.
  ''' No vertical text is used since the width of the column is not altered, like in the previous version.</remarks>
  Public Shared Sub PutSummaryTableOntoReportV2(p_ReportPage As ExcelReportWorksheet, p_TableValues As Object(,), p_DividerPosition As Integer, p_GroupSize As Integer, p_GroupCount As Integer, p_NumberFormatFields As List(Of Tuple(Of Integer, Integer, Integer, Integer, String, Boolean)),
                                                  p_RightAlignedColumns As List(Of Tuple(Of Integer, Integer)), ByRef p_TableRange As Excel.Range, Optional p_HeaderRows As Integer = 2)

    ' The table is sized from the array bounds and anchored at the page's current cell. A 12 x 10
    ' array fills a 12-row, 10-column block starting there. All later offsets are zero-based from
    ' this block's top-left cell.
    Dim tableRange As Excel.Range = p_ReportPage.CurrentCell.Resize(p_TableValues.GetLength(0), p_TableValues.GetLength(1))
    p_ReportPage.FormatTable(tableRange, True, p_HeaderRows, p_AllBordersInsideHeaders:=True)


    ' Moves the current cell past the table plus one row, so the next content on the page starts
    ' after a single blank row.
    p_ReportPage.AdvanceCurrentCell(p_TableValues.GetLength(0) + 1, 0)

    'Align with the left side
    tableRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignLeft

    'Put Thin border on labels
    tableRange.Resize(, p_DividerPosition).Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin

    ' The first p_DividerPosition cells of the first row form the label title. They are merged and
    ' centered across the label columns.
    Dim titleRange As Excel.Range = tableRange.Resize(1, p_DividerPosition)
    titleRange.Merge()
    titleRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter 'Title is center aligned


    ' Columns left for groups after the labels. With 10 columns and a divider of 2, eight columns
    ' remain.
    Dim tableBodyLength As Integer = p_TableValues.GetLength(1) - p_DividerPosition
    Dim offset As Integer = p_DividerPosition

    'Makes sure that you can actually find it
    If (p_GroupSize * p_GroupCount > tableBodyLength) Then
      Throw New ArgumentException("Group size and count exceed available columns")
    End If

    'Put a border every group size, and merge groups
    For i As Integer = 0 To p_GroupCount - 1
      ' Group i starts right after the labels plus i whole groups. With divider 2 and group size
      ' 3, the groups start at zero-based columns 2, 5 and 8.
      Dim startXPosition As Integer = offset + (i * p_GroupSize)
      ' Only the first row of each group is merged, so the group title spans the group while the
      ' body cells stay separate.
      Dim expandedTitleRange As Excel.Range = tableRange.Resize(1, p_GroupSize).Offset(0, startXPosition)
      expandedTitleRange.Merge()
      expandedTitleRange.HorizontalAlignment = Excel.XlHAlign.xlHAlignCenter 'Title is center aligned
      expandedTitleRange.WrapText = True
      ' AutoFit runs first, but the fixed height of 30 set next replaces whatever height it chose.
      ' The same fixed height is applied again for every group.
      expandedTitleRange.EntireRow.AutoFit()
      expandedTitleRange.RowHeight = 30

      ' Only the boundaries between groups get a separator, so no separator line is drawn after
      ' the last group.
      If i < p_GroupCount - 1 Then
        'Puts a right border
        Dim borderPosition As Integer = startXPosition + p_GroupSize - 1 'Minus one because of zero index

        ' Uses a one-column, full-height slice at the group's last column. For a group starting at
        ' column 2 with size 3, the right edge of column 4 gets the thin line.
        tableRange.Resize(, 1).Offset(0, borderPosition).Borders(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin
      End If
    Next

    'Number Format String
    For Each Entry In p_NumberFormatFields
      ' Tuple layout: Item1 row offset, Item2 column offset, Item3 row count, Item4 column count,
      ' Item5 format string, Item6 localized flag. The entry (2, 3, 5, 1, "0.00%", False) formats
      ' rows 2 to 6 of column 3.
      Dim destRange As Excel.Range = tableRange.Resize(Entry.Item3, Entry.Item4).Offset(Entry.Item1, Entry.Item2)

      ' A localized format string must go through NumberFormatLocal. An invariant one goes through
      ' NumberFormat, so Item6 has to match the language the string is written in.
      If Entry.Item6 Then
        'Is localized
        destRange.NumberFormatLocal = Entry.Item5
      Else
        destRange.NumberFormat = Entry.Item5
      End If

      ' Drops the local reference to the COM range before the next entry.
      destRange = Nothing
    Next

    'Right alignment Format String
    For Each Entry In p_RightAlignedColumns
      ' Right alignment skips the header rows. With a 12-row table and two header rows, rows 2 to
      ' 11 are aligned, which is ten rows.
      Dim rowIndex As Integer = p_HeaderRows
      Dim rowNum As Integer = p_TableValues.GetLength(0) - p_HeaderRows
      Dim colIndex As Integer = Entry.Item1
      ' The column span is inclusive at both ends. The tuple (3, 5) aligns three columns: 3, 4 and
      ' 5.
      Dim colNum As Integer = Entry.Item2 - Entry.Item1 + 1

      tableRange.Resize(rowNum, colNum).Offset(rowIndex, colIndex).HorizontalAlignment = Excel.XlHAlign.xlHAlignRight
    Next

    ' All values are written in one array assignment after the formatting is done. The same range
    ' is handed back through p_TableRange so the caller can keep formatting it.
    tableRange.Value2 = p_TableValues
    p_TableRange = tableRange

    Return
  End Sub

  ''' <summary>Generates the Automatic simulation report defined in the default report setup. Will be executed after each simulation.</summary>
  ''' <param name="p_SimulationResults">Simulation Result containing the results for the simulation.</param>
  ''' <returns>True if an automatic report is generated. False otherwise.</returns>
  ''' <remarks>This function will be called after a Single Model Simulation and Multi Model Simulation has been performed.
  ''' <para>The automatic report is an instance of the more generic presentation layer report.</para></remarks>
  Public Shared Function GenerateAutomaticReportsAfterSimulation(p_SimulationResults As SimulationResults) As Boolean

    ' Runs after each simulation, so any failure is logged and turned into False instead of
    ' propagating into the simulation flow.
    Dim ctx As RiskContext = p_SimulationResults.Context

    Try
      'The default reportsetup that gets returned from GetReportSettings does not make any calls to the Main project routines to get ranges so there is no need to open a workbook silently and wrap
      'it with specific application states. The default report setup can be called either in Silent mode or Application error-free mode.
      Dim reportSetup As New ReportSetup(ctx, "Automatic report", ReportType.MultipleV8, p_SimulationResults.Context.ExcelApplication.ActiveWorkbook, False)
      ' Loads the workbook's saved report settings into the new setup. The report type is then
      ' forced back to MultipleV8 in case the loaded settings changed it.
      Settings.GetReportSettings(ctx, reportSetup, ctx.ExcelApplication.ActiveWorkbook)
      reportSetup.ReportType = ReportType.MultipleV8

      ' When the saved settings turn automatic reports off, nothing is generated and the caller
      ' sees False.
      If (Not reportSetup.AutomaticallyGenerateReports) Then
        Return False
      End If

      'Construct the file name.
      Dim filename As String = Galvator.DT.Reporting.Utilities.GetValidReportDirectory(ctx) & Galvator.DT.Reporting.Utilities.GetDefaultReportFileName(ctx, reportSetup.ReportDestination, reportSetup.SourceWorkbook.Name)
      filename = Galvator.DT.Reporting.Utilities.CheckFileAvailability(filename)
      reportSetup.ReportFileName = filename

      'Reports from Multi Model Simulations Merged - Added complex case when multiple simulations
      Settings.ValidateMultipleExcelRanges(reportSetup, p_SimulationResults, ctx)

      ctx.DebugLog.WriteText("Creating automatic report.")

      ' The True flag marks the report as automatic. SendReportSomewhere uses it for template
      ' reports and telemetry records it.
      Return OutputReport(p_SimulationResults, reportSetup, True)

    Catch ex As Exception
      ' Catches every exception from setup, validation and output. The message goes to the debug
      ' log and the method returns False.
      ctx.DebugLog.WriteText("Error creating automatic report: " & ex.Message)
      Return False
    End Try

  End Function

  ''' <summary>
  ''' This function generates a detailed result report.
  ''' </summary>
  ''' <returns>Boolean Success.</returns>
  <System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed", Justification:="Backwards compatible decision")>
  Public Shared Function OutputReport(p_SimulationResults As SimulationResults, ByRef p_ReportSetup As ReportSetup,
                                      Optional p_IsAutomaticSimulationReport As Boolean = False) As Boolean
    ' There is no Catch here, so failures reach the caller. The Finally block still disposes the
    ' report and restores every Excel and application setting captured below.
    Dim c As RiskContext = p_SimulationResults.Context
    ' The enabled state and CopyObjectsWithCells are captured before any change so the Finally
    ' block can put them back exactly.
    Dim initialAppEnabledState As AppEnabledState = c.AppEnabledState
    Dim p_SimpleProgressWindow As ISimpleProgressWindow = Nothing
    Dim p_InterfaceState As InterfaceState = Nothing
    Dim fInitialCopyObjectsWithCells As Boolean = c.ExcelApplication.CopyObjectsWithCells

    Dim reportDevEx As DXOutputReport = Nothing
    Dim mainReport As Report = Nothing
    ' A Static local is initialized only on the first call, so every later call reuses the string
    ' server built from the first call's context.
    Static sRes As Galvator.DT.Core.StringServer = p_ReportSetup.Context.CreateStringServer(LocalizedStringCategory.Risk, "Reports")

    Try
      ' Modeless windows are closed before Excel's interface state is changed and a progress
      ' window is shown.
      p_ReportSetup.Context.CloseAllModelessWindows()

      p_SimpleProgressWindow = c.ShowSimpleProgressWindow(sRes.ResourceString("ProgressWindow_Status_Initializing"))

      Galvator.DT.Reporting.Utilities.InitializeProgressWindowIfExist(p_SimpleProgressWindow, sRes.ResourceString("ProgressWindow_Status_Initializing"), 100)

      Dim origStatusText As String = sRes.ResourceString("ExcelStatus_GeneratingReport", p_ReportSetup.ReportFileName)
      ' The returned state object remembers Excel's interface settings. It is restored, with
      ' False, in the Finally block.
      p_InterfaceState = XLApplication.SetInterfaceState(c.ExcelApplication, p_StatusBarMessage:=origStatusText)

      'Turn on copy objects with cells for benefit of progress bar.
      c.ExcelApplication.CopyObjectsWithCells = True


      'Create DevEx report object.
      If p_ReportSetup.ReportType = ReportType.MultipleV8 Then
        ' Both branches build the DevExpress report object the same way. Only the page-building
        ' routine differs: MakeMultipleReport for MultipleV8, MakeReport for any other type.
        reportDevEx = New DXOutputReport(p_ReportSetup, c)
        mainReport = Utilities.MakeMultipleReport(reportDevEx, p_ReportSetup, p_SimulationResults, c, p_SimpleProgressWindow)
      Else
        reportDevEx = New DXOutputReport(p_ReportSetup, c)
        mainReport = Utilities.MakeReport(reportDevEx, p_ReportSetup, p_SimulationResults, c, p_SimpleProgressWindow)
      End If

      ' A cancelled generation returns False before anything is sent. The Finally block still
      ' disposes the report, restores Excel and closes the window.
      If (Galvator.DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) = True) Then
        Return False
      End If

      'Do not show alerts
      c.AppEnabledState = AppEnabledState.FullyEnabled

      'Send Report somewhere depending on its destination.
      SendReportSomewhere(c, mainReport, p_ReportSetup, p_SimpleProgressWindow, p_IsAutomaticSimulationReport)

      ' The telemetry type drops the "V8" suffix, so ReportType.MultipleV8 is recorded as
      ' "Multiple".
      c.Telemetry.RecordEvent_Reports_Create(p_ReportSetup.ReportType.ToString.Replace("V8", ""), p_ReportSetup.ReportDestination.ToString, p_IsAutomaticSimulationReport)

      Return True
    Finally
      ' Disposal runs whether or not the report was sent, and the variable is cleared so the
      ' collection at the end can release it.
      If reportDevEx IsNot Nothing Then
        reportDevEx.Dispose()
        reportDevEx = Nothing
      End If

      If p_InterfaceState IsNot Nothing Then 'released resources before the closing of this window
        p_InterfaceState.Restore(c.ExcelApplication, False)
        p_InterfaceState = Nothing
      End If

      ' Restored after the interface state so that both settings end up as they were before the
      ' report started.
      c.ExcelApplication.CopyObjectsWithCells = fInitialCopyObjectsWithCells

      If p_SimpleProgressWindow IsNot Nothing Then
        p_SimpleProgressWindow.Close()
      End If
      c.AppEnabledState = initialAppEnabledState
      ' Runs a collection with finalizers as the very last step, after every reference above has
      ' been cleared.
      GCUtil.CollectAndRunFinalizers()
    End Try

  End Function

  ''' <summary>
  ''' Sends an already built report to its destination. Excel export goes through a temporary
  ''' workbook that is copied in only when OpenGeneratedReport is set. Template reports are added
  ''' afterwards for multi reports.
  ''' </summary>
  Private Shared Sub SendReportSomewhere(ByRef p_Context As RiskContext, p_Report As Report,
                                         p_ReportSetup As ReportSetup, p_SimpleProgressWindow As ISimpleProgressWindow,
                                         Optional p_AfterSimulationAutomatic As Boolean = False)

    Dim p_InterfaceState As InterfaceState = Nothing
    Dim workbookCreated As Excel.Workbook = Nothing
    ' Reports that are not MultipleV8 always take the export path. For MultipleV8, the export path
    ' runs only if at least one multi section is requested.
    Dim isMultiReportButNotOnlyReport As Boolean = True
    Static sRes As Galvator.DT.Core.StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Risk, "Reports")

    Dim destSheet As Excel.Worksheet = Nothing
    Dim warningSheet As Excel.Worksheet = Nothing

    If p_ReportSetup.ReportType = ReportType.MultipleV8 Then
      ' If only template sheets are requested, this is False. Export is then skipped and only the
      ' template step below runs.
      isMultiReportButNotOnlyReport = p_ReportSetup.MultiOutputReports Or p_ReportSetup.MultiInputReports Or
                                      p_ReportSetup.MultiSummaryOutputResults Or p_ReportSetup.MultiDetailedStatistics Or
                                      p_ReportSetup.MultiSensitivities Or p_ReportSetup.MultiScenarios Or p_ReportSetup.MultiSimulationData
    End If

    If isMultiReportButNotOnlyReport Then
      'Construct filename - if not shown in dialog.
      Dim fileName As String = p_ReportSetup.ReportFileName
      Dim tempExcelFilepath As String = Nothing

      ' Printing uses the DevExpress print dialog, so the export progress link is set up only for
      ' PDF and Excel.
      If Not p_ReportSetup.ReportDestination = ReportDestinationType.Print Then
        Galvator.DT.Reporting.Utilities.InitializeProgressWindowIfExist(p_SimpleProgressWindow, sRes.ResourceString("ProgressWindow_Status_ExportingReports"), p_Report.DevExReport.Pages.Count)
        LinkProgressBarToReport(p_Report.DevExReport, p_SimpleProgressWindow)
      End If

      Try
        Select Case p_ReportSetup.ReportDestination
          Case ReportDestinationType.PDF
            p_Report.ExportReportToPDF(p_Context, p_Report.DevExReport, fileName)

          Case ReportDestinationType.Excel
            ' Both page dimensions are set to 50000 before the Excel export.
            p_Report.DevExReport.PageWidth = 50000
            p_Report.DevExReport.PageHeight = 50000

            p_InterfaceState = XLApplication.SetInterfaceState(p_Context.ExcelApplication, p_StatusBarMessage:=sRes.ResourceString("ExcelStatus_GeneratingExcelReports"), p_TurnScreenUpdateOff:=True)
            ' Only an active-workbook destination in a legacy format gets an .xls temporary file.
            ' Every other case exports .xlsx, so the copied sheets match the destination's format.
            Dim isOldXLSFormat As Boolean = DestinationWorkbookIsInOldXLSFormat(p_ReportSetup.ReportWhichExcelWorkbook, p_ReportSetup.SourceWorkbook)
            tempExcelFilepath = TempQualifiedFileName(If(isOldXLSFormat, "TempRiskFile.xls", "TempRiskFile.xlsx"))
            p_Report.ExportReportToExcel(p_Report.DevExReport, tempExcelFilepath, isOldXLSFormat)
            ' Waits a second and runs a collection after the export, before the temporary file is
            ' opened again in CopyWorkbookSheets.
            Thread.Sleep(1000)
            GCUtil.CollectAndRunFinalizers()

          Case ReportDestinationType.Print
            ' The print tool is disposed as soon as the dialog returns, whatever the user chose.
            Using printTool As ReportPrintTool = New ReportPrintTool(p_Report.DevExReport, False)
              printTool.PrintDialog()
            End Using
        End Select


        ' Nothing is opened after printing. For PDF, the file is opened with the shell's default
        ' handler; for Excel, the temporary sheets are copied into the destination workbook.
        If p_ReportSetup.ReportDestination <> ReportDestinationType.Print Then
          If p_ReportSetup.OpenGeneratedReport Then
            If p_ReportSetup.ReportDestination = ReportDestinationType.PDF Then
              Try
                System.Diagnostics.Process.Start(New System.Diagnostics.ProcessStartInfo() With {.FileName = fileName, .Arguments = "",
                                                                                                 .WindowStyle = ProcessWindowStyle.Normal, .UseShellExecute = True})
              Catch
                ' Any failure to start the viewer is replaced with a single PalException, so the
                ' original exception is not passed on.
                Throw New PalException("Report: Unable to open PDF")
              End Try
            Else
              ' Fills workbookCreated, destSheet and warningSheet through ByRef. The template step
              ' and the final save below depend on those values.
              CopyWorkbookSheets(p_Context, p_Report, p_ReportSetup.ReportWhichExcelWorkbook, tempExcelFilepath, p_ReportSetup.ExcelPages, p_SimpleProgressWindow, workbookCreated, destSheet, warningSheet)
            End If
          End If
        End If

      Finally
        'Display output reports in view state. 
        If p_InterfaceState IsNot Nothing Then
          ' Restores the Excel state set for the Excel export, passing True. It runs even when the
          ' export throws.
          p_InterfaceState.Restore(p_Context.ExcelApplication, True)
        End If
      End Try

    End If


    'We are not sure about this utility for Printing or generate PDf files
    If p_ReportSetup.ReportType = ReportType.MultipleV8 AndAlso (p_ReportSetup.MultiTemplate And p_ReportSetup.ReportDestination = ReportDestinationType.Excel) Then
      ' With an active-workbook destination and no sheets copied, the templates go into the active
      ' workbook. With a new-workbook destination and none created, GenerateTemplateReports asks
      ' for a new workbook.
      If workbookCreated Is Nothing And p_ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook Then
        workbookCreated = p_Context.ExcelApplication.ActiveWorkbook
      End If
      'Incorrect naming of sheets
      GenerateTemplateReports(p_ReportSetup, workbookCreated, p_AfterSimulationAutomatic, p_SimpleProgressWindow)
      ' Template generation adds and activates sheets, so the first copied report sheet is
      ' selected again afterwards.
      If destSheet IsNot Nothing Then
        destSheet.Select()
      End If
    End If

    ' The warning report sheet is moved after the last worksheet, so it always ends the workbook.
    If warningSheet IsNot Nothing Then
      warningSheet.Move(, workbookCreated.Worksheets(workbookCreated.Worksheets.Count))
    End If

    ' Only a newly created workbook is saved under the report file name. It is always saved in the
    ' Open XML workbook format; an existing destination workbook is left unsaved.
    If (p_ReportSetup.ReportDestination = ReportDestinationType.Excel And p_ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook AndAlso workbookCreated IsNot Nothing) Then
      workbookCreated.SaveAs(p_ReportSetup.ReportFileName, Excel.XlFileFormat.xlOpenXMLWorkbook)
      Thread.Sleep(500)
    End If

  End Sub

  ''' <summary>
  ''' Receives the hidden progress bar's PositionChanged events. It casts the arguments to
  ''' ChangingEventArgs and copies NewValue into PercentDone. Nothing happens while no window is
  ''' linked.
  ''' </summary>
  Private Shared Sub p_SimpleProgressWindow_IncreaseValue(sender As Object, e As EventArgs)

    If (s_ProgressBarWindow IsNot Nothing) Then
      s_ProgressBarWindow.PercentDone = CType(CType(e, ChangingEventArgs).NewValue, Integer)
    End If

  End Sub

  ''' <summary>
  ''' Adds the template sheets for a multi report through a wrapper report. It returns the result of
  ''' GenerateTemplateReport, which SendReportSomewhere does not use.
  ''' </summary>
  Private Shared Function GenerateTemplateReports(p_ReportSetup As ReportSetup, p_DestinationWorkbook As Excel.Workbook, p_AfterSimulationAutomatic As Boolean, p_SimpleProgressWindow As ISimpleProgressWindow) As String
    Dim wrapperReport As Report = New Report(New DXReportObject())

    Dim sheets As TemplateSheetSettings = New TemplateSheetSettings(p_ReportSetup.Context, True)
    Static sRes As Galvator.DT.Core.StringServer = p_ReportSetup.Context.CreateStringServer(LocalizedStringCategory.Risk, "Reports")

    sheets.ApplicationType = p_ReportSetup.ReportDestination

    ' A new workbook is requested only when the setup asks for one and none exists yet. Otherwise
    ' the passed workbook must be non-null, because it is activated so the template sheets land in
    ' it.
    If p_ReportSetup.ReportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook And p_DestinationWorkbook Is Nothing Then
      sheets.ExcelWorkbookType = ReportExcelWorkbookType.NewWorkbook
    Else
      'If we have not selected a destination workbook then we should create a new one.
      'If we have a destination workbook then we must activate it before adding any sheets to it.
      sheets.ExcelWorkbookType = ReportExcelWorkbookType.ActiveWorkbook
      p_DestinationWorkbook.Activate()
    End If

    With wrapperReport
      .DevExReport.ReportOutput = sheets.ApplicationType
      .DevExReport.ReportName = sRes.ResourceString("TemplateSheet_ReportName")
      .DevExReport.ColorScheme = ReportColorScheme.OfficeTheme
      .DevExReport.ReportWhichExcelWorkbook = sheets.ExcelWorkbookType
      ' The progress dialog is shown only when there is more than one template sheet.
      .ShowProgress = If(p_ReportSetup.Context.KnownWorkbooks.NumTemplateSheets > 1, True, False)
      .ProgressDialog = p_SimpleProgressWindow

      ' "RiskTemplate_" is passed as the prefix, together with the automatic flag and the source
      ' workbook.
      Return .GenerateTemplateReport(p_ReportSetup.Context, "RiskTemplate_", p_AfterSimulationAutomatic, p_ReportSetup.SourceWorkbook)
    End With
  End Function

  ''' <summary>
  ''' Copies every sheet of the temporary workbook after p_CurrentWorksheet. The first
  ''' p_ExcelSheetNames.Count copies are renamed, tagged, page-fitted and optionally post-processed.
  ''' Progress advances 100 units per sheet.
  ''' </summary>
  Private Shared Sub CopyWorkSheets(p_Context As ProductContext, ByRef p_SourceWorkBook As Excel.Workbook, ByRef p_DestinationWorkBook As Excel.Workbook,
                                    ByRef p_ExcelSheetNames As List(Of ReportSetup.ExcelPage),
                                    p_SimpleProgressWindow As ISimpleProgressWindow, p_CurrentWorksheet As Excel.Worksheet,
                                    ByRef p_WarningReportWorksheet As Excel.Worksheet)

    Dim y As Integer
    Dim sheetName As String, destSheet As Excel.Worksheet = Nothing
    Dim isWarningReportWorksheet As Boolean = False
    Static sRes As Galvator.DT.Core.StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Risk, "Reports")

    ' The progress range is 100 units per source sheet, so three sheets give a range of 300.
    Galvator.DT.Reporting.Utilities.InitializeProgressWindowIfExist(p_SimpleProgressWindow, sRes.ResourceString("ProgressWindow_Status_ExportingExcelSheets"), p_SourceWorkBook.Worksheets.Count * 100)

    ' Without an anchor sheet, the copies start after the last sheet of the destination workbook.
    If p_CurrentWorksheet Is Nothing Then
      p_CurrentWorksheet = p_DestinationWorkBook.Sheets(p_DestinationWorkBook.Worksheets.Count)
    End If
    destSheet = p_CurrentWorksheet

    For y = 1 To p_SourceWorkBook.Worksheets.Count
      sheetName = CType(p_SourceWorkBook.Sheets(y), Excel.Worksheet).Name
      ' The warning sheet is recognized by comparing the exported name with the localized warning
      ' report sheet name. This happens before any renaming for uniqueness.
      isWarningReportWorksheet = (sheetName.CompareTo(Utilities.GetReportSheetName(p_Context, ReportUniversalLayoutStyle.WarningReport)) = 0)
      ' A name clash with an existing destination sheet gets a generated unique name. The copy
      ' receives that name below.
      If XLWorksheet.Exists(p_DestinationWorkBook, sheetName) Then
        sheetName = XLWorksheet.GenerateUniqueName(p_DestinationWorkBook, sheetName)
      End If
      ' Copy(, destSheet) inserts the copy directly after the anchor. Copies are therefore placed
      ' in source order only while the anchor moves forward with each one.
      CType(p_SourceWorkBook.Sheets(y), Excel.Worksheet).Copy(, destSheet)

      ' Only sheets that have page information are moved to, renamed and tagged. Later sheets are
      ' copied after the same, unchanged anchor. p_ExcelSheetNames is zero-based and y starts at
      ' 1, hence the y - 1 lookups.
      If y <= p_ExcelSheetNames.Count Then
        'Cannot generate reports for a Multi Output after a simulation without a Current Master Model in Excel. 
        'Looking for the next Excel worksheet visible if exits. 
        'Because when the simulation does not contain models with template sheet, the copied sheet is invisible.
        Do
          ' Moves the anchor forward to the first visible sheet after it, skipping hidden copies
          ' as the existing note explains.
          destSheet = p_DestinationWorkBook.Sheets(destSheet.Index + 1)
        Loop Until destSheet.Visible = Excel.XlSheetVisibility.xlSheetVisible

        destSheet.Name = sheetName
        XLWorksheet.DefinedNameSetStringValue(destSheet, RISK_REPORTS_INTERNAL_IDENTIFIER, "=true")
        ' Excel applies FitToPagesWide and FitToPagesTall only while Zoom is False, so Zoom is
        ' cleared first.
        destSheet.PageSetup.Zoom = False
        ' Portrait sheets fit to one page wide with any number of pages tall. Landscape sheets fit
        ' to one page tall with any width.
        If p_ExcelSheetNames.Item(y - 1).ExcelSheetIsLandscape = False Then
          destSheet.PageSetup.FitToPagesWide = 1
          destSheet.PageSetup.FitToPagesTall = False
        Else
          destSheet.PageSetup.FitToPagesWide = False
          destSheet.PageSetup.FitToPagesTall = 1
        End If

        If p_ExcelSheetNames.Item(y - 1).RequirePostDevExUpdate Then
          ' A factor of 100 matches this sheet's 100-unit share of the progress range.
          PostDevExUpdateProcess(p_Context, p_DestinationWorkBook, p_ExcelSheetNames, p_SimpleProgressWindow, y, destSheet, sRes, 100)
        End If

        If isWarningReportWorksheet Then
          p_WarningReportWorksheet = destSheet
        End If
      End If


      ' The count is set to an absolute y * 100, so after the second sheet it reads 200, whatever
      ' increments the post-processing added.
      p_SimpleProgressWindow.CurrentCount = y * 100
      If Galvator.DT.Reporting.Utilities.CheckReportGenerationCancel(p_SimpleProgressWindow) Then
        ' A cancel throws instead of returning, so CopyWorkbookSheets' Catch closes and deletes
        ' the temporary workbook before rethrowing.
        Throw New OperationCanceledException()
      End If
    Next
    GCUtil.CollectAndRunFinalizers()
  End Sub

  ''' <summary>
  ''' Deletes every sheet of a new workbook that lacks the report defined name. The Count &gt; 1
  ''' test keeps at least one sheet, because Excel does not allow a workbook without one.
  ''' </summary>
  Private Shared Sub RemoveNonReportSheets(p_Workbook As Excel.Workbook)
    'This function should only remove the non-report sheets left behind due to a potential Master Model sheet at the front of the exported sheets.
    For Each sheet As Excel.Worksheet In p_Workbook.Worksheets
      'check for Risk visual basic flag
      If Not XLWorksheet.DefinedNameExists(sheet, RISK_REPORTS_INTERNAL_IDENTIFIER) AndAlso p_Workbook.Worksheets.Count > 1 Then
        XLWorksheet.DeleteSilently(sheet)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Creates the folder under the user's temp path when needed and returns the full path.
  ''' "TempRiskFile.xlsx" becomes the temp path plus "RiskReportFolder\TempRiskFile.xlsx". The same
  ''' name is reused on every call.
  ''' </summary>
  Private Shared Function TempQualifiedFileName(p_Name As String, Optional p_Folder As String = "RiskReportFolder") As String

    If (Not System.IO.Directory.Exists(IO.Path.GetTempPath & p_Folder)) Then
      System.IO.Directory.CreateDirectory(IO.Path.GetTempPath & p_Folder)
    End If

    Return IO.Path.GetTempPath & p_Folder & "\" & p_Name

  End Function
  ''' <summary>
  ''' Only an active-workbook destination can be legacy. Excel 5, 97-2003 and 95/97 formats count as
  ''' old; a new workbook is always treated as Open XML.
  ''' </summary>
  Private Shared Function DestinationWorkbookIsInOldXLSFormat(p_reportWhichExcelWorkbook As ReportExcelWorkbookType, p_SourceWorkbook As Excel.Workbook) As Boolean
    If p_reportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook Then
      Select Case p_SourceWorkbook.FileFormat
        Case Excel.XlFileFormat.xlExcel5, Excel.XlFileFormat.xlExcel8, Excel.XlFileFormat.xlExcel9795
          Return True
        Case Else
          Return False
      End Select
    Else
      Return False
    End If
  End Function

  ''' <summary>
  ''' Creates a ProgressBarControl that is never shown and hooks it to the printing system's
  ''' progress reflector. The bar's position changes are then forwarded through s_ProgressBarWindow
  ''' to the progress window.
  ''' </summary>
  Private Shared Sub LinkProgressBarToReport(p_DXReport As DXReportObject, p_SimpleProgressWindow As ISimpleProgressWindow)
    Dim progressBar As New DevExpress.XtraEditors.ProgressBarControl()

    p_DXReport.PrintingSystem.ProgressReflector = New DevExpress.XtraPrinting.Native.ReflectorBar(progressBar)
    s_ProgressBarWindow = p_SimpleProgressWindow

    AddHandler progressBar.PositionChanged, AddressOf p_SimpleProgressWindow_IncreaseValue

  End Sub

  Private Shared Sub CopyWorkbookSheets(p_Context As RiskContext, p_Report As Report, reportWhichExcelWorkbook As ReportExcelWorkbookType, tempExcelFilepath As String,
                                        p_ExcelPages As List(Of ReportSetup.ExcelPage), p_SimpleProgressWindow As ISimpleProgressWindow,
                                        ByRef destinationWorkbook As Excel.Workbook, ByRef currentWorksheet As Excel.Worksheet,
                                        ByRef warningReportWorksheet As Excel.Worksheet)

    Dim tempWorkbook As Excel.Workbook = Nothing

    'Check to see if each worksheet contains risk objects/references - then copy to result report.
    'This solves the problem of reports from multi models that do not include a result master model.
    Try
      ' Detaches the export progress reflector so that, from here on, only CopyWorkSheets drives
      ' the progress window.
      p_Report.DevExReport.PrintingSystem.ResetProgressReflector()
      ' The active workbook is captured before the temporary file is opened, because opening it
      ' makes the temporary workbook active.
      destinationWorkbook = p_Context.ExcelApplication.ActiveWorkbook

      ' Opened read-only without updating links. The file is only a source of sheets and is
      ' deleted afterwards.
      tempWorkbook = p_Context.ExcelApplication.Workbooks.Open(tempExcelFilepath, UpdateLinks:=False, ReadOnly:=True)

      If reportWhichExcelWorkbook = ReportExcelWorkbookType.ActiveWorkbook Then
        destinationWorkbook.Activate()
        System.Windows.Forms.Application.DoEvents()
        ' Walks back from the last sheet to the last visible one, which becomes the anchor for the
        ' copies.
        Dim sheetIndex As Integer = destinationWorkbook.Worksheets.Count
        Do
          currentWorksheet = CType(destinationWorkbook.Worksheets(sheetIndex), Excel.Worksheet)
          If currentWorksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible Then
            Exit Do
          End If
          sheetIndex -= 1
        Loop
        CopyWorkSheets(p_Context, tempWorkbook, destinationWorkbook, p_ExcelPages, p_SimpleProgressWindow, currentWorksheet, warningReportWorksheet)

        'When running a Simulation, the current master model does not become the master sheet of a Multi-Report. 
        'Set the current worksheet back to the sheet with highest index.
        currentWorksheet = CType(destinationWorkbook.Worksheets(sheetIndex + 1), Excel.Worksheet)
      Else
        destinationWorkbook = XLWorkbook.Create(p_Context.ExcelApplication)
        ' A new workbook has no anchor, so the copies go after its last sheet. Non-report sheets
        ' are removed in the Finally block.
        CopyWorkSheets(p_Context, tempWorkbook, destinationWorkbook, p_ExcelPages, p_SimpleProgressWindow, Nothing, warningReportWorksheet)
      End If
    Catch ex As Exception
      ' On any failure, the temporary workbook is closed and its file deleted here, before
      ' rethrowing. tempWorkbook is cleared so the Finally block does not close it a second time.
      If tempWorkbook IsNot Nothing Then
        Galvator.DT.XLUtil.XLWorkbook.CloseSilently(tempWorkbook)
        tempWorkbook = Nothing
        My.Computer.FileSystem.DeleteFile(tempExcelFilepath)
      End If

      Throw ex
    Finally
      ' A new workbook is pruned to its tagged report sheets, and its first sheet becomes the one
      ' to select. This also runs after a failure.
      If reportWhichExcelWorkbook = ReportExcelWorkbookType.NewWorkbook AndAlso destinationWorkbook IsNot Nothing Then
        RemoveNonReportSheets(destinationWorkbook)
        'When running a Simulation, the current master model does not become the master sheet of a Multi-Report. 
        'Set the current worksheet back to the first sheet.
        currentWorksheet = CType(destinationWorkbook.Worksheets(1), Excel.Worksheet)
      End If

      If tempWorkbook IsNot Nothing Then
        CloseTemporalWorkbook(tempWorkbook)
      End If

      ' DoEvents runs before and after activating the destination. Excel is then brought to the
      ' foreground, so the result is shown even if the copy failed.
      System.Windows.Forms.Application.DoEvents()
      If destinationWorkbook IsNot Nothing Then
        destinationWorkbook.Activate()
        System.Windows.Forms.Application.DoEvents()
      End If

      WindowAPI.SetForegroundWindow(p_Context.ExcelHwnd)

      ' Only a visible sheet is selected, because selecting a hidden sheet fails in Excel.
      If currentWorksheet IsNot Nothing Then
        If currentWorksheet.Visible = Excel.XlSheetVisibility.xlSheetVisible Then
          currentWorksheet.Select()
        End If
      End If
    End Try

  End Sub

  ''' <summary>
  ''' The full name is read before closing because the workbook object is unusable afterwards. The
  ''' file is then deleted, and the caller's variable is cleared through ByRef.
  ''' </summary>
  Private Shared Sub CloseTemporalWorkbook(ByRef tempWorkbook As Excel.Workbook)
    If tempWorkbook IsNot Nothing Then
      Dim fileName As String = tempWorkbook.FullName

      tempWorkbook.Activate()
      System.Windows.Forms.Application.DoEvents()
      Thread.Sleep(1000)
      Galvator.DT.XLUtil.XLWorkbook.CloseSilently(tempWorkbook)
      System.Windows.Forms.Application.DoEvents()

      tempWorkbook = Nothing

      My.Computer.FileSystem.DeleteFile(fileName)
    End If
  End Sub

  ''' <summary>
  ''' Builds one log report per efficient frontier constraining value that has progress steps, and
  ''' merges them into p_MainReport. The ByRef flags are shared with CreateOptimizationReport so
  ''' reports built earlier are merged rather than replaced. Returns False only when the user
  ''' declines.
  ''' </summary>
  Private Shared Function GenerateEFLogReports(p_Context As RiskContext, p_OptModel As OptModelInWorkbook, p_ProgressWindow As ISimpleProgressWindow, ByRef p_MainReport As DXOptimizationReport, ByRef p_PageNames As List(Of ReportSetup.ExcelPage), p_StringServer As Galvator.DT.Core.StringServer, ByRef isInitialized As Boolean, ByRef isMerged As Boolean) As Boolean
    Dim res As Boolean = True
    p_Context.DebugLog.WriteText($"{System.Reflection.MethodBase.GetCurrentMethod().Name} entering")

    ' Maps each constraining-value index to its progress step count. Indexes with no steps are
    ' left out and get no report.
    Dim progressSteps As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)()
    For itmNdx = 0 To p_Context.OptRunInfo.CurrentOptModel.EFRunInfo.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
      Dim numProgressStep As Integer = OptUtilsGeneral.Log_EFGetProgressStepCount(p_Context, p_Context.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, itmNdx)
      If numProgressStep > 0 Then progressSteps.Add(itmNdx, numProgressStep)
    Next

    'Verify with the user if he wants to continue based on the number of ToCs
    Dim kvpCount As Integer = progressSteps.Count
    ' With no indexes that have steps, nothing is added and the method still returns True.
    If kvpCount <> 0 Then
      ' Up to ten reports are built without asking. Above ten, the user is asked, with the count
      ' in the message, and a No answer returns False without adding anything.
      If (kvpCount > 10) AndAlso Not p_Context.DisplayAppYesNoQuery(p_Context.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_Message_QueryLogReports", CStr(kvpCount))) Then
        res = False
      Else
        For Each itmInfo In progressSteps
          Dim rprt As DXOptimizationReport = New DXOptimizationReport(p_OptModel)
          Dim pageInfo As ReportSetup.ExcelPage = rprt.BuildEfficientFrontierLog(p_ProgressWindow, itmInfo.Key)

          ' For three logs on an empty main report, the first becomes the main report. The second
          ' creates the main document once and appends its pages. The third only appends.
          If isInitialized Then
            rprt.CreateDocument()
            If isMerged = False Then
              p_MainReport.CreateDocument()
            End If
            p_MainReport.ModifyDocument(Sub(x) x.AddPages(rprt.Pages))
            isMerged = True
          Else
            p_MainReport = rprt
          End If

          ' Page information is added in the same order as the pages, because the sheet-naming
          ' handler looks pages up by index.
          p_PageNames.Add(pageInfo)
          isInitialized = True
        Next
      End If
    End If

    p_Context.DebugLog.WriteText($"{System.Reflection.MethodBase.GetCurrentMethod().Name} finishing")
    Return res
  End Function

  ''' <summary>Entry to the whole report generation - wrapper for the report engine that initializes the report
  ''' generation according to the options specified by the user.</summary>
  ''' <param name="p_OptModel">The reference to the retriever object providing access to optimization results stored in the excel file.</param>
  ''' <param name="p_Context">The risk context object.</param>
  ''' <param name="p_OptimizationReportType">Type/Combination of types of reports to be generated.</param>
  Public Shared Sub CreateOptimizationReport(p_OptModel As OptModelInWorkbook, p_Context As RiskContext, p_OptimizationReportType As OptimizationReport, p_ReportExcelWorkbookType As ReportExcelWorkbookType, Optional p_DestinationWorkbook As Excel.Workbook = Nothing)
    ' Checks the model, validates log availability, and builds the summary and log reports
    ' selected by the flag combination. Each report merges into one document, which is exported
    ' through a temporary workbook and copied into the destination.
    If p_OptModel Is Nothing Then Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_ErrorMessage_NoInfoAboutPerformedOptimizations"))

    Dim p_ProgressWindow As ISimpleProgressWindow
    Dim rprt As DXOptimizationReport = New DXOptimizationReport(p_OptModel)

    ' These log checks run only when the requested type is exactly one of the log values, not when
    ' it is combined with other flags.
    If p_OptimizationReportType = OptimizationReport.LogProgressSteps Then
      If p_OptModel.CurrentOptModel.Results.NumValidTrials < 1 Then
        Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_ErrorMessage_NoLogInformationExist"))
      End If
    ElseIf p_OptimizationReportType = OptimizationReport.LogAllTrials Then
      If p_OptModel.CurrentOptModel.Results.NumTrials < 1 Then
        Throw New PalDisplayableException(p_Context.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_ErrorMessage_NoLogInformationExist"))
      End If
    End If

    ' Without a destination, the optimization model's own workbook is used for the format check
    ' and for unique sheet names.
    If p_DestinationWorkbook Is Nothing Then p_DestinationWorkbook = CType(p_OptModel, OptModel).ExcelWorkbook

    Dim isOldXLSFormat As Boolean = DestinationWorkbookIsInOldXLSFormat(p_ReportExcelWorkbookType, p_DestinationWorkbook)
    Dim tempExcelFilepath As String = TempQualifiedFileName(If(isOldXLSFormat, "TempOptimizationReport.xls", "TempOptimizationReport.xlsx"))

    Dim pageNames As List(Of ReportSetup.ExcelPage) = New List(Of ReportSetup.ExcelPage)()

    p_Context.CloseAllModelessWindows()

    Static sRes As Galvator.DT.Core.StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Risk, "OptimizationReports")
    p_ProgressWindow = p_Context.ShowSimpleProgressWindow(sRes.ResourceString("ProgressWindow_Status_Initializing"))

    ' The wrapper is built around the initial report. Later steps may assign a different report to
    ' rprt, so the export below passes rprt explicitly.
    Dim wrapperReport As New Report(rprt)
    Dim p_InterfaceState As InterfaceState = XLApplication.SetInterfaceState(p_Context.ExcelApplication, p_StatusBarMessage:=sRes.ResourceString("StatusBar_GeneratingResults"),
                                                                             p_TurnScreenUpdateOff:=True)

    ' The first flag records that a main report exists. The second records that its document has
    ' already been created and has had pages merged into it.
    Dim isMainReportFromHanldedLogDetails As Boolean = False
    Dim isMainReportMergedWithHanldedLogDetails As Boolean = False
    Try

      ' Detect if the main report must be generated and must selected if is a Log or not
      If p_OptimizationReportType And OptimizationReport.Summary Then
        ' It creates and a new instance for the report dedicated to log trials to avoid affecting those that will be handling it
        ' Create, prepare the summary report
        Dim summaryRprt As DXOptimizationReport = New DXOptimizationReport(p_OptModel)
        Dim summaryReportPageInfo = summaryRprt.BuildSummaryReport(p_ProgressWindow)
        rprt = summaryRprt

        pageNames.Add(summaryReportPageInfo)

        isMainReportFromHanldedLogDetails = True
      End If
      If p_OptimizationReportType And OptimizationReport.LogAllTrials Then
        Dim trials As DXOptimizationReport = New DXOptimizationReport(p_OptModel)
        Dim pageInfo As ReportSetup.ExcelPage = trials.BuildLogTrialsReport(p_ProgressWindow, True)

        ' When a main report exists, both documents are created and the trial pages are appended.
        ' Otherwise the trial report becomes the main report.
        If isMainReportFromHanldedLogDetails = True Then
          trials.CreateDocument()
          rprt.CreateDocument()
          rprt.ModifyDocument(Sub(x) x.AddPages(trials.Pages))
          isMainReportMergedWithHanldedLogDetails = True
        Else
          rprt = trials
        End If

        pageNames.Add(pageInfo)

        isMainReportFromHanldedLogDetails = True
      End If
      If p_OptimizationReportType And OptimizationReport.LogProgressSteps Then
        ' Standard analyses have one progress-step log. Other analysis types produce one log per
        ' efficient frontier constraining value.
        If p_Context.OptRunInfo.CurrentOptModel.AnalysisType = OptimizerAnalysisType.Standard Then
          Dim efTrials As DXOptimizationReport = New DXOptimizationReport(p_OptModel)
          Dim pageInfo As ReportSetup.ExcelPage = efTrials.BuildLogTrialsReport(p_ProgressWindow, False)

          If isMainReportFromHanldedLogDetails = True Then
            efTrials.CreateDocument()
            If isMainReportMergedWithHanldedLogDetails = False Then rprt.CreateDocument()
            rprt.ModifyDocument(Sub(x) x.AddPages(efTrials.Pages))
            isMainReportMergedWithHanldedLogDetails = True
          Else
            rprt = efTrials
          End If

          pageNames.Add(pageInfo)

          isMainReportFromHanldedLogDetails = True
        Else
          Dim res As Boolean = GenerateEFLogReports(p_Context, p_OptModel, p_ProgressWindow, rprt, pageNames, sRes, isMainReportFromHanldedLogDetails, isMainReportMergedWithHanldedLogDetails)
          ' When the user declines the efficient frontier logs, export continues only if a
          ' report was already built. Returning here still runs the Finally block, which
          ' closes the progress window.
          If res = False AndAlso isMainReportFromHanldedLogDetails = False Then
            Return
          End If
        End If
      End If

      ' Collects the names assigned in this export, so names already handed out count toward
      ' uniqueness along with the sheets of the destination workbook.
      Dim sheetNames As List(Of String) = New List(Of String)()

      ' Exporting it to  Excel.
      AddHandler rprt.PrintingSystem.XlSheetCreated, New XlSheetCreatedEventHandler(Sub(sender As Object, e As XlSheetCreatedEventArgs)
                                                                                      ' e.Index is the page's position in the merged
                                                                                      ' document, so pageNames must list pages in the
                                                                                      ' order they were merged.
                                                                                      Dim sheetName As String = pageNames(e.Index).ExcelSheetName
                                                                                      ' Longer names are cut to 27 characters plus "...",
                                                                                      ' giving 30 characters, which is within Excel's
                                                                                      ' 31-character limit. A 35-character name keeps its
                                                                                      ' first 27 characters.
                                                                                      If sheetName.Length > 30 Then
                                                                                        sheetName = $"{Strings.Mid(sheetName, 1, 27)}..."
                                                                                      End If
                                                                                      sheetName = Galvator.DT.Reporting.Utilities.ValidateUniqueSheetName(p_DestinationWorkbook, sheetName, sheetNames, True)
                                                                                      e.SheetName = sheetName
                                                                                      sheetNames.Add(sheetName)
                                                                                    End Sub)

      ' Progress is linked before the export so the temporary export reports through the progress
      ' window.
      LinkProgressBarToReport(rprt, p_ProgressWindow)
      wrapperReport.ExportReportToExcel(rprt, tempExcelFilepath, isOldXLSFormat)
      ' The ByRef workbook and sheet results are not needed, so Nothing is passed for all three.
      CopyWorkbookSheets(p_Context, wrapperReport, p_ReportExcelWorkbookType, tempExcelFilepath, pageNames, p_ProgressWindow, Nothing, Nothing, Nothing)
    Finally

      GCUtil.CollectAndRunFinalizers()

      If p_InterfaceState IsNot Nothing Then
        ' The status bar message set for this export is cleared when the interface state is
        ' restored.
        p_InterfaceState.ClearStatusBarOnRestore = True
        p_InterfaceState.Restore(p_Context.ExcelApplication, True)
      End If

      p_ProgressWindow.Close()
    End Try
  End Sub

  ''' <summary>Generates the log report of the progress steps of one efficient frontier optimization and copies it
  ''' into the destination workbook.</summary>
  ''' <param name="p_Index">The index of the efficient frontier optimization.</param>
  ''' <param name="p_OptModel">The reference to the retriever object providing access to optimization results stored in the excel file.</param>
  ''' <param name="p_ReportExcelWorkbookType">Whether the report goes into a new or an existing workbook.</param>
  ''' <param name="p_SpecifiedWorkbook">The destination workbook. The workbook of the model when not given.</param>
  Public Shared Sub GenerateLogsOfProgressSteps_EfficientFrontier_Internal(p_Index As Integer, p_OptModel As OptModelInWorkbook, p_ReportExcelWorkbookType As ReportExcelWorkbookType, Optional p_SpecifiedWorkbook As Excel.Workbook = Nothing)
    ' When the index has no progress steps, nothing happens: no window is shown and no error is
    ' raised.
    Dim c As RiskContext = CType(p_OptModel, OptModel).Context
    Dim numTrialSteps As Integer = OptUtilsGeneral.Log_EFGetProgressStepCount(c, c.OptRunInfo.CurrentOptModel.Results.ReportInformation.LogPath, p_Index)

    If p_SpecifiedWorkbook Is Nothing Then p_SpecifiedWorkbook = CType(p_OptModel, OptModel).ExcelWorkbook

    Dim isOldXLSFormat As Boolean = DestinationWorkbookIsInOldXLSFormat(p_ReportExcelWorkbookType, p_SpecifiedWorkbook)
    ' The temporary path is computed before the step check, but it is used only when there are
    ' steps.
    Dim tempExcelFilepath As String = TempQualifiedFileName(If(isOldXLSFormat, "TempOptimizationReport.xls", "TempOptimizationReport.xlsx"))

    If numTrialSteps > 0 Then
      If p_OptModel Is Nothing Then Throw New PalDisplayableException(c.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_ErrorMessage_NoInfoAboutPerformedOptimizations"))
      If p_OptModel.CurrentOptModel.Results.NumValidTrials < 1 Then Throw New PalDisplayableException(c.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_ErrorMessage_NoLogInformationExist"))
      c.CloseAllModelessWindows()

      Dim rprt As DXOptimizationReport = New DXOptimizationReport(p_OptModel)

      Static sRes As Galvator.DT.Core.StringServer = c.CreateStringServer(LocalizedStringCategory.Risk, "OptimizationReports")
      Dim progressWindow As ISimpleProgressWindow = c.ShowSimpleProgressWindow(sRes.ResourceString("ProgressWindow_Status_Initializing"))
      ' The single efficient frontier log for p_Index is built before the interface state is
      ' changed.
      rprt.BuildEfficientFrontierLog(progressWindow, p_Index)
      Dim wrapperReport As New Report(rprt)
      Dim p_InterfaceState As InterfaceState = XLApplication.SetInterfaceState(c.ExcelApplication, p_StatusBarMessage:=sRes.ResourceString("StatusBar_GeneratingResults"),
                                                                               p_TurnScreenUpdateOff:=True)
      Try
        ' The list is seeded with the localized log sheet name and passed to
        ' ValidateUniqueSheetName. Unlike the other exports, names assigned here are not added to
        ' it.
        Dim sheetNames As List(Of String) = New List(Of String)() From {
          sRes.ResourceString("ReportSheetName_LogReports")}

        Dim pageNames As List(Of ReportSetup.ExcelPage) = New List(Of ReportSetup.ExcelPage)()
        ' RequirePostDevExUpdate makes CopyWorkSheets call PostDevExUpdateProcess. There,
        ' IsOptimizationReport and OptIsLogReport send the sheet to the log-data branch, which
        ' reads records for p_Index with the efficient frontier flag.
        Dim sheetInfo As ReportSetup.ExcelPage = New ReportSetup.ExcelPage() With {
        .ExcelSheetIsLandscape = False,
        .IsOutputReport = False,
        .ExcelSheetName = sheetNames(0),
        .RequirePostDevExUpdate = True,
        .SimulationIndex = -1,
        .IsOptimizationReport = True,
        .OptIsLogReport = True,
        .OptIsEFResult = True,
        .OptIDForEvLogReadRecordVB = p_Index,
        .ReportTitle = rprt.ReportName,
        .ModelName = CType(p_OptModel.CurrentOptModel, OptModel).ExcelWorkbook.Name
        }

        pageNames.Add(sheetInfo)

        ' Exporting it to  Excel.
        AddHandler rprt.PrintingSystem.XlSheetCreated, New XlSheetCreatedEventHandler(Sub(sender As Object, e As XlSheetCreatedEventArgs)
                                                                                        ' There is only one page, so e.Index is expected to
                                                                                        ' be 0. Names longer than 30 characters are cut to
                                                                                        ' 27 plus "..." as in the other exports.
                                                                                        Dim sheetName As String = pageNames(e.Index).ExcelSheetName
                                                                                        If sheetName.Length > 30 Then
                                                                                          sheetName = $"{Strings.Mid(sheetName, 1, 27)}..."
                                                                                        End If
                                                                                        sheetName = Galvator.DT.Reporting.Utilities.ValidateUniqueSheetName(p_SpecifiedWorkbook, sheetName, sheetNames, True)
                                                                                        e.SheetName = sheetName
                                                                                      End Sub)

        LinkProgressBarToReport(rprt, progressWindow)
        wrapperReport.ExportReportToExcel(rprt, tempExcelFilepath, isOldXLSFormat)
        CopyWorkbookSheets(c, wrapperReport, p_ReportExcelWorkbookType, tempExcelFilepath, pageNames, progressWindow, Nothing, Nothing, Nothing)
      Finally
        GCUtil.CollectAndRunFinalizers()

        If p_InterfaceState IsNot Nothing Then
          p_InterfaceState.ClearStatusBarOnRestore = True
          p_InterfaceState.Restore(c.ExcelApplication, True)
        End If

        progressWindow.Close()
      End Try
    End If
  End Sub

  ''' <summary>
  ''' Adds a header to a copied sheet and fills in data that the DevExpress export left as
  ''' placeholders. workSheetIndex is the 1-based position of the source sheet, so the page
  ''' information is read at workSheetIndex - 1.
  ''' </summary>
  Private Shared Sub PostDevExUpdateProcess(p_Context As ProductContext, p_DestinationWorkBook As Excel.Workbook, p_ExcelSheetNames As List(Of ReportSetup.ExcelPage), p_SimpleProgressWindow As Galvator.DT.CoreUI.ISimpleProgressWindow, workSheetIndex As Integer, destinationSheet As Excel.Worksheet, p_StringServer As Galvator.DT.Core.StringServer, progressIncreaseFactor As Integer)

    Dim reportBook As ExcelReportWorkbook = New ExcelReportWorkbook(p_Context, p_DestinationWorkBook, True)
    Dim reportSheet As ExcelReportWorksheet = Nothing


    ' Simulation and schedule pages need the context to be a RiskContext. Optimization pages take
    ' the Else branch.
    If p_ExcelSheetNames.Item(workSheetIndex - 1).IsOptimizationReport = False Then
      Dim cellRefColHeaderName As String = p_StringServer.ResourceString("TableSimulationData_RowHeader_CellReference")

      Dim numRowsExported As Integer = 0
      Dim riskResults As SimulationResults = CType(p_Context, RiskContext).SimulationResults

      ' The page's simulation index selects whose completed iteration count is compared with the
      ' rows actually exported.
      Dim simulationIndex As Integer = p_ExcelSheetNames.Item(workSheetIndex - 1).SimulationIndex
      Dim numIterations As Integer = riskResults.NumCompletedIterations(simulationIndex)

      Dim sheetTitleMessageName As String = Nothing
      Dim simNameLine As String = Nothing
      Dim ModelLine As String = Nothing
      Dim ProjectLine As String = Nothing

      If p_ExcelSheetNames.Item(workSheetIndex - 1).IsSRAReport = False Then
        sheetTitleMessageName = p_StringServer.ResourceString("PageHeader_Report_SimulationData")

        ' With a factor of 100, the data fill takes 80 units. The header step and the final step
        ' add 10 each, giving 100 per sheet.
        Utilities.AddSimulationDataResultsToSheet(destinationSheet, simulationIndex, riskResults, CELL_REF_PLACEHOLDER, cellRefColHeaderName, CELL_SIMDATA_PLACEHOLDER, p_ExcelSheetNames.Item(workSheetIndex - 1).IsOutputReport, p_SimpleProgressWindow, numRowsExported, progressIncreaseFactor - 20)

        ' The simulation name is appended to the title only when more than one simulation has
        ' completed.
        If (riskResults.NumCompletedSimulations > 1) Then
          sheetTitleMessageName &= $" ({riskResults.SimulationName(simulationIndex)})"
        End If
        ' Fewer rows than iterations triggers a warning line. For example, 2,000,000 iterations
        ' with 1,000,000 rows exported gives the sample-limit message showing "1,000,000"; any
        ' other shortfall gives the Excel-limit message.
        If numIterations > numRowsExported Then

          If numRowsExported = ReportServer.MAX_NUM_EXPORT_ROWS Then
            simNameLine = p_StringServer.ResourceString("PageHeader_ReportName_SamplesLimitWarning", numRowsExported.ToString("#,##0"))
          Else
            simNameLine = p_StringServer.ResourceString("PageHeader_ReportName_SamplesExcelLimitWarning", numRowsExported.ToString("#,##0"))
          End If
        End If
      Else
        ' It is a SRA, gantt Report
        sheetTitleMessageName = p_StringServer.ResourceString("SRA_PageHeader_Report_ProbabilisticGantt")
        ' The model line is a localized label, a tab, and the model name. The project line is
        ' added only when the project name is not blank.
        ModelLine = p_Context.ResourceString(LocalizedStringCategory.Risk, "Reports_SRA_HeaderParameter_Model") & vbTab & p_ExcelSheetNames.Item(workSheetIndex - 1).ModelName
        If Not String.IsNullOrWhiteSpace(p_ExcelSheetNames.Item(workSheetIndex - 1).ProjectName) Then
          ProjectLine = p_Context.ResourceString(LocalizedStringCategory.Risk, "Reports_SRA_HeaderParameter_Project") & vbTab & p_ExcelSheetNames.Item(workSheetIndex - 1).ProjectName
        End If

      End If

      reportSheet = reportBook.CreateReportWorksheetFromExistingSheet(p_Context, destinationSheet)
      ' Inserting a row at the top pushes the exported content down, so the header is written from
      ' A1 without overwriting it.
      CType(destinationSheet.Rows.Item(1), Excel.Range).Insert(Excel.XlInsertShiftDirection.xlShiftDown)

      reportSheet.CurrentCell = destinationSheet.Cell(1, 1)
      reportSheet.AddHeaderRange(sheetTitleMessageName, SVGButtonImage.Report, {simNameLine, ModelLine, ProjectLine})
      Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 10)

      ' Shapes below the header row are snapped to the size and position of their top-left cell
      ' and set to move and size with cells, so they follow the column insert at the end.
      For Each shape As Excel.Shape In reportSheet.ExcelWorksheet.Shapes
        If shape.TopLeftCell.Row > 1 Then

          shape.Width = shape.TopLeftCell.Width
          shape.Height = shape.TopLeftCell.Height
          shape.Top = shape.TopLeftCell.Top
          shape.Left = shape.TopLeftCell.Left

          shape.Placement = Excel.XlPlacement.xlMoveAndSize
        End If
      Next


    Else
      Dim sheetTitleMessageName As String = Nothing
      Dim headerModelNameLine As String = Nothing

      reportSheet = reportBook.CreateReportWorksheetFromExistingSheet(p_Context, destinationSheet)

      ' Optimization sheets take their title from the page information and carry a single model
      ' line in the header.
      sheetTitleMessageName = p_ExcelSheetNames.Item(workSheetIndex - 1).ReportTitle
      CType(destinationSheet.Rows.Item(1), Excel.Range).Insert(Excel.XlInsertShiftDirection.xlShiftDown)

      reportSheet.CurrentCell = destinationSheet.Cell(1, 1)
      headerModelNameLine = p_Context.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_HeaderParameter_Model") & vbTab & p_ExcelSheetNames.Item(workSheetIndex - 1).ModelName
      reportSheet.AddHeaderRange(sheetTitleMessageName, SVGButtonImage.Report, {headerModelNameLine})

      If p_ExcelSheetNames.Item(workSheetIndex - 1).OptIsLogReport Then
        Dim optTrialIdForEvLogReadRecord As Integer = p_ExcelSheetNames.Item(workSheetIndex - 1).OptIDForEvLogReadRecordVB
        Dim isEfLog As Boolean = p_ExcelSheetNames.Item(workSheetIndex - 1).OptIsEFResult
        ' Log sheets are filled from the current model's results using the page's record ID and
        ' efficient frontier flag, taking 80 units of progress with a factor of 100.
        Utilities.AddOptimizationLogDataToExportedSheet(p_Context, CType(p_Context, RiskContext).OptRunInfo.CurrentOptModel.Results, reportSheet.ExcelWorksheet, p_SimpleProgressWindow, optTrialIdForEvLogReadRecord, isEfLog, progressIncreaseFactor - 20)

      Else
        'Find the comment message -- in a summary report there is only one value in the table, so we can identify this contents with "Range.Find"
        Dim commentCellReference As Excel.Range = destinationSheet.Cells.Find(OPT_CELLCOMMENT_PLACEHOLDER, destinationSheet.Cells(1), Excel.XlFindLookIn.xlValues, , , Excel.XlSearchDirection.xlNext, True)

        ' Find returns Nothing when the marker is absent, and then no title or comment is added.
        If commentCellReference IsNot Nothing Then
          commentCellReference.Value2 = p_Context.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_TableTitle_MinMaxValues")

          Dim reportTitle As String = p_Context.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_TableTitle_MinMaxValues_CommentTitle")
          Dim reportComment As String = p_Context.ResourceString(LocalizedStringCategory.Risk, "OptimizationReports_TableTitle_MinMaxValues_Comment")
          reportSheet.AddCellCommentInStandarizedFormat(commentCellReference, reportTitle, reportComment)
        End If
      End If
    End If

    ' Any error while activating or evaluating leaves hasContent False, and the column insert is
    ' then skipped.
    Dim hasContent As Boolean = False
    Try
      reportBook?.ExcelWorkbook.Activate()
      ' COUNTA over column A is TRUE when at least one cell in that column is non-empty.
      hasContent = reportSheet?.ExcelWorksheet.Evaluate("=COUNTA(A:A)>0")
    Catch
    End Try

    ' A narrow new column A, 0.2 wide, is inserted as a margin and all content shifts one column
    ' right.
    If hasContent Then
      reportSheet?.ExcelWorksheet.Range("A:A").Insert(Excel.XlInsertShiftDirection.xlShiftToRight)

      If reportSheet IsNot Nothing Then
        reportSheet.ExcelWorksheet.Range("A1").ColumnWidth = 0.2
      End If
    End If
    ' Selects A1 so the sheet opens at its top-left corner.
    reportSheet?.ExcelWorksheet.Range("A1").Select()

    Galvator.DT.Reporting.Utilities.IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow, 10)

  End Sub

  Public Shared Sub CreateProbabilisticGanttReport(p_Context As RiskContext, p_GanttTasks As List(Of IGanttTask),
                                                   p_StartDatesPercentile As Double, p_StartDatesMidStatistic As Galvator.DT.Core.DistributionStatistic,
                                                   p_FinishDatePercentile As Double, p_FinishDatesMidStatistic As Galvator.DT.Core.DistributionStatistic,
                                                   p_DisplayCriticalIndex As Boolean, p_HighLightCriticalTasks As Boolean,
                                                   p_ReportExcelWorkbookType As ReportExcelWorkbookType, p_DestinationWorkbook As Excel.Workbook,
                                                   p_ModelName As String, p_ProjectName As String, Optional p_HighlightLimit As Double = 0.95)
    ' Builds one probabilistic Gantt page and exports it through a temporary workbook into the
    ' destination. It follows the same export, copy and restore order as the optimization reports.
    Dim rprt As DXSRAReport = New DXSRAReport(p_Context, p_GanttTasks, p_ModelName, p_ProjectName)
    ' Without a destination, the active workbook is used for the format check and for unique sheet
    ' names.
    If (p_DestinationWorkbook Is Nothing) Then p_DestinationWorkbook = p_Context.ExcelApplication.ActiveWorkbook
    Dim isOldXLSFormat As Boolean = DestinationWorkbookIsInOldXLSFormat(p_ReportExcelWorkbookType, p_DestinationWorkbook)
    ' Uses the same temporary file name as the optimization exports, so they share one path in the
    ' temp folder.
    Dim tempExcelFilepath As String = TempQualifiedFileName(If(isOldXLSFormat, "TempOptimizationReport.xls", "TempOptimizationReport.xlsx"))

    Dim pageNames As List(Of ReportSetup.ExcelPage) = New List(Of ReportSetup.ExcelPage)()

    p_Context.CloseAllModelessWindows()

    Static sRes As Galvator.DT.Core.StringServer = p_Context.CreateStringServer(LocalizedStringCategory.Risk, "SRAReports")
    Dim p_ProgressWindow As ISimpleProgressWindow = p_Context.ShowSimpleProgressWindow(sRes.ResourceString("ProgressWindow_Status_Initializing"))

    Dim wrapperReport As New Report(rprt)
    Dim p_InterfaceState As InterfaceState = XLApplication.SetInterfaceState(p_Context.ExcelApplication, p_StatusBarMessage:=sRes.ResourceString("StatusBar_GeneratingResults"),
                                                                             p_TurnScreenUpdateOff:=True)
    Try
      ' The percentiles, mid statistics, critical-index display, highlighting and highlight limit
      ' (0.95 by default) are passed straight to the Gantt report builder.
      Dim ganttPageInfo As Galvator.Risk.Main.ReportSetup.ExcelPage = rprt.GenerateProbabilisticReport(p_DisplayCriticalIndex, p_StartDatesPercentile,
                                                                                                       p_StartDatesMidStatistic,
                                                                                                       p_FinishDatePercentile, p_FinishDatesMidStatistic,
                                                                                                       p_HighLightCriticalTasks, p_HighlightLimit)

      pageNames.Add(ganttPageInfo)

      Dim sheetNames As List(Of String) = New List(Of String)()

      ' Exporting it to  Excel.
      AddHandler rprt.PrintingSystem.XlSheetCreated, New XlSheetCreatedEventHandler(Sub(sender As Object, e As XlSheetCreatedEventArgs)
                                                                                      ' The Gantt report has one page, so e.Index 0 maps
                                                                                      ' to its page information. The name is shortened and
                                                                                      ' made unique as in the other exports.
                                                                                      Dim sheetName As String = pageNames(e.Index).ExcelSheetName
                                                                                      If sheetName.Length > 30 Then
                                                                                        sheetName = $"{Strings.Mid(sheetName, 1, 27)}..."
                                                                                      End If
                                                                                      sheetName = Galvator.DT.Reporting.Utilities.ValidateUniqueSheetName(p_DestinationWorkbook, sheetName, sheetNames, True)
                                                                                      e.SheetName = sheetName
                                                                                      sheetNames.Add(sheetName)
                                                                                    End Sub)

      LinkProgressBarToReport(rprt, p_ProgressWindow)
      wrapperReport.ExportReportToExcel(rprt, tempExcelFilepath, isOldXLSFormat)
      ' CopyWorkbookSheets does the copy, cleanup and final selection. The Finally block below
      ' then restores Excel and closes the progress window, even when the export throws.
      CopyWorkbookSheets(p_Context, wrapperReport, p_ReportExcelWorkbookType, tempExcelFilepath, pageNames, p_ProgressWindow, Nothing, Nothing, Nothing)
    Finally
      GCUtil.CollectAndRunFinalizers()

      If p_InterfaceState IsNot Nothing Then
        p_InterfaceState.ClearStatusBarOnRestore = True
        p_InterfaceState.Restore(p_Context.ExcelApplication, True)
      End If

      p_ProgressWindow.Close()
    End Try
  End Sub

End Class
