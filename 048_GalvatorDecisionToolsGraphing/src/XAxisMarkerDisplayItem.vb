#Region " Imports "

Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Math
Imports System.Runtime.InteropServices
Imports Galvator.DecisionTools.Graphing.Layout
Imports Galvator.DecisionTools.Core

#End Region

''' <summary>
''' Draws a marker on a graph corresponding to a single value on the X axis
''' </summary>
''' <remarks>
''' Marker locations, labels, colors, and placements are all handled automatically.
''' </remarks>
<ClassInterface(ClassInterfaceType.AutoDual)> _
Public Class XAxisMarkerDisplayItem
    Inherits MarkerDisplayItem

#Region " Constructor and initialization code "

    ''' <summary>
    ''' Creates an X axis marker associated with a specific curve object
    ''' </summary>
    ''' <param name="p_Graph">The graph that contains the marker</param>
    ''' <param name="p_AssociatedCurve">The curve object for which values should be computed</param>
    ''' <param name="p_XAxisValue">The value on the X axis where the marker will be drawn</param>
    ''' <param name="p_MarkerText">Text that may be displayed with the marker</param>
    ''' <param name="p_Orientation">Orientation for any associated text</param>
    ''' <remarks>
    ''' This constructor is usually called by a MarkerCollection object
    ''' </remarks>
    Friend Sub New( _
          ByVal p_Graph As Graph, _
          ByVal p_AssociatedCurve As GraphCurve, _
          ByVal p_XAxisValue As Double, _
          ByVal p_MarkerText As String, _
          Optional ByVal p_Orientation As TextOrientation = Layout.TextOrientation.VerticalUp _
          )

        ' No Y value is passed, so the marker is tied to the X value only.
        MyBase.New(p_Graph, p_AssociatedCurve, p_XAxisValue, Double.NaN, p_MarkerText)
        m_Orientation = p_Orientation
    End Sub

#End Region

#Region " Handling the layout process "

    ''' <summary>
    ''' Called by the marker collection at the beginning of the layout process
    ''' </summary>
    ''' <remarks>
    ''' This clears data that could be corrupted by any pre-plot code or resizing
    ''' </remarks>
    Friend Overrides Sub ResetLayoutState()
        ' Layout must set both again before Draw; an empty rectangle makes Draw skip the text
        ' box.
        m_XLayout = Nothing
        m_TextRectangle = Nothing
    End Sub

#End Region

#Region " Drawing routine "

    ''' <summary>
    ''' Draws the marker on a supplied graphics object
    ''' </summary>
    ''' <param name="g">the target Graphics object</param>
    Friend Overrides Sub Draw(ByVal g As System.Drawing.Graphics)
        Dim l_MarkerTextBrush As Brush = Nothing, l_MarkerTextColor As Color, _
            l_MarkerBackgroundColor As Color, l_AssociatedCurveColor As Color, _
            l_BorderColor As Color, l_BorderPen As Pen = Nothing, _
            l_BackgroundBrush As Brush = Nothing, l_StringFormat As StringFormat = Nothing

        l_MarkerTextColor = Me.Graph.Markers.TextColor
        l_MarkerBackgroundColor = Me.Graph.Markers.BackgroundColor
        If Me.AssociatedCurve Is Nothing Then
            ' Without a curve, the border blends toward the text colour instead.
            l_AssociatedCurveColor = l_MarkerTextColor
        Else
            l_AssociatedCurveColor = Drawing.Color.FromArgb(255, Me.AssociatedCurve.Color)
        End If

        ' The border is one third background and two thirds curve colour, with integer
        ' division; a white background with a red curve (255,0,0) gives (255,85,85).
        l_BorderColor = Drawing.Color.FromArgb((l_MarkerBackgroundColor.R + 2 * l_AssociatedCurveColor.R) \ 3, _
                                       (l_MarkerBackgroundColor.G + 2 * l_AssociatedCurveColor.G) \ 3, _
                                       (l_MarkerBackgroundColor.B + 2 * l_AssociatedCurveColor.B) \ 3)

        Dim l_RawRightBound As Integer, l_RawTopBound As Integer
        With Me.Graph.PlotArea.LayoutRectangle
            l_RawTopBound = Me.Graph.PlotArea.LayoutRectangle.Top
            ' Holds the plot area's bottom edge; both lines start there and run upward.
            l_RawRightBound = Me.Graph.PlotArea.LayoutRectangle.Bottom
        End With

        'Draw a line from the bottom of the plot area up, leaving an open space for the text.
        l_BorderPen = New Pen(Me.Graph.ForegroundColor, 3)
        ' The arrow head sits at the start point, on the bottom edge.
        l_BorderPen.StartCap = LineCap.ArrowAnchor
        g.DrawLine(l_BorderPen, _
                   m_XLayout, l_RawRightBound, _
                   m_XLayout, l_RawRightBound - TEXT_TO_BOTTOM_DISTANCE)
        l_BorderPen.Dispose()
        l_BorderPen = New Pen(l_BorderColor, 1)
        l_BorderPen.StartCap = LineCap.ArrowAnchor
        ' Drawn after the 3-pixel foreground line and inset at both ends, so the foreground
        ' shows as an outline around this coloured core.
        g.DrawLine(l_BorderPen, _
                   m_XLayout, l_RawRightBound - 2, _
                   m_XLayout, l_RawRightBound - TEXT_TO_BOTTOM_DISTANCE + 1)
        l_BorderPen.Dispose()

        'Draw the marker text inside a box.
        If Not m_TextRectangle.IsEmpty Then
            l_BackgroundBrush = New SolidBrush(l_MarkerBackgroundColor)
            l_BorderPen = New Pen(Me.Graph.ForegroundColor, 1)
            ' Fill before outline so the border stays visible.
            g.FillRectangle(l_BackgroundBrush, m_TextRectangle)
            g.DrawRectangle(l_BorderPen, m_TextRectangle)
            l_BackgroundBrush.Dispose()
            l_BorderPen.Dispose()

            l_StringFormat = New StringFormat
            With l_StringFormat
                ' One line, centred both ways, with no trimming.
                .FormatFlags = .FormatFlags Or StringFormatFlags.NoWrap
                .Alignment = StringAlignment.Center
                .LineAlignment = StringAlignment.Center
                .Trimming = StringTrimming.None
            End With

            l_MarkerTextBrush = New SolidBrush(l_MarkerTextColor)
            ' The leading space pads the text from the box edge; the last argument is True
            ' only for VerticalUp orientation.
            DrawingSupport.DrawTextInRectangle( _
                g, " " & Me.MarkerText, Me.Graph.Markers.Font, l_MarkerTextBrush, m_TextRectangle, l_StringFormat, _
                (m_Orientation = Layout.TextOrientation.VerticalUp) _
                )
            l_MarkerTextBrush.Dispose()
            l_StringFormat.Dispose()
        End If
    End Sub

#End Region

#Region " Layout support variables "

    ''' <summary>
    ''' Length in pixels of the marker line above the plot's bottom edge.
    ''' </summary>
    Private Const TEXT_TO_BOTTOM_DISTANCE As Integer = 15

    Private m_Orientation As TextOrientation
    Private m_XLayout As Integer
    Private m_TextRectangle As Rectangle

#End Region

End Class
