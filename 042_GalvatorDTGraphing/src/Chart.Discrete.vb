' Turns distribution data into on-screen graph pieces and handles the user's edits to them.
' PercentileBarItem reads the two delimiters of its collection against a source curve and shows a
' bar of three percentages (below the left delimiter, between the two, above the right one).
' Typing a new percentage into a cell moves the delimiters through the collection. Its caller runs
' Calculate, then Layout to claim a band of rows, then Layout_DelimiterPositioning to split that
' band at two x positions, then Draw. DiscreteLineDrawing takes raw data points, finds their data
' bounds once when built, and lays them out and draws them as points, vertical lines or bars
' rising from y = 0.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Layout

''' <summary>
''' Owns one layout region for the whole bar and three editable text regions, all sharing the
''' delimiter collection's settings.
''' </summary>
Friend NotInheritable Class PercentileBarItem

    Private m_PercentileBar As PercentileBar
    Private m_DelimiterCollection As DistributionDelimiterCollection
    Private m_SourceCurve As DistributedCurve

    Private m_LeftPValue As Double
    Private m_MiddlePValue As Double
    Private m_RightPValue As Double

    Private m_ShowRightInfiniteExtentArrow As Boolean
    Private m_ShowLeftInfiniteExtentArrow As Boolean

    Private WithEvents m_LayoutRegion As LayoutRegion
    Private WithEvents m_LeftPTextRegion As TextLayoutRegion
    Private WithEvents m_MiddlePTextRegion As TextLayoutRegion
    Private WithEvents m_RightPTextRegion As TextLayoutRegion

    Public Sub New(ByVal p_PercentileBar As PercentileBar, ByVal p_SourceCurve As DistributedCurve)

        m_PercentileBar = p_PercentileBar
        m_DelimiterCollection = p_PercentileBar.DelimiterCollection
        m_SourceCurve = p_SourceCurve

        m_LayoutRegion = New LayoutRegion()
        m_LeftPTextRegion = New TextLayoutRegion(m_DelimiterCollection, TextOrientation.Horizontal, StringAlignment.Center, True)
        m_MiddlePTextRegion = New TextLayoutRegion(m_DelimiterCollection, TextOrientation.Horizontal, StringAlignment.Center, True)
        m_RightPTextRegion = New TextLayoutRegion(m_DelimiterCollection, TextOrientation.Horizontal, StringAlignment.Center, True)

    End Sub

    Public ReadOnly Property Graph() As Graph
        Get
            Return m_DelimiterCollection.Graph
        End Get
    End Property

    ''' <summary>
    ''' Worked example: left PValue 0.05 and right PValue 0.95 give 0.05 on the left, 0.05 on the
    ''' right and 0.90 in the middle, so the three values always sum to 1.
    ''' </summary>
    Public Sub Calculate()

        m_LeftPValue = m_DelimiterCollection.LeftDelimiter.PValue(m_SourceCurve)
        m_RightPValue = 1 - m_DelimiterCollection.RightDelimiter.PValue(m_SourceCurve)
        m_MiddlePValue = 1 - m_LeftPValue - m_RightPValue

        ' Calculate clears both flags, and Draw draws an arrow only when its flag is True.
        m_ShowLeftInfiniteExtentArrow = False
        m_ShowRightInfiniteExtentArrow = False

    End Sub

    Public Sub ResetLayout()

        m_LayoutRegion.ResetLayout()
        m_LeftPTextRegion.ResetLayout()
        m_MiddlePTextRegion.ResetLayout()
        m_RightPTextRegion.ResetLayout()

    End Sub

    ''' <summary>
    ''' Claims a band one font line high on the top side of sourceRect. It must run before
    ''' Layout_DelimiterPositioning, which reads m_LayoutRegion.Bounds.
    ''' </summary>
    Public Sub Layout(ByVal g As Graphics, ByRef sourceRect As Rectangle)

        Dim percentileTextHeight As Integer = DrawingSupport.FontHeight(m_DelimiterCollection.Font, g, True)
        m_LayoutRegion.LayoutFromSource(sourceRect, percentileTextHeight, RectangleSupport.RectangleSide.Top)
        m_LayoutRegion.RegisterForInteractivity(Me.Graph)

    End Sub

    ''' <summary>
    ''' Splits the band into three cells at leftLayoutX and rightLayoutX. With bounds Left 100,
    ''' Right 500, leftLayoutX 180 and rightLayoutX 420, the cells are 80, 240 and 80 pixels wide.
    ''' Widths stay non-negative only while Left &lt;= leftLayoutX &lt;= rightLayoutX &lt;= Right.
    ''' </summary>
    Public Sub Layout_DelimiterPositioning(ByVal g As Graphics, ByVal delimiterBeingDragged As Boolean,
        ByVal leftLayoutX As Integer, ByVal rightLayoutX As Integer)

        Dim percentileLayoutRect As Rectangle = m_LayoutRegion.Bounds

        ' The "0.0%" format multiplies by 100, so 0.05 shows as "5.0%".
        m_LeftPTextRegion.LayoutText(g, m_LeftPValue.ToString("0.0%"),
                                     New Rectangle(percentileLayoutRect.Left,
                                                   percentileLayoutRect.Top,
                                                   leftLayoutX - percentileLayoutRect.Left,
                                                   percentileLayoutRect.Height))
        m_LeftPTextRegion.RegisterForInteractivity(Me.Graph, True, True)

        m_MiddlePTextRegion.LayoutText(g, m_MiddlePValue.ToString("0.0%"),
                                       New Rectangle(leftLayoutX,
                                                     percentileLayoutRect.Top,
                                                     rightLayoutX - leftLayoutX,
                                                     percentileLayoutRect.Height))
        m_MiddlePTextRegion.RegisterForInteractivity(Me.Graph, True, True)

        m_RightPTextRegion.LayoutText(g, m_RightPValue.ToString("0.0%"),
                                      New Rectangle(rightLayoutX,
                                                    percentileLayoutRect.Top,
                                                    percentileLayoutRect.Right - rightLayoutX,
                                                    percentileLayoutRect.Height))
        m_RightPTextRegion.RegisterForInteractivity(Me.Graph, True, True)

    End Sub

    ''' <summary>
    ''' Needs both layout passes first, since it draws from the regions' stored bounds.
    ''' </summary>
    Public Sub Draw(ByVal g As Graphics)

        g.DrawRectangle(Me.Graph.ForegroundPen, m_LayoutRegion.Bounds)

        ' The middle cell is filled with the curve's color and outlined, and its text is drawn
        ' with that color and the graph background color.
        Dim p_MiddlePRect As Rectangle = m_MiddlePTextRegion.MaximumBoundingRect
        Using curveBrush As SolidBrush = m_SourceCurve.CreateSolidBrush(True, False, False)

            g.FillRectangle(curveBrush, p_MiddlePRect)
            g.DrawRectangle(Me.Graph.ForegroundPen, p_MiddlePRect)

            m_LeftPTextRegion.DrawText(g)
            m_MiddlePTextRegion.DrawText(g, curveBrush.Color, Me.Graph.BackgroundColor)
            m_RightPTextRegion.DrawText(g)

            ' Adds the edges as Double so the sum can't overflow Integer. CInt rounds halves to
            ' even: Top 10 and Bottom 25 give 17.5, which becomes 18.
            Dim midY As Integer = CInt((CDbl(m_LayoutRegion.Bounds.Top) + CDbl(m_LayoutRegion.Bounds.Bottom)) / 2)
            If m_ShowLeftInfiniteExtentArrow Then
                'draw a little to the left to call attention to the arrow
                g.DrawLine(Me.Graph.ForegroundPen, m_LayoutRegion.Bounds.Left + 1, midY, m_LayoutRegion.Bounds.Left + 5, midY)
                ' The triangle sits one pixel outside the left edge, and the short line leads from
                ' inside the bar toward it.
                DrawingSupport.DrawHorizontalFilledTriangleSymbol(g, 2, New Point(m_LayoutRegion.Bounds.Left - 1, midY), True,
                                                                  Me.Graph.BackgroundBrush, Me.Graph.ForegroundPen, False)
            End If

            If m_ShowRightInfiniteExtentArrow Then
                'draw a little to the left to call attention to the arrow
                g.DrawLine(Me.Graph.ForegroundPen, m_LayoutRegion.Bounds.Right - 1, midY, m_LayoutRegion.Bounds.Right - 5, midY)
                ' Mirrors the left arrow: the tip sits one pixel past the right edge.
                DrawingSupport.DrawHorizontalFilledTriangleSymbol(g, 2, New Point(m_LayoutRegion.Bounds.Right + 1, midY), False,
                                                                  Me.Graph.BackgroundBrush, Me.Graph.ForegroundPen, False)
            End If

        End Using

    End Sub

    Private Sub m_LeftPTextRegion_TextChanged(ByVal sender As Object, ByVal ea As TextChangedEventArgs) Handles m_LeftPTextRegion.TextChanged

        Dim LTextRegion As TextLayoutRegion = CType(sender, TextLayoutRegion)

        ' Dropping one trailing "%" lets "12.5%" and "12.5" both parse. Anything non-numeric is
        ' cancelled, and the delimiter stays where it was.
        Dim newPString As String = Trim(ea.NewText)
        If newPString.EndsWith("%") Then newPString = Left(newPString, Len(newPString) - 1)

        If Not IsNumeric(newPString) Then
            ea.Cancel()
            Exit Sub
        End If

        ' The user types percent, so "12.5" becomes 0.125. Anything outside 0 to 100 percent is
        ' rejected.
        Dim newP As Double = CDbl(newPString) / 100
        If newP < 0 Or newP > 1 Then
            ea.Cancel()
            Exit Sub
        End If

        m_DelimiterCollection.LeftDelimiter.SetPositionP(newP, m_SourceCurve, False)

    End Sub

    Private Sub m_MiddlePTextRegion_TextChanged(ByVal sender As Object, ByVal ea As TextChangedEventArgs) Handles m_MiddlePTextRegion.TextChanged

        Dim MTextRegion As TextLayoutRegion = CType(sender, TextLayoutRegion)

        Dim newPString As String = Trim(ea.NewText)
        If newPString.EndsWith("%") Then newPString = Left(newPString, Len(newPString) - 1)

        If Not IsNumeric(newPString) Then
            ea.Cancel()
            Exit Sub
        End If

        Dim newP As Double = CDbl(newPString) / 100
        If newP < 0 Or newP > 1 Then
            ea.Cancel()
            Exit Sub
        End If

        ' A middle edit centers the interval on 0.5. For example, 90% gives a left p of 0.05 and a
        ' right p of 0.95, with both moved in a single SetPValues call.
        Dim newLeftP As Double = 0.5 - newP / 2
        Dim newRightP As Double = 0.5 + newP / 2

        m_DelimiterCollection.SetPValues(newLeftP, newRightP, m_SourceCurve)

    End Sub

    Private Sub m_RightPTextRegion_TextChanged(ByVal sender As Object, ByVal ea As TextChangedEventArgs) Handles m_RightPTextRegion.TextChanged

        Dim RTextRegion As TextLayoutRegion = CType(sender, TextLayoutRegion)

        Dim newPString As String = Trim(ea.NewText)
        If newPString.EndsWith("%") Then newPString = Left(newPString, Len(newPString) - 1)

        If Not IsNumeric(newPString) Then
            ea.Cancel()
            Exit Sub
        End If

        Dim newP As Double = CDbl(newPString) / 100
        If newP < 0 Or newP > 1 Then
            ea.Cancel()
            Exit Sub
        End If

        ' The right cell shows the upper tail, so a typed 5% places the right delimiter at p 0.95.
        m_DelimiterCollection.RightDelimiter.SetPositionP(1 - newP, m_SourceCurve, False)

    End Sub

    ''' <summary>
    ''' Handles context menu requests from all four regions. Only the left and right cells get the
    ''' edit item, while every sender gets the collection's own items.
    ''' </summary>
    Private Sub ContextMenuDisplayEvent(ByVal sender As Object, ByVal ea As DisplayContextMenuEventArgs) Handles m_LayoutRegion.DisplayContextMenu, m_LeftPTextRegion.DisplayContextMenu, m_MiddlePTextRegion.DisplayContextMenu, m_RightPTextRegion.DisplayContextMenu

        If sender Is m_LeftPTextRegion Or sender Is m_RightPTextRegion Then
            ' The sender is stored as the item's associated object, and
            ' Command_EditPercentileValue reads it back to know which cell to edit.
            ea.Menu.AddMenuItem(Me.Graph, "EditPercentileValue", AddressOf Command_EditPercentileValue, False, True, sender)
        End If

        m_DelimiterCollection.AddContextMenuItems(ea.Menu)

    End Sub

    Private Sub Command_EditPercentileValue(ByVal sourceMenuItem As ContextMenuItem)
        Dim theTextRegion As TextLayoutRegion = CType(sourceMenuItem.AssociatedObject, TextLayoutRegion)

        theTextRegion.EditText(Me.Graph)

    End Sub

End Class

''' <summary>
''' Draws discrete samples. The Points and Line styles keep pixel positions, while the Bars and
''' Solid styles also build one rectangle per sample down to the y = 0 baseline.
''' </summary>
Friend NotInheritable Class DiscreteLineDrawing : Inherits GraphDrawing

    Private m_DataPoints As PointD()
    Private m_LayoutPoints As Point()
    Private m_LayoutRects As Rectangle()

    Private m_SmallestPositiveYValue As Double

    Friend Sub New(ByVal p_DrawingStyle As DrawingStyle, ByVal p_DataPoints As PointD())

        MyBase.New(p_DrawingStyle)

        m_DataPoints = p_DataPoints
        SetDataBounds(DetermineDataBounds())

    End Sub

    ''' <summary>
    ''' Also refreshes m_SmallestPositiveYValue as a side effect. The result is an empty RectangleD
    ''' when there are no points, or when no y value is finite.
    ''' </summary>
    Private Function DetermineDataBounds() As RectangleD

        Dim xMin As Double = Double.PositiveInfinity
        Dim xMax As Double = Double.NegativeInfinity

        Dim ymax As Double = Double.NegativeInfinity
        m_SmallestPositiveYValue = Double.PositiveInfinity

        If (m_DataPoints Is Nothing) OrElse m_DataPoints.Length = 0 Then
            Return New RectangleD() 'data bounds is empty
        End If

        For idx As Integer = 0 To m_DataPoints.Length - 1
            xMin = Math.Min(xMin, m_DataPoints(idx).X)
            xMax = Math.Max(xMax, m_DataPoints(idx).X)

            'use only finite y values for data bounds
            If DoubleUtil.IsFinite(m_DataPoints(idx).Y) Then
                ymax = Math.Max(ymax, m_DataPoints(idx).Y)
            End If

            ' Example: y values {0, 3, 0.2, -1} give a smallest positive y of 0.2 and a ymax of 3.
            ' If no y value is positive, the smallest becomes 0.
            If m_DataPoints(idx).Y > 0 Then
                m_SmallestPositiveYValue = Math.Min(m_SmallestPositiveYValue, m_DataPoints(idx).Y)
            End If

        Next
        If Double.IsPositiveInfinity(m_SmallestPositiveYValue) Then
            m_SmallestPositiveYValue = 0
        End If

        If Double.IsNegativeInfinity(xMax) Or Double.IsPositiveInfinity(xMin) Then
            Return New RectangleD()
        End If

        If Double.IsNegativeInfinity(ymax) Then
            Return New RectangleD()
        End If

        ' Only ymax comes from the data; the other y argument is a fixed 0, so samples with y in
        ' {-2, 5} are bounded by 5 and 0.
        Return New RectangleD(xMin, ymax, xMax, 0)

    End Function

    Friend ReadOnly Property SmallestPositiveYValue() As Double
        Get
            Return m_SmallestPositiveYValue
        End Get
    End Property

    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return DrawingType.DiscreteLine
        End Get
    End Property

    ''' <summary>
    ''' Returns a 2 by count array, with x in row 0 and y in row 1 indexed by sample, or Nothing
    ''' when there are no points.
    ''' </summary>
    Friend Overrides Function GetExportableData() As Double(,)
        Dim count As Integer
        If m_DataPoints Is Nothing Then
            count = 0
        Else
            count = m_DataPoints.Length
        End If

        If count = 0 Then Return Nothing

        Dim returnValue As Double(,) = New Double(1, count - 1) {}
        For sampleNum As Integer = 0 To count - 1
            returnValue(0, sampleNum) = m_DataPoints(sampleNum).X
            returnValue(1, sampleNum) = m_DataPoints(sampleNum).Y
        Next

        Return returnValue
    End Function

    Friend Overrides Sub ResetLayout()

        m_LayoutPoints = Nothing
        m_LayoutRects = Nothing

    End Sub

    ''' <summary>
    ''' Leaves the layout arrays as they were when there is no data; ResetLayout is what sets them
    ''' to Nothing.
    ''' </summary>
    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)

        MyBase.Layout(p_Graph, p_ThumbnailMode, g)

        If m_DataPoints Is Nothing Then Exit Sub

        Select Case Me.DrawingStyle
            Case DrawingStyle.Points
                Layout_PointsOrLine(p_Graph)

            Case DrawingStyle.Line
                Layout_PointsOrLine(p_Graph)

            Case DrawingStyle.Bars
                Layout_BarsOrSolid(p_Graph)

            Case DrawingStyle.Solid
                Layout_BarsOrSolid(p_Graph)

            Case Else : Throw New ArgumentOutOfRangeException(Me.DrawingStyle.ToString())
        End Select

    End Sub

    ''' <summary>
    ''' In layout coordinates y grows downward, so clamping to bottomY pulls points that lie below
    ''' data 0 up to one pixel above the baseline. Example: a baseline at 300 gives bottomY 299, and
    ''' a point at 320 moves to 299. Only the Line style is clamped.
    ''' </summary>
    Private Sub Layout_PointsOrLine(ByVal theGraph As Graph)

        m_LayoutPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, False, False, 0, 0)

        If Me.DrawingStyle <> Galvator.DT.Graphing.DrawingStyle.Line Then Exit Sub

        Dim bottomY As Integer = theGraph.YAxis.Transform_DataToLayout(0) - 1

        For idx As Integer = 0 To m_LayoutPoints.Length - 1

            If m_LayoutPoints(idx).Y > bottomY Then
                m_LayoutPoints(idx).Y = bottomY
            End If
        Next

    End Sub

    Private Sub Layout_BarsOrSolid(ByVal theGraph As Graph)

        m_LayoutPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, False, False, 0, 0)

        Dim numSamples As Integer = m_LayoutPoints.Length

        If numSamples <= 0 Then Exit Sub

        Dim bottomY As Integer = theGraph.YAxis.Transform_DataToLayout(0) - 1

        For idx As Integer = 0 To m_LayoutPoints.Length - 1

            If m_LayoutPoints(idx).Y > bottomY Then
                m_LayoutPoints(idx).Y = bottomY
            End If
        Next

        ' Bars span from the clamped top down to baseY, so a sample at or below 0 still gets a bar
        ' one pixel tall.
        Dim baseY As Integer = theGraph.YAxis.Transform_DataToLayout(0)

        ' minWidth is the bar's half-width. Outside thumbnail mode it is 4 pixels, cut to a
        ' quarter of a data unit when that is smaller. With 10 pixels per unit, 4/10 > 0.25 gives
        ' CInt(2.5), which rounds to even as 2, so bars are 4 pixels wide; it never drops below 1.
        Dim minWidth As Integer
        If ThumbnailMode Then
            minWidth = 1
        Else
            minWidth = 4
            If minWidth / theGraph.XAxis.PixelsPerDataUnit > 0.25 Then minWidth = CInt(0.25 * theGraph.XAxis.PixelsPerDataUnit)
            If minWidth < 1 Then minWidth = 1
        End If
        m_LayoutRects = New Rectangle(numSamples - 1) {}
        For idx As Integer = 0 To numSamples - 1
            m_LayoutRects(idx) = New Rectangle(m_LayoutPoints(idx).X - minWidth, m_LayoutPoints(idx).Y, 2 * minWidth, baseY - m_LayoutPoints(idx).Y)
        Next

    End Sub

    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)

        Select Case Me.DrawingStyle
            ' Points are drawn with a size argument of 3.
            Case DrawingStyle.Points : DrawPoints(g, m_LayoutPoints, theCurve, 3)
            Case DrawingStyle.Line : Draw_DiscreteLines(g, m_LayoutPoints, theCurve)
            Case DrawingStyle.Bars : DrawBars(g, m_LayoutRects, theCurve, BarBorderStyle.SurroundWithCurveColor)
            Case DrawingStyle.Solid : DrawBars(g, m_LayoutRects, theCurve, BarBorderStyle.SurroundWithCurveColor)
            Case Else : Throw New ArgumentOutOfRangeException(Me.DrawingStyle.ToString())
        End Select

    End Sub

    ''' <summary>
    ''' Each sample becomes a vertical segment from its laid-out point to the layout y of data 0.
    ''' </summary>
    Private Sub Draw_DiscreteLines(ByVal g As Graphics, ByVal pts As Point(), ByVal theCurve As GraphCurve)

        Using theDrawingPen As Pen = theCurve.CreateDrawingPen(False, Me.ThumbnailMode, False, 1)

            Dim baseOfLinesY As Integer = theCurve.Graph.YAxis.Transform_DataToLayout(0)
            Dim currentPoint As Point
            For Each currentPoint In pts
                g.DrawLine(theDrawingPen, currentPoint.X, currentPoint.Y, currentPoint.X, baseOfLinesY)
            Next

        End Using

    End Sub

End Class
