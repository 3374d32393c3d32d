' Represents one curve on a scatter graph, built from a ScatterDataSource and drawn as points,
' optionally with a confidence ellipse. Axis sizing runs in two steps. Precalculate builds the
' ellipse, adds it to Drawings and reports the X extent that the ellipse and the points need.
' Calculate then adds the point drawing and reports the Y extent from the bounds of everything
' held in Drawings. Display options (ellipse mode, confidence level, standardization) are read
' from the owning ScatterGraph at each call. Replacing the data source marks the graph dirty,
' which triggers recalculation and a refresh of the statistics panel.
Option Strict On
Option Explicit On

Imports Galvator.DecisionTools.Core

Public Class ScatterCurve
    Inherits GraphCurve

#Region "              Instantiation"

    ' Note that ScatterGraph curves can not be created directly by client code - 
    ' clients can only create curves from ScatterDataSources.

    Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_DataSource As ScatterDataSource, ByVal p_Classification As CurveClassification, ByVal gr As GraphReader)

        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, p_Classification, gr)

        m_DataSource = p_DataSource

    End Sub

#End Region

#Region "              Implementation of GraphCurve interface"

    Public Overrides ReadOnly Property CurveType() As CurveType
        Get
            CurveType = Galvator.DecisionTools.Graphing.CurveType.ScatterCurve
        End Get
    End Property

    Private m_DataSource As ScatterDataSource 'May be nothing, for a placeholder curve.

    Public Overrides ReadOnly Property DataSource() As DataSource
        Get
            Return m_DataSource
        End Get
    End Property

    Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = "")

        If p_DataSource IsNot Nothing Then
            ' A Nothing source is accepted and turns the curve into a placeholder, while any other
            ' non-scatter type is rejected before any state changes.
            If Not TypeOf (p_DataSource) Is ScatterDataSource Then Throw New ArgumentException("DataSource")
        End If

        ' Note that the next section uses the fact that both 'Nothing Is Nothing' and (5 = 5).
        Dim panelDirt As InfoPanelDirtyState
        ' Xor is True only when exactly one of the old and new sources is Nothing, so the curve
        ' gains or loses data. The statistics panel lists only curves with a data source, so its
        ' columns must be rebuilt. Replacing one real source with another, or Nothing with
        ' Nothing, only refreshes the cell values.
        If (p_DataSource Is Nothing) Xor (m_DataSource Is Nothing) Then
            panelDirt = InfoPanelDirtyState.CurveCollectionChange
        Else
            panelDirt = InfoPanelDirtyState.InteriorDataChange
        End If

        ' DirectCast passes Nothing through unchanged, so the placeholder case needs no separate
        ' branch.
        m_DataSource = DirectCast(p_DataSource, ScatterDataSource)
        ' An empty description argument keeps the current description.
        If p_NewDescription <> "" Then Description = p_NewDescription
        Me.Graph.AddDirt(DirtyState.Calculation, panelDirt)

    End Sub

    Private ReadOnly Property EllipseDisplayMode() As ConfidenceEllipseDisplayMode
        Get
            ' CType throws InvalidCastException if the owning graph is not a ScatterGraph, so
            ' these four accessors assume the curve sits in a scatter graph.
            Return CType(Me.Graph, ScatterGraph).ConfidenceEllipseDisplayMode
        End Get
    End Property

    Private ReadOnly Property EllipseConfidenceLevel() As Double
        Get
            Return CType(Me.Graph, ScatterGraph).ConfidenceLevel
        End Get
    End Property

    Private ReadOnly Property StandardizeXValues() As Boolean
        Get
            Return CType(Me.Graph, ScatterGraph).StandardizeXValues
        End Get
    End Property

    Private ReadOnly Property StandardizeYValues() As Boolean
        Get
            Return CType(Me.Graph, ScatterGraph).StandardizeYValues
        End Get
    End Property

    Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean
        ' Only the Points style is supported, so a request for any other style gets False.
        Return (whichStyle = DrawingStyle.Points)
    End Function


    Friend Overrides Function Precalculate(ByVal p_DomainLogScale As Boolean) As AxisRequest

        Dim DomainAxisRequest As AxisRequest = Nothing
        Dim ConfidenceEllipse As EllipseDrawing = Nothing 'null reference warning is invalid. (Logic prevents run-time error.)

        ' A placeholder or invalid source returns no axis request, so this curve adds nothing to
        ' the domain.
        If m_DataSource Is Nothing Then Return Nothing
        If Not m_DataSource.IsValid Then Return Nothing

        ' 1st: Create the ellipse for use in min / max calcs.
        If Not Me.EllipseDisplayMode = ConfidenceEllipseDisplayMode.Off Then
            ' The ellipse comes back Nothing when the statistics are degenerate. The domain then
            ' comes only from the points, or is Nothing in EllipseOnly mode.
            ConfidenceEllipse = CreateConfidenceEllipseDrawing()
            If Not ConfidenceEllipse Is Nothing Then
                Drawings.Add(ConfidenceEllipse)
                With ConfidenceEllipse.DataBounds 'will always return a valid rectangle.
                    ' The ellipse's horizontal span becomes the first domain request, so a wide
                    ' ellipse stretches the X axis beyond the data.
                    DomainAxisRequest = New AxisRequest(.Left, ConfidenceEllipse.DataBounds.Right, False, False)
                End With
            End If
        End If

        ' 2nd: Add in requirements from the points (only if required).
        If Me.EllipseDisplayMode <> ConfidenceEllipseDisplayMode.EllipseOnly Then
            Dim currDomainAxisRequest As AxisRequest
            ' A log axis cannot show zero or negative values, so the lower bound is the smallest
            ' positive raw X. That value is NaN when no X is positive.
            If p_DomainLogScale Then
                currDomainAxisRequest = New AxisRequest(m_DataSource.XMinimumPositiveValue, m_DataSource.XMaximum(Me.StandardizeXValues), False, False)
            Else
                currDomainAxisRequest = New AxisRequest(m_DataSource.XMinimum(Me.StandardizeXValues), m_DataSource.XMaximum(Me.StandardizeXValues), False, False)
            End If
            ' Merges the point extent with the ellipse extent. The first argument is Nothing when
            ' no ellipse was made.
            DomainAxisRequest = AxisRequest.Merge(DomainAxisRequest, currDomainAxisRequest)
        End If

        Return DomainAxisRequest

    End Function

    Friend Overrides Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest

        If m_DataSource Is Nothing Then Return Nothing
        If Not m_DataSource.IsValid Then Return Nothing

        ' Points are drawn in every mode except EllipseOnly.
        If Me.EllipseDisplayMode <> ConfidenceEllipseDisplayMode.EllipseOnly Then
            Drawings.Add(New ScatterDrawing(m_DataSource, Me.StandardizeXValues, Me.StandardizeYValues))
        End If
        ' The range is taken from the bounds of the drawings held so far, so an ellipse added in
        ' Precalculate also stretches the Y axis.
        With Drawings.DataBounds 'Will always return a valid rectangle.
            If p_RangeLogScale Then
                ' On a log range only the upper bound comes from the drawings. The lower bound is
                ' the smallest positive raw Y.
                Calculate = New AxisRequest(m_DataSource.YMinimumPositiveValue, .Top, False, False)
            Else
                Calculate = New AxisRequest(.Bottom, .Top, False, False)
            End If
        End With

    End Function

    ''' <summary>
    ''' Builds the confidence ellipse around the mean from the means, deviations, correlation and
    ''' count of valid points. It returns Nothing when the statistics cannot define an ellipse or
    ''' the distribution cannot be built.
    ''' </summary>
    Private Function CreateConfidenceEllipseDrawing() As EllipseDrawing

        'Should not be called if there is no ellipse to draw.

        Dim currDataSource As ScatterDataSource = m_DataSource
        Dim xMean As Double
        Dim yMean As Double
        Dim xStdDev As Double
        Dim yStdDev As Double
        ' Standardized points are z-scores, so the ellipse is centred at 0 with unit spread.
        ' Correlation does not change under standardizing, so rho is used either way.
        If Me.StandardizeXValues Then
            xMean = 0
            xStdDev = 1
        Else
            xMean = m_DataSource.XMean
            xStdDev = m_DataSource.XStdDeviation
        End If
        If Me.StandardizeYValues Then
            yMean = 0
            yStdDev = 1
        Else
            yMean = m_DataSource.YMean
            yStdDev = m_DataSource.YStdDeviation
        End If
        Dim rho As Double = m_DataSource.PearsonCorrelationCoefficient
        Dim validPoints As Double = m_DataSource.NumValidDataPoints
        currDataSource = Nothing

        'Fail to graph if the statistics are not meaningful.
        If xStdDev = 0 Or yStdDev = 0 Then Return Nothing
        ' With |rho| = 1 the factor 1 - rho^2 becomes zero, so alphaInverse would be zero and
        ' every coefficient below would divide by zero.
        If Math.Abs(rho) >= 1 Then Return Nothing

        Dim fStatistic As DistributionDataSource
        On Error Resume Next
        ' The definition string names an F distribution with 2 and n-2 degrees of freedom, where n
        ' is the number of valid points.
        fStatistic = New DistributionDataSource(String.Concat("RiskF(2,", CStr(validPoints - 2), ")"))  'this should never receive 2 or less, since the early exit prevents 1 or 0 points.
        ' Any failure while building the distribution is trapped here and leads to no ellipse
        ' instead of an exception.
        If Err.Number <> 0 Then
            fStatistic = Nothing
        End If
        On Error GoTo 0

        ' Behavior to handle fatal errors.
        If fStatistic Is Nothing Then Return Nothing

        'Else we can perform calculations.
        Dim fValue As Double = fStatistic.PtoX(Me.EllipseConfidenceLevel)

        'We are finished with the statistic.
        fStatistic.Dispose()

        ' alphaInverse = (1 - rho²)·σx²·σy² · 2 · (n+1)(n-1)/(n(n-2)) · F. The first three factors
        ' are the determinant of the covariance matrix. For n = 12 the sample-size factor is
        ' 13·11/(12·10) ≈ 1.19, and it shrinks toward 1 as n grows.
        Dim alphaInverse As Double = (1 - rho ^ 2) * xStdDev ^ 2 * yStdDev ^ 2 * 2 * ((validPoints + 1) * (validPoints - 1) / (validPoints * (validPoints - 2))) * fValue
        ' Dividing the inverse-covariance entries σy², -2ρσxσy and σx² by alphaInverse gives the
        ' coefficients of the ellipse's quadratic form about the mean.
        Dim axParameter As Double = yStdDev ^ 2 / alphaInverse
        Dim bxyParameter As Double = -2 * rho * xStdDev * yStdDev / alphaInverse
        Dim ayParameter As Double = xStdDev ^ 2 / alphaInverse

        Dim currEllipseCenter As New PointD(xMean, yMean)
        Return New EllipseDrawing(currEllipseCenter, axParameter, bxyParameter, ayParameter)

    End Function


#End Region

End Class
