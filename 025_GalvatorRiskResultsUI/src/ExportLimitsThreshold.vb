''' <summary>
''' Where the export menu's report items start a new group (the BeginGroupIndex of
''' Utilities.ApplyDefaultsToExportMenu): Normal is that call's default.
''' </summary>
Friend Enum ExportLimitsThreshold
    Normal = 2
End Enum
