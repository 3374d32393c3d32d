Imports System.Threading

Public Class MutexUtilTests

    <Fact>
    Public Sub CheckingAMutexNobodyHoldsLeavesItFree()
        Dim name As String = "DTCoreTests" & Guid.NewGuid().ToString("N")
        Using m As New Mutex(False, name)
            Assert.False(MutexUtil.MutexCheckIfOwned(name))
            Dim taken As Boolean = False
            ' The acquire is tried from another thread because a Mutex is reentrant, so a WaitOne
            ' here would succeed even if the check had left this thread owning it.
            Dim other As New Thread(Sub()
                                        taken = m.WaitOne(0)
                                        If taken Then m.ReleaseMutex()
                                    End Sub)
            other.Start()
            other.Join()
            Assert.True(taken)
        End Using
    End Sub

End Class
