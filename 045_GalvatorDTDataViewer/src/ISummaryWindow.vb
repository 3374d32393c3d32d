Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting

''' <summary>
''' What a product's controller sees of the data viewer's summary window: its requests go out as events, and the
''' controller answers with GenerateSummaryViewReport.
''' </summary>
Public Interface ISummaryWindow

    ''' <summary>The user set the table columns as the application defaults.</summary>
    Event PersistDefaultSettings(ByVal p_SettingsBlob As String)
    ''' <summary>The window asks for the stored application defaults; the handler fills p_SettingsBlob.</summary>
    Event RequestDefaultSettings(ByRef p_SettingsBlob As String)
    Event ApplyPreferencesToGraph(ByVal p_Graph As Graph)
    Event GraphDragOccurred(ByVal p_Graph As Graph, ByVal p_Location As Point)
    Event DisplayHelp()
    Event DisplaySummaryColumnConfigurationDialogHelp()
    Event SummaryViewReportRequested(ByVal p_ReportType As ReportDestinationType)
    Event ChartInExcel(ByVal p_Graph As Graph)

    ReadOnly Property GraphControl() As GraphControl

    ''' <summary>Fills the controller's report with the summary table and produces it.</summary>
    Sub GenerateSummaryViewReport(ByVal p_Report As Report)

End Interface
