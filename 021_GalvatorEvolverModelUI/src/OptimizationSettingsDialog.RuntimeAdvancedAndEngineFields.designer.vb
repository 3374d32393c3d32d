Partial Public Class OptimizationSettingsDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IOptimizationSettingsDialog

    Friend WithEvents XtraTabControlOptimizationSettings As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents DXTabPageRuntime As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageAdvanced As DevExpress.XtraTab.XtraTabPage

    Friend WithEvents TableLayoutPanelStandardOptimizationRuntime As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckTrials As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckTime As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckProgress As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPLabelProgressMaximumChange As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelProgressNumberTrials As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPCheckFormulaStoppingCondition As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckStopOnError As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTextEditTrialsCount As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditTimeSpan As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditProgressMaximumChange As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditProgressTrialsCount As DT.CoreUI.PalTextEdit
    Friend WithEvents PalEnumComboTimeUnit As DT.CoreUI.PalEnumCombo
    Private WithEvents DXButtonFormulaEx As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TableLayoutPanelEFOptimizationRuntime As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckEFTrialsPerConstraininfValue As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditEFTime As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditEFProgress As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPLabelEFProgressMaximumChange As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelEFProgressNumberTrials As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditEFTrialsCount As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditEFTimeSpan As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditEFProgressMaximumChange As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditEFProgressTrialsCount As DT.CoreUI.PalTextEdit
    Friend WithEvents PalEnumComboEFTimeSpanUnit As DT.CoreUI.PalEnumCombo
    Friend WithEvents TableLayoutPanelAdvancedOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckEditAtStartOptimization As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditAfterStoringOutput As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckEditAtEndOptimization As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTextEditAtStartOptimizationMacroName As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditAfterStoringOutputMacroName As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTextEditEndOptimizationMacroName As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTLPCheckEditMinimizeExcel As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalEnumComboEditRecalculations As DT.CoreUI.PalEnumCombo
    Private WithEvents PanelControl1 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXDropDownButtonDefaults As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PalGroupControlDuringOptimization As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanelMultipleCPUsOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupControlRunExcelMacro As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanelRunExcelMacro As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupControlEngineSettings As DT.CoreUI.PalGroupControl
    Friend WithEvents TableLayoutPanelOptimizationEngineOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalComboEditGAMutationRate As DT.CoreUI.PalComboEdit
    Friend WithEvents PalTLPLabelGAMutationRate As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditGACrossoverRate As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTLPLabelGACrossoverRate As DT.CoreUI.PalTLPLabel

End Class
