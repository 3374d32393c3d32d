''' <summary>
''' Declares a selector over a FitResultCollection, ranked by RankStatistic. SelectedItemsChanged
''' carries no arguments, so listeners read SelectedFits, an enumerable sized for several results.
''' </summary>
Public Interface IFitResultSelector

#Region "Events"
    Event SelectedItemsChanged()

#End Region

#Region "Properties"
    Property AllowMultipleSelections As Boolean
    Property RankStatistic As Main.FitStatistic
    Property SelectedFits As IEnumerable(Of Main.FitResult)

#End Region

#Region "Methods"
    Sub InitializeControl(ByVal p_Context As Main.RiskContext, ByVal p_FitResults As Main.FitResultCollection)
#End Region

End Interface
