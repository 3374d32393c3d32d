Partial Class DefineCopulaDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    Friend WithEvents TLPanelTop As TableLayoutPanel
    Friend WithEvents PalTLPLabelName As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelLocation As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelCopulaType As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelEmpiricalSource As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelDisplayInstance As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTLPLabelStdParameter As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditName As DT.CoreUI.PalTextEdit
    Friend WithEvents ExcelTextEditLocation As DT.XLUtil.ExcelTextEdit
    Friend WithEvents ExcelTextEditEmpiricalSource As DT.XLUtil.ExcelTextEdit
    Friend WithEvents PalComboEditDisplayInstance As DT.CoreUI.PalComboEdit
    Friend WithEvents PalComboEditCopulaTypeBivariate As DT.CoreUI.PalComboEdit
    Friend WithEvents DXSpinEditStdParameter As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents DXPanelGraphsOrDistributions As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PalTLPCheckEditAllowInterpolation As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalImageGrid As DT.CoreUI.PalImageGrid
    Friend WithEvents DXSpinEditCoefficientEditor As DevExpress.XtraEditors.SpinEdit
    Friend WithEvents TLPanelErrorText As TableLayoutPanel
    Friend WithEvents PalTLPLabelError As DT.CoreUI.PalTLPLabel
    Friend WithEvents TimerCoefficientEditor As Timer
    Friend WithEvents TimerStdParameterDelay As Timer
    Friend WithEvents DXDropDownButtonTools As DevExpress.XtraEditors.DropDownButton
    Friend WithEvents DXPanelSeparator3 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXCheckButtonInstanceView As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXPanelSeparatorWeights As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXCheckButtonGraphView As DevExpress.XtraEditors.CheckButton
    Friend WithEvents PanelControl2 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents PalComboEditCopulaTypeMultivariate As DT.CoreUI.PalComboEdit
    Friend WithEvents PalTLPLabelDescription As DT.CoreUI.PalTLPLabel
    Friend WithEvents PalTextEditDescription As DT.CoreUI.PalTextEdit
    Friend WithEvents PalTLPLabelLocationOfWeights As DT.CoreUI.PalTLPLabel
    Friend WithEvents ExcelTextEditLocationOfWeights As DT.XLUtil.ExcelTextEdit
    Friend WithEvents PalTLPCheckFormatCorrelationMatrix As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents PalTLPCheckSaveAdjustmentWeights As DT.CoreUI.PalTLPCheckEdit
    Friend WithEvents DXGridCoefficients As DevExpress.XtraGrid.GridControl
    Friend WithEvents DXGridViewCoefficients As DevExpress.XtraGrid.Views.Grid.GridView
    Friend WithEvents DXCheckButtonCoefficientView As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXPanelSeparator5 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents GridInstances As DataGridView
    Friend WithEvents DXPanelSeparator6 As DevExpress.XtraEditors.PanelControl
    Friend WithEvents DXCheckButtonWeightsView As DevExpress.XtraEditors.CheckButton
    Friend WithEvents DXGridWeights As DevExpress.XtraGrid.GridControl
End Class
