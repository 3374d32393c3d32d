#Region "Option and Imports statements"

Option Explicit On
Option Strict On

Imports Galvator.DecisionTools.Core

#End Region
''' <summary>
''' Draws a single vertical arrow at one x-value, rising from y = 0 to the top of the plot area.
''' </summary>
Friend NotInheritable Class DeltaFunctionDrawing
    Inherits GraphDrawing


    ' These represent the top and bottom of the main vertical line
    Dim m_LayoutTop, m_LayoutBottom As Point


    Friend Sub New(ByVal p_DataX As Double)

        MyBase.New(DrawingStyle.Line)


        ' Assign internal variables
        Me.m_DataX = p_DataX


        ' Assign data bounds
        Dim DataBounds As New Core.RectangleD(p_DataX, Double.PositiveInfinity, _
                                              p_DataX, 0)
        ' The bounds are this one x-value, with y running from zero to positive infinity, so
        ' the spike has no finite height of its own.
        MyBase.SetDataBounds(DataBounds)

    End Sub

    Dim m_DataX As Double



    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return DrawingType.DeltaFunction
        End Get
    End Property

    Friend Overrides Function GetExportableData() As Double(,)
        ' The export is a 1 by 1 array that holds only the x-value; no y is exported.
        Dim ExportData(0, 0) As Double
        ExportData(0, 0) = m_DataX
        Return ExportData
    End Function


    ' This routine resets the layout of the drawing
    Friend Overrides Sub ResetLayout()

        m_LayoutTop = New Point
        m_LayoutBottom = New Point

    End Sub

    ' This routine lays out the drawing
    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, _
                                ByVal g As Drawing.Graphics)

        MyBase.Layout(p_Graph, p_ThumbnailMode, g)

        ' The top shares the bottom's x and takes the plot area's top edge, so the length
        ' follows the plot area, not the data.
        m_LayoutBottom = p_Graph.PlotArea.Transform_DataToLayout(New Core.PointD(Me.m_DataX, 0), False)
        Me.m_LayoutTop.X = Me.m_LayoutBottom.X
        Me.m_LayoutTop.Y = p_Graph.PlotArea.LayoutRectangle.Top

    End Sub

    ' This routine draws the drawing to the graphics object
    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Drawing.Graphics)

        Dim thePen As Pen = theCurve.CreateDrawingPen(False, Me.ThumbnailMode, False, 1)
        thePen.EndCap = Drawing2D.LineCap.ArrowAnchor
        ' The line is drawn from bottom to top so the arrow end cap lands on the upper end.
        g.DrawLine(thePen, Me.m_LayoutBottom, Me.m_LayoutTop)
        thePen.Dispose()
    End Sub

End Class
