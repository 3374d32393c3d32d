Option Explicit On
Option Strict On

Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil

Public Interface IOptimizationConstraintAdvancedOptions

#Region "Events"

    Event DisplayExcelFunctionSelector(ByVal p_Args As ExcelUserFormulaEventArgs)

#End Region

#Region "Methods"

    ''' <summary>
    ''' This uses the same OptConstraint type as IOptimizationConstraintDialog, so one
    ''' constraint object can pass between both dialogs.
    ''' </summary>
    Sub SetDialogState(ByVal p_Constraint As OptConstraint)

    Sub GetDialogState(ByVal p_Constraint As OptConstraint)

    ''' <summary>Shows the rows that fit the constraint's kind and mode.</summary>
    Sub UpdateDialog()

#End Region

End Interface
