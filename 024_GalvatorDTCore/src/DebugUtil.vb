''' <summary>
''' Process, thread and timer readings for the prefix of each debug log line.
''' </summary>
Public NotInheritable Class DebugUtil

    Private Sub New()
    End Sub

    Public Shared Function GetCurrentProcessId() As Integer
        Using p As Process = Process.GetCurrentProcess()
            Return p.Id
        End Using
    End Function

    Public Shared Function GetCurrentThreadId() As Integer
        Return Threading.Thread.CurrentThread.ManagedThreadId
    End Function

    ''' <summary>
    ''' The high-resolution performance counter in seconds (arbitrary origin, only differences count).
    ''' </summary>
    Public Shared Function QueryPerformanceCounterTimeInSeconds() As Double
        Return Stopwatch.GetTimestamp() / CDbl(Stopwatch.Frequency)
    End Function

End Class
