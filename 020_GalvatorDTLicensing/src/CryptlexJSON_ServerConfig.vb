' Holds three unsigned server settings: lease duration, maximum offline lease and offline license
' count.
Option Strict On
Option Explicit On
Friend Class CryptlexJSON_ServerConfig
    Public Property leaseDuration As UInteger
    Public Property maxOfflineLeaseDuration As UInteger
    Public Property allowedOfflineFloatingLicenses As UInteger
End Class
