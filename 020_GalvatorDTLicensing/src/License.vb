Imports Galvator.DT.Core
Imports System.Collections.Generic
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Web.Script.Serialization

''' <summary>A license that has been checked out</summary>
''' <remarks>
''' A License is either a permanent activated license, an enterprise license, or a concurrent
''' license checked out from a license server on the network.
''' </remarks>
Friend Class License
    '*********************************************************************************************************************************************************
    '  CLASS VARIABLES
    '*********************************************************************************************************************************************************
    Private m_StringServer As StringServer                              'String server object for license description strings

    'License checkout parameters
    Private m_Client As Boolean                                         'True if the license was checked out by client API
    Private m_CallingProduct As Product               'Product requesting the license            
    ''' <summary>
    ''' Left unset by the server-mode constructor.
    ''' </summary>
    Private m_CallingVersion As VersionInfo                                        'Version of the product requesting the license

    'Info returned with the license
    Private m_PalFlexInfo As PalFlexServerLicenseInfo
    Private m_LicenseSource As LicenseSource                            'Source of the license
    Private m_FailureReason As FailureReason                            'Reason for license failure
    Private m_FailureReasonExtraInfo As String                          'Extra info about the reason for license failure
    Private m_Signature As String                                       'License signature
    Private m_LicenseProduct As Product                                 'Licensed product
    Private m_LicenseVersion As VersionInfo                                         'Licensed product version
    Private m_Edition As ProductEdition                                 'Licensed edition
    Private m_LicenseType As ProductLicenseType                         'Licensed license type
    Private m_SerialNumber As String                                    'License serial number
    Private m_IsBroken As Boolean                                       'True if license is mishandled/broken
    Private m_IsDisabled As Boolean                                      'True if license is disabled
    Private m_ActivationStatus As ActivationStatus                      'Whether license is activated, so it can be transfered
    Private m_CanBeCheckedOut As Boolean                            'True if the license can be checked out
    Private m_ActivationID As String                                    'Activation ID
    Private m_FulfillmentID As String                                   'Fulfillment ID
    ''' <summary>
    ''' Time of day is stripped on construction. 1/1/9999 means permanent; 1/2/9999 and 1/3/9999
    ''' mean unknown.
    ''' </summary>
    Private m_ExpirationDate As Date                                    'License expiration date
    Private m_CustomLicenseName As String                               'Custom license name (optional)
    Private m_CertificatePath As String                                 'Path to certificate file for certificate license.
    Private m_NetworkConnectionName As String                           'Network connection info
    ''' <summary>
    ''' 0 when not specified. For Cryptlex licenses it may be filled from the license server
    ''' configuration during construction.
    ''' </summary>
    Private m_MaxBorrowDays As Integer                                  'Maximum number of days license can be borrowed/activated
    Private m_ServerNetworkType As ServerNetworkType 'Server network type
    Private m_ServerNumUsers As Integer                                 'Server number of users
    Private m_MaintenanceExpirationDate As Date                         'Version maintenance expiration date
    Private m_MaintenanceLastAllowedVersion As VersionInfo 'Last a product version that be run with this maintenance

    ''' <summary>
    ''' One entry per product, paired from the server's permission array. The Package entry
    ''' drives MakePermissionDescription.
    ''' </summary>
    Private m_PermissionsByProduct As Dictionary(Of Product, ProductPermissions) 'Permissions for the program

    '*********************************************************************************************************************************************************
    '  CONSTRUCTOR - SERVER MODE
    '*********************************************************************************************************************************************************
    ''' <summary>Constructor used when we are checking out a license directly (not via an allocator) from a network license server</summary>
    ''' <param name="p_LicenseInfo">Data about the license obtained by the server</param>
    Public Sub New(ByVal p_LicenseInfo As PalFlexServerLicenseInfo)
        ' Paired with the IndentSubtract at the end of this constructor; keep both together if
        ' this logging changes.
        g_DebugLog.WriteText("License Constructor: Server Mode", True)
        m_Client = False
        ' Server mode has no calling product. m_CallingVersion is left unset, and
        ' CallingProductDescription returns an empty string for this case.
        m_CallingProduct = Core.Product.Unknown
        Initialize_Common(p_LicenseInfo)
        g_DebugLog.IndentSubtract()
    End Sub

    '*********************************************************************************************************************************************************
    '  CONSTRUCTOR - CLIENT MODE
    '*********************************************************************************************************************************************************
    ''' <summary>Constructor used when we are checking out a license through an allocator from a network license server</summary>
    ''' <param name="p_CallingProduct">Product we are checking out the license for</param>
    ''' <param name="p_CallingVersion">Version of product we are checking out the license for</param>
    ''' <param name="p_LicenseInfo">Data about the license</param>
    Public Sub New(ByVal p_CallingProduct As Product, ByRef p_CallingVersion As VersionInfo, ByRef p_LicenseInfo As PalFlexServerLicenseInfo)
        m_Client = True
        m_CallingProduct = p_CallingProduct
        m_CallingVersion = p_CallingVersion
        Initialize_Common(p_LicenseInfo)
        ' Runs after Initialize_Common so it can fill gaps left by the server data. A missing
        ' license product is taken from the ProductSKU registry value of the calling product's
        ' major version, with the calling product itself as the last fallback. The license
        ' product therefore stays Unknown only if the calling product is Unknown.
        If m_LicenseProduct = Core.Product.Unknown Then
            Dim SKU As String = RegistryUtil.ReadValue(ProductInfo.RootRegistryKey(m_CallingProduct, m_CallingVersion.MajorVersion, RegistryBranch.LocalMachine), "ProductSKU", "")
            m_LicenseProduct = ProductInfo.ProductFromSKU(SKU)
            If m_LicenseProduct = Core.Product.Unknown Then
                m_LicenseProduct = m_CallingProduct
            End If
        End If
        ' A major version of 0 means the server gave no version. The calling major version and
        ' beta flag are used with minor and revision reset, so a caller at 3.2.1 yields a
        ' license version of 3.0.0.
        If m_LicenseVersion.MajorVersion = 0 Then
            m_LicenseVersion.MajorVersion = p_CallingVersion.MajorVersion
            m_LicenseVersion.MinorVersion = 0
            m_LicenseVersion.Revision = 0
            m_LicenseVersion.IsBeta = p_CallingVersion.IsBeta
        End If
    End Sub
    '*********************************************************************************************************************************************************
    '  Initialize_Common
    '
    '  Handles the common constructor initialization code for both types of constructors
    '*********************************************************************************************************************************************************
    Private Sub Initialize_Common(ByRef p_LicenseInfo As PalFlexServerLicenseInfo)
        ' Resource strings are fixed to the language current at construction. Product and
        ' edition names in LicenseDescription read g_Context.Language each time they are
        ' built.
        m_StringServer = New StringServer(LocalizedStringCategory.Interface, "DT.Licensing_LicenseDescription", g_Context.Language)
        ' Must be assigned before the borrow-limit lookup at the end of this method, because
        ' LicenseSystem reads CanBeCheckedOut through PalFlexInfo.
        m_PalFlexInfo = p_LicenseInfo

        'Information obtained from the license server
        m_LicenseSource = p_LicenseInfo.Source
        m_FailureReason = p_LicenseInfo.FailureReason
        m_FailureReasonExtraInfo = p_LicenseInfo.FailureReasonExtraInfo
        m_Signature = p_LicenseInfo.Signature
        m_LicenseProduct = p_LicenseInfo.LicenseProduct
        m_LicenseVersion = p_LicenseInfo.LicenseVersion
        m_Edition = p_LicenseInfo.Edition
        m_LicenseType = p_LicenseInfo.ProductType
        m_SerialNumber = p_LicenseInfo.SerialNumber
        m_ActivationStatus = p_LicenseInfo.ActivationStatus
        m_IsBroken = p_LicenseInfo.IsBroken
        m_IsDisabled = p_LicenseInfo.IsDisabled
        m_CanBeCheckedOut = p_LicenseInfo.CanBeCheckedOut
        m_ActivationID = p_LicenseInfo.ActivationID
        m_FulfillmentID = p_LicenseInfo.FulfillmentID
        ' DateSerial keeps only the date part, so every comparison against Date.Today works in
        ' whole days and a license is still valid on its expiration date itself.
        m_ExpirationDate = DateSerial(p_LicenseInfo.ExpirationDate.Year, p_LicenseInfo.ExpirationDate.Month, p_LicenseInfo.ExpirationDate.Day)
        m_CustomLicenseName = p_LicenseInfo.CustomLicenseName
        m_CertificatePath = p_LicenseInfo.CertificateFilePath
        m_NetworkConnectionName = p_LicenseInfo.NetworkConnectionName
        m_MaxBorrowDays = p_LicenseInfo.EffectiveMaxBorrowDays
        m_ServerNetworkType = p_LicenseInfo.ServerLicenseType
        m_ServerNumUsers = p_LicenseInfo.ServerNumUsers
        ' Normalized the same way, so MakeExpirationDescription counts whole days for both
        ' dates.
        m_MaintenanceExpirationDate = DateSerial(p_LicenseInfo.MaintenanceExpirationDate.Year, p_LicenseInfo.MaintenanceExpirationDate.Month, p_LicenseInfo.MaintenanceExpirationDate.Day)
        m_MaintenanceLastAllowedVersion = p_LicenseInfo.MaintenanceLastAllowedVersion

        'Figure out the permissions
        m_PermissionsByProduct = New Dictionary(Of Product, ProductPermissions)
        ' The permissions arrive as a two-row array read in column-major order. The first N
        ' flat positions hold the products and the next N hold their permissions, where N is
        ' the length of the second dimension. A missing array gives N = 0 and an empty
        ' dictionary.
        Dim NumElements As Integer = If(p_LicenseInfo.PermissionsByProduct Is Nothing, 0, p_LicenseInfo.PermissionsByProduct.GetLength(1))
        For i1 As Integer = 0 To NumElements - 1
            ' Flat position i maps to row i Mod 2, column i \ 2, and product i1 pairs with
            ' flat position i1 + N. Example with N = 3: products come from (0,0), (1,0), (0,1)
            ' and their permissions from (1,1), (0,2), (1,2).
            Dim i2 As Integer = i1 + NumElements
            Dim j1 As Integer = i1 Mod 2
            Dim j2 As Integer = i2 Mod 2
            ' i - (i Mod 2) is always even, so the division is exact and nothing is rounded
            ' when it is stored as an Integer.
            Dim k1 As Integer = (i1 - j1) / 2
            Dim k2 As Integer = (i2 - j2) / 2
            Dim Product As Product = p_LicenseInfo.PermissionsByProduct(j1, k1)
            Dim Permissions As ProductPermissions = p_LicenseInfo.PermissionsByProduct(j2, k2)
            ' Dictionary.Add throws on a repeated product, so the server data must list each
            ' product once. The exception is not caught here and ends construction.
            m_PermissionsByProduct.Add(Product, Permissions)
        Next

        'For legacy licenses on Cryptlex, if max borrow days is not specified, get it from the license server configuration
        If Me.LicenseSystem = LicenseSystem.Cryptlex AndAlso m_MaxBorrowDays = 0 AndAlso Not String.IsNullOrWhiteSpace(m_NetworkConnectionName) Then

            'Server format should be port@server
            Dim ServerParts As String() = m_NetworkConnectionName.Split("@")
            ' Only the port@server form with exactly one @ is queried; any other connection
            ' name leaves MaxBorrowDays at 0. This block runs only for Cryptlex licenses with
            ' no borrow limit. It reads Me.LicenseSystem, which depends on m_PalFlexInfo and
            ' m_ActivationID already being set above.
            If ServerParts.Length = 2 Then
                Try
                    Dim Server As String = ServerParts(1)
                    ' A non-numeric port throws here. Like a failed server query, it is
                    ' swallowed by the Catch below and leaves MaxBorrowDays at 0.
                    Dim Port As Integer = CType(ServerParts(0), Integer)
                    Dim ConfigResponse = CryptlexLicenseUtilities.GetServerConfig(Server, Port)

                    ' maxOfflineLeaseDuration is in seconds and 86400 seconds make a day, so
                    ' 604800 gives 7. The division yields a Double and the Integer assignment
                    ' rounds rather than truncates, so 129600 (1.5 days) becomes 2. When the
                    ' server allows no offline floating licenses the limit is 0 whatever the
                    ' duration.
                    m_MaxBorrowDays = If(ConfigResponse.allowedOfflineFloatingLicenses = 0, 0, ConfigResponse.maxOfflineLeaseDuration / 86400)
                    ConfigResponse = Nothing

                Catch ex As Exception
                    '  nothing we can do here                         
                End Try
            End If

        End If


    End Sub
    '*********************************************************************************************************************************************************
    '  WriteToLog
    ' 
    '  Write contents of to the debug log
    '*********************************************************************************************************************************************************
    Public Sub WriteToLog(ByVal p_HeaderDescription As String)
        ' A header opens the block here; the last line closes it with IndentSubtract only when
        ' a header was written.
        If p_HeaderDescription IsNot Nothing Then g_DebugLog.WriteText(p_HeaderDescription & ":", True)
        g_DebugLog.WriteText("Client = " & m_Client, False)
        g_DebugLog.WriteText("CallingProduct = " & m_CallingProduct.ToString(), False)
        g_DebugLog.WriteText("CallingVersion = " & m_CallingVersion.ToString(), False)
        g_DebugLog.WriteText("LicenseSource = " & m_LicenseSource.ToString(), False)
        g_DebugLog.WriteText("FailureReason = " & m_FailureReason.ToString(), False)
        g_DebugLog.WriteText("FailureReasonExtraInfo = " & m_FailureReasonExtraInfo, False)
        g_DebugLog.WriteText("Signature = " & m_Signature, False)
        g_DebugLog.WriteText("LicenseProduct = " & m_LicenseProduct.ToString(), False)
        g_DebugLog.WriteText("LicenseVersion = " & m_LicenseVersion.ToString(), False)
        g_DebugLog.WriteText("Edition = " & m_Edition.ToString(), False)
        g_DebugLog.WriteText("LicenseType = " & m_LicenseType.ToString(), False)
        g_DebugLog.WriteText("SerialNumber = " & m_SerialNumber, False)
        g_DebugLog.WriteText("IsBroken = " & m_IsBroken, False)
        g_DebugLog.WriteText("IsDisabled = " & m_IsDisabled, False)
        g_DebugLog.WriteText("ActivationStatus = " & m_ActivationStatus.ToString(), False)
        g_DebugLog.WriteText("CanBeCheckedOut = " & m_CanBeCheckedOut, False)
        g_DebugLog.WriteText("ActivationID = " & m_ActivationID, False)
        g_DebugLog.WriteText("FulfillmentID = " & m_FulfillmentID, False)
        g_DebugLog.WriteText("ExpirationDate = " & m_ExpirationDate.ToString(), False)
        g_DebugLog.WriteText("CustomLicenseName = " & m_CustomLicenseName, False)
        g_DebugLog.WriteText("CertificatePath = " & m_CertificatePath, False)
        g_DebugLog.WriteText("NetworkConnectionName = " & m_NetworkConnectionName, False)
        g_DebugLog.WriteText("MaxBorrowDays = " & m_MaxBorrowDays, False)
        g_DebugLog.WriteText("MaintenanceExpirationDate = " & m_MaintenanceExpirationDate.ToString, False)
        g_DebugLog.WriteText("MaintenanceLastAllowedVersion = " & m_MaintenanceLastAllowedVersion.ToString, False)
        g_DebugLog.WriteText("PermissionsByProduct = " & String.Join(Environment.NewLine, m_PermissionsByProduct), False)
        ' Network type and user count are logged only when the library runs as a network
        ' server.
        If g_LibraryMode = LibraryMode.NetworkServer Then
            g_DebugLog.WriteText("ServerNetworkType = " & m_ServerNetworkType.ToString, False)
            g_DebugLog.WriteText("ServerNumUsers = " & m_ServerNumUsers, False)
        End If
        ' Without a header a divider ends the block instead of an IndentSubtract, matching the
        ' conditional header write at the top.
        If p_HeaderDescription IsNot Nothing Then g_DebugLog.IndentSubtract() Else g_DebugLog.WriteDivider(False)
    End Sub

    '*********************************************************************************************************************************************************
    '  PalFlexInfo
    '
    '  Returns the raw infromation that was obtained by the wrapper.
    '*********************************************************************************************************************************************************
    Public ReadOnly Property PalFlexInfo() As PalFlexServerLicenseInfo
        Get
            Return m_PalFlexInfo
        End Get
    End Property
    '*********************************************************************************************************************************************************
    '  CallingProduct
    '
    '  Returns what product the license was checked out for
    '*********************************************************************************************************************************************************
    Public ReadOnly Property CallingProduct() As Product
        Get
            Return m_CallingProduct
        End Get
    End Property
    '*********************************************************************************************************************************************************
    '  CallingVersion
    '
    '  Returns the product version number the license was checked out for
    '*********************************************************************************************************************************************************
    Public ReadOnly Property CallingVersion() As VersionInfo
        Get
            Return m_CallingVersion
        End Get
    End Property
    '*********************************************************************************************************************************************************
    '  IsBroken
    '
    '  Returns whether or not the license was mishandled and thus broken
    '*********************************************************************************************************************************************************
    Public ReadOnly Property IsBroken() As Boolean
        Get
            Return m_IsBroken
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  LicenseSource
    ' 
    '  Returns the license where the license was obtained from (either the local machine or the local network)
    '*********************************************************************************************************************************************************
    Public ReadOnly Property LicenseSource() As LicenseSource
        Get
            Return m_LicenseSource
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  FailureReason
    ' 
    '  Returns the reason why the license checkout attempt failed, if it did
    '*********************************************************************************************************************************************************
    Public ReadOnly Property FailureReason() As FailureReason
        Get
            Return m_FailureReason
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  FailureReasonExtraInfo 
    ' 
    '  Returns extra info associated with FailureReason
    '*********************************************************************************************************************************************************
    Public ReadOnly Property FailureReasonExtraInfo() As String
        Get
            Return m_FailureReasonExtraInfo
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  Signature
    ' 
    '  Returns the license signature
    '*********************************************************************************************************************************************************
    Public ReadOnly Property Signature() As String
        Get
            Return m_Signature
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  LicenseProduct
    ' 
    '  Returns what product the permission was given for
    '*********************************************************************************************************************************************************
    Public ReadOnly Property LicenseProduct() As Product
        Get
            Return m_LicenseProduct
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  LicenseVersion
    ' 
    '  Returns the product version number as either a license or a maintenance number, depending on what is being checked
    '*********************************************************************************************************************************************************
    Public ReadOnly Property LicenseVersion() As VersionInfo
        Get
            Return m_LicenseVersion
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  Edition
    '
    '  Returns the product edition
    '*********************************************************************************************************************************************************
    Public ReadOnly Property Edition() As ProductEdition
        Get
            Return m_Edition
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  LicenseType
    '
    '  Returns the product license type
    '*********************************************************************************************************************************************************
    Public ReadOnly Property LicenseType() As ProductLicenseType
        Get
            Return m_LicenseType
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  SerialNumber
    '
    '  Returns the product serial number
    '  This has been deprecated in PalFlex 2020 in favor of ActivatorTrustCode
    '*********************************************************************************************************************************************************
    Public ReadOnly Property SerialNumber() As String
        Get
            Return m_SerialNumber
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  CanBeCheckedOut
    '
    '  Returns whether permissions are available to check out the license
    '*********************************************************************************************************************************************************
    Public ReadOnly Property CanBeCheckedOut() As Boolean
        Get
            Return m_CanBeCheckedOut
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  ActivationStatus
    ' 
    '  Returns if the license is activated
    '*********************************************************************************************************************************************************
    Public ReadOnly Property ActivationStatus() As ActivationStatus
        Get
            Return m_ActivationStatus
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  ActivationID
    '
    '  Returns activation ID
    '*********************************************************************************************************************************************************
    Public ReadOnly Property ActivationID() As String
        Get
            Return m_ActivationID
        End Get
    End Property

    '********************************************************************************************************************************************************** 
    '  FulfillmentID 
    ' 
    '  Returns fulfillment ID    
    '**********************************************************************************************************************************************************
    Public ReadOnly Property FulfillmentID() As String
        Get
            Return m_FulfillmentID
        End Get
    End Property

    '********************************************************************************************************************************************************** 
    '  ExpirationDate 
    ' 
    '  Returns license expiration date
    '********************************************************************************************************************************************************** 
    Public ReadOnly Property ExpirationDate() As Date
        Get
            Return m_ExpirationDate
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  MaintenanceExpirationDate
    ' 
    '  Returns maintenance expiration date
    '*********************************************************************************************************************************************************
    Public ReadOnly Property MaintenanceExpirationDate() As Date
        Get
            Return m_MaintenanceExpirationDate
        End Get
    End Property

    '********************************************************************************************************************************************************* 
    '  MaintenanceLastAllowedVersion
    ' 
    '  Return last allowed version under this maintenance
    '********************************************************************************************************************************************************* 
    Public ReadOnly Property MaintenanceLastAllowedVersion() As VersionInfo
        Get
            Return m_MaintenanceLastAllowedVersion
        End Get
    End Property

    '**********************************************************************************************************************************************************
    '  CustomLicenseName
    ' 
    '  Returns the custom license name info
    '**********************************************************************************************************************************************************
    Public ReadOnly Property CustomLicenseName() As String
        Get
            Return m_CustomLicenseName
        End Get
    End Property
    '**********************************************************************************************************************************************************
    '  CertificatePath
    '
    '  Returns a path to the certificate file
    '**********************************************************************************************************************************************************
    Public ReadOnly Property CertificatePath() As String
        Get
            Return m_CertificatePath
        End Get
    End Property
    '*********************************************************************************************************************************************************
    '  NetworkConnectionName
    ' 
    '  Returns the network "connection name" specified when the license was activated.
    '*********************************************************************************************************************************************************
    Public ReadOnly Property NetworkConnectionName() As String
        Get
            Return m_NetworkConnectionName
        End Get
    End Property

    '********************************************************************************************************************************************************** 
    '  MaxBorrowDays 
    ' 
    '  Returns the maximum permitted borrow/activation length
    '********************************************************************************************************************************************************** 
    Public ReadOnly Property MaxBorrowDays() As Integer
        Get
            Return m_MaxBorrowDays
        End Get
    End Property
    '**********************************************************************************************************************************************************
    '  ServerNumUsers
    ' 
    '  Returns the number of allowed users for server licenses
    '**********************************************************************************************************************************************************
    Public ReadOnly Property ServerNumUsers() As Integer
        Get
            Return m_ServerNumUsers
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  ServerNetworkType 
    ' 
    '  Returns the server network type
    '*********************************************************************************************************************************************************
    Public ReadOnly Property ServerNetworkType() As ServerNetworkType
        Get
            Return m_ServerNetworkType
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  PermissionsByProduct
    ' 
    '  Returns permissions which are available for each product
    '*********************************************************************************************************************************************************
    Public ReadOnly Property PermissionsByProduct() As Dictionary(Of Product, ProductPermissions)
        Get
            ' Returns the dictionary held by this license itself, so changes made by a caller
            ' show in later permission descriptions.
            Return m_PermissionsByProduct
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  LicenseSystem 
    ' 
    '  Returns the LicenseSystem this license belongs to
    '*********************************************************************************************************************************************************
    Public ReadOnly Property LicenseSystem() As LicenseSystem

        Get
            'If we failed to get the license, there is no license system
            If Not PalFlexInfo.CanBeCheckedOut Then Return Core.LicenseSystem.None

            'Otherwise get it from the activation ID / serial number
            Try

                ' Cryptlex is recognised by activation ID format. Anything else, including an
                ' ID whose format check throws, counts as PalFlex. None is returned earlier,
                ' before any ID check, when the license cannot be checked out.
                Return If(CryptlexLicenseUtilities.CheckActivationIdFormat(ActivationID), LicenseSystem.Cryptlex, LicenseSystem.PalFlex)

            Catch ex As Exception
                Return LicenseSystem.PalFlex

            End Try

        End Get

    End Property
    '*********************************************************************************************************************************
    '  LicenseSystemOfActivationID
    '
    '  Returns the license system of the activation ID
    '*********************************************************************************************************************************
    Public ReadOnly Property LicenseSystemOfActivationID() As LicenseSystem
        Get
            ' Unlike LicenseSystem, this ignores CanBeCheckedOut and has no Catch. It never
            ' returns None, and a throwing format check reaches the caller.
            Return If(CryptlexLicenseUtilities.CheckActivationIdFormat(ActivationID), LicenseSystem.Cryptlex, LicenseSystem.PalFlex)
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  CallingProductDescription
    ' 
    '  Returns the product (SB Server, CF2, etc) product description
    '*********************************************************************************************************************************************************
    Public ReadOnly Property CallingProductDescription() As String
        Get
            ' Server-mode licenses have no calling product, so the description is empty and
            ' the unset calling version is never formatted.
            If m_CallingProduct = Core.Product.Unknown Then Return ""
            Return ProductInfo.ProductName(m_CallingProduct) & " " & m_CallingVersion.ToString()
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  LicenseVersionDescription
    ' 
    '  Returns the product version (like "2") as a string
    '*********************************************************************************************************************************************************
    Public ReadOnly Property LicenseVersionDescription() As String
        Get
            ' Trailing zero parts are dropped: 2.0.0 gives "2" and 2.1.0 gives "2.1". A
            ' nonzero revision keeps a zero minor, so 2.0.3 gives "2.0.3".
            Dim Description As String = m_LicenseVersion.MajorVersion
            If m_LicenseVersion.MinorVersion <> 0 Or m_LicenseVersion.Revision <> 0 Then Description &= "." & m_LicenseVersion.MinorVersion
            If m_LicenseVersion.Revision <> 0 Then Description &= "." & m_LicenseVersion.Revision
            Return Description
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  LicenseDescription() 
    ' 
    '  Returns a description of the license.  This is used in the SBS serial number dialog.
    '*********************************************************************************************************************************************************
    Public ReadOnly Property LicenseDescription(Optional ByVal p_FullDescription As Boolean = False) As String
        Get
            Dim Description As String

            'Print out the product name and version info
            If m_LicenseProduct <> Core.Product.Unknown Then
                ' When the license product is unknown the calling product name is used
                ' instead; in server mode that is Unknown as well.
                Description = ProductInfo.FullProductName(m_LicenseProduct, g_Context.Language, m_Edition)
            Else
                Description = ProductInfo.ProductName(m_CallingProduct)
            End If

            'Print the version
            If m_Edition <> ProductEdition.None And Not ProductInfo.IsRepackagedEdition(m_Edition) And m_LicenseProduct <> Core.Product.Match_Deep And m_Edition <> ProductEdition.Reserved Then

                ' The edition name is skipped for an Unknown or Reserved edition, for
                ' repackaged editions and for Match_Deep. The condition above uses And, so
                ' every part is evaluated.
                Description &= " - " & ProductInfo.EditionName(m_Edition, g_Context.Language)
            End If

            'Print the license system 
            If LicenseSystem = LicenseSystem.PalFlex AndAlso Not p_FullDescription Then Description &= " (" & m_StringServer.ResourceString("Legacy") & ")"

            'Print the rest of the sclection only on full description
            If p_FullDescription Then

                'Add license type if the license is not a normal "Regular" license 
                Dim Info As String = ""
                ' The license type goes first without a leading space. Later parts each start
                ' with a space, and the Trim below removes the leading one when the type is
                ' omitted.
                If m_LicenseType <> ProductLicenseType.Regular Then Info &= ProductInfo.LicenseTypeName(m_LicenseType, g_Context.Language)
                Select Case m_LicenseSource
                    Case LicenseSource.TrustedStorage, LicenseSource.Registry
                        Select Case m_ActivationStatus
                            Case ActivationStatus.None : 'Do nothing
                            Case ActivationStatus.Galvator : Info &= " " & m_StringServer.ResourceString("Activated")
                            Case ActivationStatus.Enterprise : Info &= " " & m_StringServer.ResourceString("Enterprise")
                            Case ActivationStatus.Borrowed : Info &= " " & m_StringServer.ResourceString("Borrowed")
                        End Select
                    Case LicenseSource.Certificate : Info &= " " & m_StringServer.ResourceString("Certificate")
                    Case LicenseSource.ConcurrentNetwork
                        ' A borrowed concurrent license is described as borrowed rather than
                        ' as concurrent.
                        If m_ActivationStatus = ActivationStatus.Borrowed Then
                            Info &= " " & m_StringServer.ResourceString("Borrowed")
                        Else
                            Info &= " " & m_StringServer.ResourceString("ConcurrentNetwork")
                        End If
                End Select

                'Identification
                If Not m_Client And Not String.IsNullOrEmpty(m_ActivationID) Then
                    'For activated CF3/SB 3 or higher licenses and concurrent network licenses, we simply display the activation ID as the identifier
                    Info &= " " & m_ActivationID
                ElseIf Not String.IsNullOrEmpty(m_SerialNumber) AndAlso IsNumeric(m_SerialNumber) Then
                    'For really old activated licenses and product line licenses, we display the serial number
                    Info &= " " & m_StringServer.ResourceString("SerialNumber", m_SerialNumber)
                End If

                'Add on the number of users
                If Not m_Client Then
                    ' Exactly one user takes the singular text. Every other count, including
                    ' 0, uses the N form with the count inserted.
                    If m_ServerNumUsers = 1 Then
                        Select Case m_ServerNetworkType
                            Case ServerNetworkType.Concurrent : Info &= " " & m_StringServer.ResourceString("NumUsers_1Concurrent")
                            Case ServerNetworkType.Enterprise : Info &= " " & m_StringServer.ResourceString("NumUsers_1Enterprise")
                            Case Else : Info &= " " & m_StringServer.ResourceString("NumUsers_1Generic")
                        End Select
                    Else
                        Select Case m_ServerNetworkType
                            Case ServerNetworkType.Concurrent : Info &= " " & m_StringServer.ResourceString("NumUsers_NConcurrent", m_ServerNumUsers)
                            Case ServerNetworkType.Enterprise : Info &= " " & m_StringServer.ResourceString("NumUsers_NEnterprise", m_ServerNumUsers)
                            Case Else : Info &= " " & m_StringServer.ResourceString("NumUsers_NGeneric", m_ServerNumUsers)
                        End Select
                    End If
                End If

                'Expiration date
                If m_ExpirationDate < Date.Today Then
                    ' Dates before today are shown as expired, later dates before 1/1/9999 as
                    ' expiring, and exactly 1/1/9999 as permanent. 1/2/9999 and 1/3/9999 fall
                    ' through all three tests and add no expiration text.
                    Info &= " " & m_StringServer.ResourceString("ExpirationDate_Expired", m_ExpirationDate)
                ElseIf m_ExpirationDate < #1/1/9999# Then
                    Info &= " " & m_StringServer.ResourceString("ExpirationDate_Expires", m_ExpirationDate)
                ElseIf m_ExpirationDate = #1/1/9999# Then
                    Info &= " " & m_StringServer.ResourceString("ExpirationDate_Permanent", m_ExpirationDate)
                End If

                'Disabled
                If m_IsDisabled Then
                    Info &= " " & m_StringServer.ResourceString("Disabled")
                End If

                'Add on whether the license is mishandled/broken
                If m_IsBroken Then Info &= " " & m_StringServer.ResourceString("Broken")

                'Add all the additional information to the license name
                Info = Info.Trim()
                ' Parentheses are added only when some detail remains after trimming.
                If Info <> "" Then Description &= " (" & Info & ")"

                'Add a permission description
                Dim PermissionDescription As String = MakePermissionDescription(False)
                ' An empty permission description, as when there is no Package entry, adds no
                ' second line.
                If PermissionDescription <> "" Then Description &= vbCrLf & PermissionDescription

            End If

            'Return the license name
            Return Description
        End Get
    End Property
    '*********************************************************************************************************************************************************
    '  MakePermissionDescription
    ' 
    '  Return a string describing the allowed products.
    '*********************************************************************************************************************************************************
    Friend Function MakePermissionDescription(ByVal p_MultiLine As Boolean) As String
        Dim PermissionDescription As String = ""
        Dim PermissionsPackage As ProductPermissions
        ' A description is built only when a Package entry exists with permissions above
        ' Unknown; otherwise the result is an empty string.
        If m_PermissionsByProduct.TryGetValue(Core.Product.Package, PermissionsPackage) Then
            If PermissionsPackage > ProductPermissions.Unknown Then

                Dim IncludeString As String
                Dim ExcludeString As String

                'Get just the product permissions
                'Regular licenses end up in this routine because licenses checked out through the allocator are turned into
                'regular licenses
                IncludeString = ""
                ' In this single-line If both statements after the colon are conditional. Only
                ' when a loyalty pack is present are the packs included in the edition masked
                ' out of the package permissions.
                If PackFeatureUtil.HasLoyaltyPack(PermissionsPackage) Then Dim Loyalties = PackFeatureUtil.GetPackCodesIncludedInEdition(Edition) : PermissionsPackage = PermissionsPackage And Not Loyalties   'We don't always have the correct file list, remove extras

                'Include string.
                For Each ProductPermission As ProductPermissions In [Enum].GetValues(GetType(ProductPermissions)) 'for each declared ProductPermissions Enum constant (only) -- Type is extracted from the argument 
                    ' HasFlag with a zero value is always true, so the > 0 test keeps
                    ' zero-valued members out of the list. Enum.GetValues returns declared
                    ' members only, so undeclared bits set in PermissionsPackage are never
                    ' named.
                    If ProductPermission > 0 AndAlso PermissionsPackage.HasFlag(ProductPermission) Then
                        ' Multi-line output starts every entry, the first one included, with a
                        ' line break and " - ". Single-line output separates entries with ";
                        ' ".
                        If p_MultiLine Then IncludeString &= vbCrLf & " - " Else If IncludeString <> "" Then IncludeString &= "; "
                        IncludeString &= ProductInfo.ProductPermissionName(ProductPermission, g_Context.Language)

                        'Exclude products that we are exluding
                        ExcludeString = ""
                        ' For each included permission, products from General upward whose own
                        ' permissions lack that flag are listed as exclusions right after it.
                        For Each Product As Product In m_PermissionsByProduct.Keys
                            Dim Permissions As ProductPermissions
                            If Product >= Core.Product.General AndAlso m_PermissionsByProduct.TryGetValue(Product, Permissions) Then
                                If Not Permissions.HasFlag(ProductPermission) Then
                                    If ExcludeString <> "" Then ExcludeString &= "; "
                                    ExcludeString &= ProductInfo.ProductName(Product)
                                End If
                            End If
                        Next
                        If ExcludeString <> "" Then ExcludeString = " " & m_StringServer.ResourceString("ProductPermissionsToExclude", ExcludeString)
                        IncludeString &= ExcludeString

                    End If
                Next

                ' Reached even when no flag matches, which gives the include text with an
                ' empty list.
                PermissionDescription = m_StringServer.ResourceString("ProductPermissionsToInclude", IncludeString)
            End If
        End If
        Return PermissionDescription
    End Function

    '*********************************************************************************************************************************************************
    '  MakeExpirationDescription
    ' 
    '  Create a string describing the given expiration date
    '*********************************************************************************************************************************************************
    Private Function MakeExpirationDescription(ByVal p_ExpirationDate As Date) As String
        Dim Description As String
        ' 1/1/9999 marks a permanent date; 1/2/9999 and 1/3/9999 both mean the date is
        ' unknown.
        If p_ExpirationDate = #1/1/9999# Then
            Description = m_StringServer.ResourceString("NonePermanentExpiration")
        ElseIf p_ExpirationDate = #1/2/9999# Or p_ExpirationDate = #1/3/9999# Then
            Description = m_StringServer.ResourceString("UnknownExpiration")
        Else
            ' VB's Date to String conversion formats the date for the current culture.
            Description = p_ExpirationDate
            ' Both dates passed here have no time part, so TotalDays is a whole number and
            ' truncation loses nothing. A date three days ahead gives 3.
            Dim DaysRemaining As Integer = CInt(Math.Truncate(p_ExpirationDate.Subtract(Date.Today).TotalDays))
            If DaysRemaining > 1 Then
                Description &= " " & m_StringServer.ResourceString("NDaysRemaining", CStr(DaysRemaining))
            ElseIf DaysRemaining = 1 Then
                Description &= " " & m_StringServer.ResourceString("1DayRemaining")
            ElseIf DaysRemaining = 0 And m_CanBeCheckedOut Then
                Description &= " " & m_StringServer.ResourceString("ExpiresToday")
            ElseIf DaysRemaining <= 0 Then
                ' On the expiration day itself, 0 days remaining shows ExpiresToday only when
                ' the license can be checked out; otherwise it falls through to here.
                ' CanBeCheckedOut decides this for maintenance dates as well.
                Description &= " " & m_StringServer.ResourceString("Expired")
            End If
        End If
        Return Description
    End Function
    '*********************************************************************************************************************************************************
    '  ExpiresInLessThanXDays
    ' 
    '  Returns if the license expires in less than X days 
    '*********************************************************************************************************************************************************
    Public ReadOnly Property ExpiresInLessThanXDays(ByVal p_Days As Integer) As Boolean
        Get
            ' Permanent and unknown marker dates never count as expiring soon.
            If m_ExpirationDate = #1/2/9999# Or m_ExpirationDate = #1/1/9999# Or m_ExpirationDate = #1/3/9999# Then Return False
            ' An already expired license returns False; IsExpired reports that case.
            If m_ExpirationDate < Date.Today Then Return False
            ' A license expiring in 3 days gives 3 < 7 for p_Days = 7, so True. One expiring
            ' today gives 0, which is True for any positive p_Days.
            Return (m_ExpirationDate - Date.Today).TotalDays < p_Days
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  IsExpired
    ' 
    '  Returns if the license is expired or not
    '*********************************************************************************************************************************************************
    Public ReadOnly Property IsExpired() As Boolean
        Get
            If m_ExpirationDate = #1/2/9999# Or m_ExpirationDate = #1/1/9999# Or m_ExpirationDate = #1/3/9999# Then Return False
            ' Strictly before today, so the license is not expired during its expiration day.
            Return m_ExpirationDate < Date.Today
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  LicenseExpirationDescription 
    ' 
    '  Creates a string with expiration information, like "March 7, 2007 (3 days remaining)"
    '*********************************************************************************************************************************************************
    Public ReadOnly Property LicenseExpirationDescription() As String
        Get
            Return MakeExpirationDescription(m_ExpirationDate)
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  MaintenanceExpirationDescription
    ' 
    '  Creates a string with maintenance expiration information, like "March 7, 2007 (3 days remaining)"
    '*********************************************************************************************************************************************************
    Public ReadOnly Property MaintenanceExpirationDescription() As String
        Get
            Return MakeExpirationDescription(m_MaintenanceExpirationDate)
        End Get
    End Property


    '**********************************************************************************************************************************************************
    '  ServerNumActivatedUsers
    ' 
    '  Returns the number of active users for server licenses
    '**********************************************************************************************************************************************************
    Public ReadOnly Property ServerNumActivatedUsers() As Integer
        Get
            ' Only a server-mode license from a NetworkServer source has activated users to
            ' count; all others report 0.
            If m_Client Then Return 0
            If m_LicenseSource <> LicenseSource.NetworkServer Then Return 0
            Return PalNetSvrUtil.PNS8_GetActivatedLicenseCountVB(m_PalFlexInfo)
        End Get
    End Property

    '*********************************************************************************************************************************************************
    '  DeactivatableOnUninstall
    ' 
    '  Returns whether or not the license is deactivatable on uninstall 
    '  CryptleX trial ID are not deactivatable in the same way as other licenses (you can reuse the trial ID even after deactivation)
    '*********************************************************************************************************************************************************
    Public ReadOnly Property DeactivatableOnUninstall As Boolean
        Get
            ' Cryptlex trial IDs are excluded first, since a trial ID can be reused even after
            ' deactivation.
            If CryptlexLicenseUtilities.CheckActivationIdIsTrial(ActivationID) Then Return False
            ' Requires an expiration strictly after today, so on its expiration day a license
            ' is neither expired nor deactivatable. And is used, so every condition is
            ' evaluated.
            Return m_LicenseSource = LicenseSource.NetworkServer And m_ActivationStatus = ActivationStatus.Galvator And m_ExpirationDate > Date.Today And Not m_IsDisabled

        End Get
    End Property
    '*********************************************************************************************************************************************************
    '  ReturnableOnUninstall
    ' 
    '  Returns whether or not the license is returnable on uninstall (license going back into allocator)
    '*********************************************************************************************************************************************************
    Public ReadOnly Property ReturnableOnUninstall As Boolean
        Get
            Select Case LicenseSystemOfActivationID
                ' Borrowed PalFlex licenses are returnable from trusted storage, the registry
                ' or a concurrent network source. Cryptlex allows only a concurrent network
                ' source. Both need an expiration after today and a license that is not
                ' disabled.
                Case LicenseSystem.PalFlex : Return (m_LicenseSource = LicenseSource.TrustedStorage Or m_LicenseSource = LicenseSource.Registry Or m_LicenseSource = LicenseSource.ConcurrentNetwork) And m_ActivationStatus = ActivationStatus.Borrowed And m_ExpirationDate > Date.Today And Not m_IsDisabled
                Case LicenseSystem.Cryptlex : Return m_LicenseSource = LicenseSource.ConcurrentNetwork And m_ActivationStatus = ActivationStatus.Borrowed And m_ExpirationDate > Date.Today And Not m_IsDisabled
                Case Else
                    ' LicenseSystemOfActivationID returns only Cryptlex or PalFlex, so this
                    ' branch is reached only if that property starts returning another value.
                    Throw New IndexOutOfRangeException("LicenseSystem")
            End Select


        End Get
    End Property


End Class
