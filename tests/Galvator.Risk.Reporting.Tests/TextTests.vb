Imports System.Windows.Forms

''' <summary>The report setup window and a report's pages show English text: a key the string table lacks would show as "&lt;key&gt;",
''' and none only repeats its key (a table's caption reading "Table caption").</summary>
Public Class TextTests

    <Fact>
    Public Sub SetupDialogAndAutomaticReportPagesShowNoRawKey()
        Dim l_Context As RiskContext = NewRiskContext()
        Dim l_Model = l_Context.ExcelApplication.Workbooks.Add()
        l_Context.SimulationSettings = New SimulationSettings(l_Context, l_Model)
        Dim l_Raw As New List(Of String)
        Using l_Dialog As New ReportsSetupDialog(Nothing, l_Context, False)
            l_Dialog.SetDialogState(New ReportSetup(l_Context, "Outputs", ReportType.OutputsV8, l_Model) With {.ReportDestination = ReportDestinationType.PDF})
            l_Dialog.Show()
            Application.DoEvents()
            l_Raw.AddRange(RawKeys(l_Dialog))
            l_Dialog.Close()
        End Using
        ' The automatic report with nothing to show: its page header and warnings page.
        Dim l_Setup As New ReportSetup(l_Context, "Automatic report", ReportType.MultipleV8, l_Model) With {
            .MultiOutputReports = True, .MultiInputReports = False, .MultiSummaryOutputResults = False, .MultiDetailedStatistics = False,
            .MultiSensitivities = False, .MultiScenarios = False, .MultiSimulationData = False, .ReportDestination = ReportDestinationType.PDF}
        Dim l_Report = Utilities.MakeMultipleReport(New DXOutputReport(l_Setup, l_Context), l_Setup, Nothing, l_Context, Nothing)
        l_Raw.AddRange(l_Report.DevExReport.Pages.SelectMany(Function(p) p.Cells).Select(Function(c) c.Text).Where(AddressOf ShowsKey))
        Assert.Empty(l_Raw)
    End Sub

End Class
