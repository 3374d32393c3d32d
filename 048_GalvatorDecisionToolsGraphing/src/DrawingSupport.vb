' GDI+ helpers for graph drawing. They measure text rounded up to whole pixels, draw float
' rectangles, and draw text rotated to read upward. They also build rotation transforms, draw
' point-marker symbols around a centre pixel, and create pens and gradient brushes from the
' graph's style enums. The rotation helpers hand back the previous Graphics.Transform so the
' caller can restore it, as DrawTextInRectangle does. DrawSymbol switches to anti-aliasing and
' back unless the caller opts out. Ellipse holds a quadratic form about a centre point and derives
' its rotation angle and axis lengths on demand.
Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Windows.Forms


Friend Module DrawingSupport

    ''' <summary>
    ''' Alpha values on the 0 to 255 GDI+ scale: 195 is partly see-through and 255 fully opaque.
    ''' </summary>
    Public Const SEMI_TRANSPARENT_ALPHA As Integer = 195
    Public Const OPAQUE_ALPHA As Integer = 255
    Public Const OVERHANG_BUFFER As Integer = 1

    ''' <summary>
    ''' Returns the calculated height of a text string encapsulated in the passed
    ''' font object.  This includes the overhang buffer when requested.
    ''' </summary>
    ''' <param name="addOverhangBuffer">When true, adds <see cref="DrawingSupport.OVERHANG_BUFFER">DrawingSupport.OVERHANG_BUFFER</see> pixels to the calculated height
    ''' to account for italic or underhanging characters.</param>
    Public Function FontHeight(ByVal f As Font, ByVal g As Graphics, ByVal addOverhangBuffer As Boolean) _
                          As Integer

        ' GetHeight returns a fractional line spacing, which is rounded up so text is never given
        ' less room than it needs; 14.2 becomes 15, or 16 with the buffer.
        Dim returnVal As Integer = CType(Math.Ceiling(f.GetHeight(g)), Integer)
        If addOverhangBuffer Then returnVal += OVERHANG_BUFFER
        Return returnVal
    End Function

    ''' <summary>
    ''' Returns the calculated width of a text string encapsulated in the passed
    ''' font object.
    ''' </summary>
    Public Function StringWidth(ByVal g As Graphics, ByVal f As Font, ByVal text As String) _
                          As Integer

        ' Measured with the shared StockGraphicsObjects.StandardStringFormat; the origin point has
        ' no effect on the width. Fractional widths round up, so 37.1 gives 38.
        Return CType(Math.Ceiling(g.MeasureString(text, f, New Point(0, 0), _
                                                  StockGraphicsObjects.StandardStringFormat).Width), _
                     Integer)
    End Function

    ''' <summary>
    ''' Returns the calculated width of a text string encapsulated in the passed
    ''' font object with the given string format applied. 
    ''' </summary>
    Public Function StringWidth(ByVal g As Graphics, ByVal f As Font, ByVal text As String, ByVal sf As StringFormat) _
                          As Integer

        ' Same as the other overload, but uses the caller's StringFormat so the measurement can
        ' match the format the text will be drawn with.
        Return CType(Math.Ceiling(g.MeasureString(text, f, New Point(0, 0), _
                                                  sf).Width), _
                     Integer)
    End Function

    ''' <summary>
    ''' The .NET DrawRectangle takes an <see cref="System.Drawing.Rectangle">Rectangle</see>
    ''' structre and that requires integers to define it.  This function draws a rectangle based
    ''' on the RectangleF structure.
    ''' </summary>
    Public Sub DrawRectangleF(ByVal g As Graphics, ByVal p_Pen As Pen, ByVal p_Rectangle As System.Drawing.RectangleF)
        ' CInt rounds half to even rather than truncating, so X = 2.5 gives 2 and 3.5 gives 4.
        ' Each field is rounded on its own, so the drawn right edge can differ by a pixel from
        ' rounding X + Width.
        Dim r As New Rectangle
        r.X = CInt(p_Rectangle.X)
        r.Y = CInt(p_Rectangle.Y)
        r.Height = CInt(p_Rectangle.Height)
        r.Width = CInt(p_Rectangle.Width)
        g.DrawRectangle(p_Pen, r)
    End Sub

    ''' <summary>
    ''' For vertically ascending text, rotates the Graphics -90 degrees about the rectangle's
    ''' centre. It then draws into a rectangle with width and height swapped and the same centre, so
    ''' the text reads bottom to top inside the original area. Otherwise it draws straight into the
    ''' rectangle.
    ''' </summary>
    Public Sub DrawTextInRectangle(ByVal g As Graphics, ByVal s As String, _
                                   ByVal font As Font, ByVal brush As Brush, _
                                   ByVal layoutRectangle As Rectangle, _
                                   ByVal format As StringFormat, _
                                   ByVal verticallyAscending As Boolean)

        Dim originalTransform As Drawing2D.Matrix = Nothing
        Dim myOriginalRect As Rectangle = layoutRectangle
        If verticallyAscending Then
            ' RotateRectangleTransform returns the transform as it was before rotating; it is put
            ' back once the string is drawn.
            originalTransform = RotateRectangleTransform(g, myOriginalRect, -90)
            Dim center As Point = RectangleSupport.RectCenter(myOriginalRect)
            Dim myNewRectangle As New Rectangle
            ' Builds the swapped rectangle around the same centre. With a 40 wide, 100 high
            ' rectangle at (10, 20) and centre (30, 70), X = 30 - 50 = -20 and Y = 70 - 20 = 50,
            ' giving a 100 by 40 box still centred on (30, 70).
            myNewRectangle.X = center.X - (center.Y - myOriginalRect.Y)
            myNewRectangle.Y = center.Y - (center.X - myOriginalRect.X)
            ' On OS version 6.2 and later the rotated layout box is moved one unit further in Y.
            If Environment.OSVersion.Version >= New System.Version(6, 2) Then myNewRectangle.Y += 1
            myNewRectangle.Width = myOriginalRect.Height
            myNewRectangle.Height = myOriginalRect.Width
            g.DrawString(s, font, brush, myNewRectangle, format)
            ' Setting Transform copies the matrix into the Graphics, so the saved matrix can be
            ' disposed straight after restoring it.
            If originalTransform IsNot Nothing Then
                g.Transform = originalTransform
                originalTransform.Dispose()
            End If
        Else
            g.DrawString(s, font, brush, myOriginalRect, format)
        End If

    End Sub

    ''' <summary>
    ''' Rotates later drawing by angle degrees about p_Point. GDI+ prepends each call by default, so
    ''' drawn coordinates are shifted to put p_Point at the origin, rotated, then shifted back. The
    ''' returned matrix is the transform before the rotation; the caller restores it and owns it.
    ''' </summary>
    Public Function RotateAroundPointTransform(ByVal g As Graphics, _
                                               ByVal p_Point As PointF, ByVal angle As Single) _
                          As Matrix


        Dim mat As Matrix = g.Transform
        g.TranslateTransform(p_Point.X, p_Point.Y)
        g.RotateTransform(angle)
        g.TranslateTransform(-p_Point.X, -p_Point.Y)
        Return mat
    End Function

    Public Function RotateRectangleTransform(ByVal g As Graphics, _
                                             ByVal r As Rectangle, ByVal angle As Single) _
                          As Matrix

        Dim mat As Matrix = g.Transform
        ' The pivot is the middle of the pixel span, not the integer centre: Left 10 and Right 50
        ' give cx = 0.5 * 61 = 30.5.
        Dim cx As Single = CSng(0.5 * (r.Left + r.Right + 1))
        Dim cy As Single = CSng(0.5 * (r.Top + r.Bottom + 1))
        g.TranslateTransform(cx, cy)
        g.RotateTransform(angle)
        g.TranslateTransform(-cx, -cy)
        Return mat

    End Function

    Public Sub DrawSymbol(ByVal g As Graphics, _
                          ByVal whichSymbol As PointStyle, ByVal symbolSize As Integer, _
                          ByVal rect As Rectangle, ByVal symbolBrush As Brush, _
                          ByVal symbolPen As Pen, ByVal fillOutlinePen As Pen)

        ' The centre is the floored midpoint, so X 10 and Right 21 give floor(15.5) = 15. The
        ' point overload is then called with the default smoothing handling.
        Dim pt As New Point(CInt(Math.Floor(0.5 * (rect.X + rect.Right))), _
                            CInt(Math.Floor(0.5 * (rect.Y + rect.Bottom))))
        DrawSymbol(g, whichSymbol, symbolSize, pt, symbolBrush, symbolPen, fillOutlinePen, False)

    End Sub

    ''' <param name="p_DontMuckWithAntiAliasing">Can be used to suppress the internal control of the SmoothingMode property.
    ''' When True, the code doesn't touch the SmoothingMode property and expects that the input Graphics object is correctly
    ''' configured and will be so upon return.  Internal drawing code turns SmoothingMode on and back off.</param>
    Public Sub DrawSymbol(ByVal g As Graphics, _
                          ByVal whichSymbol As PointStyle, ByVal symbolSize As Integer, _
                          ByVal pt As Point, ByVal symbolBrush As Brush, _
                          ByVal symbolPen As Pen, ByVal fillOutlinePen As Pen, _
                          Optional ByVal p_DontMuckWithAntiAliasing As Boolean = False)

        ' symbolSize is used as a half-extent: every shape spans pt plus or minus delta on each
        ' axis. Outline-only styles use symbolPen. Filled styles fill with symbolBrush first and
        ' then outline with fillOutlinePen, so the outline lies on top of the fill.
        Dim pointX As Integer = pt.X
        Dim pointY As Integer = pt.Y
        Dim points As Point()
        Dim oldSmoothingMode As SmoothingMode
        ' Saves the caller's SmoothingMode so it can be put back at the end; when the flag is True
        ' the caller's setting is left untouched.
        If Not p_DontMuckWithAntiAliasing Then
            oldSmoothingMode = g.SmoothingMode
            g.SmoothingMode = SmoothingMode.AntiAlias
        End If
        Dim delta As Integer = symbolSize

        Select Case whichSymbol

            Case PointStyle.Plus
                g.DrawLine(symbolPen, CInt(pointX - delta), CInt(pointY), _
                           CInt(pointX + delta), CInt(pointY))
                g.DrawLine(symbolPen, CInt(pointX), CInt(pointY - delta), _
                           CInt(pointX), CInt(pointY + delta))

            Case PointStyle.X
                g.DrawLine(symbolPen, CInt(pointX - delta), CInt(pointY - delta), _
                           CInt(pointX + delta), CInt(pointY + delta))
                g.DrawLine(symbolPen, CInt(pointX + delta), CInt(pointY - delta), _
                           CInt(pointX - delta), CInt(pointY + delta))

            ' Apex at the top and base at the bottom: pt (50, 50) with delta 4 gives (50, 46),
            ' (54, 54) and (46, 54).
            Case PointStyle.TriangleUp, PointStyle.TriangleUpFilled
                points = New Point(2) {}
                points(0).X = pointX
                points(0).Y = CInt(pointY - delta)
                points(1).X = CInt(pointX + delta)
                points(1).Y = CInt(pointY + delta)
                points(2).X = CInt(pointX - delta)
                points(2).Y = CInt(pointY + delta)
                ' Only the filled variant fills, and it must do so before the outline so the fill
                ' does not cover it.
                If whichSymbol = PointStyle.TriangleUpFilled Then _
                   g.FillPolygon(symbolBrush, points)
                Dim ipen As Pen
                If whichSymbol = PointStyle.TriangleUpFilled Then
                    ipen = fillOutlinePen
                Else
                    ipen = symbolPen
                End If
                g.DrawPolygon(ipen, points)

            ' Mirror image of the upward triangle: the apex sits at pointY + delta and the base at
            ' pointY - delta.
            Case PointStyle.TriangleDown, PointStyle.TriangleDownFilled
                points = New Point(2) {}
                points(0).X = pointX
                points(0).Y = CInt(pointY + delta)
                points(1).X = CInt(pointX + delta)
                points(1).Y = CInt(pointY - delta)
                points(2).X = CInt(pointX - delta)
                points(2).Y = CInt(pointY - delta)
                If whichSymbol = PointStyle.TriangleDownFilled Then _
                   g.FillPolygon(symbolBrush, points)
                Dim ipen As Pen
                If whichSymbol = PointStyle.TriangleDownFilled Then
                    ipen = fillOutlinePen
                Else
                    ipen = symbolPen
                End If
                g.DrawPolygon(ipen, points)

            ' A width of 2 * delta places the outline from pointX - delta to pointX + delta, the
            ' same span as the line symbols.
            Case PointStyle.Square
                g.DrawRectangle(symbolPen, CInt(pointX - delta), CInt(pointY - delta), _
                                CInt(2 * delta), CInt(2 * delta))

            Case PointStyle.SquareX
                g.DrawRectangle(symbolPen, CInt(pointX - delta), CInt(pointY - delta), _
                                CInt(2 * delta), CInt(2 * delta))
                g.DrawLine(symbolPen, CInt(pointX - delta), CInt(pointY - delta), _
                           CInt(pointX + delta), CInt(pointY + delta))
                g.DrawLine(symbolPen, CInt(pointX + delta), CInt(pointY - delta), _
                           CInt(pointX - delta), CInt(pointY + delta))

            Case PointStyle.SquareFilled
                ' Filled squares use 2 * delta + 1, so the fill covers every pixel from pointX -
                ' delta to pointX + delta inclusive. With delta 3 at X 50 that is 47 to 53, seven
                ' pixels. The outline uses the same size, so it ends one pixel beyond the plain
                ' Square.
                g.FillRectangle(symbolBrush, CInt(pointX - delta), CInt(pointY - delta), 1 + CInt(2 * delta), 1 + CInt(2 * delta))
                g.DrawRectangle(fillOutlinePen, CInt(pointX - delta), CInt(pointY - delta), 1 + CInt(2 * delta), 1 + CInt(2 * delta))

            ' Vertices at the four compass points at distance delta. Only DiamondFilled is filled
            ' and outlined with fillOutlinePen, and only DiamondPlus adds the inner cross.
            Case PointStyle.Diamond, PointStyle.DiamondFilled, PointStyle.DiamondPlus
                points = New Point(3) {}
                points(0).X = pointX
                points(0).Y = pointY - delta
                points(1).X = CInt(pointX + delta)
                points(1).Y = pointY
                points(2).X = pointX
                points(2).Y = pointY + delta
                points(3).X = CInt(pointX - delta)
                points(3).Y = pointY
                If whichSymbol = PointStyle.DiamondFilled Then _
                   g.FillPolygon(symbolBrush, points)
                Dim ipen As Pen
                If whichSymbol = PointStyle.DiamondFilled Then
                    ipen = fillOutlinePen
                Else
                    ipen = symbolPen
                End If
                g.DrawPolygon(ipen, points)
                If whichSymbol = PointStyle.DiamondPlus Then
                    g.DrawLine(symbolPen, CInt(pointX - delta), pointY, _
                               CInt(pointX + delta), pointY)
                    g.DrawLine(symbolPen, pointX, CInt(pointY - delta), _
                               pointX, CInt(pointY + delta))
                End If

            ' Drawn in the same 2 * delta bounding box as Square, so circle and square symbols of
            ' one size line up.
            Case PointStyle.Circle
                g.DrawEllipse(symbolPen, CInt(pointX - delta), CInt(pointY - delta), _
                              CInt(2 * delta), CInt(2 * delta))

            Case PointStyle.CirclePlus
                g.DrawEllipse(symbolPen, CInt(pointX - delta), CInt(pointY - delta), _
                              CInt(2 * delta), CInt(2 * delta))
                g.DrawLine(symbolPen, CInt(pointX - delta), CInt(pointY), _
                           CInt(pointX + delta), CInt(pointY))
                g.DrawLine(symbolPen, CInt(pointX), CInt(pointY - delta), _
                           CInt(pointX), CInt(pointY + delta))

            ' As with SquareFilled, the box is one pixel larger so the fill includes both edge
            ' pixels.
            Case PointStyle.CircleFilled
                g.FillEllipse(symbolBrush, CInt(pointX - delta), CInt(pointY - delta), 1 + CInt(2 * delta), 1 + CInt(2 * delta))
                g.DrawEllipse(fillOutlinePen, CInt(pointX - delta), CInt(pointY - delta), 1 + CInt(2 * delta), 1 + CInt(2 * delta))

            Case Else
                ' Any PointStyle value not listed above is rejected here.
                Throw New ArgumentOutOfRangeException("whichSymbol")

        End Select
        If Not p_DontMuckWithAntiAliasing Then g.SmoothingMode = oldSmoothingMode

    End Sub

    ''' <summary>
    ''' Always filled and outlined. For a left-pointing triangle the tip is at pointX - delta and
    ''' the base at pointX + delta: pt (50, 50) with delta 4 gives (46, 50), (54, 46) and (54, 54).
    ''' Otherwise the shape is mirrored.
    ''' </summary>
    Public Sub DrawHorizontalFilledTriangleSymbol(ByVal g As Graphics, _
                          ByVal symbolSize As Integer, ByVal pt As Point, _
                          ByVal p_PointingLeft As Boolean, ByVal symbolBrush As Brush, _
                          ByVal fillOutlinePen As Pen, _
                          Optional ByVal p_DontMuckWithAntiAliasing As Boolean = False)

        Dim pointX As Integer = pt.X
        Dim pointY As Integer = pt.Y
        Dim points As Point()
        Dim oldSmoothingMode As SmoothingMode
        If Not p_DontMuckWithAntiAliasing Then
            oldSmoothingMode = g.SmoothingMode
            g.SmoothingMode = SmoothingMode.AntiAlias
        End If
        Dim delta As Integer = symbolSize


        points = New Point(2) {}
        If p_PointingLeft Then
            points(0).X = CInt(pointX - delta)
            points(0).Y = pointY
            points(1).X = CInt(pointX + delta)
            points(1).Y = CInt(pointY - delta)
            points(2).X = CInt(pointX + delta)
            points(2).Y = CInt(pointY + delta)
        Else
            points(0).X = CInt(pointX + delta)
            points(0).Y = pointY
            points(1).X = CInt(pointX - delta)
            points(1).Y = CInt(pointY - delta)
            points(2).X = CInt(pointX - delta)
            points(2).Y = CInt(pointY + delta)
        End If
        g.FillPolygon(symbolBrush, points)
        g.DrawPolygon(fillOutlinePen, points)

        If Not p_DontMuckWithAntiAliasing Then g.SmoothingMode = oldSmoothingMode
    End Sub

    Public Function CreateLineStylePen(ByVal theColor As Color, ByVal lStyle As LineStyle, _
                                       ByVal lWidth As LineWidth, ByVal p_ApplyOffsetForSmallImages As Boolean) _
                         As Pen

        ' Returns a new Pen that the caller owns and must dispose. Ends and dashes get triangle
        ' caps and joins are rounded.
        Dim returnVal As New Pen(theColor)
        With returnVal
            .Alignment = PenAlignment.Center
            .DashCap = DashCap.Triangle
            .EndCap = LineCap.Triangle
            .StartCap = LineCap.Triangle
            .LineJoin = LineJoin.Round
            ' Any LineStyle or LineWidth outside the listed cases throws before a pen is returned.
            Select Case lStyle
                Case LineStyle.Solid
                    .DashStyle = Drawing2D.DashStyle.Solid
                Case LineStyle.Dash
                    .DashStyle = Drawing2D.DashStyle.Dash
                Case LineStyle.Dot
                    .DashStyle = Drawing2D.DashStyle.Dot
                Case LineStyle.DashDot
                    .DashStyle = Drawing2D.DashStyle.DashDot
                Case Else
                    Throw New ArgumentOutOfRangeException("lStyle")
            End Select
            ' Thin, Medium and Thick map to 1, 3 and 5 units.
            Select Case lWidth
                Case LineWidth.Thin
                    .Width = 1.0F
                Case LineWidth.Medium
                    .Width = 3.0F
                Case LineWidth.Thick
                    .Width = 5.0F
                Case Else
                    Throw New ArgumentOutOfRangeException("lWidth")
            End Select
            If p_ApplyOffsetForSmallImages Then

                ' ARG!!!  Note that SOME line styles are affected by the above
                ' code and not others.  For example, with width 1 and Dash, the 
                ' dash actually goes from one edge to another.  For line width 2,
                ' NOTHING looks right.  In general, if I use the line width as
                ' the offset I get decent results for the medium size, and a nice
                ' offset for the triangle dot between the dot/dash and thin width
                ' lines, but I now have a huge break at the left on the dash style
                ' for thick lines of a full square.  The dash style with thick lines
                ' otherwise looks fine when this isn't the case.

                ' The following doesn't look pretty, but does look right.

                Select Case lStyle
                    ' Solid lines need no offset. Each other style takes its offset from its
                    ' width, so Dash with Thick gives -0.5 and DashDot with Thick gives 1.25. The
                    ' inner Select blocks need no Case Else because lWidth was already checked
                    ' above.
                    Case LineStyle.Solid
                        .DashOffset = 0
                    Case LineStyle.Dash
                        Select Case lWidth
                            Case LineWidth.Thin
                                .DashOffset = 0
                            Case LineWidth.Medium
                                .DashOffset = 0.375F
                            Case LineWidth.Thick
                                .DashOffset = -0.5F
                        End Select
                    Case LineStyle.Dot
                        Select Case lWidth
                            Case LineWidth.Thin
                                .DashOffset = 0
                            Case LineWidth.Medium
                                .DashOffset = -0.25F
                            Case LineWidth.Thick
                                .DashOffset = -0.5F
                        End Select
                    Case LineStyle.DashDot
                        Select Case lWidth
                            Case LineWidth.Thin
                                .DashOffset = 0
                            Case LineWidth.Medium
                                .DashOffset = 0
                            Case LineWidth.Thick
                                .DashOffset = 1.25F
                        End Select
                    ' Cannot be reached with a style the first Select accepted; it mirrors that
                    ' check.
                    Case Else
                        Throw New ArgumentOutOfRangeException("lStyle")
                End Select
            End If
        End With
        Return returnVal

    End Function

    ''' <summary>
    ''' Returns a new brush that the caller owns. destRect is a structure passed by value, so
    ''' resizing it does not affect the caller's rectangle.
    ''' </summary>
    Public Function CreateGradientBrush(ByVal destRect As Rectangle, ByVal multiplicationFactor As Integer, _
                                        ByVal mainColor As Color, ByVal fadeColor As Color) As Drawing2D.LinearGradientBrush

        ' Scales the gradient area, so 40 by 20 with a factor of 3 becomes 120 by 60 while the
        ' origin stays put. A rectangle with no positive width or height falls back to 100 by 100,
        ' because a gradient cannot be built over an empty area.
        If destRect.Width > 0 And destRect.Height > 0 Then
            destRect.Width *= multiplicationFactor
            destRect.Height *= multiplicationFactor
        Else
            destRect.Width = 100
            destRect.Height = 100
        End If


        ' ForwardDiagonal runs mainColor at the top-left corner to fadeColor at the bottom-right
        ' of the scaled rectangle.
        Dim returnVal As LinearGradientBrush = New LinearGradientBrush(destRect, mainColor, fadeColor, LinearGradientMode.ForwardDiagonal)
        Return returnVal

    End Function

End Module


''' <summary>
''' Immutable quadratic form A x² + B xy + C y² about the centre (OX, OY). The angle and axis
''' lengths are recomputed from the three coefficients on each read.
''' </summary>
Class Ellipse

    Private m_OX As Double, m_OY As Double
    Private m_A As Double, m_B As Double, m_C As Double

    ''' <summary>
    ''' This is the coordinates of the center of the ellipse for the general equation.
    ''' </summary>
    ''' <remarks>This equation assumes that there are no units involved, which 
    ''' they aren't.</remarks>
    ''' <param name="p_OX"><see cref="}Ellipse.OX">OX</see></param>
    ''' <param name="p_OY"><see cref="}Ellipse.OY">OY</see></param>
    ''' <param name="p_A">Represents the general equation X<sup>2</sup> coefficient.</param>
    ''' <param name="p_B">Represents the general equation X*Y coefficient.</param>
    ''' <param name="p_C">Represents the general equation Y<sup>2</sup> coefficient.</param>
    Public Sub New(ByVal p_OX As Double, ByVal p_OY As Double, _
                   ByVal p_A As Double, ByVal p_B As Double, ByVal p_C As Double)
        m_OX = p_OX
        m_OY = p_OY
        m_A = p_A
        m_B = p_B
        m_C = p_C
    End Sub

    Public ReadOnly Property OX() As Double
        Get
            Return m_OX
        End Get
    End Property

    Public ReadOnly Property OY() As Double
        Get
            Return m_OY
        End Get
    End Property

    Public ReadOnly Property A() As Double
        Get
            Return m_A
        End Get
    End Property

    Public ReadOnly Property B() As Double
        Get
            Return m_B
        End Get
    End Property

    Public ReadOnly Property C() As Double
        Get
            Return m_C
        End Get
    End Property

    ''' <summary>
    ''' Calculates the angle theta of rotation of the ellipse in degrees.
    ''' </summary>
    Public ReadOnly Property Theta() As Double
        Get
            ' When A equals C the division below would be by zero, so 0 is returned instead.
            If m_A = m_C Then
                Return 0
            Else
                ' Half of Atan gives a result within plus or minus 45 degrees. For example, A = 2,
                ' B = 1, C = 1 gives half of atan(1), which is 22.5.
                Return 0.5 * Math.Atan(m_B / (m_A - m_C)) * (180 / Math.PI)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Calculates the size of the ellipse's axis principal axis.
    ''' </summary>
    Public ReadOnly Property Axis1() As Double
        Get
            ' Evaluates the X² coefficient after rotating by Theta, and the reciprocal square root
            ' of that coefficient gives the half-length along that axis where the form equals 1.
            ' For example, A = 0.25, B = 0, C = 1 gives Theta 0, Axis1 = 2 and Axis2 = 1.
            Dim angle As Double = Me.Theta * (Math.PI / 180)
            Return 1 / Math.Sqrt(m_A * Math.Pow(Math.Cos(angle), 2) + _
                                 m_B * Math.Cos(angle) * Math.Sin(angle) + _
                                 m_C * Math.Pow(Math.Sin(angle), 2))
        End Get
    End Property

    ''' <summary>
    ''' Calculates the size of the ellipse's perpendicular axis.
    ''' </summary>
    Public ReadOnly Property Axis2() As Double
        Get
            ' Same idea for the Y² coefficient after rotation: sine and cosine swap and the cross
            ' term changes sign.
            Dim angle As Double = Me.Theta * (Math.PI / 180)
            Return 1 / Math.Sqrt(m_A * Math.Pow(Math.Sin(angle), 2) - _
                                 m_B * Math.Cos(angle) * Math.Sin(angle) + _
                                 m_C * Math.Pow(Math.Cos(angle), 2))
        End Get
    End Property

End Class
