''' <summary>
'''   Represents a drawing of an ellipse, given its center and coefficients
''' </summary>
Friend NotInheritable Class EllipseDrawing
    Inherits GraphDrawing

    ''' <summary>
    ''' A, B and C must describe a real ellipse: A &gt; 0, C &gt; 0 and B² &lt; 4AC. Otherwise
    ''' PolarR and the bounds take square roots of negatives and give NaN.
    ''' </summary>
    Friend Sub New(p_Center As PointD, p_A As Double, p_B As Double, p_C As Double)
        MyBase.New(DrawingStyle.PathSnapped)

        m_Center = p_Center
        m_A = p_A
        m_B = p_B
        m_C = p_C

        ' The rotation of the principal axes is ½·atan(B / (A − C)). When A − C is tiny next
        ' to B, the angle is set to ±π/4 directly rather than dividing by it.
        If p_B = 0 Then
            m_MajorAxisAngle = 0
        ElseIf Math.Abs((p_A - p_C) / p_B) < 1.0E-20 Then
            If Math.Sign((p_A - p_C) / p_B) > 0 Then
                m_MajorAxisAngle = Math.PI / 4
            Else
                m_MajorAxisAngle = -Math.PI / 4
            End If
        Else
            m_MajorAxisAngle = 0.5 * Math.Atan(p_B / (p_A - p_C))
        End If

        m_MajorAxisLength = PolarR(m_MajorAxisAngle)
        m_MinorAxisLength = PolarR(m_MajorAxisAngle + 0.5 * Math.PI)

        ' Swaps so that the major length is the larger, then wraps the turned angle back into
        ' (−π/2, π/2]. Atan keeps the first angle within ±π/4, so one subtraction of π is
        ' enough.
        If m_MinorAxisLength > m_MajorAxisLength Then
            Dim hold As Double = m_MinorAxisLength
            m_MinorAxisLength = m_MajorAxisLength
            m_MajorAxisLength = hold
            m_MajorAxisAngle += (0.5 * Math.PI)
            If m_MajorAxisAngle > (0.5 * Math.PI) Then
                m_MajorAxisAngle -= Math.PI
            End If
        End If

        SetDataBounds(DetermineDataBounds())

    End Sub

    Private Function DetermineDataBounds() As RectangleD

        ' These are the largest x and y reaches of the ellipse from its center. Example: A =
        ' 1/4, B = 0, C = 1 gives a half width of 2 and a half height of 1. The top edge is
        ' Center.Y + halfHeight, because Y grows upward in data units.
        Dim halfWidth As Double = Math.Sqrt(1 / (m_A - m_B ^ 2 / (4 * m_C)))
        Dim halfHeight As Double = Math.Sqrt(1 / (m_C - m_B ^ 2 / (4 * m_A)))

        Return New RectangleD(m_Center.X - halfWidth, m_Center.Y + halfHeight, m_Center.X + halfWidth, m_Center.Y - halfHeight)

    End Function

    Friend Overrides ReadOnly Property DrawingType As DrawingType
        Get
            Return DrawingType.Ellipse
        End Get
    End Property
    Friend Overrides Function GetExportableData() As Double(,)

        Const NumTargetPoints As Integer = 400
        Dim prevRatio As Double
        Dim thetaHalfOfPi As Double
        Dim minBeat As Double
        Dim maxBeat As Double
        Dim beat As Double
        Dim theta1 As Double
        Dim theta2 As Double
        Dim i As Integer

        Dim numPointsSpecified As Integer = 0
        Dim draw(0 To NumTargetPoints - 1) As Double

        thetaHalfOfPi = 0.5 * Math.PI
        ' The target chord length is the perimeter split into 400 steps.
        beat = ApproximatePerimeter() / NumTargetPoints

        ' Builds angles in the first quadrant, measured from the major axis. There are at most
        ' 100 of them, which fits the 400-element buffer before it is resized.
        For n As Integer = 0 To 99

            'Add point to long list.
            draw(n) = theta1
            numPointsSpecified += 1

            'Closer to pi/2 by moving theta1 a half step in the direction of pi/2
            minBeat = theta1
            maxBeat = thetaHalfOfPi

            'Using a bisection algorithm, find the most distant angle with chord 
            'length approximately equal to beat.  Stop bisection when ratio (closely)
            'approaches 1.
            For i = 1 To 100
                ' Bisection stays below π/2, so theta1 passes π/2 only through the fallback
                ' step.
                theta2 = (maxBeat + minBeat) / 2

                prevRatio = ChordLength(m_MajorAxisAngle + theta1, m_MajorAxisAngle + theta2) / beat

                If Math.Abs(prevRatio - 1) < 0.01 Then
                    theta1 = theta2
                    Exit For
                End If

                If prevRatio > 1 Then
                    maxBeat = theta2
                Else
                    minBeat = theta2
                End If
            Next

            'If it goes more than 100 iterationsm then NOT a good beat.
            'increment with smaller beat
            If i = 101 Then
                ' After 100 bisections without a 1% match, the For variable ends at 101. In
                ' that case theta1 advances by a fixed π/200 instead.
                theta1 += 0.1 * 0.5 * Math.PI / 10
            End If

            'If you have reached the theta enough, quit - you are done.
            If theta1 > thetaHalfOfPi Then
                Exit For
            End If
        Next

        'Rearranging long list...
        'Copy numPointsSpecified points to first quadrant into "draw" buffer of length 2 + 4*numPointsSpecified
        'Arrange these longer buffer as a string of numPointsSpecified starting on first quadrant 
        '(0 to pi/2), then progressing to the second quadrant (pi/2 to pi).
        'Then third quadrant (pi to 3pi/2), then fourth quadrant (3pi/2 to 2pi, or 0 radians).
        ReDim Preserve draw(0 To 1 + (4 * numPointsSpecified))

        ' Mirrors the N first-quadrant angles into the other three quadrants. draw(N) is π/2
        ' and draw(3N + 1) is 3π/2. draw(2N) and draw(2N + 1) both equal π. The last entry,
        ' −draw(0) = 0, closes the loop. Example: N = 3 gives 4·3 + 2 = 14 points.
        For n As Integer = 0 To numPointsSpecified - 1
            draw(2 * numPointsSpecified - n) = Math.PI - draw(n)
            draw(2 * numPointsSpecified + n + 1) = draw(n) + Math.PI
            draw(4 * numPointsSpecified + 1 - n) = -draw(n)
        Next

        'Lastly add in the obvious points.
        draw(numPointsSpecified) = 0.5 * Math.PI                    'top of ellipse
        draw(3 * numPointsSpecified + 1) = 1.5 * Math.PI            'bottom of ellipse

        'Increase numPointsSpecified - remember that to return 1 point for beginning, 
        '1 for the end and 1 for the middle, you need 3 POINTS more than number of SPACES.
        numPointsSpecified = 2 + 4 * numPointsSpecified            'plus overlapping start and end.

        'Store X,Y data in the returned array
        Dim returnedPoints(0 To 1, 0 To numPointsSpecified - 1) As Double


        For n As Integer = 0 To numPointsSpecified - 1

            Dim r As Double
            Dim angle As Double

            'In polar coords 'draw' holds the thetas
            angle = draw(n) + m_MajorAxisAngle
            ' Angles are offset by the major axis angle, so each point lies on the ellipse in
            ' data coordinates. Row 0 of the result holds X and row 1 holds Y.
            r = PolarR(angle)

            returnedPoints(0, n) = m_Center.X + (r * Math.Cos(angle))
            returnedPoints(1, n) = m_Center.Y + (r * Math.Sin(angle))

        Next

        Return returnedPoints

    End Function

    ''' <summary>
    '''   returns the radius given theta for the ellipse
    ''' </summary>
    ''' <param name="p_Theta">The angle in radians</param>
    ''' <value>The radius given theta</value>
    Private ReadOnly Property PolarR(ByVal p_Theta As Double) As Double
        Get
            Dim sin_theta As Double
            Dim cos_theta As Double
            cos_theta = Math.Cos(p_Theta)
            sin_theta = Math.Sin(p_Theta)
            ' The radius at angle θ solves r²(A cos²θ + B cos θ sin θ + C sin²θ) = 1.
            Return 1 / Math.Sqrt(m_A * cos_theta * cos_theta + m_B * cos_theta * sin_theta + m_C * sin_theta * sin_theta)
        End Get
    End Property

    ''' <summary>
    '''   Returns the chord length between the two given thetas
    ''' </summary>
    ''' <param name="p_Theta1">The first theta value</param>
    ''' <param name="p_Theta2">The second theta value</param>
    ''' <returns>The chord length</returns>
    Private Function ChordLength(ByVal p_Theta1 As Double, ByVal p_Theta2 As Double) As Double
        Dim r As Double
        Dim x1 As Double
        Dim y1 As Double
        Dim x2 As Double
        Dim y2 As Double
        r = PolarR(p_Theta1)
        x1 = r * Math.Cos(p_Theta1)
        y1 = r * Math.Sin(p_Theta1)
        r = PolarR(p_Theta2)
        x2 = r * Math.Cos(p_Theta2)
        y2 = r * Math.Sin(p_Theta2)
        Return Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
    End Function


    ''' <summary>
    '''   returns the approximate perimeter of the ellipse
    ''' </summary>
    ''' <value>the perimeter of the ellipse</value>
    Private ReadOnly Property ApproximatePerimeter() As Double
        Get
            Dim a As Double = m_MajorAxisLength
            Dim b As Double = m_MinorAxisLength
            Dim lam As Double = ((a - b) ^ 2) / (((a + b) ^ 2))
            ' Perimeter ≈ π(a + b)(3 − √(4 − λ)) with λ = ((a − b)/(a + b))². Example: a
            ' circle with a = b = 1 gives λ = 0 and a perimeter of 2π.
            Return Math.PI * (a + b) * (3 - Math.Sqrt(4 - lam))
        End Get
    End Property

    Friend Overrides Sub ResetLayout()
        m_LayoutCenter = New System.Drawing.Point(0, 0)
        ' Layout values stay NaN until Layout runs again.
        m_LayoutA = Double.NaN
        m_LayoutB = Double.NaN
        m_LayoutC = Double.NaN
        m_LayoutXPrimeAxisLength = Double.NaN
        m_LayoutYPrimeAxisLength = Double.NaN
        m_LayoutRotationAngle = Double.NaN
    End Sub

    Friend Overrides Sub Layout(p_Graph As Graph, p_ThumbnailMode As Boolean, g As Drawing.Graphics)

        MyBase.Layout(p_Graph, p_ThumbnailMode, g)

        m_LayoutCenter = p_Graph.PlotArea.Transform_DataToLayout(m_Center, False)

        ' Dividing A and C by the squared TransformB and B by the product keeps the equation
        ' true in layout units, provided each layout offset is the data offset times that
        ' axis's TransformB.
        m_LayoutA = m_A / (p_Graph.XAxis.TransformB ^ 2)
        m_LayoutB = m_B / (p_Graph.XAxis.TransformB * p_Graph.YAxis.TransformB)
        m_LayoutC = m_C / (p_Graph.YAxis.TransformB ^ 2)

        If Math.Abs(m_LayoutB) < 0.0000000001 Then
            m_LayoutRotationAngle = 0
        Else
            ' When layout A equals C, the division gives ±Infinity and Atan returns ±π/2, so
            ' the angle becomes ±π/4.
            m_LayoutRotationAngle = 0.5 * Math.Atan(m_LayoutB / (m_LayoutA - m_LayoutC))
        End If

        Dim transformedEllipseA As Double
        Dim transformedEllipseC As Double

        ' These are the coefficients in the frame rotated by the layout angle, where the cross
        ' term drops out. Their inverse square roots are the semi-axes along that frame, and
        ' either one may be the longer.
        transformedEllipseA = m_LayoutA * Math.Cos(m_LayoutRotationAngle) ^ 2 + m_LayoutB * (Math.Sin(m_LayoutRotationAngle) * Math.Cos(m_LayoutRotationAngle)) + m_LayoutC * Math.Sin(m_LayoutRotationAngle) ^ 2
        transformedEllipseC = m_LayoutA * Math.Sin(m_LayoutRotationAngle) ^ 2 - m_LayoutB * (Math.Sin(m_LayoutRotationAngle) * Math.Cos(m_LayoutRotationAngle)) + m_LayoutC * Math.Cos(m_LayoutRotationAngle) ^ 2

        m_LayoutXPrimeAxisLength = Math.Sqrt(1 / transformedEllipseA)
        m_LayoutYPrimeAxisLength = Math.Sqrt(1 / transformedEllipseC)

    End Sub

    Friend Overrides Sub Draw(theCurve As GraphCurve,
                                              g As Drawing.Graphics)

        Dim m As Drawing2D.Matrix = Nothing
        Dim myFillBrush As Drawing.Brush = Nothing
        Try

            Dim newColor As Color = theCurve.Color

            ' An alpha of 20 out of 255 gives a faint tint of the curve color.
            myFillBrush = New SolidBrush(Color.FromArgb(20, newColor.R, newColor.G, newColor.B))
            newColor = Nothing

            ' This transform turns the axis-aligned FillEllipse below around the layout
            ' center. The angle is converted from radians to degrees.
            m = DrawingSupport.RotateAroundPointTransform(g, m_LayoutCenter, CSng(m_LayoutRotationAngle * (180 / Math.PI)))

            g.FillEllipse(myFillBrush, CSng(m_LayoutCenter.X - m_LayoutXPrimeAxisLength), CSng(m_LayoutCenter.Y - m_LayoutYPrimeAxisLength), CSng(2 * m_LayoutXPrimeAxisLength), CSng(2 * m_LayoutYPrimeAxisLength))

        Finally
            g.Transform = m
            If m IsNot Nothing Then
                m.Dispose()
            End If
            If myFillBrush IsNot Nothing Then
                myFillBrush.Dispose()
            End If
        End Try

    End Sub

    'Ellipse defined by A*(x-h)^2 + B*(x-h)(y-k) + C*(y-k)^2 = 1

    Private m_LayoutCenter As Point

    Private m_LayoutA As Double
    Private m_LayoutB As Double
    Private m_LayoutC As Double
    Private m_LayoutRotationAngle As Double
    '"Final" X and Y axis lengths after rotation.
    Private m_LayoutXPrimeAxisLength As Double
    Private m_LayoutYPrimeAxisLength As Double

    Private m_Center As PointD
    Private m_A As Double
    Private m_B As Double
    Private m_C As Double

    Private m_MajorAxisLength As Double
    Private m_MinorAxisLength As Double
    Private m_MajorAxisAngle As Double
End Class
