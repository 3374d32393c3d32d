Namespace Layout
  ''' <summary>
  ''' Contains information about displaying a context menu
  ''' </summary>
  ''' <seealso cref="EventArgs">EventArgs</seealso>
  Public Class DisplayContextMenuEventArgs
    Inherits EventArgs

#Region "Fields and Constructoin / Descriptoin"
    Private m_Graph As Graph
    ''' <summary>
    ''' Both values are held by reference, so handlers work on the caller's graph and menu objects
    ''' themselves.
    ''' </summary>
    Private m_Menu As ContextMenuItem

    ''' <summary>
    ''' COnstructors
    ''' </summary>
    ''' <param name="p_Graph"></param>
    ''' <param name="p_Menu"></param>
    Public Sub New(p_Graph As Graph, p_Menu As ContextMenuItem)
      m_Graph = p_Graph
      m_Menu = p_Menu
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The graph which is being modified
    ''' </summary>
    Public ReadOnly Property Graph() As Graph
      Get
        Return m_Graph
      End Get
    End Property
    ''' <summary>
    ''' The uppermost menu item of the context m_Menu
    ''' </summary> 
    Public ReadOnly Property Menu() As ContextMenuItem
      Get
        Return m_Menu
      End Get
    End Property
#End Region

  End Class ' DisplayContextMenuEventArgs

  ''' <summary>
  ''' Used to inform clients of certain events when
  ''' interacting with a graph.
  ''' </summary>
  Public Class InteractionBeingReleasedEventArgs
    Inherits EventArgs


#Region "Fields and Constructoin / Descriptoin"
    Private m_Graph As Graph

#End Region

    Public Sub New(p_Graph As Graph)
      ' Carries only the graph.
      m_Graph = p_Graph
    End Sub

#Region "Properties"

    ''' <summary>
    ''' The graph which is being modified
    ''' </summary>
    Public ReadOnly Property Graph() As Graph
      Get
        Return m_Graph
      End Get
    End Property

#End Region


  End Class ' InteractionBeingReleasedEventArgs

  ''' <summary>
  ''' Used to inform clients of mouse actions affecting a graph.
  ''' </summary>
  Public Class MouseActionEventArgs
    Inherits MouseEventArgs


#Region "Fields and Constructoin / Descriptoin"
    Private m_Graph As Graph
    Private m_WhichEvent As MouseEventType

#End Region

#Region "Properties"

    ''' <summary>
    ''' The graph which is being modified
    ''' </summary>
    Public ReadOnly Property Graph() As Graph
      Get
        Return m_Graph
      End Get
    End Property

    ''' <summary>
    ''' The type of mouse event which occured
    ''' </summary>
    ''' <seealso cref="MouseEventType">MouseEventType</seealso>
    Public ReadOnly Property WhichEvent() As MouseEventType
      Get
        Return m_WhichEvent
      End Get
    End Property
#End Region


    'Additional Properties of Mouse Args are Button, Clicks, Delta, X, Y

    ''' <summary>
    ''' Initializes the arguments for a graph, a mouse event type, and the original mouse event.
    ''' </summary>
    ''' <param name="p_Graph">Graph for which the arguments should be initialized</param>
    ''' <param name="p_WhichEvent"> Mouse event to be initialized</param>
    ''' <seealso cref="MouseEventType">MouseEventType</seealso>
    Public Sub New(p_Graph As Graph, p_WhichEvent As MouseEventType, originalMouseEventArgs As MouseEventArgs)
      ' Copies the button, clicks, position and wheel delta from the original event.
      ' originalMouseEventArgs must not be Nothing.
      MyBase.New(originalMouseEventArgs.Button, originalMouseEventArgs.Clicks, originalMouseEventArgs.X,
                originalMouseEventArgs.Y, originalMouseEventArgs.Delta)
      m_Graph = p_Graph
      m_WhichEvent = p_WhichEvent
    End Sub
    Public Sub New(p_Graph As Graph, p_WhichEvent As MouseEventType)
      ' Without an original event the mouse data is empty: no button, no clicks, position (0, 0)
      ' and zero delta.
      MyBase.New(MouseButtons.None, 0, 0, 0, 0)
      m_Graph = p_Graph
      m_WhichEvent = p_WhichEvent
    End Sub
  End Class 'MouseActionEventArgs
  ''' <summary>
  ''' Handlers can veto the new text by calling Cancel.
  ''' </summary>
  Public Class TextChangedEventArgs
    Inherits EventArgs
    Private m_NewText As String
    Private m_ChangeCanceled As Boolean

    Public Sub New(p_NewText As String)
      m_NewText = p_NewText
      m_ChangeCanceled = False
    End Sub
    Public ReadOnly Property NewText() As String
      Get
        Return m_NewText
      End Get
    End Property

    Public ReadOnly Property ChangeCanceled() As Boolean
      Get
        Return m_ChangeCanceled
      End Get
    End Property
    ''' <summary>
    ''' Call so that change will not occur
    ''' </summary>
    Public Sub Cancel()
      ' Cancel is one-way. Nothing clears the flag, so once any handler cancels, ChangeCanceled
      ' stays True.
      m_ChangeCanceled = True
    End Sub

  End Class ' TextChangedEventArgs
  Public Class MultiValuesChangedEventArgs
    Inherits EventArgs
    ''' <summary>
    ''' The constructor replaces this empty dictionary. NewValues returns the very dictionary passed
    ''' in, so a Nothing argument yields Nothing and edits reach the caller's dictionary.
    ''' </summary>
    Private m_NewValues As Dictionary(Of String, String) = New Dictionary(Of String, String)
    Private m_ChangeCanceled As Boolean

    Public Sub New(p_NewValues As Dictionary(Of String, String))
      m_NewValues = p_NewValues
      m_ChangeCanceled = False
    End Sub
    Public ReadOnly Property NewValues() As Dictionary(Of String, String)
      Get
        Return m_NewValues
      End Get
    End Property

    Public ReadOnly Property ChangeCanceled() As Boolean
      Get
        Return m_ChangeCanceled
      End Get
    End Property
    ''' <summary>
    ''' Call so that change will not occur
    ''' </summary>
    Public Sub Cancel()
      ' As with TextChangedEventArgs, a cancellation cannot be undone.
      m_ChangeCanceled = True
    End Sub

  End Class ' MultiValueChangedEventArgs
End Namespace
