''' <summary>
''' The columns of the summary table, in the order the grid shows them: a grid column's index is its member's value.
''' </summary>
Public Enum DataViewerSummaryColumn
    Name
    Graph
    Minimum
    Mean
    Maximum
    Median
    Mode
    StdDev
    Variance
    Skewness
    Kurtosis
    P1
    P2
    Count
End Enum
