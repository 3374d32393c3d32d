Imports Galvator.DT.Core
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Windows.Forms
Imports System.Diagnostics

Namespace Layout

    ''' <summary>
    ''' TextLayoutRegion represents an <c>abstract space with a boundary
    ''' and text</c>.
    ''' </summary>
    ''' <remarks>
    ''' <para>
    ''' TextLayoutRegion is derived from <see cref="LayoutRegion"/>, and
    ''' represents an abstract space with a boundary that contains text.
    ''' </para>
    ''' <para>
    ''' Most other classes within the Galvator.DT.Graphing namespace are
    ''' derived from the <see cref="VisualDataTable"/> class.
    ''' A VisualDataTable represents a data object that can layout its data
    ''' as a graphic image and receive, handle and raise events based on the
    ''' interaction with the graphic image by the user.
    ''' </para>
    ''' <para>
    ''' TextLayoutRegions do not implement this inteface, but <em>are contained 
    ''' by classes that implement it</em>. These classes are responsible for 
    ''' providing the size and location of the TextLayoutRegion and to respond to
    ''' mouse, or other events that take place within the area contemplated by 
    ''' the TextLayoutRegion. 
    ''' </para>
    ''' </remarks>
    ''' <seealso cref="LayoutRegion"/>
    ''' <seealso cref="GraphItemPartition"/>
    ''' <seealso cref="VisualDataTable"/>
    Public Class TextLayoutRegion
        Inherits LayoutRegion

#Region "Fields"
        'Values that come from the control
        Private m_Owner As Object
        ''' <summary>
        ''' Orientation, alignment and AllOrNothing are fixed by the constructor and have no
        ''' setters.
        ''' </summary>
        Private m_Orientation As TextOrientation
        Private m_StringAlignment As Drawing.StringAlignment
        Private m_AllOrNothing As Boolean 'Does the text have to fit or not display at all
        'Values set at layout time
        Private m_Text As String = ""
        ''' <summary>
        ''' The allotted area. Bounds holds the text's own area, which is placed inside it and never
        ''' larger than it.
        ''' </summary>
        Private m_MaximumBoundingRect As Rectangle

        'Edit Related fields
        Private m_Editable As Boolean
        ''' <summary>
        ''' Only set through RegisterForInteractivity, together with m_Editable.
        ''' </summary>
        Private m_MinimalExpansion As Boolean 'Does the text have to fit
        Private WithEvents m_TextBox As System.Windows.Forms.TextBox
        Private m_EditingTextGraph As Graph

        Friend Sub New(ByVal p_Owner As Object, ByVal p_Orientation As TextOrientation, ByVal p_StringAlignment As StringAlignment, ByVal p_AllOrNothing As Boolean)
            m_Owner = p_Owner
            m_Orientation = p_Orientation
            m_StringAlignment = p_StringAlignment
            m_AllOrNothing = p_AllOrNothing
        End Sub
#End Region

#Region "Rewire"

        'All text commands that would come from a control if implemented
#Region "New Values after Edit Single (Multi) Value"
        ''' <summary>
        '''   An event raised when a new value is placed in the TextLayoutRegion
        '''   after edit.
        ''' </summary>
        Public Event TextChanged As TextChangedEventHandler

        ''' <summary>
        '''   Raise the TextChanged event.
        ''' </summary>
        ''' <param name="ea">
        '''   The EventArgs for the event.
        ''' </param>
        Protected Overridable Sub OnTextChanged(ByVal ea As TextChangedEventArgs)
            RaiseEvent TextChanged(Me, ea)
        End Sub
#End Region

#End Region

#Region "Misc Properties"
        ''' <summary>
        '''   Gets the String value contained within the TextLayoutRegion.
        ''' </summary>
        Friend ReadOnly Property Text() As String
            Get
                Return m_Text
            End Get
        End Property

        ''' <summary>
        '''   Gets whether the TextLayoutRegion should vocalize its value
        ''' </summary>
        Friend ReadOnly Property MinimalExpansion() As Boolean
            Get
                Return m_MinimalExpansion
            End Get
        End Property
        ''' <summary>
        '''   Gets the alignment of the text within the TextLayoutRegion
        ''' </summary>
        Public ReadOnly Property Alignment() As Drawing.StringAlignment
            Get
                Return m_StringAlignment
            End Get
        End Property

        ''' <summary>
        '''   Get whether a TextLayoutRegion will or will not display its contained
        '''   text if the space alloted is insufficient to display the entire value.
        ''' </summary>
        Public ReadOnly Property AllOrNothing() As Boolean
            Get
                Return m_AllOrNothing
            End Get
        End Property
        ''' <summary>
        '''   Gets the orientation of the text - either
        '''   horizontal or vertical up 
        ''' </summary>
        Public ReadOnly Property Orientation() As TextOrientation
            Get
                Return m_Orientation
            End Get
        End Property

        ''' <summary>
        '''   Gets the maximum allowable area a TextLayoutRegion can take
        '''   up on the display.
        ''' </summary>
        Public ReadOnly Property MaximumBoundingRect() As Rectangle
            Get
                Return m_MaximumBoundingRect
            End Get
        End Property

#Region "Public Defined via Interface"
        ''' <summary>
        '''   Gets the color with which text is displayed.
        ''' </summary>
        Public ReadOnly Property Color() As Color
            Get
                ' Read from the owner on every access. An owner without IFormatGraphLayoutText
                ' gets black.
                If TypeOf m_Owner Is IFormatGraphLayoutText Then
                    Return CType(m_Owner, IFormatGraphLayoutText).GetFormattedTextColor(Me)
                Else
                    Return System.Drawing.Color.Black
                End If
            End Get
        End Property

        ''' <summary>
        '''   Gets the font with which text is displayed
        ''' </summary>
        Public ReadOnly Property Font() As Drawing.Font
            Get
                ' Also fetched on every access, so measuring and drawing each ask the owner again.
                ' The fallback is the 8.25 stock font.
                If TypeOf m_Owner Is IFormatGraphLayoutText Then
                    Return CType(m_Owner, IFormatGraphLayoutText).GetFormattedTextFont(Me)
                Else
                    Return StockFonts.GetStockFont(8.25)
                End If
            End Get
        End Property
#End Region

#End Region

#Region "Build Graph"

        ''' <summary>
        '''   Reset the layout so that there is no bound area for the TextLayoutRegion
        '''   or text value.
        ''' </summary>
        Friend Overrides Sub ResetLayout()
            MyBase.ResetLayout()

            'Set everything to blank and show nothing.
            m_Text = ""
            m_MaximumBoundingRect = System.Drawing.Rectangle.Empty
        End Sub

        ''' <summary>
        '''   Determine how much space is required to display the text, space that
        '''   includes a point where the text should be centered.
        ''' </summary>
        ''' <param name="g">
        '''   The Graphics object used for the determination.
        ''' </param>
        ''' <param name="pt">
        '''   The point around which the bounding rectangle of the text should be 
        '''   centered.
        ''' </param>
        Friend Sub LayoutText(ByVal g As Graphics, ByVal p_Text As String, ByVal pt As System.Drawing.Point)
            Dim textSize As Size

            ' Stored first because the MeasureText call below reads m_Text.
            Me.m_Text = p_Text

            'Determine how much screen area is required to show the text.
            textSize = Me.MeasureText(g, False, True)

            'Switch on horizontal alignment so that when the textSize
            '  rectangle is centered on the specified point, the text
            '  is displayed as requested.
            Select Case m_StringAlignment
                ' Horizontal text is centered on pt.X with its top at pt.Y. With width 41 and pt.X
                ' 100, Ceiling(20.5) = 21 gives X 79, covering 79 to 120. VerticalUp is centered
                ' on pt.Y with its left edge at pt.X.
                Case Drawing.StringAlignment.Center
                    Select Case m_Orientation
                        Case TextOrientation.Horizontal
                            Bounds = New Rectangle(pt.X - CInt(Math.Ceiling(0.5 * textSize.Width)), pt.Y, textSize.Width, textSize.Height)
                        Case TextOrientation.VerticalUp
                            Bounds = New Rectangle(pt.X, pt.Y - CInt(Math.Ceiling(0.5 * textSize.Height)), textSize.Width, textSize.Height)
                        Case Else
                            Throw New ArgumentOutOfRangeException(Me.m_Orientation.ToString)
                    End Select
                ' Near puts the top-left corner at pt and Far puts the right edge at pt.X,
                ' whatever the orientation.
                Case Drawing.StringAlignment.Near
                    Bounds = New Rectangle(pt.X, pt.Y, textSize.Width, textSize.Height)
                Case Drawing.StringAlignment.Far
                    Bounds = New Rectangle(pt.X - textSize.Width, pt.Y, textSize.Width, textSize.Height)
                Case Else
                    Throw New ArgumentOutOfRangeException(m_StringAlignment.ToString)
            End Select
            ' Here the allotted area is exactly the text's area, so Shift and FillBoundsRectangle
            ' move and frame the same rectangle.
            m_MaximumBoundingRect = Bounds
        End Sub

        ''' <summary>
        '''    Create the layout for text by pulling off a layout region from
        '''    a source rectangle.
        ''' </summary>
        ''' <param name="g">
        '''   The Graphics object used to measure the bounding rectangle.
        ''' </param>
        ''' <param name="p_Text">
        '''   The text value.
        ''' </param>
        ''' <param name="sourceRect">
        '''   On entry, source rectangle from which to pull off an area.
        ''' </param>
        ''' <param name="pullOffSide">
        '''   Which side of the <c>sourceRect</c> determines where in the 
        '''   rectangle the text is to be displayed.
        ''' </param>
        ''' <remarks>
        '''   On exit, <c>sourceRect</c> is smaller, with its boundary determined by
        '''   pulling off an area from it that fits the value of <c>p_Text</c>.
        ''' </remarks>
        Friend Sub LayoutText(ByVal g As Graphics, ByVal p_Text As String, ByRef sourceRect As Rectangle, ByVal pullOffSide As RectangleSupport.RectangleSide)
            Dim theRect As Rectangle

            ' The thickness is the unswapped height of the padded text, even for VerticalUp. If
            ' nothing can be pulled off, m_Text and Bounds keep their previous values.
            If Not RectangleSupport.PullOffRectangle(sourceRect, pullOffSide, MeasureText(g, True, p_Text, True).Height, theRect) Then Exit Sub
            LayoutText(g, p_Text, theRect)
        End Sub

        Friend Sub LayoutText(ByVal g As Graphics, ByVal p_Text As String, ByVal p_MaximumBoundingRect As Rectangle)
            Dim textSize As Size
            Dim tempRect As System.Drawing.Rectangle

            m_Text = p_Text
            Me.m_MaximumBoundingRect = p_MaximumBoundingRect
            ' This leaves only when the height is not positive and the width is. m_Text and the
            ' allotted area are already updated, but Bounds keeps its old value. A zero by zero
            ' area goes on and ends with an empty Bounds.
            If m_MaximumBoundingRect.Height <= 0 And m_MaximumBoundingRect.Width > 0 Then Exit Sub

            'Start By finding out what size the text wants to be
            textSize = Me.MeasureText(g, False, True)
            ' Each dimension is clamped on its own so Bounds never exceeds the allotted area.
            If textSize.Width > m_MaximumBoundingRect.Width Then textSize.Width = m_MaximumBoundingRect.Width
            If textSize.Height > m_MaximumBoundingRect.Height Then textSize.Height = m_MaximumBoundingRect.Height

            'Then, if the text is horizontal, and the horizontal alignment
            '  is not near, then center the thing in the allotted rectangle
            Select Case m_Orientation
                Case TextOrientation.Horizontal
                    Select Case m_StringAlignment
                        Case Drawing.StringAlignment.Near
                            tempRect = New Rectangle(m_MaximumBoundingRect.Location, textSize)
                        Case Drawing.StringAlignment.Center
                            tempRect = RectangleSupport.CocentricRect(m_MaximumBoundingRect, textSize)
                        Case Drawing.StringAlignment.Far
                            ' Far puts the right edge flush and the top flush with the allotted
                            ' area.
                            tempRect = New Rectangle(m_MaximumBoundingRect.Right - textSize.Width, m_MaximumBoundingRect.Top, textSize.Width, textSize.Height)
                        Case Else
                            Throw New ArgumentOutOfRangeException(m_StringAlignment.ToString)
                    End Select
                Case TextOrientation.VerticalUp
                    tempRect = RectangleSupport.CocentricRect(m_MaximumBoundingRect, textSize)
            End Select
            Bounds = tempRect
        End Sub

        ''' <summary>
        '''   Determine how much space the text would take on the screen.
        ''' </summary>
        ''' <param name="g">
        '''   The Graphics object used to measure te text
        ''' </param>
        Friend Function MeasureText(ByVal g As Graphics, ByVal ignoreOrientation As Boolean, ByVal p_AddPadding As Boolean) As Drawing.Size
            Return MeasureText(g, ignoreOrientation, m_Text, p_AddPadding)
        End Function

        Friend Function MeasureText(ByVal g As Graphics, ByVal ignoreOrientation As Boolean, ByVal theText As String, ByVal p_AddPadding As Boolean) As Drawing.Size
            Dim sF As StringFormat
            Dim measuredSize As SizeF
            Dim i As Integer

            ' In Visual Basic, Nothing compares equal to "". Either way the result is Size.Empty,
            ' and no padding is added.
            If theText = "" Then Return Size.Empty
            If (p_AddPadding) Then
                ' The padded size is wider than the text by the width of the two periods.
                theText = "." & theText & "."
            End If

            ' The format never carries the vertical flag, so the measurement is always horizontal
            ' and is swapped below if needed.
            sF = ConstructStringFormat(False)
            ' Measured from an origin with no layout box, so trimming cannot shorten the result.
            measuredSize = g.MeasureString(theText, Font, New PointF(0, 0), sF)
            sF.Dispose()

            'Add one for insurance
            measuredSize.Height = measuredSize.Height + 1
            MeasureText = System.Drawing.Size.Ceiling(measuredSize)

            ' For VerticalUp the size is rotated, so 60 by 15 becomes 15 by 60. ignoreOrientation
            ' keeps the unrotated size.
            If m_Orientation = TextOrientation.VerticalUp And Not ignoreOrientation Then
                i = MeasureText.Width
                MeasureText.Width = MeasureText.Height
                MeasureText.Height = i
            End If
        End Function

        Friend Overrides Sub Shift(ByVal x As Integer, ByVal y As Integer)
            MyBase.Shift(x, y)
            ' The allotted area moves with Bounds, so the text stays in the same place inside it.
            m_MaximumBoundingRect.X += x
            m_MaximumBoundingRect.Y += y
        End Sub

        Friend Overrides Sub FillBoundsRectangle(ByVal g As System.Drawing.Graphics, ByVal c As System.Drawing.Color)
            MyBase.FillBoundsRectangle(g, c)

            ' Drawn after the base fill so the allotted area's frame is visible on top.
            g.DrawRectangle(Pens.Black, m_MaximumBoundingRect)
        End Sub

#End Region

#Region "Draw Text"
        ''' <summary>
        '''   Draw the text value in the region's Color
        ''' </summary>
        ''' <param name="g">
        '''   Graphics object used to write the value.
        ''' </param>
        Public Sub DrawText(ByVal g As Graphics)
            DrawTextString(g, Color)
        End Sub


        ''' <summary>
        '''   Draw the text in one of two colors, based on color contrast
        ''' </summary>
        ''' <param name="g">
        '''   Graphics object used to write the value.
        ''' </param>
        ''' <param name="contrastColor">
        '''    Color with which the text is to contrast.
        ''' </param>
        ''' <param name="alternateColor">
        '''    Color with which the text may be displayed to achieve the
        '''    desire contrast.
        ''' </param>
        ''' <remarks>
        '''   If the contrast between the contrast color and the original color is less than
        '''   a palatable level, revert to the alternate color for the display of the text.
        ''' </remarks>
        Public Sub DrawText(ByVal g As Graphics, ByVal contrastColor As Color, ByVal alternateColor As Color)
            Dim theColor As System.Drawing.Color

            theColor = Color
            ' When contrast with contrastColor falls below 0.5, alternateColor replaces the
            ' region's color.
            If Galvator.DT.Core.ColorUtil.ColorContrast(contrastColor, theColor) < 0.5 Then theColor = alternateColor
            DrawTextString(g, theColor)
        End Sub

        ''' <summary>
        '''   Draw the text value in the specified Color
        ''' </summary>
        ''' <param name="g">
        '''   Graphics object used to write the value.
        ''' </param>
        ''' <param name="c">
        '''    Color with which the text is to displayed.
        ''' </param>
        Public Sub DrawText(ByVal g As Graphics, ByVal c As Color)
            DrawTextString(g, c)
        End Sub

        ''' <summary>
        '''   Cause the TextLayoutRegion to write its values in a 
        '''   specified color.
        ''' </summary>
        ''' <param name="g">
        '''   Graphics object used to write the value.
        ''' </param>
        ''' <param name="textColor">
        '''    Color with which the text is to written.
        ''' </param>
        Private Sub DrawTextString(ByVal g As Graphics, ByVal textColor As Color)
            Dim backBrush As SolidBrush
            Dim sF As StringFormat
            Dim requiredSize As Size

            ' Empty text and hidden regions draw nothing.
            If m_Text = "" Then Exit Sub
            If Not Visible Then Exit Sub

            If m_AllOrNothing Then
                ' The padded size is checked, which includes the periods and the extra pixel.
                ' Because LayoutText clamps Bounds to the allotted area, text wider than that area
                ' is skipped entirely.
                requiredSize = MeasureText(g, False, True)
                If requiredSize.Height > Bounds.Height Or requiredSize.Width > Bounds.Width Then GoTo Done
            End If

            backBrush = New SolidBrush(textColor)
            sF = ConstructStringFormat(False)
            ' The format carries no vertical flag; rotation comes only from the last argument.
            DrawingSupport.DrawTextInRectangle(g, m_Text, Font, backBrush, Bounds, sF, m_Orientation = TextOrientation.VerticalUp)
            sF.Dispose()
            backBrush.Dispose()
Done:
        End Sub

#End Region

#Region "Get Back to the Graph"


        ''' <summary>
        '''   Register the TextLayoutRegion with a Cursor and editable state
        '''   for interactivity
        ''' </summary>
        ''' <param name="theGraph">
        '''   The Graph object containing the LayoutRegion.
        ''' </param>
        ''' <param name="p_Cursor">
        '''   The cursor to be used when the mouse is in the region.
        ''' </param>
        ''' <param name="p_MinimalExpansion">
        '''   Should the text be vocalized (be able to cause the height of the 
        '''   text region to increase).
        ''' </param>
        Public Overloads Sub RegisterForInteractivity(ByVal theGraph As Graph, ByVal p_Cursor As ControlCursor, ByVal p_Editable As Boolean, ByVal p_MinimalExpansion As Boolean)
            'Set the cursor type
            RegisterForInteractivity(theGraph, p_Cursor)
            ' The base registration sets the cursor and adds the host region first. The edit
            ' settings are stored afterwards.
            m_Editable = p_Editable
            m_MinimalExpansion = p_MinimalExpansion
        End Sub

        ''' <summary>
        '''   Register the TextLayoutRegion for interactivity with the default
        '''   cursor type, either Ibeam if editable or default if not.
        '''   </summary>
        ''' <param name="theGraph">
        '''   The Graph object containing the LayoutRegion.
        ''' </param>
        ''' <param name="p_MinimalExpansion">
        '''   Should the text be vocalized (be able to cause the height of the 
        '''   text region to increase).
        ''' </param>
        Friend Overloads Sub RegisterForInteractivity(ByVal theGraph As Graph, ByVal p_Editable As Boolean, ByVal p_MinimalExpansion As Boolean)
            Dim theCursor As ControlCursor
            ' Editable text gets the IBeam cursor.
            If p_Editable Then theCursor = ControlCursor.IBeam Else theCursor = ControlCursor.DefaultCursor
            RegisterForInteractivity(theGraph, theCursor, p_Editable, p_MinimalExpansion)
        End Sub


        ''' <summary>
        '''   Allow the text region to be edited using a text box.
        ''' </summary>
        ''' <param name="theGraph">
        '''   The Graph object containing the LayoutRegion.
        ''' </param>
        Public Sub EditText(ByVal theGraph As Graph)
            ' A caret position of -1 is passed, with the center of Bounds as the click point.
            BeginEdit(theGraph, -1, RectangleSupport.RectCenter(Bounds))
        End Sub
#End Region

#Region "Context Menu"
#End Region

#Region "Track Mouse Events"
        Friend Overrides Sub OnInteractionBeingReleased(ByVal theGraph As Graph)
            MyBase.OnInteractionBeingReleased(theGraph)
        End Sub
        Friend Overrides Sub OnMouseAction(ByVal ea As MouseActionEventArgs)
            Static i As Integer
            Dim g As Graphics
            ' A Static local is kept per instance, so the press point survives from Down to the
            ' later Move and Up events.
            Static ptStart As Point

            ' The base handling runs first: cursor, MouseAction handlers and the double-click
            ' multi-value edit all come before edit tracking.
            MyBase.OnMouseAction(ea)
            If m_Editable Then

                'If we haven't started editing, start editing on mouseup
                If m_TextBox Is Nothing Then
                    Select Case ea.WhichEvent
                        Case MouseEventType.Down
                            ' Only a left press records a new start point; other buttons keep the
                            ' point from the earlier press.
                            If ea.Button = MouseButtons.Left Then
                                ' Measured against the host bitmap's Graphics so character
                                ' positions match the drawn image.
                                g = Graphics.FromImage(ea.Graph.ControlHostBitmap)
                                i = DeterminePositionInText(g, New Point(ea.X, ea.Y))
                                g.Dispose()
                                ptStart = New System.Drawing.Point(ea.X, ea.Y)

                                'The editable text can capture the interaction
                                '  before a Click is generated, so it won't accidentally
                                '  cause some other form of interactivity down the road.
                                CaptureInteraction(ea.Graph)
                            End If
                        Case MouseEventType.Move
                            ' Moving more than 2 pixels on either axis gives up the capture.
                            If Math.Max(Math.Abs(ea.X - ptStart.X), Math.Abs(ea.Y - ptStart.Y)) > 2 Then
                                'Message the underlying control that the possibility of interactivity has been uncaptured
                                ReleaseInteraction(ea.Graph)
                            End If
                        Case MouseEventType.Up
                            ReleaseInteraction(ea.Graph)
                            ' An edit starts only when the release is less than 2 pixels from the
                            ' press on both axes. A drift of exactly 2 neither releases on move
                            ' nor starts an edit.
                            If Math.Max(Math.Abs(ea.X - ptStart.X), Math.Abs(ea.Y - ptStart.Y)) < 2 Then
                                BeginEdit(ea.Graph, i, ptStart)
                            End If
                    End Select
                End If
            End If
        End Sub

        ''' <summary>
        ''' Returns 0 for empty text and -1 for text that is not horizontal. Otherwise it returns
        ''' the index of the first character whose center lies right of pt.X, or the text length
        ''' when there is none. With centers at 10, 20 and 30 and pt.X 25, the result is 2. Each
        ''' character costs one MeasureCharacterRanges call.
        ''' </summary>
        Public Function DeterminePositionInText(ByVal g As Graphics, ByVal pt As System.Drawing.Point) As Integer
            Dim theRect As Rectangle
            Dim theFont As Font
            Dim sF As StringFormat
            Dim numChars As Integer
            Dim ranges(0) As CharacterRange

            theFont = Font

            sF = ConstructStringFormat(False)
            'We need to determine the number of characters involved.
            numChars = m_Text.Length
            Try

                ' Empty text is checked before orientation, so it returns 0 even when vertical.
                ' The Finally still disposes sF on these early returns.
                If numChars <= 0 Then Return 0
                If m_Orientation <> TextOrientation.Horizontal Then Return -1

                'Beginning with the first character in the text, and going up
                '  to the last character in the text, with every number
                '  in between
                For i As Integer = 0 To numChars - 1
                    'Define the range
                    ranges(0) = New CharacterRange(i, 1)
                    'Set the range to be measured
                    sF.SetMeasurableCharacterRanges(ranges)

                    'Measure the character range (to layout region coordinates)
                    theRect = Rectangle.Ceiling(g.MeasureCharacterRanges(m_Text, theFont, Bounds, sF)(0).GetBounds(g))

                    'If the location of the actual clicked location is before the
                    '  center of the character, this is the right one!
                    If pt.X < RectangleSupport.RectCenter(theRect).X Then Return i
                Next
                Return numChars
            Finally
                sF.Dispose()
            End Try
        End Function

        Private Sub BeginEdit(ByVal theGraph As Graph, ByVal caretPosition As Integer, ByVal clickPos As Point)
            Dim e As EditTextHostEvent

            e = New EditTextHostEvent(Me, theGraph, caretPosition, _
                BeginEdit_DetermineBoundingRectangle(theGraph, clickPos))
            theGraph.ControlHost.RaiseEditTextEvent(e)

        End Sub

        Private Function BeginEdit_DetermineBoundingRectangle(ByVal theGraph As Graph, ByVal clickPos As Point) As System.Drawing.Rectangle
            Dim theRect As Rectangle

            If Me.m_Orientation = TextOrientation.Horizontal Then
                theRect = Bounds
            Else
                ' Vertical text gets a horizontal box, with width and height swapped and its top
                ' at the click Y.
                theRect = New Rectangle(Bounds.X, clickPos.Y, _
                                Bounds.Height, Bounds.Width)
            End If

            If Not m_MinimalExpansion Then
                ' Inflate widens both sides: 50 each way, so 100 in total, or 6 each way with
                ' minimal expansion. Width 30 becomes 42.
                theRect.Inflate(50, 0)
            Else
                theRect.Inflate(6, 0)
            End If
            ' A minimum width of 40 is enforced by growing rightward only; X is unchanged.
            If theRect.Width < 40 Then theRect.Width = 40

            If theRect.X < theGraph.LayoutRect.X Then theRect.X = theGraph.LayoutRect.Left
            ' The right shift runs last, so a box wider than LayoutRect ends flush on the right
            ' and extends past its left edge.
            If theRect.Right > theGraph.LayoutRect.Right Then theRect.X = theRect.X - (theRect.Right - theGraph.LayoutRect.Right)

            Return theRect
        End Function

#Region "End Edit"
#End Region

        ''' <summary>
        '''   Event raised when an edit box is being dismissed
        ''' </summary>
        ''' <param name="cancel">
        '''   Whether the action was canceled
        ''' </param>
        ''' <param name="newText">
        '''   Nothingness or the new value with which the region is to be assigned
        ''' </param>
        Public Sub EndEdit(ByVal cancel As Boolean, ByVal newText As String)
            ' Same per-instance reentrancy guard as the multi-value edit. m_Text is not changed
            ' here and only changes at the next LayoutText.
            Static sSendingEvent As Boolean

            'Checks for reentrancy
            If sSendingEvent Then Exit Sub

            'Flag that the event is being generated.
            sSendingEvent = True
            Try
                'Raise the event.
                If Not cancel Then
                    RaiseEvent TextChanged(Me, New TextChangedEventArgs(newText))
                End If
            Finally
                'Put out the reentrancy fire
                sSendingEvent = False
            End Try
        End Sub
#End Region

#Region "Support"
        'Construct a string format object for use in drawing a measuring
        Private Function ConstructStringFormat(ByVal p_IncludeOrientationFlag As Boolean) As StringFormat
            Dim sF As StringFormat
            Dim ranges(0) As CharacterRange

            'Set the printing attributes for the font description
            '  the tricks on this one involve the use of trailing
            '  spaces so that the first character's location can
            '  be determined by a MeasureCharacterRanges on the
            '  first character (which in any case begins at the
            '  start of the string.
            sF = CType(StringFormat.GenericTypographic.Clone, StringFormat)
            With sF
                .Alignment = m_StringAlignment
                ' Text is centered vertically in its layout box.
                .LineAlignment = StringAlignment.Center
                .Trimming = StringTrimming.EllipsisCharacter
                ' NoWrap keeps the text on a single line, and MeasureTrailingSpaces counts
                ' trailing spaces in the width.
                .FormatFlags = .FormatFlags Or StringFormatFlags.NoWrap
                .FormatFlags = .FormatFlags Or StringFormatFlags.MeasureTrailingSpaces

                'Turn off the line limit
                .FormatFlags = .FormatFlags And (Not StringFormatFlags.LineLimit)

                ' Set the vertical orientation
                If p_IncludeOrientationFlag AndAlso m_Orientation = TextOrientation.VerticalUp Then
                    ' Every caller shown passes False, so this flag is never set.
                    .FormatFlags = .FormatFlags Or StringFormatFlags.DirectionVertical
                End If

                'Measure the first character of the string.
                ranges(0) = New CharacterRange(0, 1)
                ' Measures the first character by default. DeterminePositionInText replaces this
                ' range for each character.
                .SetMeasurableCharacterRanges(ranges)
            End With
            Return sF
        End Function
#End Region

    End Class

End Namespace
