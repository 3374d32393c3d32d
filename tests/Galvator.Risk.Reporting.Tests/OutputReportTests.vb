''' <summary>The multiple-sections report (the automatic report after a simulation) rendered to a PDF file.</summary>
Public Class OutputReportTests

    <Fact>
    Public Sub ReportWithNothingToShowIsAWarningsPageInPdf()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Model = l_Context.ExcelApplication.Workbooks.Add()
        l_Context.SimulationSettings = New SimulationSettings(l_Context, l_Model)
        ' Output graphs are asked for, but the model has no outputs selected.
        Dim l_Setup As New ReportSetup(l_Context, "Automatic report", ReportType.MultipleV8, l_Model) With {
            .MultiOutputReports = True, .MultiInputReports = False, .MultiSummaryOutputResults = False, .MultiDetailedStatistics = False,
            .MultiSensitivities = False, .MultiScenarios = False, .MultiSimulationData = False, .ReportDestination = ReportDestinationType.PDF}
        Dim l_Report = Utilities.MakeMultipleReport(New DXOutputReport(l_Setup, l_Context), l_Setup, Nothing, l_Context, Nothing)

        ' The warnings page names the report that could not be made.
        Dim l_Texts = l_Report.DevExReport.Pages.SelectMany(Function(p) p.Cells).Select(Function(c) c.Text).ToList()
        Assert.Contains(Utilities.GetHeaderLabelForReportType(ReportType.OutputsV8, l_Setup), l_Texts)
        Dim l_Pdf = Path.Combine(Path.GetTempPath(), "risk-reporting-warnings.pdf")
        l_Report.ExportReportToPDF(l_Context, l_Report.DevExReport, l_Pdf)
        Assert.Equal("%PDF", File.ReadAllText(l_Pdf).Substring(0, 4))
    End Sub

    ''' <summary>An exported statistic keeps the report text's decimals in each section of its cell's Excel format.</summary>
    <Fact>
    Public Sub ExcelFormatOfAStatisticTakesTheDecimalsItsTextShows()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Model = l_Context.ExcelApplication.Workbooks.Add()
        l_Context.SimulationSettings = New SimulationSettings(l_Context, l_Model)
        Dim l_Report As New DXOutputReport(New ReportSetup(l_Context, "Outputs", ReportType.OutputsV8, l_Model), l_Context)
        Dim l_Formatter As New DistributionNumberFormatter(l_Context, 10)
        ' 42.5 shows three decimals; a whole 42 shows none, so no point is added.
        Assert.Equal("#,##0.000;(#,##0.000)", l_Report.XLFormatStringBasedOnStatistics(DistributionStatistic.Mean, l_Formatter, 42.5, "#,##0;(#,##0)"))
        Assert.Equal("#,##0;(#,##0)", l_Report.XLFormatStringBasedOnStatistics(DistributionStatistic.Mean, l_Formatter, 42, "#,##0;(#,##0)"))
    End Sub

End Class
