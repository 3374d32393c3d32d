''' <summary>
''' Dialog for function swap thumbnail settings, read back by reference, with events for saving or
''' restoring defaults.
''' </summary>
Public Interface IThumbnailSettingsDialog
	Event SetAsDefaults as SetAsDefaultsEventHandler
	Event ResetToDefaults as ResetToDefaultsEventHandler

	Delegate Sub SetAsDefaultsEventHandler ()
	Delegate Sub ResetToDefaultsEventHandler ()

	Sub SetDialogState (p_Settings as Risk.Main.FunctionSwapThumbnailSettings)
	Sub GetDialogState (byref p_Settings as Risk.Main.FunctionSwapThumbnailSettings)

End Interface
