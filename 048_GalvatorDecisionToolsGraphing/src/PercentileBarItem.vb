Imports Galvator.DecisionTools.Graphing.Layout

''' <summary>
''' This class is one row under a chart, showing the share of a curve's distribution left of,
''' between, and right of the two delimiters. Editing a label moves the delimiters.
''' </summary>
Friend NotInheritable Class PercentileBarItem
  Dim m_PercentileBar As PercentileBar

  Dim m_DelimiterCollection As DistributionDelimiterCollection

  Dim m_SourceCurve As DistributedCurve

  Dim m_LeftPValue As Double
  Dim m_MiddlePValue As Double
  Dim m_RightPValue As Double

  Dim WithEvents m_LayoutRegion As Layout.LayoutRegion
  Dim WithEvents m_LeftPTextRegion As Layout.TextLayoutRegion
  Dim WithEvents m_MiddlePTextRegion As Layout.TextLayoutRegion
  Dim WithEvents m_RightPTextRegion As Layout.TextLayoutRegion

  Dim m_ShowRightInfiniteExtentArrow As Boolean
  Dim m_ShowLeftInfiniteExtentArrow As Boolean

  ''' <summary>
  ''' Initializes a new instance of the <see cref="PercentileBarItem" /> class.
  ''' </summary>
  ''' <param name="p_PercentileBar">The p_ percentile bar.</param>
  ''' <param name="p_SourceCurve">The p_ source curve.</param>
  Public Sub New(ByVal p_PercentileBar As PercentileBar,
                 ByVal p_SourceCurve As DistributedCurve)
    m_PercentileBar = p_PercentileBar
    m_DelimiterCollection = p_PercentileBar.DelimiterCollection
    m_SourceCurve = p_SourceCurve

    m_LayoutRegion = New Layout.LayoutRegion
    m_LeftPTextRegion = New Layout.TextLayoutRegion(m_DelimiterCollection, TextOrientation.Horizontal, StringAlignment.Center, True)
    m_MiddlePTextRegion = New Layout.TextLayoutRegion(m_DelimiterCollection, TextOrientation.Horizontal, StringAlignment.Center, True)
    m_RightPTextRegion = New Layout.TextLayoutRegion(m_DelimiterCollection, TextOrientation.Horizontal, StringAlignment.Center, True)
  End Sub

  ''' <summary>
  ''' Gets the graph.
  ''' </summary>
  ''' <value>The graph.</value>
  Public ReadOnly Property Graph() As Graph
    Get
      Return m_DelimiterCollection.Graph
    End Get
  End Property

#Region " State-Computation Methods "

  ''' <summary>
  ''' Calculates this instance.
  ''' </summary>
  Public Sub Calculate()
    m_LeftPValue = m_DelimiterCollection.LeftDelimiter.PValue(m_SourceCurve)
    ' The right share is what lies beyond the right marker, so it is the complement of that
    ' marker's cumulative P. For example, a left P of 0.05 and a right P of 0.95 give 5.0%, 90.0%
    ' and 5.0%.
    m_RightPValue = 1 - m_DelimiterCollection.RightDelimiter.PValue(m_SourceCurve)
    ' The middle share is derived so that the three shares always add up to 1.
    m_MiddlePValue = 1 - m_LeftPValue - m_RightPValue

    m_ShowLeftInfiniteExtentArrow = False
    m_ShowRightInfiniteExtentArrow = False
  End Sub

#End Region

#Region " Layout Methods "

  ''' <summary>
  ''' Resets the layout.
  ''' </summary>
  Public Sub ResetLayout()
    m_LayoutRegion.ResetLayout()
    m_LeftPTextRegion.ResetLayout()
    m_MiddlePTextRegion.ResetLayout()
    m_RightPTextRegion.ResetLayout()
  End Sub

  ''' <summary>
  ''' Layouts the specified g.
  ''' </summary>
  ''' <param name="g">The g.</param>
  ''' <param name="sourceRect">The source rect.</param>
  Public Sub Layout(ByVal g As Graphics,
                    ByRef sourceRect As Rectangle)
    Dim labelHeight As Integer = DrawingSupport.FontHeight(m_DelimiterCollection.Font, g, True)
    ' The bar takes one label-height strip from the top of the source rectangle.
    m_LayoutRegion.LayoutFromSource(sourceRect, labelHeight, RectangleSupport.RectangleSide.Top)
    m_LayoutRegion.RegisterForInteractivity(Graph)
  End Sub

  ''' <summary>
  ''' Layout_s the delimiter positioning.
  ''' </summary>
  ''' <param name="g">The g.</param>
  ''' <param name="delimiterBeingDragged">if set to <c>true</c> [delimiter being dragged].</param>
  ''' <param name="leftLayoutX">The left layout X.</param>
  ''' <param name="rightLayoutX">The right layout X.</param>
  Public Sub Layout_DelimiterPositioning(ByVal g As Graphics,
                                         ByVal delimiterBeingDragged As Boolean,
                                         ByVal leftLayoutX As Integer,
                                         ByVal rightLayoutX As Integer)
    ' This relies on Layout having already sized m_LayoutRegion for the current pass.
    Dim sourceRect As Rectangle = m_LayoutRegion.Bounds

    ' The three labels split the bar at the marker x positions: from the left edge to leftLayoutX,
    ' between the two markers, and from rightLayoutX to the right edge.
    m_LeftPTextRegion.LayoutText(g,
                                 m_LeftPValue.ToString("0.0%"),
                                 New Rectangle(sourceRect.Left,
                                               sourceRect.Top,
                                               leftLayoutX - sourceRect.Left,
                                               sourceRect.Height))
    m_LeftPTextRegion.RegisterForInteractivity(Graph, True, True)

    m_MiddlePTextRegion.LayoutText(g,
                                   m_MiddlePValue.ToString("0.0%"),
                                   New Rectangle(leftLayoutX,
                                                 sourceRect.Top,
                                                 rightLayoutX - leftLayoutX,
                                                 sourceRect.Height))
    m_MiddlePTextRegion.RegisterForInteractivity(Graph, True, True)

    m_RightPTextRegion.LayoutText(g,
                                  m_RightPValue.ToString("0.0%"),
                                  New Rectangle(rightLayoutX,
                                                sourceRect.Top,
                                                sourceRect.Right - rightLayoutX,
                                                sourceRect.Height))
    m_RightPTextRegion.RegisterForInteractivity(Graph, True, True)
  End Sub
#End Region

#Region " Painting Methods "

  ''' <summary>
  ''' Draws the specified g.
  ''' </summary>
  ''' <param name="g">The g.</param>
  Public Sub Draw(ByVal g As Graphics)
    g.DrawRectangle(Graph.ForegroundPen, m_LayoutRegion.Bounds)

    Dim centralLineY As Integer

    Dim pTextRect As Rectangle

    pTextRect = m_MiddlePTextRegion.MaximumBoundingRect
    ' Only the middle band, between the markers, is filled with the curve's colour. That brush is
    ' also needed for the middle text colour, so it lives until the end of Draw.
    Dim fillBrush As SolidBrush = m_SourceCurve.CreateSolidBrush(True)
    g.FillRectangle(fillBrush, pTextRect)
    g.DrawRectangle(Graph.ForegroundPen, pTextRect)

    'draw associated text:
    m_LeftPTextRegion.DrawText(g)
    m_MiddlePTextRegion.DrawText(g, fillBrush.Color, Graph.BackgroundColor)
    m_RightPTextRegion.DrawText(g)

    ' The sum is formed in Double so that Top + Bottom cannot overflow Integer. CInt rounds halves
    ' to even, so Top 10 and Bottom 31 give 20.
    centralLineY = CInt((CDbl(m_LayoutRegion.Bounds.Top) + CDbl(m_LayoutRegion.Bounds.Bottom)) / 2)

    'drop arrows down beyond the real bounds because these back the
    ' infinite extent endcap symbols; hence, they shouldn't have Interactivity:
    If m_ShowLeftInfiniteExtentArrow Then
      g.DrawLine(Graph.ForegroundPen,
                 m_LayoutRegion.Bounds.Left + 1,
                 centralLineY,
                 m_LayoutRegion.Bounds.Left + 5,
                 centralLineY)
      DrawingSupport.DrawHorizontalFilledTriangleSymbol(g,
                                                        2,
                                                        New Point(m_LayoutRegion.Bounds.Left - 1,
                                                                  centralLineY),
                                                        True,
                                                        Graph.BackgroundBrush,
                                                        Graph.ForegroundPen,
                                                        False)
    End If

    If m_ShowRightInfiniteExtentArrow Then
      g.DrawLine(Graph.ForegroundPen,
                 m_LayoutRegion.Bounds.Right - 1,
                 centralLineY,
                 m_LayoutRegion.Bounds.Right - 5,
                 centralLineY)
      DrawingSupport.DrawHorizontalFilledTriangleSymbol(g,
                                                        2,
                                                        New Point(m_LayoutRegion.Bounds.Right + 1,
                                                                  centralLineY),
                                                        False,
                                                        Graph.BackgroundBrush,
                                                        Graph.ForegroundPen,
                                                        False)
    End If

    ' This is the brush created at the top of Draw. It is disposed here because each Draw creates
    ' a new one.
    fillBrush.Dispose()
  End Sub

#End Region

#Region " Text Modification Event Handlers "

  ''' <summary>
  ''' Handles the TextChanged event of the m_LeftPTextRegion control.
  ''' </summary>
  ''' <param name="sender">The source of the event.</param>
  ''' <param name="ea">The <see cref="Galvator.DecisionTools.Graphing.Layout.TextChangedEventArgs" /> instance containing the event data.</param>
  Private Sub m_LeftPTextRegion_TextChanged(ByVal sender As Object,
                                            ByVal ea As Layout.TextChangedEventArgs) _
    Handles m_LeftPTextRegion.TextChanged
    Dim txtReg As Layout.TextLayoutRegion = CType(sender, Layout.TextLayoutRegion)
    Dim txt As String = Trim(ea.NewText)
    ' Labels are shown in "0.0%" format, so a trailing percent sign is stripped so that the
    ' displayed text can be re-entered as it stands.
    If txt.EndsWith("%") Then txt = Left(txt, Len(txt) - 1)

    ' Empty or non-numeric text cancels the edit and leaves the markers where they were.
    If Not IsNumeric(txt) Then
      ea.Cancel()
      Return
    End If
    ' The percentage becomes a probability, so "12.5" gives 0.125.
    Dim newValue As Double = CDbl(txt) / 100
    ' Values outside 0% to 100% cannot be a marker position and are rejected.
    If newValue < 0 Or newValue > 1 Then
      ea.Cancel()
      Return
    End If

    ' The left label's share equals the left marker's cumulative P, so it is passed through
    ' unchanged.
    m_DelimiterCollection.LeftDelimiter.SetPositionP(newValue, m_SourceCurve, False)
  End Sub

  ''' <summary>
  ''' Handles the TextChanged event of the m_MiddlePTextRegion control.
  ''' </summary>
  ''' <param name="sender">The source of the event.</param>
  ''' <param name="ea">The <see cref="Galvator.DecisionTools.Graphing.Layout.TextChangedEventArgs" /> instance containing the event data.</param>
  Private Sub m_MiddlePTextRegion_TextChanged(ByVal sender As Object,
                                              ByVal ea As Layout.TextChangedEventArgs) _
    Handles m_MiddlePTextRegion.TextChanged
    Dim txtReg As Layout.TextLayoutRegion = CType(sender, Layout.TextLayoutRegion)
    Dim txt As String = Trim(ea.NewText)
    If txt.EndsWith("%") Then txt = Left(txt, Len(txt) - 1)

    If Not IsNumeric(txt) Then
      ea.Cancel()
      Return
    End If
    Dim newValue As Double = CDbl(txt) / 100
    If newValue < 0 Or newValue > 1 Then
      ea.Cancel()
      Return
    End If

    ' Typing a middle share centres the band on P 0.5. For example, 90% places the markers at 0.05
    ' and 0.95, and 0% places both at 0.5.
    Dim l_LeftP As Double = 0.5 - (newValue / 2)
    Dim l_RightP As Double = 0.5 + (newValue / 2)
    m_DelimiterCollection.SetPValues(l_LeftP,
                                     l_RightP,
                                     m_SourceCurve)
  End Sub

  ''' <summary>
  ''' Handles the TextChanged event of the m_RightPTextRegion control.
  ''' </summary>
  ''' <param name="sender">The source of the event.</param>
  ''' <param name="ea">The <see cref="Galvator.DecisionTools.Graphing.Layout.TextChangedEventArgs" /> instance containing the event data.</param>
  Private Sub m_RightPTextRegion_TextChanged(ByVal sender As Object,
                                             ByVal ea As Layout.TextChangedEventArgs) _
    Handles m_RightPTextRegion.TextChanged
    Dim txtReg As Layout.TextLayoutRegion = CType(sender, Layout.TextLayoutRegion)
    Dim txt As String = Trim(ea.NewText)
    If txt.EndsWith("%") Then txt = Left(txt, Len(txt) - 1)

    If Not IsNumeric(txt) Then
      ea.Cancel()
      Return
    End If
    Dim newValue As Double = CDbl(txt) / 100
    If newValue < 0 Or newValue > 1 Then
      ea.Cancel()
      Return
    End If

    ' The right label shows the share beyond the marker, so typing 10% places the right delimiter
    ' at P 0.9.
    m_DelimiterCollection.RightDelimiter.SetPositionP(1 - newValue,
                                                      m_SourceCurve,
                                                      False)
  End Sub

#End Region

#Region " Context Menu "

  ''' <summary>
  ''' Contexts the menu display event.
  ''' </summary>
  ''' <param name="sender">The sender.</param>
  ''' <param name="ea">The <see cref="Galvator.DecisionTools.Graphing.Layout.DisplayContextMenuEventArgs" /> instance containing the event data.</param>
  Private Sub ContextMenuDisplayEvent(ByVal sender As Object,
                                      ByVal ea As Layout.DisplayContextMenuEventArgs) _
    Handles m_LayoutRegion.DisplayContextMenu,
    m_LeftPTextRegion.DisplayContextMenu,
    m_MiddlePTextRegion.DisplayContextMenu,
    m_RightPTextRegion.DisplayContextMenu
    'don't do anything for the middle p text region; the delimiter menu items handle
    ' all of its needs

    If sender Is m_LeftPTextRegion Or sender Is m_RightPTextRegion Then
      ' The clicked label is stored on the menu item so that the command knows which label to open
      ' for editing.
      ea.Menu.AddMenuItem(Graph,
                          "EditPercentileValue",
                          AddressOf Command_EditPercentileValue,
                          False,
                          True,
                          sender)
    End If
    ' Delimiter items are added for every region, including the middle label, which gets no edit
    ' item of its own.
    m_DelimiterCollection.AddContextMenuItems(ea.Menu)
  End Sub

  ''' <summary>
  ''' Commands the edit percentile value.
  ''' </summary>
  ''' <param name="sourceMenuItem">The source menu item.</param>
  Private Sub Command_EditPercentileValue(ByVal sourceMenuItem As ContextMenuItem)
    ' This is the label passed as sender when the item was added, so it is always a
    ' TextLayoutRegion.
    Dim txtReg As Layout.TextLayoutRegion = CType(sourceMenuItem.AssociatedObject, Layout.TextLayoutRegion)
    txtReg.EditText(Graph)
  End Sub
#End Region

End Class
