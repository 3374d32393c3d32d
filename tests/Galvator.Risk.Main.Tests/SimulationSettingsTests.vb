''' <summary>Simulation settings kept in a model workbook as defined names, as the Risk manager saves and reloads them.</summary>
Public Class SimulationSettingsTests

    <Fact>
    Public Sub SettingsSavedInAWorkbookAreReadBackAndCleared()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        ' WorkbookContainsSettings gives 0 for a new workbook. It gives 8 after saving with one
        ' changed value and 0 again after clearing.
        Assert.Equal(0, SimulationSettings.WorkbookContainsSettings(l_Context, l_Workbook))

        Dim l_Settings As New SimulationSettings(l_Context)
        l_Settings.NumIterations = 500
        l_Settings.SaveToWorkbook(l_Workbook, True)
        Assert.Equal(8, SimulationSettings.WorkbookContainsSettings(l_Context, l_Workbook))
        ' The (context, workbook) constructor reads the 500 iterations back from the workbook's
        ' names.
        Assert.Equal(500, New SimulationSettings(l_Context, l_Workbook).NumIterations)

        SimulationSettings.ClearSettingsFromWorkbook(l_Workbook)
        Assert.Equal(0, SimulationSettings.WorkbookContainsSettings(l_Context, l_Workbook))
    End Sub

    <Fact>
    Public Sub UnchangedDefaultsAreNotWrittenToAWorkbook()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Settings As New SimulationSettings(l_Context)
        ' Saving settings left at their defaults keeps WorkbookContainsSettings at 0. A Nothing
        ' workbook throws ArgumentNullException.
        l_Settings.SaveToWorkbook(l_Workbook, True)
        Assert.Equal(0, SimulationSettings.WorkbookContainsSettings(l_Context, l_Workbook))
        Assert.Throws(Of ArgumentNullException)(Sub() l_Settings.SaveToWorkbook(Nothing, False))
    End Sub

    <Fact>
    Public Sub AutomaticIterationsForceOneSimulationWithConvergenceTesting()
        Dim l_Settings As New SimulationSettings(NewRiskContext())
        ' NumSimulations is set to 3 first so that its reset to 1 is visible. Automatic iterations
        ' also turn convergence testing on, a fixed 100 turns it off, and 0 throws
        ' ArgumentOutOfRangeException.
        l_Settings.NumSimulations = 3
        l_Settings.NumIterations = SimulationSettings.AUTO_NUM_ITERATIONS
        Assert.Equal(1, l_Settings.NumSimulations)
        Assert.True(l_Settings.ConvergenceTestingEnabled)
        l_Settings.NumIterations = 100
        Assert.False(l_Settings.ConvergenceTestingEnabled)
        Assert.Throws(Of ArgumentOutOfRangeException)(Sub() l_Settings.NumIterations = 0)
    End Sub

End Class
