' Manages a scatter graph of paired simulated results and rebuilds its titles, axes and curves
' each time UpdateGraph runs after a property setter marks the graph dirty. CurveSources,
' PrimarySimIndex and HighlightOptions hold the shared state. ResultsList turns the sources into
' TwoDSimulatedResult objects, and the active highlight mode decides which of three curve builders
' fills the curve slots. The standard builder draws one curve per result. The conditional
' sensitivity and user scenario builders draw all samples on curve 0 and overlay chosen iteration
' subsets as filled circles on later curves. Any exception during an update is caught, and its
' message is shown as the graph's error text instead of a chart.
Imports System.Collections.Generic
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Simulation
Imports Galvator.DT.Simulation.OutputSimResults

'''<summary>Class for managing scatter graphs.</summary>
Public Class ScatterGraphManager
    Inherits GraphManager
    Implements ITwoDimensionalCurveGraph

    ''' <summary>
    ''' Kept as a private copy, because the property copies on both get and set; callers can change
    ''' it only through the setter, which marks the graph dirty. Element 0 is the primary source and
    ''' must exist for PrimarySimIndex and ResultsList to work.
    ''' </summary>
    Private m_CurveSources As List(Of TwoDSimulatedResultReference)
    ''' <summary>
    ''' The setter never leaves this Nothing; it substitutes a default instance instead.
    ''' </summary>
    Private m_HighlightOptions As ScatterGraphHighlightOptions
    Private m_StringServer As StringServer

    Public Sub New(ByVal p_Context As RiskContext, ByVal p_CurveSources As List(Of TwoDSimulatedResultReference),
                   Optional ByVal p_ApplyUserPreferences As Boolean = True,
                   Optional ByVal p_DoNotDisposeGraph As Boolean = False)
        MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)
        m_CurveSources = New List(Of TwoDSimulatedResultReference)
        ' Goes through the property so the caller's list is copied rather than shared.
        Me.CurveSources = p_CurveSources
        m_HighlightOptions = New ScatterGraphHighlightOptions
        m_StringServer = p_Context.CreateStringServer(LocalizedStringCategory.GraphingComponents, "ScatterGraph")
        Dim ScatterGraph As New ScatterGraph(GraphUsage.Normal, "", p_Context)
        CType(ScatterGraph.Delimiters, ScatterDelimiters).NumDelimitedCurves = 4
        CompleteGraphSetup(ScatterGraph, False)
    End Sub

    ''' <summary>
    ''' Assigning Nothing installs a fresh ScatterGraphHighlightOptions, so later code can read its
    ''' fields without null checks. Any assignment marks the graph dirty, even when it reassigns the
    ''' same object.
    ''' </summary>
    Public Property HighlightOptions() As ScatterGraphHighlightOptions
        Get
            Return m_HighlightOptions
        End Get
        Set(ByVal value As ScatterGraphHighlightOptions)
            If value Is Nothing Then
                m_HighlightOptions = New ScatterGraphHighlightOptions()
            Else
                m_HighlightOptions = value
            End If
            MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Resolves which overlay UpdateGraph actually draws. The result is None unless a specific
    ''' simulation is selected and the options exist and are enabled; only then does the configured
    ''' HighlightMode apply. For example, an enabled UserScenario highlight with PrimarySimIndex -1
    ''' still yields None.
    ''' </summary>
    Public ReadOnly Property ActualScenarioOverlayMode() As ScatterGraphScenarioHighlightMode
        Get
            If PrimarySimIndex = -1 Then
                'This would be odd. If we're not using a specific simulation, we cannot specify a highlight.
                Return ScatterGraphScenarioHighlightMode.None
            Else
                If m_HighlightOptions Is Nothing Then
                    Return ScatterGraphScenarioHighlightMode.None
                Else
                    If m_HighlightOptions.Enabled = False Then
                        Return ScatterGraphScenarioHighlightMode.None
                    Else
                        Return m_HighlightOptions.HighlightMode
                    End If
                End If
            End If
        End Get
    End Property

    Public Property CurveSources() As List(Of TwoDSimulatedResultReference) Implements ITwoDimensionalCurveGraph.CurveSources
        Get
            ' Returns a copy, so adding to or removing from the returned list does not affect the
            ' graph; assign the list back to apply changes.
            Return New List(Of TwoDSimulatedResultReference)(m_CurveSources)
        End Get
        Set(ByVal value As List(Of TwoDSimulatedResultReference))
            m_CurveSources = New List(Of TwoDSimulatedResultReference)(value)
            MarkGraphDirty()
        End Set
    End Property

    ''' <summary>
    ''' Read from the X reference of the first source, so it throws on an empty source list. A value
    ''' of -1 means no single simulation is chosen.
    ''' </summary>
    Public Property PrimarySimIndex() As Integer
        Get
            Return m_CurveSources(0).X.SimIndex
        End Get
        Set(ByVal value As Integer)
            ' Setting the current value does nothing and does not mark the graph dirty.
            If Not PrimarySimIndex = value Then
                'If we change one, change them all. This means we can use the total number of items as normal. Also,
                'code will be simpler if we just assume this invariant: that all sources use a specific simulation,
                'or they all don't.
                m_CurveSources(0) = New TwoDSimulatedResultReference(m_CurveSources(0), value)
                ' Each reference is replaced by a new one carrying the new index rather than being
                ' changed in place.
                For i As Integer = 0 To m_CurveSources.Count - 1
                    m_CurveSources(i) = New TwoDSimulatedResultReference(m_CurveSources(i), value)
                Next
                MarkGraphDirty()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Typed view of the base Graph; the cast fails if Graph holds any other graph type.
    ''' </summary>
    Public ReadOnly Property ScatterGraph() As ScatterGraph
        Get
            Return CType(Me.Graph, ScatterGraph)
        End Get
    End Property

    ''' <summary>
    ''' Applies the base preferences first, then the scatter-specific ones: delimiter visibility and
    ''' the legend's info panel view.
    ''' </summary>
    Protected Overrides Sub ApplyGraphingPreferences()
        MyBase.ApplyGraphingPreferences()
        Dim pref As GraphingPreferences = Me.Context.Preferences.Graphing
        Dim ScatterGraph As ScatterGraph = Me.ScatterGraph
        ScatterGraph.Delimiters.Visible = pref.ScatterDisplayDelimiters
        ScatterGraph.Legend.InfoPanelActiveView = pref.ScatterLegendViewString
    End Sub

    ''' <summary>
    ''' Rebuilds the whole graph from the current state in a fixed order. Results and titling mode
    ''' come first, because titles, axes and the curve builders all depend on them. Then come the
    ''' titles, the axes, a reset of every curve slot and finally the mode-specific curve builder.
    ''' </summary>
    Protected Overrides Sub UpdateGraph()
        Dim ScatterGraph As ScatterGraph = Me.ScatterGraph

        Try
            Dim graphMode As ScatterGraphScenarioHighlightMode = Me.ActualScenarioOverlayMode
            ' Throws at resultsToGraph(0) when ResultsList returns no results; the catch below
            ' turns that into error text.
            Dim resultsToGraph As List(Of TwoDSimulatedResult) = Me.ResultsList(graphMode)
            Dim firstResult As TwoDSimulatedResult = resultsToGraph(0)
            Dim titlingMode As ResultGraphTitlingMode = ResultGraphUtilities.DetermineResultGraphTitlingMode(resultsToGraph)

            'Special case: see if the results from several different curves are the same - if, e.g., we're doing a
            'correlation analysis
            Dim mutlipleCurvesWithMatchingY As Boolean = False
            ' Only the multi-curve titling modes can share a Y output, so single curves and
            ' same-source comparisons skip this check.
            If titlingMode = ResultGraphTitlingMode.MutlipleCurvesArbitrary _
                Or titlingMode = ResultGraphTitlingMode.MultipleCurvesDifferentSourcesSameSimulation Then
                'this is sort of a weird test, since we still need to compare distributions; for now,
                'we just compare whether the source outputs are the same.
                If resultsToGraph.Count > 1 Then
                    Dim y As New List(Of SimulatedResult)
                    For Each redResult As TwoDSimulatedResult In resultsToGraph
                        y.Add(redResult.Y)
                    Next
                    ' True when every curve's Y result is the same. This switches the title, the Y
                    ' axis and the curve labels to the comparison wording below.
                    mutlipleCurvesWithMatchingY = ResultGraphUtilities.AllResultsSame(y)
                End If
            End If

            'title
            If mutlipleCurvesWithMatchingY Then
                ' Names the shared Y once in the title, using the first result's Y. The argument
                ' is True only in the arbitrary multi-curve mode.
                ScatterGraph.Title.AutomaticMainText = m_StringServer.ResourceString("Title_MultipleComparison",
                                                                                      firstResult.Y.DescriptionForGraph(titlingMode = ResultGraphTitlingMode.MutlipleCurvesArbitrary))
            Else
                ScatterGraph.Title.AutomaticMainText = ResultGraphUtilities.StandardTitleText(firstResult, titlingMode,
                                                                                               m_StringServer.ResourceString("Title_ScatterComparison"))
            End If

            'description
            Dim descriptiveText As String = Nothing
            ' Uses the same mode as the curve builder chosen further down, so the description
            ' matches the overlay that is drawn.
            Select Case Me.ActualScenarioOverlayMode
                Case ScatterGraphScenarioHighlightMode.None
                    descriptiveText = ""
                Case ScatterGraphScenarioHighlightMode.ConditionalSensitivity
                    descriptiveText = m_StringServer.ResourceString("TitleDescription_ConditionalSensitivity")
                Case ScatterGraphScenarioHighlightMode.UserScenario
                    descriptiveText = m_StringServer.ResourceString("TitleDescription_UserScenario", m_HighlightOptions.UserScenario.Description(Context))
            End Select
            Dim simulationText As String = ResultGraphUtilities.SimulationDescription(Context, PrimarySimIndex, titlingMode, resultsToGraph.Count)
            If Not String.IsNullOrEmpty(simulationText) Then
                ' Adds a line break only when both parts are non-empty. With no overlay the text
                ' is just the simulation text; with a user scenario it is the scenario line, a
                ' CrLf, then the simulation line.
                descriptiveText &= If(descriptiveText = "", "", vbCrLf) & simulationText
            End If
            ScatterGraph.Title.AutomaticDescriptionText = descriptiveText

            'x axis
            ScatterGraph.XAxis.DateScaling = firstResult.X.FormatAsDate
            ' Date scaling and number format for the X axis follow the first result only.
            ScatterGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = firstResult.X.ExcelNumberFormat
            ' The X axis gets a title only in single-curve mode or when one source is compared
            ' across simulations; other modes leave it blank.
            If titlingMode = ResultGraphTitlingMode.MultipleCurvesSameSourceDifferentSimulations _
                Or titlingMode = ResultGraphTitlingMode.SingleCurve Then
                ScatterGraph.XAxis.AutomaticTitleText = firstResult.X.DescriptionForGraph
            Else
                ScatterGraph.XAxis.AutomaticTitleText = ""
            End If

            'y axis
            ScatterGraph.YAxis.DateScaling = firstResult.Y.FormatAsDate
            ScatterGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticYDimensioned) = firstResult.Y.ExcelNumberFormat
            ' The Y axis is titled in the same two modes and also when all curves share one Y
            ' output.
            If titlingMode = ResultGraphTitlingMode.MultipleCurvesSameSourceDifferentSimulations _
                Or titlingMode = ResultGraphTitlingMode.SingleCurve _
                Or mutlipleCurvesWithMatchingY Then
                ScatterGraph.YAxis.AutomaticTitleText = firstResult.Y.DescriptionForGraph
            Else
                ScatterGraph.YAxis.AutomaticTitleText = ""
            End If

            'curves
            For i As Integer = 0 To ScatterGraph.Curves.MaximumAllowed - 1
                ' Adds any missing slots first, so every index up to MaximumAllowed - 1 exists for
                ' the builders to fill.
                If i > ScatterGraph.Curves.Count - 1 Then
                    ScatterGraph.Curves.Add(CurveType.ScatterCurve, Nothing)
                End If
                ' Clearing every slot on each update stops curves or highlight point styles from
                ' an earlier update from surviving when fewer curves are drawn now.
                ScatterGraph.Curves(i).ChangeDataSource(Nothing, Nothing)
                ScatterGraph.Curves(i).AutomaticPointStyle = PointStyle.None
            Next
            Dim curvesToDraw As Integer = ScatterGraph.Curves.CountWithDataSource
            Select Case Me.ActualScenarioOverlayMode
                Case ScatterGraphScenarioHighlightMode.None
                    UpdateGraphCurves_Standard(resultsToGraph, titlingMode, mutlipleCurvesWithMatchingY)
                Case ScatterGraphScenarioHighlightMode.ConditionalSensitivity
                    UpdateGraphCurves_ConditionalSensitivity(firstResult, titlingMode)
                Case ScatterGraphScenarioHighlightMode.UserScenario
                    UpdateGraphCurves_Scenario(firstResult, titlingMode)
                Case Else
                    ' Reached only for a mode value outside the three handled cases; the catch
                    ' turns this exception into error text.
                    Throw New ArgumentOutOfRangeException("ScatterGraphType")
            End Select

            'success
            ScatterGraph.CustomErrorText = Nothing
        Catch ex As Exception
            ' Any failure, including GraphCalculationException from the data source builders, is
            ' shown through its message as the graph's error text.
            ScatterGraph.CustomErrorText = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Fills curve i from result i, so the number of results must not exceed the curve slots reset
    ''' in UpdateGraph.
    ''' </summary>
    Private Sub UpdateGraphCurves_Standard(ByVal p_ResultsToGraph As List(Of TwoDSimulatedResult), ByVal p_TitlingMode As ResultGraphTitlingMode, ByVal p_MultipleCurvesWithCommonYResult As Boolean)
        Dim scatterGraph As ScatterGraph = Me.ScatterGraph
        For i As Integer = 0 To p_ResultsToGraph.Count - 1
            Dim curve As GraphCurve = scatterGraph.Curves(i)
            Dim redResult As TwoDSimulatedResult = p_ResultsToGraph(i)
            Dim dataSource As ScatterDataSource = CreateStandardScatterDataSource(redResult)
            ' With a common Y, each curve is named by its X source inside the comparison wording;
            ' otherwise it is named by the full result description.
            Dim curveDescription As String = If(p_MultipleCurvesWithCommonYResult,
                                                m_StringServer.ResourceString("CurveDescription_MultipleComparison", ResultGraphUtilities.StandardCurveDescription(redResult.X, p_TitlingMode)),
                                                ResultGraphUtilities.StandardCurveDescription(redResult, p_TitlingMode))
            curve.ChangeDataSource(dataSource, curveDescription)
            ' Info panel labels mention the simulation only in modes where curves can come from
            ' different simulations.
            Dim infoPanelDescriptionIncludesSims As Boolean = p_TitlingMode = ResultGraphTitlingMode.MultipleCurvesSameSourceDifferentSimulations _
                    Or p_TitlingMode = ResultGraphTitlingMode.MutlipleCurvesArbitrary
            If p_MultipleCurvesWithCommonYResult Then
                curve.InfoPanelXLabel = curveDescription
                curve.InfoPanelYLabel = redResult.Y.DescriptionForGraph(infoPanelDescriptionIncludesSims)
                ' With a shared Y, only the last curve shows Y data in the info panel. For three
                ' curves, curves 0 and 1 are suppressed and curve 2 shows it.
                curve.InfoPanelYDataSuppressed = i < (p_ResultsToGraph.Count - 1)
            Else
                curve.InfoPanelXLabel = redResult.X.DescriptionForGraph(infoPanelDescriptionIncludesSims)
                curve.InfoPanelYLabel = redResult.Y.DescriptionForGraph(infoPanelDescriptionIncludesSims)
                curve.InfoPanelYDataSuppressed = False
            End If
        Next
        ' Only curve 0 is given the normal scatter color here; the other curves are not colored by
        ' this method.
        scatterGraph.Curves(0).AutomaticColor = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.ScatterNormal, Not Me.ApplyUserPreferences)
    End Sub

    ''' <summary>
    ''' Draws all samples on curve 0, then adds curves 1 and 2 for the bins with the lowest and
    ''' highest statistic of Y conditioned on X. If no conditional result matches the X input, only
    ''' curve 0 is drawn.
    ''' </summary>
    Private Sub UpdateGraphCurves_ConditionalSensitivity(ByVal p_ResultToGraph As TwoDSimulatedResult, ByVal p_TitlingMode As ResultGraphTitlingMode)
        Dim scatterGraph As ScatterGraph = Me.ScatterGraph

        'main curve
        Dim xName As String = ResultGraphUtilities.StandardCurveDescription(p_ResultToGraph.X, p_TitlingMode)
        Dim yName As String = ResultGraphUtilities.StandardCurveDescription(p_ResultToGraph.Y, p_TitlingMode)
        Dim mainCurve As GraphCurve = scatterGraph.Curves(0)
        Dim mainDataSource As ScatterDataSource = CreateStandardScatterDataSource(p_ResultToGraph)
        mainCurve.ChangeDataSource(mainDataSource, m_StringServer.ResourceString("CurveDescription_AllValues"))
        mainCurve.InfoPanelXLabel = xName & ControlChars.CrLf & m_StringServer.ResourceString("CurveDescription_AllValues")
        mainCurve.InfoPanelYLabel = yName & ControlChars.CrLf & m_StringServer.ResourceString("CurveDescription_AllValues")
        mainCurve.AutomaticColor = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.ScatterNormal, Not Me.ApplyUserPreferences)

        'conditional sensitivity curves
        Dim conditionalResults As ConditionalSensitivityResults = CalculateConditionalSensitivityResults(p_ResultToGraph)
        If conditionalResults IsNot Nothing Then
            'Find the extreme values
            Dim minValue As Double = Double.PositiveInfinity
            Dim maxValue As Double = Double.NegativeInfinity
            Dim minValueIndex As Integer = -1
            Dim maxValueIndex As Integer = -1
            ' Strict comparisons keep the first bin on ties, so stat values {3, 7, 7, 1} give a
            ' max index of 1 and a min index of 3. Because both searches start from infinities,
            ' the first finite value sets both indices.
            For i As Integer = 0 To conditionalResults.BinDataList.Length - 1
                Dim binData As ConditionalSensitivityResults.BinData = conditionalResults.BinDataList(i)
                If binData.StatValue < minValue Then
                    minValue = binData.StatValue
                    minValueIndex = i
                End If
                If binData.StatValue > maxValue Then
                    maxValue = binData.StatValue
                    maxValueIndex = i
                End If
            Next
            ' Both indices stay -1 when the bin list is empty or every statistic is NaN, since
            ' comparisons with NaN are false.
            If minValueIndex = -1 Or maxValueIndex = -1 Then Throw New GraphCalculationException(Context, GraphCalculationStatus.CalculationError)

            'Create the curve for each extreme and style it
            Dim numBins As Integer = conditionalResults.BinDataList.Length
            ' Each description shows the bin's percent band of the input. With a single bin, min
            ' and max are the same bin, so both curves show the same points.
            Dim minValueDescription As String = ConditionalCurveDescription(minValueIndex, numBins)
            Dim maxValueDescription As String = ConditionalCurveDescription(maxValueIndex, numBins)
            Dim minCurve As GraphCurve = scatterGraph.Curves(1)
            ' The bin's iterations are used as indexes into the raw sample order read by
            ' CreateScatterDataSourceFromSubset.
            minCurve.ChangeDataSource(CreateScatterDataSourceFromSubset(p_ResultToGraph, conditionalResults.BinDataList(minValueIndex).Iterations), minValueDescription)
            minCurve.AutomaticPointStyle = PointStyle.CircleFilled
            minCurve.InfoPanelXLabel = xName & ControlChars.CrLf & minValueDescription
            minCurve.InfoPanelYLabel = yName & ControlChars.CrLf & minValueDescription
            ' The low bin gets the primary highlight color and the high bin the secondary one.
            minCurve.AutomaticColor = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.ScatterHighlightPrimary, Not Me.ApplyUserPreferences)
            Dim maxCurve As GraphCurve = scatterGraph.Curves(2)
            maxCurve.ChangeDataSource(CreateScatterDataSourceFromSubset(p_ResultToGraph, conditionalResults.BinDataList(maxValueIndex).Iterations), maxValueDescription)
            maxCurve.AutomaticPointStyle = PointStyle.CircleFilled
            maxCurve.InfoPanelXLabel = xName & ControlChars.CrLf & maxValueDescription
            maxCurve.InfoPanelYLabel = yName & ControlChars.CrLf & maxValueDescription
            maxCurve.AutomaticColor = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.ScatterHighlightSecondary, Not Me.ApplyUserPreferences)
        End If
    End Sub

    ''' <summary>
    ''' Turns a bin index into its percent range of the input. Bin 2 of 5 gives 2/5 and 3/5, which
    ''' P0 formats as about 40% and 60% in the current culture.
    ''' </summary>
    Private Function ConditionalCurveDescription(ByVal p_BinIndex As Integer, ByVal p_NumBins As Integer) As String
        Return m_StringServer.ResourceString("CurveDescription_ConditionalInputBounds",
                                        Format$(p_BinIndex / p_NumBins, "P0"), Format$((p_BinIndex + 1) / p_NumBins, "P0"))
    End Function

    ''' <summary>
    ''' Draws the same main curve as the conditional sensitivity view; curve 1 overlays the
    ''' iterations whose Y value falls inside the user scenario.
    ''' </summary>
    Private Sub UpdateGraphCurves_Scenario(ByVal p_ResultToGraph As TwoDSimulatedResult, ByVal p_TitlingMode As ResultGraphTitlingMode)
        Dim scatterGraph As ScatterGraph = Me.ScatterGraph

        'main curve
        Dim xName As String = ResultGraphUtilities.StandardCurveDescription(p_ResultToGraph.X, p_TitlingMode)
        Dim yName As String = ResultGraphUtilities.StandardCurveDescription(p_ResultToGraph.Y, p_TitlingMode)
        Dim mainCurve As GraphCurve = scatterGraph.Curves(0)
        Dim mainDataSource As ScatterDataSource = CreateStandardScatterDataSource(p_ResultToGraph)
        mainCurve.ChangeDataSource(mainDataSource, m_StringServer.ResourceString("CurveDescription_AllValues"))
        mainCurve.InfoPanelXLabel = xName & ControlChars.CrLf & m_StringServer.ResourceString("CurveDescription_AllValues")
        mainCurve.InfoPanelYLabel = yName & ControlChars.CrLf & m_StringServer.ResourceString("CurveDescription_AllValues")
        mainCurve.AutomaticColor = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.ScatterNormal, Not Me.ApplyUserPreferences)

        'highlighted curve
        Dim scenario As ScenarioDefinition = m_HighlightOptions.UserScenario
        ' Matching uses the Y output only; the X values for those iterations are then looked up by
        ' the same index.
        Dim iterations As Integer() = GetIterationsThatMatchScenario(p_ResultToGraph.Y, scenario)
        Dim highlightedCurveDescription As String = scenario.Description(Context)
        Dim highlightedCurve As GraphCurve = scatterGraph.Curves(1)
        highlightedCurve.ChangeDataSource(CreateScatterDataSourceFromSubset(p_ResultToGraph, iterations), highlightedCurveDescription)
        highlightedCurve.AutomaticPointStyle = PointStyle.CircleFilled
        highlightedCurve.InfoPanelXLabel = xName & ControlChars.CrLf & highlightedCurveDescription
        highlightedCurve.InfoPanelYLabel = yName & ControlChars.CrLf & highlightedCurveDescription
        highlightedCurve.AutomaticColor = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.ScatterHighlightSecondary, Not Me.ApplyUserPreferences)
    End Sub

    ''' <summary>
    ''' Builds the results to draw in one of three ways. With PrimarySimIndex -1, the primary source
    ''' is repeated once per completed simulation, up to 10, and the other sources are ignored. With
    ''' a highlight overlay, only the primary source is used. Otherwise every source is used, and a
    ''' later source whose own index is -1 falls back to the primary's simulation.
    ''' </summary>
    Private Function ResultsList(ByVal p_ScenarioOverlayMode As ScatterGraphScenarioHighlightMode) As List(Of TwoDSimulatedResult)
        Dim results As New List(Of TwoDSimulatedResult)
        Dim primaryRes As TwoDSimulatedResultReference = m_CurveSources(0)
        ' For example, 25 completed simulations give 10 results and 3 give 3. Zero completed
        ' simulations give an empty list, which makes UpdateGraph show error text.
        Dim primaryResNumSims As Integer = System.Math.Min(Context.SimulationResults.NumCompletedSimulations, 10)

        If PrimarySimIndex = -1 Then
            For i As Integer = 0 To primaryResNumSims - 1
                results.Add(New TwoDSimulatedResult(Context, primaryRes, i))
            Next
        ElseIf Not p_ScenarioOverlayMode = ScatterGraphScenarioHighlightMode.None Then
            results.Add(New TwoDSimulatedResult(Context, m_CurveSources(0)))
        Else
            For i As Integer = 0 To m_CurveSources.Count - 1
                Dim curResRef As TwoDSimulatedResultReference = m_CurveSources(i)
                If i = 0 Then
                    results.Add(New TwoDSimulatedResult(Context, curResRef))
                Else
                    Dim simItem As Integer = curResRef.X.SimIndex
                    If simItem = -1 Then simItem = primaryRes.X.SimIndex
                    results.Add(New TwoDSimulatedResult(Context, curResRef, simItem))
                End If
            Next
        End If

        Return results
    End Function

#Region "Data sources"

    ''' <summary>
    ''' Pairs X and Y samples by position into a 2-by-N array, with row 0 holding X and row 1
    ''' holding Y. Mismatched lengths raise a calculation error rather than drawing misaligned
    ''' points.
    ''' </summary>
    Private Function CreateStandardScatterDataSource(ByVal p_Result As TwoDSimulatedResult) As ScatterDataSource
        Dim x As Double() = p_Result.X.GetSamples()
        Dim y As Double() = p_Result.Y.GetSamples()
        If Not x.Length = y.Length Then Throw New GraphCalculationException(Context, GraphCalculationStatus.CalculationError)
        Dim actualNumPoints As Integer = x.Length
        Dim curvePoints(1, actualNumPoints - 1) As Double
        For i As Integer = 0 To actualNumPoints - 1
            curvePoints(0, i) = x(i)
            curvePoints(1, i) = y(i)
        Next
        Return New ScatterDataSource(curvePoints, Double.NaN, Double.NaN)
    End Function

    Private Function CreateScatterDataSourceFromSubset(ByVal p_Result As TwoDSimulatedResult, ByVal p_Iterations As Integer()) As ScatterDataSource
        ' Uses the same GetSamples arguments as GetIterationsThatMatchScenario, so an iteration
        ' index addresses the same sample in X, Y and the match list.
        Dim allX As Double() = p_Result.X.GetSamples(True, False, False)
        Dim allY As Double() = p_Result.Y.GetSamples(True, False, False)
        ' An empty iteration array gives a curve with no points.
        Dim actualNumPoints As Integer = p_Iterations.Length
        Dim curvePoints(1, actualNumPoints - 1) As Double
        For i As Integer = 0 To actualNumPoints - 1
            Dim realIteration As Integer = p_Iterations(i)
            curvePoints(0, i) = allX(realIteration)
            curvePoints(1, i) = allY(realIteration)
        Next
        Return New ScatterDataSource(curvePoints, Double.NaN, Double.NaN)
    End Function

#End Region

#Region "Conditional sensitivity calculations"

    ''' <summary>
    ''' Requests conditional sensitivity of Y against every input using the highlight settings, then
    ''' keeps the result whose input index equals X's item index. Returns Nothing when X is not
    ''' among the inputs.
    ''' </summary>
    Private Function CalculateConditionalSensitivityResults(ByVal p_ResultToGraph As TwoDSimulatedResult) As ConditionalSensitivityResults
        Dim settings As SensitivitySettings = Me.HighlightOptions.ConditionalSensitivitySettings
        Dim allResults As ConditionalSensitivityResults() = p_ResultToGraph.Y.GetConditionalSensitivityResults(settings.NumDivisions, settings.Statistic, settings.Percentile, 16)
        For Each result As ConditionalSensitivityResults In allResults
            If result.InputIndex = p_ResultToGraph.X.ItemIndex Then Return result
        Next
        Return Nothing
    End Function

#End Region

#Region "Scenario calculations"

    ''' <summary>
    ''' Returns, in ascending order, the indexes of samples that lie inside the scenario bounds,
    ''' with both ends inclusive. A percentile scenario first converts its bounds to values through
    ''' PtoX.
    ''' </summary>
    Private Function GetIterationsThatMatchScenario(ByVal p_OutputResult As SimulatedResult, ByVal m_Scenario As ScenarioDefinition) As Integer()
        Dim allValues As Double() = p_OutputResult.GetSamples(True, False, False)
        Dim numSamples As Integer = allValues.Length
        Dim matchingIterations(numSamples - 1) As Integer
        Dim scenarioMin, scenarioMax As Double
        If m_Scenario.IsPercentile Then
            scenarioMin = p_OutputResult.PtoX(m_Scenario.LowerBound)
            scenarioMax = p_OutputResult.PtoX(m_Scenario.UpperBound)
        Else
            scenarioMin = m_Scenario.LowerBound
            scenarioMax = m_Scenario.UpperBound
        End If
        Dim j As Integer = 0
        ' Example: values {5, 12, 8, 20} with bounds 6 to 15 match indexes 1 and 2, so j ends at
        ' 2.
        For i As Integer = 0 To numSamples - 1
            If scenarioMin <= allValues(i) And allValues(i) <= scenarioMax Then
                matchingIterations(j) = i
                j += 1
            End If
        Next
        ' Trims the array to the j matches; with no matches j is 0 and the result is an empty
        ' array.
        ReDim Preserve matchingIterations(j - 1)
        Return matchingIterations
    End Function

#End Region

End Class
