' Declares the contract for a simulation data window. Its events carry user requests outward as
' arguments, such as a simulation index, a graph format, a result reference or clipboard options.
' Its properties and two methods let the subscribing side read the configuration, set the focus
' and refresh the window. An implementing window raises these events, and a listener subscribes to
' them.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IDataWindow

#Region "Events"
    Event ActiveSimulationChanged(ByVal p_SimIndex As Integer)
    Event DisplayFilterDialog()
    Event DisplayDistributionGraph(
        ByVal p_DistributionDisplayFormat As DistDisplayFormat,
        ByVal p_DistributionSecondaryOverlay As DistSecondaryAxisOverlay, ByVal p_IsOverlay As Boolean)
    Event DisplaySensitivityGraph(
        ByVal p_SensitivityGraphType As SensitivityGraphType, ByVal p_IsOverlay As Boolean)
    Event DisplayScenarioGraph(ByVal p_ScenarioIndex As Integer)
    ''' <summary>
    ''' FocusedResultChanged and FocusedIterationChanged pair with the settable FocusedResult and
    ''' FocusedIteration properties below. A listener can learn of a change through the event and
    ''' can also assign the value back through the property.
    ''' </summary>
    Event FocusedResultChanged(ByVal p_SimResultRef As SimulatedResultReference)
    Event FocusedIterationChanged(ByVal p_Iteration As Integer)
    Event IterationStepModeChanged(ByVal p_IterationStepModeEnabled As Boolean)
    Event GraphDragStart()
    ''' <summary>
    ''' Both flags are passed ByVal, so a handler can read them but cannot change what the raiser
    ''' sees.
    ''' </summary>
    Event CopyDataToClipboard(ByVal p_IncludeHeaders As Boolean, ByVal p_IncludeGeneralGroup As Boolean)
    Event ExportDataToExcel()
    Event DefaultCategoriesOrRangesChanged(ByVal p_HeadingType As HeadingType)

#End Region

#Region "Properties"

    ReadOnly Property WindowConfiguration() As DataWindowConfiguration
    Property FocusedResult() As SimulatedResultReference
    Property FocusedIteration As Integer
    Property IterationStepModeEnabled As Boolean

#End Region

#Region "Public Methods"

    Sub UpdateWindowState()
    Sub ShowDataSortDialog()

#End Region

End Interface
