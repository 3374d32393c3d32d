''' <summary>
''' Runs two collect-and-finalize passes, so objects released by finalizers are reclaimed too.
''' </summary>
Public Class GCUtil

    Public Shared Sub CollectAndRunFinalizers()
        Try
            GC.Collect()
            GC.WaitForPendingFinalizers()

            GC.Collect()
            GC.WaitForPendingFinalizers()

        Catch ex As Exception

        End Try
    End Sub
End Class
