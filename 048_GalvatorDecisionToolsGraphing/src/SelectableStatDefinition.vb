''' <summary>
''' Pairs a Statistic with its legend selection state and an internal name kept apart from the
''' statistic's definition string.
''' </summary>
Friend Class SelectableStatDefinition

    Public Sub New(ByVal p_Graph As Graph, ByVal p_StatisticDefinition As Statistic, ByVal p_Selected As Boolean, _
        ByVal p_SelectedByDefault As Boolean, ByVal p_InternalName As String)
        ' Fields are set directly, so construction never marks the graph dirty.
        m_Graph = p_Graph
        m_StatisticDefinition = p_StatisticDefinition
        m_Selected = p_Selected
        m_SelectedByDefault = p_SelectedByDefault
        m_InternalName = p_InternalName
    End Sub

    ''' <summary>
    ''' The actual <see cref="Statistic">Statistic</see> object on which the legend is based.
    ''' </summary>
    Public ReadOnly Property StatisticDefinition() As Statistic
        Get
            Return m_StatisticDefinition
        End Get
    End Property


    ''' <summary>
    ''' The 'SelectedByDefault' value determines if an item is not explicitly named in the definition string.
    ''' </summary>
    Public ReadOnly Property SelectedByDefault() As Boolean
        Get
            Return m_SelectedByDefault
        End Get
    End Property

    ''' <summary>
    ''' Selected for display on the legend
    ''' </summary>
    Public Property Selected() As Boolean
        Get
            Return m_Selected
        End Get
        Set(ByVal Value As Boolean)
            ' Only a real change marks the graph for recalculation. The graph passed to the
            ' constructor must therefore be non-null before any change.
            If Value <> m_Selected Then
                m_Selected = Value
                Me.m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public ReadOnly Property InternalName() As String
        Get
            Return m_InternalName
        End Get
    End Property

    ' Private members
    Private m_Graph As Graph
    Private m_StatisticDefinition As Statistic
    Private m_Selected, m_SelectedByDefault As Boolean
    Private m_InternalName As String

End Class
