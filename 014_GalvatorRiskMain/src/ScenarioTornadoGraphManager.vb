' Builds a tornado graph of scenario results, with one bar per significant input. Each curve is
' one simulated output, and the first curve source is the primary result that sets the title and
' the simulation index. A manager is built either from a single result or from a list of result
' references. The single-result constructor can first try to restore a serialized graph, and it
' falls back to a new graph if that fails. Property setters only mark the graph dirty, and
' UpdateGraph later recomputes the bars, title, description and curves. The display mode, scenario
' definition and curve references round-trip through the options string and curve references of a
' SerializedGraph.
Imports Galvator.Risk.Graphing
Imports Galvator.DT.Core
Imports Galvator.DT.CoreStrings
Imports Galvator.DT.Simulation.OutputSimResults
Imports Galvator.DT.Simulation
Imports Galvator.DT.Graphing

''' <summary>GraphManager for tornado graphs</summary>
Public Class ScenarioTornadoGraphManager
	Inherits GraphManager
	Implements IOneDimensionalCurveGraph

	Private m_DisplayMode As ScenarioDisplayMode
	Private m_ScenarioDefinition As ScenarioDefinition
	''' <summary>
	''' The element at index 0 is the primary source; PrimaryResult, PrimarySimIndex and ResultsList
	''' all read it, so the list must hold at least one reference before the graph is updated.
	''' </summary>
	Private m_CurveSources As New List(Of SimulatedResultReference)
	Private m_StringServer As StringServer

	''' <summary>
	''' Sets defaults first, so a failed deserialization still leaves a usable mode and scenario
	''' definition; a graph is always attached through CompleteGraphSetup before returning.
	''' </summary>
	Public Sub New(ByVal p_SimResult As SimulatedResult, Optional ByVal p_ApplyUserPreferences As Boolean = True, Optional ByVal p_SerializedGraph As SerializedGraph = Nothing, Optional p_DoNotDisposeGraph As Boolean = False)
		MyBase.New(p_SimResult.Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)

		' define a default display mode for a new or unreadable input or output, and for input "significance" graphing
		DisplayMode = ScenarioDisplayMode.Automatic

		' define a 1 scenario definition for this manager
		With New ScenarioSettings(Me.Context, Not p_ApplyUserPreferences)
			' Only the first scenario of a fresh ScenarioSettings is used; the flag passed is the
			' inverse of p_ApplyUserPreferences.
			Me.m_ScenarioDefinition = .Scenarios(0)
		End With

		Dim l_TornadoGraph As TornadoMultiGraph = Nothing
		m_StringServer = p_SimResult.Context.CreateStringServer(LocalizedStringCategory.Risk_Queries, "ScenarioTornadoGraphManager")

		' Both deserialization and setup are inside the Try, so a failure at either step sends
		' control to the fallback below.
		Try
			If p_SerializedGraph IsNot Nothing Then
				l_TornadoGraph = DeserializeGraph(p_SerializedGraph)
				CompleteGraphSetup(l_TornadoGraph, True)
			End If
		Catch
			l_TornadoGraph = Nothing
			' DeserializeGraph may already have added some references before it threw, so the list
			' is emptied to keep the fallback result as the only, primary source.
			m_CurveSources.Clear()
		End Try
		If l_TornadoGraph Is Nothing Then
			m_CurveSources.Add(New SimulatedResultReference(p_SimResult))
			l_TornadoGraph = New TornadoMultiGraph(GraphUsage.Normal, "", Me.Context)
			CompleteGraphSetup(l_TornadoGraph, False)
		End If

	End Sub

	''' <summary>
	''' Takes the curve sources as given, in order, and always builds a new, non-deserialized graph,
	''' so user graphing preferences are applied when requested.
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_ResultsToGraph As IEnumerable(Of SimulatedResultReference), ByVal p_DisplayMode As ScenarioDisplayMode, ByVal p_ScenarioDefinition As ScenarioDefinition, Optional ByVal p_ApplyUserPreferences As Boolean = True, Optional ByVal p_DoNotDisposeGraph As Boolean = False)
		MyBase.New(p_Context, p_ApplyUserPreferences, p_DoNotDisposeGraph)
		Me.DisplayMode = p_DisplayMode
		Me.m_ScenarioDefinition = p_ScenarioDefinition
		m_CurveSources = New List(Of SimulatedResultReference)(p_ResultsToGraph)
		Dim l_TornadoGraph As TornadoMultiGraph = New TornadoMultiGraph(GraphUsage.Normal, "", Me.Context)
		CompleteGraphSetup(l_TornadoGraph, False)
	End Sub

	Private Function DeserializeGraph(ByVal p_SerializedGraph As SerializedGraph) As TornadoMultiGraph
		' The options string has the form "<integer display mode>;<scenario definition string>",
		' as written by ConstructSerializedGraph; any text after a second semicolon is not read.
		Dim l_Tokens As String() = p_SerializedGraph.OptionsSerializationString.Split(";"c)

		If l_Tokens.Length < 2 Then Throw New ArgumentException("Bad Serialization Options String")

		' the display mode
		Me.m_DisplayMode = CType(CInt(l_Tokens(0)), ScenarioDisplayMode)

		' the scenario definition
		m_ScenarioDefinition = New ScenarioDefinition(l_Tokens(1))

		' now get the input curve references
		For Each l_DMR As DynamicModelReference In p_SerializedGraph.CurveReferences
			If l_DMR IsNot Nothing Then
				Dim l_Ref As Nullable(Of SimulatedResultReference)

				' References that cannot be resolved against the current simulation results are
				' skipped rather than failing the whole restore.
				l_Ref = l_DMR.CreateSimResultReference(Context.SimulationResults)
				If l_Ref.HasValue Then
					m_CurveSources.Add(l_Ref.Value)
				End If
			End If
		Next
		' With none left there is no primary result; the constructor then builds a new graph of its result.
		If m_CurveSources.Count = 0 Then Throw New ArgumentException("Bad Serialization Curve References")
		' The display mode is assigned to the field directly, bypassing the setter, so a stored
		' mode is kept exactly as written and no dirty marking is done here.
		Return New TornadoMultiGraph(GraphUsage.Normal, p_SerializedGraph.GraphSerializationString, Context)
	End Function

	''' <summary>Serialize this graph along with appropriate options and curve references</summary>
	''' <returns>Serialized graph object, or Nothing if no graph is present</returns>
	Protected Overrides Function ConstructSerializedGraph() As SerializedGraph
		If Graph Is Nothing Then
			Return Nothing
		Else
			' Writes the same "<mode>;<scenario>" layout that DeserializeGraph parses, together
			' with the graph's own string and the curve references.
			Dim l_OptionsString As String
			' serialize out state for the tornado graph
			l_OptionsString = CInt(m_DisplayMode) & ";" & m_ScenarioDefinition.SerializeToString
			Return New SerializedGraph(l_OptionsString, Graph.SerializeToString, DynamicModelReference.CreateFromSimResultReference(m_CurveSources, Me.Context.SimulationResults))
		End If
	End Function

	Public Property DisplayMode As ScenarioDisplayMode
		Get
			Return m_DisplayMode
		End Get
		Set(value As ScenarioDisplayMode)
			' The new value is compared with the current mode before Automatic is mapped, so
			' Automatic is stored as InputSignificance only when Automatic differs from the
			' current mode.
			If value <> m_DisplayMode Then
				If value = ScenarioDisplayMode.Automatic Then
					value = ScenarioDisplayMode.InputSignificance
				End If
				MarkGraphDirty()
				m_DisplayMode = value
			End If
		End Set
	End Property

	Public Property ScenarioDefinition As ScenarioDefinition
		Get
			Return m_ScenarioDefinition
		End Get
		Set(value As ScenarioDefinition)
			If Not value.Equals(m_ScenarioDefinition) Then
				Me.m_ScenarioDefinition = value
				MarkGraphDirty()
			End If
		End Set
	End Property

	''' <summary>The output results displayed on the graph</summary>
	Public Property CurveSources As List(Of SimulatedResultReference) Implements IOneDimensionalCurveGraph.CurveSources
		Get
			' The getter and setter both copy, so callers cannot change the sources without going
			' through the setter, which marks the graph dirty.
			Return New List(Of SimulatedResultReference)(m_CurveSources)
		End Get
		Set(value As List(Of SimulatedResultReference))
			m_CurveSources = New List(Of SimulatedResultReference)(value)
			MarkGraphDirty()
		End Set
	End Property

	''' <summary>
	''' Reads m_CurveSources(0), so it fails on an empty source list.
	''' </summary>
	Private ReadOnly Property PrimaryResult As SimulatedResult
		Get
			Return Context.SimulationResults.SimulatedResult(m_CurveSources(0), -1)
		End Get
	End Property

	Public Property PrimarySimIndex() As Integer
		Get
			Return m_CurveSources(0).SimIndex
		End Get
		Set(ByVal value As Integer)
			If PrimarySimIndex <> value Then
				' Only the simulation index is replaced; the type and item index of the primary
				' reference are kept.
				m_CurveSources(0) = New SimulatedResultReference(m_CurveSources(0).Type, m_CurveSources(0).ItemIndex, value)
				MarkGraphDirty()
			End If
		End Set
	End Property


	''' <summary>
	''' This cap is used both to stop collecting bars for one result and to size the
	''' TornadoBarCollection.
	''' </summary>
	Private ReadOnly Property MaxNumBars As Integer
		Get
			Return 16
		End Get
	End Property

	Public Function GetBarInformation(p_OutputResult As SimulatedResult) As List(Of TornadoBar)
		Dim l_BarInfo As New List(Of TornadoBar)

		Try
			' The checks run from the most basic to the most specific, so the user sees the
			' earliest reason that applies: no inputs, then no saved samples, then no scenario
			' coefficients.
			If p_OutputResult.Parent.NumInputs = 0 Then
				Throw New GraphCalculationException(Context, GraphCalculationStatus.NoInputs)
			End If
			If p_OutputResult.Parent.NumInputsWithSavedSamples = 0 Then
				Throw New GraphCalculationException(Context, GraphCalculationStatus.NoCollectedInputs)
			End If

			Dim l_ScenarioResults As ScenarioResults = p_OutputResult.GetScenarioResults(m_ScenarioDefinition)
			If l_ScenarioResults.Coeffs.Length = 0 Then
				Throw New GraphCalculationException(Context, GraphCalculationStatus.NoSignificantInputs)
			End If

			For Each l_Scenario As ScenarioResults.ScenarioCoeffs In l_ScenarioResults.Coeffs
				' Inputs are kept when the absolute significance is at least 0.5, so -0.7 makes a
				' bar while 0.3 and NaN do not; bars follow the order of Coeffs.
				If Not Double.IsNaN(l_Scenario.Significance) AndAlso Math.Abs(l_Scenario.Significance) >= 0.5 Then
					Dim l_Input As SimulatedInput

					l_Input = Context.SimulationResults.SimulatedInputResult(l_Scenario.InputIndex, p_OutputResult.SimulationIndex)
					If l_Input IsNot Nothing Then
						Dim l_ValueString As String = Nothing
						Select Case m_DisplayMode
							Case ScenarioDisplayMode.ActualValues
								l_ValueString = l_Input.NumberFormatter.FormatDistributedValue(l_Scenario.SubsetMedian, False, True)
							Case ScenarioDisplayMode.PercentileValues
								' A subset median percentile of 0.253 gives "25.3%", and the line
								' below wraps it as "(25.3%)"; any other display mode leaves the
								' label as Nothing.
								l_ValueString = Format(l_Scenario.SubsetMedianPercentile * 100.0, "N1") & "%"
						End Select
						If l_ValueString IsNot Nothing Then
							l_ValueString = "(" & l_ValueString & ")"
						End If
						Dim l_TornadoBar As TornadoBar = New TornadoBar(l_Scenario.InputIndex, l_Input.Name(True), l_Scenario.Significance, l_ValueString)
						l_TornadoBar.HitTestTag = New TwoDSimulatedResultReference(Context, New SimulatedResultReference(l_Input), New SimulatedResultReference(p_OutputResult))
						l_BarInfo.Add(l_TornadoBar)
						' Stops after the first 16 qualifying inputs; later coefficients are not
						' examined.
						If l_BarInfo.Count >= MaxNumBars Then Exit For
					End If
				End If
			Next

			If l_BarInfo.Count = 0 Then
				Throw New GraphCalculationException(Context, GraphCalculationStatus.NoSignificantInputs)
			Else
				ResultGraphUtilities.UniquifyTornadoBarNames(Context, l_BarInfo)
			End If
		Catch ex As GraphCalculationException
			' Calculation exceptions pass through unchanged so their specific status reaches the
			' caller, while any other failure below is reported as CalculationError.
			Throw ex

		Catch ex As Exception
			Throw New GraphCalculationException(Context, GraphCalculationStatus.CalculationError)
		End Try

		Return l_BarInfo
	End Function

	Public ReadOnly Property ScenarioGraph() As TornadoMultiGraph
		Get
			Return CType(Graph, Galvator.DT.Graphing.TornadoMultiGraph)
		End Get
	End Property

	Protected Overrides Sub ApplyGraphingPreferences()
		MyBase.ApplyGraphingPreferences()

	End Sub

	Protected Overrides Sub UpdateGraph()
		Dim l_Graph As Galvator.DT.Graphing.TornadoMultiGraph
		Dim l_PrimaryResult As SimulatedResult
		Dim l_ResultsList As List(Of SimulatedResult)

		l_Graph = ScenarioGraph
		l_PrimaryResult = PrimaryResult
		l_ResultsList = ResultsList()

		Try
			Dim l_Mode As ResultGraphTitlingMode

			' The titling mode depends on how many results are graphed and which ones, so the
			' title, description and curve descriptions all share this single value.
			l_Mode = ResultGraphUtilities.DetermineResultGraphTitlingMode(l_ResultsList)

			' Update title
			Graph.Title.AutomaticMainText = ResultGraphUtilities.StandardTitleText(l_PrimaryResult, l_Mode, m_StringServer.ResourceString("MiscText_GraphTitle"))

			' Determine description
			Dim l_Description As String

			l_Description = m_StringServer.ResourceString("MiscText_GraphDescription", m_ScenarioDefinition.Description(Context, 0, False))

			Select Case m_DisplayMode
				Case ScenarioDisplayMode.ActualValues
					l_Description &= vbCrLf & m_StringServer.ResourceString("MiscText_GraphDescriptionSubsetMedian")
				Case ScenarioDisplayMode.PercentileValues
					l_Description &= vbCrLf & m_StringServer.ResourceString("MiscText_GraphDescriptionPercentileSubsetMedian")
			End Select

			Dim l_SimulationDescription As String = ResultGraphUtilities.SimulationDescription(Context, PrimarySimIndex, l_Mode, l_ResultsList.Count)
			If l_SimulationDescription IsNot Nothing AndAlso l_SimulationDescription <> "" Then
				l_Description &= vbCrLf & l_SimulationDescription
			End If
			l_Graph.Title.AutomaticDescriptionText = l_Description

			l_Graph.XAxis.AutomaticTitleText = m_StringServer.ResourceString("MiscText_GraphXAxisText")
			l_Graph.ExcelCellNumberFormat(NumberFormatUsage.StatisticXDimensioned) = "0.0"

			' retrieve  tornado bar info
			Dim l_Bars(l_ResultsList.Count - 1) As List(Of TornadoBar)
			' A GraphCalculationException for any one result ends the whole update, and its
			' message becomes the graph's error text.
			For l_ResultIndex As Integer = 0 To l_ResultsList.Count - 1
				l_Bars(l_ResultIndex) = GetBarInformation(l_ResultsList(l_ResultIndex))
			Next

			' Arrange bars into collections
			Dim l_BarCollection As New TornadoBarCollection(l_Bars, MaxNumBars)

			' add just a few curves
			For l_CurveIndex As Integer = 0 To Graph.Curves.MaximumAllowed - 1

				' add curve if necessary
				If l_Graph.Curves.Count <= l_CurveIndex Then
					' Curves are added up to the graph's maximum and are never removed, so later
					' updates reuse them.
					l_Graph.Curves.Add(CurveType.TornadoMultiCurve, Nothing, "", -1)
				End If

				' if necessary, figure out what to put into the curve
				If l_CurveIndex < l_ResultsList.Count Then
					Dim l_Result As SimulatedResult = l_ResultsList(l_CurveIndex)
					Dim l_DataSource As Galvator.DT.Graphing.TornadoDataSource = ResultGraphUtilities.CreateTornadoDataSource(l_BarCollection(l_CurveIndex), False, True)

					l_Graph.Curves(l_CurveIndex).ChangeDataSource(l_DataSource, ResultGraphUtilities.StandardCurveDescription(l_Result, l_Mode))
				Else
					' Curves beyond the number of results are emptied, so curves from an earlier,
					' longer results list do not linger.
					l_Graph.Curves(l_CurveIndex).ChangeDataSource(Nothing, Nothing)
				End If
			Next
			' As in the constructor, the inverse of ApplyUserPreferences is passed, so graphs that
			' ignore user preferences take the built-in bar color.
			l_Graph.Curves(0).AutomaticColor = Context.Preferences.Graphing(AutomaticGraphColor.TornadoScenarioBar, Not ApplyUserPreferences)
			' The legend only helps tell curves apart, so it is shown only when more than one
			' result is graphed.
			l_Graph.Legend.Visible = l_ResultsList.Count > 1

			' clear error text
			l_Graph.CustomErrorText = Nothing

		Catch ex As GraphCalculationException
			' Settings applied before the failure stay on the graph; only the error text reports
			' it, and any other exception type propagates.
			l_Graph.CustomErrorText = ex.Message
		End Try
	End Sub

	Private Function ResultsList() As List(Of SimulatedResult)
		Dim l_ResultsList As New List(Of SimulatedResult)
		Dim l_SimRef As SimulatedResultReference

		l_SimRef = m_CurveSources(0)
		' With an aggregate primary (-1), the other curve sources are ignored and the primary item
		' is shown once per completed simulation, up to 10: with 25 completed simulations, indices
		' 0 to 9 are used, and with 3, indices 0 to 2.
		If PrimarySimIndex = -1 Then
			For l_Index As Integer = 0 To Math.Min(Context.SimulationResults.NumCompletedSimulations, 10) - 1
				l_ResultsList.Add(Context.SimulationResults.SimulatedResult(True, l_SimRef.ItemIndex, l_Index))
			Next
		Else
			For l_Index As Integer = 0 To m_CurveSources.Count - 1
				Dim l_Ref As SimulatedResultReference = m_CurveSources(l_Index)
				Dim l_SimIndex As Integer

				If l_Index = 0 Then
					' No need to enforce anything on the primary source -- it sets the standard
					' for all of the others.
					' Note that this includes PrimarySimIndex, which was used to construct l_SimRef
					l_ResultsList.Add(Context.SimulationResults.SimulatedResult(l_Ref, -1))
				Else
					' Regardless of the sim index specified, adjust to match the primary sim index                
					' Note that this PrimarySimIndex may be -1, in which case the aggregate result from
					' all simulations is referenced.
					l_SimIndex = l_Ref.SimIndex
					' In this branch the primary simulation index is not -1, so a secondary source
					' that refers to all simulations is pinned to the primary's simulation, while
					' an explicit index is kept.
					If l_SimIndex = -1 Then
						l_SimIndex = l_SimRef.SimIndex ' = PrimarySimIndex, in effect
					End If
					l_ResultsList.Add(Context.SimulationResults.SimulatedResult(True, l_Ref.ItemIndex, l_SimIndex))
				End If
			Next
		End If
		Return l_ResultsList
	End Function

End Class
