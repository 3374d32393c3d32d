' Defines how an OptModel is edited through SetDialogState and GetDialogState. Its events ask the
' host to pick ranges, add an adjustable group, or open the group-settings or constraint dialogs.
' The host answers through the matching Closed or AdjustableGroupAdded methods, which supply the
' new group and its first range.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

Public Interface IOptimizationModelDialog

#Region "Events"

    Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)

    Event DisplayGroupSettingsDialog(ByVal p_GroupSettings As OptAdjustableCellGroup)

    Event AddAdjustableGroup()

    Event DisplayConstraintsDialog(ByVal p_Constraint As OptConstraint, ByVal p_IsIfficientFrontierModel As Boolean)

#End Region

#Region "Methods"

    Sub SetDialogState(ByVal p_OptimizationModel As OptModel)

    Sub GetDialogState(ByVal p_OptimizationModel As OptModel)

    Sub GroupSettingsDialogClosed(ByVal p_Cancelled As Boolean)

    Sub AdjustableGroupAdded(ByVal p_Group As OptAdjustableCellGroupInMemory, ByVal p_FirstRange As Microsoft.Office.Interop.Excel.Range)

    Sub ConstraintsDialogClosed(ByVal p_Cancelled As Boolean)

#End Region

End Interface
