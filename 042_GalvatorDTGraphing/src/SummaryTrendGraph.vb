Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Dialog

''' <summary>
''' Summary Trend Graphs show how a series of results changes over time (e.g., at each interval of time)
''' using a centerline statistic with an inner and an outer band to show
''' where the outcomes fall.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class SummaryTrendGraph
    Inherits Graph
    '''********************************************************************************************************************************'''
    ''' Constructors
    '''********************************************************************************************************************************'''
#Region "Constructors"
    ''' <summary>
    ''' Creates a new Summary Trend Graph for the current user and thread according to the
    ''' serialization string provided.
    ''' </summary>
    ''' <param name="p_GraphUsage">What purpose this graph will serve in the user interface.</param>
    ''' <param name="p_DeserializationString">Description of the graph, as obtained from SerializationString property.  Cannot be null or empty.</param>
    ''' <param name="p_AppContext">Global ProductContext for the current user/application/thread.</param>
    ''' <exception cref="ArgumentNullException">Thrown if deserialization string is null.</exception>
    ''' <exception cref="ArgumentException">Thrown if the graph usage is not compatible with the graph type, or if the DeserializationString parameter is not recognized.</exception>
    Public Sub New(p_GraphUsage As GraphUsage, p_DeserializationString As String, p_AppContext As ProductContext)
        ' Only strings produced by SerializationString are accepted here; the stream's magic
        ' number must match this class's MAGIC_NUMBER.
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub

    ''' <summary>
    ''' Creates a new Summary Trend Graph with the default appearance/behaviors.
    ''' </summary>
    ''' <param name="p_GraphUsage"></param>
    ''' <param name="p_Language">The language to use for assigning default names to axes, etc.</param>
    ''' <param name="p_DeserializationString">Optional, if you are deserializing an existing graph type.  Empty/Nothing means create a graph with the default configuration.  Always pass 0 for p_Version if the graph is being created fresh (e.g., this parameter is EMPTY).</param>
    ''' <exception cref="InvalidEnumArgumentException">Thrown if the graph usage is not compatible with the graph type.</exception>
    ''' <exception cref="ArgumentException">Thrown if the passed-in string has internally inconsistent content.</exception>
    Public Sub New(p_GraphUsage As GraphUsage, p_Language As LanguageID, p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub
#End Region

    '''********************************************************************************************************************************'''
    ''' Graph-specific behaviors required of derived classes
    '''********************************************************************************************************************************'''
#Region "Graph-specific behaviors required of derived classes"
    ''' <summary>
    ''' Specifies whether or not the specified graph use is compatible with the type of graph.
    ''' </summary>
    ''' <param name="p_GraphUsage">The graph use to check for compatibility.</param>
    ''' <returns>True if compatible, False if not.</returns>
    Friend Overrides Function GraphUsageIsCompatible(p_GraphUsage As GraphUsage) As Boolean
        ' Only the task pane usage is accepted. Every other GraphUsage value is reported as
        ' incompatible.
        Select Case p_GraphUsage
            Case GraphUsage.Normal
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Gets a constant value that's unique to each different derived class of graph.
    ''' </summary>
    Friend Overrides ReadOnly Property MagicNumber() As Integer
        Get
            Return SummaryTrendGraph.MAGIC_NUMBER
        End Get
    End Property
    ''' <summary>
    ''' GraphReader.BeginReadingGraph compares this with the first Int32 of every serialized
    ''' SummaryTrendGraph. Changing it makes previously saved summary trend graphs fail with
    ''' InvalidOperationException. It must also stay distinct from the numbers of the other
    ''' graph classes, such as TornadoGraph's.
    ''' </summary>
    Private Const MAGIC_NUMBER As Integer = 1218816478

    ''' <summary>
    ''' Creates an axis with properties unique to the specific type of graph.
    ''' </summary>
    ''' <param name="p_AxisPosition">Position of the axis to create.</param>
    ''' <param name="gr">Deserialization reader to read axis properties from.</param>
    Friend Overrides Function CreateAxis(p_AxisPosition As AxisPosition, gr As GraphReader) As GraphAxis
        ' The X axis is the SummaryDomainAxis holding the time intervals, and the Y axis is a
        ' numeric range axis. Any other position yields Nothing.
        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                Return New SummaryDomainAxis(Me, gr)
            Case AxisPosition.YAxis
                Return New NumericAxis(Me, AxisType.Range, AxisPosition.YAxis, True, True, gr)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates a collection of curves with properties unique to the specific type of graph.
    ''' </summary>
    ''' <param name="gr">Deserialization reader to read collection properties from.</param>
    Friend Overrides Function CreateCurveCollection(gr As GraphReader) As CurveCollection
        Dim theCurves As New CurveCollection(Me, 10, False, gr)
        ' Three default curves are created only when there is no reader. When deserializing,
        ' the curves come from the stream, so none are added here.
        ' ConstructOptionsDialogCurvesTab relies on these first three curves being the
        ' defaults.
        If gr Is Nothing Then   '** Default: Create three curves
            theCurves.AddInternal(True, CurveType.SummaryTrendCurve, CurveClassification.NotSpecified, Nothing, "", -1)
            theCurves.AddInternal(True, CurveType.SummaryTrendCurve, CurveClassification.NotSpecified, Nothing, "", -1)
            theCurves.AddInternal(True, CurveType.SummaryTrendCurve, CurveClassification.NotSpecified, Nothing, "", -1)
        End If
        Return theCurves
    End Function

    ''' <summary>
    ''' Creates a delimiter collection, if appropriate for the derived class being deserialized.
    ''' </summary>
    ''' <param name="gr">Deserialization reader to read collection properties from, or Nothing for default construction.</param>
    Friend Overrides Function CreateDelimiters(gr As GraphReader) As DelimiterCollection
        Return Nothing      'No delimiter collection for this graph type.
    End Function

    ''' <summary>
    ''' Creates a legend for the derived class being deserialized.
    ''' </summary>
    ''' <param name="gr">Deserialization reader to read legend properties from.</param>
    Friend Overrides Function CreateLegend(gr As GraphReader) As Legend
        Return New StandardLegend(Me, Nothing, Nothing, gr, True)
    End Function

    ''' <summary>
    ''' Returns SummaryTrendGraph.
    ''' </summary>
    Public Overrides ReadOnly Property GraphType() As Graphing.GraphType
        Get
            Return Graphing.GraphType.SummaryTrendGraph
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the graph specifies a specific curve type.
    ''' </summary>
    ''' <value>True for SummaryTrendCurve and LineCurve types, False for everything else.</value>
    ''' <remarks>This property must be implemented by all derived types of graphs.</remarks>
    Default Public Overrides ReadOnly Property SupportsCurveType(p_CurveType As CurveType) As Boolean
        Get
            ' Line curves are accepted alongside summary trend curves.
            Select Case p_CurveType
                Case CurveType.SummaryTrendCurve, CurveType.LineCurve
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Restores this graph's settings to the original install defaults.
    ''' </summary>
    Public Overrides Sub RestoreDefaults()
        ' The base is reset first and then this graph's three fields.
        ' InitializeStandardProperties(Nothing) also runs the base initializer again.
        MyBase.RestoreDefaults()
        InitializeStandardProperties(Nothing)
    End Sub

    ''' <summary>
    ''' Initializes properties for this graph (and legend) to their defaults.
    ''' </summary>
    ''' <param name="gr">Deserialization reader to read derived graph properties from, or Nothing for defaults.</param>
    ''' <remarks>Derived graphs must call their base class when implementing this.</remarks>
    Friend Overrides Sub InitializeStandardProperties(gr As GraphReader)
        MyBase.InitializeStandardProperties(gr)
        ' Defaults are set before the seek, so a stream that has no derived block keeps Mean,
        ' SD1 and P5P95.
        m_CenterlineStatistic = SummaryCenterlineStatistic.Mean
        m_InnerBandRange = SummaryBandRange.SD1
        m_OuterBandRange = SummaryBandRange.P5P95
        If gr IsNot Nothing Then
            If gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) Then
                ' The read order must match SerializeStandardProperties: centerline, inner
                ' band, then outer band, one byte each. The bytes are cast straight into the
                ' fields, which bypasses the setters' IsDefined check and their AddDirt call.
                m_CenterlineStatistic = CType(gr.ReadByte, SummaryCenterlineStatistic)
                m_InnerBandRange = CType(gr.ReadByte, SummaryBandRange)
                m_OuterBandRange = CType(gr.ReadByte, SummaryBandRange)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Serializes the non-default properties of the derived graph to the provided writer.
    ''' </summary>
    ''' <param name="gw">The writer to write properties to.</param>
    ''' <remarks>Derived graphs must call their base class when implementing this.</remarks>
    Friend Overrides Sub SerializeStandardProperties(gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)
        ' Records where this block starts, so SeekOffset(DerivedGraphStandardProperties) can
        ' find it whatever the base wrote before it.
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        ' Each enum is narrowed to a single byte, so the enum values must stay within 0 to 255
        ' for this conversion to succeed.
        gw.Write(CType(m_CenterlineStatistic, Byte))    '** 0
        gw.Write(CType(m_InnerBandRange, Byte))         '** 1
        gw.Write(CType(m_OuterBandRange, Byte))         '** 2
    End Sub
#End Region

    '''********************************************************************************************************************************'''
    ''' Graph-specific behaviors
    '''********************************************************************************************************************************'''
#Region "Graph-specific behaviors"
    ''' <summary>
    ''' Gets/sets the centerline statistic shown.
    ''' </summary>
    Public Property CenterlineStatistic As SummaryCenterlineStatistic
        Get
            Return m_CenterlineStatistic
        End Get
        Set(value As SummaryCenterlineStatistic)
            ' An undefined value, such as an arbitrary integer cast to the enum, throws
            ' ArgumentException. Assigning the current value again returns without dirtying
            ' the graph.
            If [Enum].IsDefined(GetType(SummaryCenterlineStatistic), value) = False Then
                Throw New ArgumentException("CenterlineStatistic")
            End If
            If value <> m_CenterlineStatistic Then
                m_CenterlineStatistic = value
                ' The statistic changes the plotted values, so a recalculation is requested
                ' rather than only a relayout.
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_CenterlineStatistic As SummaryCenterlineStatistic

    ''' <summary>
    ''' Gets/sets the inner band defined by this trend graph.
    ''' </summary>
    Public Property InnerBandRange As SummaryBandRange
        Get
            Return m_InnerBandRange
        End Get
        Set(value As SummaryBandRange)
            ' Same rule as CenterlineStatistic: undefined values throw, and an unchanged value
            ' leaves the graph clean.
            If [Enum].IsDefined(GetType(SummaryBandRange), value) = False Then
                Throw New ArgumentException("InnerBandRange")
            End If
            If value <> m_InnerBandRange Then
                m_InnerBandRange = value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_InnerBandRange As SummaryBandRange

    ''' <summary>
    ''' Gets/sets the outer band defined by this trend graph.
    ''' </summary>
    Public Property OuterBandRange As SummaryBandRange
        Get
            Return m_OuterBandRange
        End Get
        Set(value As SummaryBandRange)
            ' Same rule as CenterlineStatistic: undefined values throw, and an unchanged value
            ' leaves the graph clean.
            If [Enum].IsDefined(GetType(SummaryBandRange), value) = False Then
                Throw New ArgumentException("OuterBandRange")
            End If
            If value <> m_OuterBandRange Then
                m_OuterBandRange = value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_OuterBandRange As SummaryBandRange

    ''' <summary>
    ''' Gets or sets the object that curves should use as their data source unless
    ''' interactively overridden for individual curves.  Throws ArgumentException if
    ''' a value is set that is not of the appropriate type for the derived Graph object.
    ''' </summary>
    ''' <value>The global datasource for the graph.</value>
    ''' <exception cref="ArgumentException">Thrown if is set to an object of the wrong type.</exception>  
    Public Overrides Property GlobalDataSource() As DataSource
        Get
            Return m_SummaryDataSource
        End Get
        Set(value As DataSource)
            ' Assigning Nothing is ignored and the current source is kept. Any type other than
            ' SummaryDataSource throws. Reassigning the same instance does not request
            ' recalculation.
            If value IsNot Nothing Then
                If TypeOf value Is SummaryDataSource = False Then
                    Throw New ArgumentException("GlobalDataSource")
                End If
                If value IsNot m_SummaryDataSource Then
                    m_SummaryDataSource = CType(value, SummaryDataSource)
                    AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
                End If
            End If
        End Set
    End Property
    Private m_SummaryDataSource As SummaryDataSource

#End Region

    '''********************************************************************************************************************************'''
    ''' Dialog
    '''********************************************************************************************************************************'''
#Region "Dialog"
    ''' <summary>
    ''' Creates the options dialog for the derived graph.
    ''' </summary>
    ''' <param name="theDialog">The options-style dialog to add the tabs to.</param>
    Friend Overrides Sub ConstructOptionsDialog(theDialog As OptionsDialog)
        '** Remember to call the base class when implementing this function in derived classes!

        theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Trend"), New SummaryTrendOptionsControl(Me))
        ' The Trend tab is added before the base class adds its own tabs.
        MyBase.ConstructOptionsDialog(theDialog)
    End Sub

    ''' <summary>
    ''' Creates the options dialog for an overlay curve for the derived graph.
    ''' </summary>
    ''' <param name="theDialog">The options-style dialog to add the tabs to.</param>
    Friend Overrides Sub ConstructOptionsDialogCurvesTab(theDialog As OptionsDialog)
        ' The first three curves are the defaults from CreateCurveCollection. The Overlays tab
        ' is offered only when more curves exist, and the 3 passed here matches that default
        ' count.
        If Curves.Count > 3 Then
            theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Overlays"), New CurveOptionsControl(Curves, 3))
        End If
    End Sub
#End Region

End Class
