' Bundles fit results with the statistic that ranks them, the active view and display format, and
' flags for refit, bootstrap and write-to-Excel availability.
Imports Galvator.Risk.Main

Public Class FitResultWindowConfiguration

#Region "Public Properties"

  Public Property FitResults As FitResultCollection
  Public Property FitRankingMethod As FitStatistic
  Public Property RefitOptionAvailable As Boolean
  Public Property ActiveView As FitResultWindowView
  Public Property DistributionDisplayFormat As DistDisplayFormat
  Public Property BootstrapResultsAvailable As Boolean
  Public Property WriteToExcelEnabled As Boolean

#End Region

End Class
