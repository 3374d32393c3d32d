Imports Galvator.DecisionTools.Core7
Imports System.Diagnostics
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Text
Imports System.Drawing.Imaging
Imports System.Windows.Forms

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Partial Public Class ScatterDelimiters
    Inherits DelimiterCollection
    Implements IFormatGraphLayoutText

#Region "Class constants"
    Private Const GRABBER_SIZE As Integer = 4
    Private Const INTERACTION_WIDTH As Integer = 2
    Private Const QUADRANT_INFO_BOX_BORDER As Integer = 2
    Private Const QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE As Integer = 10
#End Region

#Region "Internal ScatterDelimiters creation and destruction"
    Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
        MyBase.New(p_Graph)

        '*** Attempt to find the delimiter information in the GraphReader
        If gr IsNot Nothing AndAlso Not gr.SeekOffset(OffsetTableItem.Delimiters) Then gr = Nothing

        '*** Initialize standard properties
        If gr IsNot Nothing Then
            Call InitializeStandardProperties(gr)
        Else
            Call InitializeStandardProperties(Nothing)
        End If

        '*** Read in data-specific members ***
        If gr IsNot Nothing Then
            ' Block B must be read in the same order Serialize writes it. AdvanceToBlockEnd leaves
            ' the reader at the end of the block whatever was consumed.
            Dim blockReferenceB As Integer = gr.ReadBlockOffset(False)
            m_XValueTracksMean = gr.ReadBoolean
            m_XValue = gr.ReadDouble
            m_YValueTracksMean = gr.ReadBoolean
            m_YValue = gr.ReadDouble
            gr.AdvanceToBlockEnd(blockReferenceB)
        Else
            m_XValueTracksMean = True
            m_XValue = 0
            m_YValueTracksMean = True
            m_YValue = 0
        End If

        '*** Establish layout regions on startup
        Call InitializeLayoutRegions()
    End Sub
    ''' <summary>
    ''' The write order here must match the constructor's read order field for field: block A with
    ''' the standard properties, then block B with X tracking flag, X value, Y tracking flag, Y
    ''' value.
    ''' </summary>
    Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
        ' Records where this data starts under OffsetTableItem.Delimiters, which is the entry the
        ' constructor seeks before reading.
        Call gw.WriteCurrentOffset(OffsetTableItem.Delimiters)
        Call SerializeStandardProperties(gw)

        Dim blockReferenceB As Integer = gw.ReserveBlockMarker(False)
        gw.Write(m_XValueTracksMean)
        gw.Write(m_XValue)
        gw.Write(m_YValueTracksMean)
        gw.Write(m_YValue)
        gw.SetBlockMarker(blockReferenceB, False)

    End Sub
    Friend Overrides Sub RestoreDefaults()
        ' Also recreates the font and resets color, visibility and curve count to their defaults.
        Call InitializeStandardProperties(Nothing)

        '*** Initialize data-specific members ***
        m_XValueTracksMean = True
        m_XValue = 0
        m_YValueTracksMean = True
        m_YValue = 0
    End Sub
    Friend Overrides Sub DisposeManagedResources()
        ' Errors during disposal are swallowed. Setting the font to Nothing makes a repeated call
        ' skip it.
        On Error Resume Next
        If m_Font IsNot Nothing Then
            m_Font.Dispose()
            m_Font = Nothing
        End If
        On Error GoTo 0
    End Sub
    Friend Overrides Sub DisposeUnmanagedResources()
    End Sub
    Private Sub InitializeStandardProperties(ByVal gr As GraphReader)
        '*** Initialize storage members
        m_Visible = True
        m_NumDelimitedCurves = 2
        m_FormattingIsAutomatic = True
        m_Color = Color.Empty
        If m_Font IsNot Nothing Then m_Font.Dispose()
        m_Font = New GraphFont(7.5)

        If gr IsNot Nothing Then
            Dim blockReferenceA As Integer = gr.ReadBlockOffset(False)
            m_Visible = gr.ReadBoolean
            ' Stored as a single byte. Changing the field's type changes what Serialize writes and
            ' breaks saved charts.
            m_NumDelimitedCurves = gr.ReadByte
            m_FormattingIsAutomatic = gr.ReadBoolean
            ' Color and font are only present in the stream when formatting is manual. Otherwise
            ' the defaults set just above remain.
            If Not m_FormattingIsAutomatic Then
                m_Color = gr.ReadColor
                m_Font.CustomFont = gr.ReadFont
            End If
            gr.AdvanceToBlockEnd(blockReferenceA)
        End If
    End Sub
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        Dim blockReferenceA As Integer = gw.ReserveBlockMarker(False)
        gw.Write(m_Visible)
        gw.Write(m_NumDelimitedCurves)
        gw.Write(m_FormattingIsAutomatic)
        ' Mirrors the conditional read in InitializeStandardProperties. Writing these
        ' unconditionally would shift every later field for the reader.
        If Not m_FormattingIsAutomatic Then
            gw.Write(m_Color)
            gw.Write(m_Font.CustomFont)
        End If
        gw.SetBlockMarker(blockReferenceA, False)
    End Sub
#End Region

#Region "Public properties"
    '*** Implements the Visible property ***
    Private m_Visible As Boolean
    ''' <summary>
    ''' Boolean. Controls whether the scatter delimiters are displayed.
    ''' </summary>
    Public Overrides Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(ByVal value As Boolean)
            If m_Visible <> value Then
                m_Visible = value
                ' Visibility decides whether strips above and right of the plot are reserved, so
                ' this needs a layout pass rather than just a redraw.
                Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.DelimiterVisibilityChange)
            End If
        End Set
    End Property

    '*** Storage for NumDelimitedCurves ***
    Private m_NumDelimitedCurves As Byte
    ''' <summary>
    ''' Integer. The number of curves for which we'll report delimited percentages. This value will range from 0 to the number
    ''' defined in the MaximumAllowed property for the Curves.
    ''' </summary>
    Public Property NumDelimitedCurves() As Byte
        Get
            Return m_NumDelimitedCurves
        End Get
        Set(ByVal value As Byte)
            ' The upper bound comes from the curve collection, so the stored count can exceed the
            ' number of curves actually present. Calculate caps it.
            If value < 0 Or value > Graph.Curves.MaximumAllowed Then Throw New ArgumentOutOfRangeException("NumDelimitedCurves")
            If value <> m_NumDelimitedCurves Then
                m_NumDelimitedCurves = value
                ' Calculation dirt is needed because Calculate resizes the percentage table from
                ' this count.
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    '*** Storage for FormattingIsAutomatic ***
    Private m_FormattingIsAutomatic As Boolean
    ''' <summary>
    ''' Boolean. If on, the delimiter will automatically adjust its color and font to the color and font of the axis that
    ''' they are connected to. If off, the delimiter's color and font are defined through the Color and Font properties.
    ''' </summary>
    Public Property FormattingIsAutomatic() As Boolean
        Get
            Return m_FormattingIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If m_FormattingIsAutomatic <> value Then
                m_FormattingIsAutomatic = value
                Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
                ' Turning automatic formatting on discards the custom color and font so the
                ' getters fall back. Turning it off keeps whatever is currently stored.
                If m_FormattingIsAutomatic Then
                    m_Color = Color.Empty
                    m_Font.CustomFont = Nothing
                End If
            End If
        End Set
    End Property

    '*** Storage for Color ***
    Private m_Color As System.Drawing.Color
    ''' <summary>
    ''' A valid System.Drawing.Color. The color of the delimiters in the graph. This property is ignored (and
    ''' color is drawn from the adjacent axes) if FormattingIsAutomatic is true.
    ''' </summary>
    Public Overloads Property Color() As System.Drawing.Color
        Get
            '*** Return color of connected axis ***
            If m_Color.IsEmpty Then
                ' An empty color means automatic. It uses the graph foreground at alpha 195 of
                ' 255, which is partly transparent.
                Return Color.FromArgb(195, Graph.ForegroundColor)
            Else
                Return m_Color
            End If
        End Get
        Set(ByVal value As System.Drawing.Color)
            If Not Object.Equals(value, m_Color) Then
                '*** If a legitimate custom value was assigned ***
                If Not value.IsEmpty Then m_FormattingIsAutomatic = False
                m_Color = value
                Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    '*** Storage for Font ***
    Private m_Font As GraphFont
    ''' <summary>
    ''' A "System.Drawing.Font".  The font to be used for delimiter info boxes. This property can be ignored if
    ''' FormattingIsAutomatic = True as the fonts from the connected axes will be used instead. 
    ''' </summary>
    Public Overloads Property Font() As System.Drawing.Font
        Get
            Return m_Font.Font(Graph, Double.PositiveInfinity)
        End Get
        Set(ByVal value As System.Drawing.Font)
            ' Assigning Nothing clears the custom font without turning automatic formatting back
            ' on. Layout is always dirtied, even if the font is unchanged.
            If value IsNot Nothing Then m_FormattingIsAutomatic = False
            m_Font.CustomFont = value
            Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property

    '*** Storage for X Values ***
    Private m_XValue As Double
    Private m_XValueString As String
    Private m_XValueTracksMean As Boolean
    ''' <summary>
    ''' The X value for the delimiter. 
    ''' </summary>
    Public Property XValue() As Double
        Get
            Return m_XValue
        End Get
        Set(ByVal value As Double)
            ' An explicit value stops mean tracking, so Calculate no longer overwrites it.
            m_XValue = value
            m_XValueTracksMean = False
            Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.InteriorDataChange)
        End Set
    End Property

    '*** Storage for Y Values ***
    Private m_YValue As Double
    Private m_YValueString As String
    Private m_YValueTracksMean As Boolean
    ''' <summary>
    ''' The Y value for the delimiter. 
    ''' </summary>
    Public Property YValue() As Double
        Get
            Return m_YValue
        End Get
        Set(ByVal value As Double)
            ' An explicit value stops mean tracking, so Calculate no longer overwrites it.
            m_YValue = value
            m_YValueTracksMean = False
            Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.InteriorDataChange)
        End Set
    End Property

    ''' <summary>
    ''' Fills in the array passed in with the percent data occurance for the curve's four quadrants, starting with the 
    ''' top right and moving around in a counter-clockwise motion.
    ''' </summary>
    Public Sub GetQuadrantPercentages(ByVal p_CurveIndex As Integer, ByRef p_QuadrantPercentages As Double())
        ' Fills index 0 top right, 1 top left, 2 bottom left and 3 bottom right, each bounded by
        ' the delimiter values and the axis limits. If the curve has no scatter data source, all
        ' four stay 0. The caller's array is always replaced by a new four-element one.
        Dim curveData As ScatterDataSource
        Dim quadrantPercents As Double() = New Double() {0, 0, 0, 0}
        Dim theGraph As ScatterGraph = CType(Graph, ScatterGraph)

        '*** Validate index
        If p_CurveIndex < 0 Or p_CurveIndex > theGraph.Curves.Count - 1 Then Throw New ArgumentOutOfRangeException("CurveIndex")

        '*** Get data source for curve in question.
        curveData = CType(Graph.Curves(p_CurveIndex).DataSource, ScatterDataSource)
        If curveData IsNot Nothing Then
            '*** Find quadrants...
            quadrantPercents(3) = curveData.GetRectangleOccupation(New RectangleD(XValue, YValue, Graph.XAxis.Maximum, Graph.YAxis.Minimum), theGraph.StandardizeXValues, theGraph.StandardizeYValues, False, True, True, True)
            quadrantPercents(2) = curveData.GetRectangleOccupation(New RectangleD(Graph.XAxis.Minimum, YValue, XValue, Graph.YAxis.Minimum), theGraph.StandardizeXValues, theGraph.StandardizeYValues, True, True, True, True)
            quadrantPercents(1) = curveData.GetRectangleOccupation(New RectangleD(Graph.XAxis.Minimum, Graph.YAxis.Maximum, XValue, YValue), theGraph.StandardizeXValues, theGraph.StandardizeYValues, True, True, True, False)
            quadrantPercents(0) = curveData.GetRectangleOccupation(New RectangleD(XValue, Graph.YAxis.Maximum, Graph.XAxis.Maximum, YValue), theGraph.StandardizeXValues, theGraph.StandardizeYValues, False, True, True, False)
        End If

        p_QuadrantPercentages = quadrantPercents
    End Sub
        

    ''' <summary>
    ''' Returns the String that represents the current X position of the delimiter. 
    ''' </summary>
    Public ReadOnly Property XValueText() As String
        Get
            ' This is set by Calculate and is Nothing until Calculate first runs.
            Return m_XValueString
        End Get
    End Property

    Public ReadOnly Property YValueText() As String
        Get
            Return m_YValueString
        End Get
    End Property

#End Region

#Region "Calculation methods"
    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Galvator.DecisionTools.Graphing.Dialog.OptionsDialog)
        theDialog.AddDialogTab(Graph.GetString("OptionsDialog_TabName_Delimiters"), New Galvator.DecisionTools.Graphing.Dialog.ScatterDelimitersOptionsControl(Me))
    End Sub
    ''' <summary>
    ''' Only curve 0 drives the mean-tracking positions. With no curves or no data source, the
    ''' previous X and Y values are kept.
    ''' </summary>
    Friend Overrides Sub Calculate(ByVal p_DelimiterBeingDragged As Boolean)
        Dim scatterGraph As ScatterGraph = CType(Graph, ScatterGraph)

        '*** Get data source for curve in question.
        Dim curveData As ScatterDataSource = Nothing
        If Graph.Curves.Count > 0 Then
            curveData = CType(Graph.Curves.Item(0).DataSource, ScatterDataSource)
        End If

        '*** Calculate the centre coordinate, if we have to... ***
        If curveData IsNot Nothing Then
            If m_XValueTracksMean Then m_XValue = curveData.XMean
            If m_YValueTracksMean Then m_YValue = curveData.YMean
        End If

        '*** Figure out the string versions...
        m_XValueString = Graph.XAxis.FormatValue(m_XValue, AxisValueFormat.GenericValue, False)
        m_YValueString = Graph.YAxis.FormatValue(m_YValue, AxisValueFormat.GenericValue, False)

        '*** Determine actual number of delimited curves in the graph ***
        m_NumDelimitedCurvesActual = Math.Min(m_NumDelimitedCurves, Graph.Curves.Count)

        '*** Create the garbage-collected array of percentages
        ReDim m_QuadrantPercentages(0 To m_NumDelimitedCurvesActual - 1, 0 To 3)


        '*** Now actually get percent occupations... ***
        Dim delimitedCurvesActual As Integer
        Dim quadrant As Integer
        Dim quadrantPercents As Double() = Nothing
        For delimitedCurvesActual = 0 To m_NumDelimitedCurvesActual - 1
            GetQuadrantPercentages(delimitedCurvesActual, quadrantPercents)
            For quadrant = 0 To 3
                ' A NaN share is shown as "-" rather than a percentage.
                If quadrantPercents Is Nothing OrElse Double.IsNaN(quadrantPercents(quadrant)) Then
                    m_QuadrantPercentages(delimitedCurvesActual, quadrant) = "-"
                Else
                    ' For example 0.256 becomes "25.6%".
                    m_QuadrantPercentages(delimitedCurvesActual, quadrant) = Format(quadrantPercents(quadrant), "0.0%")
                End If
            Next
        Next
    End Sub
#End Region

#Region "Layout methods and properties"
    '*** These are currently defined as TextLayoutRegions so that you can edit them
    '*** by direct text entry. We'll need to consider if this should change down the line.
    Private WithEvents m_XTextDisplayRegion As Layout.TextLayoutRegion
    Private WithEvents m_XDelimiterLineRegion As Layout.LayoutRegion
    Private WithEvents m_YTextDisplayRegion As Layout.TextLayoutRegion
    Private WithEvents m_YDelimiterLineRegion As Layout.LayoutRegion
    Private WithEvents m_CenterDragRegion As Layout.LayoutRegion

    Private m_QuadrantInfoBoxRects As System.Drawing.Rectangle()
    Private m_QuadrantPercentageRects As System.Drawing.Rectangle(,)   'First index -> number of delimited curve, secnd ondex -> quadrant index

    Private Sub InitializeLayoutRegions()
        m_XTextDisplayRegion = New Layout.TextLayoutRegion(Me, Layout.TextOrientation.Horizontal, StringAlignment.Center, True)
        m_XDelimiterLineRegion = New Layout.LayoutRegion()
        m_YTextDisplayRegion = New Layout.TextLayoutRegion(Me, Layout.TextOrientation.VerticalUp, StringAlignment.Center, True)
        m_YDelimiterLineRegion = New Layout.LayoutRegion()
        m_CenterDragRegion = New Layout.LayoutRegion()
    End Sub
    Friend Overrides Sub ResetLayoutState()
        '*** Reset layout regions ***
        m_ActuallyVisible = False
        m_TopLayoutRect = Nothing
        m_RightLayoutRect = Nothing
        m_LayoutX = 0
        m_LayoutY = 0
        m_XTextDisplayRegion.ResetLayout()
        m_XDelimiterLineRegion.ResetLayout()
        m_YTextDisplayRegion.ResetLayout()
        m_YDelimiterLineRegion.ResetLayout()
        m_CenterDragRegion.ResetLayout()

        '*** Forget individual region arrays ***
        m_QuadrantInfoBoxRects = Nothing
        m_QuadrantPercentageRects = Nothing
    End Sub

    Friend Overrides Function PerformInitialLayout(ByVal g As System.Drawing.Graphics, ByRef p_SourceRect As System.Drawing.Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean
        Dim neededWidthToTheRightOfPlotArea As Integer
        Dim neededHeightAbovePlotArea As Integer

        '*** Determine if the element isn't visible anyway ***
        If Not m_Visible Then Return True

        '*** Calculate minimum grabber size (based on DPI setting) 
        m_GrabberSize = CInt(Graph.DPIScaleFactor * GRABBER_SIZE)

        '*** Never draw the delimiters in thumbnail mode ***
        If p_ThumbnailMode Then
            m_ActuallyVisible = False
            Return True
        End If

        '*** Get the layout size needs... ***
        Call GetLayoutSizeRequirements(g, neededHeightAbovePlotArea, neededWidthToTheRightOfPlotArea)

        '*** Only draw these if the source rectangle has room for them... ***
        m_ActuallyVisible = p_SourceRect.Height >= neededHeightAbovePlotArea And p_SourceRect.Width >= neededWidthToTheRightOfPlotArea
        If Not m_ActuallyVisible Then Return True

        '*** Pull required layout rectangles off of the source (passed in) rectangle... ***
        RectangleSupport.PullOffRectangle(p_SourceRect, RectangleSupport.RectangleSide.Top, neededHeightAbovePlotArea, m_TopLayoutRect)
        RectangleSupport.PullOffRectangle(p_SourceRect, RectangleSupport.RectangleSide.Right, neededWidthToTheRightOfPlotArea, m_RightLayoutRect)

        Return True
    End Function
    Friend Overrides Sub PerformFinalLayout(ByVal g As System.Drawing.Graphics, ByVal p_PlotAreaRect As System.Drawing.Rectangle, ByVal p_ThumbnailMode As Boolean)
        If Not m_ActuallyVisible Then Return

        '*** Handle layout of delimiter rectangles, which we passed on previous layout pass
        '*** We need to make the dragging rectangles go outside the plot rectangle by 1 on each side.
        '*** This makes the cursor appear just before it hits the "top" of a rectangle.
        m_TopLayoutRect.X = p_PlotAreaRect.X - 1
        m_TopLayoutRect.Width = p_PlotAreaRect.Width + 1
        m_RightLayoutRect.Y = p_PlotAreaRect.Y
        m_RightLayoutRect.Height = p_PlotAreaRect.Height

        '*** Layout data delimiters.
        LayoutDelimiterPositions(g, False)       'False -> Do not force recalculation of the data

    End Sub
    ''' <summary>
    ''' Gets how much space we'd like to get in various areas
    ''' </summary>
    Private Sub GetLayoutSizeRequirements(ByVal g As Graphics, ByRef neededHeightAbovePlotArea As Integer, ByRef neededWidthToTheRightOfPlotArea As Integer)
        '*** Calculate font height
        Dim textHeight As Integer = DrawingSupport.FontHeight(Font, g, True)
        ' Both strips use the same thickness. For example a grabber of 6 and text height 12 gives
        ' 18 pixels above and to the right.
        neededHeightAbovePlotArea = m_GrabberSize + textHeight
        neededWidthToTheRightOfPlotArea = m_GrabberSize + textHeight
    End Sub
#End Region

#Region "Instance layout members and properties"
    '*** Private status members...
    Private m_ActuallyVisible As Boolean
    Private m_TopLayoutRect As System.Drawing.Rectangle
    Private m_RightLayoutRect As System.Drawing.Rectangle

    Friend Property ActuallyVisible() As Boolean
        Get
            Return m_ActuallyVisible
        End Get
        Set(ByVal value As Boolean)
            m_ActuallyVisible = value
        End Set
    End Property
    Friend ReadOnly Property TopLayoutRect() As System.Drawing.Rectangle
        Get
            Return m_TopLayoutRect
        End Get
    End Property
    Friend ReadOnly Property RightLayoutRect() As System.Drawing.Rectangle
        Get
            Return m_RightLayoutRect
        End Get
    End Property
#End Region

#Region "Private coordinate transformation members"
    '*** These hold actual offsets, in layout coordinates... ***
    Private m_LayoutX As Integer
    Private m_XDelimiterIsDocked As Boolean
    Private m_XDelimiterIsSelected As Boolean

    Private m_LayoutY As Integer
    Private m_YDelimiterIsDocked As Boolean
    Private m_YDelimiterIsSelected As Boolean

    Private m_NumDelimitedCurvesActual As Integer
    Private m_QuadrantPercentages(,) As String

    Private m_GrabberSize As Integer
#End Region

#Region "Properties Through Which Layout and Fonts Can Be Customized"

    Private Function GetFormattedTextColor(ByVal whichLayoutRegion As Layout.TextLayoutRegion) As System.Drawing.Color Implements IFormatGraphLayoutText.GetFormattedTextColor
        Return Graph.ForegroundColor
    End Function

    Private Function GetFormattedTextFont(ByVal whichLayoutRegion As Layout.TextLayoutRegion) As System.Drawing.Font Implements IFormatGraphLayoutText.GetFormattedTextFont
        Return Font
    End Function


#End Region

#Region "Draw methods"
    Friend Overrides Sub Draw_LayerOne(ByVal g As System.Drawing.Graphics)
        '*** Simple test if visible
        If Not m_ActuallyVisible Then Return

        '*** Calculate draw layers... ***
        Dim highlitBrush As Brush = New SolidBrush(Color)
        Dim primaryPen As Pen = New Pen(Color)

        '*** If in debug mode, fill in layout rects ***
        If Graph.DebugLayout Then
            g.FillRectangle(Brushes.Chartreuse, m_TopLayoutRect)
            g.FillRectangle(Brushes.Chartreuse, m_RightLayoutRect)

            '*** Draw the X-Text Line...
            m_XTextDisplayRegion.FillBoundsRectangle(g, Color.DarkBlue)

            '*** Draw the Y-Text Line...
            m_YTextDisplayRegion.FillBoundsRectangle(g, Color.DarkBlue)
        End If

        '*** Draw the X line... ***
        Dim line1 As New Point(m_LayoutX, Graph.PlotArea.LayoutRectangle.Top)
        Dim line2 As New Point(m_LayoutX, Graph.PlotArea.LayoutRectangle.Bottom)
        If m_XDelimiterIsSelected Then
            ' A selected line is drawn as a 3 pixel band centered on the line position.
            g.FillRectangle(highlitBrush, m_LayoutX - 1, line1.Y, 3, line2.Y - line1.Y)
        ElseIf Not m_XDelimiterIsDocked Then
            g.DrawLine(primaryPen, line1, line2)
        End If

        '*** Draw grabber for the X line ***
        DrawingSupport.DrawSymbol(g, PointStyle.Diamond, m_GrabberSize, line1, Graph.BackgroundBrush, primaryPen, Graph.ForegroundPen, False)
        DrawingSupport.DrawSymbol(g, PointStyle.Diamond, m_GrabberSize, line1, highlitBrush, primaryPen, Graph.ForegroundPen, False)

        '*** Draw the X-Text Line...
        m_XTextDisplayRegion.DrawText(g)


        '*** Draw the Y line... ***
        Dim line3 As New Point(Graph.PlotArea.LayoutRectangle.Left, m_LayoutY)
        Dim line4 As New Point(Graph.PlotArea.LayoutRectangle.Right - 2, m_LayoutY)

        If m_YDelimiterIsSelected Then
            g.FillRectangle(highlitBrush, line3.X, m_LayoutY - 1, line4.X - line3.X, 3)
        ElseIf Not m_YDelimiterIsDocked Then
            g.DrawLine(primaryPen, line3, line4)
        End If

        '*** Draw grabber for the Y line ***
        DrawingSupport.DrawHorizontalFilledTriangleSymbol(g, m_GrabberSize, line4, True, Graph.BackgroundBrush, Graph.ForegroundPen, False)
        DrawingSupport.DrawHorizontalFilledTriangleSymbol(g, m_GrabberSize, line4, True, highlitBrush, Graph.ForegroundPen, False)

        '*** Draw the Y-Text Line...
        m_YTextDisplayRegion.DrawText(g)

        '*** Clean up... ***
        highlitBrush.Dispose()
        primaryPen.Dispose()
    End Sub
    Friend Overrides Sub Draw_LayerTwo(ByVal g As System.Drawing.Graphics)
        '*** Simple test if visible
        If Not m_ActuallyVisible Then Return

        '*** Draw quadrant delimited ratios ***
        Dim whichQuadrant As Integer
        For whichQuadrant = 0 To 3
            If Not m_QuadrantInfoBoxRects(whichQuadrant).IsEmpty Then g.FillRectangle(Graph.BackgroundBrush, m_QuadrantInfoBoxRects(whichQuadrant))
        Next

        Dim dataCurves As Integer
        Dim percentageText As Brush
        For dataCurves = 0 To m_NumDelimitedCurvesActual - 1
            ' One brush per curve, released at the end of each iteration. The text uses a brush
            ' contrasting with that curve's color so it stays readable on the fill.
            percentageText = Graph.Curves(dataCurves).CreateSolidBrush(True)
            For whichQuadrant = 0 To 3
                ' Rows here correspond to rows of m_QuadrantPercentages, both indexed by curve 0
                ' to the actual count minus 1.
                If Not m_QuadrantPercentageRects(dataCurves, whichQuadrant).IsEmpty Then
                    g.FillRectangle(percentageText, m_QuadrantPercentageRects(dataCurves, whichQuadrant))
                    g.DrawString(m_QuadrantPercentages(dataCurves, whichQuadrant), Font, Graph.ConstrastBrush(Graph.Curves(dataCurves).EffectiveColor), m_QuadrantPercentageRects(dataCurves, whichQuadrant), StockGraphicsObjects.StandardStringFormat)

                End If
            Next
            percentageText.Dispose()
        Next
    End Sub
#End Region

#Region "Context menu for the delimiters"
    Friend Overrides Sub AddContextMenuItems(ByVal theMenu As Galvator.DecisionTools.Graphing.ContextMenuItem)
    End Sub
    Private Sub Command_DelimiterOptions(ByVal sourceMenuItem As Galvator.DecisionTools.Graphing.ContextMenuItem)
    End Sub

#End Region

#Region "Interaction handlers"
    ''' <summary>
    ''' Any release of a line region clears both selections, including one made through the center
    ''' region.
    ''' </summary>
    Friend Sub InteractionReleasedEventHandler(ByVal sender As Object, ByVal ea As Layout.InteractionBeingReleasedEventArgs) Handles m_XDelimiterLineRegion.InteractionBeingReleased, m_YDelimiterLineRegion.InteractionBeingReleased
        If m_XDelimiterIsSelected Or m_YDelimiterIsSelected Then
            m_XDelimiterIsSelected = False
            m_YDelimiterIsSelected = False
            Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
        End If
    End Sub
    Friend Sub MouseEventHandler(ByVal sender As Object, ByVal ea As Layout.MouseActionEventArgs) Handles m_XDelimiterLineRegion.MouseAction, m_YDelimiterLineRegion.MouseAction, m_CenterDragRegion.MouseAction
        Dim changedState As Boolean
        Dim forceRecalculation As Boolean
        Dim updateInfoPanelAfterRelease As Boolean
        Dim whichRegion As Layout.LayoutRegion = CType(sender, Layout.LayoutRegion)

        forceRecalculation = False
        updateInfoPanelAfterRelease = False
        changedState = False

        Select Case ea.WhichEvent

            Case MouseEventType.Down
                If ea.Button = MouseButtons.Left Then
                    ' Capturing keeps move events coming to this region while the mouse is outside
                    ' it.
                    whichRegion.CaptureInteraction(Graph)
                    If whichRegion Is m_XDelimiterLineRegion And Not m_XDelimiterIsSelected Then
                        m_XDelimiterIsSelected = True
                        forceRecalculation = True       'Force redraw...
                    End If
                    If whichRegion Is m_YDelimiterLineRegion And Not m_YDelimiterIsSelected Then
                        m_YDelimiterIsSelected = True
                        forceRecalculation = True       'Force redraw...
                    End If
                    ' The center region selects both lines so they move together.
                    If whichRegion Is m_CenterDragRegion And (Not m_XDelimiterIsSelected Or Not m_YDelimiterIsSelected) Then
                        m_XDelimiterIsSelected = True
                        m_YDelimiterIsSelected = True
                        forceRecalculation = True       'Force redraw...
                    End If
                End If

            ' Capture loss is treated like a button release so a selection cannot be left stuck.
            Case MouseEventType.Up, MouseEventType.CaptureLoss
                whichRegion.ReleaseInteraction(Graph)
                If whichRegion Is m_XDelimiterLineRegion And m_XDelimiterIsSelected Then
                    m_XDelimiterIsSelected = False
                    forceRecalculation = True
                    updateInfoPanelAfterRelease = True
                End If
                If whichRegion Is m_YDelimiterLineRegion And m_YDelimiterIsSelected Then
                    m_YDelimiterIsSelected = False
                    forceRecalculation = True
                    updateInfoPanelAfterRelease = True
                End If
                If whichRegion Is m_CenterDragRegion And (m_XDelimiterIsSelected Or m_YDelimiterIsSelected) Then
                    m_XDelimiterIsSelected = False
                    m_YDelimiterIsSelected = False
                    forceRecalculation = True
                    updateInfoPanelAfterRelease = True
                End If

            Case MouseEventType.Move
                Dim roundingStyle As AxisRoundingStyle
                '*** X axis being dragged... ***
                If whichRegion Is m_XDelimiterLineRegion And m_XDelimiterIsSelected Then
                    ' Holding Ctrl while dragging snaps to the fine rounding step instead of the
                    ' coarse one.
                    roundingStyle = If((Control.ModifierKeys And Keys.Control) <> 0, AxisRoundingStyle.Fine, AxisRoundingStyle.Coarse)
                    Call DragXDelimiter(ea.X, roundingStyle)
                    changedState = True
                End If
                If whichRegion Is m_YDelimiterLineRegion And m_YDelimiterIsSelected Then
                    roundingStyle = If((Control.ModifierKeys And Keys.Control) <> 0, AxisRoundingStyle.Fine, AxisRoundingStyle.Coarse)
                    Call DragYDelimiter(ea.Y, roundingStyle)
                    changedState = True
                End If
                ' A center drag moves both lines only while both are selected.
                If whichRegion Is m_CenterDragRegion And (m_XDelimiterIsSelected And m_YDelimiterIsSelected) Then
                    roundingStyle = If((Control.ModifierKeys And Keys.Control) <> 0, AxisRoundingStyle.Fine, AxisRoundingStyle.Coarse)
                    Call DragXDelimiter(ea.X, roundingStyle)
                    Call DragYDelimiter(ea.Y, roundingStyle)
                    changedState = True
                End If

        End Select

        '*** Update after we changed state...
        If changedState Then
            ' While dragging, positions and percentages are recomputed at once on a graphics
            ' object from the host bitmap. Only a redraw is requested, which avoids a full layout
            ' per mouse move.
            Dim g As Graphics = Graphics.FromImage(Graph.ControlHostBitmap)
            Calculate(True)
            LayoutDelimiterPositions(g, True)
            g.Dispose()
            Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.InteriorDataChange)
        Else
            If updateInfoPanelAfterRelease Then
                ' After a release a full layout is requested so the text regions settle on the
                ' final values.
                Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)

            End If
            If forceRecalculation Then
                Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.InteriorDataChange)
            End If
        End If

    End Sub
#End Region

#Region "Methods to drag delimiters"
    Private Sub DragXDelimiter(ByVal dragLayoutX As Integer, ByVal roundingStyle As AxisRoundingStyle)
        Dim xLayoutMinimum As Integer
        Dim xLayoutMaximum As Integer

        Dim axis As NumericAxis = CType(Graph.XAxis, NumericAxis)
        'Note: this is our LAYOUT offset, not the data value.
        m_XValue = axis.Transform_LayoutToData(dragLayoutX)
        m_XValueTracksMean = False

        ' Outside the axis range the value becomes an infinity, so that side's quadrants extend to
        ' the axis limit and the value is not rounded.
        If m_XValue < axis.Minimum Then
            m_XValue = Double.NegativeInfinity
        ElseIf m_XValue > axis.Maximum Then
            m_XValue = Double.PositiveInfinity
        End If

        '*** Round non-infinite values ***
        If Not Double.IsInfinity(m_XValue) Then m_XValue = axis.RoundValue(m_XValue, roundingStyle, 0)

        '*** Do some clipping...
        If Double.IsInfinity(m_XValue) Then
            xLayoutMinimum = m_TopLayoutRect.X
            xLayoutMaximum = m_TopLayoutRect.Right
            m_LayoutX = dragLayoutX
            If m_LayoutX < xLayoutMinimum Then
                m_LayoutX = xLayoutMinimum
            ElseIf m_LayoutX > xLayoutMaximum Then
                m_LayoutX = xLayoutMaximum
            End If
        Else
            m_LayoutX = axis.Transform_DataToLayout(m_XValue)
        End If
    End Sub
    Private Sub DragYDelimiter(ByVal dragLayoutY As Integer, ByVal roundingStyle As AxisRoundingStyle)
        Dim yLayoutMinimum As Integer
        Dim yLayoutMaximum As Integer

        Dim axis As NumericAxis = CType(Graph.YAxis, NumericAxis)
        'Note: this is our LAYOUT offset, not the data value.
        m_YValue = axis.Transform_LayoutToData(dragLayoutY)
        m_YValueTracksMean = False

        If m_YValue < axis.Minimum Then
            m_YValue = Double.NegativeInfinity
        ElseIf m_YValue > axis.Maximum Then
            m_YValue = Double.PositiveInfinity
        End If

        '*** Round non-infinite values ***
        If Not Double.IsInfinity(m_YValue) Then m_YValue = axis.RoundValue(m_YValue, roundingStyle, 0)

        '*** Do some clipping...
        If Double.IsInfinity(m_YValue) Then
            ' Layout Y grows downward, so the bottom edge is the low limit. For example with top
            ' 10 and bottom 300, a drag to 320 is held at 300.
            yLayoutMinimum = m_RightLayoutRect.Bottom
            yLayoutMaximum = m_RightLayoutRect.Top
            m_LayoutY = dragLayoutY
            If m_LayoutY > yLayoutMinimum Then
                m_LayoutY = yLayoutMinimum
            ElseIf m_LayoutY < yLayoutMaximum Then
                m_LayoutY = yLayoutMaximum
            End If
        Else
            m_LayoutY = axis.Transform_DataToLayout(m_YValue)
        End If
    End Sub
#End Region

#Region "Text-oriented delimiter changing methods"
    Private Sub m_XTextDisplayRegion_TextChanged(ByVal sender As Object, ByVal ea As Layout.TextChangedEventArgs) Handles m_XTextDisplayRegion.TextChanged
        Dim newDoublePosition As Double

        '*** Get the relevant x axis
        Dim axis As NumericAxis = CType(Graph.XAxis, NumericAxis)

        '*** See if we can handle this value
        If axis.DateScalingUsed Then
            '*** Is date, *must* be parseable in current culture
            If Not DateSuppoort.IsGoodDate(ea.NewText) Then
                ' Cancelling rejects the edit, and the previous value stays in effect.
                ea.Cancel()
                Return
            End If
            newDoublePosition = DateSuppoort.DateStringToDouble(ea.NewText)
        Else
            '*** Is numeric
            If Not IsNumeric(ea.NewText) Then
                ea.Cancel()
                Return
            End If
            newDoublePosition = CDbl(ea.NewText)
        End If

        ' The typed value is in displayed units. This converts it back to data units before
        ' storing.
        m_XValue = axis.RemoveScaleFactor(newDoublePosition)
        m_XValueTracksMean = False

        ' Recalculates right away so percentages and text reflect the typed value, then requests
        ' layout to move the line.
        Call Calculate(False)
        Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)
    End Sub
    Private Sub m_YTextDisplayRegion_TextChanged(ByVal sender As Object, ByVal ea As Layout.TextChangedEventArgs) Handles m_YTextDisplayRegion.TextChanged
        Dim newDoublePosition As Double

        '*** Get the relevant y axis...
        Dim axis As NumericAxis = CType(Graph.YAxis, NumericAxis)

        '*** See if we can handle this value
        If axis.DateScalingUsed Then
            '*** Is date, *must* be parseable in current culture
            If Not DateSuppoort.IsGoodDate(ea.NewText) Then
                ea.Cancel()
                Return
            End If
            newDoublePosition = DateSuppoort.DateStringToDouble(ea.NewText)
        Else
            '*** Is numeric
            If Not IsNumeric(ea.NewText) Then
                ea.Cancel()
                Return
            End If
            newDoublePosition = CDbl(ea.NewText)
        End If

        '*** Use it...
        m_YValue = axis.RemoveScaleFactor(newDoublePosition)
        m_YValueTracksMean = False

        Call Calculate(False)
        Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)

    End Sub
#End Region
End Class
