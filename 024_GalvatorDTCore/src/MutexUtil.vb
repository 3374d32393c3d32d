Imports System.Threading

''' <summary>
''' Helpers for named system mutexes that mark an add-in as loaded. The names come from the caller,
''' usually the constants below.
''' </summary>
Public Class MutexUtil

    Public Const ATRISK_MUTEX_ADDIN_LOADED As String = "AtRiskMutexAddinLoaded8"
    Public Const EVOLVER_MUTEX_ADDIN_LOADED As String = "EvolverMutexAddinLoaded8"

    Public Shared Sub MutexRelease(ByVal p_MutexName As String)

        Dim mutex As Mutex = Nothing

        Try

            ' When no mutex with this name exists, nothing is released. A failed release, such as
            ' from a thread that does not hold it, throws and is swallowed.
            If Mutex.TryOpenExisting(p_MutexName, mutex) Then
                mutex.ReleaseMutex()
            End If

        Catch ex As Exception
            '   no locks to release
        Finally
            If mutex IsNot Nothing Then mutex.Dispose()
        End Try

    End Sub
    ''' <summary>
    ''' Returns True only when the mutex exists and cannot be acquired within 1 ms. A missing mutex,
    ''' a successful wait or any exception gives False.
    ''' </summary>
    Public Shared Function MutexCheckIfOwned(ByVal p_MutexName As String) As Boolean

        MutexCheckIfOwned = True
        Dim mutex As Mutex = Nothing
        
        Try

            If Mutex.TryOpenExisting(p_MutexName, mutex) Then
                If mutex.WaitOne(1) Then
                    '   the mutex hasn't been locked by previous call so we own it
                    mutex.ReleaseMutex()
                    MutexCheckIfOwned = False
                End If
            Else
                '    the mutex doesn't exist so we can't own it...
                MutexCheckIfOwned = False
            End If

        Catch ex As Exception
            '   no locks to release
            MutexCheckIfOwned = False
        Finally
            If mutex IsNot Nothing Then mutex.Dispose()
        End Try

    End Function

End Class
