Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing.Layout
Imports System.Drawing.Drawing2D
Imports System.Drawing

''' <summary>Represent the key -- graphical and textual -- representing each different procedure
''' available for a box graph </summary>
Friend Class BoxWhiskerLegend
    Inherits Legend

    'number of labels showing the different values returned by the graphs
    Private Const NUM_LABELS As Integer = 5

    'minimum legend height
    Private Const MINIMUM_LEGEND_HEIGHT As Integer = 120

    'distance from left, if the default bounds were to be applied
    Private Const LEFT_BORDER As Integer = 10

    'border between whiskers/bars and text inside the legend
    Private Const BORDER_BETWEEN_BAR_AND_LABELS As Integer = 5

    'width of box
    Private Const BOX_WIDTH As Integer = 25

    'bounds
    Private m_LeftBorder As Integer
    Private m_BorderBetweenBarAndLabels As Integer
    Private m_BoxWidth As Integer

    'layout objects
    Private m_Diagram As BoxWhiskerLayoutDefinition
    Private m_Labels(NUM_LABELS - 1) As TextLayoutRegion

#Region " Layout "
    Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
        MyBase.New(p_Graph, Nothing, gr)

        'set up text regions
        For p_Iter As Integer = 0 To 4
            ' The upper bound 4 must stay equal to NUM_LABELS - 1 or some regions stay Nothing.
            m_Labels(p_Iter) = New TextLayoutRegion(Me, TextOrientation.Horizontal, StringAlignment.Near, False)
        Next p_Iter
    End Sub

    Friend Overrides Sub ResetLayoutState()
        MyBase.ResetLayoutState()

        ' A new structure starts with empty rectangles and origin points until layout fills it in.
        m_Diagram = New BoxWhiskerLayoutDefinition

        'reset text regions
        For Each p_Label As TextLayoutRegion In m_Labels
            p_Label.ResetLayout()
        Next
    End Sub
#End Region

#Region " Text "
    Private ReadOnly Property ItemText(ByVal p_WhichItem As Integer) As String
        Get
            'return text based on what particular box-whisker value is displayed -- most specifically,
            'the box-whisker index (0-4) and whether it's discrete or percentile based
            Dim p_Graph As SummaryBoxWhiskerGraph = Me.Graph
            Dim p_SummaryStatistic As SummaryStatistic

            ' Items follow the export row order: whisker top, box top, centre, box bottom, whisker
            ' bottom; items 0 and 4, and 1 and 3, share a range and differ only in the flag.
            Select Case p_WhichItem
                Case 0
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromPercentileRange(p_Graph.WhiskerRange, True)
                Case 1
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromPercentileRange(p_Graph.BoxRange, True)
                Case 2
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromCenterlineStatistic(p_Graph.CenterlineStatistic)
                Case 3
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromPercentileRange(p_Graph.BoxRange, False)
                Case 4
                    p_SummaryStatistic = SummaryStatisticHelper.SummaryStatisticFromPercentileRange(p_Graph.WhiskerRange, False)
                Case Else
                    ' Any index outside 0 to 4 throws.
                    Throw New EnumerationException(p_WhichItem)
            End Select

            Return SummaryStatisticHelper.SummaryStatisticName(p_SummaryStatistic, Me.Graph)
        End Get
    End Property
#End Region

#Region " Drawing "
    ''' <summary>Draw the key </summary>
    ''' <param name="g">Graphics object to draw in</param>
    Friend Overrides Sub DrawLegend(ByVal g As System.Drawing.Graphics)
        ' The sample box takes its colours from the first curve only.
        Dim theCurve As GraphCurve = Me.Graph.Curves(0)

        'brush used to fill the drawing
        Dim theFillBrush As Brush

        'brushes/pens for drawing box
        Dim theInteriorLinePen As Pen
        Dim theExteriorLinePen As Pen

        'text
        Dim theText As TextLayoutRegion
        theFillBrush = theCurve.CreateFillBrush(m_Diagram.BoxRectangle, True)
        theInteriorLinePen = New Pen(theCurve.ContrastColor)
        theInteriorLinePen.DashStyle = DashStyle.Dot
        theExteriorLinePen = New Pen(theCurve.Graph.ForegroundColor)
        theExteriorLinePen.DashStyle = DashStyle.Dot

        ' No label brush or font is given; the fresh layout made in ResetLayoutState has an empty
        ' LabelRectangle, so the label branch does not run for it.
        m_Diagram.Draw(g, Me.Graph.ForegroundPen, theInteriorLinePen, theExteriorLinePen, _
            theFillBrush, theCurve.Color, Nothing, Nothing)

        theFillBrush.Dispose()
        theInteriorLinePen.Dispose()
        theExteriorLinePen.Dispose()

        'draw each text element in the proper place
        For Each theText In m_Labels

            'DEBUG -- draw background rects
            If Me.Graph.DebugLayout Then
                theText.FillBoundsRectangle(g, Color.Aqua)
            End If

            theText.DrawText(g)
        Next theText

    End Sub

#End Region

End Class
