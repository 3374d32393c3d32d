Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.Reporting

''' <summary>
''' The window declares events but no methods for opening graphs or dialogs. Every Display*
''' request must therefore be carried out by whoever handles the event.
''' </summary>
Public Interface IScenarioAnalysisWindow

#Region "Events"

    Event ActiveSimulationChanged(ByVal p_SimIndex As Integer)

    Event DisplayFilterDialog(ByVal p_SimResult As SimulatedResult)

    Event DisplayDistributionGraph(ByVal p_DistributionDisplayFormat As DistDisplayFormat, ByVal p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, ByVal p_IsOverlay As Boolean)

    Event DisplaySensitivityGraph(ByVal p_SensitivityGraphType As SensitivityGraphType, ByVal p_IsOverlay As Boolean)

    Event DisplayScenarioGraph(ByVal p_ScenarioIndex As Integer)

    Event GenerateReportRequested(ByVal p_ReportType As ReportDestinationType)

    Event SelectedOutputChanged(ByVal p_SimResult As SimulatedResult)

    ''' <summary>
    ''' The scenario travels as an Integer index, the same type as the SelectedScenario
    ''' property.
    ''' </summary>
    Event SelectedScenarioChanged(ByVal p_Scenario As Integer)

    ''' <summary>
    ''' Indicates the state of the show scatter plot matrix check box
    ''' </summary>
    Event ShowScatterPlotMatrixChecked(ByVal p_Checked As Boolean)

    Event DisplayScenarioSettingsDialog()

    ''' <summary>
    ''' Indicates that the user has defined a mouse move distance beyond the SystemInformation.DragSize 
    ''' parameter while the left mouse button is still down inside one of the thumbnail graph controls 
    ''' - the caller should initiate a drag-and-drop operation with the control contents.
    ''' </summary>
    Event GraphDragStart()

    Event FocusedInputChanged(ByVal p_SimResultRef As SimulatedResultReference)

    Event FocusedOutputChanged(ByVal p_SimResultRef As SimulatedResultReference)

#End Region

#Region "Properties"

    ReadOnly Property WindowConfiguration() As ScenarioAnalysisWindowConfiguration

    Property SelectedOutput() As SimulatedResult

    Property SelectedScenario() As Integer

    ''' <summary>
    ''' This is settable from outside. UpdateWindowState is the declared way to have the window
    ''' refresh after its properties are changed.
    ''' </summary>
    Property ScenarioSettings() As ScenarioSettings

    ''' <summary>
    ''' Whether the scatter plot matrix is shown.
    ''' </summary>
    Property ShowScatterPlotMatrix() As Boolean

    Property FocusedInput() As SimulatedResultReference

    Property FocusedOutput() As SimulatedResultReference

    ''' <summary>
    ''' Ask the dialog to update itself to its current state.
    ''' </summary>
    Sub UpdateWindowState()

#End Region

#Region "Report Generation"

    ''' <summary>
    ''' Unlike the results summary window, this report call has no active-table-only flag.
    ''' </summary>
    Sub GenerateReport(ByVal p_Report As Report)

#End Region

End Interface
