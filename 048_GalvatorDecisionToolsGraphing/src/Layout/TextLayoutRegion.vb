' Lays out, measures, draws and edits a single text label inside a graph layout, extending
' LayoutRegion with text, orientation, alignment and a maximum bounding rectangle. There are three
' ways to place the text: anchor it at a point, carve a strip from a source rectangle as tall as
' the measured line, or fit it inside a given maximum rectangle. Measurement pads the text with
' dots and swaps width and height for vertical text. Colour and font come from the owner when it
' implements IFormatGraphLayoutText, and otherwise fall back to black and a stock font. For
' editing, EditText works out an editor rectangle and has the host raise an edit event. EndEdit
' then raises TextChanged unless the edit was cancelled.
Imports Galvator.DecisionTools.Graphing.Layout.RectangleSupport
Imports Galvator.DecisionTools.Core

Namespace Layout

Partial Public Class TextLayoutRegion
    Inherits LayoutRegion

    ''' <summary>
    ''' The owner is consulted on every read of Color and Font, so its formatting can change between
    ''' layout and drawing.
    ''' </summary>
    Private m_Owner As Object
    Private m_Orientation As TextOrientation
    Private m_StringAlignment As StringAlignment
    ''' <summary>
    ''' When set, the text is drawn only if its padded measured size fits Bounds, instead of being
    ''' clipped.
    ''' </summary>
    Private m_AllOrNothing As Boolean
    Private m_Text As String = ""
    ''' <summary>
    ''' The space offered to the text. Bounds can be smaller, and Shift moves both together.
    ''' </summary>
    Private m_MaximumBoundingRect As Rectangle

#Region "TextLayoutRegion Constructs"

    Friend Sub New(ByVal p_Owner As Object, ByVal p_Orientation As TextOrientation, ByVal p_StringAlignment As StringAlignment, ByVal p_AllOrNothing As Boolean)
        m_Owner = p_Owner
        m_Orientation = p_Orientation
        m_StringAlignment = p_StringAlignment
        m_AllOrNothing = p_AllOrNothing
    End Sub

    Public Event TextChanged As TextChangedEventHandler

    Protected Overridable Sub OnTextChanged(ByVal ea As TextChangedEventArgs)
        RaiseEvent TextChanged(Me, ea)
    End Sub

    Friend ReadOnly Property Text() As String
        Get
            Text = m_Text
        End Get
    End Property

    Friend ReadOnly Property MinimalExpansion() As Boolean
        Get
            Return m_MinimalExpansion
        End Get
    End Property
    Public ReadOnly Property Alignment() As StringAlignment
        Get
            Return m_StringAlignment
        End Get

    End Property
    Public ReadOnly Property AllOrNothing() As Boolean
        Get
            Return m_AllOrNothing
        End Get

    End Property

    Public ReadOnly Property Orientation() As TextOrientation
        Get
            Return m_Orientation
        End Get

    End Property

    Public ReadOnly Property MaximumBoundingRect() As Rectangle
        Get
            Return m_MaximumBoundingRect
        End Get
    End Property
    Public ReadOnly Property Color() As Color
        Get
            If TypeOf m_Owner Is IFormatGraphLayoutText Then
                Return CType(m_Owner, IFormatGraphLayoutText).GetFormattedTextColor(Me)
            Else
                Return Color.Black
            End If
        End Get
    End Property
    Public ReadOnly Property Font() As Font
        Get
            If TypeOf m_Owner Is IFormatGraphLayoutText Then
                Return CType(m_Owner, IFormatGraphLayoutText).GetFormattedTextFont(Me)
            Else
                Return StockFonts.GetStockFont(2.75 * 3)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Clears the text and the maximum rectangle as well as the base bounds, so a reset region is
    ''' invisible and draws nothing.
    ''' </summary>
    Friend Overrides Sub ResetLayout()
        MyBase.ResetLayout()
        m_Text = ""
        m_MaximumBoundingRect = Rectangle.Empty
    End Sub

#Region "Text Layout & Query"

    ''' <summary>
    ''' The point is an anchor. Near puts the left edge at pt.X, Far puts the right edge there, and
    ''' Center centres on X for horizontal text or on Y for vertical-up text. A centred horizontal
    ''' width of 45 gives X = pt.X - 23, because 22.5 rounds up. The maximum rectangle is set equal
    ''' to the resulting Bounds.
    ''' </summary>
    Friend Sub LayoutText(ByVal g As Graphics, ByVal p_Text As String, ByVal pt As Point)
        m_Text = p_Text
        Dim TextSize As Size = MeasureText(g, False, True)
        Select Case m_StringAlignment
            Case StringAlignment.Center
                Select Case m_Orientation
                    Case TextOrientation.Horizontal
                        Bounds = New Rectangle(pt.X - CInt(Math.Ceiling(TextSize.Width / 2.0)), pt.Y, TextSize.Width, TextSize.Height)
                    Case TextOrientation.VerticalUp
                        Bounds = New Rectangle(pt.X, pt.Y - CInt(Math.Ceiling(TextSize.Height / 2.0)), TextSize.Width, TextSize.Height)
                    Case Else
                        ' For Center, only horizontal and vertical-up orientations are handled;
                        ' any other value throws.
                        Throw New EnumerationException(m_Orientation)
                End Select
            Case StringAlignment.Near
                Bounds = New Rectangle(pt.X, pt.Y, TextSize.Width, TextSize.Height)

            Case StringAlignment.Far
                Bounds = New Rectangle(pt.X - TextSize.Width, pt.Y, TextSize.Width, TextSize.Height)
            Case Else
                Throw New EnumerationException(m_StringAlignment)
        End Select

        m_MaximumBoundingRect = Bounds
    End Sub

    Friend Sub LayoutText(ByVal g As Graphics, ByVal p_Text As String, ByRef sourceRect As Rectangle, ByVal pullOffSide As RectangleSide)
        'This will attempt to pull off side from source rect, and use that as the max bounding rect. Based on that, the text layout will be finalized.
        Dim MaxTextBoundingRect As Rectangle
        ' The strip thickness is the padded height measured with orientation ignored, so it is the
        ' line height even for vertical text. Layout happens only when PullOffRectangle returns
        ' True; otherwise the text and bounds keep their earlier values.
        If PullOffRectangle(sourceRect, pullOffSide, MeasureText(g, True, p_Text, True).Height, MaxTextBoundingRect) Then
            LayoutText(g, p_Text, MaxTextBoundingRect)
        End If
    End Sub

    Friend Sub LayoutText(ByVal g As System.Drawing.Graphics, ByVal p_Text As String, ByVal p_MaximumBoundingRect As System.Drawing.Rectangle)
        m_Text = p_Text
        m_MaximumBoundingRect = p_MaximumBoundingRect
        ' When the height is zero or negative but the width is positive, this returns with the new
        ' text and maximum rectangle stored while Bounds stays as it was.
        If m_MaximumBoundingRect.Height <= 0 And m_MaximumBoundingRect.Width > 0 Then Return
        Dim ActualBounds As Rectangle
        Dim TextSize As Size = MeasureText(g, False, True)
        ' The measured size is capped to the maximum rectangle, so text 120 wide in a 100-wide
        ' space gets a width of 100.
        If TextSize.Width > m_MaximumBoundingRect.Width Then TextSize.Width = m_MaximumBoundingRect.Width
        If TextSize.Height > m_MaximumBoundingRect.Height Then TextSize.Height = m_MaximumBoundingRect.Height
        Select Case m_Orientation
            Case TextOrientation.Horizontal
                Select Case m_StringAlignment
                    Case StringAlignment.Near
                        ActualBounds = New Rectangle(m_MaximumBoundingRect.Location, TextSize)
                    Case StringAlignment.Center
                        ActualBounds = CocentricRect(m_MaximumBoundingRect, TextSize)
                    Case StringAlignment.Far
                        ActualBounds = New Rectangle(m_MaximumBoundingRect.Right - TextSize.Width, m_MaximumBoundingRect.Top, TextSize.Width, TextSize.Height)
                    Case Else
                        Throw New EnumerationException(m_StringAlignment)
                End Select
            Case TextOrientation.VerticalUp
                ' Vertical-up text is always centred in the maximum rectangle, whatever the
                ' alignment. For any other orientation ActualBounds stays empty, which leaves the
                ' region invisible.
                ActualBounds = CocentricRect(m_MaximumBoundingRect, TextSize)
        End Select

        Bounds = ActualBounds
    End Sub

    Friend Function MeasureText(ByVal g As Graphics, ByVal ignoreOrientation As Boolean, ByVal p_AddPadding As Boolean) As Size
        Return MeasureText(g, ignoreOrientation, m_Text, p_AddPadding)
    End Function

    Friend Function MeasureText(ByVal g As Graphics, ByVal ignoreOrientation As Boolean, ByVal theText As String, ByVal p_AddPadding As Boolean) As Size

        ' Empty text measures as Size.Empty, which makes any layout that uses this size produce an
        ' invisible region.
        If theText = "" Then Return Size.Empty

        If p_AddPadding Then
            ' A dot on each side adds spacing to the measurement only; the drawn text has no dots.
            theText = "." & theText & "."
        End If

        Dim sf As StringFormat = ConstructStringFormat(False)
        ' Measurement uses the current Font property, so the owner's font choice changes the
        ' layout size.
        Dim sz As SizeF = g.MeasureString(theText, Font, New PointF(0, 0), sf)
        sf.Dispose()

        'Experimental...increase the size slightly to help kill the "leap curve" weirdness
        'we keep seeing.
        sz.Height += 1

        ' Ceiling rounds up, so 45.2 by 14.6 (13.6 plus the added pixel) becomes 46 by 15.
        ' Vertical-up text then swaps this to 15 by 46 unless orientation is ignored.
        Dim next_sz As Size = Size.Ceiling(sz)
        If (m_Orientation = TextOrientation.VerticalUp) And Not ignoreOrientation Then
            Dim tempI As Integer = next_sz.Width
            next_sz.Width = next_sz.Height
            next_sz.Height = tempI
        End If
        Return next_sz
    End Function

#End Region

#Region "Print LayoutRegion Content In Situe"

    ''' <summary>
    ''' The maximum rectangle moves with Bounds so the two outlines drawn by FillBoundsRectangle
    ''' stay aligned.
    ''' </summary>
    Friend Overrides Sub Shift(ByVal x As Integer, ByVal y As Integer)
        MyBase.Shift(x, y)
        m_MaximumBoundingRect.X += x
        m_MaximumBoundingRect.Y += y
    End Sub

    Friend Overrides Sub FillBoundsRectangle(ByVal g As System.Drawing.Graphics, ByVal c As System.Drawing.Color)
        MyBase.FillBoundsRectangle(g, c)
        ' Outlines the maximum rectangle as well as the filled bounds.
        g.DrawRectangle(Pens.Black, m_MaximumBoundingRect)
    End Sub

    Public Sub DrawText(ByVal g As Graphics)
        DrawTextString(g, Me.Color)
    End Sub

    Public Sub DrawText(ByVal g As Graphics, ByVal contrastColor As System.Drawing.Color, ByVal alternateColor As System.Drawing.Color)
        Dim TextColor As System.Drawing.Color = Me.Color
        ' If this colour's contrast against contrastColor scores under 0.5, alternateColor is
        ' drawn instead.
        If ColorUtil.ColorContrast(contrastColor, TextColor) < 0.5 Then TextColor = alternateColor
        DrawTextString(g, TextColor)
    End Sub

    Private Sub DrawTextString(ByVal g As Graphics, ByVal textColor As System.Drawing.Color)
        If m_Text = "" Then Return
        If Not Visible Then Return

        If m_AllOrNothing Then
            Dim s As Size = MeasureText(g, False, True)
            ' The padded size is used, so text that would fit without the dots can still be
            ' skipped.
            If s.Height > Bounds.Height Or s.Width > Bounds.Width Then Return
        End If

        Dim s_brush As Brush = New SolidBrush(textColor)

        Dim sf As StringFormat = ConstructStringFormat(False)

        ' The last argument tells the drawing helper whether the text runs vertically upward.
        DrawingSupport.DrawTextInRectangle(g, m_Text, Me.Font, s_brush, Bounds, sf, Orientation = TextOrientation.VerticalUp)

        sf.Dispose()
        s_brush.Dispose()
    End Sub
#End Region


#End Region

#Region "GraphTextInterafceElement Interaction Constructs"
    Private m_Editable As Boolean
    ''' <summary>
    ''' Decides how far the editor rectangle is widened around the text.
    ''' </summary>
    Private m_MinimalExpansion As Boolean
    Private WithEvents m_TextBox As TextBox
    Private m_EditingTextGraph As Graph

    Public Overloads Sub RegisterForInteractivity(ByVal theGraph As Graph, ByVal p_Cursor As ControlCursor, ByVal p_Editable As Boolean, ByVal p_MinimalExpansion As Boolean)
        MyBase.RegisterForInteractivity(theGraph, p_Cursor)
        m_Editable = p_Editable
        m_MinimalExpansion = p_MinimalExpansion
    End Sub
    Friend Overloads Sub RegisterForInteractivity(ByVal theGraph As Graph, ByVal p_Editable As Boolean, ByVal p_MinimalExpansion As Boolean)
        Dim EditableCursor As ControlCursor
        ' Editable text gets an I-beam cursor; read-only text keeps the default cursor.
        If p_Editable Then
            EditableCursor = ControlCursor.IBeam
        Else
            EditableCursor = ControlCursor.DefaultCursor
        End If

        RegisterForInteractivity(theGraph, EditableCursor, p_Editable, p_MinimalExpansion)
    End Sub

    Public Sub EditText(ByVal theGraph As Graph)
        ' Editing starts with caret position -1 and the centre of Bounds standing in for the click
        ' point.
        BeginEdit(theGraph, -1, RectCenter(Bounds))
    End Sub

    Friend Overrides Sub OnInteractionBeingReleased(ByVal theGraph As Graph)
        MyBase.OnInteractionBeingReleased(theGraph)
    End Sub

    Private Sub BeginEdit(ByVal theGraph As Graph, ByVal caretPosition As Integer, ByVal clickPos As Point)
        Dim editEvent As New EditTextHostEvent(Me, theGraph, caretPosition, BeginEdit_DetermineBoundingRectangle(theGraph, clickPos))
        theGraph.ControlHost.RaiseEditTextEvent(editEvent)
    End Sub

    ''' <summary>
    ''' Horizontal text edits over its own Bounds. Vertical text gets a horizontal box at the
    ''' click's Y, with width and height swapped. The box is widened by 50 on each side, or by 6
    ''' when minimal expansion is set, with a floor of 40; a 20-wide label with minimal expansion
    ''' becomes 32 and then 40. It is then moved inside the graph's LayoutRect. The right-edge shift
    ''' runs last, so it wins when the box is wider than that area.
    ''' </summary>
    Private Function BeginEdit_DetermineBoundingRectangle(ByVal theGraph As Graph, ByVal clickPos As Point) As Rectangle
        Dim editRect As Rectangle
        If m_Orientation = TextOrientation.Horizontal Then
            editRect = Bounds
        Else
            editRect = New Rectangle(Bounds.X, clickPos.Y, Bounds.Height, Bounds.Width)
        End If

        If Not m_MinimalExpansion Then
            editRect.Inflate(50, 0)
        Else
            editRect.Inflate(6, 0) ' account for spacing around text
        End If

        If editRect.Width < 40 Then editRect.Width = 40

        Dim graphArea As Rectangle = theGraph.LayoutRect
        If editRect.X < graphArea.X Then
            editRect.X = graphArea.Left
        End If
        If editRect.Right > graphArea.Right Then
            editRect.X = editRect.X - (editRect.Right - graphArea.Right)
        End If

        Return editRect
    End Function

    Public Sub EndEdit(ByVal cancel As Boolean, ByVal newText As String)
        ' Re-entry guard: if a TextChanged handler ends the edit again, the nested call returns at
        ' once, and Finally clears the flag even when a handler throws.
        If m_Ending Then Return
        m_Ending = True

        Try
            If Not cancel Then
                Dim ea As New TextChangedEventArgs(newText)
                ' The event is raised directly rather than through OnTextChanged, so an override
                ' of OnTextChanged is not called for edits.
                RaiseEvent TextChanged(Me, ea)
            End If
        Finally
            m_Ending = False
        End Try
    End Sub

    Private m_Ending As Boolean
#End Region

End Class
End Namespace
