Imports System.IO
Imports System.Net
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>
''' Holds one activation, renewal, trial or deactivation request and carries it out in one of two
''' ways: online through the FulfillAutomaticRequest methods, or offline through
''' SaveManualRequestFile followed later by LoadManualResponseFile. Each public entry point
''' dispatches to a PalFlex or a Cryptlex variant according to LicenseSystem, which is derived from
''' the current activation ID. Between the save and the load steps of a manual request, the request
''' can be persisted in the registry.
''' </summary>
Friend Class ActivationRequest

    ''' <summary>
    ''' Supplies the localized messages returned by ValidateActivationID, ValidateRenewalCode and
    ''' ActivatedLicenseAllowsProductToRun.
    ''' </summary>
    Private m_StringServer As New StringServer(LocalizedStringCategory.Licensing, "DT.Licensing_ActivationRequest", g_Context.Language)

    Private m_RequestType As ActivationRequestType
    ''' <summary>
    ''' Can be Nothing. GetPendingManualRequest creates requests with no calling license.
    ''' Deactivation, ValidateRenewalCode and the renewal-code-to-activation-ID mapping all
    ''' dereference it, so they need it set.
    ''' </summary>
    Private m_CallingLicense As License
    ''' <summary>
    ''' True once the request has been written to, or read from, the registry value PendingRequest.
    ''' ClearPendingRequest sets it back to False.
    ''' </summary>
    Private m_PendingManualRequest As Boolean
    ''' <summary>
    ''' The only storage for the activation ID. It is Nothing when the ID is blank, so every reader
    ''' of DefinitionString needs an ID to have been set first.
    ''' </summary>
    Private m_ParsedActivationID As ParsedActivationID
    Private m_RenewalCode As String
    ''' <summary>
    ''' Only meaningful in NetworkServer mode. It is persisted, logged and passed to the
    ''' concurrent-network PalFlex calls only there.
    ''' </summary>
    Private m_NumberOfUsers As Integer
    ''' <summary>
    ''' Set only by the constructor, and only for a trial extension.
    ''' </summary>
    Private m_TrialID As String
    ' store context separately, as can be manually provided as a setting..
    Private m_Context As Galvator.DT.Core.ProductContext

    ''' <summary>
    ''' Both trial request types get the fixed activation ID "CryptlexTrial" through the
    ''' ActivationID setter, so that ID is parsed like any other. For a trial extension, p_Context
    ''' must be supplied. Its Language is dereferenced inside the Try, so a missing context surfaces
    ''' as a PalException rather than a bare null reference.
    ''' </summary>
    Public Sub New(p_RequestType As ActivationRequestType, p_CallingLicense As License, Optional p_Context As ProductContext = Nothing)
        m_RequestType = p_RequestType
        m_CallingLicense = p_CallingLicense
        m_PendingManualRequest = False
        m_ParsedActivationID = Nothing
        m_RenewalCode = Nothing
        m_NumberOfUsers = 0
        m_Context = p_Context

        If p_RequestType = ActivationRequestType.LicenseCryptlexTrialActivation Or p_RequestType = ActivationRequestType.LicenseCryptlexTrialExtension Then
            ActivationID = "CryptlexTrial"
        End If
        If p_RequestType = ActivationRequestType.LicenseCryptlexTrialExtension Then
            Dim l_ID As String

            ' Any failure while fetching the trial ID is rethrown as a PalException, keeping only
            ' the inner message text.
            Try
                l_ID = PalCrypt.PCT8_CryptlexTrialId(p_Context.Language)
            Catch ex As Exception
                Throw New PalException("Error trying to obtain the trial ID: " & ex.Message)
            End Try
            ' A successful call that yields no ID still fails construction, so a trial-extension
            ' request never exists without a TrialID.
            If String.IsNullOrEmpty(l_ID) Then
                Throw New PalException("Trial ID is blank.")
            End If
            TrialID = l_ID

        End If

    End Sub

    ''' <summary>
    ''' Rebuilds a request persisted by PersistAsPendingManualRequest. It returns Nothing when no
    ''' value is stored and on every parse or filter failure; each failure is logged rather than
    ''' thrown. The default product value of -2 switches the product filter off.
    ''' </summary>
    Public Shared Function GetPendingManualRequest(Optional ByVal p_CallingProduct As Galvator.DT.Core.Product = CType(-2, Galvator.DT.Core.Product)) As ActivationRequest

        Dim l_NumberOfUsers As Integer
        Try

            ' A missing registry value reads as the empty default, which means there is no pending
            ' request.
            Dim l_RequestDefinitionString As String = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.LocalMachine), "PendingRequest", "")
            If String.IsNullOrEmpty(l_RequestDefinitionString) Then Return Nothing

            ' Example: in NetworkServer mode, "3;10;XYZ" splits into type 3, 10 users and ID
            ' "XYZ". In client modes the value has only the type and the ID. The token count must
            ' match the mode in which the value was written.
            Dim l_Tokens() As String = Split(l_RequestDefinitionString, ";")
            Dim l_TokenCount As Integer = l_Tokens.Count

            Dim l_RequestType As ActivationRequestType
            Dim l_ActivationID As String
            If g_LibraryMode = LibraryMode.NetworkServer Then
                If l_TokenCount <> 3 Then
                    Throw New System.Exception("Bad Request Format")
                Else
                    ' CType from String parses the numeric text of the enum value. Non-numeric
                    ' text throws and ends in the Catch.
                    l_RequestType = CType(l_Tokens(0), ActivationRequestType)
                    ' The implicit String-to-Integer conversion throws on non-numeric text, which
                    ' is also handled by the Catch.
                    l_NumberOfUsers = l_Tokens(1)
                    l_ActivationID = l_Tokens(2)
                End If
            Else
                If l_TokenCount <> 2 Then
                    Throw New System.Exception("Bad Request Format")
                Else
                    l_RequestType = CType(l_Tokens(0), ActivationRequestType)
                    l_ActivationID = l_Tokens(1)
                End If
            End If

            If p_CallingProduct <> -2 Then
                Dim l_ParsedActivationID As ParsedActivationID = ParsedActivationID.Create(l_ActivationID)
                ' An ID whose parsed Product is -1 passes for any calling product. An ID that
                ' fails to parse ends in the Catch and yields Nothing.
                If l_ParsedActivationID.Product <> p_CallingProduct And l_ParsedActivationID.Product <> -1 Then Throw New System.Exception("Product not relevant")
            End If

            ' The object initializer runs after the constructor and assigns the private fields
            ' directly. The request comes back flagged as pending, with no calling license.
            Return New ActivationRequest(l_RequestType, Nothing) With {.ActivationID = l_ActivationID, .m_NumberOfUsers = l_NumberOfUsers, .m_PendingManualRequest = True}

        Catch ex As Exception
            g_DebugLog.WriteText("Error parsing pending activation request: " & ex.Message, False)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Writes "type;" plus, on a network server, "users;" plus the ID definition string. For
    ''' example, type 1 with 5 users and ID "XYZ" is stored as "1;5;XYZ". An activation ID must be
    ''' set first, or DefinitionString is read from Nothing.
    ''' </summary>
    Public Sub PersistAsPendingManualRequest()
        Dim l_RequestDefinitionString As String = CInt(m_RequestType) & ";"

        If g_LibraryMode = LibraryMode.NetworkServer Then
            l_RequestDefinitionString &= m_NumberOfUsers & ";"
        End If
        l_RequestDefinitionString &= m_ParsedActivationID.DefinitionString
        RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.LocalMachine), "PendingRequest", l_RequestDefinitionString)

        m_PendingManualRequest = True
    End Sub

    ''' <summary>
    ''' Removes the persisted value so that GetPendingManualRequest returns Nothing afterwards. It
    ''' is also called when a Cryptlex response turns out to be unusable.
    ''' </summary>
    Public Sub ClearPendingRequest()
        RegistryUtil.DeleteValue(g_Context.RootRegistryKey(RegistryBranch.LocalMachine), "PendingRequest")
        m_PendingManualRequest = False
    End Sub

    Public ReadOnly Property RequestType As ActivationRequestType
        Get
            Return m_RequestType
        End Get
    End Property

    ''' <summary>
    ''' True for every type except deactivation, because both trial types count as activations here.
    ''' </summary>
    Public ReadOnly Property IsActivationOrRenewal As Boolean
        Get
            Return (m_RequestType = ActivationRequestType.LicenseActivation Or m_RequestType = ActivationRequestType.LicenseRenewal Or m_RequestType = ActivationRequestType.LicenseCryptlexTrialActivation Or m_RequestType = ActivationRequestType.LicenseCryptlexTrialExtension)
        End Get
    End Property

    Public ReadOnly Property CallingLicense As License
        Get
            Return m_CallingLicense
        End Get
    End Property

    Public ReadOnly Property PendingManualRequest As Boolean
        Get
            Return m_PendingManualRequest
        End Get
    End Property

    ''' <summary>
    ''' Reading the property returns the parsed form's DefinitionString, so the value read back is
    ''' whatever ParsedActivationID.Create produced from the input. Null, empty or whitespace input
    ''' clears the ID, which makes LicenseSystem report None.
    ''' </summary>
    Public Property ActivationID As String
        Get
            If m_ParsedActivationID Is Nothing Then Return Nothing
            Return m_ParsedActivationID.DefinitionString
        End Get
        Set(value As String)
            If String.IsNullOrWhiteSpace(value) Then
                m_ParsedActivationID = Nothing
            Else
                m_ParsedActivationID = ParsedActivationID.Create(value)
            End If
        End Set
    End Property

    Public Property TrialID As String
        Get
            Return m_TrialID
        End Get
        Set(value As String)
            m_TrialID = value
        End Set
    End Property

    Public Property RenewalCode As String
        Get
            Return m_RenewalCode
        End Get
        Set(value As String)
            ' Setting the same value again, or Nothing over Nothing, exits early so the activation
            ' ID is not recomputed.
            If value Is Nothing And m_RenewalCode Is Nothing Then Exit Property
            If value IsNot Nothing AndAlso m_RenewalCode IsNot Nothing AndAlso value = m_RenewalCode Then Exit Property

            m_RenewalCode = value

            ' If a renewal code has been entered, set the activation ID to that of the calling license transformed
            If CallingLicense IsNot Nothing Then
                ' The new activation ID is derived from the calling license's current ID combined
                ' with the renewal code. If that ID does not parse, the request's ActivationID is
                ' left as it was. Without a calling license, only the code is stored.
                Dim l_ParsedCurrentActivationID As ParsedActivationID = ParsedActivationID.Create(m_CallingLicense.ActivationID)
                If l_ParsedCurrentActivationID IsNot Nothing Then
                    Me.ActivationID = l_ParsedCurrentActivationID.GetUpdatedActivationIDFromRenewalCode(value)
                End If
            End If
        End Set
    End Property

    Public Property NumberOfUsers As Integer
        Get
            Return m_NumberOfUsers
        End Get
        Set(value As Integer)
            m_NumberOfUsers = value
        End Set
    End Property

    ''' <summary>
    ''' Recomputed on every read from the current ActivationID. Blank gives None, an ID in the
    ''' Cryptlex format gives CryptLex, and anything else gives PalFlex. All three dispatchers
    ''' ignore None, so such a request does nothing.
    ''' </summary>
    Public ReadOnly Property LicenseSystem As LicenseSystem
        Get
            If String.IsNullOrWhiteSpace(ActivationID) Then
                Return Core.LicenseSystem.None
            ElseIf CryptlexLicenseUtilities.CheckActivationIdFormat(ActivationID) Then
                Return Core.LicenseSystem.CryptLex
            Else
                Return Core.LicenseSystem.PalFlex
            End If
        End Get
    End Property

    ''' <summary>
    ''' Returns Nothing when the ID is acceptable, or a localized message otherwise. Checks run in
    ''' order and the first failing one wins, because each failure throws and the single Catch
    ''' returns the message.
    ''' </summary>
    Public Function ValidateActivationID(p_ActivationID As String) As String

        ' Invoking this always throws, so control never continues after a failed check. That is
        ' why l_ParsedID can be dereferenced after the Nothing test below.
        Dim l_StandardError As Action(Of String) =
            Sub(p_PartialResourceKey As String)
                Throw New Exception(m_StringServer.ResourceString(p_PartialResourceKey, Nothing, Nothing, Nothing))
            End Sub

        Try
            If String.IsNullOrEmpty(p_ActivationID) Then l_StandardError.Invoke("EnterYourActivationID")

            ' Re-entering the calling license's own PalFlex ID, compared case-insensitively, is
            ' rejected as already in use. The check is skipped when the calling license uses
            ' Cryptlex.
            If m_CallingLicense IsNot Nothing Then
                If Not String.IsNullOrEmpty(m_CallingLicense.ActivationID) Then
                    If m_CallingLicense.LicenseSystemOfActivationID = Core.LicenseSystem.PalFlex Then
                        If p_ActivationID.Equals(m_CallingLicense.ActivationID, StringComparison.InvariantCultureIgnoreCase) Then l_StandardError.Invoke("IDAlreadyInUse")
                    End If
                End If
            End If

            Dim l_ParsedID As ParsedActivationID = ParsedActivationID.Create(p_ActivationID)

            If l_ParsedID Is Nothing Then
                ' Distinguishes a renewal code typed where a full ID is expected. For example,
                ' "A123456" (no dash, starting with an uppercase A) gets CannotUseRenewalCode,
                ' while "XYZ-1" gets InvalidActivationID.
                If Not p_ActivationID.Contains("-") And p_ActivationID.StartsWith("A") Then
                    l_StandardError.Invoke("CannotUseRenewalCode")
                Else
                    l_StandardError.Invoke("InvalidActivationID")
                End If
            End If

            ' On a network server, the ID's licensing system must match the server's current view
            ' tab, and the ID must be a server ID. On a client, it must be a client ID.
            Select Case l_ParsedID.LicenseSystem

                Case Core.LicenseSystem.PalFlex
                    If g_LibraryMode = LibraryMode.NetworkServer Then
                        If g_NetworkServer.ViewMode = ServerViewMode.Cryptlex Then l_StandardError.Invoke("FlexeraActivationIdUsedOnCryptlexTab")
                        If Not l_ParsedID.IsAppropriateForServer Then l_StandardError.Invoke("StandaloneClientIDBeingUsedOnServer")
                    Else
                        If Not l_ParsedID.IsAppropriateForClient Then l_StandardError.Invoke("NetworkServerIDBeingUsedOnClient")
                    End If

                Case Core.LicenseSystem.CryptLex
                    If g_LibraryMode = LibraryMode.NetworkServer Then
                        If g_NetworkServer.ViewMode = ServerViewMode.Flexera Then l_StandardError.Invoke("CryptlexActivationIdUsedOnFlexeraTab")
                        If Not l_ParsedID.IsAppropriateForServer Then l_StandardError.Invoke("StandaloneClientIDBeingUsedOnServer")
                    Else
                        If Not l_ParsedID.IsAppropriateForClient Then l_StandardError.Invoke("NetworkServerIDBeingUsedOnClient")
                    End If
                    ' Cryptlex IDs are accepted at this point. The version, product, enterprise,
                    ' virtual-machine and Windows-server checks below apply only to PalFlex IDs.
                    Return Nothing

                Case Else
                    ' A parsed ID with no licensing system is reported through the Catch, using
                    ' this exception's message.
                    Throw New System.ArgumentOutOfRangeException("LicenseSystem")

            End Select

            ' ****TEMPORARY****
            If g_LibraryMode = LibraryMode.NetworkServer Then
                ' A server accepts major versions up to 8, while a client requires exactly 8. For
                ' example, a version 7 ID passes on a server but fails on a client, and a version
                ' 9 ID fails on both.
                If l_ParsedID.MajorVersion > 8 Then l_StandardError.Invoke("IDForLaterVersionOnServer")
            Else
                If l_ParsedID.MajorVersion <> 8 Then l_StandardError.Invoke("IDForDifferentVersion")
            End If
            ' ****TEMPORARY****

            ' check product/library match
            If m_CallingLicense IsNot Nothing Then
                ' A mismatch with the calling product is allowed only when the ID's product is -1.
                If m_CallingLicense.CallingProduct <> l_ParsedID.Product Then
                    If l_ParsedID.Product <> -1 Then
                        l_StandardError.Invoke("IDForDifferentProduct")
                    End If
                End If
            End If

            ' Safe here, as variants will be part of LossLicense model after renewal or activation
            If l_ParsedID.LicenseModel = LicenseModel.ServerEnterprise Then l_StandardError.Invoke("IDForEnterpriseNetwork")

            ' Check that OS is not machine type not allowed
            If l_ParsedID.VirtualMachinesNotAllowed Then
                ' IDs flagged as not allowed on virtual machines fail when the current system is
                ' detected as one. After this comes the PROTECTDS standalone check, which rejects
                ' Windows Server operating systems.
                If LicenseUtilities.CurrentlySystemIsVirtualMachine Then l_StandardError.Invoke("LicenseCantRunOnVirtualMachine")
            End If

            ' PROTECTDS only
            If l_ParsedID.Product = Core.Product.PROTECTDS AndAlso l_ParsedID.LicenseModel = LicenseModel.Standalone Then
                ' Check that we are not on a Windows server O/S (prevent simultaneous trials)
                If OSUtil.IsWindowsServer Then l_StandardError.Invoke("IDMayNotBeActivatedOnWindowsServerOS")
            End If

            ' Every applicable check passed.
            Return Nothing
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Accepts codes only in the form "A…" of at least 7 characters. When p_AllowFullActivationID
    ''' is True, other input is treated as a full activation ID and returns ValidateActivationID's
    ''' result instead. A calling license with an activation ID is required for the final
    ''' comparison.
    ''' </summary>
    Public Function ValidateRenewalCode(ByVal p_RenewalCode As String, ByVal p_AllowFullActivationID As Boolean) As String

        ' Canonical utility function for validating a renewal code

        Dim l_StandardError As Action(Of String) =
            Sub(p_PartialResourceKey As String)
                Throw New Exception(m_StringServer.ResourceString(p_PartialResourceKey, Nothing, Nothing, Nothing))
            End Sub


        Try
            ' Uppercasing comes first, so "a123456" is checked as "A123456". Both the StartsWith
            ' test and the suffix test are therefore case-insensitive with respect to user input.
            p_RenewalCode = p_RenewalCode.ToUpperInvariant

            If String.IsNullOrEmpty(p_RenewalCode) Then l_StandardError.Invoke("EnterSubscriptionRenewalCode")

            If Not p_RenewalCode.StartsWith("A") Then
                If p_AllowFullActivationID Then
                    Return Me.ValidateActivationID(p_RenewalCode)
                Else
                    l_StandardError.Invoke("InvalidSubscriptionRenewalCode")
                End If
            End If

            ' For example, "A12345" (6 characters) is rejected, while "A123456" passes this check.
            If p_RenewalCode.Length < 7 Then l_StandardError.Invoke("InvalidSubscriptionRenewalCode")

            Dim l_ActivationIDEndingWithNewRenewal As String = m_CallingLicense.ActivationID.ToUpperInvariant
            ' A code equal to the calling license's current renewal suffix is rejected. For
            ' example, the ID "X-Y-A123456" with code "A123456" gives RenewalCodeMatch.
            If l_ActivationIDEndingWithNewRenewal.EndsWith("-" & p_RenewalCode) Then l_StandardError.Invoke("RenewalCodeMatch")

            Return Nothing
        Catch ex As Exception
            Return ex.Message
        End Try

    End Function

    ''' <summary>
    ''' Always starts from the portal URL with any query part removed. When p_IncludeQueryString is
    ''' True, the language is always appended. The serial number, activation ID, MAC address, user
    ''' and company are appended only when a calling license exists.
    ''' </summary>
    ReadOnly Property RenewalPortalURL(ByVal p_IncludeQueryString As Boolean) As String
        Get

            'ENG-3517 GDPR : 
            ' Do not alter this URL as it's also being used by PDS viewer
            Dim l_URI As String = WebUtil.GetHTTP(GalvatorHTTP.LicensingRenewalPortal, Language.English, False).Split("?")(0)
            If Not p_IncludeQueryString Then Return l_URI

            ' ENG-4260
            Dim l_QueryString As String = "lang=" & Localization.LanguageAbbreviation(Globals.g_Context.Language)

            If m_CallingLicense IsNot Nothing Then  ' Only offer query string parameters if we have an underlying active license (renewal)

                Dim l_ActivationID As String = m_CallingLicense.ActivationID
                ' A license with no activation ID is reported as "Certificate" if it has a
                ' certificate path, otherwise as "Unknown".
                If String.IsNullOrEmpty(l_ActivationID) Then
                    If String.IsNullOrEmpty(m_CallingLicense.CertificatePath) Then
                        l_ActivationID = "Unknown"
                    Else
                        l_ActivationID = "Certificate"
                    End If
                End If

                Dim l_MAC As String = If(g_FlexNetMacAddress = "", "Unknown", g_FlexNetMacAddress)
                Dim l_User As String = ""
                Dim l_Company As String = ""

                ' A server takes the registered user and company from the shared context. A client
                ' reads them from the current user's registry key for the calling product at major
                ' version 8.
                If g_LibraryMode = LibraryMode.NetworkServer Then
                    l_User = g_Context.RegisteredUser
                    l_Company = g_Context.RegisteredCompany
                Else
                    ' get it from the registry
                    Dim l_RegistryKey As String = ProductInfo.RootRegistryKey(m_CallingLicense.CallingProduct, 8, RegistryBranch.CurrentUser)
                    ' Registry.GetValue returns Nothing when the key is missing and "" when the
                    ' value is missing. The IsNullOrEmpty tests below turn both into "Unknown".
                    l_User = Microsoft.Win32.Registry.GetValue(l_RegistryKey, "Registered Name", "")
                    l_Company = Microsoft.Win32.Registry.GetValue(l_RegistryKey, "Registered Company", "")
                End If

                If String.IsNullOrEmpty(l_User) Then l_User = "Unknown"
                If String.IsNullOrEmpty(l_Company) Then l_Company = "Unknown"

                ' Every value is URL-encoded, so spaces or ampersands in names cannot break the
                ' query string.
                l_QueryString &= "&SN=" & WebUtility.UrlEncode(m_CallingLicense.SerialNumber)
                l_QueryString &= "&ActID=" & WebUtility.UrlEncode(l_ActivationID)
                l_QueryString &= "&Mac=" & WebUtility.UrlEncode(l_MAC)
                l_QueryString &= "&User=" & WebUtility.UrlEncode(l_User)
                l_QueryString &= "&Company=" & WebUtility.UrlEncode(l_Company)

            End If

            Return (l_URI & "?" & l_QueryString)
        End Get
    End Property


    ''' <summary>
    ''' Logs the request's fields, including the renewal code only for renewals and the user count
    ''' only on a server. With a header, the block is closed by IndentSubtract; without one, it ends
    ''' with a divider line.
    ''' </summary>
    Public Sub WriteObjectStateToLog(p_HeaderDescription As String)

        If p_HeaderDescription IsNot Nothing Then g_DebugLog.WriteText(p_HeaderDescription & ":", True)

        g_DebugLog.WriteText("RequestType = " & m_RequestType.ToString, False)
        g_DebugLog.WriteText("CallingLicense = " & If(m_CallingLicense Is Nothing, "Null", "Specified"), False)
        g_DebugLog.WriteText("PendingRequest = " & m_PendingManualRequest, False)
        g_DebugLog.WriteText("ActivationID = " & If(m_ParsedActivationID Is Nothing, "Null", m_ParsedActivationID.DefinitionString), False)

        If m_RequestType = ActivationRequestType.LicenseRenewal Then
            g_DebugLog.WriteText("RenewalCode = " & If(m_RenewalCode Is Nothing, "Null", m_RenewalCode), False)
        End If

        If g_LibraryMode = LibraryMode.NetworkServer Then
            g_DebugLog.WriteText("NumberOfUsers = " & m_NumberOfUsers, False)
        End If

        If p_HeaderDescription IsNot Nothing Then
            g_DebugLog.IndentSubtract()
        Else
            g_DebugLog.WriteDivider(False, False)
        End If

    End Sub

    ''' <summary>
    ''' Chooses the online path from the ID format. Nothing happens when there is no activation ID.
    ''' </summary>
    Public Sub FulfillAutomaticRequest()

        Select Case LicenseSystem
            Case Core.LicenseSystem.CryptLex
                FulfillAutomaticRequest_PalCrypt()
            Case Core.LicenseSystem.PalFlex
                FulfillAutomaticRequest_PalFlex()
        End Select

    End Sub

    ''' <summary>
    ''' Pings the licensing server before changing anything, so an unreachable server fails before
    ''' any activation state is touched.
    ''' </summary>
    Public Sub FulfillAutomaticRequest_PalFlex()
        ' Upon Entry: Requires an ActivationID or a RenewalCode (not both)
        ' Depending upon request type (see coding) & library mode, the license server is manipulated immediately.
        ' The requested activation id (if specified in-and-of-itself or updated by specifying a renewal code) will
        ' be cranked into License.Items via License.UpdateLicenseItemsFromAgent

        Globals.g_DebugLog.WriteFramedText("FulfillAutomaticRequest", True, True, False)
        Me.WriteObjectStateToLog(Nothing)

        ActAppUtil.PingGalvatorFlexServer()
        Globals.g_DebugLog.WriteText("Licensing server successfully pinged.", False)

        Select Case m_RequestType

            Case ActivationRequestType.LicenseActivation, ActivationRequestType.LicenseRenewal

                Select Case g_LibraryMode
                    Case LibraryMode.ClientSoftware
                        ' The license is activated first and only then selected as the license to
                        ' use, so a failed activation leaves the current selection unchanged.
                        ActAppUtil.AutomaticallyActivateLicese_ClientSoftware(m_ParsedActivationID.DefinitionString)
                        LicenseUtilities.SetLicenseToUse(m_ParsedActivationID.DefinitionString)
                    Case LibraryMode.ClientUninstaller
                        Throw New InvalidOperationException("Uninstaller not allowed to activate license.")
                    Case LibraryMode.NetworkServer
                        ' Concurrent-network activation also sends the requested number of users.
                        ActAppUtil.AutomaticallyActivateLicense_ConcurrentNetwork(m_ParsedActivationID.DefinitionString, m_NumberOfUsers)
                    Case Else
                        Throw New ArgumentOutOfRangeException("LibraryMode")
                End Select

            Case ActivationRequestType.LicenseDeactivation

                Try
                    ' Deactivation works on the calling license's fulfillment ID, so it requires a
                    ' calling license.
                    ActAppUtil.DeactivateLicense_Automatic(m_CallingLicense.FulfillmentID)
                Catch ex As Exception
                    If g_LibraryMode = LibraryMode.ClientSoftware Or g_LibraryMode = LibraryMode.ClientUninstaller Then
                        Try
                            ' On client builds, a failed deactivation tries to restore the calling
                            ' license by re-activating its ID. Errors from that attempt are
                            ' ignored so that the original failure is the one rethrown.
                            ActAppUtil.AutomaticallyActivateLicese_ClientSoftware(m_CallingLicense.ActivationID)
                        Catch ex2 As Exception
                            ' do nothing - maybe we've already deactivated this baby ..
                        End Try
                    End If
                    Throw ex
                End Try
                If g_LibraryMode = LibraryMode.ClientSoftware Or g_LibraryMode = LibraryMode.ClientUninstaller Then
                    ' Only after a successful client deactivation is the license-to-use choice
                    ' cleared for the calling license.
                    PalFlexEx.PFX8_ClearLicenseToUseByLicense(m_CallingLicense.PalFlexInfo)
                End If

            Case Else

                ' Trial request types are not handled on the PalFlex path and end here.
                Throw New ArgumentOutOfRangeException("RequestType")

        End Select

        Globals.g_DebugLog.WriteText("Automatic fulfillment completed.", False)

    End Sub

    ' ****CRYPTLEX****
    Public Sub FulfillAutomaticRequest_PalCrypt()
        ' Upon Entry: Requires an ActivationID or a RenewalCode (not both)
        ' Depending upon request type (see coding) & library mode, the license server is manipulated immediately.
        ' The requested activation id (if specified in-and-of-itself or updated by specifying a renewal code) will
        ' be cranked into License.Items via License.UpdateLicenseItemsFromAgent

        Globals.g_DebugLog.WriteFramedText("FulfillAutomaticRequest", True, True, False)
        Me.WriteObjectStateToLog(Nothing)

        ' Cryptlex counterpart of the PalFlex path. Unlike PalFlex, it also accepts both trial
        ' types and deactivates by this request's activation ID.
        CryptlexLicenseUtilities.PingCryptlexServer()
        Globals.g_DebugLog.WriteText("Licensing server successfully pinged.", False)

        Select Case m_RequestType

            Case ActivationRequestType.LicenseActivation, ActivationRequestType.LicenseRenewal, ActivationRequestType.LicenseCryptlexTrialActivation, ActivationRequestType.LicenseCryptlexTrialExtension

                Select Case g_LibraryMode
                    Case LibraryMode.ClientSoftware
                        CryptlexLicenseUtilities.ActivateLicese_Online_ClientSoftware(m_ParsedActivationID.DefinitionString)
                        Dim l_ErrorMessage As String = ""
                        ' On a client, an online activation is followed by a usability check. If
                        ' the activated license cannot run this product, the exception is raised
                        ' before SetLicenseToUse, so the license in use is not switched.
                        If Not ActivatedLicenseAllowsProductToRun(l_ErrorMessage) Then
                            Throw New ActivationCannotBeUsedException(l_ErrorMessage)
                        End If
                        CryptlexLicenseUtilities.SetLicenseToUse(m_ParsedActivationID.DefinitionString)
                    Case LibraryMode.ClientUninstaller
                        Throw New InvalidOperationException("Uninstaller not allowed to activate license.")
                    Case LibraryMode.NetworkServer
                        ' On a server, activation is not followed by a usability check or a
                        ' license-to-use change.
                        CryptlexLicenseUtilities.ActivateLicese_Online_NetworkServer(m_ParsedActivationID.DefinitionString)
                    Case Else
                        Throw New ArgumentOutOfRangeException("LibraryMode")
                End Select

            Case ActivationRequestType.LicenseDeactivation
                Try
                    Select Case g_LibraryMode
                        Case LibraryMode.ClientSoftware, LibraryMode.ClientUninstaller
                            ' Deactivation uses this request's own activation ID, while the
                            ' client-side rollback below re-activates the calling license's ID.
                            CryptlexLicenseUtilities.DeactivateLicese_Online_ClientSoftware(m_ParsedActivationID.DefinitionString)
                        Case LibraryMode.NetworkServer
                            CryptlexLicenseUtilities.DeactivateLicense_Online_NetworkServer(m_ParsedActivationID.DefinitionString)
                        Case Else
                            Throw New ArgumentOutOfRangeException("LibraryMode")
                    End Select
                Catch ex As Exception
                    If g_LibraryMode = LibraryMode.ClientSoftware Or g_LibraryMode = LibraryMode.ClientUninstaller Then
                        Try
                            CryptlexLicenseUtilities.ActivateLicese_Online_ClientSoftware(m_CallingLicense.ActivationID)
                        Catch ex2 As Exception
                            ' do nothing - maybe we've already deactivated this baby ..
                        End Try
                    End If
                    Throw ex
                End Try

                If g_LibraryMode = LibraryMode.ClientSoftware Or g_LibraryMode = LibraryMode.ClientUninstaller Then
                    ' The license-to-use choice is cleared only after a successful client
                    ' deactivation.
                    CryptlexLicenseUtilities.ClearLicenseToUse(m_CallingLicense.PalFlexInfo)
                End If

            Case Else

                Throw New ArgumentOutOfRangeException("RequestType")

        End Select

        Globals.g_DebugLog.WriteText("Automatic fulfillment completed.", False)

    End Sub
    ' ****CRYPTLEX****

    Public Function ManualActivationMachineConfigurationRequired() As Boolean

        ' What does this function actually do?  It sees whether the XML contains the evaluation string "<TRUSTEDID>1</TRUSTEDID>". 
        ' If it does not, manual activation machine configuration is required.

        g_DebugLog.WriteText("Check if manual activation machine configuration is required.", False)
        ' Probes by actually saving a manual request to PalActivation.xml in the temp folder,
        ' which runs SaveManualRequestFile with its side effects. It returns True when the
        ' expected marker is absent. Any exception is logged and returns False, and the Finally
        ' block deletes the temporary file in every case.
        Dim l_FilePath As String = StringUtil.AddTrailingString(Path.GetTempPath, "\") & "PalActivation.xml"

        Try
            ' save the request to an XML file
            SaveManualRequestFile(l_FilePath)

            ' Test whether configuration is required
            Dim l_FileContents As String = File.ReadAllText(l_FilePath).ToUpperInvariant

            ' The expected marker depends on product. For example, a Libraries ID must produce
            ' "<TRUSTEDID>5</TRUSTEDID>" and any other product "<TRUSTEDID>1</TRUSTEDID>". The
            ' file text is uppercased first, so tag case does not matter.
            Dim l_MachineConfiguredForEvaluationType As Integer
            If m_ParsedActivationID.Product = Core.Product.Libraries Then
                l_MachineConfiguredForEvaluationType = 5
            Else
                l_MachineConfiguredForEvaluationType = 1
            End If
            Dim l_MachineConfigurationVerificationString As String = "<TRUSTEDID>" & l_MachineConfiguredForEvaluationType & "</TRUSTEDID>"
            Return Not l_FileContents.Contains(l_MachineConfigurationVerificationString)
        Catch ex As Exception
            g_DebugLog.WriteText("Exception in ManualActivationMachineConfigurationRequired = " & ex.Message, False)
            Return False
        Finally
            File.Delete(l_FilePath)
        End Try

    End Function

    ''' <summary>
    ''' Chooses the request-file writer from the ID format. Nothing is written when there is no
    ''' activation ID.
    ''' </summary>
    Public Sub SaveManualRequestFile(p_FilePath As String)

        Select Case LicenseSystem
            Case Core.LicenseSystem.CryptLex
                SaveManualRequestFile_PalCrypt(p_FilePath)
            Case Core.LicenseSystem.PalFlex
                SaveManualRequestFile_PalFlex(p_FilePath)
        End Select

    End Sub

    ''' <summary>
    ''' Writes the offline request file for the PalFlex path. Activation and renewal need an
    ''' activation ID; deactivation needs a calling license.
    ''' </summary>
    Public Sub SaveManualRequestFile_PalFlex(p_FilePath As String)
        ' Upon Entry: Requires an ActivationID or a RenewalCode (not both)
        ' Further below, clears the in-use licenses (if an activation-abandonment is being undone)
        Globals.g_DebugLog.WriteFramedText("SaveManualRequestFile", True, True, False)
        Globals.g_DebugLog.WriteText("FilePath = " & p_FilePath, False)
        Me.WriteObjectStateToLog(Nothing)

        Select Case m_RequestType

            Case ActivationRequestType.LicenseActivation, ActivationRequestType.LicenseRenewal

                Select Case g_LibraryMode
                    Case LibraryMode.ClientSoftware
                        ActAppUtil.SaveManualActivationRequestFile_ClientSoftware(p_FilePath, m_ParsedActivationID.DefinitionString)
                    Case LibraryMode.ClientUninstaller
                        Throw New InvalidOperationException("Uninstaller not allowed to activate license.")
                    Case LibraryMode.NetworkServer
                        ' A concurrent-network request file also records the requested number of
                        ' users.
                        ActAppUtil.SaveManualActivationRequestFile_ConcurrentNetwork(p_FilePath, m_ParsedActivationID.DefinitionString, m_NumberOfUsers)
                    Case Else
                        Throw New ArgumentOutOfRangeException("LibraryMode")
                End Select

            Case ActivationRequestType.LicenseDeactivation

                ' For deactivation, the license-to-use choice is cleared as soon as the request
                ' file is written, before any response is loaded.
                ActAppUtil.SaveManualDeactivationRequestFile(p_FilePath, m_CallingLicense.FulfillmentID)

                If g_LibraryMode = LibraryMode.ClientSoftware Or g_LibraryMode = LibraryMode.ClientUninstaller Then
                    PalFlexEx.PFX8_ClearLicenseToUseByLicense(m_CallingLicense.PalFlexInfo)
                End If

            Case Else

                ' Trial request types cannot produce a PalFlex request file.
                Throw New ArgumentOutOfRangeException("RequestType")

        End Select

        Globals.g_DebugLog.WriteText("Manual request file created.", False)

    End Sub

    ' ****CRYPTLEX****
    Public Sub SaveManualRequestFile_PalCrypt(p_FilePath As String)
        ' Upon Entry: Requires an ActivationID or a RenewalCode (not both)
        ' Further below, clears the in-use licenses (if an activation-abandonment is being undone)
        Globals.g_DebugLog.WriteFramedText("SaveManualRequestFile", True, True, False)
        Globals.g_DebugLog.WriteText("FilePath = " & p_FilePath, False)
        ' Cryptlex counterpart of the request-file writer. It covers both trial types, and
        ' deactivation requests are keyed by this request's activation ID.
        Me.WriteObjectStateToLog(Nothing)

        Select Case m_RequestType

            Case ActivationRequestType.LicenseActivation, ActivationRequestType.LicenseRenewal, ActivationRequestType.LicenseCryptlexTrialActivation, ActivationRequestType.LicenseCryptlexTrialExtension
                Select Case g_LibraryMode
                    Case LibraryMode.ClientSoftware
                        CryptlexLicenseUtilities.ActivateLicense_OfflineRequest_ClientSoftware(m_ParsedActivationID.DefinitionString, p_FilePath)

                    Case LibraryMode.ClientUninstaller
                        Throw New InvalidOperationException("Uninstaller not allowed to activate license.")

                    Case LibraryMode.NetworkServer
                        CryptlexLicenseUtilities.ActivateLicense_OfflineRequest_ConcurrentNetwork(m_ParsedActivationID.DefinitionString, p_FilePath)

                    Case Else
                        Throw New ArgumentOutOfRangeException("LibraryMode")
                End Select

            Case ActivationRequestType.LicenseDeactivation
                Select Case g_LibraryMode
                    Case LibraryMode.ClientSoftware, LibraryMode.ClientUninstaller
                        CryptlexLicenseUtilities.DeactivateLicense_OfflineRequest_ClientSoftware(m_ParsedActivationID.DefinitionString, p_FilePath)
                        ' On client builds, the license-to-use choice is cleared right after the
                        ' deactivation request file is written. Server deactivation leaves it
                        ' untouched.
                        CryptlexLicenseUtilities.ClearLicenseToUse(m_CallingLicense.PalFlexInfo)

                    Case LibraryMode.NetworkServer
                        CryptlexLicenseUtilities.DeactivateLicense_OfflineRequest_ConcurrentNetwork(m_ParsedActivationID.DefinitionString, p_FilePath)

                    Case Else
                        Throw New ArgumentOutOfRangeException("LibraryMode")
                End Select

            Case Else
                Throw New ArgumentOutOfRangeException("RequestType")

        End Select

        Globals.g_DebugLog.WriteText("Manual request file created.", False)

    End Sub
    ' ****CRYPTLEX****

    Public Sub LoadManualResponseFile(p_FilePath As String)

        ' Chooses the response-file loader from the ID format. Nothing is loaded when there is no
        ' activation ID.
        Select Case LicenseSystem
            Case Core.LicenseSystem.CryptLex
                LoadManualResponseFile_PalCrypt(p_FilePath)
            Case Core.LicenseSystem.PalFlex
                LoadManualResponseFile_PalFlex(p_FilePath)
        End Select

    End Sub

    Public Sub LoadManualResponseFile_PalFlex(p_FilePath As String)
        ' Upon Entry: All preparatory work has been done, and an ActivationID has been arrived at 
        ' either through standard activation or renewal.
        ' After successful completion, the activation is committed immediately in the dynamic licensing library.
        ' This information returned by the underlying libary is gleaned from the Galvator License Server

        Globals.g_DebugLog.WriteFramedText("LoadManualResponseFile", True, True, False)
        Globals.g_DebugLog.WriteText("FilePath = " & p_FilePath, False)
        Me.WriteObjectStateToLog(Nothing)

        ' For the sake of testing convenience, the test harness accepts (various) manual response files
        ' from exports made in testing version 4.5 of the software (and above).  These export files may or 
        ' may not actually have had the uninstaller part of the libary loaded, whether or not the uninstaller
        ' is then or is not then loaded in this version advisedly; so unfortunately the existance of the 
        ' uninstaller part of the library or not in this call may be inaccurate.
        If g_LibraryMode = LibraryMode.ClientUninstaller And Me.m_RequestType <> ActivationRequestType.LicenseDeactivation Then
            ' The uninstaller may load only deactivation responses through this path.
            Throw New InvalidOperationException("Uninstaller not allowed to activate license.")
        End If

        ' The licensing library applies the response first. Reading the ID afterwards only affects
        ' which license this request refers to.
        ActAppUtil.LoadManualResponseFile(p_FilePath)

        If m_RequestType = ActivationRequestType.LicenseActivation Or m_RequestType = ActivationRequestType.LicenseRenewal Or m_RequestType = ActivationRequestType.LicenseCryptlexTrialActivation Or m_RequestType = ActivationRequestType.LicenseCryptlexTrialExtension Then
            ' The response file's activation ID replaces this request's ID only if
            ' ValidateActivationID accepts it. Otherwise, the ID chosen before the request was
            ' saved is kept and used for SetLicenseToUse below.
            Dim l_ActivationID As String = LicenseUtilities.ReadActivationIDFromManualResponseFile(p_FilePath)
            Globals.g_DebugLog.WriteText("ResponseFile ActivationID = " & l_ActivationID, False)
            ' use the response file's activation ID only if it validates
            If l_ActivationID IsNot Nothing AndAlso ValidateActivationID(l_ActivationID) Is Nothing Then ActivationID = l_ActivationID

            ' Only client software switches its license to use. A server applies the response
            ' without selecting a license.
            If g_LibraryMode = LibraryMode.ClientSoftware Then
                LicenseUtilities.SetLicenseToUse(m_ParsedActivationID.DefinitionString)
            End If
        End If

    End Sub

    ' ****CRYPTLEX****
    Public Sub LoadManualResponseFile_PalCrypt(p_FilePath As String)
        ' Upon Entry: All preparatory work has been done, and an ActivationID has been arrived at 
        ' either through standard activation or renewal.
        ' After successful completion, the activation is committed immediately in the dynamic licensing library.
        ' This information returned by the underlying libary is gleaned from the Galvator License Server

        Globals.g_DebugLog.WriteFramedText("LoadManualResponseFile", True, True, False)
        Globals.g_DebugLog.WriteText("FilePath = " & p_FilePath, False)
        ' Cryptlex counterpart of the response loader. Only activation-type responses (activation,
        ' renewal or either trial) are accepted.
        Me.WriteObjectStateToLog(Nothing)

        ' For the sake of testing convenience, the test harness accepts (various) manual response files
        ' from exports made in testing version 4.5 of the software (and above).  These export files may or 
        ' may not actually have had the uninstaller part of the libary loaded, whether or not the uninstaller
        ' is then or is not then loaded in this version advisedly; so unfortunately the existance of the 
        ' uninstaller part of the library or not in this call may be inaccurate.
        If (g_LibraryMode = LibraryMode.ClientUninstaller) OrElse (m_RequestType <> ActivationRequestType.LicenseActivation And m_RequestType <> ActivationRequestType.LicenseCryptlexTrialActivation And m_RequestType <> ActivationRequestType.LicenseCryptlexTrialExtension And m_RequestType <> ActivationRequestType.LicenseRenewal) Then
            ' Rejects the uninstaller, and also every deactivation request, with the same message.
            ' Offline Cryptlex deactivation is completed without loading a response through this
            ' path.
            Throw New InvalidOperationException("Uninstaller not allowed to activate license.")
        End If

        Select Case g_LibraryMode

            Case LibraryMode.ClientSoftware
                ' A client loads the response from the file alone, while a server also passes the
                ' activation ID.
                CryptlexLicenseUtilities.ActivateLicense_OfflineResponse_ClientSoftware(p_FilePath)

            Case LibraryMode.NetworkServer
                CryptlexLicenseUtilities.ActivateLicense_OfflineResponse_ConcurrentNetwork(m_ParsedActivationID.DefinitionString, p_FilePath)

            Case Else
                Throw New ArgumentOutOfRangeException("LibraryMode")

        End Select

        If m_RequestType = ActivationRequestType.LicenseActivation Or m_RequestType = ActivationRequestType.LicenseRenewal Or m_RequestType = ActivationRequestType.LicenseCryptlexTrialActivation Or m_RequestType = ActivationRequestType.LicenseCryptlexTrialExtension Then
            If g_LibraryMode = LibraryMode.ClientSoftware Then
                Dim l_ErrorMessage As String = ""
                ' As with online activation, a client checks that the activated license can run
                ' this product.
                If Not ActivatedLicenseAllowsProductToRun(l_ErrorMessage) Then
                    ' The persisted pending request is cleared before throwing, so
                    ' GetPendingManualRequest does not offer this unusable activation again.
                    ClearPendingRequest()
                    Throw New ActivationCannotBeUsedException(l_ErrorMessage)
                End If
                CryptlexLicenseUtilities.SetLicenseToUse(m_ParsedActivationID.DefinitionString)
            End If
        End If

    End Sub
    ' ****CRYPTLEX****

    Public Function ActivatedLicenseAllowsProductToRun(ByRef p_ErrorMessage As String) As Boolean
        ' Builds a License from the Cryptlex license info for this activation ID and the current
        ' product's version (not beta), then checks whether it can be checked out. It needs
        ' m_Context and an activation ID. Any exception, including a missing context, returns
        ' True, so only a definite refusal blocks activation.
        Try
            ' get the license info for our activation ID
            Dim l_LicenseInfo As New PalFlexServerLicenseInfo
            PalCryptEx.PCT8_GetLicenseInfo2VB(m_Context.ProductName, m_ParsedActivationID.DefinitionString, l_LicenseInfo)

            ' make a license object for this
            Dim l_Version As New VersionInfo
            With l_Version
                .MajorVersion = CType(m_Context.Version.Major, Short)
                .MinorVersion = CType(m_Context.Version.Minor, Short)
                .Revision = CType(m_Context.Version.Revision, Short)
                .IsBeta = 0
            End With
            Dim l_Lic As New License(m_Context.Product, l_Version, l_LicenseInfo)

            ' if we can check this license out, life is good
            If l_Lic.CanBeCheckedOut Then Return True

            ' a license activated for @RISK gets its own error message
            If l_Lic.LicenseProduct = Core.Product.RISK AndAlso m_Context.Product <> Core.Product.RISK Then
                ' A RISK license activated from another product gets its own message. Both
                ' messages insert the current product name.
                p_ErrorMessage = m_StringServer.ResourceString("ActivatedAtRiskLicenseCannotBeUsedByX", m_Context.ProductName, Nothing, Nothing)
            Else
                p_ErrorMessage = m_StringServer.ResourceString("ActivatedLicenseCannotBeUsedByX", m_Context.ProductName, Nothing, Nothing)
            End If
            Return False
        Catch ex As Exception
            ' Failures while inspecting the license never block activation.
            Return True
        End Try
    End Function

End Class
