#Region "Option and Imports statements"

Option Explicit On
Option Strict On

Imports Core = Galvator.DecisionTools.Core

#End Region

' This contains the code for creating and drawing the XY curve
' or the discrete line chart as a stick graph
Partial Friend NotInheritable Class DiscreteLineDrawing
    Inherits GraphDrawing

    Private m_DataPoints() As Core.PointD
    Private m_LayoutPoints() As Point
    Private m_LayoutRects() As Rectangle

    ' This is the smallest positive value on the y-axis.
    ' It is needed because the minimum of the scale in logarithmic
    ' plotting can be no greater than this value.
    Private m_SmallestPositiveYValue As Double


    ' This routine constructs a discrete line
    Friend Sub New(ByVal p_DrawingStyle As DrawingStyle, ByVal p_DataPoints() As Core.PointD)

        MyBase.New(p_DrawingStyle)


        ' Assign internal variables
        Me.m_DataPoints = p_DataPoints


        ' Assign internal variables
        Dim DataBounds As Core.RectangleD = DetermineDataBounds()
        MyBase.SetDataBounds(DataBounds)

    End Sub

    ''' <summary>
    ''' Returns Nothing when there are no points or no finite bounds. Otherwise x spans the
    ''' smallest to the largest x, and y spans zero to the largest finite y.
    ''' </summary>
    Private Function DetermineDataBounds() As Core.RectangleD

        Dim Index As Integer
        Dim DataXMin, DataXMax, DataYMin As Double
        DataXMin = Double.PositiveInfinity
        DataXMax = Double.NegativeInfinity
        DataYMin = Double.NegativeInfinity
        ' This is set before the empty check, so with no points SmallestPositiveYValue stays
        ' positive infinity rather than zero.
        Me.m_SmallestPositiveYValue = Double.PositiveInfinity

        If m_DataPoints Is Nothing OrElse m_DataPoints.Length = 0 _
                Then Return Nothing


        ' Find data boudns for the range.
        For Index = 0 To m_DataPoints.Length - 1
            DataXMin = Math.Min(DataXMin, Me.m_DataPoints(Index).X)
            DataXMax = Math.Max(DataXMax, Me.m_DataPoints(Index).X)
            ' DataYMin takes the largest finite y-value, which becomes the upper y-bound; NaN
            ' and infinite y-values are skipped here.
            If Core.DoubleUtil.IsFinite(Me.m_DataPoints(Index).Y) Then
                DataYMin = Math.Max(DataYMin, Me.m_DataPoints(Index).Y)
            End If
            ' A positive infinite y passes this test and is kept unless a smaller positive
            ' value turns up.
            If Me.m_DataPoints(Index).Y > 0 Then
                Me.m_SmallestPositiveYValue = Math.Min(Me.m_SmallestPositiveYValue, _
                                                       Me.m_DataPoints(Index).Y)
            End If
        Next Index


        ' Handle the case where no finite y-value is present.
        If Double.IsPositiveInfinity(Me.m_SmallestPositiveYValue) _
                Then Me.m_SmallestPositiveYValue = 0

        ' Leave if we have no defined data bounds (the data bounds
        ' remain as null).
        If Double.IsNegativeInfinity(DataXMax) Or _
                Double.IsPositiveInfinity(DataXMin) _
                Then Return Nothing
        ' If every y-value is non-finite there is no vertical extent, so no bounds are set.
        If Double.IsNegativeInfinity(DataYMin) Then Return Nothing


        Dim DataBounds As New Core.RectangleD(DataXMin, DataYMin, _
                                              DataXMax, 0)
        Return DataBounds

    End Function

    ' This value can be used by the containing chart to determine the lower
    ' bound of the y-axis in a logarithmic scale
    Friend ReadOnly Property SmallestPositiveYValue() As Double
        Get
            Return Me.m_SmallestPositiveYValue
        End Get
    End Property


    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return DrawingType.DiscreteLine
        End Get
    End Property

    ' Returns the raw data used to represent the graph in the format
    ' dataArray(i, j). The first index i determines the coordinate (ie. x or y)
    ' while the second index j represents the individual data point.
    Friend Overrides Function GetExportableData() As Double(,)

        Dim NumDataPoints As Integer
        ' Returns Nothing, not an empty array, when there are no points.
        If (Me.m_DataPoints Is Nothing) Then NumDataPoints = 0 Else NumDataPoints = Me.m_DataPoints.Length
        If NumDataPoints = 0 Then Return Nothing

        Dim Index As Integer
        ' Two rows by N columns; for example, three points give a 2 x 3 array.
        Dim ExportData(1, NumDataPoints - 1) As Double
        For Index = 0 To (NumDataPoints - 1)
            ExportData(0, Index) = Me.m_DataPoints(Index).X
            ExportData(1, Index) = Me.m_DataPoints(Index).Y
        Next Index

        Return ExportData
    End Function


    ' This routine resets the layout of the drawing
    Friend Overrides Sub ResetLayout()
        Me.m_LayoutPoints = Nothing
        Me.m_LayoutRects = Nothing
    End Sub

    ' This routine lays out the drawing
    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, _
                        ByVal g As System.Drawing.Graphics)
        MyBase.Layout(p_Graph, p_ThumbnailMode, g)
        ' Without points, the layout arrays stay as ResetLayout left them.
        If (Me.m_DataPoints Is Nothing) Then Return

        ' Points and Line fill m_LayoutPoints, while Bars and Solid share one layout that
        ' fills m_LayoutRects.
        Select Case MyBase.DrawingStyle

            Case DrawingStyle.Points
                Me.Layout_PointsOrLine(p_Graph)

            Case DrawingStyle.Line
                Me.Layout_PointsOrLine(p_Graph)

            Case DrawingStyle.Bars
                Me.Layout_BarsOrSolid(p_Graph)

            Case DrawingStyle.Solid
                Me.Layout_BarsOrSolid(p_Graph)

            Case Else
                Throw New Core.EnumerationException(MyBase.DrawingStyle)

        End Select

    End Sub

    ' This routine lays out the drawing for points or lines
    Private Sub Layout_PointsOrLine(ByVal theGraph As Graph)


        ' The entire chart is dealt with here
        '' ************************************************************************************
        ' We transform the data points to a series of Points that represent
        ' coordinates on the graphic object.
        Me.m_LayoutPoints = theGraph.PlotArea.Transform_DataToLayout(Me.m_DataPoints, False, False, 0, 0)
        ' ************************************************************************************


        ' If the discrete line chart is to be drawn as lines (sticks), then we must
        ' make changes due to the fact that data points outside the viewable area
        ' (i.e. data points below the plot region) must be truncated.
        '' =====================================================================================
        If (MyBase.DrawingStyle = DrawingStyle.Line) Then

            ' zeroLayoutY represents the top of the layout area for the zero area
            Dim zeroLayoutY As Integer = theGraph.YAxis.Transform_DataToLayout(0) - 1

            ' This changes the bottom of the sticks (but currently this function is not
            ' used in any chart as we now draw the sticks separately).
            Dim Index As Integer
            ' Layout y grows downward, so a larger Y is lower on screen. Points below y = 0
            ' are pulled up to one pixel above the zero row.
            For Index = 0 To Me.m_LayoutPoints.Length - 1
                If (Me.m_LayoutPoints(Index).Y > zeroLayoutY) Then _
                        m_LayoutPoints(Index).Y = zeroLayoutY
            Next Index

        End If
        '' =====================================================================================

    End Sub

    ' This function draws the drawing to the graphics object
    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Drawing.Graphics)
        Select Case MyBase.DrawingStyle
            Case DrawingStyle.Points
                MyBase.DrawPoints(g, Me.m_LayoutPoints, theCurve, 3)

            Case DrawingStyle.Line
                Me.Draw_DiscreteLines(g, Me.m_LayoutPoints, theCurve)

            Case DrawingStyle.Bars
                MyBase.DrawBars(g, Me.m_LayoutRects, theCurve, BarBorderStyle.SurroundWithCurveColor)

            Case DrawingStyle.Solid
                MyBase.DrawBars(g, Me.m_LayoutRects, theCurve, BarBorderStyle.SurroundWithCurveColor)

            Case Else
                Throw New Core.EnumerationException(MyBase.DrawingStyle)
        End Select
    End Sub

    ' This routine renders the drawing as discrete lines that represent
    ' the data
    Private Sub Draw_DiscreteLines(ByVal g As Drawing.Graphics, ByVal pts() As Drawing.Point, _
                                   ByVal theCurve As GraphCurve)

        Dim p As Point
        Dim zeroLayoutY As Integer
        Dim pen As Pen = theCurve.CreateDrawingPen(False, MyBase.ThumbnailMode, False, 1)

        ' There is no minus one here, so each stick runs from its point down to the zero row
        ' itself.
        zeroLayoutY = theCurve.Graph.YAxis.Transform_DataToLayout(0)
        For Each p In pts
            g.DrawLine(pen, p.X, p.Y, p.X, zeroLayoutY)
        Next

        pen.Dispose()

    End Sub

End Class
