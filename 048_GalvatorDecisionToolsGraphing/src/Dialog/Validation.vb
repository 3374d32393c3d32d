' Checks text typed into dialogs and reports a localized message through the ByRef error argument,
' returning False at the first check that fails. ValidateValue trims the text and may accept a
' trailing percent sign. It then parses the text as a number and applies the integer rule and then
' the range rule. The shorter overload passes infinite bounds, so no range check applies.
' ValidateDate only requires non-empty text that the date parser can turn into a number.
Namespace Dialog
  ''' <summary>
  ''' Stock validation helpers for dialog work.
  ''' </summary>
  Public Class Validation

    Shared Function ValidateValue(ByVal p_Graph As Graph, ByVal valueString As String, ByVal mustBeInteger As Boolean, ByVal p_PercentageFormatOK As Boolean, ByRef errMsg As String) As Boolean
      Return ValidateValue(p_Graph, valueString, mustBeInteger, Double.NegativeInfinity, Double.PositiveInfinity, p_PercentageFormatOK, errMsg)
    End Function
    Shared Function ValidateValue(ByVal p_Graph As Graph, ByVal valueString As String, ByVal mustBeInteger As Boolean, ByVal minValue As Double, ByVal maxValue As Double, ByVal p_PercentageFormatOK As Boolean, ByRef errMsg As String) As Boolean
      Dim sp As Double
      Dim isPercent As Boolean

      isPercent = False
      errMsg = ""

      valueString = Trim(valueString)
      If valueString = "" Then
        errMsg = p_Graph.GetString("ValidationMessage_MissingValue")
        Return False
      End If

      ' see if it's formatted like a percentage
      If p_PercentageFormatOK Then
        If valueString.EndsWith("%") Then
          isPercent = True
          ' A percent value is divided by 100 below, so "50%" validates as 0.5. If mustBeInteger
          ' is set, that value then fails as a non-integer.
          valueString = valueString.Remove(Len(valueString) - 1, 1)
        End If
      End If

      If Not IsNumeric(valueString) Then
        errMsg = p_Graph.GetString("ValidationMessage_InvalidValue")
        Return False
      End If

      ' if we made it here the string represnts some sort of number, run it through double and check again
      sp = CDbl(valueString)
      If isPercent Then
        sp = sp / 100
      End If

      If mustBeInteger Then
        ' Values outside the Int32 range are rejected before the fractional test, so a value that
        ' passes can be converted to Int32 without overflow.
        If sp < Int32.MinValue Or sp > Int32.MaxValue Then
          errMsg = p_Graph.GetString("ValidationMessage_InvalidValue")
          Return False
        End If
        If Math.Floor(sp) <> sp Then
          errMsg = p_Graph.GetString("ValidationMessage_MustBeInteger")
          Return False
        End If
      End If

      ' Infinite bounds mean no limit. Two finite bounds give the "between" message, one finite
      ' bound gives a one-sided message, and two infinite bounds skip the check. Bounds are
      ' inclusive.
      If (Not Double.IsNegativeInfinity(minValue)) And (Not Double.IsPositiveInfinity(maxValue)) Then
        If (sp < minValue) Or (sp > maxValue) Then
          errMsg = p_Graph.GetString("ValidationMessage_MustBeBetween", minValue, maxValue)
          Return False
        End If
      ElseIf (Not Double.IsNegativeInfinity(minValue)) Then
        If sp < minValue Then
          errMsg = p_Graph.GetString("ValidationMessage_MustBeGreaterThan", minValue)
          Return False
        End If
      ElseIf (Not Double.IsPositiveInfinity(maxValue)) Then
        If sp > maxValue Then
          errMsg = p_Graph.GetString("ValidationMessage_MustBeLessThan", maxValue)
          Return False
        End If
      End If
      Return True
    End Function
    Shared Function ValidateDate(ByVal p_Graph As Graph, ByVal p_DateString As String, ByRef p_ErrorString As String) As Boolean
      Dim dVal As Double

      p_ErrorString = ""
      p_DateString = Trim(p_DateString)

      If p_DateString = "" Then
        p_ErrorString = p_Graph.GetString("ValidationMessage_MissingValue")
        Return False
      End If

      dVal = DateSuppoort.DateStringToDouble(p_DateString)
      ' A NaN result from the date parser is treated as unparseable text.
      If Double.IsNaN(dVal) Then
        p_ErrorString = p_Graph.GetString("ValidationMessage_InvalidValue")
        Return False
      End If

      Return True
    End Function

  End Class

End Namespace
