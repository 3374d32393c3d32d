Imports System.Drawing.Drawing2D
Imports System.Drawing

''' <summary>Class that takes a collection of <see cref="BoxWhiskerDefinition">BoxWhiskerDefinitions</see>
''' and turns it into a drawing object </summary>
Friend NotInheritable Class BoxWhiskerDrawing
    Inherits GraphDrawing

#Region " Member variables "

#Region " Initialised "
    'the actual series of box-whisker definitions
    Private Const MAX_NUMBER_BOXES As Integer = 1000
    Private m_BoxWhiskerDefinitions() As BoxWhiskerDefinition
#End Region

#Region " Painting data "
    'layout data, one item per box
    Private m_BoxWhiskerLayoutDefinitions() As BoxWhiskerLayoutDefinition
#End Region

    'smallest positive value, calculated by DetermineDataBounds
    Private m_SmallestPositiveValue As Double
#End Region

#Region " Initialising "
    ''' <summary>Create a drawing object from a BoxWhiskerDefinition</summary>
    ''' <param name="p_BoxWhiskerDefinitions">The BoxWhiskerDefinition to turn into a 
    ''' drawing (7.1.7) </param>
    ''' <remarks>Drawing takes the data in the existing definitions and draws them.  If the
    ''' definitions are modified then the drawing must be reset to reflect the
    ''' new values.</remarks>
    Friend Sub New(ByRef p_BoxWhiskerDefinitions() As BoxWhiskerDefinition)
        MyBase.New(DrawingStyle.Line)

        ' More than MAX_NUMBER_BOXES definitions are rejected before any bounds are worked out.
        If p_BoxWhiskerDefinitions IsNot Nothing AndAlso p_BoxWhiskerDefinitions.Length > MAX_NUMBER_BOXES Then
            Throw New ArgumentException("BoxWhiskerDefinitions")
        End If

        'set the definitions
        m_BoxWhiskerDefinitions = p_BoxWhiskerDefinitions

        'determine the data bounds
        Dim p_DataBounds As RectangleD = DetermineDataBounds(m_SmallestPositiveValue)
        SetDataBounds(p_DataBounds)
    End Sub

    ''' <summary>Determine the extent of the BoxDefinitions for scale purposes.</summary>
    ''' <returns>RectangleD, defined in terms of DataBounds (x extent, y extent), 
    ''' the extent of the underlying data</returns>
    Private Function DetermineDataBounds(ByRef p_SmallestPositiveValue As Double) As RectangleD
        'loop counter
        Dim i As Integer

        'from x axis: each box takes 1 on either side of its plotting point
        Dim p_XMin As Double = Double.PositiveInfinity
        Dim p_XMax As Double = Double.NegativeInfinity

        'from Y axis
        Dim p_YMin As Double = Double.PositiveInfinity
        Dim p_YMax As Double = Double.NegativeInfinity
        ' Set before the empty-data exit, so an empty or all non-positive series leaves it at
        ' positive infinity.
        p_SmallestPositiveValue = Double.PositiveInfinity

        'if there are no actual data, return empty bounds
        If m_BoxWhiskerDefinitions Is Nothing OrElse m_BoxWhiskerDefinitions.Length = 0 Then
            'Leave DataBounds as is
            Return Nothing
        End If

        For i = 0 To m_BoxWhiskerDefinitions.Length - 1
            With m_BoxWhiskerDefinitions(i)
                'check min values 
                If Not Double.IsNaN(.BoxBottom) Then
                    ' NaN is skipped because Math.Min and Math.Max return NaN when either argument
                    ' is NaN, and one missing value would poison the whole bound.
                    p_YMin = Math.Min(p_YMin, .BoxBottom)
                End If
                If Not Double.IsNaN(.WhiskerBottom) Then
                    p_YMin = Math.Min(p_YMin, .WhiskerBottom)
                End If

                'check max values 
                If Not Double.IsNaN(.BoxTop) Then
                    p_YMax = Math.Max(p_YMax, .BoxTop)
                End If
                If Not Double.IsNaN(.WhiskerTop) Then
                    p_YMax = Math.Max(p_YMax, .WhiskerTop)
                End If

                'X determined by looking at the x position only, since the "data" for the whisker
                'here doesn't exist as such -- its location is a layout issue, not a data issue
                p_XMin = Math.Min(p_XMin, .XPosition - 1)
                p_XMax = Math.Max(p_XMax, .XPosition + 1)

                ' NaN fails every "> 0" test, so missing values never reach the smallest positive
                ' value without an explicit check.
                If .BoxBottom > 0 Then
                    p_SmallestPositiveValue = Math.Min(p_SmallestPositiveValue, .BoxBottom)
                End If
                If .BoxTop > 0 Then
                    p_SmallestPositiveValue = Math.Min(p_SmallestPositiveValue, .BoxTop)
                End If
                If .WhiskerBottom > 0 Then
                    p_SmallestPositiveValue = Math.Min(p_SmallestPositiveValue, .WhiskerBottom)
                End If
                If .WhiskerTop > 0 Then
                    p_SmallestPositiveValue = Math.Min(p_SmallestPositiveValue, .WhiskerTop)
                End If
                If .Center > 0 Then
                    p_SmallestPositiveValue = Math.Min(p_SmallestPositiveValue, .Center)
                End If
            End With
        Next i

        'if all the values are not assigned to, then we don't know what the
        'bounds should be, so cancel out here
        If Double.IsNegativeInfinity(p_XMax) Or Double.IsPositiveInfinity(p_XMin) Then
            Return Nothing
        End If
        ' Y stays infinite only when every box has all four y values NaN; the returned rectangle
        ' then takes YMax as its top and YMin as its bottom.
        If Double.IsNegativeInfinity(p_YMax) Or Double.IsPositiveInfinity(p_YMin) Then
            Return Nothing
        End If

        'return new bounds
        Return New RectangleD(p_XMin, p_YMax, p_XMax, p_YMin)
    End Function
#End Region

#Region " Object state "
    ''' <summary>Return the smallest positive value.  Used to set bounds on log graphs.</summary>
    Public ReadOnly Property SmallestPositiveValue() As Double
        Get
            ' Positive infinity when no box value is above zero, so callers must test it before
            ' using it as a log-scale floor.
            Return m_SmallestPositiveValue
        End Get
    End Property
#End Region

#Region " DrawingType "
    ''' <summary>Return a description of the actual drawing type </summary>
    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return DrawingType.BoxWhisker
        End Get
    End Property
#End Region

#Region " GetExportableData "
    ''' <summary>
    ''' Reads the definitions rather than the layout, so data stays exportable after ResetLayout.
    ''' </summary>
    Friend Overrides Function GetExportableData() As Double(,)
        'make sure there is data
        If m_BoxWhiskerDefinitions Is Nothing _
           OrElse m_BoxWhiskerDefinitions.Length = 0 Then
            Return Nothing
        End If

        'loop counter
        Dim i As Integer

        'create array
        Dim p_Count As Integer = m_BoxWhiskerDefinitions.Length
        ' VB bounds are inclusive: six rows (XPosition, WhiskerTop, BoxTop, Center, BoxBottom,
        ' WhiskerBottom) by one column per box, so 3 boxes give a 6 x 3 array.
        Dim p_ReturnData(5, p_Count - 1) As Double

        For i = 0 To p_Count - 1
            With m_BoxWhiskerDefinitions(i)
                p_ReturnData(0, i) = .XPosition
                p_ReturnData(1, i) = .WhiskerTop
                p_ReturnData(2, i) = .BoxTop
                p_ReturnData(3, i) = .Center
                p_ReturnData(4, i) = .BoxBottom
                p_ReturnData(5, i) = .WhiskerBottom
            End With
        Next i

        Return p_ReturnData
    End Function
#End Region

#Region " GetExportableDataLabels "
    ''' <summary>Generate data labels for the box whisker definitions</summary>
    Friend Overrides Function GetExportableDataLables() As String(,)
        'verify that there is data
        If m_BoxWhiskerLayoutDefinitions Is Nothing _
           OrElse m_BoxWhiskerLayoutDefinitions.Length = 0 Then
            ' Labels come from the layout definitions, so this stays Nothing from ResetLayout
            ' until a new layout is built.
            Return Nothing
        End If

        'loop counter
        Dim i As Integer

        'create array
        Dim p_Count As Integer = m_BoxWhiskerLayoutDefinitions.Length
        ' A single row, one column per laid-out box.
        Dim p_ReturnData(0, p_Count - 1) As String

        For i = 0 To p_Count - 1
            p_ReturnData(0, i) = m_BoxWhiskerLayoutDefinitions(i).LabelText
        Next i

        Return p_ReturnData
    End Function

#End Region

#Region " Layout management "
    ''' <summary>Fully reset the box drawing, including creating a new layout</summary>
    Friend Overrides Sub ResetLayout()
        'clear layout definitions
        m_BoxWhiskerLayoutDefinitions = Nothing
    End Sub

    ''' <summary>Draw the box-whisker layouts</summary>
    ''' <param name="g">Graphics context for the drawing</param>
    ''' <param name="theCurve">The actual curve (used to get access to the object layout</param>
    ''' <remarks>Draw is performed each time the object is redrawn, so don't do expensive calculations</remarks>
    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        'brush to paint box
        Dim theCurveFillBrush As Brush

        'pen for drawing curve outline 
        Dim theCurveOutlinePen As Pen = theCurve.Graph.ForegroundPen

        'brushes/pens for drawing box
        Dim theLabelBrush As Brush
        Dim theInteriorLinePen As Pen
        Dim theExteriorLinePen As Pen
        Dim theLabelFont As Font

        'loop counter
        Dim i As Integer

        'create brushes/pens
        theLabelBrush = theCurve.Graph.ConstrastBrush(theCurve.EffectiveColor)
        theLabelFont = StockFonts.GetStockFont(7.5)

        'if definitions are not null then everything should be assigned to
        'correctly
        If m_BoxWhiskerLayoutDefinitions Is Nothing Then Exit Sub

        'there's a certain amount of subjectivity to what constitutes "interior" and
        'the best pen to use.  Here's what we've done.  To decide whether the pen
        'should be inside or outside coloured, consider whether the centerline
        'definition is inside the box.  If it is, then draw both lines in inside dark
        'color.  If not, then draw the interior lines in the line color.
        theInteriorLinePen = New Pen(theCurve.ContrastColor)
        ' Both centre-line pens are dotted and made only after the Nothing check, so the early
        ' exit leaves nothing undisposed.
        theInteriorLinePen.DashStyle = DashStyle.Dot
        theExteriorLinePen = New Pen(theCurve.Graph.ForegroundColor)
        theExteriorLinePen.DashStyle = DashStyle.Dot


        'loop once per definition, draw definitions
        For i = 0 To m_BoxWhiskerLayoutDefinitions.Length - 1
            'get region and fill pen(s)
            With m_BoxWhiskerLayoutDefinitions(i)
                ' A new brush per box because the fill is built from that box's own rectangle; it
                ' is disposed straight after the box is drawn.
                theCurveFillBrush = theCurve.CreateFillBrush(.BoxRectangle, False)

                .Draw(g, theCurveOutlinePen, theInteriorLinePen, theExteriorLinePen _
                 , theCurveFillBrush, theCurve.Color, theLabelBrush, theLabelFont)

                theCurveFillBrush.Dispose()
            End With
        Next i

        theInteriorLinePen.Dispose()
        theExteriorLinePen.Dispose()
    End Sub

#End Region

End Class

''' <summary>Represents the layout for a single box-whisker </summary>
Friend Structure BoxWhiskerLayoutDefinition

#Region " Member variables "
    'actual data about this box
    Public BoxRectangle As Rectangle
    Public WhiskerTop As Point
    Public WhiskerBottom As Point
    Public CenterY As Integer

    'text labels
    Public LabelText As String
    ''' <summary>
    ''' An empty rectangle means no label is drawn in the box.
    ''' </summary>
    Public LabelRectangle As Rectangle
#End Region

#Region " Painting "
    ''' <summary>Draw the diagram represented by the layout</summary>
    ''' <param name="g">Graphics context to draw in</param>
    ''' <param name="p_OutlinePen">Pen to use to draw whisker lines</param>
    ''' <param name="p_InteriorPen">Pen to use to draw lines inside box (darker def)</param>
    ''' <param name="p_ExteriorPen">Pen to use to draw lines outside box (contrasting pen)</param>
    ''' <param name="p_FillBrush">Brush used to fill the box</param>
    ''' <param name="p_FillColor">Fill color for the box</param>
    ''' <param name="p_LabelBrush">Brush used to write labels</param>
    ''' <param name="p_LabelFont">Font used ot write labels</param>
    Friend Sub Draw(ByVal g As Graphics, _
                         ByVal p_OutlinePen As Pen, _
                         ByVal p_InteriorPen As Pen, _
                         ByVal p_ExteriorPen As Pen, _
                         ByVal p_FillBrush As Brush, ByVal p_FillColor As Color, _
                         ByVal p_LabelBrush As Brush, _
                         ByVal p_LabelFont As Font)

        'draw whisker first
        g.DrawLine(p_OutlinePen, WhiskerTop, WhiskerBottom)

        'draw box over the whisker
        If BoxRectangle.Height > 1 Then
            ' The fill covers the part of the whisker inside the box, which is why the whisker is
            ' drawn first.
            g.FillRectangle(p_FillBrush, BoxRectangle)
            g.DrawRectangle(p_OutlinePen, BoxRectangle)
        Else
            ' A box one pixel high or less would be lost as a filled rectangle, so it is drawn as
            ' a single line along its top.
            g.DrawLine(p_OutlinePen, BoxRectangle.Left, BoxRectangle.Top, BoxRectangle.Right, _
                       BoxRectangle.Top)
        End If

        'draw centerline and label together
        'decide which color to draw the lines in (depends on whether the center
        'line is within the box or without
        Dim p_IsDefinitionWithinBox As Boolean = _
            (CenterY <= BoxRectangle.Bottom) And (CenterY >= BoxRectangle.Top)

        'determine eventual pen to draw the centerline with
        Dim p_DrawPen As Pen
        ' The test includes both edges, so a centre on the box border takes the interior pen; Top
        ' is never below Bottom, as screen y grows downward.
        If p_IsDefinitionWithinBox = True Then 'center line is within box, draw in dark color
            p_DrawPen = p_InteriorPen
        Else 'center line is outside box, draw in contrasting line color...
            p_DrawPen = p_ExteriorPen
        End If

        ' The label is drawn only when it sits strictly inside the box, with the centre line
        ' broken around it. Otherwise the line runs full width, except when the box is flat and
        ' the centre lies within it, where the flat box line already marks it.
        If Not LabelRectangle.IsEmpty AndAlso (LabelRectangle.Top > BoxRectangle.Top _
           And LabelRectangle.Bottom < BoxRectangle.Bottom) Then 'then the label will fit inside box

            'draw each line
            g.DrawLine(p_DrawPen, BoxRectangle.Left, CenterY, LabelRectangle.Left, CenterY)
            g.DrawLine(p_DrawPen, LabelRectangle.Right, CenterY, BoxRectangle.Right, _
                         CenterY)
            ' Callers that pass no brush or font must leave LabelRectangle empty, because this is
            ' the only place either is used.
            g.DrawString(LabelText, p_LabelFont, p_LabelBrush, _
                          LabelRectangle, StockGraphicsObjects.StandardStringFormat)
        ElseIf (BoxRectangle.Height > 1) Or Not p_IsDefinitionWithinBox Then
            'line goes straight across
            g.DrawLine(p_DrawPen, BoxRectangle.Left, CenterY, _
                        BoxRectangle.Right, CenterY)
        End If
    End Sub

#End Region

End Structure
