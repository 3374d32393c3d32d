' Time series fitting setup dialog, laid out in the tabs of the Tab enum, that loads and saves a
' TSFittingSetup. Flags tell the state methods when the transfer is for defaults.
' GetDataForSingleFitting returns its data as a Double array through a ByRef argument.
Imports Galvator.Risk.Main

Public Interface ITSFittingSetupDialog
	Enum Tab
		Data = 0
		Models
		Report
		Output
		Results
		Diagnostics
	End Enum

	Event SetAsDefaults As SetAsDefaultsEventHandler
	Event ResetToDefaults As ResetToDefaultsEventHandler
	Event DisplayExcelRangeSelector As DisplayExcelRangeSelectorEventHandler

	Property ActiveTab() As Tab

	Delegate Sub SetAsDefaultsEventHandler()
	Delegate Sub ResetToDefaultsEventHandler()
	Delegate Sub DisplayExcelRangeSelectorEventHandler(p_Args As DT.XLUtil.ExcelRangeSelectorEventArgs)

	Sub SetDialogState(p_Settings As TSFittingSetup, p_ForResetToDefaults As Boolean)
	Sub GetDialogState(ByRef p_Settings As TSFittingSetup, p_ForSaveAsDefaults As Boolean)
	Function GetDataForSingleFitting(ByVal p_Settings As TSFittingSetup, ByRef p_Data() As Double) As Boolean
End Interface
