Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.Reporting

''' <summary>
''' Display requests are raised as events and carried out by the handler. The window itself only
''' exposes selection, configuration and report calls.
''' </summary>
Public Interface IResultsSummaryWindow

#Region "Events"

    Event ActiveSimulationChanged(ByVal p_SimIndex As Integer)

    Event DisplayModeChanged(ByVal p_DisplayMode As ResultsSummaryWindowDisplayMode)

    Event DefaultInputCategoryTypeChanged(ByVal p_HeadingType As HeadingType)

    Event DefaultOutputRangeTypeChanged(ByVal p_HeadingType As HeadingType)

    Event GenerateReportRequested(ByVal p_ReportType As ReportDestinationType)

    Event DisplayDistributionGraph(ByVal p_DistributionDisplayFormat As DistDisplayFormat, ByVal p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, ByVal p_IsOverlay As Boolean)

    Event DisplaySensitivityGraph(ByVal p_SensitivityGraphType As SensitivityGraphType, ByVal p_IsOverlay As Boolean)

    Event DisplayScenarioGraph(ByVal p_ScenarioIndex As Integer)

    Event DisplaySummaryGraph(ByVal p_DisplayMode As SummaryGraphWindowDisplayMode)

    Event DisplayScatterPlot()

    Event FocusResultChanged(ByVal p_SimResultRef As SimulatedResultReference)

    ''' <summary>
    ''' Unlike the scenario window's event of the same name, this one carries no
    ''' SimulatedResult. The handler must work out the target itself.
    ''' </summary>
    Event DisplayFilterDialog()

    Event DisplayTableSettingsDialog()

    Event ResetThumbnailGraphs()

    ''' <summary>
    ''' Indicates that the user has defined a mouse move distance beyond the SystemInformation.DragSize 
    ''' parameter while the left mouse button is still down inside one of the thumbnail graph controls 
    ''' - the caller should initiate a drag-and-drop operation with the control contents.
    ''' </summary>
    Event GraphDragStart()

    ''' <summary>
    ''' The Boolean carries the new state, which is also readable and settable through
    ''' IssuesViewEnabled.
    ''' </summary>
    Event IssuesViewChanged(ByVal p_DebugViewEnabled As Boolean)

#End Region

#Region "Properties"

    ''' <summary>
    ''' The selection is read-write as a whole sequence, so assigning it replaces the entire
    ''' selection at once.
    ''' </summary>
    Property SelectedResults() As IEnumerable(Of SimulatedResultReference)

    ReadOnly Property WindowConfiguration() As ResultsSummaryWindowConfiguration

    Property IssuesViewEnabled() As Boolean

    ''' <summary>
    ''' Ask the dialog to update itself to its current state.
    ''' </summary>
    Sub UpdateWindowState()

#End Region

#Region "Report Generation"

    Sub GenerateReport(ByVal p_Report As Report, ByVal p_ExportActiveTableOnly As Boolean)

    Sub GenerateSwapReport(ByVal p_Report As Report, ByVal p_ReportTypes As IEnumerable(Of FunctionSwapReportType), ByVal p_Workbook As String)

#End Region

End Interface
