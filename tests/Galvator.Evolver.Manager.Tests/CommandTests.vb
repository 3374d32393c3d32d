Imports Microsoft.Office.Interop

''' <summary>Commands as the ribbon sends them, through the dispatcher, over a context with a licence checked out.</summary>
Public Class CommandTests
    Inherits StartedAddin

    ' B1 = A1 * 2, C1 = A1 + 1; a model stored before: A1 adjusted in 0..10, B1 maximized.
    Friend Shared Function StoredModel() As Excel.Worksheet
        Dim l_Sheet As Excel.Worksheet = g_ExcelApplication.ActiveSheet
        l_Sheet.Range("A1").Value = 1
        l_Sheet.Range("B1").Formula = "=A1*2"
        l_Sheet.Range("C1").Formula = "=A1+1"
        Dim l_Model = g_Context.KnownWorkbooks(g_ExcelApplication.ActiveWorkbook).OptimizerModel
        l_Model.AdjustableCellGroups.Add(OptimizerSolvingMethod.Recipe).AdjustableCellRanges.Add(l_Sheet.Range("A1"), 0, Nothing, 10, Nothing)
        l_Model.Goal.CellToOptimize = l_Sheet.Range("B1")
        Return l_Sheet
    End Function

    <Fact>
    Public Sub ModelDialogShowsTheWorkbooksModelAndStoresWhatTheUserChanges()
        Started()
        StoredModel()
        Dim l_GoalShown As String = Nothing
        Assert.Empty(Answering("EvolverCommand_Model", Sub(f)
                                                           l_GoalShown = Control(f, "ExcelTextCellToOptimize").Text
                                                           Control(f, "ExcelTextCellToOptimize").Text = "C1"
                                                           Control(f, "PalComboGoalType").SelectedIndex = 1
                                                       End Sub))
        Assert.Equal("=Sheet1!B1", l_GoalShown)
        ' Read back from the workbook's hidden sheet: the user's goal, and the adjustable cells kept.
        Dim l_Read As New OptModelInWorkbook(g_Context, g_ExcelApplication.ActiveWorkbook)
        Assert.Equal("$C$1", l_Read.Goal.CellToOptimize.Address)
        Assert.Equal(OptimizerGoalType.Minimize, l_Read.Goal.GoalType)
        Assert.Equal(1, l_Read.AdjustableCellGroups.CountAdjustableCells(False))
    End Sub

    <Fact>
    Public Sub SettingsDialogStoresAChangedSettingInTheWorkbook()
        Started()
        StoredModel()
        Assert.Empty(Answering("EvolverCommand_Settings", Sub(f)
                                                              Control(f, "PalTLPCheckTrials").Checked = True
                                                              Control(f, "PalTextEditTrialsCount").Text = "1234"
                                                              ' A new model's seed is the automatic one (item 0), which OK keeps.
                                                              Assert.Equal(0, Control(f, "PalComboEditRandomInitialSeed").SelectedIndex)
                                                          End Sub))
        Dim l_Settings = New OptModelInWorkbook(g_Context, g_ExcelApplication.ActiveWorkbook).OptimizationSettings
        Assert.True(l_Settings.Runtime.TrialCountStoppingCondition)
        Assert.Equal(1234.0, l_Settings.Runtime.TrialCount)
        Assert.True(l_Settings.Engine.RandomNumberSeedIsAuto)
    End Sub

    <Fact>
    Public Sub CommandsNeedA1ReferencesAndAnActiveWorksheet()
        Dim l_Context = Started()
        g_ExcelApplication.ReferenceStyle = Excel.XlReferenceStyle.xlR1C1
        Command.Execute("EvolverCommand_Model", CommandSource.Ribbon)
        Assert.IsType(Of InvalidOperationException)(l_Context.Shown.Last())
        g_ExcelApplication.ReferenceStyle = Excel.XlReferenceStyle.xlA1
        ' With no workbook of the user's open, the model needs a worksheet; the preferences do not, and open.
        g_ExcelApplication.ActiveWorkbook.Close(False)
        Command.Execute("EvolverCommand_Model.QL", CommandSource.Ribbon)
        Assert.Equal("This action requires an active worksheet.", l_Context.Shown.Last().Message)
        Dim l_Shown As New List(Of String)
        Assert.Null(ClosingWindows(Sub() Command.Execute("EvolverCommand_GeneralPreferences", CommandSource.Ribbon), l_Shown))
        Assert.Equal({"GeneralPreferencesDialog"}, l_Shown)
        Assert.Equal(2, l_Context.Shown.Count)
        ' Excel's alerts are given back as they were, also after a failure.
        Assert.True(g_ExcelApplication.DisplayAlerts)
    End Sub

    ' The help menu as Risk's: each guide and web link reaches the browser with its address, and this machine's failure to
    ' open one is what is shown. The code holds no address for the Evolver getting started guide: that one is refused.
    <Fact>
    Public Sub HelpMenuCommandsHandTheirAddressesToTheBrowser()
        Dim l_Context = Started()
        Dim l_NoBrowser = Record.Exception(Sub() Process.Start(WebUtil.GetHTTP(GalvatorHTTP.GalvatorHomePage))).GetType()
        For Each c In {"ResourcesCommand_ShowHelp", "ResourcesCommand_InstallationGuide", "ResourcesCommand_ShowAutomationGuide", "ResourcesCommand_HomePage",
                       "ResourcesCommand_CustomerCaseStudies", "ResourcesCommand_OnDemandWebinars", "ResourcesCommand_VideoLibrary",
                       "ResourcesCommand_KnowledgeBase", "EvolverCommand_OnlineModelLibrary"}
            Dim l_Before = l_Context.Shown.Count
            Command.Execute(c, CommandSource.Ribbon)
            Assert.Equal(c & ": " & l_NoBrowser.Name, c & ": " & l_Context.Shown(l_Before).GetType().Name)
        Next
        Dim l_Count = l_Context.Shown.Count
        Command.Execute("ResourcesCommand_ShowGettingStartedGuide", CommandSource.Ribbon)
        Assert.IsType(Of ArgumentOutOfRangeException)(l_Context.Shown(l_Count))
    End Sub

    <Fact>
    Public Sub ValuesOfAClosedOptimizedWorkbookCannotBeRestored()
        Started()
        Dim l_Workbook = g_ExcelApplication.ActiveWorkbook
        g_Context.OptRunInfo.ModelInWorkbook = g_Context.KnownWorkbooks(l_Workbook).OptimizerModel
        Assert.True(g_Application.CheckIfValuesCanBeRestored(True))
        l_Workbook.Close(False)
        Assert.False(g_Application.CheckIfValuesCanBeRestored(True))
    End Sub

End Class
