''' <summary>Custom properties a telemetry session records about the product.</summary>
Public Enum TelemetryCustomProperty
    LicenseType
End Enum
