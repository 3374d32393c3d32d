' Two static helpers: a kernel32 Beep passthrough, and an append-only text log in the temp folder
' whose write errors are silently ignored through On Error Resume Next.
Imports System.Runtime.InteropServices.Marshal
Imports System.IO.Path
Imports System.IO

Public Class DebugUtil
    Private Declare Function Beep Lib "kernel32" (ByVal dwFreq As Integer, ByVal dwDuration As Integer) As Integer

    Public Shared Sub MachineBeep(ByVal dwFreq As Integer, ByVal dwDuration As Integer)
        Beep(dwFreq, dwDuration)
    End Sub

    Public Shared Sub WriteToLog(stringToWrite As String)
        On Error Resume Next
        Dim logFile As New System.IO.StreamWriter(GetTempPath & "\Galvator.DecisionTools.Core7.log", True)
        logFile.WriteLine(stringToWrite)
        logFile.Close()
        logFile.Dispose()
        On Error GoTo 0
    End Sub
End Class
