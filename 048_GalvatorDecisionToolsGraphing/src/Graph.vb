Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports System.Windows.Forms
Imports Galvator.DecisionTools.Core
Imports System.Runtime.InteropServices


''' <summary>
'''   Represents a DecisionTools graph, and provides access to much of the API's functionality.
''' </summary>
<ClassInterfaceAttribute(ClassInterfaceType.AutoDual)> _
Partial Public MustInherit Class Graph
   Implements IDisposable

   ''' <summary>
   ''' Shared by every graph in the process, so printer and page choices made through Print() carry
   ''' over between calls and between graph instances.
   ''' </summary>
   Private Shared s_PrintDocument As PrintDocument

   'OTHER CONSTANTS
   Private Const STANDARD_BORDER_SIZE As Integer = 8
   Private Const THUMBNAIL_BORDER_SIZE As Integer = 2

   '------------------------------------------------------
   '----                Member variables              ----
   '------------------------------------------------------

   'Initialization
   Private m_GraphUsage As GraphUsage
   Private m_StringServer As StringServer
   Private m_NumberFormatter As GraphNumberFormatter

   'Layout/appearance
   Private m_Title As GraphTitle
   Private m_Legend As Legend
   Private m_XAxis As GraphAxis
   Private m_YAxis As GraphAxis
   Private m_SecondaryYAxis As GraphAxis
   Private m_PlotArea As PlotArea
   Private m_Curves As CurveCollection
   Private m_Delimiters As DelimiterCollection
   Private m_Markers As MarkerCollection

   'Standard properties
   Private m_BackgroundColor As Color
   Private m_ForegroundColor As Color
   Private m_CumulativeDescendingPercentiles As Boolean
   Private m_ThumbnailText As String = ""
   Private m_CustomErrorText As String = ""

   'Dirty state / error state
   Private m_DirtyState As DirtyState
   Private m_CalculationException As Exception
   Private m_LayoutException As Exception
   Private m_DrawingException As Exception
   Private m_DebugStackTrace As String

   'Layout misc. state
   Private m_DebugLayout As Boolean
   Private m_DPIScaleFactor As Double = 1
   Private m_LayoutSuccessful As Boolean
   Private m_LayoutRect As Rectangle
   Private m_BorderlessLayoutRect As Rectangle
   Private m_ControlHost As GraphHostInterface
   Private m_ControlHostBitmap As Bitmap

   'Graphics objects 
   Private m_BackgroundBrush As Brush
   Private m_BackgroundPen As Pen
   Private m_ForegroundPen As Pen
   Private m_ForegroundBrush As Brush
   Private m_ForegroundSemitransparentBrush As Brush

   'Miscellaneous
   Private m_DebugMessage As String
   Private m_Disposed As Boolean = False

   <DllImport("gdi32.dll", EntryPoint:="GetDeviceCaps")>
   Private Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
   End Function

   '------------------------------------------------------
   '----          Type-Specific MustOverride          ----
   '------------------------------------------------------
   Friend MustOverride Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean
   Friend MustOverride Function CreateAxis(ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis
   Friend MustOverride Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
   Friend MustOverride Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
   Friend MustOverride Function CreateLegend(ByVal gr As GraphReader) As Legend
   Public MustOverride ReadOnly Property GraphType() As GraphType
   Default Public MustOverride ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
   Friend MustOverride ReadOnly Property MagicNumber() As Integer


   Shared Sub New()
      ' Built once for the process, with landscape pages as the default.
      s_PrintDocument = New PrintDocument

      With s_PrintDocument
         .DocumentName = "Galvator Graph"
         .DefaultPageSettings.Landscape = True
      End With
   End Sub

   '------------------------------------------------------
   '----                 Constructors                 ----
   '------------------------------------------------------

   Friend Sub New(ByVal p_Usage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_SerializationString As String)
      Dim l_Context As GenericDecisionToolsContext

      l_Context = New GenericDecisionToolsContext(p_Language)
      CommonContructor(p_Usage, p_SerializationString, l_Context)
   End Sub

   Friend Sub New(ByVal p_Usage As GraphUsage, ByVal p_SerializationString As String, ByVal p_AppContext As DecisionToolsContext)
      CommonContructor(p_Usage, p_SerializationString, p_AppContext)
   End Sub

   ''' <summary>
   ''' Both public constructors end here. The order matters: the string server is created before any
   ''' child object, and the plot area reads the X and Y axes.
   ''' </summary>
   Private Sub CommonContructor(ByVal p_Usage As GraphUsage, ByVal p_SerializationString As String, ByVal p_AppContext As DecisionToolsContext)
      Dim gr As GraphReader

      ' gr stays Nothing when there is nothing to deserialize, so every Create and Initialize call
      ' below must accept Nothing and fall back to defaults.
      gr = Nothing

      'Initialize classes
      GraphLibrary.CheckInitialization()

      'Check arguments
      If Not GraphUsageIsCompatible(p_Usage) Then Throw New ArgumentException("Usage is not compatible with this graph type.")

      '-------------------------------------------------
      '----    Initialize member variables          ----
      '-------------------------------------------------

      'Application interface
      m_AppContext = p_AppContext

      'Other state
      m_StringServer = Localization.CreateStringServer("Galvator.DecisionTools.Graphing.StringResources", p_AppContext.Language, GetType(Graph).Assembly)

      'Deserialize graph if necessary
      If p_SerializationString <> "" Then
         ' Both Nothing and "" skip deserialization, because VB compares Nothing as equal to "".
         gr = GraphReader.FromSerializionString(p_SerializationString)
         ' The graph type's MagicNumber is used both when writing and when reading, which ties a
         ' serialized string to its graph type.
         gr.BeginReadingGraph(MagicNumber)
      End If

      'Init standard properties
      InitializeStandardProperties(gr)

      'Construct numeric formatters
      m_NumberFormatter = CreateNumberFormatter(gr)

      'Construct layout objects
      m_Title = New GraphTitle(Me, gr)
      m_Legend = CreateLegend(gr)
      m_XAxis = CreateAxis(AxisPosition.XAxis, gr)
      m_YAxis = CreateAxis(AxisPosition.YAxis, gr)
      ' The plot area is told whether both axes allow manual scaling, so X and Y must be created
      ' before it.
      m_PlotArea = New PlotArea(Me, m_XAxis.ManualScalingAllowed And m_YAxis.ManualScalingAllowed, gr)
      ' The secondary Y axis may be Nothing, and every use of m_SecondaryYAxis checks for that.
      m_SecondaryYAxis = CreateAxis(AxisPosition.SecondaryYAxis, gr)

      'Construct plotted items
      m_Curves = CreateCurveCollection(gr)
      m_Delimiters = CreateDelimiters(gr)
      m_Markers = CreateMarkers(gr)
      ' The derived-class hook runs only after every base sub-object exists, so derived code may
      ' use them.
      ConstructDerivedClassSubObjects(gr)

      'Misc state
      m_DebugLayout = False
      m_LayoutSuccessful = False

      'Initialize the dirty state
      AddDirt(DirtyState.All, InfoPanelDirtyState.All And Not InfoPanelDirtyState.HeightForWidth)

      'Done reading
      If Not gr Is Nothing Then gr.Close()
   End Sub

   Friend Overridable Function CreateNumberFormatter(ByVal gr As GraphReader) As GraphNumberFormatter
      Return New GraphNumberFormatter(Nothing, Nothing, Nothing, Nothing, gr)
   End Function

   Friend Overridable Function CreateMarkers(ByVal gr As GraphReader) As MarkerCollection
      Return Nothing
   End Function

   Friend Overridable Function ConstructDefaultLegendStatisticCollection() As SelectableStatCollection
      Return Nothing
   End Function

   Friend Overridable Sub ConstructDerivedClassSubObjects(ByVal gr As GraphReader)
      'No default action; used for derived classes to add curve types, marker types, etc.
   End Sub

   '------------------------------------------------------
   '----                 Serialization                ----
   '------------------------------------------------------

   Public Function SerializeToString() As String
      Dim gw As GraphWriter

      gw = New GraphWriter

      ' The writer is closed even if serialization throws; the encoded string is taken before
      ' closing.
      Try
         Serialize(gw)
         Return gw.GetEncodedString
      Finally
         gw.Close()
      End Try
   End Function

   ''' <summary>
   ''' Writes the graph between StartWritingGraph and FinishWritingGraph; child sections are skipped
   ''' when their object is Nothing.
   ''' </summary>
   Private Sub Serialize(ByVal gw As GraphWriter)
      gw.StartWritingGraph(MagicNumber)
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
      SerializeDerivedClassSubObjects(gw)
      gw.FinishWritingGraph()
   End Sub

   Friend Overridable Sub SerializeDerivedClassSubObjects(ByVal gw As GraphWriter)
      'No default action; used for derived classes to add curve types, marker types, etc.
   End Sub

   '------------------------------------------------------
   '----                Other Functions               ----
   '------------------------------------------------------

   ''' <summary>
   '''    Restores the state of the TopRank diagram to the state
   '''    immediately after construction.
   ''' </summary>
   Public Overridable Sub RestoreDefaults()
      'Reset core object properties
      InitializeStandardProperties(Nothing)

      'Reset child objects
      If Not m_NumberFormatter Is Nothing Then m_NumberFormatter.RestoreDefaults()
      ' Children are reset in place, not recreated, so references handed out through Title,
      ' Legend, axes and collections stay valid.
      If Not m_Title Is Nothing Then m_Title.RestoreDefaults()
      If Not m_Legend Is Nothing Then m_Legend.RestoreDefaults()
      If Not m_XAxis Is Nothing Then m_XAxis.RestoreDefaults()
      If Not m_YAxis Is Nothing Then m_YAxis.RestoreDefaults()
      If Not m_PlotArea Is Nothing Then m_PlotArea.RestoreDefaults()
      If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.RestoreDefaults()
      If Not m_Curves Is Nothing Then m_Curves.RestoreDefaults()
      If Not m_Delimiters Is Nothing Then m_Delimiters.RestoreDefaults()
      If Not m_Markers Is Nothing Then m_Markers.RestoreDefaults()

      'Mark everything dirty
      AddDirt(DirtyState.All, InfoPanelDirtyState.All)
   End Sub

   '------------------------------------------------------
   '----               Disposal / Cleanup             ----
   '------------------------------------------------------

   ''' <summary>
   ''' Releases all unmanaged resources (such as GDI objects) and managed resources (such as
   ''' contained objects) associated with the instance.
   ''' </summary>
   ''' <remarks>
   ''' <para>
   ''' The <see cref="Dispose"/> method should be called by all classes that consume a 
   ''' Graph-derived object when the object is no longer needed.  If you place the object
   ''' within a Dim...End Using block, Dispose() is automatically called when you leave the
   ''' block.  If you used a Dim statement without a Using block, you can call dispose manually.
   ''' </para>
   ''' <para>
   ''' The DecisionTools API follows the standard design pattern for making classes that contain
   ''' managed and unmanaged resources disposable as described in the .NET Class Library
   ''' documentation.  Class developers who inherit from certain classes in the API should follow
   ''' this same design pattern; see the ancestors' source code (visible to DecisionTools developers)
   ''' for a more detailed explanation.
   ''' </para>
   ''' </remarks>
   Public Sub Dispose() Implements IDisposable.Dispose
      ' Repeat calls do nothing.
      If m_Disposed Then Return

      DisposeManagedResources()
      DisposeUnmanagedResources()

      m_Disposed = True

      GC.SuppressFinalize(Me)
   End Sub

   ''' <summary>
   ''' Throws <see cref="ObjectDisposedException"/> if this object has already been 
   ''' disposed of.
   ''' </summary>
   Protected Sub CheckDisposed()
      If m_Disposed Then Throw New ObjectDisposedException(Me.GetType.Name)
   End Sub

   ''' <summary>
   ''' Releases managed resources (contained objects) for this object.
   ''' </summary>
   ''' <remarks>
   ''' Inheritors should override this method to release any managed resources
   ''' owned directly by this object.  These inheritors must always call the
   ''' base class version of this method.
   ''' </remarks>
   Protected Overridable Sub DisposeManagedResources()
      ' A failing child Dispose does not stop the remaining children from being disposed; each
      ' reference is cleared after its attempt.
      On Error Resume Next

      If Not m_Title Is Nothing Then
         m_Title.Dispose()
         m_Title = Nothing
      End If
      If Not m_Legend Is Nothing Then
         m_Legend.Dispose()
         m_Legend = Nothing
      End If
      If Not m_XAxis Is Nothing Then
         m_XAxis.Dispose()
         m_XAxis = Nothing
      End If
      If Not m_YAxis Is Nothing Then
         m_YAxis.Dispose()
         m_YAxis = Nothing
      End If
      If Not m_SecondaryYAxis Is Nothing Then
         m_SecondaryYAxis.Dispose()
         m_SecondaryYAxis = Nothing
      End If
      If Not m_PlotArea Is Nothing Then
         m_PlotArea.Dispose()
         m_PlotArea = Nothing
      End If
      If Not m_Curves Is Nothing Then
         m_Curves.Dispose()
         m_Curves = Nothing
      End If
      If Not m_Delimiters Is Nothing Then
         m_Delimiters.Dispose()
         m_Delimiters = Nothing
      End If
      If Not m_Markers Is Nothing Then
         m_Markers.Dispose()
         m_Markers = Nothing
      End If

      ' Restores normal error handling for the rest of the method.
      On Error GoTo 0
   End Sub

   ''' <summary>
   ''' Releases unmanaged resources (GDI objects, etc.) for this object.
   ''' </summary>
   ''' <remarks>
   ''' Inheritors should override this method to release any unmanaged resources
   ''' owned directly by this object.  These inheritors must always call the
   ''' base class version of this method.
   ''' </remarks>
   Protected Overridable Sub DisposeUnmanagedResources()
      On Error Resume Next

      'Dispose graphics objects
      DisposeCommonGraphicsObjects()

      ' The cached host bitmap is released with the unmanaged resources.
      If Not m_ControlHostBitmap Is Nothing Then
         m_ControlHostBitmap.Dispose()
         m_ControlHostBitmap = Nothing
      End If

      On Error GoTo 0
   End Sub

   '------------------------------------------------------
   '----          String Server Functionality         ----
   '-------------------------------------------------------

   ''' <summary>
   ''' The LanguageID with which this object was constructed.
   ''' </summary>
   ''' <value>The LanguageID with which this object was constructed.</value>

   Public ReadOnly Property Language() As LanguageID
      Get
         Return m_AppContext.Language
      End Get
   End Property

   ''' <include file="ComDocumentation.xml" path="Document/Member[@name='Language']"/>

   <ComVisibleAttribute(False)>
   Public ReadOnly Property LanguageC() As PalLanguageID
      Get
         Return m_AppContext.Language
      End Get
   End Property

   ''' <summary>
   '''  Retrieves a localized string from the DecisionTools string table, with the current graph's
   '''  app context's language.
   ''' </summary>
   '''
   ''' <param name="whichString">
   '''    The identifier string for the string (e.g. "HistogramsOnly")
   ''' </param>
   ''' 
   Public Function GetString(ByVal whichString As String) As String
      Return m_StringServer.GetResourceString(whichString, Nothing, Nothing, Nothing)
   End Function

   ''' <summary>
   '''  Retrieves a localized string from the DecisionTools string table, with the current graph's
   '''  app context's language.
   ''' </summary>
   '''
   ''' <param name="whichString">
   '''    The identifier string for the string (e.g. "HistogramsOnly")
   ''' </param>
   ''' <param name="arg0">
   '''    An argument that will be inserted in place of "{0}" in the string.
   ''' </param>
   ''' 
   Public Function GetString(ByVal whichString As String, ByVal arg0 As Object) As String
      ' Arguments go through CStr before substitution, so they follow VB conversion rules rather
      ' than the object's ToString.
      Return m_StringServer.GetResourceString(whichString, CStr(arg0), Nothing, Nothing)
   End Function

   ''' <summary>
   '''  Retrieves a localized string from the DecisionTools string table, with the current graph's
   '''  app context's language.
   ''' </summary>
   '''
   ''' <param name="whichString">
   '''    The identifier string for the string (e.g. "HistogramsOnly")
   ''' </param>
   ''' <param name="arg0">
   '''    An argument that will be inserted in place of "{0}" in the string.
   ''' </param>
   ''' <param name="arg1">
   '''    An argument that will be inserted in place of "{1}" in the string.
   ''' </param>
   ''' 
   Public Function GetString(ByVal whichString As String, ByVal arg0 As Object, ByVal arg1 As Object) As String
      Return m_StringServer.GetResourceString(whichString, CStr(arg0), CStr(arg1), Nothing)
   End Function

   '------------------------------------------------------
   '----             Application Interface            ----
   '------------------------------------------------------

   Friend ReadOnly Property AppContext() As DecisionToolsContext
      Get
         Return m_AppContext
      End Get
   End Property

   '------------------------------------------------------
   '----              Graph Host Interaction          ----
   '------------------------------------------------------

   ''' <summary>
   '''   <para>
   '''      Retrieves the object that manages the interaction between the Graph and its visible
   '''      context (generally a GraphControl).  Returns Nothing if the graph is not currently
   '''      visible in a GraphControl.
   '''   </para>
   '''   <para>
   '''      Concrete classes DO NOT implement IGraphHost.  This interface is used
   '''      internally to handle basic interaction and communication with windows controls.
   '''   </para>
   ''' </summary>

   Public ReadOnly Property ControlHost() As GraphHostInterface
      Get
         Return m_ControlHost
      End Get
   End Property

   ''' <summary>
   ''' A new host needs fresh interaction state. Layout dirt makes ResetLayoutState call the host's
   ''' ResetInteractionState, and AddDirt notifies the new host.
   ''' </summary>
   Friend Sub SetControlHost(ByVal theHost As GraphHostInterface)
      m_ControlHost = theHost
      AddDirt(DirtyState.Layout, InfoPanelDirtyState.All)
   End Sub

   '------------------------------------------------------
   '----    Layout Objects and Properties             ----
   '------------------------------------------------------

   ''' <summary>
   ''' The graph's title.
   ''' </summary>
   ''' <value>The graph's title.</value>

   Public ReadOnly Property Title() As GraphTitle
      Get
         Return m_Title
      End Get
   End Property

   ''' <summary>
   ''' The graph's legend.
   ''' </summary>
   ''' <value>The graph's legend.</value>

   Public ReadOnly Property Legend() As Legend
      Get
         Return m_Legend
      End Get
   End Property

   ''' <summary>
   ''' The graph's X axis.
   ''' </summary>
   ''' <value>The graph's X axis.</value>

   Public ReadOnly Property XAxis() As GraphAxis
      Get
         Return m_XAxis
      End Get
   End Property

   ''' <summary>
   ''' The graph's Y axis.
   ''' </summary>
   ''' <value>The graph's Y axis.</value>

   Public ReadOnly Property YAxis() As GraphAxis
      Get
         Return m_YAxis
      End Get
   End Property

   ''' <summary>
   ''' The graph's secondary Y axis.
   ''' </summary>
   ''' <value>The graph's secondary Y axis.</value>

   Public ReadOnly Property SecondaryYAxis() As GraphAxis
      Get
         Return m_SecondaryYAxis
      End Get
   End Property

   ''' <summary>
   ''' The graph's domain axis.
   ''' </summary>
   ''' <value>The graph's domain axis.</value>
   ''' 
   Friend Overridable ReadOnly Property DomainAxis() As GraphAxis
      Get
         ' The X axis is checked before the Y axis, and the secondary Y axis is never considered.
         ' CalculateGraph uses the result without a check, so one primary axis must have the
         ' Domain type and the other the Range type.
         If m_XAxis.AxisType = AxisType.Domain Then Return m_XAxis
         If m_YAxis.AxisType = AxisType.Domain Then Return m_YAxis
         Return Nothing
      End Get
   End Property

   ''' <summary>
   ''' The graph's range axis.
   ''' </summary>
   ''' <value>The graph's range axis.</value>

   Friend Overridable ReadOnly Property RangeAxis() As GraphAxis
      Get
         If m_XAxis.AxisType = AxisType.Range Then Return m_XAxis
         If m_YAxis.AxisType = AxisType.Range Then Return m_YAxis
         Return Nothing
      End Get
   End Property

   ''' <summary>
   ''' The graph's PlotArea.
   ''' </summary>
   ''' <value>The graph's PlotArea.</value>

   Public ReadOnly Property PlotArea() As PlotArea
      Get
         Return m_PlotArea
      End Get
   End Property

   ''' <summary>
   ''' The collection of curves rendered on the graph.
   ''' </summary>
   ''' <value>The collection of curves rendered on the graph.</value>

   Public ReadOnly Property Curves() As CurveCollection
      Get
         Return m_Curves
      End Get
   End Property

   ''' <summary>
   ''' The collection of delimiters rendered on the graph.
   ''' </summary>
   ''' <value>The collection of delimiters rendered on the graph.</value>

   Public ReadOnly Property Delimiters() As DelimiterCollection
      Get
         Return m_Delimiters
      End Get
   End Property

   ''' <summary>
   ''' The collection of markers rendered on the graph.
   ''' </summary>
   ''' <value>The collection of markers rendered on the graph.</value>
   ''' <remarks>
   '''    Markers will not function properly on graphs not associated with a specific model.
   ''' </remarks>

   Public ReadOnly Property Markers() As MarkerCollection
      Get
         Return m_Markers
      End Get
   End Property

   '------------------------------------------------------
   '----              Number formatters               ----
   '------------------------------------------------------
   ''' <summary>
   '''   The object that formats value into strings.
   ''' </summary>
   ''' 
   ''' <remarks>
   '''   Never <c>null</c>; if the number formatter is not overridden with a custom
   '''   format string, it will be dynamically updating based on the
   '''   parameters of the graph.
   ''' </remarks>
   ''' 
   Friend ReadOnly Property NumberFormatter() As GraphNumberFormatter
      Get
         Return m_NumberFormatter
      End Get
   End Property

   ''' <summary>
   '''   Determines whether or not the graph will automatically 
   '''   override value formats with formats inferred from plotted
   '''   data.
   ''' </summary>
   ''' <value>
   '''   If set to <c>true</c>, number formats are based on plotted
   '''   data.
   '''   If <c>false</c>, all number formats are fixed.
   ''' </value>
   ''' 
   ''' <remarks>
   '''   When in automatic state, each of the individual 
   '''   <see cref="NumberFormat"/> strings as well as
   '''   the <see cref="XAxis"/>.<see cref="GraphAxis.FormatsFlagAsDate"/>
   '''   property will report properties inferred from plotted values,
   '''   rather than values set directly through properties.
   ''' </remarks>
   Public Property NumberFormattingIsAutomatic() As Boolean
      Get
         Return m_NumberFormatter.Automatic
      End Get
      Set(ByVal value As Boolean)
         ' Dirtied only on an actual change; calculation dirt is needed because inferred formats
         ' come from the calculation.
         If value <> m_NumberFormatter.Automatic Then
            m_NumberFormatter.Automatic = value
            AddDirt(DirtyState.Calculation)
         End If
      End Set
   End Property

   ''' <summary>
   '''   Reports or sets the number format for a specific class of
   '''   values (e.g. %g or #,###.00).
   ''' </summary>
   ''' <param name="p_WhichFormat">
   '''   An element from the <see cref="NumberFormatUsage"/>
   '''   enumeration selecting which formatting string the method affects.
   ''' </param>
   ''' <returns>
   '''   The format string for the specified <paramref name="p_WhichFormat"/>.
   '''   <c>Null</c> will never be returned.
   ''' </returns>
   ''' <example>
   '''   Set the format for statistic Y-axis labels to display two digits
   '''   after the decimal point:
   '''   <code>
   '''      graph.NumberFormat(NumberFormatUsage.StatisticYDimensioned) = "#.00"
   '''   </code>
   ''' </example>
   ''' <remarks>
   '''   This method is interface-safe.
   '''   Setting a number format will automatically set
   '''   the <see cref="NumberFormattingIsAutomatic"/>
   '''   property to <c>false</c>.
   '''   For more detailed information about number formatting, see
   '''   the later discussion, in Chapter 1, of Using decision tools.
   ''' </remarks>
   ''' 
   Public Property NumberFormat(ByVal p_WhichFormat As NumberFormatUsage) As String
      Get
         Return m_NumberFormatter(p_WhichFormat).FormattingString
      End Get
      Set(ByVal Value As String)
         m_NumberFormatter(p_WhichFormat).FormattingString = Value
         ' Setting any format, even to its current value, turns automatic formatting off and
         ' forces a recalculation.
         m_NumberFormatter.Automatic = False
         AddDirt(DirtyState.Calculation)
      End Set
   End Property

   <ComVisibleAttribute(False)>
   Public Property ExcelCellNumberFormat(ByVal p_WhichFormat As NumberFormatUsage) As String
      Get
         ' Only the X and Y dimensioned statistic formats carry an Excel cell format; both the
         ' getter and the setter reject others.
         If p_WhichFormat <> NumberFormatUsage.StatisticXDimensioned And
             p_WhichFormat <> NumberFormatUsage.StatisticYDimensioned Then
            Throw New InvalidOperationException("ExcelCellNumberFormat property does not apply to this " &
                "number format.")
         End If

         Return m_NumberFormatter(p_WhichFormat).ExcelCellNumberFormat
      End Get
      Set(ByVal value As String)
         If p_WhichFormat <> NumberFormatUsage.StatisticXDimensioned And
             p_WhichFormat <> NumberFormatUsage.StatisticYDimensioned Then
            Throw New InvalidOperationException("ExcelCellNumberFormat property does not apply to this " &
                "number format.")
         End If
         m_NumberFormatter(p_WhichFormat).ExcelCellNumberFormat = value
      End Set
   End Property

   '------------------------------------------------------
   '----               Standard Properties            ----
   '------------------------------------------------------

   Friend Overridable Sub InitializeStandardProperties(ByVal gr As GraphReader)
      ' Defaults are set first, so no reader, or a stream without this offset entry, leaves
      ' Color.Empty and both colors automatic.
      m_BackgroundColor = Color.Empty
      m_ForegroundColor = Color.Empty
      m_CumulativeDescendingPercentiles = False

      If Not gr Is Nothing Then
         'Seek to curve item
         If gr.SeekOffset(OffsetTableItem.BaseGraphStandardProperties) Then
            'Read properties
            m_BackgroundColor = gr.ReadColor
            m_ForegroundColor = gr.ReadColor
            m_CumulativeDescendingPercentiles = gr.ReadBoolean
         End If
      End If
   End Sub

   ''' <summary>
   ''' The field order here must match InitializeStandardProperties: background color, foreground
   ''' color, then the boolean. The offset entry written first is what SeekOffset finds on reading.
   ''' </summary>
   Friend Overridable Sub SerializeStandardProperties(ByVal gw As GraphWriter)
      Dim l_Writer As IO.BinaryWriter

      gw.WriteCurrentOffset(OffsetTableItem.BaseGraphStandardProperties)

      gw.Write(m_BackgroundColor)
      gw.Write(m_ForegroundColor)
      ' The boolean is written through the BinaryWriter view of gw and must stay paired with
      ' gr.ReadBoolean when reading.
      l_Writer = gw
      l_Writer.Write(m_CumulativeDescendingPercentiles)
   End Sub

   ''' <summary>
   '''    Indicates whether the color returned by <see cref="BackgroundColor"/>
   '''    will be determined automatically based on the contents of the graph.
   ''' </summary>
   ''' <remarks>
   '''    This property is not compatible with <see cref="BackgroundColor"/>;
   '''    setting one will adjust the other.
   ''' </remarks>
   Friend ReadOnly Property BackgroundColorIsAutomatic() As Boolean
      Get
         Return m_BackgroundColor.IsEmpty
      End Get
   End Property

   ''' <summary>
   '''   Retrieves or sets the background color of the graph.
   ''' </summary>
   ''' <remarks>
   '''   If this color is automatic, i.e. 
   '''   <see cref="BackgroundColorIsAutomatic"/>
   '''   returns true, White, 
   '''   regardless of the set background color is returned on Get.
   '''   Set a color see the current one.
   ''' </remarks>

   Public Property BackgroundColor() As Color
      Get
         ' Color.Empty means automatic: the getter reports White, while the stored value stays
         ' Empty.
         If m_BackgroundColor.IsEmpty Then Return Color.White Else Return m_BackgroundColor
      End Get
      Set(ByVal Value As Color)
         'This is ugly but necessary because of incompatibilities between .NET and COM interop
         If Not Value.IsEmpty AndAlso Value.A <> 255 Then Value = Color.FromArgb(255, Value)

         ' Any non-empty color was made opaque above, so (128, 10, 20, 30) is stored as (255, 10,
         ' 20, 30). Color.Empty passes through and switches back to automatic.
         If Not m_BackgroundColor.Equals(Value) Then
            m_BackgroundColor = Value
            AddDirt(DirtyState.Drawing)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Indicates whether the color returned by <see cref="ForegroundColor"/>
   ''' will be determined automatically based on the contents of the graph.
   ''' </summary>
   ''' <remarks>
   '''   This property is not compatible with <see cref="ForegroundColor"/>;
   '''   setting one will adjust the other.
   ''' </remarks>

   Friend ReadOnly Property ForegroundColorIsAutomatic() As Boolean
      Get
         Return m_ForegroundColor.IsEmpty
      End Get
   End Property

   ''' <summary>
   '''   Retrieves or sets the foreground color of the graph.
   ''' </summary>
   ''' <remarks>
   '''   If this color is automatic, i.e. 
   '''   <see cref="ForegroundColorIsAutomatic"/>
   '''   returns true, Black, 
   '''   regardless of the set foreground color is returned on Get.
   '''   Set a color see the current one.
   ''' </remarks>

   Public Property ForegroundColor() As Color
      Get
         If m_ForegroundColor.IsEmpty Then Return Color.Black Else Return m_ForegroundColor
      End Get
      Set(ByVal Value As Color)
         ' Unlike the background, the foreground keeps its alpha, but the semitransparent brush
         ' replaces the alpha with 195 whatever it was.
         If Not m_ForegroundColor.Equals(Value) Then
            m_ForegroundColor = Value
            AddDirt(DirtyState.Drawing)
         End If
      End Set
   End Property

   ''' <summary>
   ''' If true, if percentile values are specified as cumulative, they
   ''' are assumed to be descending.
   ''' </summary>
   ''' <value>True if percentile values are assumed to be cumulative and descending, false otherwise.</value>
   ''' <remarks>
   '''   <para>
   '''      By default range percentile stacks (e.g. an option such as "cumul 10% Blue, 20% Amber..."
   '''      or an expression such as CumulDesc(0.1, 0.2...) )
   '''      are assumed to be cumulative, and ascending.  (i.e. the first number is the probability
   '''      that the range value will be less than the second, and the probability that the real
   '''      value will be less than the third is larger than the second, etc... )  It is often
   '''      more natural to work with descending percentiles, where the probability that the real value
   '''      will be more than X is specified for ascending X parameters (the first number is
   '''      the probability that the real value is more than the second value, etc.).
   '''   </para>
   '''   <para>
   '''      If this property is False (the default), any time cumulative percentiles are used they
   '''      are assumed to be ascending, i.e. as in CumulAsc( ) or "cumul".
   '''   </para>
   ''' </remarks>
   Public Property CumulativeDescendingPercentiles() As Boolean
      Get
         Return m_CumulativeDescendingPercentiles
      End Get
      Set(ByVal Value As Boolean)
         If Value <> m_CumulativeDescendingPercentiles Then
            m_CumulativeDescendingPercentiles = Value
            ' Needs Layout dirt, which also implies Drawing, but not a recalculation.
            AddDirt(DirtyState.Layout)
         End If
      End Set
   End Property

   ''' <summary>
   ''' Gets or sets the custom string display in place of the graph's
   ''' curve information.
   ''' </summary>
   ''' <value>May be null or empty; in the case of empty, no error is displayed.</value>
   ''' <remarks>
   '''    Setting this property to an error text will display the
   '''    error text instead of the normal graph output.  The error
   '''    display obliterates the normal graph in origin and does
   '''    not allow interaction with the graph; setting the error
   '''    text to null or empty restores normal behavior.
   '''    If the graph also contains a legitimate error (returning a
   '''    non-null value in <see cref="ErrorText"/> for other reasons),
   '''    the <see cref="CustomErrorText"/> text display is given precendence.
   ''' </remarks>
   Public Property CustomErrorText() As String
      Get
         Return m_CustomErrorText
      End Get
      Set(ByVal Value As String)
         ' VB treats Nothing and "" as equal, so switching between them changes nothing. Every
         ' check on this field uses <> "", which treats Nothing as no error.
         If Value <> m_CustomErrorText Then
            m_CustomErrorText = Value
            AddDirt(DirtyState.Drawing, InfoPanelDirtyState.All)
         End If
      End Set
   End Property

   ''' <summary>
   '''   The error text associated with this object.  Will be null if there is no error text.
   ''' </summary>
   ''' <value>The error text associated with this object.  Will be null if there is no error text.</value>
   Public ReadOnly Property ErrorText() As String
      Get
         ' Custom text takes precedence, then calculation, layout and drawing failures in pipeline
         ' order; only the first stored failure is reported. "" means no error.
         If m_CustomErrorText <> "" Then
            Return m_CustomErrorText
         End If

         If Not (m_CalculationException Is Nothing) Then
            Return GraphExceptionText(m_CalculationException)
         End If
         If Not (m_LayoutException Is Nothing) Then
            Return GraphExceptionText(m_LayoutException)
         End If
         If Not (m_DrawingException Is Nothing) Then
            Return GraphExceptionText(m_DrawingException)
         End If

         Return ""
      End Get
   End Property

   Public Property ThumbnailText() As String
      Get
         Return m_ThumbnailText
      End Get
      Set(ByVal Value As String)
         ' Trim turns Nothing into "". No dirt is added, so a new text appears only when something
         ' else triggers a render.
         Value = Trim(Value)
         m_ThumbnailText = Value
      End Set
   End Property

   Friend ReadOnly Property DPIScaleFactor() As Double
      Get
         Return m_DPIScaleFactor
      End Get
   End Property

   '------------------------------------------------------
   '----               Debugging Support              ----
   '------------------------------------------------------

   Friend Property DebugMessage() As String
      Get
         Return m_DebugMessage
      End Get
      Set(ByVal Value As String)
         m_DebugMessage = Value
      End Set
   End Property

   '------------------------------------------------------
   '----               Global Data Source             ----
   '------------------------------------------------------

   Public Overridable Property GlobalDataSource() As DataSource
      Get
         Return Nothing
      End Get
      Set(ByVal Value As DataSource)
         ' The base graph accepts only Nothing here.
         If Not Value Is Nothing Then
            Throw New InvalidOperationException("This graph does not use a global data source.")
         End If
      End Set
   End Property

   '------------------------------------------------------
   '----               GDI+ Stuff                     ----
   '------------------------------------------------------

   'Construction
   Private Sub CreateCommonGraphicsObjects()
      'Dispose of any old objects
      DisposeCommonGraphicsObjects()

      'Create new ones
      m_BackgroundBrush = New SolidBrush(BackgroundColor)
      m_BackgroundPen = New Pen(BackgroundColor)
      m_ForegroundPen = New Pen(ForegroundColor)
      m_ForegroundBrush = New SolidBrush(ForegroundColor)
      ' An alpha of 195 out of 255 is about 76% opacity.
      m_ForegroundSemitransparentBrush = New SolidBrush(Color.FromArgb(195, ForegroundColor))
   End Sub

   Private Sub DisposeCommonGraphicsObjects()
      'Dispose of any old objects
      If Not m_BackgroundBrush Is Nothing Then
         m_BackgroundBrush.Dispose()
         m_BackgroundBrush = Nothing
      End If

      If Not m_BackgroundPen Is Nothing Then
         m_BackgroundPen.Dispose()
         m_BackgroundPen = Nothing
      End If

      If Not m_ForegroundPen Is Nothing Then
         m_ForegroundPen.Dispose()
         m_ForegroundPen = Nothing
      End If

      If Not m_ForegroundBrush Is Nothing Then
         m_ForegroundBrush.Dispose()
         m_ForegroundBrush = Nothing
      End If

      If Not m_ForegroundSemitransparentBrush Is Nothing Then
         m_ForegroundSemitransparentBrush.Dispose()
         m_ForegroundSemitransparentBrush = Nothing
      End If
   End Sub

   'Brushes for rendering objects
   Friend ReadOnly Property BackgroundBrush() As Brush
      Get
         ' The brushes and pens below are non-null only while DrawGraph or DrawException runs;
         ' both dispose them on exit. Callers must use them during drawing and must not keep them.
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

   'Brushes based on contrast
   Friend ReadOnly Property ConstrastBrush(ByVal colorToContrastWith As Color) As Brush
      Get
         ' At or above a contrast of 0.5 the foreground is used; otherwise the background is used.
         If ColorUtil.ColorContrast(colorToContrastWith, ForegroundColor) >= 0.5 Then Return m_ForegroundBrush Else Return m_BackgroundBrush
      End Get
   End Property

   'Pens for rendering objects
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

   'Pens based on contrast
   Friend ReadOnly Property ConstrastPen(ByVal colorToContrastWith As Color) As Pen
      Get
         If ColorUtil.ColorContrast(colorToContrastWith, ForegroundColor) >= 0.5 Then Return m_ForegroundPen Else Return m_BackgroundPen
      End Get
   End Property

   'Colors for rendering objects
   Friend ReadOnly Property ConstrastColor(ByVal colorToContrastWith As Color) As Color
      Get
         If ColorUtil.ColorContrast(colorToContrastWith, ForegroundColor) >= 0.5 Then Return ForegroundColor Else Return BackgroundColor
      End Get
   End Property

   ''' <summary>
   ''' Returns Nothing when even the shrunk font cannot meet a restriction, so callers must handle
   ''' Nothing. Height is checked before width.
   ''' </summary>
   Friend Function GetScaledFont(ByVal p_BaseSize As Double, ByVal p_Graphics As Graphics, Optional ByVal p_HeightRestriction As Integer = 0, Optional ByVal p_WidthRestriction As Integer = 0, Optional ByVal p_WidthTestString As String = "") As Drawing.Font
      Dim l_DesiredSize As Double
      Dim l_CurrentHeight As Integer
      Dim l_CurrentWidth As Single
      Dim l_Font As Drawing.Font

      'Check arguments
      If p_BaseSize <= 0 Then Throw New ArgumentOutOfRangeException("BaseSize")
      If p_Graphics Is Nothing Then Throw New ArgumentNullException("Graphics")
      ' A restriction of zero means no limit; a negative one is rejected.
      If p_HeightRestriction < 0 Then Throw New ArgumentOutOfRangeException("HeightRestriction")
      If p_WidthRestriction < 0 Then Throw New ArgumentOutOfRangeException("WidthRestriction")

      'Get a font of the desired size, scaled to the shorter dimension
      l_DesiredSize = p_BaseSize * FontScaling
      l_Font = StockFonts.GetStockFont(l_DesiredSize)

      'Check height restriction
      If p_HeightRestriction > 0 Then
         l_CurrentHeight = DrawingSupport.FontHeight(l_Font, p_Graphics, False)

         ' One retry, scaled proportionally with 5% slack. For example, a 12pt font measuring 20px
         ' against a 15px limit is retried at 12 * 0.95 * 15 / 20 = 8.55pt.
         If l_CurrentHeight > p_HeightRestriction Then
            'Try again with a smaller font
            l_Font = StockFonts.GetStockFont(l_Font.SizeInPoints * 0.95 * p_HeightRestriction / l_CurrentHeight)
            l_CurrentHeight = DrawingSupport.FontHeight(l_Font, p_Graphics, False)

            'If still too tall, return null
            If l_CurrentHeight > p_HeightRestriction Then
               Return Nothing
            End If
         End If
      End If

      'Check width restriction
      If p_WidthRestriction > 0 And Not p_WidthTestString = "" Then
         l_CurrentWidth = p_Graphics.MeasureString(p_WidthTestString, l_Font).Width

         ' The width check applies only when a test string is given, and uses the same one-retry
         ' rule as height.
         If l_CurrentWidth > p_WidthRestriction Then
            'Try again with a smaller font
            l_Font = StockFonts.GetStockFont(l_Font.SizeInPoints * 0.95 * p_WidthRestriction / l_CurrentWidth)
            l_CurrentWidth = p_Graphics.MeasureString(p_WidthTestString, l_Font).Width

            'If still too wide, return null
            If l_CurrentWidth > p_WidthRestriction Then
               Return Nothing
            End If
         End If
      End If

      'Return the result
      Return l_Font
   End Function

   'Font Scaling
   Friend ReadOnly Property FontScaling() As Double
      Get
         ' At a scale factor of 1, a 548x318 layout gives ratios of 1.0 and 0.825 points per
         ' pixel. A 1096x636 layout reaches the 1.4 step, giving 1.155. Before any layout both
         ' ratios are 0, and the base is multiplied by 0.3.
         Dim l_XScaleFactor As Double
         Dim l_YScaleFactor As Double
         Dim l_ShortestDimension As Double
         Dim l_PointsPerPixel As Double

         'Font scaling is proportionate to the shortest dimension
         'The ratio for scale factor was calibrated to appear similar to the standard
         'full sized graph; using a "normal-sized" graph, this function is 1 pixel per
         'point.  At a standard 96 DPI resolution, this works out to about .75 points per
         'pixel.
         'Pay special attention to East Asian languages (probably measured in chars, not bytes)...
         If m_AppContext.Language = LanguageID.Chinese_PRC Or
            m_AppContext.Language = LanguageID.Japanese Then
            ' Chinese and Japanese text gets four thirds of the base: 1.1 instead of 0.825.
            l_PointsPerPixel = 0.825 * 4 / 3
         Else
            l_PointsPerPixel = 0.825
         End If

         'Add correction to handle zoomed screens
         l_PointsPerPixel *= m_DPIScaleFactor

         ' The reference width and height are also multiplied by the scale factor, so the ratios
         ' compare sizes in unscaled pixels.
         l_XScaleFactor = m_LayoutRect.Width / (548 * m_DPIScaleFactor)
         l_YScaleFactor = m_LayoutRect.Height / (318 * m_DPIScaleFactor)
         l_ShortestDimension = Math.Min(l_XScaleFactor, l_YScaleFactor)

         ' Below 0.5 the multiplier varies continuously from 0.3 to 0.8 and meets the 0.8 step at
         ' 0.5 without a jump. A ratio of 0.365 gives 0.665.
         If l_ShortestDimension < 0.5 Then
            l_PointsPerPixel *= (l_ShortestDimension + 0.3)
         ElseIf l_ShortestDimension < 0.6 Then
            l_PointsPerPixel *= 0.8
         ElseIf l_ShortestDimension < 0.7 Then
            l_PointsPerPixel *= 0.9
         ElseIf l_ShortestDimension < 1.3 Then
            l_PointsPerPixel *= 1
         ElseIf l_ShortestDimension < 1.69 Then
            l_PointsPerPixel *= 1.2
         ElseIf l_ShortestDimension < 2.197 Then
            l_PointsPerPixel *= 1.4
         Else
            l_PointsPerPixel *= 1.6
         End If

         Return l_PointsPerPixel
      End Get
   End Property

   '------------------------------------------------------
   '----              Host Control Drawing            ----
   '------------------------------------------------------

   Friend Function DrawToHostControlTempFile(ByVal p_TempFilePath As String, ByVal p_DestRect As Rectangle) As Boolean

      Dim l_Buffer As Graphics
      Dim l_Result As Boolean

      'Check state
      CheckDisposed()

      'If size is unset (e.g. we're in layout), just exit
      If p_DestRect.Height <= 0 Then Return False
      If p_DestRect.Width <= 0 Then Return False

      'Reconstruct bitmap if size has changed
      If m_ControlHostBitmap Is Nothing OrElse Not m_ControlHostBitmap.Size.Equals(p_DestRect.Size) Then
         ' The cached bitmap is rebuilt only when the requested size changes.
         If Not m_ControlHostBitmap Is Nothing Then m_ControlHostBitmap.Dispose()
         m_ControlHostBitmap = New Bitmap(p_DestRect.Width, p_DestRect.Height)
         AddDirt(DirtyState.Drawing)
      End If

      'Render onto bitmap if necessary
      If HasDirt(DirtyState.All) Then
         l_Buffer = Graphics.FromImage(m_ControlHostBitmap)
         l_Result = RenderGraph(l_Buffer, p_DestRect, False, False)
         l_Buffer.Dispose()
      End If

      ' The cached bitmap is written as a BMP file on every call, whether or not it was
      ' re-rendered.
      m_ControlHostBitmap.Save(p_TempFilePath, Imaging.ImageFormat.Bmp)
      Return l_Result
   End Function

   ''' <summary>
   ''' The rendered graph is cached in m_ControlHostBitmap and re-rendered only when dirt exists;
   ''' otherwise the cached image is just copied to the control.
   ''' </summary>
   Friend Function DrawToHostControl(ByVal g As Graphics, ByVal p_DestRect As Rectangle) As Boolean

      Dim l_Buffer As Graphics
      Dim l_Result As Boolean

      'Check state
      CheckDisposed()

      'If size is unset (e.g. we're in layout), just exit
      If p_DestRect.Height <= 0 Then Return False
      If p_DestRect.Width <= 0 Then Return False

      'Reconstruct bitmap if size has changed
      If m_ControlHostBitmap Is Nothing OrElse Not m_ControlHostBitmap.Size.Equals(p_DestRect.Size) Then
         If Not m_ControlHostBitmap Is Nothing Then m_ControlHostBitmap.Dispose()
         m_ControlHostBitmap = New Bitmap(p_DestRect.Width, p_DestRect.Height)
         ' A new bitmap starts blank, so Drawing dirt forces a render into it even if nothing else
         ' changed.
         AddDirt(DirtyState.Drawing)
      End If

      'Render onto bitmap if necessary
      If HasDirt(DirtyState.All) Then
         l_Buffer = Graphics.FromImage(m_ControlHostBitmap)
         l_Result = RenderGraph(l_Buffer, p_DestRect, False, False)
         l_Buffer.Dispose()
      End If

      g.DrawImage(m_ControlHostBitmap, p_DestRect)
      Return l_Result
   End Function

   ''' <summary>
   ''' Renders straight onto the caller's Graphics and ignores drawing dirt, so it always paints in
   ''' full. It shares layout state with the control host, and a different rectangle causes a new
   ''' layout.
   ''' </summary>
   <ComVisibleAttribute(False)>
   Public Function Draw(ByVal g As Graphics, ByVal p_DestRect As Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean
      Dim l_SaveRect As Rectangle

      'Check state
      CheckDisposed()

      'Check arguments
      If p_DestRect.IsEmpty Then Throw New ArgumentException("DestRect")

      'Remember the current layout so it can be restored on the cached bitmap
      l_SaveRect = m_LayoutRect

      Try
         Return RenderGraph(g, p_DestRect, True, p_ThumbnailMode)
      Finally
         If Not m_ControlHostBitmap Is Nothing Then
            Using l_HostG As Graphics = Graphics.FromImage(m_ControlHostBitmap)
               LayoutGraph(l_HostG, l_SaveRect, False)
            End Using
         End If
      End Try
   End Function

   ''' <summary>
   ''' Returns the byte count and fills p_ByteArray with a complete BMP file of the rendered graph.
   ''' </summary>
   Public Function ConstructBitmapByteArray(ByVal p_Width As Integer, ByVal p_Height As Integer, ByVal p_ThumbnailMode As Boolean, ByRef p_ByteArray As Byte()) As Integer
      Dim l_Bitmap As Bitmap
      Dim l_MemoryStream As IO.MemoryStream
      Dim l_Length As Integer

      'Preallocate a good sized buffer
      l_MemoryStream = New IO.MemoryStream(4 * p_Width * p_Height + 100)

      'Check state
      CheckDisposed()

      'Check arguments
      If p_Width <= 0 Or p_Height <= 0 Then Throw New ArgumentOutOfRangeException("Size")

      'Draw image and save to memory stream
      l_Bitmap = ConstructBitmap(New Size(p_Width, p_Height), p_ThumbnailMode)
      l_Bitmap.Save(l_MemoryStream, Imaging.ImageFormat.Bmp)

      'Retrieve the result
      l_Length = CInt(l_MemoryStream.Length)
      ' ToArray copies the written bytes, so the array length equals l_Length, not the
      ' preallocated capacity.
      p_ByteArray = l_MemoryStream.ToArray

      'Cleanup
      l_Bitmap.Dispose()
      l_MemoryStream.Dispose()

      Return l_Length
   End Function


   ''' <summary>
   ''' The returned bitmap is owned by the caller and must be disposed.
   ''' </summary>
   <ComVisibleAttribute(False)>
   Public Function ConstructBitmap(ByVal p_Size As Size, ByVal p_ThumbnailMode As Boolean) As Bitmap
      Dim l_Bitmap As Bitmap
      Dim l_G As Graphics

      'Check state
      CheckDisposed()

      'Check arguments
      If p_Size.Width <= 0 Or p_Size.Height <= 0 Then Throw New ArgumentOutOfRangeException("Size")

      'Draw graph and save resulting image
      l_Bitmap = New Bitmap(p_Size.Width, p_Size.Height)
      l_G = Graphics.FromImage(l_Bitmap)
      Draw(l_G, New Rectangle(New Point(0, 0), p_Size), p_ThumbnailMode)

      'Cleanup
      l_G.Dispose()

      'Prepare the result
      Return l_Bitmap
   End Function


   ''' <summary>
   ''' EmfPlusDual records both EMF+ and plain EMF records, so GDI-only consumers can also play the
   ''' picture. The frame is in pixels relative to the reference device context.
   ''' </summary>
   <ComVisibleAttribute(False)>
   Public Function ConstructMetafile(ByVal p_Size As Size, ByVal p_ThumbnailMode As Boolean, ByVal p_ReferenceHDC As IntPtr) As Imaging.Metafile
      Dim l_MemoryStream As IO.MemoryStream
      Dim l_Metafile As Imaging.Metafile
      Dim l_Graphics As Graphics

      'Create a stream to hold meta data
      l_MemoryStream = New IO.MemoryStream

      'Check state
      CheckDisposed()

      'Check arguments
      If p_Size.Width <= 0 Or p_Size.Height <= 0 Then Throw New ArgumentOutOfRangeException("size")

      'Draw image and save to stream
      l_Metafile = New Imaging.Metafile(l_MemoryStream, p_ReferenceHDC, New RectangleF(0, 0, p_Size.Width, p_Size.Height), Imaging.MetafileFrameUnit.Pixel, Imaging.EmfType.EmfPlusDual)
      l_Graphics = Graphics.FromImage(l_Metafile)
      Draw(l_Graphics, New Rectangle(New Point(0, 0), p_Size), p_ThumbnailMode)
      l_Graphics.Dispose()
      Return l_Metafile
   End Function

   ''' <summary>
   ''' This overload borrows the device context of a hidden temporary form as the metafile
   ''' reference.
   ''' </summary>
   <ComVisibleAttribute(False)>
   Public Function ConstructMetafile(ByVal p_Size As Size, ByVal p_ThumbnailMode As Boolean) As Imaging.Metafile
      Dim l_Form As Form
      Dim l_G As Graphics
      Dim l_HDC As IntPtr

      'Check state
      CheckDisposed()

      'Check arguments
      If p_Size.Width <= 0 Or p_Size.Height <= 0 Then Throw New ArgumentOutOfRangeException("size")

      'Draw image onto form
      l_Form = New Form
      l_G = l_Form.CreateGraphics
      l_HDC = l_G.GetHdc

      Try
         'Return metafile
         Return Me.ConstructMetafile(p_Size, p_ThumbnailMode, l_HDC)
      Finally
         ' The HDC is released and the form disposed only after the metafile is complete; the
         ' Finally runs even if drawing throws.
         l_G.ReleaseHdc(l_HDC)
         l_G.Dispose()
         l_Form.Dispose()
      End Try
   End Function

   Friend ReadOnly Property ControlHostBitmap() As Bitmap
      Get
         Return m_ControlHostBitmap
      End Get
   End Property

   '------------------------------------------------------
   '----                  Clipboard Support           ----
   '------------------------------------------------------

   ''' <summary>
   '''   Adjusts the layout of the graph such that the legend
   '''   will not overlap an auxillary image (such as that 
   '''   which would appear in an Excel chart window).
   ''' </summary>

   Public Sub AdjustGraphLayoutForChartInExcel()
      Dim l_AdjustmentOccurred As Boolean

      l_AdjustmentOccurred = False

      Try
         Dim l_G As Graphics
         Dim l_Width As Integer
         Dim l_Height As Integer

         'If layout has already occured, use layout dimensions
         l_Width = m_LayoutRect.Width
         l_Height = m_LayoutRect.Height

         'Otherwise, default size is the default excel chart window.
         If l_Width = 0 Or l_Height = 0 Then
            ' Before any layout, m_LayoutRect is empty and a 500x400 size is used.
            l_Width = 500
            l_Height = 400
         End If

         'Surpress updating events on the control to avoid excessive redraws
         If Not m_ControlHost Is Nothing Then
            ' The legend is adjusted only when a control host exists.
            m_ControlHost.BlockUpdateEvents = True

            'Get the legend to double is size if necessary
            If Not m_Legend Is Nothing Then
               Dim l_ExtraSize As Integer

               l_ExtraSize = 0
               l_AdjustmentOccurred = m_Legend.AdjustForAuxilaryImage(l_ExtraSize)

               If l_AdjustmentOccurred Then l_Width += l_ExtraSize
            End If
         End If

         'Layout the graph for that size
         Dim l_LayoutBitmap As New Bitmap(l_Width, l_Height)
         l_G = Graphics.FromImage(l_LayoutBitmap)
         ' Draws into a throwaway bitmap so layout runs at the enlarged width; the legend is
         ' restored in the Finally.
         Draw(l_G, New Rectangle(New Point(0, 0), New Size(l_Width, l_Height)), False)
         l_G.Dispose()
         l_LayoutBitmap.Dispose()

      Finally
         'Return legend to previous state (see previous comments)
         If l_AdjustmentOccurred Then m_Legend.UndoAdjustmentForAuxilaryImage()

         'Reenable events if paint request events were blocked
         If Not m_ControlHost Is Nothing Then
            m_ControlHost.BlockUpdateEvents = False
         End If
      End Try

   End Sub

   Public Sub CopyToClipoard(ByVal p_ClipboardFormat As ImageClipboardFormat, ByVal p_ThumbnailMode As Boolean, ByVal p_ImageWidth As Integer, ByVal p_ImageHeight As Integer, ByVal p_AdjustWidthIfNecessary As Boolean)
      Dim l_AdjustmentAmount As Integer
      Dim l_AdjustmentOccured As Boolean
      Dim l_Image As Image = Nothing

      'Check state
      CheckDisposed()

      Try
         'Surpress updating events on the control to avoid excessive redraws
         If Not m_ControlHost Is Nothing Then
            m_ControlHost.BlockUpdateEvents = True
         End If

         'Get the legend to double is size if necessary
         If Not p_ThumbnailMode And Not m_Legend Is Nothing Then
            ' Thumbnails never adjust the legend. The adjusted amount widens the image only when
            ' p_AdjustWidthIfNecessary is set.
            l_AdjustmentOccured = m_Legend.AdjustForAuxilaryImage(l_AdjustmentAmount)
            If l_AdjustmentOccured And p_AdjustWidthIfNecessary Then p_ImageWidth = p_ImageWidth + l_AdjustmentAmount
         End If

         'Draw graph and save resulting image
         Select Case p_ClipboardFormat
            Case ImageClipboardFormat.Bitmap
               l_Image = ConstructBitmap(New Size(p_ImageWidth, p_ImageHeight), p_ThumbnailMode)
               Clipboard.SetImage(l_Image)

            Case ImageClipboardFormat.Metafile
               l_Image = ConstructMetafile(New Size(p_ImageWidth, p_ImageHeight), p_ThumbnailMode)
               MetafileSupport.PutEnhMetafileOnClipboard(IntPtr.Zero, CType(l_Image, Imaging.Metafile), True)

            Case ImageClipboardFormat.CombinedBitmapAndMetafile
               l_Image = ConstructBitmap(New Size(p_ImageWidth, p_ImageHeight), p_ThumbnailMode)
               Clipboard.SetImage(l_Image)
               l_Image.Dispose()

               l_Image = ConstructMetafile(New Size(p_ImageWidth, p_ImageHeight), p_ThumbnailMode)
               MetafileSupport.PutEnhMetafileOnClipboard(IntPtr.Zero, CType(l_Image, Imaging.Metafile), False)

            Case Else
               ' Thrown inside the Try, so the Finally still re-enables host update events.
               Throw New ArgumentOutOfRangeException("ClipboardFormat")
         End Select

      Finally
         'Return legend to previous state (see previous comments)
         If l_AdjustmentOccured Then m_Legend.UndoAdjustmentForAuxilaryImage()

         'Reenable events if paint request events were blocked
         If Not m_ControlHost Is Nothing Then
            m_ControlHost.BlockUpdateEvents = False
         End If

         'Dispose temporary image
         If Not l_Image Is Nothing Then l_Image.Dispose()
      End Try
   End Sub

   '------------------------------------------------------
   '----                  Save Image File             ----
   '------------------------------------------------------

   ''' <summary>
   '''   Displays the Save Image file dialog and saves the image
   '''   in the appropriate file format.
   ''' </summary>
   ''' <returns>
   '''   The path of the file if the user pressed ok in the dialog.
   '''   The empty string otherwise.
   ''' </returns>
   ''' <remarks>
   '''   <para>
   '''     The document will be saved in one of the formats listed
   '''     in the <see cref="ImageFileFormat"/> enumeration 
   '''     depending on the extension of the file name.
   '''   </para>
   '''   <para>
   '''     GIF file are not supported because the GIF algorithm 
   '''     stores only 256 colors, and graphs, rendered with 
   '''     anti-aliasing, very often contain more than 256 colors.
   '''   </para>
   ''' </remarks>
   ''' 
   Public Function SaveImageFileQuery(ByVal p_ImageWidth As Integer, ByVal p_ImageHeight As Integer) As String
      Dim l_FileName As String
      Dim l_FileFormat As ImageFileFormat

      'Initialize file name
      l_FileName = ""

      'Check state
      CheckDisposed()

      'Construct dialog
      Dim l_Dialog As Dialog.SaveImageFileDialog
      l_Dialog = New Dialog.SaveImageFileDialog(Me)

      If l_Dialog.DisplayDialog(l_FileName, l_FileFormat) = DialogResult.OK Then
         SaveImageFile(l_FileName, l_FileFormat, p_ImageWidth, p_ImageHeight, False)
         Return l_FileName
      End If

      'If user pressed cancel, return empty string
      Return ""
   End Function

   ''' <summary>
   '''   Saves the image in the appropriate file format.
   ''' </summary>
   ''' <param name="p_DestFileName">
   '''   The file name used to save the image.
   ''' </param>
   ''' <param name="p_ImageFileFormat">
   '''  The file format in which the generated image will be 
   '''  saved. 
   ''' </param>
   ''' <param name="p_ImageWidth">
   '''   The width of the image in pixels.
   ''' </param>
   ''' <param name="p_ImageHeight">
   '''   The height of the image in pixels.
   ''' </param>
   ''' <remarks>
   '''   <para>
   '''   Only the Windows Enhanced Metafile format supports the 
   '''   resizing to another resolution without any loss of 
   '''   quality. Other formats preserve details only if the 
   '''   generated image has width and height identical to the 
   '''   control's width and height.  This is because the 
   '''   <see cref="Draw"/> method resamples all other image formats
   '''   to the given resolution.
   '''   </para>
   '''   <para>
   '''   GIF formats are not included because the GIF algorithm
   '''   stores only 256 colors, and the TopRank graph is rendered with
   '''   an anti-aliasing algorithm that creates many, many more colors.
   '''   The image that is stored in the GIF format is terribly poor.  E.g.,
   '''   effectively monochrome.
   '''   </para>  
   ''' </remarks>
   Public Sub SaveImageFile(ByVal p_DestFileName As String, ByVal p_ImageFileFormat As ImageFileFormat, ByVal p_ImageWidth As Integer, ByVal p_ImageHeight As Integer, ByVal p_ThumbnailMode As Boolean)
      Dim l_AdjustmentAmount As Integer
      Dim l_AdjustmentOccured As Boolean
      Dim l_Size As Size

      'Check state
      CheckDisposed()

      'Check arguments
      If p_DestFileName Is Nothing Then Throw New ArgumentNullException("DestFileName")
      ' Validates the format before the legend is adjusted, so a bad argument leaves the legend
      ' untouched.
      If Not [Enum].IsDefined(p_ImageFileFormat.GetType, p_ImageFileFormat) Then Throw New ArgumentOutOfRangeException("ImageFileFormat")
      If p_ImageWidth <= 0 Then Throw New ArgumentOutOfRangeException("Width")
      If p_ImageHeight <= 0 Then Throw New ArgumentOutOfRangeException("Height")

      'Get the legend to double is size if necessary
      If Not p_ThumbnailMode And Not m_Legend Is Nothing Then
         l_AdjustmentOccured = m_Legend.AdjustForAuxilaryImage(l_AdjustmentAmount)
         ' Legend adjustment widens the saved image by the amount the legend reports, on top of
         ' the requested width.
         If l_AdjustmentOccured Then p_ImageWidth = p_ImageWidth + l_AdjustmentAmount
      End If

      'Construct a Size object
      l_Size = New Size(p_ImageWidth, p_ImageHeight)

      Try
         'Save image using the appropriate class saving method
         If p_ImageFileFormat = ImageFileFormat.EMF Then
            SaveImageFile_Metafile(p_DestFileName, l_Size, p_ThumbnailMode)
         Else
            SaveImageFile_Bitmap(p_DestFileName, p_ImageFileFormat, l_Size, p_ThumbnailMode)
         End If
      Finally
         'Return legend to previous state (see previous comments)
         If l_AdjustmentOccured Then
            m_Legend.UndoAdjustmentForAuxilaryImage()
         End If
      End Try
   End Sub

   ''' <summary>
   ''' Saves the image to a bitmap file format.
   ''' </summary>
   ''' <param name="p_DestFileName">
   '''  The name of the file to write into.
   ''' </param>
   ''' <param name="p_FileFormat">
   ''' The file format in which the Image will be saved.
   ''' </param>
   ''' <param name="p_Size">
   '''    The size of the image in pixels.
   ''' </param>
   ''' <remarks>
   '''   Serveral image formats change resolution when the image is saved.
   '''   This method tries to avoid such resampling by saving the image
   '''   with exact dimansions, provided that the desired file format 
   '''   connot store an image with this resolution.
   ''' </remarks>
   Private Sub SaveImageFile_Bitmap(ByVal p_DestFileName As String,
      ByVal p_FileFormat As ImageFileFormat,
      ByVal p_Size As Size, ByVal p_ThumbnailMode As Boolean)
      Dim l_ImageFormat As Imaging.ImageFormat
      Dim l_Bitmap As Bitmap

      'Construct image
      l_Bitmap = ConstructBitmap(p_Size, p_ThumbnailMode)

      Try
         ' The format is chosen after the bitmap is rendered but before anything is written, so an
         ' unsupported value throws without creating a file.
         Select Case p_FileFormat
            Case ImageFileFormat.BMP
               l_ImageFormat = Imaging.ImageFormat.Bmp
            Case ImageFileFormat.JPG
               l_ImageFormat = Imaging.ImageFormat.Jpeg
            Case ImageFileFormat.PNG
               l_ImageFormat = Imaging.ImageFormat.Png
            Case Else
               Throw New ArgumentOutOfRangeException("FileFormat")

               'GIF file is not supported because the 
               'GIF algorithm stores only 256 colors
               'and the graph is rendered with anti-aliasing,
               'which produces more than 256 colors.
         End Select

         'Special handling for JPEG's
         If p_FileFormat = ImageFileFormat.JPG Then
            Support_JPG.SaveJPG(l_Bitmap, p_DestFileName, 100)
         Else
            l_Bitmap.Save(p_DestFileName, l_ImageFormat)
         End If
      Finally
         l_Bitmap.Dispose()
      End Try
   End Sub

   ''' <summary>
   '''    Saves the image to the Enhanced Metafile 
   '''    file format.
   ''' </summary>
   ''' <param name="p_DestFileName">
   '''     The name of the file to write into.
   ''' </param>
   ''' <param name="p_Size">
   '''    The resolution of the metafile.
   ''' </param>
   ''' <remarks>
   '''    The actual Enhanced Metafile dimensions can be 1 pixel
   '''    larger because of internal rounding in .NET Framework.
   '''    This function clips the resulting EMF file to the 
   '''    requested dimension, so white space will never appear
   '''    at the bottom or to the right of a control.
   ''' </remarks>
   Private Sub SaveImageFile_Metafile(ByVal p_DestFileName As String, ByVal p_Size As Size, ByVal p_ThumbnailMode As Boolean)
      Dim l_MetafileG As Graphics
      Dim l_Form As Form
      Dim l_G As Graphics
      Dim l_HDC As IntPtr
      Dim l_Metafile As Imaging.Metafile

      'Draw image onto form
      l_Form = New Form
      l_G = l_Form.CreateGraphics
      l_HDC = l_G.GetHdc
      Try
         ' The frame is one pixel wider and taller than the drawn area: a 600x400 request records a
         ' 601x401 frame, with the graph drawn at 0,0 in 600x400.
         l_Metafile = New Imaging.Metafile(p_DestFileName, l_HDC, New Rectangle(0, 0, p_Size.Width + 1, p_Size.Height + 1), Imaging.MetafileFrameUnit.Pixel, Imaging.EmfType.EmfPlusDual)
         l_MetafileG = Graphics.FromImage(l_Metafile)
         Draw(l_MetafileG, New Rectangle(New Point(0, 0), p_Size), p_ThumbnailMode)
         l_MetafileG.Dispose()
         ' The graphics object is disposed before the metafile; disposing the metafile completes the
         ' file on disk.
         l_Metafile.Dispose()
      Finally
         'Release resources
         If Not l_G Is Nothing Then
            l_G.ReleaseHdc(l_HDC)
            l_G.Dispose()
         End If
         If Not l_Form Is Nothing Then
            l_Form.Dispose()
         End If
      End Try
   End Sub

   '------------------------------------------------------
   '----                  Printing Support            ----
   '------------------------------------------------------

   ''' <summary>
   '''   Prints the graph, obeying the user's printing preferences.
   ''' </summary>
   '''
   ''' <remarks>
   '''   This function will bring up the standard printing-related
   '''   dialog boxes (i.e. the printer configured page setup
   '''   dialog and the print dialog box).
   '''
   '''   <para>
   '''      If the user presses cancel on either dialog box,
   '''      no document will be printed.
   '''   </para>
   ''' </remarks>
   Public Sub Print()
      Dim l_PrintDialouge As Dialog.PrintDialogHelper

      'Configure the standard print dialog box
      l_PrintDialouge = New Dialog.PrintDialogHelper(Me)

      'Print if appropriate
      If l_PrintDialouge.DisplayDialog(s_PrintDocument) = DialogResult.OK Then
         ' Prints with the shared document that the dialog just configured.
         Print(s_PrintDocument)
      End If
   End Sub

   ''' <include file="ComDocumentation.xml" path="Document/Member[@name='Print']"/>

   <ComVisibleAttribute(False)>
   Public Sub Print(ByVal pDoc As PrintDocument)
      Dim l_Exception As Exception

      l_Exception = Nothing

      'Check state
      CheckDisposed()

      'Construct event handler
      AddHandler pDoc.PrintPage, AddressOf PrintHandler

      'Add event handler and call
      Try
         ' The PrintPage handler is attached only for the length of this call. Any exception is
         ' held until the handler has been removed, then thrown.
         pDoc.Print()
      Catch ex As Exception
         l_Exception = ex
      Finally
         ' Detaching ensures a caller-owned PrintDocument that is printed later does not draw this
         ' graph.
         RemoveHandler pDoc.PrintPage, AddressOf PrintHandler
      End Try

      'See if anything failed at a critical time
      If Not l_Exception Is Nothing Then Throw l_Exception
   End Sub

   ''' <summary>
   '''   Handles the PrintPage event.
   ''' </summary>
   '''
   ''' <param name="obj">The object that fired the event;
   '''   other than in a different context, this is the printing
   '''   <see cref="PrintDocument"/> object.
   ''' </param>
   '''
   ''' <param name="ppea">The event arguments, including
   '''   information about the properties of the printer that
   '''   are necessary to determine where and how to render the
   '''   image.</param>
   '''
   ''' <remarks>
   '''   This method simply configures the Graphic to match the
   '''   requested dimensions (i.e. one that intinsically represents
   '''   a page of a possibly foreign coordinate space in pixels
   '''   to a graphic that represents the page of the printer in
   '''   points) and then draws the graph image onto it.
   ''' </remarks>

   Private Sub PrintHandler(ByVal obj As Object, ByVal ppea As PrintPageEventArgs)
      ' Draws one page containing the graph. MarginBounds are in page coordinates, so the area is
      ' shifted by half the difference between the page and the visible area. For example, with a
      ' 1100-unit page, a 1050-unit visible width and a 100 left margin, x is 100 - 25 = 75.
      Dim l_PrintArea As Rectangle
      Dim l_G As Graphics
      Dim l_Image As Bitmap
      Dim l_AdjustmentOccured As Boolean

      l_G = ppea.Graphics

      'Allow the legend to expand past its bounds, if necessary
      If Not m_Legend Is Nothing Then l_AdjustmentOccured = m_Legend.AdjustForAuxilaryImage(Nothing)

      'Calculate the rectangle on which we'll render the image
      l_PrintArea = New Rectangle(ppea.MarginBounds.Left - CInt((ppea.PageBounds.Width - l_G.VisibleClipBounds.Width) / 2),
                                  ppea.MarginBounds.Top - CInt((ppea.PageBounds.Height - l_G.VisibleClipBounds.Height) / 2),
                                  ppea.MarginBounds.Width, ppea.MarginBounds.Height)

      'Generate the image
      l_Image = ConstructBitmap(l_PrintArea.Size, False)
      l_G.DrawImage(l_Image, l_PrintArea.Location)
      l_Image.Dispose()

      'Return legend to previous state (see previous comments)
      If l_AdjustmentOccured Then m_Legend.UndoAdjustmentForAuxilaryImage()

      ' The graph always fits on one page.
      ppea.HasMorePages = False
   End Sub

   '------------------------------------------------------
   '----             Dirty state functions            ----
   '------------------------------------------------------

   Friend Sub AddDirt(ByVal dirtType As DirtyState, Optional ByVal infoPanelDirt As InfoPanelDirtyState = InfoPanelDirtyState.None)
      'Add sub dirts
      If (dirtType And DirtyState.Calculation) <> 0 Then dirtType = dirtType Or DirtyState.Layout Or DirtyState.Drawing
      ' Dirt cascades downward: Calculation implies Layout and Drawing, and Layout implies
      ' Drawing. AddDirt(Calculation) therefore sets all three bits.
      If (dirtType And DirtyState.Layout) <> 0 Then dirtType = dirtType Or DirtyState.Drawing

      'Mark items as dirty
      m_DirtyState = m_DirtyState Or dirtType

      'If the host control has captured interaction, release it
      If Not (m_ControlHost Is Nothing) Then
         ' Only Layout or Calculation dirt releases a captured interaction; Drawing-only changes
         ' leave an active interaction alone.
         If m_ControlHost.InteractionIsCaptured AndAlso (dirtType And (DirtyState.Layout Or DirtyState.Calculation)) <> 0 Then
            m_ControlHost.ReleaseInteraction(Nothing, True)
         End If
      End If

      'Add infopanel dirt (or some of it) to renderable objects
      If Not m_Legend Is Nothing And infoPanelDirt <> InfoPanelDirtyState.None Then
         ' Info panel dirt is passed on only to the legend; without a legend it is dropped.
         m_Legend.AddInfoPanelDirt(infoPanelDirt)
      End If

      'If we've got a host control, let it know it needs to be refreshed
      If Not m_ControlHost Is Nothing AndAlso m_DirtyState <> DirtyState.None Then
         ' The host is told to update whenever any dirt stands, including dirt left from earlier
         ' calls.
         m_ControlHost.UpdateNeeded()
      End If
   End Sub

   Friend Function HasDirt(ByVal dirtType As DirtyState) As Boolean
      ' True if any of the given bits is set; HasDirt(DirtyState.All) asks whether anything at all
      ' is dirty.
      Return ((dirtType And m_DirtyState) <> 0)
   End Function

   Friend Sub ClearDirt(ByVal dirtType As DirtyState)
      ' Clears only the named bits with no cascade: clearing Calculation leaves Layout and Drawing
      ' set.
      m_DirtyState = m_DirtyState And (Not dirtType)
   End Sub

   '------------------------------------------------------
   '----              Graph Rendering                 ----
   '------------------------------------------------------
   Private Function RenderGraph(ByVal g As Graphics, ByVal p_DestRect As Rectangle, ByVal p_IgnoreDrawingDirt As Boolean, ByVal p_ThumbnailMode As Boolean) As Boolean
      'Check for empty size
      If p_DestRect.IsEmpty Then Return False

      'Brute forcing this means we don't have to verify the existence
      'of every object that must be drawn at every step of the process
      RenderGraph = True

      'Resets all layout state if our rect is different from what it was in
      'before the last layout.
      If Not p_DestRect.Equals(m_LayoutRect) Then AddDirt(DirtyState.Layout)

      'Restore ourself to a higher dirty state if need be
      If HasDirt(DirtyState.Calculation) Then ResetCalculationState()
      ' Layout dirt has just been added when the destination rectangle differs from the last
      ' layout, so any resize or move resets every child's layout before the phases below run.
      If HasDirt(DirtyState.Layout) Then ResetLayoutState()

      'Deal with any errors that occur
      Try
         'Catch the "CustomErrorText" case
         If m_CustomErrorText <> "" Then
            ' Custom error text skips all three phases. It is thrown as a GraphingException so
            ' GraphExceptionText shows it word for word. No phase exception field is set, so the
            ' text is the only source of the error display.
            Throw New GraphingException(m_CustomErrorText)
         End If

         'Otherwise, perform all rendering operations
         CalculateGraph()                                 '<--- Calculation phase
         LayoutGraph(g, p_DestRect, p_ThumbnailMode)      '<--- Initial layout phase
         DrawGraph(g, p_IgnoreDrawingDirt, p_ThumbnailMode)                '<--- Draw phase
      Catch ex As Exception
         'The result of the operation isn't a success 
         'if an exceptions occurs
         RenderGraph = False
         ' Every failure, including custom error text, replaces the whole target with the error
         ' display. All dirt is then cleared, so later renders do not recompute. Each phase sees
         ' no dirt and rethrows its stored exception, until new dirt is added.
         DrawException(g, p_DestRect, p_ThumbnailMode, ex)

         'Reset dirty state
         ClearDirt(DirtyState.All)
      End Try
   End Function

   '------------------------------------------------------
   '----              Calculation Phase               ----
   '------------------------------------------------------

   Friend Overridable Sub ResetCalculationState()
      If Not (m_Curves Is Nothing) Then m_Curves.ResetCalculationState()
      If Not (m_XAxis Is Nothing) Then m_XAxis.ResetCalculationState()
      If Not (m_YAxis Is Nothing) Then m_YAxis.ResetCalculationState()
      If Not (m_SecondaryYAxis Is Nothing) Then m_SecondaryYAxis.ResetCalculationState()
      If Not (m_Legend Is Nothing) Then m_Legend.ResetCalculationState()
      If Not (m_PlotArea Is Nothing) Then m_PlotArea.ResetCalculationState()
      If Not (m_Markers Is Nothing) Then m_Markers.ResetCalculationState()
   End Sub

   ''' <summary>
   ''' Failures are swallowed and reported as False. The exception is still stored, and the next
   ''' render shows it because calculation dirt has been cleared.
   ''' </summary>
   Public Function CalculateManually() As Boolean
      Dim l_Success As Boolean

      l_Success = True

      Try
         If HasDirt(DirtyState.Calculation) Then
            ResetCalculationState()
            CalculateGraph()
         End If
      Catch ex As Exception
         l_Success = False
      End Try

      Return l_Success
   End Function

   Private Sub CalculateGraph()
      Dim l_XAxisRequest As AxisRequest
      Dim l_YAxisRequest As AxisRequest
      Dim l_MarkerRequest As AxisRequest

      l_MarkerRequest = Nothing

      'If there's no calculation, max out and leave
      If Not HasDirt(DirtyState.Calculation) Then
         ' With no calculation dirt, a failure from the last calculation is thrown again rather
         ' than recomputed. The error display persists until something adds Calculation dirt.
         If Not m_CalculationException Is Nothing Then Throw m_CalculationException
         Exit Sub
      End If

      m_CalculationException = Nothing
      Try
         'Calculate graph
         CalculateGraph_DerivedClass()

         'Precalculate the ranges of the curves and delimiters (these functions also
         'establish for us whether or not log scale is possible
         l_XAxisRequest = m_Curves.Precalculate

         'We will also need the data for the markers
         If (Not m_Markers Is Nothing) Then
            ' Markers are precalculated with the domain axis's current log-scale flag, before the
            ' domain axis is calculated for this pass.
            l_MarkerRequest = m_Markers.Precalculate(DomainAxis.LogScale)
         End If

         'If we have markers and the graph is horizontal, assume that we'll control the
         'interval that displays the markers
         If Not l_MarkerRequest Is Nothing AndAlso DomainAxis.AxisPosition = AxisPosition.XAxis Then
            ' Markers always widen whichever axis lies horizontally. Here that is the domain axis,
            ' so marker values fall inside its interval. The curves are calculated over the domain
            ' axis minimum and maximum, so the domain axis must be calculated before them.
            l_XAxisRequest = AxisRequest.Merge(l_XAxisRequest, l_MarkerRequest)
         End If

         'Precalculate the axes
         DomainAxis.Calculate(l_XAxisRequest)

         'Markers should now be of reasonable scale for the marker values
         l_YAxisRequest = m_Curves.Calculate(DomainAxis.Minimum, DomainAxis.Maximum, DomainAxis.LogScale, RangeAxis.LogScale)

         'If we have markers and the graph is vertical, assume that we'll control the
         'interval that displays the markers
         If Not l_MarkerRequest Is Nothing AndAlso RangeAxis.AxisPosition = AxisPosition.XAxis Then
            ' This is the vertical-graph case: the range axis lies on X, so the marker interval is
            ' merged into the range request instead.
            l_YAxisRequest = AxisRequest.Merge(l_YAxisRequest, l_MarkerRequest)
         End If

         'Precalculate the axes
         RangeAxis.Calculate(l_YAxisRequest)

         ' The secondary Y axis is calculated with no request and only after both primary axes.
         If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.Calculate(Nothing)

         ' The date number format is shown only while either primary axis uses date scaling.
         NumberFormatter(NumberFormatUsage.StatisticDate).Visible = XAxis.DateScaling Or YAxis.DateScaling

         'Set up delimiters
         If (Not m_Delimiters Is Nothing) AndAlso (m_Delimiters.Visible) Then m_Delimiters.Calculate(False)

         'Set up the title
         If Not m_Title Is Nothing Then m_Title.Calculate()

         'Set up the legend
         If Not m_Legend Is Nothing Then m_Legend.Calculate()

         'Set up the markers
         If (Not m_Markers Is Nothing) AndAlso (m_Markers.Visible) Then m_Markers.Calculate()
      Catch ex As Exception
         m_CalculationException = ex
         m_DebugStackTrace = ex.StackTrace
      Finally
         ' Calculation dirt is cleared even when calculation fails, so a failing calculation is
         ' not retried on every paint. Its stored exception is replayed instead.
         ClearDirt(DirtyState.Calculation)
      End Try

      ' Thrown after the Finally has cleared the dirt, so RenderGraph's handler sees a consistent
      ' state.
      If Not m_CalculationException Is Nothing Then Throw m_CalculationException
   End Sub

   'Called every time calculation is carried out
   'Any once-per-calculation items go here.
   Protected Overridable Sub CalculateGraph_DerivedClass()
      'Default action -- do nothing
   End Sub

   '------------------------------------------------------
   '----              Initial Layout Phase            ----
   '------------------------------------------------------
   Friend Overridable Sub ResetLayoutState()
      'Reset layout state
      m_LayoutSuccessful = False
      ' An empty layout rectangle makes HitTest return None until a layout completes.
      m_LayoutRect = Nothing
      ' The scale factor falls back to 1 until LayoutGraph reads it again from the target device.
      m_DPIScaleFactor = 1

      'Reset the interaction state
      If Not m_ControlHost Is Nothing Then m_ControlHost.ResetInteractionState()

      'Reset layout state in child RenderableObjects
      If Not m_Title Is Nothing Then m_Title.ResetLayoutState()
      If Not m_Legend Is Nothing Then m_Legend.ResetLayoutState()
      If Not m_Delimiters Is Nothing Then m_Delimiters.ResetLayoutState()
      If Not m_XAxis Is Nothing Then m_XAxis.ResetLayoutState()
      If Not m_YAxis Is Nothing Then m_YAxis.ResetLayoutState()
      If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.ResetLayoutState()
      If Not m_PlotArea Is Nothing Then m_PlotArea.ResetLayoutState()
      If Not m_Curves Is Nothing Then m_Curves.ResetLayoutState()
      If Not m_Markers Is Nothing Then m_Markers.ResetLayoutState()
   End Sub

   ''' <summary>
   ''' Layout runs in two passes. The initial pass carves each component out of a shrinking clip
   ''' rectangle, in the order title, legend, delimiters, X, Y, secondary Y, then plot area, so
   ''' earlier components claim space first. The final pass places everything against the plot
   ''' area's resulting rectangle.
   ''' </summary>
   Protected Overridable Sub LayoutGraph(ByVal g As Graphics, ByVal p_DestRect As Rectangle, ByVal p_ThumbnailMode As Boolean)
      Dim l_ClipRect As Rectangle
      Dim l_PlotAreaRect As Rectangle
      Dim l_BorderSize As Integer

      'If no layout necessary just leave
      If Not HasDirt(DirtyState.Layout) Then
         ' No layout dirt: replay the stored layout failure, or keep the existing layout.
         If Not m_LayoutException Is Nothing Then Throw m_LayoutException
         Exit Sub
      End If

      m_LayoutException = Nothing

      Try
         'Check some state
         m_DPIScaleFactor = GetDeviceCaps(g.GetHdc, 88) / 96
         ' The device context taken above must be released before g is used again. A Graphics with
         ' an outstanding HDC cannot draw or measure.
         g.ReleaseHdc()

         'Set our state so we don't have the need to propogate our
         'DestRect and other layout variables through the model
         m_LayoutRect = p_DestRect

         'Define a rectangle we'll use as we progressively carve down
         'the layout to get the real space for the content
         l_ClipRect = m_LayoutRect

         'Now layout our various components within the context of that
         'rect; each time we add a new component, ClipRect shrinks.
         If p_ThumbnailMode Then
            l_BorderSize = THUMBNAIL_BORDER_SIZE
         Else
            ' The border grows with the device scale factor. At 1.5 the 8-pixel border becomes 12,
            ' while thumbnails always use 2 pixels.
            l_BorderSize = CInt(STANDARD_BORDER_SIZE * m_DPIScaleFactor)
         End If

         ' A rectangle too small for both borders ends layout here. m_LayoutSuccessful stays False
         ' and the Finally still clears Layout dirt, so DrawGraph paints only the background. At a
         ' scale factor of 1, the standard border needs at least 16x16 pixels.
         If l_ClipRect.Width < 2 * l_BorderSize Or l_ClipRect.Height < 2 * l_BorderSize Then
            Exit Sub
         End If
         ' Trims the border from all four sides: a 300x200 rectangle at 0,0 becomes 284x184 at
         ' 8,8.
         l_ClipRect.X += l_BorderSize
         l_ClipRect.Width -= 2 * l_BorderSize
         l_ClipRect.Y += l_BorderSize
         l_ClipRect.Height -= 2 * l_BorderSize

         'Initial layout corresponds closely to this rectangle; many things end up being placed on it.
         m_BorderlessLayoutRect = l_ClipRect

         If Not m_Title Is Nothing Then
            ' A False result from any component abandons layout without an exception.
            ' m_LayoutSuccessful stays False and only the background is drawn.
            If Not m_Title.PerformInitialLayout(g, l_ClipRect, p_ThumbnailMode) Then Exit Sub
         End If

         If Not m_Legend Is Nothing Then
            If Not m_Legend.PerformInitialLayout(g, l_ClipRect, p_ThumbnailMode) Then Exit Sub
         End If

         If Not m_Delimiters Is Nothing Then
            If Not m_Delimiters.PerformInitialLayout(g, l_ClipRect, p_ThumbnailMode) Then Exit Sub
         End If

         ' The X and Y axes are used here without a Nothing check. CreateAxis must always return
         ' them, unlike the secondary Y axis.
         If Not m_XAxis.PerformInitialLayout(g, l_ClipRect, p_ThumbnailMode) Then Exit Sub
         If Not m_YAxis.PerformInitialLayout(g, l_ClipRect, p_ThumbnailMode) Then Exit Sub
         If Not m_SecondaryYAxis Is Nothing Then
            If Not m_SecondaryYAxis.PerformInitialLayout(g, l_ClipRect, p_ThumbnailMode) Then Exit Sub
         End If

         If Not m_PlotArea.PerformInitialLayout(g, l_ClipRect, p_ThumbnailMode) Then Exit Sub

         'Kick off final layout
         l_PlotAreaRect = m_PlotArea.LayoutRectangle
         ' Final layout needs the plot area rectangle produced by the initial pass, so it must
         ' follow PerformInitialLayout on the plot area.
         If Not m_Title Is Nothing Then m_Title.PerformFinalLayout(g, l_PlotAreaRect, p_ThumbnailMode)
         If Not m_Legend Is Nothing Then m_Legend.PerformFinalLayout(g, l_PlotAreaRect, p_ThumbnailMode)
         If Not m_XAxis Is Nothing Then m_XAxis.PerformFinalLayout(g, l_PlotAreaRect, p_ThumbnailMode)
         If Not m_YAxis Is Nothing Then m_YAxis.PerformFinalLayout(g, l_PlotAreaRect, p_ThumbnailMode)
         If Not m_SecondaryYAxis Is Nothing Then
            m_SecondaryYAxis.PerformFinalLayout(g, l_PlotAreaRect, p_ThumbnailMode)
         End If
         If Not m_Delimiters Is Nothing Then
            m_Delimiters.PerformFinalLayout(g, l_PlotAreaRect, p_ThumbnailMode)
         End If
         If Not m_PlotArea Is Nothing Then m_PlotArea.PerformFinalLayout(g, l_PlotAreaRect, p_ThumbnailMode)
         If Not m_Curves Is Nothing Then m_Curves.PerformFinalLayout(g, l_PlotAreaRect, p_ThumbnailMode)
         ' Markers are laid out last and take no rectangle; they rely on axes and plot area
         ' already being placed.
         If Not m_Markers Is Nothing Then m_Markers.Layout(g, p_ThumbnailMode)

         'Indicate that the layout has been successful
         m_LayoutSuccessful = True
      Catch ex As Exception
         m_LayoutException = ex
      Finally
         'Indicate that the layout no longer needs to occur
         ClearDirt(DirtyState.Layout)
      End Try

      ' Thrown after the Finally cleared Layout dirt, so the failure is replayed rather than
      ' retried until new layout dirt arrives.
      If Not m_LayoutException Is Nothing Then Throw m_LayoutException
   End Sub

   '------------------------------------------------------
   '----              Secondary Layout Phase          ----
   '------------------------------------------------------

   'Show / hide layout
   Public Property DebugLayout() As Boolean
      Get
         Return m_DebugLayout
      End Get
      Set(ByVal Value As Boolean)
         If Value <> m_DebugLayout Then
            m_DebugLayout = Value
            AddDirt(DirtyState.Drawing)
         End If
      End Set
   End Property

   Friend ReadOnly Property LayoutRect() As Rectangle
      Get
         Return m_LayoutRect
      End Get
   End Property

   ''' <summary>
   ''' Returns the last layout rectangle through ByRef integers for COM callers; all four are 0
   ''' before any layout.
   ''' </summary>
   Public Sub LayoutRectangleCOM(ByRef p_Left As Integer, ByRef p_Top As Integer, ByRef p_Width As Integer, ByRef p_Height As Integer)
      p_Left = m_LayoutRect.X
      p_Top = m_LayoutRect.Y
      p_Width = m_LayoutRect.Width
      p_Height = m_LayoutRect.Height
   End Sub

   Friend ReadOnly Property BorderlessLayoutRect() As Rectangle
      Get
         Return m_BorderlessLayoutRect
      End Get
   End Property

   '------------------------------------------------------
   '----              GDI Draw phase                  ----
   '------------------------------------------------------

   ''' <summary>
   '''  Does the heavy lifting of actually drawing the graphs.
   ''' </summary>
   Protected Overridable Sub DrawGraph(ByVal g As Graphics, ByVal p_IgnoreDrawingDirt As Boolean, ByVal p_ThumbnailMode As Boolean)
      'If no drawing is necessary, leave
      If Not p_IgnoreDrawingDirt Then
         ' Drawing is clean, so the target already holds the last image. Rethrow the last drawing
         ' failure so the error display is redrawn, or leave.
         If Not HasDirt(DirtyState.Drawing) Then
            If Not m_DrawingException Is Nothing Then
               Throw m_DrawingException
            End If
            Exit Sub
         Else
            'Reset exception state
            m_DrawingException = Nothing
         End If
      End If

      Try
         'Reset clip
         g.ResetClip()

         'Construct the graphics objects we use repeatedly; some
         'of these can change for each pass.
         CreateCommonGraphicsObjects()

         'Paint background
         g.FillRectangle(m_BackgroundBrush, m_LayoutRect)

         'Rest of stuff onlt happens if we have a layout.
         If Not m_LayoutSuccessful Then
            ' Without a successful layout, only the background is painted; the Finally still
            ' disposes the brushes and pens.
            Exit Sub
         End If

         ' The call order is the z-order, from back to front. The plot background and curves come
         ' first. Delimiter layer one goes under the axes and layer two over them. Title and
         ' legend follow, then the watermark and markers, then interaction overlays and zoom
         ' feedback on top.
         If Not m_PlotArea Is Nothing Then m_PlotArea.DrawBackground(g)
         If Not m_Curves Is Nothing Then m_Curves.Draw(g)
         If Not m_Delimiters Is Nothing Then m_Delimiters.Draw_LayerOne(g)
         If Not m_XAxis Is Nothing Then m_XAxis.Draw(g)
         If Not m_YAxis Is Nothing Then m_YAxis.Draw(g)
         If Not m_SecondaryYAxis Is Nothing Then m_SecondaryYAxis.Draw(g)
         If Not m_Delimiters Is Nothing Then m_Delimiters.Draw_LayerTwo(g)
         If Not m_Title Is Nothing Then m_Title.Draw(g)
         If Not m_Legend Is Nothing Then m_Legend.Draw(g)
         If Not m_PlotArea Is Nothing Then m_PlotArea.DrawWatermark(g, m_ForegroundSemitransparentBrush)
         If Not m_Markers Is Nothing Then m_Markers.Draw(g)
         If Not m_XAxis Is Nothing Then m_XAxis.DrawInteractivity(g)
         If Not m_YAxis Is Nothing Then m_YAxis.DrawInteractivity(g)
         If Not m_PlotArea Is Nothing Then m_PlotArea.DrawZoomScaling(g)
         ' Thumbnail text is drawn over every graph element.
         If p_ThumbnailMode Then DrawThumbnailDescription(g)
         'Do this last
         If Not m_DebugMessage Is Nothing AndAlso m_DebugMessage <> "" Then
            ' The debug message is drawn last so no other element covers it.
            g.DrawString(m_DebugMessage, StockFonts.GetStockFont(10), m_ForegroundBrush, 10, 10)
         End If
      Catch ex As Exception
         m_DrawingException = ex
      Finally
         ' A direct Draw to an outside Graphics keeps Drawing dirt in place. The control host's
         ' cached bitmap is then still repainted on its next paint instead of showing a stale
         ' image.
         If Not p_IgnoreDrawingDirt Then
            ClearDirt(DirtyState.Drawing)
         End If
         'Clean up any GDI objects we might have made.
         DisposeCommonGraphicsObjects()
      End Try

      If Not m_DrawingException Is Nothing Then
         Throw m_DrawingException
      End If
   End Sub

   ''' <summary>
   ''' Places the thumbnail text at the bottom-right corner of the plot area, over the plot-area
   ''' color at alpha 128.
   ''' </summary>
   Friend Overridable Sub DrawThumbnailDescription(ByVal g As Graphics)
      Dim l_Font As Font
      Dim l_StringFormat As StringFormat
      Dim l_PlotAreaRect As Rectangle
      Dim l_StringLayoutRect As RectangleF

      'As of 6.20.7
      '.NET 1.1: if screen scaling is turned on the font is raised to the nearest integer,
      'instead of being scaled up
      '.NET 2.0: Font is no longer raised to the nearest integer

      l_Font = StockFonts.GetStockFont(6.75)
      l_StringFormat = StockGraphicsObjects.StandardStringFormat

      If m_ThumbnailText <> "" Then
         Dim l_StringSize As SizeF

         l_PlotAreaRect = m_PlotArea.LayoutRectangle
         l_StringSize = g.MeasureString(m_ThumbnailText, l_Font, New Point(0, 0), l_StringFormat)
         l_StringLayoutRect = New RectangleF(l_PlotAreaRect.Right - l_StringSize.Width, l_PlotAreaRect.Bottom - l_StringSize.Height, l_StringSize.Width, l_StringSize.Height)
         Dim l_BackColor As Color = Me.PlotArea.Color
         Dim l_BackBrush As New SolidBrush(Color.FromArgb(128, l_BackColor.R, l_BackColor.G, l_BackColor.B))
         g.FillRectangle(l_BackBrush, l_StringLayoutRect)
         g.DrawString(m_ThumbnailText, l_Font, ForegroundSemitransparentBrush, l_StringLayoutRect, l_StringFormat)
         l_BackBrush.Dispose()
      End If
   End Sub

   '------------------------------------------------------
   '----              Error handling                  ----
   '------------------------------------------------------

   Private Function GraphExceptionText(ByVal ex As Exception) As String
      'Handle the null case
      If ex Is Nothing Then
         Return ""
      End If

      'Handle a GraphingException; these should print their actual text
      If TypeOf (ex) Is GraphingException Then
         ' Only GraphingException messages reach the user as written; any other exception shows
         ' the generic localized message. Throw a GraphingException to surface a specific text.
         Return ex.Message
      End If

      Return GetString("ExceptionMessage_UnableToDrawGraph")
   End Function

   Private Sub DrawException(ByVal g As Graphics, ByVal destRect As Rectangle, ByVal p_ThumbnailMode As Boolean, ByVal ex As Exception)
      Dim messageDestRect As Rectangle
      Dim messageStringFormat As StringFormat

      'Set up graphics objects
      messageStringFormat = New StringFormat
      ' DrawException makes its own brushes because DrawGraph's Finally may already have disposed
      ' them by the time the exception reaches here.
      CreateCommonGraphicsObjects()

      'Set up the coordinates and formatting
      messageStringFormat.Alignment = StringAlignment.Center
      messageStringFormat.LineAlignment = StringAlignment.Center
      messageStringFormat.Trimming = StringTrimming.None

      'Fill background and draw border
      g.FillRectangle(m_BackgroundBrush, destRect)

      If p_ThumbnailMode Then
         ' Thumbnails show only an "X" centred in the target, not the error text.
         g.DrawString("X", StockFonts.GetStockFont(9.75), m_ForegroundBrush, destRect, messageStringFormat)
      Else
         ' The message box is fixed at 30,30 with a height of 100. A 400-pixel-wide target gives a
         ' 340x100 box.
         messageDestRect = New Rectangle(30, 30, destRect.Width - 60, 100)
         g.FillRectangle(SystemBrushes.Info, messageDestRect)
         g.DrawRectangle(m_ForegroundPen, messageDestRect)
         g.DrawString(GraphExceptionText(ex), StockFonts.GetStockFont(9.75), m_ForegroundBrush, messageDestRect, messageStringFormat)
      End If

      'Clean up resources
      DisposeCommonGraphicsObjects()
      messageStringFormat.Dispose()
   End Sub

   '------------------------------------------------------
   '----              Hit test detection              ----
   '------------------------------------------------------

   Public Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef p_ContextObject As Object, ByRef p_AdditionalContext As Object) As HitTestType
      ' Both outputs are reset to Nothing first. Points outside the last layout rectangle return
      ' None, and only the curves are tested.
      Dim l_Result As HitTestType

      'Set default return values
      p_ContextObject = Nothing
      p_AdditionalContext = Nothing

      'If object is outside of the layoutrect, leave
      If Not m_LayoutRect.Contains(x, y) Then
         Return HitTestType.None
      End If

      'Perform hit test in tail end of draw order -- 
      'objects in front
      l_Result = m_Curves.HitTest(x, y, p_ContextObject, p_AdditionalContext)
      If Not l_Result = HitTestType.None Then
         Return l_Result
      End If

      Return HitTestType.None
   End Function

   '------------------------------------------------------
   '----              Context menu support            ----
   '------------------------------------------------------

   Public Sub InvokeContextMenuCommand(ByVal p_Command As ContextMenuItem)
      p_Command.InvokeCommand()
   End Sub

   ''' <summary>
   '''   Constructs the context menu, given a particular
   '''   region that was clicked on top to generate the
   '''   menu (or <c>null</c> if the menu should not be specific
   '''   to any particular location), and displays the
   '''   context menu.
   ''' </summary>
   ''' <remarks>
   '''   These events are typically triggered internally
   '''   by connected controls, not by consumer code.
   ''' </remarks>
   ''' <param name="p_SpecificContextRegion">
   '''    The location on which the context
   '''    menu was activated; <null/> if the
   '''    context menu is not specific to any
   '''    particular element.
   ''' </param>

   Friend Sub ShowContextMenu(ByVal p_SpecificContextRegion As Galvator.DecisionTools.Graphing.Layout.LayoutRegion)
      Dim l_RootMenu As ContextMenuItem

      'We can only construct custom context menus if we have a hosting control.

      If m_ControlHost Is Nothing Then
         Throw New RequiresHostingControlException(Me)
      End If

      'Otherwise, construct the root menu
      l_RootMenu = CreateContextMenu(p_SpecificContextRegion, False)

      m_ControlHost.RaiseContextMenuEvent(New ContextMenuHostEvent(l_RootMenu))
   End Sub

   ''' <summary>
   '''   Builds the standard auto-generated context menu for
   '''   the graph.
   ''' </summary>
   ''' <remarks>
   '''   <para>
   '''     The context menu is normally regenerated each time
   '''     the context menu is displayed, and typically never
   '''     stored.
   '''   </para>
   '''   <para>
   '''     <c>null</c> may be passed for the
   '''     <paramref name="p_SpecificContextRegion"/>
   '''     parameter if no particular part of the graph (i.e. no specific data
   '''     point or customizable region) initates the creation of the
   '''     context menu.  This is typically done when the context
   '''     menu is created for reporting purposes.
   '''   </para>
   '''   <para>
   '''     Modifying this function does not affect the graph itself,
   '''     and should not directly modify the graph's state.
   '''   </para>
   ''' </remarks>
   ''' <param name="p_SpecificContextRegion">
   '''     The specific location on the graph initating the
   '''     context menu request, or <c>null</c>.
   ''' </param>
   ''' <param name="p_ReportingOnly">
   '''   Indicates whether the context menu will be used
   '''   for reporting purposes only (i.e. it is not useful
   '''   to build a menu for user interaction).
   ''' </param>
   ''' <returns>
   '''   The root <see cref="ContextMenuItem"/>.  This item will
   '''   not be displayed, but will always be of type
   '''   <see cref="ContextMenuCommandType.Menu"/> and
   '''   always return true for <see cref="ContextMenuItem.Enabled"/>.
   ''' </returns>

   Public Function CreateContextMenu(ByVal p_SpecificContextRegion As Layout.LayoutRegion, ByVal p_ReportingOnly As Boolean) As ContextMenuItem
      Dim l_RootMenu As ContextMenuItem

      'Create the root menu, which will contain other objects
      l_RootMenu = New ContextMenuItem(Me, True, "RootMenu")

      If Not p_ReportingOnly Then
         'Offer the selected object a chance to customize itself
         'by adding other menu items (but only if it is associated
         'with the control)
         If Not p_SpecificContextRegion Is Nothing Then
            p_SpecificContextRegion.OnDisplayContextMenu(New Layout.DisplayContextMenuEventArgs(Me, l_RootMenu))
         End If
         l_RootMenu.AddDivider(Me)

         'All of the formatting controls
         ConstructContextMenu_FormattingSection(l_RootMenu)
         l_RootMenu.AddDivider(Me)
      End If

      'Reporting commands
      ConstructContextMenu_ReportingSection(l_RootMenu)
      Return l_RootMenu
   End Function

   Protected Overridable Sub ConstructContextMenu_FormattingSection(ByVal parentMenu As ContextMenuItem)
      'Only add these trailing line if we added things that they are special;
      'otherwise, allow the dynamic description in the options dialog to
      'encapsulate our object
      If parentMenu.NumChildren = 0 Then
         ' The Graph Options item is offered only when nothing has been added to the menu before
         ' this section.
         parentMenu.AddMenuItem(Me, "GraphOptions", AddressOf Command_GraphOptions)
         parentMenu.AddDivider(Me)
      End If

      'Scaling submenu
      parentMenu.AddMenuItem(Me, "AutomaticScaling", AddressOf Command_AutomaticScaling, m_XAxis.ScalingIsAutomatic And m_YAxis.ScalingIsAutomatic)
      ' The axis travels as the item's associated object; Command_LogScaleAxis reads it back.
      If m_XAxis.LogScalingAllowed Then parentMenu.AddMenuItem(Me, "LogScaleXAxis", AddressOf Command_LogScaleAxis, m_XAxis.LogScale, True, m_XAxis)
      If m_YAxis.LogScalingAllowed Then parentMenu.AddMenuItem(Me, "LogScaleYAxis", AddressOf Command_LogScaleAxis, m_YAxis.LogScale, True, m_YAxis)
      ' Zoom is offered under the same condition the plot area received at construction, and only
      ' if the plot area supports it.
      If m_PlotArea.ScalingZoomSupported And (m_XAxis.ManualScalingAllowed And m_YAxis.ManualScalingAllowed) Then
         parentMenu.AddMenuItem(Me, "ZoomScaling", AddressOf Command_ZoomScaling)
         parentMenu.AddDivider(Me)
      End If

      'Display sub-menu
      Dim displayMenuItem As ContextMenuItem
      displayMenuItem = parentMenu.AddMenu(Me, "Display", True)
      ConstructContextMenu_DisplaySubMenu(displayMenuItem)
   End Sub

   Protected Overridable Sub ConstructContextMenu_DisplaySubMenu(ByVal parentMenu As ContextMenuItem)
      If Not m_Delimiters Is Nothing Then parentMenu.AddMenuItem(Me, "Display_Delimiters", AddressOf Command_Display_Delimiters, m_Delimiters.Visible)
      If Not m_Title Is Nothing Then parentMenu.AddMenuItem(Me, "Display_Title", AddressOf Command_Display_Title, m_Title.Visible)
      ' The legend counts as displayed whenever its active view is not "None". Turning it back on
      ' always selects "StatsLegend", whatever view was active before.
      If Not m_Legend Is Nothing Then parentMenu.AddMenuItem(Me, "Display_Legend", AddressOf Command_Display_Legend, m_Legend.InfoPanelActiveView <> "None")
      If Not m_Markers Is Nothing Then parentMenu.AddMenuItem(Me, "Display_Markers", AddressOf Command_Display_Markers, m_Markers.Visible)
      parentMenu.AddMenuItem(Me, "Display_Gridlines", AddressOf Command_Display_Gridlines, m_XAxis.DisplayGridLines Or m_YAxis.DisplayGridLines)
      parentMenu.AddMenuItem(Me, "Display_XAxis", AddressOf Command_Display_XAxis, m_XAxis.Visible)
      parentMenu.AddMenuItem(Me, "Display_YAxis", AddressOf Command_Display_YAxis, m_YAxis.Visible)
   End Sub

   Protected Overridable Sub ConstructContextMenu_ReportingSection(ByVal parentMenu As ContextMenuItem)
      'Copy
      parentMenu.AddMenuItem(Me, "CopyGraph", AddressOf Command_CopyGraph)
      ' Offered only when the legend has an active view object.
      If Not m_Legend Is Nothing AndAlso Not (m_Legend.InfoPanelActiveViewObject Is Nothing) Then parentMenu.AddMenuItem(Me, "CopyGraphAndInfoPanel", AddressOf Command_CopyGraphAndInfoPanel)

      'Printing
      parentMenu.AddMenuItem(Me, "PrintGraph", AddressOf Command_PrintGraph)

      'Save
      parentMenu.AddMenuItem(Me, "SaveImageFile", AddressOf Command_SaveImageFile)

      'Other report views
      If Not m_ControlHost Is Nothing AndAlso m_ControlHost.ChartInExcelEnabled Then parentMenu.AddMenuItem(Me, "ChartInExcel", AddressOf Command_ChartInExcel)
   End Sub

   '------------------------------------------------------
   '----           Context menu delegates             ----
   '------------------------------------------------------
   Private Sub Command_GraphOptions(ByVal sourceMenuItem As ContextMenuItem)
      ShowOptionsDialog()
   End Sub

   Private Sub Command_AutomaticScaling(ByVal sourceMenuItem As ContextMenuItem)
      m_XAxis.ScalingIsAutomatic = True
      m_YAxis.ScalingIsAutomatic = True
   End Sub

   Private Sub Command_LogScaleAxis(ByVal sourceMenuItem As ContextMenuItem)
      Dim l_Axis As GraphAxis

      l_Axis = CType(sourceMenuItem.AssociatedObject, GraphAxis)
      ' Checked is the state captured when the menu was built, so each toggle command sets the
      ' opposite of that snapshot.
      l_Axis.LogScale = Not sourceMenuItem.Checked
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
      If sourceMenuItem.Checked Then
         m_Legend.InfoPanelActiveView = "None"
      Else
         m_Legend.InfoPanelActiveView = "StatsLegend"
      End If
   End Sub

   Private Sub Command_Display_Markers(ByVal sourceMenuItem As ContextMenuItem)
      m_Markers.Visible = Not sourceMenuItem.Checked
   End Sub

   Private Sub Command_Display_Gridlines(ByVal sourceMenuItem As ContextMenuItem)
      ' Both axes get the same value, while the menu item showed checked if either axis had
      ' gridlines.
      m_XAxis.DisplayGridLines = Not sourceMenuItem.Checked
      m_YAxis.DisplayGridLines = Not sourceMenuItem.Checked
   End Sub

   Private Sub Command_PrintGraph(ByVal sourceMenuItem As ContextMenuItem)
      Print()
   End Sub

   Private Sub Command_SaveImageFile(ByVal sourceMenuItem As ContextMenuItem)
      Dim l_Width As Integer
      Dim l_Height As Integer

      'Get the default size
      GetImageDefaultSize(l_Width, l_Height)

      'Invoke the saveimagefile query dialog follow-up actions
      SaveImageFileQuery(l_Width, l_Height)
   End Sub

   Private Sub Command_CopyGraph(ByVal sourceMenuItem As ContextMenuItem)
      Dim l_Width As Integer
      Dim l_Height As Integer

      'Get the default size
      GetImageDefaultSize(l_Width, l_Height)

      'Copy to clipboard
      CopyToClipoard(ImageClipboardFormat.CombinedBitmapAndMetafile, False, l_Width, l_Height, True)
   End Sub

   Private Sub Command_ChartInExcel(ByVal sourceMenuItem As ContextMenuItem)
      If Not m_ControlHost Is Nothing Then
         m_ControlHost.OnChartInExcelRequest()
      End If
   End Sub

   Private Sub Command_CopyGraphAndInfoPanel(ByVal sourceMenuItem As ContextMenuItem)
      If Not m_ControlHost Is Nothing Then
         m_ControlHost.OnCopyGraphAndInfoPanel()
      End If
   End Sub

   ''' <summary>
   ''' Uses the size of the last control rendering, or 600x400 when the graph has never been shown
   ''' in a control.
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

   '------------------------------------------------------
   '----              Properties dialog               ----
   '------------------------------------------------------

   Public Function ShowOptionsDialog() As DialogResult
      Return ShowOptionsDialogInContext(Nothing, Nothing)
   End Function

   Public Function ShowOptionsDialogInContext(ByVal contextObject As Object) As DialogResult
      Return ShowOptionsDialogInContext(Nothing, contextObject)
   End Function

   ''' <summary>
   ''' Host update events are blocked while the dialog is open and re-enabled in the Finally, even
   ''' if the dialog throws.
   ''' </summary>
   Friend Function ShowOptionsDialogInContext(ByVal owner As IWin32Window, ByVal contextObject As Object) As DialogResult
      Dim l_Dialog As OptionsDialogLauncher
      Dim l_Result As DialogResult

      'Check state
      CheckDisposed()

      Try
         'Surpress updating events on the control to avoid excessive redraws
         If Not m_ControlHost Is Nothing Then
            m_ControlHost.BlockUpdateEvents = True
         End If

         'Show dialog
         l_Dialog = New OptionsDialogLauncher(Me, owner, contextObject)
         l_Result = l_Dialog.DisplayDialog
      Finally
         'Reenable events if paint request events were blocked
         If Not m_ControlHost Is Nothing Then
            m_ControlHost.BlockUpdateEvents = False
         End If
      End Try

      Return l_Result
   End Function

   ''' <summary>
   ''' Calls are made in the order the tabs appear, and the Other tab is always added last.
   ''' </summary>
   Friend Overridable Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)
      If Not m_Title Is Nothing Then m_Title.ConstructOptionsDialog(theDialog)
      If Not m_XAxis Is Nothing Then m_XAxis.ConstructOptionsDialog(theDialog)
      If Not m_YAxis Is Nothing Then m_YAxis.ConstructOptionsDialog(theDialog)
      ConstructOptionsDialogCurvesTab(theDialog)
      If Not m_Legend Is Nothing Then m_Legend.ConstructOptionsDialog(theDialog)
      If Not m_Delimiters Is Nothing Then m_Delimiters.ConstructOptionsDialog(theDialog)
      ConstructOptionsDialogMarkersTab(theDialog)
      theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Other"), New Dialog.OtherOptionsControl(Me))
   End Sub

   Friend Overridable Sub ConstructOptionsDialogCurvesTab(ByVal theDialog As Dialog.OptionsDialog)
      theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Curves"), New Dialog.CurveOptionsControl(m_Curves, 0))
   End Sub

   Friend Overridable Sub ConstructOptionsDialogMarkersTab(ByVal theDialog As Dialog.OptionsDialog)
      If Not m_Markers Is Nothing Then
         m_Markers.ConstructOptionsDialog(theDialog)
      End If
   End Sub

End Class
