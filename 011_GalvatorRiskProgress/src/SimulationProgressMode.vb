''' <summary>
''' Different modes to display the progress of the simulation window.  
''' </summary>
Friend Enum SimulationProgressMode
    Initializing
    Running
    Paused
    StopPending
    Stopping
    Completed
    ''' <summary>
    ''' Invalid has value 6 and has no counterpart in the optimization modes.
    ''' </summary>
    Invalid
End Enum ' SimulationProgressMode
