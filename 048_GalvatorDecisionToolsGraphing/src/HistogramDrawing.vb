#Region "Option and Imports statements"

Option Explicit On
Option Strict On

Imports Galvator.DecisionTools.Core

#End Region

''' <summary>
''' Draws the bars that a CurveHistogram returns for a domain, as bars, an outline, a filled
''' area or bin-centre points.
''' </summary>
Friend NotInheritable Class HistogramDrawing
    Inherits GraphDrawing

    Private m_DataRects() As Core.RectangleD
    Private m_DrawingPoints() As Point
    Private m_DrawingRects() As Rectangle


    ' This is the smallest y value in the data set.
    '   It is relevant to determining y bounds for
    '   determining the lower bound of the y axis in
    '   logarithmic scaling.
    Private m_SmallestPositiveYValue As Double
    ''' <summary>
    ''' hist must not be Nothing. GetBars may return Nothing or an empty array, and either one
    ''' leaves the data bounds unset.
    ''' </summary>
    Public Sub New(ByVal drawingStyle As DrawingStyle, _
                   ByVal hist As CurveHistogram, _
                   ByVal domainMin As Double, _
                   ByVal domainMax As Double)

        ' Pass the drawing style to the base constructor
        MyBase.New(drawingStyle)


        ' Assign internal variables
        Me.m_DataRects = hist.GetBars(domainMin, domainMax)


        ' Assign internal variables
        Dim DataBounds As RectangleD = DetermineDataBounds()
        MyBase.SetDataBounds(DataBounds)

    End Sub

    Private Function DetermineDataBounds() As RectangleD

        Dim Index As Integer
        Dim DataYMin As Double = Double.NegativeInfinity
        ' This is set before the empty check, so with no bars the property stays positive
        ' infinity.
        Me.m_SmallestPositiveYValue = Double.PositiveInfinity

        If Me.m_DataRects Is Nothing OrElse Me.m_DataRects.Length = 0 _
                Then Return Nothing


        ' Find the top of the tallest bar
        For Index = 0 To Me.m_DataRects.Length - 1
            ' DataYMin collects the tallest bar top, which becomes the upper y-bound; y always
            ' starts at zero.
            DataYMin = Math.Max(DataYMin, Me.m_DataRects(Index).Top)
            If Me.m_DataRects(Index).Top > 0 Then
                Me.m_SmallestPositiveYValue = Math.Min(Me.m_SmallestPositiveYValue, Me.m_DataRects(Index).Top)
            End If
        Next
        If Double.IsNegativeInfinity(DataYMin) Then Return Nothing

        ' Set smallest positive y-value to zero if there is no such
        ' value.
        If Double.IsPositiveInfinity(Me.m_SmallestPositiveYValue) Then Me.m_SmallestPositiveYValue = 0.0

        ' Assign and RectangleD object representing DataBOunds.
        Dim DataBounds As New RectangleD(Me.m_DataRects(0).Left, DataYMin, _
                                         Me.m_DataRects(Me.m_DataRects.Length - 1).Right, 0)
        ' x spans the first bar's left edge to the last bar's right edge, which relies on
        ' GetBars emitting bars in bin order.
        Return DataBounds

    End Function

    ''' <summary>
    ''' This returns the smallest y-value in the data set, which is relevant
    '''   to data scaling in a logarithmic chart.
    ''' </summary>
    Friend ReadOnly Property SmallestPositiveYValue() As Double
        Get
            Return Me.m_SmallestPositiveYValue
        End Get
    End Property

    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return DrawingType.Histogram
        End Get
    End Property

    ' Returns the raw data used to represent the graph in the format
    ' dataArray(i, j). The first index i determines the coordinate (ie. x or y)
    ' while the second index j represents the individual data point.
    Friend Overrides Function GetExportableData() As Double(,)

        Dim NumDataPoints As Integer
        If (Me.m_DataRects Is Nothing) Then NumDataPoints = 0 Else NumDataPoints = Me.m_DataRects.Length
        If NumDataPoints = 0 Then Return Nothing

        Dim Index As Integer
        ' There is one column more than there are bars. Each column holds a left edge and a
        ' bar height, and the last holds the final right edge with height 0, so three bars
        ' give a 2 x 4 array.
        Dim ExportData(1, NumDataPoints) As Double
        For Index = 0 To (NumDataPoints - 1)
            ExportData(0, Index) = Me.m_DataRects(Index).Left
            ExportData(1, Index) = Me.m_DataRects(Index).Top
        Next Index
        ExportData(0, NumDataPoints) = Me.m_DataRects(NumDataPoints - 1).Right
        ExportData(1, NumDataPoints) = 0
        Return ExportData
    End Function


    ' This routine resets the layout of the drawing
    Friend Overrides Sub ResetLayout()
        Me.m_DrawingRects = Nothing
        Me.m_DrawingPoints = Nothing
    End Sub

    ' This routine lays out the drawing
    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, _
                        ByVal g As System.Drawing.Graphics)

        MyBase.Layout(p_Graph, p_ThumbnailMode, g)
        If (Me.m_DataRects Is Nothing) Then Return
        ' GetBars can return an empty array, so Length is checked as well as Nothing.
        If Me.m_DataRects.Length = 0 Then Return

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

    ' This routine lays out the drawing when points are drawn
    Public Sub Layout_Points(ByVal theGraph As Graph)
        Dim Index As Integer
        Dim numBins As Integer = Me.m_DataRects.Length
        Dim centerPoints(numBins - 1) As Core.PointD
        For Index = 0 To numBins - 1
            ' Each point sits at the bin centre and the bar top; a bin from 2 to 4 with height
            ' 0.3 gives (3, 0.3).
            centerPoints(Index).X = 0.5 * (Me.m_DataRects(Index).Left + Me.m_DataRects(Index).Right)
            centerPoints(Index).Y = Me.m_DataRects(Index).Top
        Next Index
        ' ************************************************************************************
        Me.m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(centerPoints, False, False, 0, 0)
        ' ************************************************************************************

    End Sub

    ' This routine lays out the drawing when lines or a solid area are used.
    Public Sub Layout_LineOrSolid(ByVal theGraph As Graph)
        Dim Index As Integer
        Dim numBins As Integer = Me.m_DataRects.Length

        ' ************************************************************************************
        Dim layoutPts() As Rectangle = _
                    theGraph.PlotArea.Transform_DataToLayout(Me.m_DataRects, False)
        ' ************************************************************************************

        Dim tmpPoints(2 * numBins + 2 - 1) As Point
        Dim tmpPointsIndex As Integer

        ' Make the drawing points
        tmpPointsIndex = 0
        ' The outline starts one pixel below the first bar's bottom, takes each bar's top-left
        ' and top-right corners, and ends one pixel below the last bar's bottom. For example,
        ' 2 bins give 6 points.
        tmpPoints(tmpPointsIndex).X = layoutPts(0).X
        tmpPoints(tmpPointsIndex).Y = layoutPts(0).Bottom + 1
        tmpPointsIndex += 1
        ' Neighbouring bars share an edge, so a change in height shows as a vertical run from
        ' one bar's right corner to the next bar's left corner.
        For Index = 0 To numBins - 1
            tmpPoints(tmpPointsIndex).X = layoutPts(Index).X
            tmpPoints(tmpPointsIndex).Y = layoutPts(Index).Y
            tmpPointsIndex += 1
            tmpPoints(tmpPointsIndex).X = layoutPts(Index).Right
            tmpPoints(tmpPointsIndex).Y = layoutPts(Index).Y
            tmpPointsIndex += 1
        Next Index
        tmpPoints(tmpPointsIndex).X = layoutPts(numBins - 1).Right
        tmpPoints(tmpPointsIndex).Y = layoutPts(numBins - 1).Bottom + 1


        Me.m_DrawingPoints = tmpPoints

    End Sub

    ' This routine lays out the drawing when bars are used.
    Public Sub Layout_Bars(ByVal theGraph As Graph)

        ' ************************************************************************************
        Me.m_DrawingRects = _
                    theGraph.PlotArea.Transform_DataToLayout(Me.m_DataRects, False)
        ' ************************************************************************************

    End Sub

    ' This routine draws the drawing to the graphics object
    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Drawing.Graphics)
        Select Case MyBase.DrawingStyle
            Case DrawingStyle.Points
                Me.Draw_Points(theCurve, g)
            Case DrawingStyle.Line
                Me.Draw_Line(theCurve, g)
            Case DrawingStyle.Bars
                Me.Draw_Bars(theCurve, g)
            Case DrawingStyle.Solid
                Me.Draw_Solid(theCurve, g)
            Case Else
                Throw New Core.EnumerationException(MyBase.DrawingStyle)
        End Select
    End Sub

    ' The following routine draws the drawing as points.
    Private Sub Draw_Points(ByVal theCurve As GraphCurve, ByVal g As Drawing.Graphics)
        ' Each Draw routine returns quietly when its layout has not run or was reset.
        If (Me.m_DrawingPoints Is Nothing) Then Return
        MyBase.DrawPoints(g, Me.m_DrawingPoints, theCurve, 3)
    End Sub

    ' The following routine draws the drawing as a line
    Private Sub Draw_Line(ByVal theCurve As GraphCurve, ByVal g As Drawing.Graphics)
        If (Me.m_DrawingPoints Is Nothing) Then Return
        MyBase.DrawPath(g, Me.m_DrawingPoints, theCurve)
    End Sub

    ' The following routine draws the drawing as bars
    Private Sub Draw_Bars(ByVal theCurve As GraphCurve, ByVal g As Drawing.Graphics)
        If (Me.m_DrawingRects Is Nothing) Then Return

        Dim borderStyle As BarBorderStyle
        ' Gradient-filled bars get no border; all others get an open-bottom border in the
        ' foreground colour.
        If (theCurve.FillStyle = FillStyle.GradientColor) Then
            borderStyle = BarBorderStyle.None
        Else
            borderStyle = BarBorderStyle.ForegroundColorWithOpenBottom
        End If

        MyBase.DrawBars(g, Me.m_DrawingRects, theCurve, borderStyle)
    End Sub

    ' The following routine draws the drawing as solid bars
    Private Sub Draw_Solid(ByVal theCurve As GraphCurve, ByVal g As Drawing.Graphics)
        If (Me.m_DrawingPoints Is Nothing) Then Return
        MyBase.FillPath(g, Me.m_DrawingPoints, theCurve)
    End Sub

End Class
