' Keeps a graph's curves in an array whose size is capped by a per-graph maximum. The array is
' rebuilt from a GraphReader's curve section at construction and written back by Serialize, which
' places a header of per-curve offsets and type bytes ahead of the curve bodies. Add, RemoveAt,
' ReplaceAt and Clear change the array and mark the graph dirty. A render pass calls Precalculate,
' Calculate and then PerformFinalLayout, which builds the z-ordered copy that HitTest and Draw
' walk. HitTest and Draw index that copy by Count, so they assume PerformFinalLayout has run since
' the last add or remove.
Imports System.ComponentModel
Imports System.Collections.Generic
Imports System.Drawing

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public NotInheritable Class CurveCollection
    Implements IDisposable, System.Collections.IEnumerable
    ''' <summary>
    ''' Hard ceiling for the per-graph maximum; the constructor rejects anything above it.
    ''' </summary>
    Friend Const ABSOLUTE_MAX_NUM_CURVES As Integer = 16
    Private m_Disposed As Boolean
    Private m_Graph As Graph
    Private m_MaxNumCurves As Integer
    Private m_CollectionIsFixed As Boolean
    ''' <summary>
    ''' Starts as an empty array rather than Nothing, so Count, enumeration and Serialize work
    ''' before any curve is loaded or added.
    ''' </summary>
    Private m_Curves() As GraphCurve = New GraphCurve() {}
    ''' <summary>
    ''' Same curves as m_Curves, sorted for drawing order; filled only by PerformFinalLayout.
    ''' </summary>
    Private m_ZOrderCurveList() As GraphCurve
    Private m_ZOrderDrawings As ICollection(Of GraphDrawing)

#Region "Strong naming on this assembly"
    Public Sub Reserved()
        'wish to strong name this assembly
    End Sub
#End Region

#Region "Constructors"
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_MaxNumCurves As Integer, _
        ByVal p_CollectionIsFixed As Boolean, gr As GraphReader)
        If p_Graph Is Nothing Then
            Throw New ArgumentNullException("Graph")
        End If
        ' The accepted range is 0 to 16 inclusive; a maximum of 0 makes every later AddInternal
        ' throw TooManyCurvesException.
        If p_MaxNumCurves < 0 Or p_MaxNumCurves > ABSOLUTE_MAX_NUM_CURVES Then
            Throw New ArgumentOutOfRangeException("MaxNumCurves")
        End If
        m_Graph = p_Graph
        m_MaxNumCurves = p_MaxNumCurves
        m_CollectionIsFixed = p_CollectionIsFixed

        ' If the reader cannot be positioned on the curve section, it is treated as no saved data
        ' and the collection stays empty.
        If gr IsNot Nothing AndAlso Not gr.SeekOffset(OffsetTableItem.Curves) Then gr = Nothing

        Dim offsets() As Int16, curveTypes() As CurveType
        If gr IsNot Nothing Then
            ' The saved count is a single byte, clamped to the maximum; for example, with 5 stored
            ' and a maximum of 3, only the first 3 header entries are read and the remaining
            ' curves are ignored.
            Dim numCurves As Integer = CInt(gr.ReadByte)
            If numCurves > m_MaxNumCurves Then numCurves = m_MaxNumCurves
            If numCurves > 0 Then
                ReDim Preserve _
                    offsets(numCurves - 1), curveTypes(numCurves - 1)
                ' Each header entry is 3 bytes, an Int16 offset then a type byte, matching the
                ' layout Serialize writes.
                For i As Integer = 0 To numCurves - 1
                    offsets(i) = gr.ReadInt16
                    curveTypes(i) = CType(gr.ReadByte, CurveType)
                Next
                ReDim Preserve m_Curves(numCurves - 1)
                For i As Integer = 0 To numCurves - 1
                    ' A zero offset cannot point at a curve body, so it is reported as an invalid
                    ' file format.
                    If offsets(i) = 0 Then
                        Throw New InvalidOperationException(p_Graph.GetString("ExceptionMessage_InvalidFileFormat"))
                        ' don't think this will happen, but just handle this case for now
                    End If
                    ' Offsets are absolute from the stream start, so each curve's body is found
                    ' directly, whatever the length of the curves before it.
                    gr.BaseStream.Seek(offsets(i), IO.SeekOrigin.Begin)
                    Dim curve As GraphCurve
                    ' The saved type byte picks the subclass; only SummaryTrendCurve also receives
                    ' its position i, and an unrecognised type byte throws.
                    Select Case curveTypes(i)
                        Case CurveType.DistributionCurve
                            curve = New DistributionCurve(Me, 0, Nothing, 0, gr)
                        Case CurveType.FitInputCurve
                            curve = New FitInputCurve(Me, 0, Nothing, gr)
                        Case CurveType.SimResultCurve
                            curve = New SimResultCurve(Me, 0, Nothing, 0, gr)
                        Case CurveType.TornadoCurve
                            curve = New TornadoCurve(Me, 0, gr)
                        Case CurveType.TornadoMultiCurve
                            curve = New TornadoMultiCurve(Me, 0, Nothing, gr)
                        Case CurveType.ScatterCurve
                            curve = New ScatterCurve(Me, 0, Nothing, CurveClassification.NotSpecified, gr)
                        Case CurveType.SummaryTrendCurve
                            curve = New SummaryTrendCurve(Me, 0, i, gr)
                        Case CurveType.SummaryBoxWhiskerCurve
                            curve = New SummaryBoxWhiskerCurve(Me, 0, gr)
                        Case CurveType.LineCurve
                            curve = New LineCurve(Me, 0, Nothing, CurveClassification.NotSpecified, gr)
                        Case CurveType.SummaryLetterValueCurve
                            curve = New SummaryLetterValueCurve(Me, 0, gr)
                        Case Else
                            Throw New ArgumentOutOfRangeException(curveTypes(i).ToString)
                    End Select
                    m_Curves(i) = curve
                Next
            End If
        End If
    End Sub
#End Region

#Region "Serialization"
    Friend Sub Serialize(ByVal gw As GraphWriter)
        ' Count never exceeds 16, so the byte conversion cannot overflow; with zero curves the
        ' ReDim below produces empty arrays.
        Dim numCurves As Byte = CByte(m_Curves.Length)
        Dim offsets() As Int16, curveTypes() As CurveType
        ReDim curveTypes(numCurves - 1), offsets(numCurves - 1)
        ' Records where the curve section begins, so the constructor's SeekOffset can find it
        ' again.
        gw.WriteCurrentOffset(OffsetTableItem.Curves)
        gw.Write(numCurves)
        If numCurves > 0 Then
            Dim temp As Integer = CInt(gw.BaseStream.Position)
            ' Reserves 3 bytes per curve for the header, which is filled in only after the body
            ' offsets are known; with 2 curves, 6 bytes are skipped and the first body starts at
            ' temp + 6.
            gw.Seek(3 * numCurves, IO.SeekOrigin.Current)
            Dim curE As Integer
            For i As Integer = 0 To numCurves - 1
                ' The position is converted to Int16, so each curve body must start within the
                ' first 32767 bytes for the conversion to succeed.
                offsets(i) = CType(gw.BaseStream.Position, Int16)
                curveTypes(i) = m_Curves(i).CurveType
                m_Curves(i).Serialize(gw)
            Next
            curE = CInt(gw.BaseStream.Position)
            ' Goes back to the reserved gap and writes the offset and type pairs in the same order
            ' the constructor reads them.
            gw.Seek(temp, IO.SeekOrigin.Begin)
            For i As Integer = 0 To numCurves - 1
                gw.Write(offsets(i))
                gw.Write(CByte(curveTypes(i)))
            Next
            ' Returns to the end of the last curve body so that whatever is written next follows
            ' the curves.
            gw.Seek(curE, IO.SeekOrigin.Begin)
        End If
    End Sub
#End Region

#Region "Default restoral"
    Friend Sub RestoreDefaults()
        For Each crv As GraphCurve In Me
            crv.RestoreDefaults()
        Next
    End Sub
#End Region

#Region "Disposal"
    Friend Sub Dispose() Implements IDisposable.Dispose
        ' The flag makes repeated Dispose calls do nothing.
        If Not m_Disposed Then
            DisposeManagedResources()
            DisposeUnmanagedResources()
            m_Disposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub
    ''' <summary>
    ''' Callers use this to refuse work after disposal.
    ''' </summary>
    Friend Sub CheckDisposed()
        If m_Disposed Then Throw New ObjectDisposedException(Me.GetType.Name)
    End Sub
    Private Sub DisposeManagedResources()
        Dim crv As GraphCurve
        ' Errors are ignored so that a failure disposing one curve does not stop the rest from
        ' being disposed.
        On Error Resume Next
        For Each crv In m_Curves
            crv.Dispose()
        Next
        On Error GoTo 0
    End Sub
    Private Sub DisposeUnmanagedResources()
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property Graph() As Graph
        Get
            Return m_Graph
        End Get
    End Property
    Public ReadOnly Property CollectionIsFixed() As Boolean
        Get
            Return m_CollectionIsFixed
        End Get
    End Property
    Public ReadOnly Property MaximumAllowed() As Integer
        Get
            Return m_MaxNumCurves
        End Get
    End Property
    Public ReadOnly Property Count() As Integer
        Get
            Return m_Curves.Length
        End Get
    End Property

    <System.Runtime.InteropServices.ComVisible(False)>
    Public ReadOnly Property CountWithDataSource() As Integer
        Get
            Dim count As Integer = 0
            For Each crv As GraphCurve In m_Curves
                If crv.DataSource IsNot Nothing Then count += 1
            Next
            Return count
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal index As Integer) As GraphCurve
        Get
            ' Valid indexes are 0 to Count - 1; with an empty collection every index throws.
            If index < 0 Or index > m_Curves.Length - 1 Then
                Throw New ArgumentOutOfRangeException("index")
            Else
                Return m_Curves(index)
            End If
        End Get
    End Property
    ''' <summary>
    ''' Searches in collection order, not z-order, and returns Nothing when no curve has a data
    ''' source.
    ''' </summary>
    Friend ReadOnly Property FirstCurveWithDataSource() As GraphCurve
        Get
            For Each crv As GraphCurve In Me
                If crv.DataSource IsNot Nothing Then Return crv
            Next
            Return Nothing
        End Get
    End Property
#End Region

#Region "add/remove"
    ''' <summary>
    ''' Public adds respect the fixed flag and leave the classification as NotSpecified.
    ''' </summary>
    Public Function Add(
        ByVal p_CurveType As CurveType,
        Optional ByVal p_DataSource As DataSource = Nothing,
        Optional ByVal p_Description As String = "",
        Optional ByVal p_InsertionIndex As Integer = -1) As GraphCurve
        Return AddInternal(False, p_CurveType, CurveClassification.NotSpecified, p_DataSource, p_Description, p_InsertionIndex)
    End Function
    Public Function AddEx(
        ByVal p_CurveType As CurveType,
        ByVal p_Classification As CurveClassification,
        Optional ByVal p_DataSource As DataSource = Nothing,
        Optional ByVal p_Description As String = "",
        Optional ByVal p_InsertionIndex As Integer = -1) As GraphCurve
        Return AddInternal(False, p_CurveType, p_Classification, p_DataSource, p_Description, p_InsertionIndex)
    End Function

    ''' <summary>
    ''' p_BypassFixedCheck lets internal callers add to a fixed collection, but the capacity,
    ''' curve-type and index checks still apply, in that order.
    ''' </summary>
    Friend Function AddInternal(ByVal p_BypassFixedCheck As Boolean, ByVal p_CurveType As CurveType,
        ByVal p_Classification As CurveClassification,
        Optional ByVal p_DataSource As DataSource = Nothing,
        Optional ByVal p_Description As String = "",
        Optional ByVal p_InsertionIndex As Integer = -1) As GraphCurve
        If m_CollectionIsFixed And Not p_BypassFixedCheck Then
            Throw New InvalidOperationException(m_Graph.GetString("ExceptionMessage_FixedCurveCollection"))
        End If
        If Me.Count >= m_MaxNumCurves Then
            Throw New TooManyCurvesException(m_Graph, m_MaxNumCurves)
        End If
        ' Asks the graph, through its default member, about this curve type; a False result
        ' rejects the add.
        If Not Me.Graph(p_CurveType) Then
            Throw New ArgumentException(m_Graph.GetString("ExceptionMessage_GraphCanNotDisplayCurveType"))
        End If
        ' -1 means append; otherwise the index may be 0 to Count inclusive, where Count also
        ' appends.
        If p_InsertionIndex = -1 Then p_InsertionIndex = m_Curves.Length
        If p_InsertionIndex < 0 Or p_InsertionIndex > m_Curves.Length Then
            Throw New ArgumentOutOfRangeException("InsertionIndex")
        End If
        Dim newCurve As GraphCurve
        ' Chosen before the array grows, so the new curve gets the lowest index not held by an
        ' existing curve; with existing indexes 0 and 2 it gets 1.
        Dim AFI As Byte = GetUnusedAutomaticFormattingIndex()
        Select Case p_CurveType
            Case CurveType.DistributionCurve
                ' The data source is cast to the subtype the curve needs; a mismatched subtype
                ' throws InvalidCastException, while Nothing passes through.
                newCurve = New DistributionCurve(Me, AFI, CType(p_DataSource, DistributionDataSource), p_Classification, Nothing)
            Case CurveType.FitInputCurve
                newCurve = New FitInputCurve(Me, AFI, CType(p_DataSource, FitInputDataSource), Nothing)
            Case CurveType.SimResultCurve
                newCurve = New SimResultCurve(Me, AFI, CType(p_DataSource, SimResultDataSource), p_Classification, Nothing)
            Case CurveType.TornadoCurve
                newCurve = New TornadoCurve(Me, AFI, Nothing)
            Case CurveType.TornadoMultiCurve
                newCurve = New TornadoMultiCurve(Me, AFI, CType(p_DataSource, TornadoDataSource), Nothing)
            Case CurveType.ScatterCurve
                newCurve = New ScatterCurve(Me, AFI, CType(p_DataSource, ScatterDataSource), p_Classification, Nothing)
            Case CurveType.SummaryTrendCurve
                newCurve = New SummaryTrendCurve(Me, AFI, p_InsertionIndex, Nothing)
            Case CurveType.SummaryBoxWhiskerCurve
                newCurve = New SummaryBoxWhiskerCurve(Me, AFI, Nothing)
            Case CurveType.LineCurve
                newCurve = New LineCurve(Me, AFI, CType(p_DataSource, LineDataSource), p_Classification, Nothing)
            Case CurveType.SummaryLetterValueCurve
                newCurve = New SummaryLetterValueCurve(Me, AFI, Nothing)
            Case Else
                Throw New ArgumentOutOfRangeException(p_CurveType.ToString)
        End Select
        ' Grows the array by one, then shifts right from the end; with Count 3 and insertion at 1,
        ' slot 3 takes slot 2, slot 2 takes slot 1, and the new curve goes into slot 1.
        ReDim Preserve m_Curves(m_Curves.Length)
        For i As Integer = m_Curves.Length - 1 To p_InsertionIndex + 1 Step -1
            m_Curves(i) = m_Curves(i - 1)
        Next
        m_Curves(p_InsertionIndex) = newCurve
        newCurve.Description = p_Description
        ' Marks the graph for recalculation and for an info-panel update after any change to the
        ' set of curves.
        Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveCollectionChange)
        Return newCurve
    End Function
    Public Sub RemoveAt(ByVal index As Integer)
        If m_CollectionIsFixed Then
            Throw New InvalidOperationException(m_Graph.GetString("ExceptionMessage_FixedCurveCollection"))
        End If
        If index < 0 Or index > m_Curves.Length - 1 Then Throw New ArgumentOutOfRangeException("index")
        ' The curve is told it is being removed before it is disposed, while it is still in the
        ' array.
        m_Curves(index).OnBeingRemoved()
        m_Curves(index).Dispose()
        ' Shifts later curves left over the removed slot, so the last slot holds a duplicate that
        ' the ReDim below drops; removing the only curve leaves an empty array.
        For i As Integer = index + 1 To Me.Count - 1
            m_Curves(i - 1) = m_Curves(i)
        Next
        ReDim Preserve m_Curves(m_Curves.Length - 2)
        Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveCollectionChange)
    End Sub
    Friend Sub ReplaceAt(ByVal index As Integer, ByVal p_NewCurve As GraphCurve)
        If m_CollectionIsFixed Then
            Throw New InvalidOperationException(m_Graph.GetString("ExceptionMessage_FixedCurveCollection"))
        End If
        If index < 0 Or index > m_Curves.Length - 1 Then Throw New ArgumentOutOfRangeException("index")
        ' Only Dispose is called on the old curve, not OnBeingRemoved, and the new curve takes its
        ' slot directly without a fresh formatting index.
        m_Curves(index).Dispose()
        m_Curves(index) = p_NewCurve
        Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveCollectionChange)
    End Sub
    Public Sub Clear()
        If m_CollectionIsFixed Then
            Throw New InvalidOperationException(m_Graph.GetString("ExceptionMessage_FixedCurveCollection"))
        End If
        ' Each curve is notified and disposed before the array is emptied.
        For Each crv In m_Curves
            crv.OnBeingRemoved()
            crv.Dispose()
        Next
        ' ReDim to -1 leaves an empty array, not Nothing, so Count becomes 0.
        ReDim m_Curves(-1)
        Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.CurveCollectionChange)
    End Sub
#End Region

#Region "GetEnumerator, ItemPosition"
    Public Function GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
        Return m_Curves.GetEnumerator
    End Function
    ''' <summary>
    ''' Compares by reference, so an equal but separate curve object is not found; returns -1 when
    ''' absent.
    ''' </summary>
    Public Function ItemPosition(ByVal p_Curve As GraphCurve) As Integer
        For i As Integer = 0 To m_Curves.Length - 1
            If m_Curves(i) Is p_Curve Then
                Return i
            End If
        Next
        Return -1
    End Function
#End Region

#Region "Automatic Formatting"
    Friend Function GetUnusedAutomaticFormattingIndex() As Byte
        ' One flag for every possible Byte value of a formatting index.
        Dim used(255) As Boolean, c As GraphCurve, i As Byte
        For Each c In m_Curves
            ' Slots that are still Nothing are skipped.
            If c IsNot Nothing Then
                used(CInt(c.AutomaticFormattingIndex)) = True
            End If
        Next
        ' Returns the lowest index no curve holds; with at most 16 curves, a free value is always
        ' found long before 255.
        For i = 0 To 255
            If Not used(i) Then Return i
        Next
        Return 0
    End Function
#End Region

#Region "Calculation"
    Friend Sub ResetCalculationState()
        For Each crv As GraphCurve In m_Curves
            crv.ResetCalculationState()
        Next
    End Sub
    Friend Function Precalculate() As AxisRequest
        Dim smallestReq As AxisRequest = Nothing, req As AxisRequest, cv As GraphCurve
        ' Only the first curve's data source is checked for validity here.
        If Me.Count >= 1 Then
            If m_Curves(0).DataSource IsNot Nothing Then
                m_Curves(0).DataSource.CheckValidity(m_Graph)
            End If
        End If
        ' Automatic formatting is resolved for every curve before any curve is precalculated.
        For Each cv In m_Curves
            If cv.FormattingIsAutomatic Then
                cv.ResolveAutomaticFormatting()
            End If
        Next
        ' Every curve is precalculated, but only curves that autoscale the domain add to the
        ' merged request; the result stays Nothing when none do, including when the collection is
        ' empty.
        For Each cv In m_Curves
            req = cv.Precalculate(Me.Graph.DomainAxis.LogScale)
            If cv.AutoscalingMode = CurveAutoscalingMode.DomainAndRange Or _
                cv.AutoscalingMode = CurveAutoscalingMode.DomainOnly Then
                smallestReq = AxisRequest.Merge(smallestReq, req)
            End If
        Next
        Return smallestReq
    End Function
    Friend Function Calculate( _
    ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, _
    ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest
        Dim smallestReq As AxisRequest = Nothing, req As AxisRequest, cv As GraphCurve
        ' Every curve is calculated for the given domain, but only range-autoscaling curves not
        ' excluded from range autoscaling add to the merged request.
        For Each cv In m_Curves
            req = cv.Calculate(p_DomainMin, p_DomainMax, p_DomainLogScale, p_RangeLogScale)
            If cv.AutoscalingMode = CurveAutoscalingMode.DomainAndRange Or _
                cv.AutoscalingMode = CurveAutoscalingMode.RangeOnly Then
                If Not cv.ExcludeFromRangeAxisAutoscaling Then
                    smallestReq = AxisRequest.Merge(smallestReq, req)
                End If
            End If
        Next
        Return smallestReq
    End Function
#End Region

#Region "Layout"
    Friend Sub ResetLayoutState()
        For Each crv As GraphCurve In m_Curves
            crv.ResetLayout()
        Next
    End Sub
    Friend Sub PerformFinalLayout(ByVal g As Graphics,
        ByVal p_PlotAreaRect As Rectangle, ByVal p_ThumbnailMode As Boolean)
        For Each crv In m_Curves
            crv.Layout(g, p_ThumbnailMode)
        Next
        ' The layout copy is sorted while m_Curves keeps insertion order, so indexes and the saved
        ' order are unaffected by drawing order.
        ReDim m_ZOrderCurveList(m_Curves.Length - 1)
        For i As Integer = 0 To m_Curves.Length - 1
            m_ZOrderCurveList(i) = m_Curves(i)
        Next
        ' Array.Sort relies on GraphCurve's own comparison to set the z-order.
        Array.Sort(m_ZOrderCurveList)
    End Sub
#End Region

#Region "Hit testing"
    Friend Function HitTest( _
    ByVal x As Integer, ByVal y As Integer, _
    ByRef p_ContextObject As Object, ByRef p_AdditionalContext As Object _
    ) As HitTestType
        Dim ht As HitTestType
        ' Walks from the end of the sorted list, so the curve drawn last, which sits on top, wins
        ' the hit.
        For i As Integer = Me.Count - 1 To 0 Step -1
            ht = m_ZOrderCurveList(i).HitTest(x, y, p_ContextObject, p_AdditionalContext)
            If ht <> HitTestType.None Then
                Return ht
            End If
        Next
        Return HitTestType.None
    End Function
#End Region

#Region "Draw"
    Friend Sub Draw(ByVal g As Graphics)
        ' The graphics state is saved so the plot-area clip set here can be undone afterwards.
        Dim gs As Drawing2D.GraphicsState = g.Save
        g.SetClip(Graph.PlotArea.LayoutRectangle, Drawing2D.CombineMode.Intersect)
        'the first drawing layer is beneath the curves
        'the second drawing layer is above the curves
        Dim i As Integer, gd As GraphDrawing
        Try
            ' The first pass draws every curve's first-layer drawings, so all of them lie beneath
            ' the second-layer drawings of every curve, not just their own.
            For i = 0 To Me.Count - 1
                For Each gd In m_ZOrderCurveList(i).Drawings
                    If gd.FirstLayerDrawing Then gd.Draw(m_ZOrderCurveList(i), g)
                Next
            Next
            For i = 0 To Me.Count - 1
                For Each gd In m_ZOrderCurveList(i).Drawings
                    If Not gd.FirstLayerDrawing Then gd.Draw(m_ZOrderCurveList(i), g)
                Next
            Next
        Finally
            ' Restoring in Finally removes the clip even when a drawing throws.
            g.Restore(gs)
        End Try
    End Sub
#End Region

End Class
