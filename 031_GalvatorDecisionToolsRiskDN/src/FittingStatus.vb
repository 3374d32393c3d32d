''' <summary>
''' Stages of a fitting run, from initializing through cancellation, completion or failure.
''' </summary>
Friend Enum FittingStatus
    Initializing = 0
    InProgress = 1
    CancelRequested = 2
    Canceled = 3
    Completed = 4
    Failure = 5
End Enum
