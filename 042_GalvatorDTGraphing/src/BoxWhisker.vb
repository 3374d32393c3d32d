' Turns per-simulation summary statistics into box-and-whisker drawings, then lays them out and
' paints them. SummaryBoxWhiskerCurve.Calculate builds one BoxWhiskerDrawing for each simulation
' whose x span overlaps the visible domain. Each box gets its centre, box, whisker and outlier
' values from the statistics the graph has chosen. Each drawing's constructor fixes its data
' bounds and its smallest positive value, and Calculate merges these into an axis request. Layout
' converts every definition into pixel rectangles, whisker points, centre labels and one shared
' list of outlier markers. Draw paints the boxes and then the markers, so Layout must run before
' Draw.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Galvator.DT.Core

'***********************************************************************
' class BoxWhiskerDrawing
'
'***********************************************************************
Friend NotInheritable Class BoxWhiskerDrawing : Inherits GraphDrawing

   ''' <summary>
   ''' Upper limit on the number of box definitions one drawing accepts. The constructor throws
   ''' above it, and Draw reuses the same value as the marker-count ceiling for the highest drawing
   ''' quality.
   ''' </summary>
   Private Const MAX_NUMBER_BOXES As Integer = 1000

   ''' <summary>
   ''' One entry per box in data units, in the order given to the constructor. Layout builds one
   ''' layout entry per index, so this array and the layout array line up index for index.
   ''' </summary>
   Private m_BoxWhiskerDefinitions() As BoxWhiskerDefinition

   ''' <summary>
   ''' Pixel-space counterpart of each definition, built by Layout and set to Nothing by
   ''' ResetLayout. Draw and GetExportableDataLables treat Nothing as nothing to do.
   ''' </summary>
   Private m_BoxWhiskerLayoutDefinitions() As BoxWhiskerLayoutDefinition

   ''' <summary>
   ''' Smallest strictly positive box, whisker or centre value across all definitions. The
   ''' constructor fills it once through DetermineDataBounds, and it is positive infinity when no
   ''' such value is positive.
   ''' </summary>
   Private m_SmallestPositiveValue As Double

   ''' <summary>
   ''' Layout-space positions of the outlier markers of every box. Layout appends them box by box,
   ''' and Draw renders them as scatter points after the boxes.
   ''' </summary>
   Private m_DrawingPoints As List(Of Point)

   '----------------------------------------------------------------------
   Friend Sub New(ByRef p_BoxWhiskerDefinitions() As BoxWhiskerDefinition)
      MyBase.New(DrawingStyle.BoxAndWhisker)

      ' A Nothing array passes this check, and DetermineDataBounds then returns Nothing as the
      ' bounds.
      If p_BoxWhiskerDefinitions IsNot Nothing AndAlso p_BoxWhiskerDefinitions.Length > MAX_NUMBER_BOXES Then
         Throw New ArgumentException("BoxWhiskerDefinitions")
      End If

      m_BoxWhiskerDefinitions = p_BoxWhiskerDefinitions

      ' calculate data bounds
      Dim DataBounds As RectangleD = DetermineDataBounds(m_SmallestPositiveValue)
      SetDataBounds(DataBounds)
   End Sub

   '----------------------------------------------------------------------
   '----------------------------------------------------------------------
   Private Function DetermineDataBounds(ByRef p_SmallestPositiveValue As Double) As RectangleD
      Dim result As RectangleD
      Dim minX As Double = Double.PositiveInfinity
      Dim maxX As Double = Double.NegativeInfinity
      Dim minY As Double = Double.PositiveInfinity
      Dim maxY As Double = Double.NegativeInfinity
      p_SmallestPositiveValue = Double.PositiveInfinity

      If (m_BoxWhiskerDefinitions Is Nothing) OrElse (m_BoxWhiskerDefinitions.Length = 0) Then
         result = Nothing

      Else
         ' Caution:  box-whisker drawings are the one drawing type allowed to have
         ' NaN values.  It is possible (but not all that likely) that the entirety of
         ' one or more whiskers is NaN.
         Dim Index As Integer

         For Index = 0 To m_BoxWhiskerDefinitions.Length - 1
            With m_BoxWhiskerDefinitions(Index)

               If Not Double.IsNaN(.BoxBottom) Then
                  minY = Math.Min(minY, .BoxBottom)
               End If
               If Not Double.IsNaN(.WhiskerBottom) Then
                  minY = Math.Min(minY, .WhiskerBottom)
               End If
               If Not Double.IsNaN(.BoxTop) Then
                  maxY = Math.Max(maxY, .BoxTop)
               End If
               If Not Double.IsNaN(.WhiskerTop) Then
                  maxY = Math.Max(maxY, .WhiskerTop)
               End If
               ' Outliers are attached only when CalculateOneDrawing found the graph displaying
               ' them, so hidden outliers never widen the y range.
               If .ValidOutliers IsNot Nothing AndAlso .ValidOutliers.Count > 0 Then
                  Dim minOutlier As Double = .ValidOutliers.Min
                  Dim maxOutlier As Double = .ValidOutliers.Max
                  minY = Math.Min(minY, minOutlier)
                  maxY = Math.Max(maxY, maxOutlier)
               End If
               minX = Math.Min(minX, .XPosition - 1)
               maxX = Math.Max(maxX, .XPosition + 1)

               ' Small-positive value:
               '  in other (numeric) drawings, we use the small-positive-value parameters passed in at 
               '  creation time - in contrast, here we let the drawing play a role in helping the client
               '  to track the smallest positive value.  since we only get a chance to calculate this 
               '  value when the user changes the data in a summary data point, it is easier to look at
               '  it here, rather than asking the datasource to look for the smallest positive value,
               '  and then letting CurveCollection take some of the responsibility for objecting to 
               '  or supressing non-positive data values.
               If .BoxBottom > 0 Then
                  ' A NaN value fails every > 0 test, so NaN fields never affect the smallest
                  ' positive value. Zero is excluded the same way.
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
         Next

         ' Once any definition has been seen, the x extremes hold XPosition ± 1. The y extremes
         ' stay at their infinite starting values when every box, whisker and outlier value was
         ' NaN, and either case reports no bounds.
         If Double.IsNegativeInfinity(maxX) Or Double.IsPositiveInfinity(minX) Then
            result = Nothing
         ElseIf Double.IsNegativeInfinity(maxY) Or Double.IsPositiveInfinity(minY) Then
            result = Nothing
         Else
            ' Arguments follow the order ScatterDrawing also uses: x minimum, y maximum, x
            ' maximum, y minimum.
            result = New RectangleD(minX, maxY, maxX, minY)
         End If
      End If

      Return result
   End Function

   '----------------------------------------------------------------------
   '----------------------------------------------------------------------
   Public ReadOnly Property SmallestPositiveValue() As Double
      Get
         Return m_SmallestPositiveValue
      End Get
   End Property

   '----------------------------------------------------------------------
   Friend Overrides ReadOnly Property DrawingType() As DrawingType
      Get
         Return Graphing.DrawingType.BoxWhisker
      End Get
   End Property

   '----------------------------------------------------------------------
   Friend Overrides Function GetExportableData() As Double(,)

      ' Produces six rows with one column per box, in row order XPosition, WhiskerTop, BoxTop,
      ' Center, BoxBottom, WhiskerBottom. NaN values are copied as they are, and the result is
      ' Nothing when there are no definitions.
      Dim result(,) As Double

      ' this bad boy is important enough that we really need to be careful here

      If (m_BoxWhiskerDefinitions Is Nothing) OrElse (m_BoxWhiskerDefinitions.Length = 0) Then
         result = Nothing
      Else
         Dim count As Integer = m_BoxWhiskerDefinitions.Length
         ' ReDim bounds are inclusive, so (5, count - 1) gives six rows and count columns.
         ReDim result(5, count - 1)

         Dim Index As Integer
         For Index = 0 To count - 1
            With m_BoxWhiskerDefinitions(Index)
               result(0, Index) = .XPosition
               result(1, Index) = .WhiskerTop
               result(2, Index) = .BoxTop
               result(3, Index) = .Center
               result(4, Index) = .BoxBottom
               result(5, Index) = .WhiskerBottom
            End With
         Next
      End If

      Return result
   End Function

   '----------------------------------------------------------------------
   Friend Overrides Function GetExportableDataLables() As String(,)

      ' Labels come from the layout entries, not the data definitions. They exist only after
      ' Layout and hold text only if DisplayCenterlineValues was on during that Layout; the result
      ' has one row with one column per box.
      Dim result(,) As String

      ' this bad boy is important enough that we really need to be careful here
      If (m_BoxWhiskerLayoutDefinitions Is Nothing) OrElse (m_BoxWhiskerLayoutDefinitions.Length = 0) Then
         result = Nothing
      Else
         Dim count As Integer = m_BoxWhiskerLayoutDefinitions.Length
         ReDim result(0, count - 1)

         Dim Index As Integer
         For Index = 0 To count - 1
            result(0, Index) = m_BoxWhiskerLayoutDefinitions(Index).LabelText
         Next
      End If

      Return result

   End Function

   '----------------------------------------------------------------------
   Public Function GetBoxWhiskers() As BoxWhiskerLayoutDefinition()
      ' Returns the layout array itself, which is Nothing before Layout and after ResetLayout.
      Return m_BoxWhiskerLayoutDefinitions
   End Function

   '----------------------------------------------------------------------
   Friend Overrides Sub ResetLayout()
      m_BoxWhiskerLayoutDefinitions = Nothing
   End Sub

   '----------------------------------------------------------------------
   Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
      ' The graph is converted to SummaryBoxWhiskerGraph to read DisplayCenterlineValues, so
      ' laying this drawing out on another graph type fails the conversion.
      Dim sb As SummaryBoxWhiskerGraph = p_Graph

      Dim NumBoxWhiskers As Integer
      Dim Index As Integer
      Dim XPosition As Double
      Dim BoxIndex As Integer
      Dim HalfWidth As Integer
      Dim LabelSize As System.Drawing.SizeF

      ' Draw uses the same 7.5-point stock font, so the label sizes measured here match the
      ' painted text.
      Dim LabelFont = StockFonts.GetStockFont(7.5!)

      ' The base layout runs before any coordinate transform below.
      MyBase.Layout(p_Graph, p_ThumbnailMode, g)

      If m_BoxWhiskerDefinitions IsNot Nothing Then
         NumBoxWhiskers = m_BoxWhiskerDefinitions.Length
         ' Recreated on each Layout so there is one layout entry per current definition. With zero
         ' definitions, ReDim to -1 yields an empty array.
         ReDim m_BoxWhiskerLayoutDefinitions(NumBoxWhiskers - 1)

         ' Determine box width
         HalfWidth = CInt(Math.Ceiling(p_Graph.XAxis.TransformB / 3))

         ' HalfWidth is a third of the x axis's TransformB, rounded up, with 1 as the floor. For
         ' TransformB = 10 it is 4, which gives a box 9 pixels wide (2 × 4 + 1).
         If (HalfWidth = 0) Then
            HalfWidth = 1
         End If

         ' Started fresh on each Layout and filled across all boxes, so markers from earlier
         ' layouts do not accumulate.
         m_DrawingPoints = New List(Of Point)

         For Index = 0 To NumBoxWhiskers - 1
            Dim BoxWhisker As BoxWhiskerDefinition = m_BoxWhiskerDefinitions(Index)
            With m_BoxWhiskerLayoutDefinitions(Index)
               XPosition = BoxWhisker.XPosition

               ' Determine box rectangle
               With .BoxRectangle
                  ' Subtracting HalfWidth and using width 2 * HalfWidth + 1 keeps the box
                  ' symmetric around the transformed x, with that centre pixel included.
                  .X = CInt(p_Graph.XAxis.Transform_DataToLayout(XPosition)) - HalfWidth
                  .Width = 2 * HalfWidth + 1
                  .Y = CInt(p_Graph.YAxis.Transform_DataToLayout(BoxWhisker.BoxTop))
                  ' Height is the transformed BoxBottom minus the transformed BoxTop, measured
                  ' from the top edge set just above.
                  .Height = CInt(p_Graph.YAxis.Transform_DataToLayout(BoxWhisker.BoxBottom)) - .Y
               End With

               ' Determine upper and lower whisker bounds
               ' Since whiskers are specified as a pair of coordinates that
               ' should be connected by a straight line, whiskers can be
               ' slanted.
               .WhiskerTop = p_Graph.PlotArea.Transform_DataToLayout(New PointD(XPosition, BoxWhisker.WhiskerTop), False)
               ' Both whisker ends keep the box's XPosition and go through the plot area's point
               ' transform rather than the single-axis transforms used for the box.
               .WhiskerBottom = p_Graph.PlotArea.Transform_DataToLayout(New PointD(XPosition, BoxWhisker.WhiskerBottom), False)

               ' Determine vertical center
               .CenterY = CInt(p_Graph.YAxis.Transform_DataToLayout(BoxWhisker.Center))

               ' Labels are computed only when the summary graph asks for them. Otherwise
               ' LabelText and LabelRectangle keep the default values of the freshly created
               ' layout entry.
               If sb.DisplayCenterlineValues Then
                  ' Label
                  .LabelText = p_Graph.YAxis.FormatValue(BoxWhisker.Center, AxisValueFormat.GenericValue, False)

                  ' Determine label rectangle
                  .LabelRectangle = Rectangle.Empty
                  ' A label that formats to an empty string gets no rectangle.
                  If (.LabelText <> "") Then
                     LabelSize = g.MeasureString(.LabelText, LabelFont, New Point(0, 0), StockGraphicsObjects.StandardStringFormat)
                     ' The label is placed only if it is narrower than the box minus two pixels;
                     ' otherwise LabelRectangle stays Empty. For a box 41 wide and a label 20.4
                     ' wide, the left offset is Ceiling(20.6 / 2) = 11 and the width is
                     ' Ceiling(20.4) = 21, and the rectangle is centred vertically on CenterY.
                     If (LabelSize.Width < (.BoxRectangle.Width - 2)) Then
                        .LabelRectangle = New Rectangle(.BoxRectangle.Left + CInt(Math.Ceiling((.BoxRectangle.Width - LabelSize.Width) / 2)), CInt(.CenterY - LabelSize.Height / 2), CInt(Math.Ceiling(LabelSize.Width)), CInt(Math.Ceiling(LabelSize.Height)))
                     End If
                  End If
               End If

               ' Make point list in case we need to scatter-draw outliers
               Dim theValidOutliers = BoxWhisker.ValidOutliers
               ' Each outlier becomes a point at the box's own XPosition, so a box's outliers line
               ' up vertically with it. The 2 × N array holds x in row 0 and y in row 1.
               If theValidOutliers IsNot Nothing AndAlso theValidOutliers.Count > 0 Then
                  Dim dataPoints(1, theValidOutliers.Count - 1) As Double
                  Dim drawingPoints() As Point

                  For BoxIndex = 0 To theValidOutliers.Count - 1
                     dataPoints(0, BoxIndex) = BoxWhisker.XPosition
                     dataPoints(1, BoxIndex) = theValidOutliers(BoxIndex)
                  Next

                  ' The transformed points are appended to the list shared by all boxes, which
                  ' Draw renders in one pass.
                  drawingPoints = p_Graph.PlotArea.Transform_DataToLayout(dataPoints, False, True)
                  m_DrawingPoints.AddRange(drawingPoints)
               End If
            End With
         Next
      End If

   End Sub

   '----------------------------------------------------------------------
   Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)
      ' Every box outline uses the graph's foreground pen. Label text uses a brush that contrasts
      ' with the curve's effective colour.
      Dim BoxWhiskerPen As Pen = theCurve.Graph.ForegroundPen
      Dim FontBrush = theCurve.Graph.ConstrastBrush(theCurve.EffectiveColor)
      Dim LabelFont = StockFonts.GetStockFont(7.5!)
      Dim Index As Integer

      ' Draw box whiskers
      If m_BoxWhiskerLayoutDefinitions IsNot Nothing Then
         ' Prepare dotted (centerline) pens and brushes
         ' The centerline's brush may vary depending on whether the
         ' centerline is blocked by the box
         Using CenterlinePen As New Pen(theCurve.Graph.ForegroundColor()), ForwardCenterlinePen As New Pen(theCurve.ContrastColor())
            ' Both centerline pens are dotted and differ only in colour: graph foreground versus
            ' the curve's contrast colour. Each box's Draw receives both.
            CenterlinePen.DashStyle = Drawing2D.DashStyle.Dot
            ForwardCenterlinePen.DashStyle = Drawing2D.DashStyle.Dot

            ' Draw each box
            For Index = 0 To m_BoxWhiskerLayoutDefinitions.Length - 1
               With m_BoxWhiskerLayoutDefinitions(Index)
                  ' A fill brush is created from each box's own rectangle and disposed as soon as
                  ' that box is drawn.
                  Using BoxBrush As Brush = theCurve.CreateFillBrush(.BoxRectangle, False, False)
                     .Draw(g, BoxWhiskerPen, ForwardCenterlinePen, CenterlinePen, BoxBrush, theCurve.Color, FontBrush, LabelFont)
                  End Using
               End With
            Next
         End Using
      End If

      ' Outlier markers are drawn after all boxes, so they are painted over them.
      If m_DrawingPoints IsNot Nothing AndAlso m_DrawingPoints.Count > 0 Then
         ' determine drawing quality
         Dim QualityLevel As Integer
         Dim MarkerCount As Double = CDbl(m_DrawingPoints.Count)
         Dim ViewportRect As Rectangle = theCurve.Graph.LayoutRect
         ' Density is markers per pixel of the graph's layout rectangle. For example, 500 markers
         ' on a 400 × 300 layout give 500 / 120000 ≈ 0.0042, which selects level 3 unless in
         ' thumbnail mode.
         Dim Density As Double = MarkerCount / CDbl(ViewportRect.Width * ViewportRect.Height)
         ' Levels fall from 3 to 0 as marker count and density grow, and thumbnail mode caps the
         ' level at 1. The first threshold reuses MAX_NUMBER_BOXES as a marker count.
         If m_DrawingPoints.Count <= MAX_NUMBER_BOXES AndAlso Density < 0.01 AndAlso Not ThumbnailMode Then
            QualityLevel = 3
         ElseIf m_DrawingPoints.Count <= 2000 AndAlso Density < 0.02 AndAlso Not ThumbnailMode Then
            QualityLevel = 2
         ElseIf m_DrawingPoints.Count <= 6000 AndAlso Density < 0.04 Then
            QualityLevel = 1
         Else
            QualityLevel = 0
         End If

         ' draw the marker points
         DrawPoints(g, m_DrawingPoints.ToArray, theCurve, QualityLevel)

      End If
   End Sub

End Class

''' <summary>
''' Curve of a summary box-whisker graph. It builds one BoxWhiskerDrawing per visible simulation
''' from the graph's global summary data source, and persists its point style in an extra
''' serialization block.
''' </summary>
Public Class SummaryBoxWhiskerCurve : Inherits GraphCurve

   '----------------------------------------------------------------------
   Friend Sub New(ByVal p_CurveCollection As CurveCollection,
                  ByVal p_AutomaticFormattingIndex As Byte,
                  ByVal gr As GraphReader)

      ' Registered with the base as a scatter classification. The derived block is read after the
      ' base constructor has run, matching Serialize, which writes base data first and the derived
      ' block second.
      MyBase.New(p_CurveCollection,
                 p_AutomaticFormattingIndex,
                 CurveClassification.Scatter,
                 gr)

      Me.InitializeStandardProperties_DerivedClass(gr)
   End Sub

   '----------------------------------------------------------------------
   Friend Overrides Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_RestoreDefaultsOperation As Boolean)
      MyBase.InitializeStandardProperties(gr, p_AutomaticFormattingIndex, p_RestoreDefaultsOperation)

      If p_RestoreDefaultsOperation Then
         ' Only a restore-defaults operation reassigns the first sub-curve's automatic colour,
         ' using the one GetUnusedAutomaticColor returns.
         Me.Curves(0).AutomaticColor = Me.GetUnusedAutomaticColor()
      End If

   End Sub

   '----------------------------------------------------------------------
   Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
      MyBase.Serialize(gw)

      ' Derived properties follow the base data, and InitializeStandardProperties_DerivedClass
      ' reads them back in the same order.
      SerializeStandardProperties(gw)
   End Sub

   '----------------------------------------------------------------------
   Private Sub InitializeStandardProperties_DerivedClass(ByVal gr As GraphReader)
      If gr IsNot Nothing Then
         ' The block's end position is read first so AdvanceToBlockEnd can skip whatever remains
         ' of the block after the optional read below.
         Dim EndOfBlockPosition As Integer = gr.ReadBlockOffset(False)

         ' The point-style byte is read only when formatting is not automatic and gr.Version is at
         ' least 1019. SerializeStandardProperties writes it only when formatting is not
         ' automatic.
         If Not Me.FormattingIsAutomatic AndAlso gr.Version >= 1019 Then
            Me.PointStyle = CType(gr.ReadByte(), Galvator.DT.Graphing.PointStyle)
         End If

         gr.AdvanceToBlockEnd(EndOfBlockPosition)
      End If

   End Sub

   '----------------------------------------------------------------------
   Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
      ' A block marker is reserved before the payload and filled in by SetBlockMarker afterwards,
      ' so a reader can find the block's end whatever it holds.
      Dim EndOfBlockAddress As Integer = gw.ReserveBlockMarker(False)

      If Not FormattingIsAutomatic Then
         gw.Write(CByte(PointStyle))
      End If

      gw.SetBlockMarker(EndOfBlockAddress, False)
   End Sub

   '----------------------------------------------------------------------
   Public Overrides ReadOnly Property CurveType() As Galvator.DT.Graphing.CurveType
      Get
         Return Graphing.CurveType.SummaryBoxWhiskerCurve
      End Get
   End Property

   '----------------------------------------------------------------------
   Public Overrides ReadOnly Property DataSource() As DataSource
      Get
         ' Always the graph's global data source, since a summary curve has no source of its own;
         ' ChangeDataSource throws for the same reason.
         Return Graph.GlobalDataSource
      End Get
   End Property

   '----------------------------------------------------------------------
   Friend ReadOnly Property SummaryDataSource() As SummaryDataSource
      Get
         ' Same object as DataSource, converted to SummaryDataSource, so a global source of
         ' another type fails this conversion.
         Return Graph.GlobalDataSource
      End Get
   End Property

   '----------------------------------------------------------------------
   Public Overrides Sub ChangeDataSource(p_DataSource As DataSource, Optional p_NewDescription As String = Nothing)
      Throw New InvalidOperationException("A summary graph curve's data source is not directly changeable.  Instead change the graph's global data source.")
   End Sub

   '-----------------------------------------------------------------------
   Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As Graphing.DrawingStyle) As Boolean
      Return whichStyle = DrawingStyle.Solid
   End Function

   '----------------------------------------------------------------------
   Friend Overrides Function Precalculate(p_LogScale As Boolean) As AxisRequest
      ' No requirements for now.
      Return Nothing
   End Function

   '----------------------------------------------------------------------
   Friend Overrides Function Calculate(p_DomainMin As Double, p_DomainMax As Double, p_DomainLogScale As Boolean, p_RangeLogScale As Boolean) As AxisRequest
      ' Builds drawings only for simulations visible in the domain and returns the y range they
      ' need. Simulation s starts at x = s × (NumOutputs + 1) + 1 with one position per output,
      ' leaving a one-unit gap between simulations. With 3 outputs, simulation 0 uses 1–3 and
      ' simulation 1 uses 5–7.
      Dim Data As SummaryDataSource = SummaryDataSource
      ' Missing or invalid data yields no drawings and no axis request.
      If ((Data Is Nothing) OrElse Not (Data.IsValid)) Then
         Return Nothing
      End If

      Dim NumSimulations As Integer = Data.NumSimulations
      Dim NumOutputs As Integer = Data.NumOutputs
      Dim SimIndex As Integer
      Dim StartingXValue As Integer

      Dim drawing As BoxWhiskerDrawing
      Dim oneSmallestPositiveValue As Double

      Dim smallestPositiveValue As Double = Double.PositiveInfinity

      For SimIndex = 0 To NumSimulations - 1
         StartingXValue = SimIndex * (Data.NumOutputs + 1) + 1
         ' A simulation is included when its span overlaps the domain with strict comparisons.
         ' With 3 outputs and a domain of 6 to 10, simulation 1 (start 5) passes because 5 + 3 > 6
         ' and 5 < 10.
         If (StartingXValue + Data.NumOutputs) > p_DomainMin And StartingXValue < p_DomainMax Then
            drawing = CalculateOneDrawing(SimIndex, StartingXValue)

            ' keep track of the smallest positive value
            oneSmallestPositiveValue = drawing.SmallestPositiveValue
            ' Minimum over all included simulations, used below as the lower limit of a log-scaled
            ' range.
            smallestPositiveValue = Math.Min(smallestPositiveValue, oneSmallestPositiveValue)

            Drawings.Add(drawing)
         End If
      Next

      Dim DataBounds As RectangleD = Drawings.DataBounds
      ' A log-scaled range starts at the smallest positive value instead of the data minimum,
      ' which may be zero or negative. Both requests take the top of the combined drawing bounds
      ' as the upper limit.
      If p_RangeLogScale Then
         Return New AxisRequest(smallestPositiveValue, DataBounds.Top, False, False)
      Else
         Return New AxisRequest(DataBounds.Bottom, DataBounds.Top, True, True)
      End If

   End Function

   '----------------------------------------------------------------------
   Private Function CalculateOneDrawing(ByVal p_SimNumber As Integer, ByVal p_StartingXValue As Integer) As BoxWhiskerDrawing
      ' Fills one definition per output from row p_SimNumber of the (simulation, output)
      ' statistics table, placing output Index at x = p_StartingXValue + Index. The graph is
      ' converted to SummaryBoxWhiskerGraph to read its statistic choices.
      Dim LocalSumGraph As SummaryBoxWhiskerGraph = Graph
      Dim Data As SummaryDataSource = SummaryDataSource

      Dim SummaryStats(,) As SummaryStatistics = Data.Data
      Dim BoxWhiskerDefinitions() As BoxWhiskerDefinition
      Dim Index As Integer
      Dim NumOutputs As Integer = SummaryDataSource.NumOutputs

      ReDim BoxWhiskerDefinitions(NumOutputs - 1)
      For Index = 0 To NumOutputs - 1
         BoxWhiskerDefinitions(Index).XPosition = p_StartingXValue + Index
      Next

      ' What is the centerline value (using appropriate percentile)?
      Select Case LocalSumGraph.CenterlineStatistic
         Case SummaryCenterlineStatistic.Mean
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).Center = SummaryStats(p_SimNumber, Index).Mean
            Next

         ' Median uses P50. A statistic outside the three handled here throws
         ' ArgumentOutOfRangeException carrying its name.
         Case SummaryCenterlineStatistic.Median
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).Center = SummaryStats(p_SimNumber, Index).P50
            Next

         Case SummaryCenterlineStatistic.Mode
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).Center = SummaryStats(p_SimNumber, Index).Mode
            Next

         Case Else
            Throw New ArgumentOutOfRangeException(LocalSumGraph.CenterlineStatistic.ToString())
      End Select

      ' Identify center rectangle (using appropriate percentile)
      Select Case LocalSumGraph.BoxRange
         ' The box range and the whisker range below are chosen independently from the same five
         ' percentile pairs, each filling both its bottom and top field.
         Case SummaryPercentileRange.P25P75
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).BoxBottom = SummaryStats(p_SimNumber, Index).P25
               BoxWhiskerDefinitions(Index).BoxTop = SummaryStats(p_SimNumber, Index).P75
            Next

         Case SummaryPercentileRange.P10P90
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).BoxBottom = SummaryStats(p_SimNumber, Index).P10
               BoxWhiskerDefinitions(Index).BoxTop = SummaryStats(p_SimNumber, Index).P90
            Next

         Case SummaryPercentileRange.P5P95
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).BoxBottom = SummaryStats(p_SimNumber, Index).P5
               BoxWhiskerDefinitions(Index).BoxTop = SummaryStats(p_SimNumber, Index).P95
            Next

         Case SummaryPercentileRange.P1P99
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).BoxBottom = SummaryStats(p_SimNumber, Index).P1
               BoxWhiskerDefinitions(Index).BoxTop = SummaryStats(p_SimNumber, Index).P99
            Next

         Case SummaryPercentileRange.MinMax
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).BoxBottom = SummaryStats(p_SimNumber, Index).Minimum
               BoxWhiskerDefinitions(Index).BoxTop = SummaryStats(p_SimNumber, Index).Maximum
            Next

         Case Else
            Throw New ArgumentOutOfRangeException(LocalSumGraph.BoxRange.ToString())
      End Select

      ' Identify whisker rectangle (using appropriate percentile)
      Select Case LocalSumGraph.WhiskerRange
         Case SummaryPercentileRange.P25P75
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).WhiskerBottom = SummaryStats(p_SimNumber, Index).P25
               BoxWhiskerDefinitions(Index).WhiskerTop = SummaryStats(p_SimNumber, Index).P75
            Next

         Case SummaryPercentileRange.P10P90
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).WhiskerBottom = SummaryStats(p_SimNumber, Index).P10
               BoxWhiskerDefinitions(Index).WhiskerTop = SummaryStats(p_SimNumber, Index).P90
            Next

         Case SummaryPercentileRange.P5P95
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).WhiskerBottom = SummaryStats(p_SimNumber, Index).P5
               BoxWhiskerDefinitions(Index).WhiskerTop = SummaryStats(p_SimNumber, Index).P95
            Next

         Case SummaryPercentileRange.P1P99
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).WhiskerBottom = SummaryStats(p_SimNumber, Index).P1
               BoxWhiskerDefinitions(Index).WhiskerTop = SummaryStats(p_SimNumber, Index).P99
            Next

         Case SummaryPercentileRange.MinMax
            For Index = 0 To NumOutputs - 1
               BoxWhiskerDefinitions(Index).WhiskerBottom = SummaryStats(p_SimNumber, Index).Minimum
               BoxWhiskerDefinitions(Index).WhiskerTop = SummaryStats(p_SimNumber, Index).Maximum
            Next

         Case Else
            Throw New ArgumentOutOfRangeException(LocalSumGraph.WhiskerRange.ToString())
      End Select

      ' insert outliers definition
      If Data.SupportAdditionalStatistics Then
         Dim dataAdditional(,) As AdditionalStatistics = Data.DataAdditional
         For Index = 0 To NumOutputs - 1
            With dataAdditional(p_SimNumber, Index)
               ' The valid window is widened to include the whiskers. With whiskers 2 to 8 and
               ' outlier limits 1 to 9 it stays 1 to 9, while limits 3 to 7 become 2 to 8.
               Dim validOutliersMin As Double = Math.Min(.OutliersLowerLimit, BoxWhiskerDefinitions(Index).WhiskerBottom)
               Dim validOutliersMax As Double = Math.Max(.OutliersUpperLimit, BoxWhiskerDefinitions(Index).WhiskerTop)
               Dim validOutliers As List(Of Double) = Nothing
               Dim outliers As IEnumerable(Of Double) = .Outliers

               If outliers IsNot Nothing Then
                  validOutliers = New List(Of Double)(outliers)
                  ' validOutliers starts as an in-order copy of outliers, and walking backwards
                  ' keeps their indices aligned while elements are removed. Values inside the
                  ' closed window are dropped, and so is NaN, since every comparison with NaN is
                  ' false. With a window of 1 to 9, outliers 0.5, 3 and 10 leave 0.5 and 10.
                  For iOutliers As Integer = outliers.Count - 1 To 0 Step -1
                     Dim oneOutlier As Double = outliers(iOutliers)
                     If Not (oneOutlier > validOutliersMax Or oneOutlier < validOutliersMin) Then
                        validOutliers.RemoveAt(iOutliers)
                     End If
                  Next

                  ' save outliers starting from the one with larger absolute value
                  validOutliers.Sort(Function(x, y) DoubleUtil.CompareDoubles(Math.Abs(y), Math.Abs(x), True))
               End If

               ' The window and the kept list are written back to the additional statistics entry
               ' whether or not outliers are displayed. The sort above orders kept values 0.5 and
               ' 10 as 10, 0.5.
               .ValidOutliersLowerLimit = validOutliersMin
               .ValidOutliersUpperLimit = validOutliersMax
               .ValidOutliers = validOutliers

               ' Only displayed outliers reach the drawing, and so only they affect its y bounds
               ' and markers.
               If LocalSumGraph.DisplayOutliers Then
                  BoxWhiskerDefinitions(Index).ValidOutliers = validOutliers
               End If
            End With
         Next
      End If

      ' The drawing's constructor throws when NumOutputs exceeds MAX_NUMBER_BOXES.
      Return New BoxWhiskerDrawing(BoxWhiskerDefinitions)
   End Function

End Class
