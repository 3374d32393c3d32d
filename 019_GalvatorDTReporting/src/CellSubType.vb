''' <summary>
''' Kinds of cell content; None is 0, so an unset field means None.
''' </summary>
Public Enum CellSubType
    None
    Label
    Data
End Enum
