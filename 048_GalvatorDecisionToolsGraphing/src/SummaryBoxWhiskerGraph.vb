Imports Galvator.DecisionTools.Core
Imports System.Runtime.InteropServices

''' <summary>
''' The type SummaryBoxWhiskerGraph is used to present a "batch plot"--a collection
''' of boxplots that give an illustration of how groups of data compare.
''' </summary>
''' <remarks>
''' The SummaryBoxWhiskerGraph uses a <see cref="SummaryDataSource"/> as its
''' <see cref="GraphObject.GlobalDataSource">GlobalDataSource</see>.
''' This graph type can be used in any <see cref="GraphWindow"/>.
''' 
''' <para>This graph is created via:
''' <code>DTGraph.CreateGraph(GraphUsage.Unspecified, GraphType.SummaryBoxWhiskerGraph)</code>
''' </para>  
''' 
''' <para>The class should only manipulate Graph objects that it created, or restored
''' through a <see cref="DeserializationByteArray"/> or 
''' <see cref="DeserializationByteArray_StandardOnly"/> call.</para>
''' </remarks>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class SummaryBoxWhiskerGraph
    Inherits Graph
    'PRIVATE MEMBER VARIABLES
    Const MAGIC_NUMBER As Integer = 746511335

    Private m_SummaryDataSource As SummaryDataSource

    Private m_CenterlineStatistic As SummaryCenterlineStatistic
    Private m_BoxRange As SummaryPercentileRange
    Private m_WhiskerRange As SummaryPercentileRange
    Private m_DisplayCenterlineValues As Boolean

    ''' <summary>
    ''' New a SummaryBoxWhiskerGraph.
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
                ' This graph has only an X axis and a Y axis.
                Return Nothing
        End Select
    End Function

    Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
        Dim CurveCollection1 As CurveCollection

        CurveCollection1 = New CurveCollection(Me, 1, True, gr)
        ' Only a new graph gets its single curve added here. When a saved graph is read, no curve
        ' is added.
        If gr Is Nothing Then
            CurveCollection1.AddInternal(True, CurveType.SummaryBoxWhiskerCurve, CurveClassification.NotSpecified, Nothing, "", -1)
        End If
        Return CurveCollection1
    End Function

    Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
        Return Nothing ' to indicate no delimiters.
    End Function

    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
        Return New BoxWhiskerLegend(Me, gr)
    End Function

    ' implementation of GraphObject

    Public Overrides ReadOnly Property GraphType() As GraphType
        Get
            Return GraphType.SummaryBoxWhiskerGraph
        End Get
    End Property

    ' implementation of Graph
    Default Public Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
        Get
            ' The box-whisker curve is the only supported type, so no overlays can be added.
            Return p_CurveType = CurveType.SummaryBoxWhiskerCurve
        End Get
    End Property

    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing Nothing takes the defaults-only path. It resets this graph's own settings after
        ' the base class reset.
        InitializeStandardProperties(Nothing)
    End Sub

    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)  ' required by GraphObject
        MyBase.InitializeStandardProperties(gr)

        ' Defaults are assigned before any reading. This way a new graph, or a stream without this
        ' block, still ends up with them.
        m_CenterlineStatistic = SummaryCenterlineStatistic.Mean
        m_BoxRange = SummaryPercentileRange.P25P75
        m_WhiskerRange = SummaryPercentileRange.P5P95
        m_DisplayCenterlineValues = False

        If gr Is Nothing Then Return

        ' A stream without the derived-properties block keeps the defaults set above.
        If Not gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) Then Return

        ' The read order must match the write order in SerializeStandardProperties: centre
        ' statistic, box range, whisker range, display flag. The bytes are cast without the
        ' IsDefined check that the setters apply.
        m_CenterlineStatistic = CType(gr.ReadByte(), SummaryCenterlineStatistic)
        m_BoxRange = CType(gr.ReadByte(), SummaryPercentileRange)
        m_WhiskerRange = CType(gr.ReadByte(), SummaryPercentileRange)
        m_DisplayCenterlineValues = gr.ReadBoolean

    End Sub

    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)

        ' This records where the block starts, so that SeekOffset can find it when the graph is
        ' read back.
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        ' Each enum is stored as a single byte, so its values must stay within 0 to 255.
        gw.Write(CByte(m_CenterlineStatistic))
        gw.Write(CByte(m_BoxRange))
        gw.Write(CByte(m_WhiskerRange))
        gw.Write(m_DisplayCenterlineValues)

    End Sub

#End Region


    Public Property CenterlineStatistic() As SummaryCenterlineStatistic
        Get
            Return m_CenterlineStatistic
        End Get
        Set(ByVal Value As SummaryCenterlineStatistic)
            ' Undefined values are rejected. Assigning the current value marks nothing dirty, so
            ' it causes no recalculation.
            If Not [Enum].IsDefined(GetType(SummaryCenterlineStatistic), Value) Then
                Throw New ArgumentException("CenterlineStatistic")
            End If

            If Value <> m_CenterlineStatistic Then
                m_CenterlineStatistic = Value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property BoxRange() As SummaryPercentileRange
        Get
            Return m_BoxRange
        End Get
        Set(ByVal Value As SummaryPercentileRange)
            If Not [Enum].IsDefined(GetType(SummaryPercentileRange), Value) Then
                Throw New ArgumentException("BoxRange")
            End If

            If Value <> m_BoxRange Then
                m_BoxRange = Value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property WhiskerRange() As SummaryPercentileRange
        Get
            Return m_WhiskerRange
        End Get
        Set(ByVal Value As SummaryPercentileRange)
            If Not [Enum].IsDefined(GetType(SummaryPercentileRange), Value) Then
                Throw New ArgumentException("WhiskerRange")
            End If

            If Value <> m_WhiskerRange Then
                m_WhiskerRange = Value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property DisplayCenterlineValues() As Boolean
        Get
            Return m_DisplayCenterlineValues
        End Get
        Set(ByVal Value As Boolean)
            If Value <> m_DisplayCenterlineValues Then
                m_DisplayCenterlineValues = Value
                ' The flag only affects layout, so no recalculation is requested.
                AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Returns a reference to the <see cref="GraphObject.GlobalDataSource">GlobalDataSource</see>
    ''' that this graph uses.
    ''' </summary>
    ''' <value></value>
    ''' <remarks>
    ''' <para>A <see cref="SummaryBoxWhiskerGraph"/> uses a <see cref="SummaryDataSource"/> as its
    ''' <see cref="GraphObject.GlobalDataSource"/>.</para>
    ''' </remarks>
    Public Overrides Property GlobalDataSource() As DataSource
        Get
            Return m_SummaryDataSource
        End Get
        Set(ByVal Value As DataSource)
            ' Nothing is ignored and the previous source stays in place. Any source that is not a
            ' SummaryDataSource is rejected.
            If Value IsNot Nothing Then
                If Not (TypeOf Value Is SummaryDataSource) Then
                    Throw New ArgumentException("GlobalDataSource")
                End If

                ' Reassigning the same instance does nothing.
                If Value IsNot m_SummaryDataSource Then
                    m_SummaryDataSource = CType(Value, SummaryDataSource)
                    AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
                End If
            End If
        End Set
    End Property

    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Galvator.DecisionTools.Graphing.Dialog.OptionsDialog)
        theDialog.AddDialogTab(GetString("OptionsDialog_TabName_BoxWhisker"), New Galvator.DecisionTools.Graphing.Dialog.BoxWhiskerOptionsControl(Me))
        MyBase.ConstructOptionsDialog(theDialog)
    End Sub

    ''' <summary>
    ''' The graph's single box-whisker curve is fixed, so no curves tab is offered.
    ''' </summary>
    Friend Overrides Sub ConstructOptionsDialogCurvesTab(ByVal theDialog As Galvator.DecisionTools.Graphing.Dialog.OptionsDialog)
        ' no addition curves tab needed for box whisker
    End Sub

#Region "ContextMenu"
    Protected Overrides Sub ConstructContextMenu_DisplaySubMenu(ByVal parentMenu As ContextMenuItem)    ' overrides Graph
        ' The item's checked state shows the current flag.
        parentMenu.AddMenuItem(Me, "Display_CenterlineValues", AddressOf Command_Display_MidpointValues, m_DisplayCenterlineValues)
        parentMenu.AddDivider(Me)
        MyBase.ConstructContextMenu_DisplaySubMenu(parentMenu)
    End Sub

    Private Sub Command_Display_MidpointValues(ByVal sourceMenuItem As ContextMenuItem)
        ' This sets the opposite of the item's checked state, and that state was taken from the
        ' flag when the menu was built.
        DisplayCenterlineValues = Not sourceMenuItem.Checked
    End Sub
#End Region
End Class
