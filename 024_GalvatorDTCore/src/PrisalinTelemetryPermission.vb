''' <summary>The user's answer to the usage-data question.</summary>
Public Enum PrisalinTelemetryPermission
    NotYetAsked = 0
    Granted = 1
    Refused = 2
End Enum
