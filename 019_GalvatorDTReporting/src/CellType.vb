Public Enum CellType
    ''' <summary>
    ''' None is 0 and is the default cell type.
    ''' </summary>
    None
    Header
    SubHeader
    Table
    Separator
    ''' <summary>
    ''' Row label and numeric value cells that the Risk reports format themselves.
    ''' </summary>
    Label
    Value
End Enum
