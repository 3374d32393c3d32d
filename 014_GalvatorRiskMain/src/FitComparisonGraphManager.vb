' Drives a distribution graph that overlays the fitted input data with one curve per fit result,
' so candidate fits can be compared side by side. The constructor builds or restores the graph.
' The FitResults setter replaces the result list and flags the graph dirty. UpdateGraph rebuilds
' titles, curves and data sources from m_FitInput and m_FitResults, with curve 0 reserved for the
' input data and curves 1 onward holding fits in list order. Any failure during an update is shown
' on the graph as error text instead of propagating.
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native

Public Class FitComparisonGraphManager
    Inherits GraphManager

    ' Public:

    Public Sub New(p_Context As RiskContext,
                   p_FitInput As FitInput,
                   Optional p_GraphSerializationString As String = Nothing,
                   Optional p_ApplyUserPreferences As Boolean = True,
                   Optional p_DoNotDisposeGraph As Boolean = False)
        MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.General, "FitComparisonGraph")
        m_FitInput = p_FitInput
        m_FitResults = New List(Of FitResult)()

        Dim distGraph As DistributionGraph = Nothing

        ' A saved serialization string is tried first. If restoring it throws, distGraph is reset
        ' to Nothing so the block below builds a default graph instead. CompleteGraphSetup
        ' receives True only for a restored graph.
        If Not String.IsNullOrEmpty(p_GraphSerializationString) Then
            Try
                distGraph = New DistributionGraph(GraphUsage.FitComparison, p_GraphSerializationString, Context)
                CompleteGraphSetup(distGraph, True)
            Catch ex As Exception
                ' Eat exception; we'll just re-create graph from scratch
                distGraph = Nothing
            End Try
        End If

        If distGraph Is Nothing Then
            distGraph = New DistributionGraph(GraphUsage.FitComparison, Nothing, Context)
            CompleteGraphSetup(distGraph, False)
        End If
    End Sub

    Public ReadOnly Property FitInput() As FitInput
        Get
            Return m_FitInput
        End Get
    End Property

    Public Property FitResults() As IEnumerable(Of FitResult)
        Get
            Return m_FitResults
        End Get
        Set(value As IEnumerable(Of FitResult))
            ' Copies the sequence into a new list, so later changes to the caller's collection are
            ' not seen. A Nothing value makes the List constructor throw.
            m_FitResults = New List(Of FitResult)(value)
            MarkGraphDirty()
        End Set
    End Property

    Public ReadOnly Property DistributionGraph() As DistributionGraph
        Get
            Return Graph
        End Get
    End Property

    ' GraphManager overrides

    Protected Overrides Sub ApplyGraphingPreferences()
        MyBase.ApplyGraphingPreferences()

        Dim prefs As GraphingPreferences = Context.Preferences.Graphing
        Dim distGraph As DistributionGraph = DistributionGraph
        ' The AUTO_NUM_HISTOGRAM_BINS sentinel selects automatic binning. Any other value is a
        ' fixed bin count narrowed with CShort, which throws OverflowException outside the Short
        ' range.
        If prefs.DistNumHistogramBins = GraphingPreferences.AUTO_NUM_HISTOGRAM_BINS Then
            distGraph.HistogramOptions.NumBinsIsAutomatic = True
        Else
            distGraph.HistogramOptions.NumBins = CShort(prefs.DistNumHistogramBins)
        End If

        distGraph.DistributionDisplayFormat = CType(prefs.DistPreferredFormat, DT.Graphing.DistributionDisplayFormat)

        Dim delimiters As DistributionDelimiterCollection = CType(Me.Graph.Delimiters, DistributionDelimiterCollection)
        delimiters.NumDelimitedCurves = CByte(prefs.DistNumDelimitedCurves)
        delimiters.SetPValues(prefs.DistLeftDelimiter, prefs.DistRightDelimiter, Nothing)
        delimiters.Visible = prefs.DistDisplayDelimiters

        Me.Graph.Legend.InfoPanelActiveView = prefs.DistLegendViewString
        Me.Graph.Legend.TableDefinitionString = prefs.DistLegendTableDefinition
        Me.Graph.Markers.Visible = prefs.DistMarkersEnabled
        Me.Graph.Markers.DefinitionString = CStr(prefs.DistMarkerDefinition)
    End Sub

    Protected Overrides Sub UpdateGraph()
        Dim distGraph As DistributionGraph = DistributionGraph
        Try
            distGraph.Title.AutomaticMainText = m_StringServer.ResourceString("Title", FitInput.Name)
            distGraph.Title.AutomaticDescriptionText = FitGraphUtilities.FitGraphAutomaticDescription(m_FitResults)

            distGraph.XAxis.DateScaling = m_FitInput.ValuesAreDates

            If ApplyUserPreferences Then
                distGraph.SuppressNonCumulativeYAxis = Context.Preferences.Graphing.DistSuppressNonCumulativeYAxis
            End If

            ' Pads the curve list up to MaximumAllowed, adding an input curve first if the graph
            ' is empty and then distribution curves. A restored graph may already hold some
            ' curves, so the loop starts at the current count.
            If distGraph.Curves.Count = 0 Then
                distGraph.Curves.Add(CurveType.FitInputCurve, Nothing, "")
            End If
            Dim startOfLoop As Integer = distGraph.Curves.Count
            For i As Integer = startOfLoop To Me.Graph.Curves.MaximumAllowed - 1
                distGraph.Curves.Add(CurveType.DistributionCurve, Nothing, "")
            Next

            ' The input data source is attached only when curve 0 has none, so later updates leave
            ' it untouched.
            If distGraph.Curves(0).DataSource Is Nothing Then
                distGraph.Curves(0).ChangeDataSource(New FitInputDataSource(m_FitInput.FitInputPtr), m_StringServer.ResourceString("CurveDescription_Input"))
            End If
            ' Result i maps to curve i + 1. Example: with five curves, two results fill curves 1
            ' and 2, and the loop below clears 3 and 4. With six results the loop stops after the
            ' fourth, at curve 4, and the remaining results are not drawn.
            For i As Integer = 0 To m_FitResults.Count - 1
                Dim result As FitResult = m_FitResults(i)
                ' An invalid fit aborts the whole update through the Catch below. Curves assigned
                ' in earlier iterations keep their new sources.
                If Not result.ValidFit Then
                    Throw New PalDisplayableException(m_StringServer.ResourceString("ErrorText_CouldNotFit", result.FitName) & vbCrLf & result.InvalidFitDescription)
                End If
                Dim newDataSource As New DistributionDataSource(result.FitResultPtr)
                Dim curveNum As Integer = i + 1
                distGraph.Curves(curveNum).ChangeDataSource(newDataSource, result.FitName)

                If curveNum >= Me.Graph.Curves.Count - 1 Then
                    Exit For
                End If
            Next

            ' Clears curves left over from a previous, longer result list so stale fits are not
            ' drawn. It starts at Count + 1 because curve 0 holds the input.
            For i As Integer = m_FitResults.Count + 1 To distGraph.Curves.Count - 1
                distGraph.Curves(i).ChangeDataSource(Nothing, Nothing)
            Next

            FitGraphUtilities.ConfigureAutomaticColors(Context, distGraph, ApplyUserPreferences)

            ' Clearing the error text on success removes any message left by an earlier failed
            ' update.
            distGraph.CustomErrorText = Nothing
        Catch ex As Exception
            distGraph.CustomErrorText = ex.Message
        End Try
    End Sub

    ' Private:

    Private m_StringServer As StringServer

    Private m_FitInput As FitInput
    Private m_FitResults As List(Of FitResult)
End Class
