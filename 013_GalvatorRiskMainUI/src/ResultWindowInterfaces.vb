#Region "Imports"

Imports Galvator.Risk.Main
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Graphing

#End Region

''' <summary>
''' Contract for the results browse window. User actions leave the window only as events, so the
''' window holds no reference to the code that handles them.
''' </summary>
Public Interface IBrowseResultWindow

#Region "Events"

    Event ActiveSimulationChanged(p_SimIndex As Integer)
    Event DisplayFilterDialog()
    Event DisplayPercentileDefaultsDialog()
    Event DisplayGraphFormattingOptions()
    Event AddOverlay()
    Event ClearOverlays()
    Event DisplayOverlayManager()
    Event DisplaySensitivitySettings()
    Event DisplayScenarioSettings()
    Event ResetSettingsToDefaults()

    ''' <summary>
    ''' Event to notify that display mode has changed
    ''' </summary>
    Event DisplayModeChanged(p_NewDisplayMode As BrowseWindowDisplayMode)

    ''' <summary>
    ''' Event used when a new distribution graph is selected
    ''' </summary>
    ''' <param name="p_DistributionDisplayFormat">The new formatting option to render the data as</param>
    Event DistributionGraphDisplayFormatSelected(p_DistributionDisplayFormat As DistDisplayFormat)

    ''' <summary>
    ''' Event used when a new cumulative overlay is selected
    ''' </summary>
    ''' <param name="p_Option">The new cumulative overlay</param>
    Event DistributionGraphCumulativeOverlaySelected(p_Option As DistSecondaryAxisOverlay)

    ''' <summary>
    ''' The event that fires when the user chooses a new sensitivity result to display
    ''' </summary>
    ''' <param name="p_SensitivityGraphType"></param>
    Event SensitivityGraphTypeSelected(p_SensitivityGraphType As SensitivityGraphType)

    ''' <summary>
    ''' Event that fires when the user chooses a new scenario to display
    ''' </summary>
    ''' <param name="p_ScenarioIndex"></param>
    Event SelectedScenarioChanged(p_ScenarioIndex As Integer)

    ''' <summary>
    ''' Event that fires when the user chooses a new Scenario Display Mode
    ''' </summary>
    ''' <param name="selectedDisplayMode"></param>
    Event ScenarioDisplayModeChanged(selectedDisplayMode As ScenarioDisplayMode)

    ''' <summary>
    ''' Event that fires when the user presses "fit"
    ''' </summary>
    Event FitDistribution()

    ''' <summary>
    ''' This event fires when the user changes whether or not the results window is used as a
    ''' browse window.
    ''' </summary>
    ''' <param name="p_UseAsBrowseWindow">The new value for 'Use as Browse Window'</param>
    Event UseAsBrowseWindowChanged(p_UseAsBrowseWindow As Boolean)

    ''' <summary>
    ''' This event fires every time the Results window timer is updated.  It allows users to do things at regular intervals.
    ''' </summary>
    Event TimerUpdate()

#Region "Keyboard Navigation"

    ''' <summary>
    ''' This event fires when a navigation key is pressed
    ''' </summary>
    ''' <param name="p_Backwards">The navigation direction (Backwards or Forwards)</param>
    ''' <param name="p_WasHandled">Whether or not the event was handled</param>
    Event NavigationKeyPressed(p_Backwards As Boolean, ByRef p_WasHandled As Boolean)

#End Region

    ''' <summary>
    ''' Event that fires when the user chooses to copy the results to the clipboard.
    ''' </summary>
    Event CopyDataToClipboard()

    ''' <summary>
    ''' Event that fires when the user chooses to export the results to a new Excel workbook.
    ''' </summary>
    Event ExportDataToExcel()

#End Region

#Region "Properties"

    ''' <summary>
    ''' Provides a reference to the result graph control
    ''' </summary>
    ReadOnly Property GraphControl As GraphControl

    ''' <summary>
    ''' ReadOnly, so the configuration instance cannot be replaced through this interface.
    ''' Settings are changed on the object it returns.
    ''' </summary>
    ReadOnly Property WindowConfiguration As BrowseResultWindowConfiguration

#End Region

#Region "Methods"

    ''' <summary>
    ''' Takes no arguments, so the window can refresh only from state it already holds, such as
    ''' WindowConfiguration.
    ''' </summary>
    Sub UpdateWindowState()

#End Region

End Interface

''' <summary>
''' Defaults give a single-simulation window: the Filters button is visible and enabled but not
''' active, and the Overlay button is hidden but enabled. Every Supports* property has no
''' initializer, so it starts False and its feature stays off until set. With three simulations,
''' selected index 0 means "All" and 3 means the third.
''' </summary>
Public Class ResultWindowConfiguration

    ''' <summary>
    ''' Controls whether the MultipleSimsDropdown is enabled
    ''' </summary>
    Public Property MultipleSimsEnabled As Boolean = False

    ''' <summary>
    ''' Controls whether the MultipleSimsDropdown always starts with the All option
    ''' </summary>
    Public Property MultipleSimsAllOptionAvailable As Boolean = True

    ''' <summary>
    ''' Controls the selected index in the dropdown.  0 = "All" otherwise 1=first sim.
    ''' </summary>
    Public Property MultipleSimsSelectedIndex As Integer = 0

    ''' <summary>
    ''' Controls whether the Filters button is enabled (at all)
    ''' </summary>
    Public Property FilterEnabled As Boolean = True

    ''' <summary>
    ''' Controls whether the Filters button state.
    ''' </summary>
    Public Property FilterActive As Boolean = False

    ''' <summary>
    ''' Control's the visibility of the Filters button
    ''' </summary>
    Public Property FilterButtonVisible As Boolean = True

    ''' <summary>
    ''' Controls the availability of the overlay button
    ''' </summary>
    Public Property OverlayButtonVisible As Boolean = False

    ''' <summary>
    ''' Controls the availability of the overlay button
    ''' </summary>
    Public Property OverlayButtonEnabled As Boolean = True

    ''' <summary>
    ''' Controls the availability of the Settings Button
    ''' </summary>
    Public Property SettingsButtonVisible As Boolean = True

    ''' <summary>
    ''' Controls the availability of the Settings Button
    ''' </summary>
    Public Property SettingsButtonEnabled As Boolean = True

#Region "SENSITIVITY ANALYSIS ENABLING CONFIGURATION"

    ''' <summary>
    ''' If true, enables the scatter plot sensitivities
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SupportsScatterPlots As Boolean
    ''' <summary>
    ''' If true, enables the spider graph sensitivity setting
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SupportsSpiderGraphs As Boolean
    ''' <summary>
    ''' If true, enables the regression mapped values option
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SupportsRegressionMappedValues As Boolean
    ''' <summary>
    ''' If true, enables the contribution to variance option
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SupportsContributionToVariance As Boolean

#End Region

#Region "SUMMARY STATISTICS ENABLING CONFIGURATION"

    ''' <summary>
    ''' If true, enables the the box plot summary menu item
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SupportsSummaryBoxPlots As Boolean
    ''' <summary>
    ''' If true, enables the the letter value summary menu item
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SupportsSummaryLetterValueGraphs As Boolean

#End Region

#Region "Distribution Fitting"

    ''' <summary>
    ''' If true, enable the 'Fit' dropdown button
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SupportsDistributionFitting As Boolean

#End Region

    ''' <summary>
    ''' If true, the browse window allows selection of multiple simulations.
    ''' </summary>
    Public Property SupportsMultipleSimulations As Boolean

    ''' <summary>
    ''' If true, the results window supports SRA graphs
    ''' </summary>
    ''' <remarks></remarks>
    Public Property SupportsScenarioGraphs As Boolean

End Class

''' <summary>
''' Adds grid size and the Explore button to the base settings. Explore starts visible and
''' enabled.
''' </summary>
Public Class ResultGridWindowConfiguration
    Inherits ResultWindowConfiguration

    ''' <summary>
    ''' Grid sizes have no initializer, so they are 0 until assigned.
    ''' </summary>
    Public Property NumGridRows As Integer
    Public Property NumGridColumns As Integer

    ''' <summary>
    ''' This property contains the value for the number of predefined grid columns that were defined
    ''' before this browse window became a Results window
    ''' </summary>
    ''' <remarks></remarks>
    Public Property NumPredefinedGridColumns As Integer

    ''' <summary>
    ''' Controls whether the Explore button is enabled
    ''' </summary>
    Public Property ExploreEnabled As Boolean = True

    ''' <summary>
    ''' Controls the visibility of the Explore button
    ''' </summary>
    Public Property ExploreButtonVisible As Boolean = True
End Class
