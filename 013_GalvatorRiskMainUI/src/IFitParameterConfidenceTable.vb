''' <summary>
''' Declares a parameter confidence table for one FitResult that exposes and reports its selected
''' FitParameter; InitializeControl supplies the RiskContext.
''' </summary>
Public Interface IFitParameterConfidenceTable

#Region "Events"
    Event SelectedParameterChanged(ByVal p_FitParameter As Main.FitParameter)

#End Region

#Region "Properties"
    Property FitResult As Main.FitResult
    Property SelectedParameter As Main.FitParameter

#End Region

#Region "Methods"
    Sub InitializeControl(ByVal p_Context As Main.RiskContext)
#End Region

End Interface
