Partial Public Class FitDefinitionDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements Galvator.Risk.MainUI.IFitDefinitionDialog

    Private WithEvents DXDropDownButtonSettings As DevExpress.XtraEditors.DropDownButton
    Private WithEvents DXPanelSeparator5 As DevExpress.XtraEditors.PanelControl
End Class
