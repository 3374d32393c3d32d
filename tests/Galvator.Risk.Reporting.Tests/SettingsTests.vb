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
        ' Writes the choices into l_Model, which needs the CONCATENATE template that
        ' NewRiskContext puts in the add-in workbook.
        Settings.SaveReportSettings(l_Context, l_Saved, l_Model)

        ' MultiScenarios starts True here, so reading False back shows that it came from the
        ' workbook and not from this setup.
        Dim l_Read As New ReportSetup(l_Context, "Read", ReportType.MultipleV8, l_Model) With {.MultiScenarios = True}
        Settings.GetReportSettings(l_Context, l_Read, l_Model)
        ' MultiSimulationData was True on the saved setup and is left unset on l_Read, so reading
        ' True shows it was loaded.
        Assert.True(l_Read.MultiSimulationData)
        Assert.False(l_Read.MultiScenarios)
        Assert.Equal(ReportScenariosSubType.ScenariosScatters, l_Read.SubTypeScenarios)
        ' A sensitivity table with its graph needs the Advanced licence, which is not held here.
        Assert.Equal(ReportSensitivitiesSubType.Sensitivity, l_Read.SubTypeSensitivities)
    End Sub

    <Fact>
    Public Sub ChoicesComeBackFromTheGivenWorkbookWhileAnotherIsActive()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Model = l_Context.ExcelApplication.Workbooks.Add()
        l_Context.SimulationSettings = New SimulationSettings(l_Context, l_Model)
        ' Each saved value differs from the one l_Read starts with below, so each assertion can
        ' tell a loaded value from a kept one.
        Dim l_Saved As New ReportSetup(l_Context, "Saved", ReportType.MultipleV8, l_Model) With {
            .ReportDestination = ReportDestinationType.PDF, .MultiScenarios = False,
            .TimeSeries_InnerBandStatistic = SummaryGraphRange.P10P90}
        Settings.SaveReportSettings(l_Context, l_Saved, l_Model)
        ' The user opens another workbook, which becomes the active one.
        l_Context.ExcelApplication.Workbooks.Add()

        Dim l_Read As New ReportSetup(l_Context, "Read", ReportType.MultipleV8, l_Model) With {
            .ReportDestination = ReportDestinationType.Excel, .MultiScenarios = True,
            .TimeSeries_InnerBandStatistic = SummaryGraphRange.P25P75}
        ' l_Model is passed in while the second workbook is active, so the settings must be read
        ' from the given workbook rather than the active one.
        Settings.GetReportSettings(l_Context, l_Read, l_Model)
        Assert.Equal(ReportDestinationType.PDF, l_Read.ReportDestination)
        Assert.False(l_Read.MultiScenarios)
        Assert.Equal(SummaryGraphRange.P10P90, l_Read.TimeSeries_InnerBandStatistic)
    End Sub

End Class
