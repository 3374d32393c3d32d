''' <summary>Event categories of the usage telemetry.</summary>
Public Enum PrisalinTelemetryCategory
    GraphingOptionsWindow
    Graphing
    DataViewer
End Enum
