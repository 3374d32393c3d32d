''' <summary>
''' The form in which Dtools saves the RISKOptimizer run set-up (RiskOptRunSetupVB).
''' </summary>
Public Enum enSavingOption
    XML
End Enum
