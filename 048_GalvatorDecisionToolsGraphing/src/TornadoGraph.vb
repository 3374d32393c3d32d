' Supplies the tornado-specific parts of a graph (axes, a single-curve collection, legend,
' markers, dialog tabs and context menu items) and holds the state that TornadoCurve reads while
' calculating. That state is the global TornadoDataSource, whether bar values are shown, and the
' cap on displayed bars. The two display settings are saved in the derived-properties section of
' the graph stream and read back in the same order. TornadoLegend sits alongside and shows high
' and low input entries when shading is allowed.
Option Strict On
Imports Galvator.DecisionTools.Graphing.Dialog

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class TornadoGraph
    Inherits TornadoBaseGraph
    ''' <summary>
    ''' Only returned through MagicNumber; the value is not used anywhere else here.
    ''' </summary>
    Private Const MAGIC_NUMBER As Integer = 1906720871
    ''' <summary>
    ''' This is the only data source the graph holds. TornadoCurve reaches it through
    ''' GlobalDataSource rather than owning its own.
    ''' </summary>
    Private m_TornadoDataSource As TornadoDataSource
    Private m_DisplayBarValues As Boolean
    ''' <summary>
    ''' Caps how many unsuppressed bars TornadoCurve.Precalculate counts. The setter keeps it within
    ''' 2 to 16, and it defaults to 16.
    ''' </summary>
    Private m_MaximumNumberOfBarsToDisplay As Integer

    Public Sub New(p_GraphUsage As GraphUsage, p_DeserializationString As String, p_AppContext As Core.DecisionToolsContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub

    Public Sub New(p_GraphUsage As GraphUsage, p_Language As LanguageID, p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub


    ''' <summary>
    ''' Only the unspecified usage is accepted, so every specific usage is rejected.
    ''' </summary>
    Friend Overrides Function GraphUsageIsCompatible(p_GraphUsage As GraphUsage) As Boolean
        Select Case p_GraphUsage
            Case GraphUsage.Unspecified
                Return True
            Case Else
                Return False
        End Select
    End Function

    Friend Overrides ReadOnly Property MagicNumber As Integer
        Get
            Return MAGIC_NUMBER
        End Get
    End Property

    Friend Overrides Function CreateNumberFormatter(ByVal gr As GraphReader) As GraphNumberFormatter

        Return New GraphNumberFormatter(New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_MappedValues"), False), Nothing, New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_Coefficients"), False), _
                                        New NumberFormat(True, GetString("TornadoGraph_NumberFormatLabel_Dates"), True), gr)
    End Function

    ''' <summary>
    ''' Bar values run along the numeric X axis as the range, which matches TornadoCurve.Calculate
    ''' requesting Left and Right bounds. The bars are stacked on the Y domain axis.
    ''' </summary>
    Friend Overrides Function CreateAxis(ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis
        Select Case p_AxisPosition
            Case AxisPosition.XAxis : Return New NumericAxis(Me, AxisType.Range, AxisPosition.XAxis, True, False, gr)
            Case AxisPosition.YAxis : Return New TornadoYAxis(Me, AxisType.Domain, AxisPosition.YAxis, gr)
            Case Else
                Return Nothing
        End Select
    End Function

    Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
        Dim l_CurveCollection As New CurveCollection(Me, 1, True, gr)
        ' A fresh graph, built with no reader, gets its one tornado curve here.
        ' TornadoCurve.Calculate reads Curves(0), so a curve must exist before calculation.
        If gr Is Nothing Then l_CurveCollection.AddInternal(True, CurveType.TornadoCurve, CurveClassification.NotSpecified, Nothing, "", -1)
        Return l_CurveCollection
    End Function

    Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
        ' Tornado graphs have no delimiters, so Nothing is returned.
        Return Nothing
    End Function

    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
        Return New TornadoLegend(Me, gr)
    End Function

    Friend Overrides Function CreateMarkers(ByVal gr As GraphReader) As MarkerCollection
        Dim l_MarkerCollection As New MarkerCollection(Me, gr)
        ' A baseline marker definition is registered for every tornado graph.
        l_MarkerCollection.Add(New TornadoBaselineMarkerDefinition(Me))
        Return l_MarkerCollection
    End Function

    Public Overrides ReadOnly Property GraphType As GraphType
        Get
            Return GraphType.TornadoGraph
        End Get
    End Property

    Default Public Overrides ReadOnly Property SupportsCurveType(p_CurveType As CurveType) As Boolean
        Get
            Return p_CurveType = Graphing.CurveType.TornadoCurve
        End Get
    End Property

    Public Overrides Property GlobalDataSource As DataSource
        Get
            Return m_TornadoDataSource
        End Get
        Set(Value As DataSource)
            ' Assigning Nothing is ignored and keeps the current source. A source of another type
            ' throws, and re-assigning the same instance does not trigger recalculation.
            If Value IsNot Nothing Then
                If TypeOf Value Is TornadoDataSource = False Then Throw New ArgumentException("GlobalDataSource")
                If Value IsNot m_TornadoDataSource Then
                    m_TornadoDataSource = DirectCast(Value, TornadoDataSource)
                    ' Calculation dirt makes the curve recount and rebuild its bars from the new
                    ' source.
                    AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
                End If
            End If
        End Set
    End Property

    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing no reader applies the hard defaults: bar values shown and 16 bars.
        InitializeStandardProperties(Nothing)
    End Sub

    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)
        MyBase.InitializeStandardProperties(gr)
        ' Defaults are set before reading, so a missing section or an older stream leaves them in
        ' place.
        m_DisplayBarValues = True
        m_MaximumNumberOfBarsToDisplay = 16
        If gr Is Nothing Then Exit Sub
        If gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) = False Then Exit Sub
        m_DisplayBarValues = gr.ReadBoolean
        ' Streams older than version 1003 carry no bar cap, so it stays at 16.
        If gr.Version >= 1003 Then m_MaximumNumberOfBarsToDisplay = gr.ReadByte
    End Sub

    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)
        ' The offset is recorded first so the reader can seek here. The Boolean-then-byte order
        ' must match InitializeStandardProperties.
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        gw.Write(m_DisplayBarValues)
        ' The setter's 2 to 16 range keeps this conversion to a byte within bounds.
        gw.Write(CByte(m_MaximumNumberOfBarsToDisplay))
    End Sub

    Public Property DisplayBarValues As Boolean
        Get
            Return m_DisplayBarValues
        End Get
        Set(Value As Boolean)
            If Value <> m_DisplayBarValues Then
                m_DisplayBarValues = Value
                ' Only layout is dirtied, because showing values does not change the bar count.
                ' Changing the cap below does change it, so that marks calculation.
                AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property MaximumNumberOfBarsToDisplay As Integer
        Get
            Return m_MaximumNumberOfBarsToDisplay
        End Get
        Set(Value As Integer)
            ' For example, 17 or 1 throws; 2 and 16 are accepted.
            If Value < 2 Or Value > 16 Then Throw New ArgumentOutOfRangeException("MaximumNumberOfBarsToDisplay")
            If m_MaximumNumberOfBarsToDisplay <> Value Then
                m_MaximumNumberOfBarsToDisplay = Value
                AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Friend Overrides Sub ConstructOptionsDialog(p_Dialog As Dialog.OptionsDialog)
        ' The tornado tab is added before the base class adds its own tabs.
        p_Dialog.AddDialogTab(GetString("OptionsDialog_TabName_Tornado"), New TornadoOptionsControl(Me))
        MyBase.ConstructOptionsDialog(p_Dialog)
    End Sub

    Friend Overrides Sub ConstructOptionsDialogCurvesTab(theDialog As OptionsDialog)
        ' do nothing; not needed for Tornado
    End Sub

    Friend Overrides Sub ConstructOptionsDialogMarkersTab(ByVal theDialog As OptionsDialog)
        ' The markers tab is offered only for one curve with a two-sided source. For one-sided
        ' tornados, TornadoCurve.Calculate forces the baseline to 0.
        If Curves.Count <> 1 Then Exit Sub
        If Curves(0).DataSource Is Nothing Then Exit Sub
        If DirectCast(Curves(0).DataSource, TornadoDataSource).OneSidedTornado Then Exit Sub
        MyBase.ConstructOptionsDialogMarkersTab(theDialog)
    End Sub

    Protected Overrides Sub ConstructContextMenu_FormattingSection(ByVal parentMenu As ContextMenuItem)
        MyBase.ConstructContextMenu_FormattingSection(parentMenu)
        ' Restore is offered only when at least one bar is suppressed.
        If HasSuppressedBars() Then
            parentMenu.AddMenuItem(Me, "RestoreTornadoBars", New ContextMenuCommand(AddressOf Command_RestoreTornadoBars))
        End If
    End Sub

    Protected Overrides Sub ConstructContextMenu_DisplaySubMenu(ByVal parentMenu As ContextMenuItem)
        ' The check state mirrors m_DisplayBarValues, and a divider separates this item from the
        ' base display items.
        parentMenu.AddMenuItem(Me, "Display_BarValues", New ContextMenuCommand(AddressOf Command_Display_BarValues), m_DisplayBarValues)
        parentMenu.AddDivider(Me)
        MyBase.ConstructContextMenu_DisplaySubMenu(parentMenu)
    End Sub

    Private Sub Command_Display_BarValues(ByVal sourceMenuItem As ContextMenuItem)
        ' Flips the state the menu showed, which was built from m_DisplayBarValues.
        DisplayBarValues = Not sourceMenuItem.Checked
    End Sub

    Private Sub Command_RestoreTornadoBars(ByVal sourceMenuItem As ContextMenuItem)
        RestoreAllTornadoBars()
    End Sub

End Class 'Of TornadoBaseGraph


Public Class TornadoLegend
    Inherits StandardLegend
    Friend Sub New(ByVal p_Graph As TornadoBaseGraph, ByVal gr As GraphReader)
        MyBase.New(p_Graph, Nothing, Nothing, gr)
        ' The parameter accepts any TornadoBaseGraph, but only a TornadoGraph is allowed. The
        ' legend starts hidden.
        If TypeOf (p_Graph) Is TornadoGraph = False Then Throw New InvalidOperationException("Wrong graph type.")
        Visible = False
    End Sub

    'Displays a correct Standard Legend if the
    'tornado is shaded
    Friend Overrides Sub Calculate()
        With DirectCast(Graph, TornadoGraph)
            ' When input shading is allowed, the base items are replaced by exactly two entries
            ' for Curves(0); the True and False arguments tell the high entry from the low one.
            If .InputShadingAllowed = True Then
                ClearItems()
                'Input High Item
                AddOneItem(New StandardLegendItem(Me, Graph.Curves(0), Graph.GetString("TornadoLegend_InputHigh"), True))

                'Input Low item
                AddOneItem(New StandardLegendItem(Me, Graph.Curves(0), Graph.GetString("TornadoLegend_InputLow"), False))
            Else
                ' Without shading, the standard legend calculation is used unchanged.
                MyBase.Calculate()
            End If
        End With
    End Sub
End Class 'TornadoLegend
