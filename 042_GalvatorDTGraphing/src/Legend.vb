Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Layout
Imports Galvator.DT.Graphing.Dialog

''' <summary>
''' Base class for all legend types
''' </summary>
''' <remarks>
''' <para>
'''The graph provides legends for display of symbology,
'''gradients and classifications in line with the graph drawing area.
'''If any elements in a graph show <i>optional</i> reference data, a legend
'''may be placed next to the graph to describe the graphical symbols.
'''</para>
''' </remarks>
''' <seealso cref="StandardLegend">StandardLegend Class</seealso>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public MustInherit Class Legend
	Implements IDisposable
	Implements IFormatGraphLayoutText

	Private Const BORDER_SIZE As Integer = 8

	Private m_Disposed As Boolean
	Private m_Graph As Graph

	Private m_InfoPanelViews As Collection

	'highly standardized

	Private m_Visible As Boolean
	Private m_Position As LegendPosition
	Private m_FormattingIsAutomatic As Boolean
	Private m_Color As System.Drawing.Color
	Private m_MainFont As GraphFont
	Private m_DetailFont As GraphFont

	'transient state

	Private m_ResolvedPosition As LegendPosition

	Private WithEvents m_LayoutRegion As LayoutRegion

	Private m_InfoPanelEnabled As Boolean
	Private m_InfoPanelDirtyState As InfoPanelDirtyState
	Private m_InfoPanelWidth As Integer

	Private m_InfoPanelActiveView As InfoPanelView
	Private m_InfoPanelDeferredView As String
	Private m_InfoPanelPreservedView As String

	Friend MustOverride Function BeginLayout(ByVal g As System.Drawing.Graphics, ByVal p_AvailableSize As Size, ByRef p_RequestedSize As Size, ByRef p_Position As LegendPosition) As Boolean
	Friend MustOverride Sub PerformInternalLayout(ByVal g As System.Drawing.Graphics, ByVal p_LayoutRegion As LayoutRegion)
	Friend MustOverride Sub DrawLegend(ByVal g As System.Drawing.Graphics)

	''' <summary>
	''' m_Graph and m_InfoPanelViews must be assigned before InitializeStandardProperties,
	''' because a stored view name is applied through the InfoPanelActiveView setter, which
	''' looks up views and calls m_Graph.AddDirt.
	''' </summary>
	Friend Sub New(ByVal p_Graph As Graph, ByVal p_InfoPanelViews As Collection, ByRef gr As GraphReader)
		m_Graph = p_Graph

		m_InfoPanelEnabled = False
		m_InfoPanelViews = p_InfoPanelViews

		'If the profile doesn't contain our offset
		'then we don't want to read information for it.
		If gr IsNot Nothing Then
			If gr.SeekOffset(OffsetTableItem.Legend) = False Then
				' gr is ByRef, so the caller's reader variable is also cleared when the
				' profile has no legend block.
				gr = Nothing
			End If
		End If

		'note: we don't call GC.SuppressFinalize here as we're a partial
		'implementation of a disposable class (see implementation in Graph.vb)
		InitializeStandardProperties(gr, False)
		InitializeLayoutRegions()
	End Sub

	Friend Overridable Sub Serialize(ByVal gw As GraphWriter)
		gw.WriteCurrentOffset(OffsetTableItem.Legend)

		SerializeStandardProperties(gw)
	End Sub

	Friend Overridable Sub RestoreDefaults()
		InitializeStandardProperties(Nothing, True)
	End Sub

#Region "IDisposable implementation"

	'note: we don't implement a finalizer as we will be disposed of by our parent graph object.

	Friend Sub Dispose() Implements IDisposable.Dispose
		' Repeated calls are ignored.
		If m_Disposed = True Then Exit Sub

		DisposeManagedResources()
		DisposeUnmanagedResources()

		m_Disposed = True
		GC.SuppressFinalize(Me)
	End Sub

	Friend Sub CheckDisposed()
		If m_Disposed Then
			Throw New System.ObjectDisposedException(Me.GetType.Name)
		End If
	End Sub

	Friend Sub DisposeManagedResources()
	End Sub

	Friend Sub DisposeUnmanagedResources()
		' Errors are ignored so a failure disposing one font does not stop the other from
		' being disposed.
		On Error Resume Next
		If m_MainFont IsNot Nothing Then
			m_MainFont.Dispose()
			m_MainFont = Nothing
		End If

		If m_DetailFont IsNot Nothing Then
			m_DetailFont.Dispose()
			m_DetailFont = Nothing
		End If
		On Error GoTo 0
	End Sub

#End Region

	Public ReadOnly Property Graph() As Graph
		Get
			Return m_Graph
		End Get
	End Property

#Region "Standard properties of the legend"

	Private Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_RestoreDefaultsOperation As Boolean)
		' When defaults are restored while the info panel is enabled, visibility is left as it
		' is, because a custom info panel view keeps the legend hidden and resetting it would
		' show the legend on top of that view.
		If (m_InfoPanelEnabled And p_RestoreDefaultsOperation) = False Then
			Me.m_Visible = True
		End If
		Me.m_Position = LegendPosition.Automatic
		Me.m_FormattingIsAutomatic = True
		Me.m_Color = System.Drawing.Color.Empty
		If Me.m_MainFont IsNot Nothing Then Me.m_MainFont.Dispose()
		Me.m_MainFont = New GraphFont(8.25)
		If Me.m_DetailFont IsNot Nothing Then Me.m_DetailFont.Dispose()
		Me.m_DetailFont = New GraphFont(6.75)

		If gr IsNot Nothing Then

			Dim startMarker As Integer
			startMarker = gr.ReadBlockOffset(False)

			' Serialize writes 1 for visible and 2 for hidden; 0 and any unknown value are
			' read as visible.
			Select Case gr.ReadByte()
				Case 0
					Me.m_Visible = True
				Case 1
					Me.m_Visible = True
				Case 2
					Me.m_Visible = False
				Case Else
					Me.m_Visible = True
			End Select

			Me.m_Position = CType(gr.ReadByte(), LegendPosition)
			Me.m_FormattingIsAutomatic = gr.ReadBoolean()
			If Me.m_FormattingIsAutomatic = False Then
				Me.m_Color = gr.ReadColor
				Me.m_MainFont.CustomFont = gr.ReadFont()
				Me.m_DetailFont.CustomFont = gr.ReadFont()
			End If

			' Only profiles of version 1012 or later carry the info panel view name; older
			' ones keep the defaults set above.
			If gr.Version >= 1012 Then
				Dim ipView As String
				ipView = gr.ReadString
				Me.InfoPanelActiveView = ipView
			End If

			' Skips any bytes left in the block so the next block's offset stays correct even
			' if a writer added fields.
			gr.AdvanceToBlockEnd(startMarker)

		End If

	End Sub

	Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
		Dim blkHdrOffset As Integer

		blkHdrOffset = gw.ReserveBlockMarker(False)
		If Me.m_Visible Then
			gw.Write(CType(1, Byte))
		Else
			gw.Write(CType(2, Byte))
		End If
		gw.Write(CType(Me.m_Position, Byte))
		gw.Write(Me.m_FormattingIsAutomatic)
		If Me.m_FormattingIsAutomatic = False Then
			gw.Write(Me.m_Color)
			gw.Write(Me.m_MainFont.CustomFont)
			gw.Write(Me.m_DetailFont.CustomFont)
		End If

		' This is always written, but InitializeStandardProperties reads it back only when the
		' reader's version is at least 1012.
		gw.Write(InfoPanelActiveView)

		gw.SetBlockMarker(blkHdrOffset, False)
	End Sub

	''' <summary>
	''' Shows or hides the Legend display in the Graph.
	''' </summary>
	Public Property Visible() As Boolean
		Get
			Visible = Me.m_Visible
		End Get
		Set(ByVal Value As Boolean)
			If Value <> Me.m_Visible Then
				Me.m_Visible = Value
				' Visibility changes which space the plot gets, so a recalculation is
				' requested rather than only a layout.
				Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	''' <summary>
	''' Sets the location of the Legend
	''' </summary>
	Public Property Position() As LegendPosition
		Get
			Return Me.m_Position
		End Get
		Set(ByVal Value As LegendPosition)
			If Value <> Me.m_Position Then
				Me.m_Position = Value
				Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	''' <summary>
	''' Determines whether the font, color of text are chosen automatically
	''' </summary>
	Public Property FormattingIsAutomatic() As Boolean
		Get
			Return m_FormattingIsAutomatic
		End Get
		Set(ByVal Value As Boolean)
			If Value <> Me.m_FormattingIsAutomatic Then
				Me.m_FormattingIsAutomatic = Value

				' Switching automatic formatting either way discards the custom color and
				' fonts, so turning it off starts from the defaults.
				Me.m_Color = System.Drawing.Color.Empty
				Me.m_MainFont.CustomFont = Nothing
				Me.m_DetailFont.CustomFont = Nothing

				Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	''' <summary>
	''' The color the legend text takes while formatting is automatic: the graph's foreground color.
	''' </summary>
	Public ReadOnly Property AutomaticColor() As System.Drawing.Color
		Get
			Return Graph.ForegroundColor
		End Get
	End Property

	''' <summary>
	''' Sets the color of generic (non-specific) text in the legend. Note: If an image is used for 
	''' part of the legend, the appearance is unrelated to the color of other text elements in the legend.
	''' </summary>
	''' <remarks>This value is ignored unless FormattingIsAutomatic is set to False.</remarks>
	Public Property Color() As System.Drawing.Color
		Get
			' An empty color falls back to the graph's foreground color.
			If Me.m_Color.IsEmpty Then
				Return Graph.ForegroundColor
			End If

			Return m_Color
		End Get
		Set(ByVal Value As System.Drawing.Color)
			If Value.IsEmpty = False Then Me.m_FormattingIsAutomatic = False

			If Not Value.Equals(Me.m_Color) Then
				Me.m_Color = Value
				Me.Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	''' <summary>
	''' Sets the font of primary (non-detail) text in the legend
	''' </summary>
	''' <remarks>This value is ignored unless FormattingIsAutomatic is set to False.</remarks>
	Public Property MainFont() As System.Drawing.Font
		Get
			' The base size is refreshed on every read because subclasses may override
			' DefaultMainFontSize, which replaces the 8.25 set at construction.
			m_MainFont.BaseAutomaticSize = DefaultMainFontSize()
			Return Me.m_MainFont.EffectiveFont(m_Graph, Double.PositiveInfinity)
		End Get
		Set(ByVal Value As System.Drawing.Font)
			If Value IsNot Nothing Then Me.m_FormattingIsAutomatic = False

			m_MainFont.CustomFont = Value
			Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
		End Set
	End Property

	Friend Overridable Function DefaultMainFontSize() As Double
		Return 6.75
	End Function

	''' <summary>
	''' Sets the font of detail text in the legend
	''' </summary>
	''' <remarks>This value is ignored unless FormattingIsAutomatic is set to False.</remarks>
	Public Property DetailFont() As System.Drawing.Font
		Get
			Return Me.m_DetailFont.EffectiveFont(m_Graph, Double.PositiveInfinity)
		End Get
		Set(ByVal Value As System.Drawing.Font)
			If Value IsNot Nothing Then Me.m_FormattingIsAutomatic = False

			m_DetailFont.CustomFont = Value
			Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
		End Set
	End Property

	''' <summary>
	''' Sets or gets the table definition of the legend
	''' </summary>
	Public Overridable Property TableDefinitionString() As String
		Get
			Return ""
		End Get
		Set(ByVal value As String)
			'We should never get here	!
		End Set
	End Property
#End Region


#Region "Access to standard legends in the format they're implemented"

	''' <summary>
	''' Gets or sets a value that indicates whether the standard info panel is enabled.
	''' </summary>
	''' <value>True if the standard info panel feature is enabled; False otherwise.</value>
	''' <remarks>The standard info panel is special appearance of legend or statistic table 
	''' that supports extended interactivity features. If the Graph has the info panel enabled, 
	''' the user may reposition the legend by dragging it to any corner or side of the graph; the 
	''' legend is set to show as much data as is possible at the given resolution.</remarks>
	Public Property InfoPanelEnabled() As Boolean
		Get
			Return m_InfoPanelEnabled
		End Get
		Set(ByVal value As Boolean)
			m_InfoPanelEnabled = value
		End Set
	End Property

	''' <summary>
	''' The current display width of the info panel (if any)
	''' </summary>
	Public ReadOnly Property InfoPanelWidth() As Integer
		Get
			Return m_InfoPanelWidth
		End Get
	End Property

	''' <summary>
	''' Retrieves the number of info panel views
	''' </summary>
	Public ReadOnly Property InfoPanelViewCount() As Integer
		Get
			If m_InfoPanelViews Is Nothing Then Return 0
			Return m_InfoPanelViews.Count
		End Get
	End Property

	''' <summary>
	''' Retrieves a panel view from the list of available views
	''' </summary>
	''' <value>A zero-based index into the collection of views.</value>
	Default Public ReadOnly Property InfoPanelView(ByVal p_Index As Integer) As InfoPanelView
		Get
			' The index is zero-based, but the VB Collection is one-based.
			p_Index += 1
			If p_Index < 1 Or p_Index > m_InfoPanelViews.Count Then Throw New ArgumentOutOfRangeException("Index")
			Return CType(m_InfoPanelViews.Item(p_Index), InfoPanelView)
		End Get
	End Property

	''' <summary>
	''' Retrieves a panel view from the list of available views
	''' </summary>
	''' <value>A string containing the internal name of the info panel view.</value>
	Default Public ReadOnly Property InfoPanelView(ByVal p_InternalName As String) As InfoPanelView
		Get
			Return CType(m_InfoPanelViews.Item(p_InternalName), InfoPanelView)
		End Get
	End Property

	''' <summary>
	''' Marks one or more portions of the info panel as dirty; this will cause those portions to update when the graph is subsequently refreshed.
	''' </summary>
	''' <remarks>Do not call this method unless you are writing support for a new kind of info panel view.</remarks>
	Friend Sub AddInfoPanelDirt(ByVal newDirt As InfoPanelDirtyState)
		' Flags accumulate until HostControlUpdate clears them.
		m_InfoPanelDirtyState = m_InfoPanelDirtyState Or newDirt
	End Sub

	''' <summary>
	''' Returns a reference to the currently-active info panel view (if any)
	''' </summary>
	Friend ReadOnly Property InfoPanelActiveViewObject() As InfoPanelView
		Get
			Return m_InfoPanelActiveView
		End Get
	End Property

	''' <summary>
	''' Sets the info panel type to a specified view.
	''' </summary>
	''' <value>A string containing: for the default legend, "Legend", for the stats legend, "StatsLegend", "None" to hide the panel, or an internal name for a custom info panel view.</value>
	Public Property InfoPanelActiveView() As String
		Get
			If m_InfoPanelActiveView IsNot Nothing Then Return m_InfoPanelActiveView.InternalName

			If m_Visible = False Then Return "None"

			If TypeOf Me Is StandardLegend Then
				With CType(Me, StandardLegend)
					If .DisplayStatisticsTable Then Return "StatsLegend"
				End With
			End If

			Return "Legend"

		End Get
		Set(ByVal Value As String)
			Select Case Value
				Case "None", ""
					Visible = False
					m_InfoPanelActiveView = Nothing
				Case "Legend"
					Visible = True
					m_InfoPanelActiveView = Nothing
					If TypeOf Me Is StandardLegend Then CType(Me, StandardLegend).DisplayStatisticsTable = False
				Case "StatsLegend"
					Visible = True
					m_InfoPanelActiveView = Nothing
					If TypeOf Me Is StandardLegend Then CType(Me, StandardLegend).DisplayStatisticsTable = True
				' A name that is not found, or a view that is not enabled, falls through to
				' the first enabled view in collection order. If none is enabled, the current
				' selection is kept.
				Case Else
					Dim v, f As InfoPanelView
					On Error Resume Next
					v = CType(m_InfoPanelViews.Item(Value), InfoPanelView)
					If Err.Number <> Nothing Then v = Nothing
					On Error GoTo 0
					If v IsNot Nothing Then
						If v.GetEnabledState = False Then
							v = Nothing
							' The requested name is remembered so Calculate can activate it
							' once the view reports itself enabled.
							m_InfoPanelDeferredView = Value
						End If
					End If
					If v Is Nothing Then
						'move on to options down the line...
						For Each f In m_InfoPanelViews
							If f.GetEnabledState Then
								v = f
								Exit For
							End If
						Next
					End If
					If v IsNot Nothing Then
						If v.GetEnabledState Then
							m_InfoPanelActiveView = v
							' While a custom view is active the legend itself is hidden; the
							' getter still reports the view's name, because it checks the
							' active view before visibility.
							Visible = False
						End If
					End If
			End Select

			' All dirt is added even when the value did not change.
			m_Graph.AddDirt(DirtyState.All, InfoPanelDirtyState.All)
		End Set
	End Property

	''' <summary>
	''' Create a context menu that allows users to select their info panel type
	''' </summary>
	''' <remarks>If the info panel is disabled, this function returns nothing (null)</remarks>
	Public Function InfoPanelGetSelectViewMenu() As ContextMenuItem

		Dim activeView As String
		Dim thisView As InfoPanelView
		Dim s As ContextMenuItem
		Dim statsView As Boolean

		If m_InfoPanelEnabled = False Then
			Return Nothing
		Else
			activeView = Me.InfoPanelActiveView

			' The statistics entry is offered only when a StandardLegend supports the
			' statistics table.
			statsView = (TypeOf Me Is StandardLegend) AndAlso (CType(Me, StandardLegend).SupportsStatisticsTable)

			s = New ContextMenuItem(m_Graph, True, "RootMenu")

			s.AddMenuItem(m_Graph, "InfoPanelSelectView_Legend", AddressOf Command_InfoPanelSelectView, activeView = "Legend", True, "Legend")

			If statsView Then
				s.AddMenuItem(m_Graph, "InfoPanelSelectView_StatsLegend", AddressOf Command_InfoPanelSelectView, activeView = "StatsLegend", True, "StatsLegend")
			End If

			s.AddDivider(m_Graph)

			For Each thisView In m_InfoPanelViews
				If thisView.GetEnabledState Then
					' The view's internal name is both the menu item's associated object and
					' the value that Command_InfoPanelSelectView passes back to the setter.
					s.AddMenuItem(m_Graph, "InfoPanelSelectView_" & thisView.InternalName, AddressOf Command_InfoPanelSelectView, activeView = thisView.InternalName, True, thisView.InternalName)
				End If
			Next

			s.AddDivider(m_Graph)

			s.AddMenuItem(m_Graph, "InfoPanelSelectView_None", AddressOf Command_InfoPanelSelectView, activeView = "None", True, "None")

			Return s
		End If

	End Function

	Private Sub Command_InfoPanelSelectView(ByVal p_MenuItem As ContextMenuItem)
		Me.InfoPanelActiveView = CType(p_MenuItem.AssociatedObject, String)
	End Sub

	Public Function HostControlUpdate(ByVal p_InfoPanelWidth As Integer) As Boolean
		Dim currentViewNeedsFullRefresh As Boolean

		' Exit Function returns False, meaning no refresh is needed.
		If m_InfoPanelEnabled = False Then Exit Function
		If m_InfoPanelViews Is Nothing Then Exit Function

		m_InfoPanelWidth = p_InfoPanelWidth

		'bring ALL of our info panel views up to date.
		For Each f As InfoPanelView In m_InfoPanelViews
			' Every view is updated with the same accumulated dirt, not only the active one,
			' so the dirt can be cleared once after the loop.
			Dim fNeedsUpdate As Boolean = (f.HostControlUpdate(m_InfoPanelDirtyState) <> InfoPanelRequiredUpdates.None)
			If f Is m_InfoPanelActiveView Then
				' Only the active view's result is returned; with no active custom view the
				' result is False.
				currentViewNeedsFullRefresh = fNeedsUpdate
			End If
		Next

		m_InfoPanelDirtyState = InfoPanelDirtyState.None

		Return currentViewNeedsFullRefresh
	End Function

	Friend Function AdjustForAuxilaryImage(Optional ByRef p_RecommendedAdditionalWidth As Integer = Nothing) As Boolean
		p_RecommendedAdditionalWidth = 0
		If m_InfoPanelEnabled = False Then Return False
		If m_InfoPanelActiveView Is Nothing Then Return False

		' A custom view is swapped for the statistics legend, and its name is kept for
		' UndoAdjustmentForAuxilaryImage. The suggested extra width is the last width passed
		' to HostControlUpdate.
		m_InfoPanelPreservedView = InfoPanelActiveView
		InfoPanelActiveView = "StatsLegend"
		p_RecommendedAdditionalWidth = m_InfoPanelWidth

		Return True
	End Function

	Friend Sub UndoAdjustmentForAuxilaryImage()
		' The preserved name is not cleared, so call this only after AdjustForAuxilaryImage
		' returned True. A Nothing name compares equal to "" in the setter and hides the
		' legend.
		InfoPanelActiveView = m_InfoPanelPreservedView
	End Sub

	Friend Overridable Sub ResetCalculationState()
	End Sub

	Friend Overridable Sub Calculate()
		'The info panel view selector uses deferred initialization to avoid having
		'to scan the entire grid until the next calculation cycle. If that's what's going
		'on, resolve it now.
		If m_InfoPanelDeferredView = "" Then Exit Sub

		Dim v As InfoPanelView
		On Error Resume Next
		v = CType(m_InfoPanelViews.Item(m_InfoPanelDeferredView), InfoPanelView)
		If Err.Number <> Nothing Then v = Nothing
		On Error GoTo 0
		If v IsNot Nothing Then
			If v.GetEnabledState() Then
				m_InfoPanelActiveView = v
				m_InfoPanelDeferredView = ""
				Visible = False
			End If
		End If
	End Sub

	Friend ReadOnly Property LayoutRegion() As LayoutRegion
		Get
			Return m_LayoutRegion
		End Get
	End Property

	''' <summary>
	''' The current screen bounds of the legend
	''' </summary>
	''' <remarks>This should be queried AFTER the graph is drawn.</remarks>
	Public ReadOnly Property LayoutRectangle() As System.Drawing.Rectangle
		Get
			' Before the legend is laid out, this returns whatever bounds the region currently
			' holds.
			Return m_LayoutRegion.Bounds
		End Get
	End Property

	Public Sub LayoutRectangleCOM(ByRef p_Left As Integer, ByRef p_Top As Integer, ByRef p_Width As Integer, ByRef p_Height As Integer)
		With Me.LayoutRectangle
			p_Left = .X
			p_Top = .Y
			p_Width = .Width
			p_Height = .Height
		End With
	End Sub

	Private Sub InitializeLayoutRegions()
		m_LayoutRegion = New LayoutRegion
	End Sub

	Friend Overridable Sub ResetLayoutState()
		m_LayoutRegion.ResetLayout()

		' Right is the resolved position until PerformInitialLayout runs.
		m_ResolvedPosition = LegendPosition.Right
	End Sub

	''' <summary>
	''' Perform the initial layout calculation for the legend
	''' </summary>
	''' <param name="p_sourceRect">The layout rectangle of the graph before the legend was layed out. This rectangle is modified to exclude the portion of the rectangle that was "borrowed" for the legend.</param>
	Friend Function PerformInitialLayout(ByVal g As System.Drawing.Graphics, ByRef p_sourceRect As Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean

		' This returns True on every non-throwing path, including hidden and thumbnail cases.
		If m_Visible = False Or p_ThumbnailMode Then Return True

		Dim requestedSize As Size

		m_MainFont.BaseAutomaticSize = DefaultMainFontSize()

		' The border is taken off both dimensions. For example, a 400 x 300 source gives 392 x
		' 292.
		Dim availableSize As New Size((p_sourceRect.Width - BORDER_SIZE), (p_sourceRect.Height - BORDER_SIZE))

		' The resolved position is reset to the configured one on each layout. BeginLayout
		' must replace Automatic with Right or Bottom.
		m_ResolvedPosition = m_Position

		If BeginLayout(g, availableSize, requestedSize, m_ResolvedPosition) = False Then Return True

		If m_ResolvedPosition = LegendPosition.Automatic Then
			Throw New System.InvalidOperationException("The automatic legend position was not resolved.")
		End If

		Select Case m_ResolvedPosition
			Case LegendPosition.Right
				' A legend wider than 65% of the available width is not placed, and the layout
				' region is left untouched. For example, with an available width of 392 the
				' limit is 254.8, so a requested width of 255 is dropped.
				If requestedSize.Width > (0.65 * availableSize.Width) Then
					Return True
				End If
			Case LegendPosition.Bottom
				If (requestedSize.Height > (0.65 * availableSize.Height)) Then
					Return True
				End If
			Case Else
				Throw New ArgumentOutOfRangeException("Position", Me.Position, Nothing)
		End Select

		Select Case m_ResolvedPosition
			Case LegendPosition.Right

				'we "borrow" from the source rectangle to position ourselves.
				m_LayoutRegion.LayoutFromSource(p_sourceRect, requestedSize.Width + BORDER_SIZE, RectangleSupport.RectangleSide.Right)

				'adjust for border and maximum size.
				Dim t1 As Rectangle = m_LayoutRegion.Bounds
				t1.X += BORDER_SIZE
				t1.Width -= BORDER_SIZE
				' The height is capped so a tall legend cannot exceed the space left after the
				' border.
				t1.Height = System.Math.Min(requestedSize.Height, availableSize.Height)
				m_LayoutRegion.Bounds = t1

			Case LegendPosition.Bottom

				'we "borrow" from the source rectangle to position ourselves.
				m_LayoutRegion.LayoutFromSource(p_sourceRect, requestedSize.Height + BORDER_SIZE, RectangleSupport.RectangleSide.Bottom)

				'adjust for border and maximum size.
				Dim t1 As Rectangle = m_LayoutRegion.Bounds
				t1.Width = System.Math.Min(requestedSize.Width, availableSize.Width)
				t1.Y += BORDER_SIZE
				t1.Height -= BORDER_SIZE
				m_LayoutRegion.Bounds = t1

			Case Else
				'this should be impossible to reach.
				Throw New ArgumentOutOfRangeException("Position", m_Position, Nothing)
		End Select

		Return True
	End Function

	''' <summary>
	''' Perform the final layout calculation AFTER the graph is drawn.
	''' </summary>
	''' <param name="plotAreaRect">The final rectangle to be occupied by the graph (or the last layout rectangle for a non-plot collection)</param>
	Friend Sub PerformFinalLayout(ByVal g As System.Drawing.Graphics, ByVal plotAreaRect As Rectangle, ByVal p_ThumbnailMode As Boolean)

		If m_LayoutRegion.Visible = False Then Exit Sub
		If p_ThumbnailMode Then Exit Sub

		Select Case m_ResolvedPosition
			Case LegendPosition.Right
				'use the top of the title as the top of our bounding box, and bottom of
				'the graph as the bottom. Use our x coordinate.
				Dim workRect As Rectangle

				workRect = plotAreaRect
				' A title bottom of 0 is taken to mean no title was laid out, so the
				' borderless top is used instead.
				If Me.Graph.Title.LayoutRect.Bottom > 0 Then
					workRect.Y = Me.Graph.Title.LayoutRect.Bottom
				Else
					workRect.Y = Me.Graph.BorderlessLayoutRect.Top
				End If
				workRect.Height = Me.Graph.BorderlessLayoutRect.Bottom - workRect.Y
				m_LayoutRegion.AlignToRectangle(plotAreaRect, RectangleSupport.RectangleSide.Right, workRect)

			Case LegendPosition.Bottom
				'align to our calculated position.
				m_LayoutRegion.AlignToRectangle(plotAreaRect, RectangleSupport.RectangleSide.Top, plotAreaRect)

			Case Else

				Throw New ArgumentOutOfRangeException("Position", m_Position, Nothing)

		End Select

		' Registration comes after alignment so interaction uses the final bounds.
		m_LayoutRegion.RegisterForInteractivity(Me.Graph, ControlCursor.DefaultCursor)
		PerformInternalLayout(g, m_LayoutRegion)
	End Sub

	''' <summary>
	''' Draw the legend in the area specified in the initial layout.
	''' </summary>
	Friend Sub Draw(ByVal g As System.Drawing.Graphics)

		If m_LayoutRegion.Visible = False Then Exit Sub

		If Me.Graph.DebugLayout Then
			m_LayoutRegion.FillBoundsRectangle(g, System.Drawing.Color.Orange)
		End If

		DrawLegend(g)
	End Sub

	Private Sub m_LayoutRegion_DisplayContextMenu(ByVal sender As Object, ByVal ea As Layout.DisplayContextMenuEventArgs) Handles m_LayoutRegion.DisplayContextMenu
		ea.Menu.AddMenuItem(Me.Graph, "LegendOptions", AddressOf Command_LegendOptions)
	End Sub

	Private Sub Command_LegendOptions(ByVal sourceMenuItem As ContextMenuItem)
		Me.Graph.ShowOptionsDialogInContext(Me)
	End Sub

#End Region

#Region "Standard legend type has no support for extra options (but may be overridden)"

	Friend Overridable Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)
		theDialog.AddDialogTab(Me.Graph.GetString("OptionsDialog_TabName_Legend"), New LegendOptionsControlSimple(Me))
	End Sub

#End Region

	Private Function IFormatGraphLayoutText_GetFormattedTextColor(ByVal whichLayoutRegion As TextLayoutRegion) As System.Drawing.Color Implements IFormatGraphLayoutText.GetFormattedTextColor
		Return Me.Color
	End Function

	Private Function IFormatGraphLayoutText_GetFormattedTextFont(ByVal whichLayoutRegion As TextLayoutRegion) As System.Drawing.Font Implements IFormatGraphLayoutText.GetFormattedTextFont
		Return Me.MainFont
	End Function
End Class
