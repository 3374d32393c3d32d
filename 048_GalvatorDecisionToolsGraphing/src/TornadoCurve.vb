Option Strict On
''' <summary>
''' The only curve a tornado graph holds. Its data always comes from the graph's global data
''' source, and it draws one bar per visible input.
''' </summary>
Public Class TornadoCurve
    Inherits GraphCurve
    ''' <summary>
    ''' NaN means no baseline, so Calculate adds no baseline drawing.
    ''' </summary>
    Private m_BaselineValue As Double = Double.NaN
    ''' <summary>
    ''' Set by Precalculate and used to size the bar array in Calculate, so Precalculate must
    ''' run first with the same data and suppression state.
    ''' </summary>
    Private m_ActualNumBars As Integer

    Friend Sub New(ByVal p_CurveCollection As CurveCollection, ByVal p_AutomaticFormattingIndex As Byte, ByVal gr As GraphReader)
        MyBase.New(p_CurveCollection, p_AutomaticFormattingIndex, CurveClassification.NotSpecified, gr)
    End Sub

    Public Overrides ReadOnly Property CurveType As CurveType
        Get
            Return Galvator.DecisionTools.Graphing.CurveType.TornadoCurve
        End Get
    End Property

    Friend ReadOnly Property TornadoGraph As TornadoGraph
        Get
            Return DirectCast(Graph, TornadoGraph)
        End Get
    End Property

    Friend ReadOnly Property TornadoDataSource As TornadoDataSource
        Get
            Return DirectCast(Me.Graph.GlobalDataSource, TornadoDataSource)
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource As DataSource
        Get
            Return Graph.GlobalDataSource
        End Get
    End Property

    Public Overrides Sub ChangeDataSource(ByVal p_DataSource As DataSource, Optional ByVal p_NewDescription As String = "")
        ' This always throws, because the graph owns the data source.
        Throw New InvalidOperationException("Curve's data source is not directly changeable.  Instead change the graph's global data source.")
    End Sub

    Public Property BaselineValue() As Double
        Get
            Return m_BaselineValue
        End Get
        Set(ByVal Value As Double)
            ' NaN never equals itself, so assigning NaN while already NaN still marks the
            ' graph for recalculation.
            If Value <> m_BaselineValue Then
                m_BaselineValue = Value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Overrides Function SupportsDrawingStyle(ByVal whichStyle As DrawingStyle) As Boolean
        Return whichStyle = DrawingStyle.Bars
    End Function

    Friend Overrides Function HitTest(ByVal x As Integer, ByVal y As Integer, ByRef p_ContextItem As Object, ByRef p_AdditionalContext As Object) As HitTestType
        If Me.Drawings.Count <= 0 Then Return HitTestType.None

        'Is there a tornado bar at this position
        Dim l_FoundOne As Boolean = False
        For Each l_Drawing As GraphDrawing In Drawings
            ' Stop at the first drawing that reports a bar so that drawing's bar index is the
            ' one kept.
            If l_Drawing.HitTest(x, y, p_AdditionalContext) = HitTestType.TornadoBar Then l_FoundOne = True : Exit For
        Next
        If l_FoundOne = False Then Return HitTestType.None

        p_ContextItem = Me

        'With Suppressed bars, the BarIdx returned by p_AdditionalContext
        'will be off by the number of suppressed bars
        'above the hit bar in the display.  We need the index
        'in the global list of bars, including suppressed ones.
        'p_AdditionalContext, at this point in time, contains
        'the index of the bar at (x,y) as it would display if no bars were suppressed.
        'We need to offset it by the number of suppressed bars it
        If TornadoGraph.HasSuppressedBars Then
            ' Example: bars A, B (suppressed), C with C shown at index 1. A leaves 0 to skip,
            ' B raises the global index to 2, and C drops the skip count below zero, so the
            ' result is 2.
            Dim l_UncountedBarIdx As Integer = CInt(p_AdditionalContext)
            Dim l_BarNames As String() = TornadoDataSource.BarNames
            Dim l_CountedBarIdx As Integer = l_UncountedBarIdx
            For i As Integer = 0 To TornadoDataSource.NumBars - 1
                If TornadoGraph.BarIsSuppressed(l_BarNames(i)) Then
                    'this bar would have been counted in l_CountedBarIdx had it not been suppressed
                    l_CountedBarIdx += 1
                Else
                    'This bar was completely uncounted, and doesn't change the count of counted bars
                    'But we need to keep track since we drew more bars than l_CountedBarIdx due to suppressed bars
                    l_UncountedBarIdx -= 1
                End If
                If l_UncountedBarIdx < 0 Then Exit For
            Next
            p_AdditionalContext = CInt(l_CountedBarIdx)
        End If

        Return HitTestType.TornadoBar
    End Function

    Friend Overrides Function Precalculate(ByVal p_LogScale As Boolean) As AxisRequest
        Dim l_TornadoGraph As TornadoGraph = DirectCast(Graph, TornadoGraph)
        Dim l_TornadoDataSource As TornadoDataSource = TornadoDataSource

        'Count up how many bars there will be, taking into account the maximum and suppressed bars
        m_ActualNumBars = 0
        ' With no data source the bar count stays 0 and no axis is requested.
        If l_TornadoDataSource Is Nothing Then Return Nothing
        With Me.TornadoDataSource
            For i As Integer = 0 To Me.TornadoDataSource.NumBars - 1
                ' Suppressed bars do not count toward the maximum, so the cap applies to
                ' visible bars only.
                If Not l_TornadoGraph.BarIsSuppressed(l_TornadoDataSource.Bar(i).Name) Then m_ActualNumBars += 1
                If m_ActualNumBars >= Me.TornadoGraph.MaximumNumberOfBarsToDisplay Then Exit For
            Next
        End With

        ' The domain request depends on the visible bar count, not on NumBars.
        Return New AxisRequest(-1, m_ActualNumBars, False, False)
    End Function

    Friend Overrides Function Calculate(ByVal p_DomainMin As Double, ByVal p_DomainMax As Double, ByVal p_DomainLogScale As Boolean, ByVal p_RangeLogScale As Boolean) As AxisRequest
        Dim l_TornadoGraph As TornadoGraph = DirectCast(Graph, TornadoGraph)
        Dim l_TornadoDataSource As TornadoDataSource = TornadoDataSource
        ' When the count is 0 this is an empty array. That is only reached when there are no
        ' bars or every bar is suppressed, so nothing is stored in it.
        Dim l_Bars(m_ActualNumBars - 1) As TornadoBar
        Dim l_CurveIdx As Integer = 0,
            l_PrecedentBarNumber As Integer,
            l_NodeBar As TornadoBarDefinition,
            l_Baseline As Double

        If l_TornadoDataSource Is Nothing Then Return Nothing

        For i As Integer = 0 To l_TornadoDataSource.NumBars - 1
            l_NodeBar = l_TornadoDataSource.Bar(i)
            If l_TornadoGraph.BarIsSuppressed(l_NodeBar.Name) = False Then
                ' The numbering is reversed, so the first listed bar gets the highest number.
                ' With 4 visible bars, the first gets 3 and the last gets 0.
                l_PrecedentBarNumber = m_ActualNumBars - 1 - l_CurveIdx
                If l_TornadoDataSource.OneSidedTornado = True Then
                    If l_NodeBar.LowerLimit = 0 Then
                        'ensure one-sided bar is always to the right of centerline, even when shifted left or right
                        l_Bars(l_CurveIdx) = New TornadoBar(l_NodeBar.Name, l_PrecedentBarNumber, 0, l_NodeBar.UpperLimit, "", l_NodeBar.UpperBarLabel(Graph, l_TornadoDataSource.ValuesAreCoefficients), l_NodeBar.ShadingStyle)
                    Else
                        'ensure one-sided bar is always to the left of centerline, even when shifted left or right
                        l_Bars(l_CurveIdx) = New TornadoBar(l_NodeBar.Name, l_PrecedentBarNumber, l_NodeBar.LowerLimit, 0, l_NodeBar(Graph, l_TornadoDataSource.ValuesAreCoefficients), "", l_NodeBar.ShadingStyle)
                    End If
                Else
                    l_Bars(l_CurveIdx) = New TornadoBar(l_NodeBar.Name, l_PrecedentBarNumber, l_NodeBar.LowerLimit, l_NodeBar.UpperLimit, l_NodeBar(Graph, l_TornadoDataSource.ValuesAreCoefficients), l_NodeBar.UpperBarLabel(Graph, l_TornadoDataSource.ValuesAreCoefficients), l_NodeBar.ShadingStyle)
                End If
                l_CurveIdx += 1
                ' Bars after the cap are dropped, matching the count from Precalculate.
                If l_CurveIdx >= m_ActualNumBars Then Exit For
            End If
        Next

        'Add the baseline, if necessary.
        '
        'A trick in the logic ensures that the option to show a gray center line only applies
        'to a two sided tornado -- if the one-sided check box has been checked, only pure black
        'will be used.  This is done by setting the Baseline m_BaselineValue to zero if a
        'one-sided tornado is detected.
        l_Baseline = m_BaselineValue
        If l_TornadoDataSource.OneSidedTornado = True Then l_Baseline = 0
        ' A NaN baseline adds no baseline drawing.
        If Double.IsNaN(l_Baseline) = False Then Drawings.Add(New TornadoBaselineDrawing(l_Baseline))

        'Set up the tornado node offset and add the tornado drawing
        Dim l_BaselineValue As Double = DirectCast(l_TornadoGraph.Curves(0), TornadoCurve).BaselineValue
        Dim l_Offset As Double
        ' One-sided bars are anchored at zero. Two-sided bars are shifted by the baseline.
        l_Offset = CDbl(IIf(l_TornadoDataSource.OneSidedTornado, 0, l_BaselineValue))
        Drawings.Add(New TornadoDrawing(l_TornadoGraph, l_Bars, l_Offset))

        ' The range request covers every drawing added above, including the baseline drawing.
        Dim l_RangeBounds As RectangleD = Drawings.DataBounds
        Return New AxisRequest(l_RangeBounds.Left, l_RangeBounds.Right, True, True)
    End Function
End Class
