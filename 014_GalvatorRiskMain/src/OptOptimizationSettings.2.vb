Option Strict On

''' <summary>
''' Builds the workbook-backed sub-settings on the same model. The shown constructors only store
''' the model, so this does not touch the hidden sheet.
''' </summary>
Public Class OptOptimizationSettingsInWorkbook
    Inherits OptOptimizationSettings

    Sub New(ByVal p_Model As OptModelInWorkbook)
        MyBase.New(p_Model)
        m_ModelInWorkbook = p_Model
        m_EngineSettings = New OptEngineSettingsInWorkbook(p_Model)
        m_MacroSettings = New OptMacroSettingsInWorkbook(p_Model)
        m_RuntimeSettings = New OptRuntimeSettingsInWorkbook(p_Model)
        m_EfficientFrontierRuntimeSettings = New OptEFRuntimeSettingsInWorkbook(p_Model)
    End Sub

    Protected ReadOnly m_ModelInWorkbook As OptModelInWorkbook
End Class

Public Class OptOptimizationSettingsInMemory
    Inherits OptOptimizationSettings

    ''' <summary>
    ''' Same four sub-settings, field-backed, all sharing the one in-memory model.
    ''' </summary>
    Sub New(ByVal p_Model As OptModelInMemory)
        MyBase.New(p_Model)
        m_EngineSettings = New OptEngineSettingsInMemory(p_Model)
        m_MacroSettings = New OptMacroSettingsInMemory(p_Model)
        m_RuntimeSettings = New OptRuntimeSettingsInMemory(p_Model)
        m_EfficientFrontierRuntimeSettings = New OptEFRuntimeSettingsInMemory(p_Model)
    End Sub
End Class
