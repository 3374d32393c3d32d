''' <summary>
''' Represents the Y axis of both the tornado and the multi-bar tornado graph.
''' </summary>
Friend Class TornadoYAxis
    Inherits GraphAxis

    ''' <summary>
    ''' Set once in the constructor from the graph type. Chooses which labelling rule
    ''' CalculateTickLabels applies.
    ''' </summary>
    Private m_MultiBarMode As Boolean

    ''' <summary>
    ''' Passed to the base axis as the lower bound on tick count.
    ''' </summary>
    Private Const MIN_NUM_TICKS As Integer = 2 ' In general, two is required, one at the min and one at the max.
    ''' <summary>
    ''' Passed to the base axis as the upper bound on tick count.
    ''' </summary>
    Private Const MAX_NUM_TICKS As Integer = 64

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Graph">The graph to which this axis belongs.</param>
    ''' <param name="p_AxisType">Whether this is a domain or range axis.</param>
    ''' <param name="p_AxisPosition">Where this axis is placed in relation to the grap.</param>
    ''' <param name="gr">The Graph Reader containing data to be deserialized</param>
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_AxisType As AxisType, ByVal p_AxisPosition As AxisPosition, ByVal gr As GraphReader)
        MyBase.New(p_Graph, p_AxisType, p_AxisPosition, MIN_NUM_TICKS, MAX_NUM_TICKS, False, True, False, gr)
        ' Axis positions are bar slots, not a value range, so the user may not set a minimum
        ' or maximum.
        Me.ManualScalingAllowed = False

        ' We are dealing with either a tornado or multitornado.
        If TypeOf p_Graph Is TornadoGraph Then
            Me.m_MultiBarMode = False
        ElseIf TypeOf p_Graph Is TornadoMultiGraph Then
            Me.m_MultiBarMode = True
        Else
            ' Only the two tornado graph types are accepted. Any other graph fails here,
            ' before the axis is used.
            Throw New System.InvalidOperationException("Axis does not support the type of graph.")
        End If
    End Sub

    ''' <summary>
    ''' Calculates how to scale the tornado's and multitornado's y axis.
    ''' </summary>
    ''' <param name="p_AxisRequest">Requested axis minimum, maximumm, and force inclusive settings.</param>
    ''' <param name="p_AxisMinimum">The chosen axis minimum.</param>
    ''' <param name="p_AxisMaximum">The chosen axis maximum.</param>
    ''' <param name="p_AxisNumTicks">The calculated number of ticks.</param>
    ''' <param name="p_ScaleFactor">The chosen scale factor.</param>
    ''' <remarks>
    ''' For both tornado and multitornado graphs, the y axis are not drawn from lowest value
    ''' to highest along a spectrum, but rather correspond to the values of each discrete bar
    ''' in the graph. For the non-multi tornado graph, no range request is needed as the axis
    ''' number conveniently corresponds with the bar. The range requested is used with multi
    ''' tornado graphs as a variable number of bars are plotted simultaneously, sometimes more
    ''' than one of them overlapping the same y axis value.
    ''' </remarks>
    Friend Overrides Sub CalculateScaling(ByVal p_AxisRequest As AxisRequest, ByRef p_AxisMinimum As Double,
                                          ByRef p_AxisMaximum As Double, ByRef p_AxisNumTicks As Integer, ByRef p_ScaleFactor As ScaleFactor)
        ' Ticks stand for integer bar positions, which a log scale cannot represent.
        If Me.LogScale Then
            Throw New System.InvalidOperationException("Axis doesn't support log scale.")
        End If

        If p_AxisRequest Is Nothing Then
            ' A standard, single bar tornado passes graph->global data range calculated along the y axis. Might result in Nothing.
            ' Should only fall to this condition if the graph->global data range exists but is invalid. Remember,
            ' only one y axis is present for the Standard Tornado, so this should be the single case it falls here.
            p_AxisMinimum = -1
            ' Fallback range of -1 to +3 gives the integer positions -1, 0, 1, 2 and 3, which
            ' is the five ticks set below.
            p_AxisMaximum = +3
            p_AxisNumTicks = 5
        Else
            p_AxisMinimum = p_AxisRequest.Minimum
            p_AxisMaximum = p_AxisRequest.Maximum
            ' One tick per integer position. For example, a request of 0 to 7 gives 8 ticks.
            ' CInt rounds a non-integer span to the nearest whole number.
            p_AxisNumTicks = CInt(p_AxisMaximum - p_AxisMinimum + 1)
        End If

        ' Values are slot numbers, so they are never scaled.
        p_ScaleFactor = ScaleFactor.None
    End Sub

    ''' <summary>
    ''' Given a full set of tick values and the minimum and maximum of those tick values, returns
    ''' a parallel array of string labels.
    ''' </summary>
    ''' <remarks>The returned string array must not include more elements than the value array.</remarks>
    Friend Overrides Function CalculateTickLabels(ByVal p_TickValues() As Double) As String()
        If Me.m_MultiBarMode Then
            Return CalculateTickLabels_MultiBarTornado(p_TickValues)
        Else
            Return CalculateTickLabels_StandardTornado(p_TickValues)
        End If
    End Function

    ''' <summary>
    ''' Given a full set of tick values and the minimum and maximum of those tick values, returns
    ''' a parallel array of string labels.
    ''' </summary>
    ''' <remarks>The returned string array must not include more elements than the value array.</remarks>
    Friend Function CalculateTickLabels_StandardTornado(ByVal p_TickValues() As Double) As String()
        ' Standard Tornados plot each bar of information sequentially at a distence away from
        ' the origin (depending upon their range) along the y axis.
        '
        ' We need to build the array of labels. We were conveniently given
        ' all the points that control the y axis so each point has a label. The label
        ' at the top of the axis is the first bar is the graph bar name list, the one at
        ' the very bottom corresponds to the last name in the list.  The only "strange"
        ' part is that if a bar name in the bar name list is repeated the Standard Tornado
        ' only shows one instance of it.

        Dim l_Labels(NumTicks - 1) As String

        ' The global data source must be a TornadoDataSource for this assignment to succeed.
        Dim l_TornadoDataSource As TornadoDataSource = Me.Graph.GlobalDataSource
        Dim l_Graph As TornadoGraph = Me.Graph

        ' It may occur, especially with a parse error or with a link to something deleted,
        ' that no global tornado data source or data range exists. Even after a simulation. Cope.
        If l_TornadoDataSource Is Nothing OrElse (Not l_TornadoDataSource.IsValid()) Then
            ' Every label is left as Nothing, so the axis shows its ticks without text.
            Return l_Labels
        End If

        ' Start at the outermost valid bar.
        Dim l_BarNames() As String = l_TornadoDataSource.BarNames()
        ' p_TickValues is expected to hold NumTicks entries. The last tick and tick 0 stay
        ' unlabelled, so the first bar goes on the second-to-last tick. With 6 ticks, at most
        ' 4 bars are labelled, at indices 4, 3, 2 and 1.
        Dim l_TickIndex = p_TickValues.Length - 2

        ' Extract names.
        Dim lBar As Integer
        For lBar = 0 To (l_TornadoDataSource.NumBars - 1)

            ' One tick for each valid bar.
            If Not l_Graph.BarIsSuppressed(l_BarNames(lBar)) Then
                ' Reached only for bars that are not suppressed. Suppressed bars take no tick,
                ' and the bars after them move up.
                l_Labels(l_TickIndex) = l_BarNames(lBar)
                l_TickIndex -= 1
                ' Stops before index 0 so that tick stays blank and the index never goes
                ' negative. Bars beyond the available ticks get no label.
                If (l_TickIndex <= 0) Then
                    Exit For
                End If
            End If
        Next lBar

        Return l_Labels
    End Function

    ''' <summary>
    ''' Given a full set of tick values and the minimum and maximum of those tick values, returns
    ''' a parallel array of string labels.
    ''' </summary>
    ''' <remarks>The returned string array must not include more elements than the value array.</remarks>
    Friend Function CalculateTickLabels_MultiBarTornado(ByVal p_TickValues() As Double) As String()
        ' MultiBar tornados are different in that they operate more like a domain axis, because
        ' they begin plotting at the bottom of the axis, and often more than bar may be plotted simultaneously.
        '
        ' To create those labels we have to discover which bar is being plotted by tick.

        ' Discover names.
        Dim l_Labels(NumTicks - 1) As String

        Dim lTickIndex As Integer
        Dim lCurveIndex, lBarIndex As Integer
        For lTickIndex = 0 To NumTicks - 1
            ' Each tick value is rounded to an integer position. Positions with no bar leave
            ' the label as Nothing.
            If CType(Me.Graph, TornadoMultiGraph).IdentifyPosition(CInt(p_TickValues(lTickIndex)), lCurveIndex, lBarIndex) Then
                ' NOTE: IdentifyPosition does not check for suppressed bars.
                Dim l_TornadoDataSource As TornadoDataSource = Me.Graph.Curves.Item(lCurveIndex).DataSource
                ' Suppressed bars are not filtered here, so a suppressed bar still gets its
                ' name. An index past the curve's bar count leaves the tick blank.
                If (lBarIndex < l_TornadoDataSource.NumBars) Then
                    l_Labels(lTickIndex) = l_TornadoDataSource.BarDefinition(lBarIndex).Name()
                End If
            End If
        Next lTickIndex

        Return l_Labels
    End Function

    ''' <summary>
    ''' Each tick needs 1.1 font heights of space. For example, height 10 and 20 ticks need 220;
    ''' with 110 available the factor is 0.5. With no ticks the divisor is 0 and a positive
    ''' available size gives positive infinity, which means no cap.
    ''' </summary>
    Friend Overrides Function DetermineMaximumTickLabelFontScalingFactor(ByVal p_BaseFontHeight As Integer,
                                                                         ByVal p_AvailableSize As Integer) As Double
        ' Calculate how much room we need, along the cross-axis, for labels.
        Dim l_RequiredSize As Integer = CInt(p_BaseFontHeight * Me.NumTicks * 1.1)

        Return CDbl(p_AvailableSize) / CDbl(l_RequiredSize)
    End Function

    ''' <summary>
    ''' Adds any dialog tabs that control the options of this axis.
    ''' </summary>
    ''' <param name="theDialog">The options dialog.</param>
    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Galvator.DT.Graphing.Dialog.OptionsDialog)
        theDialog.AddDialogTab(Me.Graph.GetString("OptionsDialog_TabName_YAxis"),
                               New Dialog.TornadoYAxisOptionsControl(Me))
    End Sub
End Class
