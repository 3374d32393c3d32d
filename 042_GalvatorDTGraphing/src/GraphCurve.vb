' Defines the abstract base for every curve on a graph: shared formatting state, persistence of
' that state, brush and pen factories, legend drawing and per-curve custom marker and statistic
' data. A new curve takes the automatic defaults, picks a palette color unlike its siblings' and
' may then overwrite those values from a GraphReader block that SerializeStandardProperties writes
' in the same field order. Property setters flag work on the owning Graph through AddDirt rather
' than recomputing anything themselves. Layout must run before drawing, because it fills the
' effective, contrast and overlay colors that the useEffectiveColor brush and pen paths read.
' Derived classes supply the data source, the supported drawing styles and the calculation passes.
Option Explicit On
Option Strict On
Option Infer Off

Imports System.Drawing
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core

''' <summary>
''' Exposes a dual COM interface and serves as the base type for concrete curve kinds; sorting uses
''' IComparable, and IDisposable releases a held COM wrapper.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public MustInherit Class GraphCurve
    Implements IComparable, IDisposable

    '*******************************************************************************
    ' Constructor 
    '*******************************************************************************
    Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_Classificiation As CurveClassification, ByVal gr As GraphReader)
        ' Graph and collection are assigned first because InitializeStandardProperties walks
        ' Me.Curves and reads Graph.PlotArea.Color while choosing an unused automatic color.
        m_Graph = p_CurveCollection.Graph
        m_Curves = p_CurveCollection
        m_Classification = p_Classificiation

        'Standard properties
        m_ExcludeFromRangeAxisAutoscaling = False
        ' The Automatic* preferences are set before InitializeStandardProperties;
        ' ResolveAutomaticFormatting later copies them into the manual fields, and None means
        ' "choose by fallback".
        m_AutomaticPreferredDrawingStyle = DrawingStyle.None
        m_AutomaticPointStyle = PointStyle.None
        m_AutomaticLineWidth = LineWidth.Medium
        m_AutomaticLineStyle = LineStyle.Solid
        m_AutomaticFillStyle = FillStyle.GradientColor
        m_AutomaticHatchStyle = Drawing2D.HatchStyle.BackwardDiagonal
        ' With a non-Nothing reader, the fields set inside this call are then replaced by the
        ' persisted values; with Nothing, the fresh defaults and a newly chosen color remain.
        InitializeStandardProperties(gr, p_AutomaticFormattingIndex, False)
        m_InfoPanelXDataSuppressed = False
        m_InfoPanelXHeaderColor = Color.Empty
        m_InfoPanelXLabel = "X"
        m_InfoPanelYDataSuppressed = False
        m_InfoPanelYHeaderColor = Color.Empty
        m_InfoPanelYLabel = "Y"

        ' The drawing collection is created last; nothing earlier in construction touches it.
        m_Drawings = New DrawingCollection(Me)
    End Sub
    ''' <summary>
    ''' Copies the formatting and identity of an existing curve into a new instance that shares the
    ''' same Graph and CurveCollection. Info panel labels, header colors and suppression flags are
    ''' reset rather than copied, AutomaticIndependentBinningOfOverlays is not copied and so starts
    ''' False, and the custom marker and statistic collections start empty from their field
    ''' initializers.
    ''' </summary>
    Friend Sub New(ByVal p_SourceCurve As GraphCurve)
        m_Graph = p_SourceCurve.m_Graph
        m_Curves = p_SourceCurve.m_Curves
        m_Classification = p_SourceCurve.m_Classification

        m_ExcludeFromRangeAxisAutoscaling = p_SourceCurve.ExcludeFromRangeAxisAutoscaling
        m_AutomaticPreferredDrawingStyle = p_SourceCurve.m_AutomaticPreferredDrawingStyle
        m_AutomaticPointStyle = p_SourceCurve.m_AutomaticPointStyle
        m_AutomaticLineWidth = p_SourceCurve.m_AutomaticLineWidth
        m_AutomaticLineStyle = p_SourceCurve.m_AutomaticLineStyle
        m_AutomaticFillStyle = p_SourceCurve.AutomaticFillStyle
        m_AutomaticHatchStyle = p_SourceCurve.AutomaticHatchStyle
        m_Tag = p_SourceCurve.m_Tag
        m_Description = p_SourceCurve.m_Description
        m_CellLocation = p_SourceCurve.m_CellLocation
        m_UserRemovable = p_SourceCurve.m_UserRemovable
        m_AutoscalingMode = p_SourceCurve.m_AutoscalingMode
        m_AutomaticFormattingIndex = p_SourceCurve.m_AutomaticFormattingIndex
        m_AutomaticColor = p_SourceCurve.m_AutomaticColor
        m_FormattingIsAutomatic = p_SourceCurve.m_FormattingIsAutomatic
        m_Color = p_SourceCurve.m_Color
        m_PreferredDrawingStyle = p_SourceCurve.m_PreferredDrawingStyle
        m_PointStyle = p_SourceCurve.m_PointStyle
        m_LineWidth = p_SourceCurve.m_LineWidth
        m_LineStyle = p_SourceCurve.m_LineStyle
        m_FillStyle = p_SourceCurve.m_FillStyle
        m_HatchStyle = p_SourceCurve.m_HatchStyle

        'Unstandard Properties
        m_InfoPanelXDataSuppressed = False
        m_InfoPanelXHeaderColor = Color.Empty
        m_InfoPanelXLabel = "X"
        m_InfoPanelYDataSuppressed = False
        m_InfoPanelYHeaderColor = Color.Empty
        m_InfoPanelYLabel = "Y"

        m_Drawings = New DrawingCollection(Me)
    End Sub
    ''' <summary>
    ''' Identifies the concrete curve kind; ChangeCurveType in this base class compares against it
    ''' and accepts only the same kind.
    ''' </summary>
    Public MustOverride ReadOnly Property CurveType() As CurveType
    Public MustOverride ReadOnly Property DataSource() As DataSource
    Public MustOverride Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = Nothing)
    ''' <summary>
    ''' Decides which drawing styles this curve can render; PreferredDrawingStyle validation,
    ''' ActualDrawingStyle fallback and automatic formatting all depend on it.
    ''' </summary>
    Public MustOverride Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean

    ''' <summary>
    ''' First calculation pass, given the domain log-scale flag, returning an AxisRequest for axis
    ''' setup.
    ''' </summary>
    Friend MustOverride Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest
    ''' <summary>
    ''' Second calculation pass, run against a concrete domain interval and both axis log-scale
    ''' flags, returning an AxisRequest.
    ''' </summary>
    Friend MustOverride Function Calculate(ByVal domainMin As Double, ByVal domainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest

    '*******************************************************************************
    ' Used to preserve binary compatibility with older plugins.
    '*******************************************************************************
    Public Sub Reserved()

    End Sub

    '*******************************************************************************
    ' OnBeingRemoved event (internal)
    '*******************************************************************************
    Friend Event CurveBeingRemoved()
    ''' <summary>
    ''' Notifies in three stages: in-process listeners of CurveBeingRemoved first, then the COM
    ''' wrapper by a late-bound call to its CurveBeingRemovedPE method, then the graph's control
    ''' host with the Index read through the collection at the moment of the call.
    ''' </summary>
    Friend Overridable Sub OnBeingRemoved()
        RaiseEvent CurveBeingRemoved()
        If Not m_COMWrapperObject Is Nothing Then CallByName(m_COMWrapperObject, "CurveBeingRemovedPE", CallType.Method)
        If Not Graph.ControlHost Is Nothing Then Graph.ControlHost.RaiseCurveRemovedEvent(Index)
    End Sub


    '*******************************************************************************
    ' COMWrapperObject
    '*******************************************************************************
    Private m_COMWrapperObject As Object
    ''' <summary>
    ''' Holds an optional COM-side wrapper object; OnBeingRemoved calls into it, and disposal
    ''' releases it.
    ''' </summary>
    Public Property COMWrapperObject() As Object
        Get
            Return m_COMWrapperObject
        End Get
        Set(ByVal value As Object)
            ' A previously held wrapper gets FinalReleaseComObject, which drops every
            ' runtime-callable-wrapper reference to it, before the new value is stored; assigning
            ' Nothing therefore releases and clears the wrapper.
            If Not m_COMWrapperObject Is Nothing Then
                Marshal.FinalReleaseComObject(m_COMWrapperObject)
                m_COMWrapperObject = Nothing
            End If
            m_COMWrapperObject = value
        End Set
    End Property


    '*******************************************************************************
    ' Serialization Methods
    '*******************************************************************************
    Friend Overridable Sub Serialize(ByVal gw As GraphWriter)
        ' Derived curves that persist extra data extend this; the base writes only the standard
        ' property block.
        SerializeStandardProperties(gw)
    End Sub

    ''' <summary>
    ''' Keeps Tag, Description, CellLocation, UserRemovable, AutoscalingMode, formatting index and
    ''' automatic color, and resets only the formatting fields back to automatic defaults.
    ''' </summary>
    Friend Overridable Sub RestoreDefaults()
        InitializeStandardProperties(Nothing, 0, True)
    End Sub

    '*******************************************************************************
    ' Disposal
    '*******************************************************************************
    Private m_Disposed As Boolean
    ''' <summary>
    ''' The m_Disposed flag makes repeated calls no-ops; managed cleanup runs before unmanaged
    ''' cleanup, and finalization is suppressed only after both succeed.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        If Not m_Disposed Then
            DisposeManagedResources()
            DisposeUnmanagedResources()
            m_Disposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub
    ''' <summary>
    ''' Guards members that must not run after disposal; the exception message carries the runtime
    ''' type name of the concrete curve.
    ''' </summary>
    Friend Sub CheckDisposed()
        If m_Disposed Then Throw New ObjectDisposedException(Me.GetType().Name)
    End Sub
    ''' <summary>
    ''' Empty hook that derived curves extend to dispose managed objects they own.
    ''' </summary>
    Friend Overridable Sub DisposeManagedResources()

    End Sub
    ''' <summary>
    ''' Releases the COM wrapper through the same path the property setter uses, leaving the field
    ''' Nothing so a second release cannot happen.
    ''' </summary>
    Friend Overridable Sub DisposeUnmanagedResources()
        If Not m_COMWrapperObject Is Nothing Then
            Marshal.FinalReleaseComObject(m_COMWrapperObject)
            m_COMWrapperObject = Nothing
        End If
    End Sub

    '*******************************************************************************
    ' Excel-like export sort algorithm
    ' This represents a non-standard use of IComparable (it should be a natural
    ' order comparison), but should be acceptable as it is an internal use.
    '*******************************************************************************
    Friend Overridable Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' The cast throws an InvalidCastException for anything that is not a GraphCurve, so only
        ' curves may be sorted together.
        Dim curve2 As GraphCurve
        curve2 = CType(obj, GraphCurve)
        ' Comparing a curve with itself short-circuits to 0 without reading styles or colors.
        If curve2 Is Me Then Return 0

        'Use actual drawing styles, but substitute solid for bar
        Dim mDrawingStyle As DrawingStyle = ActualDrawingStyle
        ' Bars and Solid are treated as one group, so a bar curve and a solid curve are ordered
        ' only by color alpha and then Index.
        If mDrawingStyle = DrawingStyle.Bars Then mDrawingStyle = DrawingStyle.Solid
        Dim thatDrawingStyle As DrawingStyle = curve2.ActualDrawingStyle
        If thatDrawingStyle = DrawingStyle.Bars Then thatDrawingStyle = DrawingStyle.Solid

        ' Group order is Solid first, then Line, then Points. For example, Line against Points
        ' returns -1 and Points against Line returns 1, so points sort last and the filled shapes
        ' come first.
        If mDrawingStyle <> thatDrawingStyle Then
            Select Case mDrawingStyle
                Case DrawingStyle.Points
                    Return 1
                Case DrawingStyle.Line
                    If thatDrawingStyle = DrawingStyle.Points Then Return -1 Else Return 1
                Case DrawingStyle.Solid
                    Return -1
            End Select
        End If

        ' Inside one style group a more opaque Color sorts earlier: alpha 255 against 128 returns
        ' -1. This reads the manual Color, not EffectiveColor.
        If Color.A < curve2.Color.A Then
            Return 1
        ElseIf Color.A > curve2.Color.A Then
            Return -1
        Else
            ' The final tie-break is collection position, so equal style and alpha keep the
            ' curves' collection order.
            If Index < curve2.Index Then
                Return -1
            ElseIf Index > curve2.Index Then
                Return 1
            Else
                Return 0
            End If
        End If
    End Function

    '*******************************************************************************
    ' Graph
    '*******************************************************************************
    Private m_Graph As Graph
    ''' <summary>
    ''' The owning graph is fixed at construction; almost every setter uses it to record dirt.
    ''' </summary>
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property

    '*******************************************************************************
    ' Curves
    '*******************************************************************************
    Private m_Curves As CurveCollection
    ''' <summary>
    ''' The owning collection supplies Index, the sibling curves for color selection and the
    ''' fixed-collection rule for UserRemovable.
    ''' </summary>
    Friend ReadOnly Property Curves() As CurveCollection
        Get
            Return m_Curves
        End Get
    End Property

    '*******************************************************************************
    ' Index
    '*******************************************************************************
    Public ReadOnly Property Index() As Integer
        Get
            ' Index is not stored; it is looked up on every read, so it follows any reordering the
            ' collection makes.
            Return m_Curves.ItemPosition(Me)
        End Get
    End Property

    '*******************************************************************************
    ' Which type of Curve to be created.
    '*******************************************************************************
    Private m_Classification As CurveClassification
    ''' <summary>
    ''' Set at construction and optionally replaced when the stored property block is read.
    ''' </summary>
    Public ReadOnly Property Classification() As Graphing.CurveClassification
        Get
            Return m_Classification
        End Get
    End Property

    '*******************************************************************************
    ' Standard properties
    '*******************************************************************************
    Private m_ExcludeFromRangeAxisAutoscaling As Boolean
    ''' <summary>
    ''' Every assignment, even of the current value, flags a recalculation, because range
    ''' autoscaling is computed during calculation.
    ''' </summary>
    <ComVisible(False)> _
    Public Property ExcludeFromRangeAxisAutoscaling() As Boolean
        Get
            Return m_ExcludeFromRangeAxisAutoscaling
        End Get
        Set(ByVal value As Boolean)
            m_ExcludeFromRangeAxisAutoscaling = value
            m_Graph.AddDirt(DirtyState.Calculation)
        End Set
    End Property

    Private m_AutomaticPreferredDrawingStyle As DrawingStyle
    ''' <summary>
    ''' Used by ResolveAutomaticFormatting only when not None and supported by the curve; setting it
    ''' flags calculation, because the resolved style is chosen at that stage.
    ''' </summary>
    <ComVisible(False)> _
    Public Property AutomaticPreferredDrawingStyle() As DrawingStyle
        Get
            Return m_AutomaticPreferredDrawingStyle
        End Get
        Set(ByVal value As DrawingStyle)
            m_AutomaticPreferredDrawingStyle = value
            Me.Graph.AddDirt(DirtyState.Calculation)
        End Set
    End Property

    Private m_AutomaticPointStyle As PointStyle
    ''' <summary>
    ''' Used by ResolveAutomaticFormatting when not None; otherwise the point style is picked from
    ''' AutomaticFormattingIndex. Each set flags a redraw.
    ''' </summary>
    <ComVisible(False)> _
    Public Property AutomaticPointStyle() As PointStyle
        Get
            Return m_AutomaticPointStyle
        End Get
        Set(ByVal value As PointStyle)
            m_AutomaticPointStyle = value
            Me.Graph.AddDirt(DirtyState.Drawing)
        End Set
    End Property

    Private m_AutomaticLineWidth As LineWidth
    ''' <summary>
    ''' Copied unconditionally into LineWidth during automatic resolution; setting it flags a redraw
    ''' only.
    ''' </summary>
    <ComVisible(False)> _
    Public Property AutomaticLineWidth() As LineWidth
        Get
            Return m_AutomaticLineWidth
        End Get
        Set(ByVal value As LineWidth)
            m_AutomaticLineWidth = value
            Me.Graph.AddDirt(DirtyState.Drawing)
        End Set
    End Property

    Private m_AutomaticLineStyle As LineStyle
    ''' <summary>
    ''' Copied unconditionally into LineStyle during automatic resolution; setting it flags a redraw
    ''' only.
    ''' </summary>
    <ComVisible(False)> _
    Public Property AutomaticLineStyle() As LineStyle
        Get
            Return m_AutomaticLineStyle
        End Get
        Set(ByVal value As LineStyle)
            m_AutomaticLineStyle = value
            Me.Graph.AddDirt(DirtyState.Drawing)
        End Set
    End Property

    Private m_AutomaticFillStyle As Galvator.DT.Graphing.FillStyle
    ''' <summary>
    ''' Copied unconditionally into FillStyle during automatic resolution; setting it flags a redraw
    ''' only.
    ''' </summary>
    <ComVisible(False)> _
    Public Property AutomaticFillStyle() As Galvator.DT.Graphing.FillStyle
        Get
            Return m_AutomaticFillStyle
        End Get
        Set(ByVal value As Galvator.DT.Graphing.FillStyle)
            m_AutomaticFillStyle = value
            Graph.AddDirt(DirtyState.Drawing)
        End Set
    End Property

    Private m_AutomaticHatchStyle As Drawing2D.HatchStyle
    ''' <summary>
    ''' Copied unconditionally into HatchStyle during automatic resolution; setting it flags a
    ''' redraw only.
    ''' </summary>
    <ComVisible(False)> _
    Public Property AutomaticHatchStyle() As Drawing2D.HatchStyle
        Get
            Return m_AutomaticHatchStyle
        End Get
        Set(ByVal value As Drawing2D.HatchStyle)
            m_AutomaticHatchStyle = value
            Graph.AddDirt(DirtyState.Drawing)
        End Set
    End Property

    '************************************************************
    '* Structure Plot (m_AutomaticIndependentBinningOfOverlays) *
    '************************************************************
    Private m_AutomaticIndependentBinningOfOverlays As Boolean
    ''' <summary>
    ''' A plain Boolean with no initializer, so it is False until set, and the copy constructor does
    ''' not carry it over. Changes flag a recalculation.
    ''' </summary>
    <ComVisible(False)> _
    Public Property AutomaticIndependentBinningOfOverlays() As Boolean
        Get
            Return m_AutomaticIndependentBinningOfOverlays
        End Get
        Set(ByVal value As Boolean)
            m_AutomaticIndependentBinningOfOverlays = value
            m_Graph.AddDirt(DirtyState.Calculation)
        End Set
    End Property

    '*******************************************************************************
    ' CurveTypeConversion
    '*******************************************************************************
    <ComVisible(False)> _
    Public Overridable Function ChangeCurveType(ByVal p_NewCurveType As Galvator.DT.Graphing.CurveType, Optional ByVal p_DataSource As DataSource = Nothing, Optional ByVal p_NewDescription As String = Nothing) As GraphCurve
        ' The base implementation cannot convert between curve kinds; it throws unless the
        ' requested type equals this one, then swaps the data source (Nothing and the description
        ' are passed as given) and returns this same instance.
        If Not p_NewCurveType = Me.CurveType Then
            Throw New InvalidOperationException("The type of this graph curve can not be changed.")
        End If
        ChangeDataSource(p_DataSource, p_NewDescription)
        Return Me
    End Function

    '*******************************************************************************
    ' InitializeStandardProperties
    '*******************************************************************************
    Friend Overridable Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_RestoreDefaultsOperation As Boolean)
        ' The restore path skips this block, so Tag, Description, CellLocation, UserRemovable,
        ' AutoscalingMode, formatting index and automatic color survive a restore; only a fresh
        ' curve gets new identity values and a newly chosen automatic color.
        If Not p_RestoreDefaultsOperation Then
            m_Tag = ""
            m_Description = ""
            m_CellLocation = ""
            m_UserRemovable = False
            m_AutoscalingMode = CurveAutoscalingMode.DomainAndRange
            m_AutomaticFormattingIndex = p_AutomaticFormattingIndex
            ' GetUnusedAutomaticColor compares against the other curves already in the collection,
            ' so the color depends on what has been added before this curve.
            m_AutomaticColor = GetUnusedAutomaticColor()
        End If

        'Set the curve's color, etc., based on its automatic color and the
        'Automatic Preferred Drawing Style.
        m_FormattingIsAutomatic = True
        m_Color = m_AutomaticColor
        m_PreferredDrawingStyle = DrawingStyle.Line
        m_LineWidth = LineWidth.Medium
        m_LineStyle = LineStyle.Solid
        m_FillStyle = Galvator.DT.Graphing.FillStyle.GradientColor
        m_HatchStyle = Drawing2D.HatchStyle.BackwardDiagonal

        'A GraphReader was passed to us, so read in the automatic property
        'data, then advance to the end of the automatic property block (so
        'in case we've skipped some properties that don't apply to our 
        'version, we still advance to the end of the block).
        If Not gr Is Nothing Then
            ' The block offset read here marks where this property block ends in the stream;
            ' AdvanceToBlockEnd uses it afterwards.
            Dim blockEndHere As Integer = gr.ReadBlockOffset(False)
            m_Description = gr.ReadString
            m_UserRemovable = gr.ReadBoolean
            m_AutomaticFormattingIndex = gr.ReadByte
            m_AutomaticColor = gr.ReadColor
            ' The manual fields are stored only when automatic formatting is off, matching the
            ' write side; when automatic, the defaults set above stay in place until resolution.
            m_FormattingIsAutomatic = gr.ReadBoolean
            If Not m_FormattingIsAutomatic Then
                m_Color = gr.ReadColor
                m_PreferredDrawingStyle = CType(gr.ReadByte, DrawingStyle)
                m_LineWidth = CType(gr.ReadByte, LineWidth)
                m_LineStyle = CType(gr.ReadByte, LineStyle)
                m_FillStyle = CType(gr.ReadByte, FillStyle)
                m_HatchStyle = CType(gr.ReadInt32, Drawing2D.HatchStyle)
            End If
            ' Streams below version 1015 carry no classification, so the constructor argument is
            ' kept; streams below 1017 carry no tag, so Tag stays empty.
            If gr.Version >= 1015 Then
                m_Classification = CType(gr.ReadByte, CurveClassification)
            End If
            If gr.Version >= 1017 Then
                m_Tag = gr.ReadString()
            End If
            ' Skipping to the recorded end lets the reader ignore trailing fields it does not
            ' know, such as those written by a newer writer.
            gr.AdvanceToBlockEnd(blockEndHere)
        End If
    End Sub
    ''' <summary>
    ''' Writes the standard properties in exactly the order InitializeStandardProperties reads them;
    ''' any change here must be mirrored there. Classification and Tag are always written, and the
    ''' block marker is reserved up front and patched at the end so the reader can jump past the
    ''' block.
    ''' </summary>
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        Dim hereBlockMarker As Integer = gw.ReserveBlockMarker(False)
        gw.Write(m_Description)
        gw.Write(m_UserRemovable)
        gw.Write(m_AutomaticFormattingIndex)
        gw.Write(m_AutomaticColor)
        gw.Write(m_FormattingIsAutomatic)
        If Not m_FormattingIsAutomatic Then
            gw.Write(m_Color)
            gw.Write(CByte(m_PreferredDrawingStyle))
            gw.Write(CByte(m_LineWidth))
            gw.Write(CByte(m_LineStyle))
            gw.Write(CByte(m_FillStyle))
            gw.Write(CInt(m_HatchStyle))
        End If
        gw.Write(CByte(m_Classification))
        gw.Write(m_Tag)
        gw.SetBlockMarker(hereBlockMarker, False)
    End Sub

    '*******************************************************************************
    ' Description
    '*******************************************************************************
    Private m_Description As String
    ''' <summary>
    ''' An empty or whitespace-only stored description is replaced on read by a localized default
    ''' that carries the curve's one-based position.
    ''' </summary>
    Public Property Description() As String
        Get
            If String.IsNullOrWhiteSpace(m_Description) Then
                Return DefaultDescription
            Else
                Return m_Description
            End If
        End Get
        Set(ByVal value As String)
            ' Nothing is stored as an empty string; the fixed sentinel string is ignored entirely,
            ' leaving the current description in place.
            If value Is Nothing Then value = ""
            If value.CompareTo("NULL_A6B76C40-6C95-49D7-A1D9-3B40640F49C7") <> 0 AndAlso m_Description <> value Then
                ' Stored text is cut to at most 256 characters; the comparison with the current
                ' value happens before truncation.
                m_Description = Left(value, 256)
                Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.CurveDescriptionChange)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Passes Index + 1 into the localized template, so the curve at Index 2 gets a default built
    ''' with "3".
    ''' </summary>
    Friend Overridable ReadOnly Property DefaultDescription() As String
        Get
            Return m_Graph.GetString("Curve_DefaultDescription", CStr(Index + 1))
        End Get
    End Property

    '*******************************************************************************
    ' Tag (just a string that may be set by the user and queried in layout events, if desired)
    '*******************************************************************************
    Private m_Tag As String
    ''' <summary>
    ''' Free-form user text that the code never interprets; Nothing becomes an empty string, and no
    ''' dirt is flagged.
    ''' </summary>
    <ComVisible(False)> _
    Public Property Tag() As String
        Get
            Return m_Tag
        End Get
        Set(ByVal value As String)
            m_Tag = value
            If m_Tag Is Nothing Then m_Tag = ""
        End Set
    End Property

    '*******************************************************************************
    ' Cell Location
    '*******************************************************************************
    Private m_CellLocation As String
    ''' <summary>
    ''' Nothing becomes an empty string; an actual change flags only an info panel interior-data
    ''' refresh, with no calculation or drawing dirt.
    ''' </summary>
    Public Property CellLocation() As String
        Get
            Return m_CellLocation
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then value = ""
            If m_CellLocation <> value Then
                m_CellLocation = value
                Me.Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.InteriorDataChange)
            End If
        End Set
    End Property

    '*******************************************************************************
    ' UserRemovable
    '*******************************************************************************
    Private m_UserRemovable As Boolean
    ''' <summary>
    ''' Turning the flag on throws for a fixed curve collection; turning it off is always allowed.
    ''' </summary>
    Public Property UserRemovable() As Boolean
        Get
            Return m_UserRemovable
        End Get
        Set(ByVal value As Boolean)
            If value And Me.Curves.CollectionIsFixed Then
                Throw New InvalidOperationException(m_Graph.GetString("ExceptionMessage_FixedCurveCollection"))
            Else
                m_UserRemovable = value
            End If
        End Set
    End Property

    '*******************************************************************************
    ' AutoscalingMode (controls autoscaling of axis, as well as visibility on different image types)
    '*******************************************************************************
    Private m_AutoscalingMode As CurveAutoscalingMode
    ''' <summary>
    ''' Flags a recalculation only when the value actually changes.
    ''' </summary>
    Public Property AutoscalingMode() As CurveAutoscalingMode
        Get
            Return m_AutoscalingMode
        End Get
        Set(ByVal value As CurveAutoscalingMode)
            If Not value = m_AutoscalingMode Then
                m_AutoscalingMode = value
                Me.Graph.AddDirt(DirtyState.Calculation)
            End If
        End Set
    End Property

    '*******************************************************************************
    ' AutomaticColor
    ' For linked cells, which implement automatic coloring for Excel-like 
    ' color display, AutomaticFormattingIndex denotes the specific color series
    ' item the cell was originally assigned for display.  This allows for a 
    ' "snapback" to the original color if the cell is moved to another location.
    '*******************************************************************************
    Private m_AutomaticFormattingIndex As Byte
    ''' <summary>
    ''' Position in the standard color series that this curve was assigned; it also selects the
    ''' automatic point style, and it is persisted with the standard properties.
    ''' </summary>
    Friend ReadOnly Property AutomaticFormattingIndex() As Byte
        Get
            Return m_AutomaticFormattingIndex
        End Get
    End Property
    Private m_AutomaticColor As Color
    ''' <summary>
    ''' Only fully opaque colors are accepted (alpha 255); others throw. A change flags
    ''' recalculation only while formatting is automatic, because only then does this color reach
    ''' Color through resolution.
    ''' </summary>
    Public Property AutomaticColor() As Color
        Get
            Return m_AutomaticColor
        End Get
        Set(ByVal value As Color)
            If value.A <> 255 Then Throw New ArgumentException("AutomaticColor")
            If Not Object.Equals(value, m_AutomaticColor) Then
                m_AutomaticColor = value
                If m_FormattingIsAutomatic Then Me.Graph.AddDirt(DirtyState.Calculation)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Tries the 16 standard palette colors in order and returns the first one that is far enough
    ''' from the automatic colors of the curves positioned before this one and from the plot area
    ''' color; an opaque DarkGray is returned when every candidate fails.
    ''' </summary>
    <ComVisible(False)> _
    Public ReadOnly Property RecommendedAutomaticColor() As Color
        Get
            'Walk palette to find a succesful color.
            For rawpc As Integer = 0 To 15
                Dim candidateColor As Color = ColorUtil.StandardColor(rawpc)
                Dim OK As Boolean = True

                'Reject if the color is too close to any other curve's automatic color
                For i As Integer = 0 To Index - 1
                    Dim gCurve As GraphCurve = m_Curves.Item(i)
                    If Not gCurve Is Me And gCurve IsNot Nothing Then
                        ' The first two positions (0 and 1) need a larger distance, 0.165 against
                        ' 0.1 for later curves. A candidate 0.12 away from the curve at position 1
                        ' is rejected, while the same gap to the curve at position 5 passes.
                        Dim threshold As Double = If(i < 2, 0.165, 0.1)
                        If ColorUtil.ColorDistance(candidateColor, gCurve.AutomaticColor) < threshold Then
                            OK = False
                            Exit For
                        End If
                    End If
                Next i

                'Reject if the color is too close to the plot area color
                If ColorUtil.ColorDistance(candidateColor, Me.Graph.PlotArea.Color) < 0.1 Then
                    OK = False
                    Continue For
                End If

                If OK Then Return candidateColor
            Next rawpc

            Return Color.FromArgb(255, Color.DarkGray)
        End Get
    End Property
    ''' <summary>
    ''' Like RecommendedAutomaticColor, but it checks every other curve in the collection rather
    ''' than only the earlier ones, and it treats curves at positions 0 to 2 with the larger 0.165
    ''' threshold. It runs during construction, so the result depends on the curves present at that
    ''' moment.
    ''' </summary>
    Protected Function GetUnusedAutomaticColor() As Color
        'Walk palette to find a succesful color.
        For rawpc As Integer = 0 To 15
            Dim candidateColor As Color = ColorUtil.StandardColor(rawpc)
            Dim OK As Boolean = True

            'Reject if the color is too close to any other curve's automatic color
            For Each gCurve As GraphCurve In Me.Curves
                If Not gCurve Is Me And Not gCurve Is Nothing Then
                    Dim threshold As Double = If(gCurve.Index <= 2, 0.165, 0.1)
                    If ColorUtil.ColorDistance(candidateColor, gCurve.AutomaticColor) < threshold Then
                        OK = False
                        Exit For
                    End If
                End If
            Next gCurve

            'Reject if the color is too close to the plot area color
            If ColorUtil.ColorDistance(candidateColor, Me.Graph.PlotArea.Color) < 0.1 Then
                OK = False
                Continue For
            End If

            If OK Then Return candidateColor
        Next rawpc

        Return Color.FromArgb(255, Color.DarkGray)
    End Function

    '*******************************************************************************
    ' m_FormattingIsAutomatic (if False, Manual properties are used)
    '*******************************************************************************
    Private m_FormattingIsAutomatic As Boolean
    ''' <summary>
    ''' Turning automatic formatting on or off flags both a recalculation and an info panel color
    ''' refresh, but only on a real change; ResolveAutomaticFormatting sets the field directly and
    ''' so flags nothing.
    ''' </summary>
    Public Property FormattingIsAutomatic() As Boolean
        Get
            Return m_FormattingIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If Not m_FormattingIsAutomatic = value Then
                m_FormattingIsAutomatic = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveColorChange)
            End If
        End Set
    End Property


    '*******************************************************************************
    ' Manual graphing properties
    '*******************************************************************************
    Private m_Color As Color
    ''' <summary>
    ''' A non-empty color switches the curve to manual formatting; assigning Color.Empty stores the
    ''' empty color but leaves the automatic flag unchanged. Each set flags a redraw and an info
    ''' panel color refresh.
    ''' </summary>
    Public Property Color() As Color
        Get
            Return m_Color
        End Get
        Set(ByVal value As Color)
            m_Color = value
            If Not m_Color.IsEmpty Then FormattingIsAutomatic = False
            Me.Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.CurveColorChange)
        End Set
    End Property
    Private m_PreferredDrawingStyle As DrawingStyle
    ''' <summary>
    ''' Unsupported styles throw. A supported value always switches to manual formatting and flags a
    ''' recalculation, even when it equals the current style.
    ''' </summary>
    Public Property PreferredDrawingStyle() As DrawingStyle
        Get
            Return m_PreferredDrawingStyle
        End Get
        Set(ByVal value As DrawingStyle)
            If Not SupportsDrawingStyle(value) Then
                Throw New ArgumentOutOfRangeException("PreferredDrawingStyle")
            Else
                FormattingIsAutomatic = False
                m_PreferredDrawingStyle = value
                Me.Graph.AddDirt(DirtyState.Calculation)
            End If
        End Set
    End Property
    Private m_PointStyle As PointStyle
    ''' <summary>
    ''' Values outside the enum throw; assigning the current value does nothing and so does not
    ''' switch automatic formatting off.
    ''' </summary>
    Public Property PointStyle() As PointStyle
        Get
            Return m_PointStyle
        End Get
        Set(ByVal value As PointStyle)
            If Not [Enum].IsDefined(GetType(PointStyle), value) Then
                Throw New ArgumentOutOfRangeException("PointStyle")
            Else
                If value <> m_PointStyle Then
                    m_PointStyle = value
                    FormattingIsAutomatic = False
                    Me.Graph.AddDirt(DirtyState.Drawing)
                End If
            End If
        End Set
    End Property
    Private m_LineWidth As LineWidth
    ''' <summary>
    ''' Same validation and no-op-on-equal rule as PointStyle; a change forces manual formatting and
    ''' a redraw.
    ''' </summary>
    Public Property LineWidth() As LineWidth
        Get
            Return m_LineWidth
        End Get
        Set(ByVal value As LineWidth)
            If Not [Enum].IsDefined(GetType(LineWidth), value) Then
                Throw New ArgumentOutOfRangeException("LineWidth")
            Else
                If value <> m_LineWidth Then
                    m_LineWidth = value
                    FormattingIsAutomatic = False
                    Me.Graph.AddDirt(DirtyState.Drawing)
                End If
            End If
        End Set
    End Property
    Private m_LineStyle As LineStyle
    ''' <summary>
    ''' Same validation and no-op-on-equal rule as PointStyle; a change forces manual formatting and
    ''' a redraw.
    ''' </summary>
    Public Property LineStyle() As LineStyle
        Get
            Return m_LineStyle
        End Get
        Set(ByVal value As LineStyle)
            If Not [Enum].IsDefined(GetType(LineStyle), value) Then
                Throw New ArgumentOutOfRangeException("LineStyle")
            Else
                If value <> m_LineStyle Then
                    m_LineStyle = value
                    FormattingIsAutomatic = False
                    Me.Graph.AddDirt(DirtyState.Drawing)
                End If
            End If
        End Set
    End Property

    Private m_FillStyle As Galvator.DT.Graphing.FillStyle
    ''' <summary>
    ''' The enum type for validation is taken from the current value's runtime type. A change forces
    ''' manual formatting and a redraw.
    ''' </summary>
    Public Property FillStyle() As Galvator.DT.Graphing.FillStyle
        Get
            Return m_FillStyle
        End Get
        Set(ByVal value As Galvator.DT.Graphing.FillStyle)
            If Not [Enum].IsDefined(Me.FillStyle.GetType, value) Then
                Throw New ArgumentOutOfRangeException("FillStyle")
            Else
                If value <> m_FillStyle Then
                    m_FillStyle = value
                    FormattingIsAutomatic = False
                    Me.Graph.AddDirt(DirtyState.Drawing)
                End If
            End If
        End Set
    End Property

    'This is for exposed to client, new added 2007.6.9 
    Public Property HatchStyle_Int() As Integer
        Get
            ' Integer view of the hatch style for client callers, since HatchStyle itself is
            ' Friend; writes go through that setter, so undefined integers throw
            ' ArgumentOutOfRangeException.
            Return CInt(HatchStyle)
        End Get
        Set(ByVal value As Integer)
            HatchStyle = CType(value, Drawing2D.HatchStyle)
        End Set
    End Property
    Private m_HatchStyle As Drawing2D.HatchStyle
    Friend Property HatchStyle() As Drawing2D.HatchStyle
        Get
            Return m_HatchStyle
        End Get
        Set(ByVal value As Drawing2D.HatchStyle)
            ' A changed hatch style always forces manual formatting, but a redraw is flagged only
            ' when the current fill is Hatched, since other fills do not use it.
            If Not [Enum].IsDefined(Me.HatchStyle.GetType(), value) Then
                Throw New ArgumentOutOfRangeException("HatchStyle")
            Else
                If value <> m_HatchStyle Then
                    m_HatchStyle = value
                    FormattingIsAutomatic = False
                    If m_FillStyle = Galvator.DT.Graphing.FillStyle.Hatched Then Me.Graph.AddDirt(DirtyState.Drawing)
                End If
            End If
        End Set
    End Property

    '*******************************************************************************
    ' InfoPanelXLabel, InfoPanelYLabel
    '******************************************************************************
    Private m_InfoPanelXLabel As String
    ''' <summary>
    ''' The X and Y labels default to "X" and "Y" in both constructors; changes flag only the info
    ''' panel description, without a plot redraw.
    ''' </summary>
    Public Property InfoPanelXLabel() As String
        Get
            Return m_InfoPanelXLabel
        End Get
        Set(ByVal value As String)
            If Not m_InfoPanelXLabel = value Then
                m_InfoPanelXLabel = value
                Me.Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveDescriptionChange)
            End If
        End Set
    End Property
    Private m_InfoPanelYLabel As String
    Public Property InfoPanelYLabel() As String
        Get
            Return m_InfoPanelYLabel
        End Get
        Set(ByVal value As String)
            If Not m_InfoPanelYLabel = value Then
                m_InfoPanelYLabel = value
                Me.Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveDescriptionChange)
            End If
        End Set
    End Property

    Private m_InfoPanelXHeaderColor As Color
    ''' <summary>
    ''' Header colors start as Color.Empty; changes flag only an info panel color refresh.
    ''' </summary>
    Public Property InfoPanelXHeaderColor() As Color
        Get
            Return m_InfoPanelXHeaderColor
        End Get
        Set(ByVal value As Color)
            If Not value = m_InfoPanelXHeaderColor Then
                m_InfoPanelXHeaderColor = value
                m_Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveColorChange)
            End If
        End Set
    End Property
    Private m_InfoPanelYHeaderColor As Color
    Public Property InfoPanelYHeaderColor() As Color
        Get
            Return m_InfoPanelYHeaderColor
        End Get
        Set(ByVal value As Color)
            If Not value = m_InfoPanelYHeaderColor Then
                m_InfoPanelYHeaderColor = value
                m_Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveColorChange)
            End If
        End Set
    End Property

    Private m_InfoPanelXDataSuppressed As Boolean
    ''' <summary>
    ''' Suppression flags start False; a change is reported as a curve collection change to the info
    ''' panel.
    ''' </summary>
    Public Property InfoPanelXDataSuppressed() As Boolean
        Get
            Return m_InfoPanelXDataSuppressed
        End Get
        Set(ByVal value As Boolean)
            If Not value = m_InfoPanelXDataSuppressed Then
                m_InfoPanelXDataSuppressed = value
                Me.Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveCollectionChange)
            End If
        End Set
    End Property
    Private m_InfoPanelYDataSuppressed As Boolean
    Public Property InfoPanelYDataSuppressed() As Boolean
        Get
            Return m_InfoPanelYDataSuppressed
        End Get
        Set(ByVal value As Boolean)
            If Not value = m_InfoPanelYDataSuppressed Then
                m_InfoPanelYDataSuppressed = value
                Me.Graph.AddDirt(DirtyState.None, InfoPanelDirtyState.CurveCollectionChange)
            End If
        End Set
    End Property


    '*******************************************************************************
    ' ActualDrawingStyle
    '*******************************************************************************
    Friend Overridable ReadOnly Property ActualDrawingStyle() As DrawingStyle
        Get
            ' When the preferred style is unsupported, the fallback order is Points, Line, Bars,
            ' Solid, which is the reverse of the order automatic resolution uses.
            If Not SupportsDrawingStyle(m_PreferredDrawingStyle) Then
                If SupportsDrawingStyle(DrawingStyle.Points) Then Return DrawingStyle.Points
                If SupportsDrawingStyle(DrawingStyle.Line) Then Return DrawingStyle.Line
                If SupportsDrawingStyle(DrawingStyle.Bars) Then Return DrawingStyle.Bars
                If SupportsDrawingStyle(DrawingStyle.Solid) Then Return DrawingStyle.Solid
            Else
                Return m_PreferredDrawingStyle
            End If
        End Get
    End Property

    '*******************************************************************************
    ' ResolveAutomaticFormatting
    '*******************************************************************************
    Friend Sub ResolveAutomaticFormatting()
        ' Writes the field directly rather than through FormattingIsAutomatic, so resolving raises
        ' no dirt of its own.
        ResolveAutomaticFormatting_InternalImplementation()
        m_FormattingIsAutomatic = True
    End Sub
    ''' <summary>
    ''' Copies the automatic color into Color, then picks the preferred style: the automatic
    ''' preference if it is set and supported, otherwise the first supported of Solid, Bars, Line,
    ''' Points. A curve that supports none of these throws.
    ''' </summary>
    Friend Overridable Sub ResolveAutomaticFormatting_InternalImplementation()
        m_Color = m_AutomaticColor
        If m_AutomaticPreferredDrawingStyle <> DrawingStyle.None AndAlso SupportsDrawingStyle(m_AutomaticPreferredDrawingStyle) Then
            m_PreferredDrawingStyle = m_AutomaticPreferredDrawingStyle
        ElseIf SupportsDrawingStyle(DrawingStyle.Solid) Then
            m_PreferredDrawingStyle = DrawingStyle.Solid
        ElseIf SupportsDrawingStyle(DrawingStyle.Bars) Then
            m_PreferredDrawingStyle = DrawingStyle.Bars
        ElseIf SupportsDrawingStyle(DrawingStyle.Line) Then
            m_PreferredDrawingStyle = DrawingStyle.Line
        ElseIf SupportsDrawingStyle(DrawingStyle.Points) Then
            m_PreferredDrawingStyle = DrawingStyle.Points
        Else
            Throw New InvalidOperationException()
        End If

        ' Without an explicit automatic point style, each formatting index from 0 to 15 maps to a
        ' fixed symbol; for example index 2 gives CirclePlus, and any index above 15 gives X.
        If m_AutomaticPointStyle <> PointStyle.None Then
            m_PointStyle = m_AutomaticPointStyle
        Else
            Select Case m_AutomaticFormattingIndex
                Case 0
                    m_PointStyle = PointStyle.Plus
                Case 1
                    m_PointStyle = PointStyle.X
                Case 2
                    m_PointStyle = PointStyle.CirclePlus
                Case 3
                    m_PointStyle = PointStyle.SquareX
                Case 4
                    m_PointStyle = PointStyle.DiamondPlus
                Case 5
                    m_PointStyle = PointStyle.TriangleDown
                Case 6
                    m_PointStyle = PointStyle.TriangleUp
                Case 7
                    m_PointStyle = PointStyle.CircleFilled
                Case 8
                    m_PointStyle = PointStyle.SquareFilled
                Case 9
                    m_PointStyle = PointStyle.Diamond
                Case 10
                    m_PointStyle = PointStyle.Circle
                Case 11
                    m_PointStyle = PointStyle.DiamondFilled
                Case 12
                    m_PointStyle = PointStyle.SquareFilled
                Case 13
                    m_PointStyle = PointStyle.Square
                Case 14
                    m_PointStyle = PointStyle.TriangleUpFilled
                Case 15
                    m_PointStyle = PointStyle.CircleFilledWithLine
                Case Else
                    m_PointStyle = PointStyle.X
            End Select
        End If
        ' Line width, line style, fill and hatch come straight from the automatic preferences,
        ' with no support check.
        m_LineWidth = m_AutomaticLineWidth
        m_LineStyle = m_AutomaticLineStyle
        m_FillStyle = m_AutomaticFillStyle
        m_HatchStyle = m_AutomaticHatchStyle

    End Sub

    '*******************************************************************************
    ' Brush, Pen, and Color factories (using Graph's colors when necessary)
    '*******************************************************************************
    Friend Function CreateFillBrush(ByVal destRect As Rectangle, ByVal useEffectiveColor As Boolean, Optional ByVal useInvertedColor As Boolean = False) As Brush
        ' Dispatches on the current fill style; useEffectiveColor chooses between the
        ' layout-computed EffectiveColor and the raw Color, and hatched brushes take their
        ' background from the plot area.
        Select Case m_FillStyle
            Case FillStyle.SolidColor
                Return CreateSolidBrush(useEffectiveColor, False, useInvertedColor)
            Case FillStyle.GradientColor
                Return CreateGradientBrush(destRect, useEffectiveColor, useInvertedColor)
            Case FillStyle.Hatched
                Return CreateHatchedBrush(useEffectiveColor, useInvertedColor) 'takes base color from curve itself
            Case Else
                Throw New ArgumentOutOfRangeException(m_FillStyle.ToString)
        End Select
    End Function
    ''' <summary>
    ''' Builds a fill brush from explicit color, fill and hatch values by placing them in the
    ''' curve's fields, calling the main overload with useEffectiveColor False so the placed color
    ''' is used, and restoring the original fields in Finally, even when brush creation throws.
    ''' </summary>
    Friend Function CreateFillBrush(ByVal destRect As Rectangle, _
                                    ByVal colorToUse As Color, _
                                    ByVal fillStyleToUse As FillStyle, _
                                    ByVal hatchStyleToUse As Drawing2D.HatchStyle, _
                                    Optional ByVal useInvertedColor As Boolean = False) As Brush

        Dim save_Color As Color = Me.Color
        Dim save_FillStyle As FillStyle = Me.FillStyle
        Dim save_HatchStyle As Drawing2D.HatchStyle = Me.HatchStyle
        Try
            m_Color = colorToUse
            m_FillStyle = fillStyleToUse
            m_HatchStyle = hatchStyleToUse
            Return CreateFillBrush(destRect, False, useInvertedColor)
        Finally
            m_Color = save_Color
            m_FillStyle = save_FillStyle
            m_HatchStyle = save_HatchStyle
        End Try
    End Function
    ''' <summary>
    ''' Alpha is forced to 128 before any inversion; InvertColor builds a fully opaque color, so
    ''' when both flags are set the brush ends up opaque.
    ''' </summary>
    Friend Function CreateSolidBrush(ByVal useEffectiveColor As Boolean, Optional ByVal makeSemiTransparent As Boolean = False, Optional ByVal useInvertedColor As Boolean = False) As SolidBrush
        Dim brushColor As Color
        If useEffectiveColor Then
            brushColor = m_EffectiveColor
        Else
            brushColor = m_Color
        End If
        If makeSemiTransparent Then brushColor = Color.FromArgb(128, brushColor)
        If useInvertedColor Then brushColor = InvertColor(brushColor)

        Return New SolidBrush(brushColor)
    End Function
    ''' <summary>
    ''' 75 percent hatch with the curve color over black, used for highlighted legend entries.
    ''' </summary>
    Friend Function CreateHighlightingBrush() As Brush
        Return New System.Drawing.Drawing2D.HatchBrush(Drawing2D.HatchStyle.Percent75, Me.Color, Color.Black)
    End Function
    ''' <summary>
    ''' The background is the plot area color; on the raw-color path it takes the curve color's
    ''' alpha, so a curve with alpha 128 gets an equally translucent background. The
    ''' transparent-background option then fixes that alpha at 128.
    ''' </summary>
    Friend Function CreateHatchedBrush(ByVal useEffectiveColor As Boolean, _
                                       Optional ByVal useInvertedColor As Boolean = False, _
                                       Optional ByVal useTransparentBackground As Boolean = False) As Drawing2D.HatchBrush
        Dim savedPlotAreaColor As Color = Me.Graph.PlotArea.Color
        Dim foregroundColor As Color
        Dim backgroundColor As Color
        If useEffectiveColor Then
            foregroundColor = m_EffectiveColor
        Else
            foregroundColor = m_Color
            savedPlotAreaColor = System.Drawing.Color.FromArgb(CInt(m_Color.A), savedPlotAreaColor)
        End If
        If useInvertedColor Then
            foregroundColor = InvertColor(foregroundColor)
        End If
        If useTransparentBackground Then
            backgroundColor = System.Drawing.Color.FromArgb(128, savedPlotAreaColor)
            Return New System.Drawing.Drawing2D.HatchBrush(m_HatchStyle, foregroundColor, backgroundColor)
        Else
            Return New System.Drawing.Drawing2D.HatchBrush(m_HatchStyle, foregroundColor, savedPlotAreaColor)
        End If
    End Function
    ''' <summary>
    ''' destRect is a structure passed ByVal, so inflating it by one pixel per side changes only the
    ''' local copy: a 10x10 rectangle at (5,5) becomes 12x12 at (4,4) before the gradient toward the
    ''' graph foreground color is built.
    ''' </summary>
    Friend Function CreateGradientBrush(ByVal destRect As Rectangle, _
                                        ByVal useEffectiveColor As Boolean, _
                                        Optional ByVal useInvertedColor As Boolean = False) As Drawing2D.LinearGradientBrush
        Dim gradientColor As Color
        If useEffectiveColor Then
            gradientColor = m_EffectiveColor
        Else
            gradientColor = m_Color
        End If
        If useInvertedColor Then gradientColor = InvertColor(gradientColor)
        destRect.Inflate(1, 1)
        Return DrawingSupport.CreateGradientBrush(destRect, 2, gradientColor, Me.Graph.ForegroundColor)
    End Function
    ''' <summary>
    ''' Always width 1 and solid, regardless of LineWidth or LineStyle; used for outlines of point
    ''' symbols.
    ''' </summary>
    Friend Function CreateSolidPen(ByVal useEffectiveColor As Boolean) As Pen
        Dim pc As Color
        If useEffectiveColor Then
            pc = m_EffectiveColor
        Else
            pc = m_Color
        End If
        Return New Pen(pc, 1)
    End Function
    ''' <summary>
    ''' The thin-pen option overrides the configured width; color, line style and small-image
    ''' offsets go to DrawingSupport to build the styled pen.
    ''' </summary>
    Friend Overridable Function CreateDrawingPen(ByVal p_UseEffectiveColor As Boolean, Optional ByVal p_ThinPen As Boolean = False, Optional ByVal p_ApplyOffsetsForSmallImages As Boolean = False, Optional ByVal p_FormattingIndex As Integer = 1) As System.Drawing.Pen
        Dim clr As Color
        If p_UseEffectiveColor Then
            clr = m_EffectiveColor
        Else
            clr = m_Color
        End If

        Dim lw As LineWidth
        If p_ThinPen Then
            lw = Galvator.DT.Graphing.LineWidth.Thin
        Else
            lw = m_LineWidth
        End If

        Return DrawingSupport.CreateLineStylePen(clr, m_LineStyle, lw, p_ApplyOffsetsForSmallImages)
    End Function
    ''' <summary>
    ''' Inverts each channel and returns an opaque color. Results whose three channels all land
    ''' strictly between 110 and 150 are pushed to a distinct grey: an input of (120,120,120)
    ''' inverts to (135,135,135), whose average above 128 becomes (200,200,200), while (130,130,130)
    ''' inverts to (125,125,125) and becomes (60,60,60).
    ''' </summary>
    Friend Function InvertColor(ByVal p_Color As Color) As Color
        Dim invertedColor As Color = Color.FromArgb(255 - p_Color.R, 255 - p_Color.G, 255 - p_Color.B)
        Dim avg As Integer = CInt((CInt(invertedColor.R) + CInt(invertedColor.G) + CInt(invertedColor.B)) / 3)
        If invertedColor.R > 110 AndAlso invertedColor.R < 150 AndAlso invertedColor.G > 110 AndAlso invertedColor.G < 150 AndAlso invertedColor.B > 110 AndAlso invertedColor.B < 150 Then
            If avg > 128 Then avg = 200 Else avg = 60
            invertedColor = Color.FromArgb(avg, avg, avg)
        End If

        Return invertedColor
    End Function

    '*******************************************************************************
    ' EffectiveColor (Color to be used for plotting.)
    '*******************************************************************************
    Private m_EffectiveColor As Color
    ''' <summary>
    ''' Filled only by Layout from the plot area's adjustment of Color; before the first Layout it
    ''' holds the default empty color.
    ''' </summary>
    Public ReadOnly Property EffectiveColor() As Color
        Get
            Return m_EffectiveColor
        End Get
    End Property

    '*******************************************************************************
    ' ContrastColor (A color that contrasts with EffectiveColor, suitable for 
    ' text labeling.)
    '*******************************************************************************
    Private m_ConstrastColor As Color
    ''' <summary>
    ''' Filled only by Layout through the graph's contrast helper.
    ''' </summary>
    Public ReadOnly Property ContrastColor() As Color
        Get
            Return m_ConstrastColor
        End Get
    End Property

    '*******************************************************************************
    ' OverlayColor (50% EffectiveColor and 50% black/white whichever has most contrast).
    ' This is used for dark overlay interior regions, for curves such
    ' as boxplots and histograms that may overlay each other.
    '*******************************************************************************
    Private m_OverlayColor As Color
    ''' <summary>
    ''' Filled only by Layout.
    ''' </summary>
    Public ReadOnly Property OverlayColor() As Color
        Get
            Return m_OverlayColor
        End Get
    End Property

    '*******************************************************************************
    ' ResetCalculationState
    '*******************************************************************************
    Friend Overridable Sub ResetCalculationState()
        ' Clears the drawings produced by the previous calculation so the next pass starts from an
        ' empty collection.
        m_Drawings.Clear()
    End Sub

    '*******************************************************************************
    ' Custom Markers Methods
    '*******************************************************************************
    Public Sub CustomMarkerClearData(Optional ByVal p_InternalMarkerName As String = "")
        ' An empty name replaces the whole collection; a named entry is removed only after a
        ' lookup confirms it exists, since Collection.Remove throws for an unknown key. Either way
        ' a recalculation is flagged.
        If p_InternalMarkerName = "" Then m_CustomMarkerDataCollection = New Collection() Else If Not CustomMarkerGetData(p_InternalMarkerName) Is Nothing Then m_CustomMarkerDataCollection.Remove(p_InternalMarkerName)
        Me.Graph.AddDirt(DirtyState.Calculation)
    End Sub
    ''' <summary>
    ''' The marker name must already exist on the graph. An existing entry under that name is
    ''' removed first so Add does not hit a duplicate key, and text that is empty after trimming
    ''' leaves the marker cleared. An anchor equal to exactly 1.01e300 is treated as NaN, the same
    ''' as omitting it.
    ''' </summary>
    Public Sub CustomMarkerSetData(ByVal p_InternalMarkerName As String, ByVal p_MarkerText As String, Optional ByVal p_XAnchorValue As Double = Double.NaN, Optional ByVal p_YAnchorValue As Double = Double.NaN)
        If Me.Graph.Markers.ItemByName(p_InternalMarkerName) Is Nothing Then Throw New ArgumentException("InternalMarkerName")

        p_MarkerText = Trim(p_MarkerText)
        If p_XAnchorValue = 1.01 * 10 ^ 300 Then p_XAnchorValue = Double.NaN
        If p_YAnchorValue = 1.01 * 10 ^ 300 Then p_YAnchorValue = Double.NaN
        CustomMarkerClearData(p_InternalMarkerName)
        If p_MarkerText <> "" Then
            Dim cmd As New CustomMarkerCurveData(p_InternalMarkerName, p_MarkerText, p_XAnchorValue, p_YAnchorValue)
            m_CustomMarkerDataCollection.Add(cmd, p_InternalMarkerName)
        End If
    End Sub

    ''' <summary>
    ''' Keyed by the internal marker name; VB Collection keys compare without regard to case.
    ''' </summary>
    Private m_CustomMarkerDataCollection As New Collection
    Friend Function CustomMarkerGetData(ByVal p_InternalMarkerName As String) As CustomMarkerCurveData
        ' Collection.Item throws for a missing key; the error is swallowed and Nothing is returned
        ' instead.
        On Error Resume Next
        CustomMarkerGetData = CType(m_CustomMarkerDataCollection.Item(p_InternalMarkerName), CustomMarkerCurveData)
        If (Err.Number <> 0) Then CustomMarkerGetData = Nothing
        On Error GoTo 0
    End Function

    '*******************************************************************************
    ' Custom Statistics Methods
    '*******************************************************************************
    Public Sub CustomStatisticClearData(Optional ByVal p_InternalName As String = "")
        ' Same removal rule as CustomMarkerClearData: an empty name clears everything, a missing
        ' named key is silently ignored, and a recalculation is flagged.
        If p_InternalName = "" Then m_CustomStatisticCollection = New Collection() Else If Not CustomStatisticGetData(p_InternalName) Is Nothing Then m_CustomStatisticCollection.Remove(p_InternalName)
        Me.Graph.AddDirt(DirtyState.Calculation)
    End Sub
    ''' <summary>
    ''' Unlike markers, the name is not checked against the graph and an empty label is still
    ''' stored; any previous entry under the same name is replaced.
    ''' </summary>
    Public Sub CustomStatisticSetData(ByVal p_InternalName As String, ByVal p_Label As String, ByVal p_Value As Double, ByVal p_FormattingStyle As NumberFormatUsage)
        p_Label = Trim(p_Label)
        CustomStatisticClearData(p_InternalName)
        ' The range scale passed to the statistic is -1 when there is no data source or the data
        ' source is not valid, and otherwise the source's RangeScaleX.
        Dim cs As New CustomStatistic(p_InternalName, p_Label, p_Value, p_FormattingStyle, If(Me.DataSource Is Nothing OrElse Not Me.DataSource.IsValid(), -1, Me.DataSource.RangeScaleX))
        m_CustomStatisticCollection.Add(cs, p_InternalName)
    End Sub

    Private m_CustomStatisticCollection As New Collection
    ''' <summary>
    ''' Returns Nothing instead of throwing when the name is not present.
    ''' </summary>
    Friend Function CustomStatisticGetData(ByVal p_InternalName As String) As CustomStatistic
        On Error Resume Next
        CustomStatisticGetData = CType(m_CustomStatisticCollection.Item(p_InternalName), CustomStatistic)
        If (Err.Number <> 0) Then CustomStatisticGetData = Nothing
        On Error GoTo 0
    End Function

    '*******************************************************************************
    ' Layout methods
    '*******************************************************************************
    Friend Overridable Sub ResetLayout()
        ' Delegates to the drawing collection so each drawing can drop its own layout state.
        m_Drawings.ResetLayout()
    End Sub
    ''' <summary>
    ''' Must run before any drawing that asks for effective colors, because it sets the effective,
    ''' contrast and overlay colors that those brushes and pens read.
    ''' </summary>
    Friend Overridable Sub Layout(ByVal g As System.Drawing.Graphics, ByVal p_ThumbnailMode As Boolean)
        m_EffectiveColor = Me.Graph.PlotArea.EffectiveColor(Me.Color)
        m_ConstrastColor = Me.Graph.ConstrastColor(Me.Color)
        Dim curveColor As Color = Color
        Dim blendColor As Color
        ' Blends toward black when the curve color contrasts with black by more than 0.2,
        ' otherwise toward white.
        If ColorUtil.ColorContrast(Color, System.Drawing.Color.Black) > 0.2 Then
            blendColor = System.Drawing.Color.Black
        Else
            blendColor = System.Drawing.Color.White
        End If
        ' Each channel is the rounded midpoint: curve (200,100,0) blended with black gives
        ' (100,50,0), and blended with white it would give (228,178,128) after CInt's banker's
        ' rounding of 227.5 and 127.5.
        m_OverlayColor = System.Drawing.Color.FromArgb(CInt(0.5 * curveColor.R + 0.5 * blendColor.R), CInt(0.5 * curveColor.G + 0.5 * blendColor.G), CInt(0.5 * curveColor.B + 0.5 * blendColor.B))

        m_Drawings.Layout(g, p_ThumbnailMode)
    End Sub

    '*******************************************************************************
    ' HitTest
    '*******************************************************************************
    Friend Overridable Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef p_ContextItem As Object, ByRef p_AdditionalContext As Object) As HitTestType
        ' The base curve reports no hit and clears both ByRef outputs; derived curves replace this
        ' with their own geometry.
        p_ContextItem = Nothing
        p_AdditionalContext = Nothing
        Return HitTestType.None
    End Function

    '*******************************************************************************
    ' Drawings collection
    '*******************************************************************************
    Private m_Drawings As DrawingCollection
    ''' <summary>
    ''' Owned by this curve and created in both constructors; calculation clears it and layout
    ''' passes through it.
    ''' </summary>
    Friend ReadOnly Property Drawings() As DrawingCollection
        Get
            Return m_Drawings
        End Get
    End Property


    ''' <summary>
    ''' Valid indexes run from 0 to DrawingCount - 1; anything else throws. The caller gets a new
    ''' DrawingInfo built from the drawing at that index.
    ''' </summary>
    Public Function DrawingGetInfo(ByVal p_DrawingIndex As Integer) As DrawingInfo
        If p_DrawingIndex < 0 Or p_DrawingIndex > m_Drawings.Count - 1 Then Throw New ArgumentOutOfRangeException("DrawingIndex")
        Return New DrawingInfo(m_Drawings.Item(p_DrawingIndex))
    End Function
    ''' <summary>
    ''' Reflects the drawings from the latest calculation; it is 0 after ResetCalculationState.
    ''' </summary>
    Public ReadOnly Property DrawingCount() As Integer
        Get
            Return m_Drawings.Count
        End Get
    End Property

    '*******************************************************************************
    ' GetLegendBitmap
    '*******************************************************************************
    <ComVisible(False)> _
    Public Function GetLegendBitmap(ByVal p_Size As Size) As Bitmap
        ' The caller owns the returned bitmap and must dispose it; no background is painted first,
        ' unlike SaveLegendImage.
        Dim bm As Bitmap = New System.Drawing.Bitmap(p_Size.Width, p_Size.Height)
        Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(bm)
            DrawLegendImage(g, New Rectangle(0, 0, p_Size.Width, p_Size.Height))
        End Using
        Return bm
    End Function

    '*******************************************************************************
    ' DrawLegendImage
    '*******************************************************************************
    Friend Sub DrawLegendImage(ByVal g As System.Drawing.Graphics, _
                               ByVal destRect As Rectangle, _
                               Optional ByVal p_IsHighlighted As Boolean = False, _
                               Optional ByVal p_IsInvertedColor As Boolean = False)
        'Draw DrawingStyle symbol with color, style, and width
        Dim cx As Integer = CInt((destRect.X + destRect.Right) / 2.0#)
        ' The center point is the midpoint of the destination rectangle; the point symbol is drawn
        ' one pixel above it.
        Dim cy As Integer = CInt((destRect.Y + destRect.Bottom) / 2.0#)
        ' The graphics state is saved before clipping and restored at Quit on every normal path,
        ' so the caller's clip region is left as it was.
        Dim savedGraphicsState As System.Drawing.Drawing2D.GraphicsState = g.Save()
        g.SetClip(destRect)

        ' While the graph shows an error, the legend is a plain filled box in the effective color;
        ' GoTo leaves the Using blocks, which disposes the brush and pen before the state is
        ' restored.
        If (m_Graph.ErrorText.Length > 0) Then
            Using br As SolidBrush = CreateSolidBrush(True)
                Using pn As New Pen(Me.Graph.ForegroundColor)
                    g.FillRectangle(br, destRect)
                    ' Width - 1 and Height - 1 keep the one-pixel border inside the rectangle,
                    ' because DrawRectangle covers one extra pixel on the right and bottom.
                    g.DrawRectangle(pn, destRect.X, destRect.Y, destRect.Width - 1, destRect.Height - 1)
                    GoTo Quit
                End Using
            End Using
        End If

        Select Case ActualDrawingStyle
            Case DrawingStyle.Points
                Using br As SolidBrush = CreateSolidBrush(True)
                    Using pn As System.Drawing.Pen = Me.CreateSolidPen(True)
                        Using fPen As New Pen(Me.Graph.ForegroundColor)
                            ' Size 4 symbol in the curve's point style, with fill and outline in
                            ' the effective color and the graph foreground pen passed alongside.
                            DrawingSupport.DrawSymbol(g, m_PointStyle, 4, New Point(cx, cy - 1), _
                               br, pn, fPen, False)
                        End Using
                    End Using
                End Using

            Case DrawingStyle.Line
                ' A horizontal line across the full width at the vertical center, using the
                ' configured width and style with small-image offsets applied.
                Using pen As Pen = Me.CreateDrawingPen(True, False, True)
                    g.DrawLine(pen, destRect.X, cy, destRect.Right, cy)
                End Using

            Case DrawingStyle.Solid, DrawingStyle.Bars
                Dim br As Brush = Nothing
                Try
                    ' Highlighted Tornado curves fill with their complementary color, fill and
                    ' hatch; other highlighted curves use the hatched highlighting brush.
                    If p_IsHighlighted Then
                        ' use complementary colors in legend
                        If TypeOf Me Is TornadoMultiCurve Then
                            Dim tcurve As TornadoMultiCurve = CType(Me, TornadoMultiCurve)
                            br = tcurve.CreateFillBrush(destRect, tcurve.ComplementaryColor, tcurve.ComplementaryFillStyle, tcurve.ComplementaryHatchStyle)
                        Else
                            br = Me.CreateHighlightingBrush()
                        End If
                    Else
                        br = Me.CreateFillBrush(destRect, True)
                    End If

                    Using pn As New Pen(Me.Graph.ForegroundColor)
                        g.FillRectangle(br, destRect)
                        g.DrawRectangle(pn, destRect.X, destRect.Y, destRect.Width - 1, destRect.Height - 1)
                    End Using
                Finally
                    ' The brush is created in different branches, so it is disposed in Finally
                    ' rather than through Using.
                    If Not br Is Nothing Then br.Dispose()
                End Try

            Case Else
                ' Reached when ActualDrawingStyle yields a style other than the four handled
                ' above.
                Throw New ArgumentOutOfRangeException(Me.ActualDrawingStyle.ToString)
        End Select
Quit:
        g.Restore(savedGraphicsState)
    End Sub

    '*******************************************************************************
    ' SaveLegendImage
    '*******************************************************************************
    Public Sub SaveLegendImage(ByVal p_DestFileName As String, Optional ByVal p_ImageWidth As Integer = -1, Optional ByVal p_ImageHeight As Integer = -1)
        ' Writes a legend swatch to a file on a background of the graph's background color.
        ' Missing or non-positive sizes default to 16 pixels scaled by font scaling, so a scaling
        ' of 1.5 gives 24x24.
        Using bgBrush As Brush = New SolidBrush(Me.Graph.BackgroundColor)
            If p_ImageWidth <= 0 Then p_ImageWidth = CInt(16 * m_Graph.FontScaling)
            If p_ImageHeight <= 0 Then p_ImageHeight = CInt(16 * m_Graph.FontScaling)

            Using destBM As Bitmap = New Bitmap(p_ImageWidth, p_ImageHeight)
                Dim destRect As New Rectangle(0, 0, p_ImageWidth, p_ImageHeight)
                Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(destBM)
                    g.FillRectangle(bgBrush, destRect)
                    DrawLegendImage(g, destRect)
                End Using
                ' The image is always encoded as BMP, whatever extension the file name carries.
                destBM.Save(p_DestFileName, System.Drawing.Imaging.ImageFormat.Bmp)
            End Using
        End Using
    End Sub

End Class
