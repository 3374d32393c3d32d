Imports Galvator.DT.CoreUI

Partial Class SimulationSettingsDialog
    Inherits GalvatorDialog
    Implements Galvator.Risk.MainUI.ISimulationSettingsDialog

#Region " Windows Form Designer generated code "

    Public WithEvents DXTabCtrlMain As DevExpress.XtraTab.XtraTabControl
    Public WithEvents DXTabPageGeneral As DevExpress.XtraTab.XtraTabPage
    Public WithEvents DXTabPageView As DevExpress.XtraTab.XtraTabPage
    Public WithEvents DXTabPageSampling As DevExpress.XtraTab.XtraTabPage
    Public WithEvents DXTabPageMacros As DevExpress.XtraTab.XtraTabPage
    Public WithEvents DXTabPageConvergence As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelGeneral As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupStandardRecalc As PalGroupControl
    Friend WithEvents TLPanelStandardRecalc As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXComboStaticValueDefaultPercentile As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboStaticValueDefault As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTLPLabelStaticValueDefault As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelStaticValueDefaultPercentile As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents DXTextActiveSimulationNumber As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalGroupSimulationRuntime As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TLPanelSimulationRuntime As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXComboNoSimulations As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboNoIterations As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTLPLabelNoIterations As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelNoSimulations As Galvator.DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelMultipleCpuSupport As PalTLPLabel
    Friend WithEvents DXComboMultipleCPUSupport As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXButtonSimulationNames As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TLPanelView As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupDefaultResultsDisplay As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents PalRadioGroupAutomaticResults As Galvator.DT.CoreUI.PalRadioGroup
    Friend WithEvents PalGroupViewOptions As Galvator.DT.CoreUI.PalGroupControl
    Friend WithEvents TLPanelViewOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckMinimizeExcel As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckShowSimulationProgressWindow As PalTLPCheckEdit
    Friend WithEvents PalTLPCheckLiveUpdate As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckShowExcelRecalculations As Galvator.DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckPauseOnOutputErrors As PalTLPCheckEdit
    Friend WithEvents TLPanelSampling As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupRandomNumbers As PalGroupControl
    Friend WithEvents TLPanelRandomNumbers As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelSamplingType As PalTLPLabel
    Friend WithEvents PalTLPLabelRandomNumberGenerator As PalTLPLabel
    Friend WithEvents PalTLPLabelInitialSeed As PalTLPLabel
    Friend WithEvents PalTLPLabelSeedForMultipleSimulations As PalTLPLabel
    Friend WithEvents DXComboSamplingType As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboRandomNumberGenerator As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboInitialSeed As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboMultipleSimulationsSeed As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXTextInitialSeed As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalGroupOtherSamplingOptions As PalGroupControl
    Friend WithEvents TLPanelOtherSamplingOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPLabelCollectDistributionSamples As PalTLPLabel
    Friend WithEvents PalTLPLabelSmartSensitivityAnalysis As PalTLPLabel
    Friend WithEvents PalTLPLabelUpdateStatisticFunctions As PalTLPLabel
    Friend WithEvents DXComboCollectDistributionSamples As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboSmartSensitivityAnalysis As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboUpdateStatisticFunctions As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents TLPanelMacros As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupRunDuringSimulation As PalGroupControl
    Friend WithEvents TLPanelMacroMode As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXComboExcelTool As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXPanelMacros As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXPanelExcelTool As DevExpress.XtraEditors.PanelControl
    Friend WithEvents TLPanelExcelTool As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGroupExcelTool As PalGroupControl
    Friend WithEvents TLPanelConvergence As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TLPanelConvergenceOptions As System.Windows.Forms.TableLayoutPanel

#End Region

End Class
