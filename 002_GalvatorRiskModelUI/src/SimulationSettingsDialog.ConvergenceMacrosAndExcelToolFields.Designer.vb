Partial Class SimulationSettingsDialog
  Inherits Galvator.DT.CoreUI.GalvatorDialog
  Implements MainUI.ISimulationSettingsDialog
  Friend WithEvents PalGroupConvergenceTests As DT.CoreUI.PalGroupControl
  Friend WithEvents TLPanelFrameConvergenceTests As TableLayoutPanel
  Friend WithEvents PalTLPCheckConvergenceTestMean As DT.CoreUI.PalTLPCheckEdit
  Friend WithEvents PalTLPCheckConvergenceTestStdDeviation As DT.CoreUI.PalTLPCheckEdit
  Friend WithEvents PalTLPCheckConvergenceTestPercentile As DT.CoreUI.PalTLPCheckEdit
  Friend WithEvents DXComboConvergencePercentile As DevExpress.XtraEditors.ComboBoxEdit
  Friend WithEvents PalGroupConvergenceMonitor As DT.CoreUI.PalGroupControl
  Friend WithEvents TLPanelConvergenceMonitor As TableLayoutPanel
  Friend WithEvents PalGroupConvergenceDefaultOptions As DT.CoreUI.PalGroupControl
  Friend WithEvents TLPanelConvergenceDefaultOptions As TableLayoutPanel
  Friend WithEvents PalTLPLabelConvergenceTolerance As DT.CoreUI.PalTLPLabel
  Friend WithEvents PalTLPLabelConvergenceConfidenceLevel As DT.CoreUI.PalTLPLabel
  Friend WithEvents DXComboConvergenceTolerance As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboConvergenceConfidenceLevel As DevExpress.XtraEditors.ComboBoxEdit
  Friend WithEvents PalRadioGroupMonitor As DT.CoreUI.PalRadioGroup
    Friend WithEvents PalTLPLabelNoCPUs As DT.CoreUI.PalTLPLabel
  Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton
  Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl

  Friend WithEvents PalTLPLabelActiveSimulationNumber As DT.CoreUI.PalTLPLabel
  Friend WithEvents DXCheckEditVBAMacros As DevExpress.XtraEditors.CheckEdit
  Friend WithEvents DXCheckEditExcelTool As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckButtonStaticValues As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckButtonRandomValues As DevExpress.XtraEditors.CheckEdit
  Friend WithEvents DXPanelVBAMacros As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TLPanelVBAMacros As TableLayoutPanel
  Friend WithEvents PalGroupMacros As DT.CoreUI.PalGroupControl
    Friend WithEvents TLPanelRunMacro As TableLayoutPanel
  Friend WithEvents PalTLPCheckMacroBeforeSimulation As DT.CoreUI.PalTLPCheckEdit
  Friend WithEvents PalTLPCheckMacroBeforeRecalc As DT.CoreUI.PalTLPCheckEdit
  Friend WithEvents PalTLPCheckMacroAfterRecalc As DT.CoreUI.PalTLPCheckEdit
  Friend WithEvents PalTLPCheckMacroAfterSimulation As DT.CoreUI.PalTLPCheckEdit
  Friend WithEvents DXTextMacroBeforeSimulation As DevExpress.XtraEditors.TextEdit
  Friend WithEvents DXTextMacroBeforeRecalc As DevExpress.XtraEditors.TextEdit
  Friend WithEvents DXTextMacroAfterRecalc As DevExpress.XtraEditors.TextEdit
  Friend WithEvents DXTextMacroAfterSimulation As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalGroupMacroAdditionalCalculations As DT.CoreUI.PalGroupControl
    Friend WithEvents TLPanelMacroAdditionalCalculations As TableLayoutPanel
    Friend WithEvents PalRadioGroupMacroAdditionalCalculations As DT.CoreUI.PalRadioGroup
    Friend WithEvents TLPanelGoalSeekTool As TableLayoutPanel
  Friend WithEvents PalTLPLabelExcelToolTargetCell As DT.CoreUI.PalTLPLabel
  Friend WithEvents PalTLPLabelExcelToolValue As DT.CoreUI.PalTLPLabel
  Friend WithEvents PalTLPLabelExcelToolChangeCell As DT.CoreUI.PalTLPLabel
  Friend WithEvents PalRangeSelectorExcelToolTargetCell As DT.XLUtil.ExcelTextEdit
  Friend WithEvents PalRangeSelectorExcelToolChangeCell As DT.XLUtil.ExcelTextEdit
  Friend WithEvents DXTextExcelToolValue As DevExpress.XtraEditors.TextEdit
  Friend WithEvents DXLabelExcelToolDescription As DevExpress.XtraEditors.LabelControl
  Friend WithEvents DXSeparatorExcelTool As DevExpress.XtraEditors.SeparatorControl
  Friend WithEvents PalTLPCheckConvergenceTesting As DT.CoreUI.PalTLPCheckEdit
  Friend WithEvents PalTLPLabelConvergenceTestingPeriodSuffix As DT.CoreUI.PalTLPLabel
  Friend WithEvents DXTextConvergenceTestingPeriod As DevExpress.XtraEditors.TextEdit
  Friend WithEvents PalComboNoCPUs As DT.CoreUI.PalComboEdit
    Friend WithEvents PalLabelAutoMaximum As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextAutoMaximum As DT.CoreUI.PalTextEdit
End Class 'SimulationSettingsDialog
