''' <summary>
''' Template sheet settings dialog that loads and returns TemplateSheetSettings, exposes its
''' RiskContext, and raises events to save or restore defaults.
''' </summary>
Public Interface ITemplateSheetDialog
  Event SetAsDefaults As SetAsDefaultsEventHandler
  Event ResetToDefaults As ResetToDefaultsEventHandler

  Delegate Sub SetAsDefaultsEventHandler()
  Delegate Sub ResetToDefaultsEventHandler()

  Sub SetDialogState(p_Settings As Risk.Main.TemplateSheetSettings)
  Sub GetDialogState(ByRef p_ReportType As Risk.Main.TemplateSheetSettings)

  ReadOnly Property Context As Risk.Main.RiskContext

End Interface
