' Shared helpers that check text typed into option fields and report a localized error message
' through a ByRef string. ValidateValue trims the text, accepts an optional trailing percent sign,
' parses the number, can require a 32-bit integer, and checks inclusive bounds. An infinite bound
' means no limit on that side. ValidateDate rejects empty text and any text that
' DateSuppoort.DateStringToDouble turns into NaN.
Namespace Dialog

Public Class Validation

    Public Shared Function ValidateValue(p_Graph As Graph, valueString As String, mustBeInteger As Boolean, p_PercentageFormatOK As Boolean,
                                         ByRef errMsg As String) As Boolean

        ' Infinite bounds switch off range checking, so only the empty, numeric and integer checks
        ' apply.
        Return ValidateValue(p_Graph, valueString, mustBeInteger, Double.NegativeInfinity, Double.PositiveInfinity, p_PercentageFormatOK, errMsg)

    End Function

    Public Shared Function ValidateValue(p_Graph As Graph, valueString As String, mustBeInteger As Boolean, minValue As Double, maxValue As Double,
                                         p_PercentageFormatOK As Boolean, ByRef errMsg As String) As Boolean

        Dim p_PercentFormatUsed As Boolean
        Dim dblValue As Double

        p_PercentFormatUsed = False
        ' Cleared first so that a successful check returns an empty message.
        errMsg = ""

        valueString = Trim(valueString)

        If valueString = "" Then
            errMsg = p_Graph.GetString("ValidationMessage_MissingValue")
            Return False
        End If

        ' Example: "12.5%" becomes "12.5", which parses to 12.5 and is then divided down to 0.125.
        If p_PercentageFormatOK AndAlso valueString.EndsWith("%"c) Then
            p_PercentFormatUsed = True
            valueString = valueString.Remove(Len(valueString) - 1, 1)
        End If

        If Not IsNumeric(valueString) Then
            errMsg = p_Graph.GetString("ValidationMessage_InvalidValue")
            Return False
        Else
            dblValue = CDbl(valueString)
            ' The division happens before the integer and range checks, so with mustBeInteger set,
            ' "50%" becomes 0.5 and fails as not an integer.
            If p_PercentFormatUsed Then dblValue /= 100
        End If

        If mustBeInteger Then
            ' The range test runs before the floor test, so a value such as 3e10 reports an
            ' invalid value rather than a must-be-integer error.
            If dblValue < Int32.MinValue Or dblValue > Int32.MaxValue Then
                errMsg = p_Graph.GetString("ValidationMessage_InvalidValue")
                Return False
            End If

            ' Example: "2.5" gives a floor of 2, which differs from 2.5, so the value is rejected
            ' as not an integer.
            If Math.Floor(dblValue) <> dblValue Then
                errMsg = p_Graph.GetString("ValidationMessage_MustBeInteger")
                Return False
            End If
        End If

        If Not Double.IsNegativeInfinity(minValue) And Not Double.IsPositiveInfinity(maxValue) Then
            ' Both bounds are inclusive. With min 0 and max 10, both 0 and 10 pass, while 10.5
            ' fails with the between message.
            If dblValue < minValue Or dblValue > maxValue Then
                errMsg = p_Graph.GetString("ValidationMessage_MustBeBetween", minValue, maxValue)
                Return False
            End If

        ElseIf Not Double.IsNegativeInfinity(minValue) Then
            ' With only a lower bound the check is still inclusive, so minValue itself passes.
            If dblValue < minValue Then
                errMsg = p_Graph.GetString("ValidationMessage_MustBeGreaterThan", minValue)
                Return False
            End If

        ElseIf Not Double.IsPositiveInfinity(maxValue) Then
            If dblValue > maxValue Then
                errMsg = p_Graph.GetString("ValidationMessage_MustBeLessThan", maxValue)
                Return False
            End If
        End If

        Return True

    End Function

    Public Shared Function ValidateDate(p_Graph As Graph, p_DateString As String, ByRef p_ErrorString As String) As Boolean

        p_ErrorString = ""

        p_DateString = Trim(p_DateString)

        If p_DateString = "" Then
            p_ErrorString = p_Graph.GetString("ValidationMessage_MissingValue")
            Return False
        End If

        ' A NaN result from the converter marks text that cannot be read as a date.
        If Double.IsNaN(DateSuppoort.DateStringToDouble(p_DateString)) Then
            p_ErrorString = p_Graph.GetString("ValidationMessage_InvalidValue")
            Return False
        End If

        Return True

    End Function

End Class
End Namespace
