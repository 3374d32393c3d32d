Imports Galvator.DT.CoreUI

Partial Class GraphingPreferencesDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    Friend WithEvents PalColorDistributionRISKOptimizerOriginal As PalColorPicker
    Friend WithEvents DXLabelDistributionRISKOptimizerOriginal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalEnumComboBoxplotLegendView As PalEnumCombo
    Friend WithEvents DXCheckBoxplotDisplayOutliers As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXTabPageLetterValue As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelLetterValue As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupLetterValueDisplay As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelLetter As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalEnumComboLetterValueLegendView As PalEnumCombo
    Friend WithEvents DXCheckLetterValueDisplayCenterlineLabels As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXCheckLetterValueDisplayLegend As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXGroupLetterValueAutomaticColors As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelLetterValueAutomaticColors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelLetterValueBoxFillColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalColorLetterValueBoxFill As PalColorPicker
    Friend WithEvents DXTabPageGantt As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelGantt As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupGanttDisplay As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelGanttDisplay As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckGanttDisplayTaskNames As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXGroupGanttAutomaticColors As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelGanttAutomaticColors As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXLabelGanttModeStandardOriginal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttModeProbabilisticOriginal As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttModeProbabilisticIteration As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttModeStandardIteration As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttSummaryTaskStandardColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttModeStandard As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalColorGanttSummaryTaskStandardOriginal As PalColorPicker
    Friend WithEvents PalColorGanttSummaryTaskStandardIteration As PalColorPicker
    Friend WithEvents PalColorGanttTaskBaselineOriginal As PalColorPicker
    Friend WithEvents DXLabelGanttBaselineStandardColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttTaskProbabilisticTailsColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalColorGanttTaskProbabilisticTails As PalColorPicker
    Friend WithEvents DXLabelGanttTaskProbabilisticMarkersColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalColorGanttTaskProbabilisticMarkers As PalColorPicker
    Friend WithEvents DXGroupGanttStatistics As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelGanttStatistics As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalEnumComboGanttMiddlePoint As PalEnumCombo
    Friend WithEvents DXLabelGanttMiddlePoint As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttPTails As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalComboGanttStartPTail As PalComboEdit
    Friend WithEvents PalComboGanttFinishPTail As PalComboEdit
    Friend WithEvents DXLabelGanttTaskStandardColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttModeProbabilistic As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttSummaryTaskProbabilisticColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttTaskProbabilisticColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents DXLabelGanttProbabilisticBarColor As DevExpress.XtraEditors.LabelControl
    Friend WithEvents PalColorGanttSummaryTaskProbabilisticOriginal As PalColorPicker
    Friend WithEvents PalColorGanttTaskStandardIteration As PalColorPicker
    Friend WithEvents PalColorGanttTaskStandardOriginal As PalColorPicker
    Friend WithEvents PalColorGanttTaskProbabilisticBar As PalColorPicker
    Friend WithEvents PalColorGanttSummaryTaskProbabilisticIteration As PalColorPicker
    Friend WithEvents PalColorGanttTaskProbabilisticOriginal As PalColorPicker
    Friend WithEvents PalColorGanttTaskProbabilisticIteration As PalColorPicker
    Friend WithEvents DXCheckGanttDisplaySemiTransparentColors As DevExpress.XtraEditors.CheckEdit
    Friend WithEvents DXGroupCriticalPath As DevExpress.XtraEditors.GroupControl
    Friend WithEvents tableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalColorCriticalPathIterationTasks As PalColorPicker
End Class
