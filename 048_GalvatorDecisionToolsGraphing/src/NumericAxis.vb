Option Explicit On
Option Infer Off
Option Strict On
Imports Galvator.DecisionTools.Graphing.Layout
Imports System.Windows.Forms
Imports Galvator.DecisionTools.Core

''' <summary>
''' This is a numeric axis with automatic range, tick and scale-factor choice, number and date
''' label formats, and draggable ends. AutoDual exposes it to COM through a dual interface.
''' </summary>
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class NumericAxis
    Inherits GraphAxis

#Region " Methods: Class to the End "

#Region " Constructor "

    ''' <summary>
    ''' The axis is built with label truncation off. The resizer regions are created after the
    ''' base constructor returns.
    ''' </summary>
    Friend Sub New(ByVal p_Graph As Graph, _
                 ByVal p_AxisType As AxisType, _
                 ByVal p_AxisPosition As AxisPosition, _
                 ByVal p_NamedScaleFactorsAllowed As Boolean, _
                 ByVal p_LogScalingAllowed As Boolean, _
                 ByVal gr As GraphReader)
        MyBase.New(p_Graph, _
                   p_AxisType, _
                   p_AxisPosition, _
                   NumericAxis.MIN_NUM_TICKS, _
                   NumericAxis.MAX_NUM_TICKS, _
                   p_NamedScaleFactorsAllowed:=p_NamedScaleFactorsAllowed, _
                   p_LabelTruncationAllowed:=False, _
                   p_LogScalingAllowed:=p_LogScalingAllowed, _
                   gr:=gr)
        InitializeLayoutRegions()
    End Sub 'New

#End Region 'Constructor

#Region "Scaling and Tick Calculation"

    ''' <summary>
    ''' The cached format strings are cleared here and stay empty until CalculateTickLabels runs
    ''' again.
    ''' </summary>
    Friend Overrides Sub ResetCalculationState()
        MyBase.ResetCalculationState()
        m_TickLabelFormatString = ""
        m_GeneralValueFormatString = ""
    End Sub 'ResetCalculationState

    ''' <summary>
    ''' The range, tick count and scale factor are recomputed only when the axis is automatic; a
    ''' fully manual axis leaves the ByRef values untouched.
    ''' </summary>
    Friend Overrides Sub CalculateScaling(ByVal p_AxisRequest As AxisRequest, _
                                          ByRef p_Minimum As Double, _
                                          ByRef p_Maximum As Double, _
                                          ByRef p_NumTicks As Integer, _
                                          ByRef p_ScaleFactor As ScaleFactor)
        'Construct a default AxisRequest if we didn't get one
        If (p_AxisRequest Is Nothing) Then
            If (LogScale) Then
                ' A log axis cannot start at 0, so the default request starts at 0.1. Linear
                ' axes default to 0 to 1.
                p_AxisRequest = New AxisRequest(0.1, 1, False, False)
            Else
                p_AxisRequest = New AxisRequest(0.0, 1, False, False)
            End If
        End If

        If (ScalingIsAutomatic) Then
            If (DateScalingUsed) Then
                'Nice-ify the min and max
                With p_AxisRequest
                    NiceTickSpacing_DateFormat(.Minimum, .ResolvedMaximum, .MinimumGap, .MaximumGap, _
                                               p_Minimum, p_Maximum, p_NumTicks)
                End With
            Else
                If LogScale Then
                    ' With MinimumGap set, one percent of the minimum is subtracted before
                    ' rounding down, so a minimum of 100 becomes 99 and the axis starts below
                    ' the data.
                    p_Minimum = DoubleUtil.RoundDownToNearestPowerOfTen(p_AxisRequest.Minimum - CDbl(IIf(p_AxisRequest.MinimumGap, p_AxisRequest.Minimum / 100.0, 0)))
                    p_Maximum = DoubleUtil.RoundUpToNearestPowerOfTen(p_AxisRequest.ResolvedMaximum + CDbl(IIf(p_AxisRequest.MaximumGap, p_AxisRequest.ResolvedMaximum / 100.0, 0)))
                    ' Equal ends would leave a zero-width log range, so the minimum is moved
                    ' one decade down; for example, 100 and 100 become 10 and 100.
                    If p_Maximum = p_Minimum Then p_Minimum = p_Maximum / 10.0
                    ' Log axes get a tick count of 0 here; this method never picks log ticks
                    ' itself.
                    p_NumTicks = 0
                Else
                    'Nice-ify the min and max
                    With p_AxisRequest
                        NiceTickSpacing(.Minimum, .ResolvedMaximum, .MinimumGap, .MaximumGap, _
                                        p_Minimum, p_Maximum, p_NumTicks)
                    End With
                End If
            End If
            ' The scale factor is only recomputed when the whole range is automatic. In the
            ' tick-count-only branch, p_ScaleFactor is left as the caller passed it.
            p_ScaleFactor = CalculateScaling_ResolveAutomaticScaleFactor(p_Minimum, p_Maximum)
        ElseIf NumTicksIsAutomatic Then
            If DateScalingUsed Then
                ' When only the tick count is automatic, the axis's current Minimum and
                ' Maximum are used, not the request.
                p_NumTicks = NiceTickCount_DateFormat(Minimum, Maximum)
            Else
                If LogScale Then
                    p_NumTicks = 0
                Else
                    p_NumTicks = NiceTickCount(Minimum, Maximum)
                End If
            End If
        End If
    End Sub 'CalculateScaling

    Private Function CalculateScaling_ResolveAutomaticScaleFactor(ByVal p_AxisMinimum As Double, _
                                                                  ByVal p_AxisMaximum As Double) As ScaleFactor
        Dim l_CanUseNamedScaleFactors As Boolean = Me.NamedScaleFactorsAllowed

        'Flag the ability to calc a scale factor given relevant criteria
        If (Me.DateScalingUsed) Then
            l_CanUseNamedScaleFactors = False
        Else
            Select Case Me.AxisPosition
                Case AxisPosition.XAxis
                    ' Named factors are never used on percent-formatted axes or on the
                    ' secondary Y axis.
                    If Me.Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category = NumberFormatCategory.Percent Then
                        l_CanUseNamedScaleFactors = False
                    End If
                Case AxisPosition.YAxis
                    If Me.Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).Category = NumberFormatCategory.Percent Then
                        l_CanUseNamedScaleFactors = False
                    End If
                Case AxisPosition.SecondaryYAxis
                    l_CanUseNamedScaleFactors = False
            End Select
        End If

        ' Date axes never get a scale factor, whatever the earlier flags say.
        If Me.DateScalingUsed Then
            Return ScaleFactor.None
        ElseIf Me.LogScale Then
            Return CalculateScaling_ResolveAutomaticScaleFactor_LogScale(p_AxisMinimum, p_AxisMaximum, l_CanUseNamedScaleFactors)
        Else
            Return CalculateScaling_ResolveAutomaticScaleFactor_LinearScale(p_AxisMinimum, p_AxisMaximum, l_CanUseNamedScaleFactors)
        End If
    End Function 'CalculateScaling_ResolveAutomaticScaleFactor

    ''' <summary>
    ''' The log-scale factor is taken from the minimum's power of ten, and only when the whole
    ''' axis lies on one side of 1.
    ''' </summary>
    Private Function CalculateScaling_ResolveAutomaticScaleFactor_LogScale(ByVal p_AxisMinimum As Double, _
                                                                           ByVal p_AxisMaximum As Double, _
                                                                           ByVal p_CanUseNamedScaleFactors As Boolean) As ScaleFactor

        Dim l_ExponentToBeRepresented As Integer

        'It can never be truly optimal to use a scale factor unless either
        'the min > 1, or the max < 1. Otherwise we are putting fractions
        'on the axis, which is a bad thing.
        If (p_AxisMinimum >= 1) Then
            ' On a log axis the exponent comes from the minimum rounded down to a power of
            ' ten. A minimum of 3.2E7 gives 1E7 and exponent 7, which becomes Millions when
            ' named factors are allowed.
            l_ExponentToBeRepresented = CInt(Math.Log(DoubleUtil.RoundDownToNearestPowerOfTen(p_AxisMinimum), 10))

        ElseIf (p_AxisMaximum <= 1) Then
            l_ExponentToBeRepresented = CInt(Math.Log(DoubleUtil.RoundDownToNearestPowerOfTen(p_AxisMinimum), 10))

        Else
            Return ScaleFactor.None
        End If

        'Constrain the magnitude of the exponent: This can go only so far as to the edges of a double
        '(yes, this is pretty ridiculous) -- but for convenience's sake we'll use factors slightly 
        'smaller than that.
        If (l_ExponentToBeRepresented < -100) Then
            l_ExponentToBeRepresented = -100
        End If
        If (l_ExponentToBeRepresented > 100) Then
            l_ExponentToBeRepresented = 100
        End If

        'If it happens to end up being pretty small, don't bother using a scale factor
        If (Math.Abs(l_ExponentToBeRepresented) < 6) Then
            Return ScaleFactor.None
        End If

        'If using a scale factor would put our axis endpoint above the max allowed format, don't use a scale factor.
        If p_AxisMaximum / 10 ^ l_ExponentToBeRepresented > NumericAxis.MAX_EXPONENTIAL_THRESHOLD_LOGSCALE Then
            Return ScaleFactor.None
        End If

        'If using a scale factor would put our axis endpoint below the min allowed format, don't use a scale factor.
        If p_AxisMinimum / 10 ^ l_ExponentToBeRepresented < NumericAxis.MIN_EXPONENTIAL_THRESHOLD_LOGSCALE Then
            Return ScaleFactor.None
        End If

        'Now we have to decide whether or not the factor can be styled with a named scale factor.
        If p_CanUseNamedScaleFactors Then
            If l_ExponentToBeRepresented >= 6 And l_ExponentToBeRepresented < 9 Then
                Return ScaleFactor.Millions
            ElseIf l_ExponentToBeRepresented >= 9 And l_ExponentToBeRepresented < 12 Then
                Return ScaleFactor.Billions
            ElseIf l_ExponentToBeRepresented <= -6 And l_ExponentToBeRepresented > -9 Then
                Return ScaleFactor.Millionths
            ElseIf l_ExponentToBeRepresented <= -9 And l_ExponentToBeRepresented > -12 Then
                Return ScaleFactor.Billionths
            End If
        End If

        ' A numeric factor is stored as its power of ten, for example 7 for 1E7.
        Return CType(l_ExponentToBeRepresented, ScaleFactor)
    End Function 'CalculateScaling_ResolveAutomaticScaleFactor_LogScale

    ''' <summary>
    ''' The linear factor is taken from the larger absolute end of the range.
    ''' </summary>
    Private Function CalculateScaling_ResolveAutomaticScaleFactor_LinearScale(ByVal p_AxisMinimum As Double, _
                                                                              ByVal p_AxisMaximum As Double, _
                                                                              ByVal p_CanUseNamedScaleFactors As Boolean) As ScaleFactor
        Dim l_RangeMagnitude As Double = Math.Max(Math.Abs(p_AxisMaximum), Math.Abs(p_AxisMinimum))
        Dim l_ExponentToBeRepresented As Integer
        Dim l_CalculatedExponent As Double = Math.Log(l_RangeMagnitude, 10)
        If (l_CalculatedExponent > 0) Then
            ' The 0.001 nudge stops a Log10 that lands just below an integer (5.9999999 for
            ' 1E6) from flooring one power too low. Negative exponents use a plain floor, so a
            ' magnitude of 0.05 (Log10 -1.3) gives -2.
            l_ExponentToBeRepresented = CInt(Math.Floor(0.001 + l_CalculatedExponent))
        Else
            l_ExponentToBeRepresented = CInt(Math.Floor(l_CalculatedExponent))
        End If

        'Constrain the magnitude of the exponent: This can go only so far as to the edges of a double
        '(yes, this is pretty ridiculous) -- but for convenience's sake we'll use factors slightly 
        'smaller than that.
        If (l_ExponentToBeRepresented < -100) Then
            l_ExponentToBeRepresented = -100
        End If
        If (l_ExponentToBeRepresented > 100) Then
            l_ExponentToBeRepresented = 100
        End If

        'If it happens to end up being pretty small, don't bother using a scale factor
        If (Math.Abs(l_ExponentToBeRepresented) <= 3) Then
            l_ExponentToBeRepresented = 0
        End If

        ' With named factors allowed, exponents 4 and 5 fall into the "None" case, and -4 to
        ' -6 round to Millionths. Exponents outside -9 to 11 fall through to a numeric factor.
        If p_CanUseNamedScaleFactors Then
            'Generally, we do not want our scale factor to indicate 3-digit magnitudes or lower.
            Select Case l_ExponentToBeRepresented
                Case -9 To -7
                    Return ScaleFactor.Billionths
                Case -6 To -4
                    Return ScaleFactor.Millionths
                Case -3 To 5
                    Return ScaleFactor.None
                Case 6 To 8
                    Return ScaleFactor.Millions
                Case 9 To 11
                    Return ScaleFactor.Billions
            End Select
        End If

        ' The ScaleFactor value is the power of ten itself. CalculateScalingLabel and
        ' FormatValue read it back with CShort to print "x10^n".
        Return CType(l_ExponentToBeRepresented, ScaleFactor)
    End Function 'CalculateScaling_ResolveAutomaticScaleFactor_LinearScale

    Friend Overrides Function CalculateTickLabels(ByVal p_TickValues() As Double) As String()
        ' One label is made per tick, so p_TickValues must hold at least NumTicks values.
        Dim l_TickLabels() As String = New String(NumTicks - 1) {}

        'We generate a format string here then use it on all of the ticks.
        'This (of course) guarantees a consistent format. 
        CalculateNumberFormats(p_TickValues)

        Dim l_ThisTick As Integer
        For l_ThisTick = 0 To NumTicks - 1
            l_TickLabels(l_ThisTick) = FormatValue(p_TickValues(l_ThisTick), AxisValueFormat.TickLabel, False)
        Next l_ThisTick

        Return l_TickLabels
    End Function 'CalculateTickLabels

#End Region

#Region "Label Calculation"

    Friend Overrides Function CalculateScalingLabel() As String

        Dim l_ScalingLabel As String = ""
        Dim l_IsStandardized As Boolean

        ' Only scatter graphs can standardize values; all other graphs never get the
        ' standardized label.
        If TypeOf Me.Graph Is ScatterGraph Then
            Select Case Me.AxisPosition
                Case AxisPosition.XAxis
                    l_IsStandardized = DirectCast(Me.Graph, ScatterGraph).StandardizeXValues

                Case AxisPosition.YAxis
                    l_IsStandardized = DirectCast(Me.Graph, ScatterGraph).StandardizeYValues

                Case AxisPosition.SecondaryYAxis
                    l_IsStandardized = False

                Case Else
                    Throw New EnumerationException(Me.AxisPosition)
            End Select
        Else
            l_IsStandardized = False
        End If

        If ScaleFactor = ScaleFactor.None Then
            l_ScalingLabel = ""
        Else
            If ScaleFactorIsNumeric Then
                ' The numeric factor's value is its exponent, which is passed to the resource
                ' text as a string.
                l_ScalingLabel = Graph.GetString("ScaleFactor_LabelText_Numeric", CStr(CShort(ScaleFactor)))
            Else
                ' The resource key is built from the enum member name, for example
                ' "ScaleFactor_LabelText_Millions". Renaming a member breaks the lookup.
                l_ScalingLabel = Graph.GetString("ScaleFactor_LabelText_" & ScaleFactor.ToString)
            End If
        End If

        If l_IsStandardized Then
            If l_ScalingLabel = "" Then
                l_ScalingLabel = Graph.GetString("Axis_StandardizedValuesLabel_Full")
            Else
                l_ScalingLabel = l_ScalingLabel & " " & Graph.GetString("Axis_StandardizedValuesLabel_Parenthetical")
            End If
        End If

        'It's important, given that we're planning on planting "(x1000)" after 
        'the semicolon in the case where "$" is used as a units symbol, that there
        'really aren't any scale factors already listed or built into it that would
        'confuse the situation.  Hence the line below.
        'For example, we don't want to use "Net Worth ($ Millions) (x100)".  At this 
        'point, we haven't yet resolved the true ScaleFactor is going to be, so we
        'use [Not bool_IsStandardized]. 
        If (Not l_IsStandardized And ScaleFactor <> ScaleFactor.None) Then
            Dim l_UnitName As String = ""
            Dim l_IsTypeOccurring As Boolean

            'Here we insert a space before the opening parens because I don't want to alter 
            'all the code that immediately became used to the old (temporary) way of doing
            'things.  But the upshot is that for example the axis request label will end up
            'contained in the mini-label thumbnail and we don't want the thumbnail for the 
            'trials axis to look like "Net Worth($ Millions)" -- D'OH!
            Select Case Me.AxisPosition
                Case AxisPosition.XAxis
                    l_IsTypeOccurring = (Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category = NumberFormatCategory.Currency)
                    If l_IsTypeOccurring Then
                        l_UnitName = Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).CurrencySymbol
                    End If

                Case AxisPosition.YAxis
                    l_IsTypeOccurring = (Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).Category = NumberFormatCategory.Currency)
                    If l_IsTypeOccurring Then
                        l_UnitName = Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).CurrencySymbol
                    End If

                Case AxisPosition.SecondaryYAxis
                    l_IsTypeOccurring = False

            End Select

            If l_IsTypeOccurring Then
                If l_ScalingLabel = "" Then
                    l_ScalingLabel = Graph.GetString("Axis_CurrencyValuesLabel", l_UnitName)
                Else
                    l_ScalingLabel = l_ScalingLabel & " (" & l_UnitName & ")"
                End If
            End If
        End If

        Return l_ScalingLabel
    End Function 'CalculateScalingLabel

#End Region

#Region "State Variables and Accessors"

    'These are all calculated at once, so if this is true for one, it's true for all
    Private m_NumberFormatCategory As NumberFormatCategory
    Private m_TickLabelFormatString As String
    Private m_GeneralValueFormatString As String

#End Region 'State Variables

#Region "Number Formatting and Axis Max/Min Formatting"

    ''' <summary>
    ''' Both cached format strings are rebuilt together from the axis position, the scale factor
    ''' and the scaling mode.
    ''' </summary>
    Private Sub CalculateNumberFormats(ByVal p_TickValues() As Double)
        'Decide, based on where we are on the graph, what kind of numbers
        'we are dealing with.
        Select Case Me.AxisPosition
            Case AxisPosition.XAxis
                m_NumberFormatCategory = Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).Category
            Case AxisPosition.YAxis
                ' For a distribution graph, the Y axis shows counts as numbers.
                ' Relative-frequency and discrete-probability displays are shown as percent.
                If TypeOf Me.Graph Is DistributionGraph Then
                    m_NumberFormatCategory = NumberFormatCategory.Number
                    Dim l_DistDispFmt As DistributionDisplayFormat = DirectCast(Me.Graph, DistributionGraph).DistributionDisplayFormat_Resolved
                    If (l_DistDispFmt = DistributionDisplayFormat.RelativeFrequency) _
                            Or (l_DistDispFmt = DistributionDisplayFormat.DiscreteProbability) Then
                        m_NumberFormatCategory = NumberFormatCategory.Percent
                    End If
                Else
                    m_NumberFormatCategory = Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).Category
                End If
            Case AxisPosition.SecondaryYAxis
                ' The secondary Y axis is always formatted as percent.
                m_NumberFormatCategory = NumberFormatCategory.Percent
        End Select

        'If we are applying a scale factor, we are guaranteed not to be an percent
        'format.
        If (m_NumberFormatCategory = NumberFormatCategory.Percent And Me.ScaleFactor <> ScaleFactor.None) Then
            m_NumberFormatCategory = NumberFormatCategory.Number
        End If

        ' The log and linear general formats are derived from the tick format, so the tick
        ' format must be computed first.
        If (DateScalingUsed) Then
            m_TickLabelFormatString = DetermineTickLabelFormatString_DateScaling(Me.Minimum, Me.Maximum, Me.NumTicks)
            m_GeneralValueFormatString = DetermineGenericValueFormatString_DateScaling(Me.Minimum, Me.Maximum, Me.NumTicks)
        ElseIf (LogScale) Then
            m_TickLabelFormatString = DetermineTickLabelFormatString_LogScaling(p_TickValues)
            m_GeneralValueFormatString = DetermineGenericValueFormatString_LogScaling(m_TickLabelFormatString)
        Else
            m_TickLabelFormatString = DetermineTickLabelFormatString_LinearScaling(p_TickValues)
            m_GeneralValueFormatString = DetermineGenericValueFormatString_LinearScaling(m_TickLabelFormatString)
        End If

    End Sub 'CalculateNumberFormats

    Private Function DetermineTickLabelFormatString_DateScaling(ByVal min As Double, _
                                                                ByVal max As Double, _
                                                                ByVal p_NumTicks As Integer) As String
        'This should handle not only the tick labels, but also the axis min/max lables
        'and the 3DBars sizing labels.
        Dim l_TickSpacingInDays As Double = (max - min) / (p_NumTicks - 1)

        'Both the min and max get the 'yyyy' treatment if the tick spacing
        'is at least 25 years. 25 Years = (25 * 365.25 days/year) = 9131.25 days
        If l_TickSpacingInDays > 9131.25 Then
            Return "yyyy"
        End If

        ' A year-only label is also used when the spacing is over a year, the minimum falls
        ' within a day of January 1, and the spacing is within 1% of a whole number of years.
        If l_TickSpacingInDays > oneYear _
                And min - DateSerial(DateTime.FromOADate(min).Year, 1, 1).ToOADate < 1 _
                And l_TickSpacingInDays / oneYear - Fix(l_TickSpacingInDays / oneYear) < 0.01 Then
            Return "yyyy"
        End If

        ' Very small spacings that are not aligned on whole minutes get "G", the full date
        ' with long time. If the minimum and the spacing both land on whole minutes, this step
        ' falls through.
        If Not (l_TickSpacingInDays >= 0.020833333333333336 Or (DoubleUtil.IsIntegral(min / oneMinute, False) And DoubleUtil.IsIntegral(l_TickSpacingInDays / oneMinute, False))) Then
            Return "G"
        End If

        ' Spacings under 10 days that are not whole-day aligned get "g", the date with short
        ' time. Whole-day spacings get the short date "d".
        If Not (l_TickSpacingInDays >= 10 Or (DoubleUtil.IsIntegral(min, False) And DoubleUtil.IsIntegral(l_TickSpacingInDays, False))) Then
            Return "g"
        End If

        Return "d"
    End Function 'DetermineTickLabelFormatString_DateScaling

    ''' <summary>
    ''' Unlike the tick-label version, this ignores alignment and uses only the spacing
    ''' thresholds.
    ''' </summary>
    Private Function DetermineGenericValueFormatString_DateScaling(ByVal min As Double, ByVal max As Double, ByVal p_NumTicks As Integer) As String
        Dim l_TickSpacingInDays As Double = (max - min) / (p_NumTicks - 1)
        If l_TickSpacingInDays > 9131.25 Then
            Return "yyyy"
        End If
        If l_TickSpacingInDays < 0.020833333333333336 Then
            Return "G"
        End If

        If l_TickSpacingInDays < 10 Then
            Return "g"

        Else
            Return "d"
        End If
    End Function 'DetermineGenericValueFormatString_DateScaling

    Private Function DetermineTickLabelFormatString_LogScaling(ByVal p_TickValues() As Double) As String
        'This should handle not only the tick labels, but also the axis min/max lables
        'and the 3DBars sizing labels.
        Dim l_Min As Double = ApplyScaleFactor(Minimum)
        Dim l_Max As Double = ApplyScaleFactor(Maximum)
        Dim l_MagnitudeString As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator

        ' On a log axis, exponential notation is used when the scaled minimum is at or below
        ' 1E-6, or the scaled maximum is at or above 1E7.
        Dim l_WillShowExponentially As Boolean = (l_Min <= NumericAxis.MIN_EXPONENTIAL_THRESHOLD_LOGSCALE) Or (l_Max >= NumericAxis.MAX_EXPONENTIAL_THRESHOLD_LOGSCALE)
        If (l_WillShowExponentially) Then
            'We don't allow sig figs to be less than one here, for obvious reasons.
            Dim l_FirstLogVal As Double
            ' This reads the second tick value, so p_TickValues needs at least two entries
            ' whenever exponential notation is chosen.
            l_FirstLogVal = ApplyScaleFactor(p_TickValues(1))

            ' The mantissa is formatted to 14 decimals, and the 14 characters after the
            ' leading digit and the locale's decimal separator are kept. Example: 2.5E8 gives
            ' "2.50000000000000E+08", the slice is "50000000000000", the last nonzero digit is
            ' at index 0, so the result is "E1". A value of exactly 1E8 gives "E0".
            Dim l_FullMantissaString As String = Format(l_FirstLogVal, "#.00000000000000E+00").Substring(1 + Len(l_MagnitudeString), 14)
            Dim l_SigFigs As Integer = l_FullMantissaString.LastIndexOfAny("123456789".ToCharArray) + 1
            Return "E" & l_SigFigs
        Else
            Select Case m_NumberFormatCategory
                Case NumberFormatCategory.Percent
                    ' The trailing "-" or "+" marks a dynamic format.
                    ' ResolveDynamicFormatString replaces it per value with a digit count.
                    Return "P-"
                Case NumberFormatCategory.Currency
                    If Me.ScaleFactor = ScaleFactor.None Then
                        Return "C-"
                    Else
                        ' A currency symbol on scaled numbers would misstate the amount, so a
                        ' scale factor switches currency to plain numbers. The unit is put in
                        ' the scaling label instead.
                        Return "N-"
                    End If
                Case NumberFormatCategory.Number
                    Return "N-"
                Case Else
                    Return "N-"
            End Select
        End If
    End Function 'DetermineTickLabelFormatString_LogScaling

    Private Function DetermineGenericValueFormatString_LogScaling(ByVal p_TickLabelFormatString As String) As String

        'For us here:  
        '   For all lying outside the min < x < max
        '   a. 'Average' in tooltips.  DECISION: We are going to always use the min/max when figuring.
        '       rather than gleaning it from the tooltip data.

        If p_TickLabelFormatString.StartsWith("E") Then
            ' The digits after "E" give the tick format's digit count. That count plus two,
            ' capped at 8, becomes the general format; for example, "E3" becomes "E5".
            Dim l_Digits As Integer = CInt(p_TickLabelFormatString.Substring(1)) + 2
            If l_Digits > 8 Then l_Digits = 8
            Return "E" & l_Digits.ToString

        Else
            Select Case m_NumberFormatCategory
                Case NumberFormatCategory.Percent
                    Return "P+"
                Case NumberFormatCategory.Currency
                    If Me.ScaleFactor = ScaleFactor.None Then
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
    End Function 'DetermineGenericValueFormatString_LogScaling

    Private Function DetermineTickLabelFormatString_LinearScaling(ByVal tickValues() As Double) As String
        'This is for the tick labels (tagFormatStyle = TickLabel means the "bare" style is used)
        'First, determine the number of significant digits the ticks should have.  To do this
        'we want to find the magnitude of the largest tick (largest place on the number line -- to 
        'the left -- not the size of the digits in the tick.  Then we exclude all the digits 
        'smaller than the tick increment.  The remainder are the significant digits.  We don't 
        'show a digit within 3 of the largest digit.  But if the last digit shown (the smallest 
        'significant digit) is, for example, a zero, we stop there.

        Dim l_LargestTickMagnitude As Double
        l_LargestTickMagnitude = Math.Max(Math.Abs(ApplyScaleFactor(Minimum)), Math.Abs(ApplyScaleFactor(Maximum)))
        Dim l_TickInterval As Double = ApplyScaleFactor(TickInterval)
        ' Linear labels switch to exponents once the largest scaled end reaches 1E10.
        Dim l_ExponentialIsUsed As Boolean = (l_LargestTickMagnitude >= 10000000000.0#)

        Dim l_MagnitudeString As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator

        'Since it uses floating point notation, this first item will always be a constant 14 characters:
        'a sign position, the decimal place, all 13 digits, and "E+/-", the exponent sign, and the exponent itself.

        'We DON'T WANT to show too many significant digits when more aren't needed--that would look silly.
        'Think of this as "A ten-thousand dollar slide should not show 10039 as 10039.00012 " 

        Dim l_LastDisplayValue As String
        Dim l_RawTickValue As Double
        Dim l_IndexOfLastNonzeroDigit As Integer

        Dim l_IndexesOfLastNonZeroDigit As Integer = 0

        For l_Tick As Integer = 0 To NumTicks - 1
            l_RawTickValue = ApplyScaleFactor(tickValues(l_Tick))
            ' A tick whose ratio to the interval is below 100 times Double.Epsilon (the
            ' smallest positive Double) is treated as exactly zero before its digits are
            ' counted.
            If Math.Abs(l_RawTickValue / l_TickInterval) < 100 * Double.Epsilon Then l_RawTickValue = 0

            If l_ExponentialIsUsed Then
                l_LastDisplayValue = Format(l_RawTickValue, "#.00000000000000E+00").Substring(1 + Len(l_MagnitudeString), 14)
            Else
                ' Without exponents, the 14 rightmost characters of a 14-decimal format are
                ' the fractional digits. Example: 12.5 gives "50000000000000", which needs 1
                ' decimal. Zero formats as ".00000000000000" and needs none.
                l_LastDisplayValue = l_RawTickValue.ToString("#.00000000000000")
                l_LastDisplayValue = Right(l_LastDisplayValue, 14)
            End If

            ' This is the 1-based position of the last nonzero fractional digit, or 0 when
            ' there is none. The maximum over all ticks sets the decimals shown.
            l_IndexOfLastNonzeroDigit = l_LastDisplayValue.LastIndexOfAny("123456789".ToCharArray) + 1
            l_IndexesOfLastNonZeroDigit = Math.Max(l_IndexesOfLastNonZeroDigit, l_IndexOfLastNonzeroDigit)
        Next l_Tick

        Dim l_Digits As Integer

        If l_ExponentialIsUsed Then
            '8 is the most significant digits, three more than the '5' prior to exponents of 10000000000
            '"#.8888888E+001 or "#.88888888E+001" do not appear in the range under discussion.
            l_Digits = Math.Min(DoubleUtil.OrderOfMagnitude(l_LargestTickMagnitude / l_TickInterval) + 3, l_IndexesOfLastNonZeroDigit)
            l_Digits = Math.Max(l_Digits, 0)
            l_Digits = Math.Min(l_Digits, 8)
        Else
            '14 Is the most significant digits.  "#.88888888888888" 
            '3 is the how many digits to the left of the "8" in "#.888888" are shown for the smallest tick. 

            'increments just shy of or less than 100000000 need 3 digits to its left.

            'If we look at increments from least to most, the greatest increment that's missing 
            '3 digits is 100000000 - 100.  So you always need to subtract three digits (or characters
            'to the left of the decimal) before you know how many decimal places you need.

            l_Digits = Math.Min(3 - DoubleUtil.OrderOfMagnitude(l_TickInterval), l_IndexesOfLastNonZeroDigit)
            l_Digits = Math.Max(l_Digits, 0)
            l_Digits = Math.Min(l_Digits, 14)

            'If this is a percent, Format automatically adds two digits after magnifying the number by 100.
            If m_NumberFormatCategory = NumberFormatCategory.Percent Then l_Digits = l_Digits - 2
        End If

        ' The percent adjustment can go below zero, so the count is clamped again.
        If l_Digits < 0 Then l_Digits = 0

        'This one seems to stick out like a sore thumb.  If the interval has only one digit, add 1 to it.
        If m_NumberFormatCategory = NumberFormatCategory.Currency And l_Digits = 1 Then l_Digits = 2

        If l_ExponentialIsUsed Then
            Return "E" & l_Digits.ToString
        Else
            Select Case m_NumberFormatCategory
                Case NumberFormatCategory.Percent
                    Return "P" & l_Digits.ToString
                Case NumberFormatCategory.Currency
                    If Me.ScaleFactor = ScaleFactor.None Then
                        Return "C" & l_Digits.ToString
                    Else
                        Return "N" & l_Digits.ToString
                    End If
                Case NumberFormatCategory.Number
                    Return "N" & l_Digits.ToString
                Case Else
                    Return "N" & l_Digits.ToString
            End Select
        End If
    End Function 'DetermineTickLabelFormatString_LinearScaling

    Private Function DetermineGenericValueFormatString_LinearScaling(ByVal p_TickLabelFormatString As String) As String
        Dim l_Digits As Integer

        If p_TickLabelFormatString.StartsWith("E") Then
            l_Digits = CInt(p_TickLabelFormatString.Substring(1)) + 2
            If l_Digits > 8 Then l_Digits = 8
            Return "E" & l_Digits.ToString
        End If

        Select Case m_NumberFormatCategory
            Case NumberFormatCategory.Currency
                ' Dividing the interval by 100 asks for precision two orders of magnitude
                ' finer than the tick spacing. General values such as tooltips can therefore
                ' show more decimals than the tick labels.
                l_Digits = -(DoubleUtil.OrderOfMagnitude(ApplyScaleFactor(TickInterval) / 100))
                If l_Digits < 0 Then
                    l_Digits = 0
                End If
                If l_Digits = 1 Then l_Digits = 2
                If Me.ScaleFactor = ScaleFactor.None Then
                    Return "C" & l_Digits.ToString
                Else
                    Return "N" & l_Digits.ToString
                End If

            Case NumberFormatCategory.Percent
                l_Digits = -(DoubleUtil.OrderOfMagnitude(ApplyScaleFactor(TickInterval) / 100)) - 2
                If l_Digits < 0 Then
                    l_Digits = 0
                End If
                Return "P" & l_Digits.ToString

            Case NumberFormatCategory.Number
                l_Digits = -(DoubleUtil.OrderOfMagnitude(ApplyScaleFactor(TickInterval) / 100))
                If l_Digits < 0 Then
                    l_Digits = 0
                End If
                Return "N" & l_Digits.ToString

            Case Else
                ' Categories not listed here fall back to four decimals.
                Return "N4"
        End Select
    End Function 'DetermineGenericValueFormatString_LinearScaling

    Public ReadOnly Property TickLabelFormatString() As String
        Get
            Return m_TickLabelFormatString
        End Get
    End Property 'TickLabelFormatString

    Public Overrides ReadOnly Property TickLabelExcelNumberFormatString() As String
        Get
            Select Case Me.AxisPosition
                Case AxisPosition.XAxis
                    ' The Excel format comes from the same cached tick format. The secondary Y
                    ' axis uses the Y formatter.
                    Return Me.Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).ConvertNumberFormatToExcelFormat(m_TickLabelFormatString)
                Case AxisPosition.YAxis
                    Return Me.Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).ConvertNumberFormatToExcelFormat(m_TickLabelFormatString)
                Case AxisPosition.SecondaryYAxis
                    Return Me.Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).ConvertNumberFormatToExcelFormat(m_TickLabelFormatString)
                Case Else
                    Return ""
            End Select
        End Get
    End Property 'TickLabelExcelNumberFormatString

    ''' <summary>
    ''' Scale-factor suffixes are added only for TickLabelWithSuffix on non-date axes.
    ''' </summary>
    Friend Overrides Function FormatValue(ByVal v As Double, _
                                          ByVal formatStyle As AxisValueFormat, _
                                          ByVal p_RemoveCurrencySymbol As Boolean) As String
        ' NaN and infinities are returned before scaling and format resolution, which could
        ' not handle them.
        If Double.IsNaN(v) Then
            Return "N/A"
        End If

        If Double.IsPositiveInfinity(v) Then
            Return "+" & "∞"
        End If  'The style in the next line is necessary to ensure the minus sign is rotated in the same direction as the test on either side

        If Double.IsNegativeInfinity(v) Then
            Return "−" & "∞"
        End If

        ' The value is scaled first, so labels show the scaled number, and any factor is added
        ' separately as a suffix or the scaling label.
        v = ApplyScaleFactor(v)

        Dim l_FormatString As String
        Select Case formatStyle
            Case AxisValueFormat.TickLabel
                l_FormatString = m_TickLabelFormatString
            Case AxisValueFormat.TickLabelWithSuffix
                l_FormatString = m_TickLabelFormatString
            Case AxisValueFormat.GenericValue
                l_FormatString = m_GeneralValueFormatString
            Case Else
                Throw New ArgumentOutOfRangeException("FormatStyle")
        End Select

        If p_RemoveCurrencySymbol Then
            'Replace currency with numbers (preserving the number of decimal places
            l_FormatString = StringUtilities.SafeReplace(l_FormatString, "C", "N")
        End If

        l_FormatString = ResolveDynamicFormatString(l_FormatString, v)

        Dim l_Result As String
        If (DateScalingUsed) Then
            l_Result = DateTime.FromOADate(v).ToString(l_FormatString)
        Else
            Select Case Me.AxisPosition
                Case AxisPosition.XAxis
                    l_Result = Graph.NumberFormatter(NumberFormatUsage.StatisticXDimensioned).FormatValueWithAlternateFormat(v, l_FormatString)
                Case AxisPosition.YAxis
                    l_Result = Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).FormatValueWithAlternateFormat(v, l_FormatString)
                Case AxisPosition.SecondaryYAxis
                    l_Result = Graph.NumberFormatter(NumberFormatUsage.StatisticYDimensioned).FormatValueWithAlternateFormat(v, l_FormatString)
                Case Else
                    Throw New EnumerationException(Me.AxisPosition)
            End Select

            If (formatStyle = AxisValueFormat.TickLabelWithSuffix) Then
                Dim l_ScaleFactorSuffix As String
                Select Case Me.ScaleFactor
                    Case ScaleFactor.None
                        l_ScaleFactorSuffix = ""
                    Case ScaleFactor.Thousands
                        l_ScaleFactorSuffix = Me.Graph.GetString("ScaleFactor_ThumbnailSuffix_Thousands")
                    Case ScaleFactor.Thousandths
                        l_ScaleFactorSuffix = Me.Graph.GetString("ScaleFactor_ThumbnailSuffix_Thousandths")
                    Case ScaleFactor.Millions
                        l_ScaleFactorSuffix = Me.Graph.GetString("ScaleFactor_ThumbnailSuffix_Millions")
                    Case ScaleFactor.Millionths
                        l_ScaleFactorSuffix = Me.Graph.GetString("ScaleFactor_ThumbnailSuffix_Millionths")
                    Case ScaleFactor.Billions
                        l_ScaleFactorSuffix = Me.Graph.GetString("ScaleFactor_ThumbnailSuffix_Billions")
                    Case ScaleFactor.Billionths
                        l_ScaleFactorSuffix = Me.Graph.GetString("ScaleFactor_ThumbnailSuffix_Billionths")
                    Case Else
                        ' Numeric factors have no named suffix; for example, a factor of 7
                        ' gives "x10^7".
                        l_ScaleFactorSuffix = "x10^" & CStr(CShort(Me.ScaleFactor))
                End Select

                l_Result = l_Result & l_ScaleFactorSuffix
            End If
        End If

        Return l_Result
    End Function 'FormatValue

    ''' <summary>
    ''' A format ending in "-" or "+" is dynamic: its decimal count depends on the value itself.
    ''' "-" sizes the format for a tick label, and "+" adds two more digits for general values.
    ''' Any other format string is returned unchanged, and an empty one stays empty.
    ''' </summary>
    Private Function ResolveDynamicFormatString(ByVal p_FormatString As String, _
                                                ByVal p_Value As Double) As String
        If String.IsNullOrEmpty(p_FormatString) Then Return ""

        Dim l_SigFigsForTick As Boolean
        If p_FormatString.EndsWith("-") Then
            l_SigFigsForTick = False
        ElseIf p_FormatString.EndsWith("+") Then
            l_SigFigsForTick = True
        Else
            Return p_FormatString
        End If

        On Error Resume Next
        ' On Error Resume Next is what handles a zero value: Math.Log(0) is negative infinity,
        ' and CInt of that raises an overflow, so a zero gets 0 digits. Worked example: for
        ' 0.0042, Log10 is -2.38, the floor is -3 and the digits come out as 3. "N-" then
        ' becomes "N3" (0.004), "N+" becomes "N5" (0.00420) and "P-" becomes "P1" (0.4 %). For
        ' 250 the digits come out as -2 and are clamped to 0.
        Dim l_Digits As Integer = -CInt(Math.Floor(Math.Log(Math.Abs(p_Value), 10)))
        If Err.Number <> 0 Then l_Digits = 0
        On Error GoTo 0

        If p_FormatString.StartsWith("P") Then l_Digits -= 2
        If l_SigFigsForTick Then l_Digits += 2

        If l_Digits < 0 Then
            l_Digits = 0
        End If
        If l_Digits > 14 Then l_Digits = 14

        ' Only the first letter of the incoming format survives, so any dynamic format must be
        ' a single letter followed by "-" or "+".
        Return Left(p_FormatString, 1) & l_Digits.ToString
    End Function 'ResolveDynamicFormatString

#End Region 'Number Formatting and Max/Min Formatting

#Region "Interactivity"

#Region "Initialization and Clearing"

    Private Sub InitializeLayoutRegions()
        minResizer = New LayoutRegion
        maxResizer = New LayoutRegion

        ' A NaN data position and a layout position of -1 mean no drag is in progress.
        m_ResizingMode = NumericAxis.ResizingMode.NotResizing
        m_ResizingDataPosition = Double.NaN
        m_ResizingLayoutPosition = -1
    End Sub 'InitializeLayoutRegions

    'Sets up the Min and max resizers
    Protected Overrides Sub SetupInteraction()
        MyBase.SetupInteraction()

        ' The secondary Y axis keeps the base labels but gets no resizers.
        If Me.AxisPosition = AxisPosition.SecondaryYAxis Then
            'Other than all the labels, the
            'Secondary Y Axis is not set up because it is Not scalable.
            Exit Sub
        End If

        If Me.ManualScalingAllowed Then
            Dim l_PlotArea As Rectangle = Graph.PlotArea.LayoutRectangle

            Dim l_CursorType As ControlCursor

            Select Case Me.AxisPosition
                Case AxisPosition.XAxis
                    l_CursorType = ControlCursor.SizeWE
                Case AxisPosition.YAxis
                    l_CursorType = ControlCursor.SizeNS
                Case Else
                    Throw New EnumerationException(Me.AxisPosition)
            End Select

            If Me.DraggableMinimum Then
                Select Case Me.AxisPosition
                    Case AxisPosition.XAxis
                        ' Each resizer is a 5-pixel strip centered on its plot-area edge, from
                        ' 2 pixels before the edge to 2 after. On the Y axis the minimum is at
                        ' the bottom and the maximum at the top.
                        minResizer.Bounds = New Rectangle(l_PlotArea.Left - 2, _
                                                          l_PlotArea.Top, _
                                                          5, _
                                                          l_PlotArea.Height)
                    Case AxisPosition.YAxis
                        minResizer.Bounds = New Rectangle(l_PlotArea.Left, _
                                                          l_PlotArea.Bottom - 2, _
                                                          l_PlotArea.Width, _
                                                          5)
                    Case Else
                        Throw New EnumerationException(Me.AxisPosition)
                End Select

                Me.minResizer.RegisterForInteractivity(Graph, l_CursorType)
            End If

            If Me.DraggableMaximum Then
                Select Case Me.AxisPosition
                    Case AxisPosition.XAxis
                        maxResizer.Bounds = New Rectangle(l_PlotArea.Right - 2, _
                                                          l_PlotArea.Top, _
                                                          5, _
                                                          l_PlotArea.Height)
                    Case AxisPosition.YAxis
                        maxResizer.Bounds = New Rectangle(l_PlotArea.Left, _
                                                          l_PlotArea.Top - 2, _
                                                          l_PlotArea.Width, _
                                                          5)
                    Case Else
                        Throw New EnumerationException(Me.AxisPosition)
                End Select
                maxResizer.RegisterForInteractivity(Graph, l_CursorType)
            End If
        End If
    End Sub 'SetupInteraction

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

#End Region 'Initialization and Clearing

#Region "Resizer Interactivity"

    Friend Overrides Sub DrawInteractivity(ByVal g As Graphics)
        MyBase.DrawInteractivity(g)
        ' The marker and value box are only drawn while an end is being dragged.
        If m_ResizingMode = NumericAxis.ResizingMode.NotResizing Then Exit Sub
        Dim l_PlotArea As Rectangle = Graph.PlotArea.LayoutRectangle
        Dim l_LayoutRect As Rectangle = Graph.LayoutRect
        Dim l_LabelFont As Font = Graph.GetScaledFont(8.25, g, 0, 0, "")

        Dim l_ResizingText As String
        Dim l_sf As StringFormat = StockGraphicsObjects.StandardStringFormat
        Dim l_ResizingMark As Rectangle

        Select Case Me.AxisPosition
            Case AxisPosition.XAxis
                l_ResizingMark = New Rectangle(m_ResizingLayoutPosition - 1, _
                                               l_PlotArea.Top, _
                                               3, _
                                               l_PlotArea.Height)
            Case AxisPosition.YAxis
                l_ResizingMark = New Rectangle(l_PlotArea.Left, _
                                               m_ResizingLayoutPosition - 1, _
                                               l_PlotArea.Width, _
                                               3)
            Case Else
                Throw New EnumerationException(Me.AxisPosition)
        End Select
        g.FillRectangle(Graph.ForegroundSemitransparentBrush, l_ResizingMark)
        ' Log axes show the drag value with the tick-label format; linear and date axes use
        ' the general format.
        If LogScale Then
            l_ResizingText = FormatValue(m_ResizingDataPosition, AxisValueFormat.TickLabel, False)
        Else
            l_ResizingText = FormatValue(m_ResizingDataPosition, AxisValueFormat.GenericValue, False)
        End If
        Dim l_ResizingRectSize As Size = g.MeasureString(l_ResizingText, l_LabelFont, New PointF(0, 0), l_sf).ToSize
        Dim l_ResizingRect As Rectangle

        Select Case Me.AxisPosition
            Case AxisPosition.XAxis
                l_ResizingRect = New Rectangle(m_ResizingLayoutPosition - CInt(l_ResizingRectSize.Width / 2), _
                                               l_PlotArea.Bottom - 4 - l_ResizingRectSize.Height, _
                                               l_ResizingRectSize.Width, _
                                               l_ResizingRectSize.Height)
                ' The value box is shifted back inside the layout rectangle so it is never
                ' clipped at the edges.
                If l_ResizingRect.Right > l_LayoutRect.Right Then l_ResizingRect.X -= l_ResizingRect.Right - l_LayoutRect.Right
                If l_ResizingRect.Left < l_LayoutRect.Left Then l_ResizingRect.X += l_LayoutRect.Left - l_ResizingRect.Left
            Case AxisPosition.YAxis
                l_ResizingRect = New Rectangle(l_PlotArea.Left + 4, _
                                               m_ResizingLayoutPosition - CInt(l_ResizingRectSize.Height / 2), _
                                               l_ResizingRectSize.Width, _
                                               l_ResizingRectSize.Height)
                If l_ResizingRect.Bottom > l_LayoutRect.Bottom Then l_ResizingRect.Y -= l_ResizingRect.Bottom - l_LayoutRect.Bottom
                If l_ResizingRect.Top < l_LayoutRect.Top Then l_ResizingRect.Y += l_LayoutRect.Top - l_ResizingRect.Top
            Case Else
                Throw New EnumerationException(Me.AxisPosition)
        End Select
        g.FillRectangle(Graph.BackgroundBrush, l_ResizingRect)
        g.DrawRectangle(Graph.ForegroundPen, l_ResizingRect)
        DrawingSupport.DrawTextInRectangle(g, l_ResizingText, l_LabelFont, Graph.ForegroundBrush, l_ResizingRect, l_sf, False)
    End Sub 'DrawInteractivity

    Private Enum ResizingMode
        NotResizing
        ResizingMinimum
        ResizingMaximum
    End Enum 'ResizingMode

    ' For best results, this should be conservative -- always round in the direction
    ' away from the center of the axis by a reasonable amount -- so that there is
    ' some chance of selecting the desired max or min value by "pushing."
    Private m_ResizingMode As NumericAxis.ResizingMode
    Private m_ResizingDataPosition As Double
    Private m_ResizingLayoutPosition As Integer

    Private WithEvents minResizer As LayoutRegion
    Private WithEvents maxResizer As LayoutRegion

    ''' <summary>
    ''' While dragging, mouse moves update the pending value; the axis itself changes only on
    ''' release.
    ''' </summary>
    Private Sub Resizer_MouseEvent(ByVal sender As Object, ByVal ea As MouseActionEventArgs) _
        Handles minResizer.MouseAction, _
                maxResizer.MouseAction

        Dim l_ResizingRegion As LayoutRegion = DirectCast(sender, LayoutRegion)

        Select Case ea.WhichEvent
            Case MouseEventType.Down
                ' Only a left-button press starts a drag.
                If ea.Button = MouseButtons.Left Then ActivateResizer(l_ResizingRegion)

            ' Releasing the button or losing mouse capture both commit the dragged value.
            Case MouseEventType.CaptureLoss, MouseEventType.Up
                ReleaseResizer(l_ResizingRegion)

            Case MouseEventType.Move
                If m_ResizingMode <> NumericAxis.ResizingMode.NotResizing Then
                    If ea.Button = MouseButtons.Left Then
                        Dim l_LayoutPosition As Integer
                        Select Case Me.AxisPosition
                            Case AxisPosition.XAxis
                                l_LayoutPosition = ea.X
                            Case AxisPosition.YAxis
                                l_LayoutPosition = ea.Y
                            Case Else
                                Throw New EnumerationException("AxisPosition")
                        End Select
                        Dim rounding As AxisRoundingStyle
                        ' Holding Ctrl while dragging selects fine rounding; otherwise
                        ' rounding is coarse.
                        If (Control.ModifierKeys And Keys.Control) <> 0 Then
                            rounding = AxisRoundingStyle.Fine
                        Else
                            rounding = AxisRoundingStyle.Coarse
                        End If
                        DragResizer(l_LayoutPosition, rounding)
                    End If
                End If

        End Select
    End Sub 'Resizer_MouseEvent

    Friend Sub InteractionReleasedEventHandler(ByVal sender As Object, ByVal ea As InteractionBeingReleasedEventArgs) _
        Handles minResizer.InteractionBeingReleased, _
                maxResizer.InteractionBeingReleased
        Me.ReleaseResizer(DirectCast(sender, LayoutRegion))
    End Sub 'InteractionReleasedEventHandler

    Private Sub ActivateResizer(ByVal whichResizer As LayoutRegion)
        If whichResizer Is Me.minResizer Then
            m_ResizingMode = NumericAxis.ResizingMode.ResizingMinimum
            m_ResizingDataPosition = Minimum
        Else
            m_ResizingMode = NumericAxis.ResizingMode.ResizingMaximum
            m_ResizingDataPosition = Maximum
        End If
        ' The marker starts at the current end of the axis, so a click without a move commits
        ' the same value. The equality checks in ReleaseResizer then skip the assignment.
        m_ResizingLayoutPosition = Transform_DataToLayout(m_ResizingDataPosition)

        whichResizer.CaptureInteraction(Graph)
        Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
    End Sub 'ActivateResizer

    Private Sub ReleaseResizer(ByVal whichResizer As LayoutRegion)
        ' The axis is marked for recalculation on every release, even when neither end
        ' changed.
        whichResizer.ReleaseInteraction(Graph)

        If Not Double.IsNaN(m_ResizingDataPosition) Then
            If whichResizer Is Me.minResizer Then
                If Not m_ResizingDataPosition = Minimum Then
                    Minimum = m_ResizingDataPosition
                End If
            Else
                If Not m_ResizingDataPosition = Maximum Then
                    Maximum = m_ResizingDataPosition
                End If
            End If
        End If
        ' The state is reset after the commit, so a second release event finds NaN and changes
        ' nothing.
        m_ResizingMode = NumericAxis.ResizingMode.NotResizing
        m_ResizingDataPosition = Double.NaN
        m_ResizingLayoutPosition = -1
        Graph.AddDirt(DirtyState.Calculation, InfoPanelDirtyState.None)
    End Sub 'ReleaseResizer

    ''' <summary>
    ''' This only updates the pending drag value and marker position; the axis range is not
    ''' touched.
    ''' </summary>
    Private Sub DragResizer(ByVal newPosition As Integer, ByVal roundingStyle As AxisRoundingStyle)
        Dim l_Range As Rectangle = Graph.LayoutRect

        Dim l_Minimum As Integer
        Dim l_Maximum As Integer

        Dim l_PotentialNewValue As Double
        Try
            ' If the transform or rounding fails, this move is ignored and the previous drag
            ' position stays in place.
            l_PotentialNewValue = Transform_LayoutToData(newPosition)
            l_PotentialNewValue = RoundValue(l_PotentialNewValue, roundingStyle, 0)
        Catch e As Exception
            'This can happen if we hit an edge case mentioned in Transform()
            'everything else going well, the next mouse event will put us back on track.
            Exit Sub
        End Try

        Select Case m_ResizingMode
            Case NumericAxis.ResizingMode.NotResizing
                Exit Sub
            Case NumericAxis.ResizingMode.ResizingMinimum
                ' The dragged minimum can never pass the current maximum (rounded with
                ' direction -1); the maximum is held the same way against the minimum.
                l_PotentialNewValue = Math.Min(l_PotentialNewValue, RoundValue(Maximum, roundingStyle, -1))
            Case NumericAxis.ResizingMode.ResizingMaximum
                l_PotentialNewValue = Math.Max(l_PotentialNewValue, RoundValue(Minimum, roundingStyle, 1))
            Case Else
                Throw New EnumerationException(m_ResizingMode)
        End Select

        m_ResizingDataPosition = l_PotentialNewValue
        ' The marker is placed from the rounded value, so it snaps to the value that will be
        ' committed.
        m_ResizingLayoutPosition = Transform_DataToLayout(l_PotentialNewValue)

        Select Case Me.AxisPosition
            Case AxisPosition.XAxis
                ' Only the marker is kept 4 pixels inside the layout rectangle; the data value
                ' itself is not clamped.
                l_Minimum = l_Range.Left + 4
                l_Maximum = l_Range.Right - 4
            Case AxisPosition.YAxis
                l_Minimum = l_Range.Top + 4
                l_Maximum = l_Range.Bottom - 4
            Case Else
                Throw New EnumerationException(Me.AxisPosition)
        End Select

        If m_ResizingLayoutPosition < l_Minimum Then m_ResizingLayoutPosition = l_Minimum
        If m_ResizingLayoutPosition > l_Maximum Then m_ResizingLayoutPosition = l_Maximum

        Graph.AddDirt(DirtyState.Drawing, InfoPanelDirtyState.None)
    End Sub 'DragResizer

#End Region 'Interactivity

#End Region 'Interactivity

#Region "Contextual, Context, and Options"

    Friend Overrides Sub ConstructOptionsDialog(ByVal theDialog As Dialog.OptionsDialog)
        Dim l_TabName As String
        Select Case Me.AxisPosition
            Case AxisPosition.XAxis
                l_TabName = Graph.GetString("OptionsDialog_TabName_XAxis")
            Case AxisPosition.YAxis
                l_TabName = Graph.GetString("OptionsDialog_TabName_YAxis")
            Case Else
                Throw New EnumerationException(Me.AxisPosition)
        End Select
        ' Only the X and Y axes have an options tab; any other position throws.
        theDialog.AddDialogTab(l_TabName, New Dialog.NumericAxisOptionsControl(Me))
    End Sub 'ConstructOptionsDialog

#End Region 'Contextual, Context, and Options

#End Region 'Methods

#Region "Declarations"

#Region "Constants and Consts"

    ''' <summary>
    ''' These tick-count bounds are passed to the base constructor.
    ''' </summary>
    Public Const MIN_NUM_TICKS As Integer = 2
    Public Const MAX_NUM_TICKS As Integer = 21

    Private Const RESIZER_INTERACTIVITY_SIZE As Integer = 2
    ''' <summary>
    ''' These thresholds limit both the automatic log scale factor and the choice of exponential
    ''' tick labels on log axes.
    ''' </summary>
    Private Const MAX_EXPONENTIAL_THRESHOLD_LOGSCALE As Double = 10000000.0 'The highest value represented without an exponent 
    Private Const MIN_EXPONENTIAL_THRESHOLD_LOGSCALE As Double = 0.000001

#End Region 'Constants and Consts

#Region "State Variables and Accessors"

#End Region 'State Variables

#End Region 'Declarations

End Class
