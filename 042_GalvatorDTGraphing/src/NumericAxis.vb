Imports System.Drawing
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing.Layout
Imports Galvator.DT.Graphing.Dialog
''' <summary>Holds settings and methods for graph axes that deal with continuous numerical scales: X
''' axes for distribution, XY plot and timeseries graphs and Y axes for distribution, XY plot
''' and timeseries graphs.</summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)> _
Public Class NumericAxis : Inherits GraphAxis
    ''' <summary> Smallest number of ticks that will be used by automatic scaling Also lower limit on number
    ''' of ticks placed by the user </summary>
    Public Const MIN_NUM_TICKS As Integer = 2

    ''' <summary>Largesst number of ticks that will be used by automatic scaling Also upper limit on
    ''' number of ticks placed by the user</summary>
    Public Const MAX_NUM_TICKS As Integer = 21
    ' Width of the drag handles, in layout units.
    Private Const RESIZER_INTERACTIVITY_SIZE As Integer = 2

    ' Thresholds beyond which log scale tick labels use exponential notation.
    Private Const MAX_EXPONENTIAL_THRESHOLD_LOGSCALE As Double = 10000000.0
    Private Const MIN_EXPONENTIAL_THRESHOLD_LOGSCALE As Double = 0.000001

    Private m_NumberFormatCategory As NumberFormatCategory
    Private m_TickLabelFormatString As String
    Private m_GeneralValueFormatString As String


#Region "Setup"
    Friend Sub New(ByVal p_Graph As Graph, ByVal p_AxisType As AxisType, ByVal p_AxisPosition As AxisPosition, ByVal p_NamedScaleFactorsAllowed As Boolean, ByVal p_LogScalingAllowed As Boolean, ByVal gr As GraphReader)
        MyBase.New(p_Graph, p_AxisType, p_AxisPosition, MIN_NUM_TICKS, MAX_NUM_TICKS, p_NamedScaleFactorsAllowed, False, _
                   p_LogScalingAllowed, gr)
        ' Assigning the WithEvents resizer fields also wires up their Handles clauses.
        InitializeLayoutRegions()
    End Sub
#End Region

#Region "Resetting and Calculating"
    '
    ' MyBase overrides
    '
    Friend Overrides Sub ResetCalculationState()
        MyBase.ResetCalculationState()
        ' Until tick labels are calculated again, both formats are empty. FormatValue then
        ' passes an empty format to the formatter.
        m_TickLabelFormatString = ""
        m_GeneralValueFormatString = ""
    End Sub

#End Region


#Region "Scale factors and dimensions"

    ''' <summary>
    ''' Fills the ByRef outputs. With automatic scaling it sets minimum, maximum, tick count and
    ''' scale factor. Otherwise it only ever changes p_NumTicks, and the other outputs keep what
    ''' the caller passed in. A Nothing request stands for having no data.
    ''' </summary>
    Friend Overrides Sub CalculateScaling(ByVal p_AxisRequest As AxisRequest, ByRef p_Minimum As Double, ByRef p_Maximum As Double, ByRef p_NumTicks As Integer, ByRef p_ScaleFactor As ScaleFactor)
        ' If we have no data, we just create a default axis request
        If p_AxisRequest Is Nothing Then
            If LogScale Then
                ' If we are in log scaling we cannot define a default axis request with zero minimum, since
                ' zero cannot be displayed on a log scale.
                p_AxisRequest = New AxisRequest(0.1, 1, False, False)
            Else
                p_AxisRequest = New AxisRequest(0, 1, False, False)
            End If
        End If

        If ScalingIsAutomatic Then
            ' If both minimum and maximum are automatic, we need to calculate both values.  We try to create
            ' nice values for min and max, bearing in mind the number of ticks requested by the user.
            ' The two scaling functions increase numTicks if necessary.
            If DateScalingUsed Then
                With p_AxisRequest
                    NiceTickSpacing_DateFormat(.Minimum, .ResolvedMaximum, .MinimumGap, .MaximumGap, _
                                               p_Minimum, p_Maximum, p_NumTicks)
                End With
            ElseIf LogScale Then
                ' If we are using log scaling, then we round the axis request values down / up
                ' to whole powers of ten rather than to answers that look good.
                p_Minimum = DoubleUtil.RoundDownToNearestPowerOfTen( _
                    p_AxisRequest.Minimum - CDbl(IIf(p_AxisRequest.MinimumGap, p_AxisRequest.Minimum / 100, 0)))
                p_Maximum = DoubleUtil.RoundUpToNearestPowerOfTen( _
                    p_AxisRequest.ResolvedMaximum + CDbl(IIf(p_AxisRequest.MaximumGap, p_AxisRequest.ResolvedMaximum / 100, 0)))
                ' When both ends round to the same power of ten (for example, a request of 100
                ' to 100), the minimum drops one decade. That keeps the log axis from having
                ' zero width.
                If p_Maximum = p_Minimum Then
                    p_Minimum = p_Maximum / 10
                End If
                ' The Axis Request should not generate a user-request for ticks on a LogScale chart.
                p_NumTicks = 0
            Else
                With p_AxisRequest
                    NiceTickSpacing(.Minimum, .ResolvedMaximum, .MinimumGap, .MaximumGap, _
                                    p_Minimum, p_Maximum, p_NumTicks)
                End With
            End If
            ' Deciding the sensible range must be done before setting the scale factor.
            p_ScaleFactor = CalculateScaling_ResolveAutomaticScaleFactor(p_Minimum, p_Maximum)
        Else
            ' We will be preserving either the user's minimum or the user's maximum.  Either
            ' the axis minimum or maximum, or both will not change over the scope of this subroutine.
            ' Given this information, we choose the only value that may change here, which is numTicks.
            If NumTicksIsAutomatic Then
                If DateScalingUsed Then
                    ' Uses the axis' current Minimum and Maximum, since in this branch at
                    ' least one of them is user-fixed and stays put.
                    p_NumTicks = NiceTickCount_DateFormat(Minimum, Maximum)
                Else
                    If LogScale Then
                        ' If we are using log scaling, the number of ticks is defined by the number of powers
                        ' of ten in the minimum / maximum range.
                        p_NumTicks = 0
                    Else
                        p_NumTicks = NiceTickCount(Minimum, Maximum)
                    End If
                End If

            End If
        End If
    End Sub


    ''' <summary>Deals with the axis' <see cref="GraphAxis.ScaleFactor"/> setting, resolving
    ''' <see cref="ScaleFactor.Automatic" /> to some other value, and converting any field
    ''' forbidden scale factor settings to legal settings.</summary>
    ''' <param name="p_AxisMinimum">Axis minimum as calculated by the scaling routine.</param>
    ''' <param name="p_AxisMaximum">Axis maximum as calculated by the scaling routine.</param>
    Private Function CalculateScaling_ResolveAutomaticScaleFactor(ByVal p_AxisMinimum As Double, ByVal p_AxisMaximum As Double) As ScaleFactor

        ' Named scale factors are never used for date axes, for percentage-formatted X or Y
        ' axes, or for the secondary Y axis.
        Dim canUseNamedScaleFactors As Boolean = NamedScaleFactorsAllowed
        If DateScalingUsed Then
            canUseNamedScaleFactors = False
        Else
            Select Case AxisPosition
                Case AxisPosition.XAxis
                    If Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category = NumberFormatCategory.Percentage Then
                        canUseNamedScaleFactors = False
                    End If
                Case AxisPosition.YAxis
                    If Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).Category = NumberFormatCategory.Percentage Then
                        canUseNamedScaleFactors = False
                    End If
                Case AxisPosition.SecondaryYAxis
                    canUseNamedScaleFactors = False
            End Select
        End If

        ' Date axes always get ScaleFactor.None, whatever the range.
        If DateScalingUsed Then
            Return ScaleFactor.None
        ElseIf LogScale Then
            Return CalculateScaling_ResolveAutomaticScaleFactor_LogScale(p_AxisMinimum, p_AxisMaximum, canUseNamedScaleFactors)
        Else
            Return CalculateScaling_ResolveAutomaticScaleFactor_LinearScale(p_AxisMinimum, p_AxisMaximum, canUseNamedScaleFactors)
        End If
    End Function

    Private Function CalculateScaling_ResolveAutomaticScaleFactor_LogScale(ByVal p_AxisMinimum As Double, ByVal p_AxisMaximum As Double, ByVal p_CanUseNamedScaleFactors As Boolean) As ScaleFactor

        Dim rawScaleFactorNeeded As Integer

        ' In log scaling we compare the minimum and maximum, and if both are >1 or both <1, then we round the minimum
        ' down to the nearest power of ten and use the power of the rounded value to decide what the scale factor
        ' should be.  If the minimum and maximum straddle one, then we select
        ' ScaleFactor.None, since we cannot leverage the scale factor in this case.
        If p_AxisMinimum >= 1 Then
            ' CInt rounds to the nearest integer, so a log of an exact power of ten that is
            ' slightly off still gives the right exponent. For example, a minimum of 2,500,000
            ' rounds down to 10^6, which gives 6.
            rawScaleFactorNeeded = CInt(Math.Log(DoubleUtil.RoundDownToNearestPowerOfTen(p_AxisMinimum), 10))
        ElseIf p_AxisMaximum <= 1 Then
            rawScaleFactorNeeded = CInt(Math.Log(DoubleUtil.RoundDownToNearestPowerOfTen(p_AxisMinimum), 10))
        Else
            Return ScaleFactor.None
        End If
        ' Clamps the exponent to ±100 before it is cast to ScaleFactor.
        If rawScaleFactorNeeded < -100 Then rawScaleFactorNeeded = -100
        If rawScaleFactorNeeded > 100 Then rawScaleFactorNeeded = 100

        ' Values whose exponent is smaller than six in size don't require a scale factor.
        If Math.Abs(rawScaleFactorNeeded) < 6 Then
            Return ScaleFactor.None
        End If


        ' If we have huge gaps in a log scale, showing exponents for any of the ticks would make
        ' an unreadable chart.  Thus, we default to no exponents if the axis range is too large.
        ' The thresholds we use for "unreadable" may be larger or smaller than we want, but they
        ' act as a reasonable guideline in the absence of formal usability studies.
        If p_AxisMaximum / 10 ^ rawScaleFactorNeeded > MAX_EXPONENTIAL_THRESHOLD_LOGSCALE Then
            Return ScaleFactor.None
        End If
        If p_AxisMinimum / 10 ^ rawScaleFactorNeeded < MIN_EXPONENTIAL_THRESHOLD_LOGSCALE Then
            Return ScaleFactor.None
        End If


        ' Exponents from 6 to 11 and from -6 to -11 map to named factors. Any other exponent,
        ' or any exponent when named factors are not allowed, is cast straight to a numeric
        ' ScaleFactor.
        If p_CanUseNamedScaleFactors Then
            If rawScaleFactorNeeded >= 6 And rawScaleFactorNeeded < 9 Then Return ScaleFactor.Millions
            If rawScaleFactorNeeded >= 9 And rawScaleFactorNeeded < 12 Then Return ScaleFactor.Billions
            If rawScaleFactorNeeded <= -6 And rawScaleFactorNeeded > -9 Then Return ScaleFactor.Millionths
            If rawScaleFactorNeeded <= -9 And rawScaleFactorNeeded > -12 Then Return ScaleFactor.Billionths
        End If
        Return CType(rawScaleFactorNeeded, ScaleFactor)
    End Function

    Private Function CalculateScaling_ResolveAutomaticScaleFactor_LinearScale(ByVal p_AxisMinimum As Double, ByVal p_AxisMaximum As Double, ByVal p_CanUseNamedScaleFactors As Boolean) As ScaleFactor
        ' In linear scaling we look at the larger of the minimum and maximum, and then round it down to
        ' the nearest power of 10.  Exponents within three of zero need no scale factor; named scale
        ' factors cover the ranges around millions, billions, millionths and billionths.

        Dim rawLogOfDifference As Double = Math.Log(Math.Max(Math.Abs(p_AxisMaximum), Math.Abs(p_AxisMinimum)), 10)
        Dim rawScaleFactorNeeded As Integer
        If rawLogOfDifference > 0 Then
            ' The 0.001 nudge keeps exact powers of ten from dropping a step: Math.Log(1000,
            ' 10) can come out just below 3. For example, a max of 2,500,000 gives log 6.398,
            ' exponent 6, and Millions when named factors are allowed.
            rawScaleFactorNeeded = CInt(Math.Floor(0.001 + rawLogOfDifference))
        Else
            rawScaleFactorNeeded = CInt(Math.Floor(rawLogOfDifference))
        End If
        If rawScaleFactorNeeded < -100 Then rawScaleFactorNeeded = -100
        If rawScaleFactorNeeded > 100 Then rawScaleFactorNeeded = 100
        ' Exponents -3 to 3 never get a scale factor. A max of 5,000 gives exponent 3, so no
        ' factor.
        If Math.Abs(rawScaleFactorNeeded) <= 3 Then rawScaleFactorNeeded = 0

        If p_CanUseNamedScaleFactors Then
            ' Exponents 4 and 5 give None only when named factors are allowed. Without them, a
            ' max of 250,000 casts exponent 5 straight to a numeric ScaleFactor.
            Select Case rawScaleFactorNeeded
                Case -9 To -7 : Return ScaleFactor.Billionths
                Case -6 To -4 : Return ScaleFactor.Millionths
                Case -3 To 5 : Return ScaleFactor.None
                Case 6 To 8 : Return ScaleFactor.Millions
                Case 9 To 11 : Return ScaleFactor.Billions
            End Select
        End If
        Return CType(rawScaleFactorNeeded, ScaleFactor)
    End Function
#End Region

#Region "Tick Labeling"

    Friend Overrides Function CalculateTickLabels(ByVal p_TickValues() As Double) As String()
        ' The array is sized by NumTicks, not by the input length, so p_TickValues must hold
        ' at least NumTicks values.
        Dim retVal(NumTicks - 1) As String
        ' Must run before FormatValue, which reads the format strings this fills.
        CalculateNumberFormats(p_TickValues)
        For i As Integer = 0 To NumTicks - 1
            retVal(i) = FormatValue(p_TickValues(i), AxisValueFormat.TickLabel, False)
        Next
        Return retVal
    End Function
#End Region

#Region "Scaling labels"
    Friend Overrides Function CalculateScalingLabel() As String
        Dim retVal As String = ""
        Dim standardizeThisAxis As Boolean
        ' Only scatter graphs standardize values; every other graph type skips that part of
        ' the label.
        If TypeOf Graph Is ScatterGraph Then
            Select Case AxisPosition
                Case AxisPosition.XAxis : standardizeThisAxis = CType(Graph, ScatterGraph).StandardizeXValues
                Case AxisPosition.YAxis : standardizeThisAxis = CType(Graph, ScatterGraph).StandardizeYValues
                Case AxisPosition.SecondaryYAxis : standardizeThisAxis = False
                Case Else : Throw New ArgumentOutOfRangeException(AxisPosition.ToString())
            End Select
        Else
            standardizeThisAxis = False
        End If
        ' Construct the label that says what sort of scale factoring is being used.
        If ScaleFactor = 0 Then
            retVal = ""
        ElseIf ScaleFactorIsNumeric Then
            retVal = Graph.GetString("ScaleFactor_LabelText_Numeric", CStr(CInt(ScaleFactor)))
        Else
            ' The resource key is built from the enum name, so each named ScaleFactor needs a
            ' matching "ScaleFactor_LabelText_" string.
            retVal = Graph.GetString("ScaleFactor_LabelText_" & ScaleFactor.ToString())
        End If
        ' If the axis has standardized values, add that to the label.
        If standardizeThisAxis Then
            If retVal = "" Then
                retVal = Graph.GetString("Axis_StandardizedValuesLabel_Full")
            Else
                retVal &= " " & Graph.GetString("Axis_StandardizedValuesLabel_Parenthetical")
            End If
        End If

        ' If the label is currency-formatted, say so.
        If (Not standardizeThisAxis) And (ScaleFactor <> 0) Then
            Dim isCurrency As Boolean
            Dim currencySymbol As String = ""
            Select Case Me.AxisPosition
                Case AxisPosition.XAxis
                    isCurrency = (Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category = NumberFormatCategory.Currency)
                    If isCurrency Then currencySymbol = Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).CurrencySymbol
                Case AxisPosition.YAxis
                    isCurrency = (Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).Category = NumberFormatCategory.Currency)
                    If isCurrency Then currencySymbol = Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).CurrencySymbol
                Case AxisPosition.SecondaryYAxis
                    isCurrency = False
            End Select

            If isCurrency Then
                If retVal = "" Then
                    retVal = Graph.GetString("Axis_CurrencyValuesLabel", currencySymbol)
                Else
                    retVal &= " (" & currencySymbol & ")"
                End If
            End If
        End If

        Return retVal
    End Function
#End Region

#Region "Numeric tick labeling"
    ''' <summary>
    ''' Sets the category first, then the tick format, then the generic format. The generic
    ''' format is derived from the tick format, so that order must hold. A distribution Y axis
    ''' is numeric, except for discrete-probability and relative-frequency displays, which are
    ''' percentages.
    ''' </summary>
    Private Sub CalculateNumberFormats(ByVal p_TickValues() As Double)
        Select Case AxisPosition
            Case AxisPosition.XAxis
                m_NumberFormatCategory = Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category
            Case AxisPosition.YAxis
                If TypeOf Graph Is DistributionGraph Then
                    m_NumberFormatCategory = NumberFormatCategory.Number
                    Select Case CType(Graph, DistributionGraph).DistributionDisplayFormat_Resolved
                        Case DistributionDisplayFormat.DiscreteProbability, DistributionDisplayFormat.RelativeFrequency
                            m_NumberFormatCategory = NumberFormatCategory.Percentage
                    End Select
                Else
                    m_NumberFormatCategory = Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).Category
                End If
            Case AxisPosition.SecondaryYAxis
                m_NumberFormatCategory = NumberFormatCategory.Percentage
        End Select

        ' If the user has asked for a scale factor, and the number format is percentages,
        ' then we use the default numeric format.  The number format setting of "percentages
        ' of a trillion" is not meaningful and would just cause confusion.
        If (m_NumberFormatCategory = NumberFormatCategory.Percentage) And (ScaleFactor <> 0) Then
            m_NumberFormatCategory = NumberFormatCategory.Number
        End If

        If DateScalingUsed Then
            m_TickLabelFormatString = DetermineTickLabelFormatString_DateScaling(Minimum, Maximum, NumTicks)
            m_GeneralValueFormatString = DetermineGenericValueFormatString_DateScaling(Minimum, Maximum, NumTicks)
        ElseIf LogScale Then
            m_TickLabelFormatString = DetermineTickLabelFormatString_LogScaling(p_TickValues)
            m_GeneralValueFormatString = DetermineGenericValueFormatString_LogScaling(m_TickLabelFormatString)
        Else
            m_TickLabelFormatString = DetermineTickLabelFormatString_LinearScaling(p_TickValues)
            m_GeneralValueFormatString = DetermineGenericValueFormatString_LinearScaling(m_TickLabelFormatString)
        End If
    End Sub

    Private Function DetermineTickLabelFormatString_DateScaling(ByVal min As Double, ByVal max As Double, ByVal tickCount As Integer) As String
        ' Values are OLE Automation dates counted in days, so the interval is in days. The
        ' tick count must be at least 2; MIN_NUM_TICKS is 2.
        Dim interval As Double = (max - min) / (tickCount - 1)
        ' If the ticks are at intervals of > 25 years, just display the years without all the time
        ' elements.
        If interval > 9131.25 Then Return "yyyy"

        ' Shows years only when ticks are more than a year apart, the minimum is within a day
        ' of 1 January, and the interval is within 1% of a whole number of years.
        If interval > oneYear And min - DateSerial(Date.FromOADate(min).Year, 1, 1).ToOADate < 1 And (interval / oneYear) - Fix(interval / oneYear) < 0.01 Then Return "yyyy"

        ' Uses "G" (date with long time) for short intervals unless the minimum and the
        ' interval both fall on whole minutes.
        If Not (interval >= 0.020833333333333336 Or (DoubleUtil.IsIntegerDoubleValue(min / oneMinute, False) And DoubleUtil.IsIntegerDoubleValue(interval / oneMinute, False))) Then Return "G"

        ' Uses "g" (date with short time) for intervals under 10 days unless the ticks fall on
        ' whole days. Otherwise it uses "d" (short date).
        If Not (interval >= 10 Or (DoubleUtil.IsIntegerDoubleValue(min, False) And DoubleUtil.IsIntegerDoubleValue(interval, False))) Then Return "g"

        Return "d"
    End Function
    ''' <summary>
    ''' Looks only at the interval, with no alignment checks, so hover text can show more detail
    ''' than the tick labels.
    ''' </summary>
    Private Function DetermineGenericValueFormatString_DateScaling(ByVal min As Double, ByVal max As Double, ByVal tickCount As Integer) As String
        Dim interval As Double = (max - min) / (tickCount - 1)
        Dim retVal As String

        ' Note that we do not consider the DateString to be a Fixed Precision String
        If interval > 9131.25 Then
            retVal = "yyyy"
        ElseIf interval < 0.020833333333333336 Then
            retVal = "G"
        ElseIf interval < 10 Then
            retVal = "g"
        Else
            retVal = "d"
        End If

        Return retVal
    End Function

    Private Function DetermineTickLabelFormatString_LogScaling(ByVal p_TickValues() As Double) As String
        ' The thresholds are compared against scaled values, after the scale factor is
        ' applied.
        Dim scaledMin As Double = ApplyScaleFactor(Minimum)
        Dim scaledMax As Double = ApplyScaleFactor(Maximum)
        Dim decimalSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator

        ' If the minimum/maximum got to be too small (minimum <= 10^-6) or too large (maximum >= 10^7) then
        ' we want to have all ticks use exponential notation, so that we can show the reader this detail and
        ' ensure that the tick labels read better.  Otherwise the tick labels read better as plain numbers.
        ' The thresholds are arbitrary but roughly in line with other scale factors that we use.
        If scaledMin <= MIN_EXPONENTIAL_THRESHOLD_LOGSCALE Or scaledMax >= MAX_EXPONENTIAL_THRESHOLD_LOGSCALE Then
            ' For the tick label format, we use a number format with "E" for exponential notation, followed
            ' by the number of significant digits needed after the decimal separator.
            Dim precision As Integer = Format(ApplyScaleFactor(p_TickValues(1)), "#.00000000000000E+00").Substring(1 + Len(decimalSeparator), 14).LastIndexOfAny("123456789".ToCharArray) + 1
            Return "E" & precision
        End If

        Select Case m_NumberFormatCategory
            Case NumberFormatCategory.Percentage
                ' "P-" and "N-" are dynamic formats: ResolveDynamicFormatString works out the
                ' decimals for each value. "-" adds no extra digits; the "+" forms used for
                ' generic values add two.
                Return "P-"
            Case NumberFormatCategory.Currency
                If ScaleFactor = 0 Then
                    Return "C-"
                Else
                    Return "N-"
                End If
            Case NumberFormatCategory.Number
                Return "N-"
            Case Else
                Return "N-"
        End Select
    End Function
    Private Function DetermineGenericValueFormatString_LogScaling(ByVal p_TickLabelFormatString As String) As String
        ' Log tickmarks are represented in one of two ways - with exponential notation, or as multiples
        ' of the smallest tickmark -- by scaling the format string used for the labels, we come up with
        ' reasonable values to use on ScatterGraph hover-text (i.e. we show more decimal places when hovering
        ' over a point).
        If p_TickLabelFormatString.StartsWith("E") Then
            ' The digits after "E" give the tick label precision. The hover format
            ' gets two more digits than the tick label, up to 8. For example, "E1" becomes
            ' "E3".
            Dim digits As Integer = CInt(p_TickLabelFormatString.Substring(1)) + 2
            If digits > 8 Then digits = 8
            Return "E" & digits.ToString
        Else
            Select Case m_NumberFormatCategory
                Case NumberFormatCategory.Percentage
                    Return "P+"
                Case NumberFormatCategory.Currency
                    If ScaleFactor = 0 Then
                        Return "C+"
                    Else
                        Return "N+"
                    End If
                Case NumberFormatCategory.Number
                    Return "N+"
                Case Else
                    Return "N+"
            End Select
        End If
    End Function


    Private Function DetermineTickLabelFormatString_LinearScaling(ByVal tickValues() As Double) As String
        Dim maxValue = Math.Max(Math.Abs(ApplyScaleFactor(Minimum)), Math.Abs(ApplyScaleFactor(Maximum)))
        Dim scaledTickInterval = ApplyScaleFactor(TickInterval)

        ' On really large axes, we want to use exponents, so that a one percent change in tick interval
        ' is more easily readable to the viewer.  On charts with a smaller range, we do not.
        Dim useExponents As Boolean = maxValue >= 10 ^ 10

        Dim decimalSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        Dim neededPrecision As Integer = 0
        For j As Integer = 0 To NumTicks - 1

            ' Before looking for the number of digits past the decimal point for this tick, there is one
            ' unusual case to avoid.  Rounding errors in the floating point calculations can generate
            ' unusual tick values.  Here we just say, "if something is really really small, then make it
            ' zero for the purpose of formatting the tick label."
            Dim doubleStrValue As Double = ApplyScaleFactor(tickValues(j))
            If Math.Abs(doubleStrValue / scaledTickInterval) < 4.94E-322 Then doubleStrValue = 0

            Dim strValue As String
            If useExponents Then
                ' Takes the 14 mantissa digits after the leading digit and separator, the same
                ' slice as the log-scale case.
                strValue = Format(doubleStrValue, "#.00000000000000E+00").Substring(1 + Len(decimalSeparator), 14)
            Else
                ' Takes the 14 fixed decimals. 2.5 becomes "2.50000000000000" and gives
                ' "50000000000000", so precision 1. Zero formats as ".00000000000000" and has
                ' no nonzero digit.
                strValue = doubleStrValue.ToString("#.00000000000000")
                strValue = Microsoft.VisualBasic.Right(strValue, 14)
            End If
            ' LastIndexOfAny returns -1 when every digit is zero, so such a tick needs 0
            ' decimals.
            Dim preciseLength As Integer = strValue.LastIndexOfAny("123456789".ToCharArray) + 1

            neededPrecision = Math.Max(neededPrecision, preciseLength)
        Next

        If useExponents Then
            ' Caps exponent-mode precision at three more than the order of the max-to-interval
            ' ratio. The result is kept in 0 to 8.
            Dim mantissaSignificance As Integer = DoubleUtil.OrderOfMagnitude(maxValue / scaledTickInterval)
            neededPrecision = Math.Min(mantissaSignificance + 3, neededPrecision)
            neededPrecision = Math.Max(neededPrecision, 0)
            neededPrecision = Math.Min(neededPrecision, 8)
        Else
            Dim significantDigits As Integer = DoubleUtil.OrderOfMagnitude(scaledTickInterval)
            ' Never shows more decimals than 3 minus the tick interval's order of magnitude.
            ' The result is capped at 14.
            neededPrecision = Math.Min(3 - significantDigits, neededPrecision)
            neededPrecision = Math.Max(neededPrecision, 0)
            neededPrecision = Math.Min(neededPrecision, 14)

            ' A "P" format multiplies by 100, so two fewer decimals are needed. A step of 0.05
            ' shows as 5% with no decimals.
            If m_NumberFormatCategory = NumberFormatCategory.Percentage Then
                neededPrecision -= 2
            End If
        End If

        ' The percentage subtraction can go below zero.
        If neededPrecision < 0 Then neededPrecision = 0

        ' Currency values never show a single decimal place.
        If m_NumberFormatCategory = NumberFormatCategory.Currency And neededPrecision = 1 Then neededPrecision = 2
        If useExponents Then
            Return "E" & neededPrecision.ToString
        Else
            Select Case m_NumberFormatCategory
                Case NumberFormatCategory.Percentage
                    Return "P" & neededPrecision.ToString
                Case NumberFormatCategory.Currency
                    If ScaleFactor = 0 Then
                        Return "C" & neededPrecision.ToString
                    Else
                        Return "N" & neededPrecision.ToString
                    End If
                Case NumberFormatCategory.Number
                    Return "N" & neededPrecision.ToString
                Case Else
                    Return "N" & neededPrecision.ToString
            End Select
        End If
    End Function
    Private Function DetermineGenericValueFormatString_LinearScaling(ByVal p_TickLabelFormatString As String) As String
        Dim decimalPlaces As Integer

        ' Linear tickmarks are represented in one of two ways - with exponential notation, or as multiples
        ' of the smallest tickmark -- by scaling the format string used for the labels, we come up with
        ' reasonable values to use on ScatterGraph hover-text (i.e. we show more decimal places when hovering
        ' over a point).
        If p_TickLabelFormatString.StartsWith("E") Then
            decimalPlaces = CInt(p_TickLabelFormatString.Substring(1)) + 2
            If decimalPlaces > 8 Then decimalPlaces = 8
            Return "E" & decimalPlaces.ToString

        Else
            Select Case m_NumberFormatCategory
                Case NumberFormatCategory.Currency
                    ' Generic values get two more decimals than the tick interval's order of
                    ' magnitude. This gives hover text finer detail than the ticks.
                    decimalPlaces = -DoubleUtil.OrderOfMagnitude(ApplyScaleFactor(TickInterval) / 100)
                    If decimalPlaces < 0 Then decimalPlaces = 0
                    ' Currency values never show a single decimal place.
                    If decimalPlaces = 1 Then decimalPlaces = 2
                    If ScaleFactor = 0 Then
                        Return "C" & decimalPlaces.ToString
                    Else
                        Return "N" & decimalPlaces.ToString
                    End If
                Case NumberFormatCategory.Percentage
                    decimalPlaces = -DoubleUtil.OrderOfMagnitude(ApplyScaleFactor(TickInterval) / 100) - 2
                    If decimalPlaces < 0 Then decimalPlaces = 0
                    Return "P" & decimalPlaces.ToString
                Case NumberFormatCategory.Number
                    decimalPlaces = -DoubleUtil.OrderOfMagnitude(ApplyScaleFactor(TickInterval) / 100)
                    If decimalPlaces < 0 Then decimalPlaces = 0
                    Return "N" & decimalPlaces.ToString
                Case Else
                    ' Categories other than currency, percentage and numeric fall back to four
                    ' decimals.
                    Return "N4"
            End Select
        End If
    End Function
#End Region

#Region "Number formatting properties"
    Public ReadOnly Property NumberFormatCategory() As NumberFormatCategory
        Get
            Return m_NumberFormatCategory
        End Get
    End Property

    Public ReadOnly Property TickLabelFormatString() As String
        Get
            Return m_TickLabelFormatString
        End Get
    End Property
#End Region

#Region "Excel number formatting methods"
    Public Overrides ReadOnly Property TickLabelExcelNumberFormatString(Optional ByVal p_LocalFormatRequired As Boolean = False) As String
        Get
            Select Case AxisPosition
                Case AxisPosition.XAxis
                    Return Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).ConvertNumberFormatToExcelFormat(m_TickLabelFormatString, p_LocalFormatRequired)
                Case AxisPosition.YAxis
                    Return Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).ConvertNumberFormatToExcelFormat(m_TickLabelFormatString, p_LocalFormatRequired)
                Case AxisPosition.SecondaryYAxis
                    ' The secondary Y axis shares the Y axis number formatter.
                    Return Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).ConvertNumberFormatToExcelFormat(m_TickLabelFormatString, p_LocalFormatRequired)
                Case Else
                    Return ""
            End Select
        End Get
    End Property
#End Region

#Region "Formatting tick labels and values"
    Friend Overrides Function FormatValue(ByVal v As Double, ByVal formatStyle As AxisValueFormat, ByVal p_RemoveCurrencySymbol As Boolean) As String
        Dim retVal As String
        ' NaN and infinities return here, before scaling or formatting.
        If Double.IsNaN(v) Then Return "N/A"
        If Double.IsPositiveInfinity(v) Then Return "+∞"
        If Double.IsNegativeInfinity(v) Then Return "−∞"

        ' The scale factor is applied first, so dynamic precision follows the magnitude that
        ' is actually displayed.
        v = ApplyScaleFactor(v)
        Dim unscaledText As String
        Dim fmtStr As String
        Select Case formatStyle
            Case AxisValueFormat.TickLabel, AxisValueFormat.TickLabelWithSuffix
                fmtStr = m_TickLabelFormatString
            Case AxisValueFormat.GenericValue
                fmtStr = m_GeneralValueFormatString
            Case Else
                Throw New ArgumentOutOfRangeException("FormatStyle")
        End Select
        If p_RemoveCurrencySymbol Then fmtStr = StringUtilities.SafeReplace(fmtStr, "C", "N")
        fmtStr = ResolveDynamicFormatString(fmtStr, v)
        If DateScalingUsed Then
            unscaledText = Date.FromOADate(v).ToString(fmtStr)
        Else
            Select Case AxisPosition
                Case AxisPosition.XAxis
                    unscaledText = Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValueWithAlternateFormat(v, fmtStr)
                Case AxisPosition.YAxis
                    unscaledText = Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).FormatValueWithAlternateFormat(v, fmtStr)
                Case AxisPosition.SecondaryYAxis
                    unscaledText = Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).FormatValueWithAlternateFormat(v, fmtStr)
                Case Else
                    Throw New ArgumentOutOfRangeException(AxisPosition.ToString())
            End Select

            If formatStyle = AxisValueFormat.TickLabelWithSuffix Then
                Dim suffixText As String
                Select Case ScaleFactor
                    Case ScaleFactor.None : suffixText = ""
                    Case ScaleFactor.Thousands : suffixText = Graph.GetString("ScaleFactor_ThumbnailSuffix_Thousands")
                    Case ScaleFactor.Thousandths : suffixText = Graph.GetString("ScaleFactor_ThumbnailSuffix_Thousandths")
                    Case ScaleFactor.Millions : suffixText = Graph.GetString("ScaleFactor_ThumbnailSuffix_Millions")
                    Case ScaleFactor.Millionths : suffixText = Graph.GetString("ScaleFactor_ThumbnailSuffix_Millionths")
                    Case ScaleFactor.Billions : suffixText = Graph.GetString("ScaleFactor_ThumbnailSuffix_Billions")
                    Case ScaleFactor.Billionths : suffixText = Graph.GetString("ScaleFactor_ThumbnailSuffix_Billionths")
                    ' Any scale factor without a named suffix is shown as a power of ten, for
                    ' example "x10^5".
                    Case Else : suffixText = "x10^" & CInt(CShort(ScaleFactor))
                End Select
                unscaledText &= suffixText
            End If
        End If
        retVal = unscaledText
        Return retVal
    End Function
    ''' <summary>
    ''' Turns a dynamic format ending in "-" or "+" into a fixed one for this value. Precision
    ''' is minus the floor of log10 of |value|. "+" adds two digits and a "P" format takes two
    ''' away. The result is kept in 0 to 14. Only the first letter is kept, so "N-" with 0.05
    ''' gives log10 -1.30, floor -2, "N2"; "N+" gives "N4"; "P-" gives "P0" (5%). Values of 10
    ''' or more clamp to 0.
    ''' </summary>
    Private Function ResolveDynamicFormatString(ByVal p_FormatString As String, ByVal p_Value As Double) As String
        If String.IsNullOrEmpty(p_FormatString) Then Return ""
        Dim optionalTruncationSetting As Boolean
        If p_FormatString.EndsWith("-") Then
            optionalTruncationSetting = False
        ElseIf p_FormatString.EndsWith("+") Then
            optionalTruncationSetting = True
        Else
            Return p_FormatString
        End If
        ' For a value of zero the log is negative infinity and CInt of it raises an error. The
        ' error is absorbed here, so zero falls back to precision 0.
        On Error Resume Next
        Dim precision As Integer = -CInt(Math.Floor(Math.Log(Math.Abs(p_Value), 10)))
        If Err.Number <> 0 Then precision = 0
        On Error GoTo 0
        If p_FormatString.StartsWith("P") Then precision -= 2
        If optionalTruncationSetting Then precision += 2
        If precision < 0 Then precision = 0
        If precision > 14 Then precision = 14

        Return Left(p_FormatString, 1) & CStr(precision)
    End Function
#End Region

#Region "Interaction setup"
    ''' <summary>
    ''' A NaN data position and a layout position of -1 mean that no drag is in progress.
    ''' ReleaseResizer relies on the NaN.
    ''' </summary>
    Private Sub InitializeLayoutRegions()
        minResizer = New LayoutRegion
        maxResizer = New LayoutRegion
        m_ResizingMode = ResizingMode.NotResizing
        m_ResizingDataPosition = Double.NaN
        m_ResizingLayoutPosition = -1
    End Sub
    Protected Overrides Sub SetupInteraction()
        MyBase.SetupInteraction()
        ' The secondary Y axis never gets drag handles.
        If (AxisPosition <> AxisPosition.SecondaryYAxis) AndAlso ManualScalingAllowed Then
            Dim pa As Rectangle = Graph.PlotArea.LayoutRectangle
            Dim cursor As ControlCursor
            Select Case AxisPosition
                Case AxisPosition.XAxis : cursor = ControlCursor.SizeWE
                Case AxisPosition.YAxis : cursor = ControlCursor.SizeNS
                Case Else : Throw New ArgumentOutOfRangeException(AxisPosition.ToString)
            End Select

            If DraggableMinimum Then
                Select Case AxisPosition
                    ' Each handle is 2*2+1 = 5 units thick, centred on the plot edge. On the Y
                    ' axis the minimum sits at the bottom and the maximum at the top.
                    Case Galvator.DT.Graphing.AxisPosition.XAxis : minResizer.Bounds = New Rectangle(pa.Left - RESIZER_INTERACTIVITY_SIZE, pa.Top, RESIZER_INTERACTIVITY_SIZE * 2 + 1, pa.Height)
                    Case Galvator.DT.Graphing.AxisPosition.YAxis : minResizer.Bounds = New Rectangle(pa.Left, pa.Bottom - RESIZER_INTERACTIVITY_SIZE, pa.Width, RESIZER_INTERACTIVITY_SIZE * 2 + 1)
                    Case Else : Throw New ArgumentOutOfRangeException(AxisPosition.ToString)
                End Select

                minResizer.RegisterForInteractivity(Graph, cursor)
            End If

            If DraggableMaximum Then
                Select Case AxisPosition
                    Case Galvator.DT.Graphing.AxisPosition.XAxis : maxResizer.Bounds = New Rectangle(pa.Right - RESIZER_INTERACTIVITY_SIZE, pa.Top, RESIZER_INTERACTIVITY_SIZE * 2 + 1, pa.Height)
                    Case Galvator.DT.Graphing.AxisPosition.YAxis : maxResizer.Bounds = New Rectangle(pa.Left, pa.Top - RESIZER_INTERACTIVITY_SIZE, pa.Width, RESIZER_INTERACTIVITY_SIZE * 2 + 1)
                    Case Else : Throw New ArgumentOutOfRangeException(AxisPosition.ToString)
                End Select

                maxResizer.RegisterForInteractivity(Graph, cursor)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Subclasses can turn off either drag handle.
    ''' </summary>
    Protected Overridable ReadOnly Property DraggableMinimum() As Boolean
        Get
            Return True
        End Get
    End Property
    Protected Overridable ReadOnly Property DraggableMaximum() As Boolean
        Get
            Return True
        End Get
    End Property
#End Region

#Region "Drawing interaction feedback"
    Friend Overrides Sub DrawInteractivity(ByVal g As Graphics)
        MyBase.DrawInteractivity(g)
        If m_ResizingMode = ResizingMode.NotResizing Then
            Return
        End If

        Dim plotArea As Rectangle = Graph.PlotArea.LayoutRectangle
        Dim r As Rectangle = Graph.LayoutRect
        Dim labelFont As Font = Graph.GetScaledFont(8.25, g, 0, 0, "")
        Dim sf As StringFormat = StockGraphicsObjects.StandardStringFormat

        ' Draw a thin line through the plot area to show the resizing
        Dim minmaxBar As Rectangle
        Select Case AxisPosition
            ' A 3-unit bar centred on the drag position.
            Case Galvator.DT.Graphing.AxisPosition.XAxis : minmaxBar = New Rectangle(m_ResizingLayoutPosition - 1, plotArea.Top, 3, plotArea.Height)
            Case Galvator.DT.Graphing.AxisPosition.YAxis : minmaxBar = New Rectangle(plotArea.Left, m_ResizingLayoutPosition - 1, plotArea.Width, 3)
            Case Else : Throw New ArgumentOutOfRangeException(AxisPosition.ToString)
        End Select
        g.FillRectangle(Graph.ForegroundSemitransparentBrush, minmaxBar)

        ' Calculate the label to put with the resizing.
        Dim label As String
        ' Log axes label the drag value with the tick-label format; other axes use the generic
        ' value format.
        If LogScale Then
            label = FormatValue(m_ResizingDataPosition, AxisValueFormat.TickLabel, False)
        Else
            label = FormatValue(m_ResizingDataPosition, AxisValueFormat.GenericValue, False)
        End If
        Dim labelbs As Size = g.MeasureString(label, labelFont, New PointF(0, 0), sf).ToSize

        ' Choose the layout rectangle of the label
        Dim labelRect As Rectangle
        Select Case AxisPosition
            Case Galvator.DT.Graphing.AxisPosition.XAxis
                ' Shifts the label back inside the graph's layout rectangle if it would run
                ' past an edge.
                labelRect = New Rectangle(m_ResizingLayoutPosition - CInt(labelbs.Width / 2), plotArea.Bottom - 4 - labelbs.Height, labelbs.Width, labelbs.Height)
                If labelRect.Right > r.Right Then labelRect.X -= labelRect.Right - r.Right
                If labelRect.Left < r.Left Then labelRect.X += r.Left - labelRect.Left
            Case Galvator.DT.Graphing.AxisPosition.YAxis
                labelRect = New Rectangle(plotArea.Left + 4, m_ResizingLayoutPosition - CInt(labelbs.Height / 2), labelbs.Width, labelbs.Height)
                If labelRect.Bottom > r.Bottom Then labelRect.Y -= labelRect.Bottom - r.Bottom
                If labelRect.Top < r.Top Then labelRect.Y += r.Top - labelRect.Top
            Case Else
                Throw New ArgumentOutOfRangeException(AxisPosition.ToString)
        End Select

        ' Draw the label
        g.FillRectangle(Graph.BackgroundBrush, labelRect)
        g.DrawRectangle(Graph.ForegroundPen, labelRect)
        DrawingSupport.DrawTextInRectangle(g, label, labelFont, Graph.ForegroundBrush, labelRect, sf, False)

    End Sub
    Private Sub Resizer_MouseEvent(ByVal sender As Object, ByVal ea As MouseActionEventArgs) Handles minResizer.MouseAction, maxResizer.MouseAction
        Dim resizer As LayoutRegion = CType(sender, LayoutRegion)
        Select Case ea.WhichEvent
            Case MouseEventType.Down
                If ea.Button = Windows.Forms.MouseButtons.Left Then ActivateResizer(resizer)
            ' Capture loss ends the drag like a button release, so the resizing state cannot
            ' stay active.
            Case MouseEventType.Up, MouseEventType.CaptureLoss
                ReleaseResizer(resizer)
            Case MouseEventType.Move
                If m_ResizingMode = ResizingMode.NotResizing Then
                    Return
                End If
                ' Moves without the left button held are ignored even while resizing.
                If ea.Button <> Windows.Forms.MouseButtons.Left Then
                    Return
                End If
                Dim newPosition As Integer
                Select Case AxisPosition
                    Case Galvator.DT.Graphing.AxisPosition.XAxis : newPosition = ea.X
                    Case Galvator.DT.Graphing.AxisPosition.YAxis : newPosition = ea.Y
                    Case Else : Throw New ArgumentOutOfRangeException(AxisPosition.ToString)
                End Select

                Dim roundStyle As AxisRoundingStyle
                ' ControlKey modifies the way that minimum/maximum values are rounded.
                ' Under normal circumstances, the axis rounding algorithm will resize the axis
                ' by fairly large increments in order to keep the plot reasonably pretty.
                ' If the user holds down CONTROL, it has the effect of "twiddly mode" in
                ' which the minimum and maximum changes at a much finer level.
                If (Control.ModifierKeys() And Keys.Control) <> 0 Then
                    roundStyle = AxisRoundingStyle.Fine
                Else
                    roundStyle = AxisRoundingStyle.Coarse
                End If
                DragResizer(newPosition, roundStyle)
        End Select
    End Sub
    Friend Sub InteractionReleasedEventHandler(ByVal sender As Object, ByVal ea As InteractionBeingReleasedEventArgs) Handles minResizer.InteractionBeingReleased, maxResizer.InteractionBeingReleased
        ReleaseResizer(CType(sender, LayoutRegion))
    End Sub

    Private m_ResizingMode As ResizingMode
    Private m_ResizingDataPosition As Double
    Private m_ResizingLayoutPosition As Integer

    Private Enum ResizingMode
        NotResizing
        ResizingMinimum
        ResizingMaximum
    End Enum
    Private WithEvents minResizer As LayoutRegion
    Private WithEvents maxResizer As LayoutRegion

    ''' <summary>
    ''' Starts the drag at the current minimum or maximum. A release without movement then
    ''' matches the existing value and changes nothing.
    ''' </summary>
    Private Sub ActivateResizer(ByVal whichResizer As LayoutRegion)
        If whichResizer Is minResizer Then
            m_ResizingMode = ResizingMode.ResizingMinimum
            m_ResizingDataPosition = Me.Minimum
        Else
            m_ResizingMode = ResizingMode.ResizingMaximum
            m_ResizingDataPosition = Me.Maximum
        End If
        m_ResizingLayoutPosition = Transform_DataToLayout(m_ResizingDataPosition)
        whichResizer.CaptureInteraction(Graph)

        Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
    End Sub
    Private Sub ReleaseResizer(ByVal whichResizer As LayoutRegion)
        whichResizer.ReleaseInteraction(Graph)
        'In certain situations (like when the user double-clicks on the resizer), a no-size drag can occur, in which the mouse is actually
        'pressed down on the appropriate area and released in the same spot.  In that case, we neither want to "resize" the axis, nor have the
        'application redraw/recalculate itself.  We avoid this by checking to see if the mouse moved off of the re-sizer.
        If Not Double.IsNaN(m_ResizingDataPosition) Then
            If whichResizer Is minResizer Then
                If m_ResizingDataPosition <> Me.Minimum Then
                    Me.Minimum = m_ResizingDataPosition
                End If
            ElseIf m_ResizingDataPosition <> Me.Maximum Then
                Me.Maximum = m_ResizingDataPosition
            End If
        End If
        ' Resets the drag state only after the dragged value has been applied.
        m_ResizingMode = ResizingMode.NotResizing
        m_ResizingDataPosition = Double.NaN
        m_ResizingLayoutPosition = -1

        ' The new range needs a full recalculation; during the drag only a redraw is
        ' requested.
        Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub
    ''' <summary>
    ''' Any exception from converting or rounding the position leaves the previous drag position
    ''' in place.
    ''' </summary>
    Private Sub DragResizer(ByVal newPosition As Integer, ByVal roundingStyle As AxisRoundingStyle)
        Dim newMinMaxData As Double
        Try
            newMinMaxData = Transform_LayoutToData(newPosition)
            newMinMaxData = RoundValue(newMinMaxData, roundingStyle, 0)
        Catch ex As Exception
            Return
        End Try

        Select Case m_ResizingMode
            Case ResizingMode.NotResizing
                Return
            Case ResizingMode.ResizingMinimum
                ' Keeps the dragged minimum at or below RoundValue(Maximum, style, -1), and
                ' the dragged maximum at or above RoundValue(Minimum, style, 1). That way the
                ' two ends cannot cross.
                newMinMaxData = Math.Min(newMinMaxData, RoundValue(Me.Maximum, roundingStyle, -1))
            Case ResizingMode.ResizingMaximum
                newMinMaxData = Math.Max(newMinMaxData, RoundValue(Me.Minimum, roundingStyle, 1))
            Case Else
                Throw New ArgumentOutOfRangeException(m_ResizingMode.ToString)
        End Select

        m_ResizingDataPosition = newMinMaxData
        m_ResizingLayoutPosition = Transform_DataToLayout(newMinMaxData)

        Dim bounds As Rectangle = Graph.LayoutRect
        Dim minLayout As Integer
        Dim maxLayout As Integer
        Select Case AxisPosition
            Case Galvator.DT.Graphing.AxisPosition.XAxis
                minLayout = bounds.Left + 4
                maxLayout = bounds.Right - 4
            Case Galvator.DT.Graphing.AxisPosition.YAxis
                minLayout = bounds.Top + 4
                maxLayout = bounds.Bottom - 4
            Case Else
                Throw New ArgumentOutOfRangeException(AxisPosition.ToString())
        End Select
        ' Only the drawn position is kept 4 units inside the graph; the data position stays
        ' unclamped.
        If m_ResizingLayoutPosition < minLayout Then m_ResizingLayoutPosition = minLayout
        If m_ResizingLayoutPosition > maxLayout Then m_ResizingLayoutPosition = maxLayout

        Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
    End Sub
#End Region

#Region "Options Dialog"
    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As OptionsDialog)
        Dim tabName As String
        Select Case AxisPosition
            Case AxisPosition.XAxis : tabName = Graph.GetString("OptionsDialog_TabName_XAxis")
            Case AxisPosition.YAxis : tabName = Graph.GetString("OptionsDialog_TabName_YAxis")
            Case Else : Throw New ArgumentOutOfRangeException(AxisPosition.ToString)
        End Select
        ' Only X and Y axes get an options tab; any other position throws.
        theDialog.AddDialogTab(tabName, New NumericAxisOptionsControl(Me))
    End Sub
#End Region

End Class
