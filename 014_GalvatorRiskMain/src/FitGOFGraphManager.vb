' Drives a distribution graph of a goodness-of-fit test statistic's bootstrap samples, with a
' custom marker and a delimiter placed at the observed test value. The constructor builds or
' restores the graph, then hides the legend, adds the marker and sets shading outside the
' delimiters. Setting TestStatistic raises m_SourceChanged and flags the graph dirty. UpdateGraph
' validates the statistic, rebuilds the curve, delimiter and marker only while that flag is set,
' and reports any failure as graph error text.
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Native

Public Class FitGOFGraphManager
    Inherits GraphManager

    ' Public: 

    Public Sub New(p_Context As RiskContext,
                   Optional p_GraphSerializationString As String = Nothing,
                   Optional p_ApplyUserPreferences As Boolean = True,
                   Optional p_DoNotDisposeGraph As Boolean = False)
        MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.General, "FitGOFGraph")

        Dim distGraph As DistributionGraph = Nothing

        ' Falls back to a fresh graph if the saved string is empty or fails to restore.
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

        ' These run after either construction path, so restored graphs get them too.
        distGraph.Legend.Visible = False
        distGraph.Markers.AddCustomMarker("FitValue", True, m_StringServer.ResourceString("CustomMarker_Name"))
        CType(distGraph.Delimiters, DistributionDelimiterCollection).ShadingStyle = DelimiterShadingStyle.OutsideDelimiters
    End Sub

    Public Property TestStatistic() As FitTestStatistic
        Get
            Return m_TestStatistic
        End Get
        Set(value As FitTestStatistic)
            ' Uses a reference comparison, so assigning the same object again neither sets
            ' m_SourceChanged nor marks the graph dirty.
            If value Is m_TestStatistic Then Return
            m_TestStatistic = value
            m_SourceChanged = True
            MarkGraphDirty()
        End Set
    End Property

    Public ReadOnly Property DistributionGraph() As DistributionGraph
        Get
            Return Graph
        End Get
    End Property

    ' GraphManager overrides:

    Protected Overrides Sub ApplyGraphingPreferences()
        ' Adds nothing to the base preferences, so the delimiter, legend and marker setup from the
        ' constructor and UpdateGraph stay in place.
        MyBase.ApplyGraphingPreferences()
    End Sub

    Protected Overrides Sub UpdateGraph()
        Dim distGraph As DistributionGraph = DistributionGraph
        Try
            ' Checks run in this order: no selection, invalid fit, failed bootstrap refit,
            ' non-finite bootstrap values. Each one throws a displayable exception that the Catch
            ' turns into the graph's error text.
            If TestStatistic Is Nothing Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("ErrorText_NoItemSelected"))
            End If
            If Not TestStatistic.FitResult.ValidFit Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("ErrorText_InvalidFit", TestStatistic.FitResult.InvalidFitDescription))
            End If
            If TestStatistic.FitResult.BootstrapStatus = FitBootstrapStatus.Failed Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("ErrorText_UnableToRefitBootstrapSamples"))
            End If
            If TestStatistic.BootstrapHasSomeBadValues Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("ErrorText_BootstrapHasInfiniteValues"))
            End If

            ' A throw above skips the reset at the end of this block. m_SourceChanged therefore
            ' stays True, and the next update retries the full rebuild.
            If m_SourceChanged Then
                distGraph.Title.AutomaticMainText = TestStatistic.FitResult.FitName & " - " & EnumText.FitStatistic(Context, TestStatistic.FitStatistic, FitStatisticDescriptionFormat.Abbreviation)
                distGraph.Title.AutomaticDescriptionText = m_StringServer.ResourceString("TitleDescription", TestStatistic.FitResult.ParentCollection.BootstrapNumResamples)
                distGraph.XAxis.ScalingIsAutomatic = True
                distGraph.YAxis.ScalingIsAutomatic = True

                If distGraph.Curves.Count = 0 Then
                    distGraph.Curves.Add(CurveType.SimResultCurve, Nothing, "")
                End If
                distGraph.Curves(0).ChangeDataSource(New SimResultDataSource(TestStatistic.BootstrapDataSnapshot), m_StringServer.ResourceString("CurveDescription"))
                ' Placing the right delimiter at positive infinity leaves the test value as the
                ' only finite boundary.
                CType(distGraph.Delimiters, DistributionDelimiterCollection).SetXValues(TestStatistic.TestValue, Double.PositiveInfinity)
                ' The marker label shows the test value formatted with the N4 format string, and
                ' the marker sits at that same x value.
                distGraph.Curves(0).CustomMarkerSetData("FitValue", m_StringServer.ResourceString("CustomMarker_Text", DT.Core.FormatUtil.FormatSimpleValue(TestStatistic.TestValue, False, Context, "N4")), TestStatistic.TestValue)

                m_SourceChanged = False
            End If

            ' Applied on every update, unlike the source-dependent settings above.
            If ApplyUserPreferences Then
                distGraph.SuppressNonCumulativeYAxis = Context.Preferences.Graphing.DistSuppressNonCumulativeYAxis
            End If

            distGraph.CustomErrorText = Nothing
        Catch ex As Exception
            distGraph.CustomErrorText = ex.Message
        End Try
    End Sub

    ' Private: 

    Private m_StringServer As StringServer

    Private m_TestStatistic As FitTestStatistic
    Private m_SourceChanged As Boolean = True
End Class
