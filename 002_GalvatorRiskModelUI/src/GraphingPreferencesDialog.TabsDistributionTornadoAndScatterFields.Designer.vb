Partial Class GraphingPreferencesDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IGraphingPreferencesDialog

#Region " Windows Form Designer generated code "
    Friend WithEvents DXTabMain As DevExpress.XtraTab.XtraTabControl
    Friend WithEvents DXTabPageDistribution As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageTornado As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageScatter As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageTrend As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXTabPageBoxplot As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelDistribution As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupDistributionAutomaticColors As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelDistributionAutomaticColors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelDistributionSimulatedOutputColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelDistributionSimulatedInputColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelDistributionInputOverlayColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelDistributionTheoreticalColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalColorDistributionSimulatedOutput As DT.CoreUI.PalColorPicker
    Friend WithEvents PalColorDistributionSimulatedInput As DT.CoreUI.PalColorPicker
    Friend WithEvents PalColorDistributionInputOverlay As DT.CoreUI.PalColorPicker
    Friend WithEvents PalColorDistributionTheoretical As DT.CoreUI.PalColorPicker
    Friend WithEvents DXGroupDistributionCurves As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelDistributionCurves As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalEnumComboDistributionNumHistogramBins As DT.CoreUI.PalComboEdit
    Friend WithEvents PalEnumComboDistributionPreferredFormat As DT.CoreUI.PalEnumCombo
    Friend WithEvents DXLabelDistributionPreferredFormat As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelDistributionNumHistogramBins As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelDistributionCumulativeOverlay As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalEnumComboDistributionCumulativeOverlay As DT.CoreUI.PalEnumCombo
    Friend WithEvents DXGroupDistributionDisplay As DevExpress.XtraEditors.GroupControl
    Friend WithEvents DXTabPageCommon As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelTornado As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupTornadoSensitivityCalculations As DT.CoreUI.PalGroupControl
    Friend WithEvents TLPanelTornadoSensitivityCalculations As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalEnumComboTornadoSensitivityCalculationMethod As DT.CoreUI.PalEnumCombo
    Friend WithEvents DXLabelTornadoSensitivityCalculationMethod As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXGroupTornadoScenarioCalculations As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelTornadoScenarioCalculations As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupTornadoAutomaticColors As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelTornadoAutomaticColors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelTornadoSensitivityBarColorPrimary As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelTornadoScenarioBarColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalColorTornadoSensitivityBarPrimary As DT.CoreUI.PalColorPicker
    Friend WithEvents PalColorTornadoScenarioBar As DT.CoreUI.PalColorPicker
    Friend WithEvents PalLabelTornadoScenario3 As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalLabelTornadoScenario2 As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXButtonTornadoEditScenarios As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents PalLabelTornadoScenario1 As DT.CoreUI.PalTLPLabel
    Friend WithEvents DXButtonTornadoSensitivityDetails As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents TLPanelScatter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupScatterDisplay As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelScatterDisplay As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckScatterDisplayDelimiters As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXGroupScatterAutomaticColors As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelScatterAutomaticColors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelScatterNormalColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelScatterHighlightPrimaryColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelScatterHighlightSecondaryColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalColorScatterNormal As DT.CoreUI.PalColorPicker
    Friend WithEvents PalColorScatterHighlightSecondary As DT.CoreUI.PalColorPicker
    Friend WithEvents PalColorScatterHighlightPrimary As DT.CoreUI.PalColorPicker
    Friend WithEvents PalEnumComboScatterLegendView As DT.CoreUI.PalEnumCombo
    Friend WithEvents TLPanelTrend As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupTrendStatistics As DevExpress.XtraEditors.GroupControl
#End Region

End Class
