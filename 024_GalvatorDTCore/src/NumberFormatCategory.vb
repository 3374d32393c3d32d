''' <summary>Categories of number formatting by intended display mode: as numbers, currency, % etc.</summary>
Public Enum NumberFormatCategory
    Number = 0
    Currency = 1
    Percentage = 2
    DateValue = 3
    Automatic
    Db_Xl_Cell_Number_Format
    None
    Normal
    Scientific
    StatisticDate
    ValueFormat
End Enum
