' Draws one summary letter-value glyph onto a Graphics surface. It first paints a stack of shade
' rectangles, then a horizontal center line, then an optional label. Shades are painted from the
' highest index down to index 0, so lower-index shades land on top, and higher indexes are
' lightened more. The center line's pen depends on whether CenterY lies inside every shade. The
' label is drawn only when it fits strictly inside the vertical span of all shades.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D

''' <summary>
''' Holds precomputed layout in pixel coordinates. Draw only reads these fields and never changes
''' them.
''' </summary>
Friend Structure SummaryLetterValueLayoutDefinition

    Public LetterRectangles As IEnumerable(Of Rectangle)
    Public CenterY As Integer
    Public LabelText As String
    Public LabelRectangle As Rectangle
    Public CenterX As Integer
    Public CenterLineWidth As Integer

    Friend Sub Draw(ByVal g As Graphics, ByVal p_OutlinePen As Pen, ByVal p_InteriorPen As Pen, ByVal p_ExteriorPen As Pen, ByVal p_FillColor As Color, ByVal p_LabelBrush As Brush, ByVal p_LabelFont As Font, ByVal p_Curve As GraphCurve)
        Dim AllLetterRectanglesContainCenterY As Boolean = True

        Dim iShade As Integer
        ' Spreads a total lightening of 2.2 across the shades. For example, 4 rectangles give 0.55
        ' per step, so index 3 is lightened by (3-1)*0.55 = 1.1.
        Dim ShadeIncrement As Single = CSng(2.2 / LetterRectangles.Count)
        ' Walks in reverse so that index 0 is painted last and ends up on top of the others.
        For iShade = LetterRectangles.Count - 1 To 0 Step -1
            Dim thisRectangle As Rectangle = LetterRectangles(iShade)
            ' A rectangle of height 1 or less has no room to fill, so it falls through to the
            ' single line below.
            If thisRectangle.Height > 1 Then
                Dim ThisFillColor As Color = ControlPaint.Light(p_FillColor, CSng((iShade - 1) * ShadeIncrement))
                Using ThisBrush As Brush = p_Curve.CreateFillBrush(thisRectangle, ThisFillColor, p_Curve.FillStyle, p_Curve.HatchStyle, False)
                    g.FillRectangle(ThisBrush, thisRectangle)
                    g.DrawRectangle(p_OutlinePen, thisRectangle)
                End Using
            Else
                ' Shade consists of a single pixel or less.  Just draw a line instead.
                g.DrawLine(p_OutlinePen, thisRectangle.Left, thisRectangle.Top, thisRectangle.Right, thisRectangle.Top)
            End If
            ' Every shade, whether filled or drawn as a line, must contain CenterY for the
            ' interior pen to be chosen. A single miss switches to the exterior pen.
            AllLetterRectanglesContainCenterY = AllLetterRectanglesContainCenterY And (CenterY <= thisRectangle.Bottom And CenterY >= thisRectangle.Top)
        Next iShade

        ' Draw center line:
        Dim CenterPen As Pen = If(AllLetterRectanglesContainCenterY, p_InteriorPen, p_ExteriorPen)
        ' Integer division halves the width. For example, a width of 9 with CenterX 100 runs from
        ' 96 to 104.
        g.DrawLine(CenterPen, CenterX - CenterLineWidth \ 2, CenterY, CenterX + CenterLineWidth \ 2, CenterY)

        ' Draw label:
        If Not LabelRectangle.IsEmpty Then
            ' The shade span is the lowest Top and highest Bottom across all rectangles, not only
            ' the outermost one.
            Dim shadeTop As Integer = LetterRectangles.Min(Function(x As Rectangle) x.Top)
            Dim shadeBottom As Integer = LetterRectangles.Max(Function(x As Rectangle) x.Bottom)
            ' Both comparisons are strict, so a label touching either edge of the span is skipped.
            If LabelRectangle.Top > shadeTop AndAlso LabelRectangle.Bottom < shadeBottom Then
                ' Paints a gradient background behind the text, in the same rectangle the text is
                ' laid out in.
                Using labelBrush1 As LinearGradientBrush = p_Curve.CreateGradientBrush(LabelRectangle, False, False)
                    g.FillRectangle(labelBrush1, LabelRectangle)
                    g.DrawString(LabelText, p_LabelFont, p_LabelBrush, LabelRectangle, StockGraphicsObjects.StandardStringFormat)
                End Using
            End If
        End If

    End Sub

End Structure
