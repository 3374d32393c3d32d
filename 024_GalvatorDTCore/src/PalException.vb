''' <summary>
''' Base of the suite's own exceptions: an internal failure whose message is meant for the log,
''' not for the user.
''' </summary>
<Serializable>
Public Class PalException
    Inherits Exception

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal p_Message As String)
        MyBase.New(p_Message)
    End Sub

    Public Sub New(ByVal p_Message As String, ByVal p_InnerException As Exception)
        MyBase.New(p_Message, p_InnerException)
    End Sub
    Protected Sub New(ByVal p_Info As Runtime.Serialization.SerializationInfo, ByVal p_Context As Runtime.Serialization.StreamingContext)
        MyBase.New(p_Info, p_Context)
    End Sub
End Class

''' <summary>
''' An exception whose message is written for the user and may be shown as it is.
''' </summary>
<Serializable>
Public Class PalDisplayableException
    Inherits PalException

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByVal p_Message As String)
        MyBase.New(p_Message)
    End Sub

    Public Sub New(ByVal p_Message As String, ByVal p_InnerException As Exception)
        MyBase.New(p_Message, p_InnerException)
    End Sub
    Protected Sub New(ByVal p_Info As Runtime.Serialization.SerializationInfo, ByVal p_Context As Runtime.Serialization.StreamingContext)
        MyBase.New(p_Info, p_Context)
    End Sub
End Class

''' <summary>
''' The user or the program cancelled the operation.
''' </summary>
<Serializable>
Public Class PalCancelException
    Inherits PalException

    Public Sub New()
        MyBase.New("The operation was cancelled.")
    End Sub

    Public Sub New(ByVal p_Message As String)
        MyBase.New(p_Message)
    End Sub
End Class

''' <summary>
''' A licence could not be checked out. The inner PalException carries the native exception
''' name, which tells the reason.
''' </summary>
<Serializable>
Public Class PalLicenseCheckoutException
    Inherits PalDisplayableException

    Public Sub New(ByVal p_Message As String, ByVal p_InnerException As Exception)
        MyBase.New(p_Message, p_InnerException)
    End Sub
End Class

''' <summary>
''' The online update of the local licence did not finish in time.
''' </summary>
<Serializable>
Public Class PalLicenseUpdateTimeOutException
    Inherits PalDisplayableException

    Public Sub New(ByVal p_Message As String, ByVal p_InnerException As Exception)
        MyBase.New(p_Message, p_InnerException)
    End Sub
End Class

''' <summary>
''' Base of the failures of PalHttpClient.
''' </summary>
<Serializable>
Public Class PalHttpClientException
    Inherits PalException

    Public Sub New(ByVal p_Message As String)
        MyBase.New(p_Message)
    End Sub

    Public Sub New(ByVal p_Message As String, ByVal p_InnerException As Exception)
        MyBase.New(p_Message, p_InnerException)
    End Sub
End Class

''' <summary>
''' The request could not be sent or no response came (the inner exception tells why).
''' </summary>
<Serializable>
Public Class PalHttpClientRequestException
    Inherits PalHttpClientException

    Public Sub New(ByVal p_Message As String, ByVal p_InnerException As Exception)
        MyBase.New(p_Message, p_InnerException)
    End Sub
End Class

''' <summary>
''' The server answered with a status other than 2xx.
''' </summary>
<Serializable>
Public Class PalHttpClientResponseException
    Inherits PalHttpClientException

    Private ReadOnly m_StatusCode As Net.HttpStatusCode
    Private ReadOnly m_Qualifier As String

    ''' <param name="p_Qualifier">The body of the error response, or Nothing when it could not be read.</param>
    Public Sub New(ByVal p_StatusCode As Net.HttpStatusCode, ByVal p_Qualifier As String, ByVal p_Message As String)
        MyBase.New(p_Message)
        m_StatusCode = p_StatusCode
        m_Qualifier = p_Qualifier
    End Sub

    Public ReadOnly Property StatusCode As Net.HttpStatusCode
        Get
            Return m_StatusCode
        End Get
    End Property

    Public ReadOnly Property Qualifier As String
        Get
            Return m_Qualifier
        End Get
    End Property
End Class
