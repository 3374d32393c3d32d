''' <summary>Named channels between an add-in and its progress process.</summary>
Public Enum CrossProcessChannels
    ' The same EvLib temp-data slots carry the watcher channels 1 to 22 (011 OptSharedXLWatcherUtils); these start above them.
    CloseProgressWindowInProgressProcessRequested = 100
    CreateProgressWindowInProgressProcessRequested
    CreateWatcherViewInProgressProcessRequested
    ShutDownWatcherInProgressProcessRequested
    CloseProgressWindow
    CloseProgressWindowInProgressProcessResponseReceived
    PopMessagesAddinMayExitFlag
    PopMessagesEndAddinFlag
    PrintPassed
    ProcessTerminatedIterationResults
    ProgressDlgPassword
    ShutDownWatcherInProgressProcessResponseReceived
    ShutdownEvolverProgressProcess
    StartWatcherWindow
    StopCallingRunSim5
    TerminateProgressProcess
    TerminateProgressProcessAckd
    WatcherInstantiatedInProgressProcessResponseReceived
End Enum
