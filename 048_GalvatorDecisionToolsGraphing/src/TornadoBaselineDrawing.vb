' Draws the tornado baseline: a dotted vertical line in the curve's colour at the base case value,
' running from the top to the bottom of the plot area. The drawing exports no data and keeps no
' layout state to reset.
#Region " TornadoBaseline "
#If TORNADO Then
Friend Class TornadoBaselineDrawing
    Inherits GraphDrawing
    Private m_BaseCaseValue As Double

    Friend Sub New(ByVal p_BaseCaseValue As Double)
        MyBase.New(DrawingStyle.Objects, True)
        m_BaseCaseValue = p_BaseCaseValue
        SetDataBounds(DetermineDataBounds())
    End Sub

    Private Function DetermineDataBounds() As RectangleD
        ' The base case value fills both x positions, so the bounds have no width along x. The
        ' other two arguments are infinities rather than data values.
        Return New RectangleD(m_BaseCaseValue, Double.PositiveInfinity, _
                              m_BaseCaseValue, Double.NegativeInfinity)
    End Function

    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return Galvator.DecisionTools.Graphing.DrawingType.TornadoBaseline
        End Get
    End Property

    Friend Overrides Function GetExportableData() As Double(,)
        Return Nothing
    End Function

    Friend Overrides Sub ResetLayout()
    End Sub

    Friend Overrides Sub Draw(ByVal p_Curve As GraphCurve, ByVal g As System.Drawing.Graphics)
        Dim p_Pen As New Pen(p_Curve.Color)
        p_Pen.DashStyle = Drawing2D.DashStyle.Dot

        Dim x, p1, p2 As Int32
        With p_Curve.Graph
            ' Maps the base case value to a layout x coordinate; the pen created above is disposed
            ' once the line is drawn.
            x = .XAxis.Transform_DataToLayout(m_BaseCaseValue)
            p1 = .PlotArea.LayoutRectangle.Top
            p2 = .PlotArea.LayoutRectangle.Bottom
        End With
        g.DrawLine(p_Pen, x, p1, x, p2)

        p_Pen.Dispose()
    End Sub
End Class
#End If
#End Region
