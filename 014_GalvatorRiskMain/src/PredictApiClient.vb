' Wraps a remote cost-analysis service as typed async calls: it lists folders and cost units,
' updates a folder's cost analysis and saves a generated export to disk. The constructor fixes the
' host and a Basic credential header once, and every request path is built from PREDICT_BASE_PATH
' plus a resource suffix. HasLoginData lets a caller check whether an existing instance still
' matches a given login before reusing it. The shared CustomizeException turns HTTP and connection
' exceptions into displayable exceptions with localized text, using GetStatusMessage for status
' codes.
Imports System.Net
Imports System.Net.Http
Imports Galvator.DT.Core
Imports Galvator.DT.Core.WebUtil

Partial Public Class PredictApiClient
    Inherits PalHttpClient

    ''' <summary>
    ''' The host goes to the base constructor, and the headers set here ride on every later request
    ''' from this instance. Changing the user or password therefore needs a new instance;
    ''' HasLoginData detects that case.
    ''' </summary>
    Public Sub New(p_Context As RiskContext, p_Login As PredictLoginData)
        MyBase.New(p_Context, p_Login.Host)
        ' The Basic parameter is Base64 of the UTF-8 text "user:password". For example, user "a"
        ' and password "b" give "a:b", which encodes to "YTpi".
        Me.HttpClient.DefaultRequestHeaders.Authorization =
            New Headers.AuthenticationHeaderValue("Basic", Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(String.Format(
                "{0}:{1}", p_Login.User, p_Login.Password))))
        Me.HttpClient.DefaultRequestHeaders.Add(ATRISK_API_VERSION_TEXT, ATRISK_API_VERSION)
        Me.HttpClient.DefaultRequestHeaders.Accept.Add(
            New Headers.MediaTypeWithQualityHeaderValue(MEDIA_TYPE_OCTETSTREAM))
    End Sub

    ''' <summary>
    ''' Casts the base context back to RiskContext, which always holds because the constructor only
    ''' accepts a RiskContext.
    ''' </summary>
    Private ReadOnly Property Context As RiskContext
        Get
            Return CType(MyBase.Context, RiskContext)
        End Get
    End Property

    Public Async Function GetFolders() As Threading.Tasks.Task(Of PredictJSON.Folders)
        Dim l_Path As String = PREDICT_BASE_PATH & "/folder/all"
        Return Await GetAsync(Of PredictJSON.Folders)(l_Path)
    End Function
    Public Async Function GetUnitsByCost() As Threading.Tasks.Task(Of PredictJSON.Units)
        Dim l_Path As String = PREDICT_BASE_PATH & "/unit/all?type=cost"
        Return Await GetAsync(Of PredictJSON.Units)(l_Path)
    End Function

    ''' <summary>
    ''' folderId is concatenated into the path as-is, and the same object is sent as the PUT body.
    ''' The response is read back as the same type.
    ''' </summary>
    Public Async Function UpdateAnalysisDataByCost(
                                            p_InputData As PredictJSON.CostAnalysisData
                                            ) As Threading.Tasks.Task(Of PredictJSON.CostAnalysisData)
        Dim l_Path As String = PREDICT_BASE_PATH & "/folder/" & p_InputData.folderId & "/analysis?result=cost"
        Return Await PutAsync(Of PredictJSON.CostAnalysisData)(l_Path, p_InputData)
    End Function

    ''' <summary>
    ''' Builds the path from the folder property of the export data, not folderId. It then passes
    ''' the path, request data and target file path to DownloadFilePostAsync.
    ''' </summary>
    Public Async Function DownloadFile(p_InputData As PredictJSON.GenerateExportData, p_FilePath As String) As Threading.Tasks.Task
        Dim l_Path As String = PREDICT_BASE_PATH & "/folder/" & p_InputData.folder & "/analysis" & "/generate?result=cost"
        Await DownloadFilePostAsync(l_Path, p_InputData, p_FilePath)
    End Function

    ''' <summary>
    ''' Returns True only when both the host and the encoded credentials equal those this client was
    ''' built with.
    ''' </summary>
    Public Function HasLoginData(ByVal p_Login As PredictLoginData) As Boolean
        Try
            ' Comparing Uri objects means a host string that parses to the same address counts as
            ' a match. A host that is not a valid URI throws and lands in the Catch.
            If Not Me.HttpClient.BaseAddress.Equals(New Uri(p_Login.Host)) Then Return False
            ' Re-encodes the login exactly as the constructor did, so equal user and password give
            ' an identical header parameter.
            If Not Me.HttpClient.DefaultRequestHeaders.Authorization.Parameter.Equals(
                Convert.ToBase64String(Text.Encoding.UTF8.GetBytes(
                String.Format(
                "{0}:{1}", p_Login.User, p_Login.Password)))) Then Return False

            Return True
        Catch ex As Exception
            ' Any failure, such as a missing Authorization header or a null host, is reported as
            ' "not the same login" rather than raised.
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Unrecognised exceptions come back unchanged, so callers can rethrow the result in every
    ''' case.
    ''' </summary>
    Public Shared Function CustomizeException(p_Context As RiskContext, p_Exception As Exception) As Exception
        Dim l_HttpClientResponseException As PalHttpClientResponseException =
            TryCast(p_Exception, PalHttpClientResponseException)
        ' A server response with an error status becomes a displayable message keyed by its status
        ' code.
        If l_HttpClientResponseException IsNot Nothing Then
            Return _
                New PalDisplayableException(GetStatusMessage(p_Context, l_HttpClientResponseException.StatusCode),
                                            l_HttpClientResponseException)
        End If

        Dim l_HttpClientRequestException As PalHttpClientRequestException =
            TryCast(p_Exception, PalHttpClientRequestException)
        If l_HttpClientRequestException IsNot Nothing Then
            Dim l_NestedExc As WebExceptionStatus
            Dim l_WebEx As WebException = TryCast(l_HttpClientRequestException.InnerException, WebException)
            If l_WebEx IsNot Nothing Then
                l_NestedExc = l_WebEx.Status
                Select Case l_NestedExc
                    ' A connect failure is only translated when the inner socket error is
                    ' AccessDenied. Other socket errors fall through to the unchanged exception at
                    ' the end.
                    Case WebExceptionStatus.ConnectFailure
                        Dim l_SktEx As Sockets.SocketException = TryCast(l_WebEx.InnerException, Sockets.SocketException)
                        If l_SktEx IsNot Nothing Then
                            If l_SktEx.SocketErrorCode = Sockets.SocketError.AccessDenied Then
                                Return _
                                    New PalDisplayableException(
                                        p_Context.ResourceString(LocalizedStringCategory.PRODUCT,
                                                                 "PredictIntegrationAPIResponses_ConnectionFailure"),
                                        l_HttpClientRequestException)
                            End If
                        End If
                    ' A DNS failure shows the same connection-failure text as an access-denied
                    ' connect failure.
                    Case WebExceptionStatus.NameResolutionFailure
                        Return _
                            New PalDisplayableException(
                                p_Context.ResourceString(LocalizedStringCategory.PRODUCT,
                                                         "PredictIntegrationAPIResponses_ConnectionFailure"),
                                l_HttpClientRequestException)
                End Select
            End If
        End If

        Return p_Exception
    End Function

    Private Shared Function GetStatusMessage(p_Context As RiskContext, p_StatusCode As System.Net.HttpStatusCode) As _
        String
        Select Case p_StatusCode
            Case System.Net.HttpStatusCode.OK
                Return p_Context.ResourceString(LocalizedStringCategory.PRODUCT,
                                                "PredictIntegrationAPIResponses_OK")
            Case System.Net.HttpStatusCode.Unauthorized
                Return p_Context.ResourceString(LocalizedStringCategory.PRODUCT,
                                                "PredictIntegrationAPIResponses_Unauthorized")
            Case System.Net.HttpStatusCode.Forbidden
                Return p_Context.ResourceString(LocalizedStringCategory.PRODUCT,
                                                "PredictIntegrationAPIResponses_Forbidden")
            Case System.Net.HttpStatusCode.NotFound
                Return p_Context.ResourceString(LocalizedStringCategory.PRODUCT,
                                                "PredictIntegrationAPIResponses_NotFound")
            Case System.Net.HttpStatusCode.Conflict
                Return p_Context.ResourceString(LocalizedStringCategory.PRODUCT,
                                                "PredictIntegrationAPIResponses_Conflict")
            Case System.Net.HttpStatusCode.InternalServerError
                Return p_Context.ResourceString(LocalizedStringCategory.PRODUCT,
                                                "PredictIntegrationAPIResponses_InternalServerError")
            Case System.Net.HttpStatusCode.ServiceUnavailable
                Return p_Context.ResourceString(LocalizedStringCategory.PRODUCT,
                                                "PredictIntegrationAPIResponses_ServiceUnavailable")
            ' Unmapped codes use the enum's text form, so BadRequest yields "Error BadRequest"
            ' rather than localized text.
            Case Else
                Return String.Format("Error {0}", p_StatusCode)
        End Select
    End Function
End Class
