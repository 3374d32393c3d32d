' Interface for a general report options control. It exposes the graph, distribution format,
' overlay and sensitivity settings as properties, each with a change event, and refreshes from the
' report layout and simulation count.
Imports Galvator.Risk.Main
Imports Galvator.DT.Reporting


Public Interface IReportGeneralOptions
    Event ChangeReportLayout()
    Event ChangeIncludeGraphState()
    Event ChangeDistributionFormatSelection()
    Event ChangeOverlayTypeSelection()
    Event ChangeSensitivitiesSelection()
    Property IncludeGraphs As Boolean
    Property DistributionFormat As DistDisplayFormat
    Property CumulativeOverlayType As DistSecondaryAxisOverlay
    Property SensitivitiesSelection As SensitivityTornadoFormat
    Event SensitivitiesDefinition_Click(sender As Object, e As System.EventArgs)
    Sub UpdateControl()
    Sub UpdateControlStatus(p_ReportType As ReportUniversalLayoutStyle, p_NumberOfSimulations As Integer)
End Interface
