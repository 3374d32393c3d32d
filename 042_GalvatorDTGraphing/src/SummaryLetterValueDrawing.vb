' Turns an array of letter-value summaries into a bar-style graph drawing, where each summary has
' an X position, a center value, a set of nested letter boxes and optional outliers. The
' constructor measures the data bounds once and hands them to the base drawing. Layout then turns
' every summary into pixel rectangles, a center line, an optional center label and a shared list
' of outlier points, and Draw paints them. Layout must run before Draw or GetExportableDataLables
' produce anything, and ResetLayout discards that state. GetExportableData flattens the raw values
' into a field-by-record table that does not depend on layout.
Imports Galvator.DT.Graphing.Dialog
Imports System.Drawing
Imports System.Drawing.Drawing2D

Friend NotInheritable Class SummaryLetterValueDrawing
    Inherits GraphDrawing
    ''' <summary>
    ''' Upper limit on how many summaries the constructor accepts; Draw also reuses this same 1000
    ''' as the outlier-count threshold for the largest point style.
    ''' </summary>
    Private Const MAX_NUMBER_LETTERBOXES As Integer = 1000
    Private m_LetterValueDefinitions() As SummaryLetterValueDefinition
    ''' <summary>
    ''' Smallest value above zero among the letter-box bounds, filled by DetermineDataBounds; it
    ''' stays PositiveInfinity when no bound is positive, and outliers are never considered.
    ''' </summary>
    Private m_SmallestPositiveValue As Double
    ''' <summary>
    ''' One layout entry per summary, at the same index as m_LetterValueDefinitions; Nothing until
    ''' Layout runs and again after ResetLayout.
    ''' </summary>
    Private m_LetterValueLayoutDefinitions() As SummaryLetterValueLayoutDefinition
    ''' <summary>
    ''' Pixel positions of the outliers of every summary, rebuilt from empty on each Layout and
    ''' drawn in one batch.
    ''' </summary>
    Private m_OutlierPoints As List(Of Point)


    ''' <summary>
    ''' The array reference is stored and the bounds are computed right away, so later changes to
    ''' the elements are not reflected in the data bounds.
    ''' </summary>
    Friend Sub New(ByRef p_LetterValueDefinitions() As SummaryLetterValueDefinition)
        MyBase.New(DrawingStyle.Bars)

        If p_LetterValueDefinitions.Length > MAX_NUMBER_LETTERBOXES Then
            Throw New ArgumentException("The limit of " & MAX_NUMBER_LETTERBOXES.ToString & " is exceeded.")
        End If

        m_LetterValueDefinitions = p_LetterValueDefinitions

        Dim ra As RectangleD
        ' m_SmallestPositiveValue is filled through the ByRef parameter as a side effect of the
        ' bounds calculation.
        ra = DetermineDataBounds(m_SmallestPositiveValue)
        Me.SetDataBounds(ra)
    End Sub

    ''' <summary>
    ''' Y comes from the extremes of every summary's box bounds and outliers, and X from each
    ''' XPosition padded by one on each side, so XPositions 1 and 3 give an X range of 0 to 4.
    ''' Returns Nothing when there are no summaries or an extreme stayed infinite.
    ''' </summary>
    Private Function DetermineDataBounds(ByRef p_SmallestPositiveValue As Double) As RectangleD
        Dim xMin As Double = Double.PositiveInfinity
        Dim xMax As Double = Double.NegativeInfinity
        Dim yMin As Double = Double.PositiveInfinity
        Dim yMax As Double = Double.NegativeInfinity
        ' Set before the early return, so an empty input leaves PositiveInfinity rather than an
        ' earlier value.
        p_SmallestPositiveValue = Double.PositiveInfinity

        If m_LetterValueDefinitions Is Nothing OrElse m_LetterValueDefinitions.Length = 0 Then
            Return Nothing
        End If

        Dim dataPointLowerBound As Double
        Dim dataPointUpperBound As Double

        For Each lvd As SummaryLetterValueDefinition In m_LetterValueDefinitions
            ' Min and Max over an empty sequence of Double throw, so each summary needs at least
            ' one letter box.
            dataPointLowerBound = lvd.LetterBoxes.Min(Function(x) x.LowerBound)
            dataPointUpperBound = lvd.LetterBoxes.Max(Function(x) x.UpperBound)
            Dim minUpperBound = lvd.LetterBoxes.Min(Function(x) x.UpperBound)
            Dim maxUpperBound = lvd.LetterBoxes.Max(Function(x) x.UpperBound)

            ' NaN is skipped because Math.Min and Math.Max return NaN when either argument is NaN,
            ' which would poison the running extremes.
            If Not Double.IsNaN(dataPointLowerBound) Then yMin = System.Math.Min(yMin, dataPointLowerBound)
            If Not Double.IsNaN(dataPointUpperBound) Then yMax = System.Math.Max(yMax, dataPointUpperBound)
            If Not Double.IsNaN(minUpperBound) Then yMin = System.Math.Min(yMin, minUpperBound)
            If Not Double.IsNaN(maxUpperBound) Then yMax = System.Math.Max(yMax, maxUpperBound)

            ' Outliers widen the Y range so points beyond the outermost box stay inside the
            ' plotted range.
            If lvd.Outliers IsNot Nothing AndAlso lvd.Outliers.Count > 0 Then
                Dim outlierMin = lvd.Outliers.Min()
                Dim outlierMax = lvd.Outliers.Max()
                yMin = System.Math.Min(outlierMin, yMin)
                yMax = System.Math.Max(outlierMax, yMax)
            End If

            xMin = System.Math.Min(xMin, lvd.XPosition - 1)
            xMax = System.Math.Max(xMax, lvd.XPosition + 1)

            ' NaN compares false with zero, so NaN bounds are skipped here without an explicit
            ' check.
            If dataPointLowerBound > 0 Then p_SmallestPositiveValue = System.Math.Min(dataPointLowerBound, p_SmallestPositiveValue)
            If dataPointUpperBound > 0 Then p_SmallestPositiveValue = System.Math.Min(dataPointUpperBound, p_SmallestPositiveValue)
            If minUpperBound > 0 Then p_SmallestPositiveValue = System.Math.Min(minUpperBound, p_SmallestPositiveValue)
            If maxUpperBound > 0 Then p_SmallestPositiveValue = System.Math.Min(maxUpperBound, p_SmallestPositiveValue)

        Next

        If Double.IsNegativeInfinity(xMax) Or Double.IsPositiveInfinity(xMin) Then
            Return Nothing
        End If

        'if one of the data bounds is infinite we dont want to do layout values.
        If Double.IsNegativeInfinity(yMax) Or Double.IsPositiveInfinity(yMin) Then
            Return Nothing
        End If
        Return New RectangleD(xMin, yMax, xMax, yMin)

    End Function

    Public ReadOnly Property SmallestPositiveValue() As Double
        Get
            Return m_SmallestPositiveValue
        End Get
    End Property

    Friend Overrides ReadOnly Property DrawingType() As DrawingType
        Get
            Return DrawingType.LetterValue
        End Get
    End Property

    ''' <summary>
    ''' Returns one column per summary. Rows 0 to 3 hold XPosition, PositiveInfinity, Center and
    ''' PositiveInfinity. From row 4, five blocks follow in the order depth, lower bound, mid, upper
    ''' bound, spread, each holding the summary's own values and then one row with the summary
    ''' index. For 3 boxes the depths fill rows 4-6 with the index in 7, the lower bounds 8-10 with
    ''' the index in 11, and so on up to the spreads in 20-22 with the index in 23.
    ''' </summary>
    Friend Overrides Function GetExportableData() As Double(,)
        If m_LetterValueDefinitions Is Nothing OrElse m_LetterValueDefinitions.Length = 0 Then
            Return Nothing
        End If

        ' Rows are sized from the largest box count of all summaries; block offsets still follow
        ' each summary's own count, and unused rows stay 0.
        Dim numBoxes = m_LetterValueDefinitions.Select(Function(x) x.LetterBoxes.Count).Max()
        Dim LogicalFieldNumber As Integer = (7 * numBoxes) + 7 'Depth, Lower, Middle, Upper, Spread, Higher Depth, MidPoint, Higher, Xpos.
        Dim LogicalRecordCount As Integer = m_LetterValueDefinitions.Length

        ' VB array bounds are upper indexes, so this allocates LogicalFieldNumber + 1 rows and one
        ' column per summary.
        Dim theData(LogicalFieldNumber, LogicalRecordCount - 1) As Double
        For j As Integer = 0 To LogicalRecordCount - 1
            Dim fieldIndex As Integer = 0

            With m_LetterValueDefinitions(j)
                theData(0, j) = .XPosition
                theData(1, j) = Double.PositiveInfinity
                theData(2, j) = .Center
                theData(3, j) = Double.PositiveInfinity
                fieldIndex = 4
                Dim depth() As Double = .LetterBoxes.Select(Function(x) x.Depth).ToArray()
                Dim lowerBounds() As Double = .LetterBoxes.Select(Function(x) x.LowerBound).ToArray()
                Dim upperBounds() As Double = .LetterBoxes.Select(Function(x) x.UpperBound).ToArray()
                Dim midPoints() As Double = .LetterBoxes.Select(Function(x) x.Mid).ToArray()
                Dim spread() As Double = .LetterBoxes.Select(Function(x) x.Spread).ToArray()
                ' Each call advances fieldIndex by the array length plus one, so the order of
                ' these calls fixes the row layout.
                InsertArrayValues(depth, theData, j, fieldIndex)
                InsertArrayValues(lowerBounds, theData, j, fieldIndex)
                InsertArrayValues(midPoints, theData, j, fieldIndex)
                InsertArrayValues(upperBounds, theData, j, fieldIndex)
                InsertArrayValues(spread, theData, j, fieldIndex)
            End With
        Next

        Return theData
    End Function

    ''' <summary>
    ''' Texts come from the layout entries, so this needs a prior Layout; it gives one row of center
    ''' labels, left unset where DisplayCenterlineLabel was off.
    ''' </summary>
    Friend Overrides Function GetExportableDataLables() As String(,)
        Dim LogicalRecordCount As Integer
        If m_LetterValueLayoutDefinitions Is Nothing OrElse m_LetterValueLayoutDefinitions.Length = 0 Then
            Return Nothing
        End If
        LogicalRecordCount = m_LetterValueLayoutDefinitions.Length
        Dim labels(0, LogicalRecordCount - 1) As String
        For j As Integer = 0 To LogicalRecordCount - 1
            labels(0, j) = m_LetterValueLayoutDefinitions(j).LabelText
        Next
        Return labels
    End Function

    ''' <summary>
    ''' Returns the live layout array, which is Nothing before Layout and after ResetLayout.
    ''' </summary>
    Public Function GetLetterValueLayoutDefinitions() As SummaryLetterValueLayoutDefinition()
        Return m_LetterValueLayoutDefinitions
    End Function

    ''' <summary>
    ''' Rebuilds every layout entry from the current axes. For each summary it stacks one rectangle
    ''' per letter box around the X center, narrowing each following box, then places the center
    ''' line and the optional label and collects the outlier pixels. The graph must be a
    ''' SummaryLetterValueGraph, because its DisplayCenterlineLabel is read.
    ''' </summary>
    Friend Overrides Sub Layout(ByVal p_Graph As Graph, ByVal p_ThumbnailMode As Boolean, ByVal g As Graphics)
        Dim slvg As SummaryLetterValueGraph = p_Graph
        Dim font As Font = StockFonts.GetStockFont(7.5)
        Dim numLetterValues As Integer
        Dim xValue As Double
        Dim halfSpacing As Integer
        Dim labelSize As SizeF
        MyBase.Layout(p_Graph, p_ThumbnailMode, g)

        If Not m_LetterValueDefinitions Is Nothing Then
            numLetterValues = m_LetterValueDefinitions.Length
            'Initiate the layout definitions with the proper size
            ReDim m_LetterValueLayoutDefinitions(numLetterValues - 1)
            ' Half width of the first box in pixels, rounded up, with a floor of 1 so that boxes
            ' never collapse to zero width.
            halfSpacing = System.Math.Ceiling(p_Graph.XAxis.TransformB / 3.0)

            If halfSpacing = 0 Then halfSpacing = 1

            m_OutlierPoints = New List(Of Point)

            For j As Integer = 0 To numLetterValues - 1
                With m_LetterValueLayoutDefinitions(j)
                    xValue = m_LetterValueDefinitions(j).XPosition
                    .CenterX = p_Graph.XAxis.Transform_DataToLayout(xValue)
                    ' The center line is about 2.35 half-spacings long, for example 19 pixels for
                    ' halfSpacing 8, slightly longer than the first box's width of 17.
                    .CenterLineWidth = System.Math.Round(halfSpacing * 2.35)
                    Dim letterRectangles As New List(Of Rectangle)
                    Dim halfWidth As Integer = halfSpacing
                    For midLineCounter As Integer = 0 To m_LetterValueDefinitions(j).LetterBoxes.Count - 1
                        Dim segmentRect As New Rectangle
                        segmentRect.X = p_Graph.XAxis.Transform_DataToLayout(xValue) - halfWidth
                        ' A width of 2*halfWidth+1 keeps each box symmetric around the center
                        ' pixel.
                        segmentRect.Width = (2 * halfWidth + 1)
                        segmentRect.Y = p_Graph.YAxis.Transform_DataToLayout(m_LetterValueDefinitions(j).LetterBoxes(midLineCounter).UpperBound)
                        ' Height is the pixel distance from the upper bound's position to the
                        ' lower bound's position.
                        segmentRect.Height = p_Graph.YAxis.Transform_DataToLayout(m_LetterValueDefinitions(j).LetterBoxes(midLineCounter).LowerBound) - segmentRect.Y

                        letterRectangles.Add(segmentRect)
                        ' Assigning to an Integer rounds to even, so starting at 8 the half widths
                        ' run 8, 6, 4, 3, 2 and then stay at 2, since 1.5 rounds back to 2.
                        halfWidth = halfWidth * 0.75
                    Next

                    .CenterY = p_Graph.YAxis.Transform_DataToLayout(m_LetterValueDefinitions(j).Center)

                    If slvg.DisplayCenterlineLabel Then
                        .LabelText = p_Graph.YAxis.FormatValue(m_LetterValueDefinitions(j).Center, AxisValueFormat.GenericValue, False)
                        .LabelRectangle = Nothing
                        If .LabelText <> "" Then
                            labelSize = g.MeasureString(.LabelText, font, New Point(0, 0), StockGraphicsObjects.StandardStringFormat)
                            ' Boxes of one pixel height or less are ignored when choosing where
                            ' the label goes.
                            If letterRectangles.Where(Function(x) x.Height > 1).Count > 0 Then
                                ' Despite its name this is the widest remaining box. The label
                                ' goes in it only if the label is more than 2 pixels narrower,
                                ' centered horizontally in the box and vertically on CenterY.
                                Dim minWidth = letterRectangles.Where(Function(x) x.Height > 1).Max(Function(x) x.Width)
                                Dim centerLetterBoxRectangle = letterRectangles.FirstOrDefault(Function(x) x.Width = minWidth)
                                If labelSize.Width < minWidth - 2 AndAlso Not centerLetterBoxRectangle.IsEmpty Then
                                    .LabelRectangle = New Rectangle(centerLetterBoxRectangle.Left + CInt(System.Math.Ceiling((centerLetterBoxRectangle.Width - labelSize.Width) / 2)), (.CenterY - labelSize.Height / 2), CInt(System.Math.Ceiling(labelSize.Width)), CInt(System.Math.Ceiling(labelSize.Height)))
                                End If
                            End If

                        End If
                    End If
                    Dim outlierValues = m_LetterValueDefinitions(j).Outliers
                    If outlierValues IsNot Nothing AndAlso outlierValues.Count > 0 Then
                        ' Row 0 repeats the summary's X position for every outlier and row 1 holds
                        ' the outlier values, the two-row form passed to the plot area transform.
                        Dim outlierFunctionValues(1, outlierValues.Count - 1) As Double
                        For i As Integer = 0 To outlierValues.Count - 1
                            outlierFunctionValues(0, i) = m_LetterValueDefinitions(j).XPosition
                            outlierFunctionValues(1, i) = outlierValues(i)
                        Next
                        Dim outlierPoints = p_Graph.PlotArea.Transform_DataToLayout(outlierFunctionValues, False, True)

                        m_OutlierPoints.AddRange(outlierPoints)

                    End If
                    .CenterY = p_Graph.YAxis.Transform_DataToLayout(m_LetterValueDefinitions(j).Center)
                    .LetterRectangles = letterRectangles
                End With

            Next
        End If
    End Sub

    ''' <summary>
    ''' Clears only the layout entries; m_OutlierPoints is kept until the next Layout, but Draw
    ''' skips everything while the entries are Nothing.
    ''' </summary>
    Friend Overrides Sub ResetLayout()
        m_LetterValueLayoutDefinitions = Nothing
    End Sub

    ''' <summary>
    ''' Draws nothing until Layout has filled the layout entries. Each entry draws its own boxes,
    ''' center line and label with the shared pens created here, which are disposed after the loop,
    ''' and then all outliers are drawn in one call.
    ''' </summary>
    Friend Overrides Sub Draw(ByVal theCurve As GraphCurve, ByVal g As Graphics)
        Dim i As Integer
        Dim theForegroundPen As System.Drawing.Pen = theCurve.Graph.ForegroundPen
        Dim theContrastBrush As System.Drawing.Brush = theCurve.Graph.ConstrastBrush(theCurve.EffectiveColor)
        Dim theFont As System.Drawing.Font = StockFonts.GetStockFont(7.5)

        If m_LetterValueLayoutDefinitions IsNot Nothing Then
            Using theSolidPen As New System.Drawing.Pen(theCurve.Graph.ForegroundColor)
                theSolidPen.DashStyle = System.Drawing.Drawing2D.DashStyle.Solid
                Using theCenterlinePen As New Pen(theCurve.ContrastColor)
                    theCenterlinePen.DashStyle = DashStyle.Dot
                    For j As Integer = 0 To m_LetterValueLayoutDefinitions.Length - 1
                        With m_LetterValueLayoutDefinitions(j)
                            Dim lightColor As System.Drawing.Color = System.Windows.Forms.ControlPaint.Light(theCurve.Color, i * 0.15)
                            .Draw(g, theForegroundPen, theCenterlinePen, theSolidPen, theCurve.Color, theContrastBrush, theFont, theCurve)
                        End With

                    Next
                End Using
            End Using

            ' The point style shrinks as outliers grow more numerous or denser per layout pixel.
            ' For example, 500 outliers in a 400 by 300 layout give a ratio of about 0.004 and
            ' style 3, but style 1 in thumbnail mode, since styles 3 and 2 need non-thumbnail
            ' mode.
            If m_OutlierPoints IsNot Nothing And m_OutlierPoints.Count > 0 Then
                Dim outlierCount = m_OutlierPoints.Count
                Dim Area = theCurve.Graph.LayoutRect
                Dim ratio = outlierCount / (Area.Width * Area.Height)
                Dim pointStyleVal As Integer
                If outlierCount <= MAX_NUMBER_LETTERBOXES AndAlso ratio < 0.01 AndAlso Not (ThumbnailMode) Then
                    pointStyleVal = 3
                ElseIf outlierCount <= 2000 AndAlso ratio < 0.02 AndAlso Not (ThumbnailMode) Then
                    pointStyleVal = 2
                ElseIf outlierCount <= 6000 AndAlso ratio < 0.04 Then
                    pointStyleVal = 1
                Else
                    pointStyleVal = 0
                End If
                DrawPoints(g, m_OutlierPoints.ToArray(), theCurve, pointStyleVal)
            End If
        End If
    End Sub


    ''' <summary>
    ''' For example, with p_LastPosition 4 and three values, rows 4 to 6 receive the values, row 7
    ''' the item position, and p_LastPosition comes back as 8.
    ''' </summary>
    Private Sub InsertArrayValues(ByVal p_Array() As Double, ByRef p_DestinationArray(,) As Double, ByVal p_ItemPosition As Integer, ByRef p_LastPosition As Integer)
        'Insert values into the destination array starting from the which ever position
        'saved in "p_LastPostion". Increment "p_LastPosition", with the total number of
        'values inserted. Even though the last position contains the incremented value
        'that is used for the positioning of the next value, we need to insert the item 
        'position of the Letter value , before we increment the "p_LastPosition" by 1

        For i As Integer = 0 To p_Array.Length - 1
            p_DestinationArray(p_LastPosition + i, p_ItemPosition) = p_Array(i)
        Next

        p_LastPosition = p_LastPosition + p_Array.Length

        p_DestinationArray(p_LastPosition, p_ItemPosition) = p_ItemPosition

        p_LastPosition = p_LastPosition + 1

    End Sub
End Class
