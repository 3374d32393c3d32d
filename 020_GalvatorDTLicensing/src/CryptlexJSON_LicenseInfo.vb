' Plain data record for one license: its key, allowed floating-client count, unsigned timestamps,
' nested activation mode, and user and organization strings.
Option Strict On
Option Explicit On
Friend Class CryptlexJSON_LicenseInfo
    Public Property key As String
    Public Property allowedFloatingClients As UInteger
    Public Property createdAt As UInteger
    Public Property activatedAt As UInteger
    Public Property expiresAt As UInteger
    Public Property serverSyncGracePeriodExpiresAt As UInteger
    ''' <summary>
    ''' Nested record that stays Nothing unless it is assigned.
    ''' </summary>
    Public Property activationMode As CryptlexJSON_ActivationMode
    Public Property user As String
    Public Property organization As String

End Class
