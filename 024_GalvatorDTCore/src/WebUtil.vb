Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Web.Script.Serialization
Imports Cydavio.Telemetry.DataContracts

Public Class WebUtil

    Public Const HELP_SYSTEM_ROOT_PRODUCTION As String = "https://help-risk.vendor.example/v8_14/"
    Public Const HELP_SYSTEM_ROOT_TEST As String = "http://testhelp.oldvendor.example/v8_14/"
    Public Const WELCOME_SYSTEM_ROOT_PRODUCTION As String = "https://welcome.oldvendor.example/"
    Public Const WELCOME_SYSTEM_ROOT_TEST As String = "http://testwelcome.oldvendor.example/"
    ''' <summary>
    ''' This is 60 seconds, used as the default WebClient timeout in TryGetWebContent; the ping
    ''' check keeps its own 30-second default.
    ''' </summary>
    Public Const DEFAULT_WEBREQUEST_TIMEOUT_MILLISECONDS As Integer = 60000

    ''' <summary>Check to ensure we can connect to something on the web...</summary>
    ''' <param name="p_URL">The web location to try to attach to</param>
    ''' <param name="p_Timeout">The amount of time to wait before giving up on the response</param>
    ''' <returns>TRUE if we can connect to p_URL, FALSE otherwise</returns>
    ''' <remarks>Assumes proper formation of the URL.</remarks>
    Public Shared Function IsReachableWebHost(p_URL As String,
                                              Optional p_Timeout As Integer = 30000) As Boolean
        Try
            Dim l_uriTest As Uri = Nothing
            ' Relative or malformed URLs return False without any network traffic.
            If Not Uri.TryCreate(p_URL, UriKind.Absolute, l_uriTest) Then Return False
            Using l_ping = New System.Net.NetworkInformation.Ping()
                ' Only the host is pinged over ICMP; scheme, port and path play no part in the
                ' echo. Each attempt blocks for up to p_Timeout milliseconds.
                Try
                    If l_ping.Send(l_uriTest.Host, p_Timeout).Status = System.Net.NetworkInformation.IPStatus.Success Then Return True
                Catch ex As System.Net.NetworkInformation.PingException
                End Try
            End Using
            ' Without an echo reply, an HTTP HEAD request to the URL decides instead.
            Dim l_request As WebRequest = WebRequest.Create(l_uriTest)
            l_request.Proxy = Nothing
            l_request.Method = "HEAD"
            l_request.Timeout = p_Timeout
            Try
                Using l_response As WebResponse = l_request.GetResponse()
                    Return True
                End Using
            Catch ex As WebException When ex.Response IsNot Nothing
                ex.Response.Dispose()
                Return True
            End Try
        Catch
            ' Ping raises on an unresolvable host name or a network failure, and every such error
            ' counts as unreachable.
            Return False
        End Try
    End Function

#Region "TryGetWebImage"

    ''' <summary>Helper function to get the online welcome page images for a given Product/Version.</summary>
    ''' <param name="p_ImageURL">The URL representing a welcome page image.</param>
    ''' <param name="p_Image">The Bitmap representing the welcome page template image. (BY REFERENCE)</param>
    ''' <returns>T/F</returns>
    Public Shared Function TryGetWebImage(p_ImageURL As String, ByRef p_Image As Bitmap) As Boolean

        ' Check to ensure we CAN connect to the logo location...
        If Not IsReachableWebHost(p_ImageURL) Then
            Return False
        End If

        ' Reaching this point means the host answered a ping or an HTTP request within the 30-second default. The
        ' download itself runs with the WebRequest default timeout.
        Try
            Dim l_Result = False

            Using l_WebClient As New WebClient()

                ' Setting Proxy to Nothing bypasses the system proxy and connects directly.
                l_WebClient.Proxy = Nothing

                Using l_Reader As Stream = l_WebClient.OpenRead(p_ImageURL)
                    Using l_src As New Bitmap(l_Reader)
                        Dim l_bm As New Bitmap(l_src)
                        If l_bm IsNot Nothing Then
                            ' p_Image is assigned only on success; on any failure the caller's bitmap
                            ' is left as it was.
                            p_Image = l_bm
                            l_Result = True
                        End If
                    End Using
                End Using
            End Using

            Return l_Result
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "TryGetWebContent"

    ''' <summary>Helper function to get the online welcome page news content</summary>
    ''' <param name="p_URL">The URL representing the HTML page</param>
    ''' <param name="p_Content">The content of the news (or an exception) (BY REFERENCE)</param>
    ''' <param name="p_SecurityProtocol">The web protocol to use to access the specified resource.</param>
    ''' <returns>T/F</returns>
    Public Shared Function TryGetWebContent(p_URL As String,
                                            ByRef p_Content As String,
                                            Optional p_SecurityProtocol As SecurityProtocolType = SecurityProtocolType.SystemDefault,
                                            Optional p_Timeout As Integer = DEFAULT_WEBREQUEST_TIMEOUT_MILLISECONDS) As Boolean

        ' Check to ensure we CAN connect to the logo location...
        If Not IsReachableWebHost(p_URL) Then
            Return False
        End If

        Try
            Dim l_Result = False

            Using l_WebClient As New WebClientEx(WebClientEx.WebRequestMethod.Get)
                l_WebClient.Proxy = Nothing

                ' The timeout is in milliseconds, and 0 is not applied (see
                ' WebClientEx.GetWebRequest).
                l_WebClient.Timeout = p_Timeout
                ' ServicePointManager.SecurityProtocol applies to the whole process, so this
                ' assignment also governs later connections made through the .NET Framework
                ' networking stack, not only this download.
                ServicePointManager.SecurityProtocol = p_SecurityProtocol
                ' p_Content is assigned only if the download returns; on an exception it keeps the
                ' caller's value.
                p_Content = l_WebClient.DownloadString(p_URL)

                If p_Content IsNot Nothing Then
                    l_Result = True
                End If
            End Using

            Return l_Result
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Delegate Sub TryGetWebContentCallbackDelegate(p_status As Boolean, p_content As String)

    ''' <summary>
    ''' This is an Async Sub, so callers cannot await it or observe completion and learn the result
    ''' only through p_Callback. The callback may run on a thread-pool thread, so UI code must
    ''' marshal back before touching controls.
    ''' </summary>
    Public Shared Async Sub TryGetWebContentAsync(p_URL As String, p_Callback As TryGetWebContentCallbackDelegate, Optional p_SecurityProtocol As SecurityProtocolType = SecurityProtocolType.SystemDefault, Optional p_Timeout As Integer = DEFAULT_WEBREQUEST_TIMEOUT_MILLISECONDS)
        Await Task.Factory.StartNew(
            Sub()
                Dim l_content As String = String.Empty
                Dim l_result As Boolean
                Try
                    l_result = TryGetWebContent(p_URL, l_content, p_SecurityProtocol, p_Timeout)
                Catch
                    l_result = False
                Finally
                    ' Running in Finally makes the callback fire exactly once, whether or not the
                    ' download throws. On failure it receives False and the empty string set
                    ' above.
                    p_Callback.Invoke(l_result, l_content)
                End Try
            End Sub)
    End Sub

#End Region

#Region "OpenWebLocation"

    ''' <summary>Helper method to open a supplied Web location in the system's default browser.</summary>
    ''' <param name="p_WhichHTTP">The HTTP value.</param>
    ''' <param name="p_Language">(Optional) The language to use for localized help.</param>
    ''' <param name="p_UseTestVersion">(Optional) T/F to use the testing version of the resource</param>
    Public Shared Sub OpenWebLocation(p_WhichHTTP As GalvatorHTTP,
                               Optional p_Language As Language = Language.English,
                               Optional p_UseTestVersion As Boolean = False)
        ' Process.Start with a URL relies on shell execution, the .NET Framework default, to open
        ' it in the default browser.
        Process.Start(GetHTTP(p_WhichHTTP, p_Language, p_UseTestVersion))
    End Sub

    ''' <summary>Open a specific URL in the default browser.</summary>
    ''' <param name="p_URL">The Url to open</param>
    Public Shared Sub OpenWebLocation(p_URL As String)
        ' Only absolute, well-formed URLs reach Process.Start; anything else raises a displayable
        ' error instead of being handed to the shell.
        If Not Uri.IsWellFormedUriString(p_URL, UriKind.Absolute) Then
            Throw New PalDisplayableException($"Bad Url: {p_URL}")
        End If
        Process.Start(p_URL)
    End Sub

#End Region

#Region "GetHTTP"
    ''' <summary>Helper method to return a fully-qualified address to a supplied Galvator Web location.</summary>
    ''' <param name="p_WhichHTTP">The HTTP value.</param>
    ''' <param name="p_Language">(Optional) The language to use for localized help.</param>
    ''' <param name="p_UseTestVersion">(Optional) T/F to use the testing version of the resource</param>
    ''' <returns>A valid fully-qualified address to the supplied Galvator Web location.</returns>
    Public Shared Function GetHTTP(p_WhichHTTP As GalvatorHTTP,
                            Optional p_Language As Language = Language.English,
                            Optional p_UseTestVersion As Boolean = False) As String

        Dim result As String = Nothing

        ' The test flag switches only the help and welcome roots; every other address is the same
        ' in both modes.
        Dim helpSystemRoot As String = If(p_UseTestVersion, HELP_SYSTEM_ROOT_TEST, HELP_SYSTEM_ROOT_PRODUCTION)
        Dim welcomeSystemRoot As String = If(p_UseTestVersion, WELCOME_SYSTEM_ROOT_TEST, WELCOME_SYSTEM_ROOT_PRODUCTION)

        Select Case p_WhichHTTP
            Case GalvatorHTTP.GalvatorHomePage
                result = "https://vendor.example/"
            Case GalvatorHTTP.ProductsPage
                result = "https://vendor.example/products/"
            Case GalvatorHTTP.AtRISK
                result = "https://vendor.example/products/at-risk/"
            Case GalvatorHTTP.Evolver
                result = "https://vendor.example/products/decision-tools/evolver/"
            Case GalvatorHTTP.TrainingAndEvents
                result = "https://vendor.example/services/training/"
            Case GalvatorHTTP.Consulting
                result = "https://vendor.example/services/consulting/"
            Case GalvatorHTTP.CustomSolutions
                result = "https://vendor.example/services/custom-development/"
            Case GalvatorHTTP.Videos
                result = "https://vendor.example/resources/product-tutorials/"
            Case GalvatorHTTP.WhatsNew
                result = helpSystemRoot & "{LA}/Release-Notes.htm"
            Case GalvatorHTTP.Webinars
                result = "https://vendor.example/resources/webinars-events/"
            Case GalvatorHTTP.CustomerCaseStudies
                result = "https://vendor.example/resources/case-studies/"
            Case GalvatorHTTP.Models
                result = "https://vendor.example/resources/vendor-software-models/"
            Case GalvatorHTTP.EULA
                result = "https://vendor.example/legal-information/"
            Case GalvatorHTTP.Updates
                result = "https://community.vendor.example/s/dts-release-notes"
            Case GalvatorHTTP.AtRISKGuidedTour
                result = "https://vendor.example/resources/product-tutorials/risk-guided-tour-video/"
            Case GalvatorHTTP.AtRISKQuickStartTutorial
                result = "https://vendor.example/resources/product-tutorials/risk-quick-start-tutorial-videos/"
            Case GalvatorHTTP.EvolverGuidedTour
                result = "https://vendor.example/resources/product-tutorials/evolver-guided-tour-video/"
            Case GalvatorHTTP.EvolverQuickStartTutorial
                result = "https://vendor.example/resources/product-tutorials/evolver-quick-start-tutorial-videos/"
            Case GalvatorHTTP.FeatureRequest
                result = "https://feedback.vendor.example/dts"
            Case GalvatorHTTP.CapitalProjects
                result = "https://vendor.example/campaign/risk-predict-connector/"

            Case GalvatorHTTP.HelpLaunchPage
                result = helpSystemRoot & "{LA}/Default.htm"
            Case GalvatorHTTP.HelpAtRiskGettingStartedGuide
                result = helpSystemRoot & "{LA}/Guides/@RISK-Getting-Started-Guide.pdf"
            Case GalvatorHTTP.HelpAtRiskTransitionGuide
                result = helpSystemRoot & "{LA}/Guides/@RISK-Transition-Guide.pdf"
            Case GalvatorHTTP.HelpLicenseInstallationGuide
                result = helpSystemRoot & "{LA}/Guides/License-Installation-Guide.pdf"
            Case GalvatorHTTP.HelpAtRiskAutomationGuide
                result = helpSystemRoot & "{LA}/Guides/@RISK-Automation-Guide.pdf"
            Case GalvatorHTTP.HelpEvolverAutomationGuide
                result = helpSystemRoot & "{LA}/Guides/Evolver-Automation-Guide.pdf"

            Case GalvatorHTTP.Support
                result = "https://vendor.example/resources/support/"
            Case GalvatorHTTP.SupportRequest
                result = "https://community.vendor.example/s/decisiontools-suite-support"
            Case GalvatorHTTP.SupportKnowledgebase
                result = "https://community.vendor.example/s/DecisionTools-suite-knowledge-base"

            ' REPLACEMENT FORMAT PARAMETERS:
            ' PARAMETER [0] - welcome page image PRODUCT folder (lower case)
            ' PARAMETER [1] - welcome page image VERSION
            Case GalvatorHTTP.WelcomeNewsImage
                ' {0} and {1} are left for the caller to fill with String.Format; this function
                ' resolves only {LA} and {LQS}.
                result = "https://www.oldvendor.example/software/{0}welcome{1}/{0}welcome{1}.jpg"

            ' REPLACEMENT FORMAT PARAMETERS:
            ' PARAMETER [0] - product update page PRODUCT folder (lower case)
            ' PARAMETER [1] - product update page VERSION
            Case GalvatorHTTP.WelcomeNewsURL
                result = "https://www.oldvendor.example/software/{0}welcome{1}/"

            ' REPLACEMENT FORMAT PARAMETERS:
            ' PARAMETER [0] - product REDUCED name
            ' PARAMETER [1] - product version
            Case GalvatorHTTP.WelcomeNewsVersion
                ' {LA} is resolved inside this function before callers fill {0} and {1} with
                ' String.Format, because String.Format throws a FormatException on a non-numeric
                ' item such as {LA}.
                result = welcomeSystemRoot & "xml/{0}_{1}_{LA}.xml"

            ' REPLACEMENT FORMAT PARAMETERS:
            ' PARAMETER [0] - product REDUCED name
            ' PARAMETER [1] - product version
            Case GalvatorHTTP.WelcomeNewsContent
                result = welcomeSystemRoot & "welcome2.html?prod={0}&ver={1}&lang={LA}"

            Case GalvatorHTTP.WelcomeNews, GalvatorHTTP.News, GalvatorHTTP.NewsFeed
                result = welcomeSystemRoot
            Case GalvatorHTTP.None
                result = "https://vendor.example/"
            Case GalvatorHTTP.LearnMoreAtRisk
                result = "https://vendor.example/products/at-risk/"
            Case GalvatorHTTP.LearnMoreEvolver
                result = "https://vendor.example/products/decision-tools/evolver/"

            ' REPLACEMENT FORMAT PARAMETERS:
            ' PARAMETER [0] - welcome page image PRODUCT folder (lower case)
            ' PARAMETER [1] - banner number
            Case GalvatorHTTP.WelcomeBannerImage
                result = "https://www.oldvendor.example/software/{0}welcome/{0}banner{1}.jpg"
            Case GalvatorHTTP.WelcomeLeftBanner, GalvatorHTTP.WelcomeRightBanner,
                 GalvatorHTTP.WelcomeCarousel2, GalvatorHTTP.WelcomeCarousel3, GalvatorHTTP.WelcomeCarousel4,
                 GalvatorHTTP.WelcomeCarouselEvolver2, GalvatorHTTP.WelcomeCarouselEvolver3, GalvatorHTTP.WelcomeCarouselEvolver4
                result = welcomeSystemRoot & "banner/" & p_WhichHTTP.ToString() & ".html?lang={LA}"

            ' REPLACEMENT FORMAT PARAMETERS:
            ' PARAMETER [0] - product name (lower case)
            ' PARAMETER [1] - product major version
            Case GalvatorHTTP.WelcomeScreenHTML
                result = welcomeSystemRoot & "welcome.html?prod={0}&ver={1}&lang={LA}"
            Case GalvatorHTTP.WelcomeScreenHTML_OnLine
                result = welcomeSystemRoot & "welcome.html?prod={0}&ver={1}&lang={LA}&online=1"

            Case GalvatorHTTP.LicensingServiceRoot
                result = "https://service.oldvendor.example"
            Case GalvatorHTTP.LicensingRenewalPortal
                result = "https://vendor.example/contact/"
            Case GalvatorHTTP.LicensingManualActivation
                result = "https://activations.oldvendor.example/UserActivation{LQS}"
            Case GalvatorHTTP.LicensingOperationsServer
                result = "https://service.oldvendor.example/flexnet/services/ActivationService?wsdl"
            Case GalvatorHTTP.LicensingServiceCryptlex
                result = "https://app.cryptlex.com"
            Case GalvatorHTTP.LicensingManualActivationCryptlex
                result = "https://activation.vendor.example/file"

            Case Else
                ' Every GalvatorHTTP member needs a case here; an unmatched value throws rather
                ' than returning Nothing.
                Throw New ArgumentOutOfRangeException("WhichHTTP")
        End Select

        ' CHANGE CODES (PART 2)
        ' With those that have codes which were not resolved earlier, now replace those 
        ' with resolved text BUT only replace ones that are supplied here (blank them otherwise)

        ' Language codes
        result = Replace(result, "{LA}", Localization.LanguageAbbreviation(p_Language).ToLower())

        ' {LQS} adds a language query only for non-English languages. English leaves
        ' "UserActivation", while an abbreviation "XX" gives "UserActivation?lang=xx". Addresses
        ' without the placeholder are unchanged.
        If p_Language = Language.English Then
            result = Replace(result, "{LQS}", "")
        Else
            result = Replace(result, "{LQS}", "?lang=" & Localization.LanguageAbbreviation(p_Language).ToLower())
        End If

        Return result
    End Function
#End Region  'GetHTTP

#Region "GetMAILTO"

    ''' <summary>Helper method to return a fully-qualified mail address to a supplied Galvator destination.</summary>
    ''' <param name="p_WhichEmail">The E-Mail destination.</param>
    ''' <param name="p_Language">(Optional) The literalization language.</param>
    ''' <param name="p_Subject">(Optional) The suggested subject for the e-mail.</param>
    ''' <param name="p_Body">(Optional) The suggested body content for the e-mail.</param>
    ''' <returns>A valid fully_qualified mailto address to the supplied Galvator destination.</returns>
    Public Shared Function GetMAILTO(p_WhichEmail As GalvatorMAILTO,
                              Optional p_Language As Language = Language.English,
                              Optional p_Subject As String = Nothing,
                              Optional p_Body As String = Nothing) As String

        Dim result As String = Nothing

        Select Case p_WhichEmail
            Case GalvatorMAILTO.Sales
                result = "sales@oldvendor.example"
            Case GalvatorMAILTO.AcademicSales
                result = "academic@oldvendor.example"
            Case GalvatorMAILTO.Support
                result = "tech-support@vendor.example"
            Case GalvatorMAILTO.BetaTest
                result = "beta-test@oldvendor.example"
            Case Else
                ' An unmatched value throws rather than producing a mailto with no address.
                Throw New ArgumentOutOfRangeException("WhichEmail")
        End Select

        ' A Nothing subject or body formats as empty text, giving
        ' "mailto:<address>?Subject=&Body=". EscapeUriString percent-encodes the address, and
        ' EscapeDataString percent-encodes the subject and body, reserved characters included.
        result = System.Uri.EscapeUriString(result)

        ' Apply context
        result = String.Format("mailto:{0}?Subject={1}&Body={2}", result, System.Uri.EscapeDataString(If(p_Subject, String.Empty)), System.Uri.EscapeDataString(If(p_Body, String.Empty)))

        Return result
    End Function

#End Region

    Public Class WebClientEx
        Inherits WebClient

#Region "Class-scope Enum"

        ''' <summary>
        ''' Member names become the HTTP method text through ToString, so renaming a member changes
        ''' the verb sent on the wire.
        ''' </summary>
        Enum WebRequestMethod
            [Get] = 0
            Head = 1
        End Enum

#End Region

#Region "Private Variables"

        Private _Timeout As Integer
        Private m_Request As WebRequest = Nothing
        Private m_Method As WebRequestMethod = WebRequestMethod.Get

#End Region

#Region "Properties"

        ''' <summary>Allows access to reading on the connection timeout.</summary>
        ''' <value>Integer</value>
        Public Property Timeout() As Integer
            Get
                Return _Timeout
            End Get
            Set(value As Integer)
                _Timeout = value
            End Set
        End Property

        Public ReadOnly Property FileName As String
            Get
                If m_Request IsNot Nothing Then
                    Dim s As String = m_Request.GetResponse().ResponseUri.ToString()

                    ' With no '/', InStrRev returns 0 and the whole string is returned.
                    Return Mid(s, InStrRev(s, "/") + 1, Len(s))
                Else
                    Return String.Empty
                End If
            End Get
        End Property

#End Region

#Region "Constructor"

        Public Sub New(Optional p_Method As WebRequestMethod = WebRequestMethod.Get)

            ' Defaults produce functionality identical to the DownloadString() method.

            ' NOTE: Head is good for checking existence and getting date stamps on existing resources
            ' without having to download the whole things (especially useful for large XML docs).

            Me.m_Method = p_Method

        End Sub

#End Region

#Region "Overrides"

        Protected Overrides Function GetWebRequest(p_Address As Uri) As WebRequest

            ' The request is kept so FileName can read the response URI; each new request replaces
            ' it.
            Me.m_Request = MyBase.GetWebRequest(p_Address)

            ' Timeout is an Integer, so comparing it with Nothing means "not zero". An unset
            ' timeout leaves the WebRequest default in place.
            If Timeout <> Nothing Then
                Me.m_Request.Timeout = Timeout
            End If

            ' Set the m_Request's method
            Me.m_Request.Method = Me.m_Method.ToString()

            Return Me.m_Request

        End Function

        Protected Overrides Sub Dispose(disposing As Boolean)
            ' Errors from the base dispose are ignored so that m_Request is always cleared.
            On Error Resume Next
            MyBase.Dispose(disposing)
            Me.m_Request = Nothing
            On Error GoTo 0
        End Sub

#End Region

    End Class

    ''' <summary>
    ''' HttpClient wrapper.
    ''' </summary>
    Public Class PalHttpClient
        Implements IDisposable

#Region "Private Variables"

        Private ReadOnly m_Timeout As TimeSpan
        Private ReadOnly m_Context As ProductContext
        Private ReadOnly m_HttpClient As HttpClient
        Private ReadOnly m_HttpClientHandler As HttpClientHandler
        Private ReadOnly m_BaseUrl As String
        Private Const MEDIA_TYPE_JSON = "application/json"

#End Region

#Region "Constructors"

        Public Sub New(context As ProductContext, baseUrl As String, Optional timeout As TimeSpan? = Nothing)
            If context Is Nothing Then Throw New ArgumentNullException("context")
            ' Empty or whitespace base URLs are rejected here. A base URL that is not absolute
            ' fails later with a UriFormatException when BaseAddress is built.
            If String.IsNullOrWhiteSpace(baseUrl) Then Throw New ArgumentNullException("baseUrl")
            Me.m_Context = context
            Me.m_BaseUrl = NormalizeBaseUrl(baseUrl)
            ' Without a timeout argument, each request may take up to 900 seconds (15 minutes).
            Me.m_Timeout = If(timeout Is Nothing, TimeSpan.FromSeconds(900), timeout.GetValueOrDefault())

            ' Setup HttpClientHandler
            Me.m_HttpClientHandler = New HttpClientHandler With {
                .AutomaticDecompression = DecompressionMethods.GZip Or DecompressionMethods.Deflate
            }

            ' Setup HttpClient
            Me.m_HttpClient = New HttpClient(Me.m_HttpClientHandler, disposeHandler:=False) With {
                .Timeout = Me.m_Timeout,
                .BaseAddress = New Uri(Me.m_BaseUrl)
            }
            ' Every request advertises "application/json; charset=utf-8" as acceptable.
            Me.m_HttpClient.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue(MEDIA_TYPE_JSON) With {.CharSet = Text.Encoding.UTF8.WebName})
            ' The User-Agent is sent as "Product/Version"; ParseAdd throws a FormatException if
            ' the combined text is not a valid user-agent value.
            Me.m_HttpClient.DefaultRequestHeaders.UserAgent.ParseAdd(String.Format("{0}/{1}", context.Product, context.Version(False)))
        End Sub

#End Region

#Region "Getters"

        ''' <summary>Gets the client's context.</summary>
        ''' <value>ProductContext</value>
        Public ReadOnly Property Context() As ProductContext
            Get
                Return Me.m_Context
            End Get
        End Property

        ''' <summary>Gets the underlying HttpClient.</summary>
        ''' <value>HttpClient</value>
        Public ReadOnly Property HttpClient() As HttpClient
            Get
                Return Me.m_HttpClient
            End Get
        End Property

#End Region

#Region "Helper Methods"

        ''' <summary>Convert object to JSON string</summary>
        ''' <param name="obj">Object</param>
        ''' <returns>String</returns>
        Private Shared Function ConvertToJsonString(obj As Object) As String
            ' Nothing gives an empty request body rather than the JSON text null.
            If obj Is Nothing Then
                Return String.Empty
            Else
                Return (New JavaScriptSerializer()).Serialize(obj)
            End If
        End Function

        ''' <summary>Normalizes the Base Url (ensures a trailing '/').</summary>
        ''' <param name="url">String</param>
        ''' <returns>String</returns>
        Private Shared Function NormalizeBaseUrl(url As String) As String
            Return If(url.EndsWith("/"), url, url & "/")
        End Function

#End Region

#Region "Core Methods"

        ''' <summary>Sends an asynchronous request to the client.</summary>
        ''' <param name="httpCall">Func</param>
        ''' <returns>Task of HttpResponseMessage</returns>
        Private Async Function SendAsync(httpCall As Func(Of Task(Of HttpResponseMessage))) As Task(Of HttpResponseMessage)
            Try
                Dim response As HttpResponseMessage = Await httpCall.Invoke()
                ' Only 2xx responses are returned, and the caller owns and disposes the returned
                ' response.
                If response.IsSuccessStatusCode Then
                    Return response
                Else
                    ' For example: "Request failed with status 404: Not Found".
                    Dim message As String = String.Format("Request failed with status {0}: {1}", CInt(response.StatusCode), response.ReasonPhrase)
                    Dim qualifier As String = Nothing
                    ' Reading the error body is best effort; if it fails, the exception carries a
                    ' Nothing qualifier so the status error is not masked.
                    Try
                        ' NOTE: We rely on the server returning a useful message - MS HTTPClient does not
                        qualifier = Await response.Content.ReadAsStringAsync()
                    Catch ex As Exception
                    End Try
                    response.Dispose()
                    Throw New PalHttpClientResponseException(response.StatusCode, qualifier, message)
                End If
            Catch ex As HttpRequestException
                Throw New PalHttpClientRequestException(String.Format("Request error: {0}", ex.Message), ex.InnerException)
            Catch ex As TaskCanceledException
                ' HttpClient on .NET Framework reports an elapsed Timeout as a
                ' TaskCanceledException; callers see it as an OperationCanceledException.
                Throw New OperationCanceledException(message:=String.Format("Request timed out: {0}", ex.Message), innerException:=ex.InnerException)
            End Try
        End Function

#End Region

#Region "POST Verbs"

        ''' <summary>Sends a POST request to the client (to the specified URL).</summary>
        ''' <param name="url">String</param>
        ''' <param name="input">Object (to be serialized and POST'd as application/json)</param>
        ''' <returns>String</returns>
        Public Async Function PostAsync(url As String, input As Object) As Task(Of String)
            Using content As New StringContent(ConvertToJsonString(input), Text.Encoding.UTF8, MEDIA_TYPE_JSON)
                ' The lambda captures content, so the request body stays alive until the response
                ' is back. The outer Using disposes it only after the response body has been read.
                Using response As HttpResponseMessage = Await SendAsync(Function() Me.m_HttpClient.PostAsync(url, content))
                    Return CStr(Await response.Content.ReadAsStringAsync())
                End Using
            End Using
        End Function

        ''' <summary>Sends a POST request to the client (to the specified URL).</summary>
        ''' <typeparam name="TResult">TResult</typeparam>
        ''' <param name="url">String</param>
        ''' <param name="input">Object (to be serialized and POST'd as application/json)</param>
        ''' <returns>TResult</returns>
        Public Async Function PostAsync(Of TResult As {Class, New})(url As String, input As Object) As Task(Of TResult)
            ' The string overload already turns non-2xx statuses into exceptions, so only 2xx
            ' bodies reach Deserialize.
            Dim content As String = CStr(Await PostAsync(url, input))
            Dim js As New JavaScriptSerializer
            Return js.Deserialize(Of TResult)(content)
        End Function

#End Region

#Region "GET Verbs"

        ''' <summary>Sends a GET request to the client (to the specified URL).</summary>
        ''' <typeparam name="TResult">TResult</typeparam>
        ''' <param name="url">String</param>
        ''' <returns>TResult</returns>
        Public Async Function GetAsync(Of TResult As {Class, New})(url As String) As Task(Of TResult)
            Dim content As String = CStr(Await GetAsync(url))
            Dim js As New JavaScriptSerializer
            Return js.Deserialize(Of TResult)(content)
        End Function

        ''' <summary>Sends a GET request to the client (to the specified URL).</summary>
        ''' <param name="url">String</param>
        ''' <returns>String</returns>
        Public Async Function GetAsync(url As String) As Task(Of String)
            Using response As HttpResponseMessage = Await SendAsync(Function() Me.m_HttpClient.GetAsync(url))
                Return CStr(Await response.Content.ReadAsStringAsync())
            End Using
        End Function

#End Region

#Region "PUT Verbs"

        ''' <summary>Sends a PUT request to the client (to the specified URL).</summary>
        ''' <param name="url">String</param>
        ''' <param name="input">Object (to be serialized and PUT as application/json)</param>
        ''' <returns>Task of string</returns>
        Public Async Function PutAsync(url As String, input As Object) As Task(Of String)
            Dim js As New JavaScriptSerializer
            ' Unlike ConvertToJsonString, this serializes Nothing as well, so a PUT without input
            ' sends the JSON literal null.
            Dim content As HttpContent = New StringContent(js.Serialize(input), Text.Encoding.UTF8, MEDIA_TYPE_JSON)
            Return Await Me.PutAsync(url, content)
        End Function

        ''' <summary>Sends a PUT request to the client (to the specified URL).</summary>
        ''' <param name="url">String</param>
        ''' <param name="content">HttpContent</param>
        ''' <returns>String</returns>
        Public Async Function PutAsync(url As String, content As HttpContent) As Task(Of String)
            Using response As HttpResponseMessage = Await SendAsync(Function() Me.m_HttpClient.PutAsync(url, content))
                Return CStr(Await response.Content.ReadAsStringAsync())
            End Using
        End Function

        ''' <summary>Sends a PUT request to the client (to the specified URL).</summary>
        ''' <typeparam name="TResult">TResult</typeparam>
        ''' <param name="url">String</param>
        ''' <param name="input">Object (to be serialized and PUT as application/json)</param>
        ''' <returns>TResult</returns>
        Public Async Function PutAsync(Of TResult As {Class, New})(url As String, input As Object) As Task(Of TResult)
            Dim content As String = CStr(Await PutAsync(url, input))
            Dim js As New JavaScriptSerializer
            Return js.Deserialize(Of TResult)(content)
        End Function

#End Region

#Region "DELETE Verbs"

        ''' <summary>Sends a DELETE request to the client (to the specified URL).</summary>
        ''' <param name="url">String</param>
        ''' <returns>String</returns>
        Public Async Function DeleteAsync(url As String) As Task(Of String)
            Using response As HttpResponseMessage = Await SendAsync(Function() Me.m_HttpClient.DeleteAsync(url))
                Return CStr(Await response.Content.ReadAsStringAsync())
            End Using
        End Function

#End Region

#Region "Download Verb"

        ''' <summary>Sends a POST request to the client (to the specified URL), 
        ''' saving the output stream to the target file path.</summary>
        ''' <param name="url">String</param>
        ''' <param name="input">Object</param>
        ''' <param name="filePath">String</param>
        ''' <returns>Task</returns>
        Public Async Function DownloadFilePostAsync(url As String, input As Object, filePath As String) As Task

            Using content As New StringContent(ConvertToJsonString(input), Text.Encoding.UTF8, MEDIA_TYPE_JSON)
                ' SendAsync throws on a non-success status before the file is opened, so an
                ' existing file at filePath is truncated only once a 2xx response has arrived.
                ' FileShare.None keeps other readers out until the copy ends.
                Using response As HttpResponseMessage = Await SendAsync(Function() Me.m_HttpClient.PostAsync(url, content))

                    ' Read the response
                    Using sourceStream As Stream = Await response.Content.ReadAsStreamAsync()
                        ' Now work out where we want to throw the output
                        Using targetStream As New FileStream(filePath, FileMode.Create, FileAccess.Write, FileShare.None)
                            ' ...and write the entire output stream to the target (destination) file:
                            Await sourceStream.CopyToAsync(targetStream)
                        End Using
                    End Using
                End Using
            End Using
        End Function

        ''' <summary>Sends a GET request to the client (to the specified URL), 
        ''' saving the output stream to the target file path.</summary>
        ''' <param name="url">String</param>
        ''' <param name="filePath">String</param>
        ''' <returns>Task</returns>
        Public Async Function DownloadFileGetAsync(url As String, filePath As String) As Task

            ' Sends an HTTP GET to the application object, 
            ' downloading the target stream containing the specified package:
            Using response As HttpResponseMessage = Await SendAsync(Function() Me.m_HttpClient.GetAsync(url))

                ' Read the response
                Using sourceStream As Stream = Await response.Content.ReadAsStreamAsync()
                    ' Now work out where we want to throw the output
                    Using targetStream As New FileStream(filePath, FileMode.Create, FileAccess.Write, FileShare.None)
                        ' ...and write the entire output stream to the target (destination) file:
                        Await sourceStream.CopyToAsync(targetStream)
                    End Using
                End Using
            End Using
        End Function

#End Region

#Region "Dispose"

        ''' <summary>Disposes of the client (HttpClientHandler and HttpClient).</summary>
        Public Sub Dispose() Implements IDisposable.Dispose
            ' The client was built with disposeHandler False, so the handler is disposed here
            ' explicitly rather than by the client.
            Me.m_HttpClientHandler?.Dispose()
            Me.m_HttpClient?.Dispose()
        End Sub

#End Region

    End Class

End Class
