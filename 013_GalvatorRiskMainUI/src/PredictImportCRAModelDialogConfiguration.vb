' Carries one settable collection of risk fields for a dialog.
Imports Galvator.Risk.Main

Public Class PredictImportCRAModelDialogConfiguration

#Region "Public Types"
#End Region

#Region "Public Properties"

  Public Property Fields As RiskFieldInfoCollection

#End Region

End Class
