' Holds shared colour helpers. These cover a fixed 16-entry palette, packing colours into and out
' of integer RGB values, HSV conversion and picking a readable text colour. Contrast works by
' converting both colours to CIELAB through the private LABColor structure and comparing only
' their lightness. ColorDistance measures plain Euclidean distance in RGB instead. No helper keeps
' any state between calls.
Imports System.Drawing

Public Class ColorUtil

    ''' <summary>
    ''' Maps palette indices 0 to 15 to fixed colours, so a caller can cycle series colours with an
    ''' index. Any other index throws, so callers must wrap larger counters themselves.
    ''' </summary>
    Public Shared Function StandardColor(p_Index As Integer) As Drawing.Color
        Dim c As Color

        Select Case p_Index
            Case 0 : c = Drawing.Color.Crimson
            Case 1 : c = Drawing.Color.Blue
            Case 2 : c = Drawing.Color.Green
            Case 3 : c = Drawing.Color.Purple
            Case 4 : c = Drawing.Color.Brown
            Case 5 : c = Drawing.Color.Gold
            Case 6 : c = Drawing.Color.DarkOrange
            Case 7 : c = Drawing.Color.Gray
            Case 8 : c = Drawing.Color.Black
            Case 9 : c = Drawing.Color.CadetBlue
            Case 10 : c = Drawing.Color.LightGreen
            Case 11 : c = Drawing.Color.Violet
            Case 12 : c = Drawing.Color.BurlyWood
            Case 13 : c = Drawing.Color.Yellow
            Case 14 : c = Drawing.Color.IndianRed
            Case 15 : c = Drawing.Color.WhiteSmoke
            Case Else : Throw New ArgumentOutOfRangeException("Index")
        End Select

        Return c
    End Function

    Public Shared Function ColorToCOMRGBInteger(p_Color As Drawing.Color, Optional p_WithAlpha As Boolean = False) As Integer
        If p_WithAlpha Then
            ' Bytes go from low to high as R, G, B, then 255 minus alpha, so fully opaque colours
            ' carry a zero top byte. For example, opaque red packs to 255, the same value as the
            ' form without alpha.
            Return BitConverter.ToInt32({p_Color.R, p_Color.G, p_Color.B, Convert.ToByte(Byte.MaxValue) - p_Color.A}, 0)
        Else
            ' Red lands in the low byte and blue in the third byte. For example, (255,0,0) gives
            ' 255 and (0,0,255) gives 16711680.
            Return p_Color.R + 256 * p_Color.G + 65536 * p_Color.B
        End If
    End Function

    Public Shared Function COMRGBIntegerToColor(p_RGB As Integer, Optional p_WithAlpha As Boolean = False) As Drawing.Color
        Dim bytes() As Byte = BitConverter.GetBytes(p_RGB)
        If p_WithAlpha Then
            ' Reverses the packing above, turning the stored inverse alpha back into alpha with
            ' 255 minus the top byte.
            Return Drawing.Color.FromArgb(255 - bytes(3), bytes(0), bytes(1), bytes(2))
        Else
            ' The top byte is ignored and the colour comes back fully opaque.
            Return Drawing.Color.FromArgb(bytes(0), bytes(1), bytes(2))
        End If
    End Function

    Public Shared Sub ColorToHSV(color As System.Drawing.Color, ByRef hue As Double, ByRef saturation As Double, ByRef value As Double)
        Dim max As Integer = Math.Max(color.R, Math.Max(color.G, color.B))
        Dim min As Integer = Math.Min(color.R, Math.Min(color.G, color.B))

        hue = color.GetHue()
        ' Gives (max-min)/max, which is zero for black so the division is never by zero. For
        ' example, (200,100,0) gives 1.0.
        saturation = If((max = 0), 0, 1.0 - (1.0 * min / max))
        value = max / 255.0
    End Sub

    Public Shared Function ColorFromHSV(hue As Double, saturation As Double, value As Double) As System.Drawing.Color
        ' hi picks one of six 60-degree sectors and f is the position within it. For example, hue
        ' 90 gives hi 1 and f 0.5.
        Dim hi As Integer = Convert.ToInt32(Math.Floor(hue / 60)) Mod 6
        Dim f As Double = hue / 60 - Math.Floor(hue / 60)

        ' Value is scaled to 0-255 before the sector intermediates are rounded. Convert.ToInt32
        ' rounds halves to even.
        value = value * 255
        Dim v As Integer = Convert.ToInt32(value)
        Dim p As Integer = Convert.ToInt32(value * (1 - saturation))
        Dim q As Integer = Convert.ToInt32(value * (1 - f * saturation))
        Dim t As Integer = Convert.ToInt32(value * (1 - (1 - f) * saturation))

        If hi = 0 Then
            Return Color.FromArgb(255, v, t, p)
        ElseIf hi = 1 Then
            Return Color.FromArgb(255, q, v, p)
        ElseIf hi = 2 Then
            Return Color.FromArgb(255, p, v, t)
        ElseIf hi = 3 Then
            Return Color.FromArgb(255, p, q, v)
        ElseIf hi = 4 Then
            Return Color.FromArgb(255, t, p, v)
        Else
            Return Color.FromArgb(255, v, p, q)
        End If
    End Function

    Public Shared Function TextConstrastColor(p_BackgroundColor As Drawing.Color) As Drawing.Color
        ' Black has L 0, so black text is chosen only when the background's CIELAB lightness
        ' exceeds 50.
        If ColorContrast(Drawing.Color.Black, p_BackgroundColor) > 0.5 Then
            Return Drawing.Color.Black
        Else
            Return Drawing.Color.White
        End If
    End Function

    Public Shared Function ColorContrast(c1 As Drawing.Color,
                                         c2 As Drawing.Color) As Double

        ' Converts color-pair difference to a value between 0 and 1
        Dim cd As Double = Math.Abs(
             ColorUtil.RGBColorToCIELABColor(c2).L - ColorUtil.RGBColorToCIELABColor(c1).L) / 100.0
        ' Lightness spans 0-100, so dividing by 100 already yields 0-1; the clamp only guards
        ' overshoot.
        If cd > 1.0 Then Return 1.0 Else Return cd
    End Function

    ''' <summary>
    ''' Holds the CIELAB result only inside this class. L is the lightness used by ColorContrast.
    ''' </summary>
    Private Structure LABColor
        Public Property L As Double
        Public Property A As Double
        Public Property B As Double
    End Structure

    Private Shared Function RGBColorToCIELABColor(
        ByVal rgbColor As Drawing.Color) As LABColor

        ' Normalize RGB color values
        Dim dRed As Double = rgbColor.R / 255.0
        Dim dGreen As Double = rgbColor.G / 255.0
        Dim dBlue As Double = rgbColor.B / 255.0

        ' Undoes sRGB gamma: a linear segment below the threshold and a 2.4 power curve above it.
        If dRed > 0.04045 Then
            dRed = ((dRed + 0.055) / 1.055) ^ 2.4
        Else
            dRed = dRed / 12.92
        End If
        If dGreen > 0.04045 Then
            dGreen = ((dGreen + 0.055) / 1.055) ^ 2.4
        Else
            dGreen = dGreen / 12.92
        End If
        If dBlue > 0.04045 Then
            dBlue = ((dBlue + 0.055) / 1.055) ^ 2.4
        Else
            dBlue = dBlue / 12.92
        End If

        ' Scales to 0-100 so that white gives Y of 100.
        dRed = dRed * 100
        dGreen = dGreen * 100
        dBlue = dBlue * 100

        ' Use standard D65 XYZ conversion matrix
        Dim dX As Double = dRed * 0.4124 + dGreen * 0.3576 + dBlue * 0.1805
        Dim dY As Double = dRed * 0.2126 + dGreen * 0.7152 + dBlue * 0.0722
        Dim dZ As Double = dRed * 0.0193 + dGreen * 0.1192 + dBlue * 0.9505

        ' Normalize for D65 white point
        dX = dX / 95.047
        dY = dY / 100.0
        dZ = dZ / 108.883

        ' The cube root is used above the threshold and a linear segment below it. The added
        ' constant is 16/116, so both pieces meet smoothly.
        If dX > 0.008856 Then
            dX = dX ^ (1.0 / 3.0)
        Else
            dX = 7.787 * dX + 0.13793103448275862
        End If
        If dY > 0.008856 Then
            dY = dY ^ (1.0 / 3.0)
        Else
            dY = 7.787 * dY + 0.13793103448275862
        End If
        If dZ > 0.008856 Then
            dZ = dZ ^ (1.0 / 3.0)
        Else
            dZ = 7.787 * dZ + 0.13793103448275862
        End If

        ' L depends only on Y, so two colours of equal luminance have zero contrast here whatever
        ' their hue.
        Return New LABColor With {
            .L = 116.0 * dY - 16,
            .A = 500.0 * (dX - dY),
            .B = 200.0 * (dY - dZ)
        }

    End Function

    ''' <summary>
    ''' Divides by the black-to-white diagonal, about 441.67, so black against white gives 1 and
    ''' identical colours give 0.
    ''' </summary>
    Public Shared Function ColorDistance(
       p_ColorA As Drawing.Color, p_ColorB As Drawing.Color
        ) As Double

        ' Converts color distance to a value between 0 and 1

        Return Math.Sqrt((CDbl(p_ColorA.R) - p_ColorB.R) ^ 2 +
                         (CDbl(p_ColorA.G) - p_ColorB.G) ^ 2 +
                         (CDbl(p_ColorA.B) - p_ColorB.B) ^ 2) /
                      Math.Sqrt(255 ^ 2 * 3)
    End Function

End Class
