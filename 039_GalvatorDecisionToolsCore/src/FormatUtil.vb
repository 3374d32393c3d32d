' Turns doubles into display text. Each public entry point first runs IsNonFinite, which maps
' NaNs, infinities and a few exact large values to localized or symbolic text, so only ordinary
' values reach the formatting. FormatSimpleValue renders a date serial, or a number as it is or
' with a caller's format string. FormatDistributedValue chooses decimal places from the value's
' size and its spread, or date detail from the spread alone.
Imports System.Math

Public Class FormatUtil
    Public Shared Function FormatSimpleValue(ByVal p_Value As Double,
                                       ByVal p_DateFormat As Boolean,
                                       Optional ByVal p_Language As PalLanguageID = PalLanguageID.English,
                                       Optional ByVal p_NumberFormat As String = "") As String
        Dim retVal As String = ""
        If IsNonFinite(p_Value, p_Language, retVal) Then
            Return retVal
        ElseIf p_DateFormat Then
            ' The value is read as an OLE Automation date serial and shown as the current
            ' culture's date text.
            Return CStr(Date.FromOADate(p_Value))
        ElseIf p_NumberFormat = "" Then
            Return CStr(p_Value)
        Else
            Return Format(p_Value, p_NumberFormat)
        End If
    End Function

    Public Shared Function FormatDistributedValue(ByVal p_Value As Double,
                                            ByVal p_DistributedScale As Double,
                                            ByVal p_DateMode As Boolean,
                                            Optional ByVal p_Language As PalLanguageID = PalLanguageID.English) As String
        If p_DateMode Then
            ' The Boolean overload only chooses between the DateValue and Number modes, so it
            ' never produces percentages.
            Return FormatDistributedValue(p_Value, p_DistributedScale, NumberFormatMode.DateValue, p_Language)
        End If

        Return FormatDistributedValue(p_Value, p_DistributedScale, NumberFormatMode.Number, p_Language)
    End Function

    Public Shared Function FormatDistributedValue(ByVal p_Value As Double,
                                            ByVal p_DistributedScale As Double,
                                            ByVal p_FormatMode As NumberFormatMode,
                                            Optional ByVal p_Language As PalLanguageID = PalLanguageID.English) As String
        ' Format a double that has a "Distribution" around it, numerically and use shorthand magnitudes.
        ' Used to display statistical output.
        Dim retVal As String = ""
        If IsNonFinite(p_Value, p_Language, retVal) Then Return retVal

        Select Case p_FormatMode
            Case NumberFormatMode.Number : retVal = FormatDistributedValue_Numeric(p_Value, p_DistributedScale, False)
            Case NumberFormatMode.Percentage : retVal = FormatDistributedValue_Numeric(p_Value, p_DistributedScale, True)
            Case NumberFormatMode.DateValue : retVal = FormatDistributedValue_Date(p_Value, p_DistributedScale)
            Case Else : Throw New ArgumentOutOfRangeException("FormatMode")
        End Select
        Return retVal
    End Function

    Private Shared Function FormatDistributedValue_Numeric(ByVal p_Value As Double,
                                            ByVal p_DistributedScale As Double,
                                            ByVal p_IsPercentage As Boolean) As String
        ' Format a double that has a "Distribution" around it such that the decimal precision is
        ' determined by the order of magnitude of the value itself and of its distributed scale.
        ' Special cases: if the numeral is tiny (less than 0.0001) or
        ' big (one billion or more), I just display it with an "E" format.
        '
        ' Get the precision that the value needs
        '
        If p_Value <> 0 And Abs(p_Value) < 0.0001 Or Abs(p_Value) >= 1000000000 Then
            If p_IsPercentage Then Return (p_Value * 100).ToString("E3") & "%"
            Return p_Value.ToString("E3")
        End If

        p_DistributedScale = Abs(p_DistributedScale)
        If Double.IsNaN(p_DistributedScale) Then p_DistributedScale = 0
        ' The count is decimal places, which is what N takes. For 1234.5 with spread 12, the value
        ' asks for 2 - 3 = -1 and the spread for 4 - 1 = 3, giving 1,234.500 in an English
        ' culture. A zero spread has order 0 and asks for 4.
        Dim displaySigFigures As Integer = Math.Max(
                    2 - DoubleUtil.OrderOfMagnitude(Abs(p_Value)),
                    4 - DoubleUtil.OrderOfMagnitude(p_DistributedScale))

        If p_IsPercentage Then
            ' Multiplying by 100 moves two digits left of the point, so two fewer decimals are
            ' needed: 0.25 with spread 0.01 asks for max(3, 6) - 2 = 4 and prints 25.0000%.
            displaySigFigures -= 2
            If displaySigFigures < 0 Then displaySigFigures = 0
            Return (p_Value * 100).ToString("N" & displaySigFigures) & "%"
        End If

        ' Plain numbers keep at least two decimals, even when the value is large.
        If displaySigFigures < 2 Then displaySigFigures = 2
        Return p_Value.ToString("N" & displaySigFigures)
    End Function

    Private Shared Function FormatDistributedValue_Date(
                    ByVal p_Value As Double,
                    ByVal p_DistributedScale As Double) As String

        ' Format a value that is really a serial date, choosing the level of
        ' detail from the distributed scale.
        '

        Dim dateFormat As String

        p_DistributedScale = Abs(p_DistributedScale)
        If Double.IsNaN(p_DistributedScale) Then p_DistributedScale = 0

        ' The spread is counted in days of the date serial. Above 10000 only the year shows, above
        ' 100 the short date, above 1 the date with short time, and otherwise the date with full
        ' time; a spread of 365 prints the short date.
        If p_DistributedScale > 10000 Then
            dateFormat = "yyyy"
        ElseIf p_DistributedScale > 100 Then
            dateFormat = "d"
        ElseIf p_DistributedScale > 1 Then
            dateFormat = "g"
        Else
            dateFormat = "G"
        End If
        Return Date.FromOADate(p_Value).ToString(dateFormat)
    End Function

    Private Shared Function IsNonFinite(ByVal p_Value As Double, ByVal p_Language As PalLanguageID, ByRef p_FormattedText As String) As Boolean
        If Double.IsNaN(p_Value) Then

            ' NaNs are told apart by their raw bit pattern. The two listed patterns select the
            ' filtered and error texts, and any other NaN reads as not available.
            Select Case BitConverter.DoubleToInt64Bits(p_Value)
                Case -16  ' 0xfffffffffffffff0
                    p_FormattedText = LocalizationInternal.GetResourceString("InvalidValueDescription_Filtered", p_Language)
                Case -1  ' 0xffffffffffffffff
                    p_FormattedText = LocalizationInternal.GetResourceString("InvalidValueDescription_Error", p_Language)
                Case Else
                    p_FormattedText = LocalizationInternal.GetCommonString(CommonString.NA, p_Language)
            End Select

        ElseIf p_Value = 1.01E+300 Then
            ' The exact value 1.01E+300 also reads as not available.
            p_FormattedText = LocalizationInternal.GetCommonString(CommonString.NA, p_Language)
        ElseIf Double.IsPositiveInfinity(p_Value) Or p_Value = 1.0E+300 Then
            ' Positive infinity and the exact value 1.0E+300 both print as +∞; the negative pair
            ' below uses the Unicode minus sign.
            p_FormattedText = "+∞"
        ElseIf Double.IsNegativeInfinity(p_Value) Or p_Value = -1.0E+300 Then
            p_FormattedText = "−∞"
        Else
            ' Ordinary values leave the ByRef text empty and return False, which tells callers to
            ' format the number themselves.
            p_FormattedText = ""
            Return False
        End If

        Return True
    End Function

End Class
