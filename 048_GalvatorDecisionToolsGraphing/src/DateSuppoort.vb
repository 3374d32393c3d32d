Friend Module DateSuppoort

    Public Function IsGoodDate(ByVal p_DateString As String) As Boolean
        ' True when either the year form or Date.Parse produces a value.
        Return Not Double.IsNaN(DateStringToDouble(p_DateString))
    End Function

    ''' <summary>
    ''' Converts a string to a date value
    ''' </summary>
    ''' <param name="p_DateString">Date string</param>
    ''' <remarks>
    ''' A whole number from 100 to 9999 is taken as a year, January 1 of that year
    ''' </remarks>
    Public Function DateStringToDouble(ByVal p_DateString As String) As Double
        Dim l_Date As Date
        Dim l_Year As Integer
        Dim l_DateValue As Double = Double.NaN

        On Error Resume Next
        ' A failed parse leaves Err set and l_Year at 0, so the year branch is skipped and the
        ' string falls through to Date.Parse.
        l_Year = Integer.Parse(p_DateString)
        ' A bare number outside 100 to 9999, such as 50, is not taken as a year and is handed
        ' to Date.Parse instead.
        If Err.Number = 0 Then
            ' Check if the year is between 100 and 9999
            If l_Year >= 100 And l_Year <= 9999 Then
                ' Put on the first of January and go measure your OADate
                l_Date = DateSerial(l_Year, 1, 1)
                l_DateValue = l_Date.ToOADate
            End If
        End If
        On Error GoTo 0

        ' If we get to this point and the return value is still undefined (or bad), try .NET's
        ' parse-date method
        If Double.IsNaN(l_DateValue) Then
            On Error Resume Next
            ' Date.Parse follows the current culture, so the same text can give different
            ' values or fail on other machines. Any failure returns NaN.
            l_Date = Date.Parse(p_DateString)
            l_DateValue = l_Date.ToOADate
            If Err.Number <> 0 Then
                l_DateValue = Double.NaN
            End If
            On Error GoTo 0
        End If

        Return l_DateValue
    End Function

    Public Function MonthString(ByVal p_Graph As Graph, ByVal p_MonthIndex As Integer) As String
        ' Modulo 12; December comes before January, not after
        p_MonthIndex = p_MonthIndex Mod 12
        ' 12 gives December and 13 gives January. A negative index keeps a negative remainder
        ' and throws ArgumentOutOfRangeException.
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
