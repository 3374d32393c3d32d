' Windows Forms host that attaches a Graph to a GraphControl. Mouse input is passed to the base
' class for routing, and UpdateControl redraws the graph into a PictureBox when it is dirty or
' resized, returning flags that tell the control what changed. Dialog, text-editing, context-menu
' and Excel requests from the graph are forwarded to the GraphControl. OnCopyGraphAndInfoPanel
' renders the whole control to the clipboard.
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
<ComVisible(False)> _
Public Class NETHostInterface
  Inherits GraphHostInterface

#Region "Constructor"

  Public Sub New(ByVal p_Graph As Graph, _
                 ByVal p_GraphControl As GraphControl)
    MyBase.new(p_Graph)
    If p_GraphControl Is Nothing Then
      Throw New ArgumentNullException("GraphControl")
    End If

    m_GraphControl = p_GraphControl
  End Sub
#End Region

#Region "Public Methods"

  Public Sub MouseEventOccurred(ByVal p_WhichEvent As MouseEventType, _
                                ByVal p_MouseEventArgs As MouseEventArgs)
    HandleMouseEvent(p_WhichEvent, p_MouseEventArgs)
  End Sub

  ''' <summary>
  ''' The reEntrant flag stops a nested UpdateNeeded, raised while the control is updating, from
  ''' starting a second update.
  ''' </summary>
  Friend Overrides Sub UpdateNeeded()
    If BlockUpdateEvents Then Exit Sub

    If reEntrant Then Exit Sub
    Try
      reEntrant = True
      If Not m_GraphControl Is Nothing Then
        m_GraphControl.UpdateControl(False)
      End If
    Finally
      reEntrant = False
    End Try
  End Sub

  ''' <summary>
  ''' Redraws when the graph has any dirt or its layout rectangle differs from the picture's client
  ''' area. ImageChanged is set whenever a redraw is attempted. RaiseExternalChangeEvent is added
  ''' only if the draw returns True and calculation or layout was dirty. For example, after a resize
  ''' with a clean graph, the result is ImageChanged without RaiseExternalChangeEvent. p_Cursor
  ''' receives the default cursor while error text is shown, and the host's cursor otherwise.
  ''' </summary>
  Public Function UpdateControl(ByVal p_Picture As PictureBox, _
                 ByVal p_InfoPanelWidth As Integer, _
                 ByRef p_Cursor As ControlCursor) As UpdateFlags

    Dim theFlags As UpdateFlags = 0

    CheckIfDisposed()

    If m_Graph.HasDirt(DirtyState.All) OrElse _
        Not Object.Equals(m_Graph.LayoutRect, p_Picture.ClientRectangle) Then

      ' Read before DrawToHostControl runs, so the flag reflects the state that caused this
      ' redraw.
      Dim invokeChangedEvent As Boolean = _
                  m_Graph.HasDirt(DirtyState.Calculation) Or _
                  m_Graph.HasDirt(DirtyState.Layout)

      Using g As Graphics = p_Picture.CreateGraphics
        If m_Graph.DrawToHostControl(g, p_Picture.ClientRectangle) Then
          If invokeChangedEvent Then
            theFlags = theFlags Or UpdateFlags.RaiseExternalChangeEvent
          End If
        End If
        theFlags = theFlags Or UpdateFlags.ImageChanged
      End Using
    End If

    ' While an error is displayed, the info panel is not updated.
    If Not m_Graph.ErrorText = "" Then
      theFlags = theFlags Or UpdateFlags.ErrorDisplayed
      p_Cursor = ControlCursor.DefaultCursor
    Else
      If (Not m_Graph.Legend Is Nothing) AndAlso _
              m_Graph.Legend.HostControlUpdate(p_InfoPanelWidth) Then
        theFlags = theFlags Or UpdateFlags.InfoPanelChanged
      End If
      p_Cursor = m_Cursor
    End If

    UpdateControl = theFlags

  End Function

  ''' <summary>
  ''' Raises the control's open event, then runs the dialog delegate synchronously on the calling
  ''' thread. The matching close event comes from StopModalDialog.
  ''' </summary>
  Friend Overrides Sub StartModalDialog(ByVal p_ExecutionFunctionPtr As System.Threading.ThreadStart)
    m_GraphControl.RaiseModalDialogOpenEvent()
    p_ExecutionFunctionPtr.Invoke()
  End Sub

  Friend Overrides Sub StopModalDialog()
    m_GraphControl.RaiseModalDialogCloseEvent()
  End Sub

  Friend Overrides Sub RaiseEditTextEvent(ByVal p_EditTextHostEvent As EditTextHostEvent)
    m_GraphControl.EditTextEvent(p_EditTextHostEvent)
  End Sub

  Friend Overrides Sub RaiseMultiEditTextEvent(ByVal p_EditTextHostEvent As MultiEditTextHostEvent)
    m_GraphControl.EditMultiValuesEvent(p_EditTextHostEvent)
  End Sub

  Friend Overrides Sub RaiseContextMenuEvent(ByVal p_ContextMenuHostEvent As ContextMenuHostEvent)
    m_GraphControl.ContextMenuEvent(p_ContextMenuHostEvent)
  End Sub

  Friend Overrides ReadOnly Property GraphOptionsHelpEnabled() As Boolean
    Get
      Return m_Graph.AppContext.CommonHelpSupported(CommonHelpContext.GraphOptionsDialog)
    End Get
  End Property

  ''' <summary>
  ''' Falls back to 0 when there is no parent form or the handle cannot be read, and OwnerWindow
  ''' treats 0 as having no owner.
  ''' </summary>
  Public Overrides ReadOnly Property Hwnd() As Integer
    Get
      Try
        Return m_GraphControl.ParentForm.Handle.ToInt32
      Catch ex As Exception
        Return 0
      End Try
    End Get
  End Property

  Friend Overrides Sub DisplayGraphOptionsHelp()
    m_Graph.AppContext.DisplayCommonHelp(CommonHelpContext.GraphOptionsDialog)
  End Sub

  ''' <summary>
  ''' Curve-removed and scaling-zoom notifications are not passed on by this host.
  ''' </summary>
  Friend Overrides Sub RaiseCurveRemovedEvent(ByVal p_CurveIndex As Integer)
  End Sub

  Friend Overrides Sub RaiseScalingZoomEvent(ByVal p_Starting As Boolean)

  End Sub

  Friend Overrides Sub RaiseGraphOptionsDialogDisplayedEvent(ByRef p_Cancel As Boolean)
    m_GraphControl.RaiseOptionsDialogDisplayedEvent(p_Cancel)
  End Sub

  Friend Overrides Sub RaiseGraphOptionsDialogClosedEvent(ByVal p_Result As System.Windows.Forms.DialogResult)
    m_GraphControl.RaiseOptionsDialogCloseEvent(p_Result)
  End Sub

  ''' <summary>
  ''' The bitmap matches the control's client size. The grid's scroll settings are saved before
  ''' drawing and restored in the Finally block, so they come back even if drawing or the clipboard
  ''' call throws. The bitmap is disposed after it is placed on the clipboard.
  ''' </summary>
  Friend Overrides Sub OnCopyGraphAndInfoPanel()
    Dim newImage As Bitmap = New Bitmap(Me.m_GraphControl.ClientRectangle.Width, _
                                        Me.m_GraphControl.ClientRectangle.Height)
    ' Remember the scroll style of the info panel's grid
    ' because we want to disable scrolling in the image copied to the clipboard

    Dim infoPanelGridScrollStyleFlags = Me.m_GraphControl.InfoPanelGridView.ScrollStyle
    Dim infoPanelGridHorzScrollVisibility = Me.m_GraphControl.InfoPanelGridView.HorzScrollVisibility
    Dim infoPanelGridVertScrollVisibility = Me.m_GraphControl.InfoPanelGridView.VertScrollVisibility

    Try

      ' Disable scrolling in info panel
      Me.m_GraphControl.InfoPanelGridView.ScrollStyle = Nothing
      Me.m_GraphControl.InfoPanelGridView.HorzScrollVisibility = Nothing
      Me.m_GraphControl.InfoPanelGridView.VertScrollVisibility = Nothing

      Me.m_GraphControl.DrawToBitmap(newImage, Me.m_GraphControl.ClientRectangle)
      System.Windows.Forms.Clipboard.SetImage(newImage)
    Finally
      If newImage IsNot Nothing Then newImage.Dispose()

      ' Restore scrolling in info panel
      Me.m_GraphControl.InfoPanelGridView.ScrollStyle = infoPanelGridScrollStyleFlags
      Me.m_GraphControl.InfoPanelGridView.HorzScrollVisibility = infoPanelGridHorzScrollVisibility
      Me.m_GraphControl.InfoPanelGridView.VertScrollVisibility = infoPanelGridVertScrollVisibility
    End Try
  End Sub

  Friend Overrides Sub OnChartInExcelRequest()
    Me.m_GraphControl.OnChartInExcelRequest()
  End Sub

#End Region

#Region "Private Methods"
#End Region

#Region "Private Data"

  Private m_GraphControl As GraphControl
  Private m_BlockUpdates As Boolean
  ''' <summary>
  ''' True only while an UpdateNeeded call is refreshing the control.
  ''' </summary>
  Private reEntrant As Boolean

#End Region

End Class
