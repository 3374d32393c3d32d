''' <summary>
''' Draws the points of one scatter curve. It uses the noninteractive points style and reads the
''' data through the standardization flags fixed at construction.
''' </summary>
Friend NotInheritable Class ScatterDrawing
Inherits GraphDrawing

#Region " Class Definition "

    'Regardless of whether we render the ellipse or the points,
    'we need to handle the same number of points. [4/26/2007]	
    Private Const MAX_NUMBER_POINTS As Integer = 250000
    ''' <summary>
    ''' Shared by reference; the constructor does not copy it.
    ''' </summary>
    Private m_DataSource As ScatterDataSource
    Private m_StandardizeXValues As Boolean
    Private m_StandardizeYValues As Boolean
    ''' <summary>
    ''' Holds Nothing until Layout runs, and again after ResetLayout. Draw reads its Length, so
    ''' Layout must come first.
    ''' </summary>
    Private m_DrawingPoints() As Point
    ''' <summary>
    '''  Constructor.  The caller tells us whether or not to clone the data source.  We only need to
    ''' copy it if it is coming from the main data source on the graph, not from an Open in Results
    ''' or Formatter launch.  We don't save anything to the Graph object from the inside, so we don't
    ''' have to worry about having two separate threads read from the same DataSource objects.
    ''' </summary>
    ''' <param name="p_DataSource"></param>
    ''' <param name="p_StandardizeXValues"></param>
    ''' <param name="p_StandardizeYValues"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal p_DataSource As ScatterDataSource, ByVal p_StandardizeXValues As Boolean, _
               ByVal p_StandardizeYValues As Boolean)
        MyBase.New(DrawingStyle.Points_Noninteractive)
        m_DataSource = p_DataSource
        m_StandardizeXValues = p_StandardizeXValues
        m_StandardizeYValues = p_StandardizeYValues
        ' The bounds use the same standardization flags as Layout and GetExportableData, so the
        ' bounds, the plotted points and the exported data share one unit system.
        SetDataBounds(New RectangleD(m_DataSource.XMinimum(p_StandardizeXValues), _
            m_DataSource.YMaximum(p_StandardizeYValues), _
            m_DataSource.XMaximum(p_StandardizeXValues), _
            m_DataSource.YMinimum(p_StandardizeYValues)))
    End Sub

    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return Graphing.DrawingType.ScatterPoints
        End Get
    End Property

#End Region  'Class Definition 

#Region " Data Source and Layout "

    Friend Overrides Function GetExportableData() As Double(,)
        Return m_DataSource.DataArray(m_StandardizeXValues, m_StandardizeYValues)
    End Function

    Friend Overrides Sub ResetLayout()
        m_DrawingPoints = Nothing
    End Sub

    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
        MyBase.Layout(p_Graph, p_ThumbnailMode, g)
        ' The base layout runs first. The points are then rebuilt from the data each time, so a
        ' change to the plot area takes effect on the next Layout.
        m_DrawingPoints = p_Graph.PlotArea.Transform_DataToLayout(m_DataSource.DataArray(m_StandardizeXValues, _
            m_StandardizeYValues), False)
    End Sub

#End Region  'Data Source and Layout 

#Region " Rendering "

    ''' <summary>
    ''' This method is only called in two places: 1) in the Draw() method immediately below,
    ''' and in the SimulationDoneGraphic class, as it draws a ScatterGraph.
    ''' </summary>
    ''' <param name="theCurve"></param>
    ''' <param name="g"></param>
    ''' <remarks></remarks>
    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        'want to set QualityMode to a good value -- start here and then LOWER it as necessary
        Dim layoutRect As Rectangle = CType(theCurve.Graph.LayoutRect, Rectangle)

        'this holds the number of points per pixel between 0 and 100%. As the number of pixels
        'increases this should approach 0. If this number gets to low due to a large number of points
        'in a graph sized to be on a slide, draw time slows right down. Note that dic also used this
        'ratio to inform their various graphs. [4/19/2007]
        Dim pointPixelRatio As Double = CDbl(m_DrawingPoints.Length) / CDbl(layoutRect.Width * layoutRect.Height)

        ' Example: 1000 points in a 400x300 layout gives 1000/120000, about 0.0083, so quality 3
        ' unless in thumbnail mode. A zero-area layout makes the ratio Infinity or NaN. Every test
        ' below then fails and quality drops to 0.
        Dim qualityMode As Integer

        'the single most important component of the drawing time is the number of points.
        'However, the module ratio is also critical. here's the mapping between ratio and QM:
        'very low ratio--high quality: 0.01 QM=3
        'low ratio--reasonable quality: 0.025 QM = 2
        'moderate ratio-low quality: 0.04 QM = 1
        'high ratio--unacceptable quality: > 0.04 QM = 0

        If m_DrawingPoints.Length <= 1000 AndAlso pointPixelRatio < 0.01 AndAlso Not ThumbnailMode Then
            qualityMode = 3

            'Module Me.ratio: For > 500 to 100 the Np/pixel ratio drops from 2 to 0.02 fast and VERY linearly. after that to
            ' 500 the falloff continues but with a lower rate (but still quite linear). From 500 to 100 Np/pixel 
            ' drops very linearly from 2 to 0.04; the relationship linear from 0.04 to .03 for 2000 to 90000.
        ElseIf m_DrawingPoints.Length <= 2000 AndAlso pointPixelRatio < 0.02 AndAlso Not ThumbnailMode Then
            ' Thumbnails never get quality 3 or 2. The best a thumbnail can get is quality 1.
            qualityMode = 2
        ElseIf m_DrawingPoints.Length <= 6000 AndAlso pointPixelRatio < 0.04 Then
            qualityMode = 1
        Else
            ' More than 6000 points always lands here, whatever the layout size.
            qualityMode = 0
        End If
        DrawPoints(g, m_DrawingPoints, theCurve, qualityMode)
    End Sub

#End Region  'Rendering 

End Class
