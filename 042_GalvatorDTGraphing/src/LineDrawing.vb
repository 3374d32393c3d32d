Option Explicit On
Option Strict On

''' <summary>
''' Draws one line curve as separate paths, one per block of consecutive valid points in the data
''' source.
''' </summary>
Friend Class LineDrawing
 Inherits GraphDrawing

#Region "Constants"

 Const MAX_NUMBER_POINTS As Integer = 250000

#End Region 'Constants

#Region "Member Fields"

 Private m_DataSource As LineDataSource

#End Region 'Member Fields

#Region "Constructor"

 Friend Sub New(ByVal p_DataSource As LineDataSource)

   MyBase.New(DrawingStyle.BNW_DashPatterns)

   m_DataSource = p_DataSource
   ' The bounds come from the source extrema, which cover only points where both X and Y are
   ' non-NaN.
   SetDataBounds(New RectangleD(m_DataSource.XMinimum, m_DataSource.YMaximum, _
     m_DataSource.XMaximum, m_DataSource.YMinimum))

 End Sub ' New

#End Region 'Constructor

#Region "Methods and properties overridden from Base Class"

 Friend Overrides ReadOnly Property DrawingType() As DrawingType
   Get
     Return DrawingType.Line
   End Get
 End Property ' DrawingType


 ''' <summary>
 ''' This is the stored array itself, including columns that contain NaN.
 ''' </summary>
 Friend Overrides Function GetExportableData() As Double(,)
   Return m_DataSource.DataArray
 End Function

#End Region 'Methods and properties overridden from Base Class

#Region "Local fields to hold the Layout Data"

 ''' <summary>
 ''' Each entry of this array corresponds to a contiguous block of data with
 ''' no Markers missing.  There are many such reasons to break the markers array
 ''' into multiple blocks; one is simply that this facilitates the function of
 ''' applying Cubic Spline or Bezier curve interpolation, since a Marker that is
 ''' missing has to be skipped over when defining the splines.
 ''' </summary>
 Private m_DrawingPointsList()() As Point

#End Region 'Local fields to hold the Layout Data

#Region "Methods overridden from Base Class"

 Friend Overrides Sub ResetLayout()

   ' Draw must not run again until Layout has rebuilt this list.
   m_DrawingPointsList = Nothing

 End Sub ' ResetLayout

 Friend Overrides Sub Layout(p_Graph As Graph, p_ThumbnailMode As Boolean, g As Graphics)

   MyBase.Layout(p_Graph, p_ThumbnailMode, g)

   ' There is one layout point array per data block. With zero blocks the list is empty, and Draw
   ' draws nothing.
   ReDim m_DrawingPointsList(m_DataSource.NumDataBlocks - 1)
   For I As Integer = 0 To m_DataSource.NumDataBlocks - 1
     m_DrawingPointsList(I) = p_Graph.PlotArea.Transform_DataToLayout(m_DataSource.DataBlock(I), False, False)
   Next

 End Sub ' Layout


 ''' <summary>
 ''' This requires a preceding Layout; after ResetLayout the list is Nothing.
 ''' </summary>
 Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, g As Graphics)

   Dim nBlocks As Integer = m_DrawingPointsList.Length
   For I As Integer = 0 To nBlocks - 1
     ' A single point cannot form a path, so it is drawn as a small filled square.
     If m_DrawingPointsList(I).Length = 1 Then
       'just show a dot instead
       Using sbr As SolidBrush = theCurve.CreateSolidBrush(False, False, False)
         Using sp As Pen = theCurve.CreateSolidPen(False)
           DrawingSupport.DrawSymbol(g, PointStyle.SquareFilled, 1, m_DrawingPointsList(I)(0), sbr, sp, sp, False)
         End Using 'sp
       End Using 'sbr
     Else
       DrawPath(g, m_DrawingPointsList(I), theCurve)
     End If
   Next

 End Sub 'Draw

#End Region 'Methods overridden from Base Class

End Class ' LineDrawing
