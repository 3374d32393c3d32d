Imports Galvator.Risk
Imports Galvator.Risk.Graphing
Imports Galvator.DT.CoreUI
Imports System.ComponentModel
Imports Galvator.DT.Graphing

''' <summary>
''' Keeps simulation filters tied to Excel cells rather than to result indices, so they can be
''' re-attached to a later set of results.
''' </summary>
Public Class StoredFilters
	Private m_Enabled As Boolean
	Private m_List As New List(Of StoredFilter)

	Public Sub New(ByVal p_SourceResults As SimulationResults)
		Dim l_NativeFilters As DT.Simulation.Filters
		Dim l_NativeList As List(Of DT.Simulation.Filter)

		If p_SourceResults.Context.DebugLog.Enabled Then
			p_SourceResults.Context.DebugLog.WriteText("StoredFilters constructor, entering", True)
		End If
		l_NativeFilters = p_SourceResults.NativeResults.Filters
		If p_SourceResults.Context.DebugLog.Enabled Then
			p_SourceResults.Context.DebugLog.WriteText("StoredFilters constructor, got DT.Simulation.Filters object (nativeFilters): " & (l_NativeFilters IsNot Nothing), False)
			p_SourceResults.Context.DebugLog.WriteText("StoredFilters constructor, about to store value of nativeFilters.Enabled, which is: " & l_NativeFilters.Enabled, False)
		End If
		' The enabled flag is kept separately and restored in Transfer after the filter list
		' is stored.
		m_Enabled = l_NativeFilters.Enabled
		l_NativeList = l_NativeFilters.ToList
		If p_SourceResults.Context.DebugLog.Enabled Then
			p_SourceResults.Context.DebugLog.WriteText("StoredFilters constructor, number of filters in nativeFilters object: " & l_NativeList.Count, False)
		End If
		' Each filter is converted on its own. One that fails is logged and skipped, so the
		' rest are still kept.
		For Each l_Filter As DT.Simulation.Filter In l_NativeList
			Try
				Dim l_StoredFilter As StoredFilter
				l_StoredFilter = MakeOneStoredFilter(p_SourceResults, l_Filter)
				If l_StoredFilter IsNot Nothing Then m_List.Add(l_StoredFilter)
			Catch ex As Exception
				If p_SourceResults.Context.DebugLog.Enabled Then
					p_SourceResults.Context.DebugLog.WriteText("StoredFilters constructor, exception making one stored filter: " & ex.Message, False)
				End If
			End Try
		Next
		If p_SourceResults.Context.DebugLog.Enabled Then
			p_SourceResults.Context.DebugLog.WriteText("StoredFilters constructor, exiting", False)
			p_SourceResults.Context.DebugLog.WriteCloseIndent()
		End If
	End Sub

	Public Sub Transfer(ByVal p_NewResults As SimulationResults)
		Dim l_NewFilters As List(Of DT.Simulation.Filter)

		If p_NewResults.Context.DebugLog.Enabled Then
			p_NewResults.Context.DebugLog.WriteText("StoredFilters.Transfer: entering", True)
		End If
		l_NewFilters = New List(Of DT.Simulation.Filter)
		For Each l_SavedFilter As StoredFilter In m_List
			Try
				Dim l_NewFilter As DT.Simulation.Filter
				l_NewFilter = TranslateOneStoredFilter(p_NewResults, l_SavedFilter)
				If l_NewFilter IsNot Nothing Then
					l_NewFilters.Add(l_NewFilter)
				End If
			Catch ex As Exception
				If p_NewResults.Context.DebugLog.Enabled Then
					p_NewResults.Context.DebugLog.WriteText("StoredFilters.Transfer: exception translating one stored filter: " & ex.Message, False)
				End If
			End Try
		Next
		If p_NewResults.Context.DebugLog.Enabled Then
			p_NewResults.Context.DebugLog.WriteText("StoredFilters.Transfer: about to store information in DT.Simulation.Filters object", False)
		End If
		With p_NewResults.NativeResults.Filters
			' Replaces the new results' filters with the translated list, even when that list
			' is empty.
			.Store(l_NewFilters)
			If p_NewResults.Context.DebugLog.Enabled Then
				p_NewResults.Context.DebugLog.WriteText("StoredFilters.Transfer: called Store method of DT.Simulation.Excel.RunResults.Filters object, filter count=" & l_NewFilters.Count, False)
			End If
			.Enabled = m_Enabled
			If p_NewResults.Context.DebugLog.Enabled Then
				p_NewResults.Context.DebugLog.WriteText("StoredFilters.Transfer: passed Boolean Enabled value to DT.Simulation.Excel.RunResults.Filters object: " & .Enabled, False)
			End If
		End With
		If p_NewResults.Context.DebugLog.Enabled Then
			p_NewResults.Context.DebugLog.WriteText("StoredFilters.Transfer: exiting", False)
			p_NewResults.Context.DebugLog.WriteCloseIndent()
		End If
	End Sub

	Private Function MakeOneStoredFilter(ByVal p_SourceResults As SimulationResults, ByVal p_Filter As DT.Simulation.Filter) As StoredFilter
		Dim l_Result As SimulatedResult

		' The first argument selects output or input from the filter's data type. Sim index 0
		' is used only to find the result's cell.
		l_Result = p_SourceResults.SimulatedResult(p_Filter.DataType = DT.Simulation.SampleDataType.Output, p_Filter.DataIndex, 0)
		' Filters whose result or cell cannot be found are dropped rather than stored.
		If l_Result Is Nothing Then
			Return Nothing
		Else
			Dim l_Cell As Microsoft.Office.Interop.Excel.Range

			l_Cell = l_Result.ExcelCell
			If l_Cell Is Nothing Then
				Return Nothing
			Else
				' Stores the cell and the item's position within that cell, so the item can be
				' found again after indices change.
				Return New StoredFilter(p_Filter, l_Cell, l_Result.ItemIndexInCell)
			End If
		End If
	End Function

	Private Function TranslateOneStoredFilter(ByVal p_NewResults As SimulationResults, ByVal p_StoredFilter As StoredFilter) As DT.Simulation.Filter
		Dim l_Filter As DT.Simulation.Filter
		Dim l_ResultType As SimulatedResultReferenceType
		Dim l_Reference As Nullable(Of SimulatedResultReference)

		l_Filter = p_StoredFilter.Filter
		' Drops the filter if its cell has been deleted since it was stored.
		If Not DT.XLUtil.XLApplication.ItemStillExists(p_StoredFilter.Cell) Then
			Return Nothing
		ElseIf p_NewResults.NumSimulations <= l_Filter.SimNum Then
			Return Nothing
		Else
			If l_Filter.DataType = DT.Simulation.SampleDataType.Output Then
				l_ResultType = SimulatedResultReferenceType.SimulatedOutput
			Else
				l_ResultType = SimulatedResultReferenceType.SimulatedInput
			End If
			l_Reference = p_NewResults.SimulatedResultReferenceFromCell(p_StoredFilter.Cell, l_ResultType, l_Filter.SimNum, p_StoredFilter.FunctionIndex, False)
			If Not l_Reference.HasValue Then
				Return Nothing
			Else
				' Copies every filter setting except the item index, which is taken from the
				' new results.
				Return New DT.Simulation.Filter(l_Filter.SimNum, l_Filter.DataType, l_Reference.Value.ItemIndex, l_Filter.FilterType, l_Filter.ValueType, l_Filter.MinX, l_Filter.MaxX)
			End If
		End If
	End Function

End Class

''' <summary>The abstract base class for objects used to manage a single graph individually, not part of any report</summary>
''' <remarks>Graph managers do just a couple of tasks:
'''   - Maintain the persistent information for the graph
'''   - Handle explicit user requests to change that information
''' 
''' All graphing actions are carried out by the graph being managed, 
''' not by the graph manager, with the manager being used to ensure that the 
''' actions are taken on the correct graph.</remarks>
Public MustInherit Class GraphManager
	Implements IDisposable

	Private m_Context As RiskContext
	Private m_ApplyUserPreferences As Boolean
	Private m_DoNotDisposeGraph As Boolean
	Private m_Graph As Galvator.DT.Graphing.Graph
	Private m_Dirty As Boolean
	Private m_GraphWasDeserialized As Boolean
	Private m_SerializationBaseline As SerializedGraph

	Protected MustOverride Sub UpdateGraph()

	''' <summary>Construct a graph manager in conjunction with an object that will complete the job later on</summary>
	''' <param name="p_Context">Program context</param>
	''' <param name="p_ApplyUserPreferences">Determines whether user preferences are applied to the default-
	''' constructed graph; set this to false for cases like the export of risk data, where the underlying
	''' simulated data must ignore user formatting</param>
	Protected Sub New(ByVal p_Context As RiskContext, ByVal p_ApplyUserPreferences As Boolean, ByVal p_DoNotDisposeGraph As Boolean)
		MyBase.New()

		m_Context = p_Context
		m_ApplyUserPreferences = p_ApplyUserPreferences
		m_DoNotDisposeGraph = p_DoNotDisposeGraph
		m_Graph = Nothing
		' Starts dirty, so the first Update always builds the graph.
		m_Dirty = True
		m_SerializationBaseline = Nothing
	End Sub

	''' <summary>
	''' Derived constructors must call this; until then Graph is Nothing.
	''' </summary>
	Protected Sub CompleteGraphSetup(ByVal p_Graph As Galvator.DT.Graphing.Graph, ByVal p_SuccessfullyDeserialized As Boolean)

		' store the graph in the object
		m_Graph = p_Graph
		m_GraphWasDeserialized = p_SuccessfullyDeserialized

		' apply preferenes (user defaults) to the newly constructed graph
		If m_ApplyUserPreferences Then
			' Percentile direction is applied even to a restored graph.
			m_Graph.CumulativeDescendingPercentiles = m_Context.Preferences.CumulativeDescendingPercentiles
			' Other graphing preferences are applied only to a fresh graph, so settings
			' restored from serialization are not overwritten.
			If Not p_SuccessfullyDeserialized Then
				ApplyGraphingPreferences()
			End If
		End If
	End Sub

	''' <summary>Dispose of the graph.</summary>
	''' <param name="disposing">If TRUE the graph is being disposed by the Dispose routine, otherwise
	''' the destructor is disposing it</param>
	''' <remarks>This class uses the GC cleanup scaffolding described in
	''' http://msdn.microsoft.com/en-US/library/b1yfkh5e%28v=VS.71%29
	''' </remarks>
	Protected Overridable Sub Dispose(disposing As Boolean)
		If Not m_DisposedValue Then
			If disposing Then
				' dispose managed state (managed objects).
				If Not m_DoNotDisposeGraph AndAlso m_Graph IsNot Nothing Then
					m_Graph.Dispose()
					m_Graph = Nothing
				End If
			End If

			' free unmanaged resources (unmanaged objects) And override Finalize 
			' set large fields to null.
		End If
		' Set unconditionally, so repeated Dispose calls do nothing more.
		m_DisposedValue = True
	End Sub

	''' <summary>Disposes of this graph</summary>
	''' <remarks>This class uses the GC cleanup scaffolding described in
	''' http://msdn.microsoft.com/en-US/library/b1yfkh5e%28v=VS.71%29
	''' </remarks>
	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
	End Sub

	Public ReadOnly Property Context As RiskContext
		Get
			Return m_Context
		End Get
	End Property

	Public ReadOnly Property ApplyUserPreferences As Boolean
		Get
			Return m_ApplyUserPreferences
		End Get
	End Property

	Public ReadOnly Property Graph() As Galvator.DT.Graphing.Graph
		Get
			Return m_Graph
		End Get
	End Property

	''' <summary>If the graph was successfully deserialized, return True, otherwise return False</summary>
	Public ReadOnly Property GraphWasDeserialized() As Boolean
		Get
			Return m_GraphWasDeserialized
		End Get
	End Property

	Public Sub MarkSerializationBaseline()
		' Requires a ConstructSerializedGraph override, because the base version throws.
		m_SerializationBaseline = ConstructSerializedGraph()
	End Sub

	Public ReadOnly Property HasSerializationBaseline() As Boolean
		Get
			Return m_SerializationBaseline IsNot Nothing
		End Get
	End Property

	Private Function SerializationMatchesBaseline(ByVal p_SerializedGraph As SerializedGraph) As Boolean
		' With no baseline, every serialization counts as different, so SerializeGraph returns
		' it.
		If m_SerializationBaseline Is Nothing Then
			' no nuts => nothing matches...there is nothing to match
			' in other words, if you haven't established a baseline, then whatever you have differs from it
			Return False
		ElseIf p_SerializedGraph Is Nothing Then
			Return False
		ElseIf Not String.Equals(m_SerializationBaseline.OptionsSerializationString, p_SerializedGraph.OptionsSerializationString) Then
			Return False
		ElseIf Not String.Equals(m_SerializationBaseline.GraphSerializationString, p_SerializedGraph.GraphSerializationString) Then
			Return False
		ElseIf Not m_SerializationBaseline.CurveReferences.SequenceEqual(p_SerializedGraph.CurveReferences) Then
			Return False
		Else
			Return True
		End If
	End Function

	''' <summary>Serialize this object if and only if it differs from the serialization baseline, if any</summary>
	''' <returns>Serialized graph object or nothing if nothing interesting has happened since the time of 
	''' the last serialization of this graph anywhere</returns>
	Public Function SerializeGraph() As SerializedGraph
		Dim l_SerializedGraph As SerializedGraph

		' The base implementation throws InvalidOperationException, so this works only in
		' derived classes that override it.
		l_SerializedGraph = ConstructSerializedGraph()
		If l_SerializedGraph Is Nothing Then
			Return Nothing
		ElseIf SerializationMatchesBaseline(l_SerializedGraph) Then
			Return Nothing
		Else
			Return l_SerializedGraph
		End If
	End Function

	Protected Overridable Function ConstructSerializedGraph() As SerializedGraph
		Throw New InvalidOperationException("This object doesn't support graph serialization.")
	End Function

	''' <summary>Update the graph if it has been marked as stale</summary>
	Public Sub Update()
		' A clean graph is not recalculated. If UpdateGraph throws, the flag stays set and the
		' next Update retries.
		If m_Dirty Then
			UpdateGraph()
		End If
		m_Dirty = False
	End Sub

	''' <summary>Mark the graph as stale, so the next time it is requested for drawing, it will be
	''' updated</summary>
	Public Sub MarkGraphDirty()
		m_Dirty = True
	End Sub

	''' <summary>Apply graphing preferences to this graph manager, including the underlying graph</summary>
	Protected Overridable Sub ApplyGraphingPreferences()
		With m_Context.Preferences.Graphing
		    ' Horizontal tick labels are forced only when the preferred orientation is
		    ' Horizontal.
		    m_Graph.XAxis.ForceHorizontalTickLabels = .XAxisTickLabelOrientation = TextOrientation.Horizontal
		End With
	End Sub

#Region "IDisposable Support"
	Private m_DisposedValue As Boolean ' To detect redundant calls
#End Region

End Class
