' Maps sheet positions, measured in the same units as a range's Left and Top, to screen pixels for
' one Excel window. The constructor picks the pane that shows the reference range and records that
' range's top-left corner both on the sheet and on screen. It also records the pixel scale and the
' sheet rectangle the pane currently shows. Each later transform is a straight linear map from
' that stored origin, so the result goes stale once the window scrolls, zooms or moves.
Option Explicit On
Option Strict On
Imports System.Drawing
Imports Microsoft.Office.Interop

Public Class ExcelCoordinateTransformer

    ''' <summary>
    ''' m_EXo/m_EYo and m_SXo/m_SYo are the same anchor point, the reference range's top-left
    ''' corner, in sheet units and in screen pixels.
    ''' </summary>
    Private m_EXo As Double ' Excel measurement
    Private m_EYo As Double ' Excel measurement
    Private m_SXo As Double ' Screen pixels
    Private m_SYo As Double ' Screen pixels
    ''' <summary>
    ''' Pixels per sheet unit along each axis.
    ''' </summary>
    Private m_TX As Double
    Private m_TY As Double
    ''' <summary>
    ''' The sheet area visible in the pane; points outside it are not transformed.
    ''' </summary>
    Private m_ExcelCoordinateBounds As RectangleF

    Public Sub New(p_Window As Excel.Window,
                   p_ReferenceRange As Excel.Range)
        Dim Pane As Excel.Pane = Me.PaneForCell(p_Window, p_ReferenceRange)
        Me.m_EXo = CDbl(p_ReferenceRange.Left)
        Me.m_EYo = CDbl(p_ReferenceRange.Top)
        Me.m_SXo = Pane.PointsToScreenPixelsX(CType(Me.m_EXo, Integer))
        Me.m_SYo = Pane.PointsToScreenPixelsY(CType(Me.m_EYo, Integer))

        ' The scale is measured over a 1000-unit span to limit rounding from the Integer
        ' arguments: if 50 maps to 200 px and 1050 maps to 1533 px, TX = 1333 / 1000 = 1.333.
        Me.m_TX = CDbl((Pane.PointsToScreenPixelsX(CType(Me.m_EXo + 1000, Integer)) - _
                        Me.m_SXo)) / 1000.0
        Me.m_TY = CDbl((Pane.PointsToScreenPixelsY(CType(Me.m_EYo + 1000, Integer)) - _
                        Me.m_SYo)) / 1000.0

        Dim eCoordinateScalefactor As Double
        eCoordinateScalefactor = CDbl(p_Window.Zoom) / 100.0

        Dim vr As Excel.Range = Pane.VisibleRange
        With Me.m_ExcelCoordinateBounds
            .X = CSng(vr.Left)
            .Y = CSng(vr.Top)
            ' Usable size is divided by Zoom / 100, so at zoom 200 a usable width of 800 covers
            ' 400 sheet units.
            .Width = CSng(p_Window.UsableWidth / eCoordinateScalefactor)
            .Height = CSng(p_Window.UsableHeight / eCoordinateScalefactor)
        End With
    End Sub 'New

    Private Function PaneForCell(p_Window As Excel.Window,
                                 p_ReferenceCell As Excel.Range) As Excel.Pane
        ' With split or frozen panes, the first pane whose visible range XLRange.Overlap reports
        ' for the cell is used; otherwise, or when none matches, the active pane is used.
        If p_Window.Panes.Count > 1 Then
            For paneIndex As Integer = 1 To p_Window.Panes.Count
                Dim ThePane As Excel.Pane = p_Window.Panes(paneIndex)
                If XLRange.Overlap(p_ReferenceCell, ThePane.VisibleRange) Then
                    Return ThePane
                End If
            Next
        End If
        Return p_Window.ActivePane
    End Function 'PaneForCell

    ''' <summary>
    ''' With EXo 50, SXo 200 and TX 1.333, a point at X 80 maps to Round(30 * 1.333 + 200) = 240.
    ''' </summary>
    Public Function TransformExcelToScreenCoordinates(p_ExcelPoint As PointF) As Point?
        ' Nothing is returned rather than a pixel outside the visible area.
        If (Not Me.m_ExcelCoordinateBounds.Contains(p_ExcelPoint)) Then
            Return Nothing ' Point is not currently visible
        End If
        ' ... convert a single point
        Dim x As Integer = CInt(Math.Round((p_ExcelPoint.X - Me.m_EXo) * _
                              Me.m_TX + Me.m_SXo))
        Dim y As Integer = CInt(Math.Round((p_ExcelPoint.Y - Me.m_EYo) * _
                            Me.m_TY + Me.m_SYo))
        Return New Point(x, y)
    End Function 'TransformExcelToScreenCoordinates

End Class
