Imports System.Net
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Public Class WelcomeScreenContentNotification
    Inherits Notification

    ''' <summary>
    ''' Compared as Long against the elapsed tick count, so the arithmetic cannot overflow.
    ''' </summary>
    Private Const MINIMUM_RECHECK_TIME As Long = 60 * 60 * 24 * 1000   ' 86,400,000 milliseconds = 24 hours.   We test once a day for welcome screen content

    Private m_NewContentAvailable As Boolean
    Private m_DownloadInProgress As Boolean
    ''' <summary>
    ''' Zero means "never checked", so the first UpdateState call always starts a fetch.
    ''' </summary>
    Private m_LastCheckTime As Integer = 0
    Private m_ContentVersion As String = String.Empty
    Private m_StrServer As StringServer
    Private m_OnMenuItemClick As Action

    Public Sub New(ByVal p_Context As AddinContext, ByVal p_OnMenuItemClick As Action)
        MyBase.New(p_Context)
        m_StrServer = Context.CreateStringServer(LocalizedStringCategory.Notifications, "Notification_WelcomeScreen")
        m_OnMenuItemClick = p_OnMenuItemClick
        ImagePath = "AlertBell"
    End Sub

    ''' <remarks>NOTES
    ''' Returns true if the notification's active state should be checked
    ''' again in the near future regardless of p_updateSource
    '''
    ''' The m_NewContentAvailable member variable denotes whether or not a NEW Welcome Screen Content set is available.  
    ''' It is set to true by EvaluateContentVersion () and remains true until the stored content version 
    ''' in the registry matches the fetched version.
    ''' 
    ''' If m_DownloadInProgress is True then return with no action.  If m_NewContentAvailable is set, the fetched 
    ''' version is compared with the stored one: if it's different, return True, otherwise return False.
    ''' If m_NewContentAvailable is not set, a check for new content is started.
    '''
    ''' A minimum re-check time is defined. We prevent the system from checking more than once a "MINIMUM_RECHECK_TIME".
    ''' Typically, but not necessarily, 1x a day.  
    '''
    ''' The EvaluateContentVersion is a callback from a call to the web that determines if the newly fetched version is 
    ''' the same as the old or if it's new.
    ''' </remarks>
    Public Overrides Function UpdateState(ByVal p_UpdateSource As NotificationCollection.UpdateSource) As Boolean
        Context.DebugLog.WriteText("WelcomeScreenContentNotification.UpdateState")

        If m_DownloadInProgress Then
            Return False
        End If

        If m_NewContentAvailable Then
            If m_ContentVersion = RegistryUtil.ReadValue(Context.RootRegistryKey(RegistryBranch.CurrentUser), "Welcome Screen Content Version", "") Then
                ' This can occur if the user logs into the Welcome Screen from another machine
                ' and stores a Welcome Screen Content Version in the registry (which this routine reads)
                m_NewContentAvailable = False
                Return False
            Else
                Return True
            End If
        Else
            Dim l_Now As Integer = Environment.TickCount
            ' The interval is skipped when m_LastCheckTime is 0, which makes the first call fetch
            ' immediately.
            If (CLng(l_Now) - m_LastCheckTime + 4294967296L) Mod 4294967296L < WelcomeScreenContentNotification.MINIMUM_RECHECK_TIME And m_LastCheckTime <> 0 Then
                Return False
            Else
                m_LastCheckTime = l_Now
                m_DownloadInProgress = True
                ' The fetch is asynchronous with a 60000 ms (60 second) timeout. The URL is filled
                ' with the lower-case product name and the major version.
                WebUtil.TryGetWebContentAsync(
                String.Format(WebUtil.GetHTTP(Galvator.DT.Core.GalvatorHTTP.WelcomeNewsVersion, Context.Language, Context.UseTestNews), Context.Product.ToString.ToLower, Context.Version.Major),
                             AddressOf EvaluateContentVersion, SecurityProtocolType.Tls12, 60000)
                ' This returns the value from before the fetch, because the callback has not run
                ' yet. New content is reported by a later UpdateState call.
                Return m_NewContentAvailable
            End If
        End If

    End Function

    ''' <summary>
    ''' Callback for the web fetch. A failed fetch, a parse error or a version equal to the stored
    ''' one all leave m_NewContentAvailable False. m_DownloadInProgress is cleared in Finally on
    ''' every path.
    ''' </summary>
    Private Sub EvaluateContentVersion(p_status As Boolean, p_XMLContent As String)
        Try
            m_DownloadInProgress = True
            If p_status Then
                m_ContentVersion = XMLUtil.GetElement(p_XMLContent, "FileVersion")
                If m_ContentVersion <> RegistryUtil.ReadValue(Context.RootRegistryKey(RegistryBranch.CurrentUser), "Welcome Screen Content Version", "") Then
                    m_NewContentAvailable = True
                Else
                    m_NewContentAvailable = False
                End If
            Else
                m_NewContentAvailable = False
            End If
        Catch ex As Exception
            m_NewContentAvailable = False
        Finally
            m_DownloadInProgress = False
        End Try
    End Sub
    Public Overrides ReadOnly Property MenuDisplayText As String
        Get
            Return m_StrServer.ResourceString("MenuItem_ProductNews", Context.ProductName)
        End Get
    End Property

    Public Overrides Sub Invoke()
        If m_OnMenuItemClick IsNot Nothing Then
            m_OnMenuItemClick.Invoke()
        End If
    End Sub

End Class
