' Draws a tornado chart: one bar per TornadoBar, spanning the bar's minimum to maximum value at
' its YPosition, with optional value labels and split shading around a base-case value. The
' constructor turns the bars into data-space rectangles and sets the data bounds from them. Layout
' must run before Draw or HitTest, because it maps those rectangles to pixel rectangles, picks the
' label font, registers each bar's layout region with the control host and converts the base case
' to a pixel x. ResetLayout drops the pixel state, and Draw then skips drawing until Layout runs
' again.
Option Strict On
Option Explicit On
Option Infer Off

Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Layout

Friend Class TornadoDrawing : Inherits GraphDrawing
	''' <summary>
	''' Half the bar thickness in data units: a bar at YPosition 3 covers 2.6 to 3.4, which leaves a
	''' 0.2 gap to a bar at YPosition 4.
	''' </summary>
	Public Const BAR_HALF_WIDTH As Double = 0.4

	Private m_NumBars As Integer
	Private m_TornadoBars() As TornadoBar
	Private m_BaseCaseValue As Double

	Private m_DataRects() As RectangleD
	Private m_AdvancedShadingEnabled As Boolean
	Private m_LayoutRegions() As TornadoBarLayoutRegion

	Private m_DrawingRects() As Rectangle
	''' <summary>
	''' Integer.MinValue when there is no base case; it is read only when split shading is on, which
	''' requires a base case.
	''' </summary>
	Private m_BaseCaseLayoutX As Integer		' x-coordinate for the baseline-case value

	Private m_DisplayLabels As Boolean
	Private m_LabelFont As Font

	''' <summary>
	''' Leaving out the base case (NaN, the default) turns split shading off regardless of the
	''' graph's settings.
	''' </summary>
	Friend Sub New(ByVal p_Graph As TornadoBaseGraph, _
		ByVal p_TornadoBars() As TornadoBar, _
		Optional ByVal p_BaseCaseValue As Double = Double.NaN)
		MyBase.New(DrawingStyle.Bars)

		If p_TornadoBars Is Nothing Then
			Throw New System.ArgumentNullException("TornadoBars")
		End If

		m_NumBars = p_TornadoBars.Length
		m_TornadoBars = p_TornadoBars
		m_BaseCaseValue = p_BaseCaseValue

		' Each data rectangle spans MinimumValue to MaximumValue horizontally and YPosition plus
		' or minus BAR_HALF_WIDTH vertically; an empty bar array leaves zero-length arrays here
		' and in m_LayoutRegions.
		ReDim m_DataRects(m_NumBars - 1)
		For PassIdx As Integer = 0 To m_NumBars - 1
			Dim BarYPos As Double = m_TornadoBars(PassIdx).YPosition
			m_DataRects(PassIdx) = New RectangleD(m_TornadoBars(PassIdx).MinimumValue, BarYPos + BAR_HALF_WIDTH, _
				m_TornadoBars(PassIdx).MaximumValue, BarYPos - BAR_HALF_WIDTH)
		Next PassIdx

		SetDataBounds(DetermineDataBounds())

		ReDim m_LayoutRegions(m_NumBars - 1)
		For PassIdx As Integer = 0 To m_NumBars - 1
			m_LayoutRegions(PassIdx) = New TornadoBarLayoutRegion(p_Graph, p_TornadoBars(PassIdx).Name)
		Next PassIdx

		' Split shading needs the graph to allow and enable bar splitting and also needs a
		' base-case value; the flag is set only here.
		m_AdvancedShadingEnabled = p_Graph.BarSplittingAllowed And p_Graph.BarSplittingEnabled And _
			Not Double.IsNaN(m_BaseCaseValue)
	End Sub	' New

	''' <summary>
	''' Returns the union of all bar rectangles; with no bars it returns an empty RectangleD.
	''' </summary>
	Private Function DetermineDataBounds() As RectangleD
		Dim MinLeft As Double = Double.PositiveInfinity
		Dim MaxRight As Double = Double.NegativeInfinity
		Dim MinTop As Double = Double.PositiveInfinity
		Dim MaxBottom As Double = Double.NegativeInfinity

		If m_DataRects Is Nothing OrElse m_DataRects.Length = 0 Then
			Return New RectangleD
		End If

		For XX As Integer = 0 To m_NumBars - 1
			With m_DataRects(XX)
				' MinTop collects the smallest Bottom and MaxBottom the largest Top, so the result
				' is built in the same argument order as the bar rectangles; bars at YPosition 0
				' and 1 give a vertical span from -0.4 to 1.4.
				MinLeft = Math.Min(MinLeft, .Left)					:	MaxRight = Math.Max(MaxRight, .Right)
				MinTop = Math.Min(MinTop, .Bottom)					:	MaxBottom = Math.Max(MaxBottom, .Top)
			End With
		Next XX
		' If either horizontal extreme is still at its starting infinity, no usable range was
		' found, and an empty rectangle is returned just as for zero bars.
		If Double.IsNegativeInfinity(MaxRight) Or Double.IsPositiveInfinity(MinLeft) Then
			Return New RectangleD
		End If

		Return New RectangleD(MinLeft, MaxBottom, MaxRight, MinTop)
	End Function	' DetermineDataBounds

	Friend Overrides ReadOnly Property DrawingType() As DrawingType
		Get
			Return DrawingType.Tornado
		End Get
	End Property	' DrawingType

	''' <summary>
	''' Returns a 4 by NumBars array: row 0 is a reversed bar index (with 3 bars: 2, 1, 0), rows 1
	''' and 2 hold the minimum and maximum values, and row 3 holds the shading style as a number;
	''' with no bars it returns Nothing.
	''' </summary>
	Friend Overrides Function GetExportableData() As Double(,)
		Dim CoordinateArray(,) As Double
		ReDim CoordinateArray(3, m_NumBars - 1)

		If m_NumBars = 0 Then Return Nothing
		For PassIdx As Integer = 0 To m_NumBars - 1
			CoordinateArray(0, PassIdx) = m_NumBars - 1 - PassIdx
			CoordinateArray(1, PassIdx) = m_DataRects(PassIdx).Left
			CoordinateArray(2, PassIdx) = m_DataRects(PassIdx).Right
			CoordinateArray(3, PassIdx) = m_TornadoBars(PassIdx).ShadingStyle
		Next PassIdx

		Return CoordinateArray
	End Function	' GetExportableData

	''' <summary>
	''' Row 0 holds each bar's minimum label and row 1 its maximum label, in the same bar order as
	''' GetExportableData.
	''' </summary>
	Friend Overrides Function GetExportableDataLables() As String(,)
		Dim CoordinateLabels(,) As String

		ReDim CoordinateLabels(1, m_NumBars - 1)
		For PassIdx As Integer = 0 To m_NumBars - 1
			CoordinateLabels(0, PassIdx) = m_TornadoBars(PassIdx).MinimumLabel
			CoordinateLabels(1, PassIdx) = m_TornadoBars(PassIdx).MaximumLabel
		Next PassIdx

		Return CoordinateLabels
	End Function   ' GetExportableDataLables

	''' <summary>
	''' Clearing m_DrawingRects makes Draw skip output until the next Layout.
	''' </summary>
	Friend Overrides Sub ResetLayout()
		m_DrawingRects = Nothing
		m_LabelFont = Nothing
		For PassIdx As Integer = 0 To m_NumBars - 1
			m_LayoutRegions(PassIdx).ResetLayout()
		Next PassIdx
	End Sub	' ResetLayout

	Friend Overrides Sub Layout(ByVal p_Graph As Galvator.DT.Graphing.Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As System.Drawing.Graphics)
		Dim PassIdx As Integer
		Dim MinHeight As Integer = Integer.MaxValue

		MyBase.Layout(p_Graph, p_ThumbnailMode, g)

		' The pixel rectangles share indexes with m_TornadoBars, m_DataRects and m_LayoutRegions,
		' which Draw, HitTest and the label code rely on.
		m_DrawingRects = p_Graph.PlotArea.Transform_DataToLayout(m_DataRects, False)

		' Labels are never shown in thumbnails; otherwise the two tornado graph types decide
		' through DisplayBarValues, and any other graph shows them.
		If p_ThumbnailMode Then
			m_DisplayLabels = False
		Else
			If TypeOf (p_Graph) Is TornadoGraph Then
				m_DisplayLabels = DirectCast(p_Graph, TornadoGraph).DisplayBarValues
			ElseIf TypeOf (p_Graph) Is TornadoMultiGraph Then
				m_DisplayLabels = DirectCast(p_Graph, TornadoMultiGraph).DisplayBarValues
			Else
				m_DisplayLabels = True
			End If
		End If

		MinHeight = Integer.MaxValue
		' The smallest bar height plus one is passed to GetScaledFont with a 7.5 base size:
		' heights 12, 9 and 15 pass 10. When no font comes back, labels are switched off for this
		' layout.
		If m_DisplayLabels Then
			For PassIdx = 0 To m_DrawingRects.Length - 1
				MinHeight = Math.Min(m_DrawingRects(PassIdx).Height + 1, MinHeight)
			Next PassIdx
			m_LabelFont = p_Graph.GetScaledFont(7.5, g, MinHeight, 0, "")
			m_DisplayLabels = (Not m_LabelFont Is Nothing)
		End If

		' Interactive regions are set up only when the graph has a control host, and each region
		' takes its bar's pixel bounds.
		If Not p_Graph.ControlHost Is Nothing Then
			For PassIdx = 0 To m_NumBars - 1
				m_LayoutRegions(PassIdx).Bounds = m_DrawingRects(PassIdx)
				m_LayoutRegions(PassIdx).RegisterForInteractivity(p_Graph, ControlCursor.ScatterIcon)
			Next PassIdx
		End If

		' Only the base case's x pixel is needed, so the x axis alone converts it.
		If Not Double.IsNaN(m_BaseCaseValue) Then
			m_BaseCaseLayoutX = p_Graph.XAxis.Transform_DataToLayout(m_BaseCaseValue)
		Else
			m_BaseCaseLayoutX = Integer.MinValue
		End If
	End Sub	' Layout

	''' <summary>
	''' Returns TornadoBar for the first bar whose pixel rectangle contains the point, passing the
	''' bar's HitTestAdditionalContext or, if it has none, the bar's index. If no bar contains the
	''' point, the function ends without a Return and yields the default HitTestType value.
	''' </summary>
	Friend Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef p_AdditionalContext As Object) As Galvator.DT.Graphing.HitTestType
		For PassIdx As Integer = 0 To m_DrawingRects.Length - 1
			If m_DrawingRects(PassIdx).Contains(x, y) Then
				If m_TornadoBars(PassIdx).HitTestAdditionalContext Is Nothing Then
					p_AdditionalContext = PassIdx
				Else
					p_AdditionalContext = m_TornadoBars(PassIdx).HitTestAdditionalContext
				End If
				Return HitTestType.TornadoBar
			End If
		Next PassIdx
	End Function	' HitTest

	''' <summary>
	''' There are three paths. Thumbnails get plain bars with no border. Without split shading all
	''' bars are drawn at once with a border, and bars whose minimum and maximum are both zero get a
	''' dot. With split shading each bar is drawn on its own. Labels come last so they sit on top of
	''' the fills.
	''' </summary>
	Friend Overrides Sub Draw(ByVal p_Curve As GraphCurve, ByVal g As System.Drawing.Graphics)
		If m_DrawingRects Is Nothing Then Exit Sub

		If ThumbnailMode Then
			DrawBars(g, m_DrawingRects,  p_Curve, BarBorderStyle.None)
		Else
			If Not m_AdvancedShadingEnabled Then
				DrawBars(g, m_DrawingRects, p_Curve, BarBorderStyle.SurroundWithForegroundColor)

				For PassIdx As Integer = 0 To m_TornadoBars.Length - 1
					If m_TornadoBars(PassIdx).MinimumValue = 0R And m_TornadoBars(PassIdx).MaximumValue = 0R Then DrawNullTornadoBar(g, p_Curve, PassIdx)
				Next PassIdx
			Else
				For PassIdx As Integer = 0 To m_TornadoBars.Length - 1
					DrawTornadoBar(g, p_Curve, m_TornadoBars(PassIdx), m_DrawingRects(PassIdx), p_Curve.Graph.ForegroundPen)
				Next PassIdx
			End If
		End If

		If m_DisplayLabels Then DrawLabels(p_Curve, g)
	End Sub	' Draw

	''' <summary>
	''' Marks a bar with no extent by a filled circle of size 3 at data x 0, centred vertically on
	''' the bar's data rectangle.
	''' </summary>
	Private Sub DrawNullTornadoBar(ByVal g As System.Drawing.Graphics, ByVal p_Curve As GraphCurve, ByVal p_Index As Integer)
		' draws a radial dot
		With m_DataRects(p_Index)
			Dim DataBarPosition As PointD = Nothing : DataBarPosition.Y = 0.5 * (.Top + .Bottom)
			DataBarPosition.X = 0.0R
			Dim LayoutBarPosition As Point = p_Curve.Graph.PlotArea.Transform_DataToLayout(DataBarPosition, False)

			Using Pen As Pen = p_Curve.CreateSolidPen(True), SolidBrush As SolidBrush = p_Curve.CreateSolidBrush(True, False, False)
				DrawingSupport.DrawSymbol(g, PointStyle.CircleFilled, 3, LayoutBarPosition, SolidBrush, Pen, p_Curve.Graph.ForegroundPen, True)
			End Using

		End With

	End Sub	' DrawNullTornadoBar

	''' <summary>
	''' Splits the bar at the base-case pixel only when its style is Positive or Negative and its
	''' range includes the base case; otherwise the whole bar gets the normal fill. A zero-width bar
	''' draws nothing, not even its border.
	''' </summary>
	Private Sub DrawTornadoBar(ByVal g As System.Drawing.Graphics, _
		ByVal p_Curve As GraphCurve, _
		ByVal p_BarInfo As TornadoBar, _
		ByVal p_Rect As Rectangle, _
		ByVal p_ForegroundPen As System.Drawing.Pen)

		If p_Rect.Width = 0 Then Exit Sub
		If m_AdvancedShadingEnabled And ((p_BarInfo.ShadingStyle = TornadoBarShadingStyle.Positive) Or (p_BarInfo.ShadingStyle = TornadoBarShadingStyle.Negative)) AndAlso _
			p_BarInfo.MinimumValue <= m_BaseCaseValue And p_BarInfo.MaximumValue >= m_BaseCaseValue Then

			Dim LeftShadingFirstPixel As Integer, LeftShadingLastPixel As Integer
			Dim RightShadingFirstPixel As Integer, RightShadingLastPixel As Integer
			' With Left 100, Right 200 and base 140, Positive makes the left part 100 to 140 and
			' the right part 140 to 200; Negative swaps them, so the left variables cover 140 to
			' 200 and the right ones 100 to 140. The clamps keep both parts inside the bar.
			If p_BarInfo.ShadingStyle = TornadoBarShadingStyle.Positive Then
				LeftShadingFirstPixel = p_Rect.Left
				LeftShadingLastPixel = Math.Min(m_BaseCaseLayoutX, p_Rect.Right)
				RightShadingFirstPixel = Math.Max(m_BaseCaseLayoutX, p_Rect.Left)
				RightShadingLastPixel = p_Rect.Right
			Else
				LeftShadingFirstPixel = Math.Max(m_BaseCaseLayoutX, p_Rect.Left)
				LeftShadingLastPixel = p_Rect.Right
				RightShadingFirstPixel = p_Rect.Left
				RightShadingLastPixel = Math.Min(m_BaseCaseLayoutX, p_Rect.Right)
			End If

			' A multi-curve fills the left part with its normal brush and the right part with its
			' complementary color, fill style and hatch style.
			If TypeOf p_Curve Is TornadoMultiCurve Then
				With DirectCast(p_Curve, TornadoMultiCurve)
					Dim LeftRect As New Rectangle(LeftShadingFirstPixel, p_Rect.Top, LeftShadingLastPixel - LeftShadingFirstPixel, p_Rect.Height)
					Using Brush As Brush = .CreateFillBrush(LeftRect, False, False)
						g.FillRectangle(Brush, LeftRect)
					End Using

					Dim RightRect As New Rectangle(RightShadingFirstPixel, p_Rect.Top, RightShadingLastPixel - RightShadingFirstPixel, p_Rect.Height)
					Using Brush As Brush = .CreateFillBrush(RightRect, .ComplementaryColor, .ComplementaryFillStyle, .ComplementaryHatchStyle, False)
						g.FillRectangle(Brush, RightRect)
					End Using
				End With	' CType(p_Curve, TornadoMultiCurve)

			Else	' not TypeOf p_Curve is TornadoMultiCurve
				' Other curves fill the whole bar normally and then lay the highlighting brush
				' over the right part only.
				Using Brush As Brush = p_Curve.CreateFillBrush(p_Rect, False, False)
					g.FillRectangle(Brush, p_Rect)
				End Using

				Dim RightRect As New Rectangle(RightShadingFirstPixel, p_Rect.Top, RightShadingLastPixel - RightShadingFirstPixel, p_Rect.Height)
				Using Brush As Brush = p_Curve.CreateHighlightingBrush()
					g.FillRectangle(Brush, RightRect)
				End Using

			End If	' TypeOf p_Curve is TornadoMultiCurve

		Else	' not m_AdvancedShadingEnabled or not min_max value straddles base case
			Using Brush As Brush = p_Curve.CreateFillBrush(p_Rect, False, False)
				g.FillRectangle(Brush, p_Rect)
			End Using

		End If	' advanced shading

		' The border is drawn after the fills so no fill covers it.
		g.DrawRectangle(p_ForegroundPen, p_Rect)
	End Sub	' DrawTornadoBar

	Private Sub DrawLabels(ByVal theCurve As Galvator.DT.Graphing.GraphCurve, ByVal g As System.Drawing.Graphics)
		Dim theGraph As Galvator.DT.Graphing.Graph = theCurve.Graph
		Dim BoundingRect As System.Drawing.Rectangle = theGraph.PlotArea.LayoutRectangle
		' Drawing inside of bar
		Dim InsideBrush As Brush = CType(IIf((Me.DrawingStyle = DrawingStyle.Bars) Or (Me.DrawingStyle = Galvator.DT.Graphing.DrawingStyle.Solid), theGraph.ConstrastBrush(theCurve.EffectiveColor), theGraph.ForegroundBrush), Brush)
		Dim OutsideBrush As Brush = theGraph.ForegroundBrush

		' NullBrush is made from the curve color, is disposed after the loop, and serves labels
		' beside a zero-width bar.
		Using NullBrush As Brush = theCurve.CreateSolidBrush(False, False, False)
			For PassIdx As Integer = 0 To m_NumBars - 1
				' Null tornado bar gets no label
				If m_TornadoBars(PassIdx).MinimumValue <> m_TornadoBars(PassIdx).MaximumValue Then
					Dim TornadoBarRect As Rectangle = m_DrawingRects(PassIdx)
					' VB's = counts Nothing as equal to "", so a missing label is treated as
					' empty. When both labels are present they are placed as a pair; otherwise the
					' single label goes through DrawOneLabel with 0 for the minimum side and 1 for
					' the maximum side.
					If Not m_TornadoBars(PassIdx).MinimumLabel = "" And Not m_TornadoBars(PassIdx).MaximumLabel = "" Then
						DrawLabelPair(g, m_TornadoBars(PassIdx).MinimumLabel, _
							m_TornadoBars(PassIdx).MaximumLabel, _
							TornadoBarRect, m_LabelFont, InsideBrush, OutsideBrush, NullBrush, BoundingRect)
					Else
						If Not m_TornadoBars(PassIdx).MinimumLabel = "" Then DrawOneLabel(g, m_TornadoBars(PassIdx).MinimumLabel, TornadoBarRect, 0, m_LabelFont, InsideBrush, OutsideBrush, NullBrush, BoundingRect)
						If Not m_TornadoBars(PassIdx).MaximumLabel = "" Then DrawOneLabel(g, m_TornadoBars(PassIdx).MaximumLabel, TornadoBarRect, 1, m_LabelFont, InsideBrush, OutsideBrush, NullBrush, BoundingRect)
					End If
				End If
			Next PassIdx
		End Using
	End Sub	' DrawLabels

	''' <summary>
	''' Both labels go inside the bar when their widths, each padded by 2 pixels, add up to less
	''' than the bar width. Otherwise each label goes outside its own end if the gap to the plot
	''' area edge is wider than the label, and is skipped if not. Example: bar 100 to 160, plot area
	''' 50 to 300, labels 30 and 40: 70 is not under 60, and the gaps of 50 and 140 are wide enough,
	''' so both labels go outside.
	''' </summary>
	Private Function DrawLabelPair(ByVal g As System.Drawing.Graphics, _
		ByVal p_LeftText As String, _
		ByVal p_RightText As String, _
		ByVal p_DestRect As System.Drawing.Rectangle, _
		ByVal p_Font As Font, _
		ByVal p_InsideBrush As Brush, _
		ByVal p_OutsideBrush As Brush, _
		ByVal p_NullBrush As Brush, _
		ByVal p_BoundingRect As Rectangle) As Boolean

		Dim LeftLabelSize As Size = g.MeasureString(p_LeftText, p_Font, New PointF(0, 0), StockGraphicsObjects.StandardStringFormat).ToSize()
		LeftLabelSize.Width += 2
		Dim RightLabelSize As Size = g.MeasureString(p_RightText, p_Font, New PointF(0, 0), StockGraphicsObjects.StandardStringFormat).ToSize()
		RightLabelSize.Width += 2

		' Both labels share this vertical position: Top 100 and Height 15 give CInt(108.5), which
		' VB rounds to even, giving 108.
		Dim LabelCenterPoint As Point : LabelCenterPoint.Y = CInt(1 + p_DestRect.Top + p_DestRect.Height / 2)	' 1 pixel below center horizontal
		Dim LeftInOutLocation As Integer, RightInOutLocation As Integer
		' Location codes: 1 means inside the bar, 2 means outside beside the bar end, and 0 means
		' not drawn.
		If LeftLabelSize.Width + RightLabelSize.Width < p_DestRect.Width Then
			LeftInOutLocation = 1
			RightInOutLocation = 1
		Else
			If LeftLabelSize.Width >= (p_DestRect.Left - p_BoundingRect.Left) Then
				LeftInOutLocation = 0
			Else
				LeftInOutLocation = 2
			End If
			If RightLabelSize.Width >= (p_BoundingRect.Right - p_DestRect.Right) Then
				RightInOutLocation = 0
			Else
				RightInOutLocation = 2
			End If
		End If

		' handle the MinLabel
		Dim LeftUseBrush As Brush = Nothing
		Select Case LeftInOutLocation
			Case 0
				LeftUseBrush = Nothing
			Case 1
				' The x position is half a label width inside or outside the bar edge, so the
				' label sits against that edge.
				LabelCenterPoint.X = p_DestRect.Left + CInt(LeftLabelSize.Width / 2)
				LeftUseBrush = p_InsideBrush
			Case 2
				LabelCenterPoint.X = p_DestRect.Left - CInt(LeftLabelSize.Width / 2)
				If p_DestRect.Width = 0 Then LeftUseBrush = p_NullBrush Else LeftUseBrush = p_OutsideBrush
		End Select

		If Not LeftUseBrush Is Nothing And Not String.IsNullOrEmpty(p_LeftText) Then
			g.DrawString(p_LeftText, p_Font, LeftUseBrush, LabelCenterPoint, StockGraphicsObjects.StandardStringFormat)
		End If

		' handle the right label
		Dim RightUseBrush As Brush = Nothing
		Select Case RightInOutLocation
			Case 0
				RightUseBrush = Nothing
			Case 1
				LabelCenterPoint.X = p_DestRect.Right - CInt(RightLabelSize.Width / 2)
				RightUseBrush = p_InsideBrush
			Case 2
				LabelCenterPoint.X = p_DestRect.Right + CInt(RightLabelSize.Width / 2)
				If p_DestRect.Width = 0 Then RightUseBrush = p_NullBrush Else RightUseBrush = p_OutsideBrush
		End Select

		If Not RightUseBrush Is Nothing And Not String.IsNullOrEmpty(p_RightText) Then
			g.DrawString(p_RightText, p_Font, RightUseBrush, LabelCenterPoint, StockGraphicsObjects.StandardStringFormat)
		End If
	End Function	' DrawLabelPair

	''' <summary>
	''' Places one label at the minimum end (p_LeftOrRight 0) or the maximum end (any other value).
	''' The label stays inside the bar if it is no wider than the bar; otherwise it goes outside
	''' that end when the gap to the plot area edge is at least its width. Returns False without
	''' drawing when neither fits, and True after drawing.
	''' </summary>
	Private Function DrawOneLabel(ByVal g As System.Drawing.Graphics, _
		ByVal p_LabelText As String, _
		ByVal p_DestRect As System.Drawing.Rectangle, _
		ByVal p_LeftOrRight As Integer, _
		ByVal p_Font As Font, _
		ByVal p_InsideBrush As Brush, _
		ByVal p_OutsideBrush As Brush, _
		ByVal p_NullBrush As Brush, _
		ByVal p_BoundingRect As Rectangle) As Boolean

		Dim LabelSize As Size = g.MeasureString(p_LabelText, p_Font, New PointF(0, 0), StockGraphicsObjects.StandardStringFormat).ToSize()
		LabelSize.Width += 2

		Dim InOutLabel As Boolean = LabelSize.Width > p_DestRect.Width
		If InOutLabel Then
			If p_LeftOrRight = 0 Then
				If LabelSize.Width <= p_DestRect.Left - p_BoundingRect.Left Then GoTo PaintTheThing
				Return False
			Else
				' MaxLabel
				If LabelSize.Width <= p_BoundingRect.Right - p_DestRect.Right Then GoTo PaintTheThing
				Return False
			End If	' MinLabel/MaxLabel
		End If	' In-Out label

PaintTheThing:
		Dim LabelCenter As Point
		If p_LeftOrRight = 0 Then
			LabelCenter.X = p_DestRect.Left
		Else
			LabelCenter.X = p_DestRect.Right
		End If

		' Half a label width is added for an inside minimum label or an outside maximum label, and
		' subtracted otherwise; a 40-pixel label outside the minimum end of a bar starting at 100
		' is centred at 80.
		If (p_LeftOrRight = 0 And Not InOutLabel) Or (p_LeftOrRight <> 0 And InOutLabel) Then
			LabelCenter.X += CInt(LabelSize.Width / 2)
		Else
			LabelCenter.X -= CInt(LabelSize.Width / 2)
		End If
		' LabelCenter starts at zero, so this sets Y one pixel below the bar's vertical middle, as
		' in DrawLabelPair.
		LabelCenter.Y += CInt(1 + p_DestRect.Top + p_DestRect.Height / 2)

		Dim ForegroundBrush As Brush
		' A zero-width bar always makes the label an outside one, and it gets the null brush
		' instead of the outside brush.
		If p_DestRect.Width = 0 Then
			ForegroundBrush = p_NullBrush
		ElseIf InOutLabel Then
			ForegroundBrush = p_OutsideBrush
		Else
			ForegroundBrush = p_InsideBrush
		End If

		g.DrawString(p_LabelText, p_Font, ForegroundBrush, LabelCenter, StockGraphicsObjects.StandardStringFormat)
		Return True
	End Function	' DrawOneLabel
End Class	' TornadoDrawing
