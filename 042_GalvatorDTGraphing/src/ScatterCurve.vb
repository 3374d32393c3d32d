Imports System.Runtime.InteropServices

''' <summary>
'''    Represents a scatter graph of data representing the relationship between sampling
'''    elements of two data sources.
''' </summary>
''' <remarks>
'''    This class represents a scatter data set and the characteristics for drawing 
'''    x and y pairs as points on a two-dimensional graph.  To obtain an instance of
'''    this class, use the <see cref="CurveCollection.Add(ScatterDataSource)">CurveCollection.Add(ScatterDataSource)</see> method.
''' </remarks>
''' <seealso cref="SimResultCurve"/>
Public Class ScatterCurve
	Inherits GraphCurve

	' Members that describe the curve:
	' - The data source used to create it


	Friend Sub New( _
			   ByVal p_CurveCollection As CurveCollection, _
			   ByVal p_AutomaticFormattingIndex As Byte, _
			   ByVal p_DataSource As ScatterDataSource, _
			   ByVal p_Classification As CurveClassification, _
                  ByVal gr As GraphReader)

		' The base constructor runs first. p_DataSource may be Nothing, which leaves the curve
		' without data.
		MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)

		m_DataSource = p_DataSource
	End Sub

	''' <inheritdoc />
	Public Overrides ReadOnly Property CurveType() As CurveType
		Get
			Return CurveType.ScatterCurve
		End Get
	End Property

	''' <summary>
	'''    <para>
	'''       Gets the data source used to calculate this curve.
	'''    </para>
	'''    <para>
	'''       To change the curve to a new data source of the same type, use
	'''       the <see cref="ChangeDataSource"/> method.
	'''    </para>
	''' </summary>
	''' <value>
	'''    The data source used to calculate this curve.
	''' </value>
	Public Overrides ReadOnly Property DataSource() As DataSource
		Get
			Return m_DataSource
		End Get
	End Property

	''' <inheritdoc />
	Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, ByVal Optional p_NewDescription As String = Nothing)

		' Nothing is accepted and clears the source, while any non-scatter source is rejected
		' before any state changes.
		If (p_DataSource IsNot Nothing) AndAlso (Not TypeOf p_DataSource Is ScatterDataSource) Then
			Throw New ArgumentException("DataSource")
		End If


           Dim newDirtyState As InfoPanelDirtyState
           ' The dirty state is the same as in SimResultCurve: only a change between having and
           ' not having a source alters the InfoPanel tree.
           If (p_DataSource Is Nothing) = (Not m_DataSource Is Nothing) Then
               ' When setting an empty DataSource to a non-empty one (or vice versa),
               ' the <Curves> collection doesn't change, but any InfoPanel bound to a
               ' curve in this collection needs to refresh its tree display.
               newDirtyState = InfoPanelDirtyState.CurveCollectionChange
           Else
               newDirtyState = InfoPanelDirtyState.InteriorDataChange
           End If


           m_DataSource = CType(p_DataSource, ScatterDataSource)
           If (p_NewDescription IsNot Nothing) Then
               Me.Description = p_NewDescription
           End If

           Graph.AddDirt(DirtyState.Calculation, newDirtyState)
       End Sub

	''' <summary>
	''' These four properties cast Graph to ScatterGraph, so this curve must belong to a
	''' ScatterGraph; otherwise the cast throws.
	''' </summary>
	Private ReadOnly Property EllipseDisplayMode() As ConfidenceEllipseDisplayMode
		Get
			Return CType(Graph, ScatterGraph).ConfidenceEllipseDisplayMode
		End Get
	End Property
	Private ReadOnly Property EllipseConfidenceLevel() As Double
		Get
			Return CType(Graph, ScatterGraph).ConfidenceLevel
		End Get
	End Property
	Private ReadOnly Property StandardizeXValues() As Boolean
		Get
			Return CType(Graph, ScatterGraph).StandardizeXValues
		End Get
	End Property
	Private ReadOnly Property StandardizeYValues() As Boolean
		Get
			Return CType(Graph, ScatterGraph).StandardizeYValues
		End Get
	End Property

	''' <inheritdoc />
	Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean

		' Scatter data can only be drawn as points.
		Return (whichStyle = DrawingStyle.Points)
	End Function

	''' <inheritdoc />
	Friend Overrides Function Precalculate(ByVal p_DomainLogScale As Boolean) As AxisRequest

		Dim firstPassAxisRangeRequest As AxisRequest = Nothing
		Dim ellipseDrawing As EllipseDrawing = Nothing
		' Without valid data, this curve contributes no axis request.
		If (m_DataSource Is Nothing) OrElse (Not m_DataSource.IsValid()) Then
			Return Nothing
		End If

		' Perform the ellipse calculations:
		If (Me.EllipseDisplayMode <> ConfidenceEllipseDisplayMode.Off) Then

			' The ellipse drawing is added here, in the first pass, and the point drawing is
			' added later in Calculate. The ellipse's horizontal bounds feed the first-pass
			' request.
			ellipseDrawing = CreateConfidenceEllipseDrawing()

			If (ellipseDrawing IsNot Nothing) Then
				Me.Drawings.Add(ellipseDrawing)
				firstPassAxisRangeRequest = New AxisRequest( _
								  ellipseDrawing.DataBounds.Left, _
								  ellipseDrawing.DataBounds.Right, _
								  False, _
								  False)
			End If
		End If

           ' Contribute the horizontal data range to the Axis:
           If (Me.EllipseDisplayMode <> ConfidenceEllipseDisplayMode.EllipseOnly) Then

               Dim tmp As AxisRequest
               ' A log-scale X axis cannot show zero or negative values, so the smallest positive
               ' X is used. Unlike XMinimum, it takes no standardize flag.
               If (p_DomainLogScale) Then
				tmp = New AxisRequest(m_DataSource.XMinimumPositiveValue, _
									m_DataSource.XMaximum(Me.StandardizeXValues), _
									False, _
									False)
               Else
				tmp = New AxisRequest(m_DataSource.XMinimum(Me.StandardizeXValues), _
									m_DataSource.XMaximum(Me.StandardizeXValues), _
									False, _
									False)
               End If

               firstPassAxisRangeRequest = AxisRequest.Merge(firstPassAxisRangeRequest, tmp)
           End If

           Return firstPassAxisRangeRequest
       End Function

	''' <inheritdoc />
	Friend Overrides Function Calculate(ByVal p_DomainMin As Double, _
								 ByVal p_DomainMax As Double, _
								 ByVal p_DomainLogScale As Boolean, _
								 ByVal p_RangeLogScale As Boolean) As AxisRequest

		If (m_DataSource Is Nothing) OrElse (Not m_DataSource.IsValid()) Then
			Return Nothing
		End If

		' Handle multiple ScatterGraph.ConfidenceEllipseDisplayMode settings:
		If (Me.EllipseDisplayMode <> ConfidenceEllipseDisplayMode.EllipseOnly) Then
			' Points are drawn in every mode except EllipseOnly.
			Me.Drawings.Add( _
				   New ScatterDrawing( _
						  m_DataSource, _
						  Me.StandardizeXValues, _
						  Me.StandardizeYValues))
		End If

		' Request the vertical range covered by all drawings:
		Dim finalBounds As RectangleD = Me.Drawings.DataBounds

		' The vertical bounds cover every drawing added so far, including the ellipse from
		' Precalculate. On a log scale, the lower bound is the data's smallest positive Y
		' instead.
		If Not p_RangeLogScale Then
			Return New AxisRequest(finalBounds.Bottom, _
							   finalBounds.Top, _
							   False, _
							   False)
		Else
			Return New AxisRequest(m_DataSource.YMinimumPositiveValue, _
							   finalBounds.Top, _
							   False, _
							   False)
		End If
	End Function

	''' <summary>
	'''    Creates the confidence ellipse drawing for the data of this curve.
	''' </summary>
	Private Function CreateConfidenceEllipseDrawing() As EllipseDrawing
		If (Me.m_DataSource Is Nothing) Then
			Return Nothing
		End If

		Dim xMean As Double
		Dim yMean As Double
		Dim xStdDev As Double
		Dim yStdDev As Double
		Dim r As Double
		Dim sampleSize As Double


		' Determine which sets of numbers to use, based on whether the
		' values are standardized:
           If (Me.StandardizeXValues) Then
               ' Standardized values have mean 0 and standard deviation 1 by definition.
               xMean = 0
               xStdDev = 1
           Else
			xMean = m_DataSource.XMean
			xStdDev = m_DataSource.XStdDeviation
		End If
		If (Me.StandardizeYValues) Then
			yMean = 0
			yStdDev = 1
		Else
			yMean = m_DataSource.YMean
			yStdDev = m_DataSource.YStdDeviation
		End If

           r = m_DataSource.PearsonCorrelationCoefficient
		sampleSize = m_DataSource.NumValidDataPoints

		' Data without any spread has no confidence ellipse, so check for this
           If (xStdDev = 0) Or (yStdDev = 0) Then
               Return Nothing
           End If

           ' A correlation coefficient of 1 or -1 has no sensible confidence ellipse
           If (Math.Abs(r) >= 1) Then
               Return Nothing
           End If

		' Any error while building the F distribution leaves the curve without an ellipse, and
		' error handling is restored right afterward.
		On Error Resume Next
           Dim distSource As DistributionDataSource = New DistributionDataSource( _
                                                          "RiskF(2," & CStr(sampleSize - 2) & ")")    ' Get the F distribution with (2, n-2) degrees of freedom
		If (Err.Number <> 0) Then
			distSource = Nothing
		End If
		On Error GoTo 0
		If (distSource Is Nothing) Then
			Return Nothing
		End If

		' We just use the percentile function of the F distribution to get values for our 
		' elliptical matrix quadratic calculations
		Dim quadConst As Double
		' quadConst is the F(2, n-2) quantile at the graph's confidence level.
		quadConst = distSource.PtoX(Me.EllipseConfidenceLevel)
		' The distribution is only needed for this one value, so it is released immediately.
		distSource.Dispose()

		Dim A As Double
		Dim B As Double
		Dim C As Double
		' For n = 12, r = 0 and σx = σy = 1, this gives A = 2 · (13 · 11)/(12 · 10) · F ≈ 2.38
		' · F.
		A = (1 - (r ^ 2)) * (xStdDev ^ 2) * (yStdDev ^ 2) _
			 * 2 * (((sampleSize + 1) * (sampleSize - 1)) / (sampleSize * (sampleSize - 2))) _
			 * quadConst
		' B, C and the last argument are the inverse covariance terms σy², -2rσxσy and σx²,
		' each divided by A.
		B = (yStdDev ^ 2) / A
		C = (-2 * r * xStdDev * yStdDev) / A
		Return New EllipseDrawing(New PointD(xMean, yMean), B, C, xStdDev ^ 2 / A)
	End Function

	Private m_DataSource As ScatterDataSource

End Class
