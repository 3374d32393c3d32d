''' <summary>
''' Converts date text into OLE Automation date doubles and maps month indices to the graph's
''' localized month abbreviations. A bare integer from 100 to 9999 is read as January 1 of that year
''' before general date parsing is tried. NaN marks a failed conversion, and IsGoodDate checks for
''' nothing else.
''' </summary>
Friend Module DateSuppoort
  Public Function IsGoodDate(ByVal p_DateString As String) As Boolean
    Return Not Double.IsNaN(DateStringToDouble(p_DateString))
  End Function

  Public Function DateStringToDouble(ByVal p_DateString As String) As Double
    Dim tempDouble As Double = Double.NaN
    Dim tempYear As Integer

    On Error Resume Next
    ' On Error Resume Next turns a parse failure into a nonzero Err.Number instead of an
    ' exception. For example, "2020" becomes January 1, 2020, while "50" or "12/5/2020" leave NaN
    ' and fall through to DateTime.Parse.
    tempYear = Integer.Parse(p_DateString)
    If Err.Number = 0 Then 'if it is an integer
      If tempYear >= 100 And tempYear <= 9999 Then 'and it is in the range of dates supported
        tempDouble = DateSerial(tempYear, 1, 1).ToOADate()
      End If
    End If
    On Error GoTo 0

    If Double.IsNaN(tempDouble) Then
      On Error Resume Next
      ' DateTime.Parse follows the current culture's date formats, and any failure here puts the
      ' result back to NaN.
      tempDouble = DateTime.Parse(p_DateString).ToOADate()
      If Err.Number <> 0 Then
        tempDouble = Double.NaN
      End If
      On Error GoTo 0
    End If

    Return tempDouble
  End Function

  Public Function MonthString(ByVal p_Graph As Graph, ByVal p_MonthIndex As Integer) As String
    ' The Mod wraps 12 to 0 (December) and 13 to 1 (January). VB's Mod keeps the sign, so -1 stays
    ' -1, reaches Case Else and throws.
    p_MonthIndex = p_MonthIndex Mod 12

    Select Case p_MonthIndex
      Case 0 : Return p_Graph.GetString("MonthAbbreviation_December")
      Case 1 : Return p_Graph.GetString("MonthAbbreviation_January")
      Case 2 : Return p_Graph.GetString("MonthAbbreviation_February")
      Case 3 : Return p_Graph.GetString("MonthAbbreviation_March")
      Case 4 : Return p_Graph.GetString("MonthAbbreviation_April")
      Case 5 : Return p_Graph.GetString("MonthAbbreviation_May")
      Case 6 : Return p_Graph.GetString("MonthAbbreviation_June")
      Case 7 : Return p_Graph.GetString("MonthAbbreviation_July")
      Case 8 : Return p_Graph.GetString("MonthAbbreviation_August")
      Case 9 : Return p_Graph.GetString("MonthAbbreviation_September")
      Case 10 : Return p_Graph.GetString("MonthAbbreviation_October")
      Case 11 : Return p_Graph.GetString("MonthAbbreviation_November")
      Case Else : Throw New ArgumentOutOfRangeException("MonthIndex")
    End Select
  End Function
End Module
