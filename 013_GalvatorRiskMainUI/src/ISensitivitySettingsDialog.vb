''' <summary>
''' Sensitivity settings dialog: SetDialogState loads a SensitivitySettings, GetDialogState copies
''' the edits back through a ByRef argument, and two events ask to save or restore defaults.
''' </summary>
Public Interface ISensitivitySettingsDialog
	Event SetAsDefaults as SetAsDefaultsEventHandler
	Event ResetToDefaults as ResetToDefaultsEventHandler

	Enum DisplayMode
		NoGraph = 0
		TornadoGraph = 1
		SpiderGraph = 2
		PreferencesDialog = 3
		ReportsDialogOutputReport = 4
		ReportsDialogSensitivityReport = 5
		SensitivityAnalysis = 6
	End Enum        '--  DisplayMode

	Delegate Sub SetAsDefaultsEventHandler ()
	Delegate Sub ResetToDefaultsEventHandler ()

	Sub SetDialogState (p_Settings as Risk.Main.SensitivitySettings)
	Sub GetDialogState (byref p_Settings as Risk.Main.SensitivitySettings)

End Interface
