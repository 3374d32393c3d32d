Partial Class FitDefinitionDialog
    Inherits DT.CoreUI.GalvatorDialog
    Implements MainUI.IFitDefinitionDialog

End Class
