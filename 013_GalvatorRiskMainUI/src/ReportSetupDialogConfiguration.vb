''' <summary>
''' Holds three Boolean flags for whether scatter plots, time series and scenario graphs are
''' supported.
''' </summary>
Public Class ReportSetupDialogConfiguration

#Region "Public Properties"

  Public Property SupportsScatterPlots As Boolean
  Public Property SupportsTimeSeries As Boolean
  Public Property SupportsScenarioGraphs As Boolean

#End Region

End Class
