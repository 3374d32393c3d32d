' Returns the name of a method further up the current call stack, or an empty string if that frame
' cannot be read.
Imports System.Diagnostics

Public Class DiagnosticUtil

    Public Shared Function GetNameOfCallingMethod(
        ByVal p_NumStepsUpTheStack As Integer) As String

        Try
            Return (New StackTrace).GetFrame(p_NumStepsUpTheStack + 1).GetMethod.Name

        Catch ex As Exception

            Return ""

        End Try

    End Function

End Class
