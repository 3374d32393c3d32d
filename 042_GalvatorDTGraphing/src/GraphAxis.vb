Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing.Dialog
Imports Galvator.DT.Graphing.Layout

''' <summary>Base object for horizontal and vertical axes.  Handles
''' layout and display of axis items.</summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public MustInherit Class GraphAxis
    Implements IDisposable, IFormatGraphLayoutText

    ''' <summary>
    ''' Numeric scale factors are powers of ten within this range, and they are the only ones
    ''' accepted on axes without named scale factors.
    ''' </summary>
    Public Const MIN_SCALE_FACTOR As Integer = -100
    Public Const MAX_SCALE_FACTOR As Integer = 100
    ''' <summary>
    ''' Base pixel sizes, multiplied by the graph's FontScaling during layout.
    ''' </summary>
    Private Const TICK_MARK_LENGTH As Integer = 4 '    pixels
    Private Const TICK_MARK_SPACE As Integer = 2 '     pixels
    ''' <summary>
    ''' Must equal the number of cases in NiceTimeIncrement.
    ''' </summary>
    Private Const NUM_NICE_TIME_INCREMENTS As Integer = 18 '   for nice date/time scaling routines

    ''' <summary>
    ''' Axis date values are in days, so one second is 1/86400 and one minute 1/1440.
    ''' </summary>
    Public Const oneSecond As Double = 1.1574074074074073E-05
    Public Const oneMinute As Double = 0.0006944444444444445
    Public Const oneHour As Double = 0.041666666666666664
    Public Const oneDay As Double = 1
    ''' <summary>
    ''' Average year length, counting leap years.
    ''' </summary>
    Public Const oneYear As Double = 365.25

#Region "member variables, get property implementations, constructors, initializers"
    Private m_Disposed As Boolean '             whether dispose has run for this object

    '####  member variables for additional information set by graph classes
    Private m_Graph As Graph
    Private m_AxisType As AxisType
    Private m_AxisPosition As AxisPosition
    Private m_MinimumNumTicks As Integer '      min # of ticks supported by this axis
    Private m_MaximumNumTicks As Integer '      max # of ticks supported by this axis
    Private m_NamedScaleFactorsAllowed As Boolean '     false = axis allows only #'s for a
    '                                       scale factor (i.e. has no "thousands", etc)
    Private m_LabelTruncationAllowed As Boolean ' whether axis can shorten tick labels
    Private m_ManualScalingAllowed As Boolean '  whether user may manually adjust
    Private m_CustomAutoscalingDefined As Boolean
    Private m_CustomAutoscalingMinimum As Double
    Private m_CustomAutoscalingMaximum As Double
    Private m_CustomAutoscalingNumTicks As Integer
    Private m_CustomAutoscalingScaleFactor As ScaleFactor

    '####  member values for properties defined at run-time
    Private m_DateScaling As Boolean '      specifies whether date scaling may
    '                               be used on this axis
    Private m_LogScalingAllowed As Boolean '    specifies whether log-scaling may
    '                               be used on this axis

    '####  member variables for standardized, automatic typical properties
    Private m_DisplayAxis As Boolean
    Private m_DisplayGridLines As Boolean
    Private m_DisplayTickLabels As Boolean
    Private m_DisplayScaleFactor As Boolean
    Private m_DisplayZoneLabels As Boolean
    Private m_AutomaticTitleText As String
    Private m_TitleTextIsAutomatic As Boolean
    Private m_TitleText As String

    Private m_LogScale As Boolean
    Private m_ScalingIsAutomatic As Boolean
    Private m_Minimum As Double
    Private m_Maximum As Double
    Private m_NumTicksIsAutomatic As Boolean
    Private m_NumTicks As Integer
    Private m_ScaleFactor As ScaleFactor
    Private m_FormattingIsAutomatic As Boolean
    Private m_Color As Color
    Private m_TickLabelFont As GraphFont
    Private m_TitleFont As GraphFont
    Private m_ScaleFactorFont As GraphFont
    Private m_ZoneLabelFont As GraphFont

    '####  routed in after updatelayout() is called
    Private m_ForceHorizontalTickLabels As Boolean
    ''' <summary>
    ''' Tick values and labels are parallel arrays of m_NumTicks entries.
    ''' </summary>
    Private m_TickValues() As Double '              calculated values at which ticks occur
    Private m_TickLabels() As String '              labels (if any) for tick values
    Private m_ZoneLabels() As ZoneLabel
    ''' <summary>
    ''' NaN until Calculate sets them; 0 on log axes.
    ''' </summary>
    Private m_CoarseRoundingIncrement As Double '   used by RoundValue()
    Private m_FineRoundingIncrement As Double '     used by RoundValue()
    Private m_ScalingLabelText As String
    Private m_TickMarkLength As Integer '          pixel length of tick marks
    Private m_TickMarkSpace As Integer '          pixel space between tick and graph
    Private m_MinimalLayoutMode As Boolean
    '                               true = simplified layout
    Private m_BorderLinesVisible As Boolean
    ' true = axis lines of the graph are draw
    Private m_TickMarksVisible As Boolean
    ' true = tick marks are drawn on the axes
    Private m_TickMarkRect As Rectangle
    ' pixel rectangle occupied by tick marks
    Private m_TickMarkStepSize As Integer
    ' how frequently tick marks are drawn
    Private m_GridLinesVisible As Boolean
    ' true = gridlines are visible in the current layout
    Private m_TickLabelsVisible As Boolean
    ' true = tick labels occupy space in the layout
    Private m_TickLabelMaxLength As Integer
    ' length of longest tick label
    Private m_TickLabelStepSize As Integer
    ' every xth tick has a label drawn
    Private m_TickLabelRect As Rectangle
    ' pixel rectangle occupied by tick labels
    Private m_ZoneLabelRects() As Rectangle
    ' pixel rectangles occupied by the zone labels
    Private m_ScaleFactorVisible As Boolean
    ' true = scale factor is visible in current layou
    Private m_MaxTickLabelFontResizeFactor As Double
    ' maximum factor by which the automatic tick label font may be scaled
    ' in the current layout

    Private m_TransformA As Double ' layout = A + B * data
    Private m_TransformB As Double ' layout = A + B * data

    '####  layout regions
    Private WithEvents m_LayoutRegion As LayoutRegion
    Private WithEvents m_TitleTextRegion As TextLayoutRegion
    Private m_ScaleFactorTextRegion As TextLayoutRegion
    Private m_ZoneLabelRegion As LayoutRegion
#End Region

#Region " abstract property/method declarations "

    ''' <summary>Calculates new scaling values for the axis</summary>
    ''' <param name="p_AxisRequest">Specifies the reason this calculation is being run, and
    ''' what should be done if the axis scaling is to be extended.</param>
    ''' <param name="p_AxisMinimum">Axis minimum value reported and recorded</param>
    ''' <param name="p_AxisMaximum">Axis maximum value reported and recorded</param>
    ''' <param name="p_AxisNumTicks">specifies how many tick marks this
    ''' axis is responsible for displaying</param>
    ''' <param name="p_ScaleFactor">Scale factor applied to tick labels</param>
    Friend MustOverride Sub CalculateScaling(ByVal p_AxisRequest As AxisRequest,
                         ByRef p_AxisMinimum As Double, ByRef p_AxisMaximum As Double,
                         ByRef p_AxisNumTicks As Integer, ByRef p_ScaleFactor As ScaleFactor)

    ''' <summary>Calculates the text labels based on the TickValues().</summary>
    ''' <param name="p_TickValues">Array of position values for the ticks</param>
    ''' <returns>The strings for each tick label, starting with element zero</returns>
    Friend MustOverride Function CalculateTickLabels(ByVal p_TickValues() As Double) As String()

    ''' <summary>Constructs the options dialog contents for the axis and its
    ''' parent graph.</summary>
    ''' <param name="theDialog">The dialog object to modify</param>
    Friend MustOverride Sub ConstructOptionsDialog(
                               ByVal theDialog As Galvator.DT.Graphing.Dialog.OptionsDialog)

#End Region

#Region " static shared support functions "

    Public Sub Reserved()
    End Sub

    ''' <summary>Rounds numeric axis values "nicely" so that
    ''' the beginning and end of the scale is round as well as
    ''' attempts to ensure that ticks occur at nice values.</summary>
    ''' <param name="dataMin">Smallest data value</param>
    ''' <param name="dataMax">Highest data value</param>
    ''' <param name="requireMinGap">Use .1's to give data a gap
    ''' regardless of nice tick locations</param>
    ''' <param name="requireMaxGap">Use .1's to give data a gap
    ''' regardless of nice tick locations</param>
    ''' <param name="chartMin">Returns lowest number on chart,
    ''' slightly beyond dataMin</param>
    ''' <param name="chartMax">Returns largest number on chart,
    ''' slightly beyond dataMax</param>
    ''' <param name="numTicks">Returns number of tick marks on chart</param>
    Public Shared Sub NiceTickSpacing(ByVal dataMin As Double, ByVal dataMax As Double,
            ByVal requireMinGap As Boolean, ByVal requireMaxGap As Boolean,
            ByRef chartMin As Double, ByRef chartMax As Double, ByRef numTicks As Integer)
        Dim chartRange As Double
        Dim tickIncr As Double
        Dim order As Integer
        Dim orderIncr As Double

        If Double.IsInfinity(dataMin) Or Double.IsNaN(dataMin) Then _
                    Throw New ArgumentException("DataMin")
        If Double.IsInfinity(dataMax) Or Double.IsNaN(dataMax) Then _
                            Throw New ArgumentException("DataMax")
        If dataMax < dataMin Then _
                            Throw New ArgumentException("DataMin/DataMax")
        If dataMin = dataMax Then ' can't divide by zero!
            ' Widens by 10% of the value on each side, so 50..50 becomes 45..55. Zero becomes
            ' -0.5..0.5.
            If dataMin <> 0 Then
                dataMin -= 0.1 * Math.Abs(dataMin)
                dataMax += 0.1 * Math.Abs(dataMax)
            Else
                dataMin -= 0.5
                dataMax += 0.5
            End If
        End If

        chartRange = dataMax - dataMin

        ' The gap is a thousandth of the range; for range 40 each end moves by 0.04. That is
        ' enough to push an end lying exactly on a tick out to the next tick.
        If requireMinGap Then
            dataMin -= chartRange / 1000.0

            ' Keeps the shifted end strictly below zero rather than exactly at it.
            If dataMin = 0 Then dataMin = -Double.Epsilon
        End If

        If requireMaxGap Then
            dataMax += chartRange / 1000.0

            If dataMax = 0 Then dataMax = Double.Epsilon
        End If

        chartRange = dataMax - dataMin

        ' Find the minimum number of ticks needed based on number of digits of accuracy;
        ' nice values are 1, 2 or 5 times a power of ten,
        ' eg 1000000, 200000, 5000, 10, 1, .5, .02.
        order = CInt(Math.Floor(Math.Round(Math.Log(chartRange, 10), 10)))
        ' Math.Round() is used above to avoid imprecision of the Math.Log computation
        ' (a value just below a power of ten could otherwise give the wrong order)
        orderIncr = chartRange / Math.Pow(10, order)
        ' Chooses 1, 2, 5 or 10 times 10^(order-1). A range of 37 gives order 1 and orderIncr 3.7,
        ' so the increment is 5; data 3..40 then spans 0..40 with 9 ticks.
        If orderIncr <= 1 Then
            tickIncr = 1 * Math.Pow(10, order - 1)
        ElseIf orderIncr <= 2 Then
            tickIncr = 2 * Math.Pow(10, order - 1)
        ElseIf orderIncr <= 5 Then
            tickIncr = 5 * Math.Pow(10, order - 1)
        Else
            tickIncr = 10 * Math.Pow(10, order - 1)
        End If

        ' Guards the divisions by the increment below.
        If Not tickIncr <= 0 Then
            chartMin = (Math.Floor(dataMin / tickIncr)) * tickIncr
            ' Round to beyond next smaller tick interval
            chartMax = (Math.Ceiling(dataMax / tickIncr)) * tickIncr
            ' Round to beyond next larger tick interval
            numTicks = CInt(Math.Round(1 + (chartMax - chartMin) / tickIncr))

            ' multiplication by the tick increment can introduce small finite errors
            ' (e.g. 5.03946880342044E-06 * 1000000 = 5.0394688034204396); converting
            ' through a string removes them
            chartMin = CDbl(CStr(chartMin))
            chartMax = CDbl(CStr(chartMax))

            ' One tick or fewer falls through to the fallback; otherwise the rounded bounds are
            ' final.
            If numTicks > 1 Then Exit Sub
        End If
        ' if came here, something went wrong (like chartRange was zero)
        chartMin = dataMin
        chartMax = dataMax
        ' The fallback pads by a tenth of the range and uses 10 ticks.
        If requireMinGap Then _
                            chartMin -= (dataMax - dataMin) / 10.0
        If requireMaxGap Then _
                            chartMax += (dataMax - dataMin) / 10.0
        numTicks = 10
    End Sub

    ' Returns the recommended number of tick marks, between 5 and 12
    ' for a numeric axis, to best display the given scale.
    Friend Shared Function NiceTickCount(ByVal p_FixedMinimum As Double, ByVal p_FixedMaximum As Double) As Integer
        Dim optimalAxisMin As Double, optimalAxisMax As Double, optimalAxisNumTicks As Integer
        Dim testAxisMax As Integer, testAxisMin As Double, axisRange As Double
        Dim testTickRangeFinalDigitOrderTotal As Integer, testTickRangeFinalDigitOrder As Double
        Dim mostOptimalROAFinalDigitOrderTotal As Integer
        Dim testNumTicks As Integer, mostOptimalNumTicks As Integer

        ' When nice spacing reproduces the fixed bounds exactly, its own count is used; 0..40
        ' gives 9.
        NiceTickSpacing(p_FixedMinimum, p_FixedMaximum, False, False,
                            optimalAxisMin, optimalAxisMax, optimalAxisNumTicks)

        If optimalAxisMin = p_FixedMinimum And optimalAxisMax = p_FixedMaximum Then
            Return optimalAxisNumTicks
        End If

        axisRange = p_FixedMaximum - p_FixedMinimum

        ' Test each tick count from five to twelve and look for the one whose inner
        '   tick values need the fewest significant digits on average.

        mostOptimalROAFinalDigitOrderTotal = -1000 ' any total order is more than this

        ' Each count n gives n-1 equal intervals between the fixed ends. Positions k = 2..n-1 are
        ' scored with DoubleUtil.FinalDigitOrder.
        For testNumTicks = 5 To 12
            testTickRangeFinalDigitOrder = axisRange / (testNumTicks - 1) ' increment between ticks
            ' for this test number of ticks

            testTickRangeFinalDigitOrderTotal = 0
            For testAxisMax = 2 To testNumTicks - 1
                testAxisMin = p_FixedMinimum + (testAxisMax - 1) * testTickRangeFinalDigitOrder
                testTickRangeFinalDigitOrderTotal +=
                    DoubleUtil.FinalDigitOrder(testAxisMin)
            Next
            ' The quotient is stored in an Integer, so the average is rounded to a whole number
            ' before it is compared.
            testTickRangeFinalDigitOrderTotal =
                testTickRangeFinalDigitOrderTotal / (testNumTicks - 2) ' average over the
            ' ticks which are not forced to equal the actual minimum and actual maximum

            If testTickRangeFinalDigitOrderTotal > mostOptimalROAFinalDigitOrderTotal Or
                testTickRangeFinalDigitOrderTotal = mostOptimalROAFinalDigitOrderTotal _
                    And Math.Abs(testTickRangeFinalDigitOrderTotal - 8) <
                        Math.Abs(mostOptimalROAFinalDigitOrderTotal - 8) _
                        Then
                ' A higher average wins; And binds before Or, so a tie is won only by an average
                ' nearer 8. Otherwise the count tested first keeps the tie.
                mostOptimalNumTicks = testNumTicks
                mostOptimalROAFinalDigitOrderTotal = testTickRangeFinalDigitOrderTotal
            End If

        Next ' testNumTicks

        ' The -1000 start lets the first count tested win unless its score is that low.
        Return mostOptimalNumTicks

    End Function

    ''' <summary>Rounds numeric axis values "nicely" when the scale is in years,
    ''' months, days or hours.</summary>
    ''' <param name="dataMin">Smallest data value</param>
    ''' <param name="dataMax">Highest data value</param>
    ''' <param name="requireMinGap">Use .1's to give data a gap
    ''' regardless of nice tick locations</param>
    ''' <param name="requireMaxGap">Use .1's to give data a gap
    ''' regardless of nice tick locations</param>
    ''' <param name="chartMin">Returns lowest number on chart,
    ''' slightly beyond dataMin</param>
    ''' <param name="chartMax">Returns largest number on chart,
    ''' slightly beyond dataMax</param>
    ''' <param name="numTicks">Returns number of tick marks on chart</param>
    Friend Shared Sub NiceTickSpacing_DateFormat(ByVal dataMin As Double, ByVal dataMax As Double,
            ByVal requireMinGap As Boolean, ByVal requireMaxGap As Boolean,
            ByRef chartMin As Double, ByRef chartMax As Double, ByRef numTicks As Integer)
        Dim chartRange As Double
        Dim niceRoundedMaxDivision As Double

        If Double.IsInfinity(dataMin) Or Double.IsNaN(dataMin) Then _
                    Throw New ArgumentException("DataMin")
        If Double.IsInfinity(dataMax) Or Double.IsNaN(dataMax) Then _
                            Throw New ArgumentException("DataMax")
        If dataMax < dataMin Then _
                            Throw New ArgumentException("DataMin/DataMax")

        ' Values are OLE Automation dates counted in days (DateTime.FromOADate), so 1 is a day and
        ' fractions are times of day.
        chartRange = dataMax - dataMin
        If chartRange = 0 Then ' no points on chart
            ' A single point is padded by two days on each side and snapped to whole days; 10.5
            ' gives 8..13 with 6 ticks.
            chartMin = Math.Floor(dataMin - 2)
            chartMax = Math.Ceiling(dataMax + 2)
            numTicks = CInt(Math.Round(chartMax - chartMin + 1))

        ElseIf chartRange > 5.0 * 365.25 Then ' scale is in years
            ' Over five years, spacing is done on calendar years. The year after dataMax's year is
            ' included so the last partial year is covered, and the bounds are mapped back to
            ' January 1. numTicks then counts year ticks, not equal steps in days.
            dataMin = DateTime.FromOADate(dataMin).Year
            dataMax = DateTime.FromOADate(dataMax).Year + 1
            NiceTickSpacing(dataMin, dataMax, False, False, chartMin, chartMax, numTicks)
            chartMin = DateSerial(chartMin, 1, 1).ToOADate
            chartMax = DateSerial(chartMax, 1, 1).ToOADate

        ElseIf chartRange >= 5.0 Then ' scale is in days
            ' From five days to five years, day numbers are spaced like plain numbers; a 37-day
            ' span gets a 5-day increment.
            NiceTickSpacing(dataMin, dataMax, requireMinGap, requireMaxGap,
                chartMin, chartMax, numTicks)

        Else ' scale is in hours or something less
            If chartRange = 0 Then
                dataMin -= 10.0
                dataMax += 10.0
                chartRange = dataMax - dataMin
            End If

            ' Gaps here are a twenty-fifth of the range, much wider than the thousandth used for
            ' plain numbers.
            If requireMinGap Then
                dataMin -= chartRange / 25.0
                If dataMin = 0 Then dataMin = -4.9406564584125E-324
            End If
            If requireMaxGap Then
                dataMax += chartRange / 25.0
                If dataMax = 0 Then dataMax = 4.9406564584125E-324
            End If
            chartRange = dataMax - dataMin

            ' For a 0.3-day span, ten 30-minute steps cover only about 0.21 day, so hourly ticks
            ' are chosen.
            niceRoundedMaxDivision = GetNiceRoundedDateSubDivider(chartRange)
            chartMin = Int(dataMin / niceRoundedMaxDivision) _
                * niceRoundedMaxDivision
            chartMax = (Int(dataMax / niceRoundedMaxDivision) + 1) _
                * niceRoundedMaxDivision

            ' When dataMax already sits on a multiple, the step added above overshoots by one
            ' whole increment, so the exact value is kept. With increment 0.25 and dataMax 1.0,
            ' chartMax stays 1.0 instead of 1.25.
            If (chartMax - dataMax = niceRoundedMaxDivision) Then _
                chartMax = dataMax

            If chartMin = chartMax Then _
                Throw New InvalidOperationException("ChartMin=ChartMax")

            ' The count includes both ends.
            numTicks = 1 + CInt((chartMax - chartMin) / niceRoundedMaxDivision)
        End If
    End Sub

    ''' <summary>Returns the lowest time increment which results in less than
    ''' 10 ticks for the given scale in days</summary>
    ''' <param name="theScale">Value in days from min to max for axis, 1.0=one day,.5=12 hours</param>
    ''' <returns>Double value of nice increment</returns>
    ''' <remarks>Returned value: 1.0=days, .0007=minutes, .041666=hours, .5=highest time increment</remarks>
    Private Shared Function GetNiceRoundedDateSubDivider(ByVal theScale As Double) As Double
        ' Picks the smallest listed increment whose tenfold exceeds the scale, so about ten
        ' intervals at most. Scales of 5 days or more (10 × 12 hours) never match the list.
        If theScale < 5.0 Then
            For ctr As Integer = 1 To NUM_NICE_TIME_INCREMENTS
                Dim NiceTimeIncriment As Double = NiceTimeIncrement(ctr)
                If theScale < 10.0 * NiceTimeIncriment Then
                    Return NiceTimeIncriment
                End If
            Next
        End If
        ' With no match, the implicit result is still 0 and becomes one day.
        If GetNiceRoundedDateSubDivider = 0 Then
            GetNiceRoundedDateSubDivider = 1.0
        End If
    End Function
    Private Shared Function NiceTimeIncrement(ByVal index As Integer) As Double
        ' Entries must stay in ascending order, because callers scan upward for the smallest fit
        ' and downward for the largest. Any other index yields 0.
        Select Case index
            Case 1
                NiceTimeIncrement = oneSecond '     seconds
            Case 2
                NiceTimeIncrement = oneSecond * 2
            Case 3
                NiceTimeIncrement = oneSecond * 5
            Case 4
                NiceTimeIncrement = oneSecond * 10
            Case 5
                NiceTimeIncrement = oneSecond * 15
            Case 6
                NiceTimeIncrement = oneSecond * 30
            Case 7
                NiceTimeIncrement = oneMinute '     minutes
            Case 8
                NiceTimeIncrement = oneMinute * 2
            Case 9
                NiceTimeIncrement = oneMinute * 5
            Case 10
                NiceTimeIncrement = oneMinute * 10
            Case 11
                NiceTimeIncrement = oneMinute * 15
            Case 12
                NiceTimeIncrement = oneMinute * 30
            Case 13
                NiceTimeIncrement = oneHour '     hours
            Case 14
                NiceTimeIncrement = oneHour * 2
            Case 15
                NiceTimeIncrement = oneHour * 3
            Case 16
                NiceTimeIncrement = oneHour * 4
            Case 17
                NiceTimeIncrement = oneHour * 6
            Case 18
                NiceTimeIncrement = oneHour * 12
        End Select
    End Function

    ''' <summary>Selects a nice increment in time for the given axis size when axis is expressed
    ''' in terms of time rather than days.</summary>
    ''' <param name="axisMin">Minimum axis value in days to consider</param>
    ''' <param name="axisMax">Maximum axis value in days to consider</param>
    ''' <returns>Integer number of ticks assigned for this range of dates</returns>
    ''' <remarks>Uses hours, minutes and seconds to best represent this span and assign
    ''' a nice number of ticks.</remarks>
    Friend Shared Function NiceTickCount_DateFormat(ByVal axisMin As Double, ByVal axisMax As Double) As Integer
        Dim axisRange As Double
        Dim orderIncr As Integer
        Dim tickRangeIncr As Double
        Dim optimalChartMin As Double
        Dim optimalChartMax As Double
        Dim optimalOrderNumTicks As Integer

        axisRange = axisMax - axisMin 'total range from max to min , in days

        ' The date nice spacing is tried first; if it reproduces the bounds exactly, its count is
        ' kept.
        NiceTickSpacing_DateFormat(axisMin, axisMax, False, False, optimalChartMin,
                                   optimalChartMax, optimalOrderNumTicks)
        If optimalChartMin = axisMin And optimalChartMax = axisMax Then
            Return optimalOrderNumTicks
        End If
        ' Scans from 12 hours down to 1 second and returns the first (largest) increment that
        ' gives 5 to 12 ticks with both ends on its multiples. For 0.25..0.5 day this is 1 hour,
        ' with 7 ticks.
        For index As Integer = NUM_NICE_TIME_INCREMENTS To 1 Step -1
            tickRangeIncr = NiceTimeIncrement(index)

            ' Errors are suppressed only around this conversion and restored on the next line.
            On Error Resume Next
            orderIncr = CInt(axisRange / tickRangeIncr + 1)

            On Error GoTo 0
            If orderIncr >= 5 And orderIncr <= 12 Then '   must be a natural number to qualify as # of ticks
                If DoubleUtil.IsIntegerDoubleValue(axisMin / tickRangeIncr, False) And
                    DoubleUtil.IsIntegerDoubleValue(axisMax / tickRangeIncr, False) Then
                    ' both min and max are whole multiples of the increment,
                    '    so use this increment's number of ticks
                    Return orderIncr
                End If
            End If
        Next '  increments
        ' Used when no increment fits.
        Return 5 '   default value if loop found no valid # ticks
    End Function

    ''' <summary>Converts scale factor enum to a string for the UIs.
    ''' UI layer assumes setting has already been validated.</summary>
    ''' <param name="theValue">Enumerated scale factor to convert</param>
    ''' <returns>String value for the UI</returns>
    Friend Shared Function ScaleFactorEnumToText(p_Graph As Graph, ByVal theValue As ScaleFactor) As String
        Return p_Graph.GetString(
            "ScaleFactor_Name_" & theValue.ToString)
    End Function

    ''' <summary>Converts scale factor string to the enum enumeration.
    ''' Assumes UI layer already performed validation.</summary>
    ''' <param name="scaleFactorString">String value to convert</param>
    ''' <returns>ScaleFactor enum value</returns>
    ''' <exception cref="ArgumentException">String doesn't match any valid setting</exception>
    ''' <remarks>Comparison is not case-sensitive.</remarks>
    Friend Shared Function ScaleFactorTextToEnum(p_Graph As Graph, ByVal scaleFactorString As String) As ScaleFactor
        Dim theItem As ScaleFactor

        ' Matching is against the text from Graph.GetString, ignoring case, so the accepted words
        ' follow the graph's current strings. Only defined enum members can match.
        scaleFactorString = UCase(scaleFactorString)
        For Each theItem In [Enum].GetValues(GetType(Graphing.ScaleFactor))
            If UCase(ScaleFactorEnumToText(p_Graph, theItem)) = scaleFactorString Then
                Return theItem
            End If
        Next theItem
        Throw New ArgumentException("ScaleFactorString")
    End Function

    ''' <summary>Gets the numeric value for the given scale factor.</summary>
    ''' <param name="p_ScaleFactor">An enumerated scale factor</param>
    ''' <returns>An integer value representing a numeric power of ten by which
    ''' a data value is multiplied to get the scaled value.</returns>
    ''' <remarks>Converts the named enum values to a numeric value.</remarks>
    Friend Shared Function ScaleFactorNumericValueFromEnum(p_ScaleFactor As ScaleFactor) As Integer
        Select Case p_ScaleFactor
            Case ScaleFactor.Thousands
                Return 3
            Case ScaleFactor.Thousandths
                Return -3
            Case ScaleFactor.Millions
                Return 6
            Case ScaleFactor.Millionths
                Return -6
            Case ScaleFactor.Billions
                Return 9
            Case ScaleFactor.Billionths
                Return -9
            Case Else
                ' Any value not matched above is taken as the power of ten itself, so a numeric
                ' factor of 2 divides by 100.
                Return CShort(p_ScaleFactor)
        End Select
    End Function
#End Region

#Region " constructor and initializers "
    Friend Sub New(ByVal p_Graph As Graph,
            ByVal p_AxisType As AxisType,
            ByVal p_AxisPosition As AxisPosition,
            ByVal p_MinimumNumTicks As Integer, ByVal p_MaximumNumTicks As Integer,
            ByVal p_NamedScaleFactorsAllowed As Boolean,
            ByVal p_LabelTruncationAllowed As Boolean,
            ByVal p_LogScalingAllowed As Boolean,
            ByVal gr As GraphReader)

        ' Validate graph properties
        If Not [Enum].IsDefined(GetType(AxisType), p_AxisType) Then _
                        Throw New ArgumentOutOfRangeException("AxisType")

        If Not [Enum].IsDefined(GetType(AxisPosition), p_AxisPosition) Then _
                        Throw New ArgumentOutOfRangeException("AxisPosition")

        m_Graph = p_Graph
        m_AxisType = p_AxisType
        m_AxisPosition = p_AxisPosition
        m_MinimumNumTicks = p_MinimumNumTicks
        m_MaximumNumTicks = p_MaximumNumTicks
        m_NamedScaleFactorsAllowed = p_NamedScaleFactorsAllowed
        m_LabelTruncationAllowed = p_LabelTruncationAllowed
        m_LogScalingAllowed = p_LogScalingAllowed
        ' Manual scaling starts allowed; ManualScalingAllowed can later turn it off.
        m_ManualScalingAllowed = True

        ' A failed seek leaves gr as Nothing, so every property falls back to its default instead
        ' of being read from the wrong position. A secondary Y axis cannot be read.
        If Not gr Is Nothing Then
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    If Not gr.SeekOffset(OffsetTableItem.XAxis) Then gr = Nothing
                Case AxisPosition.YAxis
                    If Not gr.SeekOffset(OffsetTableItem.YAxis) Then gr = Nothing
                Case Else
                    Throw New ArgumentOutOfRangeException(m_AxisPosition.ToString)
            End Select
        End If

        ' Standard properties come before the date flag and the versioned block, the same order
        ' Serialize uses.
        InitializeStandardProperties(gr, False)

        m_DateScaling = False
        ' The date flag is present from version 1001 on; earlier files leave it False.
        If Not gr Is Nothing AndAlso gr.Version >= 1001 Then
            m_DateScaling = gr.ReadBoolean
        End If

        ' The versioned block exists from version 1005 on.
        If Not gr Is Nothing AndAlso gr.Version >= 1005 Then
            Dim theEndOfBlock As Integer = gr.ReadBlockOffset(False)
            ' And binds tighter than Or here, so the flag is read for files of version 1014 or
            ' later, or of 1006 and later when formatting was saved as manual. Files from 1006 to
            ' 1013 with automatic formatting carry no value at this point.
            If gr.Version >= 1006 And Not m_FormattingIsAutomatic Or gr.Version >= 1014 Then _
                m_ForceHorizontalTickLabels = gr.ReadBoolean
            If gr.Version >= 1014 Then
                m_LogScale = gr.ReadBoolean
                ' don't allow corrupted saved file to set log-scale
                ' for a non-numeric axis
                If Not m_LogScalingAllowed Then
                    m_LogScale = False
                End If
            End If
            ' Skips whatever is left in the block, so fields appended by a newer writer do not
            ' shift the reads that follow.
            gr.AdvanceToBlockEnd(theEndOfBlock)
        End If

        ' Regions are created last; ResetLayoutState and the event handlers use them.
        InitializeLayoutRegions()
    End Sub

    ''' <summary>
    ''' Write order must match the constructor's read order: offset, standard properties, date flag,
    ''' then the versioned block. Only X and Y axes can be saved.
    ''' </summary>
    Friend Overridable Sub Serialize(ByVal gw As GraphWriter)
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                gw.WriteCurrentOffset(OffsetTableItem.XAxis)
            Case AxisPosition.YAxis
                gw.WriteCurrentOffset(OffsetTableItem.YAxis)
            Case Else
                Throw New ArgumentOutOfRangeException(m_AxisPosition.ToString)
        End Select

        SerializeStandardProperties(gw)

        gw.Write(m_DateScaling) 'now serialized at version 3.0 (V1001)

        ' Fields inside this block may be added at its end; a reader skips what it does not know
        ' through AdvanceToBlockEnd.
        Dim blockMarker As Integer = gw.ReserveBlockMarker(False)
        gw.Write(m_ForceHorizontalTickLabels) '                         added to version 5 (v1006.11)
        gw.Write(m_LogScale) '                                          added to version 5 (v1014.5)

        gw.SetBlockMarker(blockMarker, False)
    End Sub

    Friend Sub RestoreDefaults()
        ' The True argument keeps m_AutomaticTitleText while every other standard property returns
        ' to its default.
        DisposeManagedResources()
        InitializeStandardProperties(Nothing, True)
        ResetCalculationState()
    End Sub

    Friend Overloads Sub Dispose()
        ' Runs once; later calls do nothing, and CheckDisposed reports any use afterwards.
        If Not m_Disposed Then
            DisposeManagedResources()
            DisposeUnmanagedResources()
            m_Disposed = True
            GC.SuppressFinalize(Me)
        End If
    End Sub
    Private Sub DisposeManagedResources()
        ' Errors while releasing fonts are ignored, so one failure does not stop the others from
        ' being released or the object from being marked disposed.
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
#Region " IDisposable Support "
    Private Sub IDisposable_Dispose() Implements IDisposable.Dispose
        Me.Dispose()
    End Sub
#End Region

    Friend Sub CheckDisposed()
        If m_Disposed Then Throw New ObjectDisposedException(Me.GetType.Name)
    End Sub

#End Region

#Region " public properties "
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
            ' get position of this axis
            AxisPosition = m_AxisPosition
        End Get
    End Property
    Public ReadOnly Property NamedScaleFactorsAllowed As Boolean
        Get
            Return m_NamedScaleFactorsAllowed
        End Get
    End Property

    Public Property ManualScalingAllowed As Boolean
        Get
            Return m_ManualScalingAllowed
        End Get
        Set(ByVal value As Boolean)
            If value = m_ManualScalingAllowed Then Exit Property
            m_ManualScalingAllowed = value
            ' Turning it off forces automatic scaling. The ScalingIsAutomatic setter accepts True
            ' even when manual scaling is barred.
            If Not m_ManualScalingAllowed Then _
                            ScalingIsAutomatic = True
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Sub DefineCustomAutoscaling(ByVal p_Minimum As Double,
            ByVal p_Maximum As Double, Optional ByVal p_NumTicks As Integer = -1, Optional ByVal p_ScaleFactor As ScaleFactor = ScaleFactor.None)
        ' NumTicks -1 asks for NiceTickCount; any other count must lie within the axis's tick
        ' limits.
        If p_Minimum >= p_Maximum Then Throw New ArgumentException("Minimum/Maximum")
        If p_NumTicks <> -1 AndAlso (p_NumTicks < m_MinimumNumTicks Or
                        p_NumTicks > m_MaximumNumTicks) _
                            Then Throw New ArgumentOutOfRangeException("NumTicks")
        If ((p_ScaleFactor < MIN_SCALE_FACTOR) Or (p_ScaleFactor > MAX_SCALE_FACTOR)) And Not [Enum].IsDefined(GetType(ScaleFactor), p_ScaleFactor) Then _
                                            Throw New ArgumentException("ScaleFactor.")
        If Not m_NamedScaleFactorsAllowed AndAlso
            ((p_ScaleFactor < MIN_SCALE_FACTOR) Or
                (p_ScaleFactor > MAX_SCALE_FACTOR)) Then _
                Throw New AxisDoesNotSupportScaleFactorException(m_Graph)
        m_CustomAutoscalingDefined = True
        m_CustomAutoscalingMinimum = p_Minimum
        m_CustomAutoscalingMaximum = p_Maximum
        If p_NumTicks = -1 Then p_NumTicks = NiceTickCount(p_Minimum, p_Maximum)
        m_CustomAutoscalingNumTicks = p_NumTicks
        m_CustomAutoscalingScaleFactor = p_ScaleFactor
        ' Custom values take effect only while scaling is automatic, so a recalculation is needed
        ' only then.
        If m_ScalingIsAutomatic Then m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub
    Public Sub ClearCustomAutoscaling()
        If Not m_CustomAutoscalingDefined Then Exit Sub
        m_CustomAutoscalingDefined = False
        If m_ScalingIsAutomatic Then m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub

    Public Property DateScaling() As Boolean
        ' specifies whether dates should be used for scaling 
        ' labels on this axis.
        Get
            DateScaling = m_DateScaling
        End Get
        Set(ByVal Value As Boolean)
            If Value = m_DateScaling Then Exit Property
            m_DateScaling = Value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property
    Friend ReadOnly Property DateScalingUsed As Boolean
        ' returns true if this axis will actually use date scaling.  Data is not
        ' considered date data if a scatter graph uses it as standardized values.
        Get
            If Not m_DateScaling Then
                Return False
            ElseIf Not TypeOf m_Graph Is Graphing.ScatterGraph Then
                Return True
            Else
                With CType(m_Graph, ScatterGraph)
                    If Me.AxisPosition = AxisPosition.XAxis Then
                        Return Not .StandardizeXValues
                    Else
                        Return Not .StandardizeYValues
                    End If
                End With
            End If
        End Get
    End Property
    Public Property LogScalingAllowed As Boolean
        Get
            ' Date scaling always disables log scaling, whatever the stored flag says.
            Return m_LogScalingAllowed And Not m_DateScaling
        End Get
        Set(ByVal Value As Boolean)
            If Value And Not TypeOf Me Is NumericAxis Then
                Throw New InvalidOperationException("Only numeric axes can have log-scaling enabled.")
            End If
            If Value = m_LogScalingAllowed Then Exit Property
            m_LogScalingAllowed = Value
            ' Disallowing log scaling drops an active log scale and returns to automatic scaling.
            If Not m_LogScalingAllowed And m_LogScale Then
                m_LogScale = False
                ScalingIsAutomatic = True
                m_Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
            End If
        End Set
    End Property
#End Region

#Region " properties with standardized, automatic values "

    ''' <summary>Sets initial values for the standard axis properties.</summary>
    ''' <param name="gr">If supplied, then defined values which were previously saved
    ''' are used to define initial values; if not supplied, then a default initial
    ''' value is set.</param>
    Private Sub InitializeStandardProperties(ByVal gr As GraphReader, ByVal p_RestoreDefaultsOperation As Boolean)

        m_DisplayAxis = True
        m_DisplayGridLines = True
        m_DisplayTickLabels = True
        m_DisplayScaleFactor = True
        m_DisplayZoneLabels = True
        If Not p_RestoreDefaultsOperation Then m_AutomaticTitleText = ""
        m_TitleTextIsAutomatic = True
        m_TitleText = ""
        m_LogScale = False
        m_ScalingIsAutomatic = True
        m_Minimum = 1.0
        m_Maximum = 10.0
        m_NumTicksIsAutomatic = True
        m_NumTicks = 10
        m_ScaleFactor = ScaleFactor.None
        m_FormattingIsAutomatic = True
        m_Color = Color.Empty
        If m_TickLabelFont IsNot Nothing Then m_TickLabelFont.Dispose()
        m_TickLabelFont = New GraphFont(8.25)
        If m_TitleFont IsNot Nothing Then m_TitleFont.Dispose()
        m_TitleFont = New GraphFont(9.75)
        If m_ScaleFactorFont IsNot Nothing Then m_ScaleFactorFont.Dispose()
        m_ScaleFactorFont = New GraphFont(8.25)
        If m_ZoneLabelFont IsNot Nothing Then m_ZoneLabelFont.Dispose()
        m_ZoneLabelFont = New GraphFont(8.25)

        ' Reads in exactly the order SerializeStandardProperties writes. A field guarded by a flag
        ' is present only when that flag was saved as False.
        If Not gr Is Nothing Then
            m_DisplayAxis = gr.ReadBoolean
            m_DisplayGridLines = gr.ReadBoolean
            m_DisplayTickLabels = gr.ReadBoolean
            m_DisplayScaleFactor = gr.ReadBoolean
            m_DisplayZoneLabels = gr.ReadBoolean
            m_AutomaticTitleText = gr.ReadString
            m_TitleTextIsAutomatic = gr.ReadBoolean
            If m_TitleTextIsAutomatic Then m_TitleText = "" Else m_TitleText = gr.ReadString
            m_ScalingIsAutomatic = gr.ReadBoolean
            If Not m_ScalingIsAutomatic Then
                m_Minimum = gr.ReadDouble
                m_Maximum = gr.ReadDouble
                m_NumTicksIsAutomatic = gr.ReadBoolean
                m_NumTicks = gr.ReadInt16
                m_ScaleFactor = CType(gr.ReadInt16, ScaleFactor)
            End If
            m_FormattingIsAutomatic = gr.ReadBoolean
            If Not m_FormattingIsAutomatic Then
                m_Color = gr.ReadColor
                m_TickLabelFont.CustomFont = gr.ReadFont
                m_TitleFont.CustomFont = gr.ReadFont
                m_ScaleFactorFont.CustomFont = gr.ReadFont
                m_ZoneLabelFont.CustomFont = gr.ReadFont
            End If
        End If
    End Sub

    ''' <summary>
    ''' Any change of order or of the conditional fields must be mirrored in
    ''' InitializeStandardProperties and in the constructor's version checks.
    ''' </summary>
    Private Sub SerializeStandardProperties(ByVal gw As GraphWriter)
        gw.Write(m_DisplayAxis) '  added in version 2 (v1000.7)
        gw.Write(m_DisplayGridLines) ' added in version 2 (v1000.7)
        gw.Write(m_DisplayTickLabels) ' added in version 2 (v1000.7)
        gw.Write(m_DisplayScaleFactor) ' added in version 1 (v1000.6)
        gw.Write(m_DisplayZoneLabels) ' added in version 2 (v1000.7)
        gw.Write(m_AutomaticTitleText) ' added in version 2 (v1000.7)
        gw.Write(m_TitleTextIsAutomatic) ' added in version 2 (v1000.7)
        If Not m_TitleTextIsAutomatic Then gw.Write(m_TitleText)
        gw.Write(m_ScalingIsAutomatic)
        If Not m_ScalingIsAutomatic Then
            gw.Write(m_Minimum)
            gw.Write(m_Maximum)
            gw.Write(m_NumTicksIsAutomatic) ' added in version 1 (v1000.6)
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

    Public Property DisplayAxis(Optional ByVal p_TurnOffAxisSuppressionFlag As Boolean = True) As Boolean
        Get
            Return m_DisplayAxis
        End Get
        Set(ByVal value As Boolean)
            If value = m_DisplayAxis Then Exit Property
            m_DisplayAxis = value
            ' Setting the Y axis of a DistributionGraph clears its SuppressNonCumulativeYAxis flag
            ' unless the caller passes False.
            If m_AxisPosition = AxisPosition.YAxis And p_TurnOffAxisSuppressionFlag AndAlso
                    TypeOf m_Graph Is DistributionGraph Then _
                CType(m_Graph, DistributionGraph).SuppressNonCumulativeYAxis = False
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    ''' <summary>Indexing an axis with a flag reads or sets DisplayAxis with that flag: axis(True) = value.</summary>
    Default Public Property Display(ByVal p_TurnOffAxisSuppressionFlag As Boolean) As Boolean
        Get
            Return DisplayAxis(p_TurnOffAxisSuppressionFlag)
        End Get
        Set(ByVal value As Boolean)
            DisplayAxis(p_TurnOffAxisSuppressionFlag) = value
        End Set
    End Property
    ''' <summary>Whether the axis is shown (the same setting as DisplayAxis).</summary>
    Public Property Displayed() As Boolean
        Get
            Return DisplayAxis
        End Get
        Set(ByVal value As Boolean)
            DisplayAxis = value
        End Set
    End Property
    ''' <summary>Whether the axis is shown (the same setting as DisplayAxis).</summary>
    Public Property Visible() As Boolean
        Get
            Return DisplayAxis
        End Get
        Set(ByVal value As Boolean)
            DisplayAxis = value
        End Set
    End Property
    Public Property DisplayTickLabels() As Boolean
        Get
            Return m_DisplayTickLabels
        End Get
        Set(ByVal v As Boolean)
            If v = m_DisplayTickLabels Then Exit Property
            m_DisplayTickLabels = v
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property DisplayGridLines() As Boolean
        Get
            DisplayGridLines = m_DisplayGridLines
        End Get
        Set(ByVal v As Boolean)
            If v = m_DisplayGridLines Then Exit Property
            m_DisplayGridLines = v
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property DisplayScaleFactor() As Boolean
        Get
            DisplayScaleFactor = m_DisplayScaleFactor
        End Get
        Set(ByVal value As Boolean)
            If value = m_DisplayScaleFactor Then Exit Property
            m_DisplayScaleFactor = value
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property DisplayZoneLabels As Boolean
        Get
            Return m_DisplayZoneLabels
        End Get
        Set(ByVal value As Boolean)
            If value = m_DisplayZoneLabels Then Exit Property
            m_DisplayZoneLabels = value
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property

    ''' <summary>Specifies the automatic setting for AxisTitleText; automatic setting may
    ''' contain placeholders which are resolved in the current interface language.</summary>
    Public Property AutomaticTitleText As String
        Get
            ' The getter returns resolved text, while the raw text with placeholders is kept (up
            ' to 256 characters), so it resolves again in the current language.
            Return ResolveAutomaticTitleText(m_AutomaticTitleText)
        End Get
        Set(ByVal value As String)
            ' Nothing is always converted into an empty string
            If value Is Nothing Then value = ""
            ' Validate + change current value
            m_AutomaticTitleText = Left(value, 256)
            ' Only an automatic title depends on it.
            If m_TitleTextIsAutomatic Then Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property
    Protected Overridable Function ResolveAutomaticTitleText(ByVal unresolvedText As String) As String

        If unresolvedText = "" Then Return ""

        ' resolve placeholders for <<axisname>>

        Dim placeholderData As String
        Select Case Me.m_AxisPosition
            Case AxisPosition.XAxis
                placeholderData = m_Graph.GetString("Axis_AutomaticTitle_GenericX")
            Case AxisPosition.YAxis
                placeholderData = m_Graph.GetString("Axis_AutomaticTitle_GenericY")
            Case AxisPosition.SecondaryYAxis
                placeholderData = "Secondary Y-Axis"
            Case Else
                Throw New ArgumentOutOfRangeException(Me.AxisPosition.ToString)
        End Select

        ' Placeholders match without regard to case, and every occurrence is replaced.
        ResolveAutomaticTitleText =
            Replace(unresolvedText, "<<axisname>>",
                placeholderData, 1, -1, CompareMethod.Text)

        ' Graph class-specific placeholders for axis title

        If TypeOf Me.Graph Is DistributionGraph Then
            With CType(Me.Graph, DistributionGraph)

                ' An unknown display format throws rather than leaving the placeholder in the
                ' title.
                Select Case .DistributionDisplayFormat_Resolved
                    Case DistributionDisplayFormat.ProbabilityDensity
                        placeholderData = m_Graph.GetString("Axis_AutomaticTitle_ProbabilityDensity")
                    Case DistributionDisplayFormat.DiscreteProbability
                        placeholderData = m_Graph.GetString("Axis_AutomaticTitle_DiscreteProbability")
                    Case DistributionDisplayFormat.CumulativeAscending
                        placeholderData = m_Graph.GetString("Axis_AutomaticTitle_CumulativeAscending")
                    Case DistributionDisplayFormat.CumulativeDescending
                        placeholderData = m_Graph.GetString("Axis_AutomaticTitle_CumulativeDescending")
                    Case DistributionDisplayFormat.RelativeFrequency
                        placeholderData = m_Graph.GetString("Axis_AutomaticTitle_RelativeFrequency")
                    Case Else
                        Throw New ArgumentOutOfRangeException(
                            .DistributionDisplayFormat.ToString)
                End Select

                ResolveAutomaticTitleText =
                    Replace(ResolveAutomaticTitleText, "<<distformat>>",
                        placeholderData, 1, -1, CompareMethod.Text)
            End With
        End If

        ' Keeps the result non-null.
        If ResolveAutomaticTitleText Is Nothing Then ResolveAutomaticTitleText = ""
    End Function

    Public Property TitleTextIsAutomatic() As Boolean
        Get
            Return m_TitleTextIsAutomatic
        End Get
        Set(ByVal Value As Boolean)
            If Value = m_TitleTextIsAutomatic Then Exit Property
            m_TitleTextIsAutomatic = Value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property TitleText As String
        Get
            Return m_TitleText
        End Get
        Set(ByVal Value As String)
            ' because axis title is an unbounded text field, we treat Empty String 
            '   (value="" or value=Nothing) as a request to display an empty string
            '   rather than restore the default
            If StrComp(Value, "{DEFAULT}", CompareMethod.Text) = 0 Then
                ' "{DEFAULT}", in any case, returns to the automatic title and leaves the stored
                ' manual text untouched.
                TitleTextIsAutomatic = True
                Exit Property
            End If
            ' The same text is ignored only when the title is already manual; assigning it while
            ' automatic still switches to manual.
            If (Value = m_TitleText) And Not m_TitleTextIsAutomatic Then Exit Property
            m_TitleText = Left(Value, 256) 'truncate strings>256 chars
            m_TitleTextIsAutomatic = False
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property LogScale As Boolean
        Get
            LogScale = m_LogScale
        End Get
        Set(ByVal Value As Boolean)
            If Value And Not Me.LogScalingAllowed Then Throw New InvalidOperationException(
                            "Axis does not permit log-scaling.")
            If Value = m_LogScale Then Exit Property
            m_LogScale = Value
            ' Toggling discards manual bounds and tick count, so both are recalculated for the new
            ' scale.
            m_NumTicksIsAutomatic = True
            ScalingIsAutomatic = True
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Public Property ScalingIsAutomatic As Boolean
        Get
            Return m_ScalingIsAutomatic
        End Get
        Set(ByVal Value As Boolean)
            ' Only switching to manual is blocked.
            If Not m_ManualScalingAllowed And Not Value Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            If Value = m_ScalingIsAutomatic Then Exit Property
            m_ScalingIsAutomatic = Value
            ' Returning to automatic scaling also makes the tick count automatic.
            If Value Then m_NumTicksIsAutomatic = True
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Sub SetManualScaling(ByVal p_ScaleFactor As ScaleFactor,
                ByVal p_ScaledMinimum As Double, ByVal p_ScaledMaximum As Double)
        If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
        ' The scale factor must be set first, because RemoveScaleFactor reads m_ScaleFactor. With
        ' Thousands, a scaled 5 becomes a stored 5000.
        ScaleFactor = p_ScaleFactor
        Minimum = RemoveScaleFactor(p_ScaledMinimum)
        Maximum = RemoveScaleFactor(p_ScaledMaximum)
        m_NumTicksIsAutomatic = True
    End Sub

    ''' <summary>The value of the top of the axis, and has no bearing upon the
    ''' location of tick marks.</summary>
    ''' <remarks>Not scaled; the scale-factor property is used to apply scaling
    ''' at the ui level.</remarks>
    Public Property Maximum() As Double
        Get
            Return m_Maximum
        End Get
        Set(ByVal v As Double)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            ' Assigning the current value still turns automatic scaling off. Nothing is checked
            ' against Minimum here; Calculate replaces an inverted pair.
            If v = m_Maximum And Not m_ScalingIsAutomatic Then Exit Property
            m_ScalingIsAutomatic = False
            m_Maximum = v
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    ''' <summary>The value of the bottom of the axis, and has no bearing upon the
    ''' location of tick marks.</summary>
    ''' <remarks>Not scaled; the scale-factor property is used to apply scaling
    ''' at the ui level.</remarks>
    Public Property Minimum() As Double
        Get
            Return m_Minimum
        End Get
        Set(ByVal v As Double)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            If v = m_Minimum And Not m_ScalingIsAutomatic Then Exit Property
            m_ScalingIsAutomatic = False
            m_Minimum = v
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property NumTicksIsAutomatic As Boolean
        Get
            NumTicksIsAutomatic = m_NumTicksIsAutomatic
        End Get
        Set(ByVal Value As Boolean)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            If Value = m_NumTicksIsAutomatic Then Exit Property
            m_NumTicksIsAutomatic = Value
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property NumTicks As Integer
        Get
            Return m_NumTicks
        End Get
        Set(ByVal Value As Integer)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            If Value > m_MaximumNumTicks Or Value < m_MinimumNumTicks Then
                Throw New ArgumentOutOfRangeException("NumTicks")
            End If
            ' Any accepted count turns off both automatic scaling and the automatic tick count.
            If Value = m_NumTicks And Not ScalingIsAutomatic And Not m_NumTicksIsAutomatic Then Exit Property
            m_NumTicks = Value
            m_ScalingIsAutomatic = False
            m_NumTicksIsAutomatic = False
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    ''' <summary>Input/output value for the scale factor.  The actual numeric value
    ''' requested and return is the enum value associated with this scale-factor,
    ''' such that scale-factor values one thousand times the next do not necessarily
    ''' have a numeric value that is a multiple of 1000 away from the next.</summary>
    Public Property ScaleFactor As ScaleFactor
        Get
            Return m_ScaleFactor
        End Get
        Set(ByVal value As ScaleFactor)
            If Not m_ManualScalingAllowed Then Throw New ManualAxisScalingNotAllowedException(m_Graph)
            ' Values outside MIN_SCALE_FACTOR..MAX_SCALE_FACTOR are accepted only if they are
            ' defined ScaleFactor members. Axes without named factors reject all of them.
            If ((value < MIN_SCALE_FACTOR) Or (value > MAX_SCALE_FACTOR)) And Not [Enum].IsDefined(GetType(ScaleFactor), value) Then _
                Throw New ArgumentException("ScaleFactor")
            If Not m_NamedScaleFactorsAllowed AndAlso
                ((value < MIN_SCALE_FACTOR) Or
                    (value > MAX_SCALE_FACTOR)) _
                    Then _
                    Throw New AxisDoesNotSupportScaleFactorException(m_Graph)
            If value = m_ScaleFactor And Not m_ScalingIsAutomatic Then Exit Property
            m_ScaleFactor = value
            m_ScalingIsAutomatic = False
            Me.Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
        End Set
    End Property

    Friend ReadOnly Property ScaleFactorIsNumeric As Boolean
        Get
            ' Numeric factors are the ones inside the range; anything outside it passed the setter
            ' only as a defined named member.
            Return m_ScaleFactor >= MIN_SCALE_FACTOR And m_ScaleFactor <= MAX_SCALE_FACTOR
        End Get
    End Property

    Public Property FormattingIsAutomatic As Boolean
        Get
            Return m_FormattingIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            If m_FormattingIsAutomatic = value Then Exit Property
            m_FormattingIsAutomatic = value
            ' Turning it on clears every custom color and font and the forced horizontal labels.
            ' Turning it off changes nothing by itself and marks nothing dirty.
            If m_FormattingIsAutomatic Then
                m_Color = Color.Empty
                m_TickLabelFont.CustomFont = Nothing
                m_TitleFont.CustomFont = Nothing
                m_ScaleFactorFont.CustomFont = Nothing
                m_ZoneLabelFont.CustomFont = Nothing
                m_ForceHorizontalTickLabels = False
                Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
            End If
        End Set
    End Property

    Public Property Color As Color
        Get
            ' Empty means automatic, in which case the graph's foreground color is returned.
            If m_Color.IsEmpty Then Return Me.AutomaticColor Else Return m_Color
        End Get
        Set(ByVal value As Color)
            If Object.Equals(value, m_Color) Then Exit Property
            m_Color = value
            ' A real color turns automatic formatting off; Empty leaves it as it was.
            If Not m_Color.IsEmpty Then m_FormattingIsAutomatic = False
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Friend ReadOnly Property AutomaticColor As Color
        Get
            Return Me.Graph.ForegroundColor
        End Get
    End Property
    Public Property TickLabelFont As Font
        Get
            ' Only tick labels pass the layout's resize limit; the other fonts pass infinity.
            Return m_TickLabelFont(m_Graph, m_MaxTickLabelFontResizeFactor)
        End Get
        Set(ByVal value As Font)
            ' Comparison is by reference, so an equal but different Font object is still stored.
            If m_TickLabelFont.CustomFont Is value Then Exit Property
            m_TickLabelFont.CustomFont = value
            ' Nothing clears the custom font but does not turn automatic formatting back on.
            If Not value Is Nothing Then m_FormattingIsAutomatic = False
            m_Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property


    Public Property TitleFont As Font
        Get
            Return m_TitleFont(m_Graph, Double.PositiveInfinity)
        End Get
        Set(ByVal value As Font)
            If m_TitleFont.CustomFont Is value Then Exit Property
            m_TitleFont.CustomFont = value
            If Not value Is Nothing Then m_FormattingIsAutomatic = False
            m_Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property ScaleFactorFont As Font
        Get
            Return m_ScaleFactorFont(m_Graph, Double.PositiveInfinity)
        End Get
        Set(ByVal value As Font)
            If m_ScaleFactorFont.CustomFont Is value Then Exit Property
            m_ScaleFactorFont.CustomFont = value
            If Not value Is Nothing Then m_FormattingIsAutomatic = False
            m_Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property ZoneLabelFont As Font
        Get
            Return m_ZoneLabelFont(m_Graph, Double.PositiveInfinity)
        End Get
        Set(ByVal value As Font)
            If m_ZoneLabelFont.CustomFont Is value Then Exit Property
            m_ZoneLabelFont.CustomFont = value
            If Not value Is Nothing Then m_FormattingIsAutomatic = False
            m_Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
    Public Property ForceHorizontalTickLabels() As Boolean
        Get
            Return m_ForceHorizontalTickLabels
        End Get
        Set(ByVal value As Boolean)
            If value = m_ForceHorizontalTickLabels Then Exit Property
            m_ForceHorizontalTickLabels = value
            Me.Graph.AddDirt(DirtyState.Layout, InfoPanelDirtyState.None)
        End Set
    End Property
#End Region

#Region "IFormatGraphLayoutText Methods"
    Private Function IFormatGraphLayoutText_GetFormattedTextColor(ByVal whichLayoutRegion As TextLayoutRegion) As Color _
    Implements IFormatGraphLayoutText.GetFormattedTextColor
        Return Me.Color
    End Function
    Private Function IFormatGraphLayoutText_GetFormattedTextFont(ByVal whichLayoutRegion As TextLayoutRegion) As Font _
    Implements IFormatGraphLayoutText.GetFormattedTextFont
        If whichLayoutRegion Is m_TitleTextRegion Then
            Return TitleFont
        ElseIf whichLayoutRegion Is m_ScaleFactorTextRegion Then
            Return ScaleFactorFont
        Else
            ' Any region other than the title and the scale factor gets the tick label font.
            Return TickLabelFont
        End If
    End Function

#End Region

#Region "calculation and property methods"

    ''' <summary>Called when graph layout must be recalculated; sets properties to initial 
    ''' or default values</summary>
    Friend Overridable Sub ResetCalculationState()
        m_TickValues = Nothing
        m_TickLabels = Nothing
        ' Stays NaN until Calculate, so rounding before a calculation yields NaN.
        m_CoarseRoundingIncrement = Double.NaN
        m_FineRoundingIncrement = Double.NaN
        m_ScalingLabelText = ""
        m_ZoneLabels = Nothing
    End Sub

    ''' <summary>
    ''' Must run before layout: layout, drawing and rounding read the tick arrays, increments, title
    ''' and scaling label set here.
    ''' </summary>
    Friend Sub Calculate(ByVal p_AxisRequest As AxisRequest)

        ' recalculate axis range after data or other conditions have changed

        If m_LogScale And Me.m_DateScaling Then _
                            Throw New InvalidOperationException("Log-scale cannot be used with dates.")

        ' Custom autoscaling replaces CalculateScaling only while scaling is automatic. Manual
        ' values are kept as they are otherwise.
        If m_ScalingIsAutomatic And m_CustomAutoscalingDefined Then
            m_Minimum = m_CustomAutoscalingMinimum
            m_Maximum = m_CustomAutoscalingMaximum
            m_ScaleFactor = m_CustomAutoscalingScaleFactor
            m_NumTicks = m_CustomAutoscalingNumTicks
        Else
            CalculateScaling(p_AxisRequest, m_Minimum, m_Maximum, m_NumTicks, m_ScaleFactor)
        End If

        ' Log scale uses one tick per decade. For bounds of 1 to 1000 that gives 1 + floor(1e-6 +
        ' 3) = 4 ticks. The 1e-6 keeps a log that comes out as 2.9999999 from losing a tick.
        If m_LogScale Then
            ' Adjust the minimum and maximum to be a power of ten - 
            ' the closest ones out from the normal min and maximum
            m_Minimum = DoubleUtil.RoundDownToNearestPowerOfTen(m_Minimum)
            m_Maximum = DoubleUtil.RoundUpToNearestPowerOfTen(m_Maximum)

            ' one tick per power of ten
            m_NumTicks = 1 + CInt(Math.Floor(0.000001 + Math.Log(m_Maximum / m_Minimum, 10)))
        End If

        ' fix any numticks that invalidly calculated
        If m_NumTicks = 0 Then
            '   can allow zero if chart doesn't use this axis
        ElseIf Not m_LogScale AndAlso (m_NumTicks < m_MinimumNumTicks Or
                        m_NumTicks > m_MaximumNumTicks) Then
            ' A count of zero means no tick values, labels, marks or grid lines. Log-scale counts
            ' skip the limit check because they follow from the decades.
            m_NumTicks = 0
        End If

        ' force reasonable minimum/maximum
        If m_LogScale Then
            ' Non-finite or inverted bounds are replaced so that later divisions by max-min or by
            ' log(max/min) stay finite. On a log axis an inverted pair becomes min..100×min.
            If Not DoubleUtil.IsFinite(m_Minimum) Then m_Minimum = 1
            If Not DoubleUtil.IsFinite(m_Maximum) Then m_Maximum = 100
            If m_Minimum >= m_Maximum Then m_Maximum = 100 * m_Minimum
        Else
            If Not DoubleUtil.IsFinite(m_Minimum) Then m_Minimum = 0
            If Not DoubleUtil.IsFinite(m_Maximum) Then m_Maximum = 1
            ' For example, min 5 with max 5 gives max 11.
            If m_Minimum >= m_Maximum Then m_Maximum = m_Minimum + Math.Abs(m_Minimum) + 1
        End If

        ' Labels are built from the tick values, so the values must come first. With zero ticks,
        ' both arrays keep whatever they held before.
        If m_NumTicks > 0 Then
            ' calculate tick values and labels
            m_TickValues = CalculateTickValues()
            m_TickLabels = CalculateTickLabels(m_TickValues)
        End If

        ' calculate rounding increments
        If m_DateScaling Then ' change date scaling to nice dates
            ' A 2-day span asks for 2/20 = 0.1 day. The first listed increment whose tenfold
            ' exceeds that is 15 minutes, and the fine step (0.02 day) gives 5 minutes.
            m_CoarseRoundingIncrement =
                GetNiceRoundedDateSubDivider((Maximum - Minimum) / 20.0)
            m_FineRoundingIncrement =
                GetNiceRoundedDateSubDivider((Maximum - Minimum) / 100.0)
        ElseIf m_LogScale Then
            ' RoundValue() calculates its own increment for log-scale
            m_CoarseRoundingIncrement = 0
            m_FineRoundingIncrement = 0
        Else
            ' linear scaling
            m_CoarseRoundingIncrement = TickInterval / 20.0
            ' With 0..100 and 11 ticks the interval is 10, so coarse is 0.5 and fine is 0.1. A NaN
            ' TickInterval (one tick or fewer) makes both NaN.
            m_FineRoundingIncrement = TickInterval / 100.0
        End If

        ' update text which is automatic
        If m_TitleTextIsAutomatic Then m_TitleText = AutomaticTitleText

        ' find out how the scaling will be shown, e.g. "thousands"
        m_ScalingLabelText = CalculateScalingLabel()

        ' Off the X axis, m_ZoneLabels is left as it was.
        If Me.m_AxisPosition = AxisPosition.XAxis Then
            ' only the x axis shows zone labels
            m_ZoneLabels = CalculateZoneLabels()
        End If
    End Sub

    ''' <summary>Based on the current Minimum and Maximum, determines the Tick values.</summary>
    ''' <return>The zero-based array of Tick values</return>
    Private Function CalculateTickValues() As Double()
        Dim theTickValues() As Double
        ' Needs m_NumTicks of at least 1; Calculate calls this only then.
        ReDim theTickValues(m_NumTicks - 1)

        If m_LogScale Then
            For index As Integer = 0 To m_NumTicks - 1
                ' Decades: minimum 1 with 4 ticks gives 1, 10, 100 and 1000.
                theTickValues(index) = m_Minimum * 10 ^ index
            Next index
        Else
            ' Evenly spaced; 0..100 with 11 ticks falls every 10.
            Dim theTickInterval As Double = (m_Maximum - m_Minimum) / (m_NumTicks - 1)

            ' Fill the array of Tick values
            For index As Integer = 0 To m_NumTicks - 1
                theTickValues(index) = m_Minimum + index * theTickInterval
            Next index
        End If
        Return theTickValues
    End Function

    ''' <summary>Finds the zones which are displayed by this axis.</summary>
    ''' <return>Array containing the visible zones</return>
    ''' <remarks>The result can be null (Nothing).</remarks>
    Friend Overridable Function CalculateZoneLabels() As ZoneLabel()
        Return Nothing
    End Function

    ''' <summary>Returns the scale factor label used for tick labels, if any.</summary>
    ''' <remarks>Not all axes use scale factor labels (such as a category axis).</remarks>
    Friend Overridable Function CalculateScalingLabel() As String
        Return ""
    End Function

    ''' Returns the spacing between ticks
    Friend ReadOnly Property TickInterval() As Double
        Get
            ' NaN when there is no interval, and this carries into the linear rounding increments.
            If m_NumTicks <= 1 Then
                Return Double.NaN
            Else
                Return (m_Maximum - m_Minimum) / (m_NumTicks - 1)
            End If
        End Get
    End Property


    ''' Virtual function which returns the Excel format string for
    '''  the Tick Labels. Currently, this function only returns a valid
    '''  result for Numeric Axes (X and Y).
    ''' Set p_LocalFormatRequired to True to return the locally-formatted
    ''' string; otherwise the export format string is returned.
    Public Overridable ReadOnly Property TickLabelExcelNumberFormatString(Optional ByVal p_LocalFormatRequired As Boolean = False) As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property ScalingLabelText() As String
        Get
            ScalingLabelText = m_ScalingLabelText
        End Get
    End Property

    ''' Returns the number of elements in the ZoneLabels array
    Public ReadOnly Property ZoneLabelCount() As Integer
        Get
            If m_ZoneLabels Is Nothing Then Return 0
            Return m_ZoneLabels.Length
        End Get
    End Property

    ''' Returns all the properties of the specified element of the 
    '''   ZoneLabels array by reference.
    Public Sub ZoneLabelGetInfo(ByVal p_ZoneLabelIndex As Integer,
                    ByRef p_FullLabelText As String, ByRef p_AbbreviatedLabelText As String,
                    ByRef p_MinValue As Double, ByRef p_MaxValue As Double)

        If p_ZoneLabelIndex < 0 Or p_ZoneLabelIndex > ZoneLabelCount - 1 Then Throw _
                        New ArgumentOutOfRangeException("ZoneLabelIndex")

        With m_ZoneLabels(p_ZoneLabelIndex)
            p_FullLabelText = .FullLabel
            p_AbbreviatedLabelText = .SmallLabel
            p_MinValue = .Minimum
            p_MaxValue = .Maximum
        End With
    End Sub

    ''' Returns the TickLabels array by reference. The return value is the
    '''   number of elements in the TickLabels array.
    Public Function TickLabelText(ByRef p_Text() As String) As Integer

        p_Text = Nothing
        If m_TickLabels Is Nothing OrElse m_TickLabels.Length = 0 Then
            p_Text = Nothing
            Return 0
        Else
            ' The caller receives the axis's own array, not a copy, so changing its elements
            ' changes the labels that are drawn.
            p_Text = m_TickLabels
            Return p_Text.Length
        End If
    End Function

#End Region

#Region "layout methods"
    Private Sub InitializeLayoutRegions()

        Dim theTextOrientation As TextOrientation

        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                ' X titles run horizontally; both Y positions read bottom to top.
                theTextOrientation = TextOrientation.Horizontal
            Case AxisPosition.YAxis
                theTextOrientation = TextOrientation.VerticalUp
            Case AxisPosition.SecondaryYAxis
                theTextOrientation = TextOrientation.VerticalUp
            Case Else
                Throw New ArgumentOutOfRangeException("AxisPosition")
        End Select

        ' the layout region occupied by the axis
        m_LayoutRegion = New LayoutRegion()

        ' the layout region occupied by the axis title
        m_TitleTextRegion = New TextLayoutRegion(Me, theTextOrientation,
                                                 StringAlignment.Center, False)

        ' the layout region occupied by the scale factor
        m_ScaleFactorTextRegion = New TextLayoutRegion(Me, theTextOrientation,
                                                 StringAlignment.Center, False)

        ' the layout region occupied by zone labels
        m_ZoneLabelRegion = New LayoutRegion
    End Sub

    Friend Sub ResetLayoutState()
        m_MinimalLayoutMode = False
        m_BorderLinesVisible = False
        m_TickMarksVisible = False
        m_TickMarkRect = New Rectangle()
        m_TickMarkStepSize = 1
        m_GridLinesVisible = False
        m_TickLabelsVisible = False
        m_TickLabelMaxLength = 0
        m_TickLabelStepSize = 1
        m_TickLabelRect = New Rectangle()
        m_ZoneLabelRects = Nothing
        m_ScaleFactorVisible = False
        m_TransformA = Double.NaN
        m_TransformB = Double.NaN
        ' call layoutregion methods to invalidate state
        m_LayoutRegion.ResetLayout()
        m_TitleTextRegion.ResetLayout()
        m_ScaleFactorTextRegion.ResetLayout()
        m_ZoneLabelRegion.ResetLayout()
        ' Infinity means no limit. PerformInitialLayout replaces it only for an automatic font
        ' with ticks, so this reset must come before each layout.
        m_MaxTickLabelFontResizeFactor = Double.PositiveInfinity
    End Sub

    Friend Function PerformInitialLayout(ByVal g As Graphics,
            ByRef p_SourceRect As Rectangle, ByVal p_ThumbnailMode As Boolean) As Boolean

        Dim noTicks As Boolean
        Dim axisHeight As Integer
        Dim axisWidth As Integer
        Dim fullAxisWidth As Integer
        Dim zoneLabelHeight As Integer
        Dim noTickLabels As Boolean

        ' get size of a tick mark
        m_TickMarkLength = CInt(TICK_MARK_LENGTH * m_Graph.FontScaling)
        ' Tick sizes follow the graph's font scaling; at 1.5, length 4 becomes 6 pixels and space
        ' 2 becomes 3.
        m_TickMarkSpace = CInt(TICK_MARK_SPACE * m_Graph.FontScaling)

        Dim axisSpace As Integer, plotAreaDim As Integer
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                ' axisSpace is the depth available across the axis, and plotAreaDim is the axis's
                ' length.
                axisSpace = p_SourceRect.Height
                plotAreaDim = p_SourceRect.Width
            Case AxisPosition.YAxis
                axisSpace = p_SourceRect.Width
                plotAreaDim = p_SourceRect.Height
            Case AxisPosition.SecondaryYAxis
                axisSpace = p_SourceRect.Width
                plotAreaDim = p_SourceRect.Height
            Case Else
                Throw New ArgumentOutOfRangeException("AxisPosition")
        End Select

        ' Thumbnails show no axis parts, and the region gets zero depth.
        If p_ThumbnailMode Then
            m_BorderLinesVisible = False
            m_TickMarksVisible = False
            m_ScaleFactorVisible = False
            m_GridLinesVisible = False
            m_TickLabelMaxLength = 0
            m_TickMarksVisible = False
            m_TickLabelsVisible = False
            m_MinimalLayoutMode = True
            axisHeight = 0
            zoneLabelHeight = 0
        Else

            ' AXIS WIDTH PART I:  determine the minimum width of the axis and
            ' the width needed to show all of its elements

            noTicks = m_NumTicks = 0

            ' The resize limit is computed only for an automatic tick label font when ticks exist.
            If m_TickLabelFont.CustomFont Is Nothing And m_NumTicks > 0 Then
                m_MaxTickLabelFontResizeFactor = DetermineMaximumTickLabelFontScalingFactor(
                   DrawingSupport.FontHeight(
                       StockFonts.GetStockFont(m_TickLabelFont.BaseAutomaticSize),
                       g, True), plotAreaDim)
            End If

            m_BorderLinesVisible = True
            m_GridLinesVisible = m_DisplayGridLines And Not noTicks
            m_TickMarksVisible = m_DisplayAxis And Not noTicks
            m_ScaleFactorVisible = m_DisplayScaleFactor And
                                   Not noTickLabels And
                                   m_ScalingLabelText <> ""

            ' axisWidth is the least depth the axis needs. fullAxisWidth adds labels, title, scale
            ' factor and zone labels on top of it.
            If m_TickMarksVisible Then
                axisWidth = m_TickMarkLength + m_TickMarkSpace
            Else
                axisWidth = 1
            End If

            ' Truncatable axes cap the label depth at 40% of the space but no lower than 10
            ' pixels; a 75-pixel space allows 30.
            If noTickLabels Then
                m_TickLabelMaxLength = 0
            ElseIf m_AxisPosition = AxisPosition.XAxis AndAlso m_ForceHorizontalTickLabels Then
                ' Forced horizontal labels need only one line of text in depth.
                m_TickLabelMaxLength = DrawingSupport.FontHeight(TickLabelFont, g, True)
            Else
                ' Find longest label in tick display
                m_TickLabelMaxLength = DetermineTickLabelMaxLength(g)
                ' truncate the allowable tick label length to 40% of the axis space
                If m_LabelTruncationAllowed AndAlso _
                            m_TickLabelMaxLength > 0.4 * axisSpace Then _
                                m_TickLabelMaxLength = Math.Max(CInt(0.4 * axisSpace), 10)

            End If

            ' determine size of axis
            If Not noTicks Then

                ' Find width of tick mark
                If m_TickMarksVisible Then fullAxisWidth = m_TickMarkLength + m_TickMarkSpace

                ' include axis if visible
                If m_DisplayAxis Then

                    ' include maximum size of ticklabel
                    If m_DisplayTickLabels Then _
                        fullAxisWidth += m_TickLabelMaxLength

                    ' include height of titletext
                    If m_TitleText <> "" Then _
                        fullAxisWidth += DrawingSupport.FontHeight(TitleFont, g, True)

                    If m_ScaleFactorVisible Then _
                        fullAxisWidth += DrawingSupport.FontHeight(ScaleFactorFont, g, True)

                    ' Include height of zone labels
                    If m_DisplayZoneLabels And Not m_ZoneLabels Is Nothing Then
                        zoneLabelHeight = DrawingSupport.FontHeight(ZoneLabelFont, g, True)
                        fullAxisWidth += zoneLabelHeight
                    End If

                End If

            Else
                ' Give it at least one pixel of space
                fullAxisWidth = 1

                ' Include height of zone labels
                If m_DisplayZoneLabels And Not m_ZoneLabels Is Nothing Then
                    zoneLabelHeight = DrawingSupport.FontHeight(ZoneLabelFont, g, True)
                    fullAxisWidth += zoneLabelHeight
                End If

            End If

            ' AXIS WIDTH PART II:  if there is no room even for the minimum axis, the
            ' layout fails; if there is not enough room for the full axis, use the
            ' minimal layout
            If axisSpace < axisWidth Then Return False

            ' Minimal layout is used unless 35 pixels remain beyond the full axis; a full depth of
            ' 60 needs a space of at least 95.
            m_MinimalLayoutMode = axisSpace < fullAxisWidth + 35
        End If

        ' Labels also need the full layout and existing ticks.
        m_TickLabelsVisible = m_DisplayAxis And m_DisplayTickLabels And
                              Not m_MinimalLayoutMode And Not noTicks And Not noTickLabels

        If m_MinimalLayoutMode Then
            'Don't have room for a scalefactor, tick label or axis title
            zoneLabelHeight = 0
            ' Minimal layout keeps only the tick marks (or one pixel) and drops the zone labels.
            axisHeight = axisWidth
        Else
            axisHeight = fullAxisWidth
        End If

        'Commit margin layout
        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                ' On the X axis the zone labels get their own region, and the axis takes the
                ' remaining depth.
                If zoneLabelHeight > 0 Then _
                    m_ZoneLabelRegion.LayoutFromSource(p_SourceRect,
                                                       zoneLabelHeight, RectangleSupport.RectangleSide.Top)

                m_LayoutRegion.LayoutFromSource(p_SourceRect,
                                                axisHeight - zoneLabelHeight, RectangleSupport.RectangleSide.Bottom)
            Case AxisPosition.YAxis
                m_LayoutRegion.LayoutFromSource(p_SourceRect, axisHeight,
                                    RectangleSupport.RectangleSide.Left)
            Case AxisPosition.SecondaryYAxis
                m_LayoutRegion.LayoutFromSource(p_SourceRect, axisHeight,
                                    RectangleSupport.RectangleSide.Right)
            Case Else
                Throw New ArgumentOutOfRangeException("AxisPosition")
        End Select

        If Not p_ThumbnailMode Then _
                            m_LayoutRegion.RegisterForInteractivity(Me.Graph)
        Return True
    End Function

    ''' <summary>Finds the maximum factor by which the tick label font may be scaled
    ''' to fit the available size</summary>
    ''' <returns>Scaling factor to use, infinity when unknown, or zero if no string can be displayed at any size</returns>
    Friend Overridable Function DetermineMaximumTickLabelFontScalingFactor(
                                        ByVal p_BaseFontHeight As Integer,
                                        ByVal p_AvailableSize As Integer) As Double
        ' The base sets no limit; an override returns 0 when no size fits.
        Return Double.PositiveInfinity
    End Function

    Friend Sub PerformFinalLayout(ByVal g As Graphics,
            ByVal p_PlotAreaRect As Rectangle, ByVal p_ThumbnailMode As Boolean)

        ' runs after all objects have been layed out. layout has been finalized

        Dim theSide As RectangleSupport.RectangleSide

        ' make sure plot/axis truly meet each other
        AdjustLayoutBounds(Me.m_LayoutRegion, p_PlotAreaRect)
        ' Both regions are stretched along the plot area, so transformed pixel positions line up
        ' with the plotted data.
        AdjustLayoutBounds(Me.m_ZoneLabelRegion, p_PlotAreaRect)

        ' axisRect is a copy because Rectangle is a structure; taking strips off it leaves
        ' m_LayoutRegion.Bounds unchanged.
        Dim axisRect As Rectangle = m_LayoutRegion.Bounds

        ' allocate layout space for tick mark rect 
        If m_TickMarksVisible Then

            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    theSide = RectangleSupport.RectangleSide.Top
                Case AxisPosition.YAxis
                    theSide = RectangleSupport.RectangleSide.Right
                Case AxisPosition.SecondaryYAxis
                    theSide = RectangleSupport.RectangleSide.Left
            End Select

            ' Strips are taken in order from the plot side, so tick marks sit next to the plot and
            ' labels beyond them.
            RectangleSupport.PullOffRectangle(
                axisRect, theSide,
                m_TickMarkLength + m_TickMarkSpace, m_TickMarkRect)
        End If

        ' allocate layout space for tick label rect
        If m_TickLabelsVisible Then

            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    theSide = RectangleSupport.RectangleSide.Top
                Case AxisPosition.YAxis
                    theSide = RectangleSupport.RectangleSide.Right
                Case AxisPosition.SecondaryYAxis
                    theSide = RectangleSupport.RectangleSide.Left
            End Select

            RectangleSupport.PullOffRectangle(
                axisRect, theSide,
                m_TickLabelMaxLength, m_TickLabelRect)

        End If

        ' layout the title text and scalefactor 

        If m_DisplayAxis And Not m_MinimalLayoutMode Then
            ' Y titles and scale factors are taken from the outer side. On X they are taken from
            ' the top after the ticks and labels, so they lie below those.
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    theSide = RectangleSupport.RectangleSide.Top
                Case AxisPosition.YAxis
                    theSide = RectangleSupport.RectangleSide.Left
                Case AxisPosition.SecondaryYAxis
                    theSide = RectangleSupport.RectangleSide.Right
            End Select

            If m_TitleText <> "" Then _
                m_TitleTextRegion.LayoutText(
                g, m_TitleText, axisRect, theSide)

            If m_ScaleFactorVisible Then _
                m_ScaleFactorTextRegion.LayoutText(
                    g, m_ScalingLabelText, axisRect, theSide)
        End If

        ' Layout when not all ticks or tick labels are displayed because not enough room
        DetermineTickStepSizes(g, m_TickLabelStepSize, m_TickMarkStepSize)

        ' layout = A + B × data. On X, width 401 with 0..100 gives B = 4, so 25 maps to Left +
        ' 100. On Y, A is the bottom pixel and B is negative, so larger values move up. On a log
        ' axis, 1..1000 over width 301 gives B = 100 pixels per decade, so 10 maps to Left + 100.
        If m_LogScale Then
            ' If log-scale requested for this axis, then set up transformation values accordingly
            Select Case m_AxisPosition
                Case AxisPosition.XAxis ' X left to right with low at the Left
                    m_TransformA = axisRect.Left
                    m_TransformB = (axisRect.Width - 1) /
                        (Math.Log(m_Maximum / m_Minimum, 10))
                Case AxisPosition.YAxis, AxisPosition.SecondaryYAxis ' Y top to bottom with low at the Bottom
                    m_TransformA = axisRect.Bottom - 1
                    m_TransformB = -(axisRect.Height - 1) /
                        (Math.Log(m_Maximum / m_Minimum, 10))
                Case Else
                    Throw New ArgumentOutOfRangeException(m_AxisPosition.ToString)
            End Select
        Else
            ' Translation values for normal linear axis
            Select Case m_AxisPosition
                Case AxisPosition.XAxis ' X left to right with low at the left
                    m_TransformA = axisRect.Left
                    m_TransformB = (axisRect.Width - 1) /
                        (m_Maximum - m_Minimum)
                Case AxisPosition.YAxis, AxisPosition.SecondaryYAxis ' Y top to bottom with low at the bottom
                    m_TransformA = axisRect.Bottom - 1
                    m_TransformB = -(axisRect.Height - 1) /
                        (m_Maximum - m_Minimum)
                Case Else
                    Throw New ArgumentOutOfRangeException(m_AxisPosition.ToString)
            End Select
        End If

        ' Zone rectangles use the transform, so this must follow it.
        If m_DisplayZoneLabels And Not m_ZoneLabels Is Nothing Then LayoutZoneLabels()

        ' setup layout interactivities
        If Not p_ThumbnailMode Then SetupInteraction()

    End Sub

    ''' <summary>Ensures that the layoutregion's bounds are along the edges of the plotarea</summary>
    ''' <param name="p_LayoutRegion">Any layout region for this axis</param>
    ''' <param name="p_PlotAreaRect">Dimensions of the base plot area for the graph</param>
    Private Sub AdjustLayoutBounds(ByVal p_LayoutRegion As LayoutRegion,
                                   ByVal p_PlotAreaRect As Rectangle)

        Dim bounds As Rectangle

        If Not p_LayoutRegion Is Nothing Then
            bounds = p_LayoutRegion.Bounds
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    ' Only the extent along the axis is aligned; the depth across it is kept.
                    bounds.X = p_PlotAreaRect.X
                    bounds.Width = p_PlotAreaRect.Width
                Case AxisPosition.YAxis, AxisPosition.SecondaryYAxis
                    bounds.Y = p_PlotAreaRect.Y
                    bounds.Height = p_PlotAreaRect.Height
                Case Else
                    Throw New ArgumentOutOfRangeException(m_AxisPosition.ToString)
            End Select
            p_LayoutRegion.Bounds = bounds
        End If
    End Sub

    Private Function DetermineTickLabelMaxLength(ByVal g As Graphics) As Integer
        Dim maxLength As Single = 0.0
        Dim theFont As Font

        If m_TickLabels Is Nothing Then
            Return 0
        End If

        ' Find longest tick label length
        theFont = TickLabelFont
        ' Reads m_NumTicks labels, so the label array must hold at least that many.
        For index As Integer = 0 To m_NumTicks - 1
            maxLength = Math.Max(maxLength,
                g.MeasureString(m_TickLabels(index), theFont).Width)
        Next index

        Return CInt(Math.Ceiling(maxLength))
    End Function

    ' This selects which tick labels and tick marks are displayed: every N'th one.
    Private Sub DetermineTickStepSizes(ByVal g As Graphics, ByRef tickLabelStepSize As Integer,
                                       ByRef tickMarkStepSize As Integer)
        Dim axisSize As Integer

        If m_NumTicks = 0 Then
            tickLabelStepSize = 1
            tickMarkStepSize = 1
            Return
        End If

        Select Case m_AxisPosition
            Case AxisPosition.XAxis
                axisSize = m_LayoutRegion.Bounds.Width
            Case AxisPosition.YAxis, AxisPosition.SecondaryYAxis
                axisSize = m_LayoutRegion.Bounds.Height
            Case Else
                Throw New ArgumentOutOfRangeException(m_AxisPosition.ToString)
        End Select

        ' Every nth tick that will be displayed
        If axisSize > 0 Then

            ' Labels are thinned so each gets about one font height. With 21 ticks, a 12-pixel
            ' font and a 120-pixel axis, floor(20 × 12 / 120) + 1 = 3, so every third label is
            ' drawn. Forced horizontal X labels are never thinned.
            If m_ForceHorizontalTickLabels And m_AxisPosition = AxisPosition.XAxis Then
                tickLabelStepSize = 1
            Else
                tickLabelStepSize =
                    CInt(Math.Floor((m_NumTicks - 1) * DrawingSupport.FontHeight(TickLabelFont, g, False) / axisSize) + 1)
            End If

        Else
            ' With no length, stepping by the tick count leaves only the first label.
            tickLabelStepSize = m_NumTicks
        End If

        ' if there's no room for every tick mark, then draw them only at the labels
        If (3 * (m_NumTicks - 1)) > axisSize Then
            ' Under 3 pixels per interval (21 ticks on 50 pixels, say), marks are drawn only where
            ' labels are.
            tickMarkStepSize = tickLabelStepSize
        Else
            tickMarkStepSize = 1
        End If
    End Sub

    Protected Overridable Sub SetupInteraction()

        ' Let the title text region manage all clicks to the axis.
        m_TitleTextRegion.RegisterForInteractivity(Me.Graph, True, False)
    End Sub
    Private Sub LayoutZoneLabels()

        ' lays out Zone Labels to span their min-max range across the zone label region

        Dim i As Integer
        Dim theRect As Rectangle
        Dim theLeftPos As Integer
        Dim theTop As Integer
        Dim theHeight As Integer
        Dim theRightPos As Integer

        ' Needs m_ZoneLabels to be set; the caller checks for it.
        ReDim m_ZoneLabelRects(m_ZoneLabels.Length - 1)

        ' calculate rectangle for each zone label
        theRect = m_ZoneLabelRegion.Bounds
        theTop = theRect.Top
        theHeight = theRect.Height
        For i = 0 To m_ZoneLabels.Length - 1
            With m_ZoneLabels(i)
                ' Zones entirely outside min..max keep an empty rectangle, which DrawZoneLabels
                ' skips. Zones partly outside extend past the axis ends.
                If .Maximum > m_Minimum AndAlso .Minimum < m_Maximum Then
                    ' is zone shown on axis?
                    theLeftPos = Transform_DataToLayout(.Minimum)
                    theRightPos = Transform_DataToLayout(.Maximum)
                    m_ZoneLabelRects(i) = New Rectangle(theLeftPos,
                        theTop, theRightPos - theLeftPos, theHeight)
                End If
            End With
        Next i
    End Sub

    ' ***
    ' *** draw methods
    ' ***
    Friend Sub Draw(ByVal g As Graphics)
        ' Debug mode fills each layout area with its own color.
        If Me.Graph.DebugLayout Then
            ' draw the workspace areas
            m_LayoutRegion.FillBoundsRectangle(g, Color.Red)
            If m_TickMarksVisible Then g.FillRectangle(Brushes.LightBlue, m_TickMarkRect)
            If m_TickLabelsVisible Then g.FillRectangle(Brushes.Chartreuse, m_TickLabelRect)
            m_TitleTextRegion.FillBoundsRectangle(g, Color.Brown)
            m_ScaleFactorTextRegion.FillBoundsRectangle(g, Color.CadetBlue)
            m_ZoneLabelRegion.FillBoundsRectangle(g, Color.Goldenrod)
        End If

        ' draw axis
        If m_BorderLinesVisible Then DrawBorderLines(g)
        If m_TickMarksVisible Then DrawTickMarks(g)
        If m_TickLabelsVisible Then DrawTickLabels(g)
        If m_GridLinesVisible Then DrawGridLines(g)

        If m_DisplayAxis Then m_TitleTextRegion.DrawText(g)
        If m_ScaleFactorVisible Then m_ScaleFactorTextRegion.DrawText(g)

        ' This will draw the zone labels
        If m_ZoneLabelRegion.Visible Then DrawZoneLabels(g)
    End Sub

    Friend Overridable Sub DrawInteractivity(ByVal g As Graphics)
    End Sub

    Private Sub DrawBorderLines(ByVal g As Graphics)
        Dim theAxisRect As Rectangle
        Dim pt1 As Point
        Dim pt2 As Point

        theAxisRect = m_LayoutRegion.Bounds

        Using theBorderPen As New Pen(Me.Color)
            Select Case m_AxisPosition
                Case AxisPosition.XAxis
                    pt1 = New Point(theAxisRect.Left, theAxisRect.Top)
                    pt2 = New Point(theAxisRect.Right - 1, theAxisRect.Top)
                    g.DrawLine(theBorderPen, pt1, pt2)
                Case AxisPosition.YAxis
                    pt1 = New Point(theAxisRect.Right - 1, theAxisRect.Top)
                    pt2 = New Point(theAxisRect.Right - 1, theAxisRect.Bottom)
                    g.DrawLine(theBorderPen, pt1, pt2)
                Case AxisPosition.SecondaryYAxis
                    ' do nothing
                Case Else
                    Throw New ArgumentOutOfRangeException(m_AxisPosition.ToString)
            End Select
        End Using
    End Sub

    Private Sub DrawTickMarks(ByVal g As Graphics)
        Dim pt1 As Point
        Dim pt2 As Point

        If m_TickValues Is Nothing Then Exit Sub
        Using theTickPen As New Pen(Me.Color)

            ' The step comes from DetermineTickStepSizes.
            For index As Integer = 0 To m_NumTicks - 1 Step m_TickMarkStepSize

                ' The mark at index 0, the axis minimum, is never drawn.
                If index <> 0 Then

                    Select Case m_AxisPosition
                        Case AxisPosition.XAxis
                            pt1.X = Transform_DataToLayout(m_TickValues(index))
                            pt1.Y = m_TickMarkRect.Top
                            pt2.X = pt1.X
                            pt2.Y = pt1.Y + (m_TickMarkLength - 1)
                        Case AxisPosition.YAxis
                            pt1.X = m_TickMarkRect.Right - 1
                            pt1.Y = Transform_DataToLayout(m_TickValues(index))
                            pt2.X = pt1.X - (m_TickMarkLength - 1)
                            pt2.Y = pt1.Y
                        Case AxisPosition.SecondaryYAxis
                            pt1.X = m_TickMarkRect.Left
                            pt1.Y = Transform_DataToLayout(m_TickValues(index))
                            pt2.X = pt1.X + (m_TickMarkLength - 1)
                            pt2.Y = pt1.Y
                        Case Else
                            Throw New ArgumentOutOfRangeException(
                                m_AxisPosition.ToString)
                    End Select

                    g.DrawLine(theTickPen, pt1, pt2)
                End If
            Next index
        End Using
    End Sub

    Private Sub DrawGridLines(ByVal g As Graphics)
        Dim pt1 As Point
        Dim pt2 As Point

        If m_AxisPosition = AxisPosition.SecondaryYAxis Then Exit Sub

        ' Alpha 25 of 255 draws the grid at about a tenth of the foreground's opacity.
        Using theGridPen As New Pen(Color.FromArgb(25, Me.Graph.ForegroundColor))

            Select Case m_AxisPosition
                ' X grid lines span the Y axis region's height and Y grid lines the X axis
                ' region's width, so both axes must be laid out first.
                Case AxisPosition.XAxis
                    ' X grid lines span Y-Axis space
                    With Me.Graph.YAxis.m_LayoutRegion.Bounds
                        pt1.Y = .Top
                        pt2.Y = .Bottom - 1
                    End With
                Case AxisPosition.YAxis
                    With Me.Graph.XAxis.m_LayoutRegion.Bounds
                        pt1.X = .Left
                        pt2.X = .Right - 1
                    End With
                Case Else
                    Throw New ArgumentOutOfRangeException(m_AxisPosition.ToString)
            End Select

            ' Uses the tick mark step so grid lines match the marks; unlike the marks, index 0 is
            ' drawn.
            For index As Integer = 0 To m_NumTicks - 1 Step m_TickMarkStepSize
                Select Case m_AxisPosition
                    Case AxisPosition.XAxis
                        pt1.X = Transform_DataToLayout(m_TickValues(index))
                        pt2.X = pt1.X
                    Case AxisPosition.YAxis
                        pt1.Y = Transform_DataToLayout(m_TickValues(index))
                        pt2.Y = pt1.Y
                    Case Else
                        Throw New ArgumentOutOfRangeException(m_AxisPosition.ToString)
                End Select

                g.DrawLine(theGridPen, pt1, pt2)

            Next index
        End Using
    End Sub

    '   DrawTickLabels -- Draws the Tick labels
    Private Sub DrawTickLabels(ByVal g As Graphics)
        Dim theFont As Font = TickLabelFont
        Dim fontHeight As Integer
        Dim halfFontHeight As Integer
        Dim fontRect As Rectangle
        Dim columnHalfWidth As Integer
        Dim plotStyleTextBrush As SolidBrush
        Dim theStringFormat As StringFormat

        'colorstyle for the tick labels
        plotStyleTextBrush = New SolidBrush(Color)

        Using plotStyleTextBrush

            theStringFormat = New StringFormat()

            Using theStringFormat

                theStringFormat.FormatFlags =
                    theStringFormat.FormatFlags Or StringFormatFlags.NoWrap

                If m_AxisPosition = AxisPosition.XAxis AndAlso m_ForceHorizontalTickLabels Then
                    theStringFormat.Alignment = StringAlignment.Center
                Else
                    theStringFormat.Alignment = StringAlignment.Far
                End If
                theStringFormat.LineAlignment = StringAlignment.Center

                ' Truncatable axes trim long labels with an ellipsis.
                If m_LabelTruncationAllowed Then
                    theStringFormat.Trimming = StringTrimming.EllipsisCharacter
                Else
                    theStringFormat.Trimming = StringTrimming.None
                End If

                fontHeight = DrawingSupport.FontHeight(theFont, g, True)
                ' CInt rounds halves to even, so a 13-pixel font gives 6.
                halfFontHeight = CInt(fontHeight / 2.0)

                ' Draw the nth tick label
                For index As Integer = 0 To m_NumTicks - 1 Step m_TickLabelStepSize


                    If m_AxisPosition = AxisPosition.XAxis AndAlso m_ForceHorizontalTickLabels Then

                        ' Forced horizontal labels are centered in columns of plot width divided
                        ' by tick count; 600 pixels and 12 ticks give a 50-pixel column with half
                        ' width 25.
                        columnHalfWidth = CInt(Me.Graph.PlotArea.LayoutRectangle.Width / m_NumTicks / 2)

                        Dim x As Integer = Transform_DataToLayout(m_TickValues(index)) - columnHalfWidth

                        ' shift labels which would extend beyond the graph
                        If x < Me.Graph.LayoutRect.Left Then
                            ' A column past the graph's left edge is pulled in. Past the right
                            ' edge it moves left by half the label width less 2 pixels.
                            x = Me.Graph.LayoutRect.Left
                        End If
                        If x + 2 * columnHalfWidth > Me.Graph.LayoutRect.Right Then
                            x = x - (CInt(g.MeasureString(m_TickLabels(index), theFont).Width / 2) - 2)
                        End If

                        fontRect = New Rectangle(x,
                                m_TickLabelRect.Y,
                                2 * columnHalfWidth, fontHeight)
                    Else
                        ' A rotated X label gets a strip two half-font-heights wide, centered on
                        ' its tick and spanning the label area's depth.
                        fontRect = New Rectangle(
                                Transform_DataToLayout(m_TickValues(index)) _
                                - halfFontHeight,
                                m_TickLabelRect.Y, 2 * halfFontHeight,
                                m_TickLabelRect.Height)
                    End If
                    Select Case m_AxisPosition
                        Case AxisPosition.XAxis
                            'Calculated above
                        Case AxisPosition.YAxis
                            ' Y labels fill the label strip's width and are one font height tall,
                            ' centered on the tick; this replaces the rectangle built above.
                            fontRect = New Rectangle(
                                m_TickLabelRect.X,
                                Transform_DataToLayout(m_TickValues(index)) _
                                - halfFontHeight, m_TickLabelRect.Width,
                                fontHeight)
                        Case AxisPosition.SecondaryYAxis
                            fontRect = New Rectangle(
                                m_TickLabelRect.X,
                                Transform_DataToLayout(m_TickValues(index)) _
                                - halfFontHeight, m_TickLabelRect.Width,
                                fontHeight)
                        Case Else
                            Throw New ArgumentOutOfRangeException(
                                m_AxisPosition.ToString)
                    End Select

                    ' The last argument is True only for X axis labels that are not forced
                    ' horizontal.
                    DrawingSupport.DrawTextInRectangle(g, m_TickLabels(index),
                                        theFont, plotStyleTextBrush, fontRect,
                                        theStringFormat, m_AxisPosition = AxisPosition.XAxis AndAlso Not m_ForceHorizontalTickLabels)
                Next index
            End Using
        End Using
    End Sub


    ' draws zone labels and the lines that bracket the zones
    Private Sub DrawZoneLabels(ByVal g As Graphics)
        Dim theFont As Font
        Dim label As String

        'colorstyle for the zone labels
        Using plotStyleZoneLabelBorder As New Pen(Me.Graph.ForegroundColor)

            plotStyleZoneLabelBorder.DashStyle = DashStyle.Dot

            ' get the top and bottom of the value axis
            Dim valAxisTopPos, valAxisBottomPos As Integer
            ' Bracket lines span the Y axis region's height.
            With Me.Graph.YAxis.m_LayoutRegion.Bounds
                valAxisTopPos = .Top
                valAxisBottomPos = .Bottom - 1
            End With

            'colorstyle for zone labels
            Using plotStyleZoneLabel As Brush = New SolidBrush(Color)


                ' draw the zone label strings and the lines that bracket zone labels
                For index As Integer = 0 To m_ZoneLabels.Length - 1
                    If Not m_ZoneLabelRects(index).IsEmpty Then
                        theFont = ZoneLabelFont
                        ' Labels are trimmed to their zone's width.
                        label = Galvator.DT.CoreUI.DrawingUtil.GetTrimmedText(
                                g, theFont, m_ZoneLabels(index).FullLabel,
                                m_ZoneLabelRects(index).Width, True)

                        g.DrawString(label, theFont, plotStyleZoneLabel,
                            m_ZoneLabelRects(index), StockGraphicsObjects.StandardStringFormat)

                        ' A zone edge that equals the axis minimum or maximum gets no dotted line.
                        If m_ZoneLabels(index).Minimum <> m_Minimum Then _
                            g.DrawLine(plotStyleZoneLabelBorder,
                                m_ZoneLabelRects(index).Left, valAxisTopPos,
                                m_ZoneLabelRects(index).Left, valAxisBottomPos)

                        If m_ZoneLabels(index).Maximum <> m_Maximum Then _
                            g.DrawLine(plotStyleZoneLabelBorder,
                                m_ZoneLabelRects(index).Right, valAxisTopPos,
                                m_ZoneLabelRects(index).Right, valAxisBottomPos)

                    End If
                Next index
            End Using
        End Using
    End Sub
#End Region

#Region "layout and rounding support routines"
    Friend ReadOnly Property TransformA() As Double
        Get
            Return m_TransformA
        End Get
    End Property
    Friend ReadOnly Property TransformB() As Double
        Get
            Return m_TransformB
        End Get
    End Property

    ''' Returns the pixel value of a point on the axis
    '''   given a value in data units
    Friend Function Transform_DataToLayout(ByVal v As Double) As Integer

        ' NaN and negative infinity go to the low end and positive infinity to the high end.
        ' Multiplying by the sign of B puts the low end of a Y axis at +65535, below the plot. B
        ' must first be set by PerformFinalLayout, because Math.Sign rejects NaN.
        If Double.IsNaN(v) Then
            Return -65535 * Global.System.Math.Sign(m_TransformB)
        ElseIf Double.IsNegativeInfinity(v) Then
            Return -65535 * Global.System.Math.Sign(m_TransformB)
        ElseIf Double.IsPositiveInfinity(v) Then
            Return 65535 * Global.System.Math.Sign(m_TransformB)
        End If

        Try
            Dim result As Integer

            If m_LogScale Then
                ' log scale
                result = CInt(Math.Round(
                    m_TransformA + Math.Log(v / m_Minimum, 10) * m_TransformB))
            Else
                ' non-log scale
                result = CInt(Math.Round(
                    m_TransformA + (v - m_Minimum) * m_TransformB))
            End If
            ' Results are limited to ±10,000,000, so far-off finite values stay within a fixed
            ' pixel range.
            If result < -10000000 Then
                Return -10000000
            End If
            If result > +10000000 Then
                Return +10000000
            End If

            Return result
        Catch ex As OverflowException
            ' values which overflow are far outside the layout; place them
            ' well beyond the corresponding end of the axis
            If v < m_Minimum Then
                Return -65535 * Global.System.Math.Sign(m_TransformB)
            Else
                Return 65535 * Global.System.Math.Sign(m_TransformB)
            End If
        End Try
    End Function

    ''' Returns the data value of a point on the graph given a pixel value
    Friend Function Transform_LayoutToData(ByVal v As Integer) As Double

        ' Inverse of Transform_DataToLayout; with A = Left and B = 4, pixel Left + 100 gives
        ' Minimum + 25.
        If m_LogScale Then
            ' log scale
            Return m_Minimum * 10 ^ ((v - m_TransformA) / m_TransformB)
        Else
            ' non-log scale
            Return m_Minimum + (v - m_TransformA) / m_TransformB
        End If
    End Function

    ' number of pixels per data unit along the axis
    Friend ReadOnly Property PixelsPerDataUnit() As Double
        Get
            ' On log axes this is the number of pixels per decade.
            Return Math.Abs(m_TransformB)
        End Get
    End Property

    Private ReadOnly Property RoundingIncrement(ByVal whichIncrement As AxisRoundingStyle) As Double
        Get
            Select Case whichIncrement
                Case AxisRoundingStyle.Coarse
                    Return m_CoarseRoundingIncrement
                Case AxisRoundingStyle.Fine
                    Return m_FineRoundingIncrement
                Case Else
                    Throw New ArgumentOutOfRangeException(whichIncrement.ToString)
            End Select
        End Get
    End Property

    ''' <summary>Rounds a value to the desired resolution.</summary>
    ''' <param name="v">The original value to round.</param>
    ''' <param name="roundingType">Requested level of coarse or fine rounding.</param>
    ''' <param name="p_Offset">If zero, rounds normally. If negative, then the rounding increment
    ''' is subtracted from the value before rounding; if positive then it
    ''' is added to the value before rounding.</param>
    ''' <returns>Rounded value</returns>
    ''' <remarks>Virtual function to allow for different rounding in category chart, 
    ''' and to allow for log-scale rounding in a log-scale chart.</remarks>
    Friend Overridable Function RoundValue(
            ByVal v As Double, ByVal roundingType As AxisRoundingStyle,
            Optional ByVal p_Offset As Integer = 0) As Double
        ' Zero or negative values have no logarithm and are returned unchanged.
        If m_LogScale Then ' logarithmic

            'do not round zero or negative values
            If v <= 0 Then Return v

            ' decide which power of ten base to use as a rounding increment
            Dim logRoundingIncrement As Double

            ' The increment is a tenth of the current decade counted from the minimum. Minimum 1
            ' and value 350 give order 2 and increment 10; fine rounding uses 0.1.
            Dim orderOfMagnitudeInt As Integer = CInt(Math.Floor(Math.Log(v / m_Minimum, 10)))
            logRoundingIncrement = m_Minimum * (10.0 ^ (orderOfMagnitudeInt - 1))

            ' use a smaller increment if fine rounding is requested
            If Not roundingType = AxisRoundingStyle.Coarse Then
                logRoundingIncrement /= 100
            End If

            ' A nonzero offset moves one whole increment before rounding, to step to the next
            ' rounded value.
            If p_Offset < 0 Then
                v -= logRoundingIncrement
            ElseIf p_Offset > 0 Then
                v += logRoundingIncrement
            End If


            Return DoubleUtil.RoundToNearest(v, logRoundingIncrement)

        Else ' linear

            ' Rounding is measured from the minimum, so results line up with the ticks; minimum 3,
            ' increment 0.5 and value 4.2 give 4.0.
            Dim rounding_increment As Double = RoundingIncrement(roundingType)
            If p_Offset < 0 Then
                v -= rounding_increment
            ElseIf p_Offset > 0 Then
                v += rounding_increment
            End If

            ' round the requested value
            Return DoubleUtil.RoundToNearest(v - m_Minimum,
                rounding_increment) + m_Minimum
        End If
    End Function

    ''' <summary>Performs formatting of a data value according to the 
    ''' current axis's formatting conventions.</summary>
    ''' <param name="v">Value to be formatted</param>
    ''' <param name="p_RemoveCurrencySymbol">True if currency symbol should be removed from
    ''' the formatted value before returning it</param>
    ''' <returns>Formatted string value</returns>
    Friend Overridable Function FormatValue(ByVal v As Double,
                                 ByVal formatStyle As AxisValueFormat,
                                 ByVal p_RemoveCurrencySymbol As Boolean) As String

        v = ApplyScaleFactor(v)

        Return v.ToString()
    End Function

    Friend Function ApplyScaleFactor(ByVal v As Double) As Double
        ' Infinity and NaN pass through unscaled.
        If Double.IsInfinity(v) Then
            Return v
        ElseIf Double.IsNaN(v) Then
            Return v
        Else
            ' Divides by ten to the scale power. With Thousands (3), 12000 is shown as 12; a
            ' numeric factor of -2 turns 0.05 into 5.
            Return v / Math.Pow(10, ScaleFactorNumericValueFromEnum(m_ScaleFactor))
        End If
    End Function
    Friend Function RemoveScaleFactor(ByVal v As Double) As Double
        If Double.IsInfinity(v) Then
            Return v
        ElseIf Double.IsNaN(v) Then
            Return v
        Else
            ' This is the inverse of ApplyScaleFactor: dividing by 10^-n multiplies by 10^n, so 12
            ' with Thousands gives 12000.
            Return v / Math.Pow(10, -ScaleFactorNumericValueFromEnum(m_ScaleFactor))
        End If
    End Function
#End Region

#Region "click and context menu event handlers"
    Private Sub m_TitleTextRegion_TextChanged(ByVal sender As Object, ByVal ea As TextChangedEventArgs) _
             Handles m_TitleTextRegion.TextChanged
        ' Only a real change is written back; writing it also makes the title manual.
        If ea.NewText <> Me.TitleText Then Me.TitleText = ea.NewText
    End Sub

    Private Sub m_LayoutRegion_ContextMenuDisplayEvent(ByVal sender As Object,
                        ByVal ea As DisplayContextMenuEventArgs) Handles m_LayoutRegion.DisplayContextMenu
        AddContextMenuItems(ea.Menu)
    End Sub
    Private Sub m_TextRegion_ContextMenuDisplayEvent(ByVal sender As Object,
                        ByVal ea As DisplayContextMenuEventArgs) Handles m_TitleTextRegion.DisplayContextMenu
        AddContextMenuItems(ea.Menu)
        ' The title region adds its edit command after the shared axis items.
        ea.Menu.AddMenuItem(m_Graph, "EditAxisTitleText",
                                AddressOf Command_EditAxisTitleText)
    End Sub

    Friend Overridable Sub AddContextMenuItems(ByVal theMenu As ContextMenuItem)
        ' The base offers only axis options; overrides may add items.
        theMenu.AddMenuItem(m_Graph, "AxisOptions", AddressOf Command_AxisOptions)
    End Sub
    Private Sub Command_HideAxis(ByVal sourceMenuItem As ContextMenuItem)
        Me.DisplayAxis = False
    End Sub

    Private Sub Command_AxisOptions(ByVal sourceMenuItem As ContextMenuItem)
        Me.Graph.ShowOptionsDialogInContext(Me)
    End Sub

    Private Sub Command_EditAxisTitleText(ByVal sourceMenuItem As ContextMenuItem)
        m_TitleTextRegion.EditText(Me.Graph)
    End Sub

#End Region

End Class
