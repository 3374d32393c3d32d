' Plain data record describing one floating-license client: its id, network address, operating
' system, host name, offline flag, client version and three unsigned timestamps.
Option Strict On
Option Explicit On
Imports System.Collections.Generic
Friend Class CryptlexJSON_FloatingLicense
    Public Property id As String
    Public Property ip As String
    Public Property os As String
    Public Property osVersion As String
    Public Property hostname As String
    Public Property offline As Boolean
    Public Property clientVersion As String
    Public Property expiresAt As UInteger
    Public Property updatedAt As UInteger
    Public Property createdAt As UInteger

    ''' <summary>
    ''' Exposed only as an enumerable sequence, and left as Nothing until something assigns it.
    ''' </summary>
    Public Property metadata As IEnumerable(Of CryptlexJSON_Metadata)
End Class
