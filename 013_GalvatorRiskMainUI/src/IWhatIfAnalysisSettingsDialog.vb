''' <summary>
''' What-if analysis settings dialog. Unlike the sibling dialogs, its defaults events use the sender
''' and EventArgs pattern. Other events ask for a range selector or the search ranges dialog, and
''' SetDialogState takes a flag, false unless given, for loading defaults.
''' </summary>
Public Interface IWhatIfAnalysisSettingsDialog
	Event SetAsDefaults as SetAsDefaultsEventHandler
	Event ResetToDefaults as ResetToDefaultsEventHandler
	Event DisplayExcelRangeSelector As DisplayExcelRangeSelectorEventHandler
	Event DisplaySearchRangesDialog As DisplaySearchRangesDialogEventHandler

	Delegate Sub SetAsDefaultsEventHandler(s as Object, e as System.EventArgs)
	Delegate Sub ResetToDefaultsEventHandler(s as Object, e as System.EventArgs)
	Delegate Sub DisplayExcelRangeSelectorEventHandler(p_Args as DT.XLUtil.ExcelRangeSelectorEventArgs)
	Delegate Sub DisplaySearchRangesDialogEventHandler()

	Sub SetDialogState (p_Settings as Risk.Main.WhatIfAnalysisSettings, optional p_SettingDefaults as Boolean = false)
	Sub GetDialogState (p_Settings as Risk.Main.WhatIfAnalysisSettings)

End Interface
