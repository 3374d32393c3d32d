' Builds a summary box-and-whisker graph over a list of simulated result references for one
' simulation index. The constructor and the CurveSources setter each copy the references they
' receive, and changes to either the sources or SimIndex mark the graph dirty. UpdateGraph
' rebuilds the summary data source, title, colour, axis scaling and number format from those
' copies. ApplyGraphingPreferences maps the user's box-plot preferences onto the graph's enum
' settings.
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing

Public Class SummaryBoxplotGraphManager
    Inherits GraphManager
    Implements IOneDimensionalCurveGraph

    Private m_SimIndex As Integer
    Private m_CurveSources As New List(Of SimulatedResultReference)

    Private m_StringServer As StringServer

    Public Sub New(ByVal p_Context As RiskContext, _
                   ByVal p_SimIndex As Integer, _
                   ByVal p_CurveSources As IEnumerable(Of SimulatedResultReference), _
                   Optional ByVal p_ApplyUserPreferences As Boolean = True, _
                   Optional ByVal p_DoNotDisposeGraph As Boolean = False)

        MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)

        m_SimIndex = p_SimIndex
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.GraphingWinForms, "SummaryBoxplotGraphManager")

        ' The distributions are a deep copy for every use of the graph.
        ' The distributions are never deleted.
        m_CurveSources = New List(Of SimulatedResultReference)
        ' Each incoming reference is wrapped in a new SimulatedResultReference with -1 as the
        ' second argument, so the manager keeps its own list rather than the caller's objects.
        For i As Integer = 0 To p_CurveSources.Count - 1
            Dim myDistribution As New SimulatedResultReference(p_CurveSources(i), -1)
            m_CurveSources.Add(myDistribution)
        Next

        ' Set graph curve sources
        Dim theBoxplotGraph As New SummaryBoxWhiskerGraph(GraphUsage.Normal, "", p_Context)

        Me.CompleteGraphSetup(theBoxplotGraph, False)

    End Sub

    Public Property SimIndex() As Integer
        Get
            Return m_SimIndex
        End Get
        Set(ByVal Value As Integer)
            ' Only a real change to the index marks the graph dirty, so assigning the current
            ' value again does not.
            If (Value <> m_SimIndex) Then
                m_SimIndex = Value
                Me.MarkGraphDirty()
            End If
        End Set
    End Property

    Public Property CurveSources() As List(Of SimulatedResultReference) Implements IOneDimensionalCurveGraph.CurveSources
        Get
            ' The getter returns a new list, so callers who add or remove items do not change the
            ' manager's sources.
            Return New List(Of SimulatedResultReference)(m_CurveSources)
        End Get
        Set(ByVal Value As List(Of SimulatedResultReference))
            ' The list is rebuilt from scratch, so the old sources are dropped entirely. A Nothing
            ' value fails at Value.Count before any state changes.
            m_CurveSources = New List(Of SimulatedResultReference)
            For i As Integer = 0 To Value.Count - 1
                Dim myDistribution As New SimulatedResultReference(Value(i), -1)
                m_CurveSources.Add(myDistribution)
            Next
            Me.MarkGraphDirty()
        End Set
    End Property

    Public ReadOnly Property BoxplotGraph() As SummaryBoxWhiskerGraph
        Get
            ' The cast holds because the constructor installs a SummaryBoxWhiskerGraph through
            ' CompleteGraphSetup.
            Return DirectCast(Graph, SummaryBoxWhiskerGraph)
        End Get
    End Property

    Protected Overrides Sub ApplyGraphingPreferences()
        MyBase.ApplyGraphingPreferences()
        Dim preferences As GraphingPreferences = Me.Context.Preferences.Graphing
        Dim theBoxPlotGraph As SummaryBoxWhiskerGraph = Me.BoxplotGraph

        ' The preference values are converted straight into the graph's enum types, so they must
        ' use the same numeric values as those enums.
        theBoxPlotGraph.CenterlineStatistic = CType(preferences.BoxPlotCenterline, SummaryCenterlineStatistic)
        theBoxPlotGraph.BoxRange = CType(preferences.BoxPlotInnerRange, SummaryPercentileRange)
        theBoxPlotGraph.WhiskerRange = CType(preferences.BoxPlotOuterRange, SummaryPercentileRange)
        theBoxPlotGraph.DisplayCenterlineValues = preferences.BoxPlotDisplayCenterlineLabels

        theBoxPlotGraph.Legend.Visible = preferences.BoxPlotDisplayLegend
        theBoxPlotGraph.DisplayOutliers = preferences.BoxPlotDisplayOutliers
        theBoxPlotGraph.Legend.InfoPanelActiveView = preferences.BoxPlotLegendViewString
    End Sub

    Protected Overrides Sub UpdateGraph()
        Dim theBoxPlotGraph As SummaryBoxWhiskerGraph = Me.BoxplotGraph

        Try
            Dim dataSource As SummaryDataSource = ResultGraphUtilities.CreateSummaryDataSource(Me.Context, m_CurveSources, m_SimIndex)
            theBoxPlotGraph.GlobalDataSource = dataSource

            Dim results As List(Of SimulatedResult) = ResultGraphUtilities.GetResultsFromCurveSourceList(Me.Context, m_CurveSources, m_SimIndex)
            Dim name As String = ResultGraphUtilities.CommonRangeName(results)
            ' A common range name shared by the results is used as the title when one exists.
            ' Otherwise the localized default title is used.
            If name IsNot Nothing Then
                theBoxPlotGraph.Title.AutomaticMainText = name
            Else
                theBoxPlotGraph.Title.AutomaticMainText = m_StringServer.ResourceString("Graph_Title")
            End If
            theBoxPlotGraph.Title.AutomaticDescriptionText = ResultGraphUtilities.SimulationDescription(Me.Context, Me.m_SimIndex, ResultGraphTitlingMode.SingleCurve, dataSource.NumSimulations)

            ' Automatic formatting
            Dim preferences As GraphingPreferences = Me.Context.Preferences.Graphing
            ' The False argument here always asks for the user-preference colour, whatever
            ' ApplyUserPreferences holds.
            theBoxPlotGraph.Curves(0).AutomaticColor = preferences(AutomaticGraphColor.Boxplot, False)


            theBoxPlotGraph.YAxis.DateScaling = ResultGraphUtilities.AllResultsUseDateFormat(Me.Context, results)
            theBoxPlotGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = ResultGraphUtilities.CommonExcelNumberFormat(results)

            ' Custom error text
            theBoxPlotGraph.CustomErrorText = Nothing
        Catch except As GraphCalculationException
            ' Only GraphCalculationException is turned into on-graph error text. Any other
            ' exception leaves UpdateGraph and reaches the caller.
            theBoxPlotGraph.CustomErrorText = except.Message

        End Try

    End Sub


End Class
