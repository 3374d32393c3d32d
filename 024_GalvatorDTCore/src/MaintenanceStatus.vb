''' <summary>Whether the licence's maintenance covers a software update.</summary>
Public Enum MaintenanceStatus
    Unknown = 0
    Sufficient
    Expired
    Insufficient
End Enum
