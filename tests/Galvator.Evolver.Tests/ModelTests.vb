Imports Microsoft.Office.Interop

''' <summary>
''' Checks that model settings and preferences outlive the objects that set them. Values written
''' through a workbook's OptimizerModel are read back by a new OptModelInWorkbook over the same
''' workbook's hidden sheet. Settings saved as user defaults reach the next OptModelInMemory created
''' with OptimizerDefaultsType.User but not one created with Factory. Preferences persisted on a
''' context are seen by the next Preferences instance, and a reset takes them back to their
''' defaults.
''' </summary>
Public Class ModelTests

    <Fact>
    Public Sub ModelIsKeptInTheWorkbooksHiddenSheet()
        Dim l_Context = NewContext()
        Dim l_Workbook = NewUserWorkbook(l_Context)
        Dim l_Sheet As Excel.Worksheet = l_Workbook.Worksheets(1)
        ' No save call follows these setters, so writing them is what stores the values in the
        ' hidden sheet.
        Dim l_Model = l_Context.KnownWorkbooks(l_Workbook).OptimizerModel
        l_Model.Goal.CellToOptimize = l_Sheet.Range("B2")
        l_Model.Goal.GoalType = OptimizerGoalType.TargetValue
        l_Model.Goal.TargetValue = 42
        l_Model.OptimizationSettings.Engine.GAPopulationSize = 75

        ' A new object over the same workbook holds no in-memory state, so every asserted value
        ' must come from the hidden sheet.
        Dim l_Reopened As New OptModelInWorkbook(l_Context, l_Workbook)
        Assert.True(l_Reopened.HiddenSheetExists)
        Assert.Equal("$B$2", l_Reopened.Goal.CellToOptimize.Address)
        Assert.Equal(OptimizerGoalType.TargetValue, l_Reopened.Goal.GoalType)
        Assert.Equal(42.0, l_Reopened.Goal.TargetValue)
        Assert.Equal(75, l_Reopened.OptimizationSettings.Engine.GAPopulationSize)
    End Sub

    <Fact>
    Public Sub SettingsSavedAsDefaultsReachTheNextNewModel()
        Dim l_Context = NewContext()
        Dim l_Workbook = NewUserWorkbook(l_Context)
        Dim l_Model As New OptModelInMemory(l_Context, l_Workbook, True)
        l_Model.OptimizationSettings.Engine.GAPopulationSize = 123
        l_Model.OptimizationSettings.Runtime.TrialCount = 4567
        ' Stores the two changed settings as the user defaults.
        l_Model.SaveAsUserDefaults()

        Dim l_Next As New OptModelInMemory(l_Context, l_Workbook, True, OptimizerDefaultsType.User)
        Assert.Equal(123, l_Next.OptimizationSettings.Engine.GAPopulationSize)
        Assert.Equal(4567.0, l_Next.OptimizationSettings.Runtime.TrialCount)
        Dim l_Factory As New OptModelInMemory(l_Context, l_Workbook, True, OptimizerDefaultsType.Factory)
        ' Factory defaults ignore the saved user defaults; the assert only checks that 123 was not
        ' picked up, not the exact factory value.
        Assert.NotEqual(123, l_Factory.OptimizationSettings.Engine.GAPopulationSize)
    End Sub

    <Fact>
    Public Sub PreferencesArePersistedForTheNextSession()
        Dim l_Context = NewContext()
        l_Context.Preferences.WindowDefaultSize = WindowSize.Large
        l_Context.Preferences.ShowWelcomeScreenAtStartup = False
        l_Context.Preferences.PersistChanges(True)

        ' A new Preferences instance on the same context has to read the values persisted above.
        Dim l_Next As New Preferences(l_Context)
        Assert.Equal(WindowSize.Large, l_Next.WindowDefaultSize)
        Assert.False(l_Next.ShowWelcomeScreenAtStartup)
        l_Next.Reset(True)
        ' Reset(True) puts the default of Medium in place for any later instance as well.
        Assert.Equal(WindowSize.Medium, New Preferences(l_Context).WindowDefaultSize)
    End Sub

    ' The first settings read on a workbook makes its hidden sheet with the defaults in it.
    <Fact>
    Public Sub NewHiddenSheetHoldsTheDefaultSettings()
        Dim l_Context = NewContext()
        Dim l_Model As New OptModelInWorkbook(l_Context, NewUserWorkbook(l_Context))
        ' Constructing the model does not create the hidden sheet, so this check must come before
        ' the settings are read.
        Assert.False(l_Model.HiddenSheetExists)
        Assert.True(l_Model.OptimizationSettings.Runtime.ProgressStoppingCondition)
        Assert.Equal(20000.0, l_Model.OptimizationSettings.Runtime.ProgressTrialCount)
        Assert.True(l_Model.HiddenSheetExists)
    End Sub

End Class
