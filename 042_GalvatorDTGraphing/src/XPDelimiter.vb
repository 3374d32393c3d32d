Option Explicit On
Option Strict On

Imports System.Drawing
Imports System.Windows.Forms

''' <summary>Translation object to help display the locations of the delimiter on the X axis in value space, percentile space, and screen space.</summary>
Friend Class XPDelimiter

#Region "Constants"
  ''' <summary>
  ''' Half-width, in unscaled pixels, of the hit zone on each side of the delimiter line; a hit
  ''' region is 2 * width + 1 pixels wide.
  ''' </summary>
  Friend Const INTERACTION_WIDTH As Integer = 2
  ''' <summary>
  ''' Unscaled half-height of the grabber triangle and of its hit region.
  ''' </summary>
  Friend Const GRABBER_SIZE As Integer = 4
#End Region

#Region "Private variables"

  Private m_DelimiterCollection As DistributionDelimiterCollection
  Private m_Index As Integer
  ''' <summary>
  ''' Holds an X value when m_SourceIsXValue is True, otherwise a percentile on m_SourceCurve.
  ''' </summary>
  Private m_SourceValue As Double
  Private m_SourceIsXValue As Boolean

  ''' <summary>
  ''' WithEvents so removing the source curve turns this delimiter into an X-based one before the
  ''' curve goes away.
  ''' </summary>
  Private WithEvents m_SourceCurve As DistributedCurve

  Private m_XValue As Double
  Private m_XValueString As String
  ''' <summary>
  ''' One entry per curve, indexed by curve index; NaN where no percentile can be given.
  ''' </summary>
  Private m_PValues() As Double
  Private m_IsSelected As Boolean
  Private m_IsDocked As Boolean
  ' Layout-specific stuff
  Private m_LayoutX As Integer
  Private m_GrabberSize As Integer

  Private WithEvents m_XTextDisplayRegion As Layout.TextLayoutRegion
  Private WithEvents m_GrabberRegion As Layout.LayoutRegion
  Private WithEvents m_DelimiterLineRegion As Layout.LayoutRegion

#End Region '  Private variables

#Region "Constructor and serialization"

  Friend Sub New(ByVal p_DelimiterCollection As DistributionDelimiterCollection, ByVal p_Index As Integer, ByVal gr As GraphReader)
    m_DelimiterCollection = p_DelimiterCollection
    m_Index = p_Index
    InitializeStandardProperties(gr)
    InitializeLayoutRegions()
  End Sub

  Friend Sub Serialize(ByVal gw As GraphWriter)
    SerializeStandardProperties(gw)
  End Sub

#End Region '  Constructor and serialization

#Region "Basic properties of delimiter"

  ''' <summary>Gets the graph that the delimiter will appear in.</summary>
  Public ReadOnly Property Graph() As Graph
    Get
      Return m_DelimiterCollection.Graph
    End Get
  End Property

  ''' <summary>Gets the DelimiterCollection object to which the delimiter belongs.</summary>
  Public ReadOnly Property DelimiterCollection() As DelimiterCollection
    Get
      Return m_DelimiterCollection
    End Get
  End Property

  ''' <summary>Obtains the index of the delimiter: zero for the left delimiter, 1 for the right delimiter.</summary>
  Public ReadOnly Property Index() As Integer
    Get
      Return m_Index
    End Get
  End Property

#End Region '  Basic properties of delimiter

#Region "Primary positioning"

  ''' <summary>
  ''' Defaults are percentiles 0.05 and 0.95 with no source curve, so Calculate falls back to the
  ''' first curve with a data source.
  ''' </summary>
  Friend Sub RestoreDefaults()
    If m_Index = 0 Then
      SetPositionP(0.05)
    Else
      SetPositionP(0.95)
    End If
  End Sub

  Private Sub InitializeStandardProperties(ByVal gr As GraphReader)
    ' No reader means a new delimiter, which gets the same defaults as RestoreDefaults.
    If gr Is Nothing Then
      If m_Index = 0 Then
        SetPositionP(0.05)
      Else
        SetPositionP(0.95)
      End If
    Else
      If gr IsNot Nothing Then
        m_SourceValue = gr.ReadDouble
        m_SourceIsXValue = gr.ReadBoolean
        m_SourceCurve = Nothing
        ' Translate the index to a curve
        If Not m_SourceIsXValue Then
          ' The curve is stored as a single byte index. If it is past the current curve count,
          ' m_SourceCurve stays Nothing and Calculate picks a fallback curve.
          Dim li_CurveIndex As Integer = CType(gr.ReadByte, Integer)
          If li_CurveIndex < Graph.Curves.Count Then
            m_SourceCurve = CType(Graph.Curves(li_CurveIndex), DistributedCurve)
          End If
        End If
      End If
    End If
  End Sub

  Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
    ' The write order must match InitializeStandardProperties: double, boolean, then a curve
    ' byte only for percentile positions.
    gw.Write(m_SourceValue)
    gw.Write(m_SourceIsXValue)
    If Not m_SourceIsXValue Then
      ' A missing curve or a negative index is saved as curve 0.
      If m_SourceCurve Is Nothing OrElse m_SourceCurve.Index < 0 Then
        gw.Write(CType(0, Byte))
      Else
        gw.Write(CType(m_SourceCurve.Index, Byte))
      End If
    End If
  End Sub

  Public ReadOnly Property SourceValue() As Double
    Get
      Return m_SourceValue
    End Get
  End Property

  Public ReadOnly Property SourceIsXValue() As Boolean
    Get
      Return m_SourceIsXValue
    End Get
  End Property

  Public ReadOnly Property SourceCurve() As DistributedCurve
    Get
      Return m_SourceCurve
    End Get
  End Property

  Public Sub SetPositionX(ByVal xValue As Double, Optional ByVal p_DoNotRecalculate As Boolean = False)

    ' Check for the invalid case of being null
    xValue = Core.FitLib.TranslateFromFitLibDouble(xValue)

    ' Set it up
    m_SourceIsXValue = True
    m_SourceValue = xValue
    m_SourceCurve = Nothing

    ' Skipping recalculation lets a caller set several positions before one Calculate; layout is
    ' marked dirty either way.
    If Not p_DoNotRecalculate Then
      Me.m_DelimiterCollection.Calculate(False)
    End If

    ' Set dirty flag to force recalculation
    Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)

  End Sub

  Public Sub SetPositionP(ByVal pValue As Double, Optional ByVal sourceCurve As DistributedCurve = Nothing, Optional ByVal p_DoNotRecalculate As Boolean = False)

    m_SourceIsXValue = False
    m_SourceValue = pValue
    m_SourceCurve = sourceCurve

    If Not p_DoNotRecalculate Then
      Me.m_DelimiterCollection.Calculate(False)
    End If

    ' Set dirty flag to force recalculation
    Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)

  End Sub

  ''' <summary>
  ''' Rebuilds X and all percentiles from the source. A percentile source gives X through PtoX;
  ''' every other curve then maps that X back through XtoP.
  ''' </summary>
  Friend Sub Calculate()
    ' Initialize everything in terms of value space
    m_XValue = Double.NaN
    Dim lo_CurveCount As Integer = Graph.Curves.Count
    ' With no curves this makes an empty array, and the loops below do nothing.
    ReDim m_PValues(lo_CurveCount - 1)
    Dim li_Index As Integer
    For li_Index = 0 To lo_CurveCount - 1
      m_PValues(li_Index) = Double.NaN
    Next

    ' Check validity of m_SourceCurve
    If m_SourceCurve IsNot Nothing AndAlso Not m_SourceIsXValue AndAlso m_SourceCurve.Index < 0 Then
      m_SourceCurve = Nothing
    End If

    ' Find the best curve to use for p-values
    If m_SourceCurve Is Nothing And Not m_SourceIsXValue Then
      m_SourceCurve = CType(Graph.Curves.FirstCurveWithDataSource, DistributedCurve)
    End If

    ' Calculate the X value (in value space, not P-value space).
    ' The X value is used only for detecting whether this delimiter falls outside the current valid
    ' range of display of the X axis and must not have its position interpolated.
    If m_SourceIsXValue Then
      m_XValue = m_SourceValue
    ElseIf m_SourceCurve IsNot Nothing _
        AndAlso m_SourceCurve.DistributedDataSource IsNot Nothing _
        AndAlso m_SourceCurve.DistributedDataSource.IsValid Then
      m_XValue = m_SourceCurve.DistributedDataSource.PtoX(m_SourceValue)
    End If

    ' Clear the string display
    m_XValueString = Nothing

    ' Calculate the P value (in percentile space) for each curve
    For li_Index = 0 To lo_CurveCount - 1
      ' The source curve keeps the exact percentile that was set instead of a round trip through
      ' PtoX and XtoP.
      If Not m_SourceIsXValue And m_SourceCurve IsNot Nothing AndAlso m_SourceCurve.Index = li_Index Then
        ' This is the source curve for percentile values: indicate this by setting
        ' the percentile to the source value.
        m_PValues(li_Index) = m_SourceValue
      ElseIf CType(Graph.Curves(li_Index), DistributedCurve).DistributedDataSource Is Nothing Then
        ' If there is no data source, indicate this by filling in NaN
        m_PValues(li_Index) = Double.NaN
      ElseIf Not CType(Graph.Curves(li_Index), DistributedCurve).DistributedDataSource.IsValid Then
        ' The data source of this curve is not valid. NaN here makes
        ' it clear that this curve should not be drawn and any display of a value
        ' should be suppressed
        m_PValues(li_Index) = Double.NaN
      Else
        m_PValues(li_Index) = CType(Graph.Curves(li_Index), DistributedCurve).DistributedDataSource.XtoP(m_XValue)
      End If
    Next

  End Sub

  Public Function XValue() As Double
    Return m_XValue
  End Function

  Protected Friend ReadOnly Property XValueString() As String
    Get
      ' Calculate clears the cache, so the text is formatted again on first use after each
      ' recalculation.
      If m_XValueString Is Nothing Then
        m_XValueString = Graph.XAxis.FormatValue(m_XValue, AxisValueFormat.GenericValue, False)
      End If
      Return m_XValueString
    End Get
  End Property

  Public Function PValue(ByVal p_SourceCurve As GraphCurve) As Double
    ' m_PValues is sized at the last Calculate, so a curve added since then reads as NaN.
    If m_PValues Is Nothing OrElse p_SourceCurve.Index >= m_PValues.Length Then
      Return Double.NaN
    Else
      Return m_PValues(p_SourceCurve.Index)
    End If
  End Function

#End Region 'Primary positioning

#Region "Layout region support"

  Private Sub InitializeLayoutRegions()
    m_XTextDisplayRegion = New Layout.TextLayoutRegion(m_DelimiterCollection, Global.Galvator.DT.Graphing.Layout.TextOrientation.Horizontal, StringAlignment.Center, True)
    m_GrabberRegion = New Layout.LayoutRegion
    m_DelimiterLineRegion = New Layout.LayoutRegion
  End Sub

  Friend Sub ResetLayoutState()
    m_IsSelected = False
    m_IsDocked = False
    m_LayoutX = 0
    m_XTextDisplayRegion.ResetLayout()

    m_GrabberRegion.ResetLayout()
    m_DelimiterLineRegion.ResetLayout()
  End Sub

#End Region '  Layout region support

#Region "Layout"

  ''' <summary>
  ''' While dragging, m_LayoutX is left as DragDelimiter set it; only the docked flag and the
  ''' dependent regions are refreshed.
  ''' </summary>
  Protected Friend Overridable Sub Layout(ByVal g As Graphics, ByVal delimiterBeingDragged As Boolean)

    Dim lr_PlotAreaRect As Rectangle = Graph.PlotArea.LayoutRectangle

    ' Recalculation of delimiter position is not done in case the delimiter is being explicitly
    ' dragged by the mouse -- if that is the case, then Me.DragDelimiter() is responsible
    ' for the movement of the delimiter.

    Dim lr_XAxis As GraphAxis = Graph.XAxis
    ' Values off the axis dock at the matching edge of TopLayoutRect. A NaN X fails both
    ' comparisons and takes the last branch.
    If m_XValue < lr_XAxis.Minimum Then
      m_IsDocked = True
      If Not delimiterBeingDragged Then
        m_LayoutX = m_DelimiterCollection.TopLayoutRect.X
      End If
    ElseIf m_XValue > lr_XAxis.Maximum Then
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

    lr_XAxis = Nothing  ' Get rid of temporary reference to this object

    ' Set up the position of the header text
    m_XTextDisplayRegion.LayoutText(g, XValueString, New Point(m_LayoutX, m_DelimiterCollection.TopLayoutRect.Y))

    ' Moderately arbitrary heuristic to stop the drawing of the text from running off the side of the
    ' plot. Note that if the drawing region is so small that any text is likely to display at
    ' least partially off the side of the plot, then something will be chopped off; the goal here
    ' is simply to ensure that if there indeed is space available with the chart 
    ' so that the text can be fully displayed, then we will marshall the text into its
    ' screen space no matter how close the string comes to displaying off the right or left.
    Dim lr_XTextDisplayRect As Rectangle = m_XTextDisplayRegion.Bounds
    ' Left is fixed first and right last, so text wider than the graph keeps its right edge and
    ' loses its left.
    If lr_XTextDisplayRect.Left < 0 Then
      lr_XTextDisplayRect.Offset(-lr_XTextDisplayRect.Left, 0)
    End If
    If lr_XTextDisplayRect.Right > Graph.LayoutRect.Right Then
      lr_XTextDisplayRect.Offset(Graph.LayoutRect.Right - lr_XTextDisplayRect.Right, 0)
    End If
    m_XTextDisplayRegion.Bounds = lr_XTextDisplayRect

    ' Determine basic sizes and positions
    Dim lr_SlopSize As Integer = CType(INTERACTION_WIDTH * Graph.FontScaling, Integer)
    m_GrabberSize = CType(GRABBER_SIZE * Graph.FontScaling, Integer)

    ' Set up interaction regions
    m_XTextDisplayRegion.RegisterForInteractivity(Graph, True, True)
    ' Centred on m_LayoutX and on GrabberYPosition; the +1 covers the centre pixel.
    m_GrabberRegion.Bounds = New Rectangle(m_LayoutX - lr_SlopSize, _
                                           m_DelimiterCollection.GrabberYPosition - m_GrabberSize, _
                                           2 * lr_SlopSize + 1, _
                                           2 * m_GrabberSize + 1)
    m_GrabberRegion.RegisterForInteractivity(Graph, ControlCursor.SizeWE)


    m_DelimiterLineRegion.Bounds = New Rectangle(m_LayoutX - lr_SlopSize, _
                                                 m_DelimiterCollection.GrabberYPosition, _
                                                 2 * lr_SlopSize + 1, _
                                                 CType(IIf(m_IsDocked, lr_PlotAreaRect.Top - m_DelimiterCollection.GrabberYPosition, lr_PlotAreaRect.Bottom - m_DelimiterCollection.GrabberYPosition), Integer))
    m_DelimiterLineRegion.RegisterForInteractivity(Graph, ControlCursor.SizeWE)

  End Sub

  Friend ReadOnly Property LayoutX() As Integer
    Get
      Return m_LayoutX
    End Get
  End Property

  ''' <summary>Gets the layout region that handles the display text for the X value.</summary>
  Friend ReadOnly Property XTextDisplayRegion() As Layout.TextLayoutRegion
    Get
      Return m_XTextDisplayRegion
    End Get
  End Property

#End Region 'Layout

#Region "Drawing"

  ''' <summary> Standard drawing routine for draw combined plot and PP bars.</summary>
  Protected Friend Overridable Sub Draw(ByVal g As Graphics)

    ' Check basic drawing conditions
    If m_LayoutX < Graph.PlotArea.LayoutRectangle.Left - 1 Or m_LayoutX > Graph.PlotArea.LayoutRectangle.Right Then
      Exit Sub
    End If

    ' Debug code that indicates the layout regions
    If Graph.DebugLayout Then
      m_XTextDisplayRegion.FillBoundsRectangle(g, Color.Blue)
    End If

    ' Layout some preliminaries
    Using lo_FillBrush As Brush = m_DelimiterCollection.CreateFillBrush, _
          lo_Pen As Pen = m_DelimiterCollection.CreateLinePen

      Dim lr_TopPoint As New Point(m_LayoutX, m_DelimiterCollection.GrabberYPosition)
      Dim lr_BottomPoint As New Point(m_LayoutX, Graph.PlotArea.LayoutRectangle.Bottom)

      If m_IsSelected Then
        ' A selected delimiter shows as a 3-pixel bar, even when docked.
        g.FillRectangle(lo_FillBrush, m_LayoutX - 1, lr_TopPoint.Y, 3, lr_BottomPoint.Y - lr_TopPoint.Y)
      ElseIf Not m_IsDocked Then
        g.DrawLine(lo_Pen, lr_TopPoint, lr_BottomPoint)
      End If

      ' Draw the grabber
      DrawingSupport.DrawSymbol(g, PointStyle.TriangleUp, m_GrabberSize, lr_TopPoint, _
                                Graph.BackgroundBrush, lo_Pen, Graph.ForegroundPen, False)
      DrawingSupport.DrawSymbol(g, PointStyle.TriangleUp, m_GrabberSize, lr_TopPoint, _
                                lo_FillBrush, lo_Pen, Graph.ForegroundPen, False)

      ' Draw the header text and lines
      m_XTextDisplayRegion.DrawText(g)

    End Using

  End Sub

#End Region '  Drawing

#Region "Mouse interaction"

  Private Sub m_SourceCurve_CurveBeingRemoved() Handles m_SourceCurve.CurveBeingRemoved
    ' The delimiter keeps its last X position. Becoming X-based before Calculate stops Calculate
    ' from picking a new fallback curve.
    m_SourceCurve = Nothing
    m_SourceIsXValue = True
    m_SourceValue = m_XValue
    Me.m_DelimiterCollection.Calculate(False)

    ' Set dirty flag to force recalculation
    Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
  End Sub

  Friend Sub InteractionReleasedEventHandler(ByVal sender As Object, ByVal ea As Layout.InteractionBeingReleasedEventArgs) Handles m_GrabberRegion.InteractionBeingReleased, m_DelimiterLineRegion.InteractionBeingReleased
    If m_IsSelected Then
      m_IsSelected = False
      Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
    End If
  End Sub

  Friend Sub MouseEventHandler(ByVal sender As Object, ByVal ea As Layout.MouseActionEventArgs) Handles m_GrabberRegion.MouseAction, m_DelimiterLineRegion.MouseAction
    Dim r_Region As Layout.LayoutRegion = CType(sender, Layout.LayoutRegion)
    Dim lb_Redraw As Boolean
    Dim lb_Calculate As Boolean

    Select Case ea.WhichEvent

      Case MouseEventType.Down
        If ea.Button = MouseButtons.Left Then
          ' Capturing keeps move and up events coming here while the mouse leaves the region.
          r_Region.CaptureInteraction(Graph)
          If Not m_IsSelected Then
            m_IsSelected = True
            lb_Redraw = True
          End If
        End If

      ' Losing capture ends a drag like a button release; the full layout that DragDelimiter
      ' skipped is requested here.
      Case MouseEventType.Up, MouseEventType.CaptureLoss
        r_Region.ReleaseInteraction(Graph)
        If m_IsSelected Then
          m_IsSelected = False
          lb_Redraw = True
          lb_Calculate = True
        End If

      Case MouseEventType.Move
        ' Do the actual moving of the delimiter -- use modifier key to decide whether
        ' coarse or fine mode should be used.
        If m_IsSelected Then
          Dim lo_RoundingStyle As AxisRoundingStyle
          ' Holding Ctrl while dragging gives fine rounding; otherwise rounding is coarse.
          If (Control.ModifierKeys And Keys.Control) <> 0 Then
            lo_RoundingStyle = AxisRoundingStyle.Fine
          Else
            lo_RoundingStyle = AxisRoundingStyle.Coarse
          End If
          DragDelimiter(ea.X, lo_RoundingStyle)
        End If

    End Select

    If lb_Calculate Then
      Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.InteriorDataChange)
    End If
    If lb_Redraw Then
      Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.InteriorDataChange)
    End If

  End Sub

  ''' <summary>
  ''' Any drag makes the delimiter X-based, so it stops following a curve's percentile.
  ''' </summary>
  Private Sub DragDelimiter(ByVal dragLayoutX As Integer, ByVal roundingStyle As AxisRoundingStyle)

    ' Convert the layoutX back into value space
    Dim lr_XAxis As NumericAxis = CType(Graph.XAxis, NumericAxis)
    m_SourceIsXValue = True
    m_SourceValue = lr_XAxis.Transform_LayoutToData(dragLayoutX)

    ' Round the value using the intelligent value rounding code.
    ' Following the lead of previous versions, if the delimiter is out of
    ' range, then mark it as infinite.
    If m_SourceValue < lr_XAxis.Minimum Then
      m_SourceValue = Double.NegativeInfinity
    ElseIf m_SourceValue > lr_XAxis.Maximum Then
      m_SourceValue = Double.PositiveInfinity
    End If
    If Not Double.IsInfinity(m_SourceValue) Then
      m_SourceValue = lr_XAxis.RoundValue(m_SourceValue, roundingStyle, 0)
    End If

    ' Note the X value will be suppressed from display
    If Double.IsInfinity(m_SourceValue) Then
      ' Out of range. Go to the same coordinate as on the axis but still dynamically
      ' track the mouse
      Dim li_MinX As Integer = m_DelimiterCollection.TopLayoutRect.X
      Dim li_MaxX As Integer = m_DelimiterCollection.TopLayoutRect.Right
      ' While off range the marker still follows the mouse, clamped to TopLayoutRect.
      m_LayoutX = dragLayoutX
      If m_LayoutX < li_MinX Then
        m_LayoutX = li_MinX
      ElseIf m_LayoutX > li_MaxX Then
        m_LayoutX = li_MaxX
      End If
    Else
      ' In range: put things off on the axis itself
      m_LayoutX = lr_XAxis.Transform_DataToLayout(m_SourceValue)
    End If

    ' Recalculate the percentile based on the new X position
    Me.m_DelimiterCollection.Calculate(True)

    ' In the special case of when the delimiters are being dragged, recalculate the 
    ' layout immediately to avoid noticeable flicker.
    ' Leave the layout and drawing as dirty anyway to support potentially inaccurate resize
    Using lo_Graphics As Graphics = Graphics.FromImage(Graph.ControlHostBitmap)
      Me.m_DelimiterCollection.LayoutDelimiterPositions(lo_Graphics, True)
    End Using

    ' Redraw needed
    Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.InteriorDataChange)

  End Sub

  Private Sub m_XTextDisplayRegion_TextChanged(ByVal sender As Object, ByVal ea As Layout.TextChangedEventArgs) Handles m_XTextDisplayRegion.TextChanged
    ' Make some temporary references and look up the useful classes
    Dim lr_XAxis As NumericAxis = CType(Graph.XAxis, NumericAxis)

    Dim ld_Value As Double
    ' With date scaling the typed text must be a date; a cancelled edit leaves the position
    ' unchanged.
    If lr_XAxis.DateScalingUsed Then
      ' First situation: date scaling used. In this situation, the incoming text better look like a date
      If Not DateSuppoort.IsGoodDate(ea.NewText) Then
        ea.Cancel()
        Exit Sub
      End If
      ld_Value = DateSuppoort.DateStringToDouble(ea.NewText)
    ElseIf Not IsNumeric(ea.NewText) Then
      ea.Cancel()
      Exit Sub
    Else
      ' All other cases
      ld_Value = CType(ea.NewText, Double)
    End If

    ' Rearrange the title as needed and mark as changed
    SetPositionX(lr_XAxis.RemoveScaleFactor(ld_Value))

  End Sub

  Private Sub ContextMenuDisplayEventHandler(ByVal sender As Object, ByVal ea As Layout.DisplayContextMenuEventArgs) Handles m_DelimiterLineRegion.DisplayContextMenu, m_GrabberRegion.DisplayContextMenu, m_XTextDisplayRegion.DisplayContextMenu
    m_DelimiterCollection.AddContextMenuItems(ea.Menu)

    ' The collection's own menu items come before the edit item.
    ea.Menu.AddMenuItem(Graph, _
                        "EditDelimiterValue", _
                        AddressOf Command_EditDelimiterValue)

  End Sub

  Private Sub Command_EditDelimiterValue(ByVal sourceMenuItem As ContextMenuItem)

    m_XTextDisplayRegion.EditText(Graph)

  End Sub

#End Region '  Mouse interaction

End Class

#Region "PercentileBar/PercentileBarItem"

''' <summary>Represents a single row in the PercentileBar.</summary>
Friend NotInheritable Class PercentileBar

  ' Constants
  Private Const SEPARATOR_WIDTH As Integer = 3

  ' Basic member variables
  Private m_DelimiterCollection As DistributionDelimiterCollection
  Private m_Count As Integer
  Private m_Items() As PercentileBarItem

  ' Layout specification
  Private m_ActuallyVisible As Boolean = False

  Private WithEvents m_LayoutRegion As Layout.LayoutRegion

#Region "Creation and serialization"

  ''' <summary>Constructor.</summary>
  ''' <param name="p_DelimiterCollection">DelimiterCollection to which this object belongs.</param>
  Public Sub New(ByVal p_DelimiterCollection As DistributionDelimiterCollection)

    m_DelimiterCollection = p_DelimiterCollection
    m_LayoutRegion = New Layout.LayoutRegion

  End Sub

#End Region '  Creation and serialization

#Region "Basic properties"

  ''' <summary>Obtains the graph that holds the PercentileBar.</summary>
  Public ReadOnly Property Graph() As Graph
    Get
      Return m_DelimiterCollection.Graph
    End Get
  End Property

  ''' <summary>Obtains the DelimiterCollection that holds the PercentileBar.</summary>
  Public ReadOnly Property DelimiterCollection() As DistributionDelimiterCollection
    Get
      Return m_DelimiterCollection
    End Get
  End Property

  ''' <summary>Obtains the number of percentile items enclosed in the bar.</summary>
  Public ReadOnly Property Count() As Integer
    Get
      Return m_Count
    End Get
  End Property

  ''' <summary>Obtains the total rectangle occupied by all the percentile items.</summary>
  Public ReadOnly Property LayoutRect() As Rectangle
    Get
      Return m_LayoutRegion.Bounds
    End Get
  End Property

#End Region '  Basic properties

#Region "Calculate"

  ''' <summary>
  ''' The item array is rebuilt only when no drag is in progress. During a drag the existing items
  ''' just recalculate, so a curve added or removed mid-drag is not picked up until the drag ends.
  ''' </summary>
  Friend Sub Calculate(ByVal delimiterBeingDragged As Boolean)

    Dim lr_DataSource As DistributedCurve
    Dim li_Count As Integer

    If Not delimiterBeingDragged Then
      ' Create the array
      m_Count = Math.Min(Graph.Curves.CountWithDataSource, CType(m_DelimiterCollection.NumDelimitedCurves, Integer))
      If m_Count > 0 Then
        ReDim m_Items(m_Count - 1)
      Else
        ' m_Items is Nothing when m_Count is 0; every loop is bounded by m_Count, so none of
        ' them reads it.
        m_Items = Nothing
      End If

      ' Recreate the array
      For Each enumeratedObject As Object In Graph.Curves
        lr_DataSource = CType(enumeratedObject, DistributedCurve)
        If lr_DataSource.DataSource IsNot Nothing AndAlso lr_DataSource.DataSource.IsValid _
            And li_Count < m_Count Then
          m_Items(li_Count) = New PercentileBarItem(Me, lr_DataSource)
          li_Count += 1
        End If
      Next
      ' The array is shrunk to the slots actually filled.
      m_Count = li_Count

      ' Necessary for creating a matrix having a well-defined type
      If m_Count > 0 Then
        ReDim Preserve m_Items(m_Count - 1)
      Else
        m_Items = Nothing
      End If
    End If

    ' In all cases
    For li_Count = 0 To m_Count - 1
      m_Items(li_Count).Calculate()
    Next

  End Sub

  ''' <summary>
  ''' Hides the bar until the next successful Layout.
  ''' </summary>
  Friend Sub ResetLayout()
    m_ActuallyVisible = False
    m_LayoutRegion.ResetLayout()

    If m_Items IsNot Nothing Then
      For Each l_Item As PercentileBarItem In m_Items
        l_Item.ResetLayout()
      Next
    End If
  End Sub

#End Region '  Calculate

#Region "Handle layout"

  ''' <summary>Determines the thickness that will be required by this object in the given drawing context.</summary>
  ''' <param name="g">Graphics object to use for computations.</param>
  ''' <param name="includeSeparator">Add any thickness needed to separate the object from its siblings.</param>
  ''' <returns>The thickness required, in whatever direction this object is being measured.</returns>
  Friend Function Layout_DetermineRequiredThickness(ByVal g As Graphics, _
                                                    ByVal includeSeparator As Boolean) As Integer

    ' Compute the thickness needed
    Dim li_Thickness As Integer = m_Count * DrawingSupport.FontHeight(m_DelimiterCollection.Font, g, True)
    If includeSeparator And m_Count > 0 Then
      li_Thickness += CType(Graph.FontScaling * SEPARATOR_WIDTH, Integer)
    End If

    Return li_Thickness

  End Function

  ''' <summary>Layout subroutine. Called repeatedly for each item it manages.</summary>
  ''' <param name="g">Graphics object to use for calculations.</param>
  ''' <param name="sourceRect">Rectangle to use as both the source of size details and to return the remaining area to carve out.</param>
  ''' <remarks>When PercentileBar removes the last item, it is removed from layout, hence the need to recalulate everything
  ''' from the top every time.</remarks>
  Friend Sub Layout(ByVal g As Graphics, _
                    ByRef sourceRect As Rectangle)

    Dim lr_Remainder As Rectangle
    ' The separator strip comes off the bottom first. If there are no items or no room, the bar
    ' stays hidden.
    If m_Count = 0 OrElse Not RectangleSupport.PullOffRectangle(sourceRect, RectangleSupport.RectangleSide.Bottom, CInt(Graph.FontScaling * SEPARATOR_WIDTH), lr_Remainder) Then
      Exit Sub
    End If

    ' Carve off a piece of the source rectangle.
    m_LayoutRegion.LayoutFromSource(sourceRect, Layout_DetermineRequiredThickness(g, False), RectangleSupport.RectangleSide.Bottom)

    ' Remainder: distribute the remaining vertical space equally to all PercentileBarItems
    m_ActuallyVisible = True
    Dim li_Count As Integer
    Dim lr_Source As Rectangle = m_LayoutRegion.Bounds
    For li_Count = 0 To m_Count - 1
      m_Items(li_Count).Layout(g, lr_Source)
    Next

    ' Delimiter positioning
    Call Layout_DelimiterPositioning(g, False)

  End Sub

  Friend Sub Layout_DelimiterPositioning(ByVal g As Graphics, _
                                         ByVal delimiterBeingDragged As Boolean)

    ' Assume that not visible means hiding the twidding we do for delimiter positioning
    If Not m_ActuallyVisible Then
      Exit Sub
    End If

    ' Get the position of the delimiter
    Dim li_LeftDelimX As Integer = m_DelimiterCollection.LeftDelimiter.LayoutX
    Dim li_RightDelimX As Integer = m_DelimiterCollection.RightDelimiter.LayoutX

    ' Get the source rectangle
    Dim li_Count As Integer
    Dim lr_Source As Rectangle = m_LayoutRegion.Bounds

    ' Restrict the delimiters to source rectangle
    If li_LeftDelimX < lr_Source.Left Then
      li_LeftDelimX = lr_Source.Left
    End If
    If li_LeftDelimX > lr_Source.Right - 1 Then
      li_LeftDelimX = lr_Source.Right
    End If
    If li_RightDelimX < lr_Source.Left Then
      li_RightDelimX = lr_Source.Left
    End If
    If li_RightDelimX > lr_Source.Right Then
      li_RightDelimX = lr_Source.Right
    End If

    ' Send the delimiter down the chain of events
    For li_Count = 0 To m_Count - 1
      m_Items(li_Count).Layout_DelimiterPositioning(g, delimiterBeingDragged, li_LeftDelimX, li_RightDelimX)
    Next

  End Sub

#End Region '  Handle layout

#Region "Draw"

  Friend Sub Draw(ByVal g As Graphics)

    ' Nothing is drawn unless the last Layout found room.
    If m_ActuallyVisible Then

      ' Draw the rectangle border
      g.DrawRectangle(Graph.ForegroundPen, m_LayoutRegion.Bounds)

      ' Draw all the enclosed regions
      Dim li_Index As Integer
      For li_Index = 0 To m_Count - 1
        m_Items(li_Index).Draw(g)
      Next

    End If

  End Sub

#End Region '  Draw

End Class

#End Region '  PercentileBar/PercentileBarItem
