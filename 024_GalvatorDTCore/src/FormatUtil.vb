' Shared, culture-sensitive helpers that turn distribution values into display text. Most entry
' points first call IsNonFinite, which turns NaN, infinities and the ±1e300 and 1.01e300 sentinels
' into display text, and only then format finite numbers. DistributedRangeFormatString holds the
' main precision rule: from the value, the range and the category it returns a .NET code (a date
' pattern, E3, Nn or Pn), and FormatDistributedValue applies that code. The two thresholds decide
' when numbers switch to scientific notation. The percentile label pair converts between
' probabilities and percent text in the current culture.
Option Strict On
Option Explicit On
Option Infer Off

''' <summary>
''' Static utility class - methods are stateless and perform no visible side-effects (other than possibly things
''' like updating caches).  No constructor.  The formatting should be consistent for a given culture.
''' </summary>
Public Class FormatUtil

    ''' <summary>
    ''' Nonzero magnitudes below this switch to E3 in DistributedRangeFormatString,
    ''' FormatVarianceValue and SpecialCaseNumberFormat.
    ''' </summary>
    Public Const EXPONENTIAL_THRESHHOLD_MINIMUM As Double = 0.0001
    ''' <summary>
    ''' Magnitudes at or above this switch to E3 in the range and variance rules. FormatSimpleValue
    ''' and FormatSampledDataValue switch only when strictly above it.
    ''' </summary>
    Public Const EXPONENTIAL_THRESHHOLD_MAXIMUM As Double = 1000000000.0

    ''' <summary>
    ''' None of the thresholds should be configurable based on the current distributed range.  This
    ''' causes too many surprises (e.g., E-008 displaying for a whole class of probabilities, v.s. a
    ''' single probability).
    ''' </summary>
    Public Shared Function FormatSimpleValue(p_Value As Double, p_DateFormat As Boolean, _
                    Optional p_Language As Language = Language.English, _
                    Optional p_NumberFormat As String = "", _
                    Optional p_WriteOutInfinityAsText As Boolean = False, _
                    Optional p_DisallowDecimalPointInIntegers As Boolean = False) As String

        Dim l_NonFiniteValueText As String = Nothing

        ' The last argument chooses localized words over the infinity symbol.
        If IsNonFinite(p_Value, p_Language, False, l_NonFiniteValueText, p_WriteOutInfinityAsText) Then
            Return l_NonFiniteValueText
        End If

        ' Date values are read as OLE Automation dates and shown in the culture's default text. An
        ' empty format gives the default Double text.
        If p_DateFormat Then
            Return CStr(System.DateTime.FromOADate(p_Value))
        ElseIf String.IsNullOrEmpty(p_NumberFormat) Then
            Return CStr(p_Value)
        Else
            ' Large magnitudes override the caller's format with E3. Integral values can be forced
            ' to format 0 so that no decimal point shows.
            If System.Math.Abs(p_Value) > EXPONENTIAL_THRESHHOLD_MAXIMUM Then
                p_NumberFormat = "E3"
            ElseIf p_DisallowDecimalPointInIntegers AndAlso p_Value = Int(p_Value) Then
                p_NumberFormat = "0"
            End If

            Return Format(p_Value, p_NumberFormat)
        End If
    End Function


    Public Shared Function FormatSimpleValue(p_Value As Double, p_DateFormat As Boolean, _
               p_Context As ProductContext, _
               Optional p_NumberFormat As String = "", _
               Optional p_WriteOutInfinityAsText As Boolean = False, _
               Optional p_DisallowDecimalPointInIntegers As Boolean = False) As String
        ' Same formatting, with the language taken from the product context.
        Return FormatSimpleValue(p_Value, p_DateFormat, p_Context.Language, p_NumberFormat,
                                 p_WriteOutInfinityAsText, p_DisallowDecimalPointInIntegers)
    End Function

    Public Shared Function FormatDistributedValue(p_Value As Double, p_DistributedRange As Double, _
                p_DateMode As Boolean, _
                Optional p_Language As Language = Language.English) As String

        ' True selects the date category and False plain numbers, with default decimals and
        ' currency.
        If p_DateMode Then
            Return FormatDistributedValue(p_Value, p_DistributedRange, NumberFormatCategory.DateValue, p_Language)
        Else
            Return FormatDistributedValue(p_Value, p_DistributedRange, NumberFormatCategory.Number, p_Language)
        End If

    End Function

    ''' <summary>
    ''' Formats a value by applying the code from DistributedRangeFormatString. For example, if that
    ''' code is N2, 1234.5 becomes 1,234.50 in a culture that groups with commas.
    ''' </summary>
    Public Shared Function FormatDistributedValue(ByVal p_Value As Double, ByVal p_DistributedRange As Double, _
               ByVal p_Category As NumberFormatCategory, _
               Optional ByVal p_Language As Language = Language.English, Optional p_DecimalPartSupported As Boolean = True, _
               Optional p_CurrencySymbol As String = "$", Optional p_CurrencySymbolAfterText As Boolean = False) As String

        Dim l_NonFiniteValueText As String = ""

        If IsNonFinite(p_Value, p_Language, False, l_NonFiniteValueText) Then
            Return l_NonFiniteValueText
        End If

        Dim l_FormattingParam As String = DistributedRangeFormatString(p_Value, p_DistributedRange, p_Category, p_DecimalPartSupported)

        Select Case p_Category
            Case NumberFormatCategory.Number, NumberFormatCategory.Automatic
                Return p_Value.ToString(l_FormattingParam)
            Case NumberFormatCategory.Percentage
                ' P codes multiply by 100 themselves but E3 does not. So the value is scaled by
                ' hand and a percent sign added: 0.00005 gives 5.000E-003%.
                If l_FormattingParam = "E3" Then Return (p_Value * 100).ToString("E3") & "%"
                Return p_Value.ToString(l_FormattingParam)
            Case NumberFormatCategory.DateValue
                ' FromOADate throws for values outside its accepted range, and the plain number
                ' text is returned instead.
                Try
                    Return System.DateTime.FromOADate(p_Value).ToString(l_FormattingParam)
                Catch p_Ex As System.Exception
                    Return CStr(p_Value)
                End Try
            Case NumberFormatCategory.Currency
                ' Formats the magnitude and attaches the symbol with no space, then prefixes the
                ' minus sign. So -5 with $ before the text and code N2 gives -$5.00.
                l_NonFiniteValueText = System.Math.Abs(p_Value).ToString(l_FormattingParam)
                If p_CurrencySymbolAfterText Then
                    l_NonFiniteValueText &= p_CurrencySymbol
                Else
                    l_NonFiniteValueText = p_CurrencySymbol & l_NonFiniteValueText
                End If
                If p_Value < 0 Then
                    l_NonFiniteValueText = "-" & l_NonFiniteValueText
                End If
                Return l_NonFiniteValueText
            Case Else
                Throw New System.ArgumentOutOfRangeException("FormatMode")
        End Select

    End Function

    ''' <summary>
    ''' Digits come from the variance's own magnitude. Nonzero values outside [0.0001, 1e9) use E3,
    ''' integral values use N0, and all others use 3 minus the order of magnitude, floored at zero.
    ''' </summary>
    Public Shared Function FormatVarianceValue(ByVal p_Value As Double, Optional p_Language As Language = Language.English) _
                        As String

        Dim l_NonFiniteValueText As String = ""
        If IsNonFinite(p_Value, p_Language, False, l_NonFiniteValueText) Then
            Return l_NonFiniteValueText
        End If

        If (p_Value <> 0) And ((Math.Abs(p_Value) < EXPONENTIAL_THRESHHOLD_MINIMUM) Or (Math.Abs(p_Value) >= EXPONENTIAL_THRESHHOLD_MAXIMUM)) Then
            Return Format(p_Value, "E3")
        End If

        Dim p2 As Integer = Math.Max((-(DoubleUtil.OrderOfMagnitude(p_Value) - 3)), 0)
        If (p2 > 0) AndAlso (DoubleUtil.IsIntegerDoubleValue(p_Value)) Then p2 = 0
        Return Format(p_Value, "N" & p2)

    End Function

    ''' <summary>
    ''' Chooses the .NET format code. Dates pick a short date (range over 10 days), a date with
    ''' minutes (over 1), or a date with seconds. Other categories use E3 for nonzero values outside
    ''' the thresholds, except currency, which never goes exponential.
    ''' </summary>
    Public Shared Function DistributedRangeFormatString(p_Value As Double, p_DistributedRange As Double, _
                               p_FormatCategory As NumberFormatCategory, _
                               Optional p_DecimalPartSupported As Boolean = True) As String

        p_DistributedRange = Math.Abs(p_DistributedRange)
        If Double.IsNaN(p_DistributedRange) Then p_DistributedRange = 0

        If p_FormatCategory = NumberFormatCategory.DateValue Then
            If p_DistributedRange > 10 Then
                Return "d"  'Short Date
            ElseIf p_DistributedRange > 1 Then
                Return "g"  'General Short Date (Date and Time, minutes only)
            Else
                Return "G"  'General Long Date (Date and Time, seconds included)
            End If
        End If

        Dim l_ValueOutOfExponentialFormattingRange As Boolean = ((Math.Abs(p_Value) < EXPONENTIAL_THRESHHOLD_MINIMUM) Or (Math.Abs(p_Value) >= EXPONENTIAL_THRESHHOLD_MAXIMUM))

        If (p_Value <> 0) And l_ValueOutOfExponentialFormattingRange _
                    And Not (p_FormatCategory = NumberFormatCategory.Currency) Then
            Return "E3"
        End If

        Dim l_FloatDigits As Integer
        ' The larger of the value's need and the range's need wins. If OrderOfMagnitude gives 2
        ' for the value and 1 for the range, this is max(0, 3) = 3.
        If p_DecimalPartSupported Then
            l_FloatDigits = Math.Max(2 - DoubleUtil.OrderOfMagnitude(Math.Abs(p_Value)), _
                                4 - DoubleUtil.OrderOfMagnitude(p_DistributedRange))
        Else
            l_FloatDigits = 0
        End If

        ' P codes already show the value times 100, so two fewer decimals are needed. A whole
        ' percentage such as 0.25 gets P0.
        If (p_FormatCategory = NumberFormatCategory.Percentage) Then
            l_FloatDigits = l_FloatDigits - 2
            If (l_FloatDigits < 0) OrElse (DoubleUtil.IsIntegerDoubleValue(p_Value * 100)) Then l_FloatDigits = 0
            Return "P" & l_FloatDigits
        End If

        ' Non-percent values get at least two decimals when decimals are allowed, but integral
        ' values drop to N0.
        If l_FloatDigits < 2 Then
            If p_DecimalPartSupported Then l_FloatDigits = 2
        End If
        If (l_FloatDigits > 0) AndAlso (DoubleUtil.IsIntegerDoubleValue(p_Value)) Then l_FloatDigits = 0
        Return "N" & l_FloatDigits

    End Function

    ''' <summary>
    ''' Formats a raw sample as a date, E3 above the maximum threshold, or default text. IsNonFinite
    ''' is asked to read special NaN payloads.
    ''' </summary>
    Public Shared Function FormatSampledDataValue(ByVal p_Value As Double, _
               ByVal p_IsDate As Boolean, Optional p_Language As Language = Language.English) As String

        Dim l_NonFiniteValueText As String = Nothing

        If IsNonFinite(p_Value, p_Language, True, l_NonFiniteValueText) Then
            Return l_NonFiniteValueText
        End If

        If p_IsDate Then
            Return CStr(System.DateTime.FromOADate(p_Value))
        ElseIf Math.Abs(p_Value) > EXPONENTIAL_THRESHHOLD_MAXIMUM Then
            Return Format(p_Value, "E3")
        Else
            Return CStr(p_Value)
        End If

    End Function

    ''' <summary>
    ''' Builds a label such as 95% from probability 0.95. In descending mode 1 - 0.95 is about
    ''' 0.05000000000000004, and rounding to six places brings the label to 5%.
    ''' </summary>
    Public Shared Function FormatPercentileLabel(ByVal p As Double, Optional ByVal p_CumulativeDescendingPercentiles As Boolean = False) As String
        If p_CumulativeDescendingPercentiles Then p = 1.0 - p
        p = Math.Round(p, 6)
        Return (100 * p) & Globalization.CultureInfo.CurrentCulture.NumberFormat.PercentSymbol
    End Function

    ''' <summary>
    ''' Reverses FormatPercentileLabel: trailing percent symbols are stripped, the number is divided
    ''' by 100 and flipped in descending mode. Non-numeric text gives NaN.
    ''' </summary>
    Public Shared Function UnformatPercentileLabel(ByVal p_FormattedPercentile As String, _
                           ByVal p_CumulativeDescendingPercentiles As Boolean) As Double
        p_FormattedPercentile = p_FormattedPercentile.TrimEnd(Globalization.CultureInfo.CurrentCulture.NumberFormat.PercentSymbol.ToCharArray())
        If IsNumeric(p_FormattedPercentile) Then
            Dim l_Ret As Double = CDbl(p_FormattedPercentile) / 100.0
            If p_CumulativeDescendingPercentiles Then l_Ret = 1.0 - l_Ret
            Return l_Ret
        Else
            Return Double.NaN
        End If
    End Function

    ''' <summary>
    ''' Returns True if p_Value is non-finite (NaN or infinity) or the special "missing value" constant 1.01e+300
    ''' </summary>
    ''' <remarks>If it returns True, p_FormattedText will be the string that should be displayed.
    ''' </remarks>
    Friend Shared Function IsNonFinite(p_Value As Double, p_Language As Language, p_UseSpecialDataNaNValues As Boolean, _
               ByRef p_FormattedText As String, Optional p_WriteOutInfinityAsText As Boolean = False) As Boolean

        ' NaN payloads are inspected only when the caller asks. The whole bit pattern -16 gives
        ' the Filtered text, -1 gives the Error text, and anything else gives the not-available
        ' text.
        If Double.IsNaN(p_Value) Then
            If p_UseSpecialDataNaNValues Then
                Dim l_Bytes() As Byte = BitConverter.GetBytes(p_Value)
                Dim l_Int64 As Int64 = BitConverter.DoubleToInt64Bits(p_Value)

                Select Case l_Int64
                    Case -16
                        p_FormattedText = LocalizationInternal.GetResourceString(LocalizedStringCategory.InvalidValueDescription, "Filtered", p_Language)
                    Case -1
                        p_FormattedText = LocalizationInternal.GetResourceString(LocalizedStringCategory.InvalidValueDescription, "Error", p_Language)
                    Case Else
                        p_FormattedText = LocalizationInternal.GetCommonString(CommonString.ValueNA, p_Language)
                End Select

            Else
                p_FormattedText = LocalizationInternal.GetCommonString(CommonString.ValueNA, p_Language)
            End If
            Return True
        ElseIf p_Value = 1.01E+300 Then
            p_FormattedText = LocalizationInternal.GetCommonString(CommonString.ValueNA, p_Language)
            Return True
        ElseIf Double.IsPositiveInfinity(p_Value) Or p_Value = 1.0E+300 Then
            If (p_WriteOutInfinityAsText) Then
                p_FormattedText = Localization.CommonString(CommonString.ValueInfinityPositiveWithPlus, p_Language)
            Else
                p_FormattedText = "+" & ChrW(&H221E)
            End If
            Return True
        ElseIf Double.IsNegativeInfinity(p_Value) Or p_Value = -1.0E+300 Then
            If ((p_WriteOutInfinityAsText)) Then
                p_FormattedText = Localization.CommonString(CommonString.ValueInfinityNegative, p_Language)
            Else
                p_FormattedText = ChrW(&H2212) & ChrW(&H221E)
            End If
            Return True
        Else
            ' Finite values leave the out text empty.
            p_FormattedText = ""
            Return False
        End If

    End Function

End Class
