' Manages consent and recording state for usage telemetry. The consent is kept in a per-user
' registry key named after the product's major version. Telemetry reads the stored permission at
' construction. StartTelemetryAtProductBootup shows a one-time info message and may grant
' permission. DisplayTelemetryDialog asks the user, saves the answer, and starts or stops
' recording to match. While recording, every Record method turns its event into text in a capped
' in-memory debug log. LocalStorage stores a separate consent value under the same key scheme, and
' keeps the user ID and license key in application settings. The two exception classes only prefix
' their messages.
Imports Cydavio.Telemetry.Client.CSharp
Imports Cydavio.Telemetry.Client.CSharp.Models
Imports Cydavio.Telemetry.DataContracts

' Create an exception to be returned in case of failure
Friend Class TelemetryException
    Inherits Exception

    ''' <summary>
    ''' Prefixes the given text, so "timeout" becomes the message "Telemetry Exception: timeout".
    ''' </summary>
    Public Sub New(ByVal p_RUIResult As String)
        MyBase.New("Telemetry Exception: " & p_RUIResult.ToString())
    End Sub

End Class

'----------------------------------------------------------------------------------------------
Public Class Telemetry

#Region "Member Variables"
    Private Const RUISDK_ReachOutEnabled As Boolean = True
    Private Const RUISDK_ReachOutAutoSync As Boolean = True
    Private Const PROTOCOL As Integer = 5
    ''' <summary>
    ''' Caps the number of entries AddDebugItem will keep in m_DebugLog.
    ''' </summary>
    Private Const MAX_DEBUG_LOG_SIZE As Integer = 100
    ''' <summary>
    ''' Starts with a backslash because it is appended directly to the common application data
    ''' folder path, with no Path.Combine.
    ''' </summary>
    Private Const USAGE_DATA_SUB_FOLDER As String = "\Galvator\UsageData"

    Private m_Context As ProductContext
    Private m_UsingDeveloperSandbox As Boolean
    Private m_Permission As TelemetryPermission
    Private m_ProductID As String
    Private m_ProductURL As String
    Private m_AESKey As String
    ''' <summary>
    ''' Whether this is non-Nothing is all that Recording reports, and it gates every Record method
    ''' and RecordException.
    ''' </summary>
    Private m_RUISDK As Object
    Private m_DebugLog As List(Of String) = New List(Of String)
    Private m_UseLegacyGalvatorTelemetrySystem As Boolean
#End Region

#Region "Construction"
    Protected Sub New(ByVal p_Context As ProductContext, ByVal p_ProductID As String, ByVal p_ProductURL As String, ByVal p_AESKey As String, ByVal p_UsingDeveloperSandbox As Boolean, Optional p_UseLegacyGalvatorTelemetrySystem As Boolean = False)
        m_Context = p_Context
        m_UsingDeveloperSandbox = p_UsingDeveloperSandbox
        m_ProductID = p_ProductID
        m_ProductURL = p_ProductURL
        m_AESKey = p_AESKey
        m_UseLegacyGalvatorTelemetrySystem = p_UseLegacyGalvatorTelemetrySystem

        ' A missing registry value reads as -1 and is cast straight to the enum; the result is not
        ' checked against the enum's defined members.
        m_Permission = CType(RegistryUtil.ReadValue(RegistryKey, "SendUsageDataState", -1), TelemetryPermission)
        ' A user who was never asked is treated as having granted permission; this is only in
        ' memory until ChangePermission writes it.
        If m_Permission = TelemetryPermission.NotYetAsked Then m_Permission = TelemetryPermission.Granted
    End Sub
#End Region

#Region "Public Access Functions"
    Public ReadOnly Property Context As ProductContext
        Get
            Return m_Context
        End Get
    End Property

    Public ReadOnly Property UsingDeveloperSandbox As Boolean
        Get
            Return m_UsingDeveloperSandbox
        End Get
    End Property

    Public ReadOnly Property Permission As TelemetryPermission
        Get
            ' The getter can change state. When both the permission and the license type have the
            ' numeric value 0, it promotes the permission to Granted in memory only, without
            ' writing the registry.
            If m_Permission = 0 AndAlso m_Context.LicenseType = 0 Then
                m_Permission = TelemetryPermission.Granted
            End If
            Return m_Permission
        End Get
    End Property

    Public ReadOnly Property Recording As Boolean
        Get
            Return Not (m_RUISDK Is Nothing)
        End Get
    End Property

    Public ReadOnly Property UseLegacyGalvatorTelemetrySystem As Boolean
        Get
            Return m_UseLegacyGalvatorTelemetrySystem
        End Get
    End Property

    ''' <summary>
    ''' Order matters here. The NotAvailable check comes first, then the one-time message, then
    ''' recording. The message flag is written only after DisplayTelemetryInfoMessage returns, so if
    ''' that call throws, the message shows again on the next boot. Because the flag lives under
    ''' RegistryKey, it is shown once per user per major version.
    ''' </summary>
    Public Overridable Sub StartTelemetryAtProductBootup()
        m_Context.DebugLog.WriteText("StartTelemetryAtProductBootup - Permission = " & Me.Permission.ToString, False)
        If Me.Permission = TelemetryPermission.NotAvailable Then
            Return
        End If
        If RegistryUtil.ReadValue(RegistryKey, "InitialBootMessageShown", False) = False Then
            DisplayTelemetryInfoMessage()
            RegistryUtil.WriteValue(RegistryKey, "InitialBootMessageShown", True)
            If Me.Permission = 0 Then
                ChangePermission(TelemetryPermission.Granted)
            End If
        End If
        ' In legacy mode, permission is still handled, but this class never starts recording.
        If m_UseLegacyGalvatorTelemetrySystem = False Then
            StartRecordingIfAllowed()
        End If
    End Sub

    Public Sub StopTelemetryAtProductShutdown()
        StopRecording()
    End Sub

    ''' <summary>
    ''' A license type of 0 only shows the info message and leaves the permission untouched. Any
    ''' other license type persists the user's answer and then reconciles recording with it.
    ''' </summary>
    Public Sub DisplayTelemetryDialog()
        If Me.Permission = TelemetryPermission.NotAvailable Then
            'Telemetry.Permission is "NotAvailable" when Telemetry is not initialized in the product
            Return
        End If

        If m_Context.LicenseType = 0 Then
            DisplayTelemetryInfoMessage()
            Return
        End If

        ChangePermission(DisplayPermissionQueryToUser())

        If m_UseLegacyGalvatorTelemetrySystem = True Then
            Return
        End If

        ' Only two transitions act: Granted while not recording starts recording, and Refused
        ' while recording stops it. Any other combination leaves recording as it is.
        If Me.Permission = TelemetryPermission.Granted And m_RUISDK Is Nothing Then
            StartRecordingIfAllowed()
        ElseIf Me.Permission = TelemetryPermission.Refused And Not (m_RUISDK Is Nothing) Then
            StopRecording()
        End If
    End Sub

    ''' <summary>
    ''' OK maps to Granted; Cancel, and closing the box (which MsgBox reports as Cancel), maps to
    ''' Refused.
    ''' </summary>
    Protected Overridable Function DisplayPermissionQueryToUser() As TelemetryPermission
        Const MESSAGE As String = "Collect telemetry information?"
        Dim result = MsgBox(MESSAGE, MsgBoxStyle.OkCancel)
        Return If(result = MsgBoxResult.Ok, TelemetryPermission.Granted, TelemetryPermission.Refused)
    End Function

    Protected Overridable Sub DisplayTelemetryInfoMessage()
        Dim Message As String = "Telemetry collection is active."
        MsgBox(Message)
    End Sub
#End Region

#Region "Telemetry Setup"
    ''' <summary>
    ''' Writes the enum as an integer under the same value name the constructor reads, so the choice
    ''' survives restarts.
    ''' </summary>
    Private Sub ChangePermission(ByVal p_NewPermission As TelemetryPermission)
        m_Permission = p_NewPermission
        RegistryUtil.WriteValue(RegistryKey, "SendUsageDataState", CInt(m_Permission))
    End Sub

    ''' <summary>
    ''' Only the major version is used, so version 7.3 gives the key suffix "\UsageData\7.0". All
    ''' 7.x releases share consent and the boot-message flag, while 8.x starts fresh.
    ''' </summary>
    Private Function RegistryKey() As String
        Return RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser) & "\UsageData\" & m_Context.Version.Major & ".0"
    End Function
#End Region

#Region "RUI SDK"
    ''' <summary>
    ''' Does nothing when a recorder already exists, when permission is NotAvailable, or when no
    ''' product ID was supplied. Any exception is written to the product debug log and swallowed.
    ''' The Finally block runs WriteCloseIndent on every exit, including the early returns.
    ''' </summary>
    Private Sub StartRecordingIfAllowed()
        Try
            m_Context.DebugLog.WriteText("Telemetry - StartRecordingIfAllowed", True)
            If Not Me.m_RUISDK Is Nothing Then
                Return
            End If

            If Me.Permission = TelemetryPermission.NotAvailable OrElse m_ProductID Is Nothing Then
                'Telemetry.Permission is "NotAvailable" when Telemetry is not initialized in the product
                Return
            End If

            m_Context.DebugLog.WriteText("Creating RUISDK", False)
            Dim PathToUsageData As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData) & Telemetry.USAGE_DATA_SUB_FOLDER
            ' CreateDirectory also creates any missing parent folders.
            If Not System.IO.Directory.Exists(PathToUsageData) Then System.IO.Directory.CreateDirectory(PathToUsageData)

            m_Context.DebugLog.WriteText("CreateConfig", False)
            ' A permission other than Granted only adds an "OptOut" line to the log; startup
            ' continues either way.
            If Me.Permission <> TelemetryPermission.Granted Then
                m_Context.DebugLog.WriteText("OptOut", False)
            End If

            m_Context.DebugLog.WriteText("RecordProductProperties", False)
            RecordProductProperties()

            m_Context.DebugLog.WriteText("StartSDK", False)
            ' This goes straight into m_DebugLog rather than through AddDebugItem, so the size cap
            ' does not apply to it.
            m_DebugLog.Add("Developer Sandbox = " & m_UsingDeveloperSandbox)
        Catch ex As Exception
            m_Context.DebugLog.WriteText("Telemetry Startup Exception: " & ex.Message, False)
        Finally
            m_Context.DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' Dropping the reference makes Recording false, which silences all Record methods until
    ''' StartRecordingIfAllowed runs again.
    ''' </summary>
    Private Sub StopRecording()
        If Not (m_RUISDK Is Nothing) Then
            Try
                m_RUISDK = Nothing
            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Overridable hook that StartRecordingIfAllowed calls on each start, after the usage-data
    ''' folder exists.
    ''' </summary>
    Protected Overridable Sub RecordProductProperties()
        Select Case m_Context.LicenseType
            Case ProductLicenseType.Trial
            Case ProductLicenseType.Beta
            Case ProductLicenseType.Bought
            Case ProductLicenseType.Course
            Case ProductLicenseType.Book
            Case ProductLicenseType.Student
            Case ProductLicenseType.Subscription
        End Select
    End Sub

    ''' <summary>
    ''' Logged as "Custom Property: &lt;id&gt; = &lt;value&gt;", and only while Recording is true.
    ''' </summary>
    Protected Sub RecordCustomProperty(ByVal p_ID As TelemetryCustomProperty, ByVal p_Value As String)
        If Not (m_RUISDK Is Nothing) Then
            AddDebugItem("Custom Property: " & p_ID.ToString & " = " & p_Value)
        End If
    End Sub
#End Region

#Region "Individual Events Recorded"
    ''' <summary>
    ''' Category and event name are joined with a backslash; for example "Graphing" and
    ''' "DragAndDrop" give "Event: Graphing\DragAndDrop".
    ''' </summary>
    Protected Sub RecordEventSimple(ByVal p_Category As String, ByVal p_EventName As String)
        If Not (m_RUISDK Is Nothing) Then
            AddDebugItem("Event: " & p_Category & "\" & p_EventName)
        End If
    End Sub

    ''' <summary>
    ''' The Double is converted with the current culture, so 2.5 may appear as "2.5" or "2,5".
    ''' </summary>
    Protected Sub RecordEventNumeric(ByVal p_Category As String, ByVal p_EventName As String, ByVal p_CustomValue As Double)
        If Not (m_RUISDK Is Nothing) Then
            AddDebugItem("Event: " & p_Category & "\" & p_EventName & " = " & p_CustomValue)
        End If
    End Sub

    Protected Sub RecordEventCustom(ByVal p_Category As String, ByVal p_EventName As String, ByVal p_CustomValue As String)
        If Not (m_RUISDK Is Nothing) Then
            AddDebugItem("Event: " & p_Category & "\" & p_EventName & " = " & p_CustomValue)
        End If
    End Sub

    ''' <summary>
    ''' Only the exception's Message is kept; the type, stack trace and inner exceptions are
    ''' dropped.
    ''' </summary>
    Public Sub RecordException(ByVal p_Exception As Exception)
        If Not (m_RUISDK Is Nothing) Then
            AddDebugItem("Exception: " & p_Exception.Message)
        End If
    End Sub

    ''' <summary>
    ''' These wrappers fix the category and event name, so callers pass at most the varying details.
    ''' </summary>
    Public Sub RecordEvent_DataViewer_Display()
        RecordEventSimple(Me.TelemetryCategoryToText(TelemetryCategory.DataViewer), "Display")
    End Sub
    Public Sub RecordEvent_DataViewer_View(ByVal mode As String)
        RecordEventCustom(Me.TelemetryCategoryToText(TelemetryCategory.DataViewer), "View", mode)
    End Sub
    Public Sub RecordEvent_GraphingOptionsWindow_Edit()
        RecordEventSimple(Me.TelemetryCategoryToText(TelemetryCategory.GraphingOptionsWindow), "Edit")
    End Sub
    Public Sub RecordEvent_GraphingOptionsWindow_ComplementaryColor()
        RecordEventSimple(Me.TelemetryCategoryToText(TelemetryCategory.GraphingOptionsWindow), "Complementary Color")
    End Sub
    Public Sub RecordEvent_GraphingOptionsWindow_DisplayOutliers()
        RecordEventSimple(Me.TelemetryCategoryToText(TelemetryCategory.GraphingOptionsWindow), "Display Outliers")
    End Sub
    Public Sub RecordEvent_Graphing_ChartInExcel(ByVal p_CallingSource As String, ByVal p_GraphType As String, ByVal p_ChartInExcelType As String, ByVal p_Placement As String)
        ' Four fields joined by ", ". A Nothing argument becomes an empty field, so the value
        ' always keeps three separators.
        Dim l_CustomValue = $"{p_CallingSource}, {p_GraphType}, {p_ChartInExcelType}, {p_Placement}"
        RecordEventCustom(Me.TelemetryCategoryToText(TelemetryCategory.Graphing), "ChartInExcel", l_CustomValue)
    End Sub
    Public Sub RecordEvent_Graphing_DragAndDrop(ByVal p_SourceWindow As String, ByVal p_DestinationWindow As String)
        ' Nothing becomes "None", so (Nothing, "Chart") gives "None, Chart"; an empty string is
        ' left as it is.
        If p_SourceWindow Is Nothing Then p_SourceWindow = "None"
        If p_DestinationWindow Is Nothing Then p_DestinationWindow = "None"

        Dim l_CustomValue = $"{p_SourceWindow}, {p_DestinationWindow}"
        RecordEventCustom(Me.TelemetryCategoryToText(TelemetryCategory.Graphing), "DragAndDrop", l_CustomValue)
    End Sub
#End Region

#Region "Debugging"
    'The Debug Log records the first MAX_DEBUG_LOG_SIZE entries.  If more are entered, nothing happens
    ' since the assumption is Telemetry is off because the user has denied permission.  In order to 
    ' avoid taking up lots of memory, we cap it at the MAX settings.
    Public Sub AddDebugItem(ByVal p_Text As String)
        ' Keeps the earliest entries: once 100 are stored, later items are silently discarded.
        If m_DebugLog.Count < Telemetry.MAX_DEBUG_LOG_SIZE Then m_DebugLog.Add(p_Text)
    End Sub

    Public Sub DisplayDebugLog()
        ' Every stored entry follows the fixed instructions, one per line, in the order it was
        ' added.
        Dim Message As String = "Click YES to force all telemetry data to be sent right now to Revuylitics." & vbCrLf & "Click NO to wait for standard synchronization of data." & vbCrLf & vbCrLf & "Logging Data: " & vbCrLf & String.Join(vbCrLf, m_DebugLog)
    End Sub
#End Region

#Region "Private Helper Functions"
    Private Function TelemetryCategoryToText(ByVal category As TelemetryCategory) As String
        ' A category without a case yields "", which produces an event text such as "Event:
        ' \Display".
        Dim str As String = ""
        Select Case category
            Case TelemetryCategory.DataViewer
                str = "Data Viewer"
            Case TelemetryCategory.Graphing
                str = "Graphing"
            Case TelemetryCategory.GraphingOptionsWindow
                str = "Graphing Options Window"
        End Select

        Return str
    End Function
#End Region

End Class

''' <summary>
''' Uses the same per-major-version key as Telemetry, but its "UserConsent" value is separate from
''' Telemetry's "SendUsageDataState".
''' </summary>
Friend Class LocalStorage
    Private m_Context As ProductContext

    Sub New(ByVal p_Context As ProductContext)
        m_Context = p_Context
    End Sub

    Private Function RegistryKey() As String
        Return RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser) & "\UsageData\" & m_Context.Version.Major & ".0"
    End Function

    Public Property TelemetryConsent As Consent
        Get
            ' A missing value reads as -1, and any negative value means NotYetAsked. Values of 0
            ' or more are cast without a range check.
            Dim permission = CInt(RegistryUtil.ReadValue(RegistryKey, "UserConsent", -1))

            If permission < 0 Then
                Return Consent.NotYetAsked
            End If
            Return CType(permission, Consent)
        End Get
        Set(value As Consent)
            RegistryUtil.WriteValue(RegistryKey, "UserConsent", CInt(value))
        End Set
    End Property

    Public ReadOnly Property HasAlreadyPromptedForTelemetryConsent As Boolean
        Get
            ' The user has been asked once a consent is stored (the registry value behind TelemetryConsent).
            Return TelemetryConsent <> Consent.NotYetAsked
        End Get
    End Property

    Public Property UserID As String
        Get
            ' An empty stored ID is reported as Nothing, the same as an unset one.
            If Not String.IsNullOrEmpty(My.MySettings.Default.UserId) Then
                Return My.MySettings.Default.UserId
            End If
            Return Nothing
        End Get
        Set(value As String)
            ' Each assignment saves the settings immediately, so every write goes to disk.
            My.MySettings.Default.UserId = value
            My.MySettings.Default.Save()
        End Set
    End Property

    Public Property LicenseKey As String
        Get
            If Not String.IsNullOrEmpty(My.MySettings.Default.LicenseKey) Then
                Return My.MySettings.Default.LicenseKey
            End If
            Return Nothing
        End Get
        Set(value As String)
            My.MySettings.Default.LicenseKey = value
            My.MySettings.Default.Save()
        End Set
    End Property

    Public ReadOnly Property LicenseId As String
        Get
            If Not String.IsNullOrEmpty(My.MySettings.Default.LicenseKey) Then
                ' This is the Base64 of the key's UTF-8 bytes, not the key itself; for example
                ' "AB" gives "QUI=".
                Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(My.MySettings.Default.LicenseKey))
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' The settings are written first, and IsSignedIn is then derived from the stored ID, so a null
    ''' or empty ID marks the user as signed out. Because each setter saves, this causes two
    ''' settings writes.
    ''' </summary>
    Public Sub UpdateTelemetrySessionConfig(ByVal telemetrySessionConfig As TelemetrySessionConfiguration)
        With telemetrySessionConfig
            UserID = .UserData.Id
            .UserData.IsSignedIn = Not String.IsNullOrEmpty(UserID)
            LicenseKey = .LicenseData.Key
        End With
    End Sub

    Public ReadOnly Property IsActivated As Boolean
        Get
            ' An empty stored license key counts as not activated, because the LicenseKey getter
            ' returns Nothing for it.
            Return Not String.IsNullOrEmpty(LicenseKey)
        End Get
    End Property
End Class

Friend Class PrisalinTelemetryException
    Inherits Exception

    ''' <summary>
    ''' Unlike TelemetryException, this keeps an optional inner exception alongside the prefixed
    ''' message.
    ''' </summary>
    Public Sub New(ByVal p_Message As String, Optional ByVal p_InnerException As Exception = Nothing)
        MyBase.New("Telemetry Exception: " & p_Message, p_InnerException)
    End Sub
End Class
