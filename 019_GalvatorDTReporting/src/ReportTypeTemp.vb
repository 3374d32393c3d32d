''' -----------------------------------------------------------------------------
''' <summary>
''' An enumeration describing the different types of reports
''' </summary>
''' -----------------------------------------------------------------------------
Public Enum ReportTypeTemp
    None
    Output
    Input
    Correlation
    SummaryStatistics
    DetailedStatistics
    Sensitivities
    Scenarios
    Data
    TimeSeries
    ''' <summary>
    ''' Multiple is -1, outside the 0 to 9 run of single types.
    ''' </summary>
    Multiple = -1
End Enum
