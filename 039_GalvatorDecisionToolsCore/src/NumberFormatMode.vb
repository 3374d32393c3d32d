''' <summary>
''' Define different modes of formatting numbers (etc.)
''' Default formatting is Number.
''' </summary>
Public Enum NumberFormatMode
    ''' <summary>
    ''' Number is 0, the value of any unassigned NumberFormatMode.
    ''' </summary>
    Number

    Percentage

    ''' <summary>NOT TO BE USED IN NEW CODE</summary>
    DateValue
End Enum
