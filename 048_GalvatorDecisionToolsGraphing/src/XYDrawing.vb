Option Explicit On
Option Strict On
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Galvator.DecisionTools.Core


'===================================================================================================
'	CLASS:
'XYDrawing
'
'	PURPOSE:
'	A drawing of X-Y data points in a GraphCurve,
'	shown as points, as a line or as a solid area.
'
'===================================================================================================
Friend NotInheritable Class XYDrawing
    Inherits GraphDrawing

    ''' <summary>
    ''' The constructor rejects arrays longer than this, so 1000 points pass and 1001 throw.
    ''' </summary>
    Private Const MAX_NUMBER_POINTS As Integer = 1000

    Private m_CloseCurveAroundAxis As Boolean

    Private m_DataPoints() As PointD
    Private m_DrawingPoints() As Point

    Private m_UseSecondaryYAxis As Boolean

    Private m_SmallestPositiveYValue As Double

#Region "Constructor and destructor"
    Friend Sub New(ByVal p_DrawingStyle As DrawingStyle, _
                    ByRef p_DataPoints() As PointD, _
                    ByVal p_CloseCurveAroundAxis As Boolean, _
                    ByVal p_UseSecondaryYAxis As Boolean)

        MyBase.New(p_DrawingStyle)
        m_UseSecondaryYAxis = p_UseSecondaryYAxis

        If p_DataPoints.Length > MAX_NUMBER_POINTS Then
            Throw New ArgumentException("Too many data points")
        End If
        ' The caller's array is kept by reference, so later edits to its elements change this
        ' drawing's data.
        m_DataPoints = p_DataPoints
        m_CloseCurveAroundAxis = p_CloseCurveAroundAxis

        ' Bounds and the smallest positive Y are worked out once, here, and not refreshed if
        ' the data changes later.
        Dim DataBounds As RectangleD = DetermineDataBounds(m_SmallestPositiveYValue)
        MyBase.SetDataBounds(DataBounds)
    End Sub
#End Region


    ''' <summary>
    ''' Stays PositiveInfinity when no finite Y is greater than zero.
    ''' </summary>
    Public ReadOnly Property SmallestPositiveYValue() As Double
        Get
            Return m_SmallestPositiveYValue
        End Get
    End Property


#Region "Data extents"
    'Define the extents of this drawing box in terms of data values
    Private Function DetermineDataBounds(ByRef p_SmallestPositiveYValue As Double) As RectangleD

        Dim MinX As Double = Double.PositiveInfinity
        Dim MaxX As Double = Double.NegativeInfinity
        Dim MinY As Double = Double.PositiveInfinity
        Dim MaxY As Double = Double.NegativeInfinity
        ' The infinities let any finite value replace them; if none does, the checks below
        ' return Nothing.
        p_SmallestPositiveYValue = Double.PositiveInfinity

        If m_DataPoints Is Nothing OrElse m_DataPoints.Length = 0 Then Return Nothing

        For i As Integer = 0 To m_DataPoints.Length - 1
            ' X and Y are tested separately, so a point with a finite X and a NaN Y still
            ' widens the X range.
            If DoubleUtil.IsFinite(m_DataPoints(i).X) Then
                MinX = System.Math.Min(MinX, m_DataPoints(i).X)
                MaxX = System.Math.Max(MaxX, m_DataPoints(i).X)
            End If
            If DoubleUtil.IsFinite(m_DataPoints(i).Y) Then
                MinY = System.Math.Min(MinY, m_DataPoints(i).Y)
                MaxY = System.Math.Max(MaxY, m_DataPoints(i).Y)
                ' Zero is excluded. For Y values -2, 0, 0.5 and 3 the result is 0.5.
                If m_DataPoints(i).Y > 0.0 Then p_SmallestPositiveYValue = System.Math.Min(p_SmallestPositiveYValue, m_DataPoints(i).Y)
            End If
        Next

        If Double.IsNegativeInfinity(MaxX) = True Or Double.IsPositiveInfinity(MinX) Then Return Nothing
        If Double.IsNegativeInfinity(MaxY) = True Or Double.IsPositiveInfinity(MinY) Then Return Nothing

        ' Arguments go in as MinX, MaxY, MaxX, MinY. Points (1,5) and (4,-2) give (1, 5, 4,
        ' -2).
        Dim ReturnVal As New RectangleD(MinX, MaxY, MaxX, MinY)
        Return ReturnVal
    End Function
#End Region


#Region "Export data"
    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return DrawingType.XY
        End Get
    End Property


    Friend Overrides Function GetExportableData() As Double(,)
        Dim i As Integer
        Dim Count As Integer

        If m_DataPoints Is Nothing Then
            Count = 0
        Else
            Count = m_DataPoints.Length
        End If
        If Count = 0 Then Return Nothing

        ' Two rows: row 0 holds X and row 1 holds Y. Three points give a 2 x 3 array, and
        ' non-finite values are passed through as they are.
        Dim Ret(1, Count - 1) As Double
        For i = 0 To Count - 1
            Ret(0, i) = m_DataPoints(i).X
            Ret(1, i) = m_DataPoints(i).Y
        Next
        Return Ret
    End Function
#End Region


#Region "Layout"

    Friend Overrides Sub ResetLayout()
        ' Drawing points are rebuilt by the next Layout call, which Draw depends on.
        m_DrawingPoints = Nothing
    End Sub

    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
        'FRIEND OVERRIDE

        'Turn the data values into layout values
        MyBase.Layout(p_Graph, p_ThumbnailMode, g)
        ' With no data, m_DrawingPoints is left as it was.
        If m_DataPoints Is Nothing Then Return

        Select Case DrawingStyle
            Case DrawingStyle.Points
                Layout_Points(p_Graph)
            Case DrawingStyle.Line
                Layout_Line(p_Graph)
            ' Bars and Solid share one layout and one fill.
            Case DrawingStyle.Bars, DrawingStyle.Solid
                Layout_Solid(p_Graph)
            Case Else
                Throw New EnumerationException(DrawingStyle)
        End Select
    End Sub

    Private Sub Layout_Points(ByVal theGraph As Graph)
        'Transform all the data points into drawing points
        m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, m_UseSecondaryYAxis, True, 0, 0)
    End Sub

    Private Sub Layout_Line(ByVal theGraph As Graph)
        'Generate line data points.  
        If m_CloseCurveAroundAxis = True Then
            ' The indexing below relies on one spare slot before and one after the transformed
            ' points.
            m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, m_UseSecondaryYAxis, False, 1, 1)
            'First point lies left of the plot area, with the same Y as the first real point
            m_DrawingPoints(0).X = theGraph.PlotArea.LayoutRectangle.Left - 25
            m_DrawingPoints(0).Y = m_DrawingPoints(1).Y
            'Last point lies right of the plot area, with the same Y as the last real point
            Dim n As Integer = m_DrawingPoints.Length - 1
            m_DrawingPoints(n).X = theGraph.PlotArea.LayoutRectangle.Right + 25
            m_DrawingPoints(n).Y = m_DrawingPoints(n - 1).Y
        Else
            m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, m_UseSecondaryYAxis, False, 0, 0)
        End If
    End Sub

    Private Sub Layout_Solid(ByVal theGraph As Graph)
        Dim YAxisAtXZero As Integer
        Dim BaseCount As Integer

        Dim LayoutBounds As Rectangle = theGraph.PlotArea.LayoutRectangle

        YAxisAtXZero = CInt(theGraph.YAxis.Transform_DataToLayout(0.0))
        BaseCount = m_DataPoints.Length

        ' This is the layout position of data Y=0 on whichever axis this curve uses.
        If m_UseSecondaryYAxis Then
            YAxisAtXZero = CInt(theGraph.SecondaryYAxis.Transform_DataToLayout(0.0))
        Else
            YAxisAtXZero = CInt(theGraph.YAxis.Transform_DataToLayout(0.0))
        End If

        If m_CloseCurveAroundAxis = True Then
            ' Four spare slots follow the real points. With 10 points, indices 10 to 13 close
            ' the shape: right at the last Y, right at zero, left at zero, left at the first
            ' Y.
            m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, m_UseSecondaryYAxis, False, 0, 4)

            'Next point lies right of the plot area, with the same Y as the last real point (Y=0 when there is none)
            m_DrawingPoints(BaseCount).X = LayoutBounds.Right + 25
            m_DrawingPoints(BaseCount).Y = If(BaseCount > 0, m_DrawingPoints(BaseCount - 1).Y, YAxisAtXZero)

            'Next point lies right of the plot area, at Y=0
            m_DrawingPoints(BaseCount + 1).X = CInt(LayoutBounds.Right + 25)
            m_DrawingPoints(BaseCount + 1).Y = YAxisAtXZero

            'Next point lies left of the plot area, at Y=0
            m_DrawingPoints(BaseCount + 2).X = CInt(LayoutBounds.Left - 25)
            m_DrawingPoints(BaseCount + 2).Y = YAxisAtXZero

            'Last point lies left of the plot area, with the same Y as the first real point
            m_DrawingPoints(BaseCount + 3).X = CInt(LayoutBounds.Left - 25)
            m_DrawingPoints(BaseCount + 3).Y = m_DrawingPoints(0).Y
        Else
            m_DrawingPoints = theGraph.PlotArea.Transform_DataToLayout(m_DataPoints, m_UseSecondaryYAxis, False, 0, 0)
        End If
    End Sub
#End Region


#Region "Draw"
    ''' <summary>
    ''' This uses the points from the last Layout call, so Layout must run first after
    ''' ResetLayout.
    ''' </summary>
    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        Select Case DrawingStyle
            Case DrawingStyle.Points
                DrawPoints(g, m_DrawingPoints, theCurve, 3)
            Case DrawingStyle.Line
                DrawPath(g, m_DrawingPoints, theCurve)
            Case DrawingStyle.Bars, DrawingStyle.Solid
                FillPath(g, m_DrawingPoints, theCurve)
            Case Else
                Throw New EnumerationException(DrawingStyle)
        End Select
    End Sub
#End Region


End Class
