Option Compare Binary
Option Explicit On
Option Strict On

Imports Galvator.DecisionTools.Graphing.Dialog

''' <summary>
''' With AutoDual, the COM class interface follows member order, so adding or reordering public
''' members changes what early-bound COM clients see.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public MustInherit Class DelimiterCollection
    Implements IDisposable


#Region "Members"
    Private m_Disposed As Boolean = False
    Private m_Graph As Graph
#End Region

#Region " Properties "

    Public MustOverride Property Visible() As Boolean

#Region " Accessors "
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property
#End Region

#End Region ' Properties

#Region "Construction / Destruction"

    '''<summary>Construct for the given graph.</summary>
    '''<param name="p_Graph">Graph for these delimiters</param>
    Friend Sub New(ByVal p_Graph As Graph)
        ' The graph is stored as given and not checked for Nothing.
        m_Graph = p_Graph

    End Sub

    ''' <summary>Dispose of all the resources allocated by this object.</summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' If already disposed then do nothing.
        If m_Disposed = True Then Return

        ' Call polymorphic methods.
        DisposeManagedResources()
        DisposeUnmanagedResources()
        ' The flag is set only after both cleanup calls return. If either one throws, a later
        ' Dispose runs both again.
        m_Disposed = True

        ' Tell the garbage collector not to finalize this object.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>Throw if this object has already been disposed.</summary>
    Friend Sub CheckDisposed()
        ' Derived classes call this before touching state released by Dispose.
        If m_Disposed Then
            Throw New System.ObjectDisposedException(Me.GetType.Name)
        End If
    End Sub

#End Region


#Region "Methods"
    ''' <summary>Serialize this object.</summary>
    Friend MustOverride Sub Serialize(ByVal gw As GraphWriter)

    ''' <summary>Restore default properties associated with this object</summary>
    Friend MustOverride Sub RestoreDefaults()


    ''' <summary>
    ''' Dispose calls these once each, managed first and then unmanaged, guarded by m_Disposed.
    ''' </summary>
    Friend MustOverride Sub DisposeManagedResources()
    Friend MustOverride Sub DisposeUnmanagedResources()

    '''<summary>Recalculate the delimiters based on the current data</summary>
    Friend MustOverride Sub Calculate(ByVal p_DelimiterBeingDragged As Boolean)

#End Region


#Region "Layout"

    ''' <summary>Remove old layout information.</summary>
    Friend MustOverride Sub ResetLayoutState()

    ''' <summary>Construct layout rectangles and initialize the data.</summary>
    ''' <param name="g">Graphics context.</param>
    ''' <param name="p_SourceRect">Source rectangle</param>
    ''' <param name="p_ThumbnailMode">True iff thumbnail mode.</param>
    ''' <returns>True iff it changes the size of the layout area (which must then be redone).</returns>
    Friend MustOverride Function PerformInitialLayout( _
        ByVal g As Graphics, _
        ByRef p_SourceRect As Rectangle, _
        ByVal p_ThumbnailMode As Boolean) As Boolean

    ''' <summary>Construct final layout rectangles.</summary>
    ''' <param name="g">Graphics context.</param>
    ''' <param name="p_PlotAreaRect">Rectangle in which to draw</param>
    ''' <param name="p_ThumbnailMode">True iff thumbnail mode</param>
    Friend MustOverride Sub PerformFinalLayout( _
        ByVal g As Graphics, _
        ByVal p_PlotAreaRect As Rectangle, _
        ByVal p_ThumbnailMode As Boolean)

#End Region

#Region "Draw"

    ''' <summary>Draw the first layer.</summary>
    ''' <param name="g">Graphics context.</param>
    Friend MustOverride Sub Draw_LayerOne(ByVal g As Graphics)


    ''' <summary>Draw the second layer.</summary>
    ''' <param name="g">Graphics context.</param>
    Friend Overridable Sub Draw_LayerTwo(ByVal g As Graphics)
        'Layer two is empty unless a derived class overrides it.
    End Sub

#End Region

#Region "Options Dialog"
    ''' <summary>Construct the default options dialog for delimiters.</summary>
    Friend MustOverride Sub ConstructOptionsDialog( _
        ByVal theDialog As OptionsDialog)

#End Region

#Region "Context Menu"
    ''' <summary>Add to the current context menu if necessary.</summary>
    Friend MustOverride Sub AddContextMenuItems(ByVal theMenu As ContextMenuItem)

#End Region

End Class
