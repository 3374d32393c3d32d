''' <summary>The user's answer to the legacy usage-data question.</summary>
Public Enum TelemetryPermission
    NotYetAsked = 0
    Granted
    NotAvailable
    Refused
End Enum
