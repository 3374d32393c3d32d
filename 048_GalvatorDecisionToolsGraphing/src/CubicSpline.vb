''' <summary>
''' Holds the state information necessary to use a cubic spline to interpolate between a set of data pairs
''' </summary>
Friend Class CubicSpline

    ''' <summary>
    ''' Constructs a cubic spline to interpolate a set of data pairs
    ''' </summary>
    ''' <param name="p_DataValues">X-Y data value pairs</param>
    ''' <remarks>
    ''' Input data values must be strictly increasing through the array or this class will not
    ''' work properly.
    ''' </remarks>
    Friend Sub New(ByVal p_DataValues As PointD())
        Dim l_Index As Integer
        Dim l_ElemCount As Integer
        Dim l_U() As Double ' Temporary storage variable
        Dim l_P, l_Sig As Double ' Temporary double variable
        If p_DataValues Is Nothing Then
            Throw New ArgumentNullException("DataValues")
        End If
        l_ElemCount = p_DataValues.Length
        ' At least three points are required. Strictly increasing X keeps every interval width
        ' above zero, so no division below can be by zero.
        If l_ElemCount < 3 Then
            Throw New ArgumentException("DataValues array must contain at least three data points")
        End If
        For l_Index = 1 To l_ElemCount - 1
            If p_DataValues(l_Index).X <= p_DataValues(l_Index - 1).X Then
                Throw New ArgumentException("DataValues must have strictly increasing X-Values.")
            End If
        Next l_Index

        ' The input is copied, so later changes to the caller's array do not affect the
        ' spline.
        ReDim m_Points(l_ElemCount - 1)
        For l_Index = 0 To l_ElemCount - 1
            m_Points(l_Index).X = p_DataValues(l_Index).X
            m_Points(l_Index).Y = p_DataValues(l_Index).Y
        Next l_Index
        ' Assume Natural splines : Y2 = 0 at boundary conditions:
        m_Points(0).Y2 = 0.0
        m_Points(l_ElemCount - 1).Y2 = 0.0

        ' Create temporary storage array, and start Cholesky decomposition
        ReDim l_U(l_ElemCount - 1)
        For l_Index = 1 To l_ElemCount - 2
            ' Sig is where X(i) lies between its neighbours, 0.5 for evenly spaced points.
            ' This forward pass solves the tridiagonal system for the second derivatives;
            ' l_U(0) stays 0 for the natural end.
            l_Sig = (m_Points(l_Index).X - m_Points(l_Index - 1).X) / (m_Points(l_Index + 1).X - m_Points(l_Index - 1).X)
            l_P = l_Sig * m_Points(l_Index - 1).Y2 + 2.0
            m_Points(l_Index).Y2 = (l_Sig - 1.0) / l_P
            l_U(l_Index) = (m_Points(l_Index + 1).Y - m_Points(l_Index).Y) / (m_Points(l_Index + 1).X - m_Points(l_Index).X) - (m_Points(l_Index).Y - m_Points(l_Index - 1).Y) / (m_Points(l_Index).X - m_Points(l_Index - 1).X)
            l_U(l_Index) = (6.0 * l_U(l_Index) / (m_Points(l_Index + 1).X - m_Points(l_Index - 1).X) - l_Sig * l_U(l_Index - 1)) / l_P
        Next l_Index

        ' Back-substitution turns the stored factors into the second derivatives Y2. Both end
        ' values stay 0.
        For l_Index = l_ElemCount - 2 To 1 Step -1
            m_Points(l_Index).Y2 = m_Points(l_Index).Y2 * m_Points(l_Index + 1).Y2 + l_U(l_Index)
        Next l_Index

    End Sub

    ''' <summary>
    ''' Uses cubic splines to interpolate a data point
    ''' </summary>
    ''' <param name="p_XValue">X-Value for which interpolation should be performed</param>
    ''' <remarks>
    ''' If p_XValue is outside the range of X-Values in p_Points, then the nearest Y-Value
    ''' is returned
    ''' </remarks>
    Friend Function Interpolate(ByVal p_XValue As Double) As Double
        Dim A, B, H As Double
        Dim l_Lo As Integer = 0
        Dim l_Hi As Integer = m_Points.Length - 1
        Dim l_Mid As Integer

        ' Handle boundary cases
        If p_XValue <= m_Points(0).X Then Return m_Points(0).Y
        ' Outside the data range the result is flat, not extrapolated.
        If p_XValue >= m_Points(m_Points.Length - 1).X Then Return m_Points(m_Points.Length - 1).Y

        ' The binary search ends with X(l_Lo) <= p_XValue < X(l_Hi) and l_Hi = l_Lo + 1, in
        ' O(log n) steps.
        Do While (l_Hi - l_Lo) > 1
            l_Mid = (l_Hi + l_Lo) \ 2
            If m_Points(l_Mid).X > p_XValue Then
                l_Hi = l_Mid
            Else
                l_Lo = l_Mid
            End If
        Loop

        H = m_Points(l_Hi).X - m_Points(l_Lo).X
        A = (m_Points(l_Hi).X - p_XValue) / H
        B = (p_XValue - m_Points(l_Lo).X) / H

        ' At X(l_Lo), A is 1 and B is 0, so the point's own Y comes back exactly. Worked:
        ' points (0,0), (1,1), (2,0) give Y2 = 0, -3, 0, and x = 0.5 gives 0.5 + (-0.375 * -3)
        ' / 6 = 0.6875.
        Return (A * m_Points(l_Lo).Y + B * m_Points(l_Hi).Y) _
                + ((A * A * A - A) * m_Points(l_Lo).Y2 _
                  + (B * B * B - B) * m_Points(l_Hi).Y2) _
                    * (H * H) / 6.0
    End Function

    ''' <summary>
    ''' SplinePoint contains a point in a cubic spline curve
    ''' </summary>
    Private Structure SplinePoint
        Public X, Y, Y2 As Double
    End Structure
    Private m_Points As SplinePoint()

End Class
