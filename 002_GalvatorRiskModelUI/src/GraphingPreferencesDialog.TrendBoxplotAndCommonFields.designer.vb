Imports DevExpress.XtraEditors
Imports Galvator.DT.CoreUI

Partial Public Class GraphingPreferencesDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements Galvator.Risk.MainUI.IGraphingPreferencesDialog


    Friend WithEvents TLPanelTrendStatistics As TableLayoutPanel
        Friend WithEvents PalEnumComboTrendOuterBandStatistic As Galvator.DT.CoreUI.PalEnumCombo
        Friend WithEvents PalEnumComboTrendCenterlineStatistic As Galvator.DT.CoreUI.PalEnumCombo
        Friend WithEvents DXLabelTrendCenterlineStatistic As DevExpress.XtraEditors.LabelControl
        Friend WithEvents DXLabelTrendOuterBandStatistic As DevExpress.XtraEditors.LabelControl
        Friend WithEvents DXLabelTrendInnerBandStatistic As DevExpress.XtraEditors.LabelControl
        Friend WithEvents PalEnumComboTrendInnerBandStatistic As Galvator.DT.CoreUI.PalEnumCombo
        Friend WithEvents DXGroupTrendDisplay As DevExpress.XtraEditors.GroupControl
        Friend WithEvents TLPanelTrendDisplay As TableLayoutPanel
        Friend WithEvents DXCheckTrendDisplayLegend As CheckEdit
        Friend WithEvents DXGroupTrendAutomaticColors As DevExpress.XtraEditors.GroupControl
        Friend WithEvents TLPanelTrendAutomaticColors As TableLayoutPanel
        Friend WithEvents DXLabelTrendCenterlineColor As DevExpress.XtraEditors.LabelControl
        Friend WithEvents DXLabelTrendInnerBandColor As DevExpress.XtraEditors.LabelControl
        Friend WithEvents DXLabelTrendOuterBandColor As DevExpress.XtraEditors.LabelControl
        Friend WithEvents PalColorTrendCenterline As DT.CoreUI.PalColorPicker
        Friend WithEvents PalColorTrendInnerBand As DT.CoreUI.PalColorPicker
        Friend WithEvents PalColorTrendOuterBand As DT.CoreUI.PalColorPicker
        Friend WithEvents TLPanelBoxplot As TableLayoutPanel
        Friend WithEvents DXGroupBoxplotStatistics As DevExpress.XtraEditors.GroupControl
        Friend WithEvents TLPanelBoxplotStatistics As TableLayoutPanel
        Friend WithEvents PalEnumComboBoxplotOuterBandStatistic As Galvator.DT.CoreUI.PalEnumCombo
        Friend WithEvents PalEnumComboBoxplotCenterlineStatistic As Galvator.DT.CoreUI.PalEnumCombo
        Friend WithEvents DXLabelBoxplotCenterlineStatistic As DevExpress.XtraEditors.LabelControl
        Friend WithEvents DXLabelBoxplotOuterBandStatistic As DevExpress.XtraEditors.LabelControl
        Friend WithEvents DXLabelBoxplotInnerBandStatistic As DevExpress.XtraEditors.LabelControl
        Friend WithEvents PalEnumComboBoxplotInnerBandStatistic As Galvator.DT.CoreUI.PalEnumCombo
        Friend WithEvents DXGroupBoxplotDisplay As DevExpress.XtraEditors.GroupControl
        Friend WithEvents TLPanelBoxplotDisplay As TableLayoutPanel
        Friend WithEvents DXCheckBoxplotDisplayCenterlineLabels As CheckEdit
        Friend WithEvents DXCheckBoxplotDisplayLegend As CheckEdit
        Friend WithEvents DXGroupBoxplotAutomaticColors As DevExpress.XtraEditors.GroupControl
        Friend WithEvents TLPanelBoxplotAutomaticColors As TableLayoutPanel
        Friend WithEvents DXLabelBoxplotBoxFillColor As DevExpress.XtraEditors.LabelControl
        Friend WithEvents PalColorBoxplotBoxFill As DT.CoreUI.PalColorPicker
        Friend WithEvents TLPanelCommon As TableLayoutPanel
        Friend WithEvents DXGroupCommonTickOrientation As DevExpress.XtraEditors.GroupControl
        Friend WithEvents BehaviorManager1 As DevExpress.Utils.Behaviors.BehaviorManager
        Friend WithEvents TLPanelDistributionDisplay As TableLayoutPanel
        Friend WithEvents DXCheckDistributionSuppressYAxisForNonCumulativeGraphs As CheckEdit
        Friend WithEvents DXCheckDistributionDisplayMarkers As CheckEdit
        Friend WithEvents DXCheckDistributionDisplayLegend As CheckEdit
        Friend WithEvents DXCheckDistributionDisplayDelimiters As CheckEdit
        Friend WithEvents DXCheckScatterDisplayLegend As CheckEdit
        Friend WithEvents TLPanelCommonTickOrientation As TableLayoutPanel
        Friend WithEvents PalRadioGroupCommonTickOrientation As Galvator.DT.CoreUI.PalRadioGroup
        Friend WithEvents DXLabelTrendHistoricalDataColor As DevExpress.XtraEditors.LabelControl
        Friend WithEvents PalColorTrendHistoricalData As DT.CoreUI.PalColorPicker
        Friend WithEvents DXLabelTrendSamplePathColor As DevExpress.XtraEditors.LabelControl
        Friend WithEvents PalColorTrendSamplePath As DT.CoreUI.PalColorPicker
        Friend WithEvents PalEnumComboDistributionLegendView As Galvator.DT.CoreUI.PalEnumCombo
        Friend WithEvents PalDistDelimiterEditor As PalDistDelimiterPopupEditor
        Friend WithEvents PalDistMarkedValuesEditor As PalDistMarkedValuesPopupEditor
        Friend WithEvents PalDistLegendStatisticsEditor As PalDistLegendStatisticsPopupEditor
        Friend WithEvents DXLabelDistributionLegendStatistics As LabelControl
    Friend WithEvents PalColorTornadoSensitivityBarComplementary As DT.CoreUI.PalColorPicker
    Friend WithEvents DXLabelTornadoSensitivityBarColorComplementary As DevExpress.XtraEditors.LabelControl
End Class
