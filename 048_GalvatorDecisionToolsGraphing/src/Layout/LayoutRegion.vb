' Models a rectangular area of a graph's layout that can also take mouse input. Layout code sets
' Bounds in one of three ways: directly, by carving a strip off a larger rectangle, or by centring
' on another rectangle while staying inside an outer one. A region with zero width or height
' counts as invisible, and an invisible region ignores hit tests, fill drawing and mouse actions.
' For interaction, a region registers itself with the graph's control host and then receives mouse
' actions through MouseActionOccurred, raises its events and sets the host cursor. Registration,
' capture and release are all skipped when the graph has no control host.
Imports System.ComponentModel
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing.Layout.RectangleSupport
Imports System.Windows.Forms

Namespace Layout

Public Class LayoutRegion

    Private m_Bounds As Rectangle = Rectangle.Empty
    Private m_Cursor As ControlCursor = ControlCursor.DefaultCursor

#Region "LayoutRegion Constructs"

    Public Property Cursor() As ControlCursor
        Get
            Cursor = m_Cursor
        End Get

        Set(ByVal Value As ControlCursor)
            m_Cursor = Value
        End Set
    End Property

    Public Property Bounds() As Rectangle
        Get
            Bounds = m_Bounds
        End Get
        Set(ByVal PropVal As Rectangle)
            m_Bounds = PropVal
        End Set
    End Property

    Public ReadOnly Property Visible() As Boolean
        Get
            ' Both sides must be positive; a 100 by 0 strip is invisible.
            Return (m_Bounds.Height > 0 And m_Bounds.Width > 0)
        End Get
    End Property

    Friend Overridable Sub ResetLayout()
        m_Bounds = New Rectangle(0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' sourceRect is passed ByRef so PullOffRectangle can change the caller's remaining rectangle
    ''' while this region takes the strip of the given thickness from removeFromSide.
    ''' </summary>
    Friend Sub LayoutFromSource(ByRef sourceRect As Rectangle, ByVal thickness As Integer, ByVal removeFromSide As RectangleSide)
        Dim InternalRect As Rectangle
        PullOffRectangle(sourceRect, removeFromSide, thickness, InternalRect)
        Bounds = InternalRect
    End Sub

    ''' <summary>
    ''' Only the axis along whichSide moves. Top and Bottom centre horizontally, and Left and Right
    ''' centre vertically. The size is first capped to the outer rectangle so both edge clamps can
    ''' hold. Example: centre X is 110, width is 40 and the outer span is 0 to 120. X becomes 90,
    ''' its right edge 130 passes 120, so X moves back to 80.
    ''' </summary>
    Friend Sub AlignToRectangle(ByVal alignmentRect As Rectangle, ByVal whichSide As RectangleSide, ByVal outerBoundRect As Rectangle)
        Dim centerPoint As Point = RectCenter(alignmentRect)
        Select Case whichSide
            Case RectangleSide.Top, RectangleSide.Bottom
                If (m_Bounds.Width > outerBoundRect.Width) Then m_Bounds.Width = outerBoundRect.Width
                ' Half the width is floored, so an odd width of 41 puts 20 pixels left of the
                ' centre and 21 to the right.
                m_Bounds.X = centerPoint.X - CInt(Math.Floor(0.5 * m_Bounds.Width))
                If m_Bounds.X < outerBoundRect.X Then m_Bounds.X = outerBoundRect.X
                If m_Bounds.X + m_Bounds.Width > outerBoundRect.Right Then
                    m_Bounds.X = outerBoundRect.Right - m_Bounds.Width
                End If
            Case RectangleSide.Left, RectangleSide.Right
                If (m_Bounds.Height > outerBoundRect.Height) Then m_Bounds.Height = outerBoundRect.Height
                m_Bounds.Y = centerPoint.Y - CInt(Math.Floor(0.5 * m_Bounds.Height))
                If m_Bounds.Y < outerBoundRect.Y Then m_Bounds.Y = outerBoundRect.Y
                If m_Bounds.Y + m_Bounds.Height > outerBoundRect.Bottom Then
                    m_Bounds.Y = outerBoundRect.Bottom - m_Bounds.Height
                End If
            Case Else
                Throw New ArgumentOutOfRangeException("whichSide")
        End Select
    End Sub

    Friend Overridable Function HitTest(ByVal pt As Point) As Boolean
        If Not Visible Then Return False
        Return m_Bounds.Contains(pt)
    End Function

    Friend Overridable Sub Shift(ByVal x As Integer, ByVal y As Integer)
        m_Bounds.X += x
        m_Bounds.Y += y
    End Sub

    Friend Overridable Sub FillBoundsRectangle(ByVal g As Graphics, ByVal c As Color)
        If Not Visible Then Return

        Dim b As New SolidBrush(c)
        Dim p As New Pen(c)

        g.FillRectangle(b, m_Bounds)
        ' The outline always uses a black pen, whatever colour c is.
        g.DrawRectangle(Pens.Black, m_Bounds)

        b.Dispose()
        p.Dispose()
    End Sub

#End Region

#Region "LayoutRegion Interactivity Constructs"

    Public Event InteractionBeingReleased As InteractionBeingReleasedEventHandler

    Friend Overridable Sub OnInteractionBeingReleased(ByVal theGraph As Graph)
        ' The event is raised before the host is told, so handlers still run while this region
        ' holds the interaction.
        RaiseEvent InteractionBeingReleased(Me, New InteractionBeingReleasedEventArgs(theGraph))

        'Tell the WinComp we're letting go.
        ReleaseInteraction(theGraph)
    End Sub

    Public Event MouseAction As MouseActionEventHandler

    Friend Overridable Sub OnMouseAction(ByVal ea As MouseActionEventArgs)
        If Not Visible Then Return
        RaiseEvent MouseAction(Me, ea)

        ' The cursor is changed only when no region has captured the interaction. A move shows
        ' this region's cursor, and any other mouse event resets it to the default.
        If (Not ea.Graph.ControlHost.InteractionIsCaptured) Then
            If (ea.WhichEvent = MouseEventType.Move) Then
                ea.Graph.ControlHost.Cursor = m_Cursor
            Else
                ea.Graph.ControlHost.Cursor = ControlCursor.DefaultCursor
            End If
        End If
    End Sub
    Friend Sub MouseActionOccurred(ByVal theGraph As Graph, ByVal whichEvent As MouseEventType, ByVal originalMouseEventArgs As Windows.Forms.MouseEventArgs)
        Dim ea As MouseActionEventArgs
        ' When no WinForms args are given, the event args carry only the graph and the event type.
        If originalMouseEventArgs Is Nothing Then
            ea = New MouseActionEventArgs(theGraph, whichEvent)
        Else
            ea = New MouseActionEventArgs(theGraph, whichEvent, originalMouseEventArgs)
        End If
        OnMouseAction(ea)
    End Sub

    Public Sub RegisterForInteractivity(ByVal theGraph As Graph, ByVal theCursor As ControlCursor)
        m_Cursor = theCursor
        If theGraph.ControlHost IsNot Nothing Then
            theGraph.ControlHost.AddInteractionRegion(Me)
        End If
    End Sub
    ''' <summary>
    ''' This overload always resets the cursor to the default, while the public one installs the
    ''' given cursor.
    ''' </summary>
    Friend Sub RegisterForInteractivity(ByVal theGraph As Graph)
        m_Cursor = ControlCursor.DefaultCursor
        If theGraph.ControlHost IsNot Nothing Then
            theGraph.ControlHost.AddInteractionRegion(Me)
        End If
    End Sub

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

    Public Event DisplayContextMenu As DisplayContextMenuEventHandler

    Friend Overridable Sub OnDisplayContextMenu(ByVal ea As DisplayContextMenuEventArgs)
        RaiseEvent DisplayContextMenu(Me, ea)
    End Sub

#End Region

End Class
End Namespace
