''' <summary>
''' Bit flags valued 1, 2, 4 and 8 that combine with Or; no member is zero.
''' </summary>
<Flags()> _
Public Enum OptimizationReport
    Summary = 2 ^ 0
    LogAllTrials = 2 ^ 1
    LogProgressSteps = 2 ^ 2
    LogProgressEfficientFrontier = 2 ^ 3
End Enum
