Option Strict On
Option Explicit On


Imports Galvator.DT.Native8
Imports System.Drawing
Imports System.Drawing.Drawing2D


'Represents How to Draw the Data
'   Null, an array of Points, and array of Rectangles, an array of RectangleF's, Addl info for painting.
Friend MustInherit Class GraphDrawing
    ''' <summary>
    ''' Base for one curve's drawing: Layout turns data into layout-space geometry, Draw paints
    ''' it, and ResetLayout discards it so the next Layout rebuilds it.
    ''' </summary>
    Private m_FirstLayerDrawing As Boolean
    Private m_DrawingStyle As Graphing.DrawingStyle
    Private m_DataBounds As RectangleD


    Private m_FormattingIndex As Integer


    Private m_ThumbnailMode As Boolean = False


    Friend MustOverride ReadOnly Property DrawingType() As DrawingType

    'Required for XL Intreraction
    Friend MustOverride Function GetExportableData() As Double(,)

    'Discard all drawing data.
    Friend MustOverride Sub ResetLayout()

    'Draw the Curve at (x,y)
    Friend MustOverride Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)


    Friend Sub New(ByVal p_DrawingStyle As Graphing.DrawingStyle)
        m_FirstLayerDrawing = False
        m_DrawingStyle = p_DrawingStyle
        ' FormattingIndex starts at 1 and is passed on to the curve's drawing pen.
        m_FormattingIndex = 1
    End Sub


    Friend Sub New(ByVal p_DrawingStyle As Graphing.DrawingStyle, ByVal p_FirstLayerDrawing As Boolean)
        m_FirstLayerDrawing = p_FirstLayerDrawing
        m_DrawingStyle = p_DrawingStyle
        m_FormattingIndex = 1
    End Sub


    Friend ReadOnly Property FirstLayerDrawing() As Boolean
        Get
            Return (m_FirstLayerDrawing)
        End Get
    End Property


    Friend Property DrawingStyle() As Graphing.DrawingStyle
        Get
            Return m_DrawingStyle
        End Get
        Set(ByVal value As Graphing.DrawingStyle)
            m_DrawingStyle = value
        End Set
    End Property


    Friend Property FormattingIndex() As Integer
        Get
            Return m_FormattingIndex
        End Get
        Set(ByVal value As Integer)
            m_FormattingIndex = value
        End Set
    End Property


    Friend ReadOnly Property DataBounds() As RectangleD
        Get
            Return (m_DataBounds)
        End Get
    End Property


    Protected Sub SetDataBounds(ByVal p_DataBounds As RectangleD)
        m_DataBounds = p_DataBounds
    End Sub


    Friend ReadOnly Property ThumbnailMode() As Boolean
        Get
            Return (m_ThumbnailMode)
        End Get
    End Property

    'Required for XL Intreraction
    Friend Overridable Function GetExportableDataLables() As String(,)
        Return (Nothing)
    End Function

    'Collect information about where the drawing should appear, calculating info from the drawing.
    'The Additional stuff is included in case this procedure is overridden.
    'When Thumnail mode is triggered (p_thumbnailMode) be sure to update the layout to take into effect a smaller selected area.
    '   Essentially, this makes hazy lines thicker, and gives the thumbnail a more smooth look.
    Friend Overridable Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
        ' The thumbnail flag is kept so that DrawPath can pass it to the curve's pen.
        m_ThumbnailMode = p_ThumbnailMode
    End Sub


    '<remarks> Gets the item being hit test and sets it in the Details structure as well. </remarks>
    Friend Overridable Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef p_AdditionalContext As Object) As HitTestType
        ' By default nothing in a drawing can be hit.
        p_AdditionalContext = Nothing
        Return (HitTestType.None)
    End Function


    Protected Sub DrawPoints(ByVal g As Graphics, ByVal pts() As Point, ByVal theCurve As GraphCurve, ByVal p_PointSize As Integer)
        If pts Is Nothing Then Return
        If pts.Rank <> 1 Then Throw New RankException
        ' A point size of 0 means single pixels written into a bitmap; any other size draws a
        ' symbol per point.
        If p_PointSize = 0 Then
            'Draw X pt's
            Draw_PixelPoints(pts, theCurve, g)
        Else
            'Draw Symbol type Points...
            Draw_SymbolPoints(pts, theCurve, g, p_PointSize)
        End If
    End Sub


    Private Sub Draw_SymbolPoints(ByVal pts() As Point, ByVal theCurve As GraphCurve, ByVal g As Graphics, ByVal p_PointSize As Integer)
        Dim ps As PointStyle = theCurve.PointStyle
        Using b As Brush = theCurve.CreateSolidBrush(False, False, False)
            Using p As Pen = theCurve.CreateSolidPen(False)
                ' The foreground pen belongs to the graph and is not disposed here, unlike the
                ' brush and pen created above.
                Dim fg As Pen = theCurve.Graph.ForegroundPen
                Dim g_SmoothingMode As SmoothingMode = g.SmoothingMode
                ' Anti-aliasing is used only below 1000 points; larger sets draw with
                ' HighSpeed. The caller's smoothing mode is restored afterwards.
                If pts.Length < 1000 Then
                    g.SmoothingMode = SmoothingMode.AntiAlias
                Else
                    g.SmoothingMode = SmoothingMode.HighSpeed
                End If
                For i As Integer = 0 To pts.Length - 1
                    DrawingSupport.DrawSymbol(g, ps, p_PointSize, pts(i), b, p, fg, True)
                Next
                g.SmoothingMode = g_SmoothingMode
            End Using
        End Using
    End Sub


    Private Sub Draw_PixelPoints(ByVal pts() As Point, ByVal theCurve As GraphCurve, ByVal g As Graphics)
        ' Getting Color Values...
        Dim curCol As Color = theCurve.Color
        Dim colA As Byte = curCol.A
        Dim colR As Byte = curCol.R
        Dim colG As Byte = curCol.G
        Dim colB As Byte = curCol.B
        curCol = Nothing    '!!!

        ' Getting Drawing Location...
        Dim d_rect As Rectangle = theCurve.Graph.LayoutRect
        Dim d_left As Int32 = d_rect.Left
        Dim d_top As Int32 = d_rect.Top

        Using bmpOff As Bitmap = New Bitmap(d_rect.Width, d_rect.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Dim w As Int32 = bmpOff.Width
            Dim l As Int32 = (4 * bmpOff.Width * bmpOff.Height) - 1
            Dim i As Int32, i0 As Int32

            Dim bitmapdata As System.Drawing.Imaging.BitmapData = _
                        bmpOff.LockBits(New Rectangle(0, 0, _
                        d_rect.Width, d_rect.Height), System.Drawing.Imaging.ImageLockMode.WriteOnly, _
                        System.Drawing.Imaging.PixelFormat.Format32bppArgb)

            Dim pixelDataARGB(0 To l) As Byte

            If (d_left = 0) And (d_top = 0) Then

                ' Drawing Points (No Offset)...
                For i = 0 To pts.Length - 1

                    ' The row stride is taken as 4 * width, which holds for 32 bits per pixel.
                    ' Example: width 200, point (10, 3) gives byte 4 * (10 + 600) = 2440.
                    ' Every point must lie inside LayoutRect; the index is used as computed.
                    i0 = 4 * (pts(i).X + (pts(i).Y * w))

                    pixelDataARGB(i0) = colB
                    pixelDataARGB((i0 + 1)) = colG
                    pixelDataARGB((i0 + 2)) = colR
                    pixelDataARGB((i0 + 3)) = colA

                Next i

            Else

                ' Drawing Points (Offset)...
                For i = 0 To pts.Length - 1

                    ' Same index as the branch above, after shifting the point by the layout
                    ' rectangle's top-left corner so the bitmap's pixel 0 matches
                    ' LayoutRect.Location.
                    i0 = 4 * (pts(i).X - d_left + ((pts(i).Y - d_top) * w))

                    pixelDataARGB(i0) = colB
                    pixelDataARGB((i0 + 1)) = colG
                    pixelDataARGB((i0 + 2)) = colR
                    pixelDataARGB((i0 + 3)) = colA

                Next i

            End If

            ' Finializing...
            Runtime.InteropServices.Marshal.Copy(pixelDataARGB, 0, bitmapdata.Scan0, (l + 1))
            bmpOff.UnlockBits(bitmapdata)
            g.DrawImage(bmpOff, d_rect)

        End Using
    End Sub


    Protected Sub DrawBars(ByVal g As Graphics, ByVal rects() As Rectangle, ByVal theCurve As GraphCurve, ByVal p_BarBorderStyle As BarBorderStyle)
        Dim fg As Pen = theCurve.Graph.ForegroundPen
        If rects Is Nothing Then Return
        Using approxSolid As Pen = theCurve.CreateSolidPen(False)
            For Each r As Rectangle In rects
                ' Bars with negative width or height are skipped.
                If r.Height >= 0 And r.Width >= 0 Then
                    If p_BarBorderStyle = BarBorderStyle.None Then
                        ' Without a border the fill is made one pixel taller, so bars reach
                        ' the row a border line would otherwise cover.
                        r.Height = r.Height + 1
                    End If
                    ' Anchoring the rendering origin at each bar keeps the brush pattern
                    ' aligned to the bar rather than to the whole graphics surface.
                    g.RenderingOrigin = r.Location

                    Using b As Brush = theCurve.CreateFillBrush(r, False, False)
                        g.FillRectangle(b, r)
                    End Using

                    Select Case p_BarBorderStyle
                        Case BarBorderStyle.None
                        Case BarBorderStyle.SurroundWithCurveColor
                            g.DrawRectangle(approxSolid, r)
                        Case BarBorderStyle.SurroundWithForegroundColor
                            g.DrawRectangle(fg, r)
                        Case BarBorderStyle.ForegroundColorWithOpenBottom
                            'draw fg with open bottom if height>0
                            'if any corner on bottom, draw fg line on bottom
                            If r.Width > 0 And r.Height > 0 Then
                                g.DrawLine(approxSolid, r.Left, r.Bottom, r.Right, r.Bottom)
                                g.DrawLine(fg, r.Left, r.Bottom, r.Left, r.Top)
                                g.DrawLine(fg, r.Left, r.Top, r.Right, r.Top)
                                g.DrawLine(fg, r.Right, r.Top, r.Right, r.Bottom)
                            Else
                                g.DrawLine(approxSolid, r.Left, r.Bottom, r.Right, r.Top)
                            End If
                        Case Else
                            Throw New ArgumentOutOfRangeException("BarBorderStyle")
                    End Select
                End If
            Next
        End Using
    End Sub


    Protected Sub DrawPath(ByVal g As Graphics, ByVal thePath As GraphicsPath, ByVal theCurve As GraphCurve)
        If thePath Is Nothing Then Return
        Using p As Pen = theCurve.CreateDrawingPen(False, m_ThumbnailMode, False, m_FormattingIndex)
            g.DrawPath(p, thePath)
        End Using
    End Sub

    ''' <summary>
    ''' Collapses runs of consecutive points that share one X into at most four points: the
    ''' first, the lowest Y, the highest Y and the last. Example: X = 7 with Y 50, 40, 60, 45
    ''' stays 50, 40, 60, 45, and a run of 100 such points still yields only four. The output is
    ''' written into the same array it reads; each run writes no more points than it read, so a
    ''' write never overtakes the point about to be read.
    ''' </summary>
    Private Sub SimplifyPath(ByRef p_Path() As Point)
        'Get the horizontal extent of the points that are being plotted
        Dim localPath() As Point = p_Path.ToArray
        Dim LocalPathLength As Integer = localPath.Count

        'Reset the number of entries to zero; the lines will be re-added to this point
        '   Create this way the array is not reInstantiated.
        Dim lineLength As Integer = 0

        'Setup the working variables
        Dim currentX As Integer? = Nothing
        Dim currentYTop As Integer? = Nothing
        Dim currentYBottom As Integer
        Dim minY As Integer
        Dim maxY As Integer

        Dim AddLineFromArray = Sub(p_Point As Point)
                                   localPath(lineLength) = p_Point
                                   lineLength += 1
                               End Sub
        Dim ConfirmLine = Sub()
                              ' Runs of a single point leave currentYTop unset and add nothing
                              ' here; their only point was already added when the run started.
                              If currentYTop.HasValue Then
                                  'Set the end points in the line array to exactly where the line started...
                                  If minY < currentYBottom Then
                                      If minY < currentYTop Then
                                          AddLineFromArray(New Point(currentX.Value, minY))
                                      End If
                                  End If
                                  If maxY > currentYBottom Then
                                      If maxY > currentYTop Then
                                          AddLineFromArray(New Point(currentX.Value, maxY))
                                      End If
                                  End If
                                  If currentYTop.HasValue Then
                                      ' The run's last point is always re-added at the end, so
                                      ' the next segment starts exactly where the original
                                      ' line left this column.
                                      AddLineFromArray(New Point(currentX.Value, currentYTop.Value))
                                  End If
                                  currentX = Nothing
                                  currentYTop = Nothing
                              End If
                          End Sub

        For i As Integer = 0 To LocalPathLength - 1
            'Create a potential new array based on pixel, with the same array length of the path
            ' If the value does not change (either actually, or if the slope is zero)
            '   Then save off the same X value repeatedly getting min/max of the Y values 
            '   Yet, also save off what I consider the endpoint, once we've started a path at the first drawn point (lastX != x)
            '       This is so there are no discontinuities in the line -- the exact place the drawing ends MUST be drawn.
            Dim newX As Integer = localPath(i).X
            ' currentX starts as Nothing, and comparing Nothing yields Nothing, which If
            ' treats as False, so the first point always starts a new run.
            If currentX = newX Then
                'The value of the x is the same as in the last step, get min and max values of y
                Dim newY As Integer = localPath(i).Y
                currentYTop = newY
                'If we are plotting from left to right, than y in the code is flipped;
                '   The low number point (x+1) is at the top; the high number (x) is at the bottom.  Flip it if need be
                If newY < minY Then minY = newY
                If newY > maxY Then maxY = newY
            Else
                'The X Values is differnt, if the line was not closed, close it...
                ConfirmLine.Invoke()
                'Add the point, and set values for next time
                AddLineFromArray(localPath(i))
                currentX = localPath(i).X
                currentYBottom = localPath(i).Y
                minY = currentYBottom
                maxY = currentYBottom
            End If
        Next

        'Confirm the last line is drawn in (last step didn't trigger close)
        ConfirmLine.Invoke()

        'Set the path
        p_Path = localPath.Take(lineLength).ToArray
    End Sub


    Protected Sub DrawPath(ByVal g As Graphics, ByVal pts() As Point, ByVal theCurve As GraphCurve)
        If pts Is Nothing OrElse pts.Length = 0 Then Return

        'Simplify lines if absurd...
        If pts.Count > 5000 Then SimplifyPath(pts)

        Using thePath As New GraphicsPath
            thePath.AddLines(pts)
            DrawPath(g, thePath, theCurve)
        End Using
    End Sub


    Protected Sub FillPath(ByVal g As Graphics, ByVal thePath As GraphicsPath, ByVal theCurve As GraphCurve)
        If thePath Is Nothing Then Return
        ' The brush rectangle keeps the path's top-left corner with twice its width and
        ' height. Example: bounds 10, 20, 100 x 50 become 10, 20, 200 x 100.
        Dim fillBounds As Rectangle = Rectangle.Ceiling(thePath.GetBounds)
        fillBounds.Width = fillBounds.Width * 2
        fillBounds.Height = fillBounds.Height * 2
        Using b As Brush = theCurve.CreateFillBrush(fillBounds, False, False)
            ' The outline uses the fill brush, so the edge pixels match the fill.
            Using p As New Pen(b, 1.0F)
                g.FillPath(b, thePath)
                g.DrawPath(p, thePath)
            End Using
        End Using
    End Sub


    Protected Sub FillPath(ByVal g As Graphics, ByVal pts() As Point, ByVal theCurve As GraphCurve)
        Using thePath As New GraphicsPath
            thePath.AddLines(pts)
            FillPath(g, thePath, theCurve)
        End Using
    End Sub


End Class


Friend NotInheritable Class HistogramDrawing
    Inherits GraphDrawing

    'data space
    Private m_DataRects() As RectangleD

    Private m_DrawingPoints() As Point              'Points or a line.
    Private m_DrawingRects() As Rectangle           'Bars
    Private m_SmallestPositiveYValue As Double      'for LogY offset


    Public Sub New(ByVal drawingStyle As DrawingStyle, ByVal hist As CurveHistogram,
                    ByVal domainMin As Double, ByVal domainMax As Double)
        MyBase.New(drawingStyle)
        m_DataRects = hist.GetBars(domainMin, domainMax)
        SetDataBounds(DetermineDataBounds)
    End Sub


    Private Function DetermineDataBounds() As RectangleD
        Dim largestYValue As Double = Double.NegativeInfinity
        m_SmallestPositiveYValue = Double.PositiveInfinity
        If (m_DataRects Is Nothing) OrElse (m_DataRects.Length = 0) Then Return Nothing
        For i As Integer = 0 To m_DataRects.Length - 1
            largestYValue = Math.Max(largestYValue, m_DataRects(i).Top)
            ' Only tops above zero count here; this value supplies the offset for a
            ' logarithmic Y axis, and it is 0 when no bar is positive.
            If m_DataRects(i).Top > 0.0F Then m_SmallestPositiveYValue = Math.Min(m_SmallestPositiveYValue, m_DataRects(i).Top)
        Next
        'if largestY is ±Inf, then returns empty rect
        If Double.IsNegativeInfinity(largestYValue) Then Return Nothing
        If (Double.IsPositiveInfinity(m_SmallestPositiveYValue)) Then m_SmallestPositiveYValue = 0.0F
        ' X runs from the first bar's left to the last bar's right, so the bars are taken to
        ' be in ascending order; Y runs from 0 up to the tallest bar.
        Return New RectangleD(m_DataRects(0).Left, largestYValue, _
                              m_DataRects(m_DataRects.Length - 1).Right, 0.0F)
    End Function


    Friend ReadOnly Property SmallestPositiveYValue() As Double
        Get
            Return (m_SmallestPositiveYValue)
        End Get
    End Property


    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return (DrawingType.Histogram)
        End Get
    End Property


    Friend Overrides Function GetExportableData() As Double(,)
        Dim m As Int32
        If m_DataRects Is Nothing Then
            m = 0
        Else
            m = CInt(m_DataRects.Length)
        End If

        Select Case m
            Case 0
                Return (Nothing)
            Case Else
                ' m + 1 columns: row 0 holds each bar's left edge and row 1 its height, and
                ' the extra last column is the right edge of the last bar with height 0.
                ' Example: bars 0-1, 1-2, 2-3 with heights 4, 5, 6 export X 0, 1, 2, 3 and Y
                ' 4, 5, 6, 0.
                Dim a(1, m) As Double
                For i As Integer = 0 To m - 1   'not using linq to afarray for debug
                    a(0, i) = m_DataRects(i).Left
                    a(1, i) = m_DataRects(i).Top
                Next i
                a(0, m) = m_DataRects(m - 1).Right
                a(1, m) = 0.0F
                Return (a)
        End Select
    End Function


    Friend Overrides Sub ResetLayout()
        m_DrawingRects = Nothing
        m_DrawingPoints = Nothing
    End Sub


    Friend Overloads Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
        MyBase.Layout(p_Graph, p_ThumbnailMode, g)  'ignored for now.
        ' With no bars, the layout stays empty and every Draw style returns without painting.
        If m_DataRects Is Nothing OrElse m_DataRects.Length = 0 Then Return 'No layout if nothing to do

        'Layout Info
        Select Case DrawingStyle
            Case DrawingStyle.Points
                Layout_Points(p_Graph)
            Case DrawingStyle.Line, DrawingStyle.Solid
                Layout_LineOrSolid(p_Graph)
            Case DrawingStyle.Bars
                Layout_Bars(p_Graph)
            Case Else
                Throw New ArgumentOutOfRangeException(DrawingStyle.ToString)
        End Select
    End Sub


    Public Sub Layout_Points(ByVal theGraph As Graph)
        'as convenient points [LayoutSpace], 
        '   p_thePlotArea.Transform_DataToLayout(rects as double3D(n-1,4), tot the half)

        'Translate the data into a point array...0 to m-1 only.
        Dim m As Int32 = CInt(m_DataRects.Length)
        Dim pts(0 To m - 1) As PointD

        'Find the context for the bars
        For i As Integer = 0 To m - 1   'not using linq to afarray for debug
            ' One point per bar, at the middle of its top. Example: a bar from 2 to 4 with
            ' height 7 plots at (3, 7).
            pts(i).X = 0.5 * (m_DataRects(i).Left + m_DataRects(i).Right)
            pts(i).Y = m_DataRects(i).Top
        Next

        m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(pts, False, False, 0, 0)
    End Sub


    Public Sub Layout_LineOrSolid(ByVal theGraph As Graph)
        Dim m As Int32 = CInt(m_DataRects.Length)
        Dim tmpPts() As Rectangle = theGraph.PlotArea.Transform_DataToLayout(m_DataRects, False)
        'as rect (top, left points), and add pt (bottom of last rect), and pt (top of first rectangle)
        'In addition, special case if single point
        ReDim m_DrawingPoints(0 To 2 * m + 1)
        Dim q As Int32
        Dim ptsQ As Int32 = 0

        'Set the initial point;; less than the bottom of the first box, on the left
        m_DrawingPoints(ptsQ).X = tmpPts(0).X + 0
        m_DrawingPoints(ptsQ).Y = tmpPts(0).Bottom + 1
        ptsQ = ptsQ + 1

        'Set the rest of the Points going right to the other rectangle extreme...
        For q = 0 To m - 1
            m_DrawingPoints(ptsQ).X = tmpPts(q).X + 0
            m_DrawingPoints(ptsQ).Y = tmpPts(q).Y + 0
            ptsQ = ptsQ + 1
            m_DrawingPoints(ptsQ).X = tmpPts(q).Right + 0
            m_DrawingPoints(ptsQ).Y = tmpPts(q).Y + 0
            ptsQ = ptsQ + 1
        Next

        'Set the last point, less than the bottom of the first box, on the right
        m_DrawingPoints(ptsQ).X = tmpPts(m - 1).Right + 0
        m_DrawingPoints(ptsQ).Y = tmpPts(m - 1).Bottom + 1
    End Sub

    Public Sub Layout_Bars(ByVal theGraph As Graph)
        'as rects (not absolute corners), +0, +50%.
        'Need to test if less than one (always draw 1x1 points)
        'p_thePlotArea.Transform_DataToLayout(rects as double4D(n-1,4), tot the half)
        m_DrawingRects = theGraph.PlotArea.Transform_DataToLayout(m_DataRects, False)
    End Sub


    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        Select Case DrawingStyle
            Case DrawingStyle.Points
                Draw_Points(theCurve, g)
            Case DrawingStyle.Line
                Draw_Line(theCurve, g)
            Case DrawingStyle.Bars
                Draw_Bars(theCurve, g)
            Case DrawingStyle.Solid
                Draw_Solid(theCurve, g)
            Case Else
                Debug.Assert(False, "NO DRAW FOR OPTION")
                Throw New ArgumentOutOfRangeException(DrawingStyle.ToString)
        End Select
    End Sub


    Private Sub Draw_Points(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        If m_DrawingPoints Is Nothing Then Return
        DrawPoints(g, m_DrawingPoints, theCurve, 3)
    End Sub

    Private Sub Draw_Line(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        If (m_DrawingPoints Is Nothing) Then Return
        DrawPath(g, m_DrawingPoints, theCurve)
    End Sub

    Private Sub Draw_Bars(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        If (m_DrawingRects Is Nothing) Then Return

        Dim bbs As BarBorderStyle
        ' Gradient fills are drawn without borders; every other fill gets the open-bottom
        ' foreground border.
        If theCurve.FillStyle = Graphing.FillStyle.GradientColor Then
            bbs = BarBorderStyle.None
        Else
            bbs = BarBorderStyle.ForegroundColorWithOpenBottom
        End If

        DrawBars(g, m_DrawingRects, theCurve, bbs)
    End Sub


    Private Sub Draw_Solid(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        If (m_DrawingPoints Is Nothing) Then Return
        FillPath(g, m_DrawingPoints, theCurve)
    End Sub
End Class


Friend NotInheritable Class StaircaseDrawing
    Inherits GraphDrawing

    'data space
    Private m_DataPoints() As PointD 'value, count...

    Private m_DrawingPoints() As Point              'Points or a line.
    Private m_DrawingRects() As Rectangle           'Bars
    Private m_UseSecondaryYAxis As Boolean


    Friend Sub New(ByVal p_DrawingStyle As DrawingStyle, ByVal p_DataPoints() As PointD, ByVal p_UseSecondaryYAxis As Boolean)
        MyBase.New(p_DrawingStyle)
        m_UseSecondaryYAxis = p_UseSecondaryYAxis
        ' Bars requested for a staircase are drawn as Solid, so the Bars branches below run
        ' only if DrawingStyle is changed after construction.
        If p_DrawingStyle = DrawingStyle.Bars Then
            DrawingStyle = Graphing.DrawingStyle.Solid
        End If
        m_DataPoints = p_DataPoints
        SetDataBounds(DetermineDataBounds)
    End Sub


    Private Function DetermineDataBounds() As RectangleD
        Dim minX As Double = Double.PositiveInfinity
        Dim maxX As Double = Double.NegativeInfinity
        Dim minY As Double = Double.PositiveInfinity
        Dim maxY As Double = Double.NegativeInfinity
        If m_DataPoints Is Nothing OrElse m_DataPoints.Length = 0 Then Return Nothing
        For i As Integer = 0 To m_DataPoints.Length - 1
            minX = Math.Min(minX, m_DataPoints(i).X)
            maxX = Math.Max(maxX, m_DataPoints(i).X)
            minY = Math.Min(minY, m_DataPoints(i).Y)
            maxY = Math.Max(maxY, m_DataPoints(i).Y)
        Next
        'if largestY is ±Inf, then returns empty rect
        If Double.IsNegativeInfinity(maxX) Or Double.IsPositiveInfinity(minX) Then Return Nothing
        If Double.IsNegativeInfinity(maxY) Or Double.IsPositiveInfinity(minY) Then Return Nothing
        Return New RectangleD(minX, maxY, maxX, minY)
    End Function


    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return (DrawingType.Staircase)
        End Get
    End Property


    Friend Overrides Function GetExportableData() As Double(,)
        Dim m As Int32
        If m_DataPoints Is Nothing Then
            m = 0
        Else
            m = CInt(m_DataPoints.Length)
        End If
        Select Case m
            Case 0
                Return (Nothing)
            Case Else
                ' Exactly one column per data point; unlike the histogram there is no closing
                ' column.
                Dim a(1, m - 1) As Double
                For i As Integer = 0 To m - 1   'not using linq to afarray for debug
                    a(0, i) = m_DataPoints(i).X
                    a(1, i) = m_DataPoints(i).Y
                Next i
                Return (a)
        End Select
    End Function


    Friend Overrides Sub ResetLayout()
        m_DrawingPoints = Nothing
        m_DrawingRects = Nothing
    End Sub


    Friend Overloads Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
        MyBase.Layout(p_Graph, p_ThumbnailMode, g) 'base class remembers thumbnail mode.
        If m_DataPoints Is Nothing OrElse m_DataPoints.Length = 0 Then Return 'No layout if nothing to do

        Select Case (DrawingStyle)
            Case DrawingStyle.Points
                Layout_Points(p_Graph)
            Case DrawingStyle.Line
                Layout_LineOrSolid(p_Graph)
            Case DrawingStyle.Bars
                Layout_Bars(p_Graph)
            Case DrawingStyle.Solid
                Layout_LineOrSolid(p_Graph)
            Case Else
                Throw New ArgumentOutOfRangeException(DrawingStyle.ToString)
        End Select
    End Sub


    Private Sub Layout_Points(ByVal theGraph As Graph)
        'as convenient points [LayoutSpace], 
        '   p_thePlotArea.Transform_DataToLayout(pts as double3D(n-1,4), tot the half)
        m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, m_UseSecondaryYAxis, True, 0, 0)
    End Sub


    Private Sub Layout_Bars(ByVal theGraph As Graph)
        Dim m As Int32 = CInt(m_DataPoints.Length)
        Dim graphwidth As Int32 = theGraph.PlotArea.LayoutRectangle.Right + 25
        'as rects (not absolute corners), +0, +50% //
        'Need to test if less than one (always draw 1x1 points)
        ReDim m_DrawingRects(0 To m - 1)
        'p_thePlotArea.Transform_DataToLayout(rects as double4D(n-1,4), tot the half)
        Dim tmpPts() As Point = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, m_UseSecondaryYAxis, False, 0, 0)
        Dim yAxisLayout As Int32 = theGraph.YAxis.Transform_DataToLayout(0)
        Dim q As Int32
        For q = 0 To m - 2
            ' Each bar spans from its point to the next point's X and reaches down to the
            ' layout Y of data value 0.
            With m_DrawingRects(q)
                .Location = tmpPts(q)
                .Height = yAxisLayout - tmpPts(q).Y
                .Width = tmpPts(q + 1).X - tmpPts(q).X
            End With
        Next
        ' The last bar has no next point, so it extends 25 pixels past the plot area's right
        ' edge.
        With m_DrawingRects(m - 1)
            .Location = tmpPts(m - 1)
            .Height = yAxisLayout - tmpPts(m - 1).Y
            .Width = theGraph.PlotArea.LayoutRectangle.Right - tmpPts(m - 1).X + 25
        End With
    End Sub


    Private Sub Layout_LineOrSolid(ByVal theGraph As Graph)
        'as rect (top, left points), and add pt (bottom of last rect), and pt (top of first rectangle)
        'In addition, special case if single point
        Dim oldMCount As Int32 = m_DataPoints.Length
        Dim newMcount As Int32 = oldMCount * 2 + 3
        m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, m_UseSecondaryYAxis, False, 0, 0)
        ' Each data point q becomes a pair: (x of q, y of q - 1), then point q itself, giving
        ' a flat step followed by a rise. Walking q downward copies into index 2q + 1 and 2q,
        ' which are always above q, so no source point is overwritten before it is read.
        ' Example with two points P0, P1: 0 (left - 100, y0), 1 P0, 2 (x1, y0), 3 P1, 4 (right
        ' + 100, y1), 5 (right + 100, bottom + 100), 6 (left - 100, bottom + 100), seven
        ' points = 2 * 2 + 3.
        ReDim Preserve m_DrawingPoints(0 To newMcount - 1)

        'Copy
        Dim q As Int32, ptsQ As Int32
        For q = oldMCount - 1 To 1 Step -1
            ptsQ = 2 * q + 1
            m_DrawingPoints(ptsQ) = m_DrawingPoints(q)
            m_DrawingPoints(ptsQ - 1).X = m_DrawingPoints(q).X
            m_DrawingPoints(ptsQ - 1).Y = m_DrawingPoints(q - 1).Y
        Next

        'Set the first point
        m_DrawingPoints(1) = m_DrawingPoints(0)
        Dim thePlotBounds As Rectangle = theGraph.PlotArea.LayoutRectangle
        ' The first and last steps are stretched 100 pixels past the plot area on both sides,
        ' and the two final points drop 100 pixels below it, closing the region for the Solid
        ' fill. Line uses the same points.
        m_DrawingPoints(0).X = thePlotBounds.Left - 100
        m_DrawingPoints(0).Y = m_DrawingPoints(1).Y
        m_DrawingPoints(newMcount - 3).X = thePlotBounds.Right + 100
        m_DrawingPoints(newMcount - 3).Y = m_DrawingPoints(newMcount - 4).Y
        m_DrawingPoints(newMcount - 2).X = thePlotBounds.Right + 100
        m_DrawingPoints(newMcount - 2).Y = thePlotBounds.Bottom + 100
        m_DrawingPoints(newMcount - 1).X = thePlotBounds.Left - 100
        m_DrawingPoints(newMcount - 1).Y = thePlotBounds.Bottom + 100
    End Sub


    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        ' A style not listed here draws nothing, whereas HistogramDrawing throws for one.
        Select Case DrawingStyle
            Case DrawingStyle.Points
                DrawPoints(g, m_DrawingPoints, theCurve, 3)
            Case DrawingStyle.Line
                DrawPath(g, m_DrawingPoints, theCurve)
            Case DrawingStyle.Bars
                DrawBars(g, m_DrawingRects, theCurve, Graphing.BarBorderStyle.ForegroundColorWithOpenBottom) 'aCurve, middleofBar, the width as stair.
            Case DrawingStyle.Solid
                If m_DrawingPoints IsNot Nothing Then FillPath(g, m_DrawingPoints, theCurve)
        End Select
    End Sub


End Class
