Imports Galvator.DT.Core
Imports System.Windows.Forms
Imports System.Drawing

Namespace Layout

    ''' <summary>
    ''' LayoutRegion represents an <c>abstract space with a boundary</c>.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' Derived from LayoutRegion are TextLayoutRegion, which represents an
    ''' abstract space with a boundary that contains text, and GraphItemPartition,
    ''' which represents an abstract space with a boundary that contains another
    ''' <see cref="LayoutRegion"/>, often a TextLayoutRegion.
    ''' </para>
    ''' <para>
    ''' Most other classes within the Galvator.DT.Graphing namespace are
    ''' derived from the <see cref="VisualDataTable"/> class.
    ''' A VisualDataTable represents a data object that can layout its data
    ''' as a graphic image and receive, handle and raise events based on the
    ''' interaction with the graphic image by the user.
    ''' </para>
    ''' <para>
    ''' LayoutRegions do not implement this inteface, but <em>are contained 
    ''' by classes that implement it</em>. These classes are responsible for 
    ''' providing the size and location of the LayoutRegion and to respond to
    ''' mouse, or other events that take place within the area contemplated by 
    ''' the LayoutRegion. 
    ''' </para>
    ''' <para>
    ''' As such, LayoutRegion objects should not be instantiated on their own,
    ''' but instead should be derived from if specialization is required or
    ''' used as <c>by ref objects</c> by a class that implements the VisualDataTable
    ''' inteface.
    ''' </para>
    ''' </remarks>
    ''' <seealso cref="TextLayoutRegion"/>
    ''' <seealso cref="GraphItemPartition"/>
    ''' <seealso cref="VisualDataTable"/>
    Public Class LayoutRegion

#Region "Fields"
        Private m_Bounds As Rectangle = System.Drawing.Rectangle.Empty
        Private m_Cursor As ControlCursor = ControlCursor.DefaultCursor
        Private m_InternalValues As Dictionary(Of String, String)
#End Region

#Region "Build Graph"
        Public Property Cursor() As ControlCursor
            Get
                Return m_Cursor
            End Get
            Set(ByVal Value As ControlCursor)
                m_Cursor = Value
            End Set
        End Property

        Public Property Bounds() As Rectangle
            Get
                Return m_Bounds
            End Get
            Set(ByVal Value As Rectangle)
                m_Bounds = Value
            End Set
        End Property

        Public ReadOnly Property Visible() As Boolean
            Get
                ' Both sides must be positive; a zero or negative width or height hides the region
                ' from hit testing, filling, drawing and mouse handling.
                Return (m_Bounds.Height > 0 And m_Bounds.Width > 0)
            End Get
        End Property

        'Gets or sets information pertaining to the LayoutRegion.  Normally
        '  set when the region is first instantiated.
        Public Property InternalValues() As Dictionary(Of String, String)
            Get
                Return Me.m_InternalValues
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                Me.m_InternalValues = Value
            End Set
        End Property

        ''' <summary>
        '''   Reset the layout so that there is no bound area for the LayoutRegion
        ''' </summary>
        Friend Overridable Sub ResetLayout()
            'Set everything to blank and show nothing.
            m_Bounds = New System.Drawing.Rectangle
        End Sub

        ''' <summary>
        '''   Establish an area appropriate for the LayoutRegion, and take that area
        '''   away from the contemplated overall area (the <c>SourceRectangle</c>).
        ''' </summary>
        ''' <param name="sourceRect">
        '''   The area being contemplated for region assignment.  When the function
        '''   returns, <c>sourceRect</c> is smaller by the size of the assigned region.
        ''' </param>
        ''' <param name="thickness">
        '''   The length of the LayoutRegion in the direction specified by the value of
        '''   <c>removeFromSide</c>.
        ''' </param>
        ''' <param name="removeFromSide">
        '''   The side of <c>sourceRect</c> that will remain after the assigned region
        '''   is take away.
        ''' </param>
        Friend Sub LayoutFromSource(ByRef sourceRect As Rectangle, ByVal thickness As Integer, ByVal removeFromSide As RectangleSupport.RectangleSide)
            Dim theRegion As Rectangle

            'Pull off the area from the source rectangle.
            RectangleSupport.PullOffRectangle(sourceRect, removeFromSide, thickness, theRegion)
            ' sourceRect is passed by reference, so the caller's rectangle shrinks by the area
            ' placed in theRegion, and that area becomes the new Bounds.
            Bounds = theRegion
        End Sub

        ''' <summary>
        '''   Align the bounds of the LayoutRegion to a rectangle
        ''' </summary>
        ''' <param name="alignmentRect">
        '''   Rectangle to alignment point to align the LayoutRegion with.
        ''' </param>
        ''' <param name="whichSide">
        '''   Where in <c>alignmentRect</c> the LayoutRegion will be displayed.
        ''' </param>
        ''' <param name="outerBoundRect">
        '''   The absolute rectangle that describes the space of the graph image.
        ''' </param>
        ''' <remarks>
        '''   After the function returns, the LayoutRegion will be contained within
        '''   <c>outerBoundRect</c>.
        ''' </remarks>
        Friend Sub AlignToRectangle(ByVal alignmentRect As Rectangle, ByVal whichSide As RectangleSupport.RectangleSide, ByVal outerBoundRect As Rectangle)
            Dim alignmentPt As Point

            'Start by setting the coordinates of the new bounds to the center, on the
            '  horizontal or vertical  access as appropriate, of the region to fit the
            '  graph alongside of.
            alignmentPt = RectangleSupport.RectCenter(alignmentRect)
            ' Only the axis along the chosen side is adjusted. For Top or Bottom, X and Width
            ' change and Y and Height are left alone. For Left or Right it is the other way round.
            Select Case whichSide
                Case RectangleSupport.RectangleSide.Top, RectangleSupport.RectangleSide.Bottom
                    'Set the size so that it is not too large for the outer boundary rectangle
                    If m_Bounds.Width > outerBoundRect.Width Then
                        ' The width is capped before positioning so the two clamps below can
                        ' always be met together.
                        m_Bounds.Width = outerBoundRect.Width
                    End If

                    'Set the X value so the region is centered.  If it falls outside the outer boundary, snuggle
                    '  it up against the boundary.
                    m_Bounds.X = alignmentPt.X - CInt(Math.Floor(0.5 * m_Bounds.Width))
                    ' The left clamp runs first and the right clamp last. Because the width is no
                    ' larger than the outer width, the right clamp can never push X left of the
                    ' outer boundary.
                    If m_Bounds.X < outerBoundRect.X Then m_Bounds.X = outerBoundRect.X
                    If (m_Bounds.X + m_Bounds.Width) > outerBoundRect.Right Then m_Bounds.X = outerBoundRect.Right - m_Bounds.Width
                Case RectangleSupport.RectangleSide.Left, RectangleSupport.RectangleSide.Right
                    'Set the size so that it is not too large for the outer boundary rectangle
                    If m_Bounds.Height > outerBoundRect.Height Then
                        m_Bounds.Height = outerBoundRect.Height
                    End If

                    'Set the Y value so the region is centered.  If it falls outside the outer boundary, snuggle
                    '  it up against the boundary.
                    m_Bounds.Y = alignmentPt.Y - CInt(Math.Floor(0.5 * m_Bounds.Height))
                    ' Same clamping order as the horizontal case. The height was capped above, so
                    ' the region ends inside the outer boundary.
                    If m_Bounds.Y < outerBoundRect.Y Then m_Bounds.Y = outerBoundRect.Y
                    If (m_Bounds.Y + m_Bounds.Height) > outerBoundRect.Bottom Then m_Bounds.Y = outerBoundRect.Bottom - m_Bounds.Height
                Case Else
                    ' m_Bounds is untouched when this throws, because nothing is assigned before
                    ' the Select.
                    Throw New ArgumentOutOfRangeException("whichSide")
            End Select

        End Sub

        ''' <summary>
        '''   Hit test to see whether a point is within the bounds of the LayoutRegion
        ''' </summary>
        ''' <param name="pt">
        '''   The absolute point (the location of the event that takes place at
        '''   <c>pt</c>).
        ''' </param>
        Friend Overridable Function HitTest(ByVal pt As Point) As Boolean
            ' A region with no area never reports a hit.
            If Not Visible Then Return False
            ' Rectangle.Contains counts the left and top edges but not the right and bottom ones.
            Return m_Bounds.Contains(pt)
        End Function

        ''' <summary>
        '''   Shift the boundary rectangle of the LayoutRegion by <c>x</c> and
        '''   <c>y</c> amounts
        ''' </summary>
        ''' <param name="x">
        '''   The amount to be shifted in the x direction.
        ''' </param>
        ''' <param name="y">
        '''   The amount to be shifted in the y direction.
        ''' </param>
        Friend Overridable Sub Shift(ByVal x As Integer, ByVal y As Integer)
            ' Only the location moves; the size is kept.
            m_Bounds.X += x
            m_Bounds.Y += y
        End Sub


        ''' <summary>
        '''   Frame the boundary rectangle of the LayoutRegion and fill it with
        '''   the specified color and a black frame.
        ''' </summary>
        ''' <param name="g">
        '''   The <c>Graphics</c> object that is doing the drawing.
        ''' </param>
        ''' <param name="c">
        '''   The color with which the interior of the region is to be filled.
        ''' </param>
        Friend Overridable Sub FillBoundsRectangle(ByVal g As Graphics, ByVal c As Color)
            Dim backBrush As SolidBrush
            Dim framePen As Pen

            ' A region with no area draws nothing.
            If Not Visible Then Exit Sub

            backBrush = New SolidBrush(c)
            framePen = New Pen(c)
            ' The fill comes first so the frame is drawn over its edge. The frame is always black,
            ' whatever color is passed.
            g.FillRectangle(backBrush, m_Bounds)
            g.DrawRectangle(Pens.Black, m_Bounds)
            ' The brush is created here and disposed here. Pens.Black is a shared stock pen and is
            ' not disposed.
            backBrush.Dispose()
            framePen.Dispose()
        End Sub

#End Region

#Region "Rewire"
#Region "New Values after Edit Multi-Value Region"
        ''' <summary>
        '''   An event raised when a new value is placed in the LayoutRegion after edit.
        ''' </summary>
        Public Event MultiValuesChanged As MultiValuesChangedEventHandler

        ''' <summary>
        '''   Raise the MultiValuesChanged event.
        ''' </summary>
        ''' <param name="ea">
        '''   The EventArgs for the event.
        ''' </param>
        Protected Overridable Sub OnMultiValuesChanged(ByVal ea As MultiValuesChangedEventArgs)
            RaiseEvent MultiValuesChanged(Me, ea)
        End Sub
#End Region

#Region "General Interaction with LayoutRegion being released"
        ''' <summary>
        '''   An event raised when interaction by the user with the LayoutRegion
        '''   is being released.
        ''' </summary>
        Public Event InteractionBeingReleased As InteractionBeingReleasedEventHandler

        ''' <summary>
        '''   Raise the InteractionBeingReleased event.
        ''' </summary>
        ''' <param name="theGraph">
        '''   The Graph object containing the LayoutRegion.
        ''' </param>
        ''' <remarks>
        '''   Also release the graph's interactivity with the LayoutRegion.
        ''' </remarks>
        Friend Overridable Sub OnInteractionBeingReleased(ByVal theGraph As Graph)
            ' Handlers run while the interaction is still captured; the release comes only after
            ' they return.
            RaiseEvent InteractionBeingReleased(Me, New InteractionBeingReleasedEventArgs(theGraph))
            ReleaseInteraction(theGraph)
        End Sub
#End Region

#Region "General Interaction with LayoutRegion (Mouse Events)"
        ''' <summary>
        '''   An event raised when a mouse action involving this LayoutRegion
        '''   is taking place.
        ''' </summary>
        Public Event MouseAction As MouseActionEventHandler

        ''' <summary>
        '''   Raise the MouseAction event.
        ''' </summary>
        ''' <param name="ea">
        '''   The EventArgs for the MouseAction event.
        ''' </param>
        ''' <remarks>
        '''   Note that if the action is a double click in the element and the
        '''   LayoutRegion contains an Internal Value dictionary, then generate
        '''   the necessary host event to start the process of editing the
        '''   internal values.
        ''' </remarks>
        Friend Overridable Sub OnMouseAction(ByVal ea As MouseActionEventArgs)
            Dim tb As MultiEditTextHostEvent

            ' A hidden region raises no MouseAction, leaves the cursor alone and starts no
            ' multi-value edit.
            If Me.Visible = False Then Exit Sub

            ' Handlers run before the cursor is set below. Unless interaction is captured, a
            ' cursor set by a handler is overwritten.
            RaiseEvent MouseAction(Me, ea)

            'Adjust the cursor to whatever is needed. Don't mess with the cursor if the
            '  control is in a state of interactivity (that is, if a click has been done
            '  but the mouse button has yet to be released - in this case, let that
            '  action complete before messing with the cursor).
            If Not ea.Graph.ControlHost.InteractionIsCaptured Then
                ' Only a move shows this region's cursor. Every other event type puts back the
                ' default cursor.
                If ea.WhichEvent = MouseEventType.Move Then
                    ea.Graph.ControlHost.Cursor = Me.m_Cursor
                Else
                    ea.Graph.ControlHost.Cursor = ControlCursor.DefaultCursor
                End If
            End If

            'If this is a doubleclick and it matchesthe parameters necessary for
            '  establishing an tool-boxed area for mulitvalue editing, then do that.
            If Not Me.m_InternalValues Is Nothing Then
                If ea.WhichEvent = MouseEventType.DoubleClick Then
                    ' The edit area is 40 by 20 with its top-left corner at the mouse point.
                    tb = New MultiEditTextHostEvent(Me, ea.Graph, 0, New Rectangle(ea.X, ea.Y, 40, 20))
                    ea.Graph.ControlHost.RaiseMultiEditTextEvent(tb)
                End If
            End If
        End Sub

        ''' <summary>
        '''   Create the MouseActionEventArgs object and send to Mouse
        '''   Action Handling Code
        ''' </summary>
        ''' <param name="theGraph">
        '''   The Graph object containing the LayoutRegion.
        ''' </param>
        ''' <param name="whichEvent">
        '''   Which type of Mouse Event has occured
        ''' </param>
        ''' <param name="originalMouseEventArgs">
        '''   Arguments from the original Mouse Event
        ''' </param>
        ''' <remarks>
        '''   Originall mouse event could be null in the case that a double-click event
        '''   was generated by mouseup.
        ''' </remarks>
        Friend Sub MouseActionOccurred(ByVal theGraph As Graph, ByVal whichEvent As MouseEventType, ByVal originalMouseEventArgs As MouseEventArgs)
            ' A synthesized double-click has no original arguments, so the shorter constructor is
            ' used.
            If originalMouseEventArgs Is Nothing Then
                OnMouseAction(New MouseActionEventArgs(theGraph, whichEvent))
            Else
                OnMouseAction(New MouseActionEventArgs(theGraph, whichEvent, originalMouseEventArgs))
            End If
        End Sub
#End Region

#Region "Multi-Value Editing Complete"
        ''' <summary>
        ''' Cancel raises nothing. The new values go only to the handlers; m_InternalValues is not
        ''' replaced here. The event is raised directly, so an override of OnMultiValuesChanged is
        ''' not called on this path.
        ''' </summary>
        Public Sub EndEditMultiValues(ByVal cancel As Boolean, ByVal p_NewValues As Dictionary(Of String, String))
            ' A Static local in an instance method is kept per instance, so a nested call for this
            ' same region is dropped while the event is being raised.
            Static sSendingEvent As Boolean

            'Checks for reentrancy
            If sSendingEvent Then Exit Sub

            'Flag that the event is being generated.
            sSendingEvent = True
            ' Finally clears the flag even if a handler throws, so later edits are not ignored.
            Try
                'Raise the event.
                If Not cancel Then
                    RaiseEvent MultiValuesChanged(Me, New MultiValuesChangedEventArgs(p_NewValues))
                End If
            Finally
                'Put out the reentrancy fire
                sSendingEvent = False
            End Try
        End Sub
#End Region

#Region "Get Back to the Graph"
        ''' <summary>
        '''   Register the LayoutRegion with a Cursor for interactivity
        ''' </summary>
        ''' <param name="theGraph">
        '''   The Graph object containing the LayoutRegion.
        ''' </param>
        ''' <param name="theCursor">
        '''   The cursor to be used with the  LayoutRegion
        ''' </param>
        Public Sub RegisterForInteractivity(ByVal theGraph As Graph, ByVal theCursor As ControlCursor)
            'Set the cursor type
            Me.m_Cursor = theCursor
            'Connect to the underlying graph for interactivity
            If theGraph.ControlHost IsNot Nothing Then
                ' Without a ControlHost only the cursor is recorded, and the region never receives
                ' mouse events.
                theGraph.ControlHost.AddInteractionRegion(Me)
            End If
        End Sub
        ''' <summary>
        '''   Register the LayoutRegion for interactivity, default cursor
        '''   </summary>
        ''' <param name="theGraph">
        '''   The Graph object containing the LayoutRegion.
        ''' </param>
        Friend Sub RegisterForInteractivity(ByVal theGraph As Graph)
            'Set the cursor type
            Me.m_Cursor = ControlCursor.DefaultCursor
            'Connect to the underlying graph for interactivity
            If theGraph.ControlHost IsNot Nothing Then
                theGraph.ControlHost.AddInteractionRegion(Me)
            End If
        End Sub


        ''' <summary>
        '''  Connect to the underlying control for interactivity as a background
        '''  area.
        '''   </summary>
        ''' <param name="theGraph">
        '''   The Graph object containing the LayoutRegion.
        ''' </param>
        ''' <param name="theCursor">
        '''   Which cursor to use when moving over the region.
        ''' </param>
        Friend Sub RegisterForInteractivityAsBackground(ByVal theGraph As Graph, ByVal theCursor As ControlCursor)
            Me.m_Cursor = theCursor
            If theGraph.ControlHost IsNot Nothing Then
                ' The cursor is stored even when there is no host to register with.
                theGraph.ControlHost.AddInteractionRegionAsBackground(Me)
            End If
        End Sub

        ''' <summary>
        ''' Capture and release both do nothing when the graph has no ControlHost.
        ''' </summary>
        Friend Sub CaptureInteraction(ByVal theGraph As Graph)
            If theGraph.ControlHost IsNot Nothing Then
                theGraph.ControlHost.CaptureInteraction(Me)
            End If
        End Sub

        Friend Sub ReleaseInteraction(ByVal theGraph As Graph)
            If theGraph.ControlHost IsNot Nothing Then
                theGraph.ControlHost.ReleaseInteraction(Me, False)
            End If
        End Sub
#End Region

#Region "Context Menu"
        ''' <summary>
        '''   An event raised when a window needs to be shown
        ''' </summary>
        Public Event DisplayContextMenu As DisplayContextMenuEventHandler

        ''' <summary>
        '''   Raise the DisplayContextMenu event.
        ''' </summary>
        ''' <param name="ea">
        '''   The EventArgs for the event.
        ''' </param>
        Friend Overridable Sub OnDisplayContextMenu(ByVal ea As DisplayContextMenuEventArgs)
            RaiseEvent DisplayContextMenu(Me, ea)
        End Sub
#End Region
#End Region
    End Class

End Namespace
