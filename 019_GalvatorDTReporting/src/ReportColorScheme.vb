Public Enum ReportColorScheme
    ''' <summary>
    ''' None is 0 and is the default when no scheme is chosen.
    ''' </summary>
    None
    OfficeTheme
    ActualColors
    ''' <summary>No colours: the summary table is exported as plain values.</summary>
    Plain
    Editable
End Enum
