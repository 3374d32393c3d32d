Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.MainUI

Partial Public Class OptimizationModelDialog
    Inherits GalvatorDialog
    Implements IOptimizationModelDialog

    Friend WithEvents TLPanelOuter As TableLayoutPanel
    Friend WithEvents PalGroupOptimization As PalGroupControl
    Friend WithEvents TLPanelOptimization As TableLayoutPanel
    Friend WithEvents DXLabelGoalType As LabelControl
    Friend WithEvents DXLabelCellToOptimize As LabelControl
    Friend WithEvents DXLabelStatisticToOptimize As LabelControl
    Friend WithEvents DXLabelAnalysisType As LabelControl
    Friend WithEvents PalComboGoalType As PalComboEdit
    Friend WithEvents ExcelTextCellToOptimize As Galvator.DT.XLUtil.ExcelTextEdit
    Friend WithEvents PalComboStatisticToOptimize As PalComboEdit
    Friend WithEvents DXCheckStandard As CheckEdit
    Friend WithEvents DXCheckEfficientFrontier As CheckEdit
    Friend WithEvents PalTextTargetValue As PalTextEdit
    Friend WithEvents PalTextXValue As PalTextEdit
    Friend WithEvents PalTextPValue As PalTextEdit
    Friend WithEvents DXSplitCellRanges As SplitContainerControl
    Friend WithEvents TableLayoutPanel1 As TableLayoutPanel
    Public WithEvents DXButtonRangeDelete As SimpleButton
    Public WithEvents DXButtonRangeAdd As SimpleButton
    Friend WithEvents DXDropDownButtonAdvanced As DropDownButton
    Friend WithEvents DXGridAdjustableCells As GridControl
    Friend WithEvents DXGridViewAdjustableCells As GridView
    Friend WithEvents TableLayoutPanel2 As TableLayoutPanel
    Friend WithEvents DXGridConstraints As GridControl
    Friend WithEvents DXGridViewConstraints As GridView
    Public WithEvents DXButtonAddConstraint As SimpleButton
    Public WithEvents DXButtonEditConstraint As SimpleButton
    Public WithEvents DXButtonDeleteConstraint As SimpleButton
    Friend WithEvents PalTLPLabelAdjustableCellRanges As PalTLPLabel
    Friend WithEvents PalTLPLabelConstraints As PalTLPLabel

    Public Event DisplayExcelRangeSelector As IOptimizationModelDialog.DisplayExcelRangeSelectorEventHandler Implements IOptimizationModelDialog.DisplayExcelRangeSelector
    Public Event DisplayGroupSettingsDialog As IOptimizationModelDialog.DisplayGroupSettingsDialogEventHandler Implements IOptimizationModelDialog.DisplayGroupSettingsDialog
    Public Event AddAdjustableGroup As IOptimizationModelDialog.AddAdjustableGroupEventHandler Implements IOptimizationModelDialog.AddAdjustableGroup
    Private Event DisplayConstraintsDialog As IOptimizationModelDialog.DisplayConstraintsDialogEventHandler Implements IOptimizationModelDialog.DisplayConstraintsDialog
End Class
