''' <summary>
''' Sizes, lays out and paints a legend for a letter value plot: a nested stack of centred boxes
''' with text labels to their right. BeginLayout runs first, turning the fixed pixel constants into
''' font-scaled borders and checking that the requested size fits. PerformInternalLayout then uses
''' those scaled values to compute the box rectangles and place labels against their edges, and
''' DrawLegend paints the result. ResetLayoutState clears the diagram and every label so the
''' sequence can start again.
''' </summary>
Friend Class LetterValueLegend
    Inherits StandardLegend

    ' Constants
    Private Const NUM_LABELS As Integer = 8

    ' Minimum legend height when oriented on the right or left side of the plot
    Private Const MINIMUM_LEGEND_HEIGHT As Integer = 120
    Private Const LEFT_BORDER As Integer = 10
    Private Const BORDER_BETWEEN_BAR_AND_LABELS As Integer = 5
    Private Const INITIAL_BOX_WIDTH As Integer = 30

    Private m_LeftBorder As Integer
    Private m_BorderBetweenBarAndLabels As Integer
    Private m_InitialBoxWidth As Integer

    ' Partial layout state
    Private m_Diagram As SummaryLetterValueLayoutDefinition

    ' Complete layout state
    Private m_Labels(NUM_LABELS - 1) As Layout.TextLayoutRegion

    ' Constructor
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_Statistics As SelectableStatCollection, ByVal p_InfoPanelViews As Collection, ByVal gr As GraphReader)
        ' Call base constructor
        MyBase.New(p_Graph, p_Statistics, p_InfoPanelViews, gr, False)
        Dim i As Integer

        ' Every slot is filled here because ResetLayoutState and DrawLegend iterate the whole
        ' array and call members on each element.
        For i = 0 To NUM_LABELS - 1
            m_Labels(i) = New Layout.TextLayoutRegion(Me, Layout.TextOrientation.Horizontal, StringAlignment.Near, False)
        Next i
    End Sub

    ' Reset layout state in preparation for laying out this item from scratch
    Friend Overrides Sub ResetLayoutState()
        Dim l As Layout.TextLayoutRegion

        ' Reset layout state of contained items
        MyBase.ResetLayoutState()

        ' Reset partial and complete layout state
        m_Diagram = Nothing
        For Each l In m_Labels
            l.ResetLayout()
        Next l
    End Sub

    'Begin laying out the legend
    Friend Overrides Function BeginLayout(ByVal p_Graphics As Graphics, ByVal p_AvailableSize As Size, ByRef p_RequestedSize As Size, ByRef p_Position As LegendPosition) As Boolean
        Dim theFont As Font = MainFont
        Dim textHeight As Integer = DrawingSupport.FontHeight(theFont, p_Graphics, False)
        Dim longestString As Integer
        Dim requestedWidth, requestedHeight As Integer

        ' A legend left to choose its own side goes on the right, and the caller sees that choice
        ' through the ByRef argument.
        If p_Position = LegendPosition.Automatic Then
            p_Position = LegendPosition.Right
        End If

        ' maximum string width
        longestString = CInt(m_Labels.Select(Function(o, i) New With {.Index = i}).Max(Function(x) Math.Ceiling(p_Graphics.MeasureString(Me.ItemText(x.Index), theFont).Width)))

        ' Compute required width
        With Graph
            Dim scaling As Double = .FontScaling
            m_LeftBorder = CInt(scaling * LEFT_BORDER)
            m_BorderBetweenBarAndLabels = CInt(scaling * BORDER_BETWEEN_BAR_AND_LABELS)
            m_InitialBoxWidth = CInt(scaling * INITIAL_BOX_WIDTH)
            ' The box width is forced even; for example, at a scaling of 1.5 the border becomes
            ' 15, the gap CInt(7.5) = 8 and the box 45, bumped to 46.
            If m_InitialBoxWidth Mod 2 > 0 Then m_InitialBoxWidth += 1
            requestedWidth = m_LeftBorder + m_InitialBoxWidth + _
                             m_BorderBetweenBarAndLabels + longestString
            ' Height is the larger of the scaled minimum and five text lines; at scaling 1 with
            ' 16-pixel text, Max(120, 80) gives 120.
            requestedHeight = CInt(Math.Max(scaling * MINIMUM_LEGEND_HEIGHT, 5 * textHeight))
        End With

        ' If either dimension does not fit, False is returned and p_RequestedSize is left
        ' untouched.
        If requestedWidth > p_AvailableSize.Width Or requestedHeight > p_AvailableSize.Height Then
            Return False
        Else
            ' otherwise, assign the requested size
            p_RequestedSize = New Size(requestedWidth, requestedHeight)
            Return True
        End If
    End Function

    ' Perform internal layout
    Friend Overrides Sub PerformInternalLayout(ByVal p_Graphics As Graphics, ByVal p_LayoutRegion As Layout.LayoutRegion)
        With p_LayoutRegion.Bounds
            Dim labelY, labelX As Integer
            Dim baseFontHeight As Integer = DrawingSupport.FontHeight(MainFont, p_Graphics, False)
            ' The box count; labelY is the height left after reserving two font heights, split
            ' into four bands, so a 120-pixel region with 16-pixel text gives (120 - 32) \ 4 = 22.
            Dim maximumLevel As Integer = 4 ' Letter value max level

            ' compute the vertical midline of the diagram
            labelX = .Left + m_LeftBorder + (m_InitialBoxWidth - 1) \ 2
            ' Required height is precisely the same as the height of the
            ' details legend
            labelY = ((.Bottom - .Top) - 2 * baseFontHeight) \ maximumLevel

            With m_Diagram
                .CenterX = labelX
                .CenterLineWidth = 1
                .CenterY = (p_LayoutRegion.Bounds.Top + p_LayoutRegion.Bounds.Bottom) \ 2

                Dim rectangles() As Rectangle = New Rectangle(maximumLevel - 1) {}
                Dim currentWidth As Integer = m_InitialBoxWidth
                For i As Integer = 0 To maximumLevel - 1
                    ' Half-heights grow with the level while widths shrink to three quarters each
                    ' step; with labelY 22 and a 46-pixel start, deltas are 0, 15, 31, 46 and
                    ' widths 46, 34, 25, 18, so level 0 is a zero-height line at CenterY.
                    Dim delta As Integer = CInt((labelY * 2) * (i * 0.35))
                    rectangles(i) = New Rectangle(labelX - currentWidth \ 2, .CenterY - delta, currentWidth, delta * 2)
                    currentWidth = CInt(Math.Floor(currentWidth * 0.75))
                Next i
                .LetterRectangles = rectangles
            End With

            ' Handle the layout of the labels at each of the points
            labelX = p_LayoutRegion.Bounds.Left + m_LeftBorder + m_InitialBoxWidth + m_BorderBetweenBarAndLabels
            With m_Diagram
                ' Each label's top sits half a font height above a box edge so the text is centred
                ' on it: the median on the level-0 line, fourths on level 1 and summary letters on
                ' level 2, mirrored below and above; level 3 and indices 0, 6 and 7 get no
                ' position here.
                m_Labels(1).LayoutText(p_Graphics, Me.ItemText(1), New Point(labelX, .LetterRectangles(2).Bottom - baseFontHeight \ 2))
                m_Labels(2).LayoutText(p_Graphics, Me.ItemText(2), New Point(labelX, .LetterRectangles(1).Bottom - baseFontHeight \ 2))
                m_Labels(3).LayoutText(p_Graphics, Me.ItemText(3), New Point(labelX, .LetterRectangles(0).Top - baseFontHeight \ 2))
                m_Labels(4).LayoutText(p_Graphics, Me.ItemText(4), New Point(labelX, .LetterRectangles(1).Top - baseFontHeight \ 2))
                m_Labels(5).LayoutText(p_Graphics, Me.ItemText(5), New Point(labelX, .LetterRectangles(2).Top - baseFontHeight \ 2))
            End With
        End With
    End Sub

    Default Public ReadOnly Property ItemText(ByVal p_ItemIndex As Integer) As String
        Get
            Dim result As String = Nothing

            ' Basic text layout at each of the points
            Select Case p_ItemIndex
                ' Indices mirror around the median at 3, so each pair shares a resource key; any
                ' index outside 0 to 6 leaves the result as Nothing.
                Case 0, 6
                    ' This is specially composed to show the outlier count
                    result = Graph.GetString("SummaryLetterValue_Legend_Outlier")
                Case 1, 5
                    result = Graph.GetString("SummaryLetterValue_Legend_SummaryLetters")
                Case 2, 4
                    result = Graph.GetString("SummaryLetterValue_Legend_Fourths")
                Case 3
                    result = Graph.GetString("SummaryLetterValue_Legend_Median")
            End Select
            Return result
        End Get
    End Property

    ' Draw the legend
    Friend Overrides Sub DrawLegend(ByVal p_Graphics As Graphics)
        Dim svCurve As GraphCurve = Graph.Curves(0) ' Only 1 curve for letter value plots

        ' Diagram colours come from the graph's first curve: a dotted foreground pen, a dotted
        ' contrast-colour pen and the curve's fill colour.
        Using outlinePen As New Pen(svCurve.Graph.ForegroundColor) With {.DashStyle = Drawing2D.DashStyle.Dot}
            Using outlinePen2 As New Pen(svCurve.ContrastColor) With {.DashStyle = Drawing2D.DashStyle.Dot}
                m_Diagram.Draw(p_Graphics, Graph.ForegroundPen, outlinePen2, outlinePen, svCurve.Color, Nothing, Nothing, svCurve)
            End Using
        End Using

        For Each l As Layout.TextLayoutRegion In m_Labels
            ' In debug layout mode each label's bounds are filled aqua before its text is drawn.
            If Graph.DebugLayout Then
                l.FillBoundsRectangle(p_Graphics, Color.Aqua)
            End If
            l.DrawText(p_Graphics)
        Next l
    End Sub

End Class
