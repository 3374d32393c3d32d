''' <summary>
''' Pairs a Statistic with its current and default selection and an internal name, tied to one
''' Graph. Only a real change of Selected marks the graph's calculation dirty.
''' </summary>
Friend Class SelectableStatDefinition

	Private m_Graph As Graph
	Private m_StatisticDefinition As Statistic
    Private m_Selected As Boolean
    Private m_SelectedByDefault As Boolean
	Private m_InternalName As String

    Public Sub New(p_Graph As Graph, p_StatisticDefinition As Statistic, p_Selected As Boolean, ByVal p_SelectedByDefault As Boolean, ByVal p_InternalName As String)
		m_Graph = p_Graph
		m_StatisticDefinition = p_StatisticDefinition
		m_Selected = p_Selected
		m_SelectedByDefault = p_SelectedByDefault
		m_InternalName = p_InternalName
    End Sub

    Public ReadOnly Property StatisticDefinition() As Statistic
        Get
            Return m_StatisticDefinition
        End Get
    End Property

    Public ReadOnly Property SelectedByDefault As Boolean
        Get
            Return m_SelectedByDefault
        End Get
    End Property

    Public Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal Value As Boolean)
            ' Writing the same value is a no-op, so resetting selections to their existing state
            ' triggers no recalculation.
            If Value <> m_Selected Then
                m_Selected = Value
                m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	Public ReadOnly Property InternalName() As String
		Get
			Return m_InternalName
		End Get
	End Property

End Class
