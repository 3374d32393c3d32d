Public Class MathUtil

    ''' <summary>
    ''' Arguments may come in either order: (5, 1) yields 1 to 5.
    ''' </summary>
    Public Shared Function RandomInteger(inMin As Integer, inMax As Integer) As Integer
        ' returns a random integer between inMin and inMax inclusive
        ' not exact for the full range, but sufficient for some purposes and fast
        Static s_Sys As New Random()

        If inMin > inMax Then
            Dim temp As Integer = inMin
            inMin = inMax
            inMax = temp
        End If
        If inMax < Integer.MaxValue Then
            ' Random.Next excludes its upper bound, hence the +1.
            Return s_Sys.Next(inMin, inMax + 1)
        ElseIf inMin > Integer.MinValue Then
            ' Since inMax + 1 would overflow, the window is shifted down one and the 1 added back.
            Return s_Sys.Next(inMin - 1, inMax) + 1
        Else
            ' For the full Integer range, any 32 random bits are a valid result.
            Dim bytes(0 To 3) As Byte
            s_Sys.NextBytes(bytes)
            Return BitConverter.ToInt32(bytes, 0)
        End If
    End Function


    ' --- p_Inclusive version of Bisection returns index of first element greater than or equal to p_TargetValue
    '                 = index of first element if none >= p_TargetValue
    '     p_SortedData is an ascending array of doubles
    '     p_TargetValue is a double value
    '     p_Inclusive determines whether the return is inclusive of the index of any value equal to the target value
    ' --- !p_Inclusive version of Bisection returns index of first element that is greater
    '                 = index of first element if none > p_TargetValue
    ' -- equality comparisons of doubles is all guesses here, assume rounding will work it out
    Public Shared Function Bisection(p_SortedData As Double(), p_TargetValue As Double, p_Inclusive As Boolean) As Integer
        Dim iMin As Integer = 0, iMax As Integer = p_SortedData.Length
        While iMin < iMax
            Dim imid = (iMin + iMax) \ 2
            If (p_Inclusive AndAlso p_SortedData(imid) <= p_TargetValue) OrElse (Not p_Inclusive AndAlso p_SortedData(imid) < p_TargetValue) Then iMin = imid + 1 Else iMax = imid
        End While
        Return iMin
    End Function


    ' --- p_Inclusive version of Bisection returns index of first element greater than or equal to p_TargetValue
    '                 = index of first element if none >= p_TargetValue
    '     p_Sequence takes first index in range p_MinIndex to p_Length+p_MinIndex-1 (ie range of length p_Length) and returns double
    '          Returned sequence is ascending
    '     p_TargetValue is a double value
    '     p_Inclusive determines whether the return is inclusive of the index of any value equal to the target value
    ' --- !p_Inclusive version of Bisection returns index of first element that is greater
    '                 = index of first element if none > p_TargetValue
    ' -- equality comparisons of doubles is all guesses here, assume rounding will work it out
    Public Shared Function Bisection(p_Sequence As Func(Of Integer, Double), p_MinIndex As Integer, p_Length As Integer, p_TargetValue As Double, p_Inclusive As Boolean) As Integer
        Dim iMin As Integer = 0, iMax As Integer = p_Length
        While iMin < iMax
            Dim imid = (iMin + iMax) \ 2
            If (p_Inclusive AndAlso p_Sequence(p_MinIndex + imid) <= p_TargetValue) OrElse (Not p_Inclusive AndAlso p_Sequence(p_MinIndex + imid) < p_TargetValue) Then iMin = imid + 1 Else iMax = imid
        End While
        Return iMin
    End Function

End Class
