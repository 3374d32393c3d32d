' Reports whether Windows is a server edition by calling a shell utility export bound by ordinal.
Imports System.Runtime.InteropServices

Public Class OSUtil

    Private Const OS_ANYSERVER As Integer = 29
    <DllImport("shlwapi.dll", SetLastError:=True, EntryPoint:="#437")>
    Private Shared Function IsOS(ByVal os As Integer) As Boolean
    End Function

    Public Shared Function IsWindowsServer() As Boolean
        Return IsOS(OS_ANYSERVER)
    End Function

End Class
