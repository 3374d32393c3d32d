Imports Galvator.Risk.Main

''' <summary>
''' Both state methods take SimulationResults ByRef, so either may replace the caller's
''' reference rather than only change its contents.
''' </summary>
Public Interface IAllFiltersDialog

#Region "Events"

    ''' <summary>
    ''' Event that fires when the active simulation changes
    ''' </summary>
    ''' <param name="p_SimIndex">The new simulation</param>
    ''' <remarks></remarks> 
    Event ActiveSimulationChanged(p_SimIndex As Integer)

    ''' <summary>
    ''' Event that fires when the enable filters toggle changes
    ''' </summary>
    ''' <param name="p_EnableFilters"></param>
    ''' <remarks></remarks>
    Event EnableFiltersChanged(p_EnableFilters As Boolean)

    ''' <summary>
    ''' Event that fires when the use same filter for all simulations option changes
    ''' </summary>
    ''' <param name="p_SameFilterForAllSimulations"></param>
    ''' <remarks></remarks>
    Event SameFilterForAllSimulationsChanged(p_SameFilterForAllSimulations As Boolean)

    ''' <summary>
    ''' Event that fires when the show filtered items toggle changes
    ''' </summary>
    ''' <param name="p_OnlyShowItemsWithFilters"></param>
    ''' <remarks></remarks>
    Event OnlyShowItemsWithFiltersChanged(p_OnlyShowItemsWithFilters As Boolean)
#End Region

#Region "Public Properties"
    ''' <summary>
    ''' Each of these two properties has a matching Changed event above, which reports the user
    ''' toggling the option.
    ''' </summary>
    Property OnlyShowItemsWithFilters As Boolean

    Property SameFilterForAllSimulations As Boolean

    ''' <summary>
    ''' ReadOnly, so the configuration instance cannot be replaced through this interface.
    ''' </summary>
    ReadOnly Property DialogConfiguration As AllFiltersDialogConfiguration
#End Region

#Region "Public Methods"

    ''' <summary>
    ''' Sets the state of the dialog so that it reflects those of the models
    ''' </summary>
    ''' <param name="p_Filters"></param>
    ''' <remarks></remarks>
    Sub SetDialogState(ByRef p_Filters As SimulationResults)
    ''' <summary>
    ''' Sets the state of the dialog so that it reflects the results browse window
    ''' </summary>
    ''' <param name="p_Filters"></param>
    ''' <remarks></remarks>
    Sub GetDialogState(ByRef p_Filters As SimulationResults)

    ''' <summary>
    ''' Unlike the Set and Get methods, this takes no SimulationResults, so it refreshes only
    ''' from state the dialog already holds.
    ''' </summary>
    Sub UpdateDialogState()

#End Region

End Interface
