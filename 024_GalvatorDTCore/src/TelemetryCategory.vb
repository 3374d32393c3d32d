''' <summary>Event categories of the legacy telemetry.</summary>
Public Enum TelemetryCategory
    GraphingOptionsWindow
    DataViewer
    Graphing
End Enum
