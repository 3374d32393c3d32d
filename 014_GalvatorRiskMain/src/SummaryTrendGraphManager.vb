' Builds a summary trend graph (centreline plus inner and outer bands) over copied simulated
' result references, with an optional extra line curve that traces one iteration's simulation
' path. UpdateGraph rebuilds the summary data source and, when the path is both requested and
' enabled, clamps the iteration index and sets SimulationPathData. The SimulationPathData setter
' adds, replaces or removes that curve. When the curve is removed, the setter saves its colour,
' width, style and automatic flag into fields, so a later re-add restores the same look.
' GetDefaultColorsAndStyles seeds those fields with automatic defaults when the manager is
' constructed.
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing

Public Class SummaryTrendGraphManager
    Inherits GraphManager
    Implements IOneDimensionalCurveGraph

    Private m_SimIndex As Integer
    Private m_CurveSources As New List(Of SimulatedResultReference)
    ''' <summary>
    ''' Read in UpdateGraph to keep the path curve out of range-axis autoscaling while animation is
    ''' on.
    ''' </summary>
    Private m_AnimationIsOn As Boolean

    Private m_ShowSimulationPath As Boolean
    Private m_SimulationPathIndex As Integer
    ''' <summary>
    ''' The fields below hold the path curve's formatting while no curve exists. The Automatic*
    ''' fields are its automatic defaults, and the others are the last explicit formatting.
    ''' </summary>
    Private m_SimulationPathFormattingIsAutomatic As Boolean
    Private m_SimulationPathAutomaticColor As System.Drawing.Color
    Private m_SimulationPathAutomaticWidth As LineWidth
    Private m_SimulationPathAutomaticStyle As LineStyle
    Private m_SimulationPathColor As System.Drawing.Color
    Private m_SimulationPathWidth As LineWidth
    Private m_SimulationPathStyle As LineStyle


#Region "Constructor"
    ''' <summary>
    ''' Stays Nothing until UpdateGraph first shows a path. It returns to Nothing when the path is
    ''' hidden or becomes unavailable.
    ''' </summary>
    Private m_SimulationPathCurve As GraphCurve
    Private m_StringServer As StringServer

    Public Sub New(ByVal p_Context As RiskContext, _
                   ByVal p_SimIndex As Integer, _
                   ByVal p_CurveSources As IEnumerable(Of SimulatedResultReference), _
                   Optional ByVal p_ApplyUserPreferences As Boolean = True, _
                   Optional ByVal p_DoNotDisposeGraph As Boolean = False, _
                   Optional ByVal p_ShowSimulationPath As Boolean = False)

        MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)

        ' Set graph variables
        m_SimIndex = p_SimIndex
        m_ShowSimulationPath = p_ShowSimulationPath
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.GraphingWinForms, "SummaryTrendGraphManager")


        ' The distributions are a deep copy for every use of the graph.
        ' The distributions are never deleted.
        m_CurveSources = New List(Of SimulatedResultReference)

        For i As Integer = 0 To p_CurveSources.Count - 1
            Dim myDistribution As New SimulatedResultReference(p_CurveSources(i), -1)
            m_CurveSources.Add(myDistribution)
        Next

        ' Set graph curve sources
        Dim theTrendGraph As New SummaryTrendGraph(GraphUsage.Normal, "", p_Context)

        ' Set up graph
        Me.CompleteGraphSetup(theTrendGraph, False)

        ' The defaults are taken after CompleteGraphSetup. When user preferences are off, the
        ' internal default colour is requested instead of the user's.
        GetDefaultColorsAndStyles(Me.Context.Preferences.Graphing, Not p_ApplyUserPreferences)
    End Sub
#End Region

#Region "Properties"
    Public Property SimIndex() As Integer
        Get
            Return m_SimIndex
        End Get
        Set(ByVal Value As Integer)
            ' Only a real change marks the graph dirty.
            If (Value <> m_SimIndex) Then
                m_SimIndex = Value
                Me.MarkGraphDirty()
            End If
        End Set
    End Property

    Public Property CurveSources() As List(Of SimulatedResultReference) Implements IOneDimensionalCurveGraph.CurveSources
        Get
            ' The getter returns a copy, so edits to the returned list do not reach the graph.
            Return New List(Of SimulatedResultReference)(m_CurveSources)
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            ' The setter replaces every source with fresh copies. A Nothing value fails at
            ' Value.Count before the old list is replaced.
            m_CurveSources = New List(Of SimulatedResultReference)
            For i As Integer = 0 To Value.Count - 1
                Dim myDistribution As New SimulatedResultReference(Value(i), -1)
                m_CurveSources.Add(myDistribution)
            Next
            Me.MarkGraphDirty()
        End Set
    End Property

    Public Property AnimationIsOn() As Boolean
        Get
            Return m_AnimationIsOn
        End Get
        Set(ByVal Value As Boolean)
            ' Toggling animation marks the graph dirty, because UpdateGraph applies it to the path
            ' curve's autoscaling flag.
            If (Value <> m_AnimationIsOn) Then
                m_AnimationIsOn = Value
                Me.MarkGraphDirty()
            End If
        End Set
    End Property

    ' Simulation path
    Public Property ShowSimulationPath() As Boolean
        Get
            Return m_ShowSimulationPath
        End Get
        Set(ByVal Value As Boolean)
            ' Unlike SimIndex, this setter marks the graph dirty even when the value does not
            ' change.
            m_ShowSimulationPath = Value
            Me.MarkGraphDirty()
        End Set
    End Property

    Public Property SimulationPathIndex() As Integer
        Get
            Return m_SimulationPathIndex
        End Get
        Set(ByVal Value As Integer)
            ' The index is stored unchecked. UpdateGraph clamps it to the iteration range before
            ' using it.
            m_SimulationPathIndex = Value
            Me.MarkGraphDirty()
        End Set
    End Property

    Public ReadOnly Property ShowSimulationPathEnabled() As Boolean
        Get
            ' A path can be shown whenever m_SimIndex is anything other than -1. With -1, it is
            ' shown only when the results hold exactly one simulation.
            Return (m_SimIndex <> -1) OrElse (Me.Context.SimulationResults.NumSimulations = 1)
        End Get
    End Property

    Public ReadOnly Property TrendGraph() As SummaryTrendGraph
        Get
            Return DirectCast(Graph, SummaryTrendGraph)
        End Get
    End Property

#End Region

    Protected Overrides Sub ApplyGraphingPreferences()
        MyBase.ApplyGraphingPreferences()

        Dim theTrendGraph As SummaryTrendGraph = Me.TrendGraph

        Dim preferences As GraphingPreferences = Me.Context.Preferences.Graphing

        theTrendGraph.CenterlineStatistic = CType(preferences.TrendCenterline, SummaryCenterlineStatistic)
        theTrendGraph.InnerBandRange = CType(preferences.TrendInnerRange, SummaryBandRange)
        theTrendGraph.OuterBandRange = CType(preferences.TrendOuterRange, SummaryBandRange)

        theTrendGraph.Legend.Visible = preferences.TrendDisplayLegend

    End Sub

    Private Sub GetDefaultColorsAndStyles(ByVal p_GraphPreferences As GraphingPreferences, ByVal p_GetInternalDefault As Boolean)
        ' Taken once at construction. The automatic and current path formatting both start as a
        ' thin solid line in this colour, with automatic formatting on.
        Dim simPathColor As System.Drawing.Color = p_GraphPreferences(AutomaticGraphColor.TrendSamplePath, p_GetInternalDefault)

        m_SimulationPathFormattingIsAutomatic = True
        m_SimulationPathAutomaticColor = simPathColor
        m_SimulationPathAutomaticWidth = LineWidth.Thin
        m_SimulationPathAutomaticStyle = LineStyle.Solid

        m_SimulationPathColor = simPathColor
        m_SimulationPathWidth = LineWidth.Thin
        m_SimulationPathStyle = LineStyle.Solid
    End Sub

    Protected Overrides Sub UpdateGraph()
        ' Get saved variables
        Dim theTrendGraph As SummaryTrendGraph = Me.TrendGraph

        Try
            Dim dataSource As SummaryDataSource = ResultGraphUtilities.CreateSummaryDataSource(Me.Context, m_CurveSources, m_SimIndex)
            theTrendGraph.GlobalDataSource = dataSource


            ' Set simulation path
            ' Reset the simulation path index if necessary.
            If Me.ShowSimulationPath AndAlso _
               Me.ShowSimulationPathEnabled Then

                ' With 100 iterations, an index of 250 becomes 99 and an index of -3 becomes 0.
                ' With zero iterations, the first check gives -1 and the second check raises it
                ' back to 0.
                If m_SimulationPathIndex >= Me.Context.SimulationResults.NumIterations Then
                    m_SimulationPathIndex = Me.Context.SimulationResults.NumIterations - 1
                End If
                If m_SimulationPathIndex < 0 Then
                    m_SimulationPathIndex = 0
                End If

                ' Assigning through the property, not the field, lets the setter create the path
                ' curve on first use or swap its data source afterwards.
                Me.SimulationPathData = ResultGraphUtilities.CreateSimulationPathDataSource(Me.Context, m_CurveSources, m_SimIndex, m_SimulationPathIndex)
                ' While animating, the path is left out of autoscaling, so the range axis is set
                ' by the summary bands alone.
                m_SimulationPathCurve.ExcludeFromRangeAxisAutoscaling = AnimationIsOn
            Else
                ' Assigning Nothing removes the path curve and saves its current formatting for
                ' the next time it is shown.
                Me.SimulationPathData = Nothing
            End If

            Dim results As List(Of SimulatedResult) = ResultGraphUtilities.GetResultsFromCurveSourceList(Me.Context, m_CurveSources, m_SimIndex)
            Dim name As String = ResultGraphUtilities.CommonRangeName(results)
            If name IsNot Nothing Then
                theTrendGraph.Title.AutomaticMainText = name
            Else
                theTrendGraph.Title.AutomaticMainText = m_StringServer.ResourceString("Graph_Title")
            End If
            theTrendGraph.Title.AutomaticDescriptionText = ResultGraphUtilities.SimulationDescription(Me.Context, Me.m_SimIndex, ResultGraphTitlingMode.SingleCurve, dataSource.NumSimulations)


            ' Automatic formatting
            Dim preferences As GraphingPreferences = Me.Context.Preferences.Graphing
            ' Curves 0 to 2 are the centreline, inner band and outer band in that order. The path
            ' curve, when present, is added after them.
            theTrendGraph.Curves(0).AutomaticColor = preferences(AutomaticGraphColor.TrendCenterline, Not Me.ApplyUserPreferences)
            theTrendGraph.Curves(1).AutomaticColor = preferences(AutomaticGraphColor.TrendInnerBand, Not Me.ApplyUserPreferences)
            theTrendGraph.Curves(2).AutomaticColor = preferences(AutomaticGraphColor.TrendOuterBand, Not Me.ApplyUserPreferences)


            theTrendGraph.YAxis.DateScaling = ResultGraphUtilities.AllResultsUseDateFormat(Me.Context, results)
            theTrendGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = ResultGraphUtilities.CommonExcelNumberFormat(results)

            ' Custom error text
            theTrendGraph.CustomErrorText = Nothing
        Catch except As GraphCalculationException
            ' Only GraphCalculationException becomes on-graph error text. Other exceptions
            ' propagate to the caller.
            theTrendGraph.CustomErrorText = except.Message
        End Try
    End Sub


#Region "Simulation Path Data Source"
    Public Property SimulationPathData() As LineDataSource
        Get
            ' The null-conditional access makes the getter return Nothing when no path curve
            ' exists.
            Return TryCast(m_SimulationPathCurve?.DataSource, LineDataSource)
        End Get
        Set(ByVal value As LineDataSource)
            If value Is Nothing Then
                ' Curve is being removed
                If m_SimulationPathCurve IsNot Nothing Then
                    ' The formatting is captured before the curve is removed, so edits the user
                    ' made to the path survive hiding and re-showing it.
                    m_SimulationPathFormattingIsAutomatic = m_SimulationPathCurve.FormattingIsAutomatic
                    m_SimulationPathColor = m_SimulationPathCurve.Color
                    m_SimulationPathWidth = m_SimulationPathCurve.LineWidth
                    m_SimulationPathStyle = m_SimulationPathCurve.LineStyle
                    ' The curve is removed by its own Index, so its position in the collection
                    ' does not need to be known in advance.
                    TrendGraph.Curves.RemoveAt(m_SimulationPathCurve.Index)
                    m_SimulationPathCurve = Nothing
                End If
            Else
                ' Curve is being replaced or added
                If m_SimulationPathCurve IsNot Nothing Then
                    ' Replace curve data source
                    m_SimulationPathCurve.ChangeDataSource(value, Nothing)
                Else
                    ' Empty curve is being added; add a curve to the graph
                    m_SimulationPathCurve = TrendGraph.Curves.Add(CurveType.LineCurve, value, m_StringServer.ResourceString("Graph_Curve_TrendLine"), -1)
                    ' The automatic values are always set, so the curve has automatic formatting
                    ' to fall back on even when explicit formatting is applied below.
                    m_SimulationPathCurve.AutomaticColor = m_SimulationPathAutomaticColor
                    m_SimulationPathCurve.AutomaticLineWidth = m_SimulationPathAutomaticWidth
                    m_SimulationPathCurve.AutomaticLineStyle = m_SimulationPathAutomaticStyle
                    ' The saved automatic flag chooses between reverting to the automatic look and
                    ' reapplying the explicit colour, width and style captured at removal.
                    If m_SimulationPathFormattingIsAutomatic Then
                        m_SimulationPathCurve.FormattingIsAutomatic = True
                    Else
                        m_SimulationPathCurve.Color = m_SimulationPathColor
                        m_SimulationPathCurve.LineWidth = m_SimulationPathWidth
                        m_SimulationPathCurve.LineStyle = m_SimulationPathStyle
                    End If
                End If
            End If
        End Set
    End Property


#End Region


End Class
