Imports Galvator.DecisionTools.Graphing.Layout

Namespace Layout
''' <summary>
''' Provides data about mouse events.
''' </summary>
Public Class MouseActionEventArgs
    Inherits MouseEventArgs

    ''' <summary>
    ''' Pairs mouse data with the graph that raised the event and the MouseEventType that caused it.
    ''' </summary>
    Private m_Graph As Graph
    Private m_WhichEvent As MouseEventType

    ''' <summary>
    ''' Constructor must be passed the graph responsible for generating this event.
    ''' </summary>
    Public Sub New( _
        ByVal p_Graph As Graph, _
        ByVal p_WhichEvent As MouseEventType, _
        ByVal originalMouseEventArgs As MouseEventArgs)

        ' Copies button, clicks, position and wheel delta. originalMouseEventArgs must not be
        ' Nothing, or this throws before the fields are set.
        MyBase.New( _
            originalMouseEventArgs.Button, _
            originalMouseEventArgs.Clicks, _
            originalMouseEventArgs.X, _
            originalMouseEventArgs.Y, _
            originalMouseEventArgs.Delta)

        m_Graph = p_Graph
        m_WhichEvent = p_WhichEvent
    End Sub

    ''' <summary>
    ''' Constructs an instance of a <see cref="MouseActionEventArgs"/> object.
    ''' </summary>
    ''' <param name="p_Graph">The <see cref="Graph"/> object whose
    ''' event triggers this object's creation.</param>
    ''' <param name="p_WhichEvent">An instance of <see cref="MouseEventType"/>
    ''' indicating which event caused the event arguments to be created.</param>
    Public Sub New( _
        ByVal p_Graph As Graph, _
        ByVal p_WhichEvent As MouseEventType)

        ' Carries no mouse data: button None, zero clicks, position (0, 0) and zero delta.
        ' Handlers cannot get a location from these arguments.
        MyBase.New(MouseButtons.None, 0, 0, 0, 0)

        m_Graph = p_Graph
        m_WhichEvent = p_WhichEvent
    End Sub

    ''' <summary>
    ''' Gets the <see cref="Graph"/> object whose event triggers the
    ''' firing of this object.
    ''' </summary>
    ''' <value>A reference to a <see cref="Graph"/> object.</value>
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property

    ''' <summary>
    ''' Gets an enumerated constant of type <see cref="MouseEventType"/> that
    ''' indicates which event caused the event arguments to be created.
    ''' </summary>
    ''' <value>Returns a <see cref="MouseEventType"/> object.</value>
    Public ReadOnly Property WhichEvent() As MouseEventType
        Get
            Return m_WhichEvent
        End Get
    End Property

End Class
End Namespace
