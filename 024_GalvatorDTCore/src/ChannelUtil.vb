Public Class ChannelUtil
    Public Shared Property CrossProcessChannel_BooleanValue(p_Channel As CrossProcessChannels) As Boolean
        Get
            ' The channel value is converted to Short; values outside the Short range throw
            ' OverflowException.
            Return EvLib.EvReadTempDataBoolean(CShort(p_Channel))
        End Get
        Set(value As Boolean)
            EvLib.EvWriteTempDataBoolean(CShort(p_Channel), value)
        End Set
    End Property

    ' Utility method to wait for a boolean flag to be set. We normally then 
    ' erase the flag as part of the same method.
    Public Shared Function WaitForBooleanFlag(p_Flag As CrossProcessChannels, p_SecondsToWait As Integer, Optional p_HideFlag As Boolean = True) As Boolean
        Try
            ' Polls every 200 ms, 5 times per second; for example 3 s gives 15 polls. Zero or
            ' negative seconds means no wait.
            For i As Integer = 1 To 5 * p_SecondsToWait
                System.Threading.Thread.Sleep(200)

                If (CrossProcessChannel_BooleanValue(p_Flag)) Then
                    Return True
                End If
            Next i
        Finally
            ' The flag is cleared whether it was seen, timed out or the read threw, so the
            ' returned value (True once the flag was seen) is the only sign of success.
            If p_HideFlag Then
                CrossProcessChannel_BooleanValue(p_Flag) = False
            End If
        End Try
    End Function

    ''' <summary>
    ''' 176152 - Array list of values passed to Excel
    ''' </summary>
    Public Shared Sub ClearCrossProcessChannels()
        For Each value As Integer In [Enum].GetValues(GetType(CrossProcessChannels))
            ' Every channel is reset through the Double writer, including channels that are read
            ' as Boolean.
            EvLib.EvWriteTempDataDouble(CShort(value), 0.0)
        Next
    End Sub

End Class
