Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Windows.Forms
Imports Galvator.DecisionTools.Core

''' <summary>The <see cref="Galvator.DecisionTools.Graphing.NETHostInterface">NETHostInterface</see> extends the
''' <see cref="T:Galvator.DecisionTools.Graphing.GraphHostInterface">GraphHostInterface</see> class in a way
''' that allows rendering of graphs from within the .NET framework.</summary>
Public Class NETHostInterface
   Inherits GraphHostInterface

    '''<exclude/>
    Private Declare Function HtmlHelp Lib "Hhctrl.ocx" Alias "HtmlHelpA" ( _
   ByVal hWndCaller As Integer, _
   <MarshalAs(UnmanagedType.VBByRefStr)> ByRef pszFile As String, _
   ByVal uCommand As Integer, _
   ByVal dwData As Integer) As Integer
    ''' <exclude/>
    Const HH_DISPLAY_TOC As Integer = &H1
    ''' <exclude/>
    Const HH_HELP_CONTEXT As Integer = &HF
    ''' <exclude/>
    Private m_GraphControl As GraphControl
    ''' <exclude/>
  Private m_BlockUpdates As Boolean

  '''<summary>The host interface asserts that the .NET framework is hosting the graph and that thus a
  ''' GraphControl class is used to wrap the underlying Graph instance. The GraphControl instance is
  ''' passed to this constructor and hence, the host interface is aware of it.</summary>
  '''<param name="p_Graph">The Graph instance wrapped by the host family. </param>
  '''<param name="p_GraphControl">The GraphControl instance that wraps the Graph instance. This must not be
  ''' Nothing.</param>
  '''<exception cref="T:System.ArgumentNullException"> is thrown when the first argument is Nothing.
  ''' </exception>
  Public Sub New(p_Graph As Graph, p_GraphControl As GraphControl)
        MyBase.New(p_Graph, 0)
        ' Every member except UpdateNeeded calls m_GraphControl without testing it.
        If (p_GraphControl Is Nothing) Then
            Throw New ArgumentNullException("GraphControl")
        End If
        Me.m_GraphControl = p_GraphControl

    End Sub

  '''<summary>The host interface should decode instances of <see cref="T:System.Windows.Forms.MouseEventArgs">
  ''' MouseEventArgs</see> passed to this class through <paramref name="p_MouseEventArgs">a call
  ''' </paramref> to this function to implement its interactive behaviour within the Graph.
  ''' Examples of its uses include selecting an area of the Graph as a new view, showing
  ''' the coordinates of a data point or editing a text object within the chart.</summary>
  '''<param name="p_WhichEvent">One of the <see cref="T:Galvator.DecisionTools.Interactivity.MouseEventType">mouse
  ''' events</see>, passed to the graph due to a program action.</param>
  '''<param name="p_MouseEventArgs">Specifies the mouse event details. The particular values are
  ''' applicable to the specified event. In a Windows.Forms environment, the client may simply
  ''' directly forward the actual MouseEventArgs instance to this method.
  ''' </param>
  '''<exception cref="T:System.ArgumentNullException"> is thrown when the first argument is Nothing.
  ''' </exception>
  ''' <exclude/>
  Public Sub MouseEventOccurred(ByVal p_WhichEvent As MouseEventType, ByVal p_MouseEventArgs As MouseEventArgs)
        MyBase.HandleMouseEvent(p_WhichEvent, p_MouseEventArgs)
    End Sub

    ''' <exclude/>
    Friend Overrides Sub UpdateNeeded()
        Static InUpdateNeeded As Boolean
        ' While BlockUpdateEvents is set, all redraw requests are dropped, not queued.
        If BlockUpdateEvents Then
            Return
        End If
        Try
            If InUpdateNeeded Then
                Return
            End If
            InUpdateNeeded = True
            If (Me.m_GraphControl IsNot Nothing) Then
                Me.m_GraphControl.UpdateControl(False)
            End If
        Finally
            InUpdateNeeded = False
        End Try
    End Sub

    ''' <exclude/>
    ''' <summary>
    ''' When calling this function, if the graph is dirty or the rectangle is different than 
    ''' before, update the image in the host picture control by drawing the graph.
    ''' Note that the layout rectangle may differ from the picture box
    ''' rectangle so that the user can resize the window nicely.
    ''' </summary>
    Public Function UpdateControl(ByVal p_Picture As PictureBox, ByVal p_InfoPanelWidth As Integer, ByRef p_Cursor As ControlCursor) As UpdateFlags
        ' The flags start empty, and each condition below adds one bit.
        Dim myFlags As UpdateFlags = CType(0, UpdateFlags)

        ' Verify that this instance has not been disposed.
        Me.CheckIfDisposed()

        ' The graph is redrawn when anything is dirty or when the picture's client area differs
        ' from the last layout, for example after a resize. Object.Equals compares the two
        ' rectangles by value.
        If (Me.m_Graph.HasDirt(DirtyState.All) OrElse (Not System.[Object].Equals(Me.m_Graph.LayoutRect, p_Picture.ClientRectangle))) Then
            ' This is read before drawing, so it reflects the dirt that caused this redraw.
            Dim calcOrLayoutDirty As Boolean = (Me.m_Graph.HasDirt(DirtyState.Calculation) Or Me.m_Graph.HasDirt(DirtyState.Layout))
            Dim g As Graphics = p_Picture.CreateGraphics()
            ' RaiseExternalChangeEvent is set only when drawing returns True after calculation or
            ' layout dirt. ImageChanged is set either way.
            If Me.m_Graph.DrawToHostControl(g, p_Picture.ClientRectangle) Then
                If calcOrLayoutDirty Then
                    myFlags = (myFlags Or UpdateFlags.RaiseExternalChangeEvent)
                End If
            End If
            myFlags = (myFlags Or UpdateFlags.ImageChanged)

            g.Dispose()

        End If

        ' While an error is shown, the info panel is not updated and the default cursor is
        ' returned.
        If (Me.m_Graph.ErrorText <> "") Then
            myFlags = (myFlags Or UpdateFlags.ErrorDisplayed)
            p_Cursor = ControlCursor.DefaultCursor
        Else
            If ((Me.m_Graph.Legend IsNot Nothing) AndAlso Me.m_Graph.Legend.HostControlUpdate(p_InfoPanelWidth)) Then
                myFlags = (myFlags Or UpdateFlags.InfoPanelChanged)
            End If
            p_Cursor = MyBase.m_Cursor

        End If
        Return myFlags

    End Function
    ''' <exclude/>
    Friend Overrides Sub StartModalDialog(ByVal p_ExecutionFunctionPtr As ThreadStart)
        ' The open event is raised before the function runs. The function runs on the calling
        ' thread, and the close event comes only from StopModalDialog.
        Me.m_GraphControl.RaiseModalDialogOpenEvent()
        p_ExecutionFunctionPtr.Invoke()
    End Sub
    ''' <exclude/>
    Friend Overrides Sub StopModalDialog()
        Me.m_GraphControl.RaiseModalDialogCloseEvent()
    End Sub
    ''' <exclude/>
    Friend Overrides Sub RaiseEditTextEvent(ByVal p_EditTextHostEvent As Galvator.DecisionTools.Graphing.EditTextHostEvent)
        Me.m_GraphControl.EditTextEvent(p_EditTextHostEvent)
    End Sub
    ''' <exclude/>
    Friend Overrides Sub RaiseContextMenuEvent(ByVal p_ContextMenuHostEvent As Galvator.DecisionTools.Graphing.ContextMenuHostEvent)
        Me.m_GraphControl.ContextMenuEvent(p_ContextMenuHostEvent)
    End Sub
    ''' <exclude/>
    Friend Overrides Sub DisplayContextHelp(ByVal p_HelpContextString As String)
        ' While helpContextID is 0, the table of contents is opened instead of a context topic.
        Dim helpContextID As Integer = 0

        ' Without a help file path, nothing is shown and no message is given.
        If (Me.m_HelpFilePath = "") Then
            Return
        End If

        ' Dir returns an empty string when the file is not found. In that case a message is shown
        ' and HtmlHelp is not called.
        If (Dir(Me.m_HelpFilePath) = "") Then
            Galvator.DecisionTools.Core.StringUtilities.DisplayProgramMessage(Me.m_Graph.GetString("ExceptionMessage_HelpFileDoesNotExist", Me.m_HelpFilePath))
            Return
        End If

        Dim command As Integer
        If (helpContextID <> 0) Then
            command = HH_HELP_CONTEXT
        Else
            command = HH_DISPLAY_TOC
        End If
        ' HtmlHelp returns the help window handle, so 0 means it failed.
        If (HtmlHelp(0, Me.m_HelpFilePath, command, helpContextID) = 0) Then
            If (helpContextID = 0) Then
                StringUtilities.DisplayProgramMessage(Me.m_Graph.GetString("ExceptionMessage_CouldNotOpenHelpFile", Me.m_HelpFilePath))
            Else
                StringUtilities.DisplayProgramMessage(Me.m_Graph.GetString("ExceptionMessage_CouldNotDisplayContextIDInHelpFile"))
            End If
        End If
    End Sub
    ''' <exclude/>
    Friend Overrides Sub RaiseCurveRemovedEvent(ByVal p_CurveIndex As Integer)
    End Sub
    ''' <exclude/>
    Friend Overrides Sub RaiseScalingZoomEvent(ByVal p_Starting As Boolean)
    End Sub

  '''<exclude/>
  Friend Overrides Sub OnCopyGraphAndInfoPanel()
        Dim savedFirstRowIndex As Integer
        Dim savedFirstColumnIndex As Integer
        Dim savedScrollBars As ScrollBars
        ' The bitmap matches the control's client area, so the chart and the info panel are
        ' captured together.
        Dim image As New System.Drawing.Bitmap(Me.m_GraphControl.ClientRectangle.Width, Me.m_GraphControl.ClientRectangle.Height)
        savedScrollBars = Me.m_GraphControl.InfoPanelGrid.ScrollBars
        ' The scroll position is saved before the scroll bars are hidden, so it can be put back.
        savedFirstRowIndex = Me.m_GraphControl.InfoPanelGrid.FirstDisplayedScrollingRowIndex
        savedFirstColumnIndex = Me.m_GraphControl.InfoPanelGrid.FirstDisplayedScrollingColumnIndex
        Try
            ' The scroll bars are hidden so they do not appear in the copied image.
            Me.m_GraphControl.InfoPanelGrid.ScrollBars = ScrollBars.None
            ' The position is set again after hiding the scroll bars, so the captured rows and
            ' columns are the ones that were visible.
            Me.m_GraphControl.InfoPanelGrid.FirstDisplayedScrollingRowIndex = savedFirstRowIndex
            Me.m_GraphControl.InfoPanelGrid.FirstDisplayedScrollingColumnIndex = savedFirstColumnIndex
            Me.m_GraphControl.DrawToBitmap(image, Me.m_GraphControl.ClientRectangle)
            Clipboard.SetImage(image)
        Finally
            If image IsNot Nothing Then
                image.Dispose()
            End If
            ' This runs in Finally, so the grid's scroll bars and position come back even if
            ' drawing or the clipboard call throws.
            Me.m_GraphControl.InfoPanelGrid.ScrollBars = savedScrollBars
            Me.m_GraphControl.InfoPanelGrid.FirstDisplayedScrollingRowIndex = savedFirstRowIndex
            Me.m_GraphControl.InfoPanelGrid.FirstDisplayedScrollingColumnIndex = savedFirstColumnIndex
        End Try

    End Sub

  '''<exclude/>
  Friend Overrides Sub OnChartInExcelRequest()
        Me.m_GraphControl.OnChartInExcelRequest()
    End Sub

End Class   ' NETHostInterface
