' Holds and works out one graph axis. It stores the axis's display, scaling and formatting
' options, reads and writes them in the graph file format, computes tick values and labels, lays
' out the axis band around the plot area and draws it. The owning graph drives it in order.
' Calculate fills tick values, labels, rounding increments and the title from the options and the
' subclass's CalculateScaling and CalculateTickLabels. ResetLayoutState, PerformInitialLayout and
' PerformFinalLayout then size the band and set the linear or log transform that Draw and the
' Transform methods rely on. Option setters report changes to the graph through AddDirt:
' Calculation when ticks or titles change, Layout when only appearance does.
Imports System.Drawing
Imports Galvator.DecisionTools.Core
Imports Galvator.DecisionTools.Graphing.Layout

<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> Partial Public MustInherit Class GraphAxis
    Implements IDisposable, IFormatGraphLayoutText

#Region "Constants"

    ''' <summary>
    ''' Bounds of the numeric scale factors. A ScaleFactor value inside -100..100 is used directly
    ''' as a power-of-ten exponent, while the code treats any value outside this range as a named
    ''' factor that must be a defined member of the enum.
    ''' </summary>
    Public Const MIN_SCALE_FACTOR As Integer = -100
    Public Const MAX_SCALE_FACTOR As Integer = 100
    ''' <summary>
    ''' Tick mark length and the gap beside it, in pixels at a DPI scale of 1. PerformInitialLayout
    ''' multiplies them by the graph's DPIScaleFactor.
    ''' </summary>
    Const TICK_MARK_LENGTH As Integer = 4
    Const TICK_MARK_SPACE As Integer = 2
    ''' <summary>
    ''' Must equal the number of cases in NiceTimeIncrement, since both date helpers loop over
    ''' indices 1 through this count.
    ''' </summary>
    Const NUM_NICE_TIME_INCREMENTS As Integer = 18

    ''' <summary>
    ''' Time spans in days, the unit of the OLE Automation date values that the date code converts
    ''' with Date.FromOADate and ToOADate; one second is 1/86400 of a day.
    ''' </summary>
    Public Const oneSecond As Double = 1 / (24 * 60 * 60)
    Public Const oneMinute As Double = 1 / (24 * 60)
    Public Const oneHour As Double = 1 / 24
    Public Const oneDay As Double = 1
    Public Const oneYear As Double = 365.25

#End Region

#Region "Constructors"

    ''' <summary>
    ''' Builds an axis from defaults or, when a reader is given, from the graph file. The axis's
    ''' block is found through the offset table entry for its position, and if that seek fails the
    ''' reader is dropped so defaults are used. A reader combined with SecondaryYAxis throws,
    ''' because only the X and Y entries are looked up.
    ''' </summary>
    Friend Sub New(
        ByVal p_Graph As Graph,
        ByVal p_AxisType As AxisType,
        ByVal p_AxisPosition As AxisPosition,
        ByVal p_MinimumNumTicks As Integer,
        ByVal p_MaximumNumTicks As Integer,
        ByVal p_NamedScaleFactorsAllowed As Boolean,
        ByVal p_LabelTruncationAllowed As Boolean,
        ByVal p_LogScalingAllowed As Boolean,
        ByVal gr As GraphReader)
        ' Both enums are checked before anything is stored, so an undefined position never reaches
        ' the Select Case blocks used in layout and drawing.
        If Not [Enum].IsDefined(GetType(AxisType), p_AxisType) Then Throw New ArgumentOutOfRangeException("AxisType")
        If Not [Enum].IsDefined(GetType(AxisPosition), p_AxisPosition) Then Throw New ArgumentOutOfRangeException("AxisPosition")
        '
        m_Graph = p_Graph
        m_AxisType = p_AxisType
        m_AxisPosition = p_AxisPosition
        m_MinimumNumTicks = p_MinimumNumTicks
        m_MaximumNumTicks = p_MaximumNumTicks
        '
        m_NamedScaleFactorsAllowed = p_NamedScaleFactorsAllowed
        m_LabelTruncationAllowed = p_LabelTruncationAllowed
        m_LogScalingAllowed = p_LogScalingAllowed
        ' Manual scaling starts allowed; the ManualScalingAllowed setter is the only member here
        ' that turns it off.
        m_ManualScalingAllowed = True
        '
        If gr IsNot Nothing Then
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    If Not gr.SeekOffset(OffsetTableItem.XAxis) Then
                        gr = Nothing
                    End If
                Case AxisPosition.YAxis
                    If Not gr.SeekOffset(OffsetTableItem.YAxis) Then
                        gr = Nothing
                    End If
                Case Else
                    Throw New EnumerationException(m_AxisPosition)
            End Select
        End If
        '
        InitializeStandardProperties(gr, False)
        m_DateScaling = False
        ' Files older than v1_0_Beta1_Release hold no date flag, so date scaling stays off for
        ' them.
        If gr IsNot Nothing AndAlso gr.Version >= FileVersion.v1_0_Beta1_Release Then m_DateScaling = gr.ReadBoolean()
        If gr IsNot Nothing AndAlso gr.Version >= FileVersion.v1_2_Final Then
            ' From v1_2_Final the remaining fields sit in a sized block. The end offset read here
            ' lets AdvanceToBlockEnd skip any trailing fields this code does not read.
            Dim endOfBlockOffset As Integer = gr.ReadBlockOffset(False)
            ' Between v1_2_m12 and v1_4_m6 the horizontal-label flag is present only when
            ' formatting was custom; from v1_4_m6 it is always present, matching what Serialize
            ' writes. VB's And and Or evaluate both sides here.
            If (gr.Version >= FileVersion.v1_2_m12 And Not m_FormattingIsAutomatic) Or gr.Version >= FileVersion.v1_4_m6 Then
                m_ForceHorizontalTickLabels = gr.ReadBoolean()
            End If
            If gr.Version >= FileVersion.v1_4_m6 Then
                m_LogScale = gr.ReadBoolean()
                ' A stored log-scale flag is dropped when the axis was built without log scaling
                ' allowed.
                If Not m_LogScalingAllowed Then m_LogScale = False
            End If
            gr.AdvanceToBlockEnd(endOfBlockOffset)
        End If
        ' Layout regions are created last because their text orientation depends on
        ' m_AxisPosition.
        InitializeLayoutRegions()

    End Sub

#End Region

#Region "Serialization"

    ''' <summary>
    ''' Writes the axis in the exact order the constructor reads it: offset table entry, standard
    ''' properties, date flag, then a block holding the horizontal-label and log-scale flags. Both
    ''' block flags are written unconditionally, which is what the v1_4_m6-and-later read path
    ''' expects. A new field belongs inside the block, before SetBlockMarker, so a reader that does
    ''' not know it can skip it. A SecondaryYAxis has no offset entry here and throws.
    ''' </summary>
    Friend Overridable Sub Serialize(ByVal gw As GraphWriter)

        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                gw.WriteCurrentOffset(OffsetTableItem.XAxis)
            Case AxisPosition.YAxis
                gw.WriteCurrentOffset(OffsetTableItem.YAxis)
            Case Else
                Throw New EnumerationException(m_AxisPosition)
        End Select
        SerializeStandardProperties(gw)
        gw.Write(m_DateScaling)
        ' The marker reserved here is filled in by SetBlockMarker once the block's contents are
        ' written, giving the reader the end offset it passes to AdvanceToBlockEnd.
        Dim blockMarker As Integer = gw.ReserveBlockMarker(False)
        gw.Write(m_ForceHorizontalTickLabels)
        gw.Write(m_LogScale)
        gw.SetBlockMarker(blockMarker, False)

    End Sub

    ''' <summary>
    ''' Returns the standard properties to their defaults. The fonts are disposed before
    ''' InitializeStandardProperties creates new ones, and passing True keeps m_AutomaticTitleText.
    ''' The date flag, horizontal-label flag, manual-scaling permission and any custom autoscaling
    ''' are left as they were. Calculated ticks and labels are cleared so the next Calculate
    ''' rebuilds them.
    ''' </summary>
    Friend Sub RestoreDefaults()
        DisposeManagedResources()
        InitializeStandardProperties(Nothing, True)
        ResetCalculationState()
    End Sub

#End Region

#Region "Properties"

    Public ReadOnly Property Graph As Graph
        Get
            Return m_Graph
        End Get
    End Property

    Friend ReadOnly Property AxisType As AxisType
        Get
            Return m_AxisType
        End Get
    End Property

    Public ReadOnly Property AxisPosition As AxisPosition
        Get
            Return m_AxisPosition
        End Get
    End Property

    Public ReadOnly Property NamedScaleFactorsAllowed As Boolean
        Get
            Return m_NamedScaleFactorsAllowed
        End Get
    End Property

    ''' <summary>
    ''' Turning manual scaling off also forces ScalingIsAutomatic to True through its setter, which
    ''' adds calculation dirt; turning it back on leaves the scaling mode unchanged. While it is
    ''' off, the Minimum, Maximum, NumTicks, NumTicksIsAutomatic and ScaleFactor setters and
    ''' SetManualScaling throw.
    ''' </summary>
    Public Property ManualScalingAllowed As Boolean

        Get
            Return m_ManualScalingAllowed
        End Get
        Set(ByVal value As Boolean)
            If value <> m_ManualScalingAllowed Then
                m_ManualScalingAllowed = value
                If Not m_ManualScalingAllowed Then ScalingIsAutomatic = True
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

#End Region

#Region "Fields"

    Private m_Disposed As Boolean
    Private m_Graph As Graph
    Private m_AxisType As AxisType
    Private m_AxisPosition As AxisPosition
    ''' <summary>
    ''' Allowed tick count range, checked by the NumTicks setter and DefineCustomAutoscaling.
    ''' Calculate sets a linear tick count outside it to 0, which leaves the axis with no ticks.
    ''' </summary>
    Private m_MinimumNumTicks As Integer
    Private m_MaximumNumTicks As Integer
    Private m_NamedScaleFactorsAllowed As Boolean
    ''' <summary>
    ''' When True, tick label depth is capped during initial layout and labels are trimmed with an
    ''' ellipsis when drawn.
    ''' </summary>
    Private m_LabelTruncationAllowed As Boolean

#End Region

#Region "Abstract Methods"

    ''' <summary>
    ''' Implemented per axis type to work out the scaling. Calculate passes its own minimum,
    ''' maximum, tick count and scale factor fields by reference, so the override writes the axis
    ''' state directly. It is called whenever custom autoscaling is not in effect, including under
    ''' manual scaling, where it receives the manual values.
    ''' </summary>
    Friend MustOverride Sub CalculateScaling(
        ByVal p_AxisRequest As AxisRequest,
        ByRef p_AxisMinimum As Double,
        ByRef p_AxisMaximum As Double,
        ByRef p_AxisNumTicks As Integer,
        ByRef p_ScaleFactor As ScaleFactor
    )

    ''' <summary>
    ''' Must return at least one label per tick value, because layout and drawing index the result
    ''' from 0 to m_NumTicks - 1.
    ''' </summary>
    Friend MustOverride Function CalculateTickLabels(ByVal p_TickValues As Double()) As String()

    Friend MustOverride Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)

#End Region

#Region "Shared Methods"

    '
    ' Warning!!! All methods used in this shared code must declared as Shared.
    '
    ' NiceTickSpacing function. This function takes in dataMin and dataMax
    ' and returns a chartMin, chartMax, and number of ticks.
    ' The min/max values are chosen so that:
    ' a) all points fall within the chart area
    ' b) optionally, the min and max do not fall "exactly" on the
    '    min or max data values.
    ' c) the tick values will fall on numbers that are easy to read
    '
    '
    Friend Shared Sub NiceTickSpacing(
        dataMin As Double,
        dataMax As Double,
        requireMinGap As Boolean,
        requireMaxGap As Boolean,
        ByRef chartMin As Double,
        ByRef chartMax As Double,
        ByRef numTicks As Integer
    )

        ' exp is the decade of the padded range: a range of 44 gives log10 of about 1.64 and exp =
        ' 1.
        Dim exp As Integer

        ' Non-finite or reversed input throws. Equal values are widened instead so the range is
        ' never zero: by 10% each way, so 20 becomes 18..22, or by 0.5 each way around 0.
        If Double.IsInfinity(dataMin) Or Double.IsNaN(dataMin) Then
            Throw New ArgumentException("DataMin")
        End If
        If Double.IsInfinity(dataMax) Or Double.IsNaN(dataMax) Then
            Throw New ArgumentException("DataMax")
        End If
        If dataMax < dataMin Then
            Throw New ArgumentException("DataMin/DataMax")
        End If
        If dataMin = dataMax Then
            If dataMin <> 0 Then
                dataMin = dataMin - 0.1 * Math.Abs(dataMin)
                dataMax = dataMax + 0.1 * Math.Abs(dataMax)
            Else
                dataMin = dataMin - 0.5
                dataMax = dataMax + 0.5
            End If
        End If

        '
        ' To get the x axis to start or end at at point 0 instead
        ' of min - MinorIncrement /100, set dataMin ccordingly.
        '
        Dim range As Double = dataMax - dataMin
        ' Optional gaps push a data end out by a thousandth of the range so the snapped bounds
        ' fall outside the data. An end left at exactly zero is nudged to the smallest double, so
        ' Floor or Ceiling carries it one increment past zero instead of stopping on it.
        If requireMinGap Then
            dataMin = dataMin - range / 1000
            If dataMin = 0 Then dataMin = -Double.Epsilon
        End If
        If requireMaxGap Then
            dataMax = dataMax + range / 1000
            If dataMax = 0 Then dataMax = Double.Epsilon
        End If
        range = dataMax - dataMin
        '
        ' Set up the exp value for the ticks calculations
        '
        On Error Resume Next
        ' Rounding to 10 places before Floor keeps a computed log such as 2.9999999999 for a range
        ' of 1000 from dropping a decade. If the range overflowed to infinity, CInt fails, Err is
        ' set under the Resume Next handler, and control falls through to the default spacing at
        ' the end.
        exp = CInt(Math.Floor(Math.Round(Math.Log10(range), 10)))
        '
        ' set up major and minor increments for the ticks calculations
        '
        If Err.Number = 0 Then
            On Error GoTo 0
            Dim x2 As Double
            ' x2 is the range scaled into [1, 10). Up to 2 uses steps of 0.2 of the decade, up to
            ' 5 steps of 0.5, and above that a whole decade, giving between about 4 and 10
            ' intervals.
            x2 = range / Math.Pow(10, exp)
            Dim MajorIncrement As Double
            Select Case x2
                Case Is <= 2 : MajorIncrement = (1 / (1 / 0.2)) * Math.Pow(10, exp)
                Case Is <= 5 : MajorIncrement = (1 / (1 / 0.5)) * Math.Pow(10, exp)
                Case Else : MajorIncrement = 1 * Math.Pow(10, exp)
            End Select
            '
            ' Tick spacing calculations
            ' 1) Start/end at some multiple of the increment
            ' 2) Force some number of ticks, starting and ending on multiples of increments
            ' 3) If necessary, add a gap for best readability
            '
            If MajorIncrement > 0 Then
                ' Bounds snap outward to multiples of the increment. Data 3..47 has range 44, exp
                ' 1, x2 4.4 and increment 5, so the chart runs 0..50 with 1 + 50/5 = 11 ticks.
                chartMin = Math.Floor(dataMin / MajorIncrement) * MajorIncrement
                chartMax = Math.Ceiling(dataMax / MajorIncrement) * MajorIncrement
                ' If both bounds snap to the same multiple the result is rejected and the default
                ' spacing below is used.
                If chartMin <> chartMax Then
                    numTicks = CInt(1 + (chartMax - chartMin) / MajorIncrement)
                    Return
                End If
            End If
        End If

        '
        ' Default Tick spacing
        '
        chartMin = dataMin
        chartMax = dataMax
        If requireMinGap Then chartMin = chartMin - (dataMax - dataMin) / 10
        If requireMaxGap Then chartMax = chartMax + (dataMax - dataMin) / 10
        numTicks = 10
        Return


    End Sub

    ''' <summary>
    ''' Chooses a tick count for fixed bounds that will not be moved. If NiceTickSpacing without
    ''' gaps reproduces the bounds exactly, its count is used: 0..7 gives increment 1 and 8 ticks.
    ''' Otherwise each count from 5 to 12 spaces ticks evenly between the bounds and averages
    ''' DoubleUtil.FinalDigitOrder over the interior ticks. The count with the highest average wins,
    ''' and on an equal average the count found first stays.
    ''' </summary>
    Friend Shared Function NiceTickCount(p_FixedMinimum As Double, p_FixedMaximum As Double) As Integer

        Dim niceFixedMinimum As Double        'Nice minimum value with tick interval applied
        Dim niceFixedMaximum As Double        'Nice maximum value with tick interval applied
        Dim numTicks As Integer
        Dim FixedRange As Double
        Dim BestDigitCount As Integer
        Dim BestTickCount As Integer
        Dim tickCount As Integer
        Dim tickIncrement As Double
        Dim currentDigitCount, currentPos As Integer
        Dim currentTick As Double
        '
        ' Figure out the chart min and max based on the fixed min and max
        '
        NiceTickSpacing(p_FixedMinimum, p_FixedMaximum, False, False,
                        niceFixedMinimum, niceFixedMaximum, numTicks)
        If niceFixedMinimum = p_FixedMinimum And niceFixedMaximum = p_FixedMaximum Then
            Return numTicks
        End If
        '
        FixedRange = p_FixedMaximum - p_FixedMinimum
        ' Starts far below any average so the first candidate, 5 ticks, is always taken.
        BestDigitCount = -1000
        For tickCount = 5 To 12     'We like 5-12 ticks
            tickIncrement = FixedRange / (tickCount - 1)        'Get tick increment which satisfies this tick count
            'Step through each tick which comes between the calculated minimum and maximum
            'and add up all the digits in those tick labels
            currentDigitCount = 0
            For currentPos = 2 To tickCount - 1
                currentTick = p_FixedMinimum + (currentPos - 1) * tickIncrement
                currentDigitCount = currentDigitCount + DoubleUtil.FinalDigitOrder(currentTick)
            Next
            ' CInt rounds the average to a whole number, so counts whose averages differ only in
            ' the fraction compare as equal.
            currentDigitCount = CInt(currentDigitCount / (tickCount - 2))
            If currentDigitCount > BestDigitCount Or
                currentDigitCount = BestDigitCount And Math.Abs(currentDigitCount - 8) < Math.Abs(BestDigitCount - 8) Then
                BestTickCount = tickCount
                BestDigitCount = currentDigitCount
            End If
        Next

        Return BestTickCount

    End Function

    ''' <summary>
    ''' Date version of NiceTickSpacing, for OLE Automation date values counted in days. A zero
    ''' range gives whole days two either side: 100.5 yields 98..103 with 6 ticks. Spans over five
    ''' average years are ticked in whole years, spans of five days or more use ordinary numeric
    ''' spacing, and shorter spans snap to a clock-friendly increment from NiceTimeIncrement.
    ''' </summary>
    Friend Shared Sub NiceTickSpacing_DateFormat(
        dataMin As Double,
        dataMax As Double,
        requireMinGap As Boolean,
        requireMaxGap As Boolean,
        ByRef chartMin As Double,
        ByRef chartMax As Double,
        ByRef numTicks As Integer
    )

        Dim range As Double

        If Double.IsInfinity(dataMin) Or Double.IsNaN(dataMin) Then
            Throw New ArgumentException("DataMin")
        End If
        If Double.IsInfinity(dataMax) Or Double.IsNaN(dataMax) Then
            Throw New ArgumentException("DataMax")
        End If
        If dataMax < dataMin Then
            Throw New ArgumentException("DataMin/DataMax")
        End If

        range = dataMax - dataMin

        '
        ' Special case where range=0
        '
        If range = 0 Then
            chartMin = Math.Floor(dataMin - 2)
            chartMax = Math.Ceiling(dataMax + 2)
            numTicks = CInt(chartMax - chartMin + 1)
            Return
        End If

        If range > 365.25 * 5 Then
            '
            ' Range>5 years
            '
            dataMin = Date.FromOADate(dataMin).Year
            dataMax = Date.FromOADate(dataMax).Year + 1
            NiceTickSpacing(dataMin, dataMax, False, False,
                            chartMin, chartMax, numTicks)
            chartMin = DateSerial(CInt(chartMin), 1, 1).ToOADate
            chartMax = DateSerial(CInt(chartMax), 1, 1).ToOADate
            Return
        End If

        ' Spans from five days up to five years use ordinary numeric spacing on the day values,
        ' honouring the gap flags.
        If range >= 5 Then
            '
            ' Range 5 days-5 years
            ' Do normal ticks spacing
            '
            NiceTickSpacing(dataMin, dataMax, requireMinGap, requireMaxGap, chartMin, chartMax, numTicks)
            Return
        End If

        '
        ' Special case where range=0 or range<5 days
        '
        If range = 0 Then
            dataMin = dataMin - 10
            dataMax = dataMax + 10
            range = dataMax - dataMin
        End If
        ' Short spans get a larger gap than numeric spacing, a twenty-fifth of the range at each
        ' requested end, with the same nudge off exact zero.
        If requireMinGap Then
            dataMin = dataMin - range / 25
            If dataMin = 0 Then dataMin = -Double.Epsilon
        End If
        If requireMaxGap Then
            dataMax = dataMax + range / 25
            If dataMax = 0 Then dataMax = Double.Epsilon
        End If
        range = dataMax - dataMin
        ' Bounds snap to the chosen time increment, the upper one always moving to the next
        ' multiple and taken back when the data already ended on one. For 10.0 to 10.3 days with
        ' no gaps, one hour is chosen because ten hours is the first tenfold step above 0.3 days.
        ' The chart then runs from 10 to 248/24 days with 1 + 8 = 9 ticks.
        Dim timeSpacing As Double = GetNiceRoundedDateSubDivider(range)
        chartMin = Int(dataMin / timeSpacing) * timeSpacing
        chartMax = (Int(dataMax / timeSpacing) + 1) * timeSpacing
        If chartMax - dataMax = timeSpacing Then chartMax = dataMax
        ' A zero-width result cannot be ticked, so it throws rather than returning a degenerate
        ' axis.
        If chartMin = chartMax Then
            Throw New InvalidOperationException("ChartMin=ChartMax")
        End If
        numTicks = 1 + CInt((chartMax - chartMin) / timeSpacing)

    End Sub

    ''' <summary>
    ''' Returns the finest NiceTimeIncrement whose tenfold value exceeds theScale, so about ten or
    ''' fewer steps cover it. For example, 0.3 days gives one hour, since 30 minutes times 10 is
    ''' only about 0.21 days. Below five days the 12-hour entry always qualifies; at five days or
    ''' more the loop is skipped and one day is returned. Calculate also uses it to derive date
    ''' rounding increments.
    ''' </summary>
    Private Shared Function GetNiceRoundedDateSubDivider(theScale As Double) As Double

        Dim i As Integer
        Dim timeSpacing As Double
        Dim tickSpacing As Double

        If theScale < 5.0 Then   '  5 days
            i = 1
            Do
                tickSpacing = NiceTimeIncrement(i)
                If theScale < 10 * tickSpacing Then
                    timeSpacing = tickSpacing
                    Exit Do
                End If
                i = i + 1
            Loop While i <= NUM_NICE_TIME_INCREMENTS
        End If
        '
        ' No finer increment fits, so use one day
        '
        If timeSpacing = 0 Then timeSpacing = oneDay    '  One day
        Return timeSpacing

    End Function


    ''' <summary>
    ''' Ladder of clock-friendly increments in days, finest first, from one second to twelve hours;
    ''' an index outside 1 to 18 returns the default 0.
    ''' </summary>
    Private Shared Function NiceTimeIncrement(index As Integer) As Double

        Select Case index

            Case 1 : NiceTimeIncrement = oneSecond         '  1 second
            Case 2 : NiceTimeIncrement = oneSecond * 2
            Case 3 : NiceTimeIncrement = oneSecond * 5
            Case 4 : NiceTimeIncrement = oneSecond * 10
            Case 5 : NiceTimeIncrement = oneSecond * 15
            Case 6 : NiceTimeIncrement = oneSecond * 30
            Case 7 : NiceTimeIncrement = oneMinute         ' 1 minute
            Case 8 : NiceTimeIncrement = oneMinute * 2
            Case 9 : NiceTimeIncrement = oneMinute * 5
            Case 10 : NiceTimeIncrement = oneMinute * 10
            Case 11 : NiceTimeIncrement = oneMinute * 15
            Case 12 : NiceTimeIncrement = oneMinute * 30
            Case 13 : NiceTimeIncrement = oneHour          ' 1 hour
            Case 14 : NiceTimeIncrement = oneHour * 2
            Case 15 : NiceTimeIncrement = oneHour * 3
            Case 16 : NiceTimeIncrement = oneHour * 4
            Case 17 : NiceTimeIncrement = oneHour * 6
            Case 18 : NiceTimeIncrement = oneHour * 12

        End Select

    End Function

    ''' <summary>
    ''' Date version of NiceTickCount. If NiceTickSpacing_DateFormat reproduces the bounds, its
    ''' count is used. Otherwise increments are tried from twelve hours down to one second, and the
    ''' first one giving 5 to 12 ticks and dividing both bounds exactly is taken; if none fits, 5 is
    ''' returned. For a 6-hour span, the 12-, 6- and 4-hour steps give 2 ticks, 3 hours gives 3, 2
    ''' hours gives 4 and one hour gives 7, accepted when both bounds are whole hours.
    ''' </summary>
    Friend Shared Function NiceTickCount_DateFormat(axisMin As Double, axisMax As Double) As Integer

        Dim rng As Double
        Dim testTickCount As Integer
        Dim niceNumTicks As Integer
        Dim niceAxisMin As Double
        Dim niceAxisMax As Double
        Dim incr As Double
        Dim incrNum As Integer

        rng = axisMax - axisMin

        NiceTickSpacing_DateFormat(axisMin, axisMax, False, False, niceAxisMin, niceAxisMax, niceNumTicks)
        If niceAxisMin = axisMin And niceAxisMax = axisMax Then Return niceNumTicks

        'Set up loop for all possible options
        For incrNum = NUM_NICE_TIME_INCREMENTS To 1 Step -1
            'Loop normally would go from increment 1 to 18
            'Take those which match up (ie 1 hr would align so you could have a tick every hour).  
            'Step down until find the level of precision you want (min 5 ticks, max 12 ticks)
            incr = NiceTimeIncrement(incrNum)
            On Error Resume Next
            testTickCount = CInt(rng / incr + 1)
            On Error GoTo 0
            If testTickCount >= 5 And testTickCount <= 12 Then
                ' DoubleUtil.IsIntegral on both bound-to-increment ratios requires the ticks to
                ' land on whole multiples of the increment, for example on whole hours.
                If DoubleUtil.IsIntegral(axisMin / incr, False) And DoubleUtil.IsIntegral(axisMax / incr, False) Then Return testTickCount
            End If
        Next

        Return 5

    End Function

    ''' <summary>
    ''' Looks up the localized display name stored under ScaleFactor_Name_ followed by the member
    ''' name; for a value that is not a defined member, ToString gives its number instead.
    ''' </summary>
    Friend Shared Function ScaleFactorEnumToText(p_Graph As Graph, theValue As ScaleFactor) As String
        Return p_Graph.GetString("ScaleFactor_Name_" & theValue.ToString)
    End Function

    ''' <summary>
    ''' Reverse lookup by display name, case-insensitive through UCase. Only defined enum members
    ''' are tried, so an undefined numeric factor cannot be parsed, and an unmatched name throws
    ''' ArgumentException.
    ''' </summary>
    Friend Shared Function ScaleFactorTextToEnum(p_Graph As Graph, scaleFactorString As String) As ScaleFactor
        Dim i As ScaleFactor
        scaleFactorString = UCase(scaleFactorString)
        For Each i In [Enum].GetValues(GetType(ScaleFactor))
            If UCase(ScaleFactorEnumToText(p_Graph, i)) = scaleFactorString Then Return i
        Next
        Throw New ArgumentException("ScaleFactorString")
    End Function

    ''' <summary>
    ''' Gives the power-of-ten exponent of a scale factor: Thousands is 3 and Millionths -6. Any
    ''' other value returns its own integer, which is how numeric factors in -100..100 act directly
    ''' as exponents.
    ''' </summary>
    Friend Shared Function ScaleFactorNumericValueFromEnum(p_ScaleFactor As ScaleFactor) As Integer
        Select Case p_ScaleFactor
            Case ScaleFactor.Thousands : Return 3
            Case ScaleFactor.Thousandths : Return -3
            Case ScaleFactor.Millions : Return 6
            Case ScaleFactor.Millionths : Return -6
            Case ScaleFactor.Billions : Return 9
            Case ScaleFactor.Billionths : Return -9
            Case Else : Return p_ScaleFactor
        End Select
    End Function
#End Region

#Region "Standard Properties"

#Region "Fields"

    Private m_LogScalingAllowed As Boolean
    Private m_DisplayAxis As Boolean
    Private m_DisplayGridLines As Boolean
    Private m_DisplayTickLabels As Boolean
    Private m_DisplayScaleFactor As Boolean
    Private m_DisplayZoneLabels As Boolean
    ''' <summary>
    ''' Template for the automatic title, stored unresolved; the AutomaticTitleText getter
    ''' substitutes its placeholders.
    ''' </summary>
    Private m_AutomaticTitleText As String
    Private m_TitleTextIsAutomatic As Boolean
    ''' <summary>
    ''' Manual title. Calculate overwrites it with the resolved automatic title while
    ''' m_TitleTextIsAutomatic is True.
    ''' </summary>
    Private m_TitleText As String
    Private m_LogScale As Boolean
    Private m_ScalingIsAutomatic As Boolean
    ''' <summary>
    ''' Axis bounds, defaulting to 1 and 10. Under manual scaling they are the set values, and after
    ''' Calculate they hold the bounds actually plotted.
    ''' </summary>
    Private m_Minimum As Double
    Private m_Maximum As Double
    Private m_NumTicksIsAutomatic As Boolean
    Private m_NumTicks As Integer
    Private m_ScaleFactor As ScaleFactor
    Private m_FormattingIsAutomatic As Boolean
    ''' <summary>
    ''' Color.Empty means the axis follows the graph's foreground color, which the Color getter
    ''' resolves.
    ''' </summary>
    Private m_Color As Color
    Private m_TickLabelFont As GraphFont
    Private m_TitleFont As GraphFont
    Private m_ScaleFactorFont As GraphFont
    Private m_ZoneLabelFont As GraphFont
    ''' <summary>
    ''' Not one of the standard properties: it is stored in the versioned block, and RestoreDefaults
    ''' leaves it alone.
    ''' </summary>
    Private m_ForceHorizontalTickLabels As Boolean

#End Region

#Region "Protected Custom Methods"

    ''' <summary>
    ''' Sets every standard property to its default and then, if a reader is given, overlays the
    ''' stored values in stream order. Optional groups are present only when their flag says so. The
    ''' manual title is present only when the title is not automatic, and the bounds, tick settings
    ''' and scale factor only under manual scaling. The color and four fonts are present only under
    ''' custom formatting. SerializeStandardProperties writes the same sequence, so the two must
    ''' change together.
    ''' </summary>
    Private Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_RestoreDefaultsOperation As Boolean)

        '
        ' Start by setting up the default values
        '
        m_DisplayAxis = True
        m_DisplayGridLines = True
        m_DisplayTickLabels = True
        m_DisplayScaleFactor = True
        m_DisplayZoneLabels = True
        ' During RestoreDefaults the automatic title template is kept.
        If Not p_RestoreDefaultsOperation Then m_AutomaticTitleText = ""
        m_TitleTextIsAutomatic = True
        m_TitleText = ""
        m_LogScale = False
        m_ScalingIsAutomatic = True
        m_Minimum = 1
        m_Maximum = 10
        m_NumTicksIsAutomatic = True
        m_NumTicks = 10
        m_ScaleFactor = ScaleFactor.None
        m_FormattingIsAutomatic = True
        m_Color = Color.Empty
        ' New GraphFont objects are created on each call; RestoreDefaults disposes the previous
        ' ones before calling here.
        m_TickLabelFont = New GraphFont(8.25R)
        m_TitleFont = New GraphFont(9.75R)
        m_ScaleFactorFont = New GraphFont(8.25R)
        m_ZoneLabelFont = New GraphFont(8.25R)

        '
        ' Now read the values overtop of these
        '
        If gr IsNot Nothing Then
            m_DisplayAxis = gr.ReadBoolean
            m_DisplayGridLines = gr.ReadBoolean
            m_DisplayTickLabels = gr.ReadBoolean
            m_DisplayScaleFactor = gr.ReadBoolean
            m_DisplayZoneLabels = gr.ReadBoolean
            m_AutomaticTitleText = gr.ReadString
            m_TitleTextIsAutomatic = gr.ReadBoolean
            If m_TitleTextIsAutomatic Then
                m_TitleText = ""
            Else
                m_TitleText = gr.ReadString
            End If
            '
            m_ScalingIsAutomatic = gr.ReadBoolean
            If Not m_ScalingIsAutomatic Then
                m_Minimum = gr.ReadDouble
                m_Maximum = gr.ReadDouble
                m_NumTicksIsAutomatic = gr.ReadBoolean
                ' Tick count and scale factor are stored as 16-bit integers, matching the CShort
                ' writes in SerializeStandardProperties.
                m_NumTicks = gr.ReadInt16
                m_ScaleFactor = CType(gr.ReadInt16, ScaleFactor)
            End If
            '
            m_FormattingIsAutomatic = gr.ReadBoolean
            If Not m_FormattingIsAutomatic Then
                m_Color = gr.ReadColor
                m_TickLabelFont.CustomFont = gr.ReadFont
                m_TitleFont.CustomFont = gr.ReadFont
                m_ScaleFactorFont.CustomFont = gr.ReadFont
                m_ZoneLabelFont.CustomFont = gr.ReadFont
            End If
            '
        End If

    End Sub

    ''' <summary>
    ''' Mirror of the reading half of InitializeStandardProperties; each conditional group is
    ''' written under the same flag the reader tests.
    ''' </summary>
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)

        gw.Write(m_DisplayAxis)
        gw.Write(m_DisplayGridLines)
        gw.Write(m_DisplayTickLabels)
        gw.Write(m_DisplayScaleFactor)
        gw.Write(m_DisplayZoneLabels)
        gw.Write(m_AutomaticTitleText)
        gw.Write(m_TitleTextIsAutomatic)
        If Not m_TitleTextIsAutomatic Then gw.Write(m_TitleText)
        gw.Write(m_ScalingIsAutomatic)
        If Not m_ScalingIsAutomatic Then
            gw.Write(m_Minimum)
            gw.Write(m_Maximum)
            gw.Write(m_NumTicksIsAutomatic)
            gw.Write(CShort(m_NumTicks))
            gw.Write(CShort(m_ScaleFactor))
        End If
        gw.Write(m_FormattingIsAutomatic)
        If Not m_FormattingIsAutomatic Then
            gw.Write(m_Color)
            gw.Write(m_TickLabelFont.CustomFont)
            gw.Write(m_TitleFont.CustomFont)
            gw.Write(m_ScaleFactorFont.CustomFont)
            gw.Write(m_ZoneLabelFont.CustomFont)
        End If

    End Sub

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The optional index parameter matters only for the Y axis of a DistributionGraph. When it is
    ''' True, any change there also clears SuppressNonCumulativeYAxis on that graph.
    ''' </summary>
    Public Property DisplayAxis(Optional p_TurnOffAxisSuppressionFlag As Boolean = True) As Boolean

        Get
            Return m_DisplayAxis
        End Get
        Set(ByVal value As Boolean)
            If value <> m_DisplayAxis Then
                m_DisplayAxis = value
                If m_AxisPosition = AxisPosition.YAxis And p_TurnOffAxisSuppressionFlag AndAlso TypeOf m_Graph Is DistributionGraph Then CType(m_Graph, DistributionGraph).SuppressNonCumulativeYAxis = False
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    Public Property DisplayTickLabels As Boolean

        Get
            Return m_DisplayTickLabels
        End Get
        Set(ByVal value As Boolean)
            If value <> m_DisplayTickLabels Then
                m_DisplayTickLabels = value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    Public Property DisplayGridLines As Boolean

        Get
            Return m_DisplayGridLines
        End Get
        Set(ByVal value As Boolean)
            If value <> m_DisplayGridLines Then
                m_DisplayGridLines = value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    Public Property DisplayScaleFactor As Boolean

        Get
            Return m_DisplayScaleFactor
        End Get
        Set(ByVal value As Boolean)
            If value <> m_DisplayScaleFactor Then
                m_DisplayScaleFactor = value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    Public Property DisplayZoneLabels As Boolean

        Get
            Return m_DisplayZoneLabels
        End Get
        Set(ByVal value As Boolean)
            If value <> m_DisplayZoneLabels Then
                m_DisplayZoneLabels = value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Reading returns the resolved title, not the stored template. Writing truncates to 256
    ''' characters and dirties the calculation only while the title is automatic, because only then
    ''' does Calculate copy it into the title text.
    ''' </summary>
    Public Property AutomaticTitleText As String

        Get
            Return ResolveAutomaticTitleText(m_AutomaticTitleText)
        End Get
        Set(ByVal value As String)
            m_AutomaticTitleText = Left(value, 256)
            If m_TitleTextIsAutomatic Then Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set

    End Property

    ''' <summary>
    ''' Replaces every &lt;&lt;axisname&gt;&gt;, ignoring case, with the axis's generic name:
    ''' localized for X and Y, fixed English text for the secondary Y axis. On distribution graphs
    ''' it also replaces every &lt;&lt;distformat&gt;&gt; with the name of the resolved display
    ''' format. An empty template resolves to an empty string.
    ''' </summary>
    Protected Overridable Function ResolveAutomaticTitleText(ByVal unresolvedText As String) As String
        If unresolvedText = "" Then Return ""
        Dim labelText As String = unresolvedText
        Dim axisName As String
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                axisName = m_Graph.GetString("Axis_AutomaticTitle_GenericX")
            Case AxisPosition.YAxis
                axisName = m_Graph.GetString("Axis_AutomaticTitle_GenericY")
            Case AxisPosition.SecondaryYAxis
                axisName = "Secondary Y-Axis"
            Case Else
                Throw New EnumerationException(m_AxisPosition)
        End Select
        labelText = Replace(labelText, "<<axisname>>", axisName, 1, -1, CompareMethod.Text)

        If TypeOf Graph Is DistributionGraph Then
            With DirectCast(Graph, DistributionGraph)
                Dim distributionType As String
                Select Case .DistributionDisplayFormat_Resolved
                    Case DistributionDisplayFormat.ProbabilityDensity : distributionType = m_Graph.GetString("Axis_AutomaticTitle_ProbabilityDensity")
                    Case DistributionDisplayFormat.DiscreteProbability : distributionType = m_Graph.GetString("Axis_AutomaticTitle_DiscreteProbability")
                    Case DistributionDisplayFormat.CumulativeAscending : distributionType = m_Graph.GetString("Axis_AutomaticTitle_CumulativeAscending")
                    Case DistributionDisplayFormat.CumulativeDescending : distributionType = m_Graph.GetString("Axis_AutomaticTitle_CumulativeDescending")
                    Case DistributionDisplayFormat.RelativeFrequency : distributionType = m_Graph.GetString("Axis_AutomaticTitle_RelativeFrequency")
                    Case Else : Throw New EnumerationException(.DistributionDisplayFormat)
                End Select
                labelText = Replace(labelText, "<<distformat>>", distributionType, 1, -1, CompareMethod.Text)
            End With
        End If

        ' Guard so callers never receive Nothing from the string replacement.
        If labelText Is Nothing Then labelText = ""
        Return labelText

    End Function

    ''' <summary>
    ''' Switching between automatic and manual title only marks the calculation dirty; Calculate
    ''' then refreshes m_TitleText when the title is automatic.
    ''' </summary>
    Public Property TitleTextIsAutomatic As Boolean

        Get
            Return m_TitleTextIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If value <> m_TitleTextIsAutomatic Then
                m_TitleTextIsAutomatic = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' An assignment made while the title is automatic takes effect even when the text matches, so
    ''' setting the title always switches it to manual. Stored text is cut to 256 characters.
    ''' </summary>
    Public Property TitleText As String

        Get
            Return m_TitleText
        End Get
        Set(ByVal value As String)
            If value <> m_TitleText Or m_TitleTextIsAutomatic Then
                m_TitleText = Left(value, 256)
                m_TitleTextIsAutomatic = False
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Enabling throws unless LogScalingAllowed, which is also False under date scaling. A change
    ''' resets the tick count and the scaling to automatic, so the next Calculate derives bounds for
    ''' the new scale.
    ''' </summary>
    Public Property LogScale As Boolean

        Get
            Return m_LogScale
        End Get
        Set(ByVal value As Boolean)
            If value And Not LogScalingAllowed Then Throw New InvalidOperationException("Axis does not permit log-scaling.")
            If value <> m_LogScale Then
                m_LogScale = value
                m_NumTicksIsAutomatic = True
                ScalingIsAutomatic = True
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Only the switch to manual is blocked when manual scaling is disallowed. Returning to
    ''' automatic also makes the tick count automatic.
    ''' </summary>
    Public Property ScalingIsAutomatic As Boolean

        Get
            Return m_ScalingIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If Not m_ManualScalingAllowed And Not value Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            If value <> m_ScalingIsAutomatic Then
                m_ScalingIsAutomatic = value
                If value Then m_NumTicksIsAutomatic = True
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' The scale factor is set first because RemoveScaleFactor reads it: with Thousands, scaled
    ''' bounds 2 and 5 become Minimum 2000 and Maximum 5000. Each setter switches to manual scaling
    ''' and marks the calculation dirty, and the tick count is then left automatic.
    ''' </summary>
    Public Sub SetManualScaling(p_ScaleFactor As ScaleFactor, p_ScaledMinimum As Double, p_ScaledMaximum As Double)
        If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
        Me.ScaleFactor = p_ScaleFactor
        Minimum = RemoveScaleFactor(p_ScaledMinimum)
        Maximum = RemoveScaleFactor(p_ScaledMaximum)
        m_NumTicksIsAutomatic = True
    End Sub

    ''' <summary>
    ''' Setting a bound switches to manual scaling even when the value is unchanged, if scaling was
    ''' automatic. No ordering against Minimum is enforced here; Calculate repairs a minimum at or
    ''' above the maximum.
    ''' </summary>
    Public Property Maximum As Double

        Get
            Return m_Maximum
        End Get
        Set(ByVal value As Double)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            If value <> m_Maximum Or m_ScalingIsAutomatic Then
                m_ScalingIsAutomatic = False
                m_Maximum = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    Public Property Minimum As Double

        Get
            Return m_Minimum
        End Get
        Set(ByVal value As Double)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            If value <> m_Minimum Or m_ScalingIsAutomatic Then
                m_ScalingIsAutomatic = False
                m_Minimum = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    Public Property NumTicksIsAutomatic As Boolean

        Get
            Return m_NumTicksIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            If value <> m_NumTicksIsAutomatic Then
                m_NumTicksIsAutomatic = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Gets/sets the number of ticks
    ''' </summary>
    Public Property NumTicks As Integer

        Get
            Return m_NumTicks
        End Get
        Set(ByVal value As Integer)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            ' Rejects counts outside the axis's allowed range. An accepted value makes both the
            ' scaling and the tick count manual.
            If value > m_MaximumNumTicks Or value < m_MinimumNumTicks Then Throw New ArgumentOutOfRangeException("NumTicks")
            If value <> m_NumTicks Or ScalingIsAutomatic Or m_NumTicksIsAutomatic Then
                m_NumTicks = value
                m_ScalingIsAutomatic = False
                m_NumTicksIsAutomatic = False
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' A value outside -100..100 must be a defined member, and such named members are refused on
    ''' axes built without NamedScaleFactorsAllowed. Setting a value switches to manual scaling.
    ''' </summary>
    Public Property ScaleFactor As ScaleFactor

        Get
            Return m_ScaleFactor
        End Get
        Set(ByVal value As ScaleFactor)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            If (value < MIN_SCALE_FACTOR Or value > MAX_SCALE_FACTOR) And Not [Enum].IsDefined(GetType(ScaleFactor), value) Then Throw New ArgumentException("ScaleFactor")
            If Not m_NamedScaleFactorsAllowed AndAlso (value < MIN_SCALE_FACTOR Or value > MAX_SCALE_FACTOR) Then Throw New AxisDoesNotSupportScaleFactorException(m_Graph)
            If value <> m_ScaleFactor Or m_ScalingIsAutomatic Then
                m_ScaleFactor = value
                m_ScalingIsAutomatic = False
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' True for exponent-style factors inside -100..100, False for values outside that range.
    ''' </summary>
    Friend ReadOnly Property ScaleFactorIsNumeric As Boolean
        Get
            Return m_ScaleFactor >= MIN_SCALE_FACTOR And m_ScaleFactor <= MAX_SCALE_FACTOR
        End Get
    End Property

#End Region

#End Region

#Region "Scaling Restrictions and Options"

    Private m_ManualScalingAllowed As Boolean

    ''' <summary>
    ''' Custom autoscaling values replace CalculateScaling's result in Calculate, but only while
    ''' scaling is automatic.
    ''' </summary>
    Private m_CustomAutoscalingDefined As Boolean
    Private m_CustomAutoscalingMinimum As Double
    Private m_CustomAutoscalingMaximum As Double
    Private m_CustomAutoscalingNumTicks As Integer
    Private m_CustomAutoscalingScaleFactor As ScaleFactor

    Private m_DateScaling As Boolean

    ''' <summary>
    ''' Validates like the ScaleFactor and NumTicks setters, but a tick count of -1 lets
    ''' NiceTickCount choose one from the bounds, so 0..7 gets 8. The graph is marked dirty only
    ''' while scaling is automatic, because only then does Calculate use these values.
    ''' </summary>
    Public Sub DefineCustomAutoscaling(p_Minimum As Double, p_Maximum As Double, p_NumTicks As Integer, p_ScaleFactor As ScaleFactor)
        If p_Minimum >= p_Maximum Then Throw New ArgumentException("Minimum/Maximum")
        If p_NumTicks <> -1 AndAlso (p_NumTicks < m_MinimumNumTicks Or p_NumTicks > m_MaximumNumTicks) Then Throw New ArgumentOutOfRangeException("NumTicks")
        If (p_ScaleFactor < MIN_SCALE_FACTOR Or p_ScaleFactor > MAX_SCALE_FACTOR) And Not [Enum].IsDefined(GetType(ScaleFactor), p_ScaleFactor) Then Throw New ArgumentException("ScaleFactor.")
        If Not m_NamedScaleFactorsAllowed AndAlso (p_ScaleFactor < MIN_SCALE_FACTOR Or p_ScaleFactor > MAX_SCALE_FACTOR) Then Throw New AxisDoesNotSupportScaleFactorException(m_Graph)
        m_CustomAutoscalingDefined = True
        m_CustomAutoscalingMinimum = p_Minimum
        m_CustomAutoscalingMaximum = p_Maximum
        If p_NumTicks = -1 Then p_NumTicks = NiceTickCount(p_Minimum, p_Maximum)
        m_CustomAutoscalingNumTicks = p_NumTicks
        m_CustomAutoscalingScaleFactor = p_ScaleFactor
        If m_ScalingIsAutomatic Then m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub

    ''' <summary>
    ''' Does nothing when no custom autoscaling is defined.
    ''' </summary>
    Public Sub ClearCustomAutoscaling()
        If Not m_CustomAutoscalingDefined Then Return
        m_CustomAutoscalingDefined = False
        If m_ScalingIsAutomatic Then m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub

    ''' <summary>
    ''' Gets/sets whether Date scaling is used when autoscaling
    ''' </summary>
    Public Property DateScaling As Boolean

        Get
            Return m_DateScaling
        End Get
        Set(ByVal value As Boolean)
            If value <> m_DateScaling Then
                m_DateScaling = value
                Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' Returns whether Date scaling is in use for this axis. This means that DateScaling
    ''' is enabled <b><i>AND</i></b> the axis is capable of supporting Date scaling
    ''' </summary>
    Friend ReadOnly Property DateScalingUsed As Boolean
        Get
            ' Date scaling counts as in use unless the graph is a ScatterGraph that standardizes
            ' this axis's values. The Y flag is consulted for both Y positions.
            If Not m_DateScaling Then Return False
            If TypeOf m_Graph IsNot ScatterGraph Then Return True
            Dim sg As ScatterGraph = DirectCast(m_Graph, ScatterGraph)
            If m_AxisPosition = AxisPosition.XAxis Then
                Return Not sg.StandardizeXValues
            Else
                Return Not sg.StandardizeYValues
            End If
        End Get
    End Property

    ''' <summary>
    ''' Reads as False whenever date scaling is on, whatever the stored permission. Only a
    ''' NumericAxis may enable it. Withdrawing it while log scale is on turns log scale off and
    ''' returns to automatic scaling.
    ''' </summary>
    Public Property LogScalingAllowed As Boolean

        Get
            Return m_LogScalingAllowed And Not m_DateScaling
        End Get
        Set(ByVal value As Boolean)
            If value And TypeOf Me IsNot NumericAxis Then Throw New InvalidOperationException("Only numeric axes can have log-scaling enabled.")
            If value <> m_LogScalingAllowed Then
                m_LogScalingAllowed = value
                If Not m_LogScalingAllowed And m_LogScale Then
                    m_LogScale = False
                    ScalingIsAutomatic = True
                    Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
                End If
            End If
        End Set

    End Property

#End Region

#Region "Value Formatting"


    ''' <summary>
    ''' Switching back to automatic clears the custom color, all four custom fonts and the
    ''' horizontal-label flag. Switching to custom changes nothing else and adds no dirt; the Color
    ''' and font setters switch formatting to custom themselves when given a non-empty value.
    ''' </summary>
    Public Property FormattingIsAutomatic As Boolean

        Get
            Return m_FormattingIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If m_FormattingIsAutomatic <> value Then
                m_FormattingIsAutomatic = value
                If m_FormattingIsAutomatic Then
                    m_Color = Color.Empty
                    m_TickLabelFont.CustomFont = Nothing
                    m_TitleFont.CustomFont = Nothing
                    m_ScaleFactorFont.CustomFont = Nothing
                    m_ZoneLabelFont.CustomFont = Nothing
                    m_ForceHorizontalTickLabels = False
                    Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
                End If
            End If
        End Set

    End Property


    ''' <summary>
    ''' An empty color falls back to the graph's foreground color on read. Assigning Color.Empty
    ''' does not switch formatting back to automatic.
    ''' </summary>
    Public Property Color As Color

        Get
            If m_Color.IsEmpty Then Return Me.Graph.ForegroundColor
            Return m_Color
        End Get
        Set(ByVal value As Color)
            If Not Equals(value, m_Color) Then
                m_Color = value
                If Not m_Color.IsEmpty Then m_FormattingIsAutomatic = False
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ''' <summary>
    ''' The GraphFont indexer receives the graph and the resize cap set by PerformInitialLayout. The
    ''' title, scale factor and zone label fonts pass positive infinity, so only tick labels are
    ''' capped. Assigning Nothing clears the custom font without changing the formatting mode.
    ''' </summary>
    Public Property TickLabelFont As Font

        Get
            Return m_TickLabelFont(m_Graph, m_MaxTickLabelFontResizeFactor)
        End Get
        Set(ByVal value As Font)
            m_TickLabelFont.CustomFont = value
            If value IsNot Nothing Then m_FormattingIsAutomatic = False
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set

    End Property

    Public Property TitleFont As Font

        Get
            Return m_TitleFont(m_Graph, Double.PositiveInfinity)
        End Get
        Set(ByVal value As Font)
            m_TitleFont.CustomFont = value
            If value IsNot Nothing Then m_FormattingIsAutomatic = False
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set

    End Property

    Public Property ScaleFactorFont As Font

        Get
            Return m_ScaleFactorFont(m_Graph, Double.PositiveInfinity)
        End Get
        Set(ByVal value As Font)
            m_ScaleFactorFont.CustomFont = value
            If value IsNot Nothing Then m_FormattingIsAutomatic = False
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set

    End Property

    Public Property ZoneLabelFont As Font

        Get
            Return m_ZoneLabelFont(m_Graph, Double.PositiveInfinity)
        End Get
        Set(ByVal value As Font)
            m_ZoneLabelFont.CustomFont = value
            If value IsNot Nothing Then m_FormattingIsAutomatic = False
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set

    End Property

    ''' <summary>
    ''' This is an undocumented property
    ''' </summary>
    Public Property ForceHorizontalTickLabels As Boolean

        Get
            Return m_ForceHorizontalTickLabels
        End Get
        Set(ByVal value As Boolean)
            If value <> m_ForceHorizontalTickLabels Then
                m_ForceHorizontalTickLabels = value
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set

    End Property

    ' ReSharper disable once InconsistentNaming
    Private Function GetFormattedTextColor(whichLayoutRegion As TextLayoutRegion) As Color Implements IFormatGraphLayoutText.GetFormattedTextColor
        ' Every text region of this axis uses the same color.
        Return Color
    End Function

    ' ReSharper disable once InconsistentNaming
    Private Function GetFormattedTextFont(whichLayoutRegion As TextLayoutRegion) As Font Implements IFormatGraphLayoutText.GetFormattedTextFont
        ' Regions are matched by reference; any region other than the title and scale factor ones
        ' gets the tick label font.
        If whichLayoutRegion Is m_TitleTextRegion Then Return TitleFont
        If whichLayoutRegion Is m_ScaleFactorTextRegion Then Return ScaleFactorFont
        Return TickLabelFont
    End Function

#End Region

#Region "Calculation State"

#Region "Fields"

    Private m_TickValues As Double()
    Private m_TickLabels As String()
    Private m_ZoneLabels As ZoneLabel()
    ''' <summary>
    ''' Rounding steps used by RoundValue on linear and date axes; NaN until Calculate sets them.
    ''' </summary>
    Private m_CoarseRoundingIncrement As Double
    Private m_FineRoundingIncrement As Double
    ''' <summary>
    ''' Scale factor caption from CalculateScalingLabel; an empty value keeps the scale factor text
    ''' hidden during layout.
    ''' </summary>
    Private m_ScalingLabelText As String

#End Region

#Region "Internal Methods"

    ''' <summary>
    ''' Clears everything Calculate produces, so ticks, labels and zones read as absent and the
    ''' rounding steps as NaN until the next Calculate.
    ''' </summary>
    Friend Overridable Sub ResetCalculationState()
        m_TickValues = Nothing
        m_TickLabels = Nothing
        m_CoarseRoundingIncrement = Double.NaN
        m_FineRoundingIncrement = Double.NaN
        m_ScalingLabelText = ""
        m_ZoneLabels = Nothing
    End Sub

#End Region

#Region "Calculation Step - Overall Process"

    ''' <summary>
    ''' Builds all calculated state in a fixed order: first bounds, tick count and scale factor,
    ''' then log-scale snapping and sanity repairs. Tick values and labels come next, then rounding
    ''' increments, and last the title, scaling label and, for the X axis only, zone labels. Later
    ''' steps read the results of earlier ones, so the order must be kept.
    ''' </summary>
    Friend Sub Calculate(p_AxisRequest As AxisRequest)

        ' Log scaling and date scaling cannot both be on.
        If m_LogScale And m_DateScaling Then Throw New InvalidOperationException("Log-scale cannot be used with dates.")
        If m_ScalingIsAutomatic And m_CustomAutoscalingDefined Then
            m_Minimum = m_CustomAutoscalingMinimum
            m_Maximum = m_CustomAutoscalingMaximum
            m_ScaleFactor = m_CustomAutoscalingScaleFactor
            m_NumTicks = m_CustomAutoscalingNumTicks
        Else
            CalculateScaling(p_AxisRequest, m_Minimum, m_Maximum, m_NumTicks, m_ScaleFactor)
        End If

        ' Log bounds snap outward to powers of ten and each decade gets one tick: 3..450 becomes
        ' 1..1000 with 1 + 3 = 4 ticks. The 0.000001 keeps a logarithm computed just under a whole
        ' number, such as 2.9999999, from losing a tick.
        If m_LogScale Then
            m_Minimum = DoubleUtil.RoundDownToNearestPowerOfTen(m_Minimum)
            m_Maximum = DoubleUtil.RoundUpToNearestPowerOfTen(m_Maximum)
            m_NumTicks = 1 + CInt(Math.Floor(0.000001 + Math.Log(m_Maximum / m_Minimum, 10)))
        End If
        ' A linear tick count outside the allowed range becomes 0, so no tick values, labels or
        ' grid lines are produced; log counts are kept whatever their size.
        If m_NumTicks <> 0 And Not m_LogScale Then
            If m_NumTicks < m_MinimumNumTicks Or m_NumTicks > m_MaximumNumTicks Then m_NumTicks = 0
        End If

        ' Non-finite bounds are replaced with defaults, and a minimum at or above the maximum
        ' pushes the maximum up. On a linear axis 5..3 becomes 5..11 and -4..-4 becomes -4..1; log
        ' scaling uses a maximum a hundred times the minimum.
        If m_LogScale Then
            If Not DoubleUtil.IsFinite(m_Minimum) Then m_Minimum = 1
            If Not DoubleUtil.IsFinite(m_Maximum) Then m_Maximum = 100
            If m_Minimum >= m_Maximum Then m_Maximum = 100 * m_Minimum
        Else
            If Not DoubleUtil.IsFinite(m_Minimum) Then m_Minimum = 0
            If Not DoubleUtil.IsFinite(m_Maximum) Then m_Maximum = 1
            If m_Minimum >= m_Maximum Then m_Maximum = m_Minimum + Math.Abs(m_Minimum) + 1
        End If

        ' Tick values and labels are computed only for a positive count.
        If m_NumTicks > 0 Then
            m_TickValues = CalculateTickValues()
            m_TickLabels = CalculateTickLabels(m_TickValues)
        End If

        ' Date axes use clock-friendly steps for a twentieth and a hundredth of the span. Linear
        ' axes use a twentieth and a hundredth of the tick interval, so 0..100 with 11 ticks gives
        ' 0.5 and 0.1. Log axes store 0 because RoundValue derives its own step. With fewer than
        ' two ticks, TickInterval and so the linear increments are NaN.
        If m_DateScaling Then
            m_CoarseRoundingIncrement = GetNiceRoundedDateSubDivider((Maximum - Minimum) / 20)
            m_FineRoundingIncrement = GetNiceRoundedDateSubDivider((Maximum - Minimum) / 100)
        ElseIf m_LogScale Then
            m_CoarseRoundingIncrement = 0
            m_FineRoundingIncrement = 0
        Else
            m_CoarseRoundingIncrement = TickInterval / 20
            m_FineRoundingIncrement = TickInterval / 100
        End If

        ' The resolved automatic title is copied into m_TitleText, which layout and drawing read.
        If m_TitleTextIsAutomatic Then m_TitleText = AutomaticTitleText
        m_ScalingLabelText = CalculateScalingLabel()
        If m_AxisPosition = AxisPosition.XAxis Then m_ZoneLabels = CalculateZoneLabels()

    End Sub

    ''' <summary>
    ''' Log ticks are successive powers of ten from the minimum. Linear ticks are evenly spaced so
    ''' the last equals the maximum: 0..100 with 11 ticks gives 0, 10, ..., 100. Calculate calls
    ''' this only with a positive count.
    ''' </summary>
    Private Function CalculateTickValues() As Double()

        Dim v(m_NumTicks - 1) As Double
        Dim tickInterval As Double
        Dim i As Integer
        If m_LogScale Then
            For i = 0 To m_NumTicks - 1
                v(i) = m_Minimum * 10 ^ i
            Next
        Else
            tickInterval = (m_Maximum - m_Minimum) / (m_NumTicks - 1)
            For i = 0 To m_NumTicks - 1
                v(i) = m_Minimum + i * tickInterval
            Next
        End If
        Return v

    End Function

    ''' <summary>
    ''' Base axes have no zones. The array returned here is what LayoutZoneLabels and DrawZoneLabels
    ''' work from.
    ''' </summary>
    Friend Overridable Function CalculateZoneLabels() As ZoneLabel()
        Return Nothing
    End Function

    ''' <summary>
    ''' Base axes show no scaling caption, and an empty string keeps the scale factor text hidden.
    ''' </summary>
    Friend Overridable Function CalculateScalingLabel() As String
        Return ""
    End Function

    ''' <summary>
    ''' Data distance between adjacent linear ticks; NaN when there are fewer than two ticks.
    ''' </summary>
    Friend ReadOnly Property TickInterval As Double
        Get
            If m_NumTicks <= 1 Then Return Double.NaN
            Return (m_Maximum - m_Minimum) / (m_NumTicks - 1)
        End Get
    End Property

    Public Overridable ReadOnly Property TickLabelExcelNumberFormatString As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ScalingLabelText As String

        Get
            Return m_ScalingLabelText
        End Get

    End Property

    ''' <summary>
    ''' Gets the count of Zones
    ''' </summary>
    Public ReadOnly Property ZoneLabelCount As Integer
        Get
            ' Zero when no zones were calculated, so ZoneLabelGetInfo then rejects every index.
            If m_ZoneLabels Is Nothing Then Return 0
            Return m_ZoneLabels.Length
        End Get
    End Property

    Public Sub ZoneLabelGetInfo(p_ZoneLabelIndex As Integer,
                                ByRef p_FullLabelText As String,
                                ByRef p_AbbreviatedLabelText As String,
                                ByRef p_MinValue As Double,
                                ByRef p_MaxValue As Double)
        ' The index must lie within 0 to ZoneLabelCount - 1.
        If p_ZoneLabelIndex < 0 Or p_ZoneLabelIndex > ZoneLabelCount - 1 Then Throw New ArgumentOutOfRangeException("ZoneLabelIndex")
        With m_ZoneLabels(p_ZoneLabelIndex)
            p_FullLabelText = .FullLabel
            p_AbbreviatedLabelText = .SmallLabel
            p_MinValue = .Minimum
            p_MaxValue = .Maximum
        End With
    End Sub

    ''' <summary>
    ''' Hands out the axis's own label array and its length, or Nothing and 0 when there are no
    ''' labels.
    ''' </summary>
    Public Function TickLabelText(ByRef p_Text As String()) As Integer

        p_Text = Nothing
        If m_TickLabels Is Nothing OrElse m_TickLabels.Length = 0 Then
            p_Text = Nothing
            Return 0
        End If
        p_Text = m_TickLabels
        Return p_Text.Length

    End Function

#End Region

#End Region

#Region "Layout State"

#Region "Layout Fields"

    ''' <summary>
    ''' WithEvents fields. m_LayoutRegion raises the context menu event, and m_TitleTextRegion
    ''' raises the context menu and text-changed events handled in the context menu section.
    ''' </summary>
    Private WithEvents m_LayoutRegion As LayoutRegion
    Private WithEvents m_TitleTextRegion As TextLayoutRegion                    'Line with title, if any
    Private m_ScaleFactorTextRegion As TextLayoutRegion                         'Line with scale factor, if any
    Private m_ZoneLabelRegion As LayoutRegion                                   'Line with zone labels (zones only appear on X Axis)

#End Region

#Region "Privates for Layout Done During Initialization"

    ''' <summary>
    ''' The title and scale factor regions take this axis as their formatter, so they get color and
    ''' font through GetFormattedTextColor and GetFormattedTextFont. Both Y positions set their text
    ''' vertically upward.
    ''' </summary>
    Private Sub InitializeLayoutRegions()

        Dim orientation As TextOrientation
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                orientation = TextOrientation.Horizontal
            Case AxisPosition.YAxis
                orientation = TextOrientation.VerticalUp
            Case AxisPosition.SecondaryYAxis
                orientation = TextOrientation.VerticalUp
            Case Else
                Throw New EnumerationException("AxisPosition")
        End Select
        '
        m_LayoutRegion = New LayoutRegion
        m_TitleTextRegion = New TextLayoutRegion(Me, orientation, StringAlignment.Center, False)
        m_ScaleFactorTextRegion = New TextLayoutRegion(Me, orientation, StringAlignment.Center, False)
        m_ZoneLabelRegion = New LayoutRegion
        '
    End Sub

#End Region

#Region "Layout Step - Reset"

    ''' <summary>
    ''' Returns all layout-derived state to its pre-layout values: flags off, step sizes 1,
    ''' rectangles empty, transforms NaN and the tick label font cap removed.
    ''' </summary>
    Friend Sub ResetLayoutState()

        '
        ' Private display options
        '
        m_MinimalLayoutMode = False
        m_BorderLinesVisible = False
        m_TickMarksVisible = False
        m_TickMarkRect = Nothing
        m_TickMarkStepSize = 1
        m_GridLinesVisible = False
        m_TickLabelsVisible = False
        m_TickLabelMaxLength = 0
        m_TickLabelStepSize = 1
        m_TickLabelRect = Nothing
        m_ZoneLabelRects = Nothing
        m_ScaleFactorVisible = False
        m_TransformA = Double.NaN
        m_TransformB = Double.NaN
        '
        m_LayoutRegion.ResetLayout()
        m_TitleTextRegion.ResetLayout()
        m_ScaleFactorTextRegion.ResetLayout()
        m_ZoneLabelRegion.ResetLayout()
        '
        m_MaxTickLabelFontResizeFactor = Double.PositiveInfinity
        '
    End Sub

#End Region

#Region "Layout Step - Initial Layout"

    ''' <summary>
    ''' DPI-scaled tick mark sizes, set at the start of PerformInitialLayout and reused by final
    ''' layout and drawing.
    ''' </summary>
    Private m_TickMarkLength As Integer
    Private m_TickMarkSpace As Integer
    Private m_MinimalLayoutMode As Boolean                                          'True if the various text fields are shoved one on top of the other
    '
    Private m_BorderLinesVisible As Boolean                                         'True if the border line(s) are drawn
    Private m_TickMarksVisible As Boolean                                           'True if ticks and grid lines touch
    Private m_TickMarkRect As Rectangle                                             'Defines the space where ticks (if any) are drawn
    Private m_TickMarkStepSize As Integer                                           'Some multiple of 1, normally always 1
    Private m_GridLinesVisible As Boolean                                           'True if the grid lines are drawn
    Private m_TickLabelsVisible As Boolean                                          'True if the tick labels are drawn
    Private m_TickLabelMaxLength As Integer                                         'Largest text length of any tick labels
    Private m_TickLabelStepSize As Integer                                          'Some multiple of 1, usually 1 or 2
    Private m_TickLabelRect As Rectangle                                            'Defines the space where tick labels (if any) are drawn

    Private m_ZoneLabelRects As Rectangle()                                         'Space where the zone labels will be drawn (parallel array to m_Zone)
    Private m_ScaleFactorVisible As Boolean                                         'True if the scale factor text is drawn

    ''' <summary>
    ''' Reserves the axis band on its side of p_SourceRect. Its depth across the axis is the sum of
    ''' what will be shown: tick marks, tick labels, title, scale factor and zone labels. Returns
    ''' False when not even the tick marks fit. If the full depth plus 35 pixels does not fit,
    ''' minimal mode keeps only the tick depth and hides labels and zone labels.
    ''' </summary>
    Friend Function PerformInitialLayout(g As Graphics,
                                         ByRef p_SourceRect As Rectangle,
                                         p_ThumbnailMode As Boolean) As Boolean

        Dim noTickLabels As Boolean
        Dim secondCoordinate As Integer             'Width/height given to the axis layout region
        Dim firstCoordinate As Integer              'Width/height from the mark upwards or leftwards
        Dim tickWidthHeight As Integer
        Dim noNumTicks As Boolean
        Dim zoneLabelHeight As Integer

        ' At a DPIScaleFactor of 1.5 the tick marks become 6 pixels long with a 3-pixel gap.
        m_TickMarkLength = CInt(TICK_MARK_LENGTH * m_Graph.DPIScaleFactor)
        m_TickMarkSpace = CInt(TICK_MARK_SPACE * m_Graph.DPIScaleFactor)

        Dim availableFirstCoordinate As Integer
        Dim availableSecondCoordinate As Integer
        ' The first coordinate is the depth across the axis, height for X and width for Y axes;
        ' the second runs along the axis.
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                availableFirstCoordinate = p_SourceRect.Height
                availableSecondCoordinate = p_SourceRect.Width
            Case AxisPosition.YAxis
                availableFirstCoordinate = p_SourceRect.Width
                availableSecondCoordinate = p_SourceRect.Height
            Case AxisPosition.SecondaryYAxis
                availableFirstCoordinate = p_SourceRect.Width
                availableSecondCoordinate = p_SourceRect.Height
            Case Else
                Throw New EnumerationException("AxisPosition")
        End Select

        ' Thumbnails show only the bare band, with no lines, ticks, labels or scale factor, and
        ' the region gets no depth.
        If p_ThumbnailMode Then

            'In thumbnail mode, we don't draw a lot of details

            m_BorderLinesVisible = False
            m_TickMarksVisible = False
            m_ScaleFactorVisible = False
            m_GridLinesVisible = False
            m_TickLabelMaxLength = 0
            m_TickMarksVisible = False
            m_TickLabelsVisible = False
            '
            m_MinimalLayoutMode = True
            secondCoordinate = 0                                                            'Don't make gap as we're pushing the whole plot area
            zoneLabelHeight = 0                                                             'Don't make gap as we're pushing the whole plot area

        Else

            noNumTicks = m_NumTicks = 0

            ' The font cap is computed only for an automatic tick label font with ticks to show; a
            ' custom font is used as given.
            If m_TickLabelFont.CustomFont Is Nothing And m_NumTicks > 0 Then
                m_MaxTickLabelFontResizeFactor = DetermineMaximumTickLabelFontScalingFactor(DrawingSupport.FontHeight(StockFonts.GetStockFont(m_TickLabelFont.BaseAutomaticSize), g, True), availableSecondCoordinate)
            End If

            'Normal layout - determine what we can put where.  Do ticks and axis label first, since they
            'take precedence (ie, zone labels are expendable).  First, assume we're going to draw everything
            'which might be drawn if there's room.

            m_BorderLinesVisible = True
            m_GridLinesVisible = m_DisplayGridLines And Not noNumTicks
            m_TickMarksVisible = m_DisplayAxis And Not noNumTicks
            m_ScaleFactorVisible = m_DisplayScaleFactor And Not noTickLabels And Not m_ScalingLabelText = ""

            ' With tick marks the band needs at least the mark length plus gap; without them a
            ' single pixel.
            If m_TickMarksVisible Then
                tickWidthHeight = m_TickMarkLength + m_TickMarkSpace
            Else
                tickWidthHeight = 1 'can happen if m_NumTicks <= 1, and axis lines do not appear
            End If

            ' Horizontal X labels need one line height of depth; otherwise the widest measured
            ' label sets it. With truncation allowed that depth is capped at half the available
            ' depth but never below 10 pixels, so a 90-pixel label with 120 available gets 60.
            If noTickLabels Then
                m_TickLabelMaxLength = 0
            ElseIf m_AxisPosition = AxisPosition.XAxis And m_ForceHorizontalTickLabels Then
                m_TickLabelMaxLength = DrawingSupport.FontHeight(TickLabelFont, g, True)
            Else
                m_TickLabelMaxLength = DetermineTickLabelMaxLength(g)
                If m_LabelTruncationAllowed AndAlso m_TickLabelMaxLength > availableFirstCoordinate \ 2 Then m_TickLabelMaxLength = Math.Max(availableFirstCoordinate \ 2, 10)
            End If

            ' Depth is only added for the parts shown while the axis is displayed; with no ticks
            ' the band is one pixel deep.
            If Not noNumTicks Then
                If m_TickMarksVisible Then
                    firstCoordinate = m_TickMarkLength + m_TickMarkSpace
                End If
                If m_DisplayAxis Then
                    If m_DisplayTickLabels Then firstCoordinate += m_TickLabelMaxLength
                    If m_TitleText <> "" Then firstCoordinate += DrawingSupport.FontHeight(TitleFont, g, True)
                    If m_ScaleFactorVisible Then firstCoordinate += DrawingSupport.FontHeight(ScaleFactorFont, g, True)
                    If m_DisplayZoneLabels And
                        Not m_ZoneLabels Is Nothing Then
                        zoneLabelHeight = DrawingSupport.FontHeight(ZoneLabelFont, g, True)
                        firstCoordinate += zoneLabelHeight
                    End If
                End If
            Else
                firstCoordinate = 1
            End If

            ' Example: a need of 50 pixels with 80 available is below 50 + 35, so minimal mode is
            ' used.
            If availableFirstCoordinate < tickWidthHeight Then Return False
            m_MinimalLayoutMode = availableFirstCoordinate < firstCoordinate + 35
        End If

        ' Tick labels need the axis and labels displayed, ticks present and a non-minimal layout.
        m_TickLabelsVisible = m_DisplayAxis And m_DisplayTickLabels And Not m_MinimalLayoutMode And Not noNumTicks And Not noTickLabels
        '
        If m_MinimalLayoutMode Then
            zoneLabelHeight = 0
            secondCoordinate = tickWidthHeight
        Else
            secondCoordinate = firstCoordinate
        End If

        ' X axes take the zone label strip from the top side of the source and the rest of the
        ' depth from the bottom. Y axes take the left side and secondary Y axes the right.
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                If zoneLabelHeight > 0 Then m_ZoneLabelRegion.LayoutFromSource(p_SourceRect, zoneLabelHeight, RectangleSupport.RectangleSide.Top)
                m_LayoutRegion.LayoutFromSource(p_SourceRect, secondCoordinate - zoneLabelHeight, RectangleSupport.RectangleSide.Bottom)
            Case AxisPosition.YAxis
                m_LayoutRegion.LayoutFromSource(p_SourceRect, secondCoordinate, RectangleSupport.RectangleSide.Left)
            Case AxisPosition.SecondaryYAxis
                m_LayoutRegion.LayoutFromSource(p_SourceRect, secondCoordinate, RectangleSupport.RectangleSide.Right)
            Case Else
                Throw New EnumerationException("AxisPosition")
        End Select

        If Not p_ThumbnailMode Then m_LayoutRegion.RegisterForInteractivity(Me.Graph)

        Return True

    End Function

    Private m_MaxTickLabelFontResizeFactor As Double

    ''' <summary>
    ''' Base axes put no limit on the tick label font size; positive infinity is passed through to
    ''' the GraphFont.
    ''' </summary>
    Friend Overridable Function DetermineMaximumTickLabelFontScalingFactor(p_BaseFontHeight As Integer, p_AvailableSize As Integer) As Double
        Return Double.PositiveInfinity
    End Function

#End Region

#Region "Layout Step - Final Layout"

    ''' <summary>
    ''' Completes layout once the plot area is known. The band is aligned to the plot area, and the
    ''' tick and label strips are pulled from the edge facing the plot. The title and scale factor
    ''' texts are placed in what remains, step sizes are chosen and the data-to-pixel transform is
    ''' set. Transform_DataToLayout and all drawing depend on this having run.
    ''' </summary>
    Friend Sub PerformFinalLayout(g As Graphics, p_PlotAreaRect As Rectangle, p_ThumbnailMode As Boolean)

        Dim r As Rectangle
        Dim side As RectangleSupport.RectangleSide

        '
        ' Adjust the layout regions so they align with the plot area
        '
        AdjustLayoutBounds(m_LayoutRegion, p_PlotAreaRect)
        AdjustLayoutBounds(m_ZoneLabelRegion, p_PlotAreaRect)

        '
        ' Pull off the tick marks and tick labels regions
        '
        r = m_LayoutRegion.Bounds
        ' The tick strip is pulled off the edge facing the plot first, then the label strip from
        ' the same side of what remains.
        If m_TickMarksVisible Then
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    side = RectangleSupport.RectangleSide.Top
                Case AxisPosition.YAxis
                    side = RectangleSupport.RectangleSide.Right
                Case AxisPosition.SecondaryYAxis
                    side = RectangleSupport.RectangleSide.Left
            End Select
            RectangleSupport.PullOffRectangle(r, side, m_TickMarkLength + m_TickMarkSpace, m_TickMarkRect)
        End If
        If m_TickLabelsVisible Then
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    side = RectangleSupport.RectangleSide.Top
                Case AxisPosition.YAxis
                    side = RectangleSupport.RectangleSide.Right
                Case AxisPosition.SecondaryYAxis
                    side = RectangleSupport.RectangleSide.Left
            End Select
            RectangleSupport.PullOffRectangle(r, side, m_TickLabelMaxLength, m_TickLabelRect)
        End If

        '
        ' Figure out the text layout regions, if any.  Note that we do not actually perform the text layout yet
        ' - that occurs during the drawing step
        '
        If m_DisplayAxis And Not m_MinimalLayoutMode Then
            ' Title and scale factor are placed from the top side of the remaining rectangle for X
            ' axes and from the outer side for Y axes. Their text is only positioned here and is
            ' drawn later.
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    side = RectangleSupport.RectangleSide.Top
                Case AxisPosition.YAxis
                    side = RectangleSupport.RectangleSide.Left
                Case AxisPosition.SecondaryYAxis
                    side = RectangleSupport.RectangleSide.Right
            End Select
            If m_TitleText <> "" Then
                m_TitleTextRegion.LayoutText(g, m_TitleText, r, side)
            End If
            If m_ScaleFactorVisible Then
                m_ScaleFactorTextRegion.LayoutText(g, m_ScalingLabelText, r, side)
            End If
        End If

        'Determine transformation values and zone label layouts.  We do this so we can transform numeric values to regions later

        DetermineTickStepSizes(g, m_TickLabelStepSize, m_TickMarkStepSize)
        If m_LogScale Then
            'For log scaling, m_Minimum and m_Maximum == actual minimum and maximum, so do not apply tickLabelStepSize or tickMarkSizeStep
            'when setting up the tick transformation.
            Select Case m_AxisPosition
                ' Log transform in pixels per decade: for a width of 301 over 1..1000, B = 300 / 3
                ' = 100, so 10 lands 100 pixels right of the left edge.
                Case AxisPosition.XAxis
                    m_TransformA = r.Left
                    m_TransformB = (r.Width - 1) / Math.Log(m_Maximum / m_Minimum, 10)
                Case AxisPosition.YAxis
                    m_TransformA = r.Bottom - 1
                    m_TransformB = -(r.Height - 1) / Math.Log(m_Maximum / m_Minimum, 10)
                Case AxisPosition.SecondaryYAxis
                    m_TransformA = r.Bottom - 1
                    m_TransformB = -(r.Height - 1) / Math.Log(m_Maximum / m_Minimum, 10)
                Case Else
                    Throw New EnumerationException(m_AxisPosition)
            End Select
        Else
            'Same for linear scaling
            Select Case m_AxisPosition
                ' Linear transform: pixel = A + (v - minimum) * B. For X, a width of 401 over
                ' 0..100 gives B = 4, so 25 maps to Left + 100. Y axes use the bottom pixel as A
                ' and a negative B so larger values plot higher. A bottom of 300 and height of 201
                ' over 0..10 give A = 299 and B = -20, so 5 maps to 199.
                Case AxisPosition.XAxis
                    m_TransformA = r.Left
                    m_TransformB = (r.Width - 1) / (m_Maximum - m_Minimum)
                Case AxisPosition.YAxis
                    m_TransformA = r.Bottom - 1
                    m_TransformB = -(r.Height - 1) / (m_Maximum - m_Minimum)
                Case AxisPosition.SecondaryYAxis
                    m_TransformA = r.Bottom - 1
                    m_TransformB = -(r.Height - 1) / (m_Maximum - m_Minimum)
                Case Else
                    Throw New EnumerationException(m_AxisPosition)
            End Select
        End If

        ' Zone labels need the transform just set, so they are laid out after it.
        If m_DisplayZoneLabels And Not m_ZoneLabels Is Nothing Then
            LayoutZoneLabels()
        End If

        'Set up for interactivity

        If Not p_ThumbnailMode Then SetupInteraction()

    End Sub

    ''' <summary>
    ''' Copies the plot area's position and length along the axis onto a region while keeping its
    ''' depth: X and width for the X axis, Y and height for Y axes. A Nothing region is ignored.
    ''' </summary>
    Private Sub AdjustLayoutBounds(p_LayoutRegion As LayoutRegion, p_PlotAreaRect As Rectangle)
        If p_LayoutRegion Is Nothing Then Return
        Dim r As Rectangle
        r = p_LayoutRegion.Bounds
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                r.X = p_PlotAreaRect.X
                r.Width = p_PlotAreaRect.Width
            Case AxisPosition.YAxis, AxisPosition.SecondaryYAxis
                r.Y = p_PlotAreaRect.Y
                r.Height = p_PlotAreaRect.Height
            Case Else
                Throw New EnumerationException(m_AxisPosition)
        End Select
        p_LayoutRegion.Bounds = r
    End Sub

    ''' <summary>
    ''' Widest tick label in pixels, measured with the current tick label font and rounded up; 0
    ''' when there are no labels.
    ''' </summary>
    Private Function DetermineTickLabelMaxLength(g As Graphics) As Integer

        Dim i As Integer
        Dim labelSize As Single = 0
        If m_TickLabels Is Nothing Then Return 0
        '
        Dim labelFont As Font = TickLabelFont
        For i = 0 To m_NumTicks - 1
            labelSize = Math.Max(labelSize, g.MeasureString(m_TickLabels(i), labelFont).Width)
        Next

        Return CInt(Math.Ceiling(labelSize))

    End Function

    ''' <summary>
    ''' Chooses how many ticks to advance between drawn labels and between drawn marks. Labels are
    ''' thinned so their line heights fit along the axis: 21 ticks with a 12-pixel font over 120
    ''' pixels gives Floor(240 / 120) + 1 = 3, a label every third tick. Forced horizontal X labels
    ''' are never thinned, and an axis of zero length shows only the first label. Marks follow the
    ''' label step only when ticks would be closer than 3 pixels apart.
    ''' </summary>
    Private Sub DetermineTickStepSizes(g As Graphics, ByRef tickLabelStepSize As Integer, ByRef tickMarkStepSize As Integer)

        Dim requiredSpaceForLabels As Integer

        If m_NumTicks = 0 Then
            tickLabelStepSize = 1
            tickMarkStepSize = 1
            Return
        End If

        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                requiredSpaceForLabels = m_LayoutRegion.Bounds.Width
            Case AxisPosition.YAxis, AxisPosition.SecondaryYAxis
                requiredSpaceForLabels = m_LayoutRegion.Bounds.Height
            Case Else
                Throw New EnumerationException(m_AxisPosition)
        End Select

        If requiredSpaceForLabels > 0 Then
            If m_ForceHorizontalTickLabels And m_AxisPosition = AxisPosition.XAxis Then
                tickLabelStepSize = 1
            Else
                tickLabelStepSize = CInt(Math.Floor(CDbl((m_NumTicks - 1) * DrawingSupport.FontHeight(TickLabelFont, g, False)) / requiredSpaceForLabels) + 1)
            End If
        Else
            tickLabelStepSize = m_NumTicks
        End If

        If (3 * (m_NumTicks - 1)) > requiredSpaceForLabels Then
            tickMarkStepSize = tickLabelStepSize
        Else
            tickMarkStepSize = 1
        End If

    End Sub

    ''' <summary>
    ''' Base axes only make the title region interactive.
    ''' </summary>
    Protected Overridable Sub SetupInteraction()
        m_TitleTextRegion.RegisterForInteractivity(Me.Graph, True, False)
    End Sub

#End Region

#End Region

#Region "Drawing Stuff"

    ''' <summary>
    ''' Draws from the stored layout, so PerformFinalLayout must have run. With the graph's
    ''' DebugLayout on, each region is first filled with its own color.
    ''' </summary>
    Friend Sub Draw(g As Graphics)
        If Graph.DebugLayout Then
            m_LayoutRegion.FillBoundsRectangle(g, Color.Red)
            If m_TickMarksVisible Then g.FillRectangle(Brushes.LightBlue, m_TickMarkRect)
            If m_TickLabelsVisible Then g.FillRectangle(Brushes.Chartreuse, m_TickLabelRect)
            m_TitleTextRegion.FillBoundsRectangle(g, Color.Brown)
            m_ScaleFactorTextRegion.FillBoundsRectangle(g, Color.CadetBlue)
            m_ZoneLabelRegion.FillBoundsRectangle(g, Color.Goldenrod)
        End If
        If m_BorderLinesVisible Then DrawBorderLines(g)
        If m_TickMarksVisible Then DrawTickMarks(g)                                                             'Do tick marks before tick labels
        If m_TickLabelsVisible Then DrawTickLabels(g)                                                           'Tick labels before gridlines as some labels may not fit due to layout constraints
        If m_GridLinesVisible Then DrawGridLines(g)
        If m_DisplayAxis Then m_TitleTextRegion.DrawText(g)
        If m_ScaleFactorVisible Then m_ScaleFactorTextRegion.DrawText(g)
        If m_ZoneLabelRegion.Visible Then DrawZoneLabels(g)
    End Sub

    Friend Overridable Sub DrawInteractivity(g As Graphics)
        '
        ' Do nothing for now
        '
    End Sub

    ''' <summary>
    ''' X axes draw their line along the top of the band and Y axes along its right edge; secondary
    ''' Y axes draw none.
    ''' </summary>
    Private Sub DrawBorderLines(g As Graphics)
        Dim r As Rectangle
        Dim pe As Pen
        r = m_LayoutRegion.Bounds
        pe = New Pen(Color)
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                g.DrawLine(pe, New Point(r.Left, r.Top), New Point(r.Right - 1, r.Top))
            Case AxisPosition.YAxis
                g.DrawLine(pe, New Point(r.Right - 1, r.Top), New Point(r.Right - 1, r.Bottom))
            Case AxisPosition.SecondaryYAxis
            Case Else
                Throw New EnumerationException(m_AxisPosition)
        End Select
        pe.Dispose()
    End Sub

    ''' <summary>
    ''' Marks are drawn every m_TickMarkStepSize ticks, starting at the strip edge facing the plot
    ''' and running outward over m_TickMarkLength pixels. Index 0, at the axis start, is never
    ''' drawn.
    ''' </summary>
    Private Sub DrawTickMarks(g As Graphics)
        Dim i As Integer
        Dim p, p2 As Point
        Dim pe As Pen
        If m_TickValues Is Nothing Then Return
        pe = New Pen(Color)
        For i = 0 To m_NumTicks - 1 Step m_TickMarkStepSize
            If i <> 0 Then
                Select Case m_AxisPosition
                    Case AxisPosition.XAxis
                        p.X = Transform_DataToLayout(m_TickValues(i))
                        p.Y = m_TickMarkRect.Top
                        p2.X = p.X
                        p2.Y = p.Y + (m_TickMarkLength - 1)
                    Case AxisPosition.YAxis
                        p.X = m_TickMarkRect.Right - 1
                        p.Y = Transform_DataToLayout(m_TickValues(i))
                        p2.X = p.X - (m_TickMarkLength - 1)
                        p2.Y = p.Y
                    Case AxisPosition.SecondaryYAxis
                        p.X = m_TickMarkRect.Left
                        p.Y = Transform_DataToLayout(m_TickValues(i))
                        p2.X = p.X + (m_TickMarkLength - 1)
                        p2.Y = p.Y
                    Case Else
                        Throw New EnumerationException(m_AxisPosition)
                End Select
                g.DrawLine(pe, p, p2)
            End If
        Next
        pe.Dispose()
    End Sub

    ''' <summary>
    ''' Grid lines are faint, alpha 25 of the foreground color, and span the other axis's band along
    ''' its length, which final layout aligned to the plot area, so both axes must be laid out
    ''' first. Unlike tick marks they include the first tick. Secondary Y axes draw none.
    ''' </summary>
    Private Sub DrawGridLines(g As Graphics)
        Dim i As Integer
        Dim p, p2 As Point
        Dim pe As Pen
        Dim r As Rectangle
        If m_AxisPosition = AxisPosition.SecondaryYAxis Then Return
        pe = New Pen(Color.FromArgb(25, Graph.ForegroundColor))
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                r = Graph.YAxis.m_LayoutRegion.Bounds
                p.Y = r.Top
                p2.Y = r.Bottom - 1
            Case AxisPosition.YAxis
                r = Graph.XAxis.m_LayoutRegion.Bounds
                p.X = r.Left
                p2.X = r.Right - 1
            Case Else
                Throw New EnumerationException(m_AxisPosition)
        End Select
        For i = 0 To m_NumTicks - 1 Step m_TickMarkStepSize
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    p.X = Transform_DataToLayout(m_TickValues(i))
                    p2.X = p.X
                Case AxisPosition.YAxis
                    p.Y = Transform_DataToLayout(m_TickValues(i))
                    p2.Y = p.Y
                Case Else
                    Throw New EnumerationException(m_AxisPosition)
            End Select
            g.DrawLine(pe, p, p2)
        Next
        pe.Dispose()
    End Sub

    ''' <summary>
    ''' Draws every m_TickLabelStepSize-th label in a box placed on its tick, without wrapping and
    ''' with an ellipsis when truncation is allowed.
    ''' </summary>
    Private Sub DrawTickLabels(g As Graphics)
        Dim i As Integer
        Dim r As Rectangle
        Dim halfLabelHeight As Integer
        Dim p_MaxLabelLen As Integer
        Dim labelHt As Integer
        Dim sf As StringFormat
        Dim bsu As Brush
        Dim labelFont As Font

        labelFont = TickLabelFont

        bsu = New SolidBrush(Color)
        sf = New StringFormat
        Dim tickLabelX As Integer                                       'These items used only when m_ForceHorizontalTickLabels=True
        With sf
            .FormatFlags = .FormatFlags Or StringFormatFlags.NoWrap
            If m_AxisPosition = AxisPosition.XAxis And m_ForceHorizontalTickLabels Then
                .Alignment = StringAlignment.Center
            Else
                .Alignment = StringAlignment.Far
            End If
            .LineAlignment = StringAlignment.Center
            If m_LabelTruncationAllowed Then
                .Trimming = StringTrimming.EllipsisCharacter
            Else
                .Trimming = StringTrimming.None
            End If
        End With
        '
        labelHt = DrawingSupport.FontHeight(labelFont, g, True)
        halfLabelHeight = CInt(Math.Floor(labelHt / 2))
        For i = 0 To m_NumTicks - 1 Step m_TickLabelStepSize
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    If m_ForceHorizontalTickLabels Then
                        ' Horizontal X labels get half the plot width per tick interval on each
                        ' side, so a 400-pixel plot with 11 ticks gives boxes 40 pixels wide. A
                        ' box starting left of the graph is pinned to its left edge; one running
                        ' past the right is moved left by about half the label's measured width.
                        p_MaxLabelLen = CInt(0.5 * (Graph.PlotArea.LayoutRectangle.Right - Graph.PlotArea.LayoutRectangle.Left) / (m_NumTicks - 1))
                        tickLabelX = Transform_DataToLayout(m_TickValues(i)) - p_MaxLabelLen
                        ' Add this to keep the labels from going over the layout rect
                        If (tickLabelX < Graph.LayoutRect.Left) Then
                            tickLabelX = Graph.LayoutRect.Left
                        End If
                        If (tickLabelX + 2 * p_MaxLabelLen) > Graph.LayoutRect.Right Then
                            tickLabelX = tickLabelX - (CInt(g.MeasureString(m_TickLabels(i), labelFont).Width / 2) - 2)
                        End If
                        r = New Rectangle(tickLabelX, m_TickLabelRect.Y, 2 * p_MaxLabelLen, labelHt)
                    Else
                        ' Other X label boxes are one line height wide and the full strip deep,
                        ' and only in this case is the last argument to DrawTextInRectangle True.
                        r = New Rectangle(Transform_DataToLayout(m_TickValues(i)) - halfLabelHeight,
                                          m_TickLabelRect.Y, 2 * halfLabelHeight, m_TickLabelRect.Height)
                    End If
                Case AxisPosition.YAxis
                    ' Y labels fill the strip's width and one line height centred on the tick; far
                    ' alignment sets them toward the right, where the ticks are.
                    r = New Rectangle(m_TickLabelRect.X, Transform_DataToLayout(m_TickValues(i)) - halfLabelHeight, m_TickLabelRect.Width, labelHt)
                Case AxisPosition.SecondaryYAxis
                    r = New Rectangle(m_TickLabelRect.X, Transform_DataToLayout(m_TickValues(i)) - halfLabelHeight, m_TickLabelRect.Width, labelHt)
                Case Else
                    Throw New EnumerationException(m_AxisPosition)
            End Select
            Call DrawingSupport.DrawTextInRectangle(g, m_TickLabels(i), labelFont, bsu, r, sf, (m_AxisPosition = AxisPosition.XAxis) And Not m_ForceHorizontalTickLabels)
        Next
        sf.Dispose()
        bsu.Dispose()
    End Sub

    ''' <summary>
    ''' Each zone with a non-empty rectangle shows its full label, or its short label when the full
    ''' one measures wider than the rectangle. Dotted separators run the height of the Y axis band
    ''' at zone edges, except at an edge equal to the axis minimum or maximum.
    ''' </summary>
    Private Sub DrawZoneLabels(g As Graphics)
        Dim i As Integer
        Dim labelFont As Font
        Dim bsu As Brush
        Dim pZoneBorder As Pen
        Dim lbl As String
        Dim r As Rectangle
        Dim yMin As Integer
        Dim yMax As Integer
        labelFont = ZoneLabelFont
        bsu = New SolidBrush(Color)
        pZoneBorder = New Pen(Graph.ForegroundColor)
        pZoneBorder.DashStyle = Drawing2D.DashStyle.Dot
        r = Graph.YAxis.m_LayoutRegion.Bounds
        yMin = r.Top
        yMax = r.Bottom - 1
        For i = 0 To m_ZoneLabels.Length - 1
            If Not m_ZoneLabelRects(i).IsEmpty Then
                If g.MeasureString(m_ZoneLabels(i).FullLabel, labelFont).Width > m_ZoneLabelRects(i).Width Then
                    lbl = m_ZoneLabels(i).SmallLabel
                Else
                    lbl = m_ZoneLabels(i).FullLabel
                End If
                g.DrawString(lbl, labelFont, bsu, m_ZoneLabelRects(i), StockGraphicsObjects.StandardStringFormat)
                If m_ZoneLabels(i).Minimum <> m_Minimum Then g.DrawLine(pZoneBorder, m_ZoneLabelRects(i).Left, yMin, m_ZoneLabelRects(i).Left, yMax)
                If m_ZoneLabels(i).Maximum <> m_Maximum Then g.DrawLine(pZoneBorder, m_ZoneLabelRects(i).Right, yMin, m_ZoneLabelRects(i).Right, yMax)
            End If
        Next i
        bsu.Dispose()
        pZoneBorder.Dispose()
    End Sub

#End Region

#Region "Transformation Values and Methods"

    ''' <summary>
    ''' Linear or log transform coefficients set in PerformFinalLayout; NaN after ResetLayoutState.
    ''' </summary>
    Private m_TransformA As Double
    Private m_TransformB As Double

    Friend ReadOnly Property TransformA As Double
        Get
            Return m_TransformA
        End Get
    End Property

    Friend ReadOnly Property TransformB As Double
        Get
            Return m_TransformB
        End Get
    End Property

    ''' <summary>
    ''' Maps a data value to a pixel along the axis. NaN and negative infinity go 65535 pixels off
    ''' the low end and positive infinity off the high end, with the sign of B choosing the
    ''' direction. On a Y axis negative infinity therefore gives +65535, below the band. Finite
    ''' results are clamped to ±10,000,000, and a conversion overflow is sent off the end on the
    ''' value's side of the minimum.
    ''' </summary>
    Friend Function Transform_DataToLayout(v As Double) As Integer

        Dim w As Integer
        If Double.IsNaN(v) Then Return -65535 * Math.Sign(m_TransformB)
        If Double.IsNegativeInfinity(v) Then Return -65535 * Math.Sign(m_TransformB)
        If Double.IsPositiveInfinity(v) Then Return 65535 * Math.Sign(m_TransformB)
        Try
            If m_LogScale Then
                w = CInt(m_TransformA + Math.Log(v / m_Minimum, 10) * m_TransformB)
            Else
                w = CInt(m_TransformA + (v - m_Minimum) * m_TransformB)
            End If
            If w < -10000000 Then
                Return -10000000
            ElseIf w > 10000000 Then
                Return 10000000
            Else
                Return w
            End If
        Catch ex As OverflowException
            If v < m_Minimum Then
                Return -65535 * Math.Sign(m_TransformB)
            Else
                Return 65535 * Math.Sign(m_TransformB)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Inverse of Transform_DataToLayout: with the earlier X example, pixel Left + 100 gives 0 +
    ''' 100 / 4 = 25.
    ''' </summary>
    Friend Function Transform_LayoutToData(v As Integer) As Double
        If m_LogScale Then
            Return m_Minimum * 10 ^ ((v - m_TransformA) / m_TransformB)
        Else
            Return m_Minimum + (v - m_TransformA) / m_TransformB
        End If
    End Function

    ''' <summary>
    ''' Pixels per data unit on linear axes and pixels per decade on log axes.
    ''' </summary>
    Friend ReadOnly Property PixelsPerDataUnit As Double
        Get
            Return Math.Abs(m_TransformB)
        End Get
    End Property

#End Region

#Region "Various Conversion Functions"

#Region "Value Rounding Functions"

    Private ReadOnly Property RoundingIncrement(whichIncrement As AxisRoundingStyle) As Double
        Get
            Select Case whichIncrement
                Case AxisRoundingStyle.Coarse : Return m_CoarseRoundingIncrement
                Case AxisRoundingStyle.Fine : Return m_FineRoundingIncrement
                Case Else : Throw New EnumerationException(whichIncrement)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Rounds a data value to a coarse or fine step, first moving it one step down or up by the
    ''' sign of p_Offset. Linear and date axes use the increments from Calculate and round the
    ''' distance from the minimum, which anchors the grid at the axis start rather than at zero. Log
    ''' axes take the step from the value's decade: with minimum 1, 3456 is in decade 3, giving a
    ''' coarse step of 100 and a fine step of 1.
    ''' </summary>
    Friend Overridable Function RoundValue(v As Double, roundingType As AxisRoundingStyle, Optional p_Offset As Integer = 0) As Double

        Dim exp As Integer
        Dim incr As Double

        If m_LogScale Then
            '
            ' Determine the rounding increment from the power of ten
            ' that the value falls in
            '
            If v <= 0 Then Return v
            exp = CInt(Math.Floor(Math.Log(v / m_Minimum, 10)))
            incr = m_Minimum * 10 ^ (exp - 1)
            If roundingType = AxisRoundingStyle.Coarse Then
                incr = incr
            Else
                incr = incr / 100
            End If
        Else
            incr = RoundingIncrement(roundingType)
        End If
        If p_Offset < 0 Then
            v = v - incr
        ElseIf p_Offset > 0 Then
            v = v + incr
        End If
        If m_LogScale Then
            Return DoubleUtil.RoundToNearest(v, incr)
        Else
            Return DoubleUtil.RoundToNearest(v - m_Minimum, incr) + m_Minimum
        End If

    End Function

#End Region

    ''' <summary>
    ''' Base formatting only applies the scale factor and uses Double.ToString; formatStyle and
    ''' p_RemoveCurrencySymbol are not read here.
    ''' </summary>
    Friend Overridable Function FormatValue(v As Double, formatStyle As AxisValueFormat, p_RemoveCurrencySymbol As Boolean) As String

        v = ApplyScaleFactor(v)
        Return v.ToString()

    End Function

    ''' <summary>
    ''' Divides by ten to the factor's exponent, so with Thousands 12000 becomes 12. Infinities and
    ''' NaN pass through untouched.
    ''' </summary>
    Friend Function ApplyScaleFactor(v As Double) As Double
        If Double.IsInfinity(v) Then Return v
        If Double.IsNaN(v) Then Return v
        Return v / 10 ^ ScaleFactorNumericValueFromEnum(m_ScaleFactor)
    End Function

    ''' <summary>
    ''' Inverse of ApplyScaleFactor: with Thousands, 12 becomes 12000.
    ''' </summary>
    Friend Function RemoveScaleFactor(v As Double) As Double
        If Double.IsInfinity(v) Then Return v
        If Double.IsNaN(v) Then Return v
        Return v / 10 ^ -ScaleFactorNumericValueFromEnum(m_ScaleFactor)
    End Function

#End Region

#Region "Context Menu"

    ''' <summary>
    ''' Text edited in place in the title region becomes the manual title. Unchanged text is
    ''' ignored, so an automatic title stays automatic.
    ''' </summary>
    Private Sub m_TitleTextRegion_TextChanged(sender As Object, ea As TextChangedEventArgs) Handles m_TitleTextRegion.TextChanged
        If ea.NewText <> TitleText Then TitleText = ea.NewText
    End Sub

    Private Sub m_LayoutRegion_ContextMenuDisplayEvent(sender As Object, ea As DisplayContextMenuEventArgs) Handles m_LayoutRegion.DisplayContextMenu
        AddContextMenuItems(ea.Menu)
    End Sub

    ''' <summary>
    ''' The title's menu gets the axis menu items plus an entry for editing the title in place.
    ''' </summary>
    Private Sub m_TextRegion_ContextMenuDisplayEvent(sender As Object, ea As DisplayContextMenuEventArgs) Handles m_TitleTextRegion.DisplayContextMenu
        AddContextMenuItems(ea.Menu)
        '
        ea.Menu.AddMenuItem(Me.Graph, "EditAxisTitleText", AddressOf Command_EditAxisTitleText)
        '
    End Sub

    ''' <summary>
    ''' The base menu offers the axis options dialog, opened in the context of this axis.
    ''' </summary>
    Friend Overridable Sub AddContextMenuItems(theMenu As ContextMenuItem)
        theMenu.AddMenuItem(Me.Graph, "AxisOptions", AddressOf Command_AxisOptions)
    End Sub
    Private Sub Command_AxisOptions(sourceMenuItem As ContextMenuItem)
        Me.Graph.ShowOptionsDialogInContext(Me)
    End Sub

    Private Sub Command_EditAxisTitleText(sourceMenuItem As ContextMenuItem)
        m_TitleTextRegion.EditText(Me.Graph)
    End Sub

#End Region

#Region "Disposal"

    ''' <summary>
    ''' Runs once; later calls return at once, and CheckDisposed throws from then on.
    ''' </summary>
    Friend Sub Dispose() Implements IDisposable.Dispose
        If m_Disposed Then Return
        Me.DisposeManagedResources()
        Me.DisposeUnmanagedResources()
        m_Disposed = True
        GC.SuppressFinalize(Me)
    End Sub

    Friend Sub CheckDisposed()
        If Not m_Disposed Then Return
        Throw New ObjectDisposedException(Me.GetType.Name)
    End Sub

    Private Sub DisposeManagedResources()
        ' Resume Next keeps a failure disposing one font from stopping the rest. Each field is set
        ' to Nothing so a second call skips it.
        On Error Resume Next
        If Not m_TickLabelFont Is Nothing Then
            m_TickLabelFont.Dispose()
            m_TickLabelFont = Nothing
        End If
        If Not m_TitleFont Is Nothing Then
            m_TitleFont.Dispose()
            m_TitleFont = Nothing
        End If
        If Not m_ScaleFactorFont Is Nothing Then
            m_ScaleFactorFont.Dispose()
            m_ScaleFactorFont = Nothing
        End If
        If Not m_ZoneLabelFont Is Nothing Then
            m_ZoneLabelFont.Dispose()
            m_ZoneLabelFont = Nothing
        End If
        On Error GoTo 0
    End Sub

    Private Sub DisposeUnmanagedResources()
    End Sub

#End Region

End Class
