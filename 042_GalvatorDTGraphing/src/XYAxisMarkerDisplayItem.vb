Option Explicit On 
Option Strict On

Imports System.Drawing.Drawing2D

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class XYAxisMarkerDisplayItem
 Inherits MarkerDisplayItem

#Region "Constants"

 ''' <summary>
 ''' This is both the length of the arrow and the gap between the anchor point and the text box, in
 ''' layout units.
 ''' </summary>
 Private Const TEXT_TO_BOTTOM_DISTANCE As Integer = 15

#End Region 'Constants

#Region "Constructors"

 Friend Sub New(ByVal p_Graph As Graph, ByVal p_AssociatedCurve As GraphCurve, ByVal p_XAxisValue As Double, ByVal p_YAxisValue As Double, ByVal p_MarkerText As String, Optional p_Orientation As Graphing.Layout.TextOrientation = Graphing.Layout.TextOrientation.Horizontal)

   MyBase.New(p_Graph, p_AssociatedCurve, p_XAxisValue, p_YAxisValue, p_MarkerText, p_Orientation)

 End Sub ' New

#End Region 'Constructors

#Region "layout and drawing"

 Private m_XLayout As Integer

 Private m_YLayout As Integer

 Friend Overrides Sub ResetLayoutState()

   m_XLayout = 0
   m_YLayout = 0
   m_LayoutRectangle = Nothing

 End Sub ' ResetLayoutState

 Friend Overrides Sub Layout(g As Graphics)

   ' The anchor is converted to layout coordinates once here, and Draw reuses the result.
   m_XLayout = Graph.XAxis.Transform_DataToLayout(XAnchor)
   m_YLayout = Graph.YAxis.Transform_DataToLayout(YAnchor)

   'Calculate the bounding rectangle needed to print the text,
   'not including the distance from point
   Dim textSize As Size = g.MeasureString("X" & MarkerText & "X", Graph.Markers.Font, _
     New PointF(0, 0), StockGraphicsObjects.StandardStringFormat).ToSize()

   'insure that the HEIGHT of textSize is an odd number, in which case
   'it can be evenly divided and still remain a whole number
   If textSize.Height Mod 2 = 1 Then
     ' After this step the height is always odd. For example, 17 becomes 19 and 18 becomes 19.
     textSize.Height += 2
   Else
     textSize.Height += 1
   End If

   ' With an odd height, Ceiling rounds up. A height of 19 gives a radius of 10, so the box spans
   ' 10 above and 9 below the anchor row.
   Dim verticalRadius As Integer = CInt(Math.Ceiling(textSize.Height / 2))

   Select Case Orientation
     Case Graphing.Layout.TextOrientation.Horizontal
       'Text starts 15 pts to the right
       m_LayoutRectangle = New Rectangle( _
         m_XLayout + TEXT_TO_BOTTOM_DISTANCE, _
         m_YLayout - verticalRadius, _
         textSize.Width, _
         textSize.Height)

     ' The measured text width becomes the box height, and the box sits above the anchor.
     Case Graphing.Layout.TextOrientation.VerticalUp
       'Text starts 15 pts CLOSER to the CHART (not further away)
       m_LayoutRectangle = New Rectangle( _
         m_XLayout - verticalRadius, _
         m_YLayout - TEXT_TO_BOTTOM_DISTANCE - textSize.Width, _
         2 * verticalRadius, _
         textSize.Width)

     Case Else
       ' Only horizontal and vertical-up orientations are supported.
       Throw New ArgumentOutOfRangeException(Orientation.ToString)
   End Select

 End Sub ' Layout


 Friend Overrides Sub Draw(g As Graphics)

   ' This uses the coordinates and rectangle from Layout, so Layout must run first.
   Dim markerTextColor As Color = Graph.Markers.TextColor
   Dim backgroundColor As Color = Graph.Markers.BackgroundColor

   'Note that this lighter version of the curve color will be blended
   'with the background, not the graph-axes-color.
   Dim darkColor As Color
   If AssociatedCurve Is Nothing Then
     darkColor = markerTextColor
   Else
     ' Alpha is forced to 255, so the curve's transparency does not carry into the marker.
     darkColor = Color.FromArgb(255, AssociatedCurve.Color)
   End If

   ' This is a 2:1 blend of the curve color with the background. For example, R = 0 over a
   ' background R of 255 gives (0 + 255) \ 3 = 85.
   Dim lightColor As Color = Color.FromArgb( _
     ((2 * darkColor.R) + backgroundColor.R) \ 3, _
     ((2 * darkColor.G) + backgroundColor.G) \ 3, _
     ((2 * darkColor.B) + backgroundColor.B) \ 3)

   If Orientation = Graphing.Layout.TextOrientation.Horizontal Then
     'draw a line from the point to the marker
     Using ap As New Pen(Graph.ForegroundColor, 3)
       ap.StartCap = LineCap.ArrowAnchor
       g.DrawLine(ap, m_XLayout, m_YLayout, m_XLayout + TEXT_TO_BOTTOM_DISTANCE, m_YLayout)
     End Using 'ap
     Using ap As New Pen(lightColor, 1)
       ap.StartCap = LineCap.ArrowAnchor
       g.DrawLine(ap, m_XLayout + 2, m_YLayout, m_XLayout + TEXT_TO_BOTTOM_DISTANCE - 1, m_YLayout)
     End Using

   Else
     'Arrow which points UP from POINT.

     'draw a line from the point to the marker
     Using ap As New Pen(Graph.ForegroundColor, 3)
       ap.StartCap = LineCap.ArrowAnchor
       g.DrawLine(ap, m_XLayout, m_YLayout, m_XLayout, m_YLayout - TEXT_TO_BOTTOM_DISTANCE)
     End Using 'ap
     Using ap As New Pen(lightColor, 1)
       ap.StartCap = LineCap.ArrowAnchor
       g.DrawLine(ap, m_XLayout, m_YLayout - 2, m_XLayout, m_YLayout - TEXT_TO_BOTTOM_DISTANCE + 1)
     End Using
   End If

   ' The box is drawn after the arrow so it covers the arrow's end. After ResetLayoutState the
   ' rectangle is empty, and no box or text is drawn.
   If Not m_LayoutRectangle.IsEmpty Then
     Using bgb As New SolidBrush(backgroundColor)
       g.FillRectangle(bgb, m_LayoutRectangle)
     End Using 'bgb

     Using ap As New Pen(Graph.ForegroundColor)
       g.DrawRectangle(ap, m_LayoutRectangle)
     End Using 'ap

     Using sf As New StringFormat
       sf.FormatFlags = sf.FormatFlags Or StringFormatFlags.NoWrap
       sf.Alignment = StringAlignment.Center
       sf.LineAlignment = StringAlignment.Center
       sf.Trimming = StringTrimming.None
       Using textBrush As New SolidBrush(markerTextColor)
         'Add space to avoid evident text collision with the drop line.
         DrawingSupport.DrawTextInRectangle(g, " " & MarkerText, Graph.Markers.Font, textBrush, m_LayoutRectangle, sf, Orientation = Graphing.Layout.TextOrientation.VerticalUp)
       End Using ' textBrush 
     End Using ' sf
   End If

 End Sub ' Draw

#End Region 'layout and drawing

End Class ' XYAxisMarkerDisplayItem
