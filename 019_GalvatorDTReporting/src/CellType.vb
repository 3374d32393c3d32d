Public Enum CellType
    ''' <summary>
    ''' None is 0 and is the default cell type.
    ''' </summary>
    None
    Header
    SubHeader
    Table
    Separator
End Enum
