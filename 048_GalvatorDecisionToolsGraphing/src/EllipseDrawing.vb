Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing.Drawing2D
'''<summary>
''' Ellipse and Grid
'''</summary>
Friend NotInheritable Class EllipseDrawing
    Inherits GraphDrawing

    'constant data members:
    Private m_Center As PointD
    Private m_A As Double
    Private m_B As Double
    Private m_C As Double

    'other, recomputable, non-cached, data members:
    Private m_MajorAxisLength As Double
    Private m_MinorAxisLength As Double
    Private m_MajorAxisAngle As Double 'angle, in radians, from the positive x-axis, to the major axis of the ellipse, computed such that negative angles are clockwise from east and positive are counterclockwise (this is the true mathematical interpretation)

    'layout data members:
    Private m_LayoutCenter As Point
    Private m_LayoutA As Double
    Private m_LayoutB As Double
    Private m_LayoutC As Double
    Private m_LayoutRotationAngle As Double ' rmember that a negative rotation angle in layout coordinates is a positive rotation angle in data space
    Private m_LayoutXPrimeAxisLength As Double
    Private m_LayoutYPrimeAxisLength As Double

    ''' <summary>
    ''' This draws the ellipse A x² + B xy + C y² = 1 around p_Center, in data units. PolarR and
    ''' the bounds are real and finite only when A and C are positive and B² &lt; 4AC. For
    ''' example, A = 1/4, B = 0, C = 1 gives a major radius of 2 along X and a minor radius of
    ''' 1.
    ''' </summary>
    Friend Sub New(ByVal p_Center As PointD, ByVal p_A As Double, ByVal p_B As Double, ByVal p_C As Double)
        MyBase.New(DrawingStyle.Grid)
        m_Center = p_Center
        m_A = p_A
        m_B = p_B
        m_C = p_C

        'determine various other properties:
        'determine major axis angle:
        If m_B = 0 Then
            m_MajorAxisAngle = 0
        Else
            ' When (A - C) / B is near zero, Atan's argument would be huge, so ±pi/4 is used
            ' directly. When A equals C exactly, Sign gives 0 and -pi/4 is chosen. Both ±pi/4
            ' are principal axes, and the swap below picks the major one.
            If (Math.Abs((m_A - m_C) / m_B) < 10 ^ -20) Then
                If Math.Sign((m_A - m_C) / m_B) > 0 Then
                    m_MajorAxisAngle = Math.PI * 0.25
                Else
                    m_MajorAxisAngle = -Math.PI * 0.25
                End If
            Else
                ' Atan returns a value in (-pi/2, pi/2), so this angle lies in (-pi/4, pi/4).
                ' It names a principal axis that may be the minor one.
                m_MajorAxisAngle = 0.5 * Math.Atan(m_B / (m_A - m_C))
            End If
        End If

        'determine major axis length:
        m_MajorAxisLength = Me.PolarR(m_MajorAxisAngle)
        ' Both lengths are radii (semi-axes), not full diameters.
        m_MinorAxisLength = Me.PolarR(m_MajorAxisAngle + Math.PI * 0.5)
        If m_MinorAxisLength > m_MajorAxisLength Then
            'swap the major and minor axis lengths:
            Dim l_Temp As Double = m_MinorAxisLength
            m_MinorAxisLength = m_MajorAxisLength
            m_MajorAxisLength = l_Temp

            'swap the major and minor axis angles:
            m_MajorAxisAngle += Math.PI * 0.5
            ' This keeps the angle within (-pi/2, pi/2]. For example, 0.3 + pi/2 = 1.87, which
            ' becomes 1.87 - pi = -1.27.
            If m_MajorAxisAngle > Math.PI * 0.5 Then m_MajorAxisAngle -= Math.PI
        End If

        'determine the data bounds:
        SetDataBounds(DetermineDataBounds())
    End Sub

    Private Function DetermineDataBounds() As RectangleD 'before exiting we must set: m_DataBounds
        ' These are the half-width and half-height of the ellipse's bounding box. For A = 1/4,
        ' B = 0, C = 1 they are sqrt(4) = 2 and sqrt(1) = 1.
        Dim X_RadiusMagnitude As Double = Math.Sqrt(1 / (m_A - (m_B ^ 2 / (4 * m_C))))
        Dim Y_RadiusMagnitude As Double = Math.Sqrt(1 / (m_C - (m_B ^ 2 / (4 * m_A))))
        Dim l_DataBounds As New RectangleD(m_Center.X - X_RadiusMagnitude, m_Center.Y + Y_RadiusMagnitude, _
                                           m_Center.X + X_RadiusMagnitude, m_Center.Y - Y_RadiusMagnitude)
        Return l_DataBounds
    End Function

    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            DrawingType = DecisionTools.Graphing.DrawingType.Ellipse
        End Get
    End Property

    Friend Overrides Function GetExportableData() As Double(,)

        'create a series of data points along the curve of the ellipse:
        'first, compute an array of angles along the perimeter of the ellipse (at most 400 angles)
        Dim DataPoints(0 To 399) As Double
        ' Each step is a chord of about one 400th of the perimeter. For radii 2 and 1 the
        ' perimeter is about 9.689, so each step is about 0.0242.
        Dim FullArclengthApproximation As Double = ApproximatePerimeter / 400

        'create the first 100 data points, going 1/4 of the way around the ellipse:
        'set the final data points' angle to 90 degrees initially, and improve on the initial estimate using binary search:
        Dim DataPointArraySize As Integer = 0
        Dim CurrentAngle As Double
        Dim CurrentArcLength As Double
        Dim k As Integer
        ' This walks the first quadrant from the major axis, so n, the number of recorded
        ' angles, is at most 100. An angle that passes pi/2 is not recorded.
        For k = 0 To 99
            'set the current and lower bounds of the current data point's angle:
            DataPoints(k) = CurrentAngle
            DataPointArraySize += 1
            Dim CurrentLowerBound As Double = CurrentAngle
            Dim CurrentUpperBound As Double = Math.PI * 0.5
            Dim l_Iteration As Integer
            Dim CurrentEstimate As Double
            ' This bisects between the last angle and pi/2 until the chord is within 1% of the
            ' step. If all 100 iterations run, l_Iteration ends at 101 and the angle advances
            ' by 2 pi / 400 instead. This happens near pi/2, where less than a full step
            ' remains.
            For l_Iteration = 1 To 100
                'set the current estimate for the data point:
                CurrentEstimate = (CurrentUpperBound + CurrentLowerBound) * 0.5
                'compute the arclength between the current and the last data point:
                CurrentArcLength = ChordLength(m_MajorAxisAngle + CurrentAngle, m_MajorAxisAngle + CurrentEstimate)
                'if we've found the current arc angle to an error of .01 of the full arclength approximation then
                'move on to the next data point:
                If Math.Abs((CurrentArcLength / FullArclengthApproximation) - 1) < 10 ^ -2 Then
                    CurrentAngle = CurrentEstimate
                    Exit For
                End If
                'update the lower and upper bounds of the current angle:
                If CurrentArcLength > FullArclengthApproximation Then
                    CurrentUpperBound = CurrentEstimate
                Else
                    CurrentLowerBound = CurrentEstimate
                End If
            Next
            'if we didn't find the current arc angle to the desired level of precision
            'then increment the current angle by a fixed step:
            If l_Iteration = 101 Then CurrentAngle += 2 * Math.PI / 400
            'break if the angle is greater than PI/2 (then all data points have been computed):
            If CurrentAngle > 0.25 * 2 * Math.PI Then Exit For
        Next

        ' truncate the data points array:
        ReDim Preserve DataPoints(0 To 1 + 4 * DataPointArraySize)

        'use radial symmetry to fill in the remaining 300 data points:
        Dim m As Integer
        ' The ellipse is symmetric about both of its axes, so pi - t, pi + t and -t give the
        ' other three quadrants. The angle pi lands at both 2n and 2n + 1, and the last angle,
        ' -0, repeats the first.
        For m = 0 To DataPointArraySize - 1
            DataPoints(2 * DataPointArraySize - m) = Math.PI - DataPoints(m)
            DataPoints(2 * DataPointArraySize + m + 1) = Math.PI + DataPoints(m)
            DataPoints(4 * DataPointArraySize + 1 - m) = -DataPoints(m)
        Next
        DataPoints(DataPointArraySize) = Math.PI * 0.5 ' exactly pi/2
        DataPoints(3 * DataPointArraySize + 1) = Math.PI * 1.5 ' exactly 3 * pi/2
        ' There are 4n + 2 angles in all, so at most 402 points are exported.
        DataPointArraySize = 2 + 4 * DataPointArraySize

        'compute the actual data points at each of these angles:
        Dim returnData(0 To 1, 0 To DataPointArraySize - 1) As Double
        For k = 0 To DataPointArraySize - 1
            CurrentAngle = DataPoints(k) + m_MajorAxisAngle
            Dim CurrentR As Double = Me.PolarR(CurrentAngle)
            returnData(0, k) = m_Center.X + CurrentR * Math.Cos(CurrentAngle)
            returnData(1, k) = m_Center.Y + CurrentR * Math.Sin(CurrentAngle)
        Next
        Return returnData
    End Function

    ''' <summary>
    ''' This is the distance from the center to the ellipse along the angle. It is finite only
    ''' while the denominator is positive.
    ''' </summary>
    Private ReadOnly Property PolarR(ByVal p_Theta As Double) As Double
        Get
            Dim CosTheta As Double = Math.Cos(p_Theta)
            Dim SinTheta As Double = Math.Sin(p_Theta)
            Dim denominator As Double = m_A * CosTheta * CosTheta + m_B * CosTheta * SinTheta + m_C * SinTheta * SinTheta
            Return 1 / Math.Sqrt(denominator)
        End Get
    End Property

    ''' <summary>
    ''' The straight-line distance between two points on the ellipse stands in for the arc
    ''' length between them.
    ''' </summary>
    Private Function ChordLength(ByVal p_Theta1 As Double, ByVal p_Theta2 As Double) As Double
        Dim CurrentR As Double
        Dim Point1X As Double
        Dim Point1Y As Double
        Dim Point2X As Double
        Dim Point2Y As Double
        CurrentR = Me.PolarR(p_Theta1)
        Point1X = CurrentR * Math.Cos(p_Theta1)
        Point1Y = CurrentR * Math.Sin(p_Theta1)
        CurrentR = Me.PolarR(p_Theta2)
        Point2X = CurrentR * Math.Cos(p_Theta2)
        Point2Y = CurrentR * Math.Sin(p_Theta2)
        Return Math.Sqrt((Point2X - Point1X) ^ 2 + (Point2Y - Point1Y) ^ 2)
    End Function

    Private ReadOnly Property ApproximatePerimeter() As Double
        Get
            'compute the perimeter of an ellipse using the following approximation found in Handbook of Mathematical Functions with Formulas, Graphs, and Mathematical Tables
            '9th edition Dover printings (January 1972) by Milton Abramowitz and Irene A. Stegun, page 17
            'circumference = pi(r1 + r2)(3 - sqrt( 4 - ( (r1-r2)/(r1+r2) )^2 )), where r1, r2 are the major and minor axis radii respectively
            Dim r1 As Double = m_MajorAxisLength
            Dim r2 As Double = m_MinorAxisLength
            ' For radii 2 and 1: y1 = 1/9, y2 = 3 - sqrt(3.889) = 1.028, and the perimeter is
            ' pi * 3 * 1.028 = 9.689. Equal radii give exactly 2 pi r.
            Dim y1 As Double = (r1 - r2) ^ 2 / (r1 + r2) ^ 2
            Dim y2 As Double = 3 - Math.Sqrt(4 - y1)
            Dim returnValue As Double = Math.PI * (r1 + r2) * y2
            Return returnValue
        End Get
    End Property

    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
        MyBase.Layout(p_Graph, p_ThumbnailMode, g)
        m_LayoutCenter = p_Graph.PlotArea.Transform_DataToLayout(m_Center, False)

        'determine layout parameters:
        m_LayoutA = m_A / (p_Graph.XAxis.TransformB ^ 2)
        ' With x = x' / TransformB, A x² becomes (A / TransformB²) x'². The same substitution
        ' gives these layout values of A, B and C.
        m_LayoutB = m_B / (p_Graph.XAxis.TransformB * p_Graph.YAxis.TransformB)
        m_LayoutC = m_C / (p_Graph.YAxis.TransformB ^ 2)
        ' A cross term this small is treated as zero, which leaves the canvas unrotated.
        If Math.Abs(m_LayoutB) < 10 ^ -10 Then
            m_LayoutRotationAngle = 0
        Else
            ' When layout A equals layout C, B / 0 is ±Infinity, and Atan returns ±pi/2,
            ' giving ±pi/4.
            m_LayoutRotationAngle = 0.5 * Math.Atan(m_LayoutB / (m_LayoutA - m_LayoutC)) ' rmember that a negative rotation angle in layout coordinates is a positive rotation angle in data space
        End If
        ' These hold the x'² and y'² coefficients after rotating by this angle. At this angle
        ' the cross term vanishes.
        Dim HalfXPrimeAxisLength As Double = (m_LayoutA * (Math.Cos(m_LayoutRotationAngle) ^ 2)) _
             + (m_LayoutB * (Math.Sin(m_LayoutRotationAngle) * Math.Cos(m_LayoutRotationAngle))) _
             + (m_LayoutC * (Math.Sin(m_LayoutRotationAngle) ^ 2))
        Dim HalfYPrimeAxisLength As Double = (m_LayoutA * (Math.Sin(m_LayoutRotationAngle) ^ 2)) _
              - m_LayoutB * (Math.Sin(m_LayoutRotationAngle) * Math.Cos(m_LayoutRotationAngle)) _
             + (m_LayoutC * (Math.Cos(m_LayoutRotationAngle) ^ 2))

        ' The semi-axis is 1 / sqrt(coefficient). For example, coefficients 1/4 and 1 give
        ' semi-axes 2 and 1.
        m_LayoutXPrimeAxisLength = Math.Sqrt(1 / HalfXPrimeAxisLength)
        m_LayoutYPrimeAxisLength = Math.Sqrt(1 / HalfYPrimeAxisLength)

    End Sub

    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)

        'construct a brush with the same color as the pen, but at less saturation:
        ' start by getting RGB for the orignal curve color:
        Dim CurveColorRGB As System.Drawing.Color = theCurve.Color

        ' convert the curve color to a more transparent color
        Dim ellipseBrush As System.Drawing.Brush
        ' An alpha of 20 out of 255 keeps points under the ellipse visible.
        ellipseBrush = New System.Drawing.SolidBrush(Color.FromArgb(20, CurveColorRGB.R, CurveColorRGB.G, CurveColorRGB.B))

        'rotate the canvas:
        Dim oldTransform As Matrix = DrawingSupport.RotateAroundPointTransform(g, m_LayoutCenter, CSng(m_LayoutRotationAngle * (180 / Math.PI)))

        ' The finally block restores the canvas transform even if FillEllipse throws.
        ' FillEllipse takes a bounding box in the rotated frame.
        Try

            ' draw the ellipse swatch:
            g.FillEllipse(ellipseBrush, CSng(m_LayoutCenter.X - m_LayoutXPrimeAxisLength), CSng(m_LayoutCenter.Y - m_LayoutYPrimeAxisLength), CSng(2 * m_LayoutXPrimeAxisLength), CSng(2 * m_LayoutYPrimeAxisLength))

        Finally

            'restore the canvas transform:
            g.Transform = oldTransform
            oldTransform.Dispose()

            'dispose of the brushes:
            ellipseBrush.Dispose()

        End Try

    End Sub

End Class
