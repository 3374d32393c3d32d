Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Drawing.Drawing2D
Imports Galvator.DecisionTools.Core

''' <summary>
''' Draws a LineDataSource onto the line graph.
''' </summary>
''' <remarks>
''' A LineDrawing object has a LineDataSource which contains the data to be drawn.
''' </remarks>
Friend Class LineDrawing
    Inherits GraphDrawing

    'constants:
    Private Const MAX_NUMBER_POINTS As Integer = 250000

    ' constant data members:
    Private m_DataSource As LineDataSource

    ' layout data member:
    Private m_DrawingPointsList As Point()()

    ' initialization and termination:
    Friend Sub New(ByVal p_DataSource As LineDataSource)
        MyBase.New(DrawingStyle.Path)
        m_DataSource = p_DataSource
        ' Y maximum goes in the second slot and Y minimum in the fourth, the same order
        ' EllipseDrawing passes its top and bottom.
        SetDataBounds(New RectangleD(m_DataSource.XMinimum, m_DataSource.YMaximum, m_DataSource.XMaximum, m_DataSource.YMinimum))
    End Sub

    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            DrawingType = DecisionTools.Graphing.DrawingType.Line
        End Get
    End Property

    'note that this should return the data array in report format, independent of FitLib, even though FitLib might be in use
    Friend Overrides Function GetExportableData() As Double(,)
        Return m_DataSource.DataArray
    End Function

    Friend Overrides Sub ResetLayout()
        m_DrawingPointsList = Nothing
    End Sub

    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
        MyBase.Layout(p_Graph, p_ThumbnailMode, g)

        'lay out each data block:
        ReDim m_DrawingPointsList(0 To m_DataSource.NumDataBlocks - 1)
        Dim BlockIndex As Integer
        For BlockIndex = 0 To m_DataSource.NumDataBlocks - 1
            m_DrawingPointsList(BlockIndex) = p_Graph.PlotArea.Transform_DataToLayout(m_DataSource.DataBlock(BlockIndex), False, False)
        Next

    End Sub

    ''' <summary>
    ''' Layout must run after ResetLayout and before Draw, because m_DrawingPointsList is
    ''' Nothing until then.
    ''' </summary>
    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        Dim PathIndex As Integer
        For PathIndex = 0 To m_DrawingPointsList.Length - 1
            ' A one-point block cannot form a path, so it is drawn as a dot. The brush and pen
            ' are created and disposed for each such block.
            If (m_DrawingPointsList(PathIndex).Length = 1) Then
                ' if there is only one point, draw a dot here
                Dim symbolFill As Brush = theCurve.CreateSolidBrush(False)
                Dim symbolOutline As Pen = theCurve.CreateSolidPen(False)
                DrawingSupport.DrawSymbol(g, PointStyle.Dot, 1, m_DrawingPointsList(PathIndex)(0), symbolFill, symbolOutline, symbolOutline, False)
                symbolFill.Dispose()
                symbolOutline.Dispose()
            Else
                DrawPath(g, m_DrawingPointsList(PathIndex), theCurve)
            End If
        Next
    End Sub

End Class
