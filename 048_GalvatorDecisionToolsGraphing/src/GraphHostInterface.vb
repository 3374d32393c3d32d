' Provides the host-independent half of hosting a Graph in a window. The constructor binds the
' graph to this host, and Dispose unbinds it. Mouse input runs through HandleMouseEvent. That
' method either hit-tests the registered interaction regions, searching the most recently added
' first, or sends everything to a region that has captured the interaction. Subclasses implement
' the MustOverride members that carry graph events, dialogs and help out to a particular host.
' BlockUpdateEvents lets callers suppress update notifications and triggers UpdateNeeded when they
' are released while the graph is dirty.
Option Explicit On
Option Strict On

''' <include file='XMLComments.xml' path='.//GraphHostInterface.vb/Class[@name="GraphHostInterface"]/ClassSummary/*'/>
Public MustInherit Class GraphHostInterface

    ''' <summary>
    ''' Set by Dispose. After that, CheckIfDisposed throws on subclass entry points.
    ''' </summary>
    Private m_Disposed As Boolean
    Protected m_Graph As Graph
    Protected m_Hwnd As Integer
    Protected m_Cursor As ControlCursor

    Protected m_HelpFilePath As String

    Protected m_ContextDragIconsEnabled As Boolean

    ''' <include file='XMLComments.xml' path='.//GraphHostInterface.vb/Member[@name="ChartInExcelEnabled"]/*'/>
    Private m_ChartInExcelEnabled As Boolean

    ''' <summary>
    ''' This list is Nothing until ResetInteractionState creates it. AddInteractionRegion depends on
    ''' that call having happened first.
    ''' </summary>
    Private m_InteractionRegions As Collections.ArrayList
    ''' <summary>
    ''' A non-Nothing value means one region has captured the mouse and receives every event
    ''' regardless of position.
    ''' </summary>
    Private m_InteractionOwner As Layout.LayoutRegion
    Private m_BlockUpdateMessages As Boolean

    ''' <include file='XMLComments.xml' path='.//GraphHostInterface.vb/Member[@name="GraphHostInterface_Constructor"]/*'/>
    Protected Sub New(ByVal p_Graph As Graph, ByVal p_Hwnd As Integer)
        ' A graph can have only one host at a time. Dispose clears the link so the graph can be
        ' hosted again.
        If p_Graph Is Nothing Then
            Throw New System.ArgumentNullException("Graph")
        ElseIf Not p_Graph.ControlHost Is Nothing Then
            Throw New System.InvalidOperationException("Graph already hosted.")
        End If

        m_Disposed = False
        m_Graph = p_Graph
        m_Hwnd = p_Hwnd
        m_Cursor = ControlCursor.DefaultCursor
        m_ChartInExcelEnabled = False

        ' This two-way link lets the graph reach this host for events and dialogs.
        m_Graph.SetControlHost(Me)

    End Sub

    ''' <include file='XMLComments.xml' path='.//GraphHostInterface.vb/Member[@name="Dispose"]/*'/>
    Public Overridable Sub Dispose()
        ' Errors are suppressed so a failure while unhooking the graph cannot leave this object
        ' half-disposed.
        On Error Resume Next
        m_Disposed = True

        If Not m_Graph Is Nothing Then
            m_Graph.SetControlHost(Nothing)
            m_Graph = Nothing
        End If

        m_Hwnd = 0
        m_Cursor = ControlCursor.DefaultCursor
        On Error GoTo 0

    End Sub

    ''' <include file='XMLComments.xml' path='.//GraphHostInterface.vb/Member[@name="CheckIfDisposed"]/*'/>
    Protected Sub CheckIfDisposed()
        If m_Disposed Then
            Throw New System.ObjectDisposedException("ControlHost")
        End If
    End Sub

    ''' <include file='XMLComments.xml' path='.//GraphHostInterface.vb/Member[@name="Graph"]/*'/>
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property

    Public Property HelpFilePath() As String
        Get
            Return m_HelpFilePath
        End Get
        Set(ByVal Value As String)
            ' The path is stored trimmed, so a value of only spaces counts as no help file in
            ' DisplayContextHelp.
            m_HelpFilePath = Trim(Value)
        End Set
    End Property

    Public Property ContextDragIconsEnabled() As Boolean
        Get
            Return m_ContextDragIconsEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_ContextDragIconsEnabled = Value
        End Set
    End Property

    Public Property ChartInExcelEnabled() As Boolean
        Get
            Return m_ChartInExcelEnabled
        End Get
        Set(ByVal Value As Boolean)
            m_ChartInExcelEnabled = Value
        End Set
    End Property

    ''' <include file='XMLComments.xml' path='.//GraphHostInterface.vb/Member[@name="Hwnd"]/*'/>
    Public ReadOnly Property Hwnd() As Integer
        Get
            Return m_Hwnd
        End Get
    End Property

    Public Property Cursor() As ControlCursor
        Get
            Return m_Cursor
        End Get
        Set(ByVal Value As ControlCursor)
            m_Cursor = Value
        End Set
    End Property

    Protected Sub HandleMouseEvent(ByVal whichEvent As MouseEventType, ByVal p_MouseEventArgs As MouseEventArgs)
        Dim localHitRegion As Graphing.Layout.LayoutRegion = Nothing

        ' Without a capture, the region is chosen by position. With a capture, the owner gets the
        ' event even when the pointer is outside it.
        If m_InteractionOwner Is Nothing Then
            'If we did not get a 'Capture()' request them
            'we need to find the 'hotRegion' the mouse is over
            'and set set that in motion.
            localHitRegion = Me.InteractionHitTest(New Point(p_MouseEventArgs.X, p_MouseEventArgs.Y))
        Else
            'If we did get a 'Capture()' request them
            'we need to pretend that 'hotRegin' was
            'the mouse is over and set set that in motion.
            localHitRegion = m_InteractionOwner
        End If

        ' A right-button release with no capture opens the graph's context menu for the region
        ' under the pointer, which may be Nothing, instead of passing the event to the region.
        If m_InteractionOwner Is Nothing AndAlso whichEvent = MouseEventType.Up AndAlso p_MouseEventArgs.Button = Windows.Forms.MouseButtons.Right Then
            m_Graph.ShowContextMenu(localHitRegion)
        ElseIf Not localHitRegion Is Nothing Then
            localHitRegion.MouseActionOccurred(m_Graph, whichEvent, p_MouseEventArgs)
        End If

        ' When no region handled the event, the cursor returns to the default so a stale region
        ' cursor is not reported to the host.
        If localHitRegion Is Nothing Then
            m_Cursor = ControlCursor.DefaultCursor
        End If
    End Sub

    Friend ReadOnly Property OwnerWindow() As System.Windows.Forms.IWin32Window
        Get
            ' A zero handle yields no owner window, so dialogs get no native parent.
            If m_Hwnd = 0 Then
                Return Nothing
            Else
                Return New Core.WinWrapperX(New IntPtr(m_Hwnd))
            End If
        End Get
    End Property

#Region "Interaction Wrapper Code"
    Public ReadOnly Property InteractionIsCaptured() As Boolean
        Get
            Return Not m_InteractionOwner Is Nothing
        End Get
    End Property

    Friend ReadOnly Property InteractionOwner() As Layout.LayoutRegion
        Get
            Return m_InteractionOwner
        End Get
    End Property

    Friend Sub ResetInteractionState()
        Me.ReleaseInteraction(Nothing, True)

        ' Starts a fresh region list with room for 50 entries before the regions are added again.
        ' Any capture is ended first.
        m_InteractionRegions = New ArrayList(50)
    End Sub

    Friend Sub AddInteractionRegion(ByVal gRegion As Layout.LayoutRegion)
        If Not gRegion Is Nothing Then
            m_InteractionRegions.Add(gRegion)
        End If
    End Sub

    ''' <summary>
    ''' Ends any existing capture, notifying its owner, before the given region becomes the owner.
    ''' </summary>
    Friend Sub CaptureInteraction(ByVal whichLayoutRegion As Layout.LayoutRegion)
        Me.ReleaseInteraction(Nothing, True)

        If Not m_InteractionOwner Is Nothing Then
            m_InteractionOwner.ReleaseInteraction(m_Graph)
        End If

        m_InteractionOwner = whichLayoutRegion
    End Sub

    Friend Sub ReleaseInteraction(ByVal whichLayoutRegion As Layout.LayoutRegion, ByVal informCurrentOwner As Boolean)
        If m_InteractionOwner Is Nothing Then Exit Sub

        ' Passing Nothing releases whichever region holds the capture. Passing a specific region
        ' that is not the owner does nothing, so a stale release cannot cancel another region's
        ' capture.
        If whichLayoutRegion Is Nothing Then
            whichLayoutRegion = m_InteractionOwner
        ElseIf Not m_InteractionOwner Is whichLayoutRegion Then
            Exit Sub
        End If

        ' The owner is notified only when asked, so a region releasing itself can skip the
        ' callback into its own code.
        If informCurrentOwner Then m_InteractionOwner.OnInteractionBeingReleased(m_Graph)
        m_InteractionOwner = Nothing
    End Sub

    Private Function InteractionHitTest(ByVal pt As Point) As Layout.LayoutRegion
        ' Nothing is hit before regions are registered or while the graph shows an error, so
        ' neither case gives interaction.
        If m_InteractionRegions Is Nothing Then Return Nothing
        If Not m_Graph.ErrorText = "" Then Return Nothing

        ' Searching runs from the last added region to the first, so when regions overlap the
        ' later one wins.
        For i As Integer = m_InteractionRegions.Count - 1 To 0 Step -1
            Dim gRegion As Layout.LayoutRegion = DirectCast(m_InteractionRegions(i), Layout.LayoutRegion)
            If gRegion.HitTest(pt) Then Return gRegion
        Next

        Return Nothing
    End Function
#End Region
#Region "Graph Emit COM Events"
    ''' <summary>
    ''' Runs the dialog function supplied. Implementations decide whether it blocks the caller.
    ''' </summary>
    Friend MustOverride Sub StartModalDialog(ByVal p_ExecutionFunctionPtr As Threading.ThreadStart)
    Friend MustOverride Sub StopModalDialog()

    Friend MustOverride Sub RaiseEditTextEvent(ByVal p_EditTextHostEvent As EditTextHostEvent)
    Friend MustOverride Sub RaiseContextMenuEvent(ByVal p_ContextMenuHostEvent As ContextMenuHostEvent)
    Friend MustOverride Sub RaiseCurveRemovedEvent(ByVal p_CurveIndex As Integer)
    Friend MustOverride Sub RaiseScalingZoomEvent(ByVal p_Starting As Boolean)

    Friend MustOverride Sub DisplayContextHelp(ByVal p_HelpContextString As String)
    Friend MustOverride Sub OnCopyGraphAndInfoPanel()
    Friend MustOverride Sub OnChartInExcelRequest()
#End Region
#Region "General Property Handling"
    ''' <include file='XMLComments.xml' path='.//GraphHostInterface.vb/Member[@name="BlockUpdateEvents"]/*'/>
    Public Property BlockUpdateEvents() As Boolean
        Get
            Return Me.m_BlockUpdateMessages
        End Get
        Set(ByVal Value As Boolean)
            ' Only a real change of state has any effect. Setting the same value twice does
            ' nothing.
            If Not Value = m_BlockUpdateMessages Then
                m_BlockUpdateMessages = Value

                ' Unblocking while the graph is dirty triggers UpdateNeeded at once, so changes
                ' made during the block are not lost.
                If Not Value AndAlso Not m_Graph Is Nothing AndAlso _
                    m_Graph.HasDirt(DirtyState.All) Then

                    UpdateNeeded()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Does nothing by default. Subclasses override it to push a refresh to their host.
    ''' </summary>
    Friend Overridable Sub UpdateNeeded()
    End Sub
#End Region

End Class
