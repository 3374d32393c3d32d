''' <summary>
''' Four install states: none, a waiting state, complete, or failed.
''' </summary>
Public Enum InstallStatus
    None
    WaitingForExcel
    Complete
    Failed
End Enum
