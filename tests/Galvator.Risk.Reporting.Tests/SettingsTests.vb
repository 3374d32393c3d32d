''' <summary>Report choices kept in the model workbook between sessions, as the report dialogs save and load them.</summary>
Public Class SettingsTests

    <Fact>
    Public Sub ChoicesComeBackFromTheWorkbookAndUnlicensedGraphsFallBackToTables()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Model = l_Context.ExcelApplication.Workbooks.Add()
        l_Context.SimulationSettings = New SimulationSettings(l_Context, l_Model)
        Dim l_Saved As New ReportSetup(l_Context, "Saved", ReportType.MultipleV8, l_Model) With {
            .MultiSimulationData = True, .MultiScenarios = False,
            .SubTypeScenarios = ReportScenariosSubType.ScenariosScatters,
            .SubTypeSensitivities = ReportSensitivitiesSubType.SensitivityAndGraph}
        Settings.SaveReportSettings(l_Context, l_Saved, l_Model)

        Dim l_Read As New ReportSetup(l_Context, "Read", ReportType.MultipleV8, l_Model) With {.MultiScenarios = True}
        Settings.GetReportSettings(l_Context, l_Read, l_Model)
        Assert.True(l_Read.MultiSimulationData)
        Assert.False(l_Read.MultiScenarios)
        Assert.Equal(ReportScenariosSubType.ScenariosScatters, l_Read.SubTypeScenarios)
        ' A sensitivity table with its graph needs the Advanced licence, which is not held here.
        Assert.Equal(ReportSensitivitiesSubType.Sensitivity, l_Read.SubTypeSensitivities)
    End Sub

End Class
