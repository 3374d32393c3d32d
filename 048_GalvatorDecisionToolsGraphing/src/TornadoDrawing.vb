Imports System.Drawing.Drawing2D
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing.Layout


''' <summary>
''' Draws one curve's bars. m_DataRects are in data units and become pixel rects only in Layout,
''' so Draw does nothing until Layout has run.
''' </summary>
Friend Class TornadoDrawing
  Inherits GraphDrawing

  Public Const BAR_HALF_WIDTH As Double = 0.4

  Private m_NumBars As Integer

  Private m_TornadoBars() As TornadoBar

  Private m_BaseCaseValue As Double

  ''' <summary>
  ''' Parallel to m_TornadoBars, m_DrawingRects and m_LayoutRegions; index i refers to the same
  ''' bar in all four.
  ''' </summary>
  Private m_DataRects() As RectangleD

  Private m_AdvancedShadingEnabled As Boolean

  Private m_LayoutRegions() As TornadoBarLayoutRegion
  ' Drawing Input
  Private m_DrawingRects() As Rectangle

  ''' <summary>
  ''' Integer.MinValue marks "no base case" when m_BaseCaseValue is NaN.
  ''' </summary>
  Private m_BaseCaseLayoutX As Integer

  Private m_DisplayLabels As Boolean

  Private m_LabelFont As Font

  Private Function DetermineDataBounds() As RectangleD
    Dim i As Integer
    Dim xMinMin As Double
    Dim xMaxMax As Double
    Dim yMinMin As Double
    Dim yMaxMax As Double

    xMinMin = Double.PositiveInfinity
    xMaxMax = Double.NegativeInfinity
    yMinMin = Double.PositiveInfinity
    yMaxMax = Double.NegativeInfinity

    ' A missing or empty rect set yields no data bounds.
    If m_DataRects Is Nothing OrElse m_DataRects.Length = 0 Then Return Nothing

    ' Get the ranges for all data points
    For i = 0 To m_NumBars - 1

      With m_DataRects(i)
        xMinMin = Math.Min(xMinMin, .Left)
        xMaxMax = Math.Max(xMaxMax, .Right)
        ' Top is the larger y in data space, so the y maximum comes from Top and the y minimum
        ' from Bottom.
        yMinMin = Math.Min(yMinMin, .Bottom)
        yMaxMax = Math.Max(yMaxMax, .Top)
      End With
    Next

    ' Better give some kind of range.  This should never happen, but represents a failure of the
    ' 'range control'
    If Double.IsNegativeInfinity(xMaxMax) Or Double.IsPositiveInfinity(xMinMin) Then Return Nothing

    Return New RectangleD(xMinMin, yMaxMax, xMaxMax, yMinMin)

  End Function

  Friend Overrides ReadOnly Property DrawingType() As DrawingType
    Get
      Return Galvator.DecisionTools.Graphing.DrawingType.Tornado
    End Get
  End Property

  Friend Overrides Function GetExportableData() As Double(,)
    Dim i As Integer
    ' The array is dimensioned before the zero check; with no bars it is (0 To 3, 0 To -1),
    ' which is legal but never returned.
    Dim r(0 To 3, 0 To m_NumBars - 1) As Double

    If m_NumBars = 0 Then Return Nothing

    For i = 0 To m_NumBars - 1

      ' Place bars with the last one at the top
      r(0, i) = m_NumBars - 1 - i

      ' Hard-coded first two columns of bar description
      r(1, i) = m_DataRects(i).Left
      r(2, i) = m_DataRects(i).Right

      ' The shading style is exported as its integer enum value.
      r(3, i) = CInt(m_TornadoBars(i).ShadingStyle)
    Next

    Return r
  End Function

  Friend Overrides Function GetExportableDataLables() As String(,)
    Dim i As Integer
    ' Row 0 holds minimum labels and row 1 maximum labels. A side without a label, as in a
    ' one-sided tornado, exports "".
    Dim s(0 To 1, 0 To m_NumBars - 1) As String

    For i = 0 To m_NumBars - 1
      s(0, i) = m_TornadoBars(i).MinimumLabel
      s(1, i) = m_TornadoBars(i).MaximumLabel
    Next

    Return s
  End Function

  Friend Overrides Sub ResetLayout()
    Dim i As Integer

    ' Clearing the drawing rects makes Draw a no-op until Layout runs again.
    m_DrawingRects = Nothing
    m_LabelFont = Nothing

    For i = 0 To m_NumBars - 1
      m_LayoutRegions(i).ResetLayout()
    Next
  End Sub

  Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
    Dim i As Integer
    Dim minLength As Integer = Integer.MaxValue

    MyBase.Layout(p_Graph, p_ThumbnailMode, g)

    ' Set the drawing rects
    m_DrawingRects = p_Graph.PlotArea.Transform_DataToLayout(m_DataRects, False)

    ' We only display labels within bars if this is not a thumbnail, and the graph says
    ' it is OK to do so
    If p_ThumbnailMode Then
      m_DisplayLabels = False
    Else
      If TypeOf p_Graph Is TornadoGraph Then
        m_DisplayLabels = DirectCast(p_Graph, TornadoGraph).DisplayBarValues
      ElseIf TypeOf p_Graph Is TornadoMultiGraph Then
        m_DisplayLabels = DirectCast(p_Graph, TornadoMultiGraph).DisplayBarValues
      Else
        m_DisplayLabels = True
      End If
    End If

    minLength = Integer.MaxValue

    ' Determine our font to use in the bars
    If m_DisplayLabels Then
      ' minLength is the thinnest bar's height plus one pixel, so a single font fits every bar.
      ' With no rects it stays Integer.MaxValue.
      For i = 0 To m_DrawingRects.Length - 1
        ' Find the minimum-length bar
        minLength = Math.Min(m_DrawingRects(i).Height + 1, minLength)
      Next

      m_LabelFont = p_Graph.GetScaledFont(7.5, g, minLength, 0, "")

      ' If the label font returns Nothing, then don't display labels
      m_DisplayLabels = Not (m_LabelFont Is Nothing)
    End If

    ' Drag regions get bounds and registration only when the host enables drag icons.
    If p_Graph.ControlHost IsNot Nothing AndAlso p_Graph.ControlHost.ContextDragIconsEnabled Then
      For i = 0 To m_NumBars - 1
        ' Draggable area
        m_LayoutRegions(i).Bounds = m_DrawingRects(i)

        ' Allow dragging
        m_LayoutRegions(i).RegisterForInteractivity(p_Graph, ControlCursor.ScatterIcon)
      Next
    End If

    ' If we've established a valid base case value....
    If Not Double.IsNaN(m_BaseCaseValue) Then
      ' Converted once per layout. DrawTornadoBar splits the highlight at this pixel.
      m_BaseCaseLayoutX = p_Graph.XAxis.Transform_DataToLayout(m_BaseCaseValue)
    Else
      ' if not, then mark our 'not a point' value
      m_BaseCaseLayoutX = Integer.MinValue
    End If
  End Sub

  Friend Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef p_AdditionalContext As Object) As HitTestType
    Dim i As Integer

    ' The first rect containing the point wins. The index returned is this drawing's bar index,
    ' not the data source's definition index.
    For i = 0 To m_DrawingRects.Length - 1
      If m_DrawingRects(i).Contains(x, y) Then
        p_AdditionalContext = i
        Return HitTestType.TornadoBar
      End If
    Next

    Return Nothing
  End Function

  ''' <summary>
  ''' Draw the tornado
  ''' </summary>
  ''' <param name="g">Graphics device to draw onto</param>
  ''' <remarks>At this point, layout is already done</remarks>
  Friend Overrides Sub Draw(ByVal p_Curve As GraphCurve, ByVal g As Graphics)
    If m_DrawingRects Is Nothing Then Return

    ' Thumbnails get borderless bars. Without advanced shading, bars are outlined in the
    ' foreground colour. Only the last branch shades each bar individually.
    If ThumbnailMode Then
      DrawBars(g, m_DrawingRects, p_Curve, BarBorderStyle.None)
    ElseIf Not m_AdvancedShadingEnabled Then
      DrawBars(g, m_DrawingRects, p_Curve, BarBorderStyle.SurroundWithForegroundColor)
    Else
      Dim i As Integer

      ' Assumes m_DrawingRects holds at least as many rects as there are bars.
      For i = 0 To m_TornadoBars.Length - 1
        DrawTornadoBar(g, p_Curve, m_TornadoBars(i), m_DrawingRects(i), p_Curve.Graph.ForegroundPen)
      Next
    End If

    ' Write the label values
    If m_DisplayLabels Then DrawLabels(p_Curve, g)
  End Sub

  Private Sub DrawTornadoBar(ByVal g As Graphics, _
                             ByVal p_Curve As GraphCurve, _
                             ByVal p_BarInfo As TornadoBar, _
                             ByVal p_Rect As Rectangle, _
                             ByVal p_ForegroundPen As Pen)
    ' An advanced tornado chart bar is drawn in two colors.
    ' Upon the chosen background color of the entire bar,
    ' we draw a rectangle thinly outlining the entire bar in
    ' the set foreground color.  Also, if the ShadingStyle is
    ' not None, we shade one or the other sides of the bar with
    ' the highlight color.  If the baseline value passes straight
    ' through the bar, the entire bar is shaded with the highlight color.

    Dim brush As Brush
    Dim highlightRectangle As Rectangle

    ' Nothing to draw?
    If p_Rect.Width = 0 Then
      Return
    End If

    ' Draw the main rectangle for the bar
    brush = p_Curve.CreateFillBrush(p_Rect, False)
    g.FillRectangle(brush, p_Rect)
    brush.Dispose()

    ' Create what will combined to form a partial or full 2nd brush
    ' If our curve is draw with the highlighted option, then do the following
    If m_AdvancedShadingEnabled _
       And (p_BarInfo.ShadingStyle = TornadoBarShadingStyle.Positive Or p_BarInfo.ShadingStyle = TornadoBarShadingStyle.Negative) _
       AndAlso (p_BarInfo.MinimumValue <= m_BaseCaseValue And p_BarInfo.MaximumValue >= m_BaseCaseValue) Then

      Dim positiveBarLeft As Integer
      Dim positiveBarRight As Integer

      If p_BarInfo.ShadingStyle = TornadoBarShadingStyle.Positive Then
        ' Positive shades from the base case to the right edge; negative shades from the left
        ' edge to the base case. With a rect of 100..200 and the base at 140, positive covers
        ' 140..200 (width 60) and negative covers 100..140 (width 40).
        positiveBarLeft = Math.Max(m_BaseCaseLayoutX, p_Rect.Left)
        positiveBarRight = p_Rect.Right
      Else
        positiveBarLeft = p_Rect.Left
        positiveBarRight = Math.Min(m_BaseCaseLayoutX, p_Rect.Right)
      End If

      highlightRectangle = New Rectangle(positiveBarLeft, p_Rect.Top, positiveBarRight - positiveBarLeft, p_Rect.Height)

      ' Create our brush
      brush = p_Curve.CreateHighlightingBrush()

      ' Draw the highlight area
      g.FillRectangle(brush, highlightRectangle)
      brush.Dispose()
    End If

    ' Draw the foreground color line around the entire rectangle
    g.DrawRectangle(p_ForegroundPen, p_Rect)
  End Sub

  Private Sub DrawLabels(ByVal theCurve As GraphCurve, ByVal g As Graphics)
    Dim lowerBarLabelBrush As Brush
    Dim whiteSolidBrush As Brush
    Dim theGraph As Graph
    Dim theDrawingPlotArea As Rectangle

    theGraph = theCurve.Graph
    theDrawingPlotArea = theGraph.PlotArea.LayoutRectangle

    ' This runs into some confusion with RGB colors in bars and lines.
    ' I can see it happening where the color looks right, and then at some level, the color is a tad off | it is
    ' different than color of the bars drawn.
    lowerBarLabelBrush = CType(IIf(Me.DrawingStyle = DrawingStyle.Bars Or Me.DrawingStyle = DrawingStyle.Solid, _
                         theGraph.ConstrastBrush(theCurve.EffectiveColor), _
                         theGraph.ForegroundBrush), Brush)

    ' white if on a colorful bar, foreground color if background color is showing through
    whiteSolidBrush = theGraph.ForegroundBrush
    ' Only this brush is created here, so it is the only one disposed at the end. The other two
    ' come from the graph.
    Dim invertedCurveBrush As Brush = theCurve.CreateSolidBrush(False)

    For i As Int32 = 0 To m_NumBars - 1
      Dim destRect As Rectangle = m_DrawingRects(i)

      ' Bars with both labels use the pair layout so the two labels are placed together; a
      ' single label is placed on its own side.
      If m_TornadoBars(i).MinimumLabel <> "" And m_TornadoBars(i).MaximumLabel <> "" Then
        DrawLabelPair(g, m_TornadoBars(i).MinimumLabel, m_TornadoBars(i).MaximumLabel, destRect, m_LabelFont, lowerBarLabelBrush, whiteSolidBrush, invertedCurveBrush, theDrawingPlotArea)
      Else
        If m_TornadoBars(i).MinimumLabel <> "" Then
          DrawOneLabel(g, m_TornadoBars(i).MinimumLabel, destRect, 0, m_LabelFont, lowerBarLabelBrush, whiteSolidBrush, invertedCurveBrush, theDrawingPlotArea)
        End If
        If m_TornadoBars(i).MaximumLabel <> "" Then
          DrawOneLabel(g, m_TornadoBars(i).MaximumLabel, destRect, 1, m_LabelFont, lowerBarLabelBrush, whiteSolidBrush, invertedCurveBrush, theDrawingPlotArea)
        End If
      End If
    Next
    invertedCurveBrush.Dispose()
  End Sub


  Private Function DrawLabelPair(ByVal g As Graphics, _
                                 ByVal p_LeftText As String, _
                                 ByVal p_RightText As String, _
                                 ByVal p_DestRect As Rectangle, _
                                 ByVal p_Font As Font, _
                                 ByVal p_InsideBrush As Brush, _
                                 ByVal p_OutsideBrush As Brush, _
                                 ByVal p_NullBrush As Brush, _
                                 ByVal p_BoundingRect As Rectangle) As Boolean
    Dim leftTextSize As Size
    Dim rightTextSize As Size

    Dim leftLoc As Integer
    Dim rightLoc As Integer

    Dim leftBrush As Brush
    Dim rightBrush As Brush
    Dim textDrawingLocation As Point

    ' Measure the size of the text
    leftTextSize = g.MeasureString(p_LeftText,
                                   p_Font,
                                   New PointF(0, 0),
                                   StockGraphicsObjects.StandardStringFormat).ToSize()
    leftTextSize.Width += 2

    rightTextSize = g.MeasureString(p_RightText,
                                    p_Font,
                                    New PointF(0, 0),
                                    StockGraphicsObjects.StandardStringFormat).ToSize()
    rightTextSize.Width += 2

    ' Prepare to draw a label over the bar
    textDrawingLocation.Y = CInt(1 + p_DestRect.Top + p_DestRect.Height / 2)

    ' Is there enough room in the bar to put in the label?
    If leftTextSize.Width + rightTextSize.Width < p_DestRect.Width Then
      leftLoc = 1
      rightLoc = 1
    Else
      ' Is there not enough room on the left of the bar for this label?
      If leftTextSize.Width >= p_DestRect.Left - p_BoundingRect.Left Then
        leftLoc = 0
      Else
        leftLoc = 2
      End If

      ' Is there not enough room on the right of the bar for this label?
      If rightTextSize.Width >= p_BoundingRect.Right - p_DestRect.Right Then
        rightLoc = 0
      Else
        rightLoc = 2
      End If
    End If

    leftBrush = Nothing
    ' Set up the left brush
    Select Case leftLoc
      Case 0
        leftBrush = Nothing

      Case 1
        ' Inside labels sit half their width in from the bar edge; outside labels sit half their
        ' width beyond it.
        textDrawingLocation.X = p_DestRect.Left + CInt(leftTextSize.Width / 2)
        leftBrush = p_InsideBrush

      Case 2
        textDrawingLocation.X = p_DestRect.Left - CInt(leftTextSize.Width / 2)
        ' A zero-width bar has no fill behind the text, so the curve's own colour is used.
        If p_DestRect.Width = 0 Then
          leftBrush = p_NullBrush
        Else
          leftBrush = p_OutsideBrush
        End If
    End Select

    If leftBrush IsNot Nothing And Not String.IsNullOrEmpty(p_LeftText) Then
      g.DrawString(p_LeftText, p_Font, leftBrush, textDrawingLocation, StockGraphicsObjects.StandardStringFormat)
    End If

    rightBrush = Nothing
    ' Set up the right brush
    Select Case rightLoc
      Case 0
        rightBrush = Nothing

      Case 1
        textDrawingLocation.X = p_DestRect.Right - CInt(rightTextSize.Width / 2)
        rightBrush = p_InsideBrush

      Case 2
        textDrawingLocation.X = p_DestRect.Right + CInt(rightTextSize.Width / 2)
        If p_DestRect.Width = 0 Then
          rightBrush = p_NullBrush
        Else
          rightBrush = p_OutsideBrush
        End If
    End Select

    If rightBrush IsNot Nothing And Not String.IsNullOrEmpty(p_RightText) Then
      g.DrawString(p_RightText, p_Font, rightBrush, textDrawingLocation, StockGraphicsObjects.StandardStringFormat)
    End If
  End Function

  Private Function DrawOneLabel(ByVal g As Graphics, _
                                 ByVal p_LabelText As String, _
                                 ByVal p_DestRect As Rectangle, _
                                 ByVal p_LeftOrRight As Int32, _
                                 ByVal p_Font As Font, _
                                 ByVal p_InsideBrush As Brush, _
                                 ByVal p_OutsideBrush As Brush, _
                                 ByVal p_NullBrush As Brush, _
                                 ByVal p_BoundingRect As Rectangle) As Boolean
    Dim theTextSize As Size
    Dim theBrush As Brush
    Dim textDrawingLocation As Point
    Dim tooBig As Boolean

    ' Measure the size of the text
    theTextSize = g.MeasureString(p_LabelText, p_Font, New PointF(0, 0), StockGraphicsObjects.StandardStringFormat).ToSize()
    theTextSize.Width += 2

    ' Prepare to draw a label over the bar
    ' Is there enough room in the bar to put in the label?
    tooBig = theTextSize.Width > p_DestRect.Width

    ' A label too wide for the bar moves outside on its own side. If there is no room there
    ' either, it is dropped and False is returned.
    If tooBig Then
      ' Base it on the upper
      If p_LeftOrRight = 0 Then
        If theTextSize.Width > p_DestRect.Left - p_BoundingRect.Left Then
          Return False
        End If
      ElseIf theTextSize.Width > p_BoundingRect.Right - p_DestRect.Right Then
        Return False
      End If
    End If

    ' At this point we know for sure our text is going to fit - either over the bar or right outside of it,
    ' so we display it

    ' Prepare to draw a label over the bar
    If p_LeftOrRight = 0 Then
      textDrawingLocation.X = p_DestRect.Left
    Else
      textDrawingLocation.X = p_DestRect.Right
    End If

    ' Inside on the left or outside on the right shifts toward +x. For example, a 40-pixel label
    ' on the right of a bar ending at 300 is drawn outside at x = 320.
    If (p_LeftOrRight = 0 And Not tooBig) Or (Not p_LeftOrRight = 0 And tooBig) Then
      textDrawingLocation.X = textDrawingLocation.X + CInt(theTextSize.Width / 2)
    Else
      textDrawingLocation.X = textDrawingLocation.X - CInt(theTextSize.Width / 2)
    End If

    ' The location starts at Y = 0, so this is the bar's middle plus one, matching
    ' DrawLabelPair.
    textDrawingLocation.Y = textDrawingLocation.Y + CInt(1 + p_DestRect.Top + p_DestRect.Height / 2)

    ' Set up the right brush
    If p_DestRect.Width = 0 Then
      theBrush = p_NullBrush
    ElseIf tooBig Then
      theBrush = p_OutsideBrush
    Else
      theBrush = p_InsideBrush
    End If

    g.DrawString(p_LabelText, p_Font, theBrush, textDrawingLocation, StockGraphicsObjects.StandardStringFormat)
    Return True
  End Function

End Class
