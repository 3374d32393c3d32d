' Holds only a field collection for a dialog and has no behaviour.
Imports Galvator.Risk.Main

Public Class FunctionSwapInPreviewDialogConfiguration

  Public Property Fields As RiskFieldInfoCollection

End Class
