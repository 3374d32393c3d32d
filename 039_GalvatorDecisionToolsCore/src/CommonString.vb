''' <summary>
''' Standard strings used in common-use dialogs and functions, and whose locale-specific translations 
''' can be retrieved from RSK5_GetStandardString.
''' </summary>
''' <remarks>
''' About adding new enumerated values:
''' New values should always be added at the end of the enumeration, to preserve 
''' compatibility with DLLs and other binaries compiled against older versions of this enum.
''' The existing strings and numeric values currently assigned reflect the sort order required 
''' by Palprof.  Use Ctrl+F5 to resort the enumeration automatically, just as in Palprof.  
''' Then NEW values will be added to the end automatically by alphabetic string order.
''' </remarks>
Public Enum CommonString
    ''' <summary>
    ''' Values run 0 to 27 with no gap, in the same alphabetic order as the names. Compiled binaries
    ''' hold the numbers, so renumbering changes which string they receive.
    ''' </summary>
    Apply = 0
    Cancel = 1
    Close = 2
    ConfirmOverwriteOfNonEmptyRange = 3
    Export = 4
    Graph = 5
    GraphOptions = 6
    Help = 7
    InvalidRange = 8
    InvalidValue = 9
    NA = 10
    No = 11
    OK = 12
    RangeTooLarge = 13
    SetAsApplicationDefaults = 14
    StatisticCount = 15
    StatisticKurtosis = 16
    StatisticMaximum = 17
    StatisticMean = 18
    StatisticMedian = 19
    StatisticMinimum = 20
    StatisticMode = 21
    StatisticSkewness = 22
    StatisticStdDeviation = 23
    StatisticVariance = 24
    UnableToInitializeX = 25
    UnableToLoadX = 26
    ''' <summary>
    ''' Yes = 27 ends the list, so the next appended value takes 28.
    ''' </summary>
    Yes = 27
End Enum
