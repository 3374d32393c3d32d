Imports System.IO
Imports System.Net
Imports System.Text
Imports System.Web.Script.Serialization
Imports Galvator.DT.Core

''' <summary>
''' Cryptlex licensing. A client licence goes through the PalCrypt library; a network server
''' licence goes through the LexFloatServer REST interface at server:port, authorised by the
''' server's API key.
''' </summary>
Friend Class CryptlexLicenseUtilities

    ''' <summary>The activation ID a Cryptlex trial request carries.</summary>
    Private Const TRIAL_ACTIVATION_ID As String = "CryptlexTrial"
    Private Const CRYPTLEX_HOST As String = "https://api.cryptlex.com"
    ''' <summary>
    ''' Ten seconds, used both for the host probe and for every REST request to a server.
    ''' </summary>
    Private Const SERVER_TIMEOUT_MS As Integer = 10000

#Region "Machine"

    Public Shared Function RestrictedModeEnabled() As Boolean
        ' The library reports the mode as an integer; any nonzero value means enabled.
        Return PalCrypt.PCT8_GetRestrictedMode(g_Context.Language) <> 0
    End Function

    Public Shared Function GetHostName() As String
        Return PalCrypt.PCT8_GetHostName(g_Context.Language)
    End Function

    Public Shared Function GetMacAddress() As String
        Return PalCrypt.PCT8_GetMacAddress(g_Context.Language, True, True)
    End Function

    Public Shared Function GetMachineFingerprint() As String
        Return PalCrypt.PCT8_GetMachineFingerprint(g_Context.Language)
    End Function

#End Region

#Region "Activation IDs"

    Public Shared Function CheckActivationIdFormat(p_ActivationID As String) As Boolean
        Return PalCrypt.CheckActivationIdFormat(p_ActivationID)
    End Function

    Public Shared Function CheckActivationIdIsTrial(p_ActivationID As String) As Boolean
        ' The comparison ignores case, so any casing of the trial ID is recognised; a Nothing ID
        ' gives False.
        Return String.Equals(p_ActivationID, TRIAL_ACTIVATION_ID, StringComparison.OrdinalIgnoreCase)
    End Function

#End Region

#Region "Client software"

    ''' <summary>
    ''' Any answer from the Cryptlex host counts as reachable; no answer throws.
    ''' </summary>
    Public Shared Sub PingCryptlexServer()
        Dim l_Request As HttpWebRequest = CType(WebRequest.Create(GetCryptlexHost()), HttpWebRequest)
        ' HEAD fetches only the headers, so no page body is downloaded just to test reachability.
        l_Request.Method = "HEAD"
        l_Request.Timeout = SERVER_TIMEOUT_MS
        Try
            ' The response is closed at once so that its connection is released.
            l_Request.GetResponse().Close()
        Catch ex As WebException When ex.Response IsNot Nothing
            ' A WebException that carries a response means the host answered with an error status.
            ' That still proves it is reachable, so the response is closed and the method returns
            ' normally.
            ex.Response.Close()
        Catch ex As Exception
            ' Failures with no response, such as a timeout or a connection that cannot be made,
            ' become a displayable error naming the host.
            Throw New PalDisplayableException("The licensing server " & GetCryptlexHost() & " could not be reached: " & ex.Message, ex)
        End Try
    End Sub

    Public Shared Sub ActivateLicese_Online_ClientSoftware(p_ActivationID As String)
        g_DebugLog.WriteText("Cryptlex activation: " & p_ActivationID, False)
        PalCrypt.PCT8_ActivateLocalLicense(g_Context.Language, p_ActivationID)
    End Sub

    Public Shared Sub DeactivateLicese_Online_ClientSoftware(p_ActivationID As String)
        g_DebugLog.WriteText("Cryptlex deactivation: " & p_ActivationID, False)
        ' The activation ID is only written to the debug log; the library call receives just the
        ' language.
        PalCrypt.PCT8_DeactivateLocalLicense(g_Context.Language)
    End Sub

    Public Shared Sub SetLicenseToUse(p_ActivationID As String)
        g_DebugLog.WriteText("Setting Cryptlex License to Use: Activation ID = " & p_ActivationID, False)
        PalCrypt.PCT7_SetLicenseToUseByActivationId(p_ActivationID, 1)
    End Sub

    Public Shared Sub ClearLicenseToUse(p_LicenseInfo As PalFlexServerLicenseInfo)
        PalCryptEx.PCT8_ClearLicenseToUseByLicense(p_LicenseInfo)
    End Sub

    Public Shared Sub ActivateLicense_OfflineRequest_ClientSoftware(p_ActivationID As String, p_FilePath As String)
        PalCrypt.PCT8_ActivateLocalLicenseOfflineRequest(g_Context.Language, p_ActivationID, p_FilePath)
    End Sub

    Public Shared Sub DeactivateLicense_OfflineRequest_ClientSoftware(p_ActivationID As String, p_FilePath As String)
        g_DebugLog.WriteText("Cryptlex offline deactivation request: " & p_ActivationID, False)
        ' As with the online deactivation, the ID appears only in the log; the request file is
        ' written by the library.
        PalCrypt.PCT8_DeactivateLocalLicenseOfflineRequest(g_Context.Language, p_FilePath)
    End Sub

    Public Shared Sub ActivateLicense_OfflineResponse_ClientSoftware(p_FilePath As String)
        PalCrypt.PCT8_ActivateLocalLicenseOfflineResponse(g_Context.Language, p_FilePath)
    End Sub

    ''' <summary>
    ''' Runs a Cryptlex client command (arguments starting with "--") and returns its output.
    ''' </summary>
    Public Shared Function AdvancedCommand_Client(p_Context As ProductContext, p_Command As String) As String
        Dim l_Console As String() = Nothing
        Dim l_Errors As String() = Nothing
        Dim l_RC As Integer
        Try
            ' The console and error arrays may remain Nothing; JoinCommandOutput treats Nothing as
            ' empty.
            l_RC = PalCrypt.PCT8_AppActUtil(p_Command, l_Console, l_Errors)
        Catch ex As Exception
            ' An exception from the call is returned as text instead of thrown, so an advanced
            ' command always produces output to show.
            Return p_Command & ": " & ex.Message & vbCrLf
        End Try
        Return JoinCommandOutput(p_Command, l_RC, l_Console, l_Errors)
    End Function

#End Region

#Region "Network server"

    ''' <summary>The Cryptlex host a LexFloatServer synchronises with (its config.yml cryptlexHost).</summary>
    Public Shared Function GetCryptlexHost() As String
        Return CRYPTLEX_HOST
    End Function

    ''' <summary>
    ''' The product data file (DTS.dat) the LexFloatServer needs, as installed in the system
    ''' directory.
    ''' </summary>
    Public Shared Function GetProductData() As String
        ' The file name is joined to SystemDirectory with a backslash, so the directory is
        ' expected without a trailing one.
        Dim l_Path As String = g_Context.SystemDirectory & "\DTS.dat"
        ' A missing file fails here, with its path in the exception, before any read is attempted.
        If Not File.Exists(l_Path) Then Throw New FileNotFoundException("The Cryptlex product data file is missing.", l_Path)
        Return File.ReadAllText(l_Path)
    End Function

    Public Shared Function GetServerConfig(p_Server As String, p_Port As Integer) As CryptlexJSON_ServerConfig
        ' No API key is passed, so this request goes out without an Authorization header.
        Return ServerRequest(Of CryptlexJSON_ServerConfig)(p_Server, p_Port, Nothing, "GET", "server/config", Nothing)
    End Function

    Public Shared Function GetServerStats(p_Server As String, p_Port As Integer, p_ApiKey As String) As CryptlexJSON_LicenseStats
        Return ServerRequest(Of CryptlexJSON_LicenseStats)(p_Server, p_Port, p_ApiKey, "GET", "server/stats", Nothing)
    End Function

    Public Shared Function GetFloatingLicenses(p_Server As String, p_Port As Integer, p_ApiKey As String) As IEnumerable(Of CryptlexJSON_FloatingLicense)
        ' The server's JSON array is deserialised into a list and returned as a plain sequence.
        Return ServerRequest(Of List(Of CryptlexJSON_FloatingLicense))(p_Server, p_Port, p_ApiKey, "GET", "floating-licenses", Nothing)
    End Function

    Public Shared Function GetServerLicenseInfo(p_Server As String, p_Port As Integer, p_ApiKey As String) As CryptlexJSON_LicenseInfo
        Return ServerRequest(Of CryptlexJSON_LicenseInfo)(p_Server, p_Port, p_ApiKey, "GET", "server/license", Nothing)
    End Function

    Public Shared Sub ActivateLicese_Online_NetworkServer(p_ActivationID As String)
        ' The body sent is a JSON object whose key field holds the activation ID.
        ServerLicenseRequest("server/license/activate", p_ActivationID, Nothing)
    End Sub

    Public Shared Sub DeactivateLicense_Online_NetworkServer(p_ActivationID As String)
        ServerLicenseRequest("server/license/deactivate", p_ActivationID, Nothing)
    End Sub

    Public Shared Sub ActivateLicense_OfflineRequest_ConcurrentNetwork(p_ActivationID As String, p_FilePath As String)
        ' The server answers with JSON. Only its offlineRequest text is written, and it replaces
        ' any existing file at the path.
        File.WriteAllText(p_FilePath, ServerLicenseRequest("server/license/offline-activation-request", p_ActivationID, Nothing).offlineRequest)
    End Sub

    Public Shared Sub DeactivateLicense_OfflineRequest_ConcurrentNetwork(p_ActivationID As String, p_FilePath As String)
        File.WriteAllText(p_FilePath, ServerLicenseRequest("server/license/offline-deactivation-request", p_ActivationID, Nothing).offlineRequest)
    End Sub

    Public Shared Sub ActivateLicense_OfflineResponse_ConcurrentNetwork(p_ActivationID As String, p_FilePath As String)
        ' The response file's whole text is sent as offlineResponse, next to the activation ID.
        ServerLicenseRequest("server/license/offline-activation-response", p_ActivationID, File.ReadAllText(p_FilePath))
    End Sub

    ''' <summary>
    ''' Sends "[GET|POST] path" to the server's REST interface and returns the raw answer.
    ''' </summary>
    Public Shared Function AdvancedCommand_Server(p_Context As ProductContext, p_Command As String) As String
        ' Splits at the first space into at most two parts. "post server/license/activate" gives
        ' method POST, while "server/stats" alone falls back to GET.
        Dim l_Parts As String() = p_Command.Split(New Char() {" "c}, 2, StringSplitOptions.RemoveEmptyEntries)
        Dim l_Method As String = If(l_Parts.Length = 2, l_Parts(0).ToUpperInvariant, "GET")
        ' A leading slash is dropped, so "/server/stats" and "server/stats" reach the same URL.
        Dim l_Path As String = l_Parts(l_Parts.Length - 1).TrimStart("/"c)
        Try
            ' Uses the current server's name, Cryptlex port and API key. No body is sent, and the
            ' raw answer is returned without deserialising.
            Return SendServerRequest(g_NetworkServer.ServerName, g_NetworkServer.CryptlexPortNumber, g_NetworkServer.CryptlexApiKey, l_Method, l_Path, Nothing)
        Catch ex As Exception
            ' A failure is reported as text after the command, matching AdvancedCommand_Client.
            Return p_Command & ": " & ex.Message & vbCrLf
        End Try
    End Function

#End Region

#Region "Private"

    Private Shared Function JoinCommandOutput(p_Command As String, p_RC As Integer, p_Console As String(), p_Errors As String()) As String
        ' The first line names the command and its code, for example "cmd (return code 0)". Each
        ' output line follows, ending in CRLF.
        Dim l_Text As New StringBuilder(p_Command & " (return code " & p_RC & ")" & vbCrLf)
        ' Console lines come before error lines. A Nothing array adds nothing.
        For Each l_Line As String In If(p_Console, New String() {}).Concat(If(p_Errors, New String() {}))
            l_Text.Append(l_Line).Append(vbCrLf)
        Next
        Return l_Text.ToString
    End Function

    Private Shared Function ServerLicenseRequest(p_Path As String, p_ActivationID As String, p_OfflineResponse As String) As CryptlexJSON_OfflineRequest
        Dim l_Body As New Dictionary(Of String, String) From {{"key", p_ActivationID}}
        ' offlineResponse is added only for the offline activation response. The other calls send
        ' only the key, for example {"key":"ID"}.
        If p_OfflineResponse IsNot Nothing Then l_Body("offlineResponse") = p_OfflineResponse
        Return ServerRequest(Of CryptlexJSON_OfflineRequest)(g_NetworkServer.ServerName, g_NetworkServer.CryptlexPortNumber, g_NetworkServer.CryptlexApiKey,
                                                             "POST", p_Path, New JavaScriptSerializer().Serialize(l_Body))
    End Function

    Private Shared Function ServerRequest(Of T)(p_Server As String, p_Port As Integer, p_ApiKey As String, p_Method As String, p_Path As String, p_Body As String) As T
        ' The raw JSON is deserialised into T. JavaScriptSerializer matches its fields to the
        ' properties of T by name.
        Return New JavaScriptSerializer().Deserialize(Of T)(SendServerRequest(p_Server, p_Port, p_ApiKey, p_Method, p_Path, p_Body))
    End Function

    ''' <summary>
    ''' A failing answer throws with the server's message (CryptlexJSON_WebResponse) when it has
    ''' one.
    ''' </summary>
    Private Shared Function SendServerRequest(p_Server As String, p_Port As Integer, p_ApiKey As String, p_Method As String, p_Path As String, p_Body As String) As String
        Dim l_Request As HttpWebRequest = CType(WebRequest.Create("http://" & p_Server & ":" & p_Port & "/api/" & p_Path), HttpWebRequest)
        l_Request.Method = p_Method
        l_Request.Timeout = SERVER_TIMEOUT_MS
        l_Request.Accept = "application/json"
        ' The bearer header is added only when a key is given; GetServerConfig passes Nothing.
        If Not String.IsNullOrEmpty(p_ApiKey) Then l_Request.Headers.Add("Authorization", "Bearer " & p_ApiKey)
        If p_Body IsNot Nothing Then
            Dim l_Bytes As Byte() = Encoding.UTF8.GetBytes(p_Body)
            ' ContentType must be set before GetRequestStream, because HttpWebRequest refuses
            ' header changes once the body stream is open.
            l_Request.ContentType = "application/json"
            Using l_Stream As Stream = l_Request.GetRequestStream()
                ' The body is written as UTF-8 before GetResponse sends the request.
                l_Stream.Write(l_Bytes, 0, l_Bytes.Length)
            End Using
        End If
        Try
            ' Both the response and its reader are disposed once the whole body has been read as
            ' text.
            Using l_Response As WebResponse = l_Request.GetResponse(), l_Reader As New StreamReader(l_Response.GetResponseStream())
                Return l_Reader.ReadToEnd()
            End Using
        Catch ex As WebException When ex.Response IsNot Nothing
            Dim l_Message As String = ex.Message
            Using l_Reader As New StreamReader(ex.Response.GetResponseStream())
                Try
                    Dim l_Reply As CryptlexJSON_WebResponse = New JavaScriptSerializer().Deserialize(Of CryptlexJSON_WebResponse)(l_Reader.ReadToEnd())
                    ' The HTTP message is replaced only by a non-empty message from the server.
                    If l_Reply IsNot Nothing AndAlso Not String.IsNullOrEmpty(l_Reply.message) Then l_Message = l_Reply.message
                Catch
                    ' A reply that is not the server's JSON error keeps the HTTP message.
                End Try
            End Using
            ' This branch always throws, keeping the original WebException as the inner exception.
            Throw New PalDisplayableException(l_Message, ex)
        End Try
    End Function

#End Region

End Class
