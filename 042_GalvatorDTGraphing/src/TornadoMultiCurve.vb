' A tornado curve bound to a TornadoDataSource. Precalculate asks the graph for the range of bar
' slots to size the domain axis. Calculate then turns each visible bar into a TornadoBar at its
' graph-assigned position, adds an optional baseline drawing and the tornado drawing, and returns
' their data bounds as the range request. The curve also keeps a complementary color, fill and
' hatch, which come from automatic values when formatting is automatic. Otherwise they are
' persisted in the curve's own block. Setters mark the graph dirty at calculation or drawing
' level.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Public Class TornadoMultiCurve
    Inherits TornadoBaseCurve

#Region " Construction, Serialization, and Initialization "

    ''' <summary>
    ''' The baseline starts as NaN, which means no baseline drawing is added until BaselineValue is
    ''' set.
    ''' </summary>
    Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_DataSource As TornadoDataSource, ByVal gr As GraphReader)
        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, CurveClassification.Standard, gr)
        m_DataSource = p_DataSource
        m_BaselineValue = Double.NaN

        ' Runs after the base constructor because it reads FillStyle, HatchStyle and
        ' FormattingIsAutomatic, and it consumes the next block of the same reader.
        InitializeStandardProperties_DerivedClass(gr)
    End Sub

    Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
        MyBase.Serialize(gw)
        ' Written right after the base data, matching the order in which the constructor reads it.
        SerializeStandardProperties(gw)
    End Sub

    Friend Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing Nothing applies the defaults without reading any stream.
        InitializeStandardProperties_DerivedClass(Nothing)
    End Sub

#End Region

#Region " Properties "

    Public Overrides ReadOnly Property CurveType() As CurveType
        Get
            Return CurveType.TornadoMultiCurve
        End Get
    End Property
    Friend ReadOnly Property TornadoMultiGraph() As TornadoMultiGraph
        Get
            Return CType(Graph, TornadoMultiGraph)
        End Get
    End Property
    Private m_DataSource As TornadoDataSource

    Friend ReadOnly Property TornadoDataSource() As TornadoDataSource
        Get
            Return m_DataSource
        End Get
    End Property
    Public Overrides ReadOnly Property DataSource() As DataSource
        Get
            Return m_DataSource
        End Get
    End Property
    Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = Nothing)
        ' Nothing is accepted and detaches the curve, after which Precalculate and Calculate
        ' return Nothing.
        If p_DataSource IsNot Nothing AndAlso Not TypeOf (p_DataSource) Is TornadoDataSource Then
            Throw New ArgumentException("DataSource")
        End If
        m_DataSource = CType(p_DataSource, TornadoDataSource)

        If p_NewDescription IsNot Nothing Then Description = p_NewDescription
        ' The whole graph is recalculated, because bar positions depend on which curves have data
        ' sources.
        Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub

#End Region

#Region " Standard Properties "

    Private Sub InitializeStandardProperties_DerivedClass(ByVal gr As GraphReader)
        ' Initialize with default settings.
        m_AutomaticComplementaryColor = Core.ColorUtil.StandardColor(1)
        ' Defaults are set first, so automatic formatting and older streams keep them. The fill
        ' and hatch copy the primary curve's current values.
        m_ComplementaryColor = m_AutomaticComplementaryColor
        m_ComplementaryFillStyle = FillStyle
        m_ComplementaryHatchStyle = HatchStyle

        ' Read settings from graph reader (if supplied).
        If gr IsNot Nothing Then
            ' Reading is wrapped in a block, and AdvanceToBlockEnd skips any bytes not consumed
            ' here. That keeps the reader aligned even when the version gate skips the fields.
            Dim curveOffset As Integer = gr.ReadBlockOffset(False)

            ' Complementary values are stored only for manual formatting; automatic values are
            ' rebuilt in ResolveAutomaticFormatting_InternalImplementation.
            If Not FormattingIsAutomatic Then

                ' Streams older than 1018 keep the defaults set above.
                If gr.Version >= 1018 Then
                    m_ComplementaryColor = gr.ReadColor
                    m_ComplementaryFillStyle = CType(gr.ReadByte, FillStyle)
                    m_ComplementaryHatchStyle = CType(gr.ReadByte, HatchStyle)
                End If
            End If
            gr.AdvanceToBlockEnd(curveOffset)
        End If
    End Sub

    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        ' Reserves a marker that SetBlockMarker fills in at the end, giving the reader the block
        ' length to skip to.
        Dim curveOffset As Integer = gw.ReserveBlockMarker(False)
        If Not FormattingIsAutomatic Then
            gw.Write(m_ComplementaryColor)
            gw.Write(CByte(m_ComplementaryFillStyle))
            gw.Write(CInt(m_ComplementaryHatchStyle))
        End If
        gw.SetBlockMarker(curveOffset, False)
    End Sub

#End Region

#Region " Baseline Value "

    Private m_BaselineValue As Double

    Public Property BaselineValue() As Double
        Get
            Return m_BaselineValue
        End Get
        Set(ByVal value As Double)
            ' A NaN never equals itself, so assigning NaN while the value is already NaN still
            ' marks the graph dirty.
            If value <> m_BaselineValue Then
                m_BaselineValue = value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

#End Region

#Region " Complementary Formatting "

    Private m_AutomaticComplementaryColor As Color

    <ComVisible(False)>
    Public Property AutomaticComplementaryColor() As Color
        Get
            Return m_AutomaticComplementaryColor
        End Get
        Set(ByVal value As Color)
            ' Only fully opaque colors are accepted, and any alpha other than 255 throws.
            If value.A <> 255 Then Throw New ArgumentException("AutomaticComplementaryColor")
            If Not Object.Equals(value, m_AutomaticComplementaryColor) Then
                m_AutomaticComplementaryColor = value
                ' This color only matters once it is resolved during automatic formatting, so the
                ' graph is marked dirty only in that mode.
                If FormattingIsAutomatic Then Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_ComplementaryColor As Color

    <ComVisible(False)>
    Public Property ComplementaryColor() As Color
        Get
            Return m_ComplementaryColor
        End Get
        Set(ByVal value As Color)
            m_ComplementaryColor = value
            ' Assigning Color.Empty leaves the formatting mode unchanged, while any other color
            ' switches the curve to manual formatting.
            If Not m_ComplementaryColor.IsEmpty Then FormattingIsAutomatic = False
            Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.CurveColorChange)
        End Set
    End Property
    Private m_ComplementaryFillStyle As FillStyle

    <ComVisible(False)>
    Public Property ComplementaryFillStyle() As FillStyle
        Get
            Return m_ComplementaryFillStyle
        End Get
        Set(ByVal value As FillStyle)
            ' The check uses the enum type of the current value, so any number outside FillStyle
            ' throws before anything changes.
            If Not [Enum].IsDefined(ComplementaryFillStyle.GetType, value) Then Throw New ArgumentOutOfRangeException("ComplementaryFillStyle")
            If value <> m_ComplementaryFillStyle Then
                m_ComplementaryFillStyle = value
                FormattingIsAutomatic = False
                Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_ComplementaryHatchStyle As HatchStyle

    <ComVisible(False)>
    Public Property ComplementaryHatchStyle() As HatchStyle
        Get
            Return m_ComplementaryHatchStyle
        End Get
        Set(ByVal value As HatchStyle)
            If Not [Enum].IsDefined(ComplementaryHatchStyle.GetType, value) Then Throw New ArgumentOutOfRangeException("ComplementaryHatchStyle")
            If value <> m_ComplementaryHatchStyle Then
                m_ComplementaryHatchStyle = value
                FormattingIsAutomatic = False
                ' A hatch style is visible only with hatched fill, so the redraw is requested only
                ' then. The switch to manual formatting happens either way.
                If m_ComplementaryFillStyle = Galvator.DT.Graphing.FillStyle.Hatched Then Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

#End Region

#Region " Graph Protocol "

    Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean
        ' Tornado curves draw only as bars.
        Return whichStyle = DrawingStyle.Bars
    End Function
    Friend Overrides Sub ResolveAutomaticFormatting_InternalImplementation()
        MyBase.ResolveAutomaticFormatting_InternalImplementation()

        ' Automatic Formatting - Resolve Automatic Values - Complementary Formatting
        m_ComplementaryColor = AutomaticComplementaryColor
        m_ComplementaryFillStyle = AutomaticFillStyle
        m_ComplementaryHatchStyle = AutomaticHatchStyle
    End Sub
    ''' <summary>
    ''' Returns the first non-None result from the drawings in order, with the curve as context
    ''' item. The drawing fills in the additional context.
    ''' </summary>
    Friend Overrides Function HitTest(x As Integer, y As Integer, ByRef p_ContextItem As Object, ByRef p_AdditionalContext As Object) As HitTestType
        If Drawings.Count <= 0 Then Return HitTestType.None
        For Each g As GraphDrawing In Drawings
            Dim result As HitTestType = g.HitTest(x, y, p_AdditionalContext)
            If result <> HitTestType.None Then
                p_ContextItem = Me
                Return result
            End If
        Next g
        Return HitTestType.None

    End Function
    Friend Overrides Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest
        If TornadoDataSource Is Nothing Then Return Nothing

        Dim minMaxBarLocations = TornadoMultiGraph.BarPositionRange(Me.Index)
        ' Pads one slot on each side. For example, slots -5 through -1 request a domain from -6 to
        ' 0.
        Return New AxisRequest(minMaxBarLocations.Item1 - 1, minMaxBarLocations.Item2 + 1, False, False)
    End Function
    Friend Overrides Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest
        Dim tornadoGraph As TornadoMultiGraph = CType(Graph, TornadoMultiGraph)
        Dim tornadoDS As TornadoDataSource = Me.TornadoDataSource

        If tornadoDS Is Nothing Then Return Nothing

        ' Sized for every bar and trimmed after the loop to the number actually kept.
        Dim bars(tornadoDS.NumBars - 1) As TornadoBar
        Dim emptyBarCounter As Integer = 0
        With tornadoDS
            For iBar As Integer = 0 To tornadoDS.NumBars - 1
                Dim barDef As TornadoBarDefinition = tornadoDS(iBar)
                Dim barPosition As Double = Me.TornadoMultiGraph.BarPosition(Me.Index, iBar)
                ' A NaN position marks a bar that is not drawn, such as a suppressed one. It is
                ' skipped without advancing emptyBarCounter, so the counter tracks kept bars.
                If Double.IsNaN(barPosition) Then Continue For
                ' In a one-sided tornado, a zero lower limit gives a bar from 0 up to the upper
                ' limit with only the upper label. Otherwise the bar runs from the lower limit to
                ' 0 with only the lower label.
                If tornadoDS.OneSidedTornado Then
                    If barDef.LowerLimit = 0 Then
                        bars(emptyBarCounter) = New TornadoBar(barDef.Name, barPosition, 0, barDef.UpperLimit, [String].Empty, barDef.UpperBarLabel(Me.Graph, tornadoDS.ValuesAreCoefficients), barDef.ShadingStyle, barDef.HitTestTag)
                    Else
                        bars(emptyBarCounter) = New TornadoBar(barDef.Name, barPosition, barDef.LowerLimit, 0, barDef(Me.Graph, tornadoDS.ValuesAreCoefficients), [String].Empty, barDef.ShadingStyle, barDef.HitTestTag)
                    End If
                Else
                    bars(emptyBarCounter) = New TornadoBar(barDef.Name, barPosition, barDef.LowerLimit, barDef.UpperLimit, barDef(Me.Graph, tornadoDS.ValuesAreCoefficients), barDef.UpperBarLabel(Me.Graph, tornadoDS.ValuesAreCoefficients), barDef.ShadingStyle, barDef.HitTestTag)
                End If
                emptyBarCounter = emptyBarCounter + 1
            Next iBar
            ' With no kept bars this resizes to an empty array.
            ReDim Preserve bars(emptyBarCounter - 1)
        End With

        If Not Double.IsNaN(m_BaselineValue) Then Drawings.Add(New TornadoBaselineDrawing(m_BaselineValue))
        ' Every curve's tornado shading is based on the first curve's baseline value, and
        ' one-sided tornados use 0 instead.
        Dim baseShading As Double = CType(tornadoGraph.Curves(0), TornadoMultiCurve).BaselineValue
        Drawings.Add(New TornadoDrawing(tornadoGraph, bars, CDbl(IIf(tornadoDS.OneSidedTornado, 0, baseShading))))
        ' Uses the combined bounds of all drawings, so a baseline outside the bars widens the
        ' requested range.
        Dim cachedBounds As RectangleD = Drawings.DataBounds
        Return New AxisRequest(cachedBounds.Left, cachedBounds.Right, True, True)

    End Function

#End Region

End Class
