' Turns the base Graph into a distribution graph. It supplies the axes, curves, delimiters,
' legend, markers and histogram options that the base class asks for through its Create/Construct
' overrides. It reads and writes its display settings in a versioned binary form. On each
' calculation it resolves the user's display format, which may be Automatic, into a concrete one
' from what the curves support. The user's choice lives in m_DistributionDisplayFormat and the
' result in m_ResolvedDistributionDisplayFormat, which the secondary-axis logic and the histogram
' calculation read afterwards. The context-menu commands and property setters change the settings
' and record Calculation dirt so a recalculation follows.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Runtime.InteropServices
Imports VB = Microsoft.VisualBasic

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class DistributionGraph
Inherits Graph

''' <summary>
''' Value handed to the base class through the MagicNumber override below.
''' </summary>
Const MAGIC_NUMBER As Integer = 254455212
''' <summary>
''' Passed as the capacity argument when the curve collection is built in CreateCurveCollection.
''' </summary>
Public Const MAX_NUM_CURVES As Integer = 10
Private m_HistogramOptions As HistogramOptions
''' <summary>
''' The format the user picked; it may be Automatic, and CalculateGraph_DerivedClass resets it to
''' Automatic when some curve cannot show it.
''' </summary>
Private m_DistributionDisplayFormat As DistributionDisplayFormat
''' <summary>
''' Preferred format tried first when the user format is Automatic; Automatic here means no
''' preference, and the resolver then skips straight to the curves' own desired formats.
''' </summary>
Private m_AutomaticDistributionDisplayFormat As DistributionDisplayFormat
Private m_SecondaryAxisDisplay As DistributionSecondaryAxisDisplay
''' <summary>
''' When True, CalculateGraph_DerivedClass shows the primary Y axis only for the two cumulative
''' formats.
''' </summary>
Private m_SuppressNonCumulativeYAxis As Boolean
''' <summary>
''' Written only by CalculateGraph_DerivedClass; until the first calculation it holds the enum's
''' default value.
''' </summary>
Private m_ResolvedDistributionDisplayFormat As DistributionDisplayFormat

Public Sub New(p_GraphUsage As GraphUsage, p_DeserializationString As String, p_AppContext As Core.ProductContext)
  MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
End Sub
Public Sub New(p_GraphUsage As GraphUsage, p_Language As LanguageID, p_DeserializationString As String)
  MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
End Sub
''' <summary>
''' Only Normal and FitComparison usages are accepted; every other usage returns False.
''' </summary>
Friend Overrides Function GraphUsageIsCompatible(p_GraphUsage As GraphUsage) As Boolean
  Select Case p_GraphUsage
    Case GraphUsage.Normal
      Return True
    Case GraphUsage.FitComparison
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
Friend Overrides Function CreateNumberFormatter(gr As GraphReader) As GraphNumberFormatter
  ' Three NumberFormat objects are built from localized labels for statistics with units, without
  ' units and dates, with Nothing passed in the second position.
  Return New GraphNumberFormatter(New NumberFormat(True, GetString("DistributionGraph_NumberFormatLabel_StatisticsWithUnits"), False), Nothing, New NumberFormat(True, GetString("DistributionGraph_NumberFormatLabel_StatisticsWithoutUnits"), False), New NumberFormat(False, GetString("DistributionGraph_NumberFormatLabel_StatisticsDates"), True), gr)
End Function
Friend Overrides Function CreateAxis(p_AxisPosition As AxisPosition, gr As GraphReader) As GraphAxis
  ' X becomes a numeric domain axis, Y a probability range axis and the secondary Y axis a
  ' distribution-specific axis; any other position yields Nothing.
  Select Case p_AxisPosition
    Case AxisPosition.XAxis
      Return New NumericAxis(Me, AxisType.Domain, AxisPosition.XAxis, True, True, gr)
    Case AxisPosition.YAxis
      Return New ProbabilityAxis(Me, AxisType.Range, AxisPosition.YAxis, gr)
    Case AxisPosition.SecondaryYAxis
      Return New SecondaryDistributionGraphAxis(Me)
    Case Else
      Return Nothing
  End Select
End Function
Friend Overrides Function CreateCurveCollection(gr As GraphReader) As CurveCollection
  Return New CurveCollection(Me, MAX_NUM_CURVES, False, gr)
End Function
Friend Overrides Function CreateDelimiters(gr As GraphReader) As DelimiterCollection
  Return New DistributionDelimiterCollection(Me, gr)
End Function
''' <summary>
''' The two info panel views get indexes 0 and 1 and are keyed by InternalName; VB.Collection.Add
''' throws if two views share a key.
''' </summary>
Friend Overrides Function CreateLegend(gr As GraphReader) As Legend
  Dim l_CollectionOfInfoPanels As VB.Collection = New VB.Collection
  Dim l_View As InfoPanelView = New DistributionStatsInfoPanelView(Me, 0)
  l_CollectionOfInfoPanels.Add(l_View, l_View.InternalName)
  l_View = New DistributionDataInfoPanelView(Me, 1)
  l_CollectionOfInfoPanels.Add(l_View, l_View.InternalName)
  Return New StandardLegend(Me, ConstructDefaultLegendStatisticCollection, l_CollectionOfInfoPanels, gr, True)
End Function
''' <summary>
''' Fourteen entries, each a statistic, a Boolean flag and a short key; only Min, Max, Mean, SD and
''' Cnt carry True. The keys P1–P4 stand for the 0.1, 0.25, 0.75 and 0.9 percentiles.
''' </summary>
Friend Overrides Function ConstructDefaultLegendStatisticCollection() As SelectableStatCollection
  Return New SelectableStatCollection(Me) From {
    {New DistributionSummaryStatistic(Graphing.DistributionSummaryStatisticType.Minimum), True, "Min"},
    {New DistributionSummaryStatistic(Graphing.DistributionSummaryStatisticType.Maximum), True, "Max"},
    {New DistributionSummaryStatistic(Graphing.DistributionSummaryStatisticType.Mean), True, "Mean"},
    {New DistributionMeanConfIntervalStatistic(0.9), False, "MeanCI"},
    {New DistributionSummaryStatistic(Graphing.DistributionSummaryStatisticType.Mode), False, "Mode"},
    {New DistributionSummaryStatistic(Graphing.DistributionSummaryStatisticType.Median), False, "Med"},
    {New DistributionSummaryStatistic(Graphing.DistributionSummaryStatisticType.StdDeviation), True, "SD"},
    {New DistributionSummaryStatistic(Graphing.DistributionSummaryStatisticType.Skewness), False, "Skew"},
    {New DistributionSummaryStatistic(Graphing.DistributionSummaryStatisticType.Kurtosis), False, "Kurt"},
    {New DistributionPercentileStatistic(0.1), False, "P1"},
    {New DistributionPercentileStatistic(0.25), False, "P2"},
    {New DistributionPercentileStatistic(0.75), False, "P3"},
    {New DistributionPercentileStatistic(0.9), False, "P4"},
    {New DistributionSampleCountStatistic(), True, "Cnt"}
    }
End Function
''' <summary>
''' Every marker starts with its flag False except the splice-point marker. The value markers X1–X4
''' start at NaN, and the percentile markers here use 0.05 and 0.95 under the keys P1 and P2, not
''' the legend's percentiles.
''' </summary>
Friend Overrides Function CreateMarkers(gr As GraphReader) As MarkerCollection
  Return New MarkerCollection(Me, gr) From {
    New DistributionSummaryStatMarkerDefinition(Me, "Min", False, Graphing.DistributionSummaryStatisticType.Minimum),
    New DistributionSummaryStatMarkerDefinition(Me, "Max", False, Graphing.DistributionSummaryStatisticType.Maximum),
    New DistributionSummaryStatMarkerDefinition(Me, "Mean", False, Graphing.DistributionSummaryStatisticType.Mean),
    New DistributionSummaryStatMarkerDefinition(Me, "Mode", False, Graphing.DistributionSummaryStatisticType.Mode),
    New DistributionSummaryStatMarkerDefinition(Me, "Med", False, Graphing.DistributionSummaryStatisticType.Median),
    New DistributionMeanDeltaMarkerDefinition(Me, "Off", False, 1),
    New DistributionPercentileMarkerDefinition(Me, "P1", False, 0.05),
    New DistributionPercentileMarkerDefinition(Me, "P2", False, 0.95),
    New DistributionValueMarkerDefinition(Me, "X1", False, "X1", Double.NaN),
    New DistributionValueMarkerDefinition(Me, "X2", False, "X2", Double.NaN),
    New DistributionValueMarkerDefinition(Me, "X3", False, "X3", Double.NaN),
    New DistributionValueMarkerDefinition(Me, "X4", False, "X4", Double.NaN),
    New DistributionSplicePointMarker(Me, "SP", True)
    }
End Function

''' <summary>
''' The reader is passed through so the histogram options restore their own stored state.
''' </summary>
Friend Overrides Sub ConstructDerivedClassSubObjects(gr As GraphReader)
  m_HistogramOptions = New HistogramOptions(Me, gr)
End Sub

''' <summary>
''' Written only when the options object exists; it is read back through the public HistogramOptions
''' property.
''' </summary>
Friend Overrides Sub SerializeDerivedClassSubObjects(gw As GraphWriter)
  If m_HistogramOptions IsNot Nothing Then
    HistogramOptions.Serialize(gw)
  End If
End Sub

Public Overrides ReadOnly Property GraphType As GraphType
  Get
    Return Graphing.GraphType.DistributionGraph
  End Get
End Property
''' <summary>
''' Default parameterized property: only distribution, fit-input and simulation-result curves are
''' accepted on this graph.
''' </summary>
Default Public Overrides ReadOnly Property SupportsCurveType(p_CurveType As CurveType) As Boolean
  Get
    Select Case p_CurveType
      Case CurveType.DistributionCurve, CurveType.FitInputCurve, CurveType.SimResultCurve
        Return True
      Case Else
        Return False
    End Select
  End Get
End Property
Public ReadOnly Property HistogramOptions As HistogramOptions
  Get
    Return m_HistogramOptions
  End Get
End Property
''' <summary>
''' The base defaults are restored first. Calling InitializeStandardProperties with Nothing then
''' assigns only the built-in defaults, because no reader is available to seek.
''' </summary>
Public Overrides Sub RestoreDefaults()
  MyBase.RestoreDefaults()
  InitializeStandardProperties(Nothing)
  If Not m_HistogramOptions Is Nothing Then
    m_HistogramOptions.RestoreDefaults()
  End If
End Sub
''' <summary>
''' Defaults are assigned before any read, so an older stream that lacks later fields keeps them.
''' For example, a version 1004 stream reads three bytes and SuppressNonCumulativeYAxis stays False.
''' </summary>
Friend Overrides Sub InitializeStandardProperties(gr As GraphReader)
  MyBase.InitializeStandardProperties(gr)
  m_DistributionDisplayFormat = DistributionDisplayFormat.Automatic
  m_SecondaryAxisDisplay = DistributionSecondaryAxisDisplay.None
  m_AutomaticDistributionDisplayFormat = DistributionDisplayFormat.Automatic
  m_SuppressNonCumulativeYAxis = False
  ' If the offset for the derived properties cannot be found, the defaults set above stay in
  ' effect.
  If Not gr Is Nothing AndAlso gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) Then
    ' The read order (format, secondary axis, automatic format, suppress flag) must match the
    ' write order in SerializeStandardProperties.
    m_DistributionDisplayFormat = CType(gr.ReadByte(), DistributionDisplayFormat)
    If gr.Version >= 1002 Then m_SecondaryAxisDisplay = CType(gr.ReadByte(), DistributionSecondaryAxisDisplay)
    If gr.Version >= 1004 Then m_AutomaticDistributionDisplayFormat = CType(gr.ReadByte(), DistributionDisplayFormat)
    If gr.Version >= 1010 Then m_SuppressNonCumulativeYAxis = gr.ReadBoolean
  End If
End Sub
Friend Overrides Sub SerializeStandardProperties(gw As GraphWriter)
  MyBase.SerializeStandardProperties(gw)
  ' Records the offset that InitializeStandardProperties later seeks to; all four fields are
  ' written regardless of version.
  gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
  gw.Write(CType(m_DistributionDisplayFormat, Byte))
  gw.Write(CType(m_SecondaryAxisDisplay, Byte))
  gw.Write(CType(m_AutomaticDistributionDisplayFormat, Byte))
  gw.Write(m_SuppressNonCumulativeYAxis)
End Sub
Public Property DistributionDisplayFormat As DistributionDisplayFormat
  Get
    Dim l_DistributionDisplayFormat As DistributionDisplayFormat
    l_DistributionDisplayFormat = m_DistributionDisplayFormat
    Return l_DistributionDisplayFormat
  End Get
  Set(value As DistributionDisplayFormat)
    ' Dirt is added only on an actual change, so setting the same value again triggers no
    ' recalculation.
    If value <> m_DistributionDisplayFormat Then
      m_DistributionDisplayFormat = value
      AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End If
  End Set
End Property
Public Property AutomaticDistributionDisplayFormat As DistributionDisplayFormat
  Get
    Return Me.m_AutomaticDistributionDisplayFormat
  End Get
  Set(value As DistributionDisplayFormat)
    If value <> Me.m_AutomaticDistributionDisplayFormat Then
      Me.m_AutomaticDistributionDisplayFormat = value
      Me.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End If
  End Set
End Property
''' <summary>
''' Valid only after CalculateGraph_DerivedClass has run, since that is the only writer of the
''' backing field.
''' </summary>
Public ReadOnly Property DistributionDisplayFormat_Resolved As DistributionDisplayFormat
  Get
    Return Me.m_ResolvedDistributionDisplayFormat
  End Get
End Property
Public Property SuppressNonCumulativeYAxis As Boolean
  Get
    Return m_SuppressNonCumulativeYAxis
  End Get
  Set(value As Boolean)
    ' Unlike the other setters, no dirt is added here, so the new value takes effect at whichever
    ' calculation next runs.
    m_SuppressNonCumulativeYAxis = value
  End Set
End Property
Public Property SecondaryAxisDisplay As DistributionSecondaryAxisDisplay
  Get
    Return m_SecondaryAxisDisplay
  End Get
  Set(value As DistributionSecondaryAxisDisplay)
    If value <> m_SecondaryAxisDisplay Then
      m_SecondaryAxisDisplay = value
      AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End If
  End Set
End Property
Friend ReadOnly Property SecondaryAxisDisplay_Resolved As DistributionSecondaryAxisDisplay
  Get
    ' The overlay applies only when the resolved format is non-cumulative. A CumulativeAscending
    ' result yields None even if the user chose an overlay.
    Select Case Me.m_ResolvedDistributionDisplayFormat
      Case DistributionDisplayFormat.DiscreteProbability, DistributionDisplayFormat.ProbabilityDensity, DistributionDisplayFormat.RelativeFrequency
        Return m_SecondaryAxisDisplay
      Case Else
        Return DistributionSecondaryAxisDisplay.None
    End Select
  End Get
End Property

''' <summary>
''' Tries candidates in order: a default when no curve has data, then the preferred automatic
''' format, then the first data curve's desired format, and finally CumulativeAscending.
''' </summary>
Protected Friend Overridable Function ResolveAutomaticDistributionDisplayFormat() As DistributionDisplayFormat
  Dim l_Curve As DistributedCurve
  Dim l_ResolvedFormat As DistributionDisplayFormat

  ' With no data curves, ProbabilityDensity is chosen if every curve allows it, otherwise
  ' RelativeFrequency.
  If Me.Curves.CountWithDataSource = 0 Then
    If Me.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.ProbabilityDensity) Then
      Return DistributionDisplayFormat.ProbabilityDensity
    Else
      Return DistributionDisplayFormat.RelativeFrequency
    End If
  End If

  Dim problem As Boolean = False
  Dim i As Integer
  If Me.m_AutomaticDistributionDisplayFormat <> DistributionDisplayFormat.Automatic Then
    ' Every curve with a data source must support the preferred format; validity of the data
    ' source is not checked in this loop. For example, if the preferred format is
    ' RelativeFrequency and curve 2 cannot show it, resolution falls through to the desired-format
    ' step.
    For i = 0 To Me.Curves.Count - 1

      l_Curve = CType(Me.Curves.Item(i), DistributedCurve)
      If l_Curve.DataSource IsNot Nothing Then
        If Not l_Curve.SupportsDistributionDisplayFormat(Me.m_AutomaticDistributionDisplayFormat) Then
          problem = True

          Exit For
        End If
      End If

    Next
    If Not problem Then
      Return Me.m_AutomaticDistributionDisplayFormat
    End If
  End If

  ' The desired format of the first curve with a data source becomes the candidate.
  l_Curve = CType(Me.Curves.FirstCurveWithDataSource, DistributedCurve)
  l_ResolvedFormat = l_Curve.DesiredDistributionDisplayFormat

  problem = False
  ' The check starts at index 1 and skips curves whose data source is missing or invalid; the
  ' first unsupporting curve ends it.
  For i = 1 To Me.Curves.Count - 1

    l_Curve = CType(Me.Curves.Item(i), DistributedCurve)
    If l_Curve.DataSource IsNot Nothing Then
      If l_Curve.DataSource.IsValid Then
        If Not l_Curve.SupportsDistributionDisplayFormat(l_ResolvedFormat) Then
          problem = True
          Exit For
        End If
      End If
    End If

  Next
  If Not problem Then
    Return l_ResolvedFormat
  End If

  Return DistributionDisplayFormat.CumulativeAscending
End Function
''' <summary>
''' Checks every curve, including those without data; an empty collection allows any format.
''' </summary>
Public Overridable Function DistributionDisplayFormatIsAllowed(distDisplayFormat As DistributionDisplayFormat) As Boolean
  For Each l_Curve As DistributedCurve In Me.Curves
    If Not l_Curve.SupportsDistributionDisplayFormat(distDisplayFormat) Then Return False
  Next

  Return True
End Function
Protected Overrides Sub CalculateGraph_DerivedClass()
  ' The previous result is kept so a change of resolved format can be detected below.
  Dim l_LastDistributionDisplayFormat As DistributionDisplayFormat = m_ResolvedDistributionDisplayFormat
  ' Going through the property adds Calculation dirt when the disallowed choice is reset to
  ' Automatic.
  If Not Me.DistributionDisplayFormatIsAllowed(Me.m_DistributionDisplayFormat) Then Me.DistributionDisplayFormat = DistributionDisplayFormat.Automatic
  m_ResolvedDistributionDisplayFormat = m_DistributionDisplayFormat
  If m_ResolvedDistributionDisplayFormat = DistributionDisplayFormat.Automatic Then m_ResolvedDistributionDisplayFormat = Me.ResolveAutomaticDistributionDisplayFormat()

  ' A manual Y scale is switched to automatic only when the resolved format actually changed from
  ' a concrete earlier one. For example, going from RelativeFrequency to CumulativeAscending
  ' switches it; a first resolution from Automatic does not.
  If Me.YAxis.ScalingIsAutomatic = False Then
    If l_LastDistributionDisplayFormat <> DistributionDisplayFormat.Automatic Then
      If l_LastDistributionDisplayFormat <> m_ResolvedDistributionDisplayFormat Then
        Me.YAxis.ScalingIsAutomatic = True
      End If
    End If
  End If
  ' On a logarithmic X axis, a manual histogram minimum or maximum of zero or less sends both
  ' histogram bounds back to automatic.
  If (XAxis.LogScale = True) AndAlso ((HistogramOptions.MinimumIsAutomatic = False AndAlso HistogramOptions.Minimum <= 0) = True OrElse (HistogramOptions.MaximumIsAutomatic = False AndAlso HistogramOptions.Maximum <= 0) = True) Then
      HistogramOptions.MinimumIsAutomatic = True
      HistogramOptions.MaximumIsAutomatic = True
  End If

  ' The resolved overlay is converted with CBool, so any nonzero enum value counts as True, then
  ' combined with YAxis(True) using a non-short-circuit And.
  Me.SecondaryYAxis(True) = CBool(Me.SecondaryAxisDisplay_Resolved) And Me.YAxis(True)

  ' The histogram is computed only after the format is resolved, because it takes the resolved
  ' format as input.
  m_HistogramOptions.CalculatePrimaryHistogram(m_ResolvedDistributionDisplayFormat)
  ' With suppression on, YAxis(False) is True only for CumulativeAscending or
  ' CumulativeDescending.
  If m_SuppressNonCumulativeYAxis Then Me.YAxis(False) = CBool(m_ResolvedDistributionDisplayFormat = DistributionDisplayFormat.CumulativeAscending Or m_ResolvedDistributionDisplayFormat = DistributionDisplayFormat.CumulativeDescending)
End Sub
Protected Overrides Sub ConstructContextMenu_FormattingSection(parentMenu As ContextMenuItem)
  MyBase.ConstructContextMenu_FormattingSection(parentMenu)

  Dim l_DistSubMenu As ContextMenuItem
  l_DistSubMenu = parentMenu.AddMenu(Me, "DistributionDisplayFormat", True)
  AddDisplayFormatSubItem(l_DistSubMenu, "DistributionDisplayFormat_Automatic", DistributionDisplayFormat.Automatic)
  l_DistSubMenu.AddDivider(Me)
  AddDisplayFormatSubItem(l_DistSubMenu, "DistributionDisplayFormat_ProbabilityDensity", DistributionDisplayFormat.ProbabilityDensity)
  AddDisplayFormatSubItem(l_DistSubMenu, "DistributionDisplayFormat_RelativeFrequency", DistributionDisplayFormat.RelativeFrequency)
  AddDisplayFormatSubItem(l_DistSubMenu, "DistributionDisplayFormat_DiscreteProbability", DistributionDisplayFormat.DiscreteProbability)
  AddDisplayFormatSubItem(l_DistSubMenu, "DistributionDisplayFormat_CumulativeAscending", DistributionDisplayFormat.CumulativeAscending)
  AddDisplayFormatSubItem(l_DistSubMenu, "DistributionDisplayFormat_CumulativeDescending", DistributionDisplayFormat.CumulativeDescending)
  l_DistSubMenu.AddDivider(Me)
  ' The overlay submenu's flag depends on the user's chosen format, not the resolved one, so an
  ' Automatic choice that resolves to a cumulative format still passes True.
  l_DistSubMenu = l_DistSubMenu.AddMenu(Me, "CumulativeOverlay", (m_DistributionDisplayFormat <> DistributionDisplayFormat.CumulativeAscending) And (m_DistributionDisplayFormat <> DistributionDisplayFormat.CumulativeDescending))
  AddSecondaryAxisSubItem(l_DistSubMenu, "CumulativeOverlay_Ascending", DistributionSecondaryAxisDisplay.CumulativeAscending)
  AddSecondaryAxisSubItem(l_DistSubMenu, "CumulativeOverlay_Descending", DistributionSecondaryAxisDisplay.CumulativeDescending)
  AddSecondaryAxisSubItem(l_DistSubMenu, "CumulativeOverlay_None", DistributionSecondaryAxisDisplay.None)
End Sub
Private Function AddDisplayFormatSubItem(parentMenu As ContextMenuItem, itemInternalName As String, whichFormat As DistributionDisplayFormat) As ContextMenuItem
  ' The two Boolean arguments are whether this item matches the current user format and whether
  ' every curve allows it. The format itself is stored as the associated object, which
  ' Command_ChangeDisplayFormat reads back.
  Return parentMenu.AddMenuItem(Me, itemInternalName, New ContextMenuCommand(AddressOf Command_ChangeDisplayFormat), (m_DistributionDisplayFormat = whichFormat), DistributionDisplayFormatIsAllowed(whichFormat), whichFormat)
End Function
Private Function AddSecondaryAxisSubItem(p_ParentMenu As ContextMenuItem, p_ItemInternalName As String, p_DisplayOverlay As DistributionSecondaryAxisDisplay) As ContextMenuItem
  ' Overlay items are always passed True for the second flag; only the match with the current
  ' overlay varies.
  Return p_ParentMenu.AddMenuItem(Me, p_ItemInternalName, New ContextMenuCommand(AddressOf Command_ChangeSecondaryAxisOverlay), (m_SecondaryAxisDisplay = p_DisplayOverlay), True, p_DisplayOverlay)
End Function
Private Sub Command_ChangeDisplayFormat(sourceMenuItem As ContextMenuItem)
  ' The associated object is converted to Byte before the enum cast, mirroring how the format was
  ' stored in AddDisplayFormatSubItem.
  Dim l_DisplayFormat As DistributionDisplayFormat = CType(CByte(sourceMenuItem.AssociatedObject), DistributionDisplayFormat)
  ' Assigning through the property adds dirt only when the format actually changes.
  Me.DistributionDisplayFormat = l_DisplayFormat
End Sub
Private Sub Command_ChangeSecondaryAxisOverlay(sourceMenuItem As ContextMenuItem)
  SecondaryAxisDisplay = CType(sourceMenuItem.AssociatedObject, DistributionSecondaryAxisDisplay)
End Sub
Friend Overrides Sub ConstructOptionsDialog(theDialog As Dialog.OptionsDialog)
  ' The Distribution tab is added before the base class adds its own tabs.
  theDialog.AddDialogTab(GetString("OptionsDialog_TabName_Distribution"), New Dialog.DistributionOptionsControl(Me))
  MyBase.ConstructOptionsDialog(theDialog)
End Sub
End Class
