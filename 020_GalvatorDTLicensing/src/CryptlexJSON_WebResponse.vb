' Pairs a message string with a code string, both held as text.
Option Strict On
Option Explicit On

Friend Class CryptlexJSON_WebResponse
    Public Property message As String
    Public Property code As String
End Class
