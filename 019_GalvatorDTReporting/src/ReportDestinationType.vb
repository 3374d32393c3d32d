Public Enum ReportDestinationType
    None
    Excel
    PDF
    ''' <summary>
    ''' Print is 5, so the values 3 and 4 are unused.
    ''' </summary>
    Print = 5
End Enum
