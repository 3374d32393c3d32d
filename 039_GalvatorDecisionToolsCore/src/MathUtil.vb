''' <summary>
''' Returns a random integer in the inclusive range between two bounds given in either order.
''' Random.Next excludes its upper bound, so a top of Int32.MaxValue shifts the range down by one,
''' and the full Int32 range uses four random bytes.
''' </summary>
Public Class MathUtil
    Public Shared Function RandomInteger(ByVal inMin As Integer, ByVal inMax As Integer) As Integer
        Static zRandomizer As New Random()
        If inMin > inMax Then
            Dim temp As Integer = inMin
            inMin = inMax
            inMax = temp
        End If
        If inMax < Int32.MaxValue Then
            Return zRandomizer.Next(inMin, inMax + 1)
        ElseIf inMin > Int32.MinValue Then
            Return zRandomizer.Next(inMin - 1, inMax) + 1
        Else
            Dim rBytes(3) As Byte
            zRandomizer.NextBytes(rBytes)
            Return BitConverter.ToInt32(rBytes, 0)
        End If
    End Function
End Class
