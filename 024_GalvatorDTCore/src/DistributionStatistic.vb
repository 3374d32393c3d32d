''' <summary>Statistics of a distribution or of sampled data.</summary>
Public Enum DistributionStatistic
    Minimum = 0
    Maximum = 1
    Mean = 2
    Mode = 3
    Median = 4
    StdDeviation = 5
    Variance = 6
    Skewness = 7
    Kurtosis = 8
    Percentile = 9
    Range = 10
    ''' <summary>
    ''' Later members count on from Range = 10, so Practical is 11 and Target 21; reordering them
    ''' changes those numbers.
    ''' </summary>
    Practical
    InterimPercentile
    ModeKDE
    PercentileLessThan
    ScalingFactor
    XValueOrVariableValue
    Custom
    VariationStandardError
    SelectedPercentile
    SimError
    Target
End Enum
