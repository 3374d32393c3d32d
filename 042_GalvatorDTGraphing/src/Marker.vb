Option Strict On
Option Explicit On

Imports System.Drawing
Imports Galvator.DT.Graphing.Layout
Imports Galvator.DT.Native
Imports Galvator.DT.Graphing.Dialog

''' <summary>
''' The MarkerCollection class represents the collection of all curve markers. Curve markers are the marked points along curves whose position and value are labeled with text.
''' An instance of the MarkerCollection class is a component of every Graph object. It is made publicly available through the Graph.Markers property.
''' The publicly exposed members of this type simply control what custom or external references to the statistics are displayed on the graph. 
''' The title etc formats are controlled through various members of the Graph object that aren't listed in the docs.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class MarkerCollection
    Inherits System.Collections.CollectionBase
    Implements IDisposable

    Private Const MAX_NUM_MARKER_DEFINITIONS As Integer = 255
    Sub Reserved()
    End Sub

    Friend Sub New(p_Graph As Graph, gr As GraphReader)
        m_Graph = p_Graph
        ' If the markers block cannot be found, the reader is dropped. Both the standard
        ' properties and the definition list then fall back to their defaults.
        If gr IsNot Nothing AndAlso Not gr.SeekOffset(OffsetTableItem.Markers) Then gr = Nothing
        ' The read order must match Serialize: first the standard-properties block, then the
        ' definition string.
        InitializeStandardProperties(gr)
        DeserializeDefinitionCollection(gr)
    End Sub
    Friend Overridable Sub Serialize(ByVal gw As GraphWriter)
        gw.WriteCurrentOffset(OffsetTableItem.Markers)
        SerializeStandardProperties(gw)
        SerializeDefinitionCollection(gw)
    End Sub

    Friend Sub RestoreDefaults()
        InitializeStandardProperties()
        For Each x_MarkerDefinition As MarkerDefinition In Me
            x_MarkerDefinition.RevertToDefaultParameterization()
            ' The parameters are reverted first, and then the enabled state is set back to its
            ' default.
            x_MarkerDefinition.Enabled = x_MarkerDefinition.EnabledByDefault
        Next x_MarkerDefinition
    End Sub

#Region " IDisposable Pattern "
    Friend Sub Dispose() Implements IDisposable.Dispose
        If Not m_Disposed Then
            DisposeManagedResources()
            DisposeUnmanagedResources()
            m_Disposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub

    Friend Sub CheckDisposed()
        If m_Disposed Then Throw New ObjectDisposedException(Me.GetType.Name)
    End Sub

    Friend Overridable Sub DisposeManagedResources()
        ' Errors while disposing the font are ignored. m_Font is still set to Nothing afterwards.
        On Error Resume Next
        If m_Font IsNot Nothing Then
            m_Font.Dispose()
            m_Font = Nothing
        End If
        On Error GoTo 0
    End Sub

    Friend Overridable Sub DisposeUnmanagedResources()
    End Sub

    Private m_Disposed As Boolean = False
#End Region

    ''' <summary>
    ''' Returns the object of which this collection is a component
    ''' </summary>
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property
    Private m_Graph As Graph

#Region " Saving and Loading - Standard Properties and Collection of Marker Definitions "
    Private Sub InitializeStandardProperties(Optional gr As GraphReader = Nothing)
        ' Initialize properties to default values - in case a property is not read due to incompletely saved data.
        m_Visible = True ' default to true.  For MarkerCollection, setting the string to {0} makes it false.
        m_NumMarkedCurves = 1
        m_FormattingIsAutomatic = True
        m_BackgroundColor = Color.Empty
        m_TextColor = Color.Empty
        If m_Font IsNot Nothing Then m_Font.Dispose()
        m_Font = New GraphFont(6.75)

        If gr IsNot Nothing Then
            ' The block offset lets AdvanceToBlockEnd skip any fields in this block that are not
            ' read below.
            Dim x_NextBlock As Integer = gr.ReadBlockOffset(False)
            m_Visible = gr.ReadBoolean()
            m_NumMarkedCurves = gr.ReadByte()
            m_FormattingIsAutomatic = gr.ReadBoolean()
            ' The colours and font are stored only for custom formatting. This must mirror the
            ' condition in SerializeStandardProperties.
            If Not m_FormattingIsAutomatic Then
                m_BackgroundColor = gr.ReadColor()
                m_TextColor = gr.ReadColor()
                m_Font.CustomFont = gr.ReadFont()
            End If
            gr.AdvanceToBlockEnd(x_NextBlock)
        End If
    End Sub
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        Dim x_NextBlock As Integer = gw.ReserveBlockMarker(False)
        gw.Write(m_Visible)
        ' The NumMarkedCurves setter limits the value to 1..255, which is the range one byte can
        ' hold.
        gw.Write(CByte(m_NumMarkedCurves))
        gw.Write(m_FormattingIsAutomatic)
        If Not m_FormattingIsAutomatic Then
            gw.Write(m_BackgroundColor)
            gw.Write(m_TextColor)
            gw.Write(m_Font.CustomFont)
        End If
        gw.SetBlockMarker(x_NextBlock, False)
    End Sub

    ''' <summary>
    ''' This property determines the number of curves which are marked. The default value is one, which means that only the first
    ''' graph curve will have markers displayed. 
    ''' </summary>
    Public Property NumMarkedCurves() As Integer
        Get
            Return m_NumMarkedCurves
        End Get
        Set(ByVal value As Integer)
            ' The allowed range is 1 to 255, the same ceiling as the number of definitions.
            If value < 1 Or value > MAX_NUM_MARKER_DEFINITIONS Then Throw New ArgumentOutOfRangeException("NumMarkedCurves")
            If value <> m_NumMarkedCurves Then
                m_NumMarkedCurves = value
                ' Display items are rebuilt per marked curve, so a change needs recalculation, not
                ' only a redraw.
                m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_NumMarkedCurves As Integer

    ''' <summary>
    ''' This property controls whether the contents of the collection are displayed
    ''' on the graph (at least to the extent controlled by the Enabled and MarkingCurveMultiple properties of the markers
    ''' within the collection).
    ''' </summary>
    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(ByVal value As Boolean)
            If value <> m_Visible Then
                m_Visible = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_Visible As Boolean

#Region " InfoPanel-related customizability properties."
    ''' <summary>
    ''' If false, the information panel is a "custom color" info panel.  In this case the background color can be customized.
    ''' </summary>
    Public Property FormattingIsAutomatic() As Boolean
        Get
            Return m_FormattingIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If value <> m_FormattingIsAutomatic Then
                m_FormattingIsAutomatic = value

                ' Revert to automatic backgroundcolor, and autmatic text color
                m_Font.CustomFont = Nothing
                m_BackgroundColor = Color.Empty
                m_TextColor = Color.Empty

                ' The font affects label size, so the change needs a new layout. Colour changes
                ' below only dirty the drawing.
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_FormattingIsAutomatic As Boolean

    Public Property BackgroundColor() As Color
        Get
            ' An empty stored colour means the value follows the graph's background colour.
            Return If(m_BackgroundColor.IsEmpty, AutomaticBackgroundColor, m_BackgroundColor)
        End Get
        Set(ByVal value As Color)
            If Not value.IsEmpty Then m_FormattingIsAutomatic = False
            If value.Equals(m_BackgroundColor) = False Then
                m_BackgroundColor = value
                Me.Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_BackgroundColor As Color

    Friend ReadOnly Property AutomaticBackgroundColor() As Color
        Get
            Return Me.Graph.BackgroundColor
        End Get
    End Property

    Public Property TextColor() As Color
        Get
            ' An empty stored colour means the value follows the graph's foreground colour.
            Return If(m_TextColor.IsEmpty, AutomaticTextColor, m_TextColor)
        End Get
        Set(ByVal value As Color)
            If Not value.IsEmpty Then m_FormattingIsAutomatic = False
            If value.Equals(m_TextColor) = False Then
                m_TextColor = value
                Me.Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_TextColor As Color

    Friend ReadOnly Property AutomaticTextColor() As Color
        Get
            Return Me.Graph.ForegroundColor
        End Get
    End Property

    Public Property Font() As Font
        Get
            Return m_Font(m_Graph, Double.PositiveInfinity)
        End Get
        Set(ByVal value As Font)
            ' Passing Nothing clears the custom font but leaves FormattingIsAutomatic unchanged.
            If value IsNot Nothing Then m_FormattingIsAutomatic = False
            m_Font.CustomFont = value
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Private m_Font As GraphFont

    ''' <summary>
    ''' This readonly property returns the orientation of the first displayed marker, or VerticalUp if no marker is displayed.
    ''' </summary> 
    Friend ReadOnly Property Orientation() As TextOrientation
        Get
            ' return the orientation of the first display item
            If m_DisplayItems.Count > 0 Then
                ' The first item in the list decides the orientation for the whole collection.
                Return (m_DisplayItems(0)).Orientation
            Else
                Return TextOrientation.VerticalUp
            End If
        End Get
    End Property

    ' only used for xy plots only - all curves have same type of xvalues (numeric OR non-numeric) - means all markers either 'OnCurve' or not
    Friend Property OnCurve() As Boolean
        Get
            Return m_OnCurve
        End Get
        Set(ByVal value As Boolean)
            If value <> m_OnCurve Then
                m_OnCurve = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_OnCurve As Boolean

#End Region

#End Region

#Region " Creating, Adding, Finding and Iterating a collection of marker definitions (CollectionBase)"
    ''' <summary>
    ''' Return the MarkerDefinition object at the specified position in the collection.
    ''' </summary>
    Public Default ReadOnly Property Item(p_Index As Integer) As MarkerDefinition
        Get
            Return CType(InnerList(p_Index), MarkerDefinition)
        End Get
    End Property

    ''' <summary>
    ''' Find and return the MarkerDefinition object with the specified name, or return nothing if no such item is found in the collection.
    ''' Note that the name comparison is NOT case sensitive (but whitespace IS significant).  
    ''' </summary>
    Public ReadOnly Property ItemByName(p_InternalName As String) As MarkerDefinition
        Get
            For Each x_MarkerDefinition As MarkerDefinition In Me
                ' The Text comparison ignores case, but whitespace still counts.
                If StrComp(x_MarkerDefinition.InternalName, p_InternalName, CompareMethod.Text) = 0 Then Return x_MarkerDefinition
            Next x_MarkerDefinition
            Return Nothing
        End Get
    End Property

    Public Sub Add(p_MarkerDefinition As MarkerDefinition)
        If p_MarkerDefinition Is Nothing Then Throw New ArgumentNullException("MarkerDefinition")

        ' Test whether same name is already in the collection
        If Me.ItemByName(p_MarkerDefinition.InternalName) IsNot Nothing Then
            Throw New InvalidOperationException("An item with the name '" & p_MarkerDefinition.InternalName & "' already exists in the collection.")
        End If

        ' The limit is 255 definitions.
        If Me.Count >= MAX_NUM_MARKER_DEFINITIONS Then Throw New InvalidOperationException("There is a maximum of " & CStr(MAX_NUM_MARKER_DEFINITIONS) & " marker definitions.")

        ' Set the properties of the marker from the saved serialization string, if one was read
        If m_HasSerializationString Then ApplySerializationStringToDefinition(p_MarkerDefinition, m_OriginalListSerializationString)

        Me.InnerList.Add(p_MarkerDefinition)
    End Sub

    Public Function AddCustomMarker(ByVal p_InternalName As String, p_EnabledByDefault As Boolean, ByVal p_DialogDisplayText As String) As MarkerDefinition
        Dim x_CustomMarkerDefinition As New CustomMarkerDefinition(m_Graph, p_InternalName, p_EnabledByDefault, p_DialogDisplayText)
        Me.Add(x_CustomMarkerDefinition)
        Return x_CustomMarkerDefinition
    End Function
#End Region

#Region " Save and Load - Collection of MarkerDefinitionShape objects "

    Private Sub SerializeDefinitionCollection(ByVal gw As GraphWriter)
        ' Just write a list of delta strings.
        Dim x_Delta As String = ""
        For Each x_MarkerDefinition As MarkerDefinition In Me
            ' Only definitions that differ from their defaults are written, one per line,
            ' separated by line feeds. When every definition is at its defaults, an empty string
            ' is written.
            If x_MarkerDefinition.Enabled <> x_MarkerDefinition.EnabledByDefault Or Not (x_MarkerDefinition.UsingDefaultParameterization) Then
                If x_Delta <> "" Then x_Delta &= ControlChars.Lf
                x_Delta &= x_MarkerDefinition.SerializationString
            End If
        Next x_MarkerDefinition
        gw.Write(x_Delta)
    End Sub

    Private Sub DeserializeDefinitionCollection(ByVal gr As GraphReader)
        If gr Is Nothing Then
            m_HasSerializationString = False
            m_OriginalListSerializationString = ""
        Else
            m_HasSerializationString = True
            m_OriginalListSerializationString = gr.ReadString()
        End If
    End Sub

    ''' <summary>
    ''' Applies the entry for the given marker definition, if the serialization string holds one,
    ''' to its enabled state and parameter definition string.
    ''' </summary> 
    Private Sub ApplySerializationStringToDefinition(ByVal p_MarkerDefinition As MarkerDefinition, ByVal p_SerializationString As String)
        ' Default state is the default enabled state if not explictly mentioned
        p_MarkerDefinition.Enabled = p_MarkerDefinition.EnabledByDefault

        ' The serialization string looks like: CDFS{FractileValues(80)}\nSD\nSigma\nMU\nSkew"

        Do Until p_SerializationString = ""
            ' p_SerializationString is passed ByVal, so consuming it line by line here leaves the
            ' caller's string intact. The DefinitionString setter relies on this when it passes
            ' the same text to every definition. The loop ends only once NextSubString has used up
            ' the whole string.
            Dim x_ThisPair As String = StringUtilities.NextSubString(p_SerializationString, ControlChars.Lf)

            ' Extract the marker shape name from the line like "SD(50)"
            ' The outer whitespace is immaterial, but the case and inner whitespace is.
            Dim x_Enabled As Boolean = Not Left(x_ThisPair, 1) = "-"
            If Not x_Enabled Then x_ThisPair = Mid(x_ThisPair, 2)
            Dim x_InternalName As String = StringUtilities.NextSubString(x_ThisPair, "(")
            Dim x_DefinitionString As String = StringUtilities.NextSubString(x_ThisPair, ")")

            ' Set the values for the defintion
            If x_InternalName = p_MarkerDefinition.InternalName Then
                p_MarkerDefinition.Enabled = x_Enabled
                p_MarkerDefinition.ParameterDefinitionString = x_DefinitionString
                Exit Sub
            End If
        Loop
    End Sub

    ''' <summary>
    ''' Return a concatenated string defintion that show an ordered list of markers and their status. Composite of all marker's status strings 
    ''' as well as the collection-specific information.
    ''' </summary>
    Public Property DefinitionString() As String
        Get
            ' Str puts a leading space before a non-negative number, and Val ignores it when the
            ' text is read back. One marked curve and two definitions give "{ 1", then the two
            ' definitions, each on its own line, then "}".
            Dim x_ListString As String = Str(m_NumMarkedCurves)
            Dim x_Definition As MarkerDefinition
            For Each x_Definition In Me
                x_ListString &= ControlChars.Lf & x_Definition.SerializationString
            Next x_Definition
            Return "{" & x_ListString & "}"
        End Get
        Set(ByVal value As String)
            ' "{DEFAULT}" in any case means one marked curve, with each definition's Enabled set
            ' back to EnabledByDefault. No definition lines follow, so none match.
            If StrComp(value, "{DEFAULT}", CompareMethod.Text) = 0 Then value = "{1}"
            value = value.TrimStart(New Char() {"{"c})
            value = value.TrimEnd(New Char() {"}"c})

            ' Pick off the number of marked curves from the header line.
            Me.NumMarkedCurves = CInt(Val(StringUtilities.NextSubString(value, ControlChars.Lf)))

            ' Pick off each marker's info.
            Dim x_Definition As MarkerDefinition
            For Each x_Definition In Me
                ApplySerializationStringToDefinition(x_Definition, value)
            Next x_Definition
        End Set
    End Property

#End Region

#Region " Dealing with the displayed list of markers "
    Private Sub ResetDisplayItems()
        ' A new list is created rather than clearing the old one, so a list returned earlier is
        ' left unchanged.
        m_DisplayItems = New List(Of MarkerDisplayItem)()
    End Sub

    Public ReadOnly Property DisplayedItemCount() As Integer
        Get
            Return m_DisplayItems.Count()
        End Get
    End Property

    Public ReadOnly Property DisplayedItem(p_Index As Integer) As MarkerDisplayItem
        Get
            Return m_DisplayItems(p_Index)
        End Get
    End Property

    Private m_HasSerializationString As Boolean
    Private m_OriginalListSerializationString As String
    Private m_DisplayItems As List(Of MarkerDisplayItem)
#End Region

#Region " Data calculation routines "

    Friend Sub ResetCalculationState()
        ResetDisplayItems()
    End Sub

    ''' <summary>
    ''' This method is called when the Graph is about to perform its precalculation step.
    ''' </summary>
    ''' <param name="p_DomainLogScale">Whether the domain axis uses a log scale</param>
    Friend Function Precalculate(ByVal p_DomainLogScale As Boolean) As AxisRequest

        Dim returnAxisRequest As AxisRequest = Nothing
        ' Call Precalculate for each marker in the collection.
        ' Merge() each returned axisrequest value with any previously returned value, and
        ' save the result for our return value.
        For Each x_MarkerDefinition As MarkerDefinition In InnerList
            ' Only enabled definitions take part in the axis request.
            If x_MarkerDefinition.Enabled Then
                Dim currentAxisRequest As AxisRequest = x_MarkerDefinition.Precalculate(m_NumMarkedCurves, p_DomainLogScale)
                returnAxisRequest = AxisRequest.Merge(returnAxisRequest, currentAxisRequest)
            End If
        Next x_MarkerDefinition

        Return returnAxisRequest
    End Function

    Friend Sub Calculate()
        For Each x_MarkerDefinition As MarkerDefinition In InnerList
            If x_MarkerDefinition.Enabled Then
                If TypeOf x_MarkerDefinition Is DistributionMarkerDefinition Then

                    Dim x_DistributionMarkerDefinition As DistributionMarkerDefinition = CType(x_MarkerDefinition, DistributionMarkerDefinition)

                    ' Bail out if there are no curves
                    If x_DistributionMarkerDefinition.Graph.Curves.Count = 0 Then Continue For

                    ' Only the first curve decides whether distribution markers use the cumulative
                    ' layout.
                    Dim x_FirstCurve As GraphCurve = x_DistributionMarkerDefinition.Graph.Curves(0)
                    If TypeOf (x_FirstCurve) Is DistributedCurve _
                      Then
                        Dim x_DistributionCurve As DistributedCurve = CType(x_FirstCurve, DistributedCurve)
                        If (x_DistributionCurve.DistributionDisplayFormat = DistributionDisplayFormat.CumulativeAscending _
                          ) Or (x_DistributionCurve.DistributionDisplayFormat = DistributionDisplayFormat.CumulativeDescending _
                          ) Then
                            ' Add the new labels
                            Dim x_DistributionOrientation As TextOrientation = CType(If(m_NumMarkedCurves > 1, 1, 0), TextOrientation)
                            ' The orientation and the last argument depend only on whether more
                            ' than one curve is marked.
                            x_DistributionMarkerDefinition.ConstructDisplayItems(m_DisplayItems, m_NumMarkedCurves, x_DistributionOrientation, m_NumMarkedCurves <= 1)
                            ' Continue For stops the general ConstructDisplayItems call below from
                            ' adding a second set of items for this definition.
                            Continue For
                        End If
                    End If
                End If
                ' Disabled definitions add no display items.
                x_MarkerDefinition.ConstructDisplayItems(m_DisplayItems, m_NumMarkedCurves)
            End If
        Next x_MarkerDefinition
    End Sub
#End Region

#Region "AutoScale support"

    Friend Sub ResetLayoutState()
        For Each x_MarkerDisplayItem As MarkerDisplayItem In m_DisplayItems
            x_MarkerDisplayItem.ResetLayoutState()
        Next
    End Sub

    Friend Sub Layout(ByVal g As Graphics, ByVal p_ThumbnailMode As Boolean)
        ' In thumbnail mode or when hidden, the items keep the rectangles from their last
        ' ResetLayoutState or Layout.
        If Not p_ThumbnailMode AndAlso m_Visible Then
            For Each x_MarkerDisplayItem As MarkerDisplayItem In m_DisplayItems
                x_MarkerDisplayItem.Layout(g)
            Next x_MarkerDisplayItem
        End If
    End Sub

    Friend Sub Layout(ByVal g As Graphics, ByVal p_ThumbnailMode As Boolean, ByRef p_LayoutChanged As Boolean)
        ' Call the other Layout command
        Layout(g, p_ThumbnailMode)

        ' Adjust axis limits if needed and note whether we did
        p_LayoutChanged = If(Not p_ThumbnailMode AndAlso m_Visible, AdjustAxesToMarkers(), False)
    End Sub

    ''' <summary>
    ''' Adjust x axis limits so that the XAxis markers align with the plot area
    ''' </summary>
    Private Function AdjustAxesToMarkers() As Boolean
        ' Get the original bounds limits
        Dim x_PlotWidth As Integer = Me.Graph.PlotArea.LayoutRectangle.Width
        Dim x_PlotHeight As Integer = Me.Graph.PlotArea.LayoutRectangle.Height
        Dim x_PlotLeftBound As Integer = Me.Graph.PlotArea.LayoutRectangle.Left
        Dim x_PlotRightBound As Integer = Me.Graph.PlotArea.LayoutRectangle.Right
        Dim x_PlotYTopBound As Integer = Me.Graph.PlotArea.LayoutRectangle.Top
        Dim x_PlotYBottomBound As Integer = Me.Graph.PlotArea.LayoutRectangle.Bottom

        ' Set the bounds to the original values
        Dim x_LeftBound As Integer = x_PlotLeftBound
        Dim x_RightBound As Integer = x_PlotRightBound
        Dim x_YTopBound As Integer = x_PlotYTopBound
        Dim x_YBottomBound As Integer = x_PlotYBottomBound

        Dim x_XAxisRequiresResize As Boolean = False
        Dim x_YAxisRequiresResize As Boolean = False

        ' Find the extent of all marker display items.
        For Each x_MarkerDisplayItem As MarkerDisplayItem In m_DisplayItems
            x_LeftBound = Math.Min(x_LeftBound, x_MarkerDisplayItem.LayoutRectangle.Left)
            x_RightBound = Math.Max(x_RightBound, x_MarkerDisplayItem.LayoutRectangle.Right)
            x_YTopBound = Math.Min(x_YTopBound, x_MarkerDisplayItem.LayoutRectangle.Top)
            x_YBottomBound = Math.Max(x_YBottomBound, x_MarkerDisplayItem.LayoutRectangle.Bottom)
        Next

        ' Check for change and resolve if the markers exceed the left or right of the plot area
        Dim x_XAxis As GraphAxis = Me.Graph.XAxis
        ' Only axes with automatic scaling are widened. On a fixed-scale axis, labels outside the
        ' plot area stay clipped by Draw.
        If x_XAxis.ScalingIsAutomatic AndAlso (x_LeftBound < x_PlotLeftBound Or x_RightBound > x_PlotRightBound) Then
            ' Pixels per tick
            Dim x_TickLength As Double = Math.Floor(x_PlotWidth / (x_XAxis.NumTicks - 1))
            Dim x_LeftOverage As Integer = x_PlotLeftBound - x_LeftBound
            Dim x_RightOverage As Integer = x_RightBound - x_PlotRightBound

            Dim x_LeftTicks As Integer = If(CBool(x_LeftBound < x_PlotLeftBound), CInt(Math.Ceiling(x_LeftOverage / x_TickLength)), 0)
            Dim x_RightTicks As Integer = If(CBool(x_RightBound > x_PlotRightBound), CInt(Math.Ceiling(x_RightOverage / x_TickLength)), 0)

            ' Requested values
            Dim x_Min As Double = x_XAxis.Minimum - (x_LeftTicks * x_XAxis.TickInterval)
            Dim x_Max As Double = x_XAxis.Maximum + (x_RightTicks * x_XAxis.TickInterval)

            ' Only triggered with an actual movement
            If x_XAxis.Minimum <> x_Min Or x_XAxis.Maximum <> x_Max Then
                Dim x_AxisRequest As New AxisRequest(x_Min, x_Max, False, False)
                ' actually recalculates
                x_XAxis.Calculate(x_AxisRequest)
                x_XAxisRequiresResize = True
            End If
        End If

        Dim x_YAxis As GraphAxis = Me.Graph.YAxis
        If x_YAxis.ScalingIsAutomatic AndAlso (x_YTopBound < x_PlotYTopBound Or x_YBottomBound > x_PlotYBottomBound) Then
            Dim x_YTickLength As Double = Math.Floor(x_PlotHeight / (x_YAxis.NumTicks - 1))
            Dim x_BottomOverage As Integer = x_YBottomBound - x_PlotYBottomBound
            Dim x_TopOverage As Integer = x_PlotYTopBound - x_YTopBound

            ' Layout y grows downward, so overhang below the plot lowers the axis minimum and
            ' overhang above raises the maximum.
            Dim x_YBottomTicks As Integer = If(CBool(x_YBottomBound > x_PlotYBottomBound), CInt(Math.Ceiling(x_BottomOverage / x_YTickLength)), 0)
            Dim x_YTopTicks As Integer = If(CBool(x_YTopBound < x_PlotYTopBound), CInt(Math.Ceiling(x_TopOverage / x_YTickLength)), 0)

            ' Requested values
            Dim x_YMin As Double = x_YAxis.Minimum - (x_YBottomTicks * x_YAxis.TickInterval)
            Dim x_YMax As Double = x_YAxis.Maximum + (x_YTopTicks * x_YAxis.TickInterval)

            ' Only triggered with an actual movement
            If x_YAxis.Minimum <> x_YMin Or x_YAxis.Maximum <> x_YMax Then
                Dim x_AxisRequest As New AxisRequest(x_YMin, x_YMax, False, False)
                x_YAxis.Calculate(x_AxisRequest)
                x_YAxisRequiresResize = True
            End If
        End If

        ' True tells the caller that an axis was rescaled, so the marker positions laid out above
        ' are stale.
        Return x_XAxisRequiresResize Or x_YAxisRequiresResize
    End Function

#End Region

#Region " Class drawing routines "
    Friend Sub Draw(ByVal g As Graphics, ByVal p_ThumbnailMode As Boolean)
        If Not p_ThumbnailMode AndAlso m_Visible Then
            Dim x_GraphicsState As Drawing2D.GraphicsState
            x_GraphicsState = g.Save()
            ' Intersect keeps any clip that is already set, so labels cannot draw outside the plot
            ' area. The graphics state is restored in Finally even if an item throws.
            g.SetClip(m_Graph.PlotArea.LayoutRectangle, Drawing2D.CombineMode.Intersect)
            Try
                For Each x_MarkerDisplayItem As MarkerDisplayItem In m_DisplayItems
                    x_MarkerDisplayItem.Draw(g)
                Next x_MarkerDisplayItem
            Finally
                g.Restore(x_GraphicsState)
            End Try
        End If
    End Sub

#End Region

#Region " Interactive Options Dialog support "
    ''' <summary>
    ''' Construct the options dialog UI for graph curve markers.
    ''' </summary>
    Friend Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)
        ' Insert one tab: markers
        theDialog.AddDialogTab(Me.Graph.GetString("OptionsDialog_TabName_Markers"), New MarkerOptionsControl(Me))
    End Sub
#End Region

End Class

''' <summary>
''' This abstract class represents an item in the displayed list of markers. For instance, a GaussianMarkerDisplayItem or FractileMarkerDisplayItem.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public MustInherit Class MarkerDisplayItem
    Sub Reserved()
    End Sub

    Friend Sub New(p_Graph As Graph, p_AssociatedCurve As GraphCurve, p_XAnchor As Double, p_YAnchor As Double, p_MarkerText As String, p_Orientation As TextOrientation)
        m_Graph = p_Graph
        m_AssociatedCurve = p_AssociatedCurve
        m_XAnchor = p_XAnchor
        m_YAnchor = p_YAnchor
        m_MarkerText = p_MarkerText
        m_Orientation = p_Orientation
    End Sub

    Friend ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property

    Public ReadOnly Property AssociatedCurve() As GraphCurve
        Get
            Return m_AssociatedCurve
        End Get
    End Property

    Public ReadOnly Property XAnchor() As Double
        Get
            Return m_XAnchor
        End Get
    End Property

    Public ReadOnly Property YAnchor() As Double
        Get
            Return m_YAnchor
        End Get
    End Property

    Public ReadOnly Property MarkerText() As String
        Get
            Return m_MarkerText
        End Get
    End Property

    Friend ReadOnly Property LayoutRectangle() As Rectangle
        Get
            Return m_LayoutRectangle
        End Get
    End Property

    Friend ReadOnly Property Orientation() As TextOrientation
        Get
            Return m_Orientation
        End Get
    End Property

    Private m_Graph As Graph
    Private m_AssociatedCurve As GraphCurve
    Private m_XAnchor As Double
    Private m_YAnchor As Double
    Private m_MarkerText As String
    Private m_Orientation As TextOrientation
    Friend m_LayoutRectangle As Rectangle

    Friend MustOverride Sub ResetLayoutState()
    Friend MustOverride Sub Layout(ByVal g As Graphics)
    Friend MustOverride Sub Draw(ByVal g As Graphics)

End Class

''' <summary>
''' This class represents a display item in the displayed list of markers for a marker placed on the x axis.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class XAxisMarkerDisplayItem
    Inherits MarkerDisplayItem

    Friend Sub New(p_Graph As Graph, p_AssociatedCurve As GraphCurve, p_XAxisValue As Double, p_MarkerText As String, Optional p_Orientation As TextOrientation = TextOrientation.VerticalUp)
        ' X-axis markers have no y position, so the Y anchor is 0.
        MyBase.New(p_Graph, p_AssociatedCurve, p_XAxisValue, 0, p_MarkerText, p_Orientation)
    End Sub

    Private Const TEXT_TO_BOTTOM_DISTANCE As Integer = 15

    Private m_XLayout As Integer

    Friend Overrides Sub ResetLayoutState()
        m_XLayout = 0
        ' Nothing makes the rectangle empty. Draw checks for this and skips the label box until
        ' Layout runs again.
        m_LayoutRectangle = Nothing
    End Sub

    Friend Overrides Sub Layout(ByVal g As Graphics)
        m_XLayout = Me.Graph.XAxis.Transform_DataToLayout(Me.XAnchor)
        ' Measuring with an extra "X" on each side leaves a margin of about one character around
        ' the text.
        Dim x_LayoutSize As Size = g.MeasureString("X" & Me.MarkerText & "X", Graph.Markers.Font, New PointF(0, 0), StockGraphicsObjects.StandardStringFormat).ToSize

        ' This pads the height to an odd number, so the label has a centre pixel row. For example,
        ' 13 becomes 15 and 14 becomes 15.
        If x_LayoutSize.Height Mod 2 = 1 Then
            x_LayoutSize.Height += 2
        Else
            x_LayoutSize.Height += 1
        End If

        Select Case Me.Orientation
            Case TextOrientation.Horizontal
                m_LayoutRectangle = New Rectangle(m_XLayout - x_LayoutSize.Width \ 2, Me.Graph.PlotArea.LayoutRectangle.Bottom - TEXT_TO_BOTTOM_DISTANCE - x_LayoutSize.Height + 8, x_LayoutSize.Width, x_LayoutSize.Height)
            Case TextOrientation.VerticalUp
                ' Vertical text swaps the measured width and height. The box width is 2 ×
                ' ceiling(h / 2), so a height of 15 gives a 16 px box centred on the anchor.
                Dim x_LayoutCenter As Integer = CInt(Math.Ceiling(x_LayoutSize.Height / 2))
                m_LayoutRectangle = New Rectangle(m_XLayout - x_LayoutCenter, Me.Graph.PlotArea.LayoutRectangle.Bottom - TEXT_TO_BOTTOM_DISTANCE - x_LayoutSize.Width, 2 * x_LayoutCenter, x_LayoutSize.Width)
            Case Else
                Throw New ArgumentOutOfRangeException(Me.Orientation.ToString())
        End Select
    End Sub

    Friend Overrides Sub Draw(ByVal g As Graphics)
        Dim x_TextColor As Color = Me.Graph.Markers.TextColor
        Dim x_BackColor As Color = Me.Graph.Markers.BackgroundColor
        ' Alpha is forced to 255, so a translucent curve colour still draws an opaque arrow.
        Dim x_DarkColor As Color = If(AssociatedCurve Is Nothing, x_TextColor, Color.FromArgb(255, AssociatedCurve.Color))
        ' This blends two thirds curve colour with one third background. For example, a black
        ' curve on a white background gives 85 in each channel.
        Dim x_MidColor As Color = Color.FromArgb((x_BackColor.R + (2 * x_DarkColor.R)) \ 3, (x_BackColor.G + (2 * x_DarkColor.G)) \ 3, (x_BackColor.B + (2 * x_DarkColor.B)) \ 3)

        Dim x_DistributionRectangle As Rectangle = Me.Graph.PlotArea.LayoutRectangle
        Dim x_Top As Integer = Me.Graph.PlotArea.LayoutRectangle.Top
        Dim x_Bottom As Integer = Me.Graph.PlotArea.LayoutRectangle.Bottom

        ' Draw the marker arrow up from the bottom of the plot area
        Using x_Pen1 As New Pen(Me.Graph.ForegroundColor, 3)
            x_Pen1.StartCap = Drawing2D.LineCap.ArrowAnchor
            ' A 3 px foreground arrow is drawn first and a 1 px mid-colour arrow over it, which
            ' gives an outlined arrow. The head sits at the bottom edge of the plot.
            g.DrawLine(x_Pen1, m_XLayout, x_Bottom, m_XLayout, x_Bottom - TEXT_TO_BOTTOM_DISTANCE)
        End Using

        Using x_Pen2 As New Pen(x_MidColor, 1)
            x_Pen2.StartCap = Drawing2D.LineCap.ArrowAnchor
            g.DrawLine(x_Pen2, m_XLayout, x_Bottom - 2, m_XLayout, x_Bottom - TEXT_TO_BOTTOM_DISTANCE + 1)
        End Using

        ' Display text if the text was positioned
        If Not m_LayoutRectangle.IsEmpty Then

            Using x_BackBrush As New SolidBrush(x_BackColor)
                g.FillRectangle(x_BackBrush, Me.LayoutRectangle)
            End Using
            Using x_ForePen As New Pen(Me.Graph.ForegroundColor, 1)
                g.DrawRectangle(x_ForePen, Me.LayoutRectangle)
            End Using
            Using x_MarkerValueStringFormat As New StringFormat()
                x_MarkerValueStringFormat.FormatFlags = x_MarkerValueStringFormat.FormatFlags Or System.Drawing.StringFormatFlags.NoWrap
                x_MarkerValueStringFormat.Alignment = StringAlignment.Center
                x_MarkerValueStringFormat.LineAlignment = StringAlignment.Center
                x_MarkerValueStringFormat.Trimming = StringTrimming.None

                Using x_MarkerValueTextbrush As New SolidBrush(x_TextColor)

                    DrawingSupport.DrawTextInRectangle(g, " " & Me.MarkerText, Graph.Markers.Font, x_MarkerValueTextbrush, Me.LayoutRectangle, x_MarkerValueStringFormat, Me.Orientation = TextOrientation.VerticalUp)
                End Using
            End Using
        End If
    End Sub
End Class

''' <summary>
''' The statistic class is the base class for the Statistic Panel display List
''' <seealso cref="StatisticsPanelDisplayList"/>
''' </summary>
Friend MustInherit Class Statistic ' no 'implements ICloneable'
    Friend Overridable Function IsCompatibleDefinition(ByVal p_DefinitionString As String) As Boolean
        ' Leading and trailing spaces are ignored, and case does not matter.
        Return StrComp(Trim(p_DefinitionString), DefinitionString, CompareMethod.Text) = 0
    End Function

    Private m_DefinitionOnly As Boolean

    Public Sub New(ByVal p_DefinitionOnly As Boolean)
        ' Set the internal variable           
        m_DefinitionOnly = p_DefinitionOnly
    End Sub

    Public ReadOnly Property DefinitionOnly() As Boolean
        Get
            Return m_DefinitionOnly
        End Get
    End Property

    Friend Sub CheckIfDefinitionOnly()
        If m_DefinitionOnly Then Throw New InvalidOperationException("This is a 'definition-only' statistic which contains no result value information.")
    End Sub

    Friend Overridable ReadOnly Property Redefinable() As Boolean
        Get
            Return False
        End Get
    End Property

    Friend Overridable Sub Redefine(ByVal p_ConfigurationString As String)
        ' By default, not redefinable.
    End Sub

    Friend Overridable Function RedefineInteractively(ByVal p_GraphContext As Graph, ByVal p_ParentForm As Windows.Forms.Form) As Boolean
        ' By default, not redefinable.
        Return Nothing
    End Function

    Public MustOverride ReadOnly Property DefinitionString() As String

    ''' <summary>
    ''' Returns the new title which is [Long Desc] [(<unit>)]: [statlabel]
    ''' </summary>
    ''' <param name="p_GraphContext">The Graph for which the statistic is displayed</param>
    Public MustOverride Default ReadOnly Property LabelText(p_GraphContext As Graph) As String

    ''' <summary>
    ''' Convenience property that gets the value text that is displayed next to the label text.
    ''' </summary>
    ''' <param name="p_GraphContext">The Graph for which the statistic is displayed</param>
    ''' <param name="p_SuppressModifiers">Whether modifiers are left out of the value text</param>
    Public MustOverride ReadOnly Property ValueText(p_GraphContext As Graph, Optional p_SuppressModifiers As Boolean = False) As String

    ''' <summary>
    ''' Returns the full equation like title which normally appears in the heading of the statistics panel.
    ''' </summary>
    ''' <param name="p_GraphContext">The Graph for which the statistic is displayed</param>
    Public Overridable ReadOnly Property EquationText(p_GraphContext As Graph) As String
        Get
            ' This throws for a definition-only statistic, because there is no value to show.
            CheckIfDefinitionOnly()
            Dim x_Equation As String = LabelText(p_GraphContext)
            If ValueIsEstimated Then
                x_Equation &= " ≈ " ' approximately equal
            Else
                x_Equation &= " = "
            End If
            ' Modifiers are left out, since the equation already shows "=" or "≈".
            x_Equation &= ValueText(p_GraphContext, True)
            Return x_Equation
        End Get
    End Property

    ''' <summary>
    ''' Read-only class member that return the Double value of the statistics.
    ''' </summary>
    Public MustOverride ReadOnly Property Value() As Double

    Public MustOverride ReadOnly Property ValueIsEstimated() As Boolean

End Class
