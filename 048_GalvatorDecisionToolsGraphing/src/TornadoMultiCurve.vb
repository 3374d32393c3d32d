Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing.Layout
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging


''' <summary>
''' A tornado-style graph that shows multiple bars each with a low and high value
''' </summary>
Public Class TornadoMultiCurve
  Inherits GraphCurve

  ''' <summary>
  ''' Nothing here after ChangeDataSource(Nothing); Precalculate and Calculate then return Nothing
  ''' instead of producing bars.
  ''' </summary>
  Private m_DataSource As TornadoDataSource

  ''' <summary>
  ''' NaN means no baseline: Calculate adds no baseline drawing, and the marker definition skips
  ''' this curve.
  ''' </summary>
  Private m_BaselineValue As Double

  Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal p_DataSource As TornadoDataSource, ByVal gr As GraphReader)
    MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, CurveClassification.NotSpecified, gr)
    m_DataSource = p_DataSource
    m_BaselineValue = Double.NaN
  End Sub

  Public Overrides ReadOnly Property CurveType() As CurveType
    Get
      Return Galvator.DecisionTools.Graphing.CurveType.TornadoMultiCurve
    End Get
  End Property

  Friend ReadOnly Property TornadoMultiGraph() As TornadoMultiGraph
    Get
      Return DirectCast(Graph, TornadoMultiGraph)
    End Get
  End Property

  Friend ReadOnly Property TornadoDataSource() As TornadoDataSource
    Get
      Return m_DataSource
    End Get
  End Property

  Public Overrides ReadOnly Property DataSource() As DataSource
    Get
      Return m_DataSource
    End Get
  End Property

  Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = "")
    Dim newDataSource As TornadoDataSource

    ' Nothing is accepted and clears the source. Any other non-tornado source throws before
    ' m_DataSource is touched, so the old source stays in place.
    If Not (p_DataSource Is Nothing) Then
      newDataSource = TryCast(p_DataSource, TornadoDataSource)

      If newDataSource Is Nothing Then Throw New ArgumentException("DataSource")
    Else
      newDataSource = Nothing
    End If

    m_DataSource = newDataSource

    ' An empty description leaves the current one unchanged.
    If p_NewDescription <> "" Then Description = p_NewDescription

    ' The data source probably has nothing to do with the legend, infopanel, or formatting
    Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
  End Sub

  Public Property BaselineValue() As Double
    Get
      Return m_BaselineValue
    End Get
    Set(ByVal value As Double)
      ' NaN never compares equal, so assigning NaN always marks the graph dirty, even when the
      ' value is already NaN.
      If value <> m_BaselineValue Then
        m_BaselineValue = value
        Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
      End If
    End Set
  End Property

  Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean
    ' We support only bars
    Return whichStyle = DrawingStyle.Bars
  End Function

  Friend Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef p_ContextItem As Object, ByRef p_AdditionalContext As Object) As HitTestType
    If Drawings.Count <= 0 Then
      Return HitTestType.None
    End If

    ' The tornado drawing is always the last drawing; a baseline drawing, if any, comes before it.
    If Drawings(Drawings.Count - 1).HitTest(x, y, p_AdditionalContext) = HitTestType.None Then
      Return HitTestType.None
    End If

    ' The curve is the context item. Whatever the tornado drawing's HitTest placed in p_AdditionalContext
    ' is passed back unchanged.
    p_ContextItem = Me
    Return HitTestType.TornadoBar
  End Function

  Friend Overrides Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest
    Dim tdds As TornadoDataSource
    Dim rangeBottom As Integer
    Dim rangeTop As Integer

    tdds = TornadoDataSource

    If tdds Is Nothing Then
      Return Nothing
    End If

    ' The request is padded by one position on each side of this curve's bars, so the outer bars
    ' do not sit on the axis edge. For example, positions 2..5 request 1..6.
    With TornadoMultiGraph.BarPositionRange(Index)
      rangeBottom = .Item1 - 1
      rangeTop = .Item2 + 1
    End With

    Return New AxisRequest(rangeBottom, rangeTop, False, False)
  End Function

  Friend Overrides Function Calculate(ByVal p_DomainMin As Double, _
                                      ByVal p_DomainMax As Double, _
                                      ByVal p_DomainLogScale As Boolean, _
                                      ByVal p_RangeLogScale As Boolean) _
                                      As AxisRequest
    Dim multiGraph As TornadoMultiGraph
    Dim tdds As TornadoDataSource
    Dim tornadoBars() As TornadoBar
    Dim currentBarPosition As Integer
    Dim labelValue As Double
    Dim barPosition As Double
    Dim baseCaseValue As Double
    Dim i As Integer
    Dim tbd As TornadoBarDefinition

    multiGraph = DirectCast(Graph, TornadoMultiGraph)
    tdds = TornadoDataSource

    If tdds Is Nothing Then
      Return Nothing
    End If

    ' We'll always have at most as many bars as are defined
    ReDim tornadoBars(0 To tdds.NumBars - 1)

    ' But we may have fewer because we skip bars that have no position
    currentBarPosition = 0

    With tdds

      ' The loop runs over every definition, but only bars with a position are stored. Indexes
      ' in tornadoBars therefore do not match definition indexes once any bar is skipped.
      For i = 0 To tdds.NumBars - 1
        tbd = .BarDefinition(i)

        ' NaN means this curve does not show bar i.
        barPosition = TornadoMultiGraph.BarPosition(Index, i)

        If Not Double.IsNaN(barPosition) Then
          ' Get a tornado bar and add it to the set

          ' Get the label value and the tornado bar
          If tdds.OneSidedTornado Then
            ' In a one-sided tornado, either of the limits will be zero
            If tbd.LowerLimit = 0 Then
              ' With a 0 lower limit, we show a bar from 0 to the upper-limit value
              tornadoBars(currentBarPosition) = _
                New TornadoBar(tbd.Name, _
                                 barPosition, _
                                 0, _
                                 tbd.UpperLimit, _
                                 "", _
                                 tbd.UpperBarLabel(Graph, tdds.ValuesAreCoefficients), _
                                 tbd.ShadingStyle)
            Else
              ' The upper-limit is zero; we must use a negative range
              tornadoBars(currentBarPosition) = _
                New TornadoBar(tbd.Name, _
                                 barPosition, _
                                 tbd.LowerLimit, _
                                 0, _
                                 tbd.LowerBarLabel(Graph, tdds.ValuesAreCoefficients), _
                                 "", _
                                 tbd.ShadingStyle)
            End If
          Else
            ' Two-sided tornado: the bar spans from the lower to the upper limit
            tornadoBars(currentBarPosition) = _
              New TornadoBar(tbd.Name, _
                               barPosition, _
                               tbd.LowerLimit, _
                               tbd.UpperLimit, _
                               tbd.LowerBarLabel(Graph, tdds.ValuesAreCoefficients), _
                               tbd.UpperBarLabel(Graph, tdds.ValuesAreCoefficients), _
                               tbd.ShadingStyle)
          End If

          currentBarPosition += 1
        End If
      Next
    End With

    ' If no bar has a position, this leaves an empty array (0 To -1), and the drawing then has
    ' no bars.
    ReDim Preserve tornadoBars(0 To currentBarPosition - 1)

    ' Record the baseline value in the case of a one-sided tornado
    labelValue = m_BaselineValue

    If tdds.OneSidedTornado Then
      ' In a one-sided tornado, the "base case" is always zero (this means we show a bar sticking up or down from zero)
      labelValue = 0
    End If

    ' The baseline drawing is added first, so when a baseline exists it comes before the tornado
    ' drawing in Drawings.
    If Not Double.IsNaN(m_BaselineValue) Then
      ' Create a Tornado Baseline Drawing if we have a valid value
      Drawings.Add(New TornadoBaselineDrawing(m_BaselineValue))
    End If

    ' Determine the base case value from the first curve of the graph
    baseCaseValue = DirectCast(multiGraph.Curves(0), TornadoMultiCurve).BaselineValue

    ' Main gruntwork - add the tornado drawing to the Drawings collection
    Drawings.Add(New TornadoDrawing(multiGraph, tornadoBars, CDbl(IIf(tdds.OneSidedTornado, 0, baseCaseValue))))

    ' Because this is a horizontal graph, we determine the request based on the range
    With Drawings.DataBounds
      ' The x extent of all drawings, including the baseline, becomes the domain request.
      Return New AxisRequest(.Left, .Right, True, True)
    End With
  End Function
End Class
