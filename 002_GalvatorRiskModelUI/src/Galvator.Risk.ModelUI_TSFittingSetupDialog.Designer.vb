Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports DevExpress.XtraEditors

Partial Public Class TSFittingSetupDialog
    Inherits GalvatorDialog

    Friend WithEvents TLPanelMain As System.Windows.Forms.TableLayoutPanel
    Public WithEvents DXTabCtrlMain As DevExpress.XtraTab.XtraTabControl
    Public WithEvents DXTabPageData As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelData As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupDataTransformation As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelDataTransformation As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupDataSet As DevExpress.XtraEditors.GroupControl
    Public WithEvents DXTabPageModelsToFit As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents TLPanelSeries As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXCheckedListModels As DevExpress.XtraEditors.CheckedListBoxControl
    Public WithEvents DXTabPageReport As DevExpress.XtraTab.XtraTabPage
    Friend WithEvents DXGroupReportOptions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelPreview As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalGraphCtrlData As DT.Graphing.GraphControl
    Friend WithEvents TLPanelDataSet As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents ExcelTextInputDataRange As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents PalTLPLabelTimeSeriesName As PalTLPLabel
    Friend WithEvents PalTLPLabelInputDataRange As PalTLPLabel
    Friend WithEvents DXTextTimeSeriesName As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalTLPCheckTransformDetrend As PalTLPCheckEdit
    Friend WithEvents PalTLPCheckTransformDeseasonalize As PalTLPCheckEdit
    Friend WithEvents PalTLPLabelShift As PalTLPLabel
    Friend WithEvents PalTLPLabelNumberOfSeasons As PalTLPLabel
    Friend WithEvents PalTLPCheckTransformFunction As PalTLPCheckEdit
    Friend WithEvents PalTLPLabelAutoDetectStatusMessage As PalTLPLabel
    Friend WithEvents TLPanelReportOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents PalTLPCheckBatchFitReportIncludesDetailWorksheets As PalTLPCheckEdit
    Friend WithEvents PalTLPCheckBatchFitReportIncludesCorrelations As PalTLPCheckEdit
    Friend WithEvents PalTLPLabelReportPlacement As PalTLPLabel
    Friend WithEvents DXTextShift As DevExpress.XtraEditors.TextEdit
    Friend WithEvents DXTextNumberOfSeasons As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalTLPCheckTransformAutoDetect As PalTLPCheckEdit
    Friend WithEvents DXButtonAutoDetect As DevExpress.XtraEditors.SimpleButton
    Friend WithEvents DXComboDeseasonalize As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboDetrend As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboBoxCox As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents DXComboReportPlacement As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalGraphCtrlAutocorrelations As DT.Graphing.GraphControl
    Friend WithEvents PalGraphCtrlPartialAutocorrelations As DT.Graphing.GraphControl
    Friend WithEvents TLPanelReport As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXGroupFittingOptions As DevExpress.XtraEditors.GroupControl
    Friend WithEvents TLPanelFittingOptions As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXComboBestFitStatistic As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTLPLabelStatistic As PalTLPLabel
    Friend WithEvents DXTextNumberOfElements As DevExpress.XtraEditors.TextEdit
    Friend WithEvents PalTLPLabelNumberOfElements As PalTLPLabel
    Friend WithEvents DXComboStartingPoint As DevExpress.XtraEditors.ComboBoxEdit
    Friend WithEvents PalTLPLabelStartingPoint As PalTLPLabel
    Friend WithEvents PalTLPLabelPreview As PalTLPLabel
    Friend WithEvents TLPanelPreviewLabels As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents DXDropButtonSelect As DevExpress.XtraEditors.DropDownButton
End Class
