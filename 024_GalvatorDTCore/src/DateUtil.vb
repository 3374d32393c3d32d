''' <summary>
''' Validates and converts OLE Automation date serials, tells textual dates apart from numbers, and
''' turns a Unix timestamp into local time. IsValidDateSerial gates CDoubleToDateString, which
''' formats in-range serials as dates and returns any other number as plain text.
''' </summary>
Public Class DateUtil

    Public Const MINIMUM_ALLOWED_DATE_SERIAL As Double = 61
    Public Const MAXIMUM_ALLOWED_DATE_SERIAL As Double = 2958465

    Public Shared Function IsValidDateSerial(ByVal p_Value As Double) As Boolean

        Return (p_Value >= MINIMUM_ALLOWED_DATE_SERIAL And p_Value <= MAXIMUM_ALLOWED_DATE_SERIAL)

    End Function

    Public Shared Function IsNonNumericDate(ByVal p_Value As Object) As Boolean

        If IsNumeric(p_Value) Then Return False

        Return IsDate(p_Value)

    End Function

    Public Shared Function CDoubleToDateString(ByVal p_Value As Double) As String

        If IsValidDateSerial(p_Value) Then

            Return DateTime.FromOADate(p_Value)

        Else

            Return p_Value

        End If

    End Function

    Public Shared Function TryConvertToOADate(
            ByVal p_Date As DateTime,
            ByRef p_OADate As Double) As Boolean

        Try

            ' ToOADate throws OverflowException for a value it cannot represent; p_OADate then
            ' keeps the value it came in with.
            p_OADate = p_Date.ToOADate

            Return True

        Catch ex As OverflowException

            Return False

        End Try

    End Function

    Public Shared Function UnixTimestampToDateTime(ByVal p_Value As Long) As DateTime

        Dim _diff As Long = Math.Round(DateTime.UtcNow.Subtract(New DateTime(1970, 1, 1)).TotalSeconds)
        ' The result is worked out relative to the present: a timestamp 86400 seconds ahead of the
        ' current Unix time gives DateTime.Now plus one day, in local time.
        Dim _diffInDays As Double = (p_Value - _diff) / (60 * 60 * 24)
        Return DateTime.Now.AddDays(_diffInDays)

    End Function

End Class
