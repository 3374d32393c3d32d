''' <summary>
''' Declares a summary table over a FitResultCollection supplied through InitializeControl, with a
''' settable ranking statistic and no events.
''' </summary>
Public Interface IFitSummaryTable

#Region "Properties"
    ReadOnly Property FitResults As Main.FitResultCollection
    Property FitRankingMethod As Main.FitStatistic

#End Region

#Region "Methods"
    Sub InitializeControl(ByVal p_Context As Main.RiskContext, ByVal p_FitResults As Main.FitResultCollection)
#End Region

End Interface
