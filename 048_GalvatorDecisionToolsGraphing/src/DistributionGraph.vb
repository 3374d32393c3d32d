Option Strict On
Option Explicit On
Option Infer Off

Imports System.Drawing
Imports System.Runtime.InteropServices

Imports Galvator.DecisionTools.Graphing.StockFonts
Imports Galvator.DecisionTools.Graphing.StockGraphicsObjects
Imports Galvator.DecisionTools.Graphing.Dialog

''' <summary>
''' This object holds information and methods to draw a distribution graph.
''' </summary>
''' <remarks>
''' This graph is primarily intended to display data from a dataset or 
''' a distribution function in the form of a histogram or distribution
''' curve.  It also may display resultset data which was obtained from 
''' a simulation or evaluation.
''' </remarks>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class DistributionGraph
	Inherits Graph
    Const MAGIC_NUMBER As Int32 = 254455212              ' the "magic number" for this type of object (stamped on the file byte stream)

    Private Const MAX_NUM_CURVES As Integer = 10        ' max number of distributed curves allowed in the graph

    Private m_HistogramOptions As HistogramOptions
    Private m_DistributionDisplayFormat As DistributionDisplayFormat
    Private m_AutomaticDistributionDisplayFormat As DistributionDisplayFormat
    Private m_SecondaryAxisDisplay As DistributionSecondaryAxisDisplay
    Private m_SuppressNonCumulativeYAxis As Boolean
    Private m_ResolvedDistributionDisplayFormat As DistributionDisplayFormat

#Region "Construction and Initialization"

    ''' <summary>
    ''' Constructs a DistributionGraph object.
    ''' </summary>
    ''' <param name="p_GraphUsage">The GraphUsage for the constructed graph.</param>
    ''' <param name="p_DeserializationString">A serialized representation of a graph
    ''' object from which to attempt to reconstitute this graph object.  
    ''' May be specified as Nothing.</param>
    ''' <param name="p_AppContext">The DecisionToolsContext for this application.</param>
    ''' <seealso cref="GraphUsage"/>
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_DeserializationString As String, ByVal p_AppContext As DecisionTools.Core.DecisionToolsContext)
        MyBase.New(p_GraphUsage, p_DeserializationString, p_AppContext)
    End Sub

    ''' <summary>
    ''' Constructs a DistributionGraph object.
    ''' </summary>
    ''' <param name="p_GraphUsage">The GraphUsage for the constructed graph.</param>
    ''' <param name="p_Language">The current application language.</param>
    ''' <param name="p_DeserializationString">A serialized representation of a graph
    ''' object from which to attempt to reconstitute this graph object.  
    ''' May be specified as Nothing.</param>
    ''' <seealso cref="GraphUsage"/>
    ''' <remarks>This constructor simply calls directly to the base Graph class.</remarks>
    Public Sub New(ByVal p_GraphUsage As GraphUsage, ByVal p_Language As LanguageID, ByVal p_DeserializationString As String)
        MyBase.New(p_GraphUsage, p_Language, p_DeserializationString)
    End Sub

    ''' <summary>
    ''' Only FitComparison and Unspecified usages are accepted for this graph type.
    ''' </summary>
    Friend Overrides Function GraphUsageIsCompatible(ByVal p_GraphUsage As GraphUsage) As Boolean

        Return p_GraphUsage = graphing.GraphUsage.FitComparison _
            OrElse p_GraphUsage = graphing.GraphUsage.Unspecified

    End Function

    Friend Overrides ReadOnly Property MagicNumber() As Integer
        Get
            Return MAGIC_NUMBER
        End Get
    End Property

    Friend Overrides Function CreateNumberFormatter(ByVal gr As GraphReader) As GraphNumberFormatter

        Return New GraphNumberFormatter( _
            New NumberFormat(True, Me.GetString("DistributionGraph_NumberFormatLabel_StatisticsWithUnits"), False), _
            Nothing, _
            New NumberFormat(True, Me.GetString("DistributionGraph_NumberFormatLabel_StatisticsWithoutUnits"), False), _
            New NumberFormat(False, Me.GetString("DistributionGraph_NumberFormatLabel_StatisticsDates"), True), gr)

    End Function

    Friend Overrides Function CreateAxis(ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader) As GraphAxis
        ' X is a numeric domain axis, and Y is a probability range axis. Any other position gets
        ' Nothing.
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

    Friend Overrides Function CreateCurveCollection(ByVal gr As GraphReader) As CurveCollection
        ' Caps the graph at MAX_NUM_CURVES, which is 10 curves.
        Return New CurveCollection(Me, MAX_NUM_CURVES, False, gr)
    End Function

    Friend Overrides Function CreateDelimiters(ByVal gr As GraphReader) As DelimiterCollection
        Return New DistributionDelimiterCollection(Me, gr)
    End Function

    Friend Overrides Function CreateLegend(ByVal gr As GraphReader) As Legend

        Dim infoPanels As Collection = New Collection()

        Dim infoPanel As InfoPanelView = New DistributionStatsInfoPanelView(Me, 0)
        ' VB Collection.Add throws on a duplicate key, so each info panel view must have a
        ' distinct InternalName.
        infoPanels.Add(infoPanel, infoPanel.InternalName, Nothing, Nothing)

        infoPanel = New DistributionDataInfoPanelView(Me, 1)
        infoPanels.Add(infoPanel, infoPanel.InternalName, Nothing, Nothing)

        Return New StandardLegend(Me, ConstructDefaultLegendStatisticCollection(), infoPanels, gr)

    End Function
    
    'Note: if you add a statistic that is slow to calculate, consider adding it as optional with default to deselected, since just bringing up the legend activates the calculation
    Friend Overrides Function ConstructDefaultLegendStatisticCollection() As SelectableStatCollection
        Dim statCollection As SelectableStatCollection = New SelectableStatCollection(Me)
        ' The boolean selects the statistic by default. Here Min, Max, Mean, SD and Cnt are shown,
        ' and the rest start deselected.
        statCollection.Add(New DistributionSummaryStatistic(DistributionSummaryStatisticType.Minimum), True, "Min")
        statCollection.Add(New DistributionSummaryStatistic(DistributionSummaryStatisticType.Maximum), True, "Max")
        statCollection.Add(New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mean), True, "Mean")
        statCollection.Add(New DistributionMeanConfIntervalStatistic(0.9), False, "MeanCI")  ' 90% confidence interval
        statCollection.Add(New DistributionSummaryStatistic(DistributionSummaryStatisticType.Mode), False, "Mode")
        statCollection.Add(New DistributionSummaryStatistic(DistributionSummaryStatisticType.Median), False, "Med")
        statCollection.Add(New DistributionSummaryStatistic(DistributionSummaryStatisticType.StandardDeviation), True, "SD")
        statCollection.Add(New DistributionSummaryStatistic(DistributionSummaryStatisticType.Skew), False, "Skew")
        statCollection.Add(New DistributionSummaryStatistic(DistributionSummaryStatisticType.Kurtosis), False, "Kurt")
        ' The legend keys P1 to P4 hold the 10th, 25th, 75th and 90th percentiles.
        statCollection.Add(New DistributionPercentileStatistic(0.1), False, "P1")
        statCollection.Add(New DistributionPercentileStatistic(0.25), False, "P2")
        statCollection.Add(New DistributionPercentileStatistic(0.75), False, "P3")
        statCollection.Add(New DistributionPercentileStatistic(0.9), False, "P4")
        statCollection.Add(New DistributionSampleCountStatistic(), True, "Cnt")
        Return statCollection

    End Function

    Friend Overrides Function CreateMarkers(ByVal gr As GraphReader) As MarkerCollection

        Dim collec As MarkerCollection = New MarkerCollection(Me, gr)
        collec.Add(New DistributionSummaryStatMarkerDefinition(Me, "Min", False, DistributionSummaryStatisticType.Minimum))
        collec.Add(New DistributionSummaryStatMarkerDefinition(Me, "Max", False, DistributionSummaryStatisticType.Maximum))
        collec.Add(New DistributionSummaryStatMarkerDefinition(Me, "Mean", False, DistributionSummaryStatisticType.Mean))
        collec.Add(New DistributionSummaryStatMarkerDefinition(Me, "Mode", False, DistributionSummaryStatisticType.Mode))
        collec.Add(New DistributionSummaryStatMarkerDefinition(Me, "Med", False, DistributionSummaryStatisticType.Median))
        collec.Add(New DistributionMeanDeltaMarkerDefinition(Me, "Off", False, 1.0))
        ' These marker keys reuse the names P1 and P2 but hold the 5th and 95th percentiles, not
        ' the legend's 10th and 25th.
        collec.Add(New DistributionPercentileMarkerDefinition(Me, "P1", False, 0.05))
        collec.Add(New DistributionPercentileMarkerDefinition(Me, "P2", False, 0.95))
        ' Value markers start at NaN until a value is assigned.
        collec.Add(New DistributionValueMarkerDefinition(Me, "X1", False, "X1", Double.NaN))
        collec.Add(New DistributionValueMarkerDefinition(Me, "X2", False, "X2", Double.NaN))
        collec.Add(New DistributionValueMarkerDefinition(Me, "X3", False, "X3", Double.NaN))
        collec.Add(New DistributionValueMarkerDefinition(Me, "X4", False, "X4", Double.NaN))
        collec.Add(New DistributionSplicePointMarker(Me, "SP", True))
        Return collec

    End Function

    Friend Overrides Sub ConstructDerivedClassSubObjects(ByVal gr As GraphReader)

        m_HistogramOptions = New HistogramOptions(Me, gr)

    End Sub

    Friend Overrides Sub SerializeDerivedClassSubObjects(ByVal gw As GraphWriter)

        ' HistogramOptions is written only when it exists, and RestoreDefaults applies the same
        ' guard.
        If Not (m_HistogramOptions Is Nothing) Then
            Me.HistogramOptions.Serialize(gw)
        End If

    End Sub

    Public Overrides ReadOnly Property GraphType() As graphing.GraphType
        Get
            Return graphing.GraphType.DistributionGraph
        End Get
    End Property

    Default Public Overloads Overrides ReadOnly Property SupportsCurveType(ByVal p_CurveType As CurveType) As Boolean
        Get
            ' Only distribution, fit input and simulation result curves can be placed on this
            ' graph.
            Select Case p_CurveType
                Case CurveType.DistributionCurve
                    Return True
                Case CurveType.FitInputCurve
                    Return True
                Case CurveType.SimResultCurve
                    Return True
                Case Else
                    Return False
            End Select
        End Get
    End Property


    Public ReadOnly Property HistogramOptions() As HistogramOptions
        Get
            Return m_HistogramOptions
        End Get
    End Property


    Public Overrides Sub RestoreDefaults()
        MyBase.RestoreDefaults()
        ' Passing Nothing applies the defaults only and reads no stream.
        InitializeStandardProperties(Nothing)

        ' restore default our new Hist object
        If Not (Me.m_HistogramOptions Is Nothing) Then
            Me.m_HistogramOptions.RestoreDefaults()
        End If

    End Sub

    Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader)

        MyBase.InitializeStandardProperties(gr)
        ' Defaults are set before reading, so a missing offset, an older stream or a Nothing
        ' reader leaves these values in place.
        m_DistributionDisplayFormat = DistributionDisplayFormat.Automatic
        m_SecondaryAxisDisplay = DistributionSecondaryAxisDisplay.None
        m_AutomaticDistributionDisplayFormat = DistributionDisplayFormat.Automatic
        m_SuppressNonCumulativeYAxis = False

        If (Not gr Is Nothing) Then
            If (gr.SeekOffset(OffsetTableItem.DerivedGraphStandardProperties)) Then
                m_DistributionDisplayFormat = CType(gr.ReadByte(), DistributionDisplayFormat)
                ' Each later field is read only when the stream version reaches the version that
                ' added it, so older saved graphs keep the defaults set above. The read order must
                ' match the write order in SerializeStandardProperties: display format, secondary
                ' axis, automatic format, then the boolean.
                If gr.Version >= 1002 Then m_SecondaryAxisDisplay = CType(gr.ReadByte(), DistributionSecondaryAxisDisplay)
                If gr.Version >= 1004 Then m_AutomaticDistributionDisplayFormat = CType(gr.ReadByte(), DistributionDisplayFormat)
                If gr.Version >= 1010 Then m_SuppressNonCumulativeYAxis = gr.ReadBoolean()
            End If
        End If
    End Sub

    Friend Overrides Sub SerializeStandardProperties(ByVal gw As GraphWriter)

        MyBase.SerializeStandardProperties(gw)
        ' Records where the derived properties start so InitializeStandardProperties can seek to
        ' them. All four values are always written, whatever the version gates on the read side.
        gw.WriteCurrentOffset(OffsetTableItem.DerivedGraphStandardProperties)
        ' CByte throws OverflowException for values above 255, so these enums must keep values
        ' within 0 to 255 to round-trip through the byte casts on read.
        gw.Write(CByte(Me.m_DistributionDisplayFormat))
        gw.Write(CByte(Me.m_SecondaryAxisDisplay))
        gw.Write(CByte(Me.m_AutomaticDistributionDisplayFormat))
        gw.Write(Me.m_SuppressNonCumulativeYAxis)

    End Sub

#End Region

#Region "Public Properties (Graph)"

    Public Property DistributionDisplayFormat() As DistributionDisplayFormat
        Get
            Dim tempDistDisplayFormat As DistributionDisplayFormat = m_DistributionDisplayFormat
            Return tempDistDisplayFormat
        End Get
        Set(ByVal value As DistributionDisplayFormat)
            ' Only a real change marks the calculation dirty, so reselecting the current menu item
            ' triggers no recalculation.
            If (value <> m_DistributionDisplayFormat) Then
                m_DistributionDisplayFormat = value
                Me.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property AutomaticDistributionDisplayFormat() As DistributionDisplayFormat
        Get
            Return m_AutomaticDistributionDisplayFormat
        End Get
        Set(ByVal value As DistributionDisplayFormat)
            If (value <> m_AutomaticDistributionDisplayFormat) Then
                m_AutomaticDistributionDisplayFormat = value
                Me.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public ReadOnly Property DistributionDisplayFormat_Resolved() As DistributionDisplayFormat
        Get
            Return m_ResolvedDistributionDisplayFormat
        End Get
    End Property
    Public Property SuppressNonCumulativeYAxis() As Boolean
        Get
            Return m_SuppressNonCumulativeYAxis
        End Get
        Set(ByVal value As Boolean)
            m_SuppressNonCumulativeYAxis = value
        End Set
    End Property
    Public Property SecondaryAxisDisplay() As DistributionSecondaryAxisDisplay
        Get
            Return m_SecondaryAxisDisplay
        End Get
        Set(ByVal value As DistributionSecondaryAxisDisplay)
            If (value <> m_SecondaryAxisDisplay) Then
                m_SecondaryAxisDisplay = value
                Me.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Friend ReadOnly Property SecondaryAxisDisplay_Resolved() As DistributionSecondaryAxisDisplay
        Get
            ' The overlay applies only when the resolved format is non-cumulative. For cumulative
            ' formats the stored choice is kept but reported as None.
            Select Case m_ResolvedDistributionDisplayFormat
                Case DistributionDisplayFormat.DiscreteProbability, DistributionDisplayFormat.ProbabilityDensity, DistributionDisplayFormat.RelativeFrequency
                    Return m_SecondaryAxisDisplay
                Case Else
                    Return DistributionSecondaryAxisDisplay.None
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Determine the display format for automatic distribution axes
    ''' </summary>
    ''' <returns>A distribution format for the graph</returns>
    ''' <remarks>This method is used to determine the actual display style value
    ''' when the display format is set to automatic.
    ''' </remarks>
    Protected Friend Overridable Function ResolveAutomaticDistributionDisplayFormat() As DistributionDisplayFormat

        ' If there is no data, default the axis to Probability Density
        If (Me.Curves.CountWithDataSource = 0) Then
            ' Every curve counts here, with or without a data source. With no curves at all,
            ' DistributionDisplayFormatIsAllowed returns True, so density is chosen.
            If (Me.DistributionDisplayFormatIsAllowed(DistributionDisplayFormat.ProbabilityDensity)) Then
                Return DistributionDisplayFormat.ProbabilityDensity
            Else
                Return DistributionDisplayFormat.RelativeFrequency
            End If
        End If

        Dim firstDisplayFormat As DistributionDisplayFormat
        Dim stopLoop As Boolean = False
        Dim curveIndex As Integer
        Dim curve As DistributedCurve

        ' If this graph specifies that it would like to display data in a specified format, then attempt
        ' to do that *as long as* all the curves support it.  If they do, we're done.
        If (Me.m_AutomaticDistributionDisplayFormat <> graphing.DistributionDisplayFormat.Automatic) Then

            ' we need to loop each curve, asking if that curve supports this display format; all must answer in the affirmative
            ' to succeed
            For curveIndex = 0 To Me.Curves.Count - 1
                curve = CType(Me.Curves(curveIndex), DistributedCurve)
                ' only curves with a data source are checked
                If (Not curve.DataSource Is Nothing) AndAlso (Not curve.SupportsDistributionDisplayFormat(Me.m_AutomaticDistributionDisplayFormat)) Then
                    stopLoop = True
                    Exit For
                End If
            Next
            If (Not stopLoop) Then
                ' loop found no problem fit, so settle on this format
                Return Me.m_AutomaticDistributionDisplayFormat
            End If

        End If

        ' now assume that the differing requirements of the curves resolve the issue.  So, ask the first
        ' curve what it needs as a distribution display format, and then ask all the other curves if they
        ' support that format; if this succeeds, we're done
        curve = CType(Me.Curves.FirstCurveWithDataSource, DistributedCurve)
        firstDisplayFormat = curve.DesiredDistributionDisplayFormat
        stopLoop = False

        For curveIndex = 1 To Me.Curves.Count - 1
            curve = CType(Me.Curves(curveIndex), DistributedCurve)
            ' only curves with a valid data source are checked
            If (Not curve.DataSource Is Nothing AndAlso curve.DataSource.IsValid AndAlso Not curve.SupportsDistributionDisplayFormat(firstDisplayFormat)) Then
                stopLoop = True
                Exit For
            End If
        Next
        If (Not stopLoop) Then
            ' loop found no problem fit, so settle on this format
            Return firstDisplayFormat
        End If

        ' the differing requirements of the curves triggers a "fallback" to cumulative distribution
        Return DistributionDisplayFormat.CumulativeAscending

    End Function

    Public Overridable Function DistributionDisplayFormatIsAllowed(ByVal distDisplayFormat As DistributionDisplayFormat) As Boolean

        Dim curve As DistributedCurve
        For Each curve In Me.Curves
            ' A single curve that does not support the format disallows it. An empty collection
            ' allows every format.
            If (Not curve.SupportsDistributionDisplayFormat(distDisplayFormat)) Then
                Return False
            End If
        Next

        Return True

    End Function

    Friend Overrides Sub DrawThumbnailDescription(ByVal g As Graphics)

        Dim font As Font = StockFonts.GetStockFont(6.75)
        Dim sf As StringFormat = StockGraphicsObjects.StandardStringFormat

        MyBase.DrawThumbnailDescription(g)

        ' Draw the min/max value limit boxes
        Dim plotBounds As Rectangle = Me.PlotArea.LayoutRectangle
        Dim minString As String
        Dim maxString As String
        Dim sizS As System.Drawing.SizeF
        Dim minBox, maxBox, isect As RectangleF


        minString = XAxis.FormatValue(XAxis.Minimum, AxisValueFormat.TickLabelWithSuffix, True)
        sizS = g.MeasureString(minString, font, New Point(0, 0), sf)
        minBox = New RectangleF(CType(plotBounds.Location, PointF), sizS)

        maxString = XAxis.FormatValue(XAxis.Maximum, AxisValueFormat.TickLabelWithSuffix, True)
        sizS = g.MeasureString(maxString, font, New Point(0, 0), sf)
        ' The max label is right-aligned at the plot's right edge, and the min label sits at the
        ' top-left corner. Both use the same top edge.
        maxBox = New RectangleF(plotBounds.Right - sizS.Width, CType(plotBounds.Top, Single), sizS.Width, sizS.Height)

        Dim plotColor As Color = Me.PlotArea.Color
        ' Alpha 128 of 255 gives a half-transparent plot-colour backing, so the labels stay
        ' readable over the thumbnail.
        Dim fillb As Brush = New SolidBrush(Color.FromArgb(128, plotColor.R, plotColor.G, plotColor.B))
        g.FillRectangle(fillb, minBox)
        g.DrawString(minString, font, ForegroundSemitransparentBrush, minBox, sf)
        ' The triangle sits 4 px in from the label's left edge and 2 px below it, pointing at the
        ' axis minimum.
        DrawingSupport.DrawSymbol(g, PointStyle.Inverted_Triangle, 2, New Point(CType(minBox.Left, Integer) + 4, CType(minBox.Bottom, Integer) + 2), ForegroundBrush, ForegroundPen, ForegroundPen, False)
        isect = RectangleF.Intersect(minBox, maxBox)
        ' The max label is drawn only when it does not overlap the min label. On a narrow
        ' thumbnail only the minimum shows.
        If isect.IsEmpty Then
            g.FillRectangle(fillb, maxBox)
            g.DrawString(maxString, font, ForegroundSemitransparentBrush, maxBox, sf)
            DrawingSupport.DrawSymbol(g, PointStyle.Inverted_Triangle, 2, New Point(CType(maxBox.Right, Integer) - 4, CType(maxBox.Bottom, Integer) + 2), ForegroundBrush, ForegroundPen, ForegroundPen, False)
        End If
        ' Only the brush created in this method is disposed here.
        fillb.Dispose()

    End Sub
#End Region

#Region "Context Menu Support"

    Protected Overrides Sub ConstructContextMenu_FormattingSection(ByVal parentMenu As ContextMenuItem)

        ' Call the base class first so the formatting items come first on the menu
        MyBase.ConstructContextMenu_FormattingSection(parentMenu)

        Dim newMenu As ContextMenuItem = parentMenu.AddMenu(Me, "DistributionDisplayFormat", True)
        Me.AddDisplayFormatSubItem(newMenu, "DistributionDisplayFormat_Automatic", DistributionDisplayFormat.Automatic)
        newMenu.AddDivider(Me)
        Me.AddDisplayFormatSubItem(newMenu, "DistributionDisplayFormat_ProbabilityDensity", DistributionDisplayFormat.ProbabilityDensity)
        Me.AddDisplayFormatSubItem(newMenu, "DistributionDisplayFormat_RelativeFrequency", DistributionDisplayFormat.RelativeFrequency)
        Me.AddDisplayFormatSubItem(newMenu, "DistributionDisplayFormat_DiscreteProbability", DistributionDisplayFormat.DiscreteProbability)
        Me.AddDisplayFormatSubItem(newMenu, "DistributionDisplayFormat_CumulativeAscending", DistributionDisplayFormat.CumulativeAscending)
        Me.AddDisplayFormatSubItem(newMenu, "DistributionDisplayFormat_CumulativeDescending", DistributionDisplayFormat.CumulativeDescending)

        newMenu.AddDivider(Me)

        ' Create a menu that holds items for specifying that distribution or probablity curves are to overlay
        ' with an optional separate axis.  The "overlay" menu will not be enabled if the graph is already displaying
        ' in cumulative mode.
        newMenu = newMenu.AddMenu(Me, "CumulativeOverlay", Not ((Me.m_DistributionDisplayFormat = DistributionDisplayFormat.CumulativeAscending) Or (Me.m_DistributionDisplayFormat = DistributionDisplayFormat.CumulativeDescending)))
        Me.AddSecondaryAxisSubItem(newMenu, "CumulativeOverlay_Ascending", DistributionSecondaryAxisDisplay.CumulativeAscending)
        Me.AddSecondaryAxisSubItem(newMenu, "CumulativeOverlay_Descending", DistributionSecondaryAxisDisplay.CumulativeDescending)

    End Sub

    Private Function AddDisplayFormatSubItem(ByVal parentMenu As ContextMenuItem, ByVal itemInternalName As String, ByVal whichFormat As graphing.DistributionDisplayFormat) As ContextMenuItem
        ' The item is checked when it matches the stored format and enabled only when every curve
        ' supports it. The format travels as AssociatedObject and is read back in
        ' Command_ChangeDisplayFormat.
        Return parentMenu.AddMenuItem(Me, itemInternalName, AddressOf Command_ChangeDisplayFormat, (Me.m_DistributionDisplayFormat = whichFormat), (Me.DistributionDisplayFormatIsAllowed(whichFormat)), whichFormat)
    End Function

    Private Function AddSecondaryAxisSubItem(ByVal p_ParentMenu As ContextMenuItem, ByVal p_ItemInternalName As String, ByVal p_DisplayOverlay As DistributionSecondaryAxisDisplay) As ContextMenuItem
        ' Overlay items are always enabled. Their submenu's enabled state is the only gate.
        Return p_ParentMenu.AddMenuItem(Me, p_ItemInternalName, AddressOf Command_ChangeSecondaryAxisOverlay, (Me.m_SecondaryAxisDisplay = p_DisplayOverlay), True, p_DisplayOverlay)
    End Function

    Private Sub Command_ChangeDisplayFormat(ByVal sourceMenuItem As ContextMenuItem)

        Dim newFormat As graphing.DistributionDisplayFormat = CType(sourceMenuItem.AssociatedObject, graphing.DistributionDisplayFormat)
        Me.DistributionDisplayFormat = newFormat

    End Sub

    Private Sub Command_ChangeSecondaryAxisOverlay(ByVal sourceMenuItem As ContextMenuItem)

        Dim newDisplay As DistributionSecondaryAxisDisplay = CType(sourceMenuItem.AssociatedObject, DistributionSecondaryAxisDisplay)
        ' Choosing the active overlay again turns it off, so the two items act as mutually
        ' exclusive toggles.
        If (Me.SecondaryAxisDisplay = newDisplay) Then
            Me.SecondaryAxisDisplay = DistributionSecondaryAxisDisplay.None
        Else
            Me.SecondaryAxisDisplay = newDisplay
        End If

    End Sub

    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)

        ' The distribution tab is added before the base call, so it precedes the base class tabs.
        theDialog.AddDialogTab(Me.GetString("OptionsDialog_TabName_Distribution"), New DistributionOptionsControl(Me))

        ' Call the base class last, so the related tabs come before the legend-related ones.
        MyBase.ConstructOptionsDialog(theDialog)

    End Sub

#End Region

End Class
