' Declares the workbook optimization-settings variant's link to its workbook model; the in-memory
' variant adds no fields here.
Option Strict On

Partial Public Class OptOptimizationSettingsInWorkbook
    Inherits OptOptimizationSettings

    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook
End Class

Partial Public Class OptOptimizationSettingsInMemory
    Inherits OptOptimizationSettings

End Class
