Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Dialog

''' <summary>
''' Tornado graphs consist of a series of horizontally-oriented bars scaled to their impact on some associated "key" output.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class TornadoGraph
    Inherits TornadoBaseGraph
    '''********************************************************************************************************************************'''
    ''' Constructors
    '''********************************************************************************************************************************'''
#Region "Constructors"
    ''' <summary>
    ''' Creates a new Tornado Graph for the current user and thread according to the supplied deserialization string.
    ''' </summary>
    ''' <param name="p_GraphUsage">What purpose this graph will serve in the user interface.</param>
    ''' <param name="p_DeserializationString">Description of the graph, as obtained from SerializationString property.  Cannot be null or empty.</param>
    ''' <param name="p_AppContext">Global ProductContext for the current user/application/thread.</param>
    ''' <exception cref="ArgumentNullException">Thrown if deserialization string is null.</exception>
    ''' <exception cref="ArgumentException">Thrown if the graph usage is not compatible with the graph type, or if the DeserializationString parameter is not recognized.</exception>
    Public Sub New(p_GraphUsage As GraphUsage, p_DeserializationString As String, p_AppContext As ProductContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub

    ''' <summary>
    ''' Creates a new Tornado Graph with the default appearance/behaviors.
    ''' </summary>
    ''' <param name="p_GraphUsage"></param>
    ''' <param name="p_Language">The language to use for assigning default names to axes, etc.</param>
    ''' <param name="p_DeserializationString">Optional, if you are deserializing an existing graph type.  Empty/Nothing means create a graph with the default configuration.  Always pass 0 for p_Version if the graph is being created fresh (e.g., this parameter is EMPTY).</param>
    ''' <exception cref="InvalidEnumArgumentException">Thrown if the graph usage is not compatible with the graph type.</exception>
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
            Return TornadoGraph.MAGIC_NUMBER
        End Get
    End Property
    ''' <summary>
    ''' GraphReader.BeginReadingGraph compares this with the first Int32 of a serialized
    ''' TornadoGraph. Changing it makes saved tornado graphs unreadable, and it must differ from
    ''' the other graph classes' numbers.
    ''' </summary>
    Private Const MAGIC_NUMBER As Integer = 1906720871

    ''' <summary>
    ''' Creates the number formatter unique to the specific type of graph.
    ''' </summary>
    ''' <param name="gr">Deserialization reader to read properties from.</param>
    Friend Overrides Function CreateNumberFormatter(gr As GraphReader) As GraphNumberFormatter
        ' The labels are localized through GetString, and the second formatter slot is passed
        ' as Nothing.
        Dim numberFormats As New GraphNumberFormatter(New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_MappedValues"), False), Nothing, New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_Coefficients"), False), New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_Dates"), True), gr)
        Return numberFormats
    End Function

    ''' <summary>
    ''' Creates an axis with properties unique to the specific type of graph.
    ''' </summary>
    ''' <param name="p_AxisPosition">Position of the axis to create.</param>
    ''' <param name="gr">Deserialization reader to read axis properties from.</param>
    Friend Overrides Function CreateAxis(p_AxisPosition As AxisPosition, gr As GraphReader) As GraphAxis
        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                ' Values run along a horizontal numeric range axis. The bar positions use
                ' TornadoYAxis as the domain, matching the request from
                ' TornadoCurve.Precalculate, which spans -1 to the bar count.
                Return New NumericAxis(Me, AxisType.Range, AxisPosition.XAxis, True, False, gr)
            Case AxisPosition.YAxis
                Return New TornadoYAxis(Me, AxisType.Domain, AxisPosition.YAxis, gr)
        End Select
        Return Nothing
    End Function

    ''' <summary>
    ''' Creates a collection of curves with properties unique to the specific type of graph.
    ''' </summary>
    ''' <param name="gr">Deserialization reader to read collection properties from.</param>
    Friend Overrides Function CreateCurveCollection(gr As GraphReader) As CurveCollection
        Dim theCurves As New CurveCollection(Me, 1, True, gr)
        ' Exactly one TornadoCurve is created by default. TornadoCurve reads its baseline from
        ' Curves(0), and the Markers tab is offered only when Curves.Count is 1.
        If gr Is Nothing Then       '** Default: Create one curve
            theCurves.AddInternal(True, CurveType.TornadoCurve, CurveClassification.NotSpecified, Nothing, "", -1)
        End If

        Return theCurves
    End Function

    ''' <summary>
    ''' Creates a delimiter collection, if appropriate for the derived class being deserialized.
    ''' </summary>
    Friend Overrides Function CreateDelimiters(gr As GraphReader) As DelimiterCollection
        Return Nothing      'No delimiter collection for this graph type.
    End Function

    ''' <summary>
    ''' Creates a legend for the derived class being deserialized.
    ''' </summary>
    ''' <param name="gr"></param>
    Friend Overrides Function CreateLegend(gr As GraphReader) As Legend
        Return New TornadoLegend(Me, gr)
    End Function

    ''' <summary>
    ''' Creates the markers collection.
    ''' </summary>
    ''' <param name="gr">Deserialization reader to read collection properties from.</param>
    ''' <remarks>This function must be implemented by derived classes that wish to specify a set of default markers when being constructed.</remarks>
    Friend Overrides Function CreateMarkers(gr As GraphReader) As MarkerCollection
        ' The baseline marker definition is added whether or not a reader is supplied.
        Dim theMarkers As New MarkerCollection(Me, gr)
        theMarkers.Add(New TornadoBaselineMarkerDefinition(Me))
        Return theMarkers
    End Function

    ''' <summary>
    ''' Returns TornadoGraph.
    ''' </summary>
    Public Overrides ReadOnly Property GraphType() As Graphing.GraphType
        Get
            Return Graphing.GraphType.TornadoGraph
        End Get
    End Property

    ''' <summary>
    ''' Gets whether the graph specifies a specific curve type.
    ''' </summary>
    ''' <value>True for TornadoCurve and False for everything else</value>
    ''' <remarks>This property must be implemented by all derived types of graphs.</remarks>
    Default Public Overrides ReadOnly Property SupportsCurveType(p_CurveType As CurveType) As Boolean
        Get
            ' Only TornadoCurve is supported.
            If p_CurveType = CurveType.TornadoCurve Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the object that curves should use as their data source unless
    ''' interactively overridden for individual curves.  Throws ArgumentException if
    ''' a value is set that is not of the appropriate type for the derived Graph object.
    ''' </summary>
    ''' <value>The global datasource for the graph.</value>
    ''' <exception cref="ArgumentException">Thrown if is set to an object of the wrong type.</exception>  
    Public Overrides Property GlobalDataSource() As DataSource
        Get
            Return m_TornadoDataSource
        End Get
        Set(value As DataSource)
            ' Assigning Nothing is ignored, and only TornadoDataSource is accepted. The casts
            ' in TornadoCurve and ConstructOptionsDialogMarkersTab rely on this check.
            If value IsNot Nothing Then
                If TypeOf value Is TornadoDataSource = False Then
                    Throw New ArgumentException("GlobalDataSource")
                End If
                If value IsNot m_TornadoDataSource Then
                    m_TornadoDataSource = CType(value, TornadoDataSource)
                    AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
                End If
            End If
        End Set
    End Property
    Private m_TornadoDataSource As TornadoDataSource

    ''' <summary>
    ''' Restores this graph's settings to the original install defaults.
    ''' </summary>
    Public Overrides Sub RestoreDefaults()
        ' The base is reset first and then this graph's fields.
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
        ' Defaults are set before the seek. The value 16 equals
        ' TornadoDataSource.MAX_NUM_TORNADO_BARS.
        m_DisplayBarValues = True
        m_MaximumNumberOfBarsToDisplay = 16
        If gr IsNot Nothing Then
            If gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) Then
                m_DisplayBarValues = gr.ReadBoolean
                ' The bar limit is stored only in format version 1003 (1.3) and later, so
                ' older streams keep the default of 16. The stored byte is not range-checked
                ' the way the property setter checks for 2 to 16.
                If gr.Version >= 1003 Then
                    m_MaximumNumberOfBarsToDisplay = gr.ReadByte
                End If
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
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        ' The write order must match the reads: the Boolean first, then the bar limit as one
        ' byte. The limit is always written, but it is read back only from streams whose
        ' version is 1003 or later.
        gw.Write(m_DisplayBarValues)                '** 0
        ' The setter's range of 2 to 16 fits in a byte.
        gw.Write(CType(m_MaximumNumberOfBarsToDisplay, Byte))    '** 1
    End Sub
#End Region

    '''********************************************************************************************************************************'''
    ''' Graph-specific behaviors
    '''********************************************************************************************************************************'''
#Region "Graph-specific behaviors"
    ''' <summary>
    ''' Gets/sets whether to display the number next to the horizontal bars.
    ''' </summary>
    Public Property DisplayBarValues As Boolean
        Get
            Return m_DisplayBarValues
        End Get
        Set(value As Boolean)
            If value <> m_DisplayBarValues Then
                m_DisplayBarValues = value
                ' Only layout is marked dirty, because the bar values and extents do not
                ' change.
                AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_DisplayBarValues As Boolean

    ''' <summary>
    ''' Gets or sets the maximum number of bars to display.
    ''' </summary>
    Public Property MaximumNumberOfBarsToDisplay As Integer
        Get
            Return m_MaximumNumberOfBarsToDisplay
        End Get
        Set(value As Integer)
            ' The accepted range is 2 to MAX_NUM_TORNADO_BARS, which is 16. A new limit
            ' changes how many bars Precalculate counts, so a recalculation is requested.
            If value < 2 Or value > TornadoDataSource.MAX_NUM_TORNADO_BARS Then
                Throw New ArgumentOutOfRangeException("MaximumNumberOfBarsToDisplay")
            End If
            If m_MaximumNumberOfBarsToDisplay <> value Then
                m_MaximumNumberOfBarsToDisplay = value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
    Private m_MaximumNumberOfBarsToDisplay As Integer

#End Region

    '''********************************************************************************************************************************'''
    ''' Dialog
    '''********************************************************************************************************************************'''
#Region "Dialog"
    ''' <summary>
    ''' Creates the options dialog for the derived graph.
    ''' </summary>
    ''' <param name="p_Dialog">The options-style dialog to add the tabs to.</param>
    Friend Overrides Sub ConstructOptionsDialog(p_Dialog As OptionsDialog)
        '** Remember to call the base class when implementing this function in derived classes!

        p_Dialog.AddDialogTab(GetString("OptionsDialog_TabName_Tornado"), New TornadoOptionsControl(Me))
        ' The Tornado tab is added before the base class adds its own tabs.
        MyBase.ConstructOptionsDialog(p_Dialog)
    End Sub

    ''' <summary>
    ''' Creates the options dialog for curves for the derived graph.
    ''' </summary>
    ''' <param name="theDialog">The options-style dialog to add the tabs to.</param>
    Friend Overrides Sub ConstructOptionsDialogCurvesTab(theDialog As OptionsDialog)
        '** Nothing to add here.
        '** (Because there's only one curve allowed, we don't display this tab.)
    End Sub

    ''' <summary>
    ''' Creates the options dialog for markers for the derived graph.
    ''' </summary>
    ''' <param name="theDialog">The options-style dialog to add the tabs to.</param>
    Friend Overrides Sub ConstructOptionsDialogMarkersTab(theDialog As OptionsDialog)
        '** Do not offer the marker tab if it's not a two-sided tornado.
        '** Because you can't set a delimiter for a traditional tornado bar's
        '** lower limit.  (User would have to modify the drawing min, and that makes no sense).
        If Curves.Count = 1 AndAlso Curves(0).DataSource IsNot Nothing AndAlso Not CType(Curves(0).DataSource, TornadoDataSource).OneSidedTornado Then
            ' AndAlso ensures the cast runs only when a data source is present. The cast holds
            ' because GlobalDataSource accepts only TornadoDataSource.
            MyBase.ConstructOptionsDialogMarkersTab(theDialog)
        End If
    End Sub
#End Region

#Region "Context Menu"
    ''' <summary>
    ''' Adds the context menu items appropriate for this type of graph to the respective sub-menu.
    ''' </summary>
    ''' <param name="parentMenu">The top-level menu to add items to.</param>
    Protected Overrides Sub ConstructContextMenu_FormattingSection(parentMenu As ContextMenuItem)
        MyBase.ConstructContextMenu_FormattingSection(parentMenu)
        '** Add a menu item to allow the user to restore omitted bars
        If HasSuppressedBars() Then
            ' The item appears only while at least one bar is suppressed.
            parentMenu.AddMenuItem(Me, "RestoreTornadoBars", New ContextMenuCommand(AddressOf Command_RestoreTornadoBars))
        End If
    End Sub

    ''' <summary>
    ''' Overridden to add the context menu items for the "Display" sub-menu
    ''' </summary>
    ''' <param name="parentMenu">The Formatting top level menu item to add items to.</param>
    Protected Overrides Sub ConstructContextMenu_DisplaySubMenu(parentMenu As ContextMenuItem)
        ' The item's checked state mirrors m_DisplayBarValues at the time the menu is built.
        parentMenu.AddMenuItem(Me, "Display_BarValues", New ContextMenuCommand(AddressOf Command_Display_BarValues), m_DisplayBarValues)
        parentMenu.AddDivider(Me)
        MyBase.ConstructContextMenu_DisplaySubMenu(parentMenu)
    End Sub

    ''' <summary>
    ''' Command to toggle the display of the bar value labels
    ''' </summary>
    ''' <param name="sourceMenuItem">The item that was clicked</param>
    Private Sub Command_Display_BarValues(sourceMenuItem As ContextMenuItem)
        ' The new value is the opposite of the checked state the menu displayed.
        DisplayBarValues = Not sourceMenuItem.Checked
    End Sub

    ''' <summary>
    ''' Commands to restore one or all tornado bars that were previously omitted from the visual display.
    ''' </summary>
    ''' <param name="sourceMenuItem">The item that was clicked</param>
    Private Sub Command_RestoreTornadoBars(sourceMenuItem As ContextMenuItem)
        ' All suppressed bars are restored, and the clicked item is not used.
        Me.RestoreAllTornadoBars()
    End Sub
#End Region

End Class
