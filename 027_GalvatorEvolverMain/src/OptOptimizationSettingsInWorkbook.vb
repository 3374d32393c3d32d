' Builds the workbook-backed engine, macro, runtime, efficient frontier runtime and view settings,
' passing each of them the same model object that this settings group keeps.
Option Strict On
Option Explicit On

Public Class OptOptimizationSettingsInWorkbook
  Inherits OptOptimizationSettings

  Public Sub New(ByVal p_Model As OptModelInWorkbook)
    MyBase.New(p_Model)
    m_ModelInWorkbook = p_Model
    m_EngineSettings = New OptEngineSettingsInWorkbook(p_Model)
    m_MacroSettings = New OptMacroSettingsInWorkbook(p_Model)
    m_RuntimeSettings = New OptRuntimeSettingsInWorkbook(p_Model)
    m_EfficientFrontierRuntimeSettings = New OptEFRuntimeSettingsInWorkbook(p_Model)
    m_ViewSettings = New OptViewSettingsInWorkbook(p_Model)
  End Sub
End Class
