Namespace Layout
''' <summary>
''' Provides data about the fact that an Interaction object is about to be
''' destroyed by a graph.
''' </summary>
Public Class InteractionBeingReleasedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Only the graph is carried. Nothing here identifies which interaction is being released.
    ''' </summary>
    Private m_Graph As Graph

    Public Sub New(ByVal p_Graph As Graph)
        m_Graph = p_Graph
    End Sub

    ''' <summary>
    ''' Gets a reference to the <see cref="Graph"/> about to release the interaction.
    ''' </summary>
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property
End Class
End Namespace
