' Wraps reading, writing, appending, deleting and existence checks for files, and formats a file's
' version string.
Imports System.IO

Public Class FileUtil
    Public Shared Function ReadAllText(p_FilePath As String) As String

        ReadAllText = Nothing

        ' FileShare.ReadWrite lets the file be read while another process holds it open for
        ' writing.
        Using _fs As FileStream = File.Open(p_FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
            Using _sr As StreamReader = New StreamReader(_fs)

                ReadAllText = ""

                While Not _sr.EndOfStream

                    ' Lines are rejoined with CRLF, so LF-only files come back with CRLF endings.
                    ' The final CRLF is stripped after the loop, and an empty file yields an empty
                    ' string.
                    ReadAllText &= _sr.ReadLine & vbCrLf

                End While

                ReadAllText = StringUtil.RemoveTrailingString(ReadAllText, vbCrLf)
                _sr.Close()

            End Using
        End Using

    End Function

    Public Shared Sub WriteAllText(p_FilePath As String, p_Text As String)
        Using sw As StreamWriter = New StreamWriter(p_FilePath, False)
            sw.Write(p_Text)
            sw.Close()
        End Using
    End Sub

    Public Shared Sub AppendAllText(p_FilePath As String, p_Text As String)
        Using sw As StreamWriter = New StreamWriter(p_FilePath, True)
            sw.WriteLine(p_Text)
            sw.Close()
        End Using
    End Sub

    Public Shared Function FileVersion(p_FilePath As String, Optional p_Revision As Integer = -1) As String

        Dim _fileVersionInfo As FileVersionInfo = FileVersionInfo.GetVersionInfo(p_FilePath)

        FileVersion = String.Format("{0}.{1}.{2}",
            _fileVersionInfo.FileMajorPart,
            _fileVersionInfo.FileMinorPart,
            If(p_Revision < 0, _fileVersionInfo.FileBuildPart, p_Revision))

        ' Appends any suffix from ProductVersion starting at its first hyphen: file version 2.3.7
        ' with product version "2.3.7-beta" and p_Revision 9 gives "2.3.9-beta".
        If _fileVersionInfo.ProductVersion.Contains("-") Then FileVersion &= _fileVersionInfo.ProductVersion.Substring(_fileVersionInfo.ProductVersion.IndexOf("-"))

    End Function

    Public Shared Function FileExists(ByVal p_FilePath As String) As Boolean

        ' Blank paths return False up front and never reach FileInfo.
        If String.IsNullOrWhiteSpace(p_FilePath) Then

            Return False

        End If

        Return New FileInfo(p_FilePath).Exists

    End Function
    Public Shared Sub TryToDeleteFile(ByVal p_FilePath As String)

        Try

            ' Failures are swallowed, so callers cannot tell whether the file is gone.
            File.Delete(p_FilePath)

        Catch ex As Exception
            '   just ignore whatever the problem was...
        End Try

    End Sub

End Class
