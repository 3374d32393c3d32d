''' <summary>
''' Implements a graph curve that draws a single LineDataSource as a line. Precalculate answers with
''' the source's x extent, using the smallest positive x on a log axis. Calculate adds a LineDrawing
''' and answers with the y extent taken from the drawing bounds. Both return Nothing when there is
''' no source or it is invalid. ChangeDataSource swaps the source and marks the graph's calculation
''' dirty for the info panel.
''' </summary>
Public Class LineCurve
	Inherits GraphCurve

	'///////////////////////////////////////////////////////////////////////////////

	Private m_DataSource As LineDataSource

	Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_DataSource As LineDataSource, ByVal p_Classification As CurveClassification, ByVal gr As GraphReader)
		MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)
		m_DataSource = p_DataSource
	End Sub


	#Region "GraphCurve Overrides"

	Public Overrides ReadOnly Property CurveType() As CurveType
		Get
			Return Graphing.CurveType.LineCurve
		End Get
	End Property

	Public Overrides ReadOnly Property DataSource() As DataSource
		Get
			Return m_DataSource
		End Get
	End Property

	Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = "")
		' Nothing is accepted and detaches the curve; any non-line source throws.
		If (p_DataSource Is Nothing = False) AndAlso (TypeOf p_DataSource Is LineDataSource) = False Then Throw New System.ArgumentException("DataSource")

		Dim l_DirtyState As InfoPanelDirtyState
		' Going from no source to a source, or back, changes which curves the info panel lists.
		' Replacing one source with another only changes the interior data.
		If ((p_DataSource Is Nothing) <> (m_DataSource Is Nothing)) Then
			l_DirtyState = InfoPanelDirtyState.CurveCollectionChange
		Else
			l_DirtyState = InfoPanelDirtyState.InteriorDataChange
		End If
		m_DataSource = p_DataSource
		' An empty description keeps the existing one.
		If (p_NewDescription <> "") Then Me.Description = p_NewDescription
		Me.Graph.AddDirt(DirtyState.Calculation, l_DirtyState)
	End Sub

	Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean
		Return (whichStyle = DrawingStyle.Line)
	End Function

	Friend Overrides Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest

		If (m_DataSource Is Nothing) OrElse (m_DataSource.IsValid = False) Then Return Nothing

		' A log axis cannot show zero or negatives, so the lower x bound becomes the smallest
		' positive value.
		If (p_LogScale = True) Then
			Return New AxisRequest(m_DataSource.XSmallestPositiveValue, m_DataSource.XMaximum, False, False)
		Else
			Return New AxisRequest(m_DataSource.XMinimum, m_DataSource.XMaximum, False, False)
		End If
	End Function

	Friend Overrides Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest

		If (m_DataSource Is Nothing) OrElse (m_DataSource.IsValid = False) Then Return Nothing

		Me.Drawings.Add(New LineDrawing(m_DataSource))
		' The bounds span every drawing the curve holds, including the one just added.
		Dim l_OverallBounds As RectangleD = Me.Drawings.DataBounds

		If (p_RangeLogScale = True) Then
			' On a log range axis only the lower bound comes from the source's smallest positive
			' y; the upper bound still comes from the drawing bounds.
			Return New AxisRequest(m_DataSource.YSmallestPositiveValue, l_OverallBounds.Top, False, False)
		Else
			Return New AxisRequest(l_OverallBounds.Bottom, l_OverallBounds.Top, False, False)
		End If
	End Function

	Friend Overrides Function CompareTo(ByVal obj As Object) As Integer
		' Against a SummaryTrendCurve, a line curve always reports itself as greater; other
		' comparisons use the base ordering.
		If (TypeOf obj Is SummaryTrendCurve) = True Then Return 1
		Return MyBase.CompareTo(obj)
	End Function

	#End Region 'GraphCurve Overrides

End Class
