''' <summary>
''' Names and values the network server writes into client INI files and server licence records.
''' </summary>
Friend Enum ClientIniSection
    ServerInfo = 0
    CryptlexServerInfo = 1
End Enum

Friend Enum ClientIniProperty
    CompanyName = 0
    ServerName = 1
    NetworkType = 2
    ActivationID = 3
    SerialNumber = 4
End Enum

''' <summary>
''' The view of a server activation: the standard one asks only for the activation ID (Cryptlex
''' floating licences carry their user count), the other also asks for the number of users.
''' </summary>
Friend Enum ActivationViewMode
    ActivationStandard = ServerViewMode.Cryptlex
End Enum

''' <summary>
''' An activated server licence has the activation status of a licence activated from Galvator.
''' </summary>
Friend Enum ActivationStatusConstants
    Active = ActivationStatus.Galvator
End Enum

''' <summary>
''' A server licence that names no edition serves any edition.
''' </summary>
Friend Enum DLMLicenseInfoConstants
    PVL_Any = ProductEdition.None
End Enum

''' <summary>
''' The NETWORKTYPE value of a client INI file.
''' </summary>
Friend NotInheritable Class ServerNetworkTypeConstants
    Public Const Concurrent As String = "CONCURRENT"
    Public Const Enterprise As String = "ENTERPRISE"
End Class

Friend Module ClientIniConstants
    ''' <summary>
    ''' Section names, indexed by ClientIniSection. The client-side import in
    ''' NetworkConnectionManagerDialogController reads the same names.
    ''' </summary>
    Public ReadOnly ClientIniSectionConstants As String() = {"SERVERINFO", "CRYPTLEXSERVERINFO"}

    ''' <summary>
    ''' Key names, indexed by ClientIniProperty.
    ''' </summary>
    Public ReadOnly ClientIniPropertyConstants As String() = {"COMPANYNAME", "SERVERNAME", "NETWORKTYPE", "ACTIVATIONID", "SERIALNUMBER"}
End Module

''' <summary>
''' One name/value pair of metadata attached to a LexFloatServer floating licence.
''' </summary>
Friend Class CryptlexJSON_Metadata
    Public Property key As String
    Public Property value As String
End Class

Friend Module ServerDefaults
    ''' <summary>
    ''' Borrowing period (days) a server allows until its administrator sets one: the longest
    ''' period there is.
    ''' </summary>
    Public Const DEFAULT_MAX_BORROWING_PERIOD As Integer = MAX_BORROWING_PERIOD
End Module
