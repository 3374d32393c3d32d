' Marks each curve at its mean minus and plus N standard deviations, with N in the range (0, 10].
' Precalculate gathers the finite marker values to request an X-axis range, skipping values that
' are 0 or less on a log scale. ConstructDisplayItems creates one marker per finite value, either
' on the curve or on the axis. Both methods stop after the maximum number of valid curves. Edits
' can be staged in a dialog buffer until they are applied. Every change goes through
' ChangeParameter, which validates N and rebuilds the two offset statistic definitions.
Imports Galvator.DT.Core

''' <summary>
''' A gap between two standard deviation lines along a mean
''' </summary>
Friend Class DistributionMeanDeltaMarkerDefinition
	Inherits DistributionMarkerDefinition

#Region " Class Data "

	Private m_NumStdDeviations As Double
	Private m_DefaultNumStdDeviations As Double
	''' <summary>
	''' Holds a pending value during dialog editing until ApplyDialogParameterizationBuffer commits
	''' it.
	''' </summary>
	Private m_DialogBuffer_NumStdDeviations As Double

	Private m_LeftStatisticDefinition As DistributionMeanOffsetStatistic
	Private m_RightStatisticDefinition As DistributionMeanOffsetStatistic

#End Region

#Region " Constructor "

	Friend Sub New(ByVal p_Graph As Graph, _
				   ByVal p_InternalName As String, _
				   ByVal p_EnabledByDefault As Boolean, _
				   ByVal p_DefaultNumStdDeviations As Double)
		MyBase.New(p_Graph, p_InternalName, p_EnabledByDefault)

		m_DefaultNumStdDeviations = p_DefaultNumStdDeviations
		' Going through ChangeParameter means a default outside (0, 10] throws here.
		ChangeParameter(p_DefaultNumStdDeviations)
	End Sub

#End Region

#Region " Properties "

	Public Overrides ReadOnly Property DialogDisplayText() As String
		Get
			' Shows the buffered value, so the dialog reflects a pending edit.
			Return Graph.GetString("Marker_MeanDelta_DialogDisplayText", m_DialogBuffer_NumStdDeviations)
		End Get
	End Property

#End Region

#Region " Internal Functions "

	Friend Overrides Function Precalculate(ByVal p_MaximumNumMarkedCurves As Integer, _
										   ByVal p_DomainLogScale As Boolean) As Graphing.AxisRequest
		Dim numPrecalculatedCurves As Integer = 0

		Dim minimumMarkerValue As Double = Double.PositiveInfinity
		Dim maximumMarkerValue As Double = Double.NegativeInfinity

		Dim markerValue As Double

		For Each theCurve As GraphCurve In Graph.Curves
			' Curves without a valid source are skipped and do not count toward the maximum.
			If theCurve.DataSource Is Nothing OrElse Not theCurve.DataSource.IsValid Then Continue For

			numPrecalculatedCurves += 1

			'handle left offset statistic
			markerValue = theCurve.DataSource.GetStatistic(m_LeftStatisticDefinition).Value

			' Drops non-finite values, and on a log-scale domain also drops values that are 0 or
			' less.
			If DoubleUtil.IsFinite(markerValue) And Not (p_DomainLogScale And markerValue <= 0) Then
				minimumMarkerValue = Math.Min(minimumMarkerValue, markerValue)
				maximumMarkerValue = Math.Max(maximumMarkerValue, markerValue)
			End If

			'handle right offset statistic
			markerValue = theCurve.DataSource.GetStatistic(m_RightStatisticDefinition).Value

			If DoubleUtil.IsFinite(markerValue) And Not (p_DomainLogScale And markerValue <= 0) Then
				minimumMarkerValue = Math.Min(minimumMarkerValue, markerValue)
				maximumMarkerValue = Math.Max(maximumMarkerValue, markerValue)
			End If

			' The counter is at least 1 here, so a maximum of 0 or less never matches and every
			' valid curve is processed.
			If numPrecalculatedCurves = p_MaximumNumMarkedCurves Then Exit For
		Next

		' When no value qualifies, minimum stays +Infinity and maximum -Infinity, so no axis
		' request is made.
		If maximumMarkerValue < minimumMarkerValue Then Return Nothing

		Return New AxisRequest(minimumMarkerValue, maximumMarkerValue, True, True)
	End Function

	Friend Overrides Sub ConstructDisplayItems(ByVal p_DisplayItems As System.Collections.Generic.List(Of MarkerDisplayItem), _
											   ByVal p_MaximumNumMarkedCurves As Integer, _
											   ByVal p_TextOrientation As Layout.TextOrientation, _
											   ByVal p_OnCurve As Boolean)
		Dim numPrecalculatedCurves As Integer = 0
		Dim curveStatistic As Statistic

		For Each theCurve As GraphCurve In Graph.Curves
			If theCurve.DataSource Is Nothing OrElse Not theCurve.DataSource.IsValid Then Continue For

			numPrecalculatedCurves += 1

			' Left then right for each curve. Unlike Precalculate, non-positive values are not
			' filtered here.
			For Each offsetStatistic As DistributionMeanOffsetStatistic In {m_LeftStatisticDefinition, m_RightStatisticDefinition}
				curveStatistic = theCurve.DataSource.GetStatistic(offsetStatistic)
				If Not DoubleUtil.IsFinite(curveStatistic.Value) Then Continue For

				If p_OnCurve Then
					' On-curve markers are anchored at a Y value computed from the curve.
					' Otherwise an X-axis marker is created.
					Dim markerYValue As Double = CalculateYAnchor(theCurve, curveStatistic.Value)
					p_DisplayItems.Add(New XYAxisMarkerDisplayItem(Graph, theCurve, curveStatistic.Value, markerYValue, curveStatistic.EquationText(Graph), p_TextOrientation))
				Else
					p_DisplayItems.Add(New XAxisMarkerDisplayItem(Graph, theCurve, curveStatistic.Value, curveStatistic.EquationText(Graph), p_TextOrientation))
				End If
			Next

			If numPrecalculatedCurves = p_MaximumNumMarkedCurves Then Exit For
		Next
	End Sub

	Public Overrides ReadOnly Property Parameterized() As Boolean
		Get
			Return True
		End Get
	End Property

	Public Overrides Sub Redefine(ByVal p_Value As Double, ByVal p_Text As String)
		If p_Value <= 0 Or p_Value > 10 Then Throw New ArgumentOutOfRangeException("Value")

		ChangeParameter(p_Value)
	End Sub

	Friend Overrides Property ParameterDefinitionString() As String
		Get
			Return StringUtil.DoubleToInvariantText(m_NumStdDeviations)
		End Get
		Set(ByVal value As String)
			' Parses invariant-culture text. Values outside the range throw from ChangeParameter.
			ChangeParameter(StringUtil.InvariantTextToDouble(value))
		End Set
	End Property

	Friend Overrides Function RedefineParametersInteractively(ByVal p_UsingDialogBuffer As Boolean, _
															  ByVal p_Form As System.Windows.Forms.Form) As Boolean
		Dim responseString As String

		If p_UsingDialogBuffer Then
			responseString = CStr(m_DialogBuffer_NumStdDeviations)
		Else
			responseString = CStr(m_NumStdDeviations)
		End If

		' Prompts again until the input is valid. Blank input, after trimming, cancels and returns
		' False. Entering 12 reopens the prompt showing 12.
		Do
			responseString = Trim(Graph.WinFormsProductContext.DisplayFormInputBox(p_Form, _
																				   Graph.GetString("Marker_MeanDelta_RedefinitionPrompt"), _
																				   responseString, _
																				   Graph.GetString("Marker_MeanDelta_RedefinitionCaption")))

			If responseString = "" Then Return False

			If IsNumeric(responseString) Then
				' IsNumeric and CDbl use the current culture, unlike ParameterDefinitionString.
				Dim requestedValue = CDbl(responseString)

				If requestedValue > 0 And requestedValue <= 10 Then
					If p_UsingDialogBuffer Then
						m_DialogBuffer_NumStdDeviations = requestedValue
					Else
						If Not p_UsingDialogBuffer Then ChangeParameter(requestedValue)
					End If

					Return True
				End If
			End If
		Loop
	End Function

	Friend Overrides Sub ResetDialogParameterizationBuffer()
		m_DialogBuffer_NumStdDeviations = m_NumStdDeviations
	End Sub

	Friend Overrides Sub ApplyDialogParameterizationBuffer()
		ChangeParameter(m_DialogBuffer_NumStdDeviations)
	End Sub

	Friend Overrides Sub RevertToDefaultParameterization()
		ChangeParameter(m_DefaultNumStdDeviations)
	End Sub

	Friend Overrides ReadOnly Property UsingDefaultParameterization() As Boolean
		Get
			' Exact equality of doubles.
			Return m_NumStdDeviations = m_DefaultNumStdDeviations
		End Get
	End Property

#End Region

#Region " Private Functions "

	Private Sub ChangeParameter(ByVal p_NumStdDeviations As Double)
		If p_NumStdDeviations <= 0.0F Or p_NumStdDeviations > 10 Then Throw New ArgumentOutOfRangeException("NumStdDeviations")

		m_NumStdDeviations = p_NumStdDeviations

		' For N=2, the definitions are built with offsets -2 and +2.
		m_LeftStatisticDefinition = New DistributionMeanOffsetStatistic(-m_NumStdDeviations)
		m_RightStatisticDefinition = New DistributionMeanOffsetStatistic(m_NumStdDeviations)
	End Sub

#End Region

End Class
