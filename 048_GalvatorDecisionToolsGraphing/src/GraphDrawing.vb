' Base class for one drawing inside a curve. It keeps the style, a formatting index, data bounds
' that derived classes supply through SetDataBounds, and the thumbnail flag that Layout records.
' It also offers protected helpers that derived Draw methods use to render points (as raw pixels
' or as symbols), bars, outlined paths and filled paths with the curve's pens and brushes.
' DrawPath reads the recorded thumbnail flag, so Layout needs to run before drawing for the pen to
' match the current mode.
Option Compare Binary
Option Explicit On
Option Strict On

Friend MustInherit Class GraphDrawing

#Region "MembersNew"
    ''' <summary>
    ''' Written only by Layout and read by DrawPath when it asks the curve for a pen. It stays False
    ''' until Layout has run.
    ''' </summary>
    Private m_ThumbnailMode As Boolean = False
#End Region

#Region "New"

    ''' <summary>
    ''' Drawings built with this constructor are not first-layer drawings. The formatting index
    ''' starts at 1 in both constructors.
    ''' </summary>
    Friend Sub New(ByVal p_DrawingStyle As DrawingStyle)
        m_FirstLayerDrawing = False
        m_DrawingStyle = p_DrawingStyle
        m_FormattingIndex = 1
    End Sub

    Friend Sub New(ByVal p_DrawingStyle As DrawingStyle, ByVal p_FirstLayerDrawing As Boolean)
        m_FirstLayerDrawing = p_FirstLayerDrawing
        m_DrawingStyle = p_DrawingStyle
        m_FormattingIndex = 1
    End Sub

#End Region

#Region "Members"
    Private m_FirstLayerDrawing As Boolean
    Private m_DrawingStyle As DrawingStyle
    ''' <summary>
    ''' Holds whatever SetDataBounds last stored. DrawingCollection.DataBounds unions these values
    ''' across all drawings of a curve.
    ''' </summary>
    Private m_DataBounds As RectangleD
    ''' <summary>
    ''' Passed to CreateDrawingPen in DrawPath, so changing it changes the pen used for outlined
    ''' paths.
    ''' </summary>
    Private m_FormattingIndex As Integer

#End Region

#Region "Needed in Derived Class"

    ''' <summary>Returns the type of drawing this is.</summary>
    ''' <value>A DrawingType enumerator</value>
    Friend MustOverride ReadOnly Property DrawingType() As DrawingType

    ''' <summary>Return the data of the drawing</summary>
    ''' <returns>A 2 dimensional array of data.</returns>
    Friend MustOverride Function GetExportableData() As Double(,)

#End Region

#Region "Obvious Needed Implementations"

    ''' <exclude/>
    Friend MustOverride Sub ResetLayout()

    ''' <exclude/>
    Friend MustOverride Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)

#End Region

#Region "Properties"
    ''' <exclude/>
    Friend ReadOnly Property FirstLayerDrawing As Boolean
        Get
            Return m_FirstLayerDrawing
        End Get
    End Property

    ''' <exclude/>
    Friend Property DrawingStyle() As DrawingStyle
        Get
            Return m_DrawingStyle
        End Get
        Set(ByVal Value As DrawingStyle)
            m_DrawingStyle = Value
        End Set

    End Property

    ''' <exclude/>
    Friend Property FormattingIndex() As Integer
        Get
            Return m_FormattingIndex
        End Get
        Set(ByVal Value As Integer)
            m_FormattingIndex = Value
        End Set

    End Property

    Friend ReadOnly Property DataBounds() As RectangleD
        Get
            Return m_DataBounds
        End Get
    End Property

    ''' <summary>
    ''' Protected, so only derived drawings can set the bounds that the collection later merges.
    ''' </summary>
    Protected Sub SetDataBounds(ByVal p_DataBounds As RectangleD)
        m_DataBounds = p_DataBounds
    End Sub

    Friend ReadOnly Property ThumbnailMode As Boolean
        Get
            Return m_ThumbnailMode
        End Get
    End Property
    ''' <summary>Return the data labels of the drawing</summary>
    ''' <returns>A 2 dimensional array of data labels</returns>
    Friend Overridable Function GetExportableDataLables() As String(,)
        ' The base class has no labels. DrawingInfo.DataLabels is therefore Nothing for any
        ' drawing that does not override this.
        Return Nothing
    End Function
#End Region

#Region "Layout"

    ''' <summary>Perform the initial layout of this drawing.</summary>
    Friend Overridable Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
        ' Records the mode for later use by DrawPath. An override that does not call this base
        ' method leaves the previous mode in place.
        m_ThumbnailMode = p_ThumbnailMode
    End Sub

#End Region

#Region "Hit Test"
    ''' <summary>Performs no hit test at all.</summary>
    Friend Overridable Function HitTest( _
        ByVal x As Integer, _
        ByVal y As Integer, _
        ByRef p_AdditionalContext As Object) As HitTestType

        ' The context is a ByRef output, so it is cleared even though no hit is reported.
        p_AdditionalContext = Nothing
        Return HitTestType.None

    End Function

#End Region

#Region "Draw"

    ''' <summary>Draw the given points on the given graphics context.</summary>
    ''' <param name="g">Graphics Context</param>
    ''' <param name="pts">Array of points</param>
    Protected Sub DrawPoints( _
        ByVal g As Graphics, _
        ByVal pts() As Point, _
        ByVal theCurve As GraphCurve, _
        ByVal p_PointSize As Integer)

        ' Do nothing if pts is nothing.
        If pts Is Nothing Then
            Exit Sub
        ElseIf pts.Rank <> 1 Then
            Throw New RankException()
        End If

        ' A point size of exactly 0 selects per-pixel drawing. Any other value, including a
        ' negative one, draws symbols of that size.
        If p_PointSize = 0 Then
            Draw_PixelPoints(pts, theCurve, g)
        Else
            Draw_SymbolPoints(pts, theCurve, g, p_PointSize)
        End If

    End Sub

    Private Sub Draw_SymbolPoints( _
        ByVal pts() As Point, _
        ByVal theCurve As GraphCurve, _
        ByVal g As Graphics, _
        ByVal p_PointSize As Integer)

        ' Local variables
        Dim j As Integer, restoreMode As Drawing2D.SmoothingMode
        Dim theFillBrush As Brush, theOutline As Pen, _
            theBGPen As Pen, theSymbol As PointStyle

        theSymbol = theCurve.PointStyle
        ' The brush and pen created here are disposed at the end of this method. The graph's
        ' foreground pen is not disposed here.
        theFillBrush = theCurve.CreateSolidBrush(False) ' point has no specific depth
        theOutline = theCurve.CreateSolidPen(False)
        theBGPen = theCurve.Graph.ForegroundPen


        restoreMode = g.SmoothingMode
        ' Antialiasing is used only for fewer than 1000 points. For example, 999 points are
        ' antialiased while 1000 points use HighSpeed.
        If pts.Length < 1000 Then
            g.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
        Else
            g.SmoothingMode = Drawing2D.SmoothingMode.HighSpeed
        End If

        ' Draw symbols.
        For j = 0 To pts.Length - 1
            DrawingSupport.DrawSymbol(g, theSymbol, p_PointSize, pts(j), _
                theFillBrush, theOutline, theBGPen, True)
        Next

        theFillBrush.Dispose()
        theOutline.Dispose()

        ' Restores the caller's smoothing mode so later drawing on the same context is unaffected.
        g.SmoothingMode = restoreMode
    End Sub

    Private Sub Draw_PixelPoints(ByVal pts() As Point, ByVal theCurve As GraphCurve, ByVal g As Graphics)
        ' Local variables
        Dim i As Integer

        ' The bytes are written in blue, green, red, alpha order, which is the in-memory layout of
        ' Format32bppArgb pixels.
        Dim theColor As Color = theCurve.Color

        Dim theAlpha As Byte = theColor.A
        Dim theRed As Byte = theColor.R
        Dim theGreen As Byte = theColor.G
        Dim theBlue As Byte = theColor.B

        Dim layoutXOffset As Integer, layoutYOffset As Integer
        Dim theBitmap As System.Drawing.Bitmap
        Dim bmpData As System.Drawing.Imaging.BitmapData
        Dim byteLength As Integer, ptr As Integer, stride As Integer
        Dim layoutRect As Rectangle
        Dim bitmapArray() As Byte

        ' The bitmap covers only the layout rectangle, while the points are in graph coordinates.
        ' The rectangle's top-left corner is therefore subtracted from each point.
        layoutRect = theCurve.Graph.LayoutRect

        layoutXOffset = layoutRect.Left
        layoutYOffset = layoutRect.Top

        'Create bitmap
        theBitmap = New Bitmap(layoutRect.Width, layoutRect.Height, System.Drawing.Imaging.PixelFormat.Format32bppArgb)
        ' The stride here is counted in pixels, not bytes, which gives byte index 4*(x + y*width).
        ' For example, with a width of 200 the point (10,3) lands at 4*(10+600) = 2440.
        stride = theBitmap.Width
        byteLength = 4 * theBitmap.Width * theBitmap.Height

        'Lock bitmap for access
        bmpData = theBitmap.LockBits(New Rectangle(0, 0, layoutRect.Width, layoutRect.Height), System.Drawing.Imaging.ImageLockMode.WriteOnly, System.Drawing.Imaging.PixelFormat.Format32bppArgb)

        ' A freshly allocated array is zero-filled, so every pixel that is not plotted stays fully
        ' transparent when the image is drawn over the graph.
        ReDim bitmapArray(0 To byteLength - 1)

        ' When the layout rectangle starts at (0,0), the offset subtraction is skipped. Both
        ' branches give the same index: with the rectangle at (50,20), the point (60,23) also maps
        ' to 4*(10+3*200) = 2440.
        If layoutXOffset = 0 And layoutYOffset = 0 Then
            'Set color values in array
            For i = 0 To pts.Length - 1
                ptr = 4 * (pts(i).X + (pts(i).Y * stride))
                bitmapArray(ptr) = theBlue
                bitmapArray(ptr + 1) = theGreen
                bitmapArray(ptr + 2) = theRed
                bitmapArray(ptr + 3) = theAlpha
            Next
        Else
            'Set color values in array, adjusting for plot area offset
            For i = 0 To pts.Length - 1
                ptr = 4 * ((pts(i).X - layoutXOffset) + ((pts(i).Y - layoutYOffset) * stride))
                bitmapArray(ptr) = theBlue
                bitmapArray(ptr + 1) = theGreen
                bitmapArray(ptr + 2) = theRed
                bitmapArray(ptr + 3) = theAlpha
            Next
        End If
        'Copy our array back into the bitmap
        System.Runtime.InteropServices.Marshal.Copy(bitmapArray, 0, bmpData.Scan0, byteLength)

        'Unlock bitmap
        theBitmap.UnlockBits(bmpData)

        'Draw onto screen
        g.DrawImage(theBitmap, layoutRect)

        'Dispose of our bitmap
        theBitmap.Dispose()

    End Sub

    Protected Sub DrawBars( _
        ByVal g As Graphics, _
        ByVal rects() As Rectangle, _
        ByVal theCurve As GraphCurve, _
        ByVal p_BarBorderStyle As BarBorderStyle)

        Dim theOutline As Pen
        Dim theBrush As Brush
        Dim theBGPen As Pen = theCurve.Graph.ForegroundPen

        ' Do nothing if rects is nothing.
        If rects Is Nothing Then
            Exit Sub
        End If

        theOutline = theCurve.CreateSolidPen(False)

        Dim i As Rectangle
        For Each i In rects
            ' Rectangles with a negative width or height are skipped entirely. Zero-sized ones are
            ' still processed.
            If i.Height >= 0 And i.Width >= 0 Then
                ' FillRectangle covers one row less than DrawRectangle would outline. Without a
                ' border, a bar of height 10 is therefore filled 11 rows tall to reach the same
                ' bottom edge. Only the loop's copy of the rectangle changes.
                If p_BarBorderStyle = BarBorderStyle.None Then i.Height += 1

                ' Anchors brush patterns at the bar's corner, so every bar starts its fill pattern
                ' the same way.
                g.RenderingOrigin = i.Location

                ' A new fill brush is created for each bar from that bar's own rectangle, then
                ' disposed right after filling.
                theBrush = theCurve.CreateFillBrush(i, False)
                g.FillRectangle(theBrush, i)
                theBrush.Dispose()

                Select Case p_BarBorderStyle
                    Case BarBorderStyle.SurroundWithCurveColor
                        g.DrawRectangle(theOutline, i)
                    Case BarBorderStyle.SurroundWithForegroundColor
                        g.DrawRectangle(theBGPen, i)
                    Case BarBorderStyle.ForegroundColorWithOpenBottom
                        ' A bar with a zero width or height gets one diagonal line in the curve
                        ' colour. Otherwise the bottom edge uses the curve colour and the other
                        ' three sides use the foreground pen.
                        If i.Width > 0 And i.Height > 0 Then
                            g.DrawLine(theOutline, i.Left, i.Bottom, i.Right, i.Bottom)
                            g.DrawLine(theBGPen, i.Left, i.Bottom, i.Left, i.Top)
                            g.DrawLine(theBGPen, i.Left, i.Top, i.Right, i.Top)
                            g.DrawLine(theBGPen, i.Right, i.Top, i.Right, i.Bottom)
                        Else
                            g.DrawLine(theOutline, i.Left, i.Bottom, i.Right, i.Top)
                        End If
                    Case BarBorderStyle.None
                        ' Do nothing
                    Case Else
                        ' An unknown style throws only after that bar has already been filled.
                        Throw New ArgumentOutOfRangeException("BarBorderStyle")
                End Select
            End If
        Next

        theOutline.Dispose()
    End Sub

    Protected Sub DrawPath( _
        ByVal g As Graphics, _
        ByVal thePath As System.Drawing.Drawing2D.GraphicsPath, _
        ByVal theCurve As GraphCurve)

        ' Do nothing if thePath is nothing.
        If thePath Is Nothing Then
            Exit Sub
        End If

        ' Draw it.
        Dim theOutline As Pen = theCurve.CreateDrawingPen(False, m_ThumbnailMode, False, m_FormattingIndex)
        g.DrawPath(theOutline, thePath)
        theOutline.Dispose()
    End Sub

    Protected Sub DrawPath( _
        ByVal g As Graphics, _
        ByVal pts() As Point, _
        ByVal theCurve As GraphCurve)

        ' Do nothing if pts is nothing.
        If pts Is Nothing Then
            Exit Sub
        ElseIf pts.Length = 0 Then
            Exit Sub
        End If

        ' Create a GraphicsPath.
        Dim thePath As New System.Drawing.Drawing2D.GraphicsPath()
        thePath.AddLines(pts)

        ' Draw it.
        DrawPath(g, thePath, theCurve)
        thePath.Dispose()
    End Sub

    Protected Sub FillPath( _
        ByVal g As Graphics, _
        ByVal thePath As System.Drawing.Drawing2D.GraphicsPath, _
        ByVal theCurve As GraphCurve)

        ' Do nothing if thePath is nothing.
        If thePath Is Nothing Then
            Exit Sub
        End If

        ' Create a filled area.
        Dim theBounds As Rectangle = Rectangle.Ceiling(thePath.GetBounds())
        ' Only the size grows; the origin stays put, so the brush area extends right and down. For
        ' example, bounds of 40x30 become 80x60.
        theBounds.Width *= 2 ' a massive slop factor to keep brush consistent
        theBounds.Height *= 2 ' a massive slop factor to keep brush consistent
        Dim theFill As Brush = theCurve.CreateFillBrush(theBounds, False) ' shade has no unique depth
        ' The one-pixel outline uses the fill brush itself, so the path's edge matches the fill.
        Dim theOutline As New Pen(theFill, 1)

        ' Draw the filled area and its outline.
        g.FillPath(theFill, thePath)
        g.DrawPath(theOutline, thePath)

        ' Clean up.
        theOutline.Dispose()
        theFill.Dispose()
    End Sub

    Protected Sub FillPath( _
        ByVal g As Graphics, _
        ByVal pts() As Point, _
        ByVal theCurve As GraphCurve)

        ' Create a GraphicsPath.
        Dim thePath As New System.Drawing.Drawing2D.GraphicsPath()
        ' The points go into a temporary path that is filled and then disposed. Unlike the
        ' DrawPath overload, this one has no check for a missing or empty array.
        thePath.AddLines(pts)

        ' Draw it.
        FillPath(g, thePath, theCurve)
        thePath.Dispose()
    End Sub

#End Region


End Class
