' Declares a dialog that is loaded with fit results and function options and returns the edited
' FitFunctionOptions through GetDialogState's ByRef argument.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IFitWriteToExcelDialog

#Region "Public Methods"

    Sub SetDialogState(ByVal p_FitResult As FitResultCollection,
                       ByVal p_FunctionOptions As FitFunctionOptions)
    Sub GetDialogState(ByRef p_FunctionOptions As FitFunctionOptions)

#End Region

End Interface
