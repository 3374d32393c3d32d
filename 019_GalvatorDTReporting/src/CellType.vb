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
    ''' <summary>
    ''' The optimization report's cell kinds: titles, column heads, descriptive text, values written in the
    ''' invariant (US) format, and cells marked with an X.
    ''' </summary>
    Title
    ColumnHead
    Descriptive
    XlUsValue
    XUs
End Enum
