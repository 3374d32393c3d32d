' Builds the in-memory engine, macro, runtime, efficient frontier runtime and view settings on the
' same model, so none of them is read from or written to the workbook.
Option Strict On
Option Explicit On

Public Class OptOptimizationSettingsInMemory
	Inherits OptOptimizationSettings

   Public Sub New(ByVal p_Model As OptModelInMemory)
     MyBase.New(p_Model)
     m_EngineSettings = New OptEngineSettingsInMemory(p_Model)
     m_MacroSettings = New OptMacroSettingsInMemory(p_Model)
     m_RuntimeSettings = New OptRuntimeSettingsInMemory(p_Model)
     m_EfficientFrontierRuntimeSettings = New OptEFRuntimeSettingsInMemory(p_Model)
     m_ViewSettings = New OptViewSettingsInMemory(p_Model)
   End Sub
 End Class
