' Represents one XY curve: it stores the data points (at most 1000) and computes their finite
' bounds when it is built. At layout time it turns them into pixel points whose shape depends on
' the drawing style, and then draws them anti-aliased. ResetLayout clears the pixel points, Layout
' fills them, and Draw reads them, so Draw depends on a Layout having run first.
Option Explicit On
Option Strict On
Friend NotInheritable Class XYDrawing
    Inherits GraphDrawing

    Private Const MAX_NUMBER_POINTS As Integer = 1000

    'set in the constructor
    Private m_CloseCurveAroundAxis As Boolean
    Private m_DataPoints As PointD()

    'set at layout time
    Private m_DrawingPoints As System.Drawing.Point()
    Private m_UseSecondaryYAxis As Boolean

    ''' <summary>
    ''' The smallest Y that is finite and greater than zero, worked out together with the bounds. It
    ''' stays PositiveInfinity when there is no such value.
    ''' </summary>
    Private m_SmallestPositiveYValue As Double

    ' ========================================================================
    Friend Sub New(ByVal p_DrawingStyle As DrawingStyle, _
                   ByRef p_DataPoints As PointD(), _
                   ByVal p_CloseCurveAroundAxis As Boolean, _
                   ByVal p_UseSecondaryYAxis As Boolean)
        MyBase.New(p_DrawingStyle)

        m_UseSecondaryYAxis = p_UseSecondaryYAxis

        ' Arrays longer than the limit are rejected before any state is stored.
        If p_DataPoints.Length > MAX_NUMBER_POINTS Then
            Throw New ArgumentException("Too many data points")
        End If

        m_DataPoints = p_DataPoints
        m_CloseCurveAroundAxis = p_CloseCurveAroundAxis

        'calculate our bounds
        SetDataBounds(DetermineDataBounds(m_SmallestPositiveYValue))
    End Sub

    ''' <summary>
    ''' Each axis takes its minimum and maximum over finite values only. For points (1,2), (3,-1)
    ''' and (+Infinity,5), X runs from 1 to 3, Y runs from -1 to 5, and the smallest positive Y is
    ''' 2.
    ''' </summary>
    Private Function DetermineDataBounds(ByRef p_SmallestPositiveYValue As Double) As RectangleD
        'Have to ignore infinite values
        Dim dX_Low As Double = Double.PositiveInfinity
        Dim dX_High As Double = Double.NegativeInfinity
        Dim dY_Low As Double = Double.PositiveInfinity
        Dim dY_High As Double = Double.NegativeInfinity
        p_SmallestPositiveYValue = Double.PositiveInfinity

        If m_DataPoints Is Nothing OrElse m_DataPoints.Length = 0 Then
            Return Nothing
        End If

        For i As Integer = 0 To m_DataPoints.Length - 1
            If Core.DoubleUtil.IsFinite(m_DataPoints(i).X) Then
                dX_Low = Math.Min(dX_Low, m_DataPoints(i).X)
                dX_High = Math.Max(dX_High, m_DataPoints(i).X)
            End If
            If Core.DoubleUtil.IsFinite(m_DataPoints(i).Y) Then
                dY_Low = Math.Min(dY_Low, m_DataPoints(i).Y)
                dY_High = Math.Max(dY_High, m_DataPoints(i).Y)
                If m_DataPoints(i).Y > 0 Then
                    p_SmallestPositiveYValue = Math.Min(p_SmallestPositiveYValue, m_DataPoints(i).Y)
                End If
            End If
        Next

        ' If an axis still holds its starting infinities, no finite value was found, and no bounds
        ' are returned.
        If Double.IsNegativeInfinity(dX_High) Or Double.IsPositiveInfinity(dX_Low) Then
            'X is empty
            Return Nothing
        End If
        If Double.IsNegativeInfinity(dY_High) Or Double.IsPositiveInfinity(dY_Low) Then
            'Y is empty
            Return Nothing
        Else
            ' Arguments are passed in the order low X, high Y, high X, low Y.
            Return New RectangleD(dX_Low, dY_High, dX_High, dY_Low)
        End If
    End Function

    Public ReadOnly Property SmallestPositiveYValue As Double
        Get
            Return m_SmallestPositiveYValue
        End Get
    End Property

    Friend Overrides ReadOnly Property DrawingType As DrawingType
        Get
            Return Graphing.DrawingType.XY
        End Get
    End Property

    Friend Overrides Function GetExportableData() As Double(,)
        Dim numPoints As Integer
        If m_DataPoints Is Nothing Then
            'MyBase constructor hasn't been called yet
            numPoints = 0
        Else
            numPoints = m_DataPoints.Length
        End If

        If numPoints = 0 Then Return Nothing

        ' The result is a 2 by N array with X values in row 0 and Y values in row 1; three points
        ' give someData(1, 2). An empty or missing point array returns Nothing.
        Dim someData(1, numPoints - 1) As Double
        For i As Integer = 0 To numPoints - 1
            someData(0, i) = m_DataPoints(i).X
            someData(1, i) = m_DataPoints(i).Y
        Next
        Return someData

    End Function

    Friend Overrides Sub ResetLayout()
        m_DrawingPoints = Nothing
        'base class has no layout
    End Sub

    Friend Overrides Sub Layout(ByVal p_Graph As Graph, _
                                ByVal p_ThumbnailMode As Boolean, g As System.Drawing.Graphics)
        MyBase.Layout(p_Graph, p_ThumbnailMode, g)
        If m_DataPoints Is Nothing Then Exit Sub

        Select Case DrawingStyle
            Case DrawingStyle.Points
                Layout_Points(p_Graph)
            Case DrawingStyle.Bars, DrawingStyle.Solid
                Layout_Solid(p_Graph)
            Case DrawingStyle.Line
                Layout_Line(p_Graph)
            Case Else
                ' Only the points, line, bars and solid styles are laid out, and any other style
                ' throws.
                Throw New ArgumentOutOfRangeException(DrawingStyle.ToString)
        End Select
    End Sub

    Private Sub Layout_Points(ByVal theGraph As Graph)
        m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, m_UseSecondaryYAxis, True, 0, 0)
    End Sub

    Private Sub Layout_Line(ByVal theGraph As Graph)
        If m_CloseCurveAroundAxis Then
            ' The code depends on the returned array having one spare slot at each end. It fills
            ' these slots itself: 25 pixels beyond the plot's left and right edges, at the Y of
            ' the neighbouring data point.
            m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout _
                (m_DataPoints, m_UseSecondaryYAxis, False, 1, 1)
            m_DrawingPoints(0).X = theGraph.PlotArea.LayoutRectangle.Left - 25
            m_DrawingPoints(0).Y = m_DrawingPoints(1).Y
            Dim i As Integer = m_DrawingPoints.Length - 1
            m_DrawingPoints(i).X = theGraph.PlotArea.LayoutRectangle.Right + 25
            m_DrawingPoints(i).Y = m_DrawingPoints(i - 1).Y
        Else 'simple line
            m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout _
            (m_DataPoints, m_UseSecondaryYAxis, False, 0, 0)
        End If
    End Sub

    Private Sub Layout_Solid(ByVal theGraph As Graph)
        Dim lr As System.Drawing.Rectangle = theGraph.PlotArea.LayoutRectangle
        ' Finds the pixel row of data value zero on whichever Y axis the curve uses, because the
        ' closed polygon is filled down to that row.
        Dim yAxisLayoutZero As Integer = theGraph.YAxis.Transform_DataToLayout(0)
        Dim count As Integer = m_DataPoints.Length
        If m_UseSecondaryYAxis Then
            yAxisLayoutZero = theGraph.SecondaryYAxis.Transform_DataToLayout(0)
        Else
            yAxisLayoutZero = theGraph.YAxis.Transform_DataToLayout(0)
        End If

        If m_CloseCurveAroundAxis Then
            ' The array must have four slots after the data. For example, with count = 3 the extra
            ' points sit at indices 3 to 6.
            m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout _
                (m_DataPoints, m_UseSecondaryYAxis, False, 0, 4)
            'go clockwise around the clipping path
            'the last data point goes off to the edge of the picture:
            m_DrawingPoints(count).X = lr.Right + 25
            ' This reads index count - 1; with no data points the edge point sits at zero.
            m_DrawingPoints(count).Y = If(count > 0, m_DrawingPoints(count - 1).Y, yAxisLayoutZero)
            ' The path continues clockwise: down to the zero row off the right edge, across to the
            ' left edge, then up to the first point's Y, so the filled area closes along the zero
            ' line.
            m_DrawingPoints(count + 1).X = lr.Right + 25
            m_DrawingPoints(count + 1).Y = yAxisLayoutZero
            m_DrawingPoints(count + 2).X = lr.Left - 25
            m_DrawingPoints(count + 2).Y = yAxisLayoutZero
            m_DrawingPoints(count + 3).X = lr.Left - 25
            m_DrawingPoints(count + 3).Y = m_DrawingPoints(0).Y
        Else 'lines going to the X axis
            m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout _
                (m_DataPoints, m_UseSecondaryYAxis, False, 0, 0)
        End If
        'note we don't project points beyond here. The path filling code knows
        'that a bar or solid (not line) graph will fill to the X axis at either end of
        'the graph.
    End Sub

    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As System.Drawing.Graphics)
        ' The graphics smoothing mode is saved here and restored after drawing, so later drawing
        ' on the same Graphics is not affected.
        Dim prevSmoothing As System.Drawing.Drawing2D.SmoothingMode = g.SmoothingMode

        'the points have already had their coordinates rounded to integers,
        'so anti-aliasing is an improvement.
        g.SmoothingMode = System.Drawing.Drawing2D.SmoothingMode.AntiAlias

        Select Case DrawingStyle
            Case DrawingStyle.Points
                ' Point drawing passes 3 as its final argument. Line style draws an open path,
                ' while bars and solid fill the path.
                DrawPoints(g, m_DrawingPoints, theCurve, 3)
            Case DrawingStyle.Line
                DrawPath(g, m_DrawingPoints, theCurve)
            Case DrawingStyle.Bars, DrawingStyle.Solid
                FillPath(g, m_DrawingPoints, theCurve)
            Case Else
                Throw New ArgumentOutOfRangeException(DrawingStyle.ToString)
        End Select

        g.SmoothingMode = prevSmoothing
    End Sub

End Class
