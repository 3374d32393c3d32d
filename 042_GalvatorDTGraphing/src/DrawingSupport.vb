' Provides GDI+ drawing helpers for the graphing code: rounded-up text measurement, rotated text
' drawing, rotation transforms, point-marker symbols, a color inverter, and factories for styled
' pens and diagonal gradient brushes. DrawTextInRectangle depends on RotateRectangleTransform: it
' draws into the rotated coordinate space and then puts back the transform that call returned.
' Both symbol routines switch the Graphics to anti-aliasing and restore the previous smoothing
' mode when they finish, unless the caller opts out. Pens and brushes returned by the factories
' belong to the caller.
Option Explicit On

Imports System.Drawing
Imports System.Drawing.Drawing2D

Friend Module DrawingSupport

  Public Const SEMI_TRANSPARENT_ALPHA As Integer = &HC3
  ''' <summary>
  ''' Besides serving as an alpha value, InvertColor uses this as the channel maximum it subtracts
  ''' each color component from.
  ''' </summary>
  Public Const OPAQUE_ALPHA As Integer = &HFF
  ''' <summary>
  ''' Extra pixel that FontHeight adds when the caller asks for room for glyphs that extend past the
  ''' font's line height.
  ''' </summary>
  Public Const OVERHANG_BUFFER As Integer = 1

#Region "Public Support"

  '---------------------------------------------------------------------------
  '---------------------------------------------------------------------------
  Public Function FontHeight(ByVal f As Font, ByVal g As Graphics, ByVal addOverhangBuffer As Boolean) As Integer
  Dim rtn As Integer
    ' GetHeight returns the line spacing as a fractional value for this Graphics, and rounding up
    ' keeps text from being clipped; for example 13.2 becomes 14, or 15 with the buffer.
    rtn = CInt(Math.Ceiling(f.GetHeight(g)))
    If addOverhangBuffer Then
      rtn += OVERHANG_BUFFER
    End If
    FontHeight = rtn
  End Function


  '---------------------------------------------------------------------------
  '---------------------------------------------------------------------------
  Public Function StringWidth(ByVal g As Graphics, ByVal f As Font, ByVal text As String) As Integer
  Dim rtn As Integer
  Dim s As SizeF
    ' Measures from the origin using the shared StandardStringFormat so that all widths in the
    ' program are taken the same way; the result is rounded up to whole units (12.1 becomes 13).
    s = g.MeasureString(text, f, New Point(0, 0), StockGraphicsObjects.StandardStringFormat)
    rtn = CInt(Math.Ceiling(s.Width))
    StringWidth = rtn
  End Function


  '---------------------------------------------------------------------------
  '---------------------------------------------------------------------------
  Public Function StringWidth(ByVal g As Graphics, ByVal f As Font, ByVal text As String, ByVal sf As StringFormat) As Integer
  Dim rtn As Integer
  Dim s As SizeF
    ' Same rounding as the overload above, but uses the caller's StringFormat, because flags such
    ' as trimming or direction change the measured width.
    s = g.MeasureString(text, f, New Point(0, 0), sf)
    rtn = CInt(Math.Ceiling(s.Width))
    StringWidth = rtn
  End Function


  '---------------------------------------------------------------------------
  ' Wrapper around g.DrawRectangle() that lets you call with a RectangleF 
  ' rather than Rectangle object. 
  '---------------------------------------------------------------------------
  Public Sub DrawRectangleF(ByVal g As Graphics, ByVal p_Pen As System.Drawing.Pen, ByVal p_Rectangle As System.Drawing.RectangleF)
  Dim rect As Rectangle
    ' Each field is rounded on its own by CInt, which rounds halves to the nearest even number, so
    ' X = 1.5 becomes 2 and Width = 2.5 becomes 2; the drawn right edge may therefore differ by a
    ' pixel from rounding X + Width.
    rect.X = CInt(p_Rectangle.X)
    rect.Y = CInt(p_Rectangle.Y)
    rect.Height = CInt(p_Rectangle.Height)
    rect.Width = CInt(p_Rectangle.Width)
    g.DrawRectangle(p_Pen, rect)
  End Sub


  '---------------------------------------------------------------------------
  '---------------------------------------------------------------------------
  Public Sub DrawTextInRectangle(ByVal g As Graphics, _
                                 ByVal s As String, _
                                 ByVal font As Font, _
                                 ByVal brush As Brush, _
                                 ByVal layoutRectangle As Rectangle, _
                                 ByVal format As StringFormat, _
                                 ByVal verticallyAscending As Boolean)

  Dim m As Matrix
  Dim p As Point
  Dim r As Rectangle

    ' When ascending is requested, the drawing space is turned -90 degrees about the rectangle's
    ' center, so the text reads from bottom to top; otherwise the transform is left alone.
    If (verticallyAscending) Then
      m = RotateRectangleTransform(g, layoutRectangle, -90.0F)
      p = RectangleSupport.RectCenter(layoutRectangle)
      ' Builds a rectangle with the same center as p but with width and height swapped, so that
      ' once rotated it covers the original area; for X=10, Y=20, W=30, H=100 with p = (25,70), r
      ' becomes X=-25, Y=55, W=100, H=30, whose center is still (25,70).
      r.X = p.X - (p.Y - layoutRectangle.Y)           ' translate origin to center; rotate; translate 2nd origin up to correct the rotation misplacement
      r.Y = p.Y - (p.X - layoutRectangle.X)           ' translate origin to center; rotate; translate 2nd origin up to correct the rotation misplacement
      If (Environment.OSVersion.Version >= New Version(6, 2)) Then  ' For Windows 8 and later text is displayed one pixel left and one pixel up from original position (bug). 
        r.Y += 1
      End If
      r.Width = layoutRectangle.Height               ' width becomes height when rotated
      r.Height = layoutRectangle.Width               ' height becomes width when rotated
      g.DrawString(s, font, brush, r, format)
      ' m holds the transform that was active before the rotation, so assigning it restores the
      ' caller's coordinate space exactly; skipping this would leave every later drawing on g
      ' rotated.
      If m IsNot Nothing Then                        ' put everything back the way we found it, in case we were just drawing in the background over and over...
        g.Transform = m
        m.Dispose()
      End If
    Else
      g.DrawString(s, font, brush, layoutRectangle, format)
    End If
  End Sub


#Region " Rotation "

  '---------------------------------------------------------------------------
  ' RotationTransform takes an angle in degrees, not radians.
  ' Returns the old transform (to be restored later).
  '---------------------------------------------------------------------------
  Public Function RotateAroundPointTransform(ByVal g As Graphics, _
                                             ByVal p_Point As PointF, _
                                             ByVal angle As Single) _
                                             As Drawing2D.Matrix
  Dim oldTransform As Matrix

    ' Push existing transform onto stack so we can restore it.
    oldTransform = g.Transform

    ' Transform operations actually occur in reverse order.
    g.TranslateTransform(p_Point.X, p_Point.Y)
    g.RotateTransform(angle)                    ' clockwise
    g.TranslateTransform(-p_Point.X, -p_Point.Y)

    ' Caller is responsible for disposing. 
    ' They may restore this later with g.Transform = old 
    ' or perhaps may just dispose it without restoring.
    RotateAroundPointTransform = oldTransform

  End Function


  '---------------------------------------------------------------------------
  ' Returns the old transform (to be restored later).
  '---------------------------------------------------------------------------
  Public Function RotateRectangleTransform(ByVal g As Graphics, _
                                           ByVal r As Rectangle, _
                                           ByVal angle As Single) _
                                           As Drawing2D.Matrix

  Dim oldTransform As Matrix
  Dim cx As Single
  Dim cy As Single

    ' Push existing transform onto stack so we can restore it.
    oldTransform = g.Transform
    ' The +1 puts the center midway across the pixel span, because Rectangle.Right is X + Width;
    ' for Left=10 and Right=40 this gives cx = 25.5 instead of 25.
    cx = CSng(0.5 * (r.Left + r.Right + 1))
    cy = CSng(0.5 * (r.Top + r.Bottom + 1))

    ' Transform operations actually occur in reverse order.
    g.TranslateTransform(cx, cy)
    g.RotateTransform(angle)
    g.TranslateTransform(-cx, -cy)

    ' Caller is responsible for disposing. 
    ' They may restore this later with g.Transform = old 
    ' or perhaps may just dispose it without restoring.
    RotateRectangleTransform = oldTransform

  End Function

#End Region

#Region " DrawSymbol "

  '---------------------------------------------------------------------------
  '---------------------------------------------------------------------------
  Public Sub DrawSymbol(ByVal g As Graphics, _
                        ByVal whichSymbol As PointStyle, _
                        ByVal symbolSize As Integer, _
                        ByVal rect As Rectangle, _
                        ByVal symbolBrush As Brush, _
                        ByVal symbolPen As Pen, _
                        ByVal fillOutlinePen As Pen)

    ' The center is the floored midpoint, so X=10 with Right=15 gives 12; the overload that takes
    ' a point is then called with anti-aliasing handling left on.
    Dim p As New Point(CInt(Math.Floor(0.5 * (rect.X + rect.Right))), CInt(Math.Floor(0.5 * (rect.Y + rect.Bottom))))
    DrawSymbol(g, whichSymbol, symbolSize, p, symbolBrush, symbolPen, fillOutlinePen)

  End Sub


  '---------------------------------------------------------------------------
  '---------------------------------------------------------------------------
  Public Sub DrawSymbol(ByVal g As Graphics, _
                        ByVal whichSymbol As PointStyle, _
                        ByVal symbolSize As Integer, _
                        ByVal pt As Point, _
                        ByVal symbolBrush As Brush, _
                        ByVal symbolPen As Pen, _
                        ByVal fillOutlinePen As Pen, _
                        Optional p_DontMuckWithAntiAliasing As Boolean = False)

  ' symbolSize is the half-extent: outlined shapes span from center minus symbolSize to center
  ' plus symbolSize, which is 2*symbolSize pixels.
  Dim x As Integer
  Dim y As Integer
  Dim p1 As Point()
  Dim p_Pen As Pen
  Dim p_SavedSmoothingMode As SmoothingMode


    x = pt.X
    y = pt.Y
    ' Callers that draw many symbols in a row can set p_DontMuckWithAntiAliasing and manage
    ' SmoothingMode themselves, which avoids saving and restoring it on every call.
    If (Not p_DontMuckWithAntiAliasing) Then
      p_SavedSmoothingMode = g.SmoothingMode
      g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
    End If

    ' A PointStyle with no case here draws nothing, but the smoothing mode is still restored
    ' below.
    Select Case (whichSymbol)

      Case PointStyle.Plus
        g.DrawLine(symbolPen, x - symbolSize, y, x + symbolSize, y)
        g.DrawLine(symbolPen, x, y - symbolSize, x, y + symbolSize)

      Case PointStyle.X
        g.DrawLine(symbolPen, x - symbolSize, y - symbolSize, x + symbolSize, y + symbolSize)
        g.DrawLine(symbolPen, x + symbolSize, y - symbolSize, x - symbolSize, y + symbolSize)

      Case PointStyle.TriangleUp, PointStyle.TriangleUpFilled
        ' The apex is above the center and the base below it; the filled variant fills first and
        ' then outlines with fillOutlinePen, while the hollow variant outlines with symbolPen.
        ReDim p1(2)
        p1(0).X = x
        p1(0).Y = y - symbolSize
        p1(1).X = x + symbolSize
        p1(1).Y = y + symbolSize
        p1(2).X = x - symbolSize
        p1(2).Y = y + symbolSize
        If (whichSymbol = PointStyle.TriangleUpFilled) Then g.FillPolygon(symbolBrush, p1)
        If (whichSymbol = PointStyle.TriangleUpFilled) Then p_Pen = fillOutlinePen Else p_Pen = symbolPen
        g.DrawPolygon(p_Pen, p1)

      Case PointStyle.TriangleDown, PointStyle.TriangleDownFilled
        ReDim p1(2)
        p1(0).X = x
        p1(0).Y = y + symbolSize
        p1(1).X = x + symbolSize
        p1(1).Y = y - symbolSize
        p1(2).X = x - symbolSize
        p1(2).Y = y - symbolSize
        If (whichSymbol = PointStyle.TriangleDownFilled) Then g.FillPolygon(symbolBrush, p1)
        If (whichSymbol = PointStyle.TriangleDownFilled) Then p_Pen = fillOutlinePen Else p_Pen = symbolPen
        g.DrawPolygon(p_Pen, p1)

      Case PointStyle.Square
        g.DrawRectangle(symbolPen, x - symbolSize, y - symbolSize, 2 * symbolSize, 2 * symbolSize)

      Case PointStyle.SquareX
        g.DrawRectangle(symbolPen, x - symbolSize, y - symbolSize, 2 * symbolSize, 2 * symbolSize)
        g.DrawLine(symbolPen, x - symbolSize, y - symbolSize, x + symbolSize, y + symbolSize)
        g.DrawLine(symbolPen, x + symbolSize, y - symbolSize, x - symbolSize, y + symbolSize)

      Case PointStyle.SquareFilled
        ' Filled squares and circles use 1 + 2*symbolSize, so a fill reaches the far edge pixel;
        ' with symbolSize 3 a Square outline is 6 wide and a SquareFilled is 7.
        g.FillRectangle(symbolBrush, x - symbolSize, y - symbolSize, 1 + 2 * symbolSize, 1 + 2 * symbolSize)
        g.DrawRectangle(fillOutlinePen, x - symbolSize, y - symbolSize, 1 + 2 * symbolSize, 1 + 2 * symbolSize)

      ' All three diamond styles share the same four points (top, right, bottom, left);
      ' DiamondPlus also draws a cross through the center with symbolPen.
      Case PointStyle.Diamond, PointStyle.DiamondPlus, PointStyle.DiamondFilled
        ReDim p1(3)
        p1(0).X = x
        p1(0).Y = y - symbolSize
        p1(1).X = x + symbolSize
        p1(1).Y = y
        p1(2).X = x
        p1(2).Y = y + symbolSize
        p1(3).X = x - symbolSize
        p1(3).Y = y
        If (whichSymbol = PointStyle.DiamondFilled) Then g.FillPolygon(symbolBrush, p1)
        If (whichSymbol = PointStyle.DiamondFilled) Then p_Pen = fillOutlinePen Else p_Pen = symbolPen
        g.DrawPolygon(p_Pen, p1)
        If (whichSymbol = PointStyle.DiamondPlus) Then
          g.DrawLine(symbolPen, x - symbolSize, y, x + symbolSize, y)
          g.DrawLine(symbolPen, x, y - symbolSize, x, y + symbolSize)
        End If

      Case PointStyle.Circle
        g.DrawEllipse(symbolPen, x - symbolSize, y - symbolSize, 2 * symbolSize, 2 * symbolSize)

      Case PointStyle.CirclePlus
        g.DrawEllipse(symbolPen, x - symbolSize, y - symbolSize, 2 * symbolSize, 2 * symbolSize)
        g.DrawLine(symbolPen, x - symbolSize, y, x + symbolSize, y)
        g.DrawLine(symbolPen, x, y - symbolSize, x, y + symbolSize)

      Case PointStyle.CircleFilled
        g.FillEllipse(symbolBrush, x - symbolSize, y - symbolSize, 1 + 2 * symbolSize, 1 + 2 * symbolSize)
        g.DrawEllipse(fillOutlinePen, x - symbolSize, y - symbolSize, 1 + 2 * symbolSize, 1 + 2 * symbolSize)

      Case PointStyle.CircleFilledWithLine

        ' This style requires a SolidBrush, and CType throws InvalidCastException for any other
        ' brush; the outline color comes from the fill color, so fillOutlinePen is ignored here.
        Dim sb As SolidBrush = CType(symbolBrush, SolidBrush)
        ' The Using block disposes the temporary pen once the circle is drawn.
        Using invertPen As New Pen(InvertColor(sb.Color))
          g.FillEllipse(symbolBrush, x - symbolSize, y - symbolSize, 1 + 2 * symbolSize, 1 + 2 * symbolSize)
          g.DrawEllipse(invertPen, x - symbolSize, y - symbolSize, 1 + 2 * symbolSize, 1 + 2 * symbolSize)
        End Using

    End Select

    If (Not p_DontMuckWithAntiAliasing) Then g.SmoothingMode = p_SavedSmoothingMode

  End Sub


  Friend Function InvertColor(color As Color) As Color

  ' Each channel is replaced by 255 minus its value, and the result is fully opaque whatever the
  ' input alpha was; for example (10, 200, 255) becomes (245, 55, 0).
  Dim lightestColor As Color = color.FromArgb(OPAQUE_ALPHA - color.R, OPAQUE_ALPHA - color.G, OPAQUE_ALPHA - color.B)
  Dim closestToGray As Integer = CInt((CInt(lightestColor.R) + lightestColor.G + lightestColor.B) / 3.0)

    ' Inverting a color near mid-gray gives almost the same color back, so an inverse with all
    ' channels between 111 and 149 is pushed to 200 or 60 by its average; (128,128,128) inverts to
    ' (127,127,127), averages 127, and becomes (60,60,60), while (100,110,120) inverts to R=155
    ' and is left as is.
    If lightestColor.R > 110 AndAlso lightestColor.R < 150 AndAlso lightestColor.G > 110 AndAlso lightestColor.G < 150 AndAlso lightestColor.B > 110 AndAlso lightestColor.B < 150 Then
      If closestToGray > 128 Then
        closestToGray = 200
      Else
        closestToGray = 60
      End If
      lightestColor = Color.FromArgb(closestToGray, closestToGray, closestToGray)
    End If

    Return lightestColor

  End Function


  '---------------------------------------------------------------------------
  '---------------------------------------------------------------------------
  Public Sub DrawHorizontalFilledTriangleSymbol(ByVal g As Graphics, _
                                                ByVal symbolSize As Integer, _
                                                ByVal pt As Point, _
                                                ByVal p_PointingLeft As Boolean, _
                                                ByVal symbolBrush As Brush, _
                                                ByVal fillOutlinePen As Pen, _
                                                Optional p_DontMuckWithAntiAliasing As Boolean = False)

  Dim x As Integer
  Dim y As Integer
  Dim p1 As Point()
  Dim p_SavedSmoothingMode As SmoothingMode


    x = pt.X
    y = pt.Y
    If (Not p_DontMuckWithAntiAliasing) Then
      p_SavedSmoothingMode = g.SmoothingMode
      g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
    End If

    ' When pointing left the tip is at x - symbolSize and the vertical base at x + symbolSize;
    ' pointing right mirrors this. The triangle is always filled and then outlined.
    ReDim p1(2)
    If (p_PointingLeft) Then
      p1(0).X = x - symbolSize
      p1(0).Y = y
      p1(1).X = x + symbolSize
      p1(1).Y = y - symbolSize
      p1(2).X = x + symbolSize
      p1(2).Y = y + symbolSize
    Else
      p1(0).X = x + symbolSize
      p1(0).Y = y
      p1(1).X = x - symbolSize
      p1(1).Y = y - symbolSize
      p1(2).X = x - symbolSize
      p1(2).Y = y + symbolSize
    End If
    g.FillPolygon(symbolBrush, p1)
    g.DrawPolygon(fillOutlinePen, p1)

    If (Not p_DontMuckWithAntiAliasing) Then g.SmoothingMode = p_SavedSmoothingMode

  End Sub

#End Region

#Region " Pens and Brushes "

  ' caller is responsible for disposing what is returned. 
  Public Function CreateLineStylePen(ByVal theColor As Color, _
                                     ByVal lStyle As LineStyle, _
                                     ByVal lWidth As LineWidth, _
                                     ByVal p_ApplyOffsetForSmallImages As Boolean) _
                                     As Pen

  ' The Triangle dash and end caps and the Round join apply to every style and width; only
  ' DashStyle, Width and, optionally, DashOffset change.
  Dim pn As New Pen(theColor)

    With pn

      .Alignment = Drawing2D.PenAlignment.Center
      .DashCap = Drawing2D.DashCap.Triangle
      .EndCap = Drawing2D.LineCap.Triangle
      .StartCap = Drawing2D.LineCap.Triangle
      .LineJoin = Drawing2D.LineJoin.Round

      ' A LineStyle or LineWidth value not handled here throws ArgumentOutOfRangeException, so the
      ' pen is returned only for the listed combinations.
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

      ' The widths map to 1, 3 and 5 units for Thin, Medium and Thick.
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

      ' Make little adjustments for displays on MinIcons where there
      ' isn't enough room to pre-scale and the lines just look funky
      ' when drawn with several segments...
      If p_ApplyOffsetForSmallImages Then
        Select Case lStyle
          Case LineStyle.Solid
            .DashOffset = 0.0F
          Case LineStyle.Dash
            Select Case lWidth
              Case LineWidth.Thin
                .DashOffset = 0.0F
              Case LineWidth.Medium
                .DashOffset = 3.0F / 8.0F
              Case LineWidth.Thick
                .DashOffset = -1.0F / 2.0F
            End Select
          Case LineStyle.Dot
            Select Case lWidth
              Case LineWidth.Thin
                .DashOffset = 0.0F
              Case LineWidth.Medium
                .DashOffset = -1.0F / 4.0F
              Case LineWidth.Thick
                .DashOffset = -1.0F / 2.0F
            End Select
          Case LineStyle.DashDot
            Select Case lWidth
              Case LineWidth.Thin
                .DashOffset = 0.0F
              Case LineWidth.Medium
                .DashOffset = 0.0F
              Case LineWidth.Thick
                .DashOffset = 5.0F / 4.0F
            End Select
          Case Else
            Throw New ArgumentOutOfRangeException("lStyle")
        End Select
      End If

    End With

    Return pn

  End Function

  ' caller is responsible for disposing what is returned. 
  Public Function CreateGradientBrush(ByVal destRect As Rectangle, _
                                      ByVal multiplicationFactor As Integer, _
                                      ByVal mainColor As Color, _
                                      ByVal fadeColor As Color) _
                                      As Drawing2D.LinearGradientBrush

    ' destRect is a structure passed ByVal, so scaling it does not affect the caller's rectangle;
    ' an empty or negative size falls back to 100 by 100 at the same X and Y, so the brush is
    ' never built on a zero-sized rectangle.
    If destRect.Width > 0 And destRect.Height > 0 Then
      ' Enlarging the gradient area stretches the blend; with 40 by 20 and a factor of 3 the brush
      ' spans 120 by 60, so filling the original area from the same origin shows mostly the colors
      ' nearer mainColor.
      destRect.Width *= multiplicationFactor
      destRect.Height *= multiplicationFactor
    Else
      destRect.Width = 100
      destRect.Height = 100
    End If

    ' ForwardDiagonal runs the blend from the upper-left corner (mainColor) to the lower-right
    ' corner (fadeColor).
    Return New LinearGradientBrush(destRect, mainColor, fadeColor, LinearGradientMode.ForwardDiagonal)

  End Function

#End Region

#End Region

End Module
