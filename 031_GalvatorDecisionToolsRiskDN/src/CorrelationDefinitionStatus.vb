''' <summary>
''' Result codes for checking a correlation definition; zero means the definition is valid.
''' </summary>
Friend Enum CorrelationDefinitionStatus
    ValidDefinition = 0
    InvalidCopulaType = 1
    InvalidRangeSize = 2
    InvalidDimensionality = 3
    DimensionalityTooBig = 4
    Unimplemented = 5
End Enum
