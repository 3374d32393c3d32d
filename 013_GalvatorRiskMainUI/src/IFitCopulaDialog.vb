' Declares the fit-copula dialog's contract. SetDialogState loads a CopulaFitDefinition,
' GetDialogState returns FitCopulaDialogResults, and range picking is delegated to a listener.
Option Strict On
Option Explicit On

Imports Galvator.Risk.Main

Public Interface IFitCopulaDialog

#Region "Events"

    Event DisplayExcelRangeSelector(ByVal p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs)

#End Region

#Region "Public Methods"

    Function GetDialogState() As FitCopulaDialogResults
    Sub SetDialogState(ByVal p_FitDefinition As CopulaFitDefinition)

#End Region

End Interface
