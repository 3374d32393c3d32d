Option Explicit On
Option Strict On

Imports Galvator.DT.Simulation
Imports Galvator.Risk.Main


''' <summary>A collection of data filtering criteria.</summary>
''' <remarks>
''' <para>Use filters to specify a range of values to be viewed from an output result.</para>
''' <para>It is not possible to add an item to this collection by making reference to the index
''' number of the item to be added to. The <see cref="Add" /> method must be used instead.</para>
''' </remarks>
''' <seealso cref="RiskFilter" />
''' <example>
''' <para>See the <see cref="RiskFilters.Add" /> method for an example of how this object can be used.</para>
''' </example>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class RiskFilters
	Implements System.Collections.Generic.IEnumerable(Of RiskFilter)
	Private m_Parent As RiskSimResults
	Private m_CachedDigest As String = ""
	Private m_Filters As System.Collections.ObjectModel.Collection(Of RiskFilter)
	Private m_Enabled As Boolean
	Private m_ApplyChangesPending As Boolean = False
	Friend Sub New(p_Parent As RiskSimResults)
		m_Parent = p_Parent
		m_Filters = New System.Collections.ObjectModel.Collection(Of RiskFilter)
	End Sub

	Public Sub Reserved(ByVal param8 As Integer)
	End Sub
	<System.Runtime.InteropServices.ComVisible(False)>
	Public Overrides Function GetHashCode() As Int32
		Return MyBase.GetHashCode
	End Function
	<System.Runtime.InteropServices.ComVisible(False)>
	Public Overrides Function Equals(ByVal obj As Object) As Boolean
		Return MyBase.Equals(obj)
	End Function

	''' <summary>Returns the number of items in the collection.</summary>
	Public ReadOnly Property Count As Integer
		Get
			UpdateObject()
			Return m_Filters.Count
		End Get
	End Property

	''' <summary>Clears the collection of filters.</summary>
	Public Sub Clear()
		' Local wrappers are disposed before the native filters are cleared.
		Reset()
		Globals.g_Context.SimulationResults.ClearFilters()
	End Sub

	Friend Function Remove(item As RiskFilter) As Boolean
		Dim r = m_Filters.Remove(item)
		' The filter is disposed only if it was actually in the collection. Changes are marked
		' pending either way.
		If r Then item.Dispose()
		SetApplyChangesPending()
		Return r
	End Function

	Private Function GetEnumeratorT() As System.Collections.Generic.IEnumerator(Of RiskFilter) Implements System.Collections.Generic.IEnumerable(Of RiskFilter).GetEnumerator
		UpdateObject()
		Return m_Filters.GetEnumerator()
	End Function
	Private Function GetEnumeratorUntyped() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		UpdateObject()
		Return m_Filters.GetEnumerator()
	End Function

	<ComponentModel.EditorBrowsable(ComponentModel.EditorBrowsableState.Never)>
	Public Function GetEnumerator() As System.Collections.IEnumerator
		UpdateObject()
		Return m_Filters.GetEnumerator()
	End Function

	''' <summary>Returns a single item from the collection specified by the index.</summary>
	Default Public ReadOnly Property Item(p_Index As Integer) As RiskFilter
		Get
			UpdateObject()
			' The index is shifted by the global base index. With a base of 1, Item(1) returns the
			' first filter.
			Return m_Filters(p_Index - Globals.g_BaseIndex)
		End Get
	End Property

	''' <summary>
	''' Adds a filter to the collection.
	''' </summary>
	''' <param name="p_Result">
	''' The <see cref="RiskInCell" /> or database field to which the filter will be applied.
	''' </param>
	''' <param name="p_FilterType">
	''' The filtering condition: include or exclude values that are within the specified range.
	''' </param>
	''' <param name="p_Minimum">
	''' The lower limit of the filtering range.
	''' </param>
	''' <param name="p_Maximum">
	''' The upper limit of the filtering range.
	''' </param>
	''' <param name="p_LimitsArePercentiles">
	''' Set to <c>True</c> if the <paramref name="p_Minimum" /> and <paramref name="p_Maximum" />
	''' parameters represent percentile values.
	''' Set to <c>False</c> if these parameters are to be interpreted as data values.
	''' </param>
	''' <param name="p_Simulation">
	''' By default, the result object is filtered based on output values taken from the current
	''' simulation. If a simulation identifier is specified for this parameter, the filter is
	''' applied to the result data taken from that simulation.
	''' </param>
	''' <returns>The new filter that was added to the collection.</returns>
	''' <example>
	''' <code language="VBA">
	''' Sub Example()
	''' 	
	''' 	' Change our target output to a specific cell
	''' 	Dim model As Application
	''' 	Set model = GetRiskApp.ActiveModel
	''' 	model.AddRange(Range("A5").name)
	''' 
	'''    ' Specify the target output cell for the filter
	'''		Dim result As Object
	'''		Set result = model.Outputs("Range A5")
	'''		
	'''		' Reset the filter
	'''		result.Filters.Clear
	'''		
	'''		' Create a filter
	'''		Dim newFilter As Filter
	'''		Set newFilter = result.Filters.Add(result, xlFilterTypeExclude,  2, 8, False)
	'''		
	'''		Debug.Print "Added one filter to " + model.SimulationResults.Outputs(1).Name
	'''		Debug.Print "Now have " + CStr(result.Filters.Count) + " filter on Result " + result.Name
	''' End Sub
	''' </code>
	''' </example>
	Public Function Add(p_Result As Object, p_FilterType As RiskFilterType, p_Minimum As Double, p_Maximum As Double, p_LimitsArePercentiles As Boolean, Optional p_Simulation As Object = Nothing) As RiskFilter
		UpdateObject()
		Dim resultRef As SimulatedResultReference = m_Parent.ResolveResultObject(p_Result, SimulatedResultReferenceType.Invalid, p_Simulation)
		' The range must be non-empty. Minimum equal to Maximum is rejected.
		If p_Minimum >= p_Maximum Then Throw New ArgumentOutOfRangeException("Minimum/Maximum Range")
		If p_LimitsArePercentiles Then
			' Percentile limits are fractions from 0 to 1, e.g. 0.05 to 0.95, not 5 to 95.
			If p_Minimum < 0 Or p_Minimum > 1 Then Throw New ArgumentOutOfRangeException("Minimum")
			If p_Maximum < 0 Or p_Maximum > 1 Then Throw New ArgumentOutOfRangeException("Maximum")
		End If
		Dim rf As New RiskFilter(resultRef, p_FilterType, p_Minimum, p_Maximum, p_LimitsArePercentiles)
		' Each result keeps at most one filter. A filter with the same tag is replaced, and only
		' the first match is removed.
		Dim newTag = rf.Tag
		For Each existingFilter In m_Filters
			If existingFilter.Tag = newTag Then
				Remove(existingFilter)
				Exit For
			End If
		Next
		m_Filters.Add(rf)
		SetApplyChangesPending()
		Return rf
	End Function

	Friend Sub Reset()
		If Not m_Filters Is Nothing Then
			For Each item As RiskFilter In m_Filters
				item.Dispose()
			Next
			m_Filters.Clear()
		End If
		' Clearing the pending flag lets the next read resync from the native results.
		m_Enabled = False
		m_CachedDigest = ""
		m_ApplyChangesPending = False
	End Sub

	Friend Sub SetApplyChangesPending()
		m_ApplyChangesPending = True
	End Sub

	Friend Sub UpdateObject()
		' While local edits are pending, resync is skipped so that filters added or removed since
		' the last ApplyChanges are not overwritten by the native filter set. The flag is cleared
		' only by ApplyChanges, Reset or a completed resync.
		If m_ApplyChangesPending Then Exit Sub
		Dim noSimResults = Globals.g_Context.SimulationResults Is Nothing
		' With no simulation results a fixed marker stands in for the digest, so losing the
		' results still changes the cached value and triggers a rebuild.
		Dim newDigest As String = If(noSimResults, "<No Results>", Globals.g_Context.SimulationResults.NativeResults.Filters.Digest)
		' An unchanged digest means the native filters match what was last loaded, so the existing
		' wrappers are kept as they are.
		If newDigest = m_CachedDigest Then Exit Sub
		Dim currentFilters As List(Of Filter) = New List(Of Filter)
		If Not noSimResults Then currentFilters = Globals.g_Context.SimulationResults.NativeResults.Filters.ToList()
		Dim currentXDKFilters As System.Collections.ObjectModel.Collection(Of RiskFilter) = New System.Collections.ObjectModel.Collection(Of RiskFilter)
		For Each filterItem In currentFilters
			' An existing wrapper for the same result reference is reused and refreshed, so filter
			' objects already held by scripts stay live.
			Dim xdkFilter = MatchingXDKFilter(filterItem)
			If xdkFilter Is Nothing Then
				xdkFilter = New RiskFilter(filterItem)
			Else
				xdkFilter.SetFilterInfo(filterItem)
			End If
			currentXDKFilters.Add(xdkFilter)
		Next
		If Not m_Filters Is Nothing Then
			For Each oldFilter In m_Filters
				' Only wrappers that were not carried into the new collection are disposed.
				If Not currentXDKFilters.Contains(oldFilter) Then oldFilter.Dispose()
			Next
		End If
		m_CachedDigest = newDigest
		m_Filters = currentXDKFilters
		m_Enabled = Not noSimResults AndAlso Globals.g_Context.SimulationResults.NativeResults.Filters.Enabled
		m_ApplyChangesPending = False
	End Sub

	Private Function MatchingXDKFilter(p_NativeFilter As Filter) As RiskFilter
		If m_Filters Is Nothing Then Return Nothing
		Dim resultReferenceType As SimulatedResultReferenceType = Nothing
		' Only input, output and database result filters can be matched. Any other data type has no match.
		Select Case p_NativeFilter.DataType
			Case SampleDataType.Output
				resultReferenceType = SimulatedResultReferenceType.SimulatedOutput
			Case SampleDataType.Input
				resultReferenceType = SimulatedResultReferenceType.SimulatedInput
			Case SampleDataType.DatabaseResults
				resultReferenceType = SimulatedResultReferenceType.DatabaseResult
			Case Else
				Return Nothing
		End Select
		Dim resultRef = New SimulatedResultReference(resultReferenceType, p_NativeFilter.DataIndex, p_NativeFilter.SimNum)
		For Each filterItem As RiskFilter In m_Filters
			If filterItem.ResultRef.Equals(resultRef) Then Return filterItem
		Next
		Return Nothing
	End Function

	Public ReadOnly Property Enabled As Boolean
		Get
			UpdateObject()
			Return m_Enabled
		End Get
	End Property

	Public Sub ApplyChanges(Optional p_Enabled As Boolean = True)
		' Filters can only be applied while simulation results exist.
		If Globals.g_Context.SimulationResults Is Nothing Then Throw New InvalidOperationException("There are no simulation results to apply filters to.")
		Dim validFilters As New List(Of Filter)
		Dim invalidFilters As New List(Of RiskFilter)
		If Not m_Filters Is Nothing Then
			For Each xdkFilter In m_Filters
				Dim nativeFilter = xdkFilter.ConstructNativeFilter()
				' A filter that cannot build a native filter is dropped from the collection
				' instead of being stored.
				If nativeFilter Is Nothing Then
					invalidFilters.Add(xdkFilter)
				Else
					validFilters.Add(nativeFilter)
				End If
			Next
		End If
		' Invalid filters are removed after the loop because removing during For Each would change
		' the collection being enumerated.
		For Each removeFilter In invalidFilters
			' Remove marks changes pending again, but this is cleared at the end of ApplyChanges.
			Remove(removeFilter)
		Next
		Globals.g_Context.SimulationResults.NativeResults.Filters.Store(validFilters)
		Globals.g_Context.SimulationResults.NativeResults.Filters.Enabled = p_Enabled
		Globals.g_Application.ExcelInterface.Update(True, True, False)
		' The digest is read back after storing, so the next UpdateObject does not rebuild the
		' wrappers just applied.
		m_CachedDigest = If(Globals.g_Context.SimulationResults Is Nothing, "<No Results>", Globals.g_Context.SimulationResults.NativeResults.Filters.Digest)
		m_Enabled = p_Enabled
		m_ApplyChangesPending = False
	End Sub

End Class
