' Numeric helpers for doubles: relative nudges up or down, finiteness tests, decimal
' order-of-magnitude and rounding, tolerance-based equality and NaN-aware ordering.
' FinalDigitOrder scales its input using OrderOfMagnitude. The logarithm-based functions add a
' small fuzz so that a value whose logarithm lands just below an integer is not dropped a power of
' ten.
Imports System.Math
Imports System.BitConverter

Public Class DoubleUtil

#Region "Constants"
    Private Const Delta As Double = 2.220446049250313E-16          ' 2 ^ (-52)
#End Region

#Region "Interface"
#Region "General double utilities"
    Public Shared Function NextDouble(ByVal d As Double) As Double
        Const MIN_DOUBLE As Double = Delta
        If d = 0 Then Return MIN_DOUBLE
        ' The step is one Delta of the value's own magnitude, so 1.0 becomes 1 + 2^-52 and -1.0
        ' becomes -1 + 2^-52.
        Return d + Delta * Abs(d)
    End Function

    Public Shared Function PreviousDouble(ByVal d As Double) As Double
        Const MIN_DOUBLE As Double = -Delta
        If d = 0 Then Return MIN_DOUBLE
        Return d - Delta * Abs(d)
    End Function

    Public Shared Function IsFinite(ByVal d As Double) As Boolean
        If Double.IsNaN(d) Or Double.IsInfinity(d) Then
            Return False
        Else
            Return True
        End If
    End Function
#End Region

#Region "Relative error functions"
    Public Shared Function OrderOfMagnitude(ByVal d As Double) As Integer
        ' Returns the size order of magnitude for the passed
        ' in double.
        '
        If d = 0 Then Return 0
        d = Abs(d)
        Const FUZZ As Double = 1.0E-10
        ' 0.05 gives Floor(-1.301) = -2; for 1000 the fuzz keeps a logarithm computed a hair under
        ' 3 at 3.
        Return CInt(Floor(Log(d, 10) + FUZZ))
    End Function


    ''' <summary>
    ''' Scales d so the leading digit is in the units place, then multiplies by 10 until the value
    ''' is an integer to within a few units in the last place. For 1234.5, oom is 3 and i reaches 4, giving -1. For 1200 the result is
    ''' 2.
    ''' </summary>
    Public Shared Function FinalDigitOrder(ByVal d As Double) As Integer
        ' Returns the greatest power of 10 for which the integer part
        ' of d x (10 ^ -power) is different from d x (10 ^ -(power+1)).
        '
        If d = 0 Then Return 0
        d = Abs(d)
        Dim oom As Integer = OrderOfMagnitude(d)
        Dim i As Integer
        While True

            Dim tempD As Double = d * 10 ^ (i - oom)
            Dim tempErrorPercent As Double = Abs((Fix(tempD + 0.5) - tempD)) / tempD
            If tempErrorPercent < 4 * Delta Then Exit While
            i += 1
        End While
        Return oom - i
    End Function

    Public Shared Function RoundToNearest(ByVal d As Double, ByVal roundVal As Double) As Double
        If roundVal = 0 Then Return d
        ' Math.Round sends halves to the even integer, so 12.5 to the nearest 5 goes 2.5 → 2 → 10,
        ' while 17.5 goes 3.5 → 4 → 20.
        Return Round(d / roundVal) * roundVal
    End Function


    Public Shared Function RoundDownToNearestPowerOfTen(ByVal d As Double) As Double
        Const FUZZ As Double = 1.0E-10
        ' 250 gives 10^2 = 100 here and 1000 in RoundUpToNearestPowerOfTen. Zero gives 0 because
        ' its logarithm is negative infinity, and a negative input gives NaN.
        Return 10 ^ Floor(Log(d, 10) + FUZZ)
    End Function

    Public Shared Function RoundUpToNearestPowerOfTen(ByVal d As Double) As Double
        Const FUZZ As Double = 1.0E-10
        Return 10 ^ Ceiling(Log(d, 10) - FUZZ)
    End Function

    Public Shared Function EquivalentDoubles(ByVal v1 As Double, ByVal v2 As Double, ByVal tolerance As Double) As Boolean
        If Double.IsNaN(v1) Then Return Double.IsNaN(v2)
        If Double.IsNaN(v2) Then Return False
        If Double.IsNegativeInfinity(v1) Then Return Double.IsNegativeInfinity(v2)
        If Double.IsNegativeInfinity(v2) Then Return False
        If Double.IsPositiveInfinity(v1) Then Return Double.IsPositiveInfinity(v2)
        If Double.IsPositiveInfinity(v2) Then Return False
        If v1 = v2 Then Return True
        ' 100 and 100.5 with tolerance 0.01 give 0.5/100.5 ≈ 0.005, so they match; two zeros never
        ' reach this line, so the divisor is nonzero.
        Return (Abs(v2 - v1) / Max(Abs(v2), Abs(v1)) < tolerance)
    End Function

    Public Shared Function CompareDoubles(
                ByVal x As Double,
                ByVal y As Double,
                ByVal NaNsToBottom As Boolean) As Integer

        ' With NaNsToBottom a NaN ranks above every number and lands last in an ascending sort;
        ' otherwise it lands first. Two NaNs tie.
        If Not (Double.IsNaN(x)) And Double.IsNaN(y) Then
            If NaNsToBottom Then Return -1
            Return 1
        End If

        If Double.IsNaN(x) And Not (Double.IsNaN(y)) Then
            If NaNsToBottom Then Return 1
            Return -1
        End If

        If Double.IsNaN(x) And Double.IsNaN(y) Then Return 0
        If x < y Then Return -1
        If x > y Then Return 1
        Return 0
    End Function

    Public Shared Function IsIntegral(
                ByVal v As Double,
                Optional ByVal MustBeExact As Boolean = False) As Boolean

        Dim diff As Double = Math.Abs(Math.Floor(v + 0.5) - v)

        If MustBeExact Then Return (diff = 0)
        If (v = 0) Then Return (diff < 0.0000001)
        ' Relative test: 2.0000000001 has diff 1e-10, and 1e-10 / 2 is under 1e-9, so it counts as
        ' integral. Zero takes the absolute test above instead.
        Return (diff / Math.Abs(v) < 0.000000001)

    End Function

#End Region


#End Region
End Class
