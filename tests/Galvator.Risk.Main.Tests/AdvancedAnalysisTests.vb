''' <summary>Advanced analyses prepared over a model workbook, as the analysis commands start them.</summary>
Public Class AdvancedAnalysisTests

    ' A percent change with no base given steps the cell's own value: 200 -10%, +0%, +10%.
    <Fact>
    Public Sub PercentChangeWithoutABaseStepsTheCellValue()
        Dim l_Context As RiskContext = NewRiskContext()
        l_Context.SimulationSettings = New SimulationSettings(l_Context)
        Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
        Dim l_Setup = PercentChangeSetup(l_Context, l_Workbook)
        l_Setup.IncludedReports = AdvSensitivityAnalysisSetup.ReportType.NoReports

        Dim l_Analysis As New AdvSensitivityAnalysis(l_Context, l_Setup, True)
        Assert.True(l_Analysis.ValidateAndPrepare(False))
        ' The test values go to column A of the scratch workbook, the last one opened.
        Dim l_Scratch = l_Context.ExcelApplication.Workbooks(l_Context.ExcelApplication.Workbooks.Count).Worksheets(1)
        Assert.Equal({180.0, 200.0, 220.0}, {1, 2, 3}.Select(Function(r) Math.Round(CDbl(l_Scratch.Range("A" & r).Value2), 9)).ToArray())
        l_Analysis.CleanUp()
    End Sub

    ' Reports into a structure-protected active workbook are refused before anything is changed;
    ' a new report workbook does not care whether the active one is protected.
    <Fact>
    Public Sub ProtectedActiveWorkbookRefusesOnlyReportsIntoIt()
        For Each l_Destination In {Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook, Galvator.DT.Reporting.ReportExcelWorkbookType.NewWorkbook}
            Dim l_Context As RiskContext = NewRiskContext()
            l_Context.SimulationSettings = New SimulationSettings(l_Context)
            Dim l_Workbook = l_Context.ExcelApplication.Workbooks.Add()
            Dim l_Setup = PercentChangeSetup(l_Context, l_Workbook)
            l_Setup.IncludedReports = AdvSensitivityAnalysisSetup.ReportType.SummaryReport
            l_Setup.ReportDestination = l_Destination
            l_Workbook.Protect([Structure]:=True)
            Assert.Same(l_Workbook, l_Context.ExcelApplication.ActiveWorkbook)

            Dim l_Analysis As New AdvSensitivityAnalysis(l_Context, l_Setup, True)
            Try
                If l_Destination = Galvator.DT.Reporting.ReportExcelWorkbookType.ActiveWorkbook Then
                    Assert.Throws(Of PalDisplayableException)(Function() l_Analysis.ValidateAndPrepare(False))
                    Assert.Equal(200.0, CDbl(l_Workbook.Worksheets(1).Range("B2").Value2))
                Else
                    Assert.True(l_Analysis.ValidateAndPrepare(False))
                End If
            Finally
                l_Analysis.CleanUp()
            End Try
        Next
    End Sub

    ' B2 = 200 varied -10% to +10% in three steps, B3 monitored.
    Private Shared Function PercentChangeSetup(p_Context As RiskContext, p_Workbook As Object) As AdvSensitivityAnalysisSetup
        Dim l_Cell = p_Workbook.Worksheets(1).Range("B2")
        l_Cell.Value2 = 200
        Dim l_Group As New AdvSensitivityAnalysisSetup.InputGroup(p_Context) With {
            .Ranges = {l_Cell},
            .InputType = AdvSensitivityAnalysisSetup.InputTypeEnum.CellBasedInput,
            .VariationMethod = AdvSensitivityAnalysisSetup.VariationMethodEnum.PercentChangeFromBaseValue,
            .VariationMinimum = -0.1, .VariationMaximum = 0.1, .NumSteps = 3, .ValuesAreDates = False}
        l_Group.SingleInputs.Add(New AdvSensitivityAnalysisSetup.AnalysisInput With {.Cell = l_Cell, .Enabled = True})
        Dim l_Setup As New AdvSensitivityAnalysisSetup(p_Context) With {.CellToMonitor = p_Workbook.Worksheets(1).Range("B3")}
        l_Setup.Inputs.Add(l_Group)
        Return l_Setup
    End Function

End Class
