' Adds a field collection to the settings inherited from ResultGridWindowConfiguration.
Imports Galvator.Risk.Main

Public Class AllFiltersDialogConfiguration
  Inherits ResultGridWindowConfiguration

#Region "Public Properties"

  Public Property Fields As RiskFieldInfoCollection

#End Region

End Class
