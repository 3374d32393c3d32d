''' <summary>
''' Declares a goodness-of-fit table bound to one FitResult that exposes and reports its selected
''' statistic; InitializeControl supplies the RiskContext.
''' </summary>
Public Interface IFitGOFTable

#Region "Events"
    Event SelectedStatisticChanged(ByVal p_Statistic As Main.FitStatistic)
#End Region

#Region "Properties"
    Property FitResult As Main.FitResult
    Property SelectedStatistic As Main.FitStatistic
#End Region

#Region "Methods"
    Sub InitializeControl(ByVal p_Context As Main.RiskContext)

#End Region

End Interface
