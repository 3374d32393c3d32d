''' <summary>
''' Names distribution properties as integer codes, from Lock at zero through MultiWay at six.
''' </summary>
Public Enum DistributionProperty
    Lock = 0
    Collect
    Seed
    Generator
    StaticValue
    Category
    MultiWay
End Enum
