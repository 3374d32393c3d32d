' Binds one Graph to the control that hosts it, sends mouse input to the graph's layout regions,
' and tracks which region, if any, has captured interaction. The constructor rejects a null graph
' or one that already has a host, then registers itself through SetControlHost; Dispose removes
' that link so the graph can be hosted again. ResetInteractionState builds the region list, and
' the Add methods fill it; hit testing scans from the end, so regions added later take precedence.
' A captured owner receives every mouse event and hit testing is skipped. Derived hosts supply the
' window handle, modal dialog and event members, and BlockUpdateEvents holds back UpdateNeeded
' until it is cleared.
Imports Galvator.DT.Core
Public MustInherit Class GraphHostInterface

#Region "Constructor"

  Protected Sub New(ByVal p_Graph As Graph)
    If p_Graph Is Nothing Then
      Throw New ArgumentNullException("Graph")
    End If

    ' A graph has a single host, and SetControlHost below sets it, so constructing a second host
    ' for the same graph fails here.
    If Not p_Graph.ControlHost Is Nothing Then
      Throw New InvalidOperationException("Graph already hosted.")
    End If

    m_Disposed = False
    m_Graph = p_Graph
    m_Cursor = ControlCursor.DefaultCursor
    m_ChartInExcelEnabled = False
    m_Graph.SetControlHost(Me)
  End Sub
#End Region

#Region "Public Methods"

  Public Overridable Sub Dispose()

    ' Teardown errors are ignored so that the graph is still detached and the cursor still reset.
    On Error Resume Next
    ' Set first, so CheckIfDisposed rejects later calls even if a step below fails.
    m_Disposed = True
    If Not m_Graph Is Nothing Then
      ' Clearing the graph's host lets the same graph be passed to a new host without tripping the
      ' constructor's already-hosted check.
      m_Graph.SetControlHost(Nothing)
      m_Graph = Nothing
    End If
    m_Cursor = ControlCursor.DefaultCursor

    On Error GoTo 0

  End Sub

  Protected Sub CheckIfDisposed()
    If m_Disposed Then
      Throw New ObjectDisposedException("ControlHost")
    End If
  End Sub

  Public ReadOnly Property Graph() As Graph
    Get
      Graph = m_Graph
    End Get
  End Property

  Public Property HelpFilePath() As String
    Get
      Return m_HelpFilePath
    End Get
    Set(ByVal value As String)
      m_HelpFilePath = Trim(value)
    End Set
  End Property

  Public Property ContextDragIconsEnabled() As Boolean
    Get
      Return m_ContextDragIconsEnabled
    End Get
    Set(ByVal value As Boolean)
      m_ContextDragIconsEnabled = value
    End Set
  End Property

  Public Property ChartInExcelEnabled() As Boolean
    Get
      Return m_ChartInExcelEnabled
    End Get

    Set(ByVal value As Boolean)
      m_ChartInExcelEnabled = value
    End Set
  End Property

  Public Property Cursor() As ControlCursor
    Get
      Cursor = m_Cursor
    End Get
    Set(ByVal value As ControlCursor)
      m_Cursor = value
    End Set
  End Property

  ''' <summary>
  ''' A captured owner gets every event wherever the pointer is. Without capture, a right-button
  ''' release shows the graph's context menu for the region under the pointer, which may be Nothing,
  ''' and the region itself is not notified. Any other event goes to the hit region.
  ''' </summary>
  Protected Sub HandleMouseEvent(ByVal whichEvent As MouseEventType, _
                      ByVal p_MouseEventArgs As MouseEventArgs)

    Dim pickedRegion As Layout.LayoutRegion = Nothing

#Region "Determine the region for the event"

    If m_InteractionOwner Is Nothing Then
      pickedRegion = InteractionHitTest(New Point(p_MouseEventArgs.X, p_MouseEventArgs.Y))
    Else
      pickedRegion = m_InteractionOwner
    End If
#End Region

#Region "Give the region a chance to react"

    If (m_InteractionOwner Is Nothing) AndAlso _
        (whichEvent = MouseEventType.Up) AndAlso _
        (p_MouseEventArgs.Button = System.Windows.Forms.MouseButtons.Right) Then
      m_Graph.ShowContextMenu(pickedRegion)
    ElseIf Not pickedRegion Is Nothing Then
      pickedRegion.MouseActionOccurred(m_Graph, whichEvent, p_MouseEventArgs)
    End If

    ' The pointer is over no region and nothing holds capture, so the region-specific cursor no
    ' longer applies.
    If pickedRegion Is Nothing Then
      m_Cursor = ControlCursor.DefaultCursor
    End If
#End Region

  End Sub

  Friend ReadOnly Property OwnerWindow() As System.Windows.Forms.IWin32Window
    Get
      ' A handle of 0 means the host has no window to parent dialogs to.
      If Hwnd = 0 Then
        Return Nothing
      Else
        Return New CoreUI.HwndWrapper(CType(Hwnd, IntPtr))
      End If
    End Get
  End Property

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

  ''' <summary>
  ''' The current owner is released and told so, then the region list is replaced by an empty one,
  ''' so stale regions can no longer be hit.
  ''' </summary>
  Friend Sub ResetInteractionState()
    ReleaseInteraction(Nothing, True)
    m_InteractionRegions = New ArrayList(50)
  End Sub

  Friend Sub AddInteractionRegion(ByVal gRegion As Layout.LayoutRegion)
    If gRegion Is Nothing Then
      Return
    End If

    m_InteractionRegions.Add(gRegion)
  End Sub

  ''' <summary>
  ''' The region is placed at index 0, and the reverse scan in InteractionHitTest checks it last, so
  ''' any overlapping region wins. For example, with [A, B] and a background C, the list becomes [C,
  ''' A, B], and a point inside both C and B returns B.
  ''' </summary>
  Friend Sub AddInteractionRegionAsBackground(ByVal gRegion As Layout.LayoutRegion)
    If gRegion Is Nothing Then
      Exit Sub
    End If

    Dim newInteractionRegions As New ArrayList(51)
    newInteractionRegions.Add(gRegion)
    newInteractionRegions.AddRange(m_InteractionRegions)
    m_InteractionRegions = New ArrayList(newInteractionRegions)
  End Sub

  ''' <summary>
  ''' The existing owner is released with notification before the new region takes capture, so at
  ''' most one region holds it.
  ''' </summary>
  Friend Sub CaptureInteraction(ByVal whichLayoutRegion As Layout.LayoutRegion)
    ReleaseInteraction(Nothing, True)

    If Not m_InteractionOwner Is Nothing Then
      m_InteractionOwner.ReleaseInteraction(m_Graph)
    End If

    m_InteractionOwner = whichLayoutRegion
  End Sub

  ''' <summary>
  ''' Passing Nothing means the current owner. A region that does not hold capture cannot release
  ''' another region's capture. informCurrentOwner decides whether OnInteractionBeingReleased is
  ''' called.
  ''' </summary>
  Friend Sub ReleaseInteraction(ByVal whichLayoutRegion As Layout.LayoutRegion, _
                                ByVal informCurrentOwner As Boolean)

    If m_InteractionOwner Is Nothing Then
      Exit Sub
    End If

    If whichLayoutRegion Is Nothing Then
      whichLayoutRegion = m_InteractionOwner
    End If

    If Not m_InteractionOwner Is whichLayoutRegion Then
      Exit Sub
    End If

    If informCurrentOwner Then
      m_InteractionOwner.OnInteractionBeingReleased(m_Graph)
    End If

    m_InteractionOwner = Nothing
  End Sub

  ''' <summary>
  ''' Returns Nothing when no list exists yet or when the graph is showing error text, so regions
  ''' get no input while an error is displayed.
  ''' </summary>
  Private Function InteractionHitTest(ByVal pt As Point) As Layout.LayoutRegion

    If m_InteractionRegions Is Nothing Then
      Return Nothing
    ElseIf m_Graph.ErrorText <> "" Then
      Return Nothing
    End If

    Dim gRegion As Layout.LayoutRegion
    Dim c As Integer
    For c = m_InteractionRegions.Count - 1 To 0 Step -1
      gRegion = CType(m_InteractionRegions.Item(c), Layout.LayoutRegion)
      If gRegion.HitTest(pt) Then
        Return gRegion
      End If
    Next c
    Return Nothing
  End Function

  ''' <summary>
  ''' A value of 0 means no window, which OwnerWindow turns into Nothing.
  ''' </summary>
  Public MustOverride ReadOnly Property Hwnd() As Integer
  Friend MustOverride Sub StartModalDialog(ByVal p_ExecutionFunctionPtr As System.Threading.ThreadStart)
  Friend MustOverride Sub StopModalDialog()

  Friend MustOverride Sub RaiseEditTextEvent(ByVal p_EditTextHostEvent As EditTextHostEvent)
  Friend MustOverride Sub RaiseMultiEditTextEvent(ByVal p_EditTextHostEvent As MultiEditTextHostEvent)
  Friend MustOverride Sub RaiseContextMenuEvent(ByVal p_ContextMenuHostEvent As ContextMenuHostEvent)

  Friend MustOverride Sub RaiseGraphOptionsDialogDisplayedEvent(ByRef p_Cancel As Boolean)
  Friend MustOverride Sub RaiseGraphOptionsDialogClosedEvent(ByVal p_Result As System.Windows.Forms.DialogResult)
  Friend MustOverride Sub RaiseCurveRemovedEvent(ByVal p_CurveIndex As Integer)
  Friend MustOverride Sub RaiseScalingZoomEvent(ByVal p_Starting As Boolean)
  Friend MustOverride ReadOnly Property GraphOptionsHelpEnabled() As Boolean
  Friend MustOverride Sub DisplayGraphOptionsHelp()
  Friend MustOverride Sub OnCopyGraphAndInfoPanel()
  Friend MustOverride Sub OnChartInExcelRequest()

  ''' <summary>
  ''' Setting the current value does nothing. Clearing the block calls UpdateNeeded if the graph is
  ''' dirty, so a change made while updates were blocked is still shown.
  ''' </summary>
  Public Property BlockUpdateEvents() As Boolean
    Get
      Return m_BlockUpdateMessages
    End Get

    Set(ByVal value As Boolean)
      If value = m_BlockUpdateMessages Then
        Exit Property
      End If

      m_BlockUpdateMessages = value
      If (Not value) AndAlso Not m_Graph Is Nothing AndAlso m_Graph.HasDirt(DirtyState.All) Then
        UpdateNeeded()
      End If
    End Set
  End Property
  ''' <summary>
  ''' Does nothing in the base class. NETHostInterface overrides it to refresh its control.
  ''' </summary>
  Friend Overridable Sub UpdateNeeded()
  End Sub
#End Region

#Region "Private Methods"
#End Region

#Region "Private Data"

  Private m_Disposed As Boolean
  Protected m_Graph As Graph
  Protected m_Cursor As ControlCursor
  Protected m_HelpFilePath As String
  Protected m_ContextDragIconsEnabled As Boolean
  Private m_ChartInExcelEnabled As Boolean
  ''' <summary>
  ''' Ordered from back to front. It stays Nothing until ResetInteractionState runs.
  ''' </summary>
  Private m_InteractionRegions As System.Collections.ArrayList
  ''' <summary>
  ''' The region holding capture. When it is set, HandleMouseEvent skips hit testing.
  ''' </summary>
  Private m_InteractionOwner As Layout.LayoutRegion
  Private m_BlockUpdateMessages As Boolean

#End Region

End Class
