''' <summary>
''' The single curve of a TornadoGraph; draws one horizontal bar for each non-suppressed bar definition.
''' </summary>
Public Class TornadoCurve
    Inherits TornadoBaseCurve

    ''' <summary>
    ''' Creates a new tornado curve.
    ''' </summary>
    ''' <param name="p_CurveCollection">The collection that owns the curve.</param>
    ''' <param name="p_AutomaticFormattingIndex">Index used for automatic formatting.</param>
    ''' <param name="gr">Deserialization reader, or Nothing for defaults.</param>
    Friend Sub New(p_CurveCollection As CurveCollection, p_AutomaticFormattingIndex As Byte, gr As GraphReader)
        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, CurveClassification.NotSpecified, gr)
        ' NaN means no baseline drawing is added until a value is set.
        m_BaselineValue = Double.NaN
    End Sub

    Private m_BaselineValue As Double
    ''' <summary>
    ''' Precalculate sets this and Calculate sizes its bar array from it, so Calculate must run
    ''' after Precalculate.
    ''' </summary>
    Private m_ActualNumBars As Integer

    ''' <summary>
    ''' Returns TornadoCurve.
    ''' </summary>
    Public Overrides ReadOnly Property CurveType() As Graphing.CurveType
        Get
            Return Graphing.CurveType.TornadoCurve
        End Get
    End Property

    ''' <summary>
    ''' Gets the owning graph as a TornadoGraph.
    ''' </summary>
    Friend ReadOnly Property TornadoGraph() As TornadoGraph
        Get
            Return CType(Me.Graph, TornadoGraph)
        End Get
    End Property

    ''' <summary>
    ''' Gets the graph's global data source as a TornadoDataSource.
    ''' </summary>
    Friend ReadOnly Property TornadoDataSource() As TornadoDataSource
        Get
            ' This cast holds when the owner is a TornadoGraph, because its GlobalDataSource
            ' setter accepts only TornadoDataSource.
            Return CType(Me.Graph.GlobalDataSource, TornadoDataSource)
        End Get
    End Property

    ''' <summary>
    ''' Gets the data source of the curve, which is always the graph's global data source.
    ''' </summary>
    Public Overrides ReadOnly Property DataSource() As DataSource
        Get
            Return Me.Graph.GlobalDataSource
        End Get
    End Property

    ''' <summary>
    ''' Not supported; change the graph's global data source instead.
    ''' </summary>
    Public Overrides Sub ChangeDataSource(p_DataSource As DataSource, Optional p_NewDescription As String = Nothing)
        Throw New InvalidOperationException("Curve's data source is not directly changeable.  Instead change the graph's global data source.")
    End Sub

    ''' <summary>
    ''' Gets/sets the baseline value of the tornado bars.  NaN means no baseline is drawn.
    ''' </summary>
    Public Property BaselineValue As Double
        Get
            Return m_BaselineValue
        End Get
        Set(value As Double)
            ' NaN never compares equal, so assigning NaN while the value is already NaN still
            ' marks the graph dirty.
            If value <> m_BaselineValue Then
                m_BaselineValue = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the bar drawing style is supported.
    ''' </summary>
    Public Overrides Function SupportsDrawingStyle(whichStyle As DrawingStyle) As Boolean
        Return whichStyle = DrawingStyle.Bars
    End Function

    ''' <summary>
    ''' Tests whether a point hits one of the tornado bars.  On a hit, the additional context
    ''' holds the index of the bar in the data source.
    ''' </summary>
    Friend Overrides Function HitTest(x As Integer, y As Integer, ByRef p_ContextItem As Object, ByRef p_AdditionalContext As Object) As HitTestType
        ' Drawings may hold the bar drawing and a baseline drawing. The first drawing that
        ' reports TornadoBar wins, and its additional context is kept.
        If Drawings.Count <= 0 Then
            Return HitTestType.None
        Else
            Dim visibleIndex, actualIndex As Integer
            Dim barNames As String()
            Dim hitBar As Boolean = False
            For Each drawing As GraphDrawing In Drawings
                If drawing.HitTest(x, y, p_AdditionalContext) = HitTestType.TornadoBar Then
                    hitBar = True
                    Exit For
                End If
            Next
            If Not hitBar Then
                Return HitTestType.None
            Else
                p_ContextItem = Me
                '** Map the index of the visible bar to the index of the bar in the data source
                If Me.TornadoGraph.HasSuppressedBars() Then
                    ' The drawing reports a position among the drawn bars, so the loop walks
                    ' the definitions and counts the suppressed ones skipped on the way. For
                    ' example, with A, B suppressed, and C, a visible index of 1 gives 2: A
                    ' uses visible 0, B adds one to the actual index, and C drives the visible
                    ' index to -1.
                    visibleIndex = CInt(p_AdditionalContext)
                    barNames = Me.TornadoDataSource.BarNames
                    actualIndex = visibleIndex
                    For barIndex As Integer = 0 To Me.TornadoDataSource.NumBars - 1
                        If Me.TornadoGraph.BarIsSuppressed(barNames(barIndex)) Then
                            actualIndex += 1
                        Else
                            visibleIndex -= 1
                        End If
                        If visibleIndex < 0 Then
                            Exit For
                        End If
                    Next
                    p_AdditionalContext = actualIndex
                End If
                Return HitTestType.TornadoBar
            End If
        End If
    End Function

    ''' <summary>
    ''' Counts the bars to display and requests the domain axis extents.
    ''' </summary>
    Friend Overrides Function Precalculate(p_LogScale As Boolean) As AxisRequest
        Dim theGraph As TornadoGraph = CType(Me.Graph, TornadoGraph)
        Dim theData As TornadoDataSource = Me.TornadoDataSource
        ' Reset first, so a missing data source leaves Calculate with an empty bar array.
        m_ActualNumBars = 0
        If theData Is Nothing Then
            Return Nothing
        Else
            For barIndex As Integer = 0 To theData.NumBars - 1
                If Not theGraph.BarIsSuppressed(theData(barIndex).Name) Then
                    m_ActualNumBars += 1
                End If
                ' Counting stops once MaximumNumberOfBarsToDisplay visible bars have been
                ' found, and later definitions are not shown.
                If m_ActualNumBars >= Me.TornadoGraph.MaximumNumberOfBarsToDisplay Then
                    Exit For
                End If
            Next
            ' The domain runs from -1 to the bar count, while bars sit at positions 0 through
            ' count - 1.
            Return New AxisRequest(-1.0, m_ActualNumBars, False, False)
        End If
    End Function

    ''' <summary>
    ''' Builds the bar drawings and requests the range axis extents.
    ''' </summary>
    Friend Overrides Function Calculate(p_DomainMin As Double, p_DomainMax As Double, p_DomainLogScale As Boolean, p_RangeLogScale As Boolean) As AxisRequest
        Dim theGraph As TornadoGraph = CType(Me.Graph, TornadoGraph)
        Dim theData As TornadoDataSource = Me.TornadoDataSource
        ' With zero bars, Dim theBars(-1) yields an empty array.
        Dim theBars(m_ActualNumBars - 1) As TornadoBar
        Dim barDef As TornadoBarDefinition
        Dim barCount As Integer = 0
        If theData Is Nothing Then
            Return Nothing
        Else
            Dim baseline As Double
            Dim barPosition As Double
            With theData
                For barIndex As Integer = 0 To theData.NumBars - 1
                    barDef = .BarDefinition(barIndex)
                    If Not theGraph.BarIsSuppressed(barDef.Name) Then
                        ' The first shown definition gets the highest position. For example,
                        ' three bars get positions 2, 1 and 0.
                        barPosition = m_ActualNumBars - 1 - barCount
                        If theData.OneSidedTornado Then
                            ' A one-sided bar always has zero at one end. A zero lower limit
                            ' gives a bar from 0 to UpperLimit with only the upper label.
                            ' Otherwise the bar runs from LowerLimit to 0 and carries only the
                            ' first label.
                            If barDef.LowerLimit = 0 Then
                                theBars(barCount) = New TornadoBar(barDef.Name, barPosition, 0.0, barDef.UpperLimit, "", barDef.UpperBarLabel(Me.Graph, theData.ValuesAreCoefficients), barDef.ShadingStyle, barDef.HitTestTag)
                            Else
                                theBars(barCount) = New TornadoBar(barDef.Name, barPosition, barDef.LowerLimit, 0.0, barDef(Me.Graph, theData.ValuesAreCoefficients), "", barDef.ShadingStyle, barDef.HitTestTag)
                            End If
                        Else
                            theBars(barCount) = New TornadoBar(barDef.Name, barPosition, barDef.LowerLimit, barDef.UpperLimit, barDef(Me.Graph, theData.ValuesAreCoefficients), barDef.UpperBarLabel(Me.Graph, theData.ValuesAreCoefficients), barDef.ShadingStyle, barDef.HitTestTag)
                        End If
                        barCount += 1
                        ' This is the same cap as in Precalculate, and it keeps barCount
                        ' within the array sized from m_ActualNumBars.
                        If barCount >= m_ActualNumBars Then
                            Exit For
                        End If
                    End If
                Next
            End With
            If Not Double.IsNaN(m_BaselineValue) Then
                Drawings.Add(New TornadoBaselineDrawing(m_BaselineValue))
            End If
            ' The baseline comes from the graph's first curve, which is this curve when the
            ' graph holds its single default tornado curve.
            baseline = CType(theGraph.Curves(0), TornadoCurve).BaselineValue
            ' One-sided bars are anchored at zero, so the baseline value is ignored for them.
            ' IIf evaluates both branches and returns Object, hence the CDbl.
            Drawings.Add(New TornadoDrawing(theGraph, theBars, CDbl(IIf(theData.OneSidedTornado, 0, baseline))))
            Dim dataBounds As RectangleD = Drawings.DataBounds
            ' The range request spans the bounds of all drawings, including the baseline
            ' drawing when present.
            Return New AxisRequest(dataBounds.Left, dataBounds.Right, True, True)
        End If
    End Function

End Class
