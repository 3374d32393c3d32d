' Keeps two X-position delimiters on a distribution graph, together with a percentile bar, and
' handles their reading and writing, recalculation, layout strip and shading. The constructor
' reads the settings and both delimiter records from a GraphReader located through the Delimiters
' offset-table entry, or uses defaults, and Serialize writes the same layout back. Calculate first
' reacts to X-axis scaling changes and then recalculates each delimiter and the percentile bar.
' That scaling step compares against an axis snapshot kept from the previous call.
' PerformInitialLayout reserves a band above the plot area, and PerformFinalLayout aligns that
' band with the final plot rectangle before positioning the delimiters. Draw_LayerOne paints the
' bar, the delimiters and hatch shading. Left and right are never stored; they are chosen by
' comparing XValue each time they are read.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Dialog
Imports Galvator.DT.Graphing.Layout

#End Region

''' <summary>
''' AutoDual exposes a dual class interface to COM that covers the public members.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class DistributionDelimiterCollection
	Inherits DelimiterCollection
	Implements IFormatGraphLayoutText

#Region " Class Data "

	Private m_PercentileBar As PercentileBar
	Private m_Visible As Boolean
	Private m_ShadingStyle As DelimiterShadingStyle
	Private m_NumDelimitedCurves As Byte
	Private m_FormattingIsAutomatic As Boolean
	Private m_Color As System.Drawing.Color
	Private m_Font As GraphFont
	''' <summary>
	''' Two slots, indices 0 and 1, and neither is fixed as left or right. LeftDelimiter and
	''' RightDelimiter sort them by XValue on every access.
	''' </summary>
	Private m_Delimiters(1) As XPDelimiter
	Private m_ActuallyVisible As Boolean
	Private m_TopLayoutRect As System.Drawing.Rectangle
	Private m_RightLayoutRect As System.Drawing.Rectangle
	Private m_GrabberYPosition As Integer
	''' <summary>
	''' Snapshot of X-axis state from the previous Calculate_RespondToScalingChanges call. A NaN
	''' maximum means no call has run yet.
	''' </summary>
	Private m_XAxisScalingWasAutomaticLastCalculation As Boolean
	Private m_XAxisMinimumLastCalculation As Double = Double.NaN
	Private m_XAxisMaximumLastCalculation As Double = Double.NaN
	''' <summary>
	''' P values used to re-place the delimiters when the axis returns to automatic scaling.
	''' SetPValues overwrites them.
	''' </summary>
	Private m_RepositioningLeftP As Double = 0.05
	Private m_RepositioningRightP As Double = 0.95

#End Region

#Region " Constructors "

	Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
		MyBase.New(p_Graph)

		' If the offset table has no Delimiters entry, the reader is dropped and every value falls
		' back to its default.
		If gr IsNot Nothing AndAlso Not gr.SeekOffset(OffsetTableItem.Delimiters) Then gr = Nothing

		m_PercentileBar = New PercentileBar(Me)

		If gr IsNot Nothing Then
			' Stream layout: two Int16 absolute stream positions, one per delimiter record, then
			' the standard properties. Each delimiter is read after seeking to its own position,
			' which matches what Serialize writes.
			Dim s1 As Short = gr.ReadInt16
			Dim s2 As Short = gr.ReadInt16
			InitializeStandardProperties(gr)
			gr.BaseStream.Seek(s1, System.IO.SeekOrigin.Begin)
			m_Delimiters(0) = New XPDelimiter(Me, 0, gr)
			gr.BaseStream.Seek(s2, System.IO.SeekOrigin.Begin)
			m_Delimiters(1) = New XPDelimiter(Me, 1, gr)
		Else
			InitializeStandardProperties(Nothing)
			m_Delimiters(0) = New XPDelimiter(Me, 0, Nothing)
			m_Delimiters(1) = New XPDelimiter(Me, 1, Nothing)
		End If
	End Sub

#End Region

#Region " Serialization "

	Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
		Dim nDelimiters As Byte = CByte(m_Delimiters.Length)

		gw.WriteCurrentOffset(OffsetTableItem.Delimiters)
		' Remembers where the two Short offsets go and skips 4 bytes for them. They are filled in
		' once the delimiter records have been written and their positions are known.
		Dim sposShort1 As Integer = CInt(gw.BaseStream.Position)
		gw.Seek(4, System.IO.SeekOrigin.Current)
		SerializeStandardProperties(gw)

		' Positions are stored as Short, so CShort throws an OverflowException if a delimiter
		' record starts beyond byte 32767.
		Dim shortVal1 As Short = CShort(gw.BaseStream.Position)
		m_Delimiters(0).Serialize(gw)
		Dim shortVal2 As Short = CShort(gw.BaseStream.Position)
		m_Delimiters(1).Serialize(gw)

		' write final marks
		Dim final As Integer = CInt(gw.BaseStream.Position)

		' Back-patches the two offsets, then returns to the end so later writers continue after
		' the delimiter data.
		gw.Seek(sposShort1, IO.SeekOrigin.Begin)
		gw.Write(shortVal1)
		gw.Write(shortVal2)
		gw.Seek(final, IO.SeekOrigin.Begin)

	End Sub
	
	Friend Overrides Sub RestoreDefaults()
		InitializeStandardProperties(Nothing)
		m_Delimiters(0).RestoreDefaults()
		m_Delimiters(1).RestoreDefaults()
	End Sub

	Friend Overrides Sub DisposeManagedResources()
		' Errors while disposing the font are ignored, so disposal never throws from here.
		On Error Resume Next
		If m_Font IsNot Nothing Then
			m_Font.Dispose()
			m_Font = Nothing
		End If
		On Error GoTo 0
	End Sub

	Friend Overrides Sub DisposeUnmanagedResources()

	End Sub

	''' <summary>
	''' Sets defaults first and then overwrites them from the reader. Color and font exist in the
	''' stream only when formatting is not automatic, and the read order must match
	''' SerializeStandardProperties.
	''' </summary>
	Private Sub InitializeStandardProperties(ByVal gr As GraphReader)
		m_Visible = True
		m_ShadingStyle = DelimiterShadingStyle.OutsideDelimiters
		m_NumDelimitedCurves = 2
		m_FormattingIsAutomatic = True
		m_Color = System.Drawing.Color.Empty
		' Also called from RestoreDefaults, so any existing font is disposed before it is
		' replaced.
		If m_Font IsNot Nothing Then m_Font.Dispose()
		m_Font = New GraphFont(8.25)
		If gr IsNot Nothing Then
			m_Visible = gr.ReadBoolean
			m_ShadingStyle = CType(gr.ReadByte, DelimiterShadingStyle)
			m_NumDelimitedCurves = gr.ReadByte
			m_FormattingIsAutomatic = gr.ReadBoolean
			If Not m_FormattingIsAutomatic Then
				m_Color = gr.ReadColor()
				m_Font.CustomFont = gr.ReadFont()
			End If
		End If
	End Sub

	Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
		gw.Write(m_Visible)
		gw.Write(CByte(m_ShadingStyle))
		gw.Write(m_NumDelimitedCurves)
		gw.Write(m_FormattingIsAutomatic)
		If Not m_FormattingIsAutomatic Then
			gw.Write(m_Color)
			gw.Write(m_Font.CustomFont)
		End If
	End Sub

#End Region

#Region " Properties "

	Public Overrides Property Visible() As Boolean
		Get
			Return m_Visible
		End Get
		Set(ByVal Value As Boolean)
			If m_Visible <> Value Then
				m_Visible = Value
				' Becoming visible marks calculation as dirty so the delimiters are recomputed.
				' Hiding only marks layout as dirty.
				Graph.AddDirt(If(Value, DirtyState.Calculation, DirtyState.Layout), InfoPanelDirtyState.DelimiterVisibilityChange)
			End If
		End Set
	End Property

	Public Property ShadingStyle() As DelimiterShadingStyle
		Get
			Return m_ShadingStyle
		End Get
		Set(ByVal Value As DelimiterShadingStyle)
			If Value <> m_ShadingStyle Then
				m_ShadingStyle = Value
				Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	Public Property NumDelimitedCurves() As Byte
		Get
			Return m_NumDelimitedCurves
		End Get

		Set(value As Byte)
			' The upper limit comes from Graph.Curves.MaximumAllowed. A change marks calculation
			' as dirty.
			If value < 0 Or value > Graph.Curves.MaximumAllowed Then Throw New ArgumentOutOfRangeException("NumDelimitedCurves")
			If value <> m_NumDelimitedCurves Then
				m_NumDelimitedCurves = value
				Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	Public Property FormattingIsAutomatic() As Boolean
		Get
			Return m_FormattingIsAutomatic
		End Get
		Set(ByVal Value As Boolean)
			If m_FormattingIsAutomatic <> Value Then
				m_FormattingIsAutomatic = Value
				Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
				' Returning to automatic discards the custom color and font. Turning it off keeps
				' whatever custom values are set.
				If m_FormattingIsAutomatic Then
					m_Color = System.Drawing.Color.Empty
					m_Font.CustomFont = Nothing
				End If
			End If
		End Set
	End Property

	Public Property Color() As System.Drawing.Color
		Get
			' Color.Empty means no custom color, so the getter returns AutomaticColor instead.
			If m_Color.IsEmpty Then
				Return AutomaticColor
			Else
				Return m_Color
			End If
		End Get
		Set(ByVal Value As System.Drawing.Color)
			If Not Value.Equals(m_Color) Then
				' A non-empty color turns automatic formatting off. Setting Empty does not turn it
				' back on.
				If Not Value.IsEmpty Then m_FormattingIsAutomatic = False
				m_Color = Value
				Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	Friend ReadOnly Property AutomaticColor() As System.Drawing.Color
		Get
			' The graph foreground color with alpha 195 out of 255, so it is slightly translucent.
			Return System.Drawing.Color.FromArgb(195, Me.Graph.ForegroundColor)
		End Get
	End Property

	Public Property Font() As System.Drawing.Font
		Get
			Return m_Font.EffectiveFont(Graph)
		End Get
		Set(ByVal value As System.Drawing.Font)
			' Nothing clears the custom font but leaves automatic formatting unchanged. Layout is
			' marked dirty even when the value is the same.
			If value IsNot Nothing Then m_FormattingIsAutomatic = False
			m_Font.CustomFont = value
			Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
		End Set
	End Property

#End Region

#Region " General Public Functions "

	' Return the delimiter with the lower XValue
	Friend ReadOnly Property LeftDelimiter() As XPDelimiter
		Get
			' On equal XValues, index 0 is left and index 1 is right, so Left and Right are always
			' different objects.
			If m_Delimiters(0).XValue <= m_Delimiters(1).XValue Then
				Return m_Delimiters(0)
			Else
				Return m_Delimiters(1)
			End If
		End Get
	End Property

	' Return the delimiter with the higher XValue
	Friend ReadOnly Property RightDelimiter() As XPDelimiter
		Get
			If m_Delimiters(0).XValue <= m_Delimiters(1).XValue Then
				Return m_Delimiters(1)
			Else
				Return m_Delimiters(0)
			End If
		End Get
	End Property

	Public Sub GetXValues(ByRef p_LeftXValue As Double, ByRef p_RightXValue As Double)
		p_LeftXValue = LeftDelimiter.XValue
		p_RightXValue = RightDelimiter.XValue
	End Sub

	Public Sub GetXValueText(ByRef p_LeftXText As String, ByRef p_RightXText As String)
		p_LeftXText = LeftDelimiter.XValueString
		p_RightXText = RightDelimiter.XValueString
	End Sub

	Public Sub GetPValues(ByRef p_LeftPValue As Double, ByRef p_RightPValue As Double, Optional p_SourceCurve As DistributedCurve = Nothing)
		p_LeftPValue = Double.NaN
		p_RightPValue = Double.NaN
		' Defaults to the first curve. When no curve is available, both outputs stay NaN.
		If p_SourceCurve Is Nothing Then p_SourceCurve = CType(Graph.Curves(0), DistributedCurve)
		If p_SourceCurve IsNot Nothing Then
			Dim distrData = p_SourceCurve.DistributedDataSource
			p_LeftPValue = LeftDelimiter.PValue(p_SourceCurve)
			p_RightPValue = RightDelimiter.PValue(p_SourceCurve)
		End If
	End Sub

	Public Sub SetPValues(ByVal p_LeftPValue As Double, ByVal p_RightPValue As Double, Optional p_SourceCurve As DistributedCurve = Nothing)
		' Each P must lie in [0, 1], but left is not required to be below right. Index 0 gets the
		' first value, and the Left/Right roles are decided later by X.
		If p_LeftPValue < 0 Or p_LeftPValue > 1 Then Throw New ArgumentOutOfRangeException("LeftPValue")
		If p_RightPValue < 0 Or p_RightPValue > 1 Then Throw New ArgumentOutOfRangeException("RightPValue")
		m_Delimiters(0).SetPositionP(p_LeftPValue, p_SourceCurve, False)
		m_Delimiters(1).SetPositionP(p_RightPValue, p_SourceCurve, False)

		' Stored so a later switch back to automatic scaling restores this placement.
		m_RepositioningLeftP = p_LeftPValue
		m_RepositioningRightP = p_RightPValue

	End Sub

	Public Sub SetXValues(ByVal p_LeftXValue As Double, ByVal p_RightXValue As Double)
		' Values go to slots 0 and 1 in argument order. Which one counts as left is then decided
		' by the resulting XValues.
		m_Delimiters(0).SetPositionX(p_LeftXValue, True)
		m_Delimiters(1).SetPositionX(p_RightXValue, False)
	End Sub

#End Region

#Region " Internal Functions "

	Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)
		theDialog.AddDialogTab(Graph.GetString("OptionsDialog_TabName_Delimiters"), New DistributionDelimitersOptionsControl(Me))
	End Sub

	Friend Overrides Sub Calculate(ByVal p_DelimiterBeingDragged As Boolean)
		If m_Delimiters(0) Is Nothing Or m_Delimiters(1) Is Nothing Then Return

		' While a delimiter is being dragged, the scaling response and the snapshot update are
		' both skipped, so the drag is not disturbed by repositioning.
		If Not p_DelimiterBeingDragged Then Calculate_RespondToScalingChanges()
		For Each theDelimiter As XPDelimiter In m_Delimiters
			If theDelimiter IsNot Nothing Then theDelimiter.Calculate()
		Next theDelimiter

		m_PercentileBar.Calculate(p_DelimiterBeingDragged)

	End Sub

	Friend Sub Calculate_RespondToScalingChanges()
		' The first call, when the snapshot is still NaN, only records the snapshot.
		If Not Double.IsNaN(m_XAxisMaximumLastCalculation) Then
			' If scaling was automatic last time and still is, the delimiters are left where they
			' are.
			If Not (Graph.XAxis.ScalingIsAutomatic And m_XAxisScalingWasAutomaticLastCalculation) Then
				If Graph.XAxis.ScalingIsAutomatic And Not m_XAxisScalingWasAutomaticLastCalculation Then
					' if we've switched from user to automatic scaling, reposition to the initial placement
					Dim leftToPlace As XPDelimiter = LeftDelimiter
					Dim rightToPlace As XPDelimiter = RightDelimiter
					leftToPlace.SetPositionP(m_RepositioningLeftP, Nothing, True)
					rightToPlace.SetPositionP(m_RepositioningRightP, Nothing, True)
				ElseIf m_XAxisMinimumLastCalculation = Graph.XAxis.Minimum And m_XAxisMaximumLastCalculation = Graph.XAxis.Maximum Then
					' do nothing
				Else
					' pull delimiters into line, one at a time
					Dim leftOnScreen As Boolean = LeftDelimiter.XValue >= Graph.XAxis.Minimum And LeftDelimiter.XValue <= Graph.XAxis.Maximum
					Dim rightOnScreen As Boolean = RightDelimiter.XValue >= Graph.XAxis.Minimum And RightDelimiter.XValue <= Graph.XAxis.Maximum

					' When both are off screen, they are placed one tick inside each end. For an
					' axis of 0 to 100 with tick 10, they go to 10 and 90.
					If Not leftOnScreen And Not rightOnScreen Then
						Dim leftToMove As XPDelimiter = LeftDelimiter
						Dim rightToMove As XPDelimiter = RightDelimiter
						leftToMove.SetPositionX(Graph.XAxis.Minimum + Graph.XAxis.TickInterval, True)
						rightToMove.SetPositionX(Graph.XAxis.Maximum - Graph.XAxis.TickInterval, True)
					Else
						' When one is still visible, only the off-screen one is moved, to the
						' matching infinity. For an axis of 0 to 100, a left at -5 and a right at
						' 50 give left -Infinity and right 50 unchanged.
						If LeftDelimiter.XValue < Graph.XAxis.Minimum Then LeftDelimiter.SetPositionX(Double.NegativeInfinity, True)
						If RightDelimiter.XValue > Graph.XAxis.Maximum Then RightDelimiter.SetPositionX(Double.PositiveInfinity, True)
					End If
				End If
			End If
		End If
		' The snapshot is refreshed on every non-drag call, including the first.
		m_XAxisScalingWasAutomaticLastCalculation = Graph.XAxis.ScalingIsAutomatic
		m_XAxisMinimumLastCalculation = Graph.XAxis.Minimum
		m_XAxisMaximumLastCalculation = Graph.XAxis.Maximum
	End Sub

#End Region

#Region "Layout"

	Friend Overrides Sub ResetLayoutState()
		m_ActuallyVisible = False
		m_TopLayoutRect = Nothing
		m_RightLayoutRect = Nothing
		For Each theDelimiter As XPDelimiter In m_Delimiters
			theDelimiter.ResetLayoutState()
		Next theDelimiter

		m_PercentileBar.ResetLayout()
	End Sub

	Friend Overrides Function PerformInitialLayout(ByVal g As System.Drawing.Graphics, ByRef p_SourceRect As System.Drawing.Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean
		' Every path returns True. A hidden collection reserves no space.
		If Not m_Visible Then Return True

		If p_ThumbnailMode Then
			m_ActuallyVisible = False
			Return True
		Else
			Dim neededHeightAbovePlotArea As Integer
			Dim neededWidthToTheRightOfPlotArea As Integer
			GetLayoutSizeRequirements(g, neededHeightAbovePlotArea, neededWidthToTheRightOfPlotArea)
			' Shown only if the remaining area can hold the band. The width requirement is 0, so
			' only the height decides.
			m_ActuallyVisible = (p_SourceRect.Height >= neededHeightAbovePlotArea) And (p_SourceRect.Width >= neededWidthToTheRightOfPlotArea)

			If Not m_ActuallyVisible Then
				Return True
			Else
				' PullOffRectangle shrinks p_SourceRect (ByRef), so layout elements processed
				' later get the reduced area. The right strip has zero width.
				RectangleSupport.PullOffRectangle(p_SourceRect, RectangleSupport.RectangleSide.Top, neededHeightAbovePlotArea, m_TopLayoutRect)
				RectangleSupport.PullOffRectangle(p_SourceRect, RectangleSupport.RectangleSide.Right, neededWidthToTheRightOfPlotArea, m_RightLayoutRect)
				Return True
			End If
		End If
	End Function

	Friend Overrides Sub PerformFinalLayout(ByVal g As System.Drawing.Graphics, ByVal p_PlotAreaRect As System.Drawing.Rectangle, ByVal p_ThumbnailMode As Boolean)
		If Not m_ActuallyVisible Then Return

		' Add one to the X values because of the odd situation where there can be two left or right gauges
		' and the overall bar should run flush with the xaxis margin of all of them
		m_TopLayoutRect.X = p_PlotAreaRect.X - 1
		m_TopLayoutRect.Width = p_PlotAreaRect.Width + 1
		' The right strip is aligned vertically with the final plot area.
		m_RightLayoutRect.Y = p_PlotAreaRect.Y
		m_RightLayoutRect.Height = p_PlotAreaRect.Height
		' The grabber Y is the percentile bar's top when the bar has items, otherwise the plot
		' area's top.
		PerformGeneralLayout(g, p_PlotAreaRect, m_GrabberYPosition)
		LayoutDelimiterPositions(g, False)
	End Sub

	Private Sub GetLayoutSizeRequirements(ByVal g As System.Drawing.Graphics, _
										  ByRef neededHeightAbovePlotArea As Integer, _
										  ByRef neededWidthToTheRightOfPlotArea As Integer)
		Dim textHeight As Integer = DrawingSupport.FontHeight(Font, g, True)

		' Band height is 4 scaled units plus text height plus bar thickness. For example,
		' FontScaling 1, text 13 and bar 10 give 27.
		neededHeightAbovePlotArea = CInt(Graph.FontScaling * 4) _
									 + textHeight _
									 + m_PercentileBar.Layout_DetermineRequiredThickness(g, True)
		neededWidthToTheRightOfPlotArea = 0
	End Sub

	Private Sub PerformGeneralLayout(ByVal g As System.Drawing.Graphics, _
									 ByVal plotAreaRect As System.Drawing.Rectangle, _
									 ByRef grabberYPosition As Integer)
		m_PercentileBar.Layout(g, TopLayoutRect)
		If m_PercentileBar.Count > 0 Then
			grabberYPosition = m_PercentileBar.LayoutRect.Top
		Else
			grabberYPosition = plotAreaRect.Top
		End If
	End Sub

	Friend Sub LayoutDelimiterPositions(ByVal g As System.Drawing.Graphics, ByVal delimiterBeingDragged As Boolean)
		For Each Delimiter In m_Delimiters
			Delimiter.Layout(g, delimiterBeingDragged)
		Next

		' Label overlap is resolved only when the X values differ.
		If (LeftDelimiter.XValue <> RightDelimiter.XValue) Then
			Dim leftRect As Rectangle = LeftDelimiter.XTextDisplayRegion.Bounds
			Dim rightRect As Rectangle = RightDelimiter.XTextDisplayRegion.Bounds

			If leftRect.IntersectsWith(rightRect) Then
				' Overlap plus a 2 px gap is split between the labels, with the left moving by the
				' ceiling and the right by the floor. For example, left Right 110 and right Left
				' 103 give 9, so left moves 5 and right moves 4, leaving a 2 px gap.
				Dim totalRectOverlapBetweenTwoRects As Integer = (leftRect.Right - rightRect.Left) + 2

				leftRect.Offset(-CInt(Math.Ceiling(totalRectOverlapBetweenTwoRects / 2)), 0)
				rightRect.Offset(CInt(Math.Floor(totalRectOverlapBetweenTwoRects / 2)), 0)

				' Rectangle is a value type, so the shifted copies must be assigned back to take
				' effect.
				LeftDelimiter.XTextDisplayRegion.Bounds = leftRect
				RightDelimiter.XTextDisplayRegion.Bounds = rightRect
			End If
		End If

		' The percentile bar is positioned after the label regions are final.
		m_PercentileBar.Layout_DelimiterPositioning(g, delimiterBeingDragged)

	End Sub

	Friend Property ActuallyVisible() As Boolean
		Get
			Return m_ActuallyVisible
		End Get
		Set(value As Boolean)
			m_ActuallyVisible = value
		End Set
	End Property

	Friend ReadOnly Property TopLayoutRect() As System.Drawing.Rectangle
		Get
			Return m_TopLayoutRect
		End Get
	End Property

	Friend ReadOnly Property RightLayoutRect() As System.Drawing.Rectangle
		Get
			Return m_RightLayoutRect
		End Get
	End Property

	Friend ReadOnly Property GrabberYPosition() As Integer
		Get
			Return m_GrabberYPosition
		End Get
	End Property

	Private Function IFormatGraphLayoutText_GetFormattedTextColor(ByVal whichLayoutRegion As TextLayoutRegion) As System.Drawing.Color Implements IFormatGraphLayoutText.GetFormattedTextColor
		' Layout text uses the graph foreground color, not this collection's Color, and ignores
		' the region argument.
		Return Graph.ForegroundColor
	End Function

	Private Function IFormatGraphLayoutText_GetFormattedTextFont(ByVal whichLayoutRegion As TextLayoutRegion) As System.Drawing.Font Implements IFormatGraphLayoutText.GetFormattedTextFont
		Return Font
	End Function

#End Region

#Region " Drawing "

	Friend Overrides Sub Draw_LayerOne(ByVal g As System.Drawing.Graphics)
		If Not m_ActuallyVisible Then Exit Sub

		If Graph.DebugLayout Then
			g.FillRectangle(Brushes.Chartreuse, m_TopLayoutRect)
			g.FillRectangle(Brushes.Chartreuse, m_RightLayoutRect)
		End If

		' Draw order is bar, then delimiters, then shading on top.
		m_PercentileBar.Draw(g)

		For Each theDelimiter As XPDelimiter In m_Delimiters
			theDelimiter.Draw(g)
		Next theDelimiter

		' Shading needs both X values to be numbers, a DistributionGraph, a style other than None,
		' and a non-cumulative display format.
		If Not Double.IsNaN(LeftDelimiter.XValue) And Not Double.IsNaN(RightDelimiter.XValue) Then
			If TypeOf Graph Is DistributionGraph And Not (m_ShadingStyle = DelimiterShadingStyle.None) Then
				Dim theGraph As DistributionGraph = CType(Graph, DistributionGraph)

				If theGraph.DistributionDisplayFormat_Resolved <> DistributionDisplayFormat.CumulativeAscending And _
				   theGraph.DistributionDisplayFormat_Resolved <> DistributionDisplayFormat.CumulativeDescending Then
					Dim shadingColor As System.Drawing.Color = System.Drawing.Color.FromArgb(128, Graph.PlotArea.Color)

					If m_ShadingStyle = DelimiterShadingStyle.OutsideDelimiters Then
						Dim excludedRect As Rectangle = Graph.PlotArea.LayoutRectangle
						' Left region runs from the plot's left edge to 2 px before the left
						' delimiter. It is hatched from the left, while the right region is
						' hatched from the right so the two mirror each other.
						excludedRect.Width = LeftDelimiter.LayoutX - excludedRect.Left - 2
						ShadeRectangle(g, excludedRect, False)

						excludedRect = Graph.PlotArea.LayoutRectangle
						excludedRect.X = RightDelimiter.LayoutX + 2
						excludedRect.Width = Graph.PlotArea.LayoutRectangle.Right - excludedRect.X
						ShadeRectangle(g, excludedRect, True)
					Else
						Dim includedRect As Rectangle = Graph.PlotArea.LayoutRectangle
						' +2 here because otherwise you end up with dark stripes along delimiter edges
						includedRect.X = LeftDelimiter.LayoutX + 2
						' Ends 1 px before the right delimiter. For delimiters at 100 and 200, the
						' region has X 102 and width 97.
						includedRect.Width = RightDelimiter.LayoutX - 1 - includedRect.X

						ShadeRectangle(g, includedRect, False)
					End If
				End If
			End If
		End If
	End Sub

	Private Sub ShadeRectangle(ByVal g As System.Drawing.Graphics, ByVal destRect As System.Drawing.Rectangle, ByVal p_AnchorOnRight As Boolean)
		' Alpha 128 lets the hatch lines blend with the content beneath.
		Using shadingPen As New System.Drawing.Pen(System.Drawing.Color.FromArgb(128, Graph.PlotArea.Color))
			Dim increment As Integer = 6
			Dim shadePoint1X As Integer
			Dim shadePoint1Y As Integer
			Dim shadePoint2X As Integer
			Dim shadePoint2Y As Integer

			' Regions under 6 px in either dimension are skipped, and so are negative sizes
			' produced when a delimiter lies outside the plot.
			If destRect.Width < increment Or destRect.Height < increment Then Exit Sub

			' Each step moves both endpoints the same distance i around the rectangle's edges,
			' which gives parallel 45-degree lines. For a 20x10 rectangle at 0,0 anchored left,
			' i=12 draws from (12,10) to (2,0).
			For i As Integer = increment To destRect.Width + destRect.Height Step increment
				If p_AnchorOnRight Then
					If i < destRect.Width Then
						shadePoint1X = destRect.Right - i
						shadePoint1Y = destRect.Bottom
					Else
						shadePoint1X = destRect.Left
						shadePoint1Y = destRect.Bottom - (i - destRect.Width)
					End If

					If i < destRect.Height Then
						shadePoint2X = destRect.Right
						shadePoint2Y = destRect.Bottom - i
					Else
						shadePoint2X = destRect.Right - (i - destRect.Height)
						shadePoint2Y = destRect.Top
					End If
				Else
					If i < destRect.Width Then
						shadePoint1X = destRect.Left + i
						shadePoint1Y = destRect.Bottom
					Else
						shadePoint1X = destRect.Right
						shadePoint1Y = destRect.Bottom - (i - destRect.Width)
					End If

					If i < destRect.Height Then
						shadePoint2X = destRect.Left
						shadePoint2Y = destRect.Bottom - i
					Else
						shadePoint2X = destRect.Left + (i - destRect.Height)
						shadePoint2Y = destRect.Top
					End If
				End If

				g.DrawLine(shadingPen, shadePoint1X, shadePoint1Y, shadePoint2X, shadePoint2Y)
			Next

		End Using
	End Sub

#End Region

#Region " Appearance Helper Functions "

	Friend Function CreateLinePen() As System.Drawing.Pen
		' A new pen is returned on every call, using the effective Color, and the caller is
		' responsible for disposing it.
		Return New System.Drawing.Pen(Color)
	End Function

	Friend Function CreateFillBrush() As System.Drawing.Brush
		Return New System.Drawing.SolidBrush(Color)
	End Function

#End Region

	Friend Overrides Sub AddContextMenuItems(ByVal theMenu As ContextMenuItem)
		' The menu item opens the options dialog on this collection's tab.
		theMenu.AddMenuItem(Graph, "DelimiterOptions", AddressOf Command_DelimiterOptions)
	End Sub

	Private Sub Command_DelimiterOptions(ByVal sourceMenuItem As ContextMenuItem)
		Graph.ShowOptionsDialogInContext(Me)
	End Sub

End Class
