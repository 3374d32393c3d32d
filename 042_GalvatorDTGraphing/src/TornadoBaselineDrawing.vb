' Draws a dotted vertical line at the base-case value, spanning the full height of the plot area
' and using the curve's color. Its data bounds pin both left and right to that value, with
' infinite vertical extent, so the value is part of the horizontal data range.
Option Explicit On
Option Strict On

Imports System.Drawing.Drawing2D

Friend Class TornadoBaselineDrawing
    Inherits GraphDrawing

    Private m_BaseCaseValue As Double

    Friend Sub New(ByVal p_BaseCaseValue As Double)
        MyBase.New(DrawingStyle.Line, True)
        m_BaseCaseValue = p_BaseCaseValue
        ' Bounds are set once here, from the value fixed at construction, so they never change
        ' afterwards.
        SetDataBounds(DetermineDataBounds)
    End Sub
    Private Function DetermineDataBounds() As RectangleD
        Dim dblLeft As Double = m_BaseCaseValue
        Dim dblRight As Double = m_BaseCaseValue
        Dim dblBottom As Double = Double.NegativeInfinity
        Dim dblTop As Double = Double.PositiveInfinity
        ' Left and right are both the base-case value, giving the rectangle zero width at that x.
        Return New RectangleD(dblLeft, dblTop, dblRight, dblBottom)
    End Function

#Region " GraphDrawing Members "

    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return DrawingType.TornadoBaseline
        End Get
    End Property
    Friend Overrides Function GetExportableData() As Double(,)
        ' The baseline contributes no rows to data export.
        Return Nothing
    End Function
    Friend Overrides Sub ResetLayout()
        ' Nothing to do.
    End Sub
    Friend Overrides Sub Draw(ByVal p_Curve As GraphCurve, ByVal g As System.Drawing.Graphics)
        Using baselinePen As New Pen(p_Curve.Color)
            baselinePen.DashStyle = DashStyle.Dot

            With p_Curve.Graph
                ' The data value is mapped onto the X axis, and the line spans the plot area's
                ' layout rectangle from top to bottom.
                Dim X As Integer = .XAxis.Transform_DataToLayout(m_BaseCaseValue)
                Dim Top As Integer = .PlotArea.LayoutRectangle.Top
                Dim Bottom As Integer = .PlotArea.LayoutRectangle.Bottom
                g.DrawLine(baselinePen, X, Top, X, Bottom)
            End With

        End Using
    End Sub

#End Region

End Class
