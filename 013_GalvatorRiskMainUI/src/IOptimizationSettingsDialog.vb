' Edits an OptModel's optimization settings and raises events with the sender/EventArgs signature.
' SetDialogState's p_SettingDefaults is False unless a caller passes it.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main

Public Interface IOptimizationSettingsDialog

#Region "Events"

    Event DefineExcelFormula(ByVal s As Object, ByVal e As EventArgs)

    Event SaveAsDefaults(ByVal s As Object, ByVal e As EventArgs)

    Event ResetToDefaults(ByVal s As Object, ByVal e As EventArgs)

#End Region

#Region "Methods"

    Sub SetDialogState(ByVal p_OptimizationModel As OptModel, Optional ByVal p_SettingDefaults As Boolean = False)

    Sub GetDialogState(ByVal p_OptimizationModel As OptModel)

#End Region

End Interface
