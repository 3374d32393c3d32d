''' <summary>
''' Method tracing: TraceMethod writes the entry of a method to the trace listeners, and its exit with the
''' elapsed time when the returned object is disposed (the end of a Using block).
''' </summary>
Friend NotInheritable Class Tracer

    Private Sub New()
    End Sub

    Public Shared Function TraceMethod(ByVal p_MethodName As String) As IDisposable
        Return New MethodTrace(p_MethodName)
    End Function

    Private NotInheritable Class MethodTrace
        Implements IDisposable

        Private ReadOnly m_MethodName As String
        Private ReadOnly m_Watch As Stopwatch = Stopwatch.StartNew()
        Private m_Disposed As Boolean

        Public Sub New(ByVal p_MethodName As String)
            m_MethodName = p_MethodName
            Trace.WriteLine("Enter " & m_MethodName)
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If m_Disposed Then Return
            m_Disposed = True
            Trace.WriteLine("Exit " & m_MethodName & " (" & m_Watch.ElapsedMilliseconds & " ms)")
        End Sub
    End Class

End Class
