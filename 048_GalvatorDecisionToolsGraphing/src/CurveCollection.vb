Option Explicit On
Option Strict On

Imports Galvator.DecisionTools.Core

''' <summary>Collection of curves. There is one curve collection per graph.</summary>
''' <seealso cref="Galvator.DecisionTools.Graphing.GraphCurve"></seealso>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public NotInheritable Class CurveCollection
	Implements IDisposable, System.Collections.IEnumerable 'IEnumerable required for For Each construct

	''' <summary>
	''' Caps every collection's maximum. Any count up to this fits in the single count byte of
	''' the file format.
	''' </summary>
	Friend Const ABSOLUTE_MAX_NUM_CURVES As Int32 = 16

	Private m_Disposed As Boolean 'Used to track whether Dispose has been called or not

	Private m_Graph As Graph

	Private m_MaxNumCurves As Int32
	Private m_CollectionIsFixed As Boolean 'Fixed vs. user-modifiable

	''' <summary>
	''' Starts as an empty array, so Count, For Each and the loops work without a Nothing check.
	''' </summary>
	Private m_Curves(-1) As GraphCurve
	''' <summary>
	''' Filled only by PerformFinalLayout. HitTest and Draw index it with 0 to Count - 1, so
	''' layout must run after any Add, RemoveAt or Clear and before hit-testing or drawing.
	''' </summary>
	Private m_ZOrderCurveList() As GraphCurve
	Private m_ZOrderDrawings As ICollection(Of GraphDrawing)

	''' <summary>Deserialization constructor used in .xls scenario. Creates constructor-deserialized curves.</summary>
	Friend Sub New(ByVal p_Graph As Graph, ByVal p_MaxNumCurves As Int32, ByVal p_CollectionIsFixed As Boolean, ByVal gr As GraphReader)

		If p_Graph Is Nothing Then Throw New System.ArgumentNullException("Graph")
		' Valid maximums are 0 to 16. A maximum of 0 makes every AddInternal call throw
		' TooManyCurvesException.
		If p_MaxNumCurves < 0 Or p_MaxNumCurves > ABSOLUTE_MAX_NUM_CURVES Then Throw New System.ArgumentOutOfRangeException("MaxNumCurves")

		m_Graph = p_Graph
		m_MaxNumCurves = p_MaxNumCurves
		m_CollectionIsFixed = p_CollectionIsFixed

		If gr IsNot Nothing Then
			If Not gr.SeekOffset(OffsetTableItem.Curves) Then
				' With no Curves entry in the offset table, the stream is treated as absent
				' and the collection stays empty.
				gr = Nothing
			End If
		End If
		If gr IsNot Nothing Then
			Dim lCount As Int32 = CInt(gr.ReadByte)
			' Extra table entries are never read. Each curve is reached by an absolute seek,
			' so skipping them does not misalign the reads.
			If lCount > m_MaxNumCurves Then lCount = m_MaxNumCurves 'Only within xls real use scenario
			If lCount > 0 Then
				Dim lCurvePositions(lCount - 1) As Int16
				Dim lCurveType(lCount - 1) As CurveType
				For x As Int32 = 0 To lCount - 1
					lCurvePositions(x) = gr.ReadInt16
					lCurveType(x) = CType(gr.ReadByte, CurveType)
				Next

				ReDim Preserve m_Curves(lCount - 1)
				Dim lNewCurve As GraphCurve
				For x As Int32 = 0 To lCount - 1
					' Checked inside the loop, so curves built from earlier entries are
					' already stored in m_Curves when a bad entry throws.
					If lCurvePositions(x) = 0 Then Throw New InvalidOperationException(p_Graph.GetString("ExceptionMessage_InvalidFileFormat")) 'Bad file
					gr.BaseStream.Seek(CLng(lCurvePositions(x)), System.IO.SeekOrigin.Begin)
					Select Case lCurveType(x)
						Case CurveType.DistributionCurve
							lNewCurve = New DistributionCurve(Me, 0, Nothing, CurveClassification.NotSpecified, gr)

						Case CurveType.FitInputCurve
							lNewCurve = New FitInputCurve(Me, 0, Nothing, gr)

						Case CurveType.SimResultCurve
							lNewCurve = New SimResultCurve(Me, 0, Nothing, CurveClassification.NotSpecified, gr)

						Case CurveType.TornadoCurve
							lNewCurve = New TornadoCurve(Me, 0, gr)

						Case CurveType.TornadoMultiCurve
							lNewCurve = New TornadoMultiCurve(Me, 0, Nothing, gr)

						Case CurveType.ScatterCurve
							lNewCurve = New ScatterCurve(Me, 0, Nothing, CurveClassification.NotSpecified, gr)

						Case CurveType.SummaryTrendCurve
							' A summary trend curve receives its position in the collection,
							' here the table index. AddInternal passes the insertion index
							' instead.
							lNewCurve = New SummaryTrendCurve(Me, 0, x, gr)
						Case CurveType.SummaryBoxWhiskerCurve
							lNewCurve = New SummaryBoxWhiskerCurve(Me, 0, gr)

						Case CurveType.LineCurve
							lNewCurve = New LineCurve(Me, 0, Nothing, CurveClassification.NotSpecified, gr)

						Case Else
							Throw New EnumerationException(lCurveType(x))
					End Select
					m_Curves(x) = lNewCurve
				Next
			End If
		End If

	End Sub

	Friend Sub Serialize(ByVal gw As GraphWriter)

		'Write the collection attributes
		Dim lCurveCount As Byte = CByte(m_Curves.Length)

		Dim lCurveType(lCurveCount - 1) As CurveType
		Dim lCurvePositions(lCurveCount - 1) As Int16

		gw.WriteCurrentOffset(OffsetTableItem.Curves)
		gw.Write(lCurveCount)

		If lCurveCount > 0 Then
			Dim lSpaceForPositions As Int32 = CInt(gw.BaseStream.Position)
			' Reserves the table the reader expects: per curve a 2-byte Int16 position, then a
			' 1-byte type. For example, 4 curves leave a 12-byte gap, and the curves are
			' written after it.
			gw.Seek(3 * lCurveCount, System.IO.SeekOrigin.Current) 'Skip over location of curves (2 bytes each) and curve types (1 byte each)

			For x As Int32 = 0 To lCurveCount - 1
				' Curve offsets are stored as Int16, so each curve must start within the first
				' 32767 bytes of the stream; a later position makes CShort throw
				' OverflowException.
				lCurvePositions(x) = CShort(gw.BaseStream.Position)
				lCurveType(x) = m_Curves(x).CurveType
				m_Curves(x).Serialize(gw)
			Next

			Dim lCurrentStreamPosition As Int32 = CInt(gw.BaseStream.Position)
			' The positions are known only once each curve has been written, so the reserved
			' gap is filled in afterwards. The write order (Int16, then Byte) must match the
			' constructor's reads.
			gw.Seek(lSpaceForPositions, System.IO.SeekOrigin.Begin) 'Go back to the spot reserved for positions and write the current positions
			For x As Int32 = 0 To lCurveCount - 1
				gw.Write(lCurvePositions(x))
				gw.Write(CByte(lCurveType(x)))
			Next
			' Returns to the end of the curve data, so whatever the caller writes next follows
			' the last curve rather than overwriting it.
			gw.Seek(lCurrentStreamPosition, System.IO.SeekOrigin.Begin) 'continue writing the document where we left off
		End If

	End Sub

       Friend Sub RestoreDefaults()
           ' Restore the defaults for each curve in the collection
           For Each c As GraphCurve In Me
               c.RestoreDefaults()
           Next
       End Sub

#Region " Implements IDisposable "

	Friend Sub Dispose() Implements IDisposable.Dispose

		' Repeated calls do nothing after the first.
		If m_Disposed Then Exit Sub 'Make sure dispose was not already called.

		' Take care of cleaning up resources here ...
		DisposeManagedResources()
		DisposeUnmanagedResources()

		'Important to note that this code does not call Dispose on the base class.
		'"At the time that the immediate base class's Dispose code (its Finalize method(!)) runs,
		'the base class will clean itself up. It is the responsibility of each class, not its
		'derived classes, to implement the Dispose logic. "

		m_Disposed = True 'Mark that disposing has occurred.
		GC.SuppressFinalize(Me) 'Don't finalize.  Dispose has occurred.
	End Sub

	Friend Sub CheckDisposed()
		If m_Disposed Then Throw New ObjectDisposedException(Me.GetType.Name)
	End Sub

	Private Sub DisposeManagedResources()
		' One curve failing to dispose does not stop the remaining curves from being disposed.
		On Error Resume Next 'This is somewhat risky, but should be relatively safe since these resources will be garbage collected
		For Each lCurve As GraphCurve In m_Curves
			lCurve.Dispose()
		Next
		On Error GoTo 0
	End Sub

	Private Sub DisposeUnmanagedResources()
		' Take care of freeing unmanaged resources held by this class.
		' The reason for this is for those who do not call Dispose
		' we need to make sure that the unmanaged resources get properly disposed
		' of when garbage collection runs.
	End Sub

#End Region 'Implements IDisposable

#Region " Properties "

	''' <summary>Returns the Graph instance that owns this CurveCollection object.</summary>
	''' <value>The Graph instance that owns this CurveCollection object.</value>
	Public ReadOnly Property Graph() As Graph
		Get
			Return m_Graph
		End Get
	End Property

	''' <summary>True if new curves cannot be added or removed, false if they can.</summary>
	Public ReadOnly Property CollectionIsFixed() As Boolean
		Get
			Return m_CollectionIsFixed
		End Get
	End Property

	''' <summary>The maximum number of curves that can be added to this collection.</summary>
	''' <remarks>If CollectionIsFixed is True, this is also the minimum number of curves that
	''' must be added to the collection.</remarks>
	Public ReadOnly Property MaximumAllowed() As Int32
		Get
			Return m_MaxNumCurves
		End Get
	End Property

	''' <summary>Number of curves currently in the collection.</summary>
	''' <returns>Number of curves currently in the collection.</returns>
	Public ReadOnly Property Count() As Int32
		Get
			Return m_Curves.Length
		End Get
	End Property

	''' <summary>Number of curves currently in the collection with DataSources (i.e. curves that are actually showing data).</summary>
	Friend ReadOnly Property CountWithDataSource() As Int32
		Get
			Dim lCount As Int32 = 0
			' Counts only curves with a data source. Curves without one are still included in
			' Count.
			For Each lC As GraphCurve In m_Curves
				If lC.DataSource IsNot Nothing Then
					lCount += 1
				End If
			Next
			Return lCount
		End Get
	End Property

	''' <summary>Gets the curve at index within the collection.</summary>
	''' <param name="index">Index of the requested curve within the collection.</param>
	''' <value>Note: Get only.  To add or remove curves from the collection, use Add or RemoveAt.</value>
	''' <returns>GraphCurve curve at index.</returns>
	Default Public ReadOnly Property Item(ByVal index As Int32) As GraphCurve
		Get
			If index < 0 Or index > m_Curves.Length - 1 Then Throw New ArgumentOutOfRangeException("index")
			Return m_Curves(index)
		End Get
	End Property

	''' <summary>First curve in the collection that has an associate DataSource (i.e. curves that are showing data).</summary>
	Friend ReadOnly Property FirstCurveWithDataSource() As GraphCurve
		Get
			' Returns the first such curve in collection order, not z-order, or Nothing if no
			' curve has a data source.
			For Each C As GraphCurve In Me
				If C.DataSource IsNot Nothing Then Return C
			Next
			Return Nothing
		End Get
	End Property

#End Region 'Properties

#Region " Add/Remove Methods "

	''' <summary>Create a new curve, associates it with an existing DataSource, and adds it to the collection.</summary>
	''' <param name="p_CurveType">CurveType.</param>
	''' <param name="p_DataSource">DataSource.  Not all curve types require DataSources.  In such cases, this value may be left as Nothing.</param>
	''' <param name="p_Description">Description of the curve.  If not supplied, defaults to name of DataSource.  Note: Do not rely on this property for an exact match elsewhere as this string may be localized.</param>
	''' <param name="p_InsertionIndex">Insert position. If less than 0, appended to end of list.</param>
	Public Overloads Function Add(ByVal p_CurveType As CurveType, Optional ByVal p_DataSource As DataSource = Nothing, Optional ByVal p_Description As String = "", Optional ByVal p_InsertionIndex As Int32 = -1) As GraphCurve
		Return AddInternal(False, p_CurveType, CurveClassification.NotSpecified, p_DataSource, p_Description, p_InsertionIndex)
	End Function

	''' <summary>Create a new curve, associates it with an existing DataSource, and adds it to the collection.</summary>
	''' <param name="p_CurveType">CurveType.</param>
	''' <param name="p_Classification">Meaning of the curve.</param>
	''' <param name="p_DataSource">DataSource.  Not all curve types require DataSources.  In such cases, this value may be left as Nothing.</param>
	''' <param name="p_Description">Description of the curve.  If not supplied, defaults to name of DataSource.  Note: Do not rely on this property for an exact match elsewhere as this string may be localized.</param>
	''' <param name="p_InsertionIndex">Insert position. If less than 0, appended to end of list.</param>
	Public Function AddEx(ByVal p_CurveType As CurveType, ByVal p_Classification As CurveClassification, Optional ByVal p_DataSource As DataSource = Nothing, Optional ByVal p_Description As String = "", Optional ByVal p_InsertionIndex As Int32 = -1) As GraphCurve
		Return AddInternal(False, p_CurveType, p_Classification, p_DataSource, p_Description, p_InsertionIndex)
	End Function

	''' <summary>Create a new curve, associates it with an existing DataSource, and adds it to the collection.</summary>
	''' <param name="p_BypassFixedCheck">Internal only: Allows the collection to be modified even if the collection is not marked as modifiable.
	''' This is useful when trying to stuff a collection full of "fixed" curves at graph initialization time.</param>
	''' <param name="p_CurveType">CurveType.</param>
	''' <param name="p_Classification">Meaning of the curve.</param>
	''' <param name="p_DataSource">DataSource.  Not all curve types require DataSources.  In such cases, this value may be left as Nothing.</param>
	''' <param name="p_Description">Description of the curve.  If not supplied, defaults to name of DataSource (if DataSource not supplied, a default description will be supplied).</param>
	''' <param name="p_InsertionIndex">Insert position. If less than 0, appended to end of list.</param>
	Friend Function AddInternal(ByVal p_BypassFixedCheck As Boolean, ByVal p_CurveType As CurveType, ByVal p_Classification As CurveClassification, Optional ByVal p_DataSource As DataSource = Nothing, Optional ByVal p_Description As String = "", Optional ByVal p_InsertionIndex As Int32 = -1) As GraphCurve
		' Checked in this order: fixed collection, then capacity, then whether the graph
		' supports the curve type. No curve is created if any check fails.
		If m_CollectionIsFixed And Not p_BypassFixedCheck Then Throw New InvalidOperationException(m_Graph.GetString("ExceptionMessage_FixedCurveCollection"))
		If Count >= m_MaxNumCurves Then Throw New TooManyCurvesException(m_Graph, m_MaxNumCurves)
		If Not Graph.Item(p_CurveType) Then Throw New ArgumentException(m_Graph.GetString("ExceptionMessage_GraphCanNotDisplayCurveType"))

		' Only -1 means append. Any other negative value fails the range check below. An index
		' equal to Length is allowed and also appends.
		If p_InsertionIndex = -1 Then p_InsertionIndex = m_Curves.Length
		If p_InsertionIndex < 0 Or p_InsertionIndex > m_Curves.Length Then Throw New ArgumentOutOfRangeException("InsertionIndex")

		' Taken before the new curve is inserted, so it is the lowest index not held by an
		' existing curve. For example, existing indices 0, 1 and 3 give 2.
		Dim lUnusedIndex As Byte = Me.GetUnusedAutomaticFormattingIndex

		Dim lNewCurve As GraphCurve
		Select Case p_CurveType
			Case CurveType.DistributionCurve
				lNewCurve = New DistributionCurve(Me, lUnusedIndex, CType(p_DataSource, DistributionDataSource), p_Classification, Nothing)

			Case CurveType.FitInputCurve
				lNewCurve = New FitInputCurve(Me, lUnusedIndex, CType(p_DataSource, FitInputDataSource), Nothing)

			Case CurveType.SimResultCurve
				lNewCurve = New SimResultCurve(Me, lUnusedIndex, CType(p_DataSource, SimResultDataSource), p_Classification, Nothing)

			Case CurveType.TornadoCurve
				lNewCurve = New TornadoCurve(Me, lUnusedIndex, Nothing)

			Case CurveType.TornadoMultiCurve
				lNewCurve = New TornadoMultiCurve(Me, lUnusedIndex, CType(p_DataSource, TornadoDataSource), Nothing)

			Case CurveType.ScatterCurve
				lNewCurve = New ScatterCurve(Me, lUnusedIndex, CType(p_DataSource, ScatterDataSource), p_Classification, Nothing)

			Case CurveType.SummaryTrendCurve
				lNewCurve = New SummaryTrendCurve(Me, lUnusedIndex, p_InsertionIndex, Nothing)
			Case CurveType.SummaryBoxWhiskerCurve
				lNewCurve = New SummaryBoxWhiskerCurve(Me, lUnusedIndex, Nothing)

			Case CurveType.LineCurve
				lNewCurve = New LineCurve(Me, lUnusedIndex, CType(p_DataSource, LineDataSource), p_Classification, Nothing)

			Case Else
				Throw New EnumerationException(p_CurveType)
		End Select

		ReDim Preserve m_Curves(m_Curves.Length) 'Slide over everybody to make room for new curve
		' Shifts from the end down to the insertion slot. For example, with 3 curves and an
		' insert at 1, the array grows to 4, slot 2 moves to 3, slot 1 moves to 2, and the new
		' curve goes into slot 1.
		For x As Int32 = m_Curves.Length - 1 To p_InsertionIndex + 1 Step -1
			m_Curves(x) = m_Curves(x - 1)
		Next
		m_Curves(p_InsertionIndex) = lNewCurve
		lNewCurve.Description = p_Description

		Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveCollectionChange)

		Return lNewCurve
	End Function

	''' <summary>Removes the indexed curve from the collection.</summary>
	''' <param name="index">Index of curve within the collection to be removed.</param>
	Public Sub RemoveAt(ByVal index As Int32)
		If m_CollectionIsFixed Then Throw New InvalidOperationException(m_Graph.GetString("ExceptionMessage_FixedCurveCollection"))
		If index < 0 Or index > m_Curves.Length - 1 Then Throw New ArgumentOutOfRangeException("index")
		' The curve is notified before it is disposed, and both happen while it is still in
		' the array.
		m_Curves(index).OnBeingRemoved()
		m_Curves(index).Dispose()
		For x As Int32 = index + 1 To Me.Count - 1 'This loop only entered if index is not the last item in the collection.  Slide everything left on top of slot for index.
			m_Curves(x - 1) = m_Curves(x)
		Next
		' Shrinks by one. Removing the only curve leaves an empty array (upper bound -1), not
		' Nothing.
		ReDim Preserve m_Curves(m_Curves.Length - 2) 'garbage collected here
		Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveCollectionChange)
	End Sub

	''' <summary>Removes all curves from the collection.  Does not dispose of the curves themselves.</summary>
	Public Sub Clear()
		If m_CollectionIsFixed Then Throw New InvalidOperationException(m_Graph.GetString("ExceptionMessage_FixedCurveCollection"))
		For Each lCurve As GraphCurve In m_Curves
			lCurve.OnBeingRemoved()
		Next
		' Unlike RemoveAt, curves are only notified, not disposed. Their disposal is left to
		' the caller.
		ReDim m_Curves(-1)
		Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveCollectionChange)
	End Sub

#End Region 'Add/Remove Methods

#Region " Utility Methods "

	''' <summary>Returns IEnumerator for use in iterating over collection, i.e. For Each curve in collection...</summary>
	''' <returns>IEnumerator.</returns>
	Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
		Return m_Curves.GetEnumerator()
	End Function

	''' <summary>Returns the index of a curve within the collection.</summary>
	''' <param name="p_Curve">Curve.</param>
	''' <returns>Integer representing the zero-based position of the requested curve within the collection.  Returns -1 if not present.</returns>
	Public Function ItemPosition(ByVal p_Curve As GraphCurve) As Int32
		For curveindex As Int32 = 0 To m_Curves.Length - 1
			If m_Curves(curveindex) Is p_Curve Then Return curveindex
		Next
		Return -1 'Not found
	End Function

	Friend Function GetUnusedAutomaticFormattingIndex() As Byte
		Dim lAlreadyExists(255) As Boolean
		' Curves are skipped if Nothing, which can occur while the array is still being
		' filled.
		For Each lC As GraphCurve In m_Curves
			If lC IsNot Nothing Then lAlreadyExists(lC.AutomaticFormattingIndex) = True
		Next
		For x As Byte = 0 To 255
			If Not lAlreadyExists(x) Then Return x
		Next
		Return CByte(0) 'This is the default fallthrough, in the event not found.
		'The situation where this would be triggered is 256 curves being created on a r/xy graph, which is patently impossible,
		'and on other graphs where 16 curves can be created, in the event that the number of allowed curves were ever boosted to 256.
	End Function

#End Region 'Utility Methods

#Region " Calculation "

	''' <summary>Calculates curve local min, max and attempts to determine append data index (if required by the curve implementation).</summary>
	Friend Sub ResetCalculationState()
		For Each lC As GraphCurve In m_Curves
			lC.ResetCalculationState()
		Next
	End Sub

	Friend Function Precalculate() As AxisRequest

		Dim lAxisRequest As AxisRequest = Nothing
		Dim lAxisRequestT As AxisRequest

		' Only the first curve's data source is validity-checked.
		If Me.Count >= 1 AndAlso m_Curves(0).DataSource IsNot Nothing Then
			m_Curves(0).DataSource.CheckValidity(m_Graph)
		End If

		'Resolve all Automatic formatting first
		For Each lC As GraphCurve In m_Curves
			If lC.FormattingIsAutomatic Then
				lC.ResolveAutomaticFormatting()
			End If
		Next

		For Each lC As GraphCurve In m_Curves
			lAxisRequestT = lC.Precalculate(Me.Graph.DomainAxis.LogScale)
			' Every curve is precalculated, but only domain-scaling modes add to the request.
			' If none do, the result stays Nothing.
			If lC.AutoscalingMode = CurveAutoscalingMode.DomainAndRange Or lC.AutoscalingMode = CurveAutoscalingMode.DomainOnly Then lAxisRequest = AxisRequest.Merge(lAxisRequest, lAxisRequestT)
		Next

		Return lAxisRequest

	End Function

	Friend Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest
		Dim lAxisRequest As AxisRequest = Nothing
		Dim lAxisRequestT As AxisRequest
		For Each lC As GraphCurve In m_Curves
			lAxisRequestT = lC.Calculate(p_DomainMin, p_DomainMax, p_DomainLogScale, p_RangeLogScale)
			' Every curve is calculated, but only range-scaling modes add to the request. If
			' none do, the result stays Nothing.
			If lC.AutoscalingMode = CurveAutoscalingMode.DomainAndRange Or lC.AutoscalingMode = CurveAutoscalingMode.RangeOnly Then lAxisRequest = AxisRequest.Merge(lAxisRequest, lAxisRequestT)
		Next
		Return lAxisRequest
	End Function

#End Region 'Calculation

#Region " Zorder Search & Draw "

	Friend Sub ResetLayoutState()
		For Each lC As GraphCurve In m_Curves
			lC.ResetLayout()
		Next
	End Sub

	Friend Sub PerformFinalLayout(ByVal g As System.Drawing.Graphics, ByVal p_PlotAreaRect As System.Drawing.Rectangle, ByVal p_ThumbnailMode As Boolean)
		'Have the curves perform their final layout of graph decorations.
		'They will need to put a zorder value on each decoration.
		For Each lC As GraphCurve In m_Curves
			lC.Layout(g, p_ThumbnailMode)
		Next

		'Get a list of the curves and then sort by zorder of the primary layer drawing
		ReDim m_ZOrderCurveList(m_Curves.Length - 1)
		For x As Int32 = 0 To m_Curves.Length - 1
			m_ZOrderCurveList(x) = m_Curves(x)
		Next
		' Sorts a copy using GraphCurve's own comparison. m_Curves keeps insertion order,
		' which indexing, serialization and formatting rely on.
		Array.Sort(Of GraphCurve)(m_ZOrderCurveList)
	End Sub

	Friend Function HitTest(ByVal x As Int32, ByVal y As Int32, ByRef p_ContextObject As Object, ByRef p_AdditionalContext As Object) As HitTestType
		' Walks the sorted list backwards, from the curve drawn last (on top) to the first.
		' The topmost curve under the point wins.
		For curveindex As Int32 = Count - 1 To 0 Step -1
			Dim lReturnValue As HitTestType = m_ZOrderCurveList(curveindex).HitTest(x, y, p_ContextObject, p_AdditionalContext)
			If lReturnValue <> HitTestType.None Then Return lReturnValue
		Next

		Return HitTestType.None
	End Function

	Friend Sub Draw(ByVal g As System.Drawing.Graphics)
		Dim lGS As System.Drawing.Drawing2D.GraphicsState = g.Save()
		' Intersects with the existing clip, so drawing never extends past the plot area or
		' any clip the caller already set.
		g.SetClip(Me.Graph.PlotArea.LayoutRectangle, System.Drawing.Drawing2D.CombineMode.Intersect)
		Try
			For curveindex As Int32 = 0 To Count - 1
				For Each lGraphDrawing As GraphDrawing In m_ZOrderCurveList(curveindex).Drawings
					' The first pass draws the first-layer drawings of every curve. The second
					' pass draws everything else, so no curve's first layer can cover another
					' curve's later drawings.
					If lGraphDrawing.FirstLayerDrawing Then lGraphDrawing.Draw(m_ZOrderCurveList(curveindex), g)
				Next
			Next
			For curveindex As Int32 = 0 To Count - 1
				For Each lGraphDrawing As GraphDrawing In m_ZOrderCurveList(curveindex).Drawings
					If Not lGraphDrawing.FirstLayerDrawing Then lGraphDrawing.Draw(m_ZOrderCurveList(curveindex), g)
				Next
			Next
		Finally
			' Restored in Finally, so the clip to the plot area is undone even if a drawing
			' throws.
			g.Restore(lGS)
		End Try
	End Sub

#End Region 'Zorder Search & Draw

End Class
