' Edits a list of Double values. GetDialogState is ByRef, so the implementer can hand back a
' different list.
Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

Public Interface IOptimizationConstraintTableValuesDialog

#Region "Events"

    Event DisplayExcelRangeSelector(ByVal p_Args As ExcelRangeSelectorEventArgs)

#End Region

#Region "Methods"

    Sub SetDialogState(ByVal p_Values As List(Of Double))

    Sub GetDialogState(ByRef p_Values As List(Of Double))

#End Region

End Interface
