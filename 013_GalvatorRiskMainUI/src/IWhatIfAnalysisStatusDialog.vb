''' <summary>
''' Status dialog showing what-if settings with model counts, with an event asking to open the
''' settings.
''' </summary>
Public Interface IWhatIfAnalysisStatusDialog
	Event DisplaySettingsDialog As DisplaySettingsDialogEventHandler

	Delegate Sub DisplaySettingsDialogEventHandler(s As Object, e As System.EventArgs)

	Sub SetDialogState(ByVal p_Settings As Risk.Main.WhatIfAnalysisSettings, ByVal p_ModelData As WhatIfAnalysisModelData)
End Interface
