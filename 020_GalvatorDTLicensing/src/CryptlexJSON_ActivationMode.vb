' Plain property bag holding the initial and current activation-mode strings.
Option Strict On
Option Explicit On
Friend Class CryptlexJSON_ActivationMode
    Public Property initial As String
    Public Property [current] As String
End Class
