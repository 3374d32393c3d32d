Option Strict On
Option Explicit On 

Imports System.Drawing
Imports System.Runtime.InteropServices

'''----------------------------------------------------------------------------------------------------------
''' <Summary>
''' Represents a collection of MarkerDefinition objects.
''' </Summary>
''' <remarks>
''' </remarks>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class MarkerCollection
	Inherits System.Collections.CollectionBase
	Implements IDisposable

#Region "Constants"
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The maximum number of markers that is supported by this collection.
	''' </Summary>
	''' <remarks>
	''' This was originally defined as the limit of the color table supported by the LTY graph type, which in
	''' turn was constrained by the file format support for the associated GraphType structure.
	''' Although the limit can be in principle increased at this point, the only rationale for doing so is to 
	''' support very flexible user-defined markers. It isn't otherwise clear that such a capability would lead
	''' to clearer graphs.
	''' 
	''' 3/09 - On further pondering, we've decided that it would be a good idea to implement the engine-level
	'''		data binding support. Some initial explorations have suggested that a pretty nice job can be done of
	'''		applying this not just to standard curves like straight-line trends, but to more complex 
	'''		user-defined curves like MarkerHighlightCurve.
	'''		Markers are defined on a per-curve basis, so there's an issue in terms of associating markers with
	'''		bound data series. One somewhat arbitrary but reasonably simple possibility is to associate markers
	'''		based on a "lowest curve index > marker's curve index" basis. This will generally tend to place markers
	'''		adjacent to a curve which is "fed" by a data source.
	'''		Anyway, as part of implementing this behavior, we've decided it makes sense to consolidate many of the
	'''		marker display controls. This means that it doesn't make sense anymore to restrict the max # of
	'''		markers; on the other hand we don't want to allow more markers than total curves, since then basic
	'''		design issues would start to get really complicated if there were more markers than curves graphed.
	'''		So we've doubled the existing limit on the number of possible markers.
	''' </remarks>
	Private Const MAX_NUM_MARKER_DEFINITIONS As Integer = 255
#End Region

#Region "State Variables"
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Indicates that this instance has been disposed.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_Disposed As Boolean = False

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The Graph object with which this markercollection is associated.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_Graph As Graph

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Indicates if the markers collection will be displayed if any of its markers are on (and visible).
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_Visible As Boolean

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The number of curves that will be processed in generating markers. If there are more curves than this, 
	''' then markers may not be generated for the extra curves (for example, a highlight marker will simply not
	''' take into account curves greater than this). If there aren't this many curves, no attempt will be made
	''' to generate that many curves. 
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_NumMarkedCurves As Integer

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Indicates if cosmetic parameters for the marker collection will be chosen automatically.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_FormattingIsAutomatic As Boolean

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Background color of markers, only used if m_FormattingIsAutomatic = False.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_BackgroundColor As System.Drawing.Color

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Text color of markers, only used if m_FormattingIsAutomatic = False.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_TextColor As System.Drawing.Color

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Font for markers, only used if m_FormattingIsAutomatic = False.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_Font As GraphFont

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Display items associated with the currently defined markers.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_DisplayItems As Collection

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Indicates if this instance has been initialized with a serialization string.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_HasSerializationString As Boolean

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Serialization string representing the enabled status and parameterization of all of the markers when
	''' this object was constructed by restoring a saved state from a serialization string. Because the list
	''' of available markers can conceivably change between different builds of this assembly, the definition
	''' of a marker cannot be based on an index or the like in the list of marker definitions, but instead
	''' must be matched to the definition by its internal name.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private m_OriginalListSerializationString As String
#End Region

#Region "Construction"
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Marker collections are associated with a graph, and can only be constructed by the Graph instance.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
		MyBase.New()

		m_Graph = p_Graph

		' If the file has no markers block, the reader is dropped so the standard properties
		' and the definition string below both fall back to defaults instead of reading from
		' the wrong position.
		If (Not gr Is Nothing) AndAlso (Not gr.SeekOffset(OffsetTableItem.Markers)) Then
			gr = Nothing
		End If
		' Order matters: the standard-properties block comes before the definition string,
		' matching the write order in Serialize.
		InitializeStandardProperties(gr)
		DeserializeDefinitionCollection(gr)
	End Sub

	Friend Overridable Sub Serialize(ByVal gw As GraphWriter)
		gw.WriteCurrentOffset(OffsetTableItem.Markers)

		' Keep this order in step with the constructor, which reads the properties block first
		' and then the definition string.
		SerializeStandardProperties(gw)
		SerializeDefinitionCollection(gw)
	End Sub

	Friend Sub RestoreDefaults()

		' A new default GraphFont is created here, so any custom font and colors are dropped
		' along with the visibility and curve-count settings.
		InitializeStandardProperties(Nothing)

		Dim thisMarkerDefinition As MarkerDefinition
		For Each thisMarkerDefinition In Me
			thisMarkerDefinition.RevertToDefaultParameterization()
			' Both the parameters and the enabled state are reset, so every definition writes
			' nothing to the file until it is changed again.
			thisMarkerDefinition.Enabled = thisMarkerDefinition.EnabledByDefault
		Next
	End Sub

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Performs custom dispose actions.
	''' </Summary>
	''' <remarks>
	''' This procedure provides a shared implementation for both Dispose() and the Finalize() methods. The former
	''' is called from user code; the latter from the garbage collector. Methods that touch managed resources 
	''' must only be called from here if called via Dispose(); the garbage collector will handle these resources
	''' in the case of a Finalize() call. Methods that touch unmanaged resources may be called in both Dispose()
	''' and Finalize() calls.
	''' </remarks>
	Friend Sub [Dispose]() Implements IDisposable.Dispose
		' Repeated calls are no-ops, so Dispose may be called more than once.
		If Me.m_Disposed Then Return

		DisposeManagedResources()
		DisposeUnmanagedResources()

		Me.m_Disposed = True
		' Finalization is suppressed only after both cleanup steps have run.
		GC.SuppressFinalize(Me)
	End Sub

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Enures that this instance has not been disposed.
	''' </Summary>
	''' <remarks>
	''' Calls to this instance should verify that it hasn't been disposed before proceeding to access things.
	''' </remarks>
	Friend Sub CheckDisposed()
		If Me.m_Disposed Then
			Throw New ObjectDisposedException(Me.GetType.Name)
		End If
	End Sub

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Releases managed resources associated with this instance.
	''' </Summary>
	''' <remarks>
	''' This function will release any references held by this instance to objects in the managed (.Net) world.
	''' This function should only be called from Dispose().
	''' </remarks>
	Friend Overridable Sub DisposeManagedResources()
		' Any error from disposing the font is ignored, so disposal always reaches the end and
		' the font reference is always cleared.
		On Error Resume Next

		If m_Font IsNot Nothing Then
			m_Font.Dispose()
			m_Font = Nothing
		End If

		On Error GoTo 0
	End Sub

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Releases unmanaged resources associated with this instance.
	''' </Summary>
	''' <remarks>
	''' This function will release any references held by this instance to objects not constructed and managed
	''' by .Net. This function may be called from either Dispose() or Finalize() procedures.
	''' </remarks>
	Friend Overridable Sub DisposeUnmanagedResources()
		' MarkerCollection does not hold references to unmanaged resources.
	End Sub
#End Region

#Region "Graph"
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Indicates the Graph instance with which this markercollection is associated.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public ReadOnly Property Graph() As Graph
		Get
			Return m_Graph
		End Get
	End Property
#End Region

#Region "Property State"
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Reinitializes properties to their default values.
	''' </Summary>
	''' <remarks>
	''' This initialization is shared by normal object construction and restoring serialized state from older
	''' versions.
	''' </remarks>
	Private Sub InitializeStandardProperties(ByVal gr As GraphReader)
		' Defaults are assigned first, so a missing reader leaves a fully initialized instance
		' and a reader only overwrites them.
		m_Visible = True
		m_NumMarkedCurves = 1
		m_FormattingIsAutomatic = True
		m_BackgroundColor = Color.Empty
		m_TextColor = Color.Empty
		If m_Font IsNot Nothing Then m_Font.Dispose()
		m_Font = New GraphFont(6.75)

		If (Not gr Is Nothing) Then
			' The block start is kept so the reader can move to the block end after reading
			' the fields below.
			Dim bos As Integer = gr.ReadBlockOffset(False)

			m_Visible = gr.ReadBoolean
			' The count is stored as a single byte; the NumMarkedCurves setter limits values
			' to 1..255, which fits.
			m_NumMarkedCurves = CInt(gr.ReadByte)
			m_FormattingIsAutomatic = gr.ReadBoolean
			' Colors and font are present in the file only when formatting is not automatic,
			' mirroring SerializeStandardProperties.
			If Not m_FormattingIsAutomatic Then
				m_BackgroundColor = gr.ReadColor
				m_TextColor = gr.ReadColor
				m_Font.CustomFont = gr.ReadFont
			End If

			gr.AdvanceToBlockEnd(bos)
		End If
	End Sub
#End Region

#Region "Property Serialization"
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Write serialization information for the standard properties of this markercollection.
	''' </Summary>
	''' <remarks>
	''' This information specifically does not include definition information for the collection's child
	''' marker definitions, because that needs to follow the regular Marshal format for a collection of objects.
	'''	See SerializeDefinitionCollection.
	''' </remarks>
	Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
		Dim bom As Integer = gw.ReserveBlockMarker(False)

		gw.Write(m_Visible)
		' CByte overflows above 255; the setter's upper bound of MAX_NUM_MARKER_DEFINITIONS
		' (255) keeps this in range.
		gw.Write(CByte(m_NumMarkedCurves))
		gw.Write(m_FormattingIsAutomatic)
		' Overrides are written only for manual formatting; the reader depends on this same
		' condition to know whether they follow.
		If Not m_FormattingIsAutomatic Then
			gw.Write(m_BackgroundColor)
			gw.Write(m_TextColor)
			gw.Write(m_Font.CustomFont)
		End If

		gw.SetBlockMarker(bom, False)
	End Sub
#End Region

#Region "Properties"
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The number of curves (starting at the lowest-index/lowest-ordinate curve) that will be processed when 
	''' adding markers to the graph.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public Property NumMarkedCurves() As Integer
		Get
			Return m_NumMarkedCurves
		End Get
		Set(ByVal Value As Integer)
			' Zero and negative counts are rejected, as is any count above the marker limit,
			' so the count always fits the byte written to the file.
			If Value < 1 Or Value > MAX_NUM_MARKER_DEFINITIONS Then
				Throw New ArgumentOutOfRangeException("NumMarkedCurves")
			End If

			' Dirt is added only on a real change, so setting the same value does not force
			' recalculation.
			If Value <> m_NumMarkedCurves Then
				m_NumMarkedCurves = Value
				m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Indicates whether markers are visible as a whole when shown with this graph.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public Property Visible() As Boolean
		Get
			Return m_Visible
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_Visible Then
				m_Visible = Value
				Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Determines if cosmetic properties are based on the color scheme, or overriding values.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public Property FormattingIsAutomatic() As Boolean
		Get
			Return m_FormattingIsAutomatic
		End Get
		Set(ByVal Value As Boolean)
			If Value <> m_FormattingIsAutomatic Then
				m_FormattingIsAutomatic = Value

				' Overrides are cleared when switching in either direction, so turning
				' automatic formatting off starts from the graph's colors and the default
				' font.
				m_Font.CustomFont = Nothing
				m_BackgroundColor = Color.Empty
				m_TextColor = Color.Empty

				Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The background color that is used to display the text of markers. Applies only if FormattingIsAutomatic is
	''' false.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public Property BackgroundColor() As Color
		Get
			' An empty color means no override, so the graph's background is returned instead.
			If m_BackgroundColor.IsEmpty Then
				Return Me.Graph.BackgroundColor
			End If
			Return m_BackgroundColor
		End Get
		Set(ByVal Value As Color)
			' Setting any non-empty color switches to manual formatting; setting Color.Empty
			' leaves the flag alone and makes the getter fall back to the graph color.
			If Not Value.IsEmpty Then m_FormattingIsAutomatic = False

			If Not Value.Equals(m_BackgroundColor) Then
				m_BackgroundColor = Value
				Me.Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The text color that is used to display the text of markers. Applies only if FormattingIsAutomatic is false.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public Property TextColor() As Color
		Get
			' An empty color means no override, so the graph's foreground color is returned
			' instead.
			If m_TextColor.IsEmpty Then
				Return Me.Graph.ForegroundColor
			End If
			Return m_TextColor
		End Get
		Set(ByVal Value As Color)
			If Not Value.IsEmpty Then m_FormattingIsAutomatic = False

			If Not Value.Equals(m_TextColor) Then
				m_TextColor = Value
				Me.Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
			End If
		End Set
	End Property

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The font that is used to display the text of markers. This property can only be set if FormattingIsAutomatic is False.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public Property Font() As System.Drawing.Font
		Get
			Return m_Font(m_Graph, Double.PositiveInfinity)
		End Get
		Set(ByVal Value As System.Drawing.Font)
			' Setting Nothing clears the custom font but does not switch back to automatic
			' formatting.
			If Not Value Is Nothing Then m_FormattingIsAutomatic = False

			m_Font.CustomFont = Value
			' Unlike the other setters, this always adds dirt, even when the same font is
			' assigned again.
			Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
		End Set
	End Property
#End Region

#Region "Collection Interface"
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' The indexer property of the collection.
	''' </Summary>
	''' <remarks>
	''' Supports both numeric index and string indexing (defined on marker InternalNames).
	''' </remarks>
	Default Public ReadOnly Property Item(ByVal p_Index As Integer) As MarkerDefinition
		Get
			' The index is zero-based; an out-of-range index throws from the underlying
			' ArrayList.
			Return CType(InnerList(p_Index), MarkerDefinition)
		End Get
	End Property

	Public ReadOnly Property ItemByName(ByVal p_InternalName As String) As MarkerDefinition
		Get
			' Name matching here ignores case; returns Nothing when no definition has the
			' name.
			For Each thisMarkerDefinition As MarkerDefinition In Me
				If StrComp(thisMarkerDefinition.InternalName, p_InternalName, CompareMethod.Text) = 0 Then
					Return thisMarkerDefinition
				End If

			Next
			Return Nothing
		End Get
	End Property

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Adds a MarkerDefinition to the collection.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public Sub Add(ByVal p_MarkerDefinition As MarkerDefinition)
		If p_MarkerDefinition Is Nothing Then
			Throw New ArgumentNullException("MarkerDefinition")
		End If

		' Names must be unique ignoring case, so "Mean" and "MEAN" cannot both be added.
		If Me.ItemByName(p_MarkerDefinition.InternalName) IsNot Nothing Then
			Throw New InvalidOperationException("An item with the name '" & p_MarkerDefinition.InternalName & _
			 "' already exists in the collection.")
		End If

		If Me.Count >= MAX_NUM_MARKER_DEFINITIONS Then
			Throw New InvalidOperationException("There is a maximum of " & CStr(MAX_NUM_MARKER_DEFINITIONS) & _
			 " marker definitions.")
		End If

		' Definitions added after restoring from a file pick up their saved enabled state and
		' parameters here, before they become visible in the list.
		If m_HasSerializationString Then
			ApplySerializationStringToDefinition(p_MarkerDefinition, m_OriginalListSerializationString)
		End If

		InnerList.Add(p_MarkerDefinition)
	End Sub

	Public Function AddCustomMarker(ByVal p_InternalName As String, ByVal p_EnabledByDefault As Boolean, _
	 ByVal p_DialogDisplayText As String) As MarkerDefinition
		Dim thisMarkerDefinition As New CustomMarkerDefinition(m_Graph, p_InternalName, _
		 p_EnabledByDefault, p_DialogDisplayText)
		Me.Add(thisMarkerDefinition)
		Return thisMarkerDefinition
	End Function
#End Region

#Region "Collection Serialization"
	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Serializes the definition string associated with this collection.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Private Sub SerializeDefinitionCollection(ByVal gw As GraphWriter)
		Dim theSerializationString As String = ""

		Dim thisMarkerDefinition As MarkerDefinition
		For Each thisMarkerDefinition In Me
			' Only markers that differ from their defaults are written, so definitions added
			' or removed between builds do not break older files.
			If thisMarkerDefinition.Enabled <> thisMarkerDefinition.EnabledByDefault _
			 Or Not thisMarkerDefinition.UsingDefaultParameterization Then
				' Entries are separated by a line feed, with no separator before the first
				' entry or after the last.
				If theSerializationString <> "" Then
					theSerializationString &= vbLf
				End If
				theSerializationString &= thisMarkerDefinition.SerializationString
			End If
		Next

		gw.Write(theSerializationString)
	End Sub

	Private Sub DeserializeDefinitionCollection(ByVal gr As GraphReader)
		' With no file data, m_HasSerializationString is False and Add applies nothing.
		If gr Is Nothing Then
			m_HasSerializationString = False
			m_OriginalListSerializationString = ""
		Else
			m_HasSerializationString = True
			' The string is kept for the lifetime of the collection, because definitions are
			' added after construction and matched by InternalName when Add is called.
			m_OriginalListSerializationString = gr.ReadString()
		End If
	End Sub

	Private Sub ApplySerializationStringToDefinition(ByVal p_MarkerDefinition As MarkerDefinition, _
	 ByVal p_SerializationString As String)
		' Reset first, so a definition that has no entry in the string ends up at its default
		' enabled state.
		p_MarkerDefinition.Enabled = p_MarkerDefinition.EnabledByDefault

		' The string is passed ByVal, so the caller's copy is untouched and every definition
		' scans the full list from the start.
		Do While p_SerializationString <> ""
			Dim theToken As String = StringUtilities.NextSubString(p_SerializationString, vbLf)

			' A leading "-" marks a disabled marker; for example "-Name(5)" gives disabled,
			' name "Name", parameters "5".
			Dim isEnabled As Boolean = (Left$(theToken, 1) <> "-")
			If Not isEnabled Then theToken = Mid$(theToken, 2)

			Dim theInternalName As String = StringUtilities.NextSubString(theToken, "(")
			Dim theParameterDefinitionString As String = StringUtilities.NextSubString(theToken, ")")

			' The first matching entry wins; later entries with the same name are ignored.
			If theInternalName = p_MarkerDefinition.InternalName Then
				p_MarkerDefinition.Enabled = isEnabled
				p_MarkerDefinition.ParameterDefinitionString = theParameterDefinitionString
				Return
			End If
		Loop
	End Sub

	'''----------------------------------------------------------------------------------------------------------
	''' <Summary>
	''' Emits the current collection as a serialization string (surrounded by curly braces). The string consists
	''' of the number of curves, followed by a line describing each marker definition.
	''' </Summary>
	''' <remarks>
	''' </remarks>
	Public Property DefinitionString() As String
		Get
			' Str puts a leading space before a positive number; for example, 2 curves and
			' markers A and disabled B(x) give "{ 2" & vbLf & "A" & vbLf & "-B(x)}".
			Dim theDefinitionString As String = Str(m_NumMarkedCurves)
			Dim thisMarkerDefinition As MarkerDefinition
			For Each thisMarkerDefinition In Me
				' Unlike the file format, this lists every definition, including ones still at
				' their defaults.
				theDefinitionString &= vbLf & thisMarkerDefinition.SerializationString
			Next

			Return "{" & theDefinitionString & "}"
		End Get
		Set(ByVal Value As String)
			If StrComp(Value, "{DEFAULT}", CompareMethod.Text) = 0 Then
				' "{DEFAULT}" (in any letter case) becomes one marked curve with no entries,
				' so every definition reverts to its default enabled state.
				Value = "{1}"
			End If

			' All leading and trailing braces are removed, not just one pair.
			Value = Value.TrimStart(New Char(0) {"{"c})
			Value = Value.TrimEnd(New Char(0) {"}"c})

			' The first line is the curve count; Val ignores the leading space that Str added.
			Me.NumMarkedCurves = CInt(Val(StringUtilities.NextSubString(Value, vbLf)))

			Dim thisMarkerDefinition As MarkerDefinition
			For Each thisMarkerDefinition In Me
				' Each definition searches the whole remaining string for its own name, so the
				' order of the entries does not matter.
				ApplySerializationStringToDefinition(thisMarkerDefinition, Value)
			Next
		End Set
	End Property
#End Region

#Region "Displayed Items"
	Private Sub ResetDisplayItems()
		m_DisplayItems = New Collection
	End Sub
#End Region

#Region "Displayed Items Interface"
	Public ReadOnly Property DisplayedItemCount() As Integer
		Get
			Return m_DisplayItems.Count
		End Get
	End Property

	Public ReadOnly Property DisplayedItem(ByVal p_Index As Integer) As MarkerDisplayItem
		Get
			' The VB Collection is one-based, so the zero-based index is shifted by one.
			Return CType(m_DisplayItems(p_Index + 1), MarkerDisplayItem)
		End Get
	End Property
#End Region

#Region "Calculation"
	Friend Sub ResetCalculationState()
		ResetDisplayItems()
	End Sub

	Friend Function Precalculate(ByVal p_DomainLogScale As Boolean) As AxisRequest
		' Starts as Nothing; each enabled definition's request is merged in, and disabled
		' definitions add nothing.
		Dim theAxisRequest As AxisRequest = Nothing

		Dim thisMarkerDefinition As MarkerDefinition
		For Each thisMarkerDefinition In InnerList
			If thisMarkerDefinition.Enabled Then
				Dim thisAxisRequest As AxisRequest = _
				 thisMarkerDefinition.Precalculate(m_NumMarkedCurves, p_DomainLogScale)
				theAxisRequest = AxisRequest.Merge(theAxisRequest, thisAxisRequest)
			End If
		Next

		Return theAxisRequest
	End Function

	Friend Sub Calculate()
		Dim thisMarkerDefinition As MarkerDefinition
		For Each thisMarkerDefinition In InnerList
			If thisMarkerDefinition.Enabled Then
				' Items are appended to the shared list in definition order, which is also the
				' order used by layout and drawing.
				thisMarkerDefinition.ConstructDisplayItems(m_DisplayItems, m_NumMarkedCurves)
			End If
		Next
	End Sub
#End Region

#Region "Layout"
	Friend Sub ResetLayoutState()
		Dim thisDisplayItem As MarkerDisplayItem
		For Each thisDisplayItem In m_DisplayItems
			thisDisplayItem.ResetLayoutState()
		Next
	End Sub

	Friend Sub Layout(ByVal g As System.Drawing.Graphics, ByVal p_ThumbnailMode As Boolean)
		' In thumbnail mode no layout runs, but Draw does not check this mode, so items can be
		' drawn without having been laid out.
		If p_ThumbnailMode Then Return
		If Not m_Visible Then Return

		Dim thisDisplayItem As MarkerDisplayItem
		For Each thisDisplayItem In m_DisplayItems
			thisDisplayItem.Layout(g)
		Next
	End Sub
#End Region

#Region "Draw"
	Friend Sub Draw(ByVal g As System.Drawing.Graphics)
		If Not m_Visible Then Return

		' The graphics state is saved so the clip change below does not affect anything drawn
		' after the markers.
		Dim state As System.Drawing.Drawing2D.GraphicsState = g.Save()
		' Markers are clipped to the intersection of the current clip and the plot area, so
		' they never draw outside it.
		g.SetClip(m_Graph.PlotArea.LayoutRectangle, Drawing2D.CombineMode.Intersect)

		Dim thisDisplayItem As MarkerDisplayItem
		Try
			For Each thisDisplayItem In m_DisplayItems
				thisDisplayItem.Draw(g)
			Next
		Finally
			' The state is restored in Finally, so the original clip comes back even if an
			' item throws.
			g.Restore(state)
		End Try
	End Sub
#End Region

#Region "Dialogs"
	Friend Sub ConstructOptionsDialog(ByVal theDialog As Galvator.DecisionTools.Graphing.Dialog.OptionsDialog)
		theDialog.AddDialogTab( _
		 m_Graph.GetString("OptionsDialog_TabName_Markers"), _
		 New Galvator.DecisionTools.Graphing.Dialog.MarkerOptionsControl(Me) _
		)
	End Sub
#End Region
End Class
