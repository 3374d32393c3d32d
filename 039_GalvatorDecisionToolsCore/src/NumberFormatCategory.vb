''' <summary>Defines categories of number formatting based on intended display mode: as numbers, currency, % etc.</summary>
Public Enum NumberFormatCategory
    ''' <summary>
    ''' Implicit values run 0 to 3 in declaration order, with Number as 0.
    ''' </summary>
    Number
    Currency
    Percentage
    Calendar
End Enum
