' Formats numbers for one distribution. Display precision depends on the distribution's spread
' (the distributed range) and on its category: plain number, percentage, currency or date. Every
' method reads the fields set in the constructor, and only the range can change later, through
' DistributedRange_Set. FormatStatistic sends each statistic kind either to FormatDistributedValue
' or to a FormatUtil helper. The two ExcelNumberFormatEquivalent properties turn the same
' FormatUtil format codes (date patterns, E3, Nn, Pn) into spreadsheet number formats. Localized
' suffixes such as day or estimate markers come from the ProductContext's resource strings.
Option Strict On
Option Explicit On
Option Infer Off

Public Class DistributionNumberFormatter

    Private m_Context As ProductContext
    ''' <summary>
    ''' Spread of the distribution. FormatUtil.DistributedRangeFormatString drops its sign, treats
    ''' NaN as zero and gives fewer decimals as it grows.
    ''' </summary>
    Private m_DistributedRange As Double
    Private m_Category As NumberFormatCategory
    ''' <summary>
    ''' Only the Currency category reads this. A lone $ gets its own spreadsheet code in
    ''' ExcelNumberFormatEquivalent.
    ''' </summary>
    Private m_CurrencySymbol As String
    Private m_CurrencySymbolAfterText As Boolean

    Public Sub New(ByVal p_Context As ProductContext, ByVal p_DistributedRange As Double, _
                    Optional ByVal p_Category As NumberFormatCategory = NumberFormatCategory.Number, _
                    Optional ByVal p_CurrencySymbol As String = "", _
                    Optional ByVal p_CurrencySymbolAfterText As Boolean = False)

        m_Context = p_Context
        m_DistributedRange = p_DistributedRange
        m_Category = p_Category
        m_CurrencySymbol = p_CurrencySymbol
        m_CurrencySymbolAfterText = p_CurrencySymbolAfterText

    End Sub

    Public ReadOnly Property DistributedRange() As Double
        Get
            Return m_DistributedRange
        End Get
    End Property

    ''' <summary>
    ''' Every later format call uses the new range, because no format string is kept between calls.
    ''' </summary>
    Public Sub DistributedRange_Set(ByVal p_Value As Double)
        m_DistributedRange = p_Value
    End Sub

    Public ReadOnly Property Category() As NumberFormatCategory
        Get
            Return m_Category
        End Get
    End Property

    Public ReadOnly Property CurrencySymbol() As String
        Get
            Return m_CurrencySymbol
        End Get
    End Property

    Public ReadOnly Property CurrencySymbolAfterText() As Boolean
        Get
            Return m_CurrencySymbolAfterText
        End Get
    End Property

    ''' <summary>
    ''' Maps the .NET code from DistributedRangeFormatString onto a spreadsheet number format. Dates
    ''' pick a date pattern by range. N and P codes keep their digit count, so N3 becomes #,##0.000
    ''' and P1 under Percentage becomes #,##0.0%. E3 or any unrecognized code gives General, and so
    ''' does any exception.
    ''' </summary>
    Public ReadOnly Property ExcelNumberFormatEquivalent(ByVal p_Value As Double) As String
        Get
            Static s_CachedResult As String = Nothing

            If s_CachedResult IsNot Nothing Then
                Return s_CachedResult
            End If

            Try

                ' Decimals are always allowed here, whatever the displayed text used.
                Dim l_Formatting As String = FormatUtil.DistributedRangeFormatString(p_Value, m_DistributedRange, m_Category, True)

                ' Dates return before digit parsing. Code d (range over 10) becomes m/d/yyyy, g
                ' adds hours and minutes, and G adds seconds.
                If m_Category = NumberFormatCategory.DateValue Then
                    Select Case l_Formatting
                        Case "yyyy"
                            Return "yyyy"
                        Case "d"
                            Return "m/d/yyyy"
                        Case "g"
                            Return "m/d/yyyy h:mm"
                        Case "G"
                            Return "m/d/yyyy h:mm:ss"
                        Case Else
                            Return "General"
                    End Select
                End If

                Dim l_PostDecimalDigits As Integer = 0
                ' Strips the N or P prefix and reads the rest as the decimal count. The E3 code
                ' used for very small or very large values falls through to General.
                If l_Formatting.StartsWith("N") Then
                    l_PostDecimalDigits = CInt(StringUtil.RemoveLeadingString(l_Formatting, "N"))
                ElseIf l_Formatting.StartsWith("P") Then
                    l_PostDecimalDigits = CInt(StringUtil.RemoveLeadingString(l_Formatting, "P"))
                Else
                    Return "General"
                End If

                ' Zero digits give the integer pattern, while N2 gives #,##0.00.
                Dim l_BasicFormatText As String = If(l_PostDecimalDigits <= 0, "#,##0", "#,##0." & StrDup(l_PostDecimalDigits, "0"))

                Select Case m_Category
                    Case NumberFormatCategory.Number
                        Return l_BasicFormatText
                    Case NumberFormatCategory.Currency
                        ' A dollar sign maps to the locale-tagged code [$$-409]. Any other symbol
                        ' is wrapped as [$symbol-], and one space separates it from the digits on
                        ' whichever side it goes.
                        Dim l_CurrencySymbolExcelFormat As String = If(m_CurrencySymbol = "$", "[$$-409]", "[$" & m_CurrencySymbol & "-]")
                        If m_CurrencySymbolAfterText Then
                            Return l_BasicFormatText & " " & l_CurrencySymbolExcelFormat
                        Else
                            Return l_CurrencySymbolExcelFormat & " " & l_BasicFormatText
                        End If
                    Case NumberFormatCategory.Percentage
                        Return l_BasicFormatText & "%"
                    Case Else
                        ' Unlisted categories such as Automatic throw here, and the Catch below
                        ' turns that into General.
                        Throw New System.ArgumentOutOfRangeException("Category")
                End Select
            Catch
                Return "General"
            End Try

        End Get
    End Property

    ''' <summary>
    ''' Chooses a spreadsheet format per statistic. Skewness and kurtosis get four fixed decimals,
    ''' variance takes digits from its own magnitude, and location statistics reuse the range-based
    ''' format. Spreads of date distributions get a numeric format wrapped in a localized day
    ''' suffix.
    ''' </summary>
    Public ReadOnly Property ExcelNumberFormatEquivalent(ByVal p_Value As Double, ByVal p_Statistic As DistributionStatistic) As String
        Get
            Dim l_FormatText As String = ""


            Select Case p_Statistic
                Case DistributionStatistic.Kurtosis, DistributionStatistic.Skewness
                    l_FormatText = "0.0000"
                Case DistributionStatistic.Variance
                    ' Variance precision comes from the variance value itself, not from the
                    ' distributed range.
                    l_FormatText = SpecialCaseNumberFormat(p_Value)
                Case DistributionStatistic.StdDeviation, DistributionStatistic.Range
                    ' A spread between two dates is a day count, not a date, so it gets a numeric
                    ' format passed through the ExcelFormat_Suffix_Days resource.
                    If m_Category = NumberFormatCategory.DateValue Then
                        l_FormatText = SpecialCaseNumberFormat(p_Value)
                        l_FormatText = m_Context.ResourceString(LocalizedStringCategory.NumberFormatting, "ExcelFormat_Suffix_Days", l_FormatText)
                    Else
                        l_FormatText = ExcelNumberFormatEquivalent(p_Value)
                    End If
                Case DistributionStatistic.Mode, DistributionStatistic.Mean, DistributionStatistic.Median, _
                    DistributionStatistic.Percentile, DistributionStatistic.Minimum, DistributionStatistic.Maximum
                    l_FormatText = ExcelNumberFormatEquivalent(p_Value)
                Case Else
                    ' XValueOrVariableValue and any other unlisted statistic land here, although
                    ' FormatStatistic accepts XValueOrVariableValue.
                    l_FormatText = "General"
            End Select

            Return l_FormatText

        End Get
    End Property

    ''' <summary>
    ''' Builds a spreadsheet format from the value's magnitude alone. Nonzero values below 0.0001,
    ''' or at least 1e9, get scientific notation. Otherwise the decimal count is 3 minus the order
    ''' of magnitude, floored at zero. If OrderOfMagnitude gives -2 for 0.05, the result is
    ''' #,##0.00000.
    ''' </summary>
    Private Function SpecialCaseNumberFormat(ByVal p_Value As Double) As String
        Dim l_FormattedText As String = ""
        ' For NaN, infinities and the sentinel values, the display text itself is returned in
        ' place of a format.
        If FormatUtil.IsNonFinite(p_Value, m_Context.Language, False, l_FormattedText) Then
            Return l_FormattedText
        ElseIf (p_Value <> 0) AndAlso _
                  ((Math.Abs(p_Value) < FormatUtil.EXPONENTIAL_THRESHHOLD_MINIMUM) OrElse _
                  (Math.Abs(p_Value) >= FormatUtil.EXPONENTIAL_THRESHHOLD_MAXIMUM)) Then
            Return "0.000E+000"
        Else
            Dim l_Digits As Integer = Math.Max((-(DoubleUtil.OrderOfMagnitude(p_Value) - 3)), 0)
            If l_Digits <= 0 Then
                ' if no decimal digits, then it is an integer. Specify no fractional digits.
                Return "#,##0"
            Else
                Return "#,##0." & StrDup(l_Digits, "0")
            End If
        End If

    End Function

    ''' <summary>
    ''' Formats the value, then wraps the text in the Suffix_Estimated resource when the statistic's
    ''' flags include Estimated.
    ''' </summary>
    Public Function FormatStatistic(p_Stat As FitLib.Statistic, p_Statistic As DistributionStatistic) As String
        Dim l_Result As String = FormatStatistic(p_Stat.Value, p_Statistic)
        If p_Stat.Flags.HasFlag(FitLib.StatisticFlags.Estimated) Then
            l_Result = m_Context.ResourceString(LocalizedStringCategory.NumberFormatting, "Suffix_Estimated", l_Result)
        End If
        Return l_Result
    End Function

    ''' <summary>
    ''' The optional flag controls whether decimals are allowed for location and spread statistics.
    ''' Variance, skewness and kurtosis ignore it.
    ''' </summary>
    Public Function FormatStatistic(ByVal p_Value As Double, ByVal p_Statistic As DistributionStatistic, _
                  Optional ByVal p_SupportedDecimalPart As Boolean = True) As String
        Select Case p_Statistic
            Case DistributionStatistic.Mode, DistributionStatistic.Mean, DistributionStatistic.Median, _
                DistributionStatistic.Minimum, DistributionStatistic.Maximum, DistributionStatistic.Percentile, _
                DistributionStatistic.XValueOrVariableValue
                ' Location statistics and plain values are points in the distribution, while spreads
                ' are differences, which for dates become day counts.
                Return FormatDistributedValue(p_Value, False, p_SupportedDecimalPart)
            Case DistributionStatistic.StdDeviation, DistributionStatistic.Range
                Return FormatDistributedValue(p_Value, True, p_SupportedDecimalPart)
            Case DistributionStatistic.Variance
                ' FormatVarianceValue takes its digits from the variance's own magnitude, with E3
                ' outside the thresholds.
                Return FormatUtil.FormatVarianceValue(p_Value, m_Context.Language)
            Case DistributionStatistic.Skewness, DistributionStatistic.Kurtosis
                ' Integral values show no decimals, and all others show four.
                Return FormatUtil.FormatSimpleValue(p_Value, False, m_Context.Language, If(DoubleUtil.IsIntegerDoubleValue(p_Value), "N0", "N4"))
            Case Else
                ' Unlisted statistics throw, whereas ExcelNumberFormatEquivalent falls back to
                ' General.
                Throw New System.ArgumentOutOfRangeException("Statistic")
        End Select
    End Function

    ''' <summary>
    ''' Formats one value by category, with precision from the distributed range. FormatUtil ignores
    ''' the $ passed for non-currency categories.
    ''' </summary>
    Public Function FormatDistributedValue(ByVal p_Value As Double, _
                                Optional ByVal p_IsDifferenceBetweenTwoValues As Boolean = False, _
                                Optional ByVal p_SupportedDecimalPart As Boolean = True) As String

        Select Case m_Category
            Case NumberFormatCategory.Number
                Return FormatUtil.FormatDistributedValue(p_Value, m_DistributedRange, _
                            NumberFormatCategory.Number, m_Context.Language, p_SupportedDecimalPart, "$")
            Case NumberFormatCategory.Percentage
                Return FormatUtil.FormatDistributedValue(p_Value, m_DistributedRange, _
                            NumberFormatCategory.Percentage, m_Context.Language, p_SupportedDecimalPart, "$")
            Case NumberFormatCategory.DateValue
                ' Differences between dates are day counts. They are formatted as plain numbers
                ' with decimals allowed, then given the Suffix_Days resource text.
                If p_IsDifferenceBetweenTwoValues Then
                    Dim l_BaseResult As String = FormatUtil.FormatDistributedValue(p_Value, m_DistributedRange, _
                            NumberFormatCategory.Number, m_Context.Language, True, "$")
                    Return m_Context.ResourceString(LocalizedStringCategory.NumberFormatting, "Suffix_Days", l_BaseResult)
                Else
                    ' Date points always allow decimals, and the range alone picks the date
                    ' pattern.
                    Return FormatUtil.FormatDistributedValue(p_Value, m_DistributedRange, _
                            NumberFormatCategory.DateValue, m_Context.Language, True, "$")
                End If
            Case NumberFormatCategory.Currency
                Return FormatUtil.FormatDistributedValue(p_Value, m_DistributedRange, _
                        NumberFormatCategory.Currency, m_Context.Language, p_SupportedDecimalPart, m_CurrencySymbol, _
                        m_CurrencySymbolAfterText)
            Case Else
                ' Automatic and any other unlisted category throw here.
                Throw New System.InvalidOperationException("Invalid Category")
        End Select

    End Function

    ''' <summary>
    ''' Raw samples skip range-based precision. Passing the date flag lets FormatUtil show them as
    ''' dates, and its sample path also reads the special NaN markers.
    ''' </summary>
    Public Function FormatSampledDataValue(ByVal p_Value As Double) As String
        Return FormatUtil.FormatSampledDataValue(p_Value, m_Category = NumberFormatCategory.DateValue, m_Context.Language)
    End Function


End Class
