''' <summary>
''' Different modes to display the progress of the optimization window.  
''' </summary>
Friend Enum OptimizationProgressMode
    ''' <summary>
    ''' Initializing is zero, so an unassigned mode variable starts here.
    ''' </summary>
    Initializing
    Running
    Paused
    StopPending
    Stopping
    Completed
End Enum ' OptimizationProgressMode
