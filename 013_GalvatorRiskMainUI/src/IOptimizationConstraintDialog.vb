' Defines a constraint editor that loads an OptConstraint with SetDialogState and writes edits
' back with GetDialogState. Its events ask the host to open range, function, advanced-options and
' value-table dialogs. The host reports each outcome through AdvancedOptionsClosed or
' TableOfValuesClosed.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

Public Interface IOptimizationConstraintDialog

#Region "Events"

    Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)

    Event DisplayExcelFunctionDefinition(ByVal p_Args As ExcelUserFormulaEventArgs)

    Event DisplayAdvancedOptionsDialog(ByVal p_Constraint As OptConstraint, ByVal p_EfficientFrontierConstraint As Boolean)

    Event DisplayTableOfValuesDialog(ByVal p_Values As List(Of Double))

#End Region

#Region "Methods"

    Sub SetDialogState(ByVal p_Constraint As OptConstraint)

    Sub GetDialogState(ByVal p_Constraint As OptConstraint)

    Sub AdvancedOptionsClosed(ByVal p_Cancelled As Boolean)

    Sub TableOfValuesClosed(ByVal p_Cancelled As Boolean, ByVal p_NewValues As List(Of Double))

#End Region

    Sub UpdateDialog()

End Interface
