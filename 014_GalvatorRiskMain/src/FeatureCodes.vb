''' <summary>
''' Each value is a distinct power of two, so codes can be OR-ed together without overlapping.
''' </summary>
Public Enum FeatureCodes
    ''' <summary>
    ''' New Advanced Tools menu available in Add-Ins ribbon group.
    ''' </summary>
    NewAdvancedTools = 2

    ''' <summary>
    ''' RISK Optimizer menu available in Add-Ins ribbon group.
    ''' </summary>
    NewRISKOptimizer = 32

    ''' <summary>
    ''' Schedule Risk Analysis menu available in Add-Ins ribbon group.
    ''' </summary>
    ScheduleRiskAnalysis = 64
End Enum
