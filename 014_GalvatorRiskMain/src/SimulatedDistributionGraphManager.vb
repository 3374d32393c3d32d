Option Strict On

Imports System.Drawing
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports Galvator.DT.Simulation

''' <summary>A GraphManager specific to graphing one or more SimulatedResults as curves on a new DistributionGraph.</summary>
Public Class SimulatedDistributionGraphManager : Inherits GraphManager
  Implements IOneDimensionalCurveGraph

  ''' <param name="m_PrimarySimResult">The result to use when initializing the graph.  Configures the graph to display this result and its theoretical input.</param>
  ''' <param name="p_ApplyUserPreferences">Determines whether the GraphManager will apply user-level formatting preferences
  ''' that are stored in the UserPreference system to the distribution graph.</param>
  ''' <param name="p_DoNotDisposeGraph">If true, and if the GraphManager was constructed with an existing DistributionGraph,
  ''' the GraphManager will not call Dispose on the DistributionGraph when the GraphManager is disposed (ie, when this method 
  ''' is called).</param>
  Public Sub New(m_PrimarySimResult As SimulatedResult, _
                 Optional p_ApplyUserPreferences As Boolean = True, _
                 Optional p_SerializedGraph As SerializedGraph = Nothing, _
                 Optional p_DoNotDisposeGraph As Boolean = False, _
                 Optional p_RiskOptOverlayPermitted As Boolean = False)

    MyBase.New(m_PrimarySimResult.Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)
    Me.m_RiskOptOverlayPermitted = p_RiskOptOverlayPermitted

    ' try to restore from serialized graph
    Dim l_DistGraph As DistributionGraph = Nothing
    ' Created before any graph setup because UpdateGraph and UpdateGraph_SixSigma read it.
    Me.m_StringServer = CType(Me.Context, ProductContext).CreateStringServer(LocalizedStringCategory.GuiText, Me.GetType.Name)
    ' A failure inside DeserializeGraph leaves l_DistGraph as Nothing, so the block below builds
    ' a new graph from m_PrimarySimResult.
    Try
      If p_SerializedGraph IsNot Nothing Then
        l_DistGraph = Me.DeserializeGraph(p_SerializedGraph)
        CompleteGraphSetup(l_DistGraph, True)
      End If
    Catch
      l_DistGraph = Nothing
      Me.m_CurveSources.Clear()
    End Try

    ' if no serialized graph, construct
    If l_DistGraph Is Nothing Then
      l_DistGraph = CreateNewGraph(m_PrimarySimResult)
      CompleteGraphSetup(l_DistGraph, False)
    End If

  End Sub


  ''' <summary>Basic constructor. There is no DistributionGraph associated with the new instance and one will be
  ''' constructed.</summary>
  ''' <param name="p_Context">The Context that handles the current risk analysis.</param>
  ''' <param name="p_ResultsToGraph">An IEnumerable containing the SimulatedResultReferences to be graphed.</param>
  ''' <param name="p_ApplyUserPreferences">Determines whether the GraphManager will apply user-level formatting preferences
  ''' that are stored in the UserPreference system to the distribution graph.</param>
  ''' <param name="p_DoNotDisposeGraph">If true, and if the GraphManager was constructed with an existing DistributionGraph,
  ''' the GraphManager will not call Dispose on the DistributionGraph when the GraphManager is disposed (ie, when this method 
  ''' is called).</param>
  Public Sub New(p_Context As RiskContext, _
                 p_ResultsToGraph As IEnumerable(Of SimulatedResultReference), _
                 Optional p_ApplyUserPreferences As Boolean = True, _
                 Optional p_DoNotDisposeGraph As Boolean = False)

    ' p_ResultsToGraph needs at least one reference, because PrimaryResult and PrimarySimIndex
    ' read index 0.
    MyBase.new(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)

    ' set up string server
    Me.m_StringServer = CType(Me.Context, ProductContext).CreateStringServer(LocalizedStringCategory.GuiText, Me.GetType.Name)

    'set results
    Me.CurveSources = New List(Of SimulatedResultReference)(p_ResultsToGraph)

    ' An empty serialization string makes the graph start from default settings rather than
    ' restored ones.
    Dim l_DistGraph As New DistributionGraph(GraphUsage.Normal, String.Empty, Me.Context)
    CompleteGraphSetup(l_DistGraph, False)

  End Sub

  ''' <summary>
  ''' The primary reference goes first because index 0 drives the title, the colors and
  ''' PrimarySimIndex. For an input, a theoretical-input reference to the same item follows with
  ''' SimIndex -1, so it tracks the primary's simulation.
  ''' </summary>
  Private Function CreateNewGraph(p_SimResult As SimulatedResult) As DistributionGraph

    ' add an appropriate SimulatedResultReference to CurveSources for just the simulated/theoretical input/output data to graph
    Me.m_CurveSources.Add(New SimulatedResultReference(p_SimResult))
    If Not (p_SimResult.IsOutput) Then
      Me.m_CurveSources.Add(New SimulatedResultReference(SimulatedResultReferenceType.TheoreticalInput, p_SimResult.ItemIndex, -1))
    End If

    ' construct graph
    Return New DistributionGraph(GraphUsage.Normal, String.Empty, Me.Context)

  End Function


  ''' <summary>
  ''' Restores the overlay flag and the curve references. A reference that is Nothing or cannot be
  ''' resolved against the current SimulationResults is dropped, so the restored list can be
  ''' shorter than the saved one.
  ''' </summary>
  Private Function DeserializeGraph(p_SerializedGraph As SerializedGraph) As DistributionGraph

    'get the settings from the serialized graph
    If String.IsNullOrEmpty(p_SerializedGraph.OptionsSerializationString) Then
      ' needed to handle reading serialization from 8.2
      m_RiskOptAutomaticOverlayPermitted = True
    Else
      m_RiskOptAutomaticOverlayPermitted = StringUtil.BoolFromSerializedString(p_SerializedGraph.OptionsSerializationString)
    End If

    For Each l_RefToParse As DynamicModelReference In p_SerializedGraph.CurveReferences

      If l_RefToParse IsNot Nothing Then
        Dim l_NewSimResultRef As SimulatedResultReference? = l_RefToParse.CreateSimResultReference(Me.Context.SimulationResults)

        If l_NewSimResultRef.HasValue Then
          Me.m_CurveSources.Add(l_NewSimResultRef.Value)
        End If
      End If

    Next
    ' With none left there is no primary result; the constructor then builds a new graph of its result.
    If Me.m_CurveSources.Count = 0 Then Throw New ArgumentException("SerializedGraph.CurveReferences")

    ' construct graph
    Return New DistributionGraph(GraphUsage.Normal, p_SerializedGraph.GraphSerializationString, Me.Context)

  End Function


  ''' <summary>Called by the base class when a request is made to serialize the graph.</summary>
  Protected Overrides Function ConstructSerializedGraph() As SerializedGraph
    ' Returns Nothing when no graph exists, so callers must cope with a missing serialization.
    If Graph Is Nothing Then Return Nothing
    ' The options string carries only the automatic-overlay flag, and DeserializeGraph reads it
    ' back from the same field.
    Dim l_DoubleSerializationString As String = StringUtil.BoolToSerializedString(Me.m_RiskOptAutomaticOverlayPermitted)
    Return New SerializedGraph(l_DoubleSerializationString, Me.Graph.SerializeToString, DynamicModelReference.CreateFromSimResultReference(Me.m_CurveSources, Me.Context.SimulationResults))
  End Function


  ''' <summary>SimulatedResultReferences to graph.</summary>
  ''' <remarks>Only the first SimulatedResultReference, the one used to set the name of the graph, is both read and written.
  ''' Otherwise, only those references that correspond to SimulatedResults that are currently stored in the Context are consulted. 
  ''' The references themselves are recreated dynamically to point to the SimulatedResults in the Context that represent each
  ''' item's index.</remarks>
  Public Property CurveSources As List(Of SimulatedResultReference) Implements IOneDimensionalCurveGraph.CurveSources
    Get
      ' Both accessors copy the list, so outside changes reach the manager only through the
      ' setter, which also marks the graph dirty.
      Return New List(Of SimulatedResultReference)(Me.m_CurveSources)
    End Get
    Set(value As List(Of SimulatedResultReference))
      Me.m_CurveSources = New List(Of SimulatedResultReference)(value)
      Me.MarkGraphDirty()
    End Set
  End Property
  Private m_CurveSources As New List(Of SimulatedResultReference)

  ''' <summary>The SimulatedResult used to set the name of the graph and to determine graph-specific information (like the theoretical
  ''' input to graph).</summary>
  Private ReadOnly Property PrimaryResult As SimulatedResult
    Get
      ' Throws when m_CurveSources is empty. Every member that reads index 0 assumes at least
      ' one source.
      Return Me.Context.SimulationResults.SimulatedResult(Me.m_CurveSources(0))
    End Get
  End Property

  ''' <summary>Get the primary simulation index of the graph and the item index.</summary>
  Public Property PrimarySimIndex As Integer
    Get
      Return Me.m_CurveSources(0).SimIndex
    End Get
    Set(value As Integer)
      ' Only the first reference is rewritten. Secondary sources with SimIndex -1 pick up the
      ' new value in UpdateGraph_GetReferencesToGraph. Setting the current value does not dirty
      ' the graph. A value of -1 graphs every completed simulation, up to 10.
      If Me.PrimarySimIndex <> value Then
        ' active simulation changed, so graph is changed
        Me.m_CurveSources(0) = New SimulatedResultReference(Me.m_CurveSources(0).Type, Me.m_CurveSources(0).ItemIndex, value)
        Me.MarkGraphDirty()
      End If
    End Set
  End Property

  Public ReadOnly Property DistributionGraph As DistributionGraph
    Get
      Return CType(Me.Graph, DistributionGraph)
    End Get
  End Property

#Region " Overrides "

  ''' <summary>Initialize options on the Graph based on graphing preferences if available.</summary>
  Protected Overrides Sub ApplyGraphingPreferences()
    MyBase.ApplyGraphingPreferences()

    Dim l_Prefs As GraphingPreferences = Me.Context.Preferences.Graphing
    With Me.DistributionGraph
      .SecondaryAxisDisplay = CType(l_Prefs.DistSecondaryAxisOverlay, DistributionSecondaryAxisDisplay)
      ' A preference of -1 means an automatic bin count. Any other value is narrowed to Short.
      If l_Prefs.DistNumHistogramBins = GraphingPreferences.AUTO_NUM_HISTOGRAM_BINS Then
        .HistogramOptions.NumBinsIsAutomatic = True
      Else
        .HistogramOptions.NumBins = CType(l_Prefs.DistNumHistogramBins, Short)
      End If
      .DistributionDisplayFormat = CType(l_Prefs.DistPreferredFormat, DistributionDisplayFormat)
      With CType(Me.Graph.Delimiters, DistributionDelimiterCollection)
        .NumDelimitedCurves = CType(l_Prefs.DistNumDelimitedCurves, Byte)
        .SetPValues(l_Prefs.DistLeftDelimiter, l_Prefs.DistRightDelimiter)
        .Visible = l_Prefs.DistDisplayDelimiters
      End With
      ' The legend is shown for every view except None.
      Me.Graph.Legend.Visible = (l_Prefs.DistLegendView <> GraphLegendView.None)
      Me.Graph.Legend.InfoPanelActiveView = l_Prefs.DistLegendViewString
      Me.Graph.Legend.TableDefinitionString = l_Prefs.DistLegendTableDefinition
      Me.Graph.Markers.Visible = l_Prefs.DistMarkersEnabled
      Me.Graph.Markers.DefinitionString = l_Prefs.DistMarkerDefinition
    End With
  End Sub


  ''' <summary>Update the graph (and the DistributionGraph) according to the state of the Context.</summary>
  Protected Overrides Sub UpdateGraph()

    ' distribution graph
    Dim l_DistGraph As DistributionGraph = Me.DistributionGraph
    ' Any exception raised during the update becomes the graph's error text instead of
    ' propagating. A pass that completes clears the earlier text at the end.
    Try

      ' Add an automatic RISKOptimizer overlay
      If (Me.Context.SimulationResults IsNot Nothing) AndAlso (Me.Context.SimulationResults.IsOptimization) Then
        ' Runs before references are gathered, so an overlay added here is drawn in the same
        ' pass.
        RISKOptimizerAddAutomaticOverlayForFirstSimulationIfAppropriate()
      End If

      ' gather all referred results
      Dim l_PrimaryResult As SimulatedResult = Me.PrimaryResult
      ' References and results are kept in the same order, so index i of each list describes the
      ' same curve.
      Dim l_UpToDateRefs As List(Of SimulatedResultReference) = UpdateGraph_GetReferencesToGraph()
      Dim l_UpToDateResults As List(Of SimulatedResult) = UpdateGraph_GetResultsToGraph(l_UpToDateRefs)

      ' set title
      Dim l_TitlingMode As ResultGraphTitlingMode = ResultGraphUtilities.DetermineResultGraphTitlingMode(l_UpToDateResults)
      l_DistGraph.Title.AutomaticMainText = ResultGraphUtilities.StandardTitleText(l_PrimaryResult, l_TitlingMode, Me.m_StringServer.ResourceString("MiscText_GraphTitle"))

      ' set description
      Dim l_DescriptionText As String = ResultGraphUtilities.SimulationDescription(Me.Context, Me.PrimarySimIndex, l_TitlingMode, l_UpToDateResults.Count)
      ' The theoretical formula description is added only when the graph shows exactly a
      ' simulated input followed by that same item's theoretical input.
      If l_UpToDateRefs.Count = 2 AndAlso _
         l_UpToDateRefs(0).Type = SimulatedResultReferenceType.SimulatedInput AndAlso _
         l_UpToDateRefs(1).Type = SimulatedResultReferenceType.TheoreticalInput AndAlso _
         l_UpToDateRefs(1).ItemIndex = l_UpToDateRefs(0).ItemIndex AndAlso _
         l_UpToDateResults(1).PDFFormulaDescription IsNot Nothing Then
        ' The line break is inserted only when there is a simulation description to separate
        ' from the formula text.
        If l_DescriptionText <> "" Then l_DescriptionText = vbCrLf & l_DescriptionText
        l_DescriptionText = Me.m_StringServer.ResourceString("MiscText_GraphDescription", l_UpToDateResults(1).PDFFormulaDescription, l_DescriptionText)
      End If
      l_DistGraph.Title.AutomaticDescriptionText = l_DescriptionText

      ' set other properties
      l_DistGraph.XAxis.DateScaling = l_PrimaryResult.FormatAsDate
      l_DistGraph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = l_PrimaryResult.ExcelNumberFormat
      l_DistGraph.XAxis.AutomaticTitleText = l_PrimaryResult.UnitsLabel

      ' Apply preferences
      If Me.ApplyUserPreferences Then
        l_DistGraph.SuppressNonCumulativeYAxis = Me.Context.Preferences.Graphing.DistSuppressNonCumulativeYAxis
      End If

      ' draw the curves
      Dim l_OverlValueUsed As Boolean = True
      ' Curves are matched to references by position. The curve at index i always takes the data
      ' for reference i.
      For l_CurveIdx As Integer = 0 To l_UpToDateRefs.Count - 1

        ' gather information about the current curve
        Dim l_CurveRef As SimulatedResultReference = l_UpToDateRefs.Item(l_CurveIdx)
        Dim l_CurveResult As SimulatedResult = l_UpToDateResults.Item(l_CurveIdx)
        Dim l_CurveType As CurveType
        Dim l_InputDataSrc As DataSource = Nothing
        Dim l_CurveDescription As String = Nothing

        Select Case l_CurveRef.Type
          Case SimulatedResultReferenceType.SimulatedOutput, _
               SimulatedResultReferenceType.SimulatedCellRefFuncTarget, _
               SimulatedResultReferenceType.SimulatedInput

            l_CurveType = CurveType.SimResultCurve
            l_InputDataSrc = New SimResultDataSource(l_CurveResult.DataSnapshot)
            l_CurveDescription = ResultGraphUtilities.StandardCurveDescription(l_CurveResult, l_TitlingMode)

          Case SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation

            l_CurveType = CurveType.SimResultCurve
            ' Without a first-simulation snapshot the curve gets no data source, but it still
            ' holds its index.
            If Me.Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot Is Nothing Then
              l_InputDataSrc = Nothing    ' no results are available
            Else
              l_InputDataSrc = New SimResultDataSource(Me.Context.SimulationResults.RISKOptimizerFirstSimulationDataSnapshot)
            End If
            l_CurveDescription = CType(Me.Context, ProductContext).ResourceString(LocalizedStringCategory.GuiText, "RiskOptimizer_Original")

          Case SimulatedResultReferenceType.TheoreticalInput

            l_CurveType = CurveType.DistributionCurve
            Dim l_PDFFormula As String = l_CurveResult.PDFFormula()
            ' Without a PDF formula the curve has neither a data source nor a description.
            If l_PDFFormula IsNot Nothing Then
              l_InputDataSrc = New DistributionDataSource(l_PDFFormula)
              l_CurveDescription = l_CurveResult.PDFFormulaDescription
            End If

          ' Any other reference type fails the whole update, and the catch below shows it as
          ' error text.
          Case Else
            Throw New GraphCalculationException(Me.Context, GraphCalculationStatus.CalculationError)
        End Select

        ' if new curve is required, add it; otherwise replace data of existing one
        If l_DistGraph.Curves.Count <= l_CurveIdx Then
          l_DistGraph.Curves.Add(l_CurveType, l_InputDataSrc, l_CurveDescription)
        Else
          l_DistGraph.Curves(l_CurveIdx).ChangeCurveType(l_CurveType, l_InputDataSrc, l_CurveDescription)
        End If

        With l_DistGraph.Curves(l_CurveIdx)

          ' set the reference (so that the curve can be detected for interaction)
          .CellLocation = l_CurveResult.ExcelCellAddressDisplayText()

          ' set drawing style and binning behavior
          .AutomaticPreferredDrawingStyle = If(l_CurveRef.Type = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation, _
                                               DrawingStyle.Line, _
                                               DrawingStyle.None)
          ' The original-optimization overlay is drawn as a line and binned independently of the
          ' other curves.
          .AutomaticIndependentBinningOfOverlays = (l_CurveRef.Type = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation)

          ' set color
          Dim l_Color As Color
          If l_CurveIdx = 0 Then
            l_Color = Me.Context.Preferences.Graphing.AutomaticColor(CType(If(l_PrimaryResult.IsOutput, AutomaticGraphColor.DistSimulatedOutput, AutomaticGraphColor.DistSimulatedInput), 
                                                                             AutomaticGraphColor), 
                                                                      Not Me.ApplyUserPreferences)
          Else
            ' Only the first theoretical-input overlay gets the overlay color. Later ones fall
            ' back to the curve's recommended color.
            If (l_CurveRef.Type = SimulatedResultReferenceType.TheoreticalInput) And l_OverlValueUsed Then
              l_Color = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.DistInputOverlay, _
                                                                       Not Me.ApplyUserPreferences)
              l_OverlValueUsed = False
            ElseIf l_CurveRef.Type = SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation Then
              l_Color = Me.Context.Preferences.Graphing.AutomaticColor(AutomaticGraphColor.DistRISKOptimizerOriginal, _
                                                                       Not Me.ApplyUserPreferences)
            Else
              l_Color = .RecommendedAutomaticColor
            End If
          End If
          .AutomaticColor = l_Color

        End With

      Next

      ' now always clear any curves leftover (not sure when this would happen, but needed
      ' something to be here)
      For l_CurveIdx As Integer = l_UpToDateResults.Count To l_DistGraph.Curves.Count - 1
        ' Curves beyond the current result count lose their data but stay in the collection, so
        ' their indices can be reused later.
        l_DistGraph.Curves(l_CurveIdx).ChangeDataSource(Nothing, Nothing)
      Next

      ' add Six Sigma stuff if applicable
      UpdateGraph_SixSigma(l_UpToDateResults)

      l_DistGraph.CustomErrorText = Nothing

    Catch ex As Exception
      l_DistGraph.CustomErrorText = ex.Message
    End Try

  End Sub

  ''' <summary>
  ''' Only the first constructor sets this. Graphs built from a reference list keep it False and
  ''' never get the automatic overlay.
  ''' </summary>
  Private m_RiskOptOverlayPermitted As Boolean = False
  ''' <summary>
  ''' Adds the original-optimization overlay only when exactly one source exists and both flags
  ''' allow it. The add leaves two sources, so later updates skip this step. Any exception leaves
  ''' the sources unchanged.
  ''' </summary>
  Private Sub RISKOptimizerAddAutomaticOverlayForFirstSimulationIfAppropriate()
    Try
      ' only consider if only one sim result is being displayed and the flag is set
      If (Me.m_CurveSources.Count <> 1) OrElse _
         (Not Me.m_RiskOptOverlayPermitted) OrElse _
         (Not Me.m_RiskOptAutomaticOverlayPermitted) Then Exit Sub

      ' if the sim result has results from an optimization, include them automatically
      Dim l_Ref As SimulatedResultReference = Me.m_CurveSources(0)
      If l_Ref.OriginalRISKOptimizerResultsAvailable(Me.Context) Then
        Me.m_CurveSources.Add(New SimulatedResultReference(SimulatedResultReferenceType.RISKOptimizerOutputFirstSimulation, l_Ref.ItemIndex, l_Ref.SimIndex))
      End If

    Catch ex As Exception
    End Try
  End Sub

  Private Function UpdateGraph_GetReferencesToGraph() As List(Of SimulatedResultReference)
    Dim l_Result As New List(Of SimulatedResultReference)
    Dim l_PrimaryRef As SimulatedResultReference = Me.m_CurveSources(0)
    ' At most 10 simulations are drawn. Example: with 25 completed simulations and
    ' PrimarySimIndex -1, the result holds the primary reference for simulations 0 to 9, and no
    ' other sources are drawn.
    Dim l_EndSimIdx As Integer = Math.Min(Me.Context.SimulationResults.NumCompletedSimulations, 10)
    If Me.PrimarySimIndex = -1 Then
      For l_SimIdx As Integer = 0 To l_EndSimIdx - 1
        l_Result.Add(New SimulatedResultReference(l_PrimaryRef, l_SimIdx))
      Next
    Else
      For l_SrcIdx As Integer = 0 To Me.m_CurveSources.Count - 1
        Dim l_SrcRef As SimulatedResultReference = Me.m_CurveSources(l_SrcIdx)
        If l_SrcIdx = 0 Then
          l_Result.Add(l_SrcRef)
        Else
          Dim l_SimIdx As Integer = l_SrcRef.SimIndex
          ' A SimIndex of -1 on a secondary source means it follows the primary reference's
          ' simulation.
          If l_SimIdx = -1 Then l_SimIdx = l_PrimaryRef.SimIndex
          l_Result.Add(New SimulatedResultReference(l_SrcRef, l_SimIdx))
        End If
      Next
    End If
    Return l_Result
  End Function


  Private Function UpdateGraph_GetResultsToGraph(ByVal p_Refs As List(Of SimulatedResultReference)) As List(Of SimulatedResult)

    Dim l_Result As New List(Of SimulatedResult)
    For Each l_SimResultRef As SimulatedResultReference In p_Refs
      l_Result.Add(Me.Context.SimulationResults.SimulatedResult(l_SimResultRef))
    Next
    Return l_Result

  End Function

  Private m_StringServer As StringServer
  Private Sub UpdateGraph_SixSigma(ByVal p_ResultToGraph As List(Of SimulatedResult))
    ' An empty list makes this index throw, and UpdateGraph then shows the message as error
    ' text.
    Dim l_FirstResult As SimulatedResult = p_ResultToGraph(0)
    Dim l_SixSigmaParams As Nullable(Of SixSigmaParams) = l_FirstResult.SixSigmaParameters

    ' Markers and legend statistics are set up only when the first result has Six Sigma
    ' parameters. Each is added once by name and reused on later updates.
    If l_FirstResult.SixSigmaParameters.HasValue = False Then Exit Sub

    Dim lDistGraph As DistributionGraph = Me.DistributionGraph
    If lDistGraph.Markers.ItemByName("LSL") Is Nothing Then
      lDistGraph.Markers.AddCustomMarker("LSL", True, Me.m_StringServer.ResourceString("MiscText_LSLMarkerDisplayText"))
    End If

    If lDistGraph.Markers.ItemByName("USL") Is Nothing Then
      lDistGraph.Markers.AddCustomMarker("USL", True, Me.m_StringServer.ResourceString("MiscText_USLMarkerDisplayText"))
    End If

    If lDistGraph.Markers.ItemByName("Target") Is Nothing Then
      lDistGraph.Markers.AddCustomMarker("Target", True, Me.m_StringServer.ResourceString("MiscText_TargetMarkerDisplayText"))
    End If

    ' Marker positions come only from the first result's parameters, even when several curves
    ' are shown.
    With lDistGraph.Curves.Item(0)
      .CustomMarkerSetData("LSL", Me.m_StringServer.ResourceString("MiscText_LSLMarkerText") & " {X}", l_SixSigmaParams.Value.LSL)
      .CustomMarkerSetData("USL", Me.m_StringServer.ResourceString("MiscText_USLMarkerText") & " {X}", l_SixSigmaParams.Value.USL)
      .CustomMarkerSetData("Target", Me.m_StringServer.ResourceString("MiscText_TargetMarkerText") & " {X}", l_SixSigmaParams.Value.Target)
    End With

    Dim lLegend As StandardLegend = CType(lDistGraph.Legend, StandardLegend)
    If lLegend.HasStatistic("LSL") = False Then
      lLegend.AddCustomStatistic("LSL", True, Me.m_StringServer.ResourceString("MiscText_LSLLegendDisplayText"))
    End If

    If lLegend.HasStatistic("USL") = False Then
      lLegend.AddCustomStatistic("USL", True, Me.m_StringServer.ResourceString("MiscText_USLLegendDisplayText"))
    End If

    If lLegend.HasStatistic("Target") = False Then
      lLegend.AddCustomStatistic("Target", True, Me.m_StringServer.ResourceString("MiscText_TargetLegendDisplayText"))
    End If

    If lLegend.HasStatistic("Cp") = False Then
      lLegend.AddCustomStatistic("Cp", True, Me.m_StringServer.ResourceString("MiscText_CpLegendDisplayText"))
    End If

    If lLegend.HasStatistic("Cpk") = False Then
      lLegend.AddCustomStatistic("Cpk", True, Me.m_StringServer.ResourceString("MiscText_CpkLegendDisplayText"))
    End If

    If lLegend.HasStatistic("Sigma Level") = False Then
      lLegend.AddCustomStatistic("Sigma Level", True, Me.m_StringServer.ResourceString("MiscText_SigmaLevelLegendDisplayText"))
    End If

    If lLegend.HasStatistic("DPM") = False Then
      lLegend.AddCustomStatistic("DPM", True, Me.m_StringServer.ResourceString("MiscText_DPMLegendDisplayText"))
    End If

    ' Statistics are filled in for a curve only when its result has both parameters and
    ' statistics.
    For l_SimResultIdx As Integer = 0 To p_ResultToGraph.Count - 1
      Dim l_Result As SimulatedResult = p_ResultToGraph(l_SimResultIdx)

      Dim l_Curve As GraphCurve = lDistGraph.Curves.Item(l_SimResultIdx)

      Dim l_SixSigmaParams2 As Nullable(Of SixSigmaParams) = l_Result.SixSigmaParameters
      Dim l_SixSigmaStats As Nullable(Of SixSigmaStatistics) = l_Result.SixSigmaStatistics

      If l_SixSigmaParams2.HasValue = True AndAlso l_SixSigmaStats.HasValue = True Then
        l_Curve.CustomStatisticSetData("LSL", Me.m_StringServer.ResourceString("MiscText_LSLLegendLabel"), l_SixSigmaParams2.Value.LSL, NumberFormatUsage.StatisticXDimensioned)
        l_Curve.CustomStatisticSetData("USL", Me.m_StringServer.ResourceString("MiscText_USLLegendLabel"), l_SixSigmaParams2.Value.USL, NumberFormatUsage.StatisticXDimensioned)
        l_Curve.CustomStatisticSetData("Target", Me.m_StringServer.ResourceString("MiscText_TargetLegendLabel"), l_SixSigmaParams2.Value.Target, NumberFormatUsage.StatisticXDimensioned)

        l_Curve.CustomStatisticSetData("Cp", Me.m_StringServer.ResourceString("MiscText_CpLegendLabel"), l_SixSigmaStats.Value.Cp, NumberFormatUsage.StatisticDimensionless)
        l_Curve.CustomStatisticSetData("Cpk", Me.m_StringServer.ResourceString("MiscText_CpkLegendLabel"), l_SixSigmaStats.Value.Cpk, NumberFormatUsage.StatisticDimensionless)
        l_Curve.CustomStatisticSetData("Sigma Level", Me.m_StringServer.ResourceString("MiscText_SigmaLevelLegendLabel"), l_SixSigmaStats.Value.SigmaLevel, NumberFormatUsage.StatisticDimensionless)
        l_Curve.CustomStatisticSetData("DPM", Me.m_StringServer.ResourceString("MiscText_DPMLegendLabel"), l_SixSigmaStats.Value.DPM, NumberFormatUsage.StatisticDimensionless)
      Else
        l_Curve.CustomStatisticClearData("LSL")
        l_Curve.CustomStatisticClearData("USL")
        l_Curve.CustomStatisticClearData("Target")


        l_Curve.CustomStatisticClearData("Cp")
        l_Curve.CustomStatisticClearData("Cpk")
        l_Curve.CustomStatisticClearData("Sigma Level")
        l_Curve.CustomStatisticClearData("DPM")
      End If
    Next
  End Sub

#End Region

  ''' <summary>
  ''' Defaults to True and is saved in the serialized options string. It is separate from
  ''' m_RiskOptOverlayPermitted, which only the constructor sets.
  ''' </summary>
  Private m_RiskOptAutomaticOverlayPermitted As Boolean = True
  Public Property RiskOptAutomaticOverlayPermitted As Boolean
    Get
      Return Me.m_RiskOptAutomaticOverlayPermitted
    End Get
    Set(value As Boolean)
      Me.m_RiskOptAutomaticOverlayPermitted = value
    End Set
  End Property

End Class
