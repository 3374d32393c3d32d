' Builds the drawings for a summary box-and-whisker graph, with one box-whisker drawing per
' simulation and one box per output inside it. The curve has no data source of its own. It reads
' the summary statistics through its owning graph's global data source, and the graph's centerline
' statistic, box range and whisker range decide which statistics fill each box. Calculate lays the
' simulations along the x axis in groups, builds drawings only for groups that overlap the visible
' domain, and returns the vertical extent the range axis needs.
Imports Galvator.DecisionTools.Core

''' <summary>
''' This curve class draws Box and Whisker plots on <see cref="SummaryBoxWhiskerGraph"/>
''' </summary>
''' <remarks>
''' A <see cref="SummaryBoxWhiskerCurve"/> is always associated with a 
''' <see cref="SummaryBoxWhiskerGraph"/>. A graph always has exactly one 
''' <see cref="SummaryBoxWhiskerCurve"/>, which cannot be added to or removed.
'''  </remarks>
Public Class SummaryBoxWhiskerCurve
	Inherits GraphCurve
	''' <summary>
	''' The curve is created with no classification. Its formatting index and reader go straight to
	''' the base curve.
	''' </summary>
	Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal gr As GraphReader)
		MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, CurveClassification.NotSpecified, gr)
	End Sub

	Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_RestoreDefaultsOperation As Boolean)
		MyBase.InitializeStandardProperties(gr, p_AutomaticFormattingIndex, p_RestoreDefaultsOperation)

		' A fresh unused automatic color is picked only during a restore-defaults pass. On
		' creation or deserialization, the color left by the base initialization stands.
		If p_RestoreDefaultsOperation Then
			Me.Curves(0).AutomaticColor = Me.GetUnusedAutomaticColor()
		End If
	End Sub

#Region "Properties"

	Public Overrides ReadOnly Property CurveType As CurveType     ' implementation of GraphCurve
		Get
			Return CurveType.SummaryBoxWhiskerCurve
		End Get
	End Property

	Public Overrides ReadOnly Property DataSource As DataSource     ' implementation of GraphCurve
		Get
			' This always returns the graph's global data source, and ChangeDataSource throws. To
			' change what this curve shows, set the source on the graph.
			Return Graph.GlobalDataSource
		End Get
	End Property

	Private ReadOnly Property SummaryDataSource As SummaryDataSource
		Get
			' The cast has no type check. It holds because the owning graph's GlobalDataSource
			' setter rejects any non-null value that is not a SummaryDataSource.
			Return CType(Graph.GlobalDataSource, SummaryDataSource)
		End Get
	End Property

#End Region

#Region "Behavior"

	Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = "")      ' implementation of GraphCurve
		Throw New InvalidOperationException("A summary graph curve's data source is not directly changeable.  Instead change the graph's global data source.")
	End Sub

	Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean    ' implementation of GraphCurve
		' Solid is the only drawing style reported as supported.
		Return (whichStyle = DrawingStyle.Solid)
	End Function

	Friend Overrides Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest      ' implementation of GraphCurve
		' There is no pre-pass axis request. The curve reports its range only from Calculate, once
		' the domain bounds are known.
		Return Nothing
	End Function

	Friend Overrides Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest  ' implementation of GraphCurve
		Dim SimNumber As Integer
		Dim NumOutputs As Integer
		Dim NumSimulations As Integer
		Dim BoxDrawing As BoxWhiskerDrawing

		Dim oSummaryDataSource As SummaryDataSource = Me.SummaryDataSource
		' This starts at positive infinity so that the first drawing's value replaces it. If no
		' simulation overlaps the domain, it stays infinite.
		Dim smallest_positive_value As Double = Double.PositiveInfinity

		'Preconditions:
		If oSummaryDataSource Is Nothing OrElse (Not oSummaryDataSource.IsValid) Then Return Nothing

		NumSimulations = oSummaryDataSource.NumSimulations
		NumOutputs = oSummaryDataSource.NumOutputs
		'Draw one drawing per simulation.

		For SimNumber = 0 To NumSimulations - 1
			Dim FirstIndex, LastIndex As Integer
			' Each simulation takes NumOutputs + 1 x slots, and the last slot is left empty as a
			' gap. With 3 outputs, simulation 0 spans 1..4 with boxes at 1, 2 and 3, and
			' simulation 1 spans 5..8.
			FirstIndex = SimNumber * (oSummaryDataSource.NumOutputs + 1) + 1
			LastIndex = FirstIndex + oSummaryDataSource.NumOutputs
			' This is an overlap test against the visible domain. With 3 outputs and a domain of
			' 4.5..9, simulation 0 (LastIndex 4) and simulation 2 (FirstIndex 9) are skipped, and
			' only simulation 1 is drawn.
			If LastIndex > p_DomainMin And FirstIndex < p_DomainMax Then
				BoxDrawing = CalculateOneDrawing(SimNumber, FirstIndex)
				' This keeps the lowest positive value across all drawn simulations, for use by a
				' logarithmic range axis.
				smallest_positive_value = Math.Min(smallest_positive_value, BoxDrawing.SmallestPositiveValue)

				Drawings.Add(BoxDrawing)
			End If

		Next SimNumber

		Dim DrawingsExtents As RectangleD = Drawings.DataBounds

		' A log axis cannot include zero or negatives, so its lower bound comes from the smallest
		' positive value. A linear axis uses the full bottom-to-top data bounds of the accumulated
		' drawings.
		If p_RangeLogScale Then
			Return New AxisRequest(smallest_positive_value, DrawingsExtents.Top, False, False)
		Else
			Return New AxisRequest(DrawingsExtents.Bottom, DrawingsExtents.Top, True, True)
		End If
	End Function

	'Calculate one simulation's worth of output.
	Private Function CalculateOneDrawing(ByVal p_SimNumber As Integer, ByVal p_StartingXValue As Integer) As BoxWhiskerDrawing

		Dim oSummaryBoxWhiskerGraph As SummaryBoxWhiskerGraph
		Dim oSummaryDataSource As SummaryDataSource
		Dim oData(,) As SummaryStatistics
		Dim NumOutputs As Integer
		Dim counter As Integer

		oSummaryBoxWhiskerGraph = CType(Graph, SummaryBoxWhiskerGraph)
		oSummaryDataSource = Me.SummaryDataSource

		oData = oSummaryDataSource.Data
		NumOutputs = Me.SummaryDataSource.NumOutputs

		' There is one definition per output. All of them are filled in by the three Select blocks
		' below before the drawing is built.
		Dim TheData(NumOutputs - 1) As BoxWhiskerDefinition

		'First, initialize each BoxWhiskerDefinition element.
		For counter = 0 To NumOutputs - 1
			' Outputs sit in consecutive x slots starting at the group's first index. This matches
			' the layout used by Calculate's overlap test.
			TheData(counter).XPosition = p_StartingXValue + counter
		Next counter

		' The centerline value comes from the graph's statistic: Median maps to the 50th
		' percentile. Any undefined value throws.
		Select Case oSummaryBoxWhiskerGraph.CenterlineStatistic
			Case SummaryCenterlineStatistic.Mean
				For counter = 0 To NumOutputs - 1
					TheData(counter).Center = oData(p_SimNumber, counter).Mean
				Next counter

			Case SummaryCenterlineStatistic.Median
				For counter = 0 To NumOutputs - 1
					TheData(counter).Center = oData(p_SimNumber, counter).P50
				Next counter

			Case SummaryCenterlineStatistic.Mode
				For counter = 0 To NumOutputs - 1
					TheData(counter).Center = oData(p_SimNumber, counter).Mode
				Next counter

			Case Else
				Throw New EnumerationException(oSummaryBoxWhiskerGraph.CenterlineStatistic)

		End Select

		' The box edges and the whisker ends are chosen separately from the same set of percentile
		' ranges. The data array is indexed by simulation first, then output.
		Select Case oSummaryBoxWhiskerGraph.BoxRange
			Case SummaryPercentileRange.P25P75
				For counter = 0 To NumOutputs - 1
					TheData(counter).BoxBottom = oData(p_SimNumber, counter).P25
					TheData(counter).BoxTop = oData(p_SimNumber, counter).P75
				Next counter

			Case SummaryPercentileRange.P10P90
				For counter = 0 To NumOutputs - 1
					TheData(counter).BoxBottom = oData(p_SimNumber, counter).P10
					TheData(counter).BoxTop = oData(p_SimNumber, counter).P90
				Next counter

			Case SummaryPercentileRange.P5P95
				For counter = 0 To NumOutputs - 1
					TheData(counter).BoxBottom = oData(p_SimNumber, counter).P5
					TheData(counter).BoxTop = oData(p_SimNumber, counter).P95
				Next counter

			Case SummaryPercentileRange.P1P99
				For counter = 0 To NumOutputs - 1
					TheData(counter).BoxBottom = oData(p_SimNumber, counter).P1
					TheData(counter).BoxTop = oData(p_SimNumber, counter).P99
				Next counter

			Case SummaryPercentileRange.MinMax
				For counter = 0 To NumOutputs - 1
					TheData(counter).BoxBottom = oData(p_SimNumber, counter).Minimum
					TheData(counter).BoxTop = oData(p_SimNumber, counter).Maximum
				Next counter

			Case Else
				Throw New EnumerationException(oSummaryBoxWhiskerGraph.BoxRange)

		End Select

		Select Case oSummaryBoxWhiskerGraph.WhiskerRange
			Case SummaryPercentileRange.P25P75
				For counter = 0 To NumOutputs - 1
					TheData(counter).WhiskerBottom = oData(p_SimNumber, counter).P25
					TheData(counter).WhiskerTop = oData(p_SimNumber, counter).P75
				Next counter
			Case SummaryPercentileRange.P10P90
				For counter = 0 To NumOutputs - 1
					TheData(counter).WhiskerBottom = oData(p_SimNumber, counter).P10
					TheData(counter).WhiskerTop = oData(p_SimNumber, counter).P90
				Next counter
			Case SummaryPercentileRange.P5P95
				For counter = 0 To NumOutputs - 1
					TheData(counter).WhiskerBottom = oData(p_SimNumber, counter).P5
					TheData(counter).WhiskerTop = oData(p_SimNumber, counter).P95
				Next counter
			Case SummaryPercentileRange.P1P99
				For counter = 0 To NumOutputs - 1
					TheData(counter).WhiskerBottom = oData(p_SimNumber, counter).P1
					TheData(counter).WhiskerTop = oData(p_SimNumber, counter).P99
				Next counter
			Case SummaryPercentileRange.MinMax
				For counter = 0 To NumOutputs - 1
					TheData(counter).WhiskerBottom = oData(p_SimNumber, counter).Minimum
					TheData(counter).WhiskerTop = oData(p_SimNumber, counter).Maximum
				Next counter
			Case Else
				Throw New EnumerationException(oSummaryBoxWhiskerGraph.WhiskerRange)
		End Select

		' The finished array becomes one drawing, which the caller adds to the curve's drawing
		' list.
		Return New BoxWhiskerDrawing(TheData)
	End Function

#End Region
End Class
