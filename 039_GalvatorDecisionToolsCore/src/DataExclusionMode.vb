''' <summary>
''' Two exclusion choices: SimpleExclusion is fixed at zero, ListwiseExclusion follows as one.
''' </summary>
Public Enum DataExclusionMode
    SimpleExclusion = 0
    ListwiseExclusion
End Enum
