''' -----------------------------------------------------------------------------
''' <summary>
''' A master list of all possible report layouts for output type report pages
''' </summary>
''' <seealso cref="ReportUniversalLayoutStyle" />
''' -----------------------------------------------------------------------------
Public Enum ReportLayoutStyle
    ''' <summary>
    ''' LargeGraphsAndTables is 2 here but OutputsTornadoGraphAndTable is 2 there.
    ''' </summary>
    None
    LargeGraphs
    LargeGraphsAndTables
    TornadoGraphAndTable
    LegacyQuickReportV7
    LargeTables
    OverlaidOutputs
    OverlaidSimulations
    ExtraReport
End Enum
