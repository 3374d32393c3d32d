Imports Microsoft.Office.Interop.Excel
Imports Form = System.Windows.Forms.Form

''' <summary>Commands run through the dispatcher with the globals the start sets, over a context made behind the licence check.</summary>
Public Class CommandTests
    Implements IDisposable

    Shared Sub New()
        UseTestFolderAsSystemDirectory()
    End Sub

    ' What the start sets up, without its licence check: the graphing library, the context, the Excel interface over the ribbon workbook (its
    ' VBA hands back the ribbon controller), the utility macro sheet, the simulation, the cell colouring, the optimizer
    ' and the schedule layer (the native engine context, which needs the engine, is left out). The application object
    ' is taken as it is before its start runs (the dispatcher reads only its known-workbook refresh); the interface
    ' stays Disabled, as the start leaves it until the licence is held. The add-in's VBA passes the asynchronous
    ' command callback on; Excel's function arguments dialog is confirmed by the user. A model workbook is active.
    Private Shared Sub Started()
        Galvator.DT.Graphing.GraphLibrary.InitializeLibrary()
        Dim l_Workbook = NewAddinWorkbook()
        Dim l_Excel = CType(l_Workbook.Application, ApplicationClass)
        Dim l_Folder = IO.Path.Combine(IO.Path.GetTempPath(), "RiskCommandTests")
        IO.Directory.CreateDirectory(l_Folder)
        l_Workbook.SaveAs(IO.Path.Combine(l_Folder, "Risk.xlam"))
        Dim l_Ribbon = l_Excel.Workbooks.Add()
        l_Ribbon.SaveAs(IO.Path.Combine(l_Folder, "RiskRibbon_EN.xlam"))
        l_Workbook.IsAddin = True
        l_Ribbon.IsAddin = True
        l_Excel.RegisterMacro("RiskInitializeRibbonController", Function(a) New RibbonVBA())
        l_Excel.RegisterMacro("RiskShutdownRibbon", Function(a) Nothing)
        l_Excel.RegisterMacro("Dialog:" & CInt(XlBuiltInDialog.xlDialogFunctionWizard), Function(a) True)
        l_Excel.RegisterMacro("Risk.xlam!RiskEvent_AsyncCommandCallback", Function(a) Record(Sub() Command.Execute("RiskEvent_AsyncCommandCallback", CommandSource.Other)))
        g_DebugLog = New DebugLog("risk-manager-tests.log", LogEnabledState.Disabled)
        g_ExcelApplication = l_Excel
        g_Context = New RiskContext(l_Workbook, Nothing, g_DebugLog, New ProductVersion("8.9.0"))
        ' Behind the licence check: the stand-ins refuse the checkout, so a test licence is attached.
        AddinTestLicense.Attach(g_Context, ProductEdition.ModelStudio)
        g_Application = Unstarted(Of RiskApplication)()
        ' The start test's failed start scheduled its ribbon's shutdown on another Excel.
        GetType(Galvator.DT.XLUtil.RibbonController).GetField("s_CloseAsyncAttempts", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).SetValue(Nothing, Nothing)
        g_ExcelInterface = New ExcelInterface
        g_Context.ConfigureExcel4UtilityMacroSheet(g_ExcelInterface.Ribbon.RibbonWorkbook)
        g_Simulation = New Simulation
        g_ExcelInterface.InitializeColorCellsManager()
        g_RISKOptimizer = New RISKOptimizerNET
        g_SRAMain = Galvator.Risk.SRA.SRAMain.Instance(g_Context, g_ExcelInterface.WindowControllers)
        g_ExcelApplication.Workbooks.Add()
    End Sub

    ' The ribbon workbook's VBA controller: counts the ribbon refreshes it is asked for.
    Public Class RibbonVBA
        Public Refreshes As Integer, Enabled As New Dictionary(Of String, Boolean)
        Public Sub SetControlStateInformationArray(p_States As Object(,))
            For i = 0 To p_States.GetUpperBound(1)
                Enabled(CStr(p_States(0, i))) = CBool(p_States(2, i))
            Next
        End Sub
        Public Sub RefreshAsync()
            Refreshes += 1
        End Sub
    End Class

    ' The start test needs the globals as a fresh Excel session has them.
    Public Sub Dispose() Implements IDisposable.Dispose
        g_Application = Nothing
        g_Context = Nothing
        g_ExcelInterface = Nothing
        g_Simulation = Nothing
        g_ExcelApplication = Nothing
    End Sub

    Private Shared Function Unstarted(Of T)() As T
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
    End Function

    Private Shared Function Record(p_Action As Action) As Exception
        Return Xunit.Record.Exception(p_Action)
    End Function

    ' Runs the command; the first window it shows is answered by p_Answer (the user's edits), then its p_Button (OK);
    ' windows shown after it (messages, confirmations) get their default button; a progress window is left to close itself,
    ' as a user leaves it. Gives the names of those.
    Private Shared Function Answering(p_Command As String, p_Answer As Action(Of Form), Optional p_Button As String = "OK") As List(Of String)
        Dim l_Shown As New List(Of String), l_Done As New HashSet(Of Form)
        Using l_Timer As New Timer With {.Interval = 200}
            AddHandler l_Timer.Tick, Sub()
                                         Dim f = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible)
                                         If f Is Nothing OrElse Not l_Done.Add(f) Then Return
                                         Dim l_First = l_Done.Count = 1
                                         If Not l_First Then l_Shown.Add(f.GetType().Name)
                                         Dim l_Button = CType(If(If(l_First, f.Controls.Find(p_Button & "Button", True).Concat(f.Controls.Find("DXButton" & p_Button, True)).Concat(f.Controls.Find("Button" & p_Button, True)).FirstOrDefault(), Nothing), f.AcceptButton), IButtonControl)
                                         ' Answered once the tick has returned, from the window's own message loop, as a user would.
                                         f.BeginInvoke(New Action(Sub()
                                                                      If l_First Then p_Answer(f)
                                                                      If l_Button IsNot Nothing Then l_Button.PerformClick() Else If Not TypeOf f Is Galvator.DT.CoreUI.ISimpleProgressWindow Then f.Close()
                                                                  End Sub))
                                     End Sub
            l_Timer.Start()
            Command.Execute(p_Command, CommandSource.Ribbon)
        End Using
        Return l_Shown
    End Function

    ' Runs the command as the ribbon (or p_Source) sends it, closing every window; gives the windows shown.
    Private Shared Function Shown(p_Command As String, Optional p_Source As CommandSource = CommandSource.Ribbon) As List(Of String)
        Dim l_Shown As New List(Of String)
        Assert.Null(ClosingWindows(Sub() Command.Execute(p_Command, p_Source), l_Shown))
        Return l_Shown
    End Function

    ' Runs p_Action, pressing p_Button on each window it shows that has one; gives what p_Action throws.
    Private Shared Function Pressing(p_Button As String, p_Action As Action) As Exception
        Using l_Timer As New Timer With {.Interval = 200}
            AddHandler l_Timer.Tick, Sub()
                                         For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                             Dim l_Button = CType(f.Controls.Find(p_Button, True).FirstOrDefault(), IButtonControl)
                                             If l_Button IsNot Nothing Then f.BeginInvoke(New Action(Sub() l_Button.PerformClick()))
                                         Next
                                     End Sub
            l_Timer.Start()
            Return Record(p_Action)
        End Using
    End Function

    Private Shared Function Control(p_Form As Form, p_Name As String) As Object
        Return p_Form.Controls.Find(p_Name, True).First()
    End Function

    <Fact>
    Public Sub SimulationSettingsKeepWhatTheUserLeavesInTheDialog()
        Started()
        Assert.Empty(Answering("RiskCommand_SimulationSettingsDialog", Sub(f) Control(f, "DXComboNoIterations").Text = "250"))
        Assert.Equal(250, g_Simulation.Settings.NumIterations)
        ' Closing the dialog (Cancel) leaves the settings as they were.
        Assert.Contains("SimulationSettingsDialog", Shown("RiskCommand_SimulationSettingsDialog"))
        Assert.Equal(250, g_Simulation.Settings.NumIterations)
    End Sub

    <Fact>
    Public Sub InsertFunctionWritesTheConfirmedRiskFunctionIntoTheSelectedCell()
        Started()
        Dim l_Sheet As Worksheet = g_ExcelApplication.ActiveSheet
        l_Sheet.Range("C3").Value = 200
        g_Context.Preferences.InsertRiskStaticValues = True
        l_Sheet.Range("C3").Select()
        Assert.Empty(Shown("RiskCommand_InsertFunction_RiskNormal"))
        ' The cell's value becomes the distribution's mean; an empty cell keeps its (empty) formula in front.
        Assert.Equal("=RiskNormal(200,20,RiskStatic(200))", l_Sheet.Range("C3").Formula)
        l_Sheet.Range("D3").Select()
        Assert.Empty(Shown("RiskCommand_InsertFunction_RiskTriang"))
        Assert.StartsWith("=+RiskTriang(", CStr(l_Sheet.Range("D3").Formula))
    End Sub

    <Fact>
    Public Sub GeneralPreferencesKeepWhatTheUserChanges()
        Started()
        Dim l_Before = g_Context.Preferences.InsertRiskStaticValues
        ' The default window size (Medium) is one the dialog offers, so it is kept.
        g_Context.Preferences.WindowDefaultSize = WindowSize.Medium
        Assert.Empty(Answering("RiskCommand_GeneralPreferences", Sub(f) Control(f, "PalTLPCheckInsertRiskStatic").Checked = Not l_Before))
        Assert.Equal(Not l_Before, g_Context.Preferences.InsertRiskStaticValues)
        Assert.Equal(WindowSize.Medium, g_Context.Preferences.WindowDefaultSize)
    End Sub

    <Fact>
    Public Sub StressAnalysisSaveAndExitStoresTheSetupInTheWorkbook()
        Started()
        g_ExcelApplication.ActiveSheet.Range("B2").Select()
        Assert.Empty(Answering("RiskCommand_StressAnalysis", Sub(f) Control(f, "ExcelTextCellToMonitor").Text = "=$E$5", "SaveExit"))
        Dim l_Loaded As Boolean
        Dim l_Setup As New StressAnalysisSetup(g_Context, g_ExcelApplication.ActiveWorkbook, l_Loaded)
        Assert.True(l_Loaded)
        Assert.Equal("$E$5", l_Setup.CellToMonitor.Address)
        ' Clear @RISK Data with its settings item (confirmed) removes it again.
        Assert.Equal({"MessageBoxForm"}, Answering("RiskCommand_ClearAtRiskData", Sub(f) Control(f, "PalTLPCheckSettings").Checked = True))
        l_Setup = New StressAnalysisSetup(g_Context, g_ExcelApplication.ActiveWorkbook, l_Loaded)
        Assert.False(l_Loaded)
    End Sub

    ' Each family's dialog command reaches its controller, which opens its view (closed here: Cancel).
    <Fact>
    Public Sub DialogCommandsOpenTheirFamilysDialog()
        Started()
        For Each c In {"RiskCommand_WhatIfAnalysis_DisplaySettingsDialog:WhatIfAnalysisSettingsDialog", "RiskCommand_FitManager:FitManagerDialog",
                       "RiskCommand_TimeSeries_Fit:TSFittingSetupDialog", "RiskCommand_AdvancedSensitivityAnalysis:AdvancedSensitivityAnalysisDialog",
                       "RiskCommand_SRA_Settings:SRASettingsDialog", "RiskCommand_RiskOpt.ModelDefinition:OptimizationModelDialog",
                       "RiskCommand_RiskOpt.Settings:OptimizationSettingsDialog"}
            Assert.Equal({c.Split(":"c)(1)}, Shown(c.Split(":"c)(0)))
        Next
    End Sub

    ' Commands of the add-in's own menu refresh the ribbon once their window is closed.
    <Fact>
    Public Sub WelcomeScreenOpensAndTheRibbonIsRefreshedAfter()
        Started()
        Assert.Equal({"WelcomeScreen"}, Shown("ApplicationCommand_ShowWelcomeScreen"))
        Assert.Equal(1, Ribbon().Refreshes)
    End Sub

    ' Ribbon buttons and boxes that change one setting each, with the value passed after the command's dot.
    <Fact>
    Public Sub RibbonSettingCommandsChangeTheSettingTheyName()
        Started()
        Dim l_Correlations = g_Context.SimulationSettings.CorrelationEnabledState
        Dim l_ColorCells = g_Context.Preferences.CellFormatting.Enabled
        For Each c In {"RiskComboBox_Iterations.750", "RiskCommand_MultipleCPU_Disabled", "RiskCommand_AutomaticallyShowNone",
                       "RiskCommand_DisableAllCorrelations", "RiskCommand_ColorCellsToggle"}
            Assert.Empty(Shown(c))
        Next
        Assert.Equal(750, g_Simulation.Settings.NumIterations)
        Assert.Equal(MultipleCPUMode.Disabled, g_Simulation.Settings.MultipleCPUMode)
        Assert.Equal(AutomaticResultsDisplay.None, g_Simulation.Settings.AutomaticResultsDisplay)
        Assert.NotEqual(l_Correlations, g_Context.SimulationSettings.CorrelationEnabledState)
        Assert.NotEqual(l_ColorCells, g_Context.Preferences.CellFormatting.Enabled)
        ' Text that is no count of iterations leaves the count automatic (-1).
        Assert.Empty(Shown("RiskComboBox_Iterations.many.SB"))
        Assert.Equal(-1, g_Simulation.Settings.NumIterations)
        ' The interface is Disabled until the licence is held: its updates leave the ribbon alone.
        Assert.Equal(InterfaceMode.Disabled, g_ExcelInterface.UIMode)
        Assert.Equal(0, Ribbon().Refreshes)
    End Sub

    ' Each template sheet (RiskTemplate_ and a name) is copied under its name, with values in place of its formulas, into
    ' the workbook the user chooses; Cancel makes no report.
    <Fact>
    Public Sub TemplateSheetsOKCopiesEachTemplateSheetWithItsValues()
        Started()
        Dim l_Book As Workbook = g_ExcelApplication.ActiveWorkbook
        Dim l_Template As Worksheet = l_Book.Worksheets.Add()
        l_Template.Name = "RiskTemplate_Summary"
        l_Template.Range("B2").Formula = "=1+2"
        Assert.Contains("TemplateSheetDialog", Shown("RiskCommand_Reports_TemplateSheets"))
        Assert.Equal(2, l_Book.Worksheets.Count)
        Assert.Empty(Answering("RiskCommand_Reports_TemplateSheets", Sub(f) Control(f, "DXComboExcelWorkbookType").SelectedIndex = 0))
        Dim l_Report As Worksheet = l_Book.Worksheets("Summary")
        Assert.Equal(3.0, l_Report.Range("B2").Value)
        Assert.False(CBool(l_Report.Range("B2").HasFormula))
    End Sub

    ' The data viewer's options dialog opens on the selection with the rank-order correlation the command asks for; its
    ' OK hands the range to the DTOOLS8 XLL's data proxy, which reads it from Excel through the XLL's own C interface
    ' (no stand-in can), so the failure is shown there.
    <Fact>
    Public Sub DataViewerOptionsOpenOnTheSelectionAndOKReachesTheDataProxy()
        Started()
        Dim l_Sheet As Worksheet = g_ExcelApplication.ActiveSheet
        ' Two variables, one a row, as the command lays them out.
        For i = 1 To 6
            l_Sheet.Cells(1, 2 + i).Value = i
            l_Sheet.Cells(2, 2 + i).Value = i * i
        Next
        l_Sheet.Range("C1:H2").Select()
        Dim l_Spearman As Boolean
        Assert.Equal({"MessageBoxForm"}, Answering("RiskCommand_DataViewer", Sub(f) l_Spearman = Control(f, "OptionSpearmanRanks").Checked))
        Assert.True(l_Spearman)
        Dim l_Failure = Pressing("ButtonOK", Sub() UtilityCommands.ShowDataViewer())
        Assert.IsType(Of EntryPointNotFoundException)(l_Failure)
        Assert.Contains("MakeDataProxy", l_Failure.Message)
    End Sub

    ' The licence manager, from the menu and from the licence notification, opens on the refused licence; closed, the
    ' licence is unchanged: nothing else is shown and the ribbon is refreshed once.
    <Fact>
    Public Sub LicenceManagerClosedLeavesTheLicenceUnchanged()
        Started()
        Assert.Equal({"LicenseDisplayDialog"}, Shown("ApplicationCommand_LicenseManager"))
        Assert.Equal(1, Ribbon().Refreshes)
        Assert.Equal({"LicenseDisplayDialog"}, Shown("NotificationCommand.0"))
    End Sub

    ' The help menu's guides and web links (and the examples' online model library) each reach the browser with their
    ' address; this machine has no program to open an address, and that failure of the platform is what the user sees.
    <Fact>
    Public Sub HelpMenuCommandsHandTheirAddressesToTheBrowser()
        Started()
        Dim l_NoBrowser = Record(Sub() Process.Start(WebUtil.GetHTTP(GalvatorHTTP.GalvatorHomePage))).Message
        For Each c In {"ResourcesCommand_ShowHelp", "ResourcesCommand_ShowGettingStartedGuide", "ResourcesCommand_InstallationGuide",
                       "ResourcesCommand_ShowAutomationGuide", "ResourcesCommand_HomePage", "ResourcesCommand_CustomerCaseStudies",
                       "ResourcesCommand_TrainingAndEvents", "ResourcesCommand_KnowledgeBase", "RiskCommand_OnlineModelLibrary"}
            Assert.Equal(c & ": " & l_NoBrowser, c & ": " & Messages(c).Single().Split({vbLf}, StringSplitOptions.None).Last())
        Next
        ' The test help switch answers with the address of the help system it switched to (and is switched back after).
        Dim l_Test = g_Context.UseTestHelp
        Assert.StartsWith("The root path of the help system has been switched to " & If(l_Test, WebUtil.HELP_SYSTEM_ROOT_PRODUCTION, WebUtil.HELP_SYSTEM_ROOT_TEST),
                          Messages("ApplicationCommand_ToggleUseTestHelp").Single())
        Assert.StartsWith("The root path of the help system has been switched to " & If(l_Test, WebUtil.HELP_SYSTEM_ROOT_TEST, WebUtil.HELP_SYSTEM_ROOT_PRODUCTION),
                          Messages("ApplicationCommand_ToggleUseTestHelp").Single())
    End Sub

    ' Runs the command as the ribbon sends it, closing every window; gives the text of the messages shown (Mono's message
    ' box keeps it in its msgbox_text field).
    Private Shared Function Messages(p_Command As String) As List(Of String)
        Return Messages(Sub() Command.Execute(p_Command, CommandSource.Ribbon))
    End Function

    ' Runs p_Action (the user's click), closing every window but p_Open; gives the text of the messages shown.
    Private Shared Function Messages(p_Action As Action, Optional p_Open As Form = Nothing) As List(Of String)
        Dim l_Texts As New List(Of String)
        Using l_Timer As New Timer With {.Interval = 200}
            AddHandler l_Timer.Tick, Sub()
                                         For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible AndAlso x IsNot p_Open).ToList()
                                             Dim l_Field = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                                             l_Texts.Add(If(l_Field Is Nothing, f.GetType().Name, CStr(l_Field.GetValue(f))))
                                             f.Close()
                                         Next
                                     End Sub
            l_Timer.Start()
            p_Action()
        End Using
        Return l_Texts
    End Function

    ' A window the add-in shows modeless is owned by Excel's main window (the stand-in's hidden one).
    <Fact>
    Public Sub ChatbotWindowOpensOwnedByExcelsMainWindow()
        Started()
        Assert.Empty(Shown("CydavioCommand_AIChatbot"))
        Dim l_Window = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Single(Function(f) f.Visible AndAlso f.Text.EndsWith("AI Chatbot"))
        Assert.Equal(New IntPtr(g_ExcelApplication.Hwnd), l_Window.Owner.Handle)
        l_Window.Hide()
    End Sub

    ' The time-series batch fit fits every model to each selected series and writes its report in a new workbook: each
    ' series' name, range and best statistic, a detail sheet per series with each model's function (its parameters
    ' described by the distribution library, pdflib8), and the rank correlations of the series. The summary's function
    ' row is written into Excel by the DTOOLS8 XLL, which gets an Excel range its stand-in cannot serve: that row tells so.
    <Fact>
    Public Sub TimeSeriesBatchFitWritesTheReportOfEachSeriesAndTheirCorrelations()
        Started()
        Dim l_Sheet As Worksheet = g_ExcelApplication.ActiveSheet
        l_Sheet.Range("A1").Value = "Sales" : l_Sheet.Range("B1").Value = "Costs"
        For i = 2 To 61
            l_Sheet.Cells(i, 1).Value = 100 + 10 * Math.Sin(i) + i
            l_Sheet.Cells(i, 2).Value = 50 + 5 * Math.Cos(3 * i) - i / 2
        Next
        l_Sheet.Range("A1:B61").Select()
        Dim l_Books = g_ExcelApplication.Workbooks.Count
        ' The batch fit shows a progress window to prepare the data, then another to fit; how many of them a tick sees depends on the machine's speed.
        Assert.Equal({"SimpleProgressWindow"}, Answering("RiskCommand_TimeSeries_BatchFit", Sub(f) Return).Distinct())
        Assert.Equal(l_Books + 1, g_ExcelApplication.Workbooks.Count)
        ' The report's table (below its title rows), one column a series.
        Dim l_Table As Range = g_ExcelApplication.Workbooks(l_Books + 1).Worksheets.Cast(Of Worksheet)().Select(Function(w) w.UsedRange).Single(Function(r) CStr(r.Cells(1, 2).Value) = "Sales")
        Assert.Equal({"Name", "Costs"}, {CStr(l_Table.Cells(1, 1).Value), CStr(l_Table.Cells(1, 3).Value)})
        Assert.EndsWith("Sheet1!A2:A61", CStr(l_Table.Cells(2, 2).Value))
        Assert.Contains("SetArrayFormulaEnglishWVB", CStr(l_Table.Cells(3, 2).Value))
        ' Each series' detail sheet: every model's fitted function, its parameters described by the distribution library.
        Dim l_Detail As Range = CType(g_ExcelApplication.Workbooks(l_Books + 1).Worksheets("Sales"), Worksheet).UsedRange
        Assert.Equal("Function", CStr(l_Detail.Cells(2, 1).Value))
        Assert.StartsWith("RiskAR1(", CStr(l_Detail.Cells(2, 2).Value))
        Assert.StartsWith("RiskGARCH11(", CStr(l_Detail.Cells(2, 12).Value))
        Assert.IsType(Of Double)(l_Table.Cells(4, 3).Value)
        ' The correlation matrix: the series against each other, 1 on the diagonal.
        Dim l_Matrix As Range = l_Table.Find("Costs", l_Table.Cells(1, 3)).Offset(0, -2)
        Assert.Equal({"Sales", "Costs"}, {CStr(l_Matrix.Offset(0, 1).Value), CStr(l_Matrix.Offset(0, 2).Value)})
        Assert.Equal(1.0, l_Matrix.Offset(1, 1).Value)
        Assert.Equal(1.0, l_Matrix.Offset(2, 2).Value)
        Assert.InRange(CDbl(l_Matrix.Offset(2, 1).Value), -1.0, 1.0)
    End Sub

    Private Shared Function Ribbon() As RibbonVBA
        Return CType(GetType(Galvator.DT.XLUtil.RibbonController).GetField("m_VBAController", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(g_ExcelInterface.Ribbon), RibbonVBA)
    End Function

    ' Every failure is shown to the user, and Excel's alerts setting is given back.
    <Fact>
    Public Sub CommandsAreRefusedInR1C1NotationAndUnknownCommandsAreReported()
        Started()
        g_ExcelApplication.DisplayAlerts = True
        g_ExcelApplication.ReferenceStyle = XlReferenceStyle.xlR1C1
        Assert.Equal({"MessageBoxForm"}, Shown("RiskComboBox_Iterations.500"))
        Assert.NotEqual(500, g_Simulation.Settings.NumIterations)
        g_ExcelApplication.ReferenceStyle = XlReferenceStyle.xlA1
        Assert.Equal({"MessageBoxForm"}, Shown("RiskCommand_NoSuchCommand"))
        Assert.True(g_ExcelApplication.DisplayAlerts)
    End Sub

    ' A ribbon command needs an active worksheet; a command from elsewhere (the asynchronous callback) does not.
    <Fact>
    Public Sub RibbonCommandsNeedAWorksheetAndAScheduledCommandRunsOnceOnItsCallback()
        Started()
        Dim l_State = g_Context.SimulationSettings.CorrelationEnabledState
        g_ExcelApplication.ActiveWorkbook.Close(False)
        Assert.Equal({"MessageBoxForm"}, Shown("RiskCommand_DisableAllCorrelations"))
        Assert.Equal(l_State, g_Context.SimulationSettings.CorrelationEnabledState)
        ' The few that act on no sheet (the colour toggle) still run.
        Dim l_ColorCells = g_Context.Preferences.CellFormatting.Enabled
        Assert.Empty(Shown("RiskCommand_ColorCellsToggle"))
        Assert.NotEqual(l_ColorCells, g_Context.Preferences.CellFormatting.Enabled)
        Command.ScheduleAsynCommand("RiskCommand_DisableAllCorrelations")
        Dim l_Until = Now.AddSeconds(5)
        While g_Context.SimulationSettings.CorrelationEnabledState = l_State AndAlso Now < l_Until
            System.Windows.Forms.Application.DoEvents()
        End While
        Assert.NotEqual(l_State, g_Context.SimulationSettings.CorrelationEnabledState)
    End Sub

    ' The ribbon's enabled states follow the interface mode: editing the model only when idle or paused, starting also
    ' from a collapsed simulation, results only with results, swapping functions only while simulating. (The mode is
    ' set as SetUIMode sets it; its full Update first reads Excel's recalculation settings from the native engine.)
    <Fact>
    Public Sub RibbonEnablesCommandsByInterfaceMode()
        Started()
        Dim l_Names = {"RiskCommand_SimulationSettingsDialog", "RiskCommand_StartSimulation", "RiskMenu_Explore", "RiskCommand_SwapInFunctions", "RiskCommand_Reports_Multiple"}
        For Each m In {"StandardOperation:11001", "Simulating:00011", "CollapsedSimulation:01001", "Paused:11001"}
            GetType(ExcelInterface).GetField("m_UIMode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(g_ExcelInterface, [Enum].Parse(GetType(InterfaceMode), m.Split(":"c)(0)))
            g_ExcelInterface.Ribbon.Update()
            Assert.Equal(m, m.Split(":"c)(0) & ":" & String.Concat(l_Names.Select(Function(n) If(Ribbon().Enabled(n), "1", "0"))))
        Next
    End Sub

    <Fact>
    Public Sub GraphPreferencesOpenWithTheStoredPreferencesAndKeepAChange()
        Started()
        Dim l_Before = g_Context.Preferences.Graphing.BoxPlotDisplayOutliers
        Assert.Empty(Answering("RiskCommand_GraphPreferences", Sub(f)
                                                                  Assert.Equal(l_Before, Control(f, "DXCheckBoxplotDisplayOutliers").Checked)
                                                                  Control(f, "DXCheckBoxplotDisplayOutliers").Checked = Not l_Before
                                                              End Sub))
        Assert.Equal(Not l_Before, g_Context.Preferences.Graphing.BoxPlotDisplayOutliers)
    End Sub

    <Fact>
    Public Sub AboutDialogOpens()
        Started()
        Assert.Equal({"AboutDialog"}, Shown("ApplicationCommand_ShowAboutDialog"))
        Assert.Equal(1, Ribbon().Refreshes)
    End Sub

    ' The start goes as far as its first interface update, which reads Excel's recalculation settings from the native
    ' engine (RSKLIB8) by the engine's variables handle; only the loaded DTOOLS8 XLL gives that (Get_hVarsNet), and
    ' its stand-in has no engine. Through the ribbon the failure is shown to the user.
    <Fact>
    Public Sub SimulationStartStopsAtTheNativeEngine()
        Started()
        g_ExcelApplication.ActiveSheet.Range("A1").Formula = "=RiskNormal(10,1)"
        Assert.Contains("RiskContext.get_HVars", Record(Sub() g_Simulation.StartInternal()).StackTrace)
        Assert.Equal({"MessageBoxForm"}, Shown("RiskCommand_StartSimulation"))
    End Sub

    ' The ribbon's insert-function menus give each function's description as its item's tooltip: a distribution's domain
    ' and description from the string table, a time series' from the string table, a statistic's or an output's from the
    ' distribution library.
    <Fact>
    Public Sub InsertFunctionMenusDescribeEachFunctionInEnglish()
        Started()
        Dim l_Items = {RiskFunctions.Category.DistributionsFavorites, RiskFunctions.Category.StatisticsSimResult,
                       RiskFunctions.Category.OutputFunctions, RiskFunctions.Category.TimeSeriesAll}.ToDictionary(Function(c) c, Function(c) InsertFunctionMenu.ConstructMenu(c).RootItems.ToList())
        Dim l_Tip As Func(Of String, String) = Function(n) l_Items.Values.SelectMany(Function(i) i).First(Function(i) i.Caption = n).Tooltip
        Assert.Empty(l_Items.Values.SelectMany(Function(i) i).Where(Function(i) IsRawKey(i.Tooltip)).Select(Function(i) i.Caption))
        ' Statistics, outputs and time series all have one; distributions those the distribution library knows.
        Assert.Empty(l_Items.Where(Function(c) c.Key <> RiskFunctions.Category.DistributionsFavorites).SelectMany(Function(c) c.Value).Where(Function(i) String.IsNullOrWhiteSpace(i.Tooltip)).Select(Function(i) i.Caption))
        Assert.StartsWith("Continuous distribution, unbounded below and above" & vbCrLf & vbCrLf & "Normal (Gaussian) distribution", l_Tip("RiskNormal"))
        Assert.StartsWith("Discrete distribution, bounded below and above" & vbCrLf & vbCrLf & "Binomial distribution", l_Tip("RiskBinomial"))
        Assert.StartsWith("Returns the mean of a cell's simulated values", l_Tip("RiskMean"))
        Assert.StartsWith("Marks a cell as an output", l_Tip("RiskOutput"))
        Assert.StartsWith("Geometric Brownian motion", l_Tip("RiskGBM"))
    End Sub

    ' The cell context menu, the ribbon's fit menu and the dialogs the add-in's commands open (the simulation file's open
    ' dialog too) show English text: a key the string table lacks would show as "<key>" (a command without a
    ' tooltip key gets no tooltip), and no text only repeats its key.
    <Fact>
    Public Sub MenusAndCommandDialogsShowNoRawKey()
        Started()
        Dim l_IsRaw As Func(Of String, Boolean) = Function(t) System.Text.RegularExpressions.Regex.IsMatch(If(t, ""), "<[\w.@]+_[\w.@]*>") OrElse IsKeyEcho(t)
        Dim l_Items As Func(Of IEnumerable(Of GeneralizedMenuItem), IEnumerable(Of GeneralizedMenuItem)) = Nothing
        l_Items = Function(items) items.Concat(items.SelectMany(Function(i) l_Items(i.ChildItems)))
        Dim l_Raw As List(Of String) = l_Items(New RiskContextMenu().Menu.RootItems).SelectMany(Function(i) {i.Caption, i.Tooltip}).Where(l_IsRaw).ToList()
        l_Raw.AddRange(System.Xml.Linq.XElement.Parse(g_Application.GetRibbonDynamicMenu("RiskMenu_FitDistributions")).Descendants().SelectMany(Function(e) {CStr(e.Attribute("label")), CStr(e.Attribute("supertip"))}).Where(l_IsRaw))
        Dim l_Texts As Func(Of System.Windows.Forms.Control, IEnumerable(Of String)) = Nothing
        l_Texts = Function(c) {c.Text}.Concat(c.Controls.Cast(Of System.Windows.Forms.Control)().SelectMany(l_Texts))
        Using l_Timer As New Timer With {.Interval = 200}
            AddHandler l_Timer.Tick, Sub()
                                         For Each f In System.Windows.Forms.Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Visible).ToList()
                                             l_Raw.AddRange(l_Texts(f).Where(l_IsRaw))
                                             f.Close()
                                         Next
                                     End Sub
            l_Timer.Start()
            For Each c In {"RiskCommand_WhatIfAnalysis_DisplaySettingsDialog", "RiskCommand_FitManager", "RiskCommand_TimeSeries_Fit",
                           "RiskCommand_AdvancedSensitivityAnalysis", "RiskCommand_SRA_Settings", "RiskCommand_RiskOpt.ModelDefinition",
                           "RiskCommand_RiskOpt.Settings", "ApplicationCommand_ShowWelcomeScreen", "RiskCommand_FileOpen"}
                Command.Execute(c, CommandSource.Ribbon)
            Next
        End Using
        Assert.Empty(l_Raw)
    End Sub

    ' The @RISK menu as the ribbon asks for it: its product management section, and in its DecisionTools submenu one item per
    ' add-in of the suite, enabled where its launcher is in the installer's Main Directory (System folder) and checked where
    ' its workbook is loaded (Risk.xlam, this add-in). Loading one that is not installed, or this one, is refused with the
    ' code's message.
    <Fact>
    Public Sub AtRiskMenuListsTheSuitesAddinsByTheirLaunchers()
        Dim l_Main = IO.Directory.CreateDirectory(IO.Path.Combine(IO.Path.GetTempPath(), "risk-main-" & Guid.NewGuid().ToString("N"))).FullName
        IO.Directory.CreateDirectory(IO.Path.Combine(l_Main, "System"))
        For Each l_Launcher In {"Galvator.Risk.Launcher.exe", "Galvator.StatTools.Launcher.exe"}
            IO.File.WriteAllText(IO.Path.Combine(l_Main, "System", l_Launcher), "")
        Next
        Microsoft.Win32.Registry.SetValue("HKEY_LOCAL_MACHINE\Software\Wow6432Node\Galvator", "Main Directory", l_Main)
        Started()
        Dim l_Menu = System.Xml.Linq.XElement.Parse(g_Application.GetRibbonDynamicMenu("RiskMenu_AtRisk"))
        Dim l_Items = l_Menu.Descendants().Where(Function(e) e.Attribute("label") IsNot Nothing).ToList()
        Assert.Superset({"ApplicationCommand_LicenseManager", "ApplicationCommand_CheckForSoftwareUpdates", "ApplicationCommand_UsageReporting",
                         "ApplicationCommand_UnloadAddIn"}.ToHashSet(), l_Items.Select(Function(e) CStr(e.Attribute("id"))).ToHashSet())
        Assert.Empty(l_Items.SelectMany(Function(e) {CStr(e.Attribute("label")), CStr(e.Attribute("supertip"))}).Where(AddressOf ShowsKey))
        Dim l_DecisionTools = l_Menu.Descendants().Single(Function(e) CStr(e.Attribute("id")) = "ApplicationMenu_DecisionTools").Elements().ToList()
        Assert.Equal({"@RISK toggleButton true", "Evolver button false", "NeuralTools button false", "PrecisionTree button false", "StatTools button true"},
                     l_DecisionTools.Select(Function(e) $"{CStr(e.Attribute("label"))} {e.Name.LocalName} {CStr(e.Attribute("enabled"))}"))
        Assert.Equal({"Addin not available."}, Messages(CStr(l_DecisionTools(3).Attribute("id"))))
        Assert.Equal({"Addin already loaded."}, Messages(CStr(l_DecisionTools(0).Attribute("id"))))
        IO.Directory.Delete(l_Main, True)
    End Sub

    ' A run that stops at the native engine leaves no runner behind, so the live-window updates between runs reach none.
    <Fact>
    Public Sub AFailedRunLeavesNoRunnerBehind()
        Started()
        g_ExcelApplication.ActiveSheet.Range("A1").Formula = "=RiskNormal(10,1)"
        Dim l_Runner = GetType(Simulation).GetField("m_Runner", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        Assert.NotNull(Record(Sub() g_Simulation.StartInternal()))
        Assert.Null(l_Runner.GetValue(g_Simulation))
        Assert.NotNull(Record(Sub() g_Simulation.StartAdvancedToolsSimulation({"Sim1"}, CollectDistributionSamples.All, Nothing, "Test")))
        Assert.Null(l_Runner.GetValue(g_Simulation))
    End Sub

    ' Unprotecting by name, as the schedule add-in asks: a sheet whose password is not known stays protected and is
    ' reported so (alerts off, nobody is asked); a workbook that is not protected may be changed.
    <Fact>
    Public Sub UnprotectingByNameReportsWhetherTheSheetOrWorkbookMayBeChanged()
        Started()
        Dim l_Sheet = CType(g_ExcelApplication.ActiveSheet, Worksheet)
        Dim l_Book = CType(l_Sheet.Parent, Workbook).Name
        l_Sheet.Protect("secret")
        g_Context.DisplayAlerts = False
        Assert.False(New Interop().UnprotectSheet(l_Book, l_Sheet.Name))
        Assert.True(l_Sheet.ProtectContents)
        Assert.True(New Interop().UnprotectWorkbook(l_Book))
    End Sub

    ' The host's update of linked fits (alerts off): a link to a fit the workbook lacks is kept, and Excel redraws again after.
    <Fact>
    Public Sub UpdatingLinkedFitsLeavesExcelRedrawing()
        Started()
        g_Context.DisplayAlerts = False
        Dim l_Links(6, 1) As String
        l_Links(1, 1) = "Sheet1!$A$1" : l_Links(2, 1) = """Fit1""" : l_Links(3, 1) = """Best""" : l_Links(4, 1) = "" : l_Links(5, 1) = "RiskNormal(10,1)"
        Dim l_Info As Object = l_Links
        Assert.True(New Interop().UpdateLinkedFits(l_Info))
        Assert.Equal("F", l_Links(6, 1))
        Assert.True(g_ExcelApplication.ScreenUpdating)
    End Sub

End Class
