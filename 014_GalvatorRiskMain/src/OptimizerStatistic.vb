''' <summary>
''' Names the optimizer statistics, numbered 1 through 12 in declaration order.
''' </summary>
Public Enum OptimizerStatistic
    Mean = 1
    StdDeviation = 2
    Variance = 3
    Skewness = 4
    Kurtosis = 5
    Minimum = 6
    Maximum = 7
    Range = 8
    Mode = 9
    Percentile = 10
    Target = 11
    Value = 12
End Enum
