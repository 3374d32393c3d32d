' Manages a summary letter value plot that summarizes several simulated results from one chosen
' simulation. Curve sources are stored with -1 as their simulation index, so m_SimIndex alone
' selects the simulation. Changing SimIndex or CurveSources marks the graph dirty. UpdateGraph
' then rebuilds the shared data source, the title and the axis formatting from those two values.
Imports System.Collections.Generic
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing

'''<summary>Class for managing summary letter value plots.</summary>
Public Class SummaryLetterValueGraphManager
    Inherits GraphManager
    Implements IOneDimensionalCurveGraph

    Private m_SimIndex As Integer
    Private m_CurveSources As New List(Of SimulatedResultReference)
    Private m_StringServer As StringServer

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_SimIndex As Integer, ByVal p_CurveSources As IEnumerable(Of SimulatedResultReference),
                   Optional ByVal p_ApplyUserPreferences As Boolean = True,
                   Optional ByVal p_DoNotDisposeGraph As Boolean = False)
        MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)
        m_SimIndex = p_SimIndex
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.GraphingComponents, "SummaryLetterValueGraphManager")
        m_CurveSources = New List(Of SimulatedResultReference)
        ' Each incoming reference is copied with -1 as its simulation index, so m_SimIndex picks
        ' the simulation rather than the reference.
        For i As Integer = 0 To p_CurveSources.Count - 1
            m_CurveSources.Add(New SimulatedResultReference(p_CurveSources(i), -1))
        Next
        Dim slvGraph As New SummaryLetterValueGraph(GraphUsage.Normal, "", p_Context)
        CompleteGraphSetup(slvGraph, False)
    End Sub

    Public Property SimIndex() As Integer
        Get
            Return m_SimIndex
        End Get
        Set(ByVal value As Integer)
            ' Setting the same index does not trigger a redraw.
            If Not value = m_SimIndex Then
                m_SimIndex = value
                MarkGraphDirty()
            End If
        End Set
    End Property

    Public Property CurveSources() As List(Of SimulatedResultReference) Implements IOneDimensionalCurveGraph.CurveSources
        Get
            ' Returns a copy; changes to it take effect only when the list is assigned back.
            Return New List(Of SimulatedResultReference)(m_CurveSources)
        End Get
        Set(ByVal value As List(Of SimulatedResultReference))
            ' Replaces the earlier sources instead of adding to them, and copies each one with -1
            ' as in the constructor.
            m_CurveSources = New List(Of SimulatedResultReference)
            For i As Integer = 0 To value.Count - 1
                m_CurveSources.Add(New SimulatedResultReference(value(i), -1))
            Next
            MarkGraphDirty()
        End Set
    End Property

    Public ReadOnly Property LetterValueGraph() As SummaryLetterValueGraph
        Get
            Return CType(Me.Graph, SummaryLetterValueGraph)
        End Get
    End Property

    Protected Overrides Sub ApplyGraphingPreferences()
        MyBase.ApplyGraphingPreferences()
        Dim pref As GraphingPreferences = Me.Context.Preferences.Graphing
        Dim LVGraph As SummaryLetterValueGraph = Me.LetterValueGraph
        LVGraph.DisplayCenterlineLabel = pref.LetterValueDisplayCenterlineLabels
        LVGraph.Legend.Visible = pref.LetterValueDisplayLegend
        LVGraph.Legend.InfoPanelActiveView = pref.LetterValueLegendViewString
    End Sub

    Protected Overrides Sub UpdateGraph()
        Dim LVGraph As SummaryLetterValueGraph = Me.LetterValueGraph
        Try
            ' Builds one global data source covering every curve source, and reads the results
            ' separately for the title and the formats.
            Dim dataSource As SummaryLetterValueDataSource = ResultGraphUtilities.CreateSummaryLetterValueDataSource(Me.Context, Me.m_CurveSources, Me.m_SimIndex)
            LVGraph.GlobalDataSource = dataSource
            Dim resultsToGraph As List(Of SimulatedResult) = ResultGraphUtilities.GetResultsFromCurveSourceList(Me.Context, Me.m_CurveSources, Me.m_SimIndex)

            Dim commonRangeName As String = ResultGraphUtilities.CommonRangeName(resultsToGraph)
            ' Uses a range name shared by all results as the title when there is one, and the
            ' localized default title otherwise.
            If commonRangeName IsNot Nothing Then
                LVGraph.Title.AutomaticMainText = commonRangeName
            Else
                LVGraph.Title.AutomaticMainText = m_StringServer.ResourceString("Graph_Title")
            End If
            ' The description counts the simulations reported by the data source.
            LVGraph.Title.AutomaticDescriptionText = ResultGraphUtilities.SimulationDescription(Me.Context, Me.m_SimIndex, ResultGraphTitlingMode.SingleCurve, dataSource.NumSimulations)

            LVGraph.Curves(0).AutomaticColor = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.LetterValue, False)
            LVGraph.YAxis.DateScaling = ResultGraphUtilities.AllResultsUseDateFormat(Me.Context, resultsToGraph)
            LVGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = ResultGraphUtilities.CommonExcelNumberFormat(resultsToGraph)
            LVGraph.CustomErrorText = Nothing

        Catch ex As GraphCalculationException
            LVGraph.CustomErrorText = ex.Message
        End Try
    End Sub

End Class
