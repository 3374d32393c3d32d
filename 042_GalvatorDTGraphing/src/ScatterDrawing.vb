' Draws a scatter data source as point markers. The constructor fixes the data bounds from the
' source's extremes, and Layout converts the data array into layout points. Draw picks a marker
' quality from point count and density before drawing them, so Layout must run before Draw.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Galvator.DT.Core

'***********************************************************************
' class ScatterDrawing
'
'***********************************************************************
Friend NotInheritable Class ScatterDrawing : Inherits GraphDrawing

   Private Const MAX_NUMBER_POINTS As Integer = 250000

   Private m_DataSource As ScatterDataSource
   ''' <summary>
   ''' The two flags select standardized or raw x and y values. They are applied alike to the
   ''' bounds, the exported data and the laid-out points.
   ''' </summary>
   Private m_StandardizeXValues As Boolean
   Private m_StandardizeYValues As Boolean

   Private m_DrawingPoints() As Point

   '----------------------------------------------------------------------
   Friend Sub New(ByVal p_DataSource As ScatterDataSource,
                  ByVal p_StandardizeXValues As Boolean,
                  ByVal p_StandardizeYValues As Boolean)
      MyBase.New(DrawingStyle.Solid)

      m_DataSource = p_DataSource
      m_StandardizeXValues = p_StandardizeXValues
      m_StandardizeYValues = p_StandardizeYValues

      ' Argument order is x minimum, y maximum, x maximum, y minimum, each taken with the same
      ' standardization flags as the drawn points.
      SetDataBounds(New RectangleD(m_DataSource.XMinimum(p_StandardizeXValues),
                                   m_DataSource.YMaximum(p_StandardizeYValues),
                                   m_DataSource.XMaximum(p_StandardizeXValues),
                                   m_DataSource.YMinimum(p_StandardizeYValues)))

   End Sub

   '----------------------------------------------------------------------
   Friend Overrides ReadOnly Property DrawingType() As DrawingType
      Get
         Return Graphing.DrawingType.ScatterPoints
      End Get
   End Property

   '----------------------------------------------------------------------
   Friend Overrides Function GetExportableData() As Double(,)
      Return m_DataSource.DataArray(m_StandardizeXValues, m_StandardizeYValues)
   End Function

   '----------------------------------------------------------------------
   Friend Overrides Sub ResetLayout()
      ' Layout must rebuild the points before the next Draw, which reads their length.
      m_DrawingPoints = Nothing
   End Sub

   '----------------------------------------------------------------------
   Friend Overrides Sub Layout(ByVal p_Graph As Graph,
                               ByVal p_ThumbnailMode As Boolean,
                               ByVal g As Graphics)
      MyBase.Layout(p_Graph, p_ThumbnailMode, g)

      ' Transforms the same DataArray call that GetExportableData returns, with the same flags.
      m_DrawingPoints = p_Graph.PlotArea.Transform_DataToLayout(m_DataSource.DataArray(m_StandardizeXValues, m_StandardizeYValues),
                                                                False,
                                                                True)

   End Sub

   '----------------------------------------------------------------------
   Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)
      Dim Quality As Integer

      Dim nMarkers As Double
      Dim density As Double

      ' Determine plot quality
      Dim ViewportRect As Rectangle = theCurve.Graph.LayoutRect
      nMarkers = CDbl(m_DrawingPoints.Length)
      ' Density is points per layout pixel. For example, 1,500 points on a 500 × 400 layout give
      ' 0.0075; that exceeds the 1,000-point limit for level 3 but lands on level 2, or on level 1
      ' in thumbnail mode, where 1 is the best level possible.
      density = nMarkers / CDbl(ViewportRect.Width * ViewportRect.Height)
      If m_DrawingPoints.Length <= 1000 AndAlso density < 0.01 AndAlso Not ThumbnailMode Then
         Quality = 3
      ElseIf m_DrawingPoints.Length <= 2000 AndAlso density < 0.02 AndAlso Not ThumbnailMode Then
         Quality = 2
      ElseIf m_DrawingPoints.Length <= 6000 AndAlso density < 0.04 Then
         Quality = 1
      Else
         Quality = 0
      End If

      DrawPoints(g, m_DrawingPoints, theCurve, Quality)

   End Sub

End Class
