' Plain data record of license usage figures: lease duration, allowed, total and offline
' floating-client counts, leasing strategy, version, status text and two unsigned expiry values.
Option Strict On
Option Explicit On

Friend Class CryptlexJSON_LicenseStats
    Public Property leaseDuration As UInteger
    Public Property allowedFloatingClients As UInteger
    Public Property totalFloatingClients As UInteger
    Public Property totalOfflineFloatingClients As UInteger
    Public Property leasingStrategy As String
    Public Property version As String
    Public Property status As String
    Public Property expiresAt As UInteger
    Public Property serverSyncGracePeriodExpiryDate As UInteger
End Class
