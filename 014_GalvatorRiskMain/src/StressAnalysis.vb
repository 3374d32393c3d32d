' Runs a stress analysis on a spreadsheet model and turns the results into report worksheets.
' ValidateAndPrepare checks the settings and the monitored output cell, builds one FormulaHelper
' per input cell, and lists the simulations to run: a baseline, then either one combined
' simulation or one per enabled input. It then rewrites the input formulas so each stressed
' distribution changes only in its own simulation. PerformAnalysis asks the event handler to run
' all simulations and, only on success, CreateReports reads each simulation's results by its index
' in m_SimulationsInfo. CleanUp must follow to put back every original formula, the saved Excel
' interface state, the progress window and the report window.
Imports DistributionNumberFormatter = Galvator.DT.Core.DistributionNumberFormatter
Imports DistributionStatistic = Galvator.DT.Core.DistributionStatistic
Imports Workbook = Microsoft.Office.Interop.Excel.Workbook
Imports XLRange = Galvator.DT.XLUtil.XLRange
Imports XLBorderIndex = Microsoft.Office.Interop.Excel.XlBordersIndex
Imports XLBorderWeight = Microsoft.Office.Interop.Excel.XlBorderWeight
Imports XLHAlign = Microsoft.Office.Interop.Excel.XlHAlign
Imports SVGButtonImage = Galvator.DT.CoreUI.SVGButtonImage
Imports ISimpleProgressWindow = Galvator.DT.CoreUI.ISimpleProgressWindow
Imports DisplayAlertsOffQueryAction = Galvator.DT.CoreUI.DisplayAlertsOffQueryAction
Imports ExcelReportWorkbook = Galvator.DT.Reporting.ExcelReportWorkbook
Imports ExcelReportWorksheet = Galvator.DT.Reporting.ExcelReportWorksheet
Imports ParsedExcelFormula = Galvator.DT.ParseExcelFormula.ParsedExcelFormula
Imports PalDisplayableException = Galvator.DT.Core.PalDisplayableException

Partial Public Class StressAnalysis
    ''' <summary>
    ''' Captured in ValidateAndPrepare before the output and formulas are touched. CleanUp restores
    ''' it only when it is not Nothing, which covers a failure that happens before it was set.
    ''' </summary>
    Private m_ExcelState As InterfaceState
    ''' <summary>
    ''' Created only by CreateReportWorkbook when at least one report is selected.
    ''' RemoveReportWorkbook resets it to Nothing after a failed run, and FinalizeReport then does
    ''' nothing.
    ''' </summary>
    Private m_ReportWorkbook As ExcelReportWorkbook
    Private m_Context As RiskContext

#Region "Variables and Properties"
    ''' <summary>
    ''' Supplies every localized message, label and column header used in exceptions, prompts and
    ''' reports.
    ''' </summary>
    Private m_StringServer As Galvator.DT.Core.StringServer
    Private m_Settings As StressAnalysisSetup
    Private m_CalledFromXDK As Boolean
    ''' <summary>
    ''' Keyed by the cell's external address, which includes book and sheet. Several inputs that use
    ''' different distribution positions in one cell therefore share one helper, and that cell's
    ''' formula is rewritten only once.
    ''' </summary>
    Private m_FormulaHelpers As Dictionary(Of String, FormulaHelper)
    ''' <summary>
    ''' Holds the new report workbook's window state while the window is minimised for report
    ''' building. FinalizeReport puts it back.
    ''' </summary>
    Private m_ReportWorkbookWindowState As Microsoft.Office.Interop.Excel.XlWindowState
    ''' <summary>
    ''' Set by SetOutputNumberFormatter before any report page is built. Every report takes its
    ''' Excel number formats from it.
    ''' </summary>
    Private m_OutputNumberFormatter As DistributionNumberFormatter

    ''' <summary>
    ''' One entry per simulation, in run order. The list index is the simulation index passed to
    ''' SimulatedResult, so entry 0 is always the baseline.
    ''' </summary>
    Private m_SimulationsInfo As List(Of SingleSimulationInfo)
    ''' <summary>
    ''' Enabled inputs in settings order. Its count is shown as the number of inputs stressed, and
    ''' its first item seeds SetSingleSimulationNames.
    ''' </summary>
    Private m_AnalysisInputs As List(Of StressAnalysisSetup.AnalysisInput)

    Private m_ProgressWindow As ISimpleProgressWindow

    ''' <summary>
    ''' These three labels describe where the combined simulation's inputs live. They are filled
    ''' only in simultaneous mode, and the summary reports read them for the row that has no single
    ''' input.
    ''' </summary>
    Private m_SingleSimulationWorkbookName As String
    Private m_SingleSimulationWorksheetName As String
    Private m_SingleSimulationCellAddress As String

#End Region

#Region "Friend routines"

#Region "Events"
    ''' <summary>
    ''' Raised when the monitored cell needs an output added. The handler does the actual work on
    ''' the cell.
    ''' </summary>
    Public Event AddOutput(p_Source As StressAnalysis, p_Cell As Microsoft.Office.Interop.Excel.Range)
    ''' <summary>
    ''' The handler runs p_NumSimulations simulations and reports the outcome through the ByRef
    ''' completion status, which PerformAnalysis then inspects.
    ''' </summary>
    Public Event StartSimulation(p_EventCaller As Object, p_NumSimulations As Integer, p_SimulationNames As String(), p_CollectSamples As CollectDistributionSamples, p_ActionBetweenSimulations As System.Action, ByRef p_CompletionStatus As SimulationCompletionStatus)
    ''' <summary>
    ''' Raised from CleanUp once the formulas are restored, so the host can refresh its interface.
    ''' </summary>
    Public Event UpdateExcelInterface(p_UpdateOpenWindows As Boolean, p_IncludeAsyncRibbonRefresh As Boolean, p_DoNotRecalculateExcel As Boolean)
#End Region

#Region "Setup and Validation"

    ''' <summary>
    ''' Sets up the context object.
    ''' </summary>
    Public Sub New(ByVal p_Context As RiskContext, p_Settings As StressAnalysisSetup, p_CalledFromXDK As Boolean)
        ' Both arguments are checked before anything else is stored, so every later method can
        ' rely on m_Context and m_Settings being present.
        If p_Context Is Nothing Then Throw New ArgumentException("p_Context must not be null.")
        If p_Settings Is Nothing Then Throw New ArgumentException("p_Settings must not be null.")
        m_Context = p_Context
        m_StringServer = m_Context.CreateStringServer(Galvator.DT.Core.LocalizedStringCategory.StressAnalysis, "StressAnalysis")
        m_Settings = p_Settings
        m_CalledFromXDK = p_CalledFromXDK
        ' Created here rather than during validation, so CleanUp can loop over it even when
        ' preparation stopped early.
        m_FormulaHelpers = New Dictionary(Of String, FormulaHelper)
    End Sub

    ''' <summary>
    ''' Returns False when the user declines a prompt or a protected sheet cannot be unprotected.
    ''' Invalid setups throw PalDisplayableException instead. The formula rewrite is the last step,
    ''' so a refusal at the confirmation prompt leaves every input formula as it was.
    ''' </summary>
    Public Function ValidateAndPrepare(p_ShowConfirmationPrompt As Boolean) As Boolean
        m_Settings.Validate()

        ' A count of -1 is rejected. InitialUserPrompt multiplies this count by the number of
        ' simulations, and reports assume a fixed count.
        If m_Context.SimulationSettings.NumIterations = -1 Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CannotRunWithNumIterationsAuto", Nothing, Nothing, Nothing))
        End If

        Dim activeWorkbook As Workbook = m_Context.ExcelApplication.ActiveWorkbook
        ' The check applies only when reports will be written into the active workbook and at
        ' least one report is selected. A workbook with protected structure does not allow the
        ' report sheets to be added. With no active workbook, the null-conditional yields Nothing
        ' and the test does not throw.
        If m_Settings.ReportDestination = Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook AndAlso m_Settings.IncludedReports <> StressAnalysisSetup.ReportType.None Then
            If activeWorkbook?.ProtectStructure Then Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CannotCreateReportWorkbookProtected", Nothing, Nothing, Nothing))
        End If

        ' Stores the current interface state so CleanUp can restore it afterwards.
        m_ExcelState = Galvator.DT.XLUtil.XLApplication.SetInterfaceState(m_Context.ExcelApplication, "", True, True, True, True, False, False)

        If Not ValidateOutput() Then Return False

        ' Builds the helpers and the simulation list. This must run before the prompt, because the
        ' prompt reports m_SimulationsInfo.Count.
        If Not ValidateAndPrepareFormulaChanges() Then Return False

        If p_ShowConfirmationPrompt Then
            If Not InitialUserPrompt() Then Return False
        End If

        ' Writes the changed formulas into the workbook. From here on, CleanUp is what restores
        ' the originals.
        PerformFormulaSubstitutions()

        Return True
    End Function

    ''' <summary>
    ''' Makes sure the monitored cell holds an output. A cell with no formula, or with a formula but
    ''' no output, gets one added after the user agrees, or without asking when m_CalledFromXDK is
    ''' set. A protected formula or an array formula without an output throws, since such a cell
    ''' cannot take an added output.
    ''' </summary>
    Private Function ValidateOutput() As Boolean
        Dim cellHasFormula As Boolean = CBool(m_Settings.CellToMonitor.HasFormula)
        ' AndAlso keeps the output lookup from running when the cell has no formula at all.
        Dim cellIsOutput As Boolean = cellHasFormula AndAlso FunctionUtilities.GetRiskOutputInCell(m_Context, m_Settings.CellToMonitor, False) IsNot Nothing
        If Not cellIsOutput AndAlso XLRange.FormulaIsProtected(m_Settings.CellToMonitor) Then Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CellToMonitorIsProtectedAndDoesntHaveOutput", Nothing, Nothing, Nothing))
        If Not cellIsOutput AndAlso CBool(m_Settings.CellToMonitor.HasArray) Then Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CellToMonitorHasArrayAndDoesntHaveOutput", Nothing, Nothing, Nothing))
        If Not cellHasFormula Then
            If m_CalledFromXDK OrElse m_Context.DisplayAppYesNoQuery(m_StringServer.ResourceString("Message_CellToMonitorDoesntHaveFormula", Nothing, Nothing, Nothing), DisplayAlertsOffQueryAction.ReturnTrue, Nothing) Then
                ' The cell is changed only through the AddOutput event, so this class never edits
                ' the output formula itself.
                AddOutputToCell(m_Settings.CellToMonitor)
            Else
                Return False
            End If
        ElseIf Not cellIsOutput Then
            If m_CalledFromXDK OrElse m_Context.DisplayAppYesNoQuery(m_StringServer.ResourceString("Message_CellToMonitorDoesntHaveOutput", Nothing, Nothing, Nothing), DisplayAlertsOffQueryAction.ReturnTrue, Nothing) Then
                AddOutputToCell(m_Settings.CellToMonitor)
            Else
                Return False
            End If
        End If
        Return True
    End Function

    Private Sub AddOutputToCell(p_Cell As Microsoft.Office.Interop.Excel.Range)
        RaiseEvent AddOutput(Me, p_Cell)
    End Sub

    ''' <summary>
    ''' Works in two passes over the enabled inputs. The first pass rejects a repeated (external
    ''' address, distribution position) pair. For example, Sheet1!A1 at position 2 listed in two
    ''' groups throws, while positions 1 and 2 of the same cell are both allowed. It also rejects a
    ''' setup with no enabled input. The second pass creates the helpers, records each formula
    ''' change and builds the simulation list.
    ''' </summary>
    Private Function ValidateAndPrepareFormulaChanges() As Boolean
        Dim uniqueInputs As New HashSet(Of Tuple(Of String, Integer))
        For Each inputGroup As StressAnalysisSetup.InputGroup In m_Settings.Inputs
            For Each inp As StressAnalysisSetup.AnalysisInput In inputGroup.SingleInputs
                If inp.Enabled Then
                    Dim key As Tuple(Of String, Integer) = New Tuple(Of String, Integer)(inp.Cell.Address(External:=True), inp.DistributionPosition)
                    If uniqueInputs.Contains(key) Then
                        Throw New PalDisplayableException(m_StringServer.ResourceString("Message_DuplicatedInput", XLRange.ToDialogDisplayString(inp.Cell), Nothing, Nothing))
                    End If
                    uniqueInputs.Add(key)
                End If
            Next
        Next
        If uniqueInputs.Count = 0 Then
            Throw New Galvator.DT.Core.PalDisplayableException(m_StringServer.ResourceString("Message_AtLeastOneInputRequired", Nothing, Nothing, Nothing))
        End If

        m_AnalysisInputs = New List(Of StressAnalysisSetup.AnalysisInput)
        m_SimulationsInfo = New List(Of SingleSimulationInfo)
        ' The baseline has no group and no input, and it is always added first, so it becomes
        ' simulation index 0.
        m_SimulationsInfo.Add(New SingleSimulationInfo(Nothing, Nothing, m_StringServer.ResourceString("SimulationName_Baseline", Nothing, Nothing, Nothing), m_StringServer.ResourceString("AnalysisName_None", Nothing, Nothing, Nothing)))
        If m_Settings.StressMultipleInputsSimultaneously Then
            ' In simultaneous mode one combined simulation is added at index 1. Every stressed
            ' input is then conditioned on the same simulation number.
            m_SimulationsInfo.Add(New SingleSimulationInfo(Nothing, Nothing, m_StringServer.ResourceString("SimulationName_StressAnalysis", Nothing, Nothing, Nothing), m_StringServer.ResourceString("AnalysisName_SingleSimulation", Nothing, Nothing, Nothing)))
        End If
        ' Conditions use 1-based simulation numbers, which equal the list index plus one. The
        ' baseline is number 1, so the first stressed simulation is 2. In one-at-a-time mode, the
        ' third enabled input gets number 4 and list index 3. In simultaneous mode simNum never
        ' moves from 2, matching the combined entry.
        Dim simNum As Integer = 2
        For Each inputGroup As StressAnalysisSetup.InputGroup In m_Settings.Inputs
            For Each inp As StressAnalysisSetup.AnalysisInput In inputGroup.SingleInputs
                If inp.Enabled Then
                    Dim address As String = inp.Cell.Address(External:=True)
                    Dim helper As FormulaHelper = Nothing
                    ' A cell is checked and parsed only the first time one of its inputs is met.
                    ' Later inputs in the same cell reuse that helper.
                    If Not m_FormulaHelpers.TryGetValue(address, helper) Then
                        If Not ValidateInputCell(inp.Cell) Then
                            ' This happens when the sheet stays protected. Helpers already created
                            ' stay in m_FormulaHelpers, but no formula has been rewritten yet.
                            Return False
                        End If
                        helper = New FormulaHelper(m_Context, inp.Cell)
                        m_FormulaHelpers.Add(address, helper)
                    End If
                    ' Positions are 1-based, matching the minus one in AddConditions. A cell with
                    ' two distributions accepts positions 1 and 2 and throws for 3.
                    If inp.DistributionPosition > helper.NumDistributions Then Throw New PalDisplayableException(m_StringServer.ResourceString("Message_DistributionPositionTooBig", XLRange.ToDialogDisplayString(inp.Cell), Nothing, Nothing))
                    Dim inputName As String = inp.ResolvedDefaultName
                    If String.IsNullOrWhiteSpace(inputName) Then
                        ' With no user or default name, the name comes from the distribution
                        ' function found at that position in the cell.
                        inputName = helper.GetDistributionName(inp.DistributionPosition)
                    End If
                    ' This only queues text to insert. The cell formula is not changed until
                    ' PerformFormulaSubstitutions runs.
                    helper.AddConditions(inp, inputGroup, simNum)
                    m_AnalysisInputs.Add(inp)
                    If Not m_Settings.StressMultipleInputsSimultaneously Then
                        ' Each input gets its own simulation, named after the input and described
                        ' by its group's variation summary.
                        Dim analysisName As String = inputGroup.VariationSummary(inp)
                        m_SimulationsInfo.Add(New SingleSimulationInfo(inputGroup, inp, inputName, analysisName))
                        simNum += 1
                    End If
                End If
            Next
        Next
        ' Runs after the loop because it needs the full m_AnalysisInputs list.
        If m_Settings.StressMultipleInputsSimultaneously Then SetSingleSimulationNames()
        Return True
    End Function

    ''' <summary>
    ''' Returns True when the cell has a plain formula and is editable. A missing formula and an
    ''' array formula both throw. A protected formula is accepted only when ProtectedSheetManager
    ''' manages to unprotect its worksheet.
    ''' </summary>
    Private Function ValidateInputCell(p_Cell As Microsoft.Office.Interop.Excel.Range) As Boolean
        If Not CBool(p_Cell.HasFormula) Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CannotCreateInputNoFormulaInCell", XLRange.ToDialogDisplayString(p_Cell), Nothing, Nothing))
        ElseIf CBool(p_Cell.HasArray) Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("Message_CannotCreateInputArrayFormula", Nothing, Nothing, Nothing))
        ElseIf XLRange.FormulaIsProtected(p_Cell) AndAlso Not m_Context.ProtectedSheetManager.UnprotectSheet(p_Cell.Worksheet, Nothing) Then
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Narrows the labels step by step from book to sheet to cell, using the first input as the
    ''' reference. If inputs A1 and B2 both sit on Sheet1 of Book1, the labels become Book1, Sheet1
    ''' and the "multiple cells" text. If the inputs span two books, all three labels use the
    ''' "multiple" texts, because a sheet is compared only when the book matched and a cell only
    ''' when the sheet matched.
    ''' </summary>
    Private Sub SetSingleSimulationNames()
        Dim firstCell As Microsoft.Office.Interop.Excel.Range = m_AnalysisInputs.FirstOrDefault?.Cell
        ' The first cell is Nothing only when no input was collected. In that case all three
        ' labels use the "None" texts.
        If firstCell Is Nothing Then
            m_SingleSimulationWorkbookName = m_StringServer.ResourceString("Report_Summary_BookName_None", Nothing, Nothing, Nothing)
            m_SingleSimulationWorksheetName = m_StringServer.ResourceString("Report_Summary_SheetName_None", Nothing, Nothing, Nothing)
            m_SingleSimulationCellAddress = m_StringServer.ResourceString("Report_Summary_Cell_None", Nothing, Nothing, Nothing)
            Return
        End If
        Dim singleBook As Boolean = False
        m_SingleSimulationWorkbookName = XLRange.ParentWorkbook(firstCell).Name
        If m_AnalysisInputs.All(Function(inp As StressAnalysisSetup.AnalysisInput) XLRange.ParentWorkbook(inp?.Cell)?.Name = m_SingleSimulationWorkbookName) Then
            singleBook = True
        Else
            m_SingleSimulationWorkbookName = m_StringServer.ResourceString("Report_Summary_BookName_Multiple", Nothing, Nothing, Nothing)
        End If
        Dim singleSheet As Boolean = False
        If singleBook Then
            m_SingleSimulationWorksheetName = XLRange.ParentWorksheet(firstCell).Name
            If m_AnalysisInputs.All(Function(inp As StressAnalysisSetup.AnalysisInput) XLRange.ParentWorksheet(inp?.Cell)?.Name = m_SingleSimulationWorksheetName) Then
                singleSheet = True
            End If
        End If
        If Not singleSheet Then
            m_SingleSimulationWorksheetName = m_StringServer.ResourceString("Report_Summary_SheetName_Multiple", Nothing, Nothing, Nothing)
        End If
        Dim singleCell As Boolean = False
        If singleSheet Then
            ' Address(False, False) gives a relative A1-style address without dollar signs, the
            ' same form used in the summary table rows.
            m_SingleSimulationCellAddress = firstCell.Address(False, False)
            If m_AnalysisInputs.All(Function(inp As StressAnalysisSetup.AnalysisInput) inp?.Cell?.Address(False, False) = m_SingleSimulationCellAddress) Then
                singleCell = True
            End If
        End If
        If Not singleCell Then
            m_SingleSimulationCellAddress = m_StringServer.ResourceString("Report_Summary_Cell_Multiple", Nothing, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Shows the run size before anything is changed. For example, 5 simulations at 1000 iterations
    ''' each shows 5000 total iterations. Returns the OK/Cancel answer.
    ''' </summary>
    Private Function InitialUserPrompt() As Boolean
        Dim numSims As Integer = m_SimulationsInfo.Count
        Dim itersPerSim As Integer = m_Context.SimulationSettings.NumIterations
        Dim totalIters As Integer = numSims * itersPerSim
        Dim msg As String = String.Join(vbCrLf, {m_StringServer.ResourceString("Message_InitialUserPrompt_CurrentSettings", Nothing, Nothing, Nothing), "", vbTab & m_StringServer.ResourceString("Message_InitialUserPrompt_Simulations", CStr(numSims), Nothing, Nothing), vbTab & m_StringServer.ResourceString("Message_InitialUserPrompt_IterationsPerSim", CStr(itersPerSim), Nothing, Nothing), vbTab & m_StringServer.ResourceString("Message_InitialUserPrompt_TotalIterations", CStr(totalIters), Nothing, Nothing), "", m_StringServer.ResourceString("Message_InitialUserPrompt_Continue", Nothing, Nothing, Nothing)})
        Return m_Context.DisplayAppOKCancelQuery(msg, DisplayAlertsOffQueryAction.ReturnTrue, Nothing)
    End Function

    ''' <summary>
    ''' Must run after every AddConditions call, because each helper builds its new formula from the
    ''' original text plus all of its queued insertions in one pass.
    ''' </summary>
    Private Sub PerformFormulaSubstitutions()
        For Each helper As FormulaHelper In m_FormulaHelpers.Values
            helper.MakeSubstitutions()
        Next
    End Sub
#End Region

#Region "Execution"

    ''' <summary>
    ''' Simulation names are passed in m_SimulationsInfo order, which fixes the result index of each
    ''' simulation. Samples are requested for all distributions, and the histogram report later
    ''' reads output samples with GetSamples. Any status other than successful completion skips the
    ''' reports.
    ''' </summary>
    Public Sub PerformAnalysis()
        Dim simNames() As String = m_SimulationsInfo.Select(Function(info) info.SimulationName).ToArray()
        Dim completionStatus As SimulationCompletionStatus
        RaiseEvent StartSimulation(Me, simNames.Length, simNames, CollectDistributionSamples.All, Nothing, completionStatus)
        If completionStatus = SimulationCompletionStatus.CompletedSuccessfully Then
            CreateReports()
        Else
            ' No report workbook normally exists yet at this point, since one is created only
            ' inside CreateReports. RemoveReportWorkbook then returns at once.
            RemoveReportWorkbook()
        End If
    End Sub

    Private Sub CreateReportWorkbook()
        ' This is a little bit redundant since it also gets checked in CreateReports(). That's okay, though - this way
        ' we gracefully handle the possibility of not having any reports selected, without mucking the routines where 
        ' we add different report pages by adding failure checks into each one of them.
        If m_Settings.IncludedReports <> StressAnalysisSetup.ReportType.None Then
            m_ReportWorkbook = New ExcelReportWorkbook(m_Context, m_Settings.ReportDestination)
            ' Only a freshly created workbook is minimised during building. When reports go into
            ' an existing workbook, its window is left alone.
            If m_Settings.ReportDestination = Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook Then
                m_ReportWorkbookWindowState = m_ReportWorkbook.ExcelWorkbook.Windows(1).WindowState
                m_ReportWorkbook.ExcelWorkbook.Windows(1).WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called from CleanUp, after the run. It shows the first report sheet and restores the new
    ''' workbook's window state that was saved in CreateReportWorkbook.
    ''' </summary>
    Private Sub FinalizeReport()
        If m_ReportWorkbook IsNot Nothing Then
            m_ReportWorkbook.ActivateFirstWorksheetCreated()
            If m_Settings.ReportDestination = Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook Then
                m_ReportWorkbook.ExcelWorkbook.Windows(1).WindowState = m_ReportWorkbookWindowState
            End If
        End If
    End Sub

    Private Sub RemoveReportWorkbook()
        'This routine is called in the situation where we've aborted the process for whatever reason. We won't bother
        '   to notify the user that we're removing the workbook, because that prompt would come too late and they'd have
        '   already been notified whatever the issue was that caused us to abort.
        If m_ReportWorkbook Is Nothing Then Return
        Try
            If m_Settings.ReportDestination = Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook Then
                ' Close(False) closes without saving. Nothing is done to an existing workbook that
                ' was used as the destination.
                m_ReportWorkbook.ExcelWorkbook.Close(False)
            End If
        Catch ex As Exception
            ' no-op
        Finally
            ' Clearing the field in Finally means FinalizeReport skips the workbook even if
            ' closing threw.
            m_ReportWorkbook = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' The number of reports is worked out first. When it is zero, neither a workbook nor a
    ''' progress window is created. Each report advances the progress bar by one step, and
    ''' NumberOfReportsToCreate counts two steps for histograms and CDFs, so the bar ends at its
    ''' maximum.
    ''' </summary>
    Private Sub CreateReports()
        Dim numReportsToCreate As Integer = NumberOfReportsToCreate()
        If numReportsToCreate = 0 Then Return
        CreateReportWorkbook()
        InitializeProgressWindow(m_StringServer.ResourceString("ProgressBarText_CreatingReports", Nothing, Nothing, Nothing), numReportsToCreate)

        ' The reference and the name both come from the monitored cell's output. The name is read
        ' from simulation 0, the baseline.
        Dim outputReference As SimulatedResultReference = m_Context.SimulationResults.SimulatedResultReferenceFromCell(m_Settings.CellToMonitor, SimulatedResultReferenceType.SimulatedOutput, -1, 0, False).Value
        Dim outputName As String = m_Context.SimulationResults.SimulatedResult(outputReference, 0).Name(True)
        ' Must come before any report is built, because every report formats numbers with
        ' m_OutputNumberFormatter.
        SetOutputNumberFormatter(outputReference)
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.SummaryReport) <> 0 Then CreateSummaryReport(outputReference, outputName)
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.QuickReport) <> 0 Then CreateSummaryQuickReport(outputReference, outputName)
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.ComparisonGraphs) <> 0 Then CreateComparisonGraphsReport(outputReference, outputName)
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.BoxWhiskerPlot) <> 0 Then CreateBoxPlotReport(outputReference, outputName)
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.HistogramsAndCDFs) <> 0 Then
            CreateHistogramReport(outputReference, outputName)
            CreateCDFReport(outputReference, outputName)
        End If
        ' CleanUp calls this again later. That is harmless, because CloseProgressWindow checks for
        ' Nothing.
        CloseProgressWindow()
    End Sub
#End Region

#Region "Report Creation"

    ''' <summary>
    ''' Counts the set flag bits of IncludedReports, with HistogramsAndCDFs counting twice because
    ''' it produces two sheets. For example, SummaryReport plus HistogramsAndCDFs gives 3.
    ''' </summary>
    Private Function NumberOfReportsToCreate() As Integer
        ' If you add additional reports, you need to update this routine and you also have to add a call to create the report 
        ' in the CreateReports() routine
        Dim numReports As Integer = 0
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.SummaryReport) <> 0 Then numReports += 1
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.QuickReport) <> 0 Then numReports += 1
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.ComparisonGraphs) <> 0 Then numReports += 1
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.BoxWhiskerPlot) <> 0 Then numReports += 1
        If (m_Settings.IncludedReports And StressAnalysisSetup.ReportType.HistogramsAndCDFs) <> 0 Then numReports += 2
        Return numReports
    End Function

    ''' <summary>
    ''' Finds the widest output spread across all simulations. A NaN minimum or maximum fails both
    ''' comparisons, so it is skipped. For example, minimums 2 and 1.5 and maximums 10 and 12 give a
    ''' range of 10.5. If every statistic is NaN, the range starts at negative infinity and is then
    ''' set to zero.
    ''' </summary>
    Private Sub SetOutputNumberFormatter(p_OutputReference As SimulatedResultReference)
        Dim overallMin As Double = Double.PositiveInfinity
        Dim overallMax As Double = Double.NegativeInfinity
        For simIndex As Integer = 0 To m_SimulationsInfo.Count - 1
            Dim simMin As Double = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex).Statistic(DistributionStatistic.Minimum, Double.NaN)
            Dim simMax As Double = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex).Statistic(DistributionStatistic.Maximum, Double.NaN)
            If simMin < overallMin Then overallMin = simMin
            If simMax > overallMax Then overallMax = simMax
        Next simIndex
        Dim overallRange As Double = overallMax - overallMin
        ' It's possible for the range to be Infinity or #N/A instead of a proper numeric value. In that case, set 
        ' the range to zero here.
        If Double.IsInfinity(overallRange) OrElse Double.IsNaN(overallRange) Then
            overallRange = 0
        End If

        'Note that this ignores any decimal places setting, to ensure that we catch numbers with more than the allowed
        '   decimal places in the cell if we need to use their number format in a histogram graph. This is intentional.
        m_OutputNumberFormatter = NumberFormatterForCell(m_Settings.CellToMonitor, overallRange)
    End Sub

    ''' <summary>
    ''' Reads the cell's Excel number format text and passes its parsed category and currency symbol
    ''' placement to a DistributionNumberFormatter, together with the value range the formatter
    ''' should cover.
    ''' </summary>
    Private Function NumberFormatterForCell(p_Cell As Microsoft.Office.Interop.Excel.Range, Optional p_DistributiedRange As Double = Double.NaN) As DistributionNumberFormatter
        Dim numFormatString As String = p_Cell.NumberFormat.ToString()
        Dim excelFormat As New Galvator.DT.XLUtil.ParsedExcelNumberFormat(numFormatString)
        Return New DistributionNumberFormatter(m_Context, p_DistributiedRange, excelFormat.Category, excelFormat.CurrencySymbol, excelFormat.CurrencySymbolAfterText)
    End Function

    ''' <summary>
    ''' Builds a 16-column table. Columns 0 to 4 describe the input (name, book, sheet, cell,
    ''' analysis) and columns 5 to 15 hold output statistics. There are two header rows and one row
    ''' per simulation. Divider position 5 puts a border after column 4 and merges header cells 0 to
    ''' 4 and 5 to 15.
    ''' </summary>
    Private Sub CreateSummaryReport(p_OutputReference As SimulatedResultReference, p_OutputName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingSummaryReport", Nothing, Nothing, Nothing))
        Dim reportPage As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_Summary_Worksheet", Nothing, Nothing, Nothing), Nothing)
        reportPage.ApplyDefaults(False, False, True)

        Dim title As String = m_StringServer.ResourceString("Report_Summary_Title", Nothing, Nothing, Nothing)
        Dim headerLabels() As String = {m_StringServer.ResourceString("ReportHeaderInfo_Output", Nothing, Nothing, Nothing) & vbTab & p_OutputName, m_StringServer.ResourceString("ReportHeaderInfo_InputsStressed", Nothing, Nothing, Nothing) & vbTab & m_AnalysisInputs.Count, m_StringServer.ResourceString("ReportHeaderInfo_Simulations", Nothing, Nothing, Nothing) & vbTab & m_SimulationsInfo.Count}
        reportPage.AddHeaderRange(title, SVGButtonImage.Summary, headerLabels)

        reportPage.AddSpacingColumn()

        'Create the arrays to hold the table contents
        Dim numRows As Integer = 2 + m_SimulationsInfo.Count
        Dim numCols As Integer = 16
        Dim tableValues(numRows - 1, numCols - 1) As Object
        Dim numberFormatFields As New List(Of Tuple(Of Integer, Integer, Integer, Integer, String))
        ' Each tuple holds the start row, column, row count, column count and format, all relative
        ' to the table's top-left cell. PutSummaryTableOntoReport reads them in that order. Data
        ' rows start at row 2, below the two header rows.
        Dim addColumnNumberFormat = Sub(p_ColumnIndex As Integer, p_Statistic As DistributionStatistic)
                                        numberFormatFields.Add(New Tuple(Of Integer, Integer, Integer, Integer, String)(2, p_ColumnIndex, m_SimulationsInfo.Count, 1, m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, p_Statistic)))
                                    End Sub
        addColumnNumberFormat(5, DistributionStatistic.Mean)
        addColumnNumberFormat(6, DistributionStatistic.Minimum)
        addColumnNumberFormat(7, DistributionStatistic.Maximum)
        addColumnNumberFormat(8, DistributionStatistic.Mode)
        addColumnNumberFormat(9, DistributionStatistic.Median)
        addColumnNumberFormat(10, DistributionStatistic.StdDeviation)
        addColumnNumberFormat(11, DistributionStatistic.Variance)
        addColumnNumberFormat(12, DistributionStatistic.Skewness)
        addColumnNumberFormat(13, DistributionStatistic.Kurtosis)
        ' Both percentile columns get the same Percentile format.
        addColumnNumberFormat(14, DistributionStatistic.Percentile)
        addColumnNumberFormat(15, DistributionStatistic.Percentile)
        tableValues(0, 0) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Input", Nothing, Nothing, Nothing)
        tableValues(0, 5) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Output", p_OutputName, Nothing, Nothing)
        tableValues(1, 0) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Name", Nothing, Nothing, Nothing)
        tableValues(1, 1) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Book", Nothing, Nothing, Nothing)
        tableValues(1, 2) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Sheet", Nothing, Nothing, Nothing)
        tableValues(1, 3) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Cell", Nothing, Nothing, Nothing)
        tableValues(1, 4) = m_StringServer.ResourceString("Report_Summary_ColumnHeader_Analysis", Nothing, Nothing, Nothing)
        tableValues(1, 5) = m_Context.EnumString(DistributionStatistic.Mean, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(1, 6) = m_Context.EnumString(DistributionStatistic.Minimum, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(1, 7) = m_Context.EnumString(DistributionStatistic.Maximum, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(1, 8) = m_Context.EnumString(DistributionStatistic.Mode, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(1, 9) = m_Context.EnumString(DistributionStatistic.Median, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(1, 10) = m_Context.EnumString(DistributionStatistic.StdDeviation, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(1, 11) = m_Context.EnumString(DistributionStatistic.Variance, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(1, 12) = m_Context.EnumString(DistributionStatistic.Skewness, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(1, 13) = m_Context.EnumString(DistributionStatistic.Kurtosis, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        ' These labels belong to the 5% and 95% percentiles, the same values read for columns 14
        ' and 15 below.
        tableValues(1, 14) = Galvator.DT.Core.FormatUtil.FormatPercentileLabel(0.05, False)
        tableValues(1, 15) = Galvator.DT.Core.FormatUtil.FormatPercentileLabel(0.95, False)

        'Fill in the table values
        For simIndex As Integer = 0 To m_SimulationsInfo.Count - 1
            Dim outputResult As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex)
            tableValues(2 + simIndex, 0) = m_SimulationsInfo(simIndex).SimulationName
            ' Only two rows lack a single input: the baseline at index 0, which gets the "None"
            ' labels, and the combined simulation, which gets the labels worked out in
            ' SetSingleSimulationNames.
            If m_SimulationsInfo(simIndex).SingleInput Is Nothing Then
                If simIndex = 0 Then
                    tableValues(2 + simIndex, 1) = m_StringServer.ResourceString("Report_Summary_BookName_None", Nothing, Nothing, Nothing)
                    tableValues(2 + simIndex, 2) = m_StringServer.ResourceString("Report_Summary_SheetName_None", Nothing, Nothing, Nothing)
                    tableValues(2 + simIndex, 3) = m_StringServer.ResourceString("Report_Summary_Cell_None", Nothing, Nothing, Nothing)
                Else
                    tableValues(2 + simIndex, 1) = m_SingleSimulationWorkbookName
                    tableValues(2 + simIndex, 2) = m_SingleSimulationWorksheetName
                    tableValues(2 + simIndex, 3) = m_SingleSimulationCellAddress
                End If
            Else
                tableValues(2 + simIndex, 1) = XLRange.ParentWorkbook(m_SimulationsInfo(simIndex).SingleInput.Cell).Name
                tableValues(2 + simIndex, 2) = m_SimulationsInfo(simIndex).SingleInput.Cell.Worksheet.Name
                tableValues(2 + simIndex, 3) = m_SimulationsInfo(simIndex).SingleInput.Cell.Address(False, False)
            End If
            tableValues(2 + simIndex, 4) = m_SimulationsInfo(simIndex).AnalysisName
            ' DoubleToExcel turns NaN or infinite statistics into the "#N/A" text rather than a
            ' number.
            tableValues(2 + simIndex, 5) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Mean, Double.NaN))
            tableValues(2 + simIndex, 6) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Minimum, Double.NaN))
            tableValues(2 + simIndex, 7) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Maximum, Double.NaN))
            tableValues(2 + simIndex, 8) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Mode, Double.NaN))
            tableValues(2 + simIndex, 9) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Median, Double.NaN))
            tableValues(2 + simIndex, 10) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.StdDeviation, Double.NaN))
            tableValues(2 + simIndex, 11) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Variance, Double.NaN))
            tableValues(2 + simIndex, 12) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Skewness, Double.NaN))
            tableValues(2 + simIndex, 13) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Kurtosis, Double.NaN))
            tableValues(2 + simIndex, 14) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Percentile, 0.05))
            tableValues(2 + simIndex, 15) = DoubleToExcel(outputResult.Statistic(DistributionStatistic.Percentile, 0.95))
        Next

        ' The pair is an inclusive column span, so columns 5 to 15 are right-aligned.
        Dim rightAlignedColumns As New List(Of Tuple(Of Integer, Integer))({New Tuple(Of Integer, Integer)(5, 15)})
        Dim dataRange As Microsoft.Office.Interop.Excel.Range = Nothing
        ' The table range comes back ByRef, so its columns can be autofitted after the values are
        ' written.
        PutSummaryTableOntoReport(reportPage, tableValues, 5, numberFormatFields, rightAlignedColumns, dataRange)
        dataRange.Columns.AutoFit()

        ProgressWindowMoveForward()
    End Sub

    ''' <summary>
    ''' The page has a mean-ranked summary table followed by three 22-row chart blocks: a mean
    ''' comparison chart, a box-whisker chart and the overlaid CDF. Each chart helper writes its
    ''' supporting table further down and returns its range. completeGraphRange grows to the
    ''' bounding rectangle of all those tables so one AutoFit covers them.
    ''' </summary>
    Private Sub CreateSummaryQuickReport(p_OutputReference As SimulatedResultReference, p_OutputName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingSummaryQR", Nothing, Nothing, Nothing))
        Dim reportPage As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_SummaryQR_Worksheet", Nothing, Nothing, Nothing), Nothing)
        reportPage.ApplyDefaults(False, False, True)

        Dim title As String = m_StringServer.ResourceString("Report_SummaryQR_Title", Nothing, Nothing, Nothing)
        Dim headerLabels() As String = {m_StringServer.ResourceString("ReportHeaderInfo_Output", Nothing, Nothing, Nothing) & vbTab & p_OutputName, m_StringServer.ResourceString("ReportHeaderInfo_InputsStressed", Nothing, Nothing, Nothing) & vbTab & m_AnalysisInputs.Count, m_StringServer.ResourceString("ReportHeaderInfo_Simulations", Nothing, Nothing, Nothing) & vbTab & m_SimulationsInfo.Count}
        reportPage.AddHeaderRange(title, SVGButtonImage.Summary, headerLabels)

        reportPage.AddSpacingColumn()

        'Create the arrays to hold the table contents
        Dim divideAfterColumns As Integer
        Dim numberFormatRanges As List(Of Tuple(Of Integer, Integer, Integer, Integer, String)) = Nothing
        Dim rightAlignedColumns As List(Of Tuple(Of Integer, Integer)) = Nothing
        Dim tableValues(,) As Object = CreateSummaryTableForQuickReport(p_OutputReference, divideAfterColumns, numberFormatRanges, rightAlignedColumns)
        Dim dataRange As Microsoft.Office.Interop.Excel.Range = Nothing
        PutSummaryTableOntoReport(reportPage, tableValues, divideAfterColumns, numberFormatRanges, rightAlignedColumns, dataRange)

        ' Chart anchors are reserved before the chart tables are written. Because CurrentCell
        ' moves past the reserved rows, the charts sit above their supporting data.
        Dim revisedTitleCell(2) As Microsoft.Office.Interop.Excel.Range
        For rangeIndex As Integer = 0 To 2
            revisedTitleCell(rangeIndex) = reportPage.CurrentCell
            reportPage.AddSeparatorRows(22)
        Next
        Dim graphsRange As Microsoft.Office.Interop.Excel.Range = Nothing

        ' Writes the two-row mean table at the current cell and returns it through graphsRange.
        CreateComparisonGraphForQuickReport(reportPage, revisedTitleCell(0), p_OutputReference, graphsRange)
        Dim completeGraphRange As Microsoft.Office.Interop.Excel.Range = MergeRangesIntoRectangle(dataRange, graphsRange)
        Dim chartTitle As String = m_StringServer.ResourceString("Chart_BoxWhisker_ChartTitle", Nothing, Nothing, Nothing)
        Dim simLabels() As String = m_SimulationsInfo.Select(Function(simInfo As SingleSimulationInfo) simInfo.SimulationName).ToArray()
        Dim numOutputs As Integer = m_SimulationsInfo.Count
        Dim outputData(numOutputs - 1) As SimulatedResult
        For simIndex As Integer = 0 To numOutputs - 1
            outputData(simIndex) = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex)
        Next simIndex
        AdvancedToolsGraphs.CreateBoxWhiskerChart(m_Context, reportPage, revisedTitleCell(1), chartTitle, simLabels, outputData, m_OutputNumberFormatter, graphsRange)
        completeGraphRange = MergeRangesIntoRectangle(completeGraphRange, graphsRange)

        ' With False, only the overlaid CDF is drawn, so a single anchor cell is enough.
        CreateCDFCharts(reportPage, p_OutputReference, False, {revisedTitleCell(2)}, graphsRange, Nothing)
        completeGraphRange = MergeRangesIntoRectangle(completeGraphRange, graphsRange)
        completeGraphRange.Columns.AutoFit()
        ProgressWindowMoveForward()
    End Sub

    ''' <summary>
    ''' Builds a 7-column table ranked by output mean, with divider 3 splitting the input columns
    ''' (name, book, analysis) from the four statistics. Each row is first an 8-item array whose
    ''' item 7 holds the raw mean as a Double sort key. That key is never copied, because the copy
    ''' loops stop at index 6. The two header rows are added on top.
    ''' </summary>
    Private Function CreateSummaryTableForQuickReport(p_OutputReference As SimulatedResultReference, ByRef p_DivideAfterColumns As Integer, ByRef p_NumberFormatRanges As List(Of Tuple(Of Integer, Integer, Integer, Integer, String)), ByRef p_RightAlignedColumns As List(Of Tuple(Of Integer, Integer))) As Object(,)
        ' Table for the Quick Report has the following:
        '   - a column for "top" name, either user-specified or first cell
        '   - a column for the Workbook name
        '   - a column for the analysis associated with the input
        '   - and columns for each of the statistics being reported
        ' Right now, the report only includes mean, min, max, std dev, so I'm not going to worry about a dynamic header with a two-deep structure. Also, for comparability
        '   to the full report, I'll keep the header and stats in the same order.
        p_DivideAfterColumns = 3
        Dim reportInfo(m_SimulationsInfo.Count - 1)() As Object
        Dim reportStats() As DistributionStatistic = New DistributionStatistic() {DistributionStatistic.Mean, DistributionStatistic.Minimum, DistributionStatistic.Maximum, DistributionStatistic.StdDeviation}
        Dim tableHeader(7) As Object
        tableHeader(0) = m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_Name", Nothing, Nothing, Nothing)
        tableHeader(1) = m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_Book", Nothing, Nothing, Nothing)
        tableHeader(2) = m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_Analysis", Nothing, Nothing, Nothing)
        ' thing to sort by added as item 7
        tableHeader(7) = "Sort"
        For statIndex As Integer = 0 To 3
            tableHeader(3 + statIndex) = m_Context.EnumString(reportStats(statIndex), False, Nothing, Nothing, Nothing, Nothing, Nothing)
        Next

        For simIndex As Integer = 0 To m_SimulationsInfo.Count - 1
            Dim outputStats As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex)
            Dim rowInfo(7) As Object
            Dim nameToUse As String = m_SimulationsInfo(simIndex).SimulationName
            If String.IsNullOrWhiteSpace(nameToUse) Then
                nameToUse = m_SimulationsInfo(simIndex).SingleInput.Cell.Address(False, False)
            End If
            rowInfo(0) = nameToUse
            ' The book column uses the "None" text for the baseline and the combined book label
            ' for the other row without an input. Otherwise it uses the workbook that owns the
            ' input cell's worksheet.
            rowInfo(1) = If(m_SimulationsInfo(simIndex).SingleInput Is Nothing, If(simIndex = 0, m_StringServer.ResourceString("Report_Summary_BookName_None", Nothing, Nothing, Nothing), m_SingleSimulationWorkbookName), CType(m_SimulationsInfo(simIndex).SingleInput.Cell.Worksheet.Parent, Workbook).Name)
            rowInfo(2) = m_SimulationsInfo(simIndex).AnalysisName
            For statIndex As Integer = 0 To 3
                rowInfo(3 + statIndex) = DoubleToExcel(outputStats.Statistic(reportStats(statIndex), Double.NaN))
            Next
            rowInfo(7) = outputStats.Statistic(DistributionStatistic.Mean, Double.NaN)

            reportInfo(simIndex) = rowInfo
        Next

        ' Negating the mean sorts from highest to lowest: means 10 and 12 give keys -10 and -12,
        ' so 12 comes first. A NaN mean stays NaN, and Double ordering places NaN before every
        ' number, so such rows come first.
        reportInfo = reportInfo.OrderBy(Function(r) -DirectCast(r(7), Double)).ToArray

        ' The table has two header rows plus one row per simulation, by 7 columns.
        Dim tableValues(1 + reportInfo.Length, 6) As Object
        tableValues(0, 0) = m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_InputsRankedByMean", Nothing, Nothing, Nothing)
        ' The top headers sit at columns 0 and 3, the first cells of the two spans that
        ' PutSummaryTableOntoReport merges for divider 3.
        tableValues(0, 3) = m_StringServer.ResourceString("Report_SummaryQR_ColumnHeader_Output", Nothing, Nothing, Nothing)
        For statIndex As Integer = 0 To 6
            tableValues(1, statIndex) = tableHeader(statIndex)
        Next
        For reportIndex As Integer = 0 To reportInfo.Length - 1
            For statIndex As Integer = 0 To 6
                tableValues(2 + reportIndex, statIndex) = reportInfo(reportIndex)(statIndex)
            Next
        Next

        p_NumberFormatRanges = New List(Of Tuple(Of Integer, Integer, Integer, Integer, String))
        ' Some things do not play well with one another if an expression contains array and the values are assigned inside a loop.
        For statIndex As Integer = 0 To 3
            Dim formatString As String = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, reportStats(statIndex))
            ' Each statistic column gets its format from data row 2 down for all simulations.
            p_NumberFormatRanges.Add(New Tuple(Of Integer, Integer, Integer, Integer, String)(2, 3 + statIndex, reportInfo.Length, 1, formatString))
        Next

        ' Columns 2 to 6 inclusive are right-aligned, from the analysis column through the last
        ' statistic.
        p_RightAlignedColumns = New List(Of Tuple(Of Integer, Integer))({New Tuple(Of Integer, Integer)(2, 6)})

        Return tableValues
    End Function

    ''' <summary>
    ''' Writes a 2-row table: row 0 holds the simulation names in columns 1 to n, and row 1 holds
    ''' the label Mean and each simulation's mean. It then charts the means against the baseline
    ''' name in parentheses. The written table is returned ByRef so the caller can include it in its
    ''' AutoFit range.
    ''' </summary>
    Private Sub CreateComparisonGraphForQuickReport(p_ReportPage As ExcelReportWorksheet, p_AnchorCellForGraph As Microsoft.Office.Interop.Excel.Range, p_OutputReference As SimulatedResultReference, ByRef p_TableRange As Microsoft.Office.Interop.Excel.Range)
        Dim numInputs As Integer = m_SimulationsInfo.Count
        'headerRange is the first two rows of the table; these include the column headers and simulation names
        Dim headerRange As Microsoft.Office.Interop.Excel.Range = XLRange.Resize(p_ReportPage.CurrentCell, 2, numInputs + 1)
        Dim tableValues(1, numInputs) As Object
        p_ReportPage.FormatTable(headerRange, True, 1, 1, False)
        ' Moves past the two rows plus one blank row, so the next table does not touch this one.
        p_ReportPage.AdvanceCurrentCell(tableValues.GetLength(0) + 1, 0)

        'Table is oriented with one row for each output statistic, and one column for each simulation
        'Build up the table values using the input lists:
        For simIndex As Integer = 0 To numInputs - 1
            tableValues(0, 1 + simIndex) = m_SimulationsInfo(simIndex).SimulationName
        Next
        tableValues(1, 0) = m_Context.EnumString(DistributionStatistic.Mean, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        For simIndex As Integer = 0 To numInputs - 1
            Dim meanValue As Double = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex).Statistic(DistributionStatistic.Mean, Double.NaN)
            tableValues(1, 1 + simIndex) = DoubleToExcel(meanValue)
        Next

        ' The format is applied to the means row before the values are written.
        XLRange.Offset(XLRange.Resize(headerRange, 1, numInputs), 1, 1).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Mean)
        headerRange.Value2 = tableValues

        ' The labels are the names row and the data is the means row, both starting at column 1
        ' and skipping the label column.
        Dim labelRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(headerRange, 1, numInputs), 0, 1)
        Dim dataRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(headerRange, 1, numInputs), 1, 1)
        Dim comparisonName As String = m_StringServer.ResourceString("Chart_Comparison_DataSeriesName_Comparison", Nothing, Nothing, Nothing)
        Dim baselineName As String = m_StringServer.ResourceString("Chart_Comparison_DataSeriesName_Baseline", Nothing, Nothing, Nothing)
        Dim statName As String = m_Context.EnumString(DistributionStatistic.Mean, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        Dim baselineLabel As String = "(" & CStr(tableValues(0, 1)) & ")"
        Dim meanValues As IEnumerable(Of Object) = Enumerable.Range(1, numInputs).Select(Function(j) tableValues(1, j))
        ' Entries that are not Double, such as "#N/A" text, map to +/-infinity so they never
        ' become the axis limit. For means 10, "#N/A" and 12 the limits are 10 and 12.
        Dim minValue As Double = meanValues.Min(Function(x As Object) If(TypeOf x Is Double, CDbl(x), Double.PositiveInfinity))
        Dim maxValue As Double = meanValues.Max(Function(x As Object) If(TypeOf x Is Double, CDbl(x), Double.NegativeInfinity))
        AdvancedToolsGraphs.CreateStressComparisonChart(m_Context, p_AnchorCellForGraph, labelRange, dataRange, statName, baselineLabel, minValue, maxValue, False, comparisonName, 1, baselineName, Nothing)
        p_TableRange = headerRange
    End Sub

    ''' <summary>
    ''' Formats the table area, draws a border after the first p_DividerPosition columns and merges
    ''' two header spans in row 0: columns before the divider and columns from the divider on. It
    ''' then applies the number formats and right alignment, writes the values last, and returns the
    ''' range.
    ''' </summary>
    Private Sub PutSummaryTableOntoReport(p_ReportPage As ExcelReportWorksheet, p_TableValues As Object(,), p_DividerPosition As Integer, p_NumberFormatFields As List(Of Tuple(Of Integer, Integer, Integer, Integer, String)), p_RightAlignedColumns As List(Of Tuple(Of Integer, Integer)), ByRef p_TableRange As Microsoft.Office.Interop.Excel.Range)
        Dim wholeTableRange As Microsoft.Office.Interop.Excel.Range = XLRange.Resize(p_ReportPage.CurrentCell, p_TableValues.GetLength(0), p_TableValues.GetLength(1))
        p_ReportPage.FormatTable(wholeTableRange, True, 2, 0, True)
        p_ReportPage.AdvanceCurrentCell(p_TableValues.GetLength(0) + 1, 0)

        'Add the column border for the "divide after" column
        XLRange.Resize(wholeTableRange, Integer.MinValue, p_DividerPosition).Borders(XLBorderIndex.xlEdgeRight).Weight = XLBorderWeight.xlThin

        'Merge the cells on the top headers
        Dim outputHeaderRange As Microsoft.Office.Interop.Excel.Range = XLRange.Resize(wholeTableRange, 1, p_DividerPosition)
        outputHeaderRange.Merge()
        outputHeaderRange.HorizontalAlignment = XLHAlign.xlHAlignCenter
        Dim inputsHeaderRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(wholeTableRange, 1, p_TableValues.GetLength(1) - p_DividerPosition), 0, p_DividerPosition)
        inputsHeaderRange.Merge()
        inputsHeaderRange.HorizontalAlignment = XLHAlign.xlHAlignCenter

        'Apply the number formats
        For Each numFormatData As Tuple(Of Integer, Integer, Integer, Integer, String) In p_NumberFormatFields
            Dim dataRowsBeginning As Integer = numFormatData.Item1
            Dim dataColumnStart As Integer = numFormatData.Item2
            Dim numDataRows As Integer = numFormatData.Item3
            Dim numDataColumns As Integer = numFormatData.Item4
            Dim numberFormat As String = numFormatData.Item5
            ' The tuple's start row and column become an offset from the table's top-left cell.
            ' Its row and column counts give the size of the area to format.
            XLRange.Offset(XLRange.Resize(wholeTableRange, numDataRows, numDataColumns), dataRowsBeginning, dataColumnStart).NumberFormat = numberFormat
        Next numFormatData

        'Align the data to the right in the data columns - since they have numbers, we want to see the magnitudes lined up
        For Each columnData As Tuple(Of Integer, Integer) In p_RightAlignedColumns
            Dim columnStartRelativeToInputs As Integer = 2
            ' The two header rows are left out, so alignment applies only to the data rows.
            Dim numDataRows As Integer = p_TableValues.GetLength(0) - 2
            Dim columnStart As Integer = columnData.Item1
            Dim numColumns As Integer = columnData.Item2 - columnData.Item1 + 1
            XLRange.Offset(XLRange.Resize(wholeTableRange, numDataRows, numColumns), columnStartRelativeToInputs, columnStart).HorizontalAlignment = XLHAlign.xlHAlignRight
        Next

        wholeTableRange.Value2 = p_TableValues
        p_TableRange = wholeTableRange
    End Sub

    ''' <summary>
    ''' The table is 6 rows by 3n-1 columns, where n counts the simulations including the baseline.
    ''' Column 0 holds labels, columns 1 to n hold actual values, n+1 to 2n-1 hold differences from
    ''' the baseline and 2n to 3n-2 hold percent changes. For n = 3 that is 8 columns: actual 1-3,
    ''' difference 4-5, percent 6-7. Four charts of actual values sit at the left of the reserved
    ''' blocks, and four difference charts sit to their right.
    ''' </summary>
    Private Sub CreateComparisonGraphsReport(p_OutputReference As SimulatedResultReference, p_OutputName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingComparisonGraphs", Nothing, Nothing, Nothing))
        Dim reportPage As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_ComparisonGraphs_Worksheet", Nothing, Nothing, Nothing), Nothing)
        reportPage.ApplyDefaults(False, False, True)

        Dim title As String = m_StringServer.ResourceString("Report_ComparisonGraphs_Title", Nothing, Nothing, Nothing)
        Dim headerLabels() As String = {m_StringServer.ResourceString("ReportHeaderInfo_Output", Nothing, Nothing, Nothing) & vbTab & p_OutputName, m_StringServer.ResourceString("ReportHeaderInfo_InputsStressed", Nothing, Nothing, Nothing) & vbTab & m_AnalysisInputs.Count, m_StringServer.ResourceString("ReportHeaderInfo_Simulations", Nothing, Nothing, Nothing) & vbTab & m_SimulationsInfo.Count}
        reportPage.AddHeaderRange(title, SVGButtonImage.Summary, headerLabels)

        reportPage.AddSpacingColumn()

        'Create the range to hold the main table contents
        Dim anchorCell(3) As Microsoft.Office.Interop.Excel.Range
        ' Reserves one 22-row block for each of the four statistics: mean, standard deviation, 5th
        ' percentile and 95th percentile.
        For rangeIndex As Integer = 0 To 3
            anchorCell(rangeIndex) = reportPage.CurrentCell
            reportPage.AddSeparatorRows(22)
        Next

        Dim numInputs As Integer = m_SimulationsInfo.Count
        Dim wholeTableRange As Microsoft.Office.Interop.Excel.Range = XLRange.Resize(reportPage.CurrentCell, 6, 3 * numInputs - 1)
        Dim tableValues(5, 3 * numInputs - 2) As Object
        reportPage.FormatTable(wholeTableRange, True, 2, 1, False)
        reportPage.AdvanceCurrentCell(tableValues.GetLength(0) + 1, 0)

        'Add top headers and merge cells
        Dim aCName As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs), 0, 1)
        aCName.Merge()
        aCName.HorizontalAlignment = XLHAlign.xlHAlignCenter
        ' The difference and percent spans are one column narrower than the actual span, because
        ' the baseline has no difference from itself.
        Dim aCRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs - 1), 0, 1 + numInputs)
        aCRange.Merge()
        aCRange.HorizontalAlignment = XLHAlign.xlHAlignCenter
        Dim paCRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs - 1), 0, 2 * numInputs)
        paCRange.Merge()
        paCRange.HorizontalAlignment = XLHAlign.xlHAlignCenter
        Dim comparisonTitle As String = m_StringServer.ResourceString("Chart_Comparison_ChartSubtitle_ActualValue", Nothing, Nothing, Nothing)
        Dim changeTitle As String = m_StringServer.ResourceString("Chart_Comparison_ChartSubtitle_ChangeFromBaseLine", Nothing, Nothing, Nothing)
        Dim percentChangeTitle As String = m_StringServer.ResourceString("Chart_Comparison_ColumnHeader_PercentChangeFromBaseLine", Nothing, Nothing, Nothing)
        tableValues(0, 1) = comparisonTitle
        tableValues(0, 1 + numInputs) = changeTitle
        tableValues(0, 2 * numInputs) = percentChangeTitle
        tableValues(1, 1) = m_SimulationsInfo(0).SimulationName
        For simIndex As Integer = 1 To numInputs - 1
            tableValues(1, 1 + simIndex) = m_SimulationsInfo(simIndex).SimulationName
            tableValues(1, numInputs + simIndex) = m_SimulationsInfo(simIndex).SimulationName
            tableValues(1, 2 * numInputs - 1 + simIndex) = m_SimulationsInfo(simIndex).SimulationName
        Next

        'Add table labels:
        tableValues(2, 0) = m_Context.EnumString(DistributionStatistic.Mean, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(3, 0) = m_Context.EnumString(DistributionStatistic.StdDeviation, False, Nothing, Nothing, Nothing, Nothing, Nothing)
        tableValues(4, 0) = m_StringServer.ResourceString("Chart_Comparison_ChartTitle_5thPercentile", Nothing, Nothing, Nothing)
        tableValues(5, 0) = m_StringServer.ResourceString("Chart_Comparison_ChartTitle_95thPercentile", Nothing, Nothing, Nothing)

        'Add table values
        'Get baseline values first
        Dim baselineResults As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, 0)
        Dim baselineMean As Double = baselineResults.Statistic(DistributionStatistic.Mean, Double.NaN)
        Dim baselineStdDev As Double = baselineResults.Statistic(DistributionStatistic.StdDeviation, Double.NaN)
        Dim baselinePct5 As Double = baselineResults.Statistic(DistributionStatistic.Percentile, 0.05)
        Dim baselinePct95 As Double = baselineResults.Statistic(DistributionStatistic.Percentile, 0.95)
        '       Populate column 1 (Comparison numbers) with the straight values since this is the baseline.
        tableValues(2, 1) = DoubleToExcel(baselineMean)
        tableValues(3, 1) = DoubleToExcel(baselineStdDev)
        tableValues(4, 1) = DoubleToExcel(baselinePct5)
        tableValues(5, 1) = DoubleToExcel(baselinePct95)
        'Then the other runs
        For simIndex As Integer = 1 To numInputs - 1
            Dim outputStats As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex)
            Dim simMean As Double = outputStats.Statistic(DistributionStatistic.Mean, Double.NaN)
            Dim simStdDev As Double = outputStats.Statistic(DistributionStatistic.StdDeviation, Double.NaN)
            Dim simPct5 As Double = outputStats.Statistic(DistributionStatistic.Percentile, 0.05)
            Dim simPct95 As Double = outputStats.Statistic(DistributionStatistic.Percentile, 0.95)
            '       Populate column (Comparison) with the straight values since we want to be able to compare the absolute values.
            tableValues(2, 1 + simIndex) = DoubleToExcel(simMean)
            tableValues(3, 1 + simIndex) = DoubleToExcel(simStdDev)
            tableValues(4, 1 + simIndex) = DoubleToExcel(simPct5)
            tableValues(5, 1 + simIndex) = DoubleToExcel(simPct95)
            '       Populate column (Difference) with the difference of the values so that comparison bars set at the standard deviation
            '       levels indicate which runs had values within one standard deviation of the baseline.
            tableValues(2, numInputs + simIndex) = DoubleToExcel(simMean - baselineMean)
            tableValues(3, numInputs + simIndex) = DoubleToExcel(simStdDev - baselineStdDev)
            tableValues(4, numInputs + simIndex) = DoubleToExcel(simPct5 - baselinePct5)
            tableValues(5, numInputs + simIndex) = DoubleToExcel(simPct95 - baselinePct95)
            '       Populate column (Percent Diff) with the percentage difference of the values, so that comparison bars set at the standard deviation
            '       levels indicate which runs had values within one standard deviation of the baseline, expressed as percent of baseline.
            tableValues(2, 2 * numInputs - 1 + simIndex) = DoubleToExcel(simMean / baselineMean - 1)
            tableValues(3, 2 * numInputs - 1 + simIndex) = DoubleToExcel(simStdDev / baselineStdDev - 1)
            tableValues(4, 2 * numInputs - 1 + simIndex) = DoubleToExcel(simPct5 / baselinePct5 - 1)
            tableValues(5, 2 * numInputs - 1 + simIndex) = DoubleToExcel(simPct95 / baselinePct95 - 1)
        Next

        'Apply number formats for each column
        XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs), 2, 1).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Mean)
        XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs), 3, 1).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.StdDeviation)
        XLRange.Offset(XLRange.Resize(wholeTableRange, 2, numInputs), 4, 1).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Percentile)
        XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs - 1), 2, 1 + numInputs).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Range)
        XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs - 1), 3, 1 + numInputs).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.StdDeviation)
        XLRange.Offset(XLRange.Resize(wholeTableRange, 2, numInputs - 1), 4, 1 + numInputs).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Range)
        XLRange.Offset(XLRange.Resize(wholeTableRange, 4, numInputs - 1), 2, 2 * numInputs).NumberFormat = "0.00%"

        'Output everything onto the page
        wholeTableRange.Value2 = tableValues
        ' The AutoFit must happen before the loop below, because that loop measures column
        ' positions, which depend on the widths set here.
        wholeTableRange.Columns.AutoFit()

        'Make the charts
        'Find the first column far enough to the right so the second set of charts will fit on the page
        Dim colNum As Integer = 0
        ' Moves one column at a time from the first anchor until a column's left edge is at least
        ' 462.24 points to its right. The difference charts are anchored at that column offset in
        ' the same rows.
        Do While CDbl(XLRange.Offset(anchorCell(0), 0, colNum).Left) - CDbl(anchorCell(0).Left) < 462.24
            colNum += 1
        Loop
        ' Axis labels for the first chart set are the simulation names in row 1, columns 1 to n.
        Dim numberTickRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs), 1, 1)
        Dim baselineName As String = "(" & CStr(tableValues(0, 1)) & ")"
        Dim fullDifferenceLabel As String = m_StringServer.ResourceString("Chart_Comparison_DataSeriesName_Comparison", Nothing, Nothing, Nothing)
        Dim differenceLabel As String = m_StringServer.ResourceString("Chart_Comparison_DataSeriesName_Baseline", Nothing, Nothing, Nothing)
        For statIndex As Integer = 0 To 3
            Dim dataRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs), statIndex + 2, 1)
            Dim statName As String = CStr(tableValues(2 + statIndex, 0))
            ' Only the actual value columns 1 to n are used for the axis limits. "#N/A" text is
            ' pushed to +/-infinity as in the quick report.
            Dim statValues As IEnumerable(Of Object) = Enumerable.Range(1, numInputs).Select(Function(j) tableValues(statIndex + 2, j))
            Dim minValue As Double = statValues.Min(Function(x As Object) If(TypeOf x Is Double, CDbl(x), Double.PositiveInfinity))
            Dim maxValue As Double = statValues.Max(Function(x As Object) If(TypeOf x Is Double, CDbl(x), Double.NegativeInfinity))
            AdvancedToolsGraphs.CreateStressComparisonChart(m_Context, anchorCell(statIndex), numberTickRange, dataRange, statName, baselineName, minValue, maxValue, False,
                fullDifferenceLabel, 1, differenceLabel, Nothing)
        Next
        ' The second set uses the names over the difference columns and has a baseline label built
        ' from the difference header.
        numberTickRange = XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs - 1), 1, 1 + numInputs)
        baselineName = "(" & CStr(tableValues(0, 1 + numInputs)) & ")"
        For statIndex As Integer = 0 To 3
            Dim dataRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs - 1), statIndex + 2, 1 + numInputs)
            ' Each difference chart also gets the matching percent change cells from the same row.
            Dim labelRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(wholeTableRange, 1, numInputs - 1), statIndex + 2, 2 * numInputs)
            Dim statName As String = CStr(tableValues(2 + statIndex, 0))
            ' Enumerable.Range(1 + n, n - 1) picks exactly the difference columns. For n = 3 those
            ' are columns 4 and 5.
            Dim statValues As IEnumerable(Of Object) = Enumerable.Range(1 + numInputs, numInputs - 1).Select(Function(j) tableValues(statIndex + 2, j))
            Dim minValue As Double = statValues.Min(Function(x As Object) If(TypeOf x Is Double, CDbl(x), Double.PositiveInfinity))
            Dim maxValue As Double = statValues.Max(Function(x As Object) If(TypeOf x Is Double, CDbl(x), Double.NegativeInfinity))
            Dim anchorRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(anchorCell(statIndex), 0, colNum)
            AdvancedToolsGraphs.CreateStressComparisonChart(m_Context, anchorRange, numberTickRange, dataRange, statName, baselineName, minValue, maxValue, True,
                fullDifferenceLabel, -1, Nothing, labelRange)
        Next

        ProgressWindowMoveForward()
    End Sub

    ''' <summary>
    ''' Reserves one 22-row block for the chart and passes every simulation's output result in list
    ''' order. The chart helper writes its supporting table and returns it in tempRange, which is
    ''' then autofitted.
    ''' </summary>
    Private Sub CreateBoxPlotReport(p_OutputReference As SimulatedResultReference, p_OutputName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingBoxPlot", Nothing, Nothing, Nothing))
        Dim reportPage As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_BoxPlot_Worksheet", Nothing, Nothing, Nothing), Nothing)
        reportPage.ApplyDefaults(False, False, True)

        Dim title As String = m_StringServer.ResourceString("Report_BoxPlot_Title", Nothing, Nothing, Nothing)
        Dim headerLabels() As String = {m_StringServer.ResourceString("ReportHeaderInfo_Output", Nothing, Nothing, Nothing) & vbTab & p_OutputName, m_StringServer.ResourceString("ReportHeaderInfo_InputsStressed", Nothing, Nothing, Nothing) & vbTab & m_AnalysisInputs.Count, m_StringServer.ResourceString("ReportHeaderInfo_Simulations", Nothing, Nothing, Nothing) & vbTab & m_SimulationsInfo.Count}
        reportPage.AddHeaderRange(title, SVGButtonImage.Summary, headerLabels)

        reportPage.AddSpacingColumn()

        Dim anchorCell As Microsoft.Office.Interop.Excel.Range = reportPage.CurrentCell
        reportPage.AddSeparatorRows(22)

        Dim chartTitle As String = m_StringServer.ResourceString("Chart_BoxWhisker_ChartTitle", Nothing, Nothing, Nothing)
        Dim simLabels() As String = m_SimulationsInfo.Select(Function(simInfo As SingleSimulationInfo) simInfo.SimulationName).ToArray()

        Dim numOutputs As Integer = m_SimulationsInfo.Count
        Dim outputData(numOutputs - 1) As SimulatedResult
        For simIndex As Integer = 0 To numOutputs - 1
            outputData(simIndex) = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex)
        Next simIndex

        'Create the boxwhisker graph
        Dim tempRange As Microsoft.Office.Interop.Excel.Range = Nothing
        AdvancedToolsGraphs.CreateBoxWhiskerChart(m_Context, reportPage, anchorCell, chartTitle, simLabels, outputData, m_OutputNumberFormatter, tempRange)
        tempRange.Columns.AutoFit()
        ProgressWindowMoveForward()
    End Sub

    ''' <summary>
    ''' Draws one histogram per simulation, each in its own 22-row block. The charts are fed by two
    ''' tables written below them. The first holds x and height pairs for a stepped bin outline and
    ''' for a dense fill, with one pair of columns per simulation. The second holds the 5% and 95%
    ''' percentile markers.
    ''' </summary>
    Private Sub CreateHistogramReport(p_OutputReference As SimulatedResultReference, p_OutputName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingHistogramReport", Nothing, Nothing, Nothing))
        Dim reportPage As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_Histogram_Worksheet", Nothing, Nothing, Nothing), Nothing)
        reportPage.ApplyDefaults(False, False, True)

        Dim title As String = m_StringServer.ResourceString("Report_Histogram_Title", Nothing, Nothing, Nothing)
        Dim headerLabels() As String = {m_StringServer.ResourceString("ReportHeaderInfo_Output", Nothing, Nothing, Nothing) & vbTab & p_OutputName, m_StringServer.ResourceString("ReportHeaderInfo_InputsStressed", Nothing, Nothing, Nothing) & vbTab & m_AnalysisInputs.Count, m_StringServer.ResourceString("ReportHeaderInfo_Simulations", Nothing, Nothing, Nothing) & vbTab & m_SimulationsInfo.Count}
        reportPage.AddHeaderRange(title, SVGButtonImage.Summary, headerLabels)

        reportPage.AddSpacingColumn()

        Dim numInputs As Integer = m_SimulationsInfo.Count

        'Make an anchor point for the graphs with some separation
        Dim anchorCell(numInputs - 1) As Microsoft.Office.Interop.Excel.Range
        For simIndex As Integer = 0 To numInputs - 1
            anchorCell(simIndex) = reportPage.CurrentCell
            reportPage.AddSeparatorRows(22)
        Next

        Dim numIterations As Integer = m_Context.SimulationResults.NumIterations
        Dim numBins As Integer
        ' With up to 100 iterations, the bin count is iterations/5, rounded, but at least 5: 50
        ' iterations gives 10 bins and 20 gives 5. Above 100 it is floor(10 * log10(iterations)):
        ' 1000 gives 30 and 5000 gives 36.
        If numIterations <= 100 Then
            numBins = Math.Max(5, CInt(numIterations / 5))
        Else
            numBins = CInt(Math.Floor(10 * Math.Log(numIterations, 10)))
        End If
        Dim pointsPerBin As Integer = 3
        ' Each bin uses three outline points, plus one closing point. 30 bins give 91 outline
        ' points.
        Dim numOutlinePoints As Integer = 1 + pointsPerBin * numBins
        Dim maxFillPoints As Integer = 500
        ' The fill uses at most about 500 points, spread evenly over the bins. For 30 bins, 500 \
        ' 30 + 1 = 17 points per bin, so 510 fill points.
        Dim numFillBins As Integer = (maxFillPoints \ numBins) + 1
        Dim numFillPoints As Integer = numFillBins * numBins

        'First make the supporting tables
        'Make the table that holds all of the x- and y-values for the bin outlines and fills
        Dim outlineAndFillsRange As Microsoft.Office.Interop.Excel.Range = XLRange.Resize(reportPage.CurrentCell, 1 + numOutlinePoints + numFillPoints, 1 + 2 * numInputs)
        ' Upper bounds of numOutlinePoints + numFillPoints rows and 2n columns match the range:
        ' one header row plus all points, by a label column plus two columns per simulation.
        Dim outlineAndFillsValues(numOutlinePoints + numFillPoints, (2 * numInputs)) As Object
        reportPage.FormatTable(outlineAndFillsRange, True, 1, 1, False)
        reportPage.AdvanceCurrentCell(outlineAndFillsValues.GetLength(0) + 1, 0)
        outlineAndFillsValues(1, 0) = m_StringServer.ResourceString("Chart_Histogram_RowHeader_Outline", Nothing, Nothing, Nothing)
        ' The fill section starts right after the outline points, and this row label marks where.
        outlineAndFillsValues(1 + numOutlinePoints, 0) = m_StringServer.ResourceString("Chart_Histogram_RowHeader_Fill", Nothing, Nothing, Nothing)

        'Make the table that holds the percentile markers
        Dim percentileMarkerRange As Microsoft.Office.Interop.Excel.Range = XLRange.Resize(reportPage.CurrentCell, 3, numInputs + 1)
        Dim percentileMarkerValues(2, numInputs) As Object
        reportPage.FormatTable(percentileMarkerRange, True, 1, 1, False)
        reportPage.AdvanceCurrentCell(percentileMarkerValues.GetLength(0) + 1, 0)
        percentileMarkerValues(1, 0) = "5%"
        percentileMarkerValues(2, 0) = "95%"

        'Also make the arrays to hold the min, max, and tallest bin for each output's distribution
        Dim outputMins(numInputs - 1) As Double
        Dim outputMaxes(numInputs - 1) As Double
        Dim binHeights(numInputs - 1) As Double

        'Now go through each output, first getting its range and tallest bin, so we can center that on the page, and then populating the supporting tables
        For simIndex As Integer = 0 To numInputs - 1
            Dim outputResult As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex)
            Dim outputMin As Double = outputResult.Statistic(DistributionStatistic.Minimum, Double.NaN)
            Dim outputMax As Double = outputResult.Statistic(DistributionStatistic.Maximum, Double.NaN)
            'Handle the case where output is constant by setting min and max to something slightly lower and slightly higher.
            If outputMin = outputMax Then
                Dim dObs As Double = If(outputMin = 0, 0.1, Math.Abs(0.01 * outputMin))
                outputMin -= dObs
                outputMax += dObs
            End If
            outputMins(simIndex) = outputMin
            outputMaxes(simIndex) = outputMax

            'Add the bin boundaries to the table
            Dim outlineBinBoundaries(numBins) As Double
            For binIndex As Integer = 0 To numBins
                Dim quantile As Double = binIndex / numBins
                outlineBinBoundaries(binIndex) = (1.0 - quantile) * outputMin + quantile * outputMax
            Next
            Dim outputData() As Double = outputResult.GetSamples(False, True, True)
            ' This scales counts to a density. For 1000 samples over 0 to 10 in 10 bins, the
            ' factor is 10 / 10 / 1000 = 0.001, so a bin holding 200 samples gets height 0.2.
            Dim binHeight As Double = numBins / (outputMax - outputMin) / outputData.Length
            Dim binFrequencies(numBins - 1) As Double
            Dim frequencyNumerator As Integer = 0
            Dim frequencyDenominator As Integer = 0
            For binIndex As Integer = 0 To numBins - 1
                ' At each upper boundary, the sample count is taken with both the False and True
                ' forms of Bisection. The bin height averages the two differences from the
                ' previous boundary. The last bin uses the full sample count for both, so it takes
                ' every remaining sample.
                Dim numeratorCurrentBin As Integer = If(binIndex < (numBins - 1), Galvator.DT.Core.MathUtil.Bisection(outputData, outlineBinBoundaries(binIndex + 1), False), outputData.Length)
                Dim denominatorCurrentBin As Integer = If(binIndex < (numBins - 1), Galvator.DT.Core.MathUtil.Bisection(outputData, outlineBinBoundaries(binIndex + 1), True), outputData.Length)
                binFrequencies(binIndex) = 0.5 * (CDbl(denominatorCurrentBin - frequencyNumerator) + CDbl(numeratorCurrentBin - frequencyDenominator)) * binHeight
                frequencyNumerator = numeratorCurrentBin
                frequencyDenominator = denominatorCurrentBin
            Next
            ' The tallest bin sets the chart's vertical limit.
            binHeights(simIndex) = binFrequencies.Max
            'Add the outline points to the table
            outlineAndFillsValues(0, 1 + (2 * simIndex)) = "y" & (simIndex + 1)
            outlineAndFillsValues(0, 2 + (2 * simIndex)) = "h" & (simIndex + 1)
            For pointIndex As Integer = 0 To numOutlinePoints - 1
                ' The outline traces a step shape. For bin 0 the points are (b0, 0), (b0, f0),
                ' (b1, f0), then (b1, 0) begins bin 1. The final point, (b_numBins, 0), closes the
                ' shape at the right edge.
                outlineAndFillsValues(1 + pointIndex, 1 + (2 * simIndex)) = outlineBinBoundaries(((1 + pointIndex) \ pointsPerBin))
                outlineAndFillsValues(1 + pointIndex, 2 + (2 * simIndex)) = If(pointIndex Mod pointsPerBin = 0, 0.0, binFrequencies(pointIndex \ pointsPerBin))
            Next

            'Add the fill values to the table
            For fillPointIndex As Integer = 0 To numFillPoints - 1
                ' Fill points sit at the midpoints of numFillPoints equal slices of min to max,
                ' and each takes its bin's height. With 510 points and 30 bins, point 16 maps to
                ' bin 480 \ 510 = 0 and point 17 maps to bin 1.
                Dim quantile As Double = (2 * fillPointIndex + 1) / (2 * numFillPoints)
                Dim binBoundaryIndex As Integer = (numBins * fillPointIndex) \ numFillPoints
                outlineAndFillsValues(1 + numOutlinePoints + fillPointIndex, 1 + (2 * simIndex)) = (1.0 - quantile) * outputMin + quantile * outputMax
                outlineAndFillsValues(1 + numOutlinePoints + fillPointIndex, 2 + (2 * simIndex)) = binFrequencies(binBoundaryIndex)
            Next

            'Add the percentile markers to the table
            percentileMarkerValues(0, 1 + simIndex) = "y" & simIndex
            percentileMarkerValues(1, 1 + simIndex) = outputResult.Statistic(DistributionStatistic.Percentile, 0.05)
            percentileMarkerValues(2, 1 + simIndex) = outputResult.Statistic(DistributionStatistic.Percentile, 0.95)
        Next

        'Apply the number formats and fill in the ranges
        outlineAndFillsRange.Value2 = outlineAndFillsValues
        percentileMarkerRange.Value2 = percentileMarkerValues

        ' This is the first column of values below the header. Offsetting it by 2 * simIndex
        ' reaches each simulation's x column, which gets the output number format. Height columns
        ' are left unformatted.
        Dim outlineAndFillsDataStart As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(outlineAndFillsRange, numOutlinePoints + numFillPoints, 1), 1, 1)
        For simIndex As Integer = 0 To numInputs - 1
            XLRange.Offset(outlineAndFillsDataStart, 0, 2 * simIndex).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0)
        Next
        XLRange.Offset(XLRange.Resize(percentileMarkerRange, 2, numInputs), 1, 1).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Percentile)
        MergeRangesIntoRectangle(outlineAndFillsRange, percentileMarkerRange).Columns.AutoFit()

        'Now use the table values to make the graphs
        Dim outlineAndFillsValueStart As Microsoft.Office.Interop.Excel.Range = XLRange.Resize(outlineAndFillsDataStart, numOutlinePoints, 1)
        Dim fillValueStart As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(outlineAndFillsDataStart, numFillPoints, 1), numOutlinePoints, 0)
        For simIndex As Integer = 0 To numInputs - 1
            Dim outlineYRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(outlineAndFillsValueStart, 0, 2 * simIndex)
            Dim outlineHRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(outlineAndFillsValueStart, 0, 2 * simIndex + 1)
            Dim outlineDataSeriesName As String = m_StringServer.ResourceString("Chart_Histogram_DataSeriesName_Outline", Nothing, Nothing, Nothing)
            Dim fillYRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(fillValueStart, 0, 2 * simIndex)
            Dim fillHRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(fillValueStart, 0, 2 * simIndex + 1)
            Dim fillDataSeriesName As String = m_StringServer.ResourceString("Chart_Histogram_DataSeriesName_Fill", Nothing, Nothing, Nothing)
            Dim percentileMarkerCells As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(percentileMarkerRange, 2, 1), 1, 1 + simIndex)
            ' Each chart gets its simulation's name, its outline and fill series, an x axis from
            ' the widened min to max, a y axis from 0 to its tallest bin, and its two percentile
            ' marker cells.
            AdvancedToolsGraphs.CreateHistogramChart(m_Context, anchorCell(simIndex), m_SimulationsInfo(simIndex).SimulationName, outlineYRange, outlineHRange, outlineDataSeriesName, fillYRange, fillHRange, fillDataSeriesName, outputMins(simIndex), outputMaxes(simIndex), 0.0, binHeights(simIndex), simIndex, m_OutputNumberFormatter, percentileMarkerCells)
        Next
        ProgressWindowMoveForward()
    End Sub

    ''' <summary>
    ''' Reserves n + 1 blocks of 22 rows: one for each simulation's own CDF chart and a final block,
    ''' index n, for the overlaid chart. CreateCDFCharts picks that last block when individual
    ''' charts are requested.
    ''' </summary>
    Private Sub CreateCDFReport(p_OutputReference As SimulatedResultReference, p_OutputName As String)
        UpdateProgressText(m_StringServer.ResourceString("ProgressBarText_CreatingCDFReport", Nothing, Nothing, Nothing))
        Dim reportPage As ExcelReportWorksheet = m_ReportWorkbook.NewReportWorksheet(m_StringServer.ResourceString("Report_CDF_Worksheet", Nothing, Nothing, Nothing), Nothing)
        reportPage.ApplyDefaults(False, False, True)

        Dim title As String = m_StringServer.ResourceString("Report_CDF_Title", Nothing, Nothing, Nothing)
        Dim headerLabels() As String = {m_StringServer.ResourceString("ReportHeaderInfo_Output", Nothing, Nothing, Nothing) & vbTab & p_OutputName, m_StringServer.ResourceString("ReportHeaderInfo_InputsStressed", Nothing, Nothing, Nothing) & vbTab & m_AnalysisInputs.Count, m_StringServer.ResourceString("ReportHeaderInfo_Simulations", Nothing, Nothing, Nothing) & vbTab & m_SimulationsInfo.Count}
        reportPage.AddHeaderRange(title, SVGButtonImage.Summary, headerLabels)

        reportPage.AddSpacingColumn()

        Dim numInputs As Integer = m_SimulationsInfo.Count

        'Make an anchor point for the graphs with some separation
        Dim anchorCell(numInputs) As Microsoft.Office.Interop.Excel.Range
        For ptIndex As Integer = 0 To numInputs
            anchorCell(ptIndex) = reportPage.CurrentCell
            reportPage.AddSeparatorRows(22)
        Next

        Dim tableRangeMain As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim tableRangeDelimiters As Microsoft.Office.Interop.Excel.Range = Nothing
        CreateCDFCharts(reportPage, p_OutputReference, True, anchorCell, tableRangeMain, tableRangeDelimiters)
        MergeRangesIntoRectangle(tableRangeMain, tableRangeDelimiters).Columns.AutoFit()
        ProgressWindowMoveForward()
    End Sub

    ''' <summary>
    ''' Writes a 502-row table, a header plus 501 evaluation points, with an x column and a
    ''' probability column for each simulation. It optionally adds a percentile marker table and
    ''' individual charts, and always draws one overlaid chart for all simulations. The table ranges
    ''' are returned ByRef. The delimiter range is Nothing when no individual charts are made.
    ''' </summary>
    Private Sub CreateCDFCharts(p_ReportPage As ExcelReportWorksheet, p_OutputReference As SimulatedResultReference, p_CreateIndividualCharts As Boolean, p_AnchorCellsForGraphs As Microsoft.Office.Interop.Excel.Range(), ByRef p_TableRangeMain As Microsoft.Office.Interop.Excel.Range, ByRef p_TableRangeDelimiters As Microsoft.Office.Interop.Excel.Range)
        Dim numInputs As Integer = m_SimulationsInfo.Count
        Dim numDataRowsCDF As Integer = 502
        Dim numDataColumnsCDF As Integer = 2 * numInputs - 1
        Dim cdfRange As Microsoft.Office.Interop.Excel.Range = XLRange.Resize(p_ReportPage.CurrentCell, numDataRowsCDF, 2 * numInputs)
        ' An upper bound of 2n - 1 gives 2n columns, matching cdfRange.
        Dim cdfValues(numDataRowsCDF - 1, numDataColumnsCDF) As Object
        p_ReportPage.FormatTable(cdfRange, True, 1, 0, False)
        p_ReportPage.AdvanceCurrentCell(cdfValues.GetLength(0) + 1, 0)

        'Also make the percentile table if it is needed
        Dim percentileMarkerRange As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim percentileMarkerValues(,) As Object = Nothing
        If p_CreateIndividualCharts Then
            percentileMarkerRange = XLRange.Resize(p_ReportPage.CurrentCell, 3, numInputs + 1)
            percentileMarkerValues = New Object(2, numInputs) {}
            p_ReportPage.FormatTable(percentileMarkerRange, True, 1, 1, False)
            p_ReportPage.AdvanceCurrentCell(percentileMarkerValues.GetLength(0) + 1, 0)
            percentileMarkerValues(1, 0) = "5%"
            percentileMarkerValues(2, 0) = "95%"
        End If

        'Also make the arrays to hold the min and max for each output's distribution
        Dim outputMins(numInputs - 1) As Double
        Dim outputMaxes(numInputs - 1) As Double

        'Now go through each output, populating the supporting tables
        For simIndex As Integer = 0 To numInputs - 1
            Dim outputResult As SimulatedResult = m_Context.SimulationResults.SimulatedResult(p_OutputReference, simIndex)
            Dim outputMin As Double = outputResult.Statistic(DistributionStatistic.Minimum, Double.NaN)
            Dim outputMax As Double = outputResult.Statistic(DistributionStatistic.Maximum, Double.NaN)
            'Handle the case where output is constant by setting min and max to something slightly lower and slightly higher.
            If outputMin = outputMax Then
                Dim dObs As Double = If(outputMin = 0, 0.1, Math.Abs(0.01 * outputMin))
                outputMin -= dObs
                outputMax += dObs
            Else
                ' For a non-constant output, only the lower end is pushed left, by this fraction
                ' of the spread, so the curve starts just before the smallest sample.
                Dim delta As Double = 0.002004008016032064
                outputMin -= delta * (outputMax - outputMin)
            End If
            outputMins(simIndex) = outputMin
            outputMaxes(simIndex) = outputMax

            'Add the quantile boundaries to the table
            cdfValues(0, 2 * simIndex) = "y" & (simIndex + 1)
            cdfValues(0, 2 * simIndex + 1) = "p" & (simIndex + 1)
            ' 501 x values spread evenly from the widened min to max, for example steps of 0.2
            ' when the span is 100.
            Dim dataPoints(500) As Double
            For pointIndex As Integer = 0 To 500
                Dim quantile As Double = pointIndex / 500
                dataPoints(pointIndex) = (1.0 - quantile) * outputMin + quantile * outputMax
            Next
            ' XtoP_RoundDown turns each x value into a cumulative probability. The results line up
            ' with dataPoints by index.
            Dim probabilities() As Double = outputResult.XtoP_RoundDown(dataPoints)
            For pointIndex As Integer = 0 To 500
                cdfValues(1 + pointIndex, 2 * simIndex) = DoubleToExcel(dataPoints(pointIndex))
                cdfValues(1 + pointIndex, 2 * simIndex + 1) = DoubleToExcel(probabilities(pointIndex))
            Next

            'Add the percentile markers to the table if needed
            If p_CreateIndividualCharts Then
                percentileMarkerValues(0, 1 + simIndex) = "y" & simIndex
                percentileMarkerValues(1, 1 + simIndex) = outputResult.Statistic(DistributionStatistic.Percentile, 0.05)
                percentileMarkerValues(2, 1 + simIndex) = outputResult.Statistic(DistributionStatistic.Percentile, 0.95)
            End If
        Next

        'Apply the number formats and fill in the ranges
        cdfRange.Value2 = cdfValues
        If p_CreateIndividualCharts Then percentileMarkerRange.Value2 = percentileMarkerValues

        ' This is the 501 data rows of the first column, below the header. Offsets of 2 * simIndex
        ' and 2 * simIndex + 1 give each simulation's x and probability columns.
        Dim cdfDataStart As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(cdfRange, 501, 1), 1, 0)
        Dim cdfRangeLists(numInputs - 1)() As Microsoft.Office.Interop.Excel.Range
        For simIndex As Integer = 0 To numInputs - 1
            ' Each pair of x and probability ranges is one series of the overlaid chart.
            cdfRangeLists(simIndex) = {XLRange.Offset(cdfDataStart, 0, 2 * simIndex), XLRange.Offset(cdfDataStart, 0, 2 * simIndex + 1)}
        Next
        For simIndex As Integer = 0 To numInputs - 1
            cdfRangeLists(simIndex)(0).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0)
        Next
        If p_CreateIndividualCharts Then
            XLRange.Offset(XLRange.Resize(percentileMarkerRange, 2, numInputs), 1, 1).NumberFormat = m_OutputNumberFormatter.ExcelNumberFormatEquivalent(0, DistributionStatistic.Percentile)
        End If

        'Now use the table values to make the individual CDF graphs, at the anchor points, if needed
        If p_CreateIndividualCharts Then
            For simIndex As Integer = 0 To numInputs - 1
                Dim simXRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(cdfRange, 501, 1), 1, 2 * simIndex)
                Dim simYRange As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(cdfRange, 501, 1), 1, 2 * simIndex + 1)
                Dim percentileMarkerCells As Microsoft.Office.Interop.Excel.Range = XLRange.Offset(XLRange.Resize(percentileMarkerRange, 2, 1), 1, 1 + simIndex)
                AdvancedToolsGraphs.CreateCDFChartSingle(m_Context, p_AnchorCellsForGraphs(simIndex), m_SimulationsInfo(simIndex).SimulationName, simXRange, simYRange, outputMins(simIndex), outputMaxes(simIndex), simIndex, m_OutputNumberFormatter, percentileMarkerCells)
            Next
        End If

        'Add in the overlaid CDF chart
        Dim simNames() As String = m_SimulationsInfo.Select(Function(info As SingleSimulationInfo) info.SimulationName).ToArray()
        ' NaN bounds are ignored, so the overlaid axis covers only the simulations that have
        ' numeric bounds.
        Dim minValue As Double = outputMins.Min(Function(x As Double) If(Double.IsNaN(x), Double.PositiveInfinity, x))
        Dim maxValue As Double = outputMaxes.Max(Function(x As Double) If(Double.IsNaN(x), Double.NegativeInfinity, x))
        Dim chartTitle As String = m_StringServer.ResourceString("Chart_CDF_ChartTitle_Summary", Nothing, Nothing, Nothing)
        Dim anchorCellForOverlaidCDF As Microsoft.Office.Interop.Excel.Range
        ' With individual charts, the overlaid chart goes in the extra last block. Otherwise the
        ' caller supplies a single anchor.
        If p_CreateIndividualCharts Then
            anchorCellForOverlaidCDF = p_AnchorCellsForGraphs(numInputs)
        Else
            anchorCellForOverlaidCDF = p_AnchorCellsForGraphs(0)
        End If
        AdvancedToolsGraphs.CreateCDFChartOverlaid(m_Context, anchorCellForOverlaidCDF, chartTitle, cdfRangeLists, simNames, minValue, maxValue, m_OutputNumberFormatter, True, Nothing, Nothing)

        p_TableRangeMain = cdfRange
        p_TableRangeDelimiters = percentileMarkerRange
    End Sub

    ''' <summary>
    ''' Excel cannot take NaN or infinity, so those values become the "#N/A" text and other values
    ''' pass through unchanged. Chart helpers skip such non-Double cells when they compute axis
    ''' limits.
    ''' </summary>
    Private Function DoubleToExcel(p_Value As Double) As Object
        If Double.IsNaN(p_Value) OrElse Double.IsInfinity(p_Value) Then
            Return "#N/A"
        Else
            Return p_Value
        End If
    End Function

    ''' <summary>
    ''' Returns the smallest rectangle holding both ranges, built on the first range's worksheet. If
    ''' either range is Nothing, the other is returned. For B2:D5 and C8:F9, the columns run from 2
    ''' to max(2 + 3, 3 + 4) - 1 = 6 and the rows from 2 to max(2 + 4, 8 + 2) - 1 = 9, giving B2:F9.
    ''' </summary>
    Private Function MergeRangesIntoRectangle(p_Range1 As Microsoft.Office.Interop.Excel.Range, p_Range2 As Microsoft.Office.Interop.Excel.Range) As Microsoft.Office.Interop.Excel.Range
        If p_Range1 Is Nothing Then Return p_Range2
        If p_Range2 Is Nothing Then Return p_Range1
        Dim firstColumn As Integer = Math.Min(p_Range1.Column, p_Range2.Column)
        Dim lastColumn As Integer = Math.Max(p_Range1.Column + p_Range1.Columns.Count, p_Range2.Column + p_Range2.Columns.Count) - 1
        Dim firstRow As Integer = Math.Min(p_Range1.Row, p_Range2.Row)
        Dim lastRow As Integer = Math.Max(p_Range1.Row + p_Range1.Rows.Count, p_Range2.Row + p_Range2.Rows.Count) - 1
        Dim rng As Microsoft.Office.Interop.Excel.Worksheet = p_Range1.Worksheet
        Return rng.Range(rng.Cells(firstRow, firstColumn), rng.Cells(lastRow, lastColumn))
    End Function
#End Region

#Region "Progress Bar Interface"

    Public Sub InitializeProgressWindow(p_ProgressText As String, p_NumSteps As Integer)
        ' The counts start at zero with the maximum equal to the number of steps. DoEvents lets
        ' the window paint before the long report work begins.
        m_ProgressWindow = m_Context.ShowSimpleProgressWindow(p_ProgressText, Nothing, Nothing, Nothing, False)
        m_ProgressWindow.CurrentCount = 0
        m_ProgressWindow.MaxCount = p_NumSteps
        System.Windows.Forms.Application.DoEvents()
    End Sub

    Public Sub UpdateProgressText(p_ProgressText As String)
        ' Requires InitializeProgressWindow to have run first, since m_ProgressWindow is used
        ' without a Nothing check.
        m_ProgressWindow.ProgressText = p_ProgressText
    End Sub

    Public Sub ProgressWindowMoveForward(Optional ByVal p_NumSteps As Integer = 1)
        ' Like UpdateProgressText, this requires an open progress window.
        m_ProgressWindow.CurrentCount += p_NumSteps
    End Sub

    Public Sub CloseProgressWindow()
        If m_ProgressWindow IsNot Nothing Then
            m_ProgressWindow.Close()
            m_ProgressWindow = Nothing
        End If
    End Sub
#End Region

#Region "Utilities"

    ''' <summary>
    ''' Restores every input cell's original formula first, then raises the interface update,
    ''' restores the saved Excel state, closes any progress window and shows the report. Each step
    ''' checks for Nothing, so CleanUp also works after a preparation that stopped early.
    ''' </summary>
    Public Sub CleanUp()
        If m_FormulaHelpers IsNot Nothing Then
            For Each helper As FormulaHelper In m_FormulaHelpers.Values
                helper.CleanUp()
            Next helper
        End If
        RaiseEvent UpdateExcelInterface(False, True, False)
        If m_ExcelState IsNot Nothing Then
            m_ExcelState.Restore(m_Context.ExcelApplication, False)
        End If
        CloseProgressWindow()
        FinalizeReport()
    End Sub

#End Region

#End Region

#Region "Nested Classes"

    Partial Private Class FormulaHelper
        ''' <summary>
        ''' FormulaHelper queues text insertions for one input cell's formula and later writes them
        ''' in a single pass. CleanUp puts the original formula back.
        ''' </summary>
        Private m_Context As RiskContext
        Private m_Cell As Microsoft.Office.Interop.Excel.Range
        ''' <summary>
        ''' m_FormulaOriginal remains unchanged
        ''' </summary>
        Private m_FormulaOriginal As String
        ''' <summary>
        ''' m_ParsedFormula remains unchanged
        ''' </summary>
        Private m_ParsedFormula As ParsedExcelFormula
        Private m_NumDistributions As Integer
        ''' <summary>
        ''' Each tuple holds a character position in m_FormulaOriginal and the text to insert there.
        ''' All positions refer to the unchanged original text.
        ''' </summary>
        Private m_StringsToInsert As List(Of Tuple(Of Integer, String))

        Public ReadOnly Property NumDistributions() As Integer
            Get
                Return m_NumDistributions
            End Get
        End Property

        Public Sub New(ByVal p_Context As RiskContext, ByVal p_Cell As Microsoft.Office.Interop.Excel.Range)
            m_Context = p_Context
            m_Cell = p_Cell
            ' The formula is read once when the helper is created. Every insertion position and
            ' the final restore are based on this text.
            m_FormulaOriginal = XLRange.GetFormulaX(m_Context, m_Cell, False)
            m_ParsedFormula = New ParsedExcelFormula(CType(m_Context.NativeContext, Galvator.DT.Native.LibContext), False, m_FormulaOriginal)
            ' The distribution functions found by the parser define the valid 1-based positions
            ' that ValidateAndPrepareFormulaChanges checks against.
            m_NumDistributions = m_ParsedFormula.RiskDistributionFunctions.Count()
            m_StringsToInsert = New List(Of Tuple(Of Integer, String))
        End Sub

        ''' <summary>
        ''' Queues the change for one input, conditioned on RiskCurrentSim(TRUE) equalling
        ''' p_SimIndex so that other simulations see the original distribution. A percentile range
        ''' appends a RiskStress argument: with bounds 0.9 and 1 and simulation 3, RiskNormal(10,2)
        ''' becomes RiskNormal(10,2,RiskStress(0.9,1,RiskCurrentSim(TRUE)=3)). A substitute function
        ''' wraps the call in If(condition,substitute,original).
        ''' </summary>
        Public Sub AddConditions(p_AnalysisInput As StressAnalysisSetup.AnalysisInput, p_Group As StressAnalysisSetup.InputGroup, p_SimIndex As Integer)
            'Issue: If I set the constraint value with disabled cells, do I need to distinguish between enabled and disabled in the stress command?
            'Doesn't matter: individual constraint values are available for ALL cells.
            Dim darf As ParsedExcelFormula.RiskDistributionFunction = m_ParsedFormula.RiskDistributionFunctions(p_AnalysisInput.DistributionPosition - 1)
            Dim simOnlyCondition As String = "RiskCurrentSim(TRUE)=" & p_SimIndex
            Select Case p_Group.VariationMethod
                Case StressAnalysisSetup.VariationMethodEnum.PercentileRange
                    ' The invariant culture always writes a period as the decimal mark, so a value
                    ' such as 0.9 cannot be read as two comma-separated arguments.
                    Dim lowerPercentileString As String = p_Group.LowerPercentile.ToString(System.Globalization.CultureInfo.InvariantCulture)
                    Dim upperPercentileString As String = p_Group.UpperPercentile.ToString(System.Globalization.CultureInfo.InvariantCulture)

                    Dim posAfterArgs As Integer
                    Dim args As ParsedExcelFormula.Function.Argument() = darf.Arguments
                    If args.Length = 0 Then
                        ' With no arguments, the insertion point is the distribution's first
                        ' closing parenthesis, taken as an offset from the token start.
                        posAfterArgs = darf.Token.Position.Start + darf.Text.IndexOf(")"c)
                    Else
                        posAfterArgs = args.Last().Token.Position.End
                    End If

                    ' A comma is inserted only when the last argument has text. After an empty
                    ' trailing argument the new one is placed without a separator.
                    Dim nonemptyArgs As Boolean = args.Length <> 0 AndAlso args.Last.Token.Length <> 0
                    Dim comma As String = If(nonemptyArgs, ",", "")

                    Dim newstring As String = comma & "RiskStress(" & lowerPercentileString & "," & upperPercentileString & "," & simOnlyCondition & ")"
                    m_StringsToInsert.Add(New Tuple(Of Integer, String)(posAfterArgs, newstring))
                Case StressAnalysisSetup.VariationMethodEnum.SubstituteFunction
                    Dim substitutionFormula As String = If(p_Group.UseIndividualSubstitutionFunctions, p_AnalysisInput.SubstitutionFunctionIndividual, p_Group.SubstitutionFunction)

                    Dim posAtStart As Integer = darf.Token.Position.Start
                    Dim posAtEnd As Integer = darf.Token.Position.End
                    ' Two insertions, one at the token start and one at its end, turn
                    ' RiskNormal(10,2) for simulation 2 into
                    ' If(RiskCurrentSim(TRUE)=2,Substitute,RiskNormal(10,2)).
                    Dim newstringStart As String = "If(" & simOnlyCondition & "," & substitutionFormula & ","
                    Dim newstringEnd As String = ")"
                    m_StringsToInsert.Add(New Tuple(Of Integer, String)(posAtStart, newstringStart))
                    m_StringsToInsert.Add(New Tuple(Of Integer, String)(posAtEnd, newstringEnd))
            End Select
        End Sub

        ''' <summary>
        ''' Takes a 1-based position, translates that distribution's text into the local formula
        ''' language and reads the name an unscanned model input would show. Any exception yields
        ''' Nothing.
        ''' </summary>
        Public Function GetDistributionName(p_Index As Integer) As String
            Try
                Dim formulaText As String = m_ParsedFormula.RiskDistributionFunctions(p_Index - 1).Text
                Dim localizedText As String = m_Context.ExcelLocalization.TranslateFormula(formulaText, Galvator.DT.XLUtil.TranslateFormulaMode.USToLocal)
                Dim inp As New UnscannedModelInput(m_Context, m_Cell, Nothing, localizedText, p_Index - 1, False)
                Return inp.Name(True)
            Catch
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Always starts again from the original text. Sorting and then reversing puts the largest
        ''' positions first, so each insertion leaves the earlier positions unshifted. For
        ''' insertions at 5 and 12, the one at 12 goes in first.
        ''' </summary>
        Public Sub MakeSubstitutions()
            Dim formula As String = m_FormulaOriginal
            m_StringsToInsert.Sort()
            m_StringsToInsert.Reverse()
            For Each crtSign As Tuple(Of Integer, String) In m_StringsToInsert
                Dim loc As Integer = crtSign.Item1
                Dim str As String = crtSign.Item2
                formula = formula.Substring(0, loc) & str & formula.Substring(loc)
            Next
            ' The whole rewritten formula is written back in one call, once all of the cell's
            ' insertions are applied.
            XLRange.SetFormulaX(m_Context, m_Cell, formula)
        End Sub

        ''' <summary>
        ''' Writes the original formula back whether or not MakeSubstitutions ran. Disposal happens
        ''' only once, so a second call still restores the formula but skips disposal.
        ''' </summary>
        Public Sub CleanUp()
            'PART 2 - return formula to initial status
            XLRange.SetFormulaX(m_Context, m_Cell, m_FormulaOriginal)

            'PART 1 - dispose of the parsed formula object, if it hasn't been disposed of already
            If m_ParsedFormula IsNot Nothing Then
                m_ParsedFormula.Dispose()
                m_ParsedFormula = Nothing
            End If
        End Sub

    End Class

    ''' <summary>
    ''' One simulation's description. Group and SingleInput are Nothing for the baseline and for the
    ''' combined simulation, which the report code uses to pick the "None" or combined labels.
    ''' </summary>
    Private Class SingleSimulationInfo
        'These are pointers to data stored in m_AnalysisInputs, and should not be deleted when it ends.
        'Then again, this object doesn't OWN the input, so it shouldn't delete it in the first place.
        Public Property Group As StressAnalysisSetup.InputGroup
        Public Property SingleInput As StressAnalysisSetup.AnalysisInput
        Public Property SimulationName As String
        Public Property AnalysisName As String

        Public Sub New(p_Group As StressAnalysisSetup.InputGroup, p_SingleInput As StressAnalysisSetup.AnalysisInput, p_SimulationName As String, p_AnalysisName As String)
            Me.Group = p_Group
            Me.SingleInput = p_SingleInput
            Me.SimulationName = p_SimulationName
            Me.AnalysisName = p_AnalysisName
        End Sub
    End Class

#End Region

End Class
