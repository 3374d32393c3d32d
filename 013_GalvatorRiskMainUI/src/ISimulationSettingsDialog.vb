''' <summary>
''' Simulation settings dialog laid out in the tabs of the Tab enum, with ActiveTab choosing the
''' visible one. Its events ask the host to handle defaults, open an Excel range selector or open
''' the simulation names dialog. The two Closed methods hand back the results of the names dialog
''' and of a report settings dialog.
''' </summary>
Public Interface ISimulationSettingsDialog
	Enum Tab
		General = 0
		View
		Sampling
		Macro
		Convergence
		Sensitivity
		Correlation
		Options
	End Enum

	Event ResetToDefaults as ResetToDefaultsEventHandler
	Event SetAsDefaults as SetAsDefaultsEventHandler
	Event DisplayExcelRangeSelector As DisplayExcelRangeSelectorEventHandler
	Event DisplaySimulationNamesDialog As DisplaySimulationNamesDialogEventHandler


	Property ActiveTab() As Tab

	Delegate Sub DisplayExcelRangeSelectorEventHandler(p_Args as DT.XLUtil.ExcelRangeSelectorEventArgs)
	Delegate Sub DisplaySimulationNamesDialogEventHandler (p_Settings as SimulationNamesSettings)
	Delegate Sub ResetToDefaultsEventHandler ()
	Delegate Sub SetAsDefaultsEventHandler ()

	Sub SetDialogState (p_Settings as Risk.Main.SimulationSettings)
	Sub GetDialogState (p_Settings As Risk.Main.SimulationSettings)

	Sub ReportSettingsDialogClosed (p_ReportsSelected As Boolean)
	Sub SimulationNamesDialogClosed (p_SimulationNames As String())
End Interface
