''' <summary>Named channels between an add-in and its progress process.</summary>
Public Enum CrossProcessChannels
    CloseProgressWindowInProgressProcessRequested
    CreateProgressWindowInProgressProcessRequested
    CreateWatcherViewInProgressProcessRequested
    ProgressProcessDisposedOfOptimizationWindows
    ProgressProcessOptimizationProgressWindowDisplayed
    ShutDownWatcherInProgressProcessRequested
    CloseProgressWindow
    CloseProgressWindowInProgressProcessResponseReceived
    CloseSimulationProgressBar
    ClosingOptimizationProgressWindows
    PopMessagesAddinMayExitFlag
    PopMessagesEndAddinFlag
    PrintPassed
    ProcessTerminatedIterationResults
    ProgressDlgPassword
    ShowSimulationProgressBar
    ShutDownWatcherInProgressProcessResponseReceived
    ShutdownEvolverProgressProcess
    StartWatcherWindow
    StopCallingRunSim5
    TerminateProgressProcess
    TerminateProgressProcessAckd
    WatcherInstantiatedInProgressProcessResponseReceived
    XLSendOptimizationWatcherInfo
End Enum
