' Dialog that shows a Copula for writing to a worksheet and can request an Excel range selector.
Imports Galvator.Risk.Main

Public Interface IWriteToSpreadsheetDialog

	Event DisplayExcelRangeSelector As DisplayExcelRangeSelectorEventHandler

	Delegate Sub DisplayExcelRangeSelectorEventHandler(p_Args as DT.XLUtil.ExcelRangeSelectorEventArgs)

	Sub SetDialogState (p_Copula As Copula )

End Interface
