''' <summary>Advanced analyses prepared over a model workbook, as the analysis commands start them.</summary>
Public Class AdvancedAnalysisTests

    ' A percent change with no base given steps the cell's own value: 200 -10%, +0%, +10%.
    <Fact>
    Public Sub PercentChangeWithoutABaseStepsTheCellValue()
        Dim l_Context As RiskContext = NewRiskContext()
        l_Context.SimulationSettings = New SimulationSettings(l_Context)
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Cell = l_Workbook.Worksheets(1).Range("B2")
        l_Cell.Value2 = 200
        Dim l_Group As New AdvSensitivityAnalysisSetup.InputGroup(l_Context) With {
            .Ranges = {l_Cell},
            .InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput,
            .VariationMethod = AdvSensitivityAnalysisSetup.VariationMethodEnum.PercentChangeFromBaseValue,
            .VariationMinimum = -0.1, .VariationMaximum = 0.1, .NumSteps = 3, .ValuesAreDates = False}
        l_Group.SingleInputs.Add(New AdvSensitivityAnalysisSetup.AnalysisInput With {.Cell = l_Cell, .Enabled = True})
        Dim l_Setup As New AdvSensitivityAnalysisSetup(l_Context) With {
            .CellToMonitor = l_Workbook.Worksheets(1).Range("B3"),
            .IncludedReports = AdvSensitivityAnalysisSetup.ReportType.NoReports}
        l_Setup.Inputs.Add(l_Group)

        Dim l_Analysis As New AdvSensitivityAnalysis(l_Context, l_Setup, True)
        Assert.True(l_Analysis.ValidateAndPrepare(False))
        ' The test values go to column A of the scratch workbook, the last one opened.
        Dim l_Scratch = l_Context.ExcelApplication.Workbooks(l_Context.ExcelApplication.Workbooks.Count).Worksheets(1)
        Assert.Equal({180.0, 200.0, 220.0}, {1, 2, 3}.Select(Function(r) Math.Round(CDbl(l_Scratch.Range("A" & r).Value2), 9)).ToArray())
        l_Analysis.CleanUp()
    End Sub

End Class
