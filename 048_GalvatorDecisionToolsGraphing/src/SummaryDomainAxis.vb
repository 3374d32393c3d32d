Imports Galvator.DecisionTools.Core
''' <summary>
''' X axis of a summary trend graph. Each simulation takes NumOutputs + 1 ticks: one blank
''' spacer, then one tick per output. Labels are output names or generated months or years, and
''' each simulation gets a zone label.
''' </summary>
Friend Class SummaryDomainAxis
    Inherits GraphAxis

    Public Const MIN_NUM_TICKS As Integer = 2
    ' This number of ticks assumes that the
    ' default slit screen resolution = 1024:
    Public Const MAX_NUM_TICKS As Integer = 100

    ''' <summary>
    ''' True only for a single simulation with several outputs; the axis then drops its blank
    ''' first and last ticks.
    ''' </summary>
    Private m_SuppressBoundarySpaces As Boolean

    Private m_TickLabelingIsAutomatic As Boolean
    Private m_TickLabelingUnitType As SummaryTickLabelUnit
    Private m_TickLabelingIncrement As Integer
    ''' <summary>
    ''' One-based month number.
    ''' </summary>
    Private m_TickLabelStartingMonth As Byte
    ''' <summary>
    ''' A value of 0 means month labels are shown without a year.
    ''' </summary>
    Private m_TickLabelStartingYear As Integer

    ''' <summary>
    ''' Set by CalculateScaling and read by CalculateTickLabels, so scaling has to run before
    ''' the labels are built.
    ''' </summary>
    Private m_TrendOverlayAxisMode As Boolean

    Friend Sub New(ByVal p_Graph As Graph, ByVal gr As GraphReader)
        MyBase.New(p_Graph, Galvator.DecisionTools.Graphing.AxisType.Domain, Galvator.DecisionTools.Graphing.AxisPosition.XAxis, _
          MIN_NUM_TICKS, MAX_NUM_TICKS, False, True, False, gr)

        ' The range comes from the data-source counts, so users cannot set it by hand.
        ManualScalingAllowed = False

        ' A new axis without a reader uses automatic labels, or yearly labels from the current
        ' year with increment 1.
        m_TickLabelingIsAutomatic = True
        m_TickLabelingUnitType = SummaryTickLabelUnit.Year
        m_TickLabelingIncrement = 1
        m_TickLabelStartingMonth = 1
        m_TickLabelStartingYear = Date.Today.Year

        If gr Is Nothing = False Then
            Dim l_IDTickLabelingStartingTickLabel As Integer
            ' From version 1005 the automatic flag is stored, and the unit, start value and
            ' increment follow it only when labelling is manual.
            If gr.Version >= 1005 Then
                m_TickLabelingIsAutomatic = gr.ReadBoolean
                If m_TickLabelingIsAutomatic = False Then '--> Only actually write out the rest if required
                    m_TickLabelingUnitType = CType(gr.ReadByte, SummaryTickLabelUnit)
                    l_IDTickLabelingStartingTickLabel = gr.ReadInt32
                    m_TickLabelingIncrement = gr.ReadInt32
                End If
            End If
            ' Before 1013 a single start value was stored. For month units it is the starting
            ' month and the year is 0. Otherwise it is the starting year with January. If
            ' nothing was read (automatic labeling), the defaults above stay.
            If gr.Version >= 1013 Then
                If m_TickLabelingIsAutomatic = False Then
                    m_TickLabelStartingMonth = gr.ReadByte
                    m_TickLabelStartingYear = gr.ReadInt32
                End If
            ElseIf m_TickLabelingIsAutomatic = False Then
                If m_TickLabelingUnitType = SummaryTickLabelUnit.Month Then
                    m_TickLabelStartingMonth = CByte(l_IDTickLabelingStartingTickLabel)
                    m_TickLabelStartingYear = 0 '--> Keeps the old style MMM
                Else
                    m_TickLabelStartingMonth = 1
                    m_TickLabelStartingYear = l_IDTickLabelingStartingTickLabel
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' The base axis is written first. The remaining fields are written only for manual
    ''' labelling.
    ''' </summary>
    Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
        MyBase.Serialize(gw)
        gw.Write(m_TickLabelingIsAutomatic)
        If m_TickLabelingIsAutomatic = False Then '--> Only actually write out the rest if required
            gw.Write(CByte(m_TickLabelingUnitType))
            Dim l_IDTickLabelingStartingTickLabel As Integer
            ' The single start value follows the pre-1013 layout: the year for year units, the
            ' month for month units.
            Select Case m_TickLabelingUnitType
                Case SummaryTickLabelUnit.Year : l_IDTickLabelingStartingTickLabel = m_TickLabelStartingYear
                Case SummaryTickLabelUnit.Month : l_IDTickLabelingStartingTickLabel = m_TickLabelStartingMonth
                Case Else : Throw New Core.EnumerationException(m_TickLabelingUnitType)
            End Select
            gw.Write(l_IDTickLabelingStartingTickLabel)
            gw.Write(m_TickLabelingIncrement)

            ' The explicit month and year follow for readers of version 1013 and later.
            gw.Write(m_TickLabelStartingMonth)
            gw.Write(m_TickLabelStartingYear)
        End If
    End Sub

    Public Property TickLabelingIsAutomatic() As Boolean
        Get
            Return m_TickLabelingIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            ' The graph is marked dirty only on a real change.
            If value <> m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property TickLabelingUnitType() As SummaryTickLabelUnit
        Get
            Return m_TickLabelingUnitType
        End Get
        Set(ByVal value As SummaryTickLabelUnit)
            ' Setting any labelling detail switches to manual labelling. While the axis is
            ' automatic, even setting the current value takes effect and turns automatic
            ' labelling off.
            If value <> m_TickLabelingUnitType Or m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = False
                m_TickLabelingUnitType = value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property TickLabelingStartingMonth() As Byte
        Get
            Return m_TickLabelStartingMonth
        End Get
        Set(ByVal value As Byte)
            If value <> m_TickLabelStartingMonth Or m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = False
                m_TickLabelStartingMonth = value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property TickLabelingStartingYear() As Integer
        Get
            Return m_TickLabelStartingYear
        End Get
        Set(ByVal value As Integer)
            If value <> m_TickLabelStartingYear Or m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = False
                m_TickLabelStartingYear = value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property TickLabelingIncrement() As Integer
        Get
            Return m_TickLabelingIncrement
        End Get
        Set(ByVal value As Integer)
            If value <> m_TickLabelingIncrement Or m_TickLabelingIsAutomatic Then
                m_TickLabelingIsAutomatic = False
                m_TickLabelingIncrement = value
                Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Private ReadOnly Property SummaryDataSource() As SummaryDataSource
        Get
            ' DirectCast passes Nothing through and throws InvalidCastException for any other
            ' source type.
            Return DirectCast(Graph.GlobalDataSource, SummaryDataSource)
        End Get
    End Property

    ''' <summary>
    ''' Calculates the values the axis must use to create the proper tick 
    ''' placement and labeling on the graph.
    ''' </summary>
    ''' <param name="p_AxisRequest">Parameters for the transient, pre-scaling 
    ''' adjustment calculations for each axis for this graph.</param>
    ''' <param name="p_Minimum">The minimum axis value.</param>
    ''' <param name="p_Maximum">The maximum axis value.</param>
    ''' <param name="p_NumTicks">The number of ticks along the axis.</param>
    ''' <param name="p_ScaleFactor">The scale factor (kilo, mega, etc).</param>
    Friend Overrides Sub CalculateScaling(ByVal p_AxisRequest As AxisRequest, ByRef p_Minimum As Double, _
      ByRef p_Maximum As Double, ByRef p_NumTicks As Integer, ByRef p_ScaleFactor As ScaleFactor)
        Dim l_SummaryDataSource As SummaryDataSource = SummaryDataSource
        If LogScale Then Throw New InvalidOperationException("Axis doesn't support log scale.")

        ' Both flags are reset on every pass so a mode from an earlier layout does not carry
        ' over.
        m_TrendOverlayAxisMode = False
        m_SuppressBoundarySpaces = False

        ' With no data source, a placeholder axis from 0 to 9 with 10 ticks is used.
        If l_SummaryDataSource Is Nothing OrElse l_SummaryDataSource.IsValid = False Then
            p_Minimum = 0.0#
            p_Maximum = 9.0#
            p_NumTicks = 10
            p_ScaleFactor = ScaleFactor.None
        Else
            p_Minimum = 0.0#
            ' Example: 3 outputs and 2 simulations give a range of 0..8 and 9 ticks. Ticks 0
            ' and 4 are spacers, 1-3 and 5-7 are outputs, and 8 is the trailing spacer.
            p_Maximum = (l_SummaryDataSource.NumOutputs + 1) * l_SummaryDataSource.NumSimulations
            p_NumTicks = CInt(p_Maximum + 1)
            p_ScaleFactor = ScaleFactor.None

            ' Example: one simulation with 4 outputs turns 0..5 with 6 ticks into 1..4 with 4
            ' ticks, one per output.
            If TypeOf (Graph) Is SummaryTrendGraph And l_SummaryDataSource.NumSimulations = 1 _
            And l_SummaryDataSource.NumOutputs > 1 Then
                m_SuppressBoundarySpaces = True
                p_Minimum += 1
                p_Maximum -= 1
                p_NumTicks -= 2
            End If

            ' With one simulation, more than 3 curves and a requested range wider than the
            ' outputs, the axis widens to the request. Example: 1..4 with a request of -2..6
            ' gives -2..6 and 9 ticks.
            If TypeOf (Graph) Is SummaryTrendGraph And Graph.Curves.Count > 3 _
            And l_SummaryDataSource.NumSimulations = 1 _
              AndAlso (p_AxisRequest.Minimum < p_Minimum Or p_AxisRequest.Maximum > p_Maximum) Then
                ' At the moment: if lazy rescaling enable in this no-zoning and multiple curves scenario
                ' then we scale so that the trend line matches any overlay...
                m_TrendOverlayAxisMode = True
                p_Minimum = Math.Min(p_Minimum, p_AxisRequest.Minimum)
                p_Maximum = Math.Max(p_Maximum, p_AxisRequest.Maximum)
                p_NumTicks = CInt(p_Maximum - p_Minimum + 1)
                ' Above 10 ticks, the count and ends are handed to NiceTickSpacing instead of
                ' giving one tick per whole number.
                If p_NumTicks > 10 Then
                    NiceTickSpacing(p_Minimum, p_Maximum, False, False, p_Minimum, p_Maximum, p_NumTicks)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Calculates all the tick labels for this graph axis.
    ''' </summary>
    ''' <param name="p_TickValues">An array of the real, actual values for the
    '''                            ticks (used for non-extreme log scale axes only).</param>
    ''' <returns>Returns an array of labels (as strings) on success or 
    ''' Nothing if there are none.</returns>
    Friend Overrides Function CalculateTickLabels(ByVal p_TickValues As Double()) As String()
        Dim l_TickLabelArray(NumTicks - 1) As String
        Dim iTickLabel As Integer
        Dim l_SummaryDataSource As SummaryDataSource = SummaryDataSource

        ' Put in default blank tick labels, in case of early jump out due to problems or getting nothing:
        For iTickLabel = 0 To NumTicks - 1
            ' Spacer ticks, and every tick when there is no data, keep these blanks.
            l_TickLabelArray(iTickLabel) = ""
        Next iTickLabel

        ' And do we have enough to draw the labels?...
        If l_SummaryDataSource Is Nothing = False AndAlso l_SummaryDataSource.IsValid Then
            ' Do screen-redraw temp complex tick labelling if required:
            If m_TrendOverlayAxisMode Then
                CalculateTickLabels_TrendOverlayMode(l_TickLabelArray)
            Else
                CalculateTickLabels_StandardMode(l_TickLabelArray)
            End If
        End If

        Return l_TickLabelArray
    End Function


    ''' <summary>
    ''' The passed array is filled in place. Each simulation first skips one spacer tick, except
    ''' the first when boundary spaces are suppressed, and then writes one label per output.
    ''' Every simulation group restarts from the same output names or the same start date.
    ''' </summary>
    Private Sub CalculateTickLabels_StandardMode(ByVal p_TickLabels As String())
        Dim iTick As Integer
        Dim iMonth As Integer
        Dim iOutput As Integer
        Dim iSimulation As Integer
        Dim l_TickLabels As String()
        Dim l_TickLabelArray(NumTicks - 1) As String
        Dim l_SummaryDataSource As SummaryDataSource = SummaryDataSource

        If m_TickLabelingIsAutomatic = True Then
            l_TickLabels = l_SummaryDataSource.OutputLabels

            For iSimulation = 0 To l_SummaryDataSource.NumSimulations - 1
                If iSimulation <> 0 Or m_SuppressBoundarySpaces = False Then
                    iTick = iTick + 1
                End If
                For iOutput = 0 To l_SummaryDataSource.NumOutputs - 1
                    p_TickLabels(iTick) = l_TickLabels(iOutput)
                    iTick = iTick + 1
                Next iOutput
            Next iSimulation
        Else
            For iSimulation = 0 To l_SummaryDataSource.NumSimulations - 1
                If iSimulation <> 0 Or m_SuppressBoundarySpaces = False Then
                    iTick = iTick + 1
                End If
                Select Case m_TickLabelingUnitType
                    Case SummaryTickLabelUnit.Month
                        For iOutput = 0 To l_SummaryDataSource.NumOutputs - 1
                            ' Example: start month 11 and increment 1 give months 11, 12 and
                            ' 13. The year label then moves from Y to Y + 1 at month 13,
                            ' because (13 - 1) \ 12 = 1.
                            iMonth = m_TickLabelStartingMonth + iOutput * m_TickLabelingIncrement
                            p_TickLabels(iTick) = DateSuppoort.MonthString(Graph, iMonth)
                            If m_TickLabelStartingYear <> 0 Then
                                p_TickLabels(iTick) &= " " & (m_TickLabelStartingYear + (iMonth - 1) \ 12).ToString
                            End If
                            iTick = iTick + 1
                        Next iOutput
                    Case SummaryTickLabelUnit.Year
                        For iOutput = 0 To l_SummaryDataSource.NumOutputs - 1
                            ' Holds a year here: the start year plus the output index times
                            ' the increment.
                            iMonth = m_TickLabelStartingYear + iOutput * m_TickLabelingIncrement
                            p_TickLabels(iTick) = iMonth.ToString
                            iTick = iTick + 1
                        Next iOutput
                    Case Else : Throw New Core.EnumerationException(m_TickLabelingUnitType)
                End Select
            Next iSimulation
        End If
    End Sub


    ''' <summary>
    ''' Labels follow the tick value, not an output index. Tick value n is output n, because
    ''' suppressed boundaries put output 1 at 1. CInt rounds values halfway between to the even
    ''' number.
    ''' </summary>
    Private Sub CalculateTickLabels_TrendOverlayMode(ByVal p_TickLabels As String())
        Dim iTickLabel As Integer
        Dim l_MonthIndex As Integer
        Dim l_MonthString As String
        Dim l_Number As Integer

        If m_TickLabelingIsAutomatic = True Then
            For iTickLabel = 0 To NumTicks - 1
                l_Number = CInt(Minimum + iTickLabel * TickInterval)
                p_TickLabels(iTickLabel) = l_Number.ToString
            Next iTickLabel
        Else
            ' Render labels for zones in complex form:
            For iTickLabel = 0 To NumTicks - 1
                l_Number = CInt(Minimum + iTickLabel * TickInterval)
                Select Case m_TickLabelingUnitType
                    Case SummaryTickLabelUnit.Month
                        ' Months are counted from month 1 of year 0. Example: start month 3
                        ' and year Y give 12Y + 3 for tick 1. With increment 1, tick 11 gives
                        ' 12Y + 13, which falls in year Y + 1.
                        l_MonthIndex = m_TickLabelStartingMonth + m_TickLabelStartingYear * 12 + (l_Number - 1) * m_TickLabelingIncrement
                        l_MonthString = DateSuppoort.MonthString(Graph, l_MonthIndex)
                        l_Number = (l_MonthIndex - 1) \ 12
                        p_TickLabels(iTickLabel) = l_MonthString
                        If m_TickLabelStartingYear <> 0 Then
                            p_TickLabels(iTickLabel) &= " " & l_Number.ToString
                        End If
                    Case SummaryTickLabelUnit.Year
                        l_Number = m_TickLabelStartingYear + (l_Number - 1) * m_TickLabelingIncrement
                        p_TickLabels(iTickLabel) = l_Number.ToString
                    Case Else : Throw New Core.EnumerationException(m_TickLabelingUnitType)
                End Select
            Next iTickLabel
        End If
    End Sub

    ''' <summary>
    ''' Identifies the the list of <see cref="ZoneLabel">ZoneLabels</see> that
    ''' can be used by this axis (normally the domain one to distinguish the various
    ''' zones).
    ''' </summary>
    ''' <returns>Either an array of zone labels for each axis zone, or else Nothing</returns>
    Friend Overrides Function CalculateZoneLabels() As ZoneLabel()
        Dim l_ZoneLabels As ZoneLabel()
        Dim l_SummaryDataSource As SummaryDataSource
        Dim iSimulation As Integer
        Dim l_SimLabelArray As String()
        Dim l_Period As Integer
        Dim l_StartTick As Double
        Dim l_EndTick As Double

        l_SummaryDataSource = SummaryDataSource
        ' This axis in this graph only supports zoning if multiple simulations and the data source is valid:
        If l_SummaryDataSource Is Nothing OrElse l_SummaryDataSource.IsValid = False Then Return Nothing
        ' A single simulation has no groups to separate, so no zones are returned.
        If l_SummaryDataSource.NumSimulations < 2 Then Return Nothing

        l_SimLabelArray = l_SummaryDataSource.SimulationLabels
        l_Period = l_SummaryDataSource.NumOutputs + 1 '--> Adds a group space

        l_ZoneLabels = New ZoneLabel(l_SummaryDataSource.NumSimulations - 1) {}
        For iSimulation = 0 To l_SummaryDataSource.NumSimulations - 1
            ' Example: 3 outputs give a period of 4, so zones cover 0-4, 4-8 and 8-12, each
            ' starting at its spacer tick.
            l_StartTick = iSimulation * l_Period
            l_EndTick = l_StartTick + l_Period
            l_ZoneLabels(iSimulation) = New ZoneLabel(l_StartTick, l_EndTick, _
              l_SimLabelArray(iSimulation), "#" & (iSimulation + 1).ToString)
        Next iSimulation

        Return l_ZoneLabels
    End Function

    ''' <summary>
    ''' Constructs the dialog (and it's pages) used to edit this graph's 
    ''' options.
    ''' </summary>
    ''' <param name="theDialog">The dialog that will contain its pages.</param>
    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)
        ' This axis adds its own X-axis tab to the options dialog.
        theDialog.AddDialogTab(Graph.GetString("OptionsDialog_TabName_XAxis"), New Dialog.SummaryDomainAxisOptionsControl(Me))
    End Sub
End Class
