Partial Class ModelListDialog
    Inherits Galvator.DT.CoreUI.GalvatorWindow

    Public Event DisplayModeChanged As Galvator.Risk.MainUI.IModelListDialog.DisplayModeChangedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.DisplayModeChanged
    Public Event GenerateReportRequested As Galvator.Risk.MainUI.IModelListDialog.GenerateReportRequestedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.GenerateReportRequested
    Public Event FocusInputChanged As Galvator.Risk.MainUI.IModelListDialog.FocusInputChangedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.FocusInputChanged
    Public Event FocusOutputChanged As Galvator.Risk.MainUI.IModelListDialog.FocusOutputChangedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.FocusOutputChanged
    Public Event FocusCorrInstanceChanged As Galvator.Risk.MainUI.IModelListDialog.FocusCorrInstanceChangedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.FocusCorrInstanceChanged
    Public Event FocusStatFunctionChanged As Galvator.Risk.MainUI.IModelListDialog.FocusStatFunctionChangedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.FocusStatFunctionChanged
    Public Event EditModeEntered As Galvator.Risk.MainUI.IModelListDialog.EditModeEnteredEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.EditModeEntered
    Public Event LockInputsRequested As Galvator.Risk.MainUI.IModelListDialog.LockInputsRequestedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.LockInputsRequested
    Public Event CollectInputsRequested As Galvator.Risk.MainUI.IModelListDialog.CollectInputsRequestedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.CollectInputsRequested
    Public Event CorrelateInputsRequested As Galvator.Risk.MainUI.IModelListDialog.CorrelateInputsRequestedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.CorrelateInputsRequested
    Public Event DeleteRequested As Galvator.Risk.MainUI.IModelListDialog.DeleteRequestedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.DeleteRequested
    Public Event EditFunctionRequested As Galvator.Risk.MainUI.IModelListDialog.EditFunctionRequestedEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.EditFunctionRequested
    Public Event DisplayTableSettingsDialog As Galvator.Risk.MainUI.IModelListDialog.DisplayTableSettingsDialogEventHandler Implements Galvator.Risk.MainUI.IModelListDialog.DisplayTableSettingsDialog

End Class
