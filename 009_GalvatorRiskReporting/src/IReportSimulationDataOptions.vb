' Contract for simulation data report options: two boolean settings, each with a change event.
Imports Galvator.Risk.Main

Public Interface IReportSimulationDataOptions
    Event ChangeIncludeFiltersErrorsSummary()
    Event ChangeIncludeGraphs()
    Property IncludeFiltersErrorsSummary As Boolean
    Property IncludeGraphs As Boolean
    Sub UpdateControl()
End Interface
