Option Explicit On
Option Strict On

''' <summary>
''' Natural cubic spline through a fixed set of points. The constructor solves the second
''' derivatives once; each Interpolate call is a bisection plus one cubic evaluation.
''' </summary>
Friend Class CubicSpline

#Region " Private Classes "

    Private Structure SplinePoint
        Public X As Double
        Public Y As Double
        Public Y2 As Double
    End Structure

#End Region

#Region " Fields "

    Private m_Points() As SplinePoint

#End Region

#Region " Construction "

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="p_DataValues">An <c>Array</c> of <see cref="PointD"/> objects 
    ''' defining a function, f(x).  The array size must be at least 3 elements
    ''' large, and thus define at least three data points.  The <c>X</c> member of all
    ''' elements must be strictly increasing in order.</param>
    Friend Sub New(ByVal p_DataValues() As PointD)
        ' Sanity checks
        If p_DataValues Is Nothing Then
            Throw New ArgumentNullException("DataValues")
        End If

        Dim n As Integer = p_DataValues.Length

        ' Three points is the minimum that leaves an interior second derivative to solve.
        ' Strictly increasing X keeps every divisor below non-zero.
        If n < 3 Then
            Throw New ArgumentException("DataValues array must contain at least three data points")
        End If

        Dim i As Integer
        For i = 1 To n - 1
            If p_DataValues(i).X <= p_DataValues(i - 1).X Then
                Throw New ArgumentException("DataValues must have strictly increasing X-Values.")
            End If
        Next

        ReDim m_Points(n - 1)

        ' Populate the points array with information for each point.
        For i = 0 To n - 1
            m_Points(i).X = p_DataValues(i).X
            m_Points(i).Y = p_DataValues(i).Y
        Next

        ' Second derivative at endpoints...

        ' Set 2nd derivative at endpoints to 0 (a 'natural' boundary condition)
        m_Points(0).Y2 = 0
        m_Points(n - 1).Y2 = 0

        ' Array for decomposition...

        Dim temp(n - 1) As Double

        ' Decomposition and forward substitution loop...

        Dim sig, p As Double

        ' Decomposition loop of tridiagonal algorithm.  Arrays are used to store
        ' the decomposed information
        For i = 1 To n - 2
            ' Forward pass of the tridiagonal solve. Y2 temporarily holds the elimination
            ' factor and temp the adjusted right-hand side; temp(0) stays 0 because of the
            ' natural boundary.
            sig = (m_Points(i).X - m_Points(i - 1).X) / (m_Points(i + 1).X - m_Points(i - 1).X)
            p = sig * m_Points(i - 1).Y2 + 2
            m_Points(i).Y2 = (sig - 1) / p
            temp(i) = (m_Points(i + 1).Y - m_Points(i).Y) / _
                        (m_Points(i + 1).X - m_Points(i).X) _
                        - (m_Points(i).Y - m_Points(i - 1).Y) / _
                        (m_Points(i).X - m_Points(i - 1).X)

            temp(i) = (6 * temp(i) / (m_Points(i + 1).X - m_Points(i - 1).X) - sig * temp(i - 1)) / p
        Next

        ' Backsubstitution loop of tridiagonal algorithm.
        ' Use stored arrays of decomposed information to
        ' determine the second derivatives.
        For i = n - 2 To 1 Step -1
            ' Back substitution replaces each factor with the actual second derivative,
            ' working down from the zero at the last point. For points (0,0), (1,1), (2,0)
            ' this gives Y2 = -3 at the middle point.
            m_Points(i).Y2 = m_Points(i).Y2 * m_Points(i + 1).Y2 + temp(i)
        Next
    End Sub

#End Region

#Region " Public Interface "

    ''' -------------------------------------------------------------------------
    ''' <summary>
    ''' Performs a cubic spline interpolation of a given x-value.  The the sampled
    ''' curve is defined by a discrete set of x-values.  The x-values defined by
    ''' the constructor must be strictly increasing in value.
    ''' </summary>
    ''' <param name="p_XValue">The x-value at which to interpolate.</param>
    ''' <returns>The interpolated y-value at the given x-value.</returns>
    Friend Function Interpolate(ByVal p_XValue As Double) As Double
        Dim b As Integer
        Dim klo As Integer = 0
        Dim khi As Integer = m_Points.Length - 1
        Dim ptA, ptB As SplinePoint

        ' Special cases...

        ' If X is less than the lowest available X-value, use the first Y value.
        ' Conversely if it is greater than the highest available X-value, use
        ' the last Y value.
        If p_XValue <= m_Points(0).X Then
            ' Outside the data range the nearest end value is returned; the spline never
            ' extrapolates.
            Return m_Points(0).Y

        ElseIf p_XValue >= m_Points(m_Points.Length - 1).X Then
            Return m_Points(m_Points.Length - 1).Y
        End If

        ' Find which elements p_XValue lies between by bisection...
        Do While khi - klo > 1
            ' klo and khi always bracket p_XValue; the span halves until they are adjacent.
            b = (khi + klo) \ 2

            If m_Points(b).X > p_XValue Then
                khi = b
            Else
                klo = b
            End If
        Loop

        ' klo and khi now bracket p_XValue

        ' Compute cubic spline interpolation

        ptA = m_Points(khi)
        ' ptA is the upper bracketing point and ptB the lower, so weightA, which is 1 at the
        ' lower point, multiplies ptB.Y.
        ptB = m_Points(klo)

        ' Interval between the bracketing X values...

        Dim intervalBetweenX As Double = ptA.X - ptB.X

        ' Coefficients of weighting function.  This function is used to weight the Y
        ' values of each bracketing point.
        Dim weightA As Double = (ptA.X - p_XValue) / intervalBetweenX
        ' For the three points above at x = 0.5, both weights are 0.5 and the result is 0.5 +
        ' 1.125 / 6 = 0.6875.
        Dim weightB As Double = (p_XValue - ptB.X) / intervalBetweenX

        ' Return the interpolated value...

        Return weightA * ptB.Y + weightB * ptA.Y + _
            ((weightA * weightA * weightA - weightA) * ptB.Y2 + (weightB * weightB * weightB - weightB) * ptA.Y2) _
            * (intervalBetweenX * intervalBetweenX) / 6.0#
    End Function
#End Region

End Class
