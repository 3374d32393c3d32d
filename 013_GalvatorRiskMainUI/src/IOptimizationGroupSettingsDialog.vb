' Loads an OptAdjustableCellGroup, writes changes back into it, and asks the host for range
' picking through an event.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

Public Interface IOptimizationGroupSettingsDialog

#Region "Events"

    Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)

#End Region

#Region "Methods"

    Sub SetDialogState(ByVal p_GroupSettings As OptAdjustableCellGroup)

    Sub GetDialogState(ByVal p_GroupSettings As OptAdjustableCellGroup)

#End Region

End Interface
