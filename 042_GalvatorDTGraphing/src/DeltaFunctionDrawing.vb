''' <summary>
''' Draw an arrow at a point in the plot area which rises from zero up to an arrow head at the top of the plot area
''' </summary>
Friend NotInheritable Class DeltaFunctionDrawing
	Inherits GraphDrawing

#Region " Class Data "

	Private m_DataX As Double

    Private m_LayoutTop As System.Drawing.Point
    Private m_LayoutBottom As System.Drawing.Point

#End Region

    Friend Sub New(ByVal p_DataX As Double)
        MyBase.New(DrawingStyle.Line)
        m_DataX = p_DataX
        ' A zero-width data rectangle at p_DataX, with its other two coordinates set to positive
        ' infinity and 0.
        SetDataBounds(New RectangleD(p_DataX, Double.PositiveInfinity, p_DataX, 0))
    End Sub

	Friend Overrides ReadOnly Property DrawingType() As DrawingType
		Get
			Return Graphing.DrawingType.DeltaFunction
		End Get
	End Property

    Friend Overrides Function GetExportableData() As Double(,)
        ' Exports a 1x1 array that holds only the X position.
        Return New Double(0, 0) {{m_DataX}}
    End Function

    Friend Overrides Sub ResetLayout()
        ' Assigning Nothing to a Point gives its default (0,0).
        m_LayoutTop = Nothing
        m_LayoutBottom = Nothing
    End Sub

	Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As System.Drawing.Graphics)
		MyBase.Layout(p_Graph, p_ThumbnailMode, g)

		' The bottom point is (m_DataX, 0) mapped to layout. The top point shares its X and sits
		' on the plot area's top edge, so the arrow always reaches the top.
		m_LayoutBottom = p_Graph.PlotArea.Transform_DataToLayout(New PointD(m_DataX, 0), False)
		m_LayoutTop.X = m_LayoutBottom.X
		m_LayoutTop.Y = p_Graph.PlotArea.LayoutRectangle.Top
	End Sub

    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As System.Drawing.Graphics)
        Using p As Pen = theCurve.CreateDrawingPen(False, ThumbnailMode, False, 1)
            ' The arrow head is drawn at the end point, m_LayoutTop.
            p.EndCap = Drawing2D.LineCap.ArrowAnchor
            g.DrawLine(p, m_LayoutBottom, m_LayoutTop)
        End Using
    End Sub

End Class
