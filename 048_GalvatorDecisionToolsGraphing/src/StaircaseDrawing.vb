#Region "Option and Imports statements"

Option Explicit On
Option Strict On

Imports Core = Galvator.DecisionTools.Core

#End Region

''' <summary>
''' Draws step data in which each value holds from its x until the next point's x, as points, a
''' stepped line, a filled area or bars.
''' </summary>
Friend NotInheritable Class StaircaseDrawing
    Inherits GraphDrawing


    Private m_DataPoints() As Core.PointD
    Private m_DrawingPoints() As Point
    Private m_DrawingRects() As Rectangle
    Private m_UseSecondaryYAxis As Boolean


    ''' <summary>
    ''' The layouts join neighbouring points in array order, so the points are expected in
    ''' ascending x.
    ''' </summary>
    Friend Sub New(ByVal p_DrawingStyle As DrawingStyle, _
                   ByVal p_DataPoints() As Core.PointD, _
                   ByVal p_UseSecondaryYAxis As Boolean)

        ' Pass drawing style to constructor
        MyBase.New(p_DrawingStyle)

        ' ConstrUct a staircase drawing
        Me.m_UseSecondaryYAxis = p_UseSecondaryYAxis


        ' Note:  We must explicitly convert a "staircase solid drawing to
        ' a "solid drawing" because the actual "solid" part is added
        ' to this staircase drawing in the Layout_LineOrSolid routine.
        ' See the comments in the main drawing procedure for more details.
        If (p_DrawingStyle = DrawingStyle.Bars) Then _
            MyBase.DrawingStyle = DrawingStyle.Solid


        ' Assign internal variables
        Me.m_DataPoints = p_DataPoints


        ' Assign internal variables
        Dim DataBounds As Core.RectangleD = DetermineDataBounds()
        MyBase.SetDataBounds(DataBounds)

    End Sub

    ''' <summary>
    ''' Unlike the other drawings, y spans the data's own minimum and maximum rather than
    ''' starting at zero.
    ''' </summary>
    Private Function DetermineDataBounds() As Core.RectangleD
        Dim Index As Integer
        Dim DataXMin, DataXMax, DataYMin, DataYMax As Double
        DataXMin = Double.PositiveInfinity
        DataXMax = Double.NegativeInfinity
        DataYMin = Double.PositiveInfinity
        DataYMax = Double.NegativeInfinity
        If m_DataPoints Is Nothing OrElse m_DataPoints.Length = 0 _
                Then Return Nothing

        ' Find data boudns for the range.
        For Index = 0 To m_DataPoints.Length - 1
            DataXMin = Math.Min(DataXMin, Me.m_DataPoints(Index).X)
            DataXMax = Math.Max(DataXMax, Me.m_DataPoints(Index).X)
            DataYMin = Math.Min(DataYMin, Me.m_DataPoints(Index).Y)
            DataYMax = Math.Max(DataYMax, Me.m_DataPoints(Index).Y)
        Next Index


        ' Leave if we have no defined data bounds (the data bounds
        ' remain as null).
        If Double.IsNegativeInfinity(DataXMax) Or _
                Double.IsPositiveInfinity(DataXMin) _
                Then Return Nothing
        If Double.IsNegativeInfinity(DataYMax) Or _
                Double.IsPositiveInfinity(DataYMin) _
                Then Return Nothing

        ' Otherwise, set the data bounds
        Dim DataBounds As New Core.RectangleD(DataXMin, DataYMax, _
                                              DataXMax, DataYMin)
        Return DataBounds

    End Function


    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return DrawingType.Staircase
        End Get
    End Property

    ' Returns the raw data used to represent the graph in the format
    ' dataArray(i, j). The first index i determines the coordinate (ie. x or y)
    ' while the second index j represents the individual data point.
    Friend Overrides Function GetExportableData() As Double(,)

        Dim NumDataPoints As Integer
        If (Me.m_DataPoints Is Nothing) Then NumDataPoints = 0 Else NumDataPoints = Me.m_DataPoints.Length
        If NumDataPoints = 0 Then Return Nothing

        Dim Index As Integer
        Dim ExportData(1, NumDataPoints - 1) As Double
        For Index = 0 To (NumDataPoints - 1)
            ExportData(0, Index) = Me.m_DataPoints(Index).X
            ExportData(1, Index) = Me.m_DataPoints(Index).Y
        Next Index

        Return ExportData
    End Function


    ' This routine resets the layout of the drawing
    Friend Overrides Sub ResetLayout()
        Me.m_DrawingPoints = Nothing
        Me.m_DrawingRects = Nothing
    End Sub

    ' This routine lays out the drawing
    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, _
                        ByVal g As System.Drawing.Graphics)
        MyBase.Layout(p_Graph, p_ThumbnailMode, g)
        If (Me.m_DataPoints Is Nothing OrElse Me.m_DataPoints.Length = 0) Then Return

        Select Case MyBase.DrawingStyle

            Case DrawingStyle.Points
                Me.Layout_Points(p_Graph)

            Case DrawingStyle.Line
                Me.Layout_LineOrSolid(p_Graph)

            Case DrawingStyle.Bars
                Me.Layout_Bars(p_Graph)

            Case DrawingStyle.Solid
                Me.Layout_LineOrSolid(p_Graph)

            Case Else
                Throw New Core.EnumerationException(MyBase.DrawingStyle)
        End Select

    End Sub

    ' This routine lays out the drawing in the case where points are used.
    Private Sub Layout_Points(ByVal theGraph As Graph)

        ' ************************************************************************************
        Me.m_DrawingPoints = _
                theGraph.PlotArea.Transform_DataToLayout( _
                            Me.m_DataPoints, Me.m_UseSecondaryYAxis, True, 0, 0)
        ' ************************************************************************************
    End Sub

    ' This routine lays out the drawing in the case where bars are plotted.
    Private Sub Layout_Bars(ByVal theGraph As Graph)
        Dim index, arraySize As Integer
        Dim layoutPts() As Point
        Dim rightEndOfBarArea As Integer
        Dim zeroLayoutY As Integer

        ' Note m_DataPoints should be nonempty.
        arraySize = Me.m_DataPoints.Length
        ' The bar for the last point runs 25 pixels past the plot area's right edge.
        rightEndOfBarArea = theGraph.PlotArea.LayoutRectangle.Right + 25
        ReDim Me.m_DrawingRects(arraySize - 1)

        ' ************************************************************************************
        layoutPts = _
            theGraph.PlotArea.Transform_DataToLayout(Me.m_DataPoints, _
                Me.m_UseSecondaryYAxis, False, 0, 0)
        zeroLayoutY = theGraph.YAxis.Transform_DataToLayout(0)
        ' ************************************************************************************


        ' For each but the last data point, the rectangle is the set of points which
        ' are below and right of the data point (but not right of the next data point)
        ' and above the horizontal axis.
        For index = 0 To arraySize - 2

            ' The bottom of the bar is determined by the y-location of the data point.
            ' The left edge is the x-coordinate of the data point.
            ' The width of the bar is the distance between the two data points.
            ' The height of the bar is the distance between the x-axis and the bar's bottom.
            With Me.m_DrawingRects(index)
                .Location = layoutPts(index)
                ' zeroLayoutY represents the y-location of the horizontal axis
                .Height = zeroLayoutY - layoutPts(index).Y
                ' Height is the pixel distance down to the zero row, since layout y grows
                ' downward; a point at y 40 with zero at 200 gives 160.
                .Width = layoutPts(index + 1).X - layoutPts(index).X
            End With
        Next index

        ' For the last data point, the rectangle is the set of points which are
        ' below and right of the data point (above the horizontal axis and to the
        ' right of the vertical axis).
        With Me.m_DrawingRects(arraySize - 1)
            .Location = layoutPts(arraySize - 1)
            .Height = zeroLayoutY - layoutPts(arraySize - 1).Y
            .Width = theGraph.PlotArea.LayoutRectangle.Right - layoutPts(arraySize - 1).X + 25
        End With
    End Sub

    ' This routine lays out the drawing when lines or a solid area is used.
    Private Sub Layout_LineOrSolid(ByVal theGraph As Graph)

        ' Prepare to lay out the langauges to be plotted as lines or solids
        Dim arraySize As Integer = Me.m_DataPoints.Length
        ' There are two slots per data point plus three closing corners, so two points give
        ' seven.
        Dim arraySize2 As Integer = 2 * arraySize + 3 ' should be >= 3

        ' Other relevant variables
        Dim i, j As Integer

        ' ****************************************************************************
        ' We transform the data points to layout points.
        Me.m_DrawingPoints = _
                    theGraph.PlotArea.Transform_DataToLayout(Me.m_DataPoints, _
                    Me.m_UseSecondaryYAxis, False, 0, 0)
        ' ****************************************************************************

        ReDim Preserve Me.m_DrawingPoints(arraySize2 - 1)

        ' Spread the points out into steps, working from the end
        For i = arraySize - 1 To 1 Step -1
            ' Working from the end keeps unread points intact. Point i moves to slot 2i+1, and
            ' slot 2i takes point i's x with the previous point's y, which forms the riser.
            j = 2 * i + 1
            Me.m_DrawingPoints(j) = Me.m_DrawingPoints(i)
            Me.m_DrawingPoints(j - 1).X = Me.m_DrawingPoints(i).X
            Me.m_DrawingPoints(j - 1).Y = Me.m_DrawingPoints(i - 1).Y
        Next i
        ' Point 0 is copied to slot 1, which frees slot 0 for the left extension.
        Me.m_DrawingPoints(1) = Me.m_DrawingPoints(0)

        ' The additional points complete the graph, starting at the lower left
        '    and going clockwise.
        Dim rect As Rectangle = theGraph.PlotArea.LayoutRectangle
        ' The 100-pixel overshoots place both ends and the closing bottom edge outside the
        ' plot rectangle. For two points the order is (L-100, y0), p0, (x1, y0), p1, (R+100,
        ' y1), (R+100, B+100), (L-100, B+100).
        Me.m_DrawingPoints(0).X = rect.Left - 100
        Me.m_DrawingPoints(0).Y = Me.m_DrawingPoints(1).Y
        Me.m_DrawingPoints(arraySize2 - 3).X = rect.Right + 100
        ' The right extension continues the last point's level, which is held in slot 2n-1.
        Me.m_DrawingPoints(arraySize2 - 3).Y = Me.m_DrawingPoints(arraySize2 - 4).Y
        Me.m_DrawingPoints(arraySize2 - 2).X = rect.Right + 100
        Me.m_DrawingPoints(arraySize2 - 2).Y = rect.Bottom + 100
        Me.m_DrawingPoints(arraySize2 - 1).X = rect.Left - 100
        Me.m_DrawingPoints(arraySize2 - 1).Y = rect.Bottom + 100


    End Sub

    ' This function draws the drawing to the graphics object
    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Drawing.Graphics)

        Select Case MyBase.DrawingStyle
            Case DrawingStyle.Points
                MyBase.DrawPoints(g, Me.m_DrawingPoints, theCurve, 3)
            Case DrawingStyle.Line
                ' The Line style draws the same point list as Solid, including the bottom
                ' corners outside the plot area.
                MyBase.DrawPath(g, Me.m_DrawingPoints, theCurve)

                ' Note that DrawingStyle.Bars was forced to be DrawingStyle.Solid in the
                ' constructor
            Case DrawingStyle.Bars
                MyBase.DrawBars(g, Me.m_DrawingRects, theCurve, BarBorderStyle.ForegroundColorWithOpenBottom)
            Case DrawingStyle.Solid
                If Me.m_DrawingPoints IsNot Nothing Then MyBase.FillPath(g, Me.m_DrawingPoints, theCurve)
        End Select

    End Sub

End Class
