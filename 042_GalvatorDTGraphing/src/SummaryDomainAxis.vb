' Lays out the X axis of summary graphs as integer slots: one group per simulation, each holding a
' padding slot followed by one slot per output. It labels those slots either from the data
' source's output labels or from a manual month or year sequence. CalculateScaling must run before
' CalculateTickLabels, because it sets the range and tick count and decides the suppressed-padding
' and trend-overlay flags that the label routines read. CalculateZoneLabels groups the slots by
' simulation when there are at least two. Manual labeling settings are read in the constructor and
' written by Serialize in matching order, with a legacy single starting value kept alongside the
' separate month and year.
Option Explicit On
Option Strict On
Option Infer Off

Imports Galvator.DT.Graphing.Dialog

Friend Class SummaryDomainAxis
    Inherits GraphAxis
    Public Const MIN_NUM_TICKS As Integer = 2
    Public Const MAX_NUM_TICKS As Integer = 100

    Private m_SuppressBoundarySpaces As Boolean 'used in case of SummaryTrendGraph w/ 1 simulation
    Private m_TickLabelingIsAutomatic As Boolean
    Private m_TickLabelingUnitType As SummaryTickLabelUnit
    Private m_TickLabelingIncrement As Integer
    Private m_TickLabelStartingMonth As Byte
    Private m_TickLabelStartingYear As Integer
    ''' <summary>
    ''' Set by CalculateScaling when the range is widened to the requested range; it selects the
    ''' label routine in CalculateTickLabels.
    ''' </summary>
    Private m_TrendOverlayAxisMode As Boolean

    Friend Sub New(p_Graph As Graph, gr As GraphReader)
        MyBase.new(p_Graph, AxisType.Domain, AxisPosition.XAxis, MIN_NUM_TICKS, MAX_NUM_TICKS, False, True, False, gr)
        ManualScalingAllowed = False
        ' These defaults apply to new axes and to streams that predate the labeling fields:
        ' automatic labels, yearly unit, increment 1, starting month 1, and a starting year taken
        ' from today's date.
        m_TickLabelingIsAutomatic = True
        m_TickLabelingUnitType = SummaryTickLabelUnit.Year
        m_TickLabelingIncrement = 1
        m_TickLabelStartingMonth = 1
        m_TickLabelStartingYear = DateAndTime.Year(DateAndTime.Today)

        If gr Is Nothing Then Return
        Dim tempStartingYear As Integer
        ' Version 1005 and later store the automatic flag; the unit, legacy starting value and
        ' increment follow only when labeling is manual.
        If gr.Version >= 1005 Then
            m_TickLabelingIsAutomatic = gr.ReadBoolean()
            If Not m_TickLabelingIsAutomatic Then
                m_TickLabelingUnitType = CType(gr.ReadByte(), SummaryTickLabelUnit)
                tempStartingYear = gr.ReadInt32()
                m_TickLabelingIncrement = gr.ReadInt32()
            End If
        End If
        ' From version 1013 on, month and year are stored separately (for manual labeling only)
        ' and the legacy value read above is ignored.
        If gr.Version >= 1013 Then
            If Not m_TickLabelingIsAutomatic Then
                m_TickLabelStartingMonth = gr.ReadByte()
                m_TickLabelStartingYear = gr.ReadInt32()
            End If
        ElseIf Not m_TickLabelingIsAutomatic Then
            If m_TickLabelingUnitType = SummaryTickLabelUnit.Month Then
                m_TickLabelStartingMonth = CByte(tempStartingYear)
                m_TickLabelStartingYear = 0
            Else
                m_TickLabelStartingMonth = 1
                m_TickLabelStartingYear = tempStartingYear
            End If
        End If
    End Sub

    ''' <summary>
    ''' Write order mirrors the constructor's reads after the base data: the flag, then for manual
    ''' labeling the unit byte, legacy starting value, increment, month byte and year. The legacy
    ''' value is still written so the constructor's fixed read sequence stays aligned.
    ''' </summary>
    Friend Overrides Sub Serialize(ByVal gw As GraphWriter)
        MyBase.Serialize(gw)
        gw.Write(m_TickLabelingIsAutomatic)
        If Not m_TickLabelingIsAutomatic Then
            gw.Write(CByte(m_TickLabelingUnitType))
            Dim tempStartingValue As Integer
            ' The legacy value is the month for Month units and the year for Year units; any other
            ' unit throws.
            Select Case m_TickLabelingUnitType
                Case SummaryTickLabelUnit.Month
                    tempStartingValue = CInt(m_TickLabelStartingMonth)
                Case SummaryTickLabelUnit.Year
                    tempStartingValue = m_TickLabelStartingYear
                Case Else
                    Throw New ArgumentOutOfRangeException(m_TickLabelingUnitType.ToString)
            End Select
            gw.Write(tempStartingValue)
            gw.Write(m_TickLabelingIncrement)
            gw.Write(m_TickLabelStartingMonth)
            gw.Write(m_TickLabelStartingYear)
        End If
    End Sub

    Public Property TickLabelingIsAutomatic As Boolean
        Get
            Return m_TickLabelingIsAutomatic
        End Get
        Set(value As Boolean)
            ' Only flips the flag and keeps the stored manual values, so switching back to manual
            ' restores them.
            If value = m_TickLabelingIsAutomatic Then Return
            m_TickLabelingIsAutomatic = value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Public Property TickLabelingUnitType As SummaryTickLabelUnit
        Get
            Return m_TickLabelingUnitType
        End Get
        Set(value As SummaryTickLabelUnit)
            ' Returns early only when the value is unchanged and labeling is already manual.
            ' Setting this while automatic, even to the current value, switches labeling to manual
            ' and dirties the calculation.
            If value = m_TickLabelingUnitType And Not m_TickLabelingIsAutomatic Then Return
            m_TickLabelingIsAutomatic = False
            m_TickLabelingUnitType = value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Public Property TickLabelingStartingMonth As Byte
        Get
            Return m_TickLabelStartingMonth
        End Get
        Set(value As Byte)
            ' Same rule as TickLabelingUnitType: any assignment while automatic switches to manual
            ' labeling.
            If value = m_TickLabelStartingMonth And Not m_TickLabelingIsAutomatic Then Return
            m_TickLabelingIsAutomatic = False
            m_TickLabelStartingMonth = value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Public Property TickLabelingStartingYear As Integer
        Get
            Return m_TickLabelStartingYear
        End Get
        Set(value As Integer)
            ' Same rule as TickLabelingUnitType: any assignment while automatic switches to manual
            ' labeling.
            If value = m_TickLabelStartingYear And Not m_TickLabelingIsAutomatic Then Return
            m_TickLabelingIsAutomatic = False
            m_TickLabelStartingYear = value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Public Property TickLabelingIncrement As Integer
        Get
            Return m_TickLabelingIncrement
        End Get
        Set(value As Integer)
            ' Same rule as TickLabelingUnitType: any assignment while automatic switches to manual
            ' labeling.
            If value = m_TickLabelingIncrement And Not m_TickLabelingIsAutomatic Then Return
            m_TickLabelingIsAutomatic = False
            m_TickLabelingIncrement = value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Private ReadOnly Property SummaryDataSource As SummaryDataSource
        Get
            ' DirectCast expects the graph's GlobalDataSource to be a SummaryDataSource or
            ' Nothing; any other DataSource type makes it throw.
            Return DirectCast(Me.Graph.GlobalDataSource, SummaryDataSource)
        End Get
    End Property

    Friend Overrides Sub CalculateScaling(p_AxisRequest As AxisRequest, ByRef p_Minimum As Double, ByRef p_Maximum As Double, ByRef p_NumTicks As Integer, ByRef p_ScaleFactor As ScaleFactor)
        Dim theSummaryDataSource As SummaryDataSource = SummaryDataSource
        ' Log scale is rejected; the axis works only with linear slot positions.
        If LogScale Then Throw New InvalidOperationException("Axis doesn't support log scale.")
        ' Both mode flags are reset on every call, so an earlier overlay or suppression does not
        ' carry into labeling.
        m_TrendOverlayAxisMode = False
        m_SuppressBoundarySpaces = False

        ' Without a usable data source the axis falls back to ten ticks from 0 to 9, and
        ' CalculateTickLabels leaves them blank.
        If theSummaryDataSource Is Nothing OrElse Not theSummaryDataSource.IsValid Then
            p_Minimum = 0
            p_Maximum = 9
            p_NumTicks = 10
            p_ScaleFactor = ScaleFactor.None
            Return
        End If

        p_Minimum = 0
        ' Each simulation takes NumOutputs + 1 slots. For example, 3 outputs and 2 simulations
        ' give a maximum of 8 and 9 ticks at 0..8: slots 0 and 4 pad before each simulation and
        ' slot 8 is trailing padding.
        p_Maximum = (theSummaryDataSource.NumOutputs + 1) * theSummaryDataSource.NumSimulations
        p_NumTicks = CInt(p_Maximum + 1)
        p_ScaleFactor = ScaleFactor.None

        'single simulation with several outputs -> leave out the padding spaces
        'only the SummaryTrendGraph is allowed to suppress these padding spaces
        If TypeOf Graph Is SummaryTrendGraph And theSummaryDataSource.NumSimulations = 1 And theSummaryDataSource.NumOutputs > 1 Then
            m_SuppressBoundarySpaces = True
            p_Minimum += 1
            p_Maximum -= 1
            p_NumTicks -= 2
        End If

        ' Overlay mode needs a SummaryTrendGraph with more than three curves, a single simulation
        ' and automatic output labels, and a request reaching or passing either bound. The range
        ' then grows to cover the request with one tick per integer, and NiceTickSpacing takes
        ' over once that would exceed ten ticks.
        If TypeOf Graph Is SummaryTrendGraph And Graph.Curves.Count > 3 And theSummaryDataSource.NumSimulations = 1 Then
            If SummaryDataSource.AutomaticOutputLabels Then
                If p_AxisRequest.Minimum <= p_Minimum Or p_AxisRequest.Maximum >= p_Maximum Then
                    m_TrendOverlayAxisMode = True
                    p_Minimum = Math.Min(p_Minimum, p_AxisRequest.Minimum)
                    p_Maximum = Math.Max(p_Maximum, p_AxisRequest.Maximum)
                    p_NumTicks = CInt(p_Maximum - p_Minimum + 1)
                    If p_NumTicks > 10 Then NiceTickSpacing(p_Minimum, p_Maximum, False, False, p_Minimum, p_Maximum, p_NumTicks)
                End If
            End If
        End If

    End Sub

    Friend Overrides Function CalculateTickLabels(p_TickValues() As Double) As String()
        ' All labels start empty, so padding slots and the invalid-source case render as blank
        ' ticks.
        Dim theTickLabels(NumTicks - 1) As String
        For Index As Integer = 0 To NumTicks - 1
            theTickLabels(Index) = ""
        Next

        Dim theSummaryDataSource As SummaryDataSource = SummaryDataSource
        If theSummaryDataSource IsNot Nothing AndAlso theSummaryDataSource.IsValid Then
            If m_TrendOverlayAxisMode Then
                CalculateTickLabels_TrendOverlayMode(theTickLabels)
            Else
                CalculateTickLabels_StandardMode(theTickLabels)
            End If
        End If

        Return theTickLabels
    End Function
    Private Sub CalculateTickLabels_StandardMode(ByVal p_TickLabels() As String)
        Dim l_TickLabels(NumTicks - 1) As String
        Dim theSummaryDataSource As SummaryDataSource = SummaryDataSource
        Dim theOutputLabels() As String
        Dim SimIndex As Integer
        Dim OutputIndex As Integer
        Dim TickLabelIndex As Integer

        ' TickLabelIndex starts at 0 and is advanced once before each simulation to skip its
        ' padding slot, except for the first simulation when padding is suppressed. The output
        ' labels are then written in order for every simulation.
        If m_TickLabelingIsAutomatic Then
            theOutputLabels = theSummaryDataSource.OutputLabels
            For SimIndex = 0 To theSummaryDataSource.NumSimulations - 1
                If SimIndex <> 0 Or Not m_SuppressBoundarySpaces Then
                    TickLabelIndex += 1
                End If
                For OutputIndex = 0 To theSummaryDataSource.NumOutputs - 1
                    p_TickLabels(TickLabelIndex) = theOutputLabels(OutputIndex)
                    TickLabelIndex += 1
                Next
            Next
        Else
            For SimIndex = 0 To theSummaryDataSource.NumSimulations - 1
                If SimIndex <> 0 Or Not m_SuppressBoundarySpaces Then
                    TickLabelIndex += 1
                End If

                'now go along outputs within the time period
                Dim outputIteratedValue As Integer
                Select Case m_TickLabelingUnitType
                    Case SummaryTickLabelUnit.Month
                        For OutputIndex = 0 To theSummaryDataSource.NumOutputs - 1
                            ' Month numbers run past 12 into later years. Starting month 11 with
                            ' increment 1 gives 11, 12, 13 for outputs 0–2, and the suffix adds
                            ' (13 - 1) \ 12 = 1 to the starting year for the third. A starting
                            ' year of 0 omits the suffix, and each simulation restarts from the
                            ' starting month.
                            outputIteratedValue = m_TickLabelStartingMonth + OutputIndex * m_TickLabelingIncrement
                            p_TickLabels(TickLabelIndex) = DateSuppoort.MonthString(Graph, outputIteratedValue)
                            If m_TickLabelStartingYear <> 0 Then
                                p_TickLabels(TickLabelIndex) &= " " & (m_TickLabelStartingYear + ((outputIteratedValue - 1) \ 12))
                            End If
                            TickLabelIndex += 1
                        Next
                    Case SummaryTickLabelUnit.Year
                        For OutputIndex = 0 To theSummaryDataSource.NumOutputs - 1
                            ' Yearly labels count from the starting year by the increment; for
                            ' example, start 10 with increment 2 gives 10, 12, 14.
                            outputIteratedValue = m_TickLabelStartingYear + OutputIndex * m_TickLabelingIncrement
                            p_TickLabels(TickLabelIndex) = outputIteratedValue.ToString
                            TickLabelIndex += 1
                        Next
                    Case Else
                        Throw New ArgumentOutOfRangeException(m_TickLabelingUnitType.ToString)
                End Select
            Next
        End If 'of manual vs auto
    End Sub
    Private Sub CalculateTickLabels_TrendOverlayMode(ByVal p_TickLabels() As String)
        Dim theIndex As Integer
        Dim transformedValue As Integer
        Dim valueNext As Integer
        Dim tickNext As Integer
        ' Overlay labels are looked up by integer position, which is recovered from each tick
        ' index through Minimum and TickInterval and rounded with CInt.
        Dim theTrendOverlayLabels As Dictionary(Of Integer, String) = SummaryDataSource.TrendOverlayLabels

        'what if labels need to be manually assigned?
        If m_TickLabelingIsAutomatic Then
            ' Without a label map, ticks show their position numbers; with a map, only positions
            ' found in it get text and the rest stay blank.
            If theTrendOverlayLabels Is Nothing Then
                For tickNext = 0 To NumTicks - 1
                    transformedValue = CInt(Minimum + tickNext * TickInterval)
                    p_TickLabels(tickNext) = transformedValue.ToString()
                Next
            Else
                For tickNext = 0 To NumTicks - 1
                    transformedValue = CInt(Minimum + tickNext * TickInterval)
                    If theTrendOverlayLabels.ContainsKey(transformedValue) Then
                        p_TickLabels(tickNext) = theTrendOverlayLabels.Item(transformedValue)
                    End If
                Next
            End If
        Else
            For tickNext = 0 To NumTicks - 1
                transformedValue = CInt(Minimum + tickNext * TickInterval)
                Select Case m_TickLabelingUnitType
                    Case SummaryTickLabelUnit.Month
                        ' Months are counted as one running number from month 1 of year 0, with
                        ' position 1 at the starting month. For example, starting month 11,
                        ' starting year 10, increment 1 and position 3 give 11 + 120 + 2 = 133,
                        ' and (133 - 1) \ 12 = 11 becomes the year suffix.
                        valueNext = m_TickLabelStartingMonth + m_TickLabelStartingYear * 12 + (transformedValue - 1) * m_TickLabelingIncrement
                        theIndex = (valueNext - 1) \ 12
                        p_TickLabels(tickNext) = DateSuppoort.MonthString(Graph, valueNext)
                        If m_TickLabelStartingYear <> 0 Then p_TickLabels(tickNext) &= " " & theIndex
                    Case SummaryTickLabelUnit.Year
                        ' Position 1 maps to the starting year, and each further position adds the
                        ' increment.
                        theIndex = m_TickLabelStartingYear + (transformedValue - 1) * m_TickLabelingIncrement
                        p_TickLabels(tickNext) = theIndex.ToString
                    Case Else
                        Throw New ArgumentOutOfRangeException(m_TickLabelingUnitType.ToString)
                End Select
            Next
        End If 'automatic vs non automatic

    End Sub

    Friend Overrides Function CalculateZoneLabels() As ZoneLabel()
        Dim theSummaryDataSource As SummaryDataSource = SummaryDataSource
        If theSummaryDataSource Is Nothing OrElse Not theSummaryDataSource.IsValid Then Return Nothing

        ' Zones are produced only for two or more simulations; a single simulation gets no zone
        ' labels.
        If theSummaryDataSource.NumSimulations < 2 Then
            Return Nothing
        End If

        Dim theSimulationLabels As String() = theSummaryDataSource.SimulationLabels
        Dim numEntriesPerSim As Integer = theSummaryDataSource.NumOutputs + 1
        Dim theZoneLabels(theSummaryDataSource.NumSimulations - 1) As ZoneLabel
        For simIndex As Integer = 0 To theSummaryDataSource.NumSimulations - 1
            ' Each zone spans one simulation's NumOutputs + 1 slots, padding included; with 3
            ' outputs, simulation index 1 covers 4 to 8 and is tagged "#2".
            Dim l_Minimum As Double = simIndex * numEntriesPerSim
            Dim l_Maximum As Double = l_Minimum + numEntriesPerSim
            theZoneLabels(simIndex) = New ZoneLabel(l_Minimum, l_Maximum, theSimulationLabels(simIndex), "#" & (simIndex + 1))
        Next
        Return theZoneLabels
    End Function

    Friend Overrides Sub ConstructOptionsDialog(theDialog As OptionsDialog)
        ' Adds only the X axis tab; this override does not call the base ConstructOptionsDialog.
        theDialog.AddDialogTab(Graph.GetString("OptionsDialog_TabName_XAxis"),
             New SummaryDomainAxisOptionsControl(Me))
    End Sub
End Class
