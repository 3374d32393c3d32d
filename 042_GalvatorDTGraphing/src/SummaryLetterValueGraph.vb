' Defines the graph type for letter-value summaries. It accepts only normal usage and the
' letter-value curve type, and it builds a domain X axis, a numeric range Y axis, a collection
' with one letter-value curve, and a legend with statistics and outlier panels. Its data must come
' from a SummaryLetterValueDataSource, and replacing that source marks calculation dirty. Its one
' graph-specific setting, DisplayCenterlineLabel, is persisted after the base properties, offered
' in the display context menu, and marks layout dirty so the drawing rebuilds its center labels.
Imports Galvator.DT
Imports Galvator.DT.Graphing.Dialog
Imports System.Runtime.InteropServices

<ComVisible(False)> _
Public Class SummaryLetterValueGraph
    Inherits Graph
    Private Const MAGIC_NUMBER As Integer = 758945225
    Private m_SummaryLetterValueDataSource As SummaryLetterValueDataSource
    Private m_DisplayCenterlineLabel As Boolean

    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, ByVal p_AppContext As Galvator.DT.Core.ProductContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub

    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub

    Friend Overrides Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean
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
    ''' Any other axis position gets no axis.
    ''' </summary>
    Friend Overrides Function CreateAxis(ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis
        Select Case p_AxisPosition
            Case AxisPosition.XAxis
                Return New SummaryLetterValueDomainAxis(Me, gr)
            Case AxisPosition.YAxis
                Return New NumericAxis(Me, AxisType.Range, AxisPosition.YAxis, True, True, gr)
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Only a new collection gets the single letter-value curve here; when a GraphReader is given,
    ''' no curve is added, so the curves must come from the reader.
    ''' </summary>
    Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
        Dim ccoll As CurveCollection

        ccoll = New CurveCollection(Me, 1, True, gr)
        If gr Is Nothing Then
            ccoll.AddInternal(True, CurveType.SummaryLetterValueCurve, CurveClassification.NotSpecified, Nothing, "", -1)
        End If

        Return ccoll
    End Function

    Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
        Return Nothing
    End Function

    ''' <summary>
    ''' Two info panel views, statistics at index 0 and outliers at index 1, are keyed by their
    ''' internal names.
    ''' </summary>
    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend
        Dim Views As New Collection
        Dim theView As InfoPanelView = Nothing

        theView = New SummaryLetterValueStatsInfoPanelView(Me, 0)
        Views.Add(theView, theView.InternalName)

        theView = New SummaryLetterValueOutliersInfoPanelView(Me, 1)
        Views.Add(theView, theView.InternalName)

        Return New LetterValueLegend(Me, ConstructDefaultLegendStatisticCollection(), Views, gr)
    End Function

    Friend Overrides Function ConstructDefaultLegendStatisticCollection() As SelectableStatCollection
        Dim theCollection As New SelectableStatCollection(Me)

        ' The default legend holds one statistic, the mean with a 90% confidence interval.
        Dim confLevel As Double = 0.90
        theCollection.Add(New DistributionMeanConfIntervalStatistic(confLevel), False, "MeanCI")

        Return theCollection
    End Function

    Public Overrides ReadOnly Property GraphType() As GraphType
        Get
            Return Graphing.GraphType.SummaryLetterValueGraph
        End Get

    End Property

    Default Public Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
        Get
            Return (p_CurveType = CurveType.SummaryLetterValueCurve)
        End Get
    End Property

    ''' <summary>
    ''' Setting Nothing is ignored and keeps the current source, any other type throws, and
    ''' assigning the same instance again adds no dirt.
    ''' </summary>
    Public Overrides Property GlobalDataSource() As DataSource
        Get
            Return m_SummaryLetterValueDataSource
        End Get
        Set(ByVal value As DataSource)
            If value IsNot Nothing Then
                If Not TypeOf value Is SummaryLetterValueDataSource Then
                    Throw New ArgumentException("GlobalDataSource")
                End If
                If value IsNot m_SummaryLetterValueDataSource Then
                    ' The DataSource narrows implicitly to the field's type, which the TypeOf
                    ' check above guarantees will succeed.
                    m_SummaryLetterValueDataSource = value
                    Me.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveCollectionChange)
                End If
            End If
        End Set
    End Property

    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing Nothing resets DisplayCenterlineLabel to False without reading stored values.
        InitializeStandardProperties(Nothing)
    End Sub

    ' persistence
    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)
        MyBase.InitializeStandardProperties(gr)
        m_DisplayCenterlineLabel = False
        ' Streams without this offset keep the False default.
        If Not gr Is Nothing AndAlso gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties) Then
            m_DisplayCenterlineLabel = gr.ReadBoolean()
        End If
    End Sub

    ''' <summary>
    ''' Writes the offset and then the flag, the order in which InitializeStandardProperties reads
    ''' them back.
    ''' </summary>
    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        MyBase.SerializeStandardProperties(gw)
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        gw.Write(m_DisplayCenterlineLabel)
    End Sub

    Public Property DisplayCenterlineLabel() As Boolean
        Get
            Return m_DisplayCenterlineLabel
        End Get
        Set(ByVal value As Boolean)
            ' Only a real change adds dirt, and only layout dirt, since the drawing reads this
            ' flag during Layout.
            If value <> m_DisplayCenterlineLabel Then

                m_DisplayCenterlineLabel = value
                Me.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)
        ' The letter-value tab is added before the base class builds its own tabs.
        theDialog.AddDialogTab(GetString("OptionsDialog_TabName_LetterValue"), New LetterValueOptionsControl(Me))
        MyBase.ConstructOptionsDialog(theDialog)
    End Sub

    ''' <summary>
    ''' The empty body means nothing the base class would add for curves is added for this graph.
    ''' </summary>
    Friend Overrides Sub ConstructOptionsDialogCurvesTab(ByVal theDialog As OptionsDialog)
        ' do nothing
    End Sub

    Protected Overrides Sub ConstructContextMenu_DisplaySubMenu(ByVal parentMenu As ContextMenuItem)
        ' The item's checked state shows the current flag.
        parentMenu.AddMenuItem(Me, "Display_CenterlineValues", AddressOf Command_Display_CenterlineValues, m_DisplayCenterlineLabel)
        parentMenu.AddDivider(Me)
        MyBase.ConstructContextMenu_DisplaySubMenu(parentMenu)
    End Sub

    Private Sub Command_Display_CenterlineValues(ByVal sourceMenuItem As ContextMenuItem)
        ' Inverts the checked state the item had when shown, going through the property so the
        ' layout dirt is added.
        DisplayCenterlineLabel = Not sourceMenuItem.Checked
    End Sub
End Class
