''' <summary>
''' Places default input categories under a row heading or a column heading.
''' </summary>
Public Enum DefaultInputCategoryType
    RowHeading
    ColumnHeading
End Enum
