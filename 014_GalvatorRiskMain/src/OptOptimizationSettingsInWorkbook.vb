' Settings containers that each assemble five sub-settings from one model: engine, macro, runtime,
' efficient-frontier runtime and view. The workbook variant builds sub-settings that read and
' write the model's hidden sheet, while the in-memory variant builds ones that hold their own
' values.
Partial Public Class OptOptimizationSettingsInWorkbook
    Inherits OptOptimizationSettings

    Sub New(p_Model As OptModelInWorkbook)
        MyBase.New(CType(p_Model, OptModelInWorkbook))
        m_ModelInWorkbook = p_Model

        m_EngineSettings = New OptEngineSettingsInWorkbook(p_Model)
        m_MacroSettings = New OptMacroSettingsInWorkbook(p_Model)
        m_RuntimeSettings = New OptRuntimeSettingsInWorkbook(p_Model)
        m_EfficientFrontierRuntimeSettings = New OptEFRuntimeSettingsInWorkbook(p_Model)
        m_ViewSettings = New OptViewSettingsInWorkbook(p_Model)

    End Sub

End Class
''' <summary>
''' This mirrors the workbook variant, so the base class gets the same five members whichever store
''' is used.
''' </summary>
Public Class OptOptimizationSettingsInMemory
    Inherits OptOptimizationSettings

    Sub New(p_Model As OptModelInMemory)
        MyBase.New(p_Model)
        m_EngineSettings = New OptEngineSettingsInMemory(p_Model)
        m_MacroSettings = New OptMacroSettingsInMemory(p_Model)
        m_RuntimeSettings = New OptRuntimeSettingsInMemory(p_Model)
        m_EfficientFrontierRuntimeSettings = New OptEFRuntimeSettingsInMemory(p_Model)
        m_ViewSettings = New OptViewSettingsInMemory(p_Model)
    End Sub

End Class
