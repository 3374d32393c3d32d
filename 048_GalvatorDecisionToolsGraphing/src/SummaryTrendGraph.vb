Imports Galvator.DecisionTools.Core
Imports System.Runtime.InteropServices

''' <summary>
''' The SummaryTrendGraph is used to display a "Statistical Trend Chart"--a collection of lines 
''' showing the value of a statistic over time, with the addition of inner and outer bands. 
''' </summary>
''' <remarks>
''' The SummaryTrendGraph uses a <see cref="SummaryDataSource"/> as its
''' <see cref="GraphObject.GlobalDataSource">GlobalDataSource</see>.
''' This graph type can be used in any <see cref="GraphWindow"/>.
''' 
''' <para>This graph is created via:
''' <code>DTGraph.CreateGraph(GraphUsage.Unspecified, GraphType.SummaryTrendGraph)</code>
''' </para>  
''' 
''' <para>The class should only manipulate Graph objects that it created, or restored
''' through a <see cref="DeserializationByteArray"/> or 
''' <see cref="DeserializationByteArray_StandardOnly"/> call.</para>
''' </remarks>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class SummaryTrendGraph
    Inherits Graph
    'PRIVATE MEMBER VARIABLES
    Const MAGIC_NUMBER As Integer = 1218816478

    Private m_SummaryDataSource As SummaryDataSource

    Private m_CenterlineStatistic As SummaryCenterlineStatistic
    Private m_InnerBandRange As SummaryBandRange
    Private m_OuterBandRange As SummaryBandRange

    ''' <summary>
    ''' New a SummaryTrendGraph.
    ''' </summary>
    ''' <param name="p_GraphUsage">Designate the intent for the graph.</param>
    ''' <param name="p_DeserializationString">DeserializationByteArray that contains a
    ''' graph that was previously created.</param>
    ''' <param name="p_AppContext">Designates the <see cref="DecisionToolsContext"/> to associate with this
    ''' graph.  This also designates the context to use for all results from the graph,
    ''' and for all subsequent DecisionTools API calls.  Usually, the context points to
    ''' a single workbook, and that workbook is often associated with a single window 
    ''' or application process.</param>
    ''' <remarks>
    '''   <para>This constructor fails if p_GraphUsage is incompatible with the type of graph,
    ''' or if p_DeserializationString is malformed.</para>
    ''' </remarks>
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, ByVal p_AppContext As DecisionToolsContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub

    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub

#Region "Essential creation, serialization, and property implementation"

    ' required by Graph

    Friend Overrides Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean
        Select Case p_GraphUsage
            Case GraphUsage.Unspecified
                Return True
            Case Else
                Return False
        End Select
    End Function

    Friend Overrides ReadOnly Property MagicNumber() As Integer
        Get
            Return MAGIC_NUMBER
        End Get
    End Property

    Friend Overrides Function CreateAxis(ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis
        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                Return New SummaryDomainAxis(Me, gr)

            Case AxisPosition.YAxis
                Return New NumericAxis(Me, AxisType.Range, AxisPosition.YAxis, True, True, gr)

            Case Else
                Return Nothing
        End Select
    End Function

    Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
        Dim CurveCollection1 As CurveCollection

        CurveCollection1 = New CurveCollection(Me, 10, False, gr)
        If (gr Is Nothing) Then
            ' The three built-in curves are added in order. SummaryTrendCurve takes its role
            ' (centre line, inner band, outer band) from indices 0, 1 and 2.
            CurveCollection1.AddInternal(True, CurveType.SummaryTrendCurve, CurveClassification.NotSpecified, Nothing, "", -1)
            CurveCollection1.AddInternal(True, CurveType.SummaryTrendCurve, CurveClassification.NotSpecified, Nothing, "", -1)
            CurveCollection1.AddInternal(True, CurveType.SummaryTrendCurve, CurveClassification.NotSpecified, Nothing, "", -1)
        End If

        Return CurveCollection1
    End Function

    Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
        Return Nothing ' to indicate no delimiters.
    End Function

    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
        Return New StandardLegend(Me, Nothing, Nothing, gr)
    End Function

    ' implementation of GraphObject

    Public Overrides ReadOnly Property GraphType() As GraphType
        Get
            Return GraphType.SummaryTrendGraph
        End Get
    End Property

    ' implementation of Graph
    Default Public Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
        Get
            Select Case p_CurveType
                Case CurveType.SummaryTrendCurve : Return True
                ' Line curves are accepted as overlays alongside the three trend curves.
                Case CurveType.LineCurve : Return True
                Case Else : Return False
            End Select
        End Get
    End Property

    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing Nothing resets the defaults without reading from any stream.
        InitializeStandardProperties(Nothing)       ' reset our own standard properties
    End Sub

    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)  ' required by GraphObject
        MyBase.InitializeStandardProperties(gr)

        ' Defaults are assigned first. A new graph, or a stream without this block, keeps the
        ' mean, plus or minus one standard deviation, and 5 to 95 percent.
        m_CenterlineStatistic = SummaryCenterlineStatistic.Mean
        m_InnerBandRange = SummaryBandRange.SD1
        m_OuterBandRange = SummaryBandRange.P5P95

        If gr Is Nothing Then Return

        ' If the block is missing, the defaults above stand.
        If Not gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) Then Return

        ' The read order must match SerializeStandardProperties: centre statistic, inner band,
        ' outer band, one byte each. The values read skip the IsDefined check that the setters
        ' apply.
        m_CenterlineStatistic = CType(gr.ReadByte(), SummaryCenterlineStatistic)
        m_InnerBandRange = CType(gr.ReadByte(), SummaryBandRange)
        m_OuterBandRange = CType(gr.ReadByte(), SummaryBandRange)

    End Sub

    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)

        ' This records where the block starts, so that SeekOffset can find it when the graph is
        ' read.
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        gw.Write(CByte(m_CenterlineStatistic))
        gw.Write(CByte(m_InnerBandRange))
        gw.Write(CByte(m_OuterBandRange))

    End Sub
#End Region

#Region "Additional properties"

    Public Property CenterlineStatistic() As SummaryCenterlineStatistic
        Get
            Return m_CenterlineStatistic
        End Get
        Set(ByVal Value As SummaryCenterlineStatistic)
            ' The centre statistic feeds both the centre line and the standard-deviation bands, so
            ' a change forces recalculation.
            If Not [Enum].IsDefined(GetType(SummaryCenterlineStatistic), Value) Then
                Throw New ArgumentException("CenterlineStatistic")
            End If

            If Value <> m_CenterlineStatistic Then
                m_CenterlineStatistic = Value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property InnerBandRange() As SummaryBandRange
        Get
            Return m_InnerBandRange
        End Get
        Set(ByVal Value As SummaryBandRange)
            ' Undefined values are rejected. Setting the current value marks nothing dirty.
            If Not [Enum].IsDefined(GetType(SummaryBandRange), Value) Then
                Throw New ArgumentException("InnerBandRange")
            End If

            If Value <> m_InnerBandRange Then
                m_InnerBandRange = Value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property OuterBandRange() As SummaryBandRange
        Get
            Return m_OuterBandRange
        End Get
        Set(ByVal Value As SummaryBandRange)
            ' Nothing here stops the outer band from being narrower than the inner band.
            If Not [Enum].IsDefined(GetType(SummaryBandRange), Value) Then
                Throw New ArgumentException("OuterBandRange")
            End If

            If Value <> m_OuterBandRange Then
                m_OuterBandRange = Value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a reference to the <see cref="GraphObject.GlobalDataSource">GlobalDataSource</see>
    ''' that this graph uses.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' <para>A <see cref="SummaryTrendGraph"/> uses a <see cref="SummaryDataSource"/> as its
    ''' <see cref="GraphObject.GlobalDataSource"/>.</para>
    ''' </remarks>
    Public Overrides Property GlobalDataSource() As DataSource
        Get
            Return m_SummaryDataSource
        End Get
        Set(ByVal Value As DataSource)
            ' Nothing is ignored and the previous source stays in place. Only a SummaryDataSource
            ' is accepted.
            If Value IsNot Nothing Then
                If Not (TypeOf Value Is SummaryDataSource) Then
                    Throw New ArgumentException("GlobalDataSource")
                End If

                ' Reassigning the same instance causes no recalculation.
                If Value IsNot m_SummaryDataSource Then
                    m_SummaryDataSource = CType(Value, SummaryDataSource)
                    AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
                End If
            End If
        End Set
    End Property

#End Region

#Region "Commands"

    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Galvator.DecisionTools.Graphing.Dialog.OptionsDialog)
        theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Trend"), New Galvator.DecisionTools.Graphing.Dialog.SummaryTrendOptionsControl(Me))
        MyBase.ConstructOptionsDialog(theDialog)
    End Sub

    Friend Overrides Sub ConstructOptionsDialogCurvesTab(ByVal theDialog As Galvator.DecisionTools.Graphing.Dialog.OptionsDialog)
        ' Indices 0 to 2 hold the built-in trend curves, so only a graph with more than three
        ' curves has overlays to edit. The 3 passed here is that same count.
        If (Me.Curves.Count > 3) Then
            theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Overlays"), New Galvator.DecisionTools.Graphing.Dialog.CurveOptionsControl(Me.Curves, 3))
        End If
    End Sub

#End Region

End Class
