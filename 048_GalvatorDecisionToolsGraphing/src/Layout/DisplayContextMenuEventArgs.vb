Imports Galvator.DecisionTools.Graphing.Layout

Namespace Layout
''' <summary>
''' Provides data about a context menu that is about to be displayed.
''' </summary>
Public Class DisplayContextMenuEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Both values are stored as passed, with no check for Nothing. Menu returns the same instance
    ''' that was given to the constructor.
    ''' </summary>
    Private m_Graph As Graph
    Private m_Menu As ContextMenuItem

    ''' <summary>
    ''' Sole constructor must be passed a <see cref="Graph"/> and a <see cref="ContextMenuItem"/>.
    ''' </summary>
    Public Sub New(ByVal p_Graph As Graph, ByVal p_Menu As ContextMenuItem)
        m_Graph = p_Graph
        m_Menu = p_Menu
    End Sub

    ''' <summary>
    ''' Gets a reference to the <see cref="Graph"/> that triggered this event.
    ''' </summary>
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="ContextMenuItem"/> that is about to be displayed.
    ''' </summary>
    Public ReadOnly Property Menu() As ContextMenuItem
        Get
            Return m_Menu
        End Get
    End Property

End Class
End Namespace
