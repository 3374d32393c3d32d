Public Class DoubleUtil

    ''' <summary>
    ''' Infinity words are tested before the numeric parse, so a localized infinity word wins over
    ''' whatever Double.TryParse would make of the same text.
    ''' </summary>
    Public Shared Function TryParse(s As String, p_Style As System.Globalization.NumberStyles, p_FormatProvider As IFormatProvider, p_LanguageOfSoftware As Language, ByRef p_Result As Double) As Boolean
        If StringRepresentsNegativeInfinity(s, p_LanguageOfSoftware) Then
            p_Result = Double.NegativeInfinity
            Return True
        ElseIf StringRepresentsPositiveInfinity(s, p_LanguageOfSoftware) Then
            p_Result = Double.PositiveInfinity
            Return True
        Else
            Return Double.TryParse(s, p_Style, p_FormatProvider, p_Result)
        End If
    End Function

    Public Shared Function StringRepresentsNegativeInfinity(s As String, p_LanguageOfSoftware As Language) As Boolean
        ' Matching ignores case, leading and trailing blanks, and any spaces inside the input.
        s = Trim(s)
        s = s.Replace(" ", "")
        Return String.Compare(s, Localization.CommonString(CommonString.ValueInfinityNegative, p_LanguageOfSoftware, Nothing, Nothing, Nothing), True) = 0
    End Function

    Public Shared Function StringRepresentsPositiveInfinity(s As String, p_LanguageOfSoftware As Language) As Boolean
        ' Text that matches the negative word is never reported as positive, even if the localized
        ' positive and negative words would also compare equal.
        If StringRepresentsNegativeInfinity(s, p_LanguageOfSoftware) Then
            Return False
        End If
        s = Trim(s)
        s = s.Replace(" ", "")
        ' Either the plain or the plus-signed positive word is accepted.
        Return (String.Compare(s, Localization.CommonString(CommonString.ValueInfinityPositiveWithoutPlus, p_LanguageOfSoftware, Nothing, Nothing, Nothing), True) = 0) Or (String.Compare(s, Localization.CommonString(CommonString.ValueInfinityPositiveWithPlus, p_LanguageOfSoftware, Nothing, Nothing, Nothing), True) = 0)
    End Function

    ''' <summary>
    ''' Delta is 2^-52, the gap between 1 and the next double.
    ''' </summary>
    Private Const Delta As Double = 0.000000000000000222044604925031

    ''' <summary>
    ''' A step of Delta times |d| is at least one representable spacing and less than two, so the
    ''' result is one or two doubles above d; for example, 1 becomes 1 + 2.22E-16. For 0 the result
    ''' is Delta itself, not the smallest positive double.
    ''' </summary>
    Public Shared Function NextDouble(d As Double) As Double
        If d = 0 Then
            Return Delta
        Else
            Return d + Delta * Math.Abs(d)
        End If
    End Function

    ''' <summary>
    ''' Mirror of NextDouble: 0 gives -Delta.
    ''' </summary>
    Public Shared Function PreviousDouble(d As Double) As Double
        If d = 0 Then
            Return -Delta
        Else
            Return d - Delta * Math.Abs(d)
        End If
    End Function

    Public Shared Function IsFinite(d As Double) As Boolean
        If Double.IsNaN(d) Or Double.IsInfinity(d) Then Return False Else Return True
    End Function

    Public Shared Function OrderOfMagnitude(d As Double) As Integer
        If d = 0 Then Return 0
        d = Math.Abs(d)
        ' The 1E-10 bias keeps exact powers of ten such as 1000, whose logarithm can come out a
        ' hair below the integer, at the right order. For example, 950 gives 2 and 0.05 gives -2.
        Return CInt(Math.Floor(Math.Log(d, 10) + 0.0000000001))
    End Function

    ''' <summary>
    ''' Returns the decimal exponent of the last significant digit. For example, 0.125 has a first
    ''' order of -1, and the scaled value reaches the integer 125 after two steps, so the result is
    ''' -3.
    ''' </summary>
    Public Shared Function FinalDigitOrder(d As Double) As Integer
        If d = 0 Then Return 0
        d = Math.Abs(d)
        Dim firstOOM = OrderOfMagnitude(d)
        Dim i As Integer
        Do
            Dim dx = d * Math.Pow(10, i - firstOOM)
            ' Delta is the relative spacing of doubles, so this accepts dx within about one
            ' representable step of an integer; scaling continues until dx is that close.
            If (Math.Abs(Fix(dx + 0.5) - dx)) / dx <= Delta Then Exit Do
            i = i + 1
        Loop
        Return firstOOM - i
    End Function

    Public Shared Function RoundToNearest(d As Double, roundVal As Double) As Double
        ' rounds the double to the nearest rounding increment
        If roundVal = 0 Then Return d Else Return Math.Round(d / roundVal) * roundVal
    End Function

    ''' <summary>
    ''' d must be positive: 0 gives 0 and a negative d gives NaN. For example, 350 gives 100 here
    ''' and 1000 from RoundUpToNearestPowerOfTen, while 1000 gives 1000 from both.
    ''' </summary>
    Public Shared Function RoundDownToNearestPowerOfTen(d As Double) As Double
        Return Math.Pow(10, Math.Floor(Math.Log(d, 10) + 0.0000000001))
    End Function

    Public Shared Function RoundUpToNearestPowerOfTen(d As Double) As Double
        Return Math.Pow(10, Math.Ceiling(Math.Log(d, 10) - 0.0000000001))
    End Function

    ''' <summary>
    ''' For example, 0.0342 has order -2, so 3.42 ceils to 4 and the result is 0.04. Ceiling moves
    ''' negatives toward zero, so -342 gives -300.
    ''' </summary>
    Public Shared Function RoundUpToGetSingleNonZeroDigit(d As Double) As Double
        Dim order As Integer = OrderOfMagnitude(d)
        Return Math.Ceiling(d / Math.Pow(10, order)) * Math.Pow(10, order)
    End Function

    ''' <summary>
    ''' NaN matches only NaN, and each infinity matches only itself. Otherwise the tolerance is
    ''' relative to the larger magnitude: 100 and 100.01 differ by about 1E-4. Zero against any
    ''' nonzero value gives a ratio of 1, so they match only when the tolerance exceeds 1.
    ''' </summary>
    Public Shared Function EquivalentDoubles(v1 As Double, v2 As Double, tolerance As Double) As Boolean
        If Double.IsNaN(v1) Then
            Return Double.IsNaN(v2)
        ElseIf Double.IsNaN(v2) Then
            Return False
        ElseIf Double.IsNegativeInfinity(v1) Then
            Return Double.IsNegativeInfinity(v2)
        ElseIf Double.IsNegativeInfinity(v2) Then
            Return False
        ElseIf Double.IsPositiveInfinity(v1) Then
            Return Double.IsPositiveInfinity(v2)
        ElseIf Double.IsPositiveInfinity(v2) Then
            Return False
        ElseIf v1 = v2 Then
            Return True
        Else
            Return Math.Abs(v2 - v1) / Math.Max(Math.Abs(v2), Math.Abs(v1)) < tolerance
        End If
    End Function

    ''' <summary>
    ''' NaNsToBottom True makes NaN greater than every number, so an ascending sort puts NaNs last;
    ''' False puts them first. Two NaNs compare equal, which keeps the ordering consistent for
    ''' sorting.
    ''' </summary>
    Public Shared Function CompareDoubles(x As Double, y As Double, NaNsToBottom As Boolean) As Integer
        ' returns -1 if x<y, 0 if x=y, and +1 if x>y
        If Not Double.IsNaN(x) And Double.IsNaN(y) Then
            If NaNsToBottom Then
                Return -1
            Else
                Return 1
            End If
        ElseIf Double.IsNaN(x) And Not Double.IsNaN(y) Then
            If NaNsToBottom Then
                Return 1
            Else
                Return -1
            End If
        ElseIf Double.IsNaN(x) And Double.IsNaN(y) Then
            Return 0
        ElseIf x < y Then
            Return -1
        ElseIf x > y Then
            Return 1
        Else
            Return 0
        End If

    End Function

    Public Shared Function IsIntegerDoubleValue(v As Double, Optional MustBeExact As Boolean = False) As Boolean
        v = Math.Abs(v)
        ' Fix(v + 0.5) on the absolute value is the nearest integer, so dev is the distance to it.
        Dim dev = Math.Abs(Fix(v + 0.5) - v)
        If MustBeExact Then
            Return dev = 0
        Else
            If v = 0 Then
                Return dev < 0.0000001
            Else
                ' The test is relative: 3.0000000001 passes because 1E-10 / 3 is below 1E-9.
                Return (dev / Math.Abs(v)) < 0.000000001
            End If
        End If
    End Function

    ''' <summary>
    ''' Both positive spellings come back as the localized word without the plus, and the negative
    ''' word comes back in its localized form, neither upper-cased. All other text is returned
    ''' upper-cased and trimmed.
    ''' </summary>
    Public Shared Function ConvertInfinitiesToCanonicalForm(p_Text As String,
                                                            p_Context As ProductContext) As String

        ' standardize all infinteis to either a positive word or a negative word ... and use that word "not recognizeed" by String.isNumeric
        ' MUST BE USED SO WE CAN DISTINGUISH THE + IN +INFINITY
        If p_Text Is Nothing Then Return Nothing

        Select Case p_Text.ToUpper.Trim
            Case p_Context.CommonString(CommonString.ValueInfinityPositiveWithoutPlus, Nothing, Nothing, Nothing).ToUpper.Trim,
                 p_Context.CommonString(CommonString.ValueInfinityPositiveWithPlus, Nothing, Nothing, Nothing).ToUpper.Trim
                Return p_Context.CommonString(CommonString.ValueInfinityPositiveWithoutPlus, Nothing, Nothing, Nothing)
            Case p_Context.CommonString(CommonString.ValueInfinityNegative, Nothing, Nothing, Nothing).ToUpper.Trim
                Return p_Context.CommonString(CommonString.ValueInfinityNegative, Nothing, Nothing, Nothing)
            Case Else
                Return p_Text.ToUpper.Trim
        End Select

    End Function


    ''' <summary>Returns double value representing VB6's DBL_POSINF value corresponding to Windows REAL8 translation of the
    ''' IEEE +INF double value.</summary>
    ''' <value>1.00E+300</value>
    ''' <remarks>SystemFE marshals double values in P&D and S&D comparison to Systems 
    ''' using this value for +INF and -1.00E+300 for -INF.</remarks>
    Public Shared ReadOnly Property VB6PositiveInfinity As Double
        Get
            Return VB6_DBL_POSITIVE_INFINITY
        End Get
    End Property
    Private Const VB6_DBL_POSITIVE_INFINITY As Double = 1.0E+300

    ''' <summary>Returns double value representing VB6's DBL_NEGINF value corresponding to Windows REAL8 translation of the
    ''' IEEE -INF double value.</summary>
    ''' <value>-1.00E+300</value>
    ''' <remarks>SystemFE marshals double values in P&D and S&D comparison to Systems 
    ''' using 1.00E+300 for +INF and this value for -INF.</remarks>
    Public Shared ReadOnly Property VB6NegativeInfinity As Double
        Get
            Return VB6_DBL_NEGATIVE_INFINITY
        End Get
    End Property
    Private Const VB6_DBL_NEGATIVE_INFINITY As Double = -1.0E+300

    ''' <summary>Returns double value representing VB6's DBL_NAN value corresponding to Windows REAL8 translation of the
    ''' IEEE Not-a-Number double value.</summary>
    ''' <value>1.01E+300</value>
    ''' <remarks>SystemFE marshals double values in P&D and S&D comparison to Systems 
    ''' using this value for Not-a-number. It is an electronic smiley :)</remarks>
    Public Shared ReadOnly Property VB6NaN As Double
        Get
            Return VB6_DBL_NAN
        End Get
    End Property
    Private Const VB6_DBL_NAN As Double = 1.01E+300

    ''' <summary>Returns true if double value d represents VB6's DBL_POSINF value corresponding to Windows REAL8 translation 
    ''' of the IEEE +INF double value.</summary>
    ''' <param name="d">Double value to be tested.</param>
    ''' <remarks>SystemFE marshals double values in P&D and S&D 
    ''' comparison to Systems using 1.00E+300 for +INF and -1.00E+300 for -INF.</remarks>
    Public Shared ReadOnly Property IsVB6PositiveInfinity(d As Double) As Boolean
        Get
            Return d = VB6_DBL_POSITIVE_INFINITY
        End Get
    End Property

    ''' <summary>Returns true if double value d represents VB6's DBL_NEGINF value corresponding to Windows REAL8 translation 
    ''' of the IEEE -INF double value.</summary>
    ''' <param name="d">Double value to be tested.</param>
    ''' <remarks>SystemFE marshals double values in P&D and S&D 
    ''' comparison to Systems using 1.00E+300 for +INF and -1.00E+300 for -INF.</remarks>
    Public Shared ReadOnly Property IsVB6NegativeInfinity(d As Double) As Boolean
        Get
            Return d = VB6_DBL_NEGATIVE_INFINITY
        End Get
    End Property

    ''' <summary>Returns true if double value d represents VB6's DBL_NAN value corresponding to Windows REAL8 translation 
    ''' of the IEEE NaN (not-a-number) double value.</summary>
    ''' <param name="d">Double value to be tested.</param>
    ''' <remarks>SystemFE marshals double values in P&D and S&D 
    ''' comparison to Systems using 1.01E+300 for Not-a-number.</remarks>
    Public Shared ReadOnly Property IsVB6NaN(d As Double) As Boolean
        Get
            Return d = VB6_DBL_NAN
        End Get
    End Property


    ''' <summary>
    ''' For example, p_Min 2.3 gives 3, and p_Min 2 gives 2 when included and 3 when excluded. p_Min
    ''' -2.5 gives -2 because Int floors. The return value tells whether that integer still lies
    ''' within p_Max under its own exclusion rule.
    ''' </summary>
    Shared Function GetMinimumIntegerInRange(p_Min As Double, p_Max As Double, p_ExcludeMin As Boolean, p_ExcludeMax As Boolean, ByRef p_MinInteger As Double) As Boolean
        If IsIntegerDoubleValue(p_Min) And Not p_ExcludeMin Then
            p_MinInteger = p_Min
        Else
            p_MinInteger = Int(p_Min + 1)
        End If
        If p_ExcludeMax Then
            Return p_MinInteger < p_Max
        Else
            Return p_MinInteger <= p_Max
        End If
    End Function


End Class
