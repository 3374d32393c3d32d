' Defines a box-and-whisker summary graph that plugs into the Graph base class by overriding its
' factory and serialization hooks. It creates a summary domain X axis and a numeric Range Y axis.
' It builds a curve collection that, for a graph not read from a stream, is seeded with one
' box-whisker curve, and a legend with a statistics panel and an outliers panel. Five display
' settings are reset in InitializeStandardProperties, overwritten from the reader's
' derived-properties section when that section is found, and written back in the same order by
' SerializeStandardProperties. Setters mark the graph dirty only on a real change, and the global
' data source accepts only SummaryDataSource instances.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Runtime.InteropServices
Imports Galvator.DT.Graphing.Dialog

''' <summary>
''' Box-and-whisker summary graph. It is valid only for GraphUsage.Normal and holds a single curve
''' of type SummaryBoxWhiskerCurve.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class SummaryBoxWhiskerGraph
    Inherits Graph
    ''' <summary>
    ''' Fixed identifier handed out through the MagicNumber property for this graph type.
    ''' </summary>
    Const MAGIC_NUMBER As Integer = 746511335
#Region " Standard Members "
    ''' <summary>
    ''' Both constructors only forward to Graph; all summary-specific setup lives in the overridden
    ''' hooks below.
    ''' </summary>
    Public Sub New(p_GraphUsage As GraphUsage, p_DeserializationString As String, p_AppContext As Core.ProductContext)
        MyBase.new(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub
    Public Sub New(p_GraphUsage As GraphUsage, p_Language As LanguageID, p_DeserializationString As String)
        MyBase.new(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub
    ''' <summary>
    ''' Only GraphUsage.Normal is accepted; every other usage returns False.
    ''' </summary>
    Friend Overrides Function GraphUsageIsCompatible(p_GraphUsage As GraphUsage) As Boolean
        Select Case p_GraphUsage
            Case GraphUsage.Normal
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

    ''' <summary>
    ''' X gets a SummaryDomainAxis, which lays out simulations and outputs as integer slots, and Y
    ''' gets a numeric Range axis; any other position yields Nothing.
    ''' </summary>
    Friend Overrides Function CreateAxis(p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis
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
        Dim theCollection As New CurveCollection(Me, 1, True, gr)
        ' Only a graph created without a reader is seeded with the single SummaryBoxWhiskerCurve;
        ' when gr is supplied this method adds no curve.
        If gr Is Nothing Then
            theCollection.AddInternal(True, CurveType.SummaryBoxWhiskerCurve, CurveClassification.NotSpecified, Nothing, "", -1)
        End If
        Return theCollection
    End Function
    ''' <summary>
    ''' This graph has no delimiters, and Nothing is returned rather than an empty collection.
    ''' </summary>
    Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
        Return Nothing
    End Function
    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
        ' VB Collection keyed by each view's InternalName, so two views sharing an InternalName
        ' would make Add throw.
        Dim theInfoPanelViews As New Collection
        Dim theView As InfoPanelView

        ' The stats panel is created with index 0 and the outliers panel with index 1, and they
        ' are added in that order.
        theView = New SummaryBoxWhiskerStatsInfoPanelView(Me, 0)
        theInfoPanelViews.Add(theView, theView.InternalName)

        theView = New SummaryBoxWhiskerOutliersInfoPanelView(Me, 1)
        theInfoPanelViews.Add(theView, theView.InternalName)

        Return New BoxWhiskerLegend(Me,
         ConstructDefaultLegendStatisticCollection(),
         theInfoPanelViews, gr)
    End Function
    ''' <summary>
    ''' Default legend statistics hold a single mean confidence-interval entry built with 0.9 and
    ''' keyed "MeanCI".
    ''' </summary>
    Friend Overrides Function ConstructDefaultLegendStatisticCollection() As SelectableStatCollection
        Dim theStatList As New SelectableStatCollection(Me)
        theStatList.Add(New DistributionMeanConfIntervalStatistic(0.9), False, "MeanCI")
        Return theStatList
    End Function
    Public Overrides ReadOnly Property GraphType() As GraphType
        Get
            Return GraphType.SummaryBoxWhiskerGraph
        End Get
    End Property
    ''' <summary>
    ''' Only SummaryBoxWhiskerCurve is supported, matching the single curve seeded in
    ''' CreateCurveCollection.
    ''' </summary>
    Default Public Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
        Get
            Select Case p_CurveType
                Case CurveType.SummaryBoxWhiskerCurve
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Base defaults come first, then passing Nothing resets the five box-whisker settings without
    ''' reading any stream.
    ''' </summary>
    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        InitializeStandardProperties(Nothing)
    End Sub
    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)
        MyBase.InitializeStandardProperties(gr)
        ' Defaults are assigned before any read so they survive when there is no reader, when the
        ' derived-properties offset is absent, or when an older stream lacks a field.
        m_CenterlineStatistic = SummaryCenterlineStatistic.Mean
        m_BoxRange = SummaryPercentileRange.P25P75
        m_WhiskerRange = SummaryPercentileRange.P5P95
        m_DisplayCenterlineValues = False
        m_DisplayOutliers = True
        If gr Is Nothing Then
            Return
        End If
        ' Field order and widths must match SerializeStandardProperties exactly: three bytes for
        ' the enums, then two Booleans.
        If gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) Then
            m_CenterlineStatistic = CType(gr.ReadByte(), SummaryCenterlineStatistic)
            m_BoxRange = CType(gr.ReadByte(), SummaryPercentileRange)
            m_WhiskerRange = CType(gr.ReadByte(), SummaryPercentileRange)
            m_DisplayCenterlineValues = gr.ReadBoolean()
            ' Streams below version 1019 carry no outliers flag, so DisplayOutliers keeps its
            ' default of True.
            If gr.Version >= 1019 Then m_DisplayOutliers = gr.ReadBoolean()
        End If
    End Sub

    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)
        ' Records the current position under DerivedGraphStandardProperties so
        ' InitializeStandardProperties can seek straight to this block when reading.
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        ' Enums are stored as single bytes, so their underlying values must stay within 0–255 for
        ' CByte to succeed.
        gw.Write(CByte(m_CenterlineStatistic))
        gw.Write(CByte(m_BoxRange))
        gw.Write(CByte(m_WhiskerRange))
        gw.Write(m_DisplayCenterlineValues)
        gw.Write(m_DisplayOutliers)
    End Sub
#End Region

#Region " Public Properties "
    Private m_CenterlineStatistic As SummaryCenterlineStatistic
    Public Property CenterlineStatistic As SummaryCenterlineStatistic
        Get
            Return m_CenterlineStatistic
        End Get
        Set(value As SummaryCenterlineStatistic)
            ' Undefined enum values are rejected with ArgumentException before anything changes.
            ' An unchanged value returns without dirtying the graph, and a real change dirties the
            ' calculation.
            If Not [Enum].IsDefined(GetType(SummaryCenterlineStatistic), value) Then Throw New ArgumentException("CenterlineStatistic")
            If value = m_CenterlineStatistic Then Return
            m_CenterlineStatistic = value
            AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Private m_BoxRange As SummaryPercentileRange
    Public Property BoxRange As SummaryPercentileRange
        Get
            Return m_BoxRange
        End Get
        Set(value As SummaryPercentileRange)
            ' Same validation and dirtying pattern as CenterlineStatistic.
            If Not [Enum].IsDefined(GetType(SummaryPercentileRange), value) Then Throw New ArgumentException("BoxRange")
            If value = m_BoxRange Then Return
            m_BoxRange = value
            AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Private m_WhiskerRange As SummaryPercentileRange
    Public Property WhiskerRange As SummaryPercentileRange
        Get
            Return m_WhiskerRange
        End Get
        Set(value As SummaryPercentileRange)
            If Not [Enum].IsDefined(GetType(SummaryPercentileRange), value) Then Throw New ArgumentException("WhiskerRange")
            If value = m_WhiskerRange Then Return
            m_WhiskerRange = value
            AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Private m_DisplayCenterlineValues As Boolean
    Public Property DisplayCenterlineValues As Boolean
        Get
            Return m_DisplayCenterlineValues
        End Get
        Set(value As Boolean)
            If value = m_DisplayCenterlineValues Then Return
            m_DisplayCenterlineValues = value
            ' Only the layout is dirtied here, while the other settings dirty the calculation.
            AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property

    Private m_DisplayOutliers As Boolean
    ''' <summary>
    ''' Hidden from COM clients even though the class exposes an AutoDual interface.
    ''' </summary>
    <ComVisible(False)>
    Public Property DisplayOutliers As Boolean
        Get
            Return m_DisplayOutliers
        End Get
        Set(value As Boolean)
            If value = m_DisplayOutliers Then Return
            m_DisplayOutliers = value
            AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Private m_SummaryDataSource As SummaryDataSource
    Public Overrides Property GlobalDataSource As DataSource
        Get
            Return m_SummaryDataSource
        End Get
        Set(value As DataSource)
            ' Nothing is ignored silently, so this setter cannot clear the source. A non-summary
            ' source throws, and reassigning the same instance does nothing.
            If value Is Nothing Then Return
            If Not TypeOf value Is SummaryDataSource Then Throw New ArgumentException("GlobalDataSource")
            If value Is m_SummaryDataSource Then Return
            m_SummaryDataSource = DirectCast(value, SummaryDataSource)
            ' A new source dirties both the calculation and the curve collection shown in the info
            ' panels.
            AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveCollectionChange)
        End Set
    End Property

    Friend Overrides Sub ConstructOptionsDialog(theDialog As OptionsDialog)
        ' The box-whisker tab is added before the base tabs are appended.
        theDialog.AddDialogTab(GetString("OptionsDialog_TabName_BoxWhisker"),
            New BoxWhiskerOptionsControl(Me))
        MyBase.ConstructOptionsDialog(theDialog)
    End Sub
    ''' <summary>
    ''' Overridden with no body, so the base curves tab is not built for this graph.
    ''' </summary>
    Friend Overrides Sub ConstructOptionsDialogCurvesTab(theDialog As OptionsDialog)
        'do nothing
    End Sub
    Protected Overrides Sub ConstructContextMenu_DisplaySubMenu(parentMenu As ContextMenuItem)
        ' The item's checked state mirrors the current field, and its handler sets the inverse of
        ' that state.
        parentMenu.AddMenuItem(Me, "Display_CenterlineValues",
            New ContextMenuCommand(AddressOf Command_Display_MidpointValues), m_DisplayCenterlineValues)
        ' The outliers toggle is offered only when a data source is set and reports
        ' SupportAdditionalStatistics; the DirectCast relies on the setter storing only
        ' SummaryDataSource.
        If Me.GlobalDataSource IsNot Nothing AndAlso DirectCast(Me.GlobalDataSource, SummaryDataSource).SupportAdditionalStatistics Then
            parentMenu.AddMenuItem(Me, "Display_Outliers",
                New ContextMenuCommand(AddressOf Command_Display_Outliers), m_DisplayOutliers)
        End If
        parentMenu.AddDivider(Me)
        MyBase.ConstructContextMenu_DisplaySubMenu(parentMenu)
    End Sub

    Private Sub Command_Display_MidpointValues(sourceMenuItem As ContextMenuItem)
        ' Assigns through the property rather than the field, so the unchanged check and dirty
        ' marking still apply.
        Me.DisplayCenterlineValues = Not sourceMenuItem.Checked
    End Sub
    Private Sub Command_Display_Outliers(sourceMenuItem As ContextMenuItem)
        Me.DisplayOutliers = Not sourceMenuItem.Checked
    End Sub
#End Region
End Class
