Partial Public Class ModelListDialog
    Inherits Galvator.DT.CoreUI.GalvatorWindow
    Implements Galvator.Risk.MainUI.IModelListDialog

End Class
