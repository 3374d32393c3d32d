' Declares the detailed statistics window's contract. It repeats the data window's simulation,
' filter, graph and focused-result events and adds percentile-defaults and report requests. The
' window raises GenerateReportRequested with a destination type, and a listener can answer by
' passing a built Report to GenerateReport.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main
Imports MSExcel = Microsoft.Office.Interop.Excel

Public Interface IDetailedStatisticsWindow

#Region "Events"

    Event ActiveSimulationChanged(ByVal p_SimIndex As Integer)
    Event DisplayPercentileDefaultsDialog()
    Event DisplayFilterDialog()
    Event DisplayDistributionGraph(
        ByVal p_DistributionDisplayFormat As DistDisplayFormat,
        ByVal p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, ByVal p_IsOverlay As Boolean)
    Event DisplaySensitivityGraph(
        ByVal p_SensitivityGraphType As SensitivityGraphType, ByVal p_IsOverlay As Boolean)
    Event DisplayScenarioGraph(ByVal p_ScenarioIndex As Integer)
    Event GenerateReportRequested(ByVal p_ReportType As DT.Reporting.ReportDestinationType)
    Event FocusedResultChanged(ByVal p_SimResultRef As SimulatedResultReference)
    Event GraphDragStart()
    Event DefaultCategoriesOrRangesChanged(ByVal p_HeadingType As HeadingType)

#End Region

#Region "Properties"

    Property FocusedResult() As SimulatedResultReference
    ''' <summary>
    ''' Unlike the data window, this window has a settable FocusedResult but no iteration or
    ''' step-mode members.
    ''' </summary>
    ReadOnly Property WindowConfiguration() As DetailedStatisticsWindowConfiguration

#End Region

#Region "Public Methods"
    Sub UpdateWindowState()
    Sub GenerateReport(ByVal p_Report As DT.Reporting.Report)

#End Region

End Interface
