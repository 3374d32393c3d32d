''' <summary>
''' COM-visible report choices for risk optimization, numbered as distinct powers of two.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
Public Enum RiskOptimizationReportType
    OptimizationSummary = 1
    LogAllTrials = 2
    LogProgressStep = 4
End Enum
