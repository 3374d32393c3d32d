' GDI+ drawing helpers for text that can be rotated to read bottom-to-top, for rectangle and point
' geometry, and for high-quality image resizing. Further helpers supply highlight colours from the
' active DevExpress skin or the system, and measure or trim text. The rotation helpers change the
' Graphics transform and return the previous transform, which the caller must set back.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports DevExpress.LookAndFeel
Imports DevExpress.Skins

Public Class DrawingUtil

	Public Shared Sub DrawTextInRectangle(ByVal g As Graphics, ByVal s As String, ByVal font As System.Drawing.Font, ByVal brush As System.Drawing.Brush,
																			ByVal layoutRectangle As System.Drawing.Rectangle, ByVal format As System.Drawing.StringFormat, ByVal verticallyAscending As Boolean)

		Dim l_Matrix As System.Drawing.Drawing2D.Matrix = Nothing

		If verticallyAscending Then
			' Rotating by -90 degrees about the rectangle's centre makes the text run upward. The
			' box passed to DrawString swaps width and height around the same centre: for (0, 0,
			' 100, 20) the centre is (50, 10) and the box is (40, -41, 20, 100).
			l_Matrix = RotateRectangleTransform(g, layoutRectangle, -90)
			Dim l_RectCenter As Point = RectCenter(layoutRectangle)
			Dim l_NewBoundRectangls As Rectangle = New Rectangle(l_RectCenter.X - (l_RectCenter.Y - layoutRectangle.Y), l_RectCenter.Y - (l_RectCenter.X - layoutRectangle.X) - 1, layoutRectangle.Height, layoutRectangle.Width)
			g.DrawString(s, font, brush, l_NewBoundRectangls, format)
			If l_Matrix IsNot Nothing Then
				' The transform saved before the rotation is put back so later drawing on g is
				' unaffected, and the saved matrix is then disposed.
				g.Transform = l_Matrix
				l_Matrix.Dispose()
			End If
		Else
			g.DrawString(s, font, brush, layoutRectangle, format)
		End If

	End Sub

	Private Shared Function RotateAroundPointTransform(ByVal g As Graphics, ByVal p_Point As PointF, ByVal angle As Single) As Matrix
		' The current transform is captured before any change and returned so the caller can
		' restore it.
		Dim l_TransformMatrix As System.Drawing.Drawing2D.Matrix = g.Transform
		g.TranslateTransform(p_Point.X, p_Point.Y)
		g.RotateTransform(angle)
		g.TranslateTransform(-p_Point.X, -p_Point.Y)
		Return l_TransformMatrix
	End Function

	Private Shared Function RotateRectangleTransform(ByVal g As Graphics, ByVal r As Rectangle, ByVal angle As Single) As Matrix
		Dim l_TransformMatrix As System.Drawing.Drawing2D.Matrix = g.Transform
		Dim cx As Single
		Dim cy As Single
		' The +1 puts the pivot half a pixel past the midpoint: for (0, 0, 100, 20) the pivot is
		' (50.5, 10.5).
		cx = 0.5 * (r.Left + r.Right + 1)
		cy = 0.5 * (r.Top + r.Bottom + 1)

		g.TranslateTransform(cx, cy)
		g.RotateTransform(angle)
		g.TranslateTransform(-cx, -cy)
		Return l_TransformMatrix
	End Function

	Public Shared Function RectCenter(ByVal r As Rectangle) As Point
		Dim l_Center As Point
		' The midpoint is floored, so (0, 0, 101, 21) gives (50, 10).
		l_Center.X = Math.Floor(0.5 * (r.Left + r.Right))
		l_Center.Y = Math.Floor(0.5 * (r.Top + r.Bottom))
		Return l_Center
	End Function

	Public Shared Function RectBottomRight(ByVal r As Rectangle) As Point
		Return New Point(r.Right, r.Bottom)
	End Function

	Public Shared Function PointDistance(ByVal a As Point, ByVal b As Point) As Double
		' Point.IsEmpty is true for (0, 0), so any point at the origin yields NaN. (0, 0) and (3,
		' 4) give NaN, while (1, 1) and (4, 5) give 5.
		If a.IsEmpty Or b.IsEmpty Then
			Return Double.NaN
		Else
			Return Math.Sqrt(Math.Pow(a.X - b.X, 2) + Math.Pow(a.Y - b.Y, 2))
		End If
	End Function

	Public Shared Function ResizeImage(ByVal image As Image, ByVal width As Integer, ByVal height As Integer) As Bitmap
		Dim l_DestRect As Rectangle = New Rectangle(0, 0, width, height)
		' The returned bitmap belongs to the caller, and it keeps the source's resolution.
		Dim l_DestImage As Bitmap = New Bitmap(width, height)

		l_DestImage.SetResolution(image.HorizontalResolution, image.VerticalResolution)

		Using l_Graphics = Drawing.Graphics.FromImage(l_DestImage)
			l_Graphics.CompositingMode = CompositingMode.SourceCopy
			l_Graphics.CompositingQuality = CompositingQuality.HighQuality
			l_Graphics.InterpolationMode = InterpolationMode.HighQualityBicubic
			l_Graphics.SmoothingMode = SmoothingMode.HighQuality
			l_Graphics.PixelOffsetMode = PixelOffsetMode.HighQuality

			Using l_WrapMode As New ImageAttributes()
				' TileFlipXY mirrors the source past its edges, so bicubic sampling near the
				' border does not blend in transparent pixels.
				l_WrapMode.SetWrapMode(WrapMode.TileFlipXY)
				l_Graphics.DrawImage(image, l_DestRect, 0, 0, image.Width, image.Height, GraphicsUnit.Pixel, l_WrapMode)
			End Using
		End Using

		Return l_DestImage
	End Function

	Public Shared Function GetHighlightColor() As Drawing.Color
		' In high-contrast mode the system highlight colour is used instead of the skin's colour.
		If System.Windows.Forms.SystemInformation.HighContrast Then
			Return Drawing.SystemColors.Highlight
		Else
			Return CommonSkins.GetSkin(UserLookAndFeel.Default.ActiveLookAndFeel).Colors.GetColor("Highlight")
		End If
	End Function

	Public Shared Function GetHighlightTextColor() As Drawing.Color
		If System.Windows.Forms.SystemInformation.HighContrast Then
			Return Drawing.SystemColors.HighlightText
		Else
			Return CommonSkins.GetSkin(UserLookAndFeel.Default.ActiveLookAndFeel).Colors.GetColor("HighlightText")
		End If
	End Function

	Public Shared Function GetTextSize(ByVal p_FontName As String, ByVal p_FontSize As Single, ByVal p_Text As String) As SizeF
		Using l_Font As Font = New Font(p_FontName, p_FontSize)
		' The 1x1 bitmap only provides a Graphics to measure with, and the font size is given in
		' points.
		Using l_Bmp As Bitmap = New Bitmap(1, 1)
			Using l_Graphics = Drawing.Graphics.FromImage(l_Bmp)
				Return l_Graphics.MeasureString(p_Text, l_Font)
			End Using
		End Using
		End Using
	End Function

	Public Shared Function GetTrimmedText(ByVal p_Graphics As Graphics, ByVal p_Font As Font, ByVal p_Text As String, ByVal p_MaxWidth As Integer, Optional ByVal p_UseEllipsis As Boolean = False) As String
		Dim l_Text As String = p_Text
		' One trailing character is dropped per pass until the measured width fits. An empty
		' string measures zero wide, so with a non-negative width the loop stops there at the
		' latest.
		While (p_Graphics.MeasureString(l_Text, p_Font).Width > p_MaxWidth)
			l_Text = l_Text.Remove(l_Text.Length - 1)
		End While
		If p_UseEllipsis AndAlso l_Text <> p_Text Then
			Dim ellipsis As String = "…"
			' When the text was cut, up to two more characters are removed before the ellipsis is
			' added. "Hello w" becomes "Hello…", "H" becomes "…", and an empty result becomes "…"
			' alone.
			Dim ellipsisLength As Integer = Math.Min(If(l_Text.Length > 2, 2, 1), l_Text.Length) 'Remove last x characters when adding the ellipsis
			l_Text = l_Text.Remove(l_Text.Length - ellipsisLength, ellipsisLength)
			l_Text += ellipsis
		End If
		Return l_Text
	End Function

End Class
