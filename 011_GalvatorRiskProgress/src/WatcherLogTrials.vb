''' <summary>
''' The options for displaying trial results in the simulation watcher window.  AllTrials displays all results from
''' every iteration and ProgressSteps (which is the only option available in non-pro versions) shows only that subset
''' of trials where there is a measurable change in the results.
''' </summary>
Friend Enum WatcherLogTrials
    ''' <summary>
    ''' AllTrials is zero, so an unset WatcherLogTrials field defaults to showing all trials.
    ''' </summary>
    AllTrials
    ProgressSteps
End Enum ' WatcherLogTrials
