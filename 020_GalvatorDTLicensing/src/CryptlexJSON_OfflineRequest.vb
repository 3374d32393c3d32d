' Wraps a single offline-request string in a one-property record.
Option Strict On
Option Explicit On


Friend Class CryptlexJSON_OfflineRequest
    Public Property offlineRequest As String
End Class
