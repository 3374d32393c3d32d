Imports System.IO
''' <summary>
''' Implements some methods which are useful for debugging purposes
''' </summary>
Module DebugX

    ' This method will force the machine to beep, not just the speaker.  This can be important
    ' when debugging a multi-threaded application when the error can only be seen after all the
    ' threads have stopped.
    Public Declare Function MachineBeep Lib "kernel32" Alias "Beep" (ByVal dwFreq As Integer, _
      ByVal dwDuration As Integer) As Integer

    Public Sub WriteToLog(ByVal stringToWrite As String)
        ' Any failure to open or write the log is swallowed, so logging never raises an error
        ' to the caller.
        On Error Resume Next
        ' True appends, so the file in the temp folder grows across runs until removed.
        Dim w As New StreamWriter(System.IO.Path.GetTempPath() & "\PalGraph7.log", True)
        w.WriteLine(".NET: " + stringToWrite)
        w.Close()
        w.Dispose()
        On Error GoTo 0
    End Sub

End Module
