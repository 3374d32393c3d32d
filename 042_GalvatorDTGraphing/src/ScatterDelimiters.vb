''' <summary>
''' Draws a pair of movable crossing delimiter lines on a scatter graph, one vertical at m_XValue
''' and one horizontal at m_YValue, which split the plot area into four quadrants, and shows what
''' share of each curve's points falls in each quadrant. Calculate refreshes the delimiter values,
''' label strings and percentage strings. PerformInitialLayout reserves a strip above and to the
''' right of the plot area, and PerformFinalLayout then calls LayoutDelimiterPositions to place the
''' lines, labels, hit regions and info boxes. Draw_LayerOne paints the lines and grabbers, and
''' Draw_LayerTwo paints the boxes. Mouse drags and label edits change m_XValue and m_YValue, stop
''' them tracking the mean and re-run calculation and layout, so Calculate must run before layout
''' because layout and drawing size their arrays from m_NumDelimitedCurvesActual.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Public Class ScatterDelimiters
  Inherits DelimiterCollection
  Implements IFormatGraphLayoutText

  ''' <summary>
  ''' Grabber size in unscaled units; PerformInitialLayout multiplies it by the graph's FontScaling,
  ''' so a scaling of 1.5 gives a 6-pixel grabber.
  ''' </summary>
  Const GRABBER_SIZE As Integer = 4
  Const INTERACTION_WIDTH As Integer = 2
  ''' <summary>
  ''' Padding inside each quadrant info box, also used as the vertical gap between its rows.
  ''' </summary>
  Const QUADRANT_INFO_BOX_BORDER As Integer = 2
  ''' <summary>
  ''' Inset in pixels of each quadrant info box from its corner of the plot area.
  ''' </summary>
  Const QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE As Integer = 10

  ''' <summary>
  ''' Reads the saved state when a reader is supplied, and otherwise uses the defaults, which place
  ''' both delimiters on the mean of the data.
  ''' </summary>
  Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
    MyBase.New(p_Graph)
    ' A reader that cannot seek to the delimiter section is dropped, so a stream without that
    ' section falls back to defaults instead of reading from the wrong position.
    If ((Not gr Is Nothing) AndAlso (Not gr.SeekOffset(OffsetTableItem.Delimiters))) Then _
      gr = Nothing
    If (Not gr Is Nothing) Then
      Me.InitializeStandardProperties(gr)
    Else
      Me.InitializeStandardProperties(Nothing)
    End If
    If (Not gr Is Nothing) Then
      ' read in our custom data 
      Dim iOrigPosition As Integer = gr.ReadBlockOffset(False)
      Me.m_XValueTracksMean = gr.ReadBoolean()
      Me.m_XValue = gr.ReadDouble()
      Me.m_YValueTracksMean = gr.ReadBoolean()
      Me.m_YValue = gr.ReadDouble()
      ' Skips any bytes left in the block, so a block holding more fields than are read here still
      ' leaves the reader at the next section.
      gr.AdvanceToBlockEnd(iOrigPosition)
    Else
      ' defaults
      Me.m_XValueTracksMean = True
      Me.m_XValue = 0.0#
      Me.m_YValueTracksMean = True
      Me.m_YValue = 0.0#
    End If
    ' The layout regions are created whether or not the state came from a reader, because layout
    ' and the WithEvents handlers need them.
    Me.InitializeLayoutRegions()
  End Sub

  ''' <summary>
  ''' Writes the section offset, then the standard-properties block, then a second block with the
  ''' two tracking flags and two values; the constructor reads them back in this exact order.
  ''' </summary>
  Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
    gw.WriteCurrentOffset(OffsetTableItem.Delimiters)
    Me.SerializeStandardProperties(gw)
    Dim iBMPos As Integer = gw.ReserveBlockMarker(False)
    gw.Write(Me.m_XValueTracksMean)
    gw.Write(Me.m_XValue)
    gw.Write(Me.m_YValueTracksMean)
    gw.Write(Me.m_YValue)
    gw.SetBlockMarker(iBMPos, False)
  End Sub

  ''' <summary>
  ''' Puts back the same defaults as the constructor; the layout regions are kept and the graph is
  ''' not marked dirty here.
  ''' </summary>
  Friend Overrides Sub RestoreDefaults()
    Me.InitializeStandardProperties(Nothing)
    Me.m_XValueTracksMean = True
    Me.m_XValue = 0.0#
    Me.m_YValueTracksMean = True
    Me.m_YValue = 0.0#
  End Sub

  Friend Overrides Sub DisposeManagedResources()
    ' Errors raised while disposing the font are ignored, so disposal always continues.
    On Error Resume Next
    If Not Me.m_Font Is Nothing Then
      Me.m_Font.Dispose()
      Me.m_Font = Nothing
    End If
    On Error GoTo 0
  End Sub

  Friend Overrides Sub DisposeUnmanagedResources()
    ' no extra resources used
  End Sub

  ''' <summary>
  ''' Sets every standard property to its default first, then overwrites the defaults from the
  ''' reader if there is one; the color and custom font are only present when formatting was not
  ''' automatic.
  ''' </summary>
  Private Sub InitializeStandardProperties(ByVal gr As GraphReader)
    Me.m_Visible = True
    Me.m_NumDelimitedCurves = 2
    Me.m_FormattingIsAutomatic = True
    Me.m_Color = System.Drawing.Color.Empty
    ' Disposes any earlier font before replacing it, because RestoreDefaults calls this method on
    ' a live object.
    If Me.m_Font IsNot Nothing Then Me.m_Font.Dispose()
    Me.m_Font = New GraphFont(7.5)

    If (Not gr Is Nothing) Then
      Dim iOrigPosition As Integer = gr.ReadBlockOffset(False)
      Me.m_Visible = gr.ReadBoolean                'Typed versions of serialization methods
      Me.m_NumDelimitedCurves = gr.ReadByte        'are used to promote code readability
      Me.m_FormattingIsAutomatic = gr.ReadBoolean
      ' Mirrors SerializeStandardProperties, which writes color and font only for manual
      ' formatting; reading them in any other case would misalign the stream.
      If (Not Me.m_FormattingIsAutomatic) Then
        Me.m_Color = gr.ReadColor
        Me.m_Font.CustomFont = gr.ReadFont()
      End If
      gr.AdvanceToBlockEnd(iOrigPosition)
    End If
  End Sub

  Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
    Dim blockMarkerPosition As Integer = gw.ReserveBlockMarker(False)
    gw.Write(Me.m_Visible)                 'Typed versions of serialization methods
    gw.Write(Me.m_NumDelimitedCurves)      'are used to promote code readability
    gw.Write(Me.m_FormattingIsAutomatic)
    If (Not Me.m_FormattingIsAutomatic) Then
      gw.Write(Me.m_Color)
      gw.Write(Me.m_Font.CustomFont)
    End If
    gw.SetBlockMarker(blockMarkerPosition, False)
  End Sub

  'Properties -----------------------------------------------------------
  Private m_Visible As Boolean
  ''' <summary>
  ''' Requested number of curves to report in the quadrant boxes; Calculate caps it by the number of
  ''' curves that have a data source.
  ''' </summary>
  Private m_NumDelimitedCurves As Byte

  Public Overrides Property Visible() As Boolean
    Get
      Return Me.m_Visible
    End Get
    Set(ByVal Value As Boolean)
      ' The graph is only marked dirty when the value really changes.
      If (Not (Me.m_Visible = Value)) Then
        Me.m_Visible = Value
        Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.DelimiterVisibilityChange)
      End If
    End Set
  End Property

  Public Property NumDelimitedCurves() As Byte
    Get
      Return Me.m_NumDelimitedCurves
    End Get
    Set(ByVal Value As Byte)
      ' The upper limit is the graph's maximum allowed number of curves; a value above it throws
      ' before any state changes.
      If (Value < 0 Or Value > Me.Graph.Curves.MaximumAllowed) Then Throw New System.ArgumentOutOfRangeException("NumDelimitedCurves")

      If Value <> Me.m_NumDelimitedCurves Then
        Me.m_NumDelimitedCurves = Value
        Me.Graph.AddDirt(DirtyState.Calculation)
      End If
    End Set
  End Property

  ''' <summary>
  ''' When True, the color and custom font are not stored or serialized, and the automatic color is
  ''' used.
  ''' </summary>
  Private m_FormattingIsAutomatic As Boolean
  Private m_Color As System.Drawing.Color

  ''' <summary>
  ''' Turning automatic formatting on also clears the custom color and font; turning it off keeps
  ''' whatever values are already set.
  ''' </summary>
  Public Property FormattingIsAutomatic() As Boolean
    Get
      Return Me.m_FormattingIsAutomatic
    End Get
    Set(ByVal value As Boolean)
      If (Me.m_FormattingIsAutomatic <> value) Then
        Me.m_FormattingIsAutomatic = value
        Me.Graph.AddDirt(DirtyState.Layout)
        If (Me.m_FormattingIsAutomatic) Then
          Me.m_Color = System.Drawing.Color.Empty
          Me.m_Font.CustomFont = Nothing
        End If
      End If
    End Set
  End Property

  ''' <summary>
  ''' An empty stored color means "automatic", so the getter never returns Empty but falls back to
  ''' AutomaticColor.
  ''' </summary>
  Public Property Color() As System.Drawing.Color
    Get
      If Me.m_Color.IsEmpty Then
        Return Me.AutomaticColor
      Else
        Return Me.m_Color
      End If
    End Get
    Set(ByVal value As System.Drawing.Color)
      If (Not (value.Equals(Me.m_Color))) Then
        ' Setting any real color switches off automatic formatting; setting Empty leaves the flag
        ' alone but makes the getter return the automatic color again.
        If (Not (value.IsEmpty)) Then Me.m_FormattingIsAutomatic = False
        Me.m_Color = value
        Me.Graph.AddDirt(DirtyState.Layout)
      End If
    End Set
  End Property

  Friend ReadOnly Property AutomaticColor() As System.Drawing.Color
    Get
      ' Uses the foreground color at alpha 195 of 255, so the delimiters are partly transparent;
      ' Draw_LayerOne paints grabbers over the background first for this reason.
      Return System.Drawing.Color.FromArgb(195, Me.Graph.ForegroundColor)
    End Get
  End Property

  ''' <summary>
  ''' Holds the base size and any custom font; it is disposed when replaced and in
  ''' DisposeManagedResources.
  ''' </summary>
  Private m_Font As GraphFont

  Public Property Font() As System.Drawing.Font
    Get
      Return Me.m_Font(Me.Graph, Double.PositiveInfinity)
    End Get
    Set(ByVal value As System.Drawing.Font)
      ' Passing Nothing clears the custom font but leaves FormattingIsAutomatic as it is; the
      ' graph is marked dirty even when the font does not change.
      If (Not (value Is Nothing)) Then Me.m_FormattingIsAutomatic = False
      Me.m_Font.CustomFont = value
      Me.Graph.AddDirt(DirtyState.Layout)
    End Set
  End Property

  ''' <summary>
  ''' While True, Calculate replaces m_XValue with the X mean of the first curve's data; setting
  ''' XValue, dragging or editing the label sets it to False.
  ''' </summary>
  Private m_XValueTracksMean As Boolean
  ''' <summary>
  ''' Delimiter position in axis data units; a drag beyond the axis range stores negative or
  ''' positive infinity, which layout treats as docked.
  ''' </summary>
  Private m_XValue As Double

  Public Property XValue() As Double
    Get
      Return Me.m_XValue
    End Get

    Set(ByVal Value As Double)
      ' Any explicit value, even one equal to the current mean, stops mean tracking for good until
      ' RestoreDefaults or a reload.
      Me.m_XValue = Value
      Me.m_XValueTracksMean = False
      Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.InteriorDataChange)
    End Set
  End Property

  ''' <summary>
  ''' Same role as m_XValueTracksMean, for the horizontal delimiter and the Y mean.
  ''' </summary>
  Private m_YValueTracksMean As Boolean
  Private m_YValue As Double

  Public Property YValue() As Double
    Get
      Return Me.m_YValue
    End Get

    Set(ByVal Value As Double)
      Me.m_YValue = Value
      Me.m_YValueTracksMean = False
      Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.InteriorDataChange)
    End Set
  End Property

  ''' <summary>
  ''' Returns four fractions through the ByRef array: indices 3, 2, 1, 0 are the quadrants commented
  ''' below as upper right, upper left, lower left and lower right. Each quadrant rectangle is built
  ''' from the delimiter values and the matching axis extremes, and is passed with the graph's
  ''' standardization settings to the data source. The array is always replaced, never left Nothing.
  ''' </summary>
  Public Sub GetQuadrantPercentages(ByVal p_CurveIndex As Integer, _
                                      ByRef p_QuadrantPercentages As Double())
    ' A fresh four-element array, so a curve without a data source returns 0 for every quadrant.
    Dim dOutPercentages(3) As Double
    Dim sg As ScatterGraph = Me.Graph

    ' See if we were passed a valid curve index 
    If p_CurveIndex < 0 Or p_CurveIndex > sg.Curves.Count - 1 Then
      ' An index outside the curve list throws before any result is written.
      Throw New System.ArgumentOutOfRangeException("CurveIndex")
    End If

    Dim SDS As ScatterDataSource = Me.Graph.Curves(p_CurveIndex).DataSource
    If SDS IsNot Nothing Then
      ' Upper Right Quadrant
      dOutPercentages(3) = SDS.GetRectangleOccupation(New RectangleD(Me.m_XValue, Me.m_YValue, Me.Graph.XAxis.Maximum, Me.Graph.YAxis.Minimum), sg.StandardizeXValues, sg.StandardizeYValues, False, True, True, True)

      ' Upper Left Quadrant
      dOutPercentages(2) = SDS.GetRectangleOccupation(New RectangleD(Me.Graph.XAxis.Minimum, Me.m_YValue, Me.m_XValue, Me.Graph.YAxis.Minimum), sg.StandardizeXValues, sg.StandardizeYValues, True, True, True, True)

      ' Lower Left Quadrant
      dOutPercentages(1) = SDS.GetRectangleOccupation(New RectangleD(Me.Graph.XAxis.Minimum, Me.Graph.YAxis.Maximum, Me.m_XValue, Me.m_YValue), sg.StandardizeXValues, sg.StandardizeYValues, True, True, True, False)

      ' Lower Right Quadrant
      dOutPercentages(0) = SDS.GetRectangleOccupation(New RectangleD(Me.m_XValue, Me.Graph.YAxis.Maximum, Me.Graph.XAxis.Maximum, Me.m_YValue), sg.StandardizeXValues, sg.StandardizeYValues, False, True, True, False)
    End If

    p_QuadrantPercentages = dOutPercentages
  End Sub

  ''' <summary>
  ''' Label text for the delimiters, built by Calculate with each axis's own formatting and drawn by
  ''' the text layout regions.
  ''' </summary>
  Private m_XValueString As String
  Private m_YValueString As String

  Public ReadOnly Property XValueText() As String
    Get
      Return Me.m_XValueString
    End Get
  End Property

  Public ReadOnly Property YValueText() As String
    Get
      Return Me.m_YValueString
    End Get
  End Property

  ''' <summary>
  ''' Number of rows actually shown in each info box: the smaller of the requested count and the
  ''' number of curves with a data source.
  ''' </summary>
  Private m_NumDelimitedCurvesActual As Integer
  ''' <summary>
  ''' Formatted percentage per (curve row, quadrant index), such as "25.3%", or "-" when the
  ''' fraction is NaN.
  ''' </summary>
  Private m_QuadrantPercentages As String(,)

  Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)
    theDialog.AddDialogTab(Me.Graph.GetString("OptionsDialog_TabName_Delimiters"), New Dialog.ScatterDelimitersOptionsControl(Me))
  End Sub

  ''' <summary>
  ''' Must run before LayoutDelimiterPositions because it sets the label strings,
  ''' m_NumDelimitedCurvesActual and m_QuadrantPercentages, and layout and drawing use all three.
  ''' </summary>
  Friend Overrides Sub Calculate(ByVal p_DelimiterBeingDragged As Boolean)
    Dim sg As ScatterGraph = Me.Graph
    Dim i As Integer

    Dim sds As ScatterDataSource
    Dim dPercentages() As Double

    ' We'll only use the stats from the first curve with data attached, IF we're tracking latest stats
    If Me.Graph.Curves.Count > 0 Then
      ' Only curve 0 supplies the mean; if it has no data source the tracked values keep their
      ' previous numbers.
      sds = Me.Graph.Curves(0).DataSource
      If sds IsNot Nothing Then
        If Me.m_XValueTracksMean Then Me.m_XValue = sds.XMean
        If Me.m_YValueTracksMean Then Me.m_YValue = sds.YMean
      End If
    End If

    Me.m_XValueString = Me.Graph.XAxis.FormatValue(Me.m_XValue, AxisValueFormat.GenericValue, False)
    Me.m_YValueString = Me.Graph.YAxis.FormatValue(Me.m_YValue, AxisValueFormat.GenericValue, False)

    ' Example: NumDelimitedCurves of 2 with only one curve holding data gives one row; with no
    ' data it gives zero rows.
    Me.m_NumDelimitedCurvesActual = System.Math.Min(Me.m_NumDelimitedCurves, Me.Graph.Curves.CountWithDataSource)

    ' With zero rows the first dimension runs 0 To -1, which makes an empty array, and the loop
    ' below does not run.
    ReDim Me.m_QuadrantPercentages(0 To m_NumDelimitedCurvesActual - 1, 0 To 3)

    'Get inside percentages for each curve
    For i = 0 To Me.m_NumDelimitedCurvesActual - 1
      ' Rows are filled from curves 0 upward, using the same index as the curve list.
      Me.GetQuadrantPercentages(i, dPercentages)
      If dPercentages Is Nothing OrElse Double.IsNaN(dPercentages(0)) Then
        Me.m_QuadrantPercentages(i, 0) = "-"
      Else
        ' The "0.0%" format multiplies by 100 and keeps one decimal, so 0.253 becomes "25.3%".
        Me.m_QuadrantPercentages(i, 0) = Format(dPercentages(0), "0.0%")
      End If
      If dPercentages Is Nothing OrElse Double.IsNaN(dPercentages(1)) Then
        Me.m_QuadrantPercentages(i, 1) = "-"
      Else
        Me.m_QuadrantPercentages(i, 1) = Format(dPercentages(1), "0.0%")
      End If
      If dPercentages Is Nothing OrElse Double.IsNaN(dPercentages(2)) Then
        Me.m_QuadrantPercentages(i, 2) = "-"
      Else
        Me.m_QuadrantPercentages(i, 2) = Format(dPercentages(2), "0.0%")
      End If
      If dPercentages Is Nothing OrElse Double.IsNaN(dPercentages(3)) Then
        Me.m_QuadrantPercentages(i, 3) = "-"
      Else
        Me.m_QuadrantPercentages(i, 3) = Format(dPercentages(3), "0.0%")
      End If
    Next i
  End Sub

  ''' <summary>
  ''' Raises TextChanged when the user edits the X label; handled by
  ''' m_XTextDisplayRegion_TextChanged.
  ''' </summary>
  Private WithEvents m_XTextDisplayRegion As Layout.TextLayoutRegion
  ''' <summary>
  ''' Thin hit band around the vertical line used for dragging; its Bounds are also exposed through
  ''' XDelimiterLineRegion.
  ''' </summary>
  Private WithEvents m_XDelimiterLineRegion As Layout.LayoutRegion
  Private WithEvents m_YTextDisplayRegion As Layout.TextLayoutRegion
  Private WithEvents m_YDelimiterLineRegion As Layout.LayoutRegion
  ''' <summary>
  ''' Small square at the crossing of the two lines; dragging it moves both delimiters together.
  ''' </summary>
  Private WithEvents m_CenterDragRegion As Layout.LayoutRegion
  ''' <summary>
  ''' Four info-box rectangles, one per quadrant index; an entry set to Nothing is an empty
  ''' rectangle, which drawing skips.
  ''' </summary>
  Private m_QuadrantInfoBoxRects As System.Drawing.Rectangle()
  ''' <summary>
  ''' Row rectangles per (curve row, quadrant index), inside their info box; rows of a dropped box
  ''' stay empty.
  ''' </summary>
  Private m_QuadrantPercentageRects As System.Drawing.Rectangle(,)

  Private Sub InitializeLayoutRegions()
    Me.m_XTextDisplayRegion = New Layout.TextLayoutRegion(Me, Layout.TextOrientation.Horizontal, System.Drawing.StringAlignment.Center, True)
    Me.m_XDelimiterLineRegion = New Layout.LayoutRegion
    Me.m_YTextDisplayRegion = New Layout.TextLayoutRegion(Me, Layout.TextOrientation.VerticalUp, System.Drawing.StringAlignment.Center, True)
    Me.m_YDelimiterLineRegion = New Layout.LayoutRegion
    Me.m_CenterDragRegion = New Layout.LayoutRegion
  End Sub

  ''' <summary>
  ''' Clears all layout results so a new layout pass starts from nothing; the delimiter values and
  ''' formatting are kept.
  ''' </summary>
  Friend Overrides Sub ResetLayoutState()
    Me.m_ActuallyVisible = False
    Me.m_TopLayoutRect = Nothing
    Me.m_RightLayoutRect = Nothing
    Me.m_LayoutX = 0
    Me.m_LayoutY = 0
    Me.m_XTextDisplayRegion.ResetLayout()
    Me.m_XDelimiterLineRegion.ResetLayout()
    Me.m_YTextDisplayRegion.ResetLayout()
    Me.m_YDelimiterLineRegion.ResetLayout()
    Me.m_CenterDragRegion.ResetLayout()
    Me.m_QuadrantInfoBoxRects = Nothing
    Me.m_QuadrantPercentageRects = Nothing
  End Sub

  ''' <summary>
  ''' Whether the delimiters fit and are drawn in this layout pass, as opposed to the user-set
  ''' m_Visible.
  ''' </summary>
  Private m_ActuallyVisible As Boolean
  Private m_TopLayoutRect As System.Drawing.Rectangle
  Private m_RightLayoutRect As System.Drawing.Rectangle
  ''' <summary>
  ''' Pixel positions of the vertical and horizontal lines; during a drag they come from
  ''' DragXDelimiter and DragYDelimiter, not from the axis transform.
  ''' </summary>
  Private m_LayoutX As Integer
  ''' <summary>
  ''' Docked means the value lies outside the axis range; the thin line is then not drawn and only
  ''' the grabber at the strip edge shows.
  ''' </summary>
  Private m_XDelimiterIsDocked As Boolean
  Private m_XDelimiterIsSelected As Boolean
  Private m_LayoutY As Integer
  Private m_YDelimiterIsDocked As Boolean
  Private m_YDelimiterIsSelected As Boolean
  Private m_GrabberSize As Integer

  ''' <summary>
  ''' Takes a strip off the top and the right of the source rectangle for the grabbers and labels;
  ''' it always returns True, and when space is short it hides the delimiters rather than failing.
  ''' </summary>
  Friend Overrides Function PerformInitialLayout(ByVal g As System.Drawing.Graphics, ByRef p_SourceRect As System.Drawing.Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean
    If Not Me.m_Visible Then Return True

    ' Computed before the thumbnail check so GetLayoutSizeRequirements and drawing use the current
    ' scaling.
    Me.m_GrabberSize = CInt(GRABBER_SIZE * Me.Graph.FontScaling)
    If p_ThumbnailMode Then
      Me.m_ActuallyVisible = False
      Return True
    End If

    Dim iNeededTop, iNeededLeft As Integer
    Me.GetLayoutSizeRequirements(g, iNeededTop, iNeededLeft)
    ' Both strips must fit; if either dimension is too small the delimiters are hidden for this
    ' pass and the source rectangle is left unchanged.
    Me.m_ActuallyVisible = ((p_SourceRect.Height >= iNeededTop) And (p_SourceRect.Width >= iNeededLeft))
    If (Not Me.m_ActuallyVisible) Then Return True

    ' PullOffRectangle changes p_SourceRect by reference, so the plot area that follows is smaller
    ' by both strips.
    RectangleSupport.PullOffRectangle(p_SourceRect, RectangleSupport.RectangleSide.Top, iNeededTop, Me.m_TopLayoutRect)
    RectangleSupport.PullOffRectangle(p_SourceRect, RectangleSupport.RectangleSide.Right, iNeededLeft, Me.m_RightLayoutRect)
    Return True
  End Function

  ''' <summary>
  ''' Once the plot area is final, the strips are aligned with it, and then the lines, labels and
  ''' boxes are placed.
  ''' </summary>
  Friend Overrides Sub PerformFinalLayout(ByVal g As System.Drawing.Graphics, ByVal p_PlotAreaRect As Drawing.Rectangle, ByVal p_ThumbnailMode As Boolean)
    If (Not Me.m_ActuallyVisible) Then Return

    ' The top strip starts one pixel left of the plot area and is one pixel wider, so its right
    ' edge still lines up with the plot area's right edge.
    Me.m_TopLayoutRect.X = p_PlotAreaRect.X - 1
    Me.m_TopLayoutRect.Width = p_PlotAreaRect.Width + 1
    Me.m_RightLayoutRect.Y = p_PlotAreaRect.Y
    Me.m_RightLayoutRect.Height = p_PlotAreaRect.Height

    Me.LayoutDelimiterPositions(g, False)
  End Sub

  ''' <summary>
  ''' Both sizes are grabber plus one line of label text; with a 6-pixel grabber and a 12-pixel font
  ''' each strip is 18 pixels.
  ''' </summary>
  Private Sub GetLayoutSizeRequirements(ByVal g As System.Drawing.Graphics, ByRef neededHeightAbovePlotArea As Integer, ByRef neededWidthToTheRightOfPlotArea As Integer)
    ' We'll only go as high or as wide as our biggest requirement
    Dim iFontHeight As Integer = DrawingSupport.FontHeight(Me.Font, g, True)

    ' We need a little extra room for our text so that the 
    ' text doesn't overlap with either the grabber above the plot
    ' area or the grabber to the right of the plot area
    neededHeightAbovePlotArea = Me.m_GrabberSize + iFontHeight

    ' Fit in either of the numbers next to our delimiter lines
    neededWidthToTheRightOfPlotArea = Me.m_GrabberSize + iFontHeight
  End Sub


  ' This routine will reposition and resize the layout regions associated
  ' with the delimiters but will not change their stylistic properties such
  ' as position and color. It will also not recaluculate the attached text
  ' Basically, this routine should only be called to reflect changes in the
  ' size of the plot area or the positional properties of the delimiters,
  '   this routine should NOT be called if the underlying dataset for the
  '   delimiters has changed, you should use the WholesaleGraphRecalculation
  '   to cover all the bases in that case
  '    Excludes the base class attachment delimiter
  Friend Sub LayoutDelimiterPositions(ByVal g As System.Drawing.Graphics, ByVal delimiterBeingDragged As Boolean)
    ' All hit regions and info boxes are placed relative to the final plot area rectangle.
    Dim rectPlotArea As Drawing.Rectangle = Me.Graph.PlotArea.LayoutRectangle

    'Layout the x delimiter and it's positions
    With Me.Graph.XAxis
      ' A value below the minimum, including negative infinity from a drag, docks the line at the
      ' left end of the top strip.
      If (Me.m_XValue < .Minimum) Then     ' Mark as docked and bail early
        Me.m_XDelimiterIsDocked = True
        ' While dragging, m_LayoutX has already been set from the mouse and is not overwritten
        ' here.
        If (Not delimiterBeingDragged) Then Me.m_LayoutX = Me.TopLayoutRect.X
      ElseIf Me.m_XValue > .Maximum Then   ' Mark as docked and bail early
        Me.m_XDelimiterIsDocked = True
        If (Not delimiterBeingDragged) Then Me.m_LayoutX = Me.TopLayoutRect.Right
      Else   ' Deal with it like any point on the line
        Me.m_XDelimiterIsDocked = False
        If (Not delimiterBeingDragged) Then Me.m_LayoutX = .Transform_DataToLayout(Me.m_XValue)
      End If
    End With

    'Layout our y delimiter and positions
    With Me.Graph.YAxis
      ' Layout Y grows downward, so a value below the axis minimum docks at the bottom of the
      ' right strip and one above the maximum docks at the top.
      If (Me.m_YValue < .Minimum) Then    ' Mark as docked and bail early
        Me.m_YDelimiterIsDocked = True
        If (Not delimiterBeingDragged) Then Me.m_LayoutY = Me.RightLayoutRect.Bottom
      ElseIf Me.m_YValue > .Maximum Then  ' Mark as docked and bail early
        Me.m_YDelimiterIsDocked = True
        If (Not delimiterBeingDragged) Then Me.m_LayoutY = Me.RightLayoutRect.Top
      Else  ' Deal with it like any point on the line
        Me.m_YDelimiterIsDocked = False
        If (Not delimiterBeingDragged) Then Me.m_LayoutY = .Transform_DataToLayout(Me.m_YValue)
      End If
    End With

    'Layout text in/near the plot area such that the 
    ' plot line labels line up with their respective
    ' plot lines and adjust the positioning to ensure 
    ' no overlap of the text
    Dim iHalfRegionSize As Integer = CInt(2.0# * Me.Graph.FontScaling)

    ' The X label is centred on the vertical line at the top of the upper strip, so it moves with
    ' the line.
    Me.m_XTextDisplayRegion.LayoutText(g, Me.m_XValueString, New Drawing.Point(Me.m_LayoutX, Me.m_TopLayoutRect.Y))
    Me.m_XTextDisplayRegion.RegisterForInteractivity(Me.Graph, True, True)

    ' Set the x interaction region bounds/positions
    Me.m_XDelimiterLineRegion.Bounds = New Drawing.Rectangle(Me.m_LayoutX - iHalfRegionSize, rectPlotArea.Top, iHalfRegionSize * 2 + 1, rectPlotArea.Height)
    Me.m_XDelimiterLineRegion.RegisterForInteractivity(Me.Graph, ControlCursor.SizeWE)

    ' The Y label starts just past the grabber in the right strip, at the height of the horizontal
    ' line.
    Me.m_YTextDisplayRegion.LayoutText(g, Me.m_YValueString, New Drawing.Point(Me.m_RightLayoutRect.Left + Me.m_GrabberSize, Me.m_LayoutY))
    Me.m_YTextDisplayRegion.RegisterForInteractivity(Me.Graph, True, True)

    ' Set the y interaction region bounds/positions
    Me.m_YDelimiterLineRegion.Bounds = New Drawing.Rectangle(rectPlotArea.Left, Me.m_LayoutY - iHalfRegionSize, rectPlotArea.Width, iHalfRegionSize * 2 + 1)
    Me.m_YDelimiterLineRegion.RegisterForInteractivity(Me.Graph, ControlCursor.SizeNS)

    Me.m_CenterDragRegion.Bounds = New Drawing.Rectangle(Me.m_LayoutX - iHalfRegionSize, Me.m_LayoutY - iHalfRegionSize, iHalfRegionSize * 2, iHalfRegionSize * 2)
    Me.m_CenterDragRegion.RegisterForInteractivity(Me.Graph, ControlCursor.SizeNSEW)

    ' --- Calculate positions of quadrant percentage boxes ---

    Dim iBoxOutlineHeight As Integer
    Dim iBoxOutlineWidth As Integer
    Dim iCount As Integer
    Dim i As Integer

    ' Calculate height of quadrant info boxes
    Dim iHeight As Integer = Me.Font.Height
    ' One font-height row per curve plus a QUADRANT_INFO_BOX_BORDER gap above, between and below
    ' the rows: with a height of 12 and 2 rows this is 24 + 6 = 30 pixels.
    iBoxOutlineHeight = iHeight * Me.m_NumDelimitedCurvesActual + 2 * (Me.m_NumDelimitedCurvesActual + 1)

    ' Calculate width of quadrant info boxes
    iBoxOutlineWidth = DrawingSupport.StringWidth(g, Me.Font, Format(1, "0.0%")) + 4

    ReDim Me.m_QuadrantInfoBoxRects(0 To 3)
    ' Set the position of the quadrant information boxes
    Me.m_QuadrantInfoBoxRects(0) = New System.Drawing.Rectangle(rectPlotArea.Right - QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE - iBoxOutlineWidth, rectPlotArea.Top + QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE, iBoxOutlineWidth, iBoxOutlineHeight)
    ' make sure info boxes won't overlap with our delimeter lines
    If (Me.m_QuadrantInfoBoxRects(0).Left <= Me.m_LayoutX) Or (Me.m_QuadrantInfoBoxRects(0).Bottom >= Me.m_LayoutY) Then Me.m_QuadrantInfoBoxRects(0) = Nothing

    ' Box 1 sits in the top-left corner and is dropped if it would reach either line.
    Me.m_QuadrantInfoBoxRects(1) = New System.Drawing.Rectangle(rectPlotArea.Left + QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE, rectPlotArea.Top + QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE, iBoxOutlineWidth, iBoxOutlineHeight)
    ' make sure info boxes won't overlap with our delimeter lines
    If (Me.m_QuadrantInfoBoxRects(1).Right >= Me.m_LayoutX) Or (Me.m_QuadrantInfoBoxRects(1).Bottom >= Me.m_LayoutY) Then Me.m_QuadrantInfoBoxRects(1) = Nothing

    ' Box 2 sits in the bottom-left corner, measured up from the plot area's bottom.
    Me.m_QuadrantInfoBoxRects(2) = New System.Drawing.Rectangle(rectPlotArea.Left + QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE, rectPlotArea.Bottom - QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE - iBoxOutlineHeight, iBoxOutlineWidth, iBoxOutlineHeight)
    ' make sure info boxes won't overlap with our delimeter lines
    If (Me.m_QuadrantInfoBoxRects(2).Right >= Me.m_LayoutX) Or (Me.m_QuadrantInfoBoxRects(2).Top <= Me.m_LayoutY) Then Me.m_QuadrantInfoBoxRects(2) = Nothing

    ' Box 3 sits in the bottom-right corner.
    Me.m_QuadrantInfoBoxRects(3) = New System.Drawing.Rectangle(rectPlotArea.Right - QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE - iBoxOutlineWidth, rectPlotArea.Bottom - QUADRANT_INFO_BOX_DISTANCE_FROM_GRAPH_EDGE - iBoxOutlineHeight, iBoxOutlineWidth, iBoxOutlineHeight)
    ' make sure info boxes won't overlap with our delimeter lines
    If (Me.m_QuadrantInfoBoxRects(3).Left <= Me.m_LayoutX) Or (Me.m_QuadrantInfoBoxRects(3).Top <= Me.m_LayoutY) Then Me.m_QuadrantInfoBoxRects(3) = Nothing

    'Set size of actual individual Info Lines
    ReDim Me.m_QuadrantPercentageRects(0 To m_NumDelimitedCurvesActual - 1, 0 To 3)

    For iCount = 0 To 3
      If Not Me.m_QuadrantInfoBoxRects(iCount).IsEmpty Then
        For i = 0 To Me.m_NumDelimitedCurvesActual - 1
          ' Row i starts at top + 2 + i*(height + 2) and is narrowed by the border on each side:
          ' with a height of 12, row 0 is at top+2 and row 1 at top+16.
          Me.m_QuadrantPercentageRects(i, iCount) = New System.Drawing.Rectangle(Me.m_QuadrantInfoBoxRects(iCount).Left + QUADRANT_INFO_BOX_BORDER, _
                                                                                  Me.m_QuadrantInfoBoxRects(iCount).Top + QUADRANT_INFO_BOX_BORDER + i * (iHeight + QUADRANT_INFO_BOX_BORDER), _
                                                                                  Me.m_QuadrantInfoBoxRects(iCount).Width - QUADRANT_INFO_BOX_BORDER * 2, iHeight)
        Next i
      End If
    Next iCount
  End Sub

  Friend Property ActuallyVisible() As Boolean
    Get
      Return Me.m_ActuallyVisible
    End Get
    Set(ByVal value As Boolean)
      Me.m_ActuallyVisible = value
    End Set
  End Property

  Friend ReadOnly Property TopLayoutRect() As System.Drawing.Rectangle
    Get
      Return Me.m_TopLayoutRect
    End Get
  End Property

  Friend ReadOnly Property RightLayoutRect() As System.Drawing.Rectangle
    Get
      Return Me.m_RightLayoutRect
    End Get
  End Property

  Friend ReadOnly Property XDelimiterLineRegion() As System.Drawing.Rectangle
    Get
      Return Me.m_XDelimiterLineRegion.Bounds
    End Get
  End Property

  Friend ReadOnly Property YDelimiterLineRegion() As System.Drawing.Rectangle
    Get
      Return Me.m_YDelimiterLineRegion.Bounds
    End Get
  End Property

  Private Function GetFormattedTextColor(ByVal whichLayoutRegion As Layout.TextLayoutRegion) As System.Drawing.Color Implements IFormatGraphLayoutText.GetFormattedTextColor
    Return Me.Graph.ForegroundColor
  End Function

  Private Function GetFormattedTextFont(ByVal whichLayoutRegion As Layout.TextLayoutRegion) As System.Drawing.Font Implements IFormatGraphLayoutText.GetFormattedTextFont
    Return Me.Font
  End Function

  ''' <summary>
  ''' Draws lines, grabbers and labels; it uses Me.Color, so automatic formatting gives the
  ''' translucent foreground color.
  ''' </summary>
  Friend Overrides Sub Draw_LayerOne(ByVal g As System.Drawing.Graphics)
    If (Not Me.m_ActuallyVisible) Then Return

    Using brush As New System.Drawing.SolidBrush(Me.Color), _
          pen As New System.Drawing.Pen(Me.Color)
      If Me.Graph.DebugLayout Then
        ' Fill in the background layout rectangle
        g.FillRectangle(System.Drawing.Brushes.Chartreuse, Me.m_TopLayoutRect)
        g.FillRectangle(System.Drawing.Brushes.Chartreuse, Me.m_RightLayoutRect)
        Me.m_XTextDisplayRegion.FillBoundsRectangle(g, System.Drawing.Color.DarkBlue)
        Me.m_YTextDisplayRegion.FillBoundsRectangle(g, System.Drawing.Color.DarkBlue)
      End If

      'Draw x lines
      Dim topPos As Drawing.Point
      Dim bottomPos As Drawing.Point
      topPos = New System.Drawing.Point(Me.m_LayoutX, Me.Graph.PlotArea.LayoutRectangle.Top)
      bottomPos = New System.Drawing.Point(Me.m_LayoutX, Me.Graph.PlotArea.LayoutRectangle.Bottom)

      ' A selected line is drawn as a 3-pixel bar centred on the line; an unselected docked line
      ' is not drawn at all.
      If Me.m_XDelimiterIsSelected Then
        g.FillRectangle(brush, Me.m_LayoutX - 1, topPos.Y, 3, bottomPos.Y - topPos.Y)
      ElseIf Not Me.m_XDelimiterIsDocked Then
        g.DrawLine(pen, topPos, bottomPos)
      End If
      ' The grabber is painted first with the background brush and then with the translucent color
      ' brush, so the plot below it does not show through.
      DrawingSupport.DrawSymbol(g, PointStyle.Circle, Me.m_GrabberSize, topPos, Me.Graph.BackgroundBrush, pen, Me.Graph.ForegroundPen, False)
      DrawingSupport.DrawSymbol(g, PointStyle.Circle, Me.m_GrabberSize, topPos, brush, pen, Me.Graph.ForegroundPen, False)
      Me.m_XTextDisplayRegion.DrawText(g)

      'Draw y lines
      topPos = New System.Drawing.Point(Me.Graph.PlotArea.LayoutRectangle.Left, Me.m_LayoutY)
      ' The horizontal line stops 2 pixels short of the plot area's right edge, where its triangle
      ' grabber is drawn.
      bottomPos = New System.Drawing.Point(Me.Graph.PlotArea.LayoutRectangle.Right - 2, Me.m_LayoutY)

      If Me.m_YDelimiterIsSelected Then
        g.FillRectangle(brush, topPos.X, Me.m_LayoutY - 1, bottomPos.X - topPos.X, 3)
      ElseIf Not Me.m_YDelimiterIsDocked Then
        g.DrawLine(pen, topPos, bottomPos)
      End If
      DrawingSupport.DrawHorizontalFilledTriangleSymbol(g, Me.m_GrabberSize, bottomPos, True, Me.Graph.BackgroundBrush, Me.Graph.ForegroundPen, False)
      DrawingSupport.DrawHorizontalFilledTriangleSymbol(g, Me.m_GrabberSize, bottomPos, True, brush, Me.Graph.ForegroundPen, False)
      Me.m_YTextDisplayRegion.DrawText(g)
    End Using
  End Sub

  ''' <summary>
  ''' Draws the quadrant info boxes above the plot: the box backgrounds first, then a coloured row
  ''' per curve with the percentage text.
  ''' </summary>
  Friend Overrides Sub Draw_LayerTwo(ByVal g As System.Drawing.Graphics)
    If (Not Me.m_ActuallyVisible) Then Return
    Dim iBox, iRow As Integer

    'Draw Quadrant information
    For iBox = 0 To 3
      If Not Me.m_QuadrantInfoBoxRects(iBox).IsEmpty Then
        g.FillRectangle(Me.Graph.BackgroundBrush, Me.m_QuadrantInfoBoxRects(iBox))
      End If
    Next iBox

    For iRow = 0 To m_NumDelimitedCurvesActual - 1
      ' Each row uses its curve's own fill brush, and the text brush is chosen to contrast with
      ' the curve's effective color; the brush is disposed after that row.
      Using tSolidBrush As System.Drawing.SolidBrush = Me.Graph.Curves(iRow).CreateSolidBrush(True, False, False)
        For iBox = 0 To 3
          If Not Me.m_QuadrantPercentageRects(iRow, iBox).IsEmpty Then
            g.FillRectangle(tSolidBrush, Me.m_QuadrantPercentageRects(iRow, iBox))

            g.DrawString(Me.m_QuadrantPercentages(iRow, iBox), Me.Font, Me.Graph.ConstrastBrush(Me.Graph.Curves(iRow).EffectiveColor), Me.m_QuadrantPercentageRects(iRow, iBox), StockGraphicsObjects.StandardStringFormat)
          End If
        Next iBox
      End Using
    Next iRow
  End Sub

  Friend Overrides Sub AddContextMenuItems(ByVal theMenu As ContextMenuItem)
  End Sub

  Private Sub Command_DelimiterOptions(ByVal sourceMenuItem As ContextMenuItem)
  End Sub

  ''' <summary>
  ''' When a line region's interaction is released from elsewhere, any selection is cleared and only
  ''' a redraw is requested.
  ''' </summary>
  Friend Sub InteractionReleasedEventHandler( _
                          ByVal sender As Object, _
                          ByVal ea As Layout.InteractionBeingReleasedEventArgs) _
                                  Handles m_XDelimiterLineRegion.InteractionBeingReleased, _
                                          m_YDelimiterLineRegion.InteractionBeingReleased
    If ((Me.m_XDelimiterIsSelected) Or (Me.m_YDelimiterIsSelected)) Then
      Me.m_XDelimiterIsSelected = False
      Me.m_YDelimiterIsSelected = False
      Me.Graph.AddDirt(DirtyState.Drawing)
    End If
  End Sub

  Friend Sub MouseEventHandler(ByVal sender As Object, _
                               ByVal ea As Layout.MouseActionEventArgs) _
                                     Handles m_XDelimiterLineRegion.MouseAction, _
                                             m_YDelimiterLineRegion.MouseAction, _
                                             m_CenterDragRegion.MouseAction
    ' The sender tells which of the three regions raised the event, and so which delimiters the
    ' event applies to.
    Dim ler As Layout.LayoutRegion = CType(sender, Layout.LayoutRegion)
    Dim bDelimiterStatusChanged As Boolean = False
    Dim bLayoutChanged As Boolean = False
    Dim bDelimiterPositionChanged As Boolean = False
    Select Case ea.WhichEvent
      Case MouseEventType.Down
        If (ea.Button = System.Windows.Forms.MouseButtons.Left) Then
          ' Capturing Interaction, after graph has assured it isn't being used by anyone else
          ler.CaptureInteraction(Me.Graph)
          If ler Is Me.m_XDelimiterLineRegion And Not Me.m_XDelimiterIsSelected Then
            Me.m_XDelimiterIsSelected = True
            bDelimiterStatusChanged = True
          End If
          If ler Is Me.m_YDelimiterLineRegion And Not Me.m_YDelimiterIsSelected Then
            Me.m_YDelimiterIsSelected = True
            bDelimiterStatusChanged = True
          End If
          ' The centre square selects both delimiters unless both are already selected.
          If ler Is Me.m_CenterDragRegion And _
             (Not (Me.m_XDelimiterIsSelected) Or Not (Me.m_YDelimiterIsSelected)) Then
            Me.m_XDelimiterIsSelected = True
            Me.m_YDelimiterIsSelected = True
            bDelimiterStatusChanged = True
          End If
        End If
      ' Release deselects and requests a full layout, so the final positions are recomputed from
      ' the data values instead of the drag pixels.
      Case MouseEventType.Up, MouseEventType.CaptureLoss
        ler.ReleaseInteraction(Me.Graph)
        If ler Is Me.m_XDelimiterLineRegion And Me.m_XDelimiterIsSelected Then
          Me.m_XDelimiterIsSelected = False
          bDelimiterStatusChanged = True
          bLayoutChanged = True
        End If
        If ler Is Me.m_YDelimiterLineRegion And Me.m_YDelimiterIsSelected Then
          Me.m_YDelimiterIsSelected = False
          bDelimiterStatusChanged = True
          bLayoutChanged = True
        End If
        If ler Is Me.m_CenterDragRegion And _
           (Me.m_XDelimiterIsSelected Or Me.m_YDelimiterIsSelected) Then
          Me.m_XDelimiterIsSelected = False
          Me.m_YDelimiterIsSelected = False
          bDelimiterStatusChanged = True
          bLayoutChanged = True
        End If
      Case MouseEventType.Move
        If ler Is Me.m_XDelimiterLineRegion And Me.m_XDelimiterIsSelected Then
          Dim eRoundingStyle As AxisRoundingStyle
          ' Holding Ctrl during a drag chooses fine rounding of the dragged value; otherwise
          ' coarse rounding is used.
          If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) Then
            eRoundingStyle = AxisRoundingStyle.Fine
          Else
            eRoundingStyle = AxisRoundingStyle.Coarse
          End If
          Me.DragXDelimiter(ea.X, eRoundingStyle)
          bDelimiterPositionChanged = True
        ElseIf ler Is Me.m_YDelimiterLineRegion And Me.m_YDelimiterIsSelected Then
          Dim eRoundingStyle As AxisRoundingStyle
          If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) Then
            eRoundingStyle = AxisRoundingStyle.Fine
          Else
            eRoundingStyle = AxisRoundingStyle.Coarse
          End If
          Me.DragYDelimiter(ea.Y, eRoundingStyle)
          bDelimiterPositionChanged = True
        ElseIf ler Is Me.m_CenterDragRegion And _
               Me.m_XDelimiterIsSelected And Me.m_YDelimiterIsSelected Then
          Dim eRoundingStyle As AxisRoundingStyle
          If (System.Windows.Forms.Control.ModifierKeys And System.Windows.Forms.Keys.Control) Then
            eRoundingStyle = AxisRoundingStyle.Fine
          Else
            eRoundingStyle = AxisRoundingStyle.Coarse
          End If
          Me.DragXDelimiter(ea.X, eRoundingStyle)
          Me.DragYDelimiter(ea.Y, eRoundingStyle)
          bDelimiterPositionChanged = True
        End If
    End Select

    ' While dragging, the percentages are recalculated and the layout is refreshed at once, with
    ' the drag flag set so the mouse-derived pixel positions are kept.
    If (bDelimiterPositionChanged) Then
      ' Need to recalculate delimiter stats
      Using g As System.Drawing.Graphics = System.Drawing.Graphics.FromImage(Me.Graph.ControlHostBitmap)
        Me.Calculate(True)
        ' Need to reposition delimiter labels and lines
        Me.LayoutDelimiterPositions(g, True)
      End Using
      Me.Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.InteriorDataChange)
    Else
      If bLayoutChanged Then Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)
      If bDelimiterStatusChanged Then Me.Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.InteriorDataChange)
    End If
  End Sub

  ''' <summary>
  ''' Converts the mouse X to a data value and stops mean tracking. Outside the axis range the value
  ''' becomes infinite (docked) and the line follows the mouse clamped to the top strip; inside, the
  ''' value is rounded and the line snaps to the rounded value's pixel.
  ''' </summary>
  Private Sub DragXDelimiter(ByVal dragLayoutX As Integer, ByVal roundingStyle As AxisRoundingStyle)
    Dim axX As NumericAxis = Me.Graph.XAxis

    ' Transform the layout coordinate to the data coordinate
    Me.m_XValue = axX.Transform_LayoutToData(dragLayoutX)
    Me.m_XValueTracksMean = False

    ' Infinity marks the docked state that LayoutDelimiterPositions and Draw_LayerOne treat as
    ' off-axis.
    If (Me.m_XValue < axX.Minimum) Then        ' Mark as docked and bail early
      Me.m_XValue = Double.NegativeInfinity
    ElseIf (Me.m_XValue > axX.Maximum) Then   ' Mark as docked and bail early
      Me.m_XValue = Double.PositiveInfinity
    End If

    ' Round the number off to be more userfriendly.
    If Not Double.IsInfinity(Me.m_XValue) Then
      Me.m_XValue = axX.RoundValue(Me.m_XValue, roundingStyle, 0)
    End If

    ' Set the X Layout Value
    If Double.IsInfinity(Me.m_XValue) Then 'the point is out of bounds
      ' Example: a top strip spanning 50 to 450 with the mouse at 470 puts the line at 450.
      Dim iMinX, iMaxX As Integer
      iMinX = Me.m_TopLayoutRect.X
      iMaxX = Me.m_TopLayoutRect.Right
      Me.m_LayoutX = dragLayoutX
      If (Me.m_LayoutX < iMinX) Then
        Me.m_LayoutX = iMinX
      ElseIf Me.m_LayoutX > iMaxX Then
        Me.m_LayoutX = iMaxX
      End If
    Else
      ' All is well
      Me.m_LayoutX = axX.Transform_DataToLayout(Me.m_XValue)
    End If
  End Sub

  ''' <summary>
  ''' Same steps as DragXDelimiter for the horizontal line, with the clamp inverted because layout Y
  ''' grows downward.
  ''' </summary>
  Private Sub DragYDelimiter(ByVal dragLayoutY As Integer, ByVal roundingStyle As AxisRoundingStyle)
    Dim axY As NumericAxis = Me.Graph.YAxis

    'Transform the layout coordinate to the data coordinate
    Me.m_YValue = axY.Transform_LayoutToData(dragLayoutY)
    Me.m_YValueTracksMean = False

    If (Me.m_YValue < axY.Minimum) Then        'Mark as docked
      Me.m_YValue = Double.NegativeInfinity
    ElseIf (Me.m_YValue > axY.Maximum) Then   'Mark as docked
      Me.m_YValue = Double.PositiveInfinity
    End If

    ' Round the number off to be more userfriendly.
    If Not Double.IsInfinity(Me.m_YValue) Then
      Me.m_YValue = axY.RoundValue(Me.m_YValue, roundingStyle, 0)
    End If

    ' Set the Y Layout Value
    If Double.IsInfinity(Me.m_YValue) Then
      Dim iMinY, iMaxY As Integer
      ' The bottom of the right strip is the smallest data value and the top is the largest; with
      ' a strip from 40 to 340 and the mouse at 360, the line is placed at 340.
      iMinY = Me.RightLayoutRect.Bottom
      iMaxY = Me.RightLayoutRect.Top
      Me.m_LayoutY = dragLayoutY
      If (Me.m_LayoutY > iMinY) Then
        Me.m_LayoutY = iMinY
      ElseIf (Me.m_LayoutY < iMaxY) Then
        Me.m_LayoutY = iMaxY
      End If
    Else
      ' All is well
      Me.m_LayoutY = axY.Transform_DataToLayout(Me.m_YValue)
    End If
  End Sub

  ''' <summary>
  ''' Parses the edited X label. On a date-scaled axis it must be a valid date, otherwise a number;
  ''' any other text cancels the edit and leaves the value alone.
  ''' </summary>
  Private Sub m_XTextDisplayRegion_TextChanged(ByVal sender As Object, ByVal ea As Galvator.DT.Graphing.Layout.TextChangedEventArgs) Handles m_XTextDisplayRegion.TextChanged
    Dim tempValue As Double
    With CType(Me.Graph.XAxis, NumericAxis)
      If (.DateScalingUsed) Then
        If Not (DateSuppoort.IsGoodDate(ea.NewText)) Then
          ea.Cancel()
          Return
        Else
          tempValue = DateSuppoort.DateStringToDouble(ea.NewText)
        End If
      ElseIf Not (IsNumeric(ea.NewText)) Then
        ea.Cancel()
        Return
      Else
        tempValue = CDbl(ea.NewText)
      End If

      ' The typed value is in the axis's displayed units, so the scale factor is removed before it
      ' is stored as the delimiter value.
      Me.m_XValue = .RemoveScaleFactor(tempValue)
      Me.m_XValueTracksMean = False
      ' Recalculates the label and percentage strings at once; the layout dirt then repositions
      ' the lines and boxes.
      Me.Calculate(False)
      Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)
    End With
  End Sub

  ''' <summary>
  ''' Same parsing and cancellation as the X handler, applied to the Y axis and the horizontal
  ''' delimiter.
  ''' </summary>
  Private Sub m_YTextDisplayRegion_TextChanged(ByVal sender As Object, ByVal ea As Galvator.DT.Graphing.Layout.TextChangedEventArgs) Handles m_YTextDisplayRegion.TextChanged
    Dim tempValue As Double
    With CType(Me.Graph.YAxis, NumericAxis)
      If (.DateScalingUsed) Then
        If Not (DateSuppoort.IsGoodDate(ea.NewText)) Then
          ea.Cancel()
          Return
        Else
          tempValue = DateSuppoort.DateStringToDouble(ea.NewText)
        End If
      ElseIf Not (IsNumeric(ea.NewText)) Then
        ea.Cancel()
        Return
      Else
        tempValue = CDbl(ea.NewText)
      End If

      Me.m_YValue = .RemoveScaleFactor(tempValue)
      Me.m_YValueTracksMean = False
      Me.Calculate(False)
      Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)
    End With
  End Sub

End Class
