' Represents one vertical delimiter on a distribution graph. Its position is stored either as a
' fixed x value or as a p value on a source curve. It resolves that position into an x value, a
' formatted label and one p value per curve, then lays out and draws a line, a grabber and an
' editable label. It reacts to dragging, label edits, context menus and removal of its source
' curve. The position setters store the source and ask the owning collection to recalculate.
' Layout must follow Calculate because it reads m_XValue and m_XValueString, and Draw uses the
' m_LayoutX and m_IsDocked values that Layout sets.
Imports System.Drawing
Imports System.Windows.Forms
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing.Layout

Friend Class XPDelimiter
    ''' ----------------------------------------------------------------------------------------------------
#Region "Constants"
    ''' <summary>
    ''' Half-width, in unscaled pixels, of the hit regions around the line and grabber; each region
    ''' is 2*w+1 wide, so at DPIScaleFactor 1.5 w becomes CInt(3.0)=3 and the region is 7 pixels
    ''' wide.
    ''' </summary>
    Friend Const INTERACTION_WIDTH As Integer = 2
    ''' <summary>
    ''' Half-size of the grabber symbol and of its hit region; at scale 1.0 the grabber region is
    ''' 2*4+1 = 9 pixels tall.
    ''' </summary>
    Friend Const GRABBER_SIZE As Integer = 4
#End Region
    ''' ----------------------------------------------------------------------------------------------------
#Region "Instance variables, constructor, basic properties"
    Private m_DelimiterCollection As DistributionDelimiterCollection
    Private m_Index As Integer
    ''' <summary>
    ''' A Nothing reader creates a fresh delimiter with default position; otherwise the persisted
    ''' position is read. SetPositionP with p_DoNotRecalculate False already triggers a collection
    ''' recalculation here, before the layout regions exist.
    ''' </summary>
    Friend Sub New(ByVal p_DelimiterCollection As DistributionDelimiterCollection, ByVal p_Index As Integer, ByVal gr As GraphReader)
        m_DelimiterCollection = p_DelimiterCollection
        m_Index = p_Index
        InitializeStandardProperties(gr)
        InitializeLayoutRegions()
    End Sub
    Friend Sub Serialize(ByVal gw As GraphWriter)
        SerializeStandardProperties(gw)
    End Sub
    ReadOnly Property Graph() As Graph
        Get
            Return m_DelimiterCollection.Graph
        End Get
    End Property
    ReadOnly Property DelimiterCollection() As DelimiterCollection
        Get
            Return m_DelimiterCollection
        End Get
    End Property
    ReadOnly Property Index() As Integer
        Get
            Return m_Index
        End Get
    End Property
    ''' <summary>
    ''' Index 0 goes to p 0.05 and every other index goes to 0.95. No source curve is given, so
    ''' Calculate later adopts the first curve with a data source.
    ''' </summary>
    Friend Sub RestoreDefaults()
        If m_Index = 0 Then
            SetPositionP(0.05, Nothing, False)
        Else
            SetPositionP(0.95, Nothing, False)
        End If
    End Sub
#End Region
    ''' ----------------------------------------------------------------------------------------------------
#Region "Properties serialized vs. restored to defaults"
    ''' <summary>
    ''' Read order must match SerializeStandardProperties: double, boolean, then a curve index byte
    ''' only for p-based positions. An index at or above the curve count, such as the 255 written
    ''' for no curve, leaves m_SourceCurve Nothing, so Calculate falls back to the default curve.
    ''' </summary>
    Private Sub InitializeStandardProperties(ByVal gr As GraphReader)
        If gr Is Nothing Then
            If m_Index = 0 Then
                SetPositionP(0.05, Nothing, False)
            Else
                SetPositionP(0.95, Nothing, False)
            End If
        ElseIf gr IsNot Nothing Then
            m_SourceValue = gr.ReadDouble()
            m_SourceIsXValue = gr.ReadBoolean()
            ' Find the index of the source curve in the delimiter serialization
            m_SourceCurve = Nothing
            If Not m_SourceIsXValue Then
                Dim SourceCurveIndex As Integer = gr.ReadByte()
                If SourceCurveIndex < Graph.Curves.Count Then
                    m_SourceCurve = Graph.Curves(SourceCurveIndex)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' A p-based delimiter without a curve is written as byte 255. CByte throws an
    ''' OverflowException for a curve index above 255.
    ''' </summary>
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        gw.Write(m_SourceValue)
        gw.Write(m_SourceIsXValue)
        If Not m_SourceIsXValue Then
            If m_SourceCurve Is Nothing Then
                gw.Write(CByte(255))
            Else
                gw.Write(CByte(m_SourceCurve.Index))
            End If
        End If
    End Sub
    Dim m_SourceValue As Double
    ReadOnly Property SourceValue() As Double
        Get
            Return m_SourceValue
        End Get
    End Property
    Dim m_SourceIsXValue As Boolean
    ReadOnly Property SourceIsXValue() As Boolean
        Get
            Return m_SourceIsXValue
        End Get
    End Property
    ''' <summary>
    ''' WithEvents lets m_SourceCurve_CurveBeingRemoved detach the delimiter when this curve goes
    ''' away.
    ''' </summary>
    Dim WithEvents m_SourceCurve As DistributedCurve
    ReadOnly Property SourceCurve() As DistributedCurve
        Get
            Return m_SourceCurve
        End Get
    End Property
    ''' <summary>
    ''' The incoming value passes through FitLib translation before it is stored. Pass
    ''' p_DoNotRecalculate True to batch several changes into one collection recalculation. Layout
    ''' is marked dirty in either case.
    ''' </summary>
    Sub SetPositionX(ByVal xValue As Double, Optional ByVal p_DoNotRecalculate As Boolean = False)
        xValue = FitLib.TranslateFromFitLibDouble(xValue)
        m_SourceIsXValue = True
        m_SourceValue = xValue
        m_SourceCurve = Nothing
        If Not p_DoNotRecalculate Then
            m_DelimiterCollection.Calculate(False)
        End If
        Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)
    End Sub
    ''' <summary>
    ''' A Nothing sourceCurve means Calculate will pick the default curve. Any previous fixed x
    ''' position is discarded.
    ''' </summary>
    Sub SetPositionP(ByVal pValue As Double, Optional ByVal sourceCurve As DistributedCurve = Nothing, Optional ByVal p_DoNotRecalculate As Boolean = False)
        m_SourceIsXValue = False
        m_SourceValue = pValue
        m_SourceCurve = sourceCurve
        If Not p_DoNotRecalculate Then
            m_DelimiterCollection.Calculate(False)
        End If
        Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)
    End Sub
#End Region
    ''' ----------------------------------------------------------------------- Calculation 
#Region "Calculation"
    ''' <summary>
    ''' Both m_XValue and every p value start as NaN, and the array is resized to the current curve
    ''' count so PValue can index it by curve Index. If a p-based delimiter has no usable curve or
    ''' data source, m_XValue stays NaN and every curve's XtoP receives NaN. Example: p 0.05 on
    ''' curve 1 gives x = PtoX(0.05); curve 1 keeps exactly 0.05 and every other curve gets XtoP(x).
    ''' </summary>
    Friend Sub Calculate()
        Dim i As Integer
        m_XValue = Double.NaN
        Dim NumCurves As Integer = Graph.Curves.Count
        ReDim m_PValues(NumCurves - 1)
        For i = 0 To NumCurves - 1
            m_PValues(i) = Double.NaN
        Next
        ' First make sure our source curve is set and good.  If it's nothing, get the default
        If m_SourceCurve Is Nothing And Not m_SourceIsXValue Then
            ' The default curve is assigned to the field, so it persists and is serialized from
            ' then on.
            m_SourceCurve = Graph.Curves.FirstCurveWithDataSource
        End If
        ' Next step in the calculation is to figure out what our X value is.
        ' a. If it's a fixed value, just copy it
        ' b. If it's a p value, then find the x value for the source values in the source curve
        ' c. If it's a default value, find the source curve and follow (b)
        If m_SourceIsXValue Then
            m_XValue = m_SourceValue
        Else
            ' We've already adjusted the m_sourceCurve - it's either the right thing or nothing
            If m_SourceCurve Is Nothing Then
            ElseIf m_SourceCurve.DistributedDataSource Is Nothing OrElse Not m_SourceCurve.DistributedDataSource.IsValid Then
            Else
                m_XValue = m_SourceCurve.DistributedDataSource.PtoX(m_SourceValue)
            End If
        End If
        ' We have an x value, so create the string
        m_XValueString = Graph.XAxis.FormatValue(m_XValue, AxisValueFormat.GenericValue, False)

        ' Now, determine the P values for all of our curves
        ' a. If this curve is the source, the P value is the source P value
        ' b. Otherwise, find P for the given x value from the curve's data source
        For i = 0 To NumCurves - 1
            ' And and AndAlso share precedence and group left to right, so the Index check runs
            ' only after the first two conditions are both true and m_SourceCurve is known to be
            ' non-Nothing.
            If (Not m_SourceIsXValue) And (m_SourceCurve IsNot Nothing) AndAlso m_SourceCurve.Index = i Then
                m_PValues(i) = m_SourceValue
            Else
                ' DirectCast requires every curve in the collection to be a DistributedCurve; any
                ' other type raises an InvalidCastException here.
                If DirectCast(Graph.Curves(i), DistributedCurve).DistributedDataSource Is Nothing Then
                    m_PValues(i) = Double.NaN
                ElseIf Not DirectCast(Graph.Curves(i), DistributedCurve).DistributedDataSource.IsValid Then
                    m_PValues(i) = Double.NaN
                Else
                    m_PValues(i) = DirectCast(Graph.Curves(i), DistributedCurve).DistributedDataSource.XtoP(m_XValue)
                End If
            End If
        Next i

    End Sub
    Dim m_XValue As Double
    Function XValue() As Double
        Return m_XValue
    End Function
    Dim m_XValueString As String
    Protected Friend ReadOnly Property XValueString() As String
        Get
            Return m_XValueString
        End Get
    End Property
    Dim m_PValues() As Double
    ''' <summary>
    ''' Only valid after Calculate has run with the current curve set, since the array is sized to
    ''' the curve count at that time.
    ''' </summary>
    Function PValue(ByVal p_SourceCurve As GraphCurve) As Double
        Return m_PValues(p_SourceCurve.Index)
    End Function
#End Region
    ''' ----------------------------------------------------------------------------------------------------
#Region "Layout regions and layout"
#Region "Regions"
    Private WithEvents m_XTextDisplayRegion As TextLayoutRegion
    Private WithEvents m_GrabberRegion As LayoutRegion
    Private WithEvents m_DelimiterLineRegion As LayoutRegion
#End Region
#Region "Layout"
    Private Sub InitializeLayoutRegions()
        m_XTextDisplayRegion = New TextLayoutRegion(m_DelimiterCollection, TextOrientation.Horizontal, StringAlignment.Center, True)
        m_GrabberRegion = New LayoutRegion
        m_DelimiterLineRegion = New LayoutRegion
    End Sub
    ''' <summary>
    ''' Clears selection, docking and the horizontal layout position, and resets all three regions,
    ''' before a fresh layout pass.
    ''' </summary>
    Friend Sub ResetLayoutState()
        m_IsSelected = False
        m_IsDocked = False
        m_LayoutX = 0
        m_XTextDisplayRegion.ResetLayout()
        m_GrabberRegion.ResetLayout()
        m_DelimiterLineRegion.ResetLayout()
    End Sub

    Private m_IsSelected As Boolean
    Private m_IsDocked As Boolean
    Private m_LayoutX As Integer
    Private m_GrabberSize As Integer
    ''' <summary>
    ''' Values below the axis minimum dock at the left edge of the collection's top rectangle, and
    ''' values above the maximum dock at its right edge. Example: axis 0..100 and x = -5 gives
    ''' TopLayoutRect.X. A NaN x fails both comparisons and takes the in-range branch. While
    ''' dragging, m_LayoutX keeps the position DragDelimiter set, so the grabber follows the mouse.
    ''' </summary>
    Protected Friend Overridable Sub Layout(ByVal g As Graphics, ByVal delimiterBeingDragged As Boolean)
        Dim plotArea As Rectangle = Graph.PlotArea.LayoutRectangle
        Dim textBounds As Rectangle
        Dim xAxis As GraphAxis = Graph.XAxis

        ' Check if we're outside the range - in the dock zone.
        If m_XValue < xAxis.Minimum Then
            m_IsDocked = True
            If Not delimiterBeingDragged Then
                m_LayoutX = m_DelimiterCollection.TopLayoutRect.X
            End If
        ElseIf m_XValue > xAxis.Maximum Then
            m_IsDocked = True
            If Not delimiterBeingDragged Then
                m_LayoutX = m_DelimiterCollection.TopLayoutRect.Right
            End If
        Else
            m_IsDocked = False
            If Not delimiterBeingDragged Then
                m_LayoutX = Graph.XAxis.Transform_DataToLayout(m_XValue)
            End If
        End If

        ' Now, do our text layout here, so we can be sure we stick to the standard.
        m_XTextDisplayRegion.LayoutText(g, m_XValueString, New Point(m_LayoutX, m_DelimiterCollection.TopLayoutRect.Y))
        ' The label is centred on m_LayoutX and then shifted back inside the graph. Example: Left
        ' = -7 offsets the label by +7; Right 5 pixels beyond the graph's right edge shifts it 5
        ' pixels left.
        textBounds = m_XTextDisplayRegion.Bounds
        ' If we stick out left, push back in:
        If textBounds.Left < 0 Then textBounds.Offset(-textBounds.Left, 0)
        ' If we stick out right, push back in:
        If textBounds.Right > Graph.LayoutRect.Right Then textBounds.Offset(Graph.LayoutRect.Right - textBounds.Right, 0)
        m_XTextDisplayRegion.Bounds = textBounds

        ' Handle bounds for instance layout
        Dim w As Integer = CInt(INTERACTION_WIDTH * Graph.DPIScaleFactor)
        m_GrabberSize = CInt(GRABBER_SIZE * Graph.DPIScaleFactor)

        m_XTextDisplayRegion.RegisterForInteractivity(Graph, True, True)
        ' The grabber hit box is centred on m_LayoutX and spans GrabberYPosition plus and minus
        ' the grabber size.
        m_GrabberRegion.Bounds = New Rectangle(m_LayoutX - w, m_DelimiterCollection.GrabberYPosition - m_GrabberSize, 2 * w + 1, 2 * m_GrabberSize + 1)
        m_GrabberRegion.RegisterForInteractivity(Graph, ControlCursor.SizeWE)
        ' The line hit region runs from the grabber down to the plot bottom. When docked, its
        ' height is plot top minus GrabberYPosition, so it stops at the top of the plot instead of
        ' covering the plot.
        m_DelimiterLineRegion.Bounds = _
            New Rectangle(m_LayoutX - w, m_DelimiterCollection.GrabberYPosition, _
            2 * w + 1, CInt(IIf(m_IsDocked, plotArea.Top - m_DelimiterCollection.GrabberYPosition, plotArea.Bottom - m_DelimiterCollection.GrabberYPosition)))
        m_DelimiterLineRegion.RegisterForInteractivity(Graph, ControlCursor.SizeWE)

    End Sub
#End Region
    Friend ReadOnly Property LayoutX() As Integer
        Get
            Return m_LayoutX
        End Get
    End Property
    Friend ReadOnly Property XTextDisplayRegion() As TextLayoutRegion
        Get
            Return m_XTextDisplayRegion
        End Get
    End Property
#End Region
    ''' ----------------------------------------------------------------------------------------------------
#Region "Drawing"
    ''' <summary>
    ''' Nothing is drawn, including grabber and label, when m_LayoutX lies outside the plot area's
    ''' horizontal span. One pixel of slack is allowed on the left.
    ''' </summary>
    Protected Friend Overridable Sub Draw(ByVal g As Graphics)
        If m_LayoutX < Graph.PlotArea.LayoutRectangle.Left - 1 Or m_LayoutX > Graph.PlotArea.LayoutRectangle.Right Then Exit Sub
        Dim FillBrush As Brush = m_DelimiterCollection.CreateFillBrush()
        Dim LinePen As Pen = m_DelimiterCollection.CreateLinePen()

        If Graph.DebugLayout Then m_XTextDisplayRegion.FillBoundsRectangle(g, Color.Blue)
        Dim UpperPoint As New Point(m_LayoutX, m_DelimiterCollection.GrabberYPosition)
        Dim LowerPoint As New Point(m_LayoutX, Graph.PlotArea.LayoutRectangle.Bottom)

        ' A selected delimiter is drawn as a 3-pixel filled bar. An unselected docked delimiter
        ' gets no line, only its grabber and label.
        If m_IsSelected Then
            g.FillRectangle(FillBrush, m_LayoutX - 1, UpperPoint.Y, 3, LowerPoint.Y - UpperPoint.Y)
        Else
            If Not m_IsDocked Then g.DrawLine(LinePen, UpperPoint, LowerPoint)
        End If

        ' The symbol is drawn first with the background brush, which covers whatever lies
        ' underneath, and then again with the fill brush.
        DrawingSupport.DrawSymbol(g, CType(5, PointStyle), m_GrabberSize, UpperPoint, Graph.BackgroundBrush, LinePen, Graph.ForegroundPen, False)
        DrawingSupport.DrawSymbol(g, CType(5, PointStyle), m_GrabberSize, UpperPoint, FillBrush, LinePen, Graph.ForegroundPen, False)
        m_XTextDisplayRegion.DrawText(g)
        ' Brush and pen are created on each call, so they are disposed here.
        FillBrush.Dispose()
        LinePen.Dispose()
    End Sub
    ''' <summary>
    ''' Converts to a fixed x at the last computed x so the delimiter stays in place after its curve
    ''' is removed. If m_XValue was NaN, the stored source value becomes NaN.
    ''' </summary>
    Private Sub m_SourceCurve_CurveBeingRemoved() Handles m_SourceCurve.CurveBeingRemoved
        m_SourceCurve = Nothing
        m_SourceIsXValue = True
        m_SourceValue = m_XValue
        m_DelimiterCollection.Calculate(False)
        Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
    End Sub
    ''' <summary>
    ''' Ending the interaction deselects the delimiter and asks only for a redraw.
    ''' </summary>
    Friend Sub InteractionReleasedEventHandler(ByVal sender As Object, ByVal ea As InteractionBeingReleasedEventArgs) Handles m_GrabberRegion.InteractionBeingReleased, _
        m_DelimiterLineRegion.InteractionBeingReleased
        If m_IsSelected Then
            m_IsSelected = False
            Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
        End If
    End Sub
    ''' <summary>
    ''' A left button press captures the interaction and selects. Release or capture loss frees the
    ''' capture and requests layout, so m_LayoutX is recomputed from data instead of the drag
    ''' position. Moves drag only while selected.
    ''' </summary>
    Friend Sub MouseEventHandler(ByVal sender As Object, ByVal ea As MouseActionEventArgs) Handles m_GrabberRegion.MouseAction, _
        m_DelimiterLineRegion.MouseAction
        Dim ThisLayoutRegion As LayoutRegion = CType(sender, LayoutRegion)
        Dim NeedsLayout As Boolean
        Dim NeedsDraw As Boolean

        Select Case ea.WhichEvent
            Case MouseEventType.Down
                If ea.Button = MouseButtons.Left Then
                    ThisLayoutRegion.CaptureInteraction(Graph)
                    If Not m_IsSelected Then
                        m_IsSelected = True
                        NeedsDraw = True
                    End If
                End If
            Case MouseEventType.Up, MouseEventType.CaptureLoss
                ThisLayoutRegion.ReleaseInteraction(Graph)
                If m_IsSelected Then
                    m_IsSelected = False
                    NeedsDraw = True
                    NeedsLayout = True
                End If
            Case MouseEventType.Move
                If m_IsSelected Then
                    ' Holding Ctrl while dragging uses fine rounding; otherwise coarse rounding is
                    ' used.
                    DragDelimiter(ea.X, If((Control.ModifierKeys And Keys.Control) <> 0, AxisRoundingStyle.Fine, AxisRoundingStyle.Coarse))
                End If
        End Select
        If NeedsLayout Then Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)
        If NeedsDraw Then Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.InteriorDataChange)
    End Sub
    ''' <summary>
    ''' The mouse x is converted to data. Values outside the axis range become minus or plus
    ''' infinity, which docks the delimiter; in-range values are rounded. Example: axis 0..100 and
    ''' data 123 gives +infinity, and m_LayoutX is the mouse x clamped to TopLayoutRect.
    ''' </summary>
    Private Sub DragDelimiter(ByVal dragLayoutX As Integer, ByVal roundingStyle As AxisRoundingStyle)
        Dim g As Graphics
        Dim left As Integer
        Dim right As Integer
        Dim xAxis As NumericAxis = DirectCast(Graph.XAxis, NumericAxis)

        ' a. Set X and P values
        m_SourceIsXValue = True
        m_SourceValue = xAxis.Transform_LayoutToData(dragLayoutX)
        If m_SourceValue < xAxis.Minimum Then
            m_SourceValue = Double.NegativeInfinity
        ElseIf m_SourceValue > xAxis.Maximum Then
            m_SourceValue = Double.PositiveInfinity
        End If
        If Not Double.IsInfinity(m_SourceValue) Then
            m_SourceValue = xAxis.RoundValue(m_SourceValue, roundingStyle, 0)
        End If

        ' b. Set m_LayoutX - when docked, keep it where the grabber is being dragged, within the delimiter area
        If Double.IsInfinity(m_SourceValue) Then
            left = m_DelimiterCollection.TopLayoutRect.X
            right = m_DelimiterCollection.TopLayoutRect.Right
            m_LayoutX = dragLayoutX
            If m_LayoutX < left Then
                m_LayoutX = left
            ElseIf m_LayoutX > right Then
                m_LayoutX = right
            End If
        Else
            ' Transforming the rounded value back makes the line snap to the rounded position
            ' instead of the raw mouse pixel.
            m_LayoutX = xAxis.Transform_DataToLayout(m_SourceValue)
        End If
        m_DelimiterCollection.Calculate(True)

        ' c. Use m_delimiterCollection.LayoutDelimiterPositions also
        g = Graphics.FromImage(Graph.ControlHostBitmap)
        m_DelimiterCollection.LayoutDelimiterPositions(g, True)
        g.Dispose()

        Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.InteriorDataChange)

    End Sub
    ''' <summary>
    ''' Cancelling rejects the edit. With date scaling the text must be a valid date; otherwise it
    ''' must be numeric. An accepted value has the axis scale factor removed and becomes a fixed x
    ''' position, with a recalculation.
    ''' </summary>
    Private Sub m_XTextDisplayRegion_TextChanged(ByVal sender As Object, ByVal ea As TextChangedEventArgs) Handles m_XTextDisplayRegion.TextChanged
        ' Here's where we need to test the new value for validity
        Dim buildNumber As Double
        Dim xAxis As NumericAxis = DirectCast(Graph.XAxis, NumericAxis)

        If xAxis.DateScalingUsed Then
            If Not DateSuppoort.IsGoodDate(ea.NewText) Then Call ea.Cancel() : Exit Sub
            buildNumber = DateSuppoort.DateStringToDouble(ea.NewText)
        Else
            If Not IsNumeric(ea.NewText) Then Call ea.Cancel() : Exit Sub
            buildNumber = CDbl(ea.NewText)
        End If
        SetPositionX(xAxis.RemoveScaleFactor(buildNumber), False)
    End Sub
    ''' <summary>
    ''' The same menu appears for the label, the line and the grabber: the collection's items
    ''' followed by the value-edit command.
    ''' </summary>
    Private Sub ContextMenuDisplayEventHandler(ByVal sender As Object, ByVal ea As DisplayContextMenuEventArgs) Handles m_XTextDisplayRegion.DisplayContextMenu, _
        m_DelimiterLineRegion.DisplayContextMenu, m_GrabberRegion.DisplayContextMenu

        m_DelimiterCollection.AddContextMenuItems(ea.Menu)
        ea.Menu.AddMenuItem(Graph, "EditDelimiterValue", New ContextMenuCommand(AddressOf Command_EditDelimiterValue))
    End Sub
    ''' <summary>
    ''' Starts inline editing of the label; the committed text arrives in
    ''' m_XTextDisplayRegion_TextChanged.
    ''' </summary>
    Private Sub Command_EditDelimiterValue(ByVal sourceMenuItem As ContextMenuItem)
        m_XTextDisplayRegion.EditText(Graph)
    End Sub
#End Region
End Class
