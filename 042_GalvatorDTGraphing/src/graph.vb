Option Explicit On

Imports System
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing.Layout
Imports Galvator.DT.Graphing.Dialog
Imports Galvator.DT.XLUtil


''' <summary>
''' Base class for every chart type. It owns the sub-objects (title, legend, axes, plot area,
''' curves, delimiters, markers) and runs them in a fixed cycle: calculate, then lay out, then
''' draw. Dirty bits decide which stages run again. Members marked ComVisible(False) take or
''' return .NET drawing types and are hidden from the COM class interface.
''' </summary>
<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)>
Public MustInherit Class Graph
    Implements IDisposable

    '/////////////////////////////////////////////////////////////////////////////
    '   ***************************  Static/Class Members  **************************
    '/////////////////////////////////////////////////////////////////////////////
    Public Const DEFAULT_TEXT As String = "{DEFAULT}"
    ' Some static objects used by the print methods.
    Private Shared s_PrintDocument As New PrintDocument()
    ' When drawing a graph, a certain amount of white margin is left between the edge of the bitmap/printing region and
    ' the graph image.  This serves several purposes:
    '   * Separates the graph image itself from the excel chart borders, which are often drawn the same color as the
    '     graph background.
    '   * Separates the graph image from the text background in Excel.  Text background will often mirror the color of
    '     underlying graphic elements.
    Private Const STANDARD_BORDER_SIZE As Integer = 8

    ' In thumbnail mode, the border is instead drawn two pixels on all sides.  The reason is so that selected graphs in the
    ' Excel UI are fully visible.  Thumbnail graphs are designed to be drawn with very small dimensions (1 inch or smaller).
    ' An 8 pixel border would be too large for that case.
    Private Const THUMBNAIL_BORDER_SIZE As Integer = 2

    ''' <summary>GetDeviceCaps index: horizontal pixels per logical inch.</summary>
    Private Const LOGPIXELSX As Integer = 88

    <DllImport("gdi32.dll", EntryPoint:="GetDeviceCaps")>
    Private Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
    End Function

    ''' <summary>
    ''' The default page orientation is landscape for every print from this process.
    ''' </summary>
    Shared Sub New()
        ' Initialize required properties of the static print document object.
        With s_PrintDocument
            .DocumentName = "Galvator Graph"
            .DefaultPageSettings.Landscape = True
        End With
    End Sub

    '/////////////////////////////////////////////////////////////////////////////
    '   ****************************  Instance Members  *****************************
    '/////////////////////////////////////////////////////////////////////////////
    ' -- Properties determined at constructor time --
    Private m_AppContext As ProductContext
    Private m_WinFormsContext As WinFormsProductContext
    Private m_AppDebugLog As DebugLog
    Private m_GraphUsage As GraphUsage
    Private m_StringServer As OldStringServer
    ' -- Sub objects --
    Private m_NumberFormatter As GraphNumberFormatter
    Private m_Title As GraphTitle
    Private m_Legend As Legend
    Private m_XAxis As GraphAxis
    Private m_YAxis As GraphAxis
    Private m_SecondaryYAxis As GraphAxis
    Private m_PlotArea As PlotArea
    Private m_Curves As CurveCollection
    Private m_Delimiters As DelimiterCollection
    Private m_Markers As MarkerCollection
    ' -- Properties of the graph as a whole --
    Private m_Tag As String
    Private m_BackgroundColor As Color
    '    Empty represents the "Automatic" background, which can vary.
    Private m_ForegroundColor As Color
    '    Empty represents the "Automatic" foreground, which can vary.
    ' Background and foreground colors
    ' Following is not really a "property" of the graph, but is kind of treated that way.
    Private m_CumulativeDescendingPercentiles As Boolean
    ' -- Thumbnail related properties --
    Private m_ThumbnailText As String = ""
    ' -- Other-Behavioral state properties --
    Private m_CustomErrorText As String = ""
    ' "" if no error.  Otherwise, error message.
    ' -- Calculation, layout and drawing state --
    ' Dirty state
    Private m_DirtyState As DirtyState
    Private m_PreferredPercentilesHash As Integer = 0 ' Used to detect when user changes the underlying preference
    ' A mechanism is provided for catching exceptions in the calculation, layout or drawing step, and feeding these
    '  exceptions back to the calculateXXX or layoutXXX methods so that they thrown on future calculateXXX or layoutXXX
    '  calls.
    Private m_CalculationException As Exception
    Private m_LayoutException As Exception
    Private m_DrawingException As Exception
    '  Another mechanism is provided to capture the stack trace at the point of the exception.
    Private m_DebugStackTrace As String
    ' Layout state persisted for later drawing
    Private m_DebugLayout As Boolean
    Private m_DPIScaleFactor As Double = 1.0
    Private m_LayoutSuccessful As Boolean
    Private m_LayoutRect As Rectangle
    ' The smaller, usable area after the border is applied to the full client area.
    Private m_BorderlessLayoutRect As Rectangle
    ' -- Host control reference and related state --
    Private m_ControlHost As GraphHostInterface
    Private m_ControlHostBitmap As Bitmap

    ' Drawing state
    Private m_BackgroundBrush As Brush, m_BackgroundPen As Pen
    Private m_ForegroundPen As Pen, m_ForegroundBrush As Brush
    Private m_ForegroundSemitransparentBrush As Brush
    ' Miscellaneous state data
    Private m_DebugMessage As String
    ' dispose state
    Private m_Disposed As Boolean = False

    ''' <summary>
    ''' The MustOverride factory and check members below are called from the base constructor.
    ''' In VB the base constructor runs before derived field initializers and constructor
    ''' bodies, so overrides must not depend on derived instance state.
    ''' </summary>
    Friend MustOverride Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean
    Friend MustOverride Function CreateAxis(ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis
    Friend MustOverride Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
    Friend MustOverride Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
    Friend MustOverride Function CreateLegend(ByVal gr As GraphReader) As Legend

    ' routines needed by the derived class which stores the actual stats in the graph
    Friend MustOverride ReadOnly Property MagicNumber As Integer

    Public MustOverride ReadOnly Property GraphType As GraphType

    ''' <summary>
    ''' Indexed default property: graph(curveType) tells whether this graph type supports that
    ''' curve type.
    ''' </summary>
    Default Public MustOverride ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean

    Public Sub Reserved()

    End Sub

    ''' <summary>
    ''' The legacy path builds its own per-process debug log and a LegacyContext from the
    ''' language. The debug log is kept in m_AppDebugLog before the common construction runs.
    ''' </summary>
    Friend Sub New(
        ByVal p_Usage As GraphUsage,
        ByVal p_Language As LanguageID,
        ByVal p_SerializationString As String
    )
        ' Legacy Constructor
        Dim baseAppID As Integer = System.Diagnostics.Process.GetCurrentProcess().Id()
        ' The file name is keyed by process id, so process 4242 writes PalGraph8_4242.log.
        Dim logFileNamePrefix As String = "PalGraph8_" + baseAppID.ToString() + ".log"
        Dim legacyDebugLog As DebugLog = New DebugLog(logFileNamePrefix, LogEnabledState.Enabled)

        Dim legacyAppContext As LegacyContext = New LegacyContext(p_Language, legacyDebugLog)

        CommonContructorLegacy(p_Usage, p_SerializationString, legacyAppContext, legacyDebugLog)
    End Sub

    ''' <summary>
    ''' Constructs from a supplied product context. No debug log is created on this path.
    ''' </summary>
    Friend Sub New(
        ByVal p_Usage As GraphUsage,
        ByVal p_SerializationString As String,
        ByVal p_AppContext As ProductContext
    )
        CommonContructor(p_Usage, p_SerializationString, p_AppContext)
    End Sub

    Private Sub CommonContructorLegacy(
        ByVal p_Usage As GraphUsage,
        ByVal p_SerializationString As String,
        ByVal p_AppContext As ProductContext,
        ByVal p_appDebugLog As DebugLog
    )
        m_AppDebugLog = p_appDebugLog
        CommonContructor(p_Usage, p_SerializationString, p_AppContext)
    End Sub

    ''' <summary>Common constructor/deserializer for graphs.</summary>
    ''' <param name="p_SerializationString"></param>
    Private Sub CommonContructor(
        ByVal p_Usage As GraphUsage,
        ByVal p_SerializationString As String,
        ByVal p_AppContext As ProductContext
    )
        ' Library initialization is checked before any resource or string lookup.
        GraphLibrary.CheckInitialization()

        ' make sure that class is up and ready to accept calls
        If Not GraphUsageIsCompatible(p_Usage) Then
            Throw New ArgumentException("Usage is not compatible with this graph type.")
        End If

        m_AppContext = p_AppContext
        ' This is Nothing unless the context is a WinForms context. WinFormsProductContext
        ' then throws.
        m_WinFormsContext = TryCast(p_AppContext, WinFormsProductContext)

        ' capture the app info
        m_StringServer = New OldStringServer("Galvator.DT.Graphing.StringResources", p_AppContext.Language, Me.GetType().Assembly, "", "", False)

        ' Create a graphReader object that will walk thru the serialized object
        ' (a graphReader object will be created even if no input string.
        ' this makes later code simpler as it doesn't need to check for valid data each pass)
        Dim gr As GraphReader = Nothing

        ' With no serialization string, gr stays Nothing and every initializer and factory
        ' falls back to its defaults.
        If Not String.IsNullOrEmpty(p_SerializationString) Then
            gr = GraphReader.FromSerializionString(p_SerializationString)
            ' The stream must start with this graph type's MagicNumber. Writer and reader both
            ' use the same value, so it must stay fixed per graph type.
            gr.BeginReadingGraph(MagicNumber)
        End If

        ' Read in our data or get default values...

        ' initialize all members
        InitializeStandardProperties(gr)

        ' Sub-objects are created in this fixed order and each reads its own data from the
        ' same reader.
        m_NumberFormatter = CreateNumberFormatter(gr)
        m_Title = New GraphTitle(Me, gr)
        m_Legend = CreateLegend(gr)
        m_XAxis = CreateAxis(AxisPosition.XAxis, gr)
        m_YAxis = CreateAxis(AxisPosition.YAxis, gr)
        ' The plot area is created after both primary axes because it takes their
        ' ManualScalingAllowed. m_XAxis and m_YAxis must therefore be non-null.
        m_PlotArea = New PlotArea(Me, (m_XAxis.ManualScalingAllowed And m_YAxis.ManualScalingAllowed), gr)
        ' The secondary Y axis may be Nothing. Every use of it is null-checked.
        m_SecondaryYAxis = CreateAxis(AxisPosition.SecondaryYAxis, gr)
        m_Curves = CreateCurveCollection(gr)
        m_Delimiters = CreateDelimiters(gr)
        m_Markers = CreateMarkers(gr)
        ConstructDerivedClassSubObjects(gr)

        ' make sure all elements are marked as dirty
        ' do this after creating all graph members because this will call the legend update routine which could try to access affected subsystems
        m_DebugLayout = False
        m_LayoutSuccessful = False
        AddDirt(DirtyState.All, InfoPanelDirtyState.None)

        ' The reader is closed only after every sub-object has read from it.
        If Not gr Is Nothing Then gr.Close()
    End Sub

    ' to be overridden by specific graphs if a number formatter is needed
    Friend Overridable Function CreateNumberFormatter(gr As GraphReader) As GraphNumberFormatter
        Return New GraphNumberFormatter(Nothing, Nothing, Nothing, Nothing, gr)
    End Function

    ''' <summary>
    ''' The base class has no markers. Every marker use is null-checked.
    ''' </summary>
    Friend Overridable Function CreateMarkers(gr As GraphReader) As MarkerCollection
        Return Nothing
    End Function

    Friend Overridable Function ConstructDefaultLegendStatisticCollection() As SelectableStatCollection
        Return Nothing
    End Function

    ' to be overridden by derived classes if they have any sub objects that need to be constructed at creation time
    ' (AFTER those created by base class construction above, and NOT during deserialization).
    Friend Overridable Sub ConstructDerivedClassSubObjects(gr As GraphReader)
        ' Called last during construction, after all base sub-objects exist, with the same
        ' reader.
        Return
    End Sub

    ''' <summary>
    ''' The writer is closed even if serialization throws. Only the encoded string leaves this
    ''' method.
    ''' </summary>
    Public Function SerializeToString() As String
        Dim gw As New GraphWriter
        Try
            Serialize(gw)
            Return gw.GetEncodedString
        Finally
            gw.Close()
        End Try
    End Function

    Private Sub Serialize(gw As GraphWriter)
        ' The MagicNumber written here is the one BeginReadingGraph checks when the string is
        ' read back.
        gw.StartWritingGraph(Me.MagicNumber)

        ' call serialzation routine for all items which have some persistent data/config state.
        SerializeStandardProperties(gw)
        If Not m_NumberFormatter Is Nothing Then m_NumberFormatter.Serialize(gw)
        If Not m_Title Is Nothing Then m_Title.Serialize(gw)
        If Not m_Legend Is Nothing Then m_Legend.Serialize(gw)
        If Not m_PlotArea Is Nothing Then m_PlotArea.Serialize(gw)
        If Not m_XAxis Is Nothing Then m_XAxis.Serialize(gw)
        If Not m_YAxis Is Nothing Then m_YAxis.Serialize(gw)
        If Not m_Curves Is Nothing Then m_Curves.Serialize(gw)
        If Not m_Delimiters Is Nothing Then m_Delimiters.Serialize(gw)
        If Not m_Markers Is Nothing Then m_Markers.Serialize(gw)
        ' Derived data is written after all base sub-objects.
        SerializeDerivedClassSubObjects(gw)

        ' stop the writing process
        gw.FinishWritingGraph()
    End Sub

    ' to be overridden by derived classes if they have any sub objects that need to be serizlied at the end
    Friend Overridable Sub SerializeDerivedClassSubObjects(gw As GraphWriter)

    End Sub

    ''' <summary>
    ''' Passing Nothing to InitializeStandardProperties resets the graph's own properties to
    ''' defaults. Each sub-object then resets its own.
    ''' </summary>
    Public Overridable Sub RestoreDefaults()
        ' restores all original values to the graph and all of its subobjects

        InitializeStandardProperties(Nothing)
        If Not m_NumberFormatter Is Nothing Then m_NumberFormatter.RestoreDefaults()
        If Not m_Title Is Nothing Then m_Title.RestoreDefaults()
        If Not m_Legend Is Nothing Then m_Legend.RestoreDefaults()
        If Not m_XAxis Is Nothing Then m_XAxis.RestoreDefaults()
        If Not m_YAxis Is Nothing Then m_YAxis.RestoreDefaults()
        If Not m_PlotArea Is Nothing Then m_PlotArea.RestoreDefaults()
        If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.RestoreDefaults()
        If Not m_Curves Is Nothing Then m_Curves.RestoreDefaults()
        If Not m_Delimiters Is Nothing Then m_Delimiters.RestoreDefaults()
        If Not m_Markers Is Nothing Then m_Markers.RestoreDefaults()
        ' Every stage and every info panel is dirtied because anything may have changed.
        AddDirt(DirtyState.All, InfoPanelDirtyState.All)
    End Sub

    ''' <summary>
    ''' Dispose is idempotent. Managed sub-objects are disposed first, then GDI objects and the
    ''' host bitmap.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose

        If Not m_Disposed Then
            DisposeManagedResources()
            DisposeUnmanagedResources()
            m_Disposed = True
            GC.SuppressFinalize(Me)
        End If

    End Sub

    Protected Sub CheckDisposed()
        If m_Disposed Then
            Throw New ObjectDisposedException(Me.GetType.Name)
        End If
    End Sub

    Protected Overridable Sub DisposeManagedResources()
        ' With Resume Next, a failure disposing one sub-object does not stop the rest. Each
        ' field is set to Nothing after its Dispose.
        On Error Resume Next

        If Not m_Title Is Nothing Then m_Title.Dispose() : m_Title = Nothing
        If Not m_Legend Is Nothing Then m_Legend.Dispose() : m_Legend = Nothing
        If Not m_XAxis Is Nothing Then m_XAxis.Dispose() : m_XAxis = Nothing
        If Not m_YAxis Is Nothing Then m_YAxis.Dispose() : m_YAxis = Nothing
        If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.Dispose() : m_SecondaryYAxis = Nothing
        If Not m_PlotArea Is Nothing Then m_PlotArea.Dispose() : m_PlotArea = Nothing
        If Not m_Curves Is Nothing Then m_Curves.Dispose() : m_Curves = Nothing
        If Not m_Delimiters Is Nothing Then m_Delimiters.Dispose() : m_Delimiters = Nothing
        If Not m_Markers Is Nothing Then m_Markers.Dispose() : m_Markers = Nothing

        On Error GoTo 0
    End Sub

    Protected Overridable Sub DisposeUnmanagedResources()
        On Error Resume Next

        ' Common pens and brushes normally exist only during a draw. This catches any left
        ' over.
        DisposeCommonGraphicsObjects()
        If Not m_ControlHostBitmap Is Nothing Then m_ControlHostBitmap.Dispose() : m_ControlHostBitmap = Nothing

        On Error GoTo 0
    End Sub

    ' Language management
    Public ReadOnly Property Language() As LanguageID
        Get
            Return m_AppContext.Language
        End Get
    End Property

    <ComVisible(False)>
    Public ReadOnly Property LanguageC As Core.Language
        Get
            Return m_AppContext.Language
        End Get
    End Property

    Public Function GetString(ByVal whichString As String) As String
        Return m_StringServer.GetString(whichString, Nothing, Nothing, Nothing, Nothing)
    End Function

    Public Function GetString(ByVal whichString As String, ByVal arg0 As Object) As String
        Return m_StringServer.GetString(whichString, CStr(arg0), Nothing, Nothing, Nothing)
    End Function

    Public Function GetString(ByVal whichString As String, ByVal arg0 As Object, ByVal arg1 As Object) As String
        Return m_StringServer.GetString(whichString, CStr(arg0), CStr(arg1), Nothing, Nothing)
    End Function

    Friend ReadOnly Property AppContext As ProductContext
        Get
            Return m_AppContext
        End Get
    End Property

    Friend ReadOnly Property WinFormsProductContext As WinFormsProductContext
        Get
            ' Throws unless the context passed to the constructor is a WinFormsProductContext.
            If m_WinFormsContext Is Nothing Then
                Throw New InvalidOperationException("Invalid product context.")
            End If

            Return m_WinFormsContext
        End Get
    End Property

    ' host related properties
    Public ReadOnly Property ControlHost() As GraphHostInterface
        Get
            Return m_ControlHost
        End Get
    End Property

    Friend Sub SetControlHost(ByVal theHost As GraphHostInterface)
        m_ControlHost = theHost
        ' A new host invalidates layout, and the host's interaction state is reset with it.
        AddDirt(DirtyState.Layout, InfoPanelDirtyState.All)
    End Sub

    ' sub graph object access
    Public ReadOnly Property Title() As GraphTitle
        Get
            Return m_Title
        End Get
    End Property

    Public ReadOnly Property Legend() As Legend
        Get
            Return m_Legend
        End Get
    End Property

    Public ReadOnly Property XAxis() As GraphAxis
        Get
            Return m_XAxis
        End Get
    End Property

    Public ReadOnly Property YAxis() As GraphAxis
        Get
            Return m_YAxis
        End Get
    End Property

    Public ReadOnly Property SecondaryYAxis() As GraphAxis
        Get
            Return m_SecondaryYAxis
        End Get
    End Property

    ''' <summary>
    ''' Only the X and Y axes are checked. The secondary Y axis is never the domain axis. This
    ''' returns Nothing if neither axis has AxisType.Domain.
    ''' </summary>
    Friend Overridable ReadOnly Property DomainAxis As GraphAxis
        Get
            If m_XAxis.AxisType = AxisType.Domain Then
                Return m_XAxis
            ElseIf m_YAxis.AxisType = AxisType.Domain Then
                Return m_YAxis
            Else
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same rule as DomainAxis, for AxisType.Range.
    ''' </summary>
    Friend Overridable ReadOnly Property RangeAxis As GraphAxis
        Get
            If m_XAxis.AxisType = AxisType.Range Then
                Return m_XAxis
            ElseIf m_YAxis.AxisType = AxisType.Range Then
                Return m_YAxis
            Else
                Return Nothing
            End If
        End Get
    End Property


    Public ReadOnly Property PlotArea() As PlotArea
        Get
            Return m_PlotArea
        End Get
    End Property

    Public ReadOnly Property Curves() As CurveCollection
        Get
            Return m_Curves
        End Get
    End Property

    Public ReadOnly Property Delimiters() As DelimiterCollection
        Get
            Return m_Delimiters
        End Get
    End Property

    Public ReadOnly Property Markers() As MarkerCollection
        Get
            Return m_Markers
        End Get
    End Property

    Friend ReadOnly Property NumberFormatter() As GraphNumberFormatter
        Get
            Return m_NumberFormatter
        End Get
    End Property

    Public Property NumberFormattingIsAutomatic As Boolean
        Get
            Return m_NumberFormatter.Automatic
        End Get
        Set(value As Boolean)
            ' An unchanged value returns early so no recalculation is triggered.
            If value = m_NumberFormatter.Automatic Then Return
            m_NumberFormatter.Automatic = value
            AddDirt(DirtyState.Calculation)
        End Set
    End Property

    ' Indexed dealing with number formatting strings is exposed because they are needed in a lot
    ' of places.



    Public Property NumberFormat(p_WhichFormat As NumberFormatUsage) As String
        Get
            Return m_NumberFormatter.Item(p_WhichFormat).FormattingString
        End Get
        Set(value As String)
            ' Setting any format, even to its current string, turns automatic formatting off
            ' and forces a recalculation.
            m_NumberFormatter(p_WhichFormat).FormattingString = value
            m_NumberFormatter.Automatic = False
            AddDirt(DirtyState.Calculation)
        End Set
    End Property
    Public Property ExcelCellNumberFormat(p_WhichFormat As NumberFormatUsage) As String
        Get
            ' Only the UserDefined and StatisticYDimensioned formats carry a spreadsheet cell
            ' format.
            If p_WhichFormat <> NumberFormatUsage.UserDefined And
                p_WhichFormat <> NumberFormatUsage.StatisticYDimensioned Then

                Throw New InvalidOperationException("ExcelCellNumberFormat property does not apply to this number format.")
            End If

            Return m_NumberFormatter.Item(p_WhichFormat).ExcelCellNumberFormat
        End Get
        Set(value As String)
            If p_WhichFormat <> NumberFormatUsage.UserDefined And
                p_WhichFormat <> NumberFormatUsage.StatisticYDimensioned Then

                Throw New InvalidOperationException("ExcelCellNumberFormat property does not apply to this number format.")
            End If

            ' No dirt is added. This value does not affect the drawn graph in this class.
            m_NumberFormatter.Item(p_WhichFormat).ExcelCellNumberFormat = value
        End Set
    End Property


    ' local graph config properties
    Friend Overridable Sub InitializeStandardProperties(gr As GraphReader)
        m_Tag = ""
        ' Default background color is "automatic" which could change depending on how the
        '  graph is used.
        m_BackgroundColor = Color.Empty
        m_ForegroundColor = Color.Empty
        m_CumulativeDescendingPercentiles = False
        ' Defaults are set first, so a missing block or a Nothing reader leaves them in place.
        If (Not gr Is Nothing) AndAlso gr.SeekOffset(OffsetTableItem.BaseGraphStandardProperties) Then
            ' Empty color represents "automatic".
            m_BackgroundColor = gr.ReadColor
            m_ForegroundColor = gr.ReadColor
            m_CumulativeDescendingPercentiles = gr.ReadBoolean()

            If (gr.Version >= 1017) Then
                ' Older streams carry no tag, and m_Tag stays "".
                m_Tag = gr.ReadString
            End If
        End If

    End Sub

    ''' <summary>
    ''' The write order must match the read order in InitializeStandardProperties: background,
    ''' foreground, descending flag, tag. The offset is recorded so the reader can seek straight
    ''' to this block.
    ''' </summary>
    Friend Overridable Sub SerializeStandardProperties(gw As GraphWriter)
        gw.WriteCurrentOffset(OffsetTableItem.BaseGraphStandardProperties)
        gw.Write(m_BackgroundColor)
        gw.Write(m_ForegroundColor)
        gw.Write(m_CumulativeDescendingPercentiles)
        ' The tag is always written, while the reader reads it only for stream version 1017 or
        ' later.
        gw.Write(m_Tag)
    End Sub

    <ComVisible(False)>
    Public Property Tag As String
        Get
            Return m_Tag
        End Get
        Set(value As String)
            m_Tag = value

            ' Nothing becomes "" so serialization always writes a string.
            If m_Tag Is Nothing Then
                m_Tag = ""
            End If
        End Set
    End Property

    Friend ReadOnly Property BackgroundColorIsAutomatic As Boolean
        Get
            Return m_BackgroundColor.IsEmpty
        End Get
    End Property

    Public Property BackgroundColor() As Color
        Get
            If m_BackgroundColor.IsEmpty Then
                Return AutomaticBackgroundColor
            Else
                Return m_BackgroundColor
            End If
        End Get
        Set(ByVal value As Color)
            ' Any partial alpha is forced to opaque, so (128, 255, 0, 0) is stored as (255,
            ' 255, 0, 0). Color.Empty passes through unchanged and means automatic.
            If Not value.IsEmpty AndAlso value.A < 255 Then
                ' All background colors must be totally opaque. 
                value = Color.FromArgb(255, value)
            End If
            ' Comparing with the stored value keeps automatic (Empty) distinct from an
            ' explicit white.
            If m_BackgroundColor <> value Then
                m_BackgroundColor = value
                AddDirt(DirtyState.Drawing)
            End If
        End Set
    End Property

    ''' <summary>
    ''' The automatic background used whenever no explicit color is stored.
    ''' </summary>
    Friend ReadOnly Property AutomaticBackgroundColor() As Color
        Get
            ' If I change this at some point, make it also return a constant color in some other namespace for OptionsControl
            '  which does not use this property.
            Return Color.White
        End Get
    End Property

    Friend ReadOnly Property ForegroundColorIsAutomatic As Boolean
        Get
            Return m_ForegroundColor.IsEmpty
        End Get
    End Property

    Public Property ForegroundColor() As Color
        Get
            If m_ForegroundColor.IsEmpty Then
                Return AutomaticForegroundColor
            Else
                Return m_ForegroundColor
            End If
        End Get
        Set(ByVal value As Color)
            ' The foreground keeps its alpha. The semitransparent brush replaces it with 195
            ' anyway.
            If m_ForegroundColor <> value Then
                m_ForegroundColor = value
                AddDirt(DirtyState.Drawing)
            End If
        End Set
    End Property

    Friend ReadOnly Property AutomaticForegroundColor() As Color
        Get
            Return Color.Black
        End Get
    End Property

    Public Property CumulativeDescendingPercentiles() As Boolean
        Get
            Return m_CumulativeDescendingPercentiles
        End Get
        Set(ByVal value As Boolean)
            If value <> m_CumulativeDescendingPercentiles Then
                m_CumulativeDescendingPercentiles = value
                AddDirt(DirtyState.Layout)
            End If
        End Set
    End Property


    Public Property CustomErrorText As String
        Get
            If m_CustomErrorText Is Nothing Then
                Return ""
            Else
                Return m_CustomErrorText
            End If
        End Get
        Set(value As String)
            ' Nothing is normalized to "", so "" is the only "no error" value.
            If value Is Nothing Then value = ""
            If value <> m_CustomErrorText Then
                m_CustomErrorText = value
                AddDirt(If(value = "", DirtyState.Calculation, DirtyState.Drawing), InfoPanelDirtyState.All)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Priority order: custom text, then calculation, layout and drawing exceptions. "" when
    ''' none is set.
    ''' </summary>
    Public ReadOnly Property ErrorText As String
        Get
            ' Non-GraphingException errors come back as a generic localized message, not their
            ' own text.
            If Not m_CustomErrorText Is Nothing AndAlso m_CustomErrorText <> "" Then
                Return m_CustomErrorText
            ElseIf Not m_CalculationException Is Nothing Then
                Return GraphExceptionText(m_CalculationException)
            ElseIf Not m_LayoutException Is Nothing Then
                Return GraphExceptionText(m_LayoutException)
            ElseIf Not m_DrawingException Is Nothing Then
                Return GraphExceptionText(m_DrawingException)
            Else
                Return ""
            End If
        End Get
    End Property
    ' Alternative text that will be rendered when the project explorer needs a small representation of the chart
    Public Property ThumbnailText As String
        Get
            Return m_ThumbnailText
        End Get
        Set(value As String)
            ' Strings.Trim returns "" for Nothing, so this is never Nothing.
            value = Trim(value)
            m_ThumbnailText = value
        End Set
    End Property

    Friend ReadOnly Property DPIScaleFactor As Double
        Get
            Return m_DPIScaleFactor
        End Get
    End Property
    Friend Property DebugMessage As String
        Get
            Return m_DebugMessage
        End Get
        Set(value As String)
            m_DebugMessage = value
        End Set
    End Property

    '***************************************************************************
    '                      DrawingObjects
    '***************************************************************************

    Public Overridable Property GlobalDataSource As DataSource
        Get
            Return Nothing
        End Get
        Set
            ' The base graph accepts only Nothing. Derived classes that use a data source
            ' override this.
            If (Value IsNot Nothing) Then
                Throw New InvalidOperationException("This graph does not use a global data source.")
            End If
        End Set
    End Property

    Private Sub CreateCommonGraphicsObjects()
        ' Dispose of outlived common graphics objects and create a fresh copy.
        ' The reason is that as the graphics colors get modified, these objects become out of date.  Having them
        '  created fresh and only for the life of the current drawing operation makes life much easier.
        DisposeCommonGraphicsObjects()
        ' A fresh set is built for each draw from the current effective colors, including the
        ' automatic ones.
        m_BackgroundBrush = New SolidBrush(BackgroundColor)
        m_BackgroundPen = New Pen(BackgroundColor)
        m_ForegroundPen = New Pen(ForegroundColor)
        m_ForegroundBrush = New SolidBrush(ForegroundColor)
        ' The foreground color with alpha replaced by 195 (about 76% opaque), used for
        ' watermarks and thumbnail text.
        m_ForegroundSemitransparentBrush = New SolidBrush(Color.FromArgb(195, ForegroundColor))
    End Sub

    Private Sub DisposeCommonGraphicsObjects()
        If Not m_BackgroundBrush Is Nothing Then m_BackgroundBrush.Dispose() : m_BackgroundBrush = Nothing
        If Not m_BackgroundPen Is Nothing Then m_BackgroundPen.Dispose() : m_BackgroundPen = Nothing
        If Not m_ForegroundPen Is Nothing Then m_ForegroundPen.Dispose() : m_ForegroundPen = Nothing
        If Not m_ForegroundBrush Is Nothing Then m_ForegroundBrush.Dispose() : m_ForegroundBrush = Nothing
        If Not m_ForegroundSemitransparentBrush Is Nothing Then m_ForegroundSemitransparentBrush.Dispose() : m_ForegroundSemitransparentBrush = Nothing
    End Sub

    ''' <summary>
    ''' These brushes and pens exist only between CreateCommonGraphicsObjects and
    ''' DisposeCommonGraphicsObjects, that is, during a draw. At other times they are Nothing.
    ''' </summary>
    Friend ReadOnly Property BackgroundBrush() As Brush
        Get
            Return m_BackgroundBrush
        End Get
    End Property

    Friend ReadOnly Property ForegroundBrush() As Brush
        Get
            Return m_ForegroundBrush
        End Get
    End Property

    Friend ReadOnly Property ForegroundSemitransparentBrush() As Brush
        Get
            Return m_ForegroundSemitransparentBrush
        End Get
    End Property

    ''' <summary>
    ''' Picks the foreground when its contrast against the given color is at least 0.5, and the
    ''' background otherwise.
    ''' </summary>
    Friend ReadOnly Property ConstrastBrush(ByVal colorToContrastWith As Color) As Brush
        Get
            ' Make sure that the brush chosen has at least 50% contrast against the colorToContrast
            If ColorUtil.ColorContrast(colorToContrastWith, ForegroundColor) >= 0.5 Then
                Return m_ForegroundBrush
            Else
                Return m_BackgroundBrush
            End If
        End Get
    End Property

    Friend ReadOnly Property ForegroundPen() As Pen
        Get
            Return m_ForegroundPen
        End Get
    End Property

    Friend ReadOnly Property BackgroundPen() As Pen
        Get
            Return m_BackgroundPen
        End Get
    End Property

    Friend ReadOnly Property ConstrastPen(ByVal colorToContrastWith As Color) As Pen
        Get
            ' Make sure that the pen chosen has at least 50% contrast against the colorToContrast
            If ColorUtil.ColorContrast(colorToContrastWith, ForegroundColor) >= 0.5 Then
                Return m_ForegroundPen
            Else
                Return m_BackgroundPen
            End If
        End Get
    End Property

    Friend ReadOnly Property ConstrastColor(ByVal colorToContrastWith As Color) As Color
        Get
            ' Make sure that the color chosen has at least 50% contrast against the colorToContrast
            If ColorUtil.ColorContrast(colorToContrastWith, ForegroundColor) >= 0.5 Then
                Return ForegroundColor
            Else
                Return BackgroundColor
            End If
        End Get
    End Property

    ' This function will construct a font based on the input paramters.  This may be a scaled
    ' version of one of the stock named fonts.  It may also create a font of an improvised size
    ' which does not match any of the stock fonts.

    ' Important:  This method will return a font of the requested size ONLY IF the size fits
    ' within the physical bounds implied by the input parameters.  If all of the font sizes in
    ' question are too big, it will return Nothing to indicate the failure to create a font.

    Friend Function GetScaledFont(ByVal p_BaseSize As Double,
        ByVal p_Graphics As Graphics,
        Optional ByVal p_HeightRestriction As Integer = 0,
        Optional ByVal p_WidthRestriction As Integer = 0,
        Optional ByVal p_WidthTestString As String = "") As Font
        ' NOTE:
        ' The base font size represents the physical font size (in printer's points) of a font drawn at 
        ' 96dpi (a likely default setting for the bitmap device).  Therefore if the 
        ' graph wants a full-size font (like text on a calculator or boxplot) 10pts, it can request a 
        ' 10 pt font even though we will draw the graph at other resolutions.

        ' get exceptions out of the way
        If p_BaseSize <= 0 Then
            ' A height or width restriction of 0 means unrestricted. Negative restrictions are
            ' rejected below.
            Throw New ArgumentOutOfRangeException("BaseSize")
        End If

        If p_Graphics Is Nothing Then
            Throw New ArgumentNullException("Graphics")
        End If

        If p_HeightRestriction < 0 Then
            Throw New ArgumentOutOfRangeException("HeightRestriction")
        End If

        If p_WidthRestriction < 0 Then
            Throw New ArgumentOutOfRangeException("WidthRestriction")
        End If


        ' BASE font is the font that we'll be using as a starting place for this font operation.

        ' EXPLANATION OF FONTSCALING:
        ' When the graph is sized smaller than the natural size of 460 X 360 pixels,
        ' the scaling level will decrease the sizes of the fonts used on the graph.
        ' If the graph is scaled over 460 X 360 pixels, the scaling level will
        ' INCREASE the font sizes, but only up to a maximum font scale of 1.6.  
        ' This is to avoid font sizes from becoming unmanageably larger than designed.
        ' The font op may ask for a font of at most a certain height or width.

        ' If we need something smaller than the scaled font, we'll use a stock font.
        ' (passing pointer fonts to one of the graphics objects we output is NOT ALLOWED
        ' as it creates an object that cannot be properly disposed).

        Dim printerFont As System.Drawing.Font = StockFonts.GetStockFont(p_BaseSize * FontScaling)

        ' if require a max height, and the font is larger than the max height, use a bitmap font of
        ' the appropriate height.
        If p_HeightRestriction > 0 Then
            ' The height check runs before the width check, so the width test measures the
            ' font that may already have been shrunk for height.
            Dim dispHeight As Integer = DrawingSupport.FontHeight(printerFont, p_Graphics, False)
            If dispHeight > p_HeightRestriction Then
                ' One proportional shrink with 5% headroom. For example, a 12 pt font
                ' measuring 20 px against a 15 px limit becomes 12 * 0.95 * 15 / 20 = 8.55 pt.
                printerFont = StockFonts.GetStockFont(printerFont.SizeInPoints * 0.95 * p_HeightRestriction / dispHeight)
                dispHeight = DrawingSupport.FontHeight(printerFont, p_Graphics, False)
                If dispHeight > p_HeightRestriction Then
                    ' Callers must handle Nothing. It means even the shrunk font does not fit.
                    Return Nothing
                End If
            End If
        End If

        ' if required a max width, and the sample text is wider than the max with, make a bitmap
        ' font until the sample text is small enough
        If p_WidthRestriction > 0 And p_WidthTestString <> "" Then
            ' Width is tested only when both a positive restriction and a non-empty test
            ' string are given.
            Dim displayWidth As Single = p_Graphics.MeasureString(p_WidthTestString, printerFont).Width

            ' should only be in the loop 1 time, but in theory a lotta font space at 
            ' large sizes can shrink a bunch when places under the bitmap resolution
            If displayWidth > p_WidthRestriction Then
                printerFont = StockFonts.GetStockFont(printerFont.SizeInPoints * 0.95 * p_WidthRestriction / displayWidth)

                displayWidth = p_Graphics.MeasureString(p_WidthTestString, printerFont).Width
                If displayWidth > p_WidthRestriction Then
                    ' As for height, Nothing means no font fits after one shrink.
                    Return Nothing
                End If
            End If
        End If

        Return printerFont
    End Function

    Public ReadOnly Property FontScaling As Double
        Get
            ' Fonts scale with the smaller of width/460 and height/360. Below 0.75 the result
            ' is 1 - 0.5 * (0.75 - scale); a 230x180 layout gives scale 0.5 and factor 0.875.
            ' From 0.75 up to 1.25 the factor is exactly 1.0. Above that the scale is used as
            ' is, up to a cap of 1.6 times the DPI factor. Before any layout m_LayoutRect is
            ' empty, the scale is 0 and the factor is 0.625.
            Const BENCHMARK_X As Double = 460
            Const BENCHMARK_Y As Double = 360
            Const MIN_SCALE As Double = 0.75
            Const MAX_SCALE As Double = 1.6

            ' compare the current drawing boundaries to the natural drawing size
            Dim x_scale As Double = m_LayoutRect.Width / BENCHMARK_X
            Dim y_scale As Double = m_LayoutRect.Height / BENCHMARK_Y

            ' use the smallest of these two values.
            ' Logic is that this is a fair compromise that doesn't allow the graphs to become
            ' cramped in either direction.
            Dim scaleVal As Double = Math.Min(x_scale, y_scale)

            ' don't let the graph become to small to read IF POSSIBLE!
            If scaleVal < MIN_SCALE Then
                ' has to be at least some minimum even if it isn't readable.
                Return 1 - 0.5 * (MIN_SCALE - scaleVal)
            ElseIf (scaleVal >= MIN_SCALE) AndAlso (scaleVal < 1.25) Then
                ' graph spec is based on 96DPI.  Use graph at "normal" size if within a range of that exact ratio because the
                '   GDI may change the graph slightly as it rounds to the pixel level.  Asking for a graph of exactly 96DPI
                '   resolution MUST force the system to use that resolution and not introduce a minor change in display.
                Return 1.0
            ElseIf scaleVal < (MAX_SCALE * m_DPIScaleFactor) Then
                ' For example, a 690x540 layout gives 1.5 at 96 DPI.
                Return scaleVal
            Else
                ' For example, a 920x720 layout gives 2.0. At 96 DPI that is capped to 1.6,
                ' while at 144 DPI the cap is 2.4 and 2.0 is returned.
                Return MAX_SCALE * m_DPIScaleFactor
            End If

        End Get
    End Property

    ''' <summary>
    ''' Same flow as DrawToHostControl, but the cached bitmap is saved to p_TempFilePath as BMP
    ''' rather than drawn to a Graphics.
    ''' </summary>
    Friend Function DrawToHostControlTempFile(
            ByVal p_TempFilePath As String,
            ByVal p_DestRect As Rectangle) As Boolean
        ' Draw the graph into the control's bitmap buffer.  This is part of the two-step blit process.
        '  Much faster to bitblt the buffer to screen at end of paint event rather than redraw the whole form again.

        ' Don't draw to control if the Rectangle is empty
        CheckDisposed()

        ' A rectangle without width or height returns False before the bitmap is touched or the
        ' file is written.
        If p_DestRect.Width <= 0 OrElse p_DestRect.Height <= 0 Then

            Return False

        End If

        ' Make sure that the bitmap is correctly sized
        If (m_ControlHostBitmap Is Nothing) OrElse (Not m_ControlHostBitmap.Size.Equals(p_DestRect.Size)) Then
            ' A resize replaces the bitmap. The new one is blank, so drawing dirt is added to
            ' force a full redraw.
            If Not m_ControlHostBitmap Is Nothing Then m_ControlHostBitmap.Dispose() : m_ControlHostBitmap = Nothing
            m_ControlHostBitmap = New Bitmap(p_DestRect.Width, p_DestRect.Height)
            ' New bitmaps may not include graphics data.
            AddDirt(DirtyState.Drawing)
        End If

        ' Only redraw if dirty.
        Dim success As Boolean
        ' A redraw happens only when some dirt is pending. Otherwise the cached image is
        ' written unchanged.
        If HasDirt(DirtyState.All) Then
            Using g As Graphics = Graphics.FromImage(m_ControlHostBitmap)
                success = RenderGraph(g, p_DestRect, False, False)
            End Using
        End If

        ' Store the bitmap into the temporary file.
        m_ControlHostBitmap.Save(p_TempFilePath, Imaging.ImageFormat.Bmp)

        Return success
    End Function

    ''' <summary>
    ''' Renders into the cached host bitmap and then copies it to g at p_DestRect. Non-positive
    ''' width or height returns False without drawing.
    ''' </summary>
    Friend Function DrawToHostControl(ByVal g As Graphics, ByVal p_DestRect As Rectangle) As Boolean
        ' Draw the graph into the control's bitmap buffer.  This is part of the two-step blit process.
        '  Much faster to bitblt the buffer to screen at end of paint event rather than redraw the whole form again.

        ' Don't draw to control if the Rectangle is empty
        CheckDisposed()

        If p_DestRect.Height <= 0 Then
            Return False
        End If

        If p_DestRect.Width <= 0 Then
            Return False
        End If

        ' Make sure that the bitmap is correctly sized
        If (m_ControlHostBitmap Is Nothing) OrElse (Not m_ControlHostBitmap.Size.Equals(p_DestRect.Size)) Then
            ' A resize replaces the bitmap and adds drawing dirt, since a new bitmap holds no
            ' image.
            If Not m_ControlHostBitmap Is Nothing Then m_ControlHostBitmap.Dispose() : m_ControlHostBitmap = Nothing
            m_ControlHostBitmap = New Bitmap(p_DestRect.Width, p_DestRect.Height)
            ' New bitmaps may not include graphics data.
            AddDirt(DirtyState.Drawing)
        End If

        ' Only redraw if dirty.
        Dim success As Boolean
        ' RenderGraph is called with p_IgnoreDrawingDirt False, so drawing honors and then
        ' clears drawing dirt.
        If HasDirt(DirtyState.All) Then
            Using h As Graphics = Graphics.FromImage(m_ControlHostBitmap)
                success = RenderGraph(h, p_DestRect, False, False)
            End Using
        End If

        ' Store bitmap back into the image.
        g.DrawImage(m_ControlHostBitmap, p_DestRect)

        Return success
    End Function

    ''' <summary>
    ''' Draws onto any caller surface. Drawing dirt is ignored, so the graph is always painted
    ''' and drawing dirt is left for the host bitmap.
    ''' </summary>
    <ComVisible(False)>
    Public Function Draw(ByVal g As Graphics, ByVal p_DestRect As Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean
        ' Draw the current graph into an arbitrary location in graphics space.
        ' If thumbnail mode is set, use the compact form of the drawing algorithm.


        ' Don't draw if the Rectangle is empty
        CheckDisposed()

        If p_DestRect.IsEmpty Then
            ' Unlike the host paths, an empty target throws.
            Throw New ArgumentException("DestRect")
        End If

        Dim originalLayoutRect As Rectangle = m_LayoutRect
        Dim saveBlockUpdateEvents As Boolean

        If Not m_ControlHost Is Nothing Then
            saveBlockUpdateEvents = m_ControlHost.BlockUpdateEvents
            ' Host update events stay blocked while the graph is rendered at a foreign size.
            ' The caller's earlier setting is restored in Finally.
            m_ControlHost.BlockUpdateEvents = True
        End If

        Try
            Return RenderGraph(g, p_DestRect, True, p_ThumbnailMode)

        Finally
            If Not m_ControlHostBitmap Is Nothing Then
                ' Afterwards the layout is pointed back at the host's rectangle so the host
                ' bitmap and hit testing match the screen.
                Using hostGraphics As Graphics = Graphics.FromImage(m_ControlHostBitmap)
                    LayoutGraph(hostGraphics, originalLayoutRect, False)
                End Using
            End If

            If Not m_ControlHost Is Nothing Then
                m_ControlHost.BlockUpdateEvents = saveBlockUpdateEvents
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the BMP file bytes in p_ByteArray, with their count as the return value.
    ''' </summary>
    Public Function ConstructBitmapByteArray(ByVal p_Width As Integer,
        ByVal p_Height As Integer,
        ByVal p_ThumbnailMode As Boolean,
        ByRef p_ByteArray As Byte()) As Integer
        ' Capacity is 4 bytes per pixel plus 100 for headers. For example, 600x400 reserves
        ' 960,100 bytes.
        Using p_HiddenStream As New IO.MemoryStream(4 * p_Width * p_Height + 100)
            CheckDisposed()
            If p_Width <= 0 Or p_Height <= 0 Then
                Throw New ArgumentOutOfRangeException("Size")
            End If

            Using m_tempBitmap As Bitmap = ConstructBitmap(New Size(p_Width, p_Height), p_ThumbnailMode)
                m_tempBitmap.Save(p_HiddenStream, ImageFormat.Bmp)

                ' The returned count always equals p_ByteArray.Length.
                ConstructBitmapByteArray = CInt(p_HiddenStream.Length)
                p_ByteArray = p_HiddenStream.ToArray
                Return ConstructBitmapByteArray
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The caller owns and must dispose the returned bitmap.
    ''' </summary>
    <ComVisible(False)>
    Public Function ConstructBitmap(ByVal p_Size As Size, ByVal p_ThumbnailMode As Boolean) As Bitmap
        ' Construct a bitmap full of the current graph (expected usage is to paste graphs into Excel scenarios).

        ' sanity checks
        CheckDisposed()

        If p_Size.Width <= 0 Or p_Size.Height <= 0 Then
            Throw New ArgumentOutOfRangeException("Size")
        End If
        ' Drawing goes through Draw, so the host's layout is restored afterwards.
        Dim tempBitmap As New Bitmap(p_Size.Width, p_Size.Height)
        Using tempGraphics As Graphics = Graphics.FromImage(tempBitmap)
            Draw(tempGraphics, New Rectangle(New Point(0, 0), p_Size),
                p_ThumbnailMode)
        End Using
        Return tempBitmap
    End Function

    ''' <summary>
    ''' p_ReferenceHDC sets the device resolution the metafile records. The frame is given in
    ''' pixel units, and the EMF+ dual format also carries plain EMF records.
    ''' </summary>
    <ComVisible(False)>
    Public Function ConstructMetafile(ByVal p_Size As Size, ByVal p_ThumbnailMode As Boolean, ByVal p_ReferenceHDC As IntPtr) As Metafile
        ' Construct a metafile containing the current graph.  CALLER RESPONSIBLE FOR DISPOSAL

        ' Sanity checks
        Dim hiddenStream As New IO.MemoryStream()

        CheckDisposed()

        If p_Size.Width <= 0 Or p_Size.Height <= 0 Then
            Throw New ArgumentOutOfRangeException("size")
        End If

        ' Metafiles must be sized according to the "thousandths of a millimeter" system (NOT a pixel system)
        Dim tempMetafile As New Metafile(hiddenStream, p_ReferenceHDC, New RectangleF(0, 0, p_Size.Width, p_Size.Height), MetafileFrameUnit.Pixel, EmfType.EmfPlusDual)
        Using tempGraphics As Graphics = Graphics.FromImage(tempMetafile)
            Draw(tempGraphics, New Rectangle(New Point(0, 0), p_Size),
                 p_ThumbnailMode)
        End Using
        ' The caller owns the returned metafile.
        Return tempMetafile
    End Function

    ''' <summary>
    ''' Gets a screen DC from a hidden form to use as the metafile reference.
    ''' </summary>
    <ComVisible(False)>
    Public Function ConstructMetafile(ByVal p_Size As Size, ByVal p_ThumbnailMode As Boolean) As Metafile
        ' Construct a metafile containing the current graph.  CALLER RESPONSIBLE FOR DISPOSAL
        Dim hdc As IntPtr

        CheckDisposed()

        ' Sanity checks.
        If p_Size.Width <= 0 Or p_Size.Height <= 0 Then
            Throw New ArgumentOutOfRangeException("size")
        End If

        ' The small window/control in which to hold the graphics object.
        Using resourceAnchorForm As New System.Windows.Forms.Form()
            Using resourceAnchorControl As Graphics = resourceAnchorForm.CreateGraphics()
                Try
                    ' The inner ConstructMetafile draws the whole graph before returning, so
                    ' the DC is released only after drawing is complete.
                    hdc = resourceAnchorControl.GetHdc()
                    Return ConstructMetafile(p_Size, p_ThumbnailMode, hdc)

                Finally
                    'Again, release the DC and form/control so I have no leaks.
                    resourceAnchorControl.ReleaseHdc(hdc)
                End Try
            End Using
        End Using
    End Function


    Friend ReadOnly Property ControlHostBitmap() As Bitmap
        Get
            Return m_ControlHostBitmap
        End Get
    End Property

    ''' <summary>
    ''' p_AdjustWidthIfNecessary has no effect in this method. Host update events are blocked
    ''' during rendering and set to False afterwards.
    ''' </summary>
    Public Sub CopyToClipoard(ByVal p_ClipboardFormat As ImageClipboardFormat,
            ByVal p_ThumbnailMode As Boolean,
            ByVal p_ImageWidth As Integer,
            ByVal p_ImageHeight As Integer,
            ByVal p_AdjustWidthIfNecessary As Boolean)
        Dim tempImage As Image = Nothing

        CheckDisposed()

        Try
            If Not m_ControlHost Is Nothing Then
                m_ControlHost.BlockUpdateEvents = True
            End If

            Select Case p_ClipboardFormat
                Case ImageClipboardFormat.Bitmap
                    tempImage = ConstructBitmap(New Size(p_ImageWidth, p_ImageHeight), p_ThumbnailMode)
                    Clipboard.SetImage(tempImage)

                Case ImageClipboardFormat.Metafile
                    tempImage = ConstructMetafile(New Size(p_ImageWidth, p_ImageHeight), p_ThumbnailMode)
                    ' The third argument is True here and False in the combined case below,
                    ' where the bitmap is already on the clipboard.
                    MetafileSupport.PutEnhMetafileOnClipboard(IntPtr.Zero, CType(tempImage, Metafile), True)

                Case ImageClipboardFormat.CombinedBitmapAndMetafile
                    tempImage = ConstructBitmap(New Size(p_ImageWidth, p_ImageHeight), p_ThumbnailMode)
                    ' In the combined format the bitmap goes on first, then the metafile.
                    Clipboard.SetImage(tempImage)
                    tempImage.Dispose()
                    tempImage = Nothing
                    tempImage = ConstructMetafile(New Size(p_ImageWidth, p_ImageHeight), p_ThumbnailMode)
                    ' The bitmap is disposed above; tempImage now holds the metafile, which is
                    ' disposed in Finally.
                    MetafileSupport.PutEnhMetafileOnClipboard(IntPtr.Zero, CType(tempImage, Metafile), False)

                Case Else
                    Throw New ArgumentOutOfRangeException("ClipboardFormat")
            End Select

        Finally
            If Not m_ControlHost Is Nothing Then
                m_ControlHost.BlockUpdateEvents = False
            End If

            If Not tempImage Is Nothing Then
                tempImage.Dispose()
                tempImage = Nothing
            End If
        End Try

    End Sub

    ''' <summary>
    ''' Returns the chosen path, or "" when the dialog is cancelled. Files are never saved in
    ''' thumbnail mode from here.
    ''' </summary>
    Public Function SaveImageFileQuery(ByVal p_ImageWidth As Integer, p_ImageHeight As Integer) As String
        ' Display a file save dialog which will save the graph to an image file


        Dim destinationFileName As String = ""
        CheckDisposed()
        Dim saveDialog As New SaveImageFileDialog(Me)
        Dim selectedFormat As ImageFileFormat
        If saveDialog.DisplayDialog(destinationFileName, selectedFormat) = DialogResult.OK Then
            SaveImageFile(destinationFileName, selectedFormat, p_ImageWidth, p_ImageHeight, False)
            Return destinationFileName
        End If

        Return ""
    End Function

    Public Sub SaveImageFile(ByVal p_DestFileName As String,
            ByVal p_ImageFileFormat As ImageFileFormat,
            ByVal p_ImageWidth As Integer,
            ByVal p_ImageHeight As Integer,
            ByVal p_ThumbnailMode As Boolean)
        ' Save the graph to a file in a specified size.

        CheckDisposed()

        ' sanity checks
        If p_DestFileName Is Nothing Then
            Throw (New ArgumentNullException("DestFileName"))
        End If

        ' Values outside the enum are rejected here. Defined values other than EMF, BMP, JPG
        ' and PNG are rejected in SaveImageFile_Bitmap.
        If Not [Enum].IsDefined(p_ImageFileFormat.GetType, p_ImageFileFormat) Then
            Throw (New ArgumentOutOfRangeException("ImageFileFormat"))
        End If

        If p_ImageWidth <= 0 Then
            Throw (New ArgumentOutOfRangeException("Width"))
        End If

        If p_ImageHeight <= 0 Then
            Throw (New ArgumentOutOfRangeException("Height"))
        End If

        Dim imageSize As New Size(p_ImageWidth, p_ImageHeight)
        ' EMF is saved as a vector file. All other formats are rendered to a bitmap.
        If p_ImageFileFormat = ImageFileFormat.EMF Then
            SaveImageFile_Metafile(p_DestFileName, imageSize, p_ThumbnailMode)
        Else
            SaveImageFile_Bitmap(p_DestFileName, p_ImageFileFormat, imageSize, p_ThumbnailMode)
        End If
    End Sub

    Private Sub SaveImageFile_Bitmap(ByVal p_DestFileName As String,
            ByVal p_FileFormat As ImageFileFormat,
            ByVal p_Size As Size,
            ByVal p_ThumbnailMode As Boolean)
        ' Save a bitmap version.
        Dim fileFormat As Imaging.ImageFormat
        Dim tempBitmap As Bitmap

        tempBitmap = ConstructBitmap(p_Size, p_ThumbnailMode)

        Try
            Select Case p_FileFormat
                Case ImageFileFormat.BMP
                    fileFormat = Imaging.ImageFormat.Bmp
                Case ImageFileFormat.JPG
                    fileFormat = Imaging.ImageFormat.Jpeg
                Case ImageFileFormat.PNG
                    fileFormat = Imaging.ImageFormat.Png
                Case Else
                    Throw New ArgumentOutOfRangeException("FileFormat")
            End Select

            If p_FileFormat = ImageFileFormat.JPG Then
                ' JPG goes through Support_JPG at quality 100. The other formats use the
                ' standard encoder.
                Support_JPG.SaveJPG(tempBitmap, p_DestFileName, 100)
            Else
                tempBitmap.Save(p_DestFileName, fileFormat)
            End If


        Finally
            ' Dispose of the bitmap
            If Not tempBitmap Is Nothing Then
                CType(tempBitmap, IDisposable).Dispose()
                tempBitmap = Nothing
            End If
        End Try

    End Sub

    Private Sub SaveImageFile_Metafile(ByVal p_DestFileName As String,
            ByVal p_Size As Size,
            ByVal p_ThumbnailMode As Boolean)
        ' Save as metafile.
        ' Metafile varaibles
        Dim hdc As IntPtr
        Using resourceAnchorForm As New System.Windows.Forms.Form()
            Using resourceAnchorControl As Graphics = resourceAnchorForm.CreateGraphics()
                ' The hidden form's DC serves as the metafile reference and is released after
                ' the metafile is closed.
                hdc = resourceAnchorControl.GetHdc()
                ' tempMetafile must be saved at the top of the using statement so that the resourceAnchorControl and resourceAnchorFrom
                '  are disposed after the metafile is actually written to disk
                ' Metafiles must be sized according to the "thousandths of a millimeter" system (NOT a pixel system)
                ' so add 1 here to account for the flooring operation that will occur in the measurement calculation
                Using tempMetafile As New Metafile(p_DestFileName, hdc, New Rectangle(0, 0, p_Size.Width + 1, p_Size.Height + 1), MetafileFrameUnit.Pixel, EmfType.EmfPlusDual)
                    ' For example, a 600x400 image gets a 601x401 frame, while the graph is
                    ' still drawn at 600x400.
                    Using tempGraphics As Graphics = Graphics.FromImage(tempMetafile)
                        Draw(tempGraphics, New Rectangle(New Point(0, 0), p_Size), p_ThumbnailMode)
                    End Using
                End Using

                ' Release the hDC back to the graphics object.
                resourceAnchorControl.ReleaseHdc(hdc)
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' The shared PrintDocument keeps printer and page settings chosen in the dialog for later
    ''' prints from any graph in the process.
    ''' </summary>
    Public Sub Print()
        ' Display a print dialog, and print if requested.

        Dim printDialog As New Dialog.PrintDialogHelper(Me)
        ' Nothing is printed unless the dialog returns OK.
        If printDialog.DisplayDialog(s_PrintDocument) = DialogResult.OK Then
            Print(s_PrintDocument)
        End If
    End Sub

    <ComVisible(False)>
    Public Sub Print(ByVal pDoc As PrintDocument)
        Dim storedException As Exception = Nothing
        CheckDisposed()
        ' The handler is attached only for this job. On a reused PrintDocument, such as the
        ' shared one, a leftover handler would draw the graph again on later jobs.
        AddHandler pDoc.PrintPage,
            AddressOf PrintHandler
        Try
            pDoc.Print()
        Catch ex As Exception
            storedException = ex
        Finally
            ' Removed in Finally so the handler goes away even when printing throws. The
            ' exception is rethrown after removal.
            RemoveHandler pDoc.PrintPage, AddressOf PrintHandler
        End Try

        If Not storedException Is Nothing Then
            Throw storedException
        End If

    End Sub

    ''' <summary>
    ''' Prints a single page holding a bitmap of the graph sized to the page margins.
    ''' </summary>
    Private Sub PrintHandler(ByVal obj As Object, ByVal ppea As PrintPageEventArgs)
        ' Handles all the weird physical overhead involved in printing.
        Dim g As Graphics
        Dim initialClipRect As Rectangle

        g = ppea.Graphics

        ' Calculate where to actually draw (IN FRONT OF the printer clipping region).
        ' The graphics .VisibleClipBounds boundaries seem odd.  They are centered around the printed page, instead of at the top left of the page.
        ' Hence the extra calculations to compensate for that.
        initialClipRect = New Rectangle(ppea.MarginBounds.Left - CInt((ppea.PageBounds.Width - g.VisibleClipBounds.Width) / 2),
            ppea.MarginBounds.Top - CInt((ppea.PageBounds.Height - g.VisibleClipBounds.Height) / 2),
            ppea.MarginBounds.Width, ppea.MarginBounds.Height)


        ' Actually draw.  Use a bitmap to minimize text blurriness in the print job and make it identical to a bitmap output.
        Using tempBitmap As Bitmap = ConstructBitmap(initialClipRect.Size, False)
            ' For example, MarginBounds.Left 100, page width 1100 and visible clip width 1050
            ' place the image at x = 100 - 25 = 75.
            g.DrawImage(tempBitmap, initialClipRect.Location)
        End Using

        ' There is only one page in the print job.  This line does it.
        ppea.HasMorePages = False
    End Sub

    ''' <summary>
    ''' Returns False (boxed) if the options dialog is cancelled, otherwise the object returned
    ''' by ChartInExcel.
    ''' </summary>
    <ComVisible(False)>
    Public Function ChartInExcelInteractive(ByVal p_ParentForm As System.Windows.Forms.Form) As Object
        ' Gets parameters needed for charting in Excel from the user

        Dim xlContext As AddinContext = TryCast(m_AppContext, AddinContext)

        If xlContext Is Nothing Then
            Throw New InvalidOperationException("ChartInExcel is not available.")
        End If

        Dim options As New ChartInExcelOptions(xlContext, False)

        ' show a dialog to get the options

        If Not ChartInExcelOptionsDialog.Display(xlContext, p_ParentForm, options) Then
            ' Options are preserved only when the user confirms the dialog.
            Return False
        End If

        ' Save the settings from this dialog as last used setting in case of future chartings.
        options.PreserveSettings()

        ' Actually chart in excel using the options

        Dim retVal As Object = ChartInExcel(options)

        ' Recorded only when the context and its telemetry object both exist.
        m_AppContext?.Telemetry?.RecordEvent_Graphing_ChartInExcel()

        ' let's get out of the Scenario, in the sense that Scenario Designer will also drop to the
        ' front if its the owner of the dist window and we want Excel to be in the forefront.
        If options.Placement = ChartInExcelPlacement.ActiveWorkbook Then
            ' The parent workbook is activated only for ActiveWorkbook placement. If no
            ' workbook is found, nothing is activated.
            XLChartInExcelHelper.GetParentWorkbook(retVal)?.Activate()

            With CType(m_AppContext, AddinContext)
                .ReparentModelessWindowsIfAppropriate(False, IntPtr.Zero)
            End With
        End If

        Return retVal
    End Function

    ''' <summary>
    ''' Builds a spreadsheet chart with static values. With no options supplied,
    ''' p_UseInternalDefaultIfNotSupplied picks between built-in defaults and saved settings.
    ''' </summary>
    <ComVisible(False)>
    Public Function ChartInExcel(Optional p_Options As ChartInExcelOptions = Nothing,
                                 Optional p_UseInternalDefaultIfNotSupplied As Boolean = False) As Object
        ' Add a graph chart to Excel using the chart API.  Values are not linked to live data.

        Dim xlContext As AddinContext = TryCast(m_AppContext, AddinContext)
        If xlContext Is Nothing Then
            Throw New InvalidOperationException("ChartInExcel is not available.")
        End If

        If p_Options Is Nothing Then
            p_Options = New ChartInExcelOptions(xlContext, p_UseInternalDefaultIfNotSupplied)
        End If

        ' A workbook with protected structure cannot take a new chart, so the user gets a
        ' displayable error.
        If p_Options.Placement = ChartInExcelPlacement.ActiveWorkbook AndAlso xlContext.ExcelApplication.ActiveWorkbook.ProtectStructure Then
            Throw New PalDisplayableException("Unable to generate the Excel chart, the workbook is protected.")
        End If

        Dim saveBlockUpdateEvents As Boolean
        If Not m_ControlHost Is Nothing Then
            saveBlockUpdateEvents = m_ControlHost.BlockUpdateEvents
            ' Have the host update as soon as this action is taken to reflect new state in toolbar, etc.
            m_ControlHost.BlockUpdateEvents = False
        End If
        Try
            ' Summary letter value graphs cannot be charted.
            If Me.GraphType = GraphType.SummaryLetterValueGraph Then
                Throw New NotSupportedException("Unsupported graph type")
            End If

            Dim layoutSize As Size
            ' Is this a range of more than one cell?
            If XLRange.ContainsMultipleCells(p_Options.CustomLocation) Then
                Dim layoutBounds As Rectangle = XLRange.ScreenPosition(p_Options.CustomLocation, Nothing)
                ' Range width and height are in points. Multiplying by 1.33 gives pixels at 96
                ' DPI, so a 300 pt wide range becomes 399 px.
                If layoutBounds.IsEmpty Then
                    ' can't be sure of the true DPI for chart scaling, so scale the range size by 1.33.
                    layoutSize = New Size(CType(CType(p_Options.CustomLocation.Width, Integer) * 1.33, Integer), CType(CType(p_Options.CustomLocation.Height, Integer) * 1.33, Integer))
                Else
                    'The Scale function that takes input in pixels doesn't include rotation, so don't adjust size
                    layoutSize = layoutBounds.Size
                End If
            Else
                ' The on-screen size is used only when hosted and laid out. Otherwise the size
                ' is 500x400.
                If (m_ControlHost IsNot Nothing) AndAlso (m_LayoutRect.Width > 0) AndAlso (m_LayoutRect.Height > 0) Then
                    ' Let the excel charting system pick up the layout from the graph screen size
                    layoutSize = m_LayoutRect.Size
                Else
                    ' pick an arbitrary large default size
                    layoutSize = New Size(500, 400)
                End If
            End If

            ' shoehorn in min/max excel size limits, because very large graphs can cause excel crashes
            If layoutSize.Width < 100 Then layoutSize.Width = 100
            ' Each side is clamped to 100..1000 px, so 1200x80 becomes 1000x100.
            If layoutSize.Width > 1000 Then layoutSize.Width = 1000
            If layoutSize.Height > 1000 Then layoutSize.Height = 1000
            If layoutSize.Height < 100 Then layoutSize.Height = 100

            'Creates a dummy bitmap to reset layout if needed
            ConstructBitmap(layoutSize, False).Dispose()

            ' p_Options is passed through unchanged, and layoutSize is used only for the dummy
            ' render above.
            Return PXGCreator.ChartInExcel(xlContext, Me, p_Options)
        Finally
            If Not m_ControlHost Is Nothing Then
                m_ControlHost.BlockUpdateEvents = saveBlockUpdateEvents
            End If

            ' Runs after every attempt, including failed ones.
            GCUtil.CollectAndRunFinalizers()
        End Try
    End Function

    ' Add and track dirty state
    <ComVisible(False)>
    Public Sub MarkAsDirty()
        AddDirt(DirtyState.All, InfoPanelDirtyState.All)
    End Sub

    Friend Sub AddDirt(ByVal dirtType As DirtyState, Optional infoPanelDirt As InfoPanelDirtyState = InfoPanelDirtyState.None)
        ' Dirt cascades downward. Calculation adds Layout and Drawing, and Layout adds
        ' Drawing. AddDirt(Calculation) therefore marks all three stages.
        If (dirtType And DirtyState.Calculation) Then
            dirtType = dirtType Or DirtyState.Layout Or DirtyState.Drawing
        End If

        If (dirtType And DirtyState.Layout) Then
            dirtType = dirtType Or DirtyState.Drawing
        End If

        ' Bits are only ever ORed in here. Only ClearDirt removes them.
        m_DirtyState = m_DirtyState Or dirtType

        ' Release interaction if set any bit of the current dirty state includes the release interaction state.
        If Not m_ControlHost Is Nothing AndAlso
        m_ControlHost.InteractionIsCaptured Then
            ' The host's captured interaction is released only for Layout or Calculation dirt.
            ' dirtType has already been expanded at this point. Drawing-only dirt keeps an
            ' interaction in progress.
            If (dirtType And (DirtyState.Layout Or DirtyState.Calculation)) Then
                m_ControlHost.ReleaseInteraction(Nothing, True)
            End If
        End If

        ' Process info window state changes here
        If Not m_Legend Is Nothing And infoPanelDirt <> InfoPanelDirtyState.None Then
            ' Info panel dirt is passed on only when a legend exists. It is not stored
            ' anywhere else, so without a legend it is lost.
            m_Legend.AddInfoPanelDirt(infoPanelDirt)
        End If

        ' Notify the host control that state has changed.
        If Not m_ControlHost Is Nothing AndAlso m_DirtyState Then
            ' Allow the control host to drive updates (delayed via windows timer)
            m_ControlHost.UpdateNeeded()
        End If
    End Sub

    <ComVisible(False)>
    Public ReadOnly Property Dirty() As Boolean
        Get
            ' Any nonzero dirty state converts to True.
            Return m_DirtyState
        End Get
    End Property

    Friend Function HasDirt(ByVal dirtType As DirtyState) As Boolean
        ' True if any requested bit is pending. HasDirt(DirtyState.All) means anything at all
        ' is pending.
        Return (dirtType And m_DirtyState)
    End Function

    Friend Sub ClearDirt(ByVal dirtType As DirtyState)
        ' Only the given bits are cleared. Other pending stages stay dirty.
        m_DirtyState = m_DirtyState And Not dirtType
    End Sub

    Friend Property BlockControlHostUpdating() As Boolean
        Get
            If m_ControlHost Is Nothing Then
                ' Return false if graph has no baseGraphControl (so graph will update, but have nowhere to update to)
                Return False
            Else
                ' False whenever there is no host.
                Return (Not m_ControlHost Is Nothing AndAlso m_ControlHost.BlockUpdateEvents)
            End If
        End Get

        Set(ByVal value As Boolean)
            If Not m_ControlHost Is Nothing Then
                m_ControlHost.BlockUpdateEvents = value
            End If
        End Set
    End Property

    Private Function RenderGraph(ByVal g As Graphics, ByVal p_DestRect As Rectangle, ByVal p_IgnoreDrawingDirt As Boolean, ByVal p_ThumbnailMode As Boolean) As Boolean
        ' Do the actual graph drawing into the input graphics context at the proper spot and size

        Dim success As Boolean = True

        If p_DestRect.IsEmpty Then Return False ' nothing to draw into

        ' Anti-aliasing is set on every render because the Graphics may be a fresh bitmap,
        ' metafile or printer context.
        g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        g.TextRenderingHint = Drawing.Text.TextRenderingHint.AntiAlias

        ' If the layout rectangle is changing, mark layout as dirty so it gets re-evaluated.
        If Not p_DestRect.Equals(m_LayoutRect) Then
            AddDirt(DirtyState.Layout)
        End If

        ' Check for a change in preferred percentile choices that necessitates a recalc.
        Dim prefHash As Integer = If(m_AppContext.PreferredPercentiles Is Nothing, 0, m_AppContext.PreferredPercentiles.GetHashCode)
        ' A change in preferred percentiles is detected only through a different hash value. A
        ' missing preference hashes as 0, so a graph created without one never triggers this.
        If prefHash <> m_PreferredPercentilesHash Then
            ' Everything is recalculated and every info panel is dirtied. The hash is stored
            ' only after AddDirt has run.
            AddDirt(DirtyState.All, InfoPanelDirtyState.All)
            m_PreferredPercentilesHash = prefHash
        End If

        ' If calculation is dirty, reset the calculation state.
        If HasDirt(DirtyState.Calculation) Then
            ' The reset runs before CalculateGraph, so sub-objects never combine stale results
            ' with new ones.
            ResetCalculationState()
        End If

        ' If layout is dirty, reset the layout state.
        If HasDirt(DirtyState.Layout) Then
            ResetLayoutState()
        End If

        ' Actually do the drawing; wrap in an exception catching unit for consistency 
        Try
            ' If we need to display a custom error, throw a GraphingException.
            If Not m_CustomErrorText Is Nothing AndAlso m_CustomErrorText <> "" Then
                ' The custom error is thrown before any calculation, so stored calculation,
                ' layout and drawing exceptions stay as they are. GraphExceptionText shows the
                ' message verbatim because it is a GraphingException.
                Throw New GraphingException(m_CustomErrorText)
            End If

            ' update to get ready for drawing
            CalculateGraph()
            ' Layout measures text with the same Graphics it draws on, so the fonts fit the
            ' target device.
            LayoutGraph(g, p_DestRect, p_ThumbnailMode)
            DrawGraph(g, p_IgnoreDrawingDirt, p_ThumbnailMode)

        Catch ex As Exception
            success = False
            DrawException(g, p_DestRect, p_ThumbnailMode, ex)
            ' All dirt is cleared after an error so the same failure is not retried on each
            ' paint. Stored exceptions make later renders fail the same way until new dirt is
            ' added.
            ClearDirt(DirtyState.All)

        End Try

        Return success
    End Function

    Friend Overridable Sub ResetCalculationState()
        ' propagate to sub objects
        If Not m_Curves Is Nothing Then m_Curves.ResetCalculationState()
        If Not m_XAxis Is Nothing Then m_XAxis.ResetCalculationState()
        If Not m_YAxis Is Nothing Then m_YAxis.ResetCalculationState()
        If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.ResetCalculationState()
        If Not m_Legend Is Nothing Then m_Legend.ResetCalculationState()
        If Not m_PlotArea Is Nothing Then m_PlotArea.ResetCalculationState()
        If Not m_Markers Is Nothing Then m_Markers.ResetCalculationState()
    End Sub

    Public Function CalculateManually() As Boolean
        Dim success As Boolean = True

        Try
            If HasDirt(DirtyState.Calculation) Then
                ResetCalculationState()
                CalculateGraph()
            End If

        Catch ex As Exception
            success = False

        End Try
        Return success
    End Function

    Private Sub CalculateGraph()
        Dim rangeReq As AxisRequest
        Dim domainReq As AxisRequest

        Dim markerReq As AxisRequest = Nothing

        If Not HasDirt(DirtyState.Calculation) Then
            ' If not dirty, throw exception if calculation threw one.
            If Not m_CalculationException Is Nothing Then
                ' A failed calculation is rethrown on every later call while calculation is
                ' clean. Each render therefore shows the same error without recomputing.
                ' Adding calculation dirt clears the stored exception on the next run.
                Throw m_CalculationException
            End If
            Return
        End If

        ' If reached here, it's dirty.
        m_CalculationException = Nothing
        ' The Finally clears calculation dirt whether this block succeeds or fails, so a
        ' failing calculation is not retried on every paint.
        Try
            ' call derived class pre-calculation that prepare statistics in non-windows structures useful in here

            CalculateGraph_DerivedClass()

            ' The curves supply the request that the domain axis is scaled from.
            domainReq = m_Curves.Precalculate()
            ' Marker precalculation needs the domain log scale setting, which is a setting,
            ' not a calculated result, so it can run before the axes are calculated.
            If Not m_Markers Is Nothing Then markerReq = m_Markers.Precalculate(DomainAxis.LogScale)

            If Not markerReq Is Nothing AndAlso DomainAxis.AxisPosition = AxisPosition.XAxis Then domainReq = AxisRequest.Merge(domainReq, markerReq)
            ' The domain axis must be calculated before the curves, because curve calculation
            ' takes its Minimum and Maximum.
            DomainAxis.Calculate(domainReq)

            ' The range request depends on the domain bounds and on both log-scale settings.
            rangeReq = m_Curves.Calculate(DomainAxis.Minimum, DomainAxis.Maximum, DomainAxis.LogScale, RangeAxis.LogScale)
            If Not markerReq Is Nothing AndAlso RangeAxis.AxisPosition = AxisPosition.XAxis Then rangeReq = AxisRequest.Merge(rangeReq, markerReq)
            RangeAxis.Calculate(rangeReq)
            ' The secondary Y axis gets no request from the curves or markers.
            If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.Calculate(Nothing)
            ' The date number format is active when either axis uses date scaling.
            NumberFormatter(NumberFormatUsage.StatisticDate).Visible = XAxis.DateScaling Or YAxis.DateScaling
            ' Delimiters are calculated only while visible.
            If Not (m_Delimiters Is Nothing) AndAlso m_Delimiters.Visible Then m_Delimiters.Calculate(False)
            ' Title, legend and markers are calculated only after both axes and the curves.
            If Not m_Title Is Nothing Then m_Title.Calculate()
            If Not m_Legend Is Nothing Then m_Legend.Calculate()
            If Not m_Markers Is Nothing AndAlso m_Markers.Visible Then m_Markers.Calculate()


        Catch ex As Exception
            ' The stack trace is captured here because a later rethrow of the same object
            ' replaces it.
            m_CalculationException = ex
            m_DebugStackTrace = ex.StackTrace

        Finally
            ' Always clear the dirty state, whether failed or not.
            ClearDirt(DirtyState.Calculation)

        End Try

        ' If anything threw an exception, now is the time to throw it.
        If Not m_CalculationException Is Nothing Then
            Throw m_CalculationException
        End If

    End Sub

    Protected Overridable Sub CalculateGraph_DerivedClass()
        Return
    End Sub


    Friend Overridable Sub ResetLayoutState()
        m_LayoutSuccessful = False
        m_LayoutRect = Nothing
        m_DPIScaleFactor = 1.0

        If Not m_ControlHost Is Nothing Then
            m_ControlHost.ResetInteractionState()
        End If

        If Not m_Title Is Nothing Then m_Title.ResetLayoutState()
        If Not m_Legend Is Nothing Then m_Legend.ResetLayoutState()
        If Not m_Delimiters Is Nothing Then m_Delimiters.ResetLayoutState()
        If Not m_XAxis Is Nothing Then m_XAxis.ResetLayoutState()
        If Not m_YAxis Is Nothing Then m_YAxis.ResetLayoutState()
        If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.ResetLayoutState()
        If Not m_PlotArea Is Nothing Then m_PlotArea.ResetLayoutState()
        If Not m_Curves Is Nothing Then m_Curves.ResetLayoutState()

        If Not m_Markers Is Nothing Then
            m_Markers.ResetLayoutState()
        End If

    End Sub

    Protected Overridable Sub LayoutGraph(ByVal g As Graphics, ByVal p_DestRect As Rectangle, ByVal p_ThumbnailMode As Boolean)
        Dim availableLayoutRect, finalPlotAreaRect As Rectangle

        ' standard mechanism check
        If Not HasDirt(DirtyState.Layout) Then
            ' If not dirty, throw exception if layout threw one.
            If Not m_LayoutException Is Nothing Then
                Throw m_LayoutException
            End If
            Return
        End If

        ' If reached here, it's dirty.
        m_LayoutException = Nothing

        ' set reusable parameters

        Try
            ' Horizontal device DPI divided by 96, so 144 DPI gives 1.5. The HDC is released
            ' on the next line because the Graphics object cannot be used for measuring or
            ' drawing while its HDC is held.
            m_DPIScaleFactor = GetDeviceCaps(g.GetHdc, LOGPIXELSX) / 96.0
            g.ReleaseHdc()

            Dim drawingLayoutVar_WasExpand As Boolean = False

            ' The loop runs at most twice. drawingLayoutVar_WasExpand starts False and can
            ' only change through the marker layout call at the end of a pass. If that call
            ' sets it, the whole layout is redone once. On the second pass the markers are
            ' laid out without the flag and Exit Do ends the loop.
            Do
                ' set the layout rect in case it's changed since last time
                m_LayoutRect = p_DestRect
                availableLayoutRect = m_LayoutRect

                ' apply the border
                Dim borderSize As Integer
                If p_ThumbnailMode Then
                    borderSize = THUMBNAIL_BORDER_SIZE
                Else
                    borderSize = CInt(STANDARD_BORDER_SIZE * m_DPIScaleFactor)
                End If

                ' This Return and the other early Returns below leave m_LayoutSuccessful
                ' False, and the Finally still clears layout dirt. DrawGraph then paints only
                ' the background. At a DPI factor of 1.5 the border is 12 px, so a target
                ' under 24 px in either dimension is never laid out.
                If (availableLayoutRect.Width < (2 * borderSize)) Or (availableLayoutRect.Height < (2 * borderSize)) Then Return
                availableLayoutRect.X += borderSize
                availableLayoutRect.Width -= 2 * borderSize
                availableLayoutRect.Y += borderSize
                availableLayoutRect.Height -= 2 * borderSize

                ' save the borderless layout rect for later use by other drawing functions
                m_BorderlessLayoutRect = availableLayoutRect

                ' perform the layout of the various sub items (per the rubrics set forth in drawing.cls)
                ' recall that certain items like the curves are not involved here

                ' first the title
                If Not m_Title Is Nothing Then
                    ' Initial layouts run in a fixed order: title, legend, delimiters, X, Y,
                    ' secondary Y, plot area. All of them work on the same availableLayoutRect
                    ' variable, and the plot area goes last.
                    If Not m_Title.PerformInitialLayout(g, availableLayoutRect, p_ThumbnailMode) Then Return
                End If

                ' now the info window
                If Not m_Legend Is Nothing Then
                    If Not m_Legend.PerformInitialLayout(g, availableLayoutRect, p_ThumbnailMode) Then Return
                End If

                ' delimiter legend
                If Not m_Delimiters Is Nothing Then
                    If Not m_Delimiters.PerformInitialLayout(g, availableLayoutRect, p_ThumbnailMode) Then Return
                End If

                ' now the scales (axes are special because each axis is interrelated with the other)
                ' the algorithm will change depending on what type of axes are used.

                If Not m_XAxis.PerformInitialLayout(g, availableLayoutRect, p_ThumbnailMode) Then
                    Return
                End If

                ' The X and Y axes and the plot area are used here without null checks. The
                ' constructor always creates them, and m_XAxis and m_YAxis are already
                ' dereferenced there.
                If Not m_YAxis.PerformInitialLayout(g, availableLayoutRect, p_ThumbnailMode) Then Return

                If Not m_SecondaryYAxis Is Nothing Then
                    If Not m_SecondaryYAxis.PerformInitialLayout(g, availableLayoutRect, p_ThumbnailMode) Then
                        Return
                    End If
                End If

                ' the last step is the plot area
                If Not m_PlotArea.PerformInitialLayout(g, availableLayoutRect, p_ThumbnailMode) Then
                    Return
                End If

                ' Believe it or not, we've nearly ironed out which rect is the PlotArea rect. 
                finalPlotAreaRect = m_PlotArea.LayoutRectangle()

                ' Post axes- layout-assign the curves, finalize down the rects of the title, info panel, etc. so that
                ' the PlotArea will work.

                If Not m_Title Is Nothing Then
                    ' Final layouts all receive the plot area rectangle settled by the initial
                    ' pass, so they can align to it.
                    m_Title.PerformFinalLayout(g, finalPlotAreaRect, p_ThumbnailMode)
                End If

                If Not m_Legend Is Nothing Then
                    m_Legend.PerformFinalLayout(g, finalPlotAreaRect, p_ThumbnailMode)
                End If


                ' finalize down the rect of the XAxis for version B
                If Not m_XAxis Is Nothing Then
                    m_XAxis.PerformFinalLayout(g, finalPlotAreaRect, p_ThumbnailMode)
                End If

                ' finalize down the rect of the YAxis for version B
                If Not m_YAxis Is Nothing Then
                    m_YAxis.PerformFinalLayout(g, finalPlotAreaRect, p_ThumbnailMode)
                End If

                If Not m_SecondaryYAxis Is Nothing Then
                    m_SecondaryYAxis.PerformFinalLayout(g, finalPlotAreaRect, p_ThumbnailMode)
                End If

                If Not m_Delimiters Is Nothing Then
                    m_Delimiters.PerformFinalLayout(g, finalPlotAreaRect, p_ThumbnailMode)
                End If

                If Not m_PlotArea Is Nothing Then
                    m_PlotArea.PerformFinalLayout(g, finalPlotAreaRect, p_ThumbnailMode)
                End If

                If Not m_Curves Is Nothing Then
                    m_Curves.PerformFinalLayout(g, finalPlotAreaRect, p_ThumbnailMode)
                End If

                If drawingLayoutVar_WasExpand Then
                    If Not m_Markers Is Nothing Then
                        m_Markers.Layout(g, p_ThumbnailMode)
                    End If

                    Exit Do
                Else
                    If Not m_Markers Is Nothing Then
                        m_Markers.Layout(g, p_ThumbnailMode, drawingLayoutVar_WasExpand)
                    End If
                End If

            Loop While drawingLayoutVar_WasExpand

            ' Set only when every pass ran to the end without an early Return or an exception.
            m_LayoutSuccessful = True

        Catch ex As Exception
            ' The stored exception is rethrown by later calls until layout dirt is added
            ' again.
            m_LayoutException = ex

        Finally
            ' Always clear the dirty state, whether failed or not.
            ClearDirt(DirtyState.Layout)

        End Try

        ' If anything threw an exception, now is the time to throw it.
        If Not m_LayoutException Is Nothing Then
            Throw m_LayoutException
        End If

    End Sub

    ' Debug state
    Public Property DebugLayout As Boolean
        Get
            Return m_DebugLayout
        End Get
        Set(ByVal value As Boolean)
            If value <> m_DebugLayout Then
                m_DebugLayout = value
                AddDirt(DirtyState.Drawing)
            End If
        End Set
    End Property

    ' Last known layout
    <ComVisible(False)>
    Public ReadOnly Property LayoutRect() As Rectangle
        Get
            Return m_LayoutRect
        End Get
    End Property

    ''' <summary>
    ''' COM callers get the last layout rectangle through ByRef integers, because LayoutRect is
    ''' not COM-visible.
    ''' </summary>
    Public Sub LayoutRectangleCOM(ByRef p_Left As Integer, ByRef p_Top As Integer, ByRef p_Width As Integer, ByRef p_Height As Integer)
        With m_LayoutRect
            p_Left = .X
            p_Top = .Y
            p_Width = .Width
            p_Height = .Height
        End With
    End Sub

    Friend ReadOnly Property BorderlessLayoutRect() As Rectangle
        Get
            Return m_BorderlessLayoutRect
        End Get
    End Property

    ''' <summary>
    ''' Paint order is back to front: plot background, curves, delimiter layer one, axes,
    ''' delimiter layer two, title, legend, watermark, markers, axis interaction, zoom overlay.
    ''' Later items cover earlier ones.
    ''' </summary>
    Protected Overridable Sub DrawGraph(ByVal g As Graphics, ByVal p_IgnoreDrawingDirt As Boolean, ByVal p_ThumbnailMode As Boolean)
        ' Actually paints the graph to the screen.

        If (Not p_IgnoreDrawingDirt) Then
            ' standard mechanism check
            If Not HasDirt(DirtyState.Drawing) Then
                ' If not dirty, throw exception if drawing threw one.
                If Not m_DrawingException Is Nothing Then
                    Throw m_DrawingException
                End If
                Return
            Else
                ' The stored drawing exception is cleared only on the dirt-honoring path.
                m_DrawingException = Nothing
            End If
        End If

        Try
            ' easter egg for layout debugging
            If m_AppContext.InDevelopmentMode AndAlso My.Computer.Keyboard.AltKeyDown AndAlso My.Computer.Keyboard.ShiftKeyDown Then
                ' In development mode, holding Alt+Shift flips layout debugging on each draw.
                m_DebugLayout = Not m_DebugLayout
            End If


            ' A clip left by an earlier operation on this Graphics would hide parts of the
            ' graph.
            g.ResetClip()
            CreateCommonGraphicsObjects()

            ' Clear any old chart's pixels from the draw surface.
            g.FillRectangle(m_BackgroundBrush, m_LayoutRect)

            ' If we failed to lay out the graph, don't attempt to draw.
            If Not m_LayoutSuccessful Then
                ' The background is already filled, so a failed layout shows an empty graph
                ' rather than stale pixels.
                Return
            End If

            'Draw the background of the chart before we draw the curves because the background
            'can potentially affect the results of the graph in some types where curves may be
            'drawn on top of other curves. 
            If Not m_PlotArea Is Nothing Then m_PlotArea.DrawBackground(g)

            ' Draw all the different elements that actually make up the chart.
            If Not m_Curves Is Nothing Then m_Curves.Draw(g)
            ' Layer one goes under the axes and layer two above them.
            If Not m_Delimiters Is Nothing Then m_Delimiters.Draw_LayerOne(g)
            If Not m_XAxis Is Nothing Then m_XAxis.Draw(g)
            If Not m_YAxis Is Nothing Then m_YAxis.Draw(g)
            If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.Draw(g)
            If Not m_Delimiters Is Nothing Then m_Delimiters.Draw_LayerTwo(g)
            If Not m_Title Is Nothing Then m_Title.Draw(g)
            If Not m_Legend Is Nothing Then m_Legend.Draw(g)
            ' draw the plot area watermark
            If Not m_PlotArea Is Nothing Then m_PlotArea.DrawWatermark(g, m_ForegroundSemitransparentBrush)
            ' Markers are drawn above the title and legend so they stay visible.
            If Not m_Markers Is Nothing Then m_Markers.Draw(g, p_ThumbnailMode)
            If Not m_XAxis Is Nothing Then m_XAxis.DrawInteractivity(g)
            If Not m_YAxis Is Nothing Then m_YAxis.DrawInteractivity(g)
            If Not m_PlotArea Is Nothing Then m_PlotArea.DrawZoomScaling(g)


            If p_ThumbnailMode Then
                DrawThumbnailDescription(g)
            End If

            If Not (m_DebugMessage Is Nothing) Then
                If m_DebugMessage <> "" Then
                    g.DrawString(m_DebugMessage, StockFonts.GetStockFont(10), m_ForegroundBrush, 10, 10)
                End If
            End If

        Catch ex As Exception
            ' If something goes wrong, set our error state but don't do anything about it.
            m_DrawingException = ex

        Finally
            If Not p_IgnoreDrawingDirt Then
                ' Drawing dirt is cleared only on the path that honored it, so Draw onto a
                ' foreign surface leaves the host's redraw pending.
                ClearDirt(DirtyState.Drawing)
            End If

            ' Force a release of the common graphics objects.  This is used to keep from using up
            '   too many GDI handles.
            DisposeCommonGraphicsObjects()

        End Try

        If Not m_DrawingException Is Nothing Then
            ' Rethrown after cleanup so RenderGraph shows it through DrawException.
            Throw m_DrawingException
        End If

    End Sub

    ''' <summary>
    ''' Draws ThumbnailText in the bottom-right corner of the plot area and does nothing when it
    ''' is "".
    ''' </summary>
    Friend Overridable Sub DrawThumbnailDescription(ByVal g As Graphics)
        Dim displayLabel As String

        ' Descriptive text is drawn only if it has something to draw.
        displayLabel = m_ThumbnailText

        ' Make sure all resources are associated.
        Dim thumbnailFont As Font = StockFonts.GetStockFont(6.75)
        Dim thumbnailFormat As StringFormat = StockGraphicsObjects.StandardStringFormat
        Dim thumbnailDescriptionRect As RectangleF
        If displayLabel <> "" Then

            ' Locate the bounding rectangle at the base of the plot area.
            Dim plotRect As Rectangle = m_PlotArea.LayoutRectangle
            Dim txtSize As SizeF = g.MeasureString(displayLabel, thumbnailFont, New Point(0, 0), thumbnailFormat)
            ' Anchored by its measured size, so the text's bottom-right corner meets the plot
            ' area's bottom-right corner.
            thumbnailDescriptionRect = New RectangleF(plotRect.Right - txtSize.Width, plotRect.Bottom - txtSize.Height, txtSize.Width, txtSize.Height)

            ' If there is text, make the text and the background rectangle have the same background color as the plot area
            With Me.PlotArea.Color
                ' A plot-colored band at alpha 128 keeps the text readable over curves.
                Using bgBrush As New SolidBrush(Color.FromArgb(128, .R, .G, .B))
                    g.FillRectangle(bgBrush, thumbnailDescriptionRect)
                    g.DrawString(displayLabel, thumbnailFont, Me.ForegroundSemitransparentBrush, thumbnailDescriptionRect, thumbnailFormat)
                End Using
            End With
        End If
    End Sub

    Private Function GraphExceptionText(ByVal ex As Exception) As String
        If ex Is Nothing Then Return ""

        ' Only GraphingException messages are shown verbatim. Any other exception text is
        ' replaced by a localized generic message.
        If TypeOf (ex) Is GraphingException Then
            Return ex.Message
        Else
            Return GetString("ExceptionMessage_UnableToDrawGraph")
        End If
    End Function

    ''' <summary>
    ''' Replaces the whole target with a blank background and an error message. Thumbnails show
    ''' only a centered "X".
    ''' </summary>
    Private Sub DrawException(ByVal g As Graphics, ByVal destRect As Rectangle, ByVal p_ThumbnailMode As Boolean, ByVal ex As Exception)
        ' Draw the error message into the graphics control.  An error message is drawn in the
        ' drawing space instead of null or a big red "X" because it makes it more clear that an excetion has occured (most people will, I fear, either ignore the red "X" or mistake it for something else).
        Dim labelLoc As Rectangle
        Dim sf As StringFormat

        sf = New StringFormat
        Try
            CreateCommonGraphicsObjects()
            ' draw some text that screams user friendly

            sf.Alignment = StringAlignment.Center
            sf.LineAlignment = StringAlignment.Center
            sf.Trimming = StringTrimming.None

            ' draw a blank background
            g.FillRectangle(m_BackgroundBrush, destRect)

            If p_ThumbnailMode = True Then
                g.DrawString("X", StockFonts.GetStockFont(9.75), m_ForegroundBrush,
                    destRect, sf)

            Else

                'Standard mode
                labelLoc = New Rectangle(30, 30, destRect.Width - 60, 100)
                ' The message box sits at a fixed 30 px inset from the origin, 100 px tall. A
                ' 400 px wide target gives a 340x100 box.
                g.FillRectangle(SystemBrushes.Info, labelLoc)
                g.DrawRectangle(m_ForegroundPen, labelLoc)

                ' put the actual text into the drawing canvas
                g.DrawString(GraphExceptionText(ex), StockFonts.GetStockFont(9.75),
                    m_ForegroundBrush, labelLoc, sf)

            End If
            ' The common objects are created and disposed within this call because no
            ' DrawGraph surrounds it.
            DisposeCommonGraphicsObjects()

        Finally
            If Not sf Is Nothing Then sf.Dispose()
            sf = Nothing

        End Try
    End Sub

    ' interaction methods
    Public Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef p_ContextObject As Object, ByRef p_AdditionalContext As Object) As HitTestType
        ' Topmost-level test and returns what type of object a point lies on.
        p_ContextObject = Nothing
        ' Outputs are reset first, so None always comes with Nothing context.
        p_AdditionalContext = Nothing

        ' see if in the drawing area at all
        If Not m_LayoutRect.Contains(x, y) Then Return HitTestType.None

        ' if so, do a hit-test on the curves

        Dim retVal As HitTestType = m_Curves.HitTest(x, y, p_ContextObject, p_AdditionalContext)
        ' Only curves are hit-tested. Other regions report None.
        If Not retVal = HitTestType.None Then Return retVal

        Return HitTestType.None
    End Function

    Public Sub InvokeContextMenuCommand(ByVal p_Command As ContextMenuItem)
        p_Command.InvokeCommand()
    End Sub

    Friend Sub ShowContextMenu(ByVal p_SpecificContextRegion As LayoutRegion)

        'Raise an event for the host control to display context menu
        If m_ControlHost Is Nothing Then Throw New RequiresHostingControlException(Me)

        Dim rootMenu As ContextMenuItem = CreateContextMenu(p_SpecificContextRegion, False)
        m_ControlHost.RaiseContextMenuEvent(New ContextMenuHostEvent(rootMenu))
    End Sub


    ''' <summary>
    ''' Reporting-only menus omit the region and formatting sections and keep copy, print, save
    ''' and chart items.
    ''' </summary>
    Public Function CreateContextMenu(ByVal p_SpecificContextRegion As LayoutRegion, ByVal p_ReportingOnly As Boolean) As ContextMenuItem

        ' Note that the translation of this menu is hard-coded into the readtextresources script.  If wortthy menu items are 
        '  added they must be added to that script in order to have the strings translated to different languages.

        ' Construct the root menu
        Dim rootMenu As ContextMenuItem = New ContextMenuItem(Me, True, "RootMenu")

        ' Each of the two sections is followed by a divider, so the reporting items always
        ' start a new group.
        If Not p_ReportingOnly Then
            ConstructContextMenu_TopSection(rootMenu, p_SpecificContextRegion)
            rootMenu.AddDivider(Me)
            ConstructContextMenu_FormattingSection(rootMenu)
            rootMenu.AddDivider(Me)
        End If

        ConstructContextMenu_ReportingSection(rootMenu)

        Return rootMenu

    End Function

    Protected Overridable Sub ConstructContextMenu_TopSection(ByVal parentMenu As ContextMenuItem, ByVal p_SpecificContextRegion As LayoutRegion)
        If Not p_SpecificContextRegion Is Nothing Then
            p_SpecificContextRegion.OnDisplayContextMenu(New DisplayContextMenuEventArgs(Me, parentMenu))
        End If
    End Sub

    Protected Overridable Sub ConstructContextMenu_FormattingSection(ByVal parentMenu As ContextMenuItem)
        Dim menuItem As ContextMenuItem
        Dim autoScalingChecked As Boolean

        ' if these are the first items on the menu, make sure they don't have a divider on top of their menu
        If parentMenu.NumChildren = 0 Then
            ' Graph Options is added here only when the region section added no items.
            parentMenu.AddMenuItem(Me, "GraphOptions", AddressOf Command_GraphOptions)
            parentMenu.AddDivider(Me)
        End If

        ' Automatic scaling shows as checked only when both axes scale automatically.
        autoScalingChecked = m_XAxis.ScalingIsAutomatic And m_YAxis.ScalingIsAutomatic
        parentMenu.AddMenuItem(Me, "AutomaticScaling", AddressOf Command_AutomaticScaling, autoScalingChecked)

        If m_XAxis.LogScalingAllowed Then
            ' The axis travels with the menu item so one handler serves both log-scale items.
            parentMenu.AddMenuItem(Me, "LogScaleXAxis", AddressOf Command_LogScaleAxis, m_XAxis.LogScale, True, m_XAxis)
        End If
        If m_YAxis.LogScalingAllowed Then
            parentMenu.AddMenuItem(Me, "LogScaleYAxis", AddressOf Command_LogScaleAxis, m_YAxis.LogScale, True, m_YAxis)
        End If

        ' Zoom is offered only when the plot area supports it and both axes allow manual
        ' scaling.
        If m_PlotArea.ScalingZoomSupported And (m_XAxis.ManualScalingAllowed And m_YAxis.ManualScalingAllowed) Then
            parentMenu.AddMenuItem(Me, "ZoomScaling", AddressOf Command_ZoomScaling)
            parentMenu.AddDivider(Me)
        End If

        ' Construct the Display submenu
        menuItem = parentMenu.AddMenu(Me, "Display", True)
        ConstructContextMenu_DisplaySubMenu(menuItem)
    End Sub

    Protected Overridable Sub ConstructContextMenu_DisplaySubMenu(ByVal parentMenu As ContextMenuItem)

        If Not m_Delimiters Is Nothing Then
            parentMenu.AddMenuItem(Me, "Display_Delimiters", AddressOf Command_Display_Delimiters, m_Delimiters.Visible)
        End If

        If Not m_Title Is Nothing Then
            parentMenu.AddMenuItem(Me, "Display_Title", AddressOf Command_Display_Title, m_Title.Visible)
        End If

        If Not m_Legend Is Nothing Then
            ' The legend counts as shown whenever its active view is anything other than
            ' "None".
            parentMenu.AddMenuItem(Me, "Display_Legend", AddressOf Command_Display_Legend, m_Legend.InfoPanelActiveView <> "None")
        End If

        If Not m_Markers Is Nothing Then
            parentMenu.AddMenuItem(Me, "Display_Markers", AddressOf Command_Display_Markers, m_Markers.Visible)
        End If

        parentMenu.AddMenuItem(Me, "Display_Gridlines", AddressOf Command_Display_Gridlines, m_XAxis.DisplayGridLines Or m_YAxis.DisplayGridLines)
        parentMenu.AddMenuItem(Me, "Display_XAxis", AddressOf Command_Display_XAxis, m_XAxis.Displayed)
        parentMenu.AddMenuItem(Me, "Display_YAxis", AddressOf Command_Display_YAxis, m_YAxis.Displayed)
    End Sub


    Protected Overridable Sub ConstructContextMenu_ReportingSection(ByVal parentMenu As ContextMenuItem)
        parentMenu.AddMenuItem(Me, "CopyGraph", AddressOf Command_CopyGraph)

        ' Offered only when an info panel view object exists.
        If (Not m_Legend Is Nothing) AndAlso (Not m_Legend.InfoPanelActiveViewObject Is Nothing) Then
            parentMenu.AddMenuItem(Me, "CopyGraphAndInfoPanel", AddressOf Command_CopyGraphAndInfoPanel)
        End If

        parentMenu.AddMenuItem(Me, "PrintGraph", AddressOf Command_PrintGraph)

        parentMenu.AddMenuItem(Me, "SaveImageFile", AddressOf Command_SaveImageFile)

        ' Offered only when the host enables charting.
        If Not m_ControlHost Is Nothing AndAlso m_ControlHost.ChartInExcelEnabled Then
            parentMenu.AddMenuItem(Me, "ChartInExcel", AddressOf Command_ChartInExcel)
        End If

    End Sub

    Private Sub Command_GraphOptions(ByVal sourceMenuItem As ContextMenuItem)
        ShowOptionsDialog()
    End Sub

    Private Sub Command_AutomaticScaling(ByVal sourceMenuItem As ContextMenuItem)
        ' Block host updates while both axes are switched to automatic scaling
        Dim saveBlockUpdateEvents As Boolean = BlockControlHostUpdating
        BlockControlHostUpdating = True
        Try
            m_XAxis.ScalingIsAutomatic = True
            m_YAxis.ScalingIsAutomatic = True
        Finally
            BlockControlHostUpdating = saveBlockUpdateEvents
        End Try
    End Sub

    Private Sub Command_LogScaleAxis(ByVal sourceMenuItem As ContextMenuItem)
        ' Toggles against the check state captured when the menu was built, not against the
        ' axis's current value.
        CType(sourceMenuItem.AssociatedObject, GraphAxis).LogScale = Not (sourceMenuItem.Checked)
    End Sub

    Private Sub Command_ZoomScaling(ByVal sourceMenuItem As ContextMenuItem)
        m_PlotArea.BeginScalingZoom()
    End Sub

    Private Sub Command_Display_Delimiters(ByVal sourceMenuItem As ContextMenuItem)
        m_Delimiters.Visible = Not sourceMenuItem.Checked
    End Sub

    Private Sub Command_Display_Title(ByVal sourceMenuItem As ContextMenuItem)
        m_Title.Visible = Not sourceMenuItem.Checked
    End Sub

    Private Sub Command_Display_Legend(ByVal sourceMenuItem As ContextMenuItem)
        ' The previous view is kept between calls for this graph instance so the legend can be
        ' switched back on.
        Static oldInfoPanelView As String

        ' Can't turn on-off visibility of info window.  Instead, toggle its state to None and then back to the old state.
        If sourceMenuItem.Checked Then
            oldInfoPanelView = m_Legend.InfoPanelActiveView
            m_Legend.InfoPanelActiveView = "None"
        Else
            If Not oldInfoPanelView Is Nothing Then
                m_Legend.InfoPanelActiveView = oldInfoPanelView
            Else
                ' The first time the legend is turned back on, with nothing remembered, it
                ' falls back to "StatsLegend".
                m_Legend.InfoPanelActiveView = "StatsLegend"
            End If
        End If
    End Sub

    Private Sub Command_Display_Markers(ByVal sourceMenuItem As ContextMenuItem)
        m_Markers.Visible = Not sourceMenuItem.Checked
    End Sub

    Private Sub Command_Display_Gridlines(ByVal sourceMenuItem As ContextMenuItem)
        ' Both axes get the same value, so mixed gridline states become uniform.
        m_XAxis.DisplayGridLines = Not sourceMenuItem.Checked
        m_YAxis.DisplayGridLines = Not sourceMenuItem.Checked
    End Sub

    Private Sub Command_Display_XAxis(ByVal sourceMenuItem As ContextMenuItem)
        m_XAxis.Displayed = Not sourceMenuItem.Checked
    End Sub

    Private Sub Command_Display_YAxis(ByVal sourceMenuItem As ContextMenuItem)
        m_YAxis.Displayed = Not sourceMenuItem.Checked
    End Sub

    Private Sub Command_PrintGraph(ByVal sourceMenuItem As ContextMenuItem)
        Print()
    End Sub

    Private Sub Command_SaveImageFile(ByVal sourceMenuItem As ContextMenuItem)
        Dim defaultWidth As Integer, defaultHeight As Integer
        GetImageDefaultSize(defaultWidth, defaultHeight)
        SaveImageFileQuery(defaultWidth, defaultHeight)
    End Sub

    Private Sub Command_CopyGraph(ByVal sourceMenuItem As ContextMenuItem)
        Dim defaultWidth As Integer, defaultHeight As Integer
        GetImageDefaultSize(defaultWidth, defaultHeight)
        ' The copy uses the on-screen size and puts both a bitmap and a metafile on the
        ' clipboard.
        CopyToClipoard(ImageClipboardFormat.CombinedBitmapAndMetafile, False,
            defaultWidth, defaultHeight, True)
    End Sub

    Private Sub Command_ChartInExcel(ByVal sourceMenuItem As ContextMenuItem)
        If Not m_ControlHost Is Nothing Then
            m_ControlHost.OnChartInExcelRequest()
        End If
    End Sub

    Private Sub Command_CopyGraphAndInfoPanel(ByVal sourceMenuItem As ContextMenuItem)
        If m_ControlHost IsNot Nothing Then
            m_ControlHost.OnCopyGraphAndInfoPanel()
        End If
    End Sub


    ''' <summary>
    ''' Uses the host bitmap size when one exists, otherwise 600x400.
    ''' </summary>
    Private Sub GetImageDefaultSize(ByRef p_ImageWidth As Integer, ByRef p_ImageHeight As Integer)
        If Not m_ControlHostBitmap Is Nothing Then
            p_ImageWidth = m_ControlHostBitmap.Width
            p_ImageHeight = m_ControlHostBitmap.Height
        Else
            p_ImageWidth = 600
            p_ImageHeight = 400
        End If
    End Sub

    Public Function ShowOptionsDialog() As DialogResult
        Return ShowOptionsDialogInContext(Nothing, Nothing)
    End Function

    Public Function ShowOptionsDialogInContext(ByVal contextObject As Object) As DialogResult
        Return ShowOptionsDialogInContext(Nothing, contextObject)
    End Function

    ''' <summary>
    ''' Host update events are blocked while the dialog is open and set to False afterwards.
    ''' </summary>
    Friend Function ShowOptionsDialogInContext(ByVal owner As System.Windows.Forms.IWin32Window, ByVal contextObject As Object) As DialogResult
        CheckDisposed()
        Try
            If Not m_ControlHost Is Nothing Then
                m_ControlHost.BlockUpdateEvents = True
            End If

            Dim launcher As New OptionsDialogLauncher(Me, owner, contextObject)
            Return launcher.DisplayDialog

        Finally
            If Not m_ControlHost Is Nothing Then
                m_ControlHost.BlockUpdateEvents = False
            End If
        End Try
    End Function

    ''' <summary>
    ''' Tab order is title, X axis, Y axis, curves, legend, delimiters, markers, then Other.
    ''' Derived overrides change the order by overriding this or the tab hooks.
    ''' </summary>
    Friend Overridable Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)

        ' Add tabs for the graph title and legend.
        If Not m_Title Is Nothing Then
            m_Title.ConstructOptionsDialog(theDialog)
        End If

        ' Add tabs for the X and Y axes.
        If Not m_XAxis Is Nothing Then
            m_XAxis.ConstructOptionsDialog(theDialog)
        End If

        If Not m_YAxis Is Nothing Then
            m_YAxis.ConstructOptionsDialog(theDialog)
        End If

        ConstructOptionsDialogCurvesTab(theDialog)

        ' Add tabs for the info panel and delimiters.
        If Not m_Legend Is Nothing Then
            m_Legend.ConstructOptionsDialog(theDialog)
        End If
        If Not m_Delimiters Is Nothing Then
            m_Delimiters.ConstructOptionsDialog(theDialog)
        End If

        ConstructOptionsDialogMarkersTab(theDialog)

        ' Add an "Other" tab for the background color.
        theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Other"), New OtherOptionsControl(Me))
    End Sub

    Friend Overridable Sub ConstructOptionsDialogCurvesTab(ByVal theDialog As OptionsDialog)
        ' The curves tab is built from the whole collection starting at index 0.
        theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Curves"), New CurveOptionsControl(m_Curves, 0))
    End Sub

    Friend Overridable Sub ConstructOptionsDialogMarkersTab(ByVal theDialog As OptionsDialog)
        If Not m_Markers Is Nothing Then
            m_Markers.ConstructOptionsDialog(theDialog)
        End If
    End Sub

End Class
