' Manages a license server host that runs two license services side by side: a Flexera side
' configured through Server.lic and GalvatorNetwork.lic, and a Cryptlex side configured through
' DTS.dat and config.yml. The constructor checks that the files exist and can be replaced, then
' loads both sides. Loading parses the configuration files into fields, queries the Windows
' service state and rewrites the files from those fields. Most public members act on whichever
' side ViewMode selects, so callers set ViewMode first; the Refresh methods switch it temporarily
' and restore it. Port and key setters raise per-side restart flags, which StopService and the
' ServiceRequiresRestart getter clear again.
Imports System
Imports System.IO
Imports System.ServiceProcess
Imports System.Threading
Imports Galvator.DT.Core


'Disable warnings for obsolete methods if being used internally in this class
#Disable Warning BC40000

''' <summary>
''' Holds the parsed settings and cached status for both license services. Most Flexera fields have
''' a Cryptlex counterpart, and members that serve both sides pick the pair through m_ViewMode.
''' </summary>
Friend Class NetworkServer


#Region "Constant Declarations"
    ''' <summary>
    ''' Offline lease limits for the two sides, expressed in days; the constructor turns the
    ''' Cryptlex one into seconds.
    ''' </summary>
    Public Const FLEXERA_MAX_OFFLINE_LEASE_DURATION_IN_DAYS As Integer = 14
    Public Const CRYPTLEX_MAX_OFFLINE_LEASE_DURATION_IN_DAYS As Integer = 14
    ''' <summary>
    ''' Lower bound enforced by the CryptlexMaxOfflineLeaseDurationInSeconds setter: 29 throws, 30
    ''' is accepted.
    ''' </summary>
    Public Const CRYPTLEX_MIN_OFFLINE_LEASE_DURATION_IN_SECONDS As Integer = 30
    ''' <summary>
    ''' The only negative value that the CryptlexAllowedOfflineFloatingClients setter accepts.
    ''' </summary>
    Public Const CRYPTLEX_UNLIMITED_NUMBER_OF_BORROWED_TOKENS As Integer = -1
#End Region 'Constant Declarations


#Region "Private Class Data"
    ''' <summary>
    ''' Supplies the localized messages used for the displayable exceptions thrown in this class;
    ''' built once per instance from the global context's language.
    ''' </summary>
    Private m_StringServer As New StringServer(LocalizedStringCategory.Licensing, "DT.Licensing_NetworkServer", g_Context.Language)

    ''' <summary>
    ''' The constructor fixes both paths under the program directory and never reassigns them.
    ''' UpdateLicFile rewrites both files, but only Server.lic gets the identifying header.
    ''' </summary>
    Private m_ServerLicPath As String
    Private m_SurvivalLicPath As String
    Private m_ServerName As String
    Private m_LmgrdPortNumber As Integer ' 0 = ArcGIS Style port number
    Private m_VendorDaemonPortNumber As Integer ' 0 = ArcGIS Style port number
    ''' <summary>
    ''' Captured once at construction and written only into the Server.lic header.
    ''' </summary>
    Private m_EthernetAddress As String
    ''' <summary>
    ''' Loaded from the registry by Refresh_Flexera and pushed back to the registry and options file
    ''' by UpdateMaximumBorrowingPeriod; no range check is applied anywhere in this class.
    ''' </summary>
    Private m_MaximumBorrowingPeriod As Integer

    ''' <summary>
    ''' Running flags change only in UpdateServiceStatus. Restart flags are raised by the port and
    ''' key setters while the matching service runs. They are cleared by StopService, or by the
    ''' ServiceRequiresRestart getter once the service is seen stopped.
    ''' </summary>
    Private m_ServiceIsRunning As Boolean
    Private m_ServiceRequiresRestart As Boolean
    ''' <summary>
    ''' Rebuilt from scratch by UpdateLicenseCollections. GetFlexStatus_EnterpriseInfo walks the
    ''' usable list, so that list must exist first; the constructor's Refresh_Flexera call builds
    ''' it.
    ''' </summary>
    Private m_UsableLicenses As List(Of License)
    Private m_UnusableLicenses As List(Of License)
    ''' <summary>
    ''' Cached report text for the usage status properties; the Refresh methods reset it to Nothing,
    ''' so stale text is not served after a reload.
    ''' </summary>
    Private m_LicenseUsageStatus As String
    ''' <summary>
    ''' Pending manual activation requests, one per side; the constructor routes a stored request to
    ''' one of them by its license system.
    ''' </summary>
    Private m_PendingRequest As ActivationRequest

    ''' <summary>
    ''' Selects which side ServiceIsRunning, ServiceRequiresRestart, PendingRequest, the
    ''' pending-request methods and the service control methods operate on.
    ''' </summary>
    Private m_ViewMode As ServerViewMode

    Private m_CryptlexProductFilePath As String
    Private m_CryptlexConfigFilePath As String
    Private m_CryptlexApiKey As String
    Private m_CryptlexPortNumber As Integer
    Private m_CryptlexServiceIsRunning As Boolean
    Private m_CryptlexServiceRequiresRestart As Boolean
    Private m_CryptlexLicense As License
    Private m_CryptlexLicenseUsageStatus As String
    Private m_CryptlexPendingRequest As ActivationRequest

    ''' <summary>
    ''' Defaults to 14 days in seconds. config.yml overrides it during Refresh_Cryptlex when its
    ''' maxOfflineLeaseDuration value converts to an integer.
    ''' </summary>
    Private m_CryptlexMaxOfflineLeaseDurationInSeconds As Integer
    Private m_CryptlexAllowedOfflineFloatingClients As Integer
    ''' <summary>
    ''' Read from config.yml, but UpdateCryptlexConfigFile does not write this field back; it
    ''' regenerates the fingerprint value instead.
    ''' </summary>
    Private m_CryptlexCustomDeviceFingerprint As String

#End Region 'Private Class Data


#Region "Constructor"
    ''' <summary>
    ''' Throws FileNotFoundException when any of the four required files is absent. Throws a
    ''' displayable admin-privileges error when either the privilege check or the Server.lic delete
    ''' test fails. Either way nothing is loaded or rewritten.
    ''' </summary>
    Public Sub New()
        m_ServerLicPath = g_Context.ProgramDirectory & "\Server.lic"
        If Not File.Exists(m_ServerLicPath) Then
            Throw New FileNotFoundException("Missing Server.lic file.", m_ServerLicPath)
        End If

        m_SurvivalLicPath = g_Context.ProgramDirectory & "\GalvatorNetwork.lic"
        If Not File.Exists(m_SurvivalLicPath) Then
            Throw New FileNotFoundException("Missing GalvatorNetwork.lic file.", m_SurvivalLicPath)
        End If

        m_CryptlexProductFilePath = g_Context.ProgramDirectory & "\DTS.dat"
        If Not File.Exists(m_CryptlexProductFilePath) Then
            Throw New FileNotFoundException("Missing DTS.dat file.", m_CryptlexProductFilePath)
        End If

        m_CryptlexConfigFilePath = g_Context.ProgramDirectory & "\config.yml"
        If Not File.Exists(m_CryptlexConfigFilePath) Then
            Throw New FileNotFoundException("Missing config.yml file.", m_CryptlexConfigFilePath)
        End If

        If Not LicenseUtilities.HasAdministratorPrivileges(g_Context.ProgramDirectory) Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("FullAdminPrivilegesRequired"))
        End If

        ' Besides the privilege check, a real copy, delete and restore of Server.lic must succeed,
        ' which exercises the write and delete access that UpdateLicFile relies on later.
        If Not Me.TestServerLicDeletion Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("FullAdminPrivilegesRequired"))
        End If

        ' Taken from the COMPUTERNAME environment variable. It becomes the host part of
        ' ServerLocation and the client INI server entries, and is matched case-insensitively
        ' against registry connection entries.
        m_ServerName = Environ("computername")
        m_EthernetAddress = LMUtil.DetermineFlexNetMacAddress

        ' 14 × 24 × 60 × 60 = 1,209,600 seconds; ReadOptionsFromCryptlexConfigFile may replace it
        ' during Refresh_Cryptlex below.
        m_CryptlexMaxOfflineLeaseDurationInSeconds = CRYPTLEX_MAX_OFFLINE_LEASE_DURATION_IN_DAYS * 24 * 60 * 60 '14 days

        ' Default value for allowed number of offline clients is unlimited
        m_CryptlexAllowedOfflineFloatingClients = 0

        ' Order matters: the Refresh calls parse the current files into fields first, so the
        ' UpdateLicenseFiles calls that follow write back values read from those same files.
        ' Refresh_Flexera builds the license collections without an lmutil reread, and
        ' Refresh_Cryptlex is told not to stop or start the service.
        Me.Refresh_Flexera(False, True)
        Me.Refresh_Cryptlex(False)

        Me.UpdateLicenseFiles(ServerViewMode.Flexera)
        Me.UpdateLicenseFiles(ServerViewMode.Cryptlex)

        ' When no request is stored, the null-conditional yields Nothing, no Case matches and both
        ' request fields stay Nothing.
        Dim t_PendingRequest As ActivationRequest = ActivationRequest.GetPendingManualRequest(Product.GalvatorServer)
        Select Case t_PendingRequest?.LicenseSystem
            Case LicenseSystem.LexFloatServer
                m_CryptlexPendingRequest = t_PendingRequest
            Case LicenseSystem.PalFlex
                m_PendingRequest = t_PendingRequest
        End Select
        t_PendingRequest?.WriteObjectStateToLog("Pending Request")
    End Sub

    ''' <summary>
    ''' Returns True only when Server.lic could be copied to Server.lic.bak, deleted and copied
    ''' back; any exception in the sequence yields False. An existing .bak is deleted first because
    ''' File.Copy without overwrite throws when the target exists. The .bak copy is left in place
    ''' afterwards.
    ''' </summary>
    Public Function TestServerLicDeletion() As Boolean
        Dim r_Result As Boolean
        Try
            Dim t_BackupFile As String = m_ServerLicPath & ".bak"
            If File.Exists(t_BackupFile) Then
                File.Delete(t_BackupFile)
            End If
            File.Copy(m_ServerLicPath, t_BackupFile)
            File.Delete(m_ServerLicPath)
            File.Copy(t_BackupFile, m_ServerLicPath)
            r_Result = True
        Catch ex As Exception
            r_Result = False
        End Try
        Return r_Result
    End Function
#End Region 'Constructor


#Region "Public Properties"
    ''' <summary>
    ''' Plain setter with no side effects; changing it only redirects which side the mode-dependent
    ''' members read and write.
    ''' </summary>
    Public Property ViewMode As ServerViewMode
        Get
            Return m_ViewMode
        End Get
        Set(value As ServerViewMode)
            m_ViewMode = value
        End Set
    End Property

    ReadOnly Property ServerLicPath As String
        Get
            Return m_ServerLicPath
        End Get
    End Property

    ''' <summary>
    ''' Not stored; built from the program directory on every read.
    ''' </summary>
    ReadOnly Property OptionsFilePath As String
        Get
            Return g_Context.ProgramDirectory & "\Galvator.opt"
        End Get
    End Property

    ReadOnly Property ServerName As String
        Get
            Return m_ServerName
        End Get
    End Property

    ''' <summary>
    ''' The setter raises the Flexera restart flag only when the value changes while the service is
    ''' recorded as running. Example: running on 27000, setting 27005 sets the flag; setting 27000
    ''' again leaves it True until StopService or a stopped-service read of ServiceRequiresRestart
    ''' clears it.
    ''' </summary>
    Public Property LmgrdPortNumber As Integer
        ' 0 = ArcGIS Style port number
        Get
            Return m_LmgrdPortNumber
        End Get
        Set(value As Integer)
            If value <> m_LmgrdPortNumber And m_ServiceIsRunning Then
                m_ServiceRequiresRestart = True
            End If
            m_LmgrdPortNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Same restart rule as LmgrdPortNumber, for the PORT= value that UpdateLicFile writes on the
    ''' VENDOR line.
    ''' </summary>
    Public Property VendorDaemonPortNumber As Integer
        ' 0 = ArcGIS Style port number
        Get
            Return m_VendorDaemonPortNumber
        End Get
        Set(value As Integer)
            If value <> m_VendorDaemonPortNumber And m_ServiceIsRunning Then
                m_ServiceRequiresRestart = True
            End If
            m_VendorDaemonPortNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Changing the key or the port while the Cryptlex service is recorded as running marks that
    ''' side for restart; UpdateCryptlexConfigFile writes both values into config.yml.
    ''' </summary>
    Public Property CryptlexApiKey As String
        Get
            Return m_CryptlexApiKey
        End Get
        Set(value As String)
            If value <> m_CryptlexApiKey And m_CryptlexServiceIsRunning Then
                m_CryptlexServiceRequiresRestart = True
            End If
            m_CryptlexApiKey = value
        End Set
    End Property

    Public Property CryptlexPortNumber As Integer
        Get
            Return m_CryptlexPortNumber
        End Get
        Set(value As Integer)
            If value <> m_CryptlexPortNumber And m_CryptlexServiceIsRunning Then
                m_CryptlexServiceRequiresRestart = True
            End If
            m_CryptlexPortNumber = value
        End Set
    End Property

    ''' <summary>
    ''' Rejects values below 30 seconds with ArgumentOutOfRangeException and has no upper check. The
    ''' new value reaches config.yml only on the next UpdateCryptlexConfigFile.
    ''' </summary>
    Public Property CryptlexMaxOfflineLeaseDurationInSeconds As Integer
        Get
            Return m_CryptlexMaxOfflineLeaseDurationInSeconds
        End Get
        Set(value As Integer)
            If value < CRYPTLEX_MIN_OFFLINE_LEASE_DURATION_IN_SECONDS Then
                Throw New ArgumentOutOfRangeException
            End If
            m_CryptlexMaxOfflineLeaseDurationInSeconds = value
        End Set
    End Property

    ''' <summary>
    ''' Accepts zero, any positive count, or -1; any other negative value, such as -2, throws
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Public Property CryptlexAllowedOfflineFloatingClients As Integer
        Get
            Return m_CryptlexAllowedOfflineFloatingClients
        End Get
        Set(value As Integer)
            If value < 0 AndAlso value <> CRYPTLEX_UNLIMITED_NUMBER_OF_BORROWED_TOKENS Then
                Throw New ArgumentOutOfRangeException
            End If
            m_CryptlexAllowedOfflineFloatingClients = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the value only; it is persisted to the registry and the options file when
    ''' UpdateLicenseFiles runs for the Flexera side.
    ''' </summary>
    Public Property MaximumBorrowingPeriod As Integer
        Get
            Return m_MaximumBorrowingPeriod
        End Get
        Set(value As Integer)
            m_MaximumBorrowingPeriod = value
        End Set
    End Property

    ReadOnly Property ServerLocation As String
        Get
            Dim r_Result As String = "@" & m_ServerName
            If m_LmgrdPortNumber Then
                r_Result = m_LmgrdPortNumber & r_Result
            End If
            Return r_Result
        End Get
    End Property

    ''' <summary>
    ''' Returns the cached flag for the current ViewMode without querying the service; call
    ''' UpdateServiceStatus first for a fresh value. Any other ViewMode value throws.
    ''' </summary>
    ReadOnly Property ServiceIsRunning As Boolean
        Get
            Select Case Me.ViewMode
                Case ServerViewMode.Cryptlex
                    Return m_CryptlexServiceIsRunning
                Case ServerViewMode.Flexera
                    Return m_ServiceIsRunning
                Case Else
                    Throw New IndexOutOfRangeException("viewMode")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Reading this property also resets the flag of a service recorded as stopped. A restart
    ''' request raised while the service was running is therefore dropped once the service is seen
    ''' stopped.
    ''' </summary>
    ReadOnly Property ServiceRequiresRestart As Boolean
        Get
            Select Case Me.ViewMode
                Case ServerViewMode.Cryptlex
                    If Not m_CryptlexServiceIsRunning Then
                        m_CryptlexServiceRequiresRestart = False
                    End If
                    Return m_CryptlexServiceRequiresRestart
                Case ServerViewMode.Flexera
                    If Not m_ServiceIsRunning Then
                        m_ServiceRequiresRestart = False
                    End If
                    Return m_ServiceRequiresRestart
                Case Else
                    Throw New IndexOutOfRangeException("viewMode")
            End Select
        End Get
    End Property

    ReadOnly Property CryptlexLicense As License
        Get
            Return m_CryptlexLicense
        End Get
    End Property

    ''' <summary>
    ''' These return the live lists, which are Nothing until UpdateLicenseCollections has run.
    ''' </summary>
    ReadOnly Property UsableLicenses As IEnumerable(Of License)
        Get
            Return m_UsableLicenses
        End Get
    End Property

    ReadOnly Property UnusableLicenses As IEnumerable(Of License)
        Get
            Return m_UnusableLicenses
        End Get
    End Property

    ''' <summary>
    ''' This getter throws for an unknown ViewMode, whereas ClearPendingRequest and
    ''' SetPendingRequest silently do nothing in that case.
    ''' </summary>
    ReadOnly Property PendingRequest As ActivationRequest
        Get
            Select Case Me.ViewMode
                Case ServerViewMode.Cryptlex
                    Return m_CryptlexPendingRequest
                Case ServerViewMode.Flexera
                    Return m_PendingRequest
                Case Else
                    Throw New IndexOutOfRangeException("viewMode")
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Asks the request object to clear its own stored state before dropping this instance's
    ''' reference; when there is no request, the null-conditional call is skipped.
    ''' </summary>
    Public Sub ClearPendingRequest()
        Select Case Me.ViewMode
            Case ServerViewMode.Cryptlex
                m_CryptlexPendingRequest?.ClearPendingRequest()
                m_CryptlexPendingRequest = Nothing
            Case ServerViewMode.Flexera
                m_PendingRequest?.ClearPendingRequest()
                m_PendingRequest = Nothing
        End Select
    End Sub

    ''' <summary>
    ''' Nothing is treated as a clear. Otherwise the request is persisted before it is stored, so
    ''' the field is set only when persisting did not throw.
    ''' </summary>
    Public Sub SetPendingRequest(p_Request As ActivationRequest)
        If p_Request Is Nothing Then
            Me.ClearPendingRequest()
            Return
        End If

        Select Case Me.ViewMode
            Case ServerViewMode.Cryptlex
                p_Request.PersistAsPendingManualRequest()
                m_CryptlexPendingRequest = p_Request
            Case ServerViewMode.Flexera
                p_Request.PersistAsPendingManualRequest()
                m_PendingRequest = p_Request
        End Select
    End Sub

#End Region 'Public Properties


#Region "Public Methods"
    ''' <summary>
    ''' Reloads the Flexera side with ViewMode forced to Flexera, so UpdateServiceStatus queries the
    ''' right service. The caller's ViewMode is restored in Finally even on failure. The flags
    ''' choose whether lmutil rereads Server.lic and whether the license collections are rebuilt.
    ''' </summary>
    Public Sub Refresh_Flexera(p_IncludeLMUtilReread As Boolean, p_UpdateLicenseCollections As Boolean)
        Dim t_ViewMode As ServerViewMode = Me.ViewMode
        Try
            Me.ViewMode = ServerViewMode.Flexera

            ' Server.lic Options File
            g_DebugLog.WriteText($"NetworkServer::Refresh_Flexera IncludeLMUtilReread = {p_IncludeLMUtilReread} UpdateLicenseCollections = {p_UpdateLicenseCollections}", True)


            ' Throws when Server.lic lacks a SERVER or VENDOR line or has OPTIONS= on its VENDOR
            ' line, which ends the refresh before the registry or the service are touched.
            Me.ReadOptionsFromServerLicFile()

            ' Max Borrowing Period
            m_MaximumBorrowingPeriod = RegistryUtil.ReadValue(g_Context.RootRegistryKey(RegistryBranch.LocalMachine), "MaxBorrowingPeriod", DEFAULT_MAX_BORROWING_PERIOD)
            ' The registry value, or the default when it is absent, is written straight back to
            ' the registry and to the options file, keeping both in step with the field.
            Me.UpdateMaximumBorrowingPeriod()

            Me.UpdateServiceStatus()

            ' The reread happens after the service status update and uses the Server.lic currently
            ' on disk.
            If p_IncludeLMUtilReread Then
                LMUtil.RereadLicenseFile(m_ServerLicPath)
            End If

            ' Update License Collections
            If p_UpdateLicenseCollections Then
                Me.UpdateLicenseCollections()
            End If

            ' Drops the cached usage text, so LicenseUsageStatus(False) returns Nothing until an
            ' update is forced.
            m_LicenseUsageStatus = Nothing

            g_DebugLog.WriteCloseIndent()
        Finally
            Me.ViewMode = t_ViewMode
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the Cryptlex side under a temporary Cryptlex ViewMode. With p_RestartService, a
    ''' running service is stopped before DTS.dat and config.yml are rewritten and started again
    ''' afterwards, so the files change while it is down. Without it, the files are rewritten and
    ''' the service keeps its current state.
    ''' </summary>
    Public Sub Refresh_Cryptlex(p_RestartService As Boolean)
        Dim t_ViewMode As ServerViewMode = Me.ViewMode
        Try
            Me.ViewMode = ServerViewMode.Cryptlex

            g_DebugLog.WriteText("NetworkServer::Refresh_Cryptlex", True)

            If p_RestartService Then
                If m_CryptlexServiceIsRunning Then
                    Me.StopService()
                End If
            End If


            Me.UpdateCryptlexProductFile()

            ' Reading before writing makes the rewrite keep the values already in config.yml, such
            ' as port and apiKey, while cryptlexHost and the fingerprint are regenerated.
            Me.ReadOptionsFromCryptlexConfigFile()
            Me.UpdateCryptlexConfigFile()

            If p_RestartService Then
                If Not m_CryptlexServiceIsRunning Then
                    ' A successful StopService leaves the running flag False, so the start runs
                    ' whether or not the service was running when this method was entered.
                    Me.StartService()
                End If
            End If

            ' A fresh status is needed before UpdateCryptlexLicense, which refuses to query the
            ' server unless the service is recorded as running.
            Me.UpdateServiceStatus()

            ' Update License Collections
            Me.UpdateCryptlexLicense()

            m_CryptlexLicenseUsageStatus = Nothing

            g_DebugLog.WriteCloseIndent()
        Finally
            Me.ViewMode = t_ViewMode
        End Try
    End Sub

    ''' <summary>
    ''' Replaces both lists, then sorts every license reported by PalNetSvrUtil into usable or
    ''' unusable by CanBeCheckedOut. An entry whose License construction throws is logged and left
    ''' out of both lists; a Nothing array leaves both lists empty.
    ''' </summary>
    Private Sub UpdateLicenseCollections()
        g_DebugLog.WriteText("UpdateLicenseCollections", True)

        m_UsableLicenses = New List(Of License)
        m_UnusableLicenses = New List(Of License)

        Dim t_LicenseInfoArray As PalFlexServerLicenseInfo() = PalNetSvrUtil.PNS8_GetAllLicenseInfo2() 'This is safe to call even if licenses aren't present.  Need to do post work with FLEXlm.
        If t_LicenseInfoArray IsNot Nothing Then
            g_DebugLog.WriteText("Found " & CStr(t_LicenseInfoArray.Count) & " licenses.")
            For Each t_LicenseInfo As PalFlexServerLicenseInfo In t_LicenseInfoArray
                Try
                    Dim t_License As New License(t_LicenseInfo)
                    If t_License.CanBeCheckedOut Then
                        g_DebugLog.WriteText("Usable: " & t_LicenseInfo.Signature)
                        m_UsableLicenses.Add(t_License)
                    Else
                        g_DebugLog.WriteText("Unusable: " & t_LicenseInfo.Signature)
                        m_UnusableLicenses.Add(t_License)
                    End If
                Catch ex As Exception
                    g_DebugLog.WriteText(" - Exception: " & ex.Message)
                End Try
            Next
        Else
            g_DebugLog.WriteText("No licenses found.")
        End If

        g_DebugLog.WriteCloseIndent()
    End Sub

    ''' <summary>
    ''' Builds one License from the server's license info. An empty key or an activatedAt of 0
    ''' counts as no license and sets Nothing. Any exception, including the not-running check, is
    ''' only logged and leaves m_CryptlexLicense at its previous value.
    ''' </summary>
    Private Sub UpdateCryptlexLicense()
        g_DebugLog.WriteText("UpdateCryptlexLicense", True)

        Try
            If Not Me.ServiceIsRunning Then
                Throw New PalDisplayableException("Service is not running.")
            End If

            Dim t_ServerLicenseInfo As CryptlexJSON_LicenseInfo = CryptlexLicenseUtilities.GetServerLicenseInfo(Me.ServerName, Me.CryptlexPortNumber, Me.CryptlexApiKey)
            If String.IsNullOrWhiteSpace(t_ServerLicenseInfo.key) OrElse t_ServerLicenseInfo.activatedAt = 0 Then
                m_CryptlexLicense = Nothing
                g_DebugLog.WriteText($"CryptlexLicense: No license available")
            Else
                ' Only key, expiresAt and allowedFloatingClients come from the server; every other
                ' field is fixed to a concurrent, floating, checkout-able server license.
                Dim t_LicenseInfo As New PalFlexServerLicenseInfo With {
                    .ActivationID = t_ServerLicenseInfo.key,
                    .ActivationStatus = ActivationStatusConstants.Active,
                    .Edition = DLMLicenseInfoConstants.PVL_Any,
                    .ExpirationDate = New DateInfo(DateUtil.UnixTimestampToDateTime(t_ServerLicenseInfo.expiresAt)),
                    .LicenseProduct = CType(Product.GalvatorServer, Integer),
                    .ServerLicenseType = ServerNetworkType.Concurrent,
                    .Source = LicenseSource.Cryptlex,
                    .ProductType = ProductEdition.Floating,
                    .ServerNumUsers = CType(t_ServerLicenseInfo.allowedFloatingClients, Integer),
                    .CanBeCheckedOut = True
                }
                m_CryptlexLicense = New License(t_LicenseInfo)
                g_DebugLog.WriteText($"CryptlexLicense: {m_CryptlexLicense.Signature}")
            End If
        Catch ex As Exception
            g_DebugLog.WriteText(" - Exception: " & ex.Message)
        End Try

        g_DebugLog.WriteCloseIndent()
    End Sub

    ''' <summary>
    ''' Starts the service for the current ViewMode and waits up to 10 seconds for Running. A failed
    ''' start or a timeout from WaitForStatus is wrapped in a displayable exception that carries the
    ''' service name.
    ''' </summary>
    Public Sub StartService()
        Dim t_ServiceName As String = If(Me.ViewMode = ServerViewMode.Cryptlex, "DTS License Service", "Galvator License Service")

        Try
            Dim t_ServiceController As New ServiceController(t_ServiceName)
            Dim t_ServiceTimeout As TimeSpan = TimeSpan.FromSeconds(10)
            t_ServiceController.Start()
            t_ServiceController.WaitForStatus(ServiceControllerStatus.Running, t_ServiceTimeout)
        Catch ex As Exception
            Throw New PalDisplayableException(m_StringServer.ResourceString("UnableToStartService", t_ServiceName), ex)
        End Try

        ' Re-reads the status through UpdateServiceStatus, which also pauses one second, and
        ' throws if the service is still not Running after the wait returned.
        Me.UpdateServiceStatus()

        If Not Me.ServiceIsRunning Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("UnableToStartService", t_ServiceName))
        End If
    End Sub
    ''' <summary>
    ''' Mirror of StartService. The side's restart flag is cleared only after the service is
    ''' confirmed stopped, since a stop satisfies any pending restart.
    ''' </summary>
    Public Sub StopService()
        Dim t_ServiceName As String = If(Me.ViewMode = ServerViewMode.Cryptlex, "DTS License Service", "Galvator License Service")

        Try
            Dim t_ServiceController As New ServiceController(t_ServiceName)
            Dim t_ServiceTimeout As TimeSpan = TimeSpan.FromSeconds(10)
            t_ServiceController.Stop()
            t_ServiceController.WaitForStatus(ServiceControllerStatus.Stopped, t_ServiceTimeout)
        Catch ex As Exception
            Throw New PalDisplayableException(m_StringServer.ResourceString("UnableToStopService", t_ServiceName), ex)
        End Try

        Me.UpdateServiceStatus()

        If Me.ServiceIsRunning Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("UnableToStopService", t_ServiceName))
        Else
            Select Case Me.ViewMode
                Case ServerViewMode.Cryptlex
                    m_CryptlexServiceRequiresRestart = False
                Case ServerViewMode.Flexera
                    m_ServiceRequiresRestart = False
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Sets only the running flag of the current ViewMode. The one-second sleep comes before every
    ''' query, so each call takes at least a second. Any exception, such as for a service that is
    ''' not installed, records the service as not running instead of propagating.
    ''' </summary>
    Public Sub UpdateServiceStatus()
        Dim t_ServiceName As String = If(Me.ViewMode = ServerViewMode.Cryptlex, "DTS License Service", "Galvator License Service")

        Try
            Dim t_ServiceController As New ServiceController(t_ServiceName)
            Thread.Sleep(1000)
            t_ServiceController.Refresh()

            Select Case Me.ViewMode
                Case ServerViewMode.Cryptlex
                    m_CryptlexServiceIsRunning = (t_ServiceController.Status = ServiceControllerStatus.Running)
                Case ServerViewMode.Flexera
                    m_ServiceIsRunning = (t_ServiceController.Status = ServiceControllerStatus.Running)
            End Select
        Catch ex As Exception
            Select Case Me.ViewMode
                Case ServerViewMode.Cryptlex
                    m_CryptlexServiceIsRunning = False
                Case ServerViewMode.Flexera
                    m_ServiceIsRunning = False
            End Select
        End Try
    End Sub

    ''' <summary>
    ''' Default property: with True the text is rebuilt first; with False the cached text, possibly
    ''' Nothing, is returned.
    ''' </summary>
    Default ReadOnly Property LicenseUsageStatus(p_ForceUpdate As Boolean) As String
        Get
            If p_ForceUpdate Then
                Me.UpdateLicenseUsageStatus()
            End If
            Return m_LicenseUsageStatus
        End Get
    End Property

    ''' <summary>
    ''' Same caching rule as LicenseUsageStatus, for the Cryptlex report.
    ''' </summary>
    ReadOnly Property CryptlexLicenseUsageStatus(p_ForceUpdate As Boolean) As String
        Get
            If p_ForceUpdate Then
                Me.UpdateCryptlexLicenseUsageStatus()
            End If
            Return m_CryptlexLicenseUsageStatus
        End Get
    End Property

    ''' <summary>
    ''' The field is cleared first, so any failure, from lmutil or from the enterprise summary,
    ''' leaves Nothing rather than stale text.
    ''' </summary>
    Public Sub UpdateLicenseUsageStatus()
        Try
            m_LicenseUsageStatus = Nothing
            Dim t_TextToWrite As String = LMUtil.GetNetworkUsageStatus(m_ServerLicPath)

            ' Remove "Galvator_Network" entries from the lmutil Usage Status
            Dim t_List As New List(Of String)(t_TextToWrite.Split(vbLf))
            ' Walks backwards so that RemoveAt does not shift lines still to be checked. With
            ' matches at indices 2 and 3, index 3 is removed before index 2, and every line is
            ' still visited.
            For t_Index As Integer = t_List.Count - 1 To 0 Step -1
                If t_List.Item(t_Index).Contains("Galvator_Network") Then
                    t_List.RemoveAt(t_Index)
                End If
            Next
            ' Rejoining on LF restores the original breaks, because splitting on LF left any CR at
            ' the line ends in place. The enterprise summary, which may be empty, and a heading
            ' are then put in front.
            t_TextToWrite = String.Join(vbLf, t_List)

            ' Add Enterprise Information
            t_TextToWrite = Me.GetFlexStatus_EnterpriseInfo & "Concurrent License Status:" & ControlChars.NewLine & t_TextToWrite

            m_LicenseUsageStatus = t_TextToWrite
        Catch ex As Exception
            ' No action necessary.
        End Try
    End Sub

    ''' <summary>
    ''' Combines two server queries, stats and floating licenses, into a text report: a block of
    ''' totals, then an Online Users group and an Offline Users group, each omitted when empty. Any
    ''' failure leaves the status Nothing. That includes a license with two UserName metadata
    ''' entries, which makes SingleOrDefault throw.
    ''' </summary>
    Public Sub UpdateCryptlexLicenseUsageStatus()
        Try
            m_CryptlexLicenseUsageStatus = Nothing
            Dim t_ServerStats As CryptlexJSON_LicenseStats = CryptlexLicenseUtilities.GetServerStats(Me.ServerName, Me.CryptlexPortNumber, Me.CryptlexApiKey)
            Dim t_FloatingLicences As IEnumerable(Of CryptlexJSON_FloatingLicense) = CryptlexLicenseUtilities.GetFloatingLicenses(Me.ServerName, Me.CryptlexPortNumber, Me.CryptlexApiKey)
            Dim t_TextToWrite As String = "Concurrent License Status:" & Environment.NewLine & Environment.NewLine

            t_TextToWrite &= String.Format("Licenses issued: {0}", t_ServerStats.allowedFloatingClients) & Environment.NewLine
            t_TextToWrite &= String.Format("Licenses in use: {0} ({1} offline)", t_ServerStats.totalFloatingClients, t_ServerStats.totalOfflineFloatingClients) & Environment.NewLine
            t_TextToWrite &= String.Format("Lease duration: {0} secs", t_ServerStats.leaseDuration) & Environment.NewLine
            t_TextToWrite &= String.Format("Status: {0}", t_ServerStats.status) & Environment.NewLine
            t_TextToWrite &= String.Format("LexFloatServer: {0}", t_ServerStats.version) & Environment.NewLine

            ' The Where filters are lazy, so Count and the inner loop each enumerate
            ' t_FloatingLicences again.
            Dim t_Groups As New Dictionary(Of String, IEnumerable(Of CryptlexJSON_FloatingLicense))
            t_Groups.Add("Online Users:", t_FloatingLicences.Where(Function(x) Not x.offline))
            t_Groups.Add("Offline Users:", t_FloatingLicences.Where(Function(x) x.offline))

            For Each t_Pair As KeyValuePair(Of String, IEnumerable(Of CryptlexJSON_FloatingLicense)) In t_Groups
                If t_Pair.Value.Count = 0 Then
                    Continue For
                End If

                t_TextToWrite &= Environment.NewLine & t_Pair.Key & Environment.NewLine
                For Each t_FloatingLicense As CryptlexJSON_FloatingLicense In t_Pair.Value
                    ' Each entry reads like "<created> -> Host: host1 (unknown); OS: windows 10;
                    ' User: unknown; LexFloatClient: 4.0" followed by a newline. Missing fields
                    ' show as unknown, and every field is lowercased.
                    Dim t_UserName As String = Nothing
                    If t_FloatingLicense.metadata IsNot Nothing Then
                        t_UserName = t_FloatingLicense.metadata.SingleOrDefault(Function(x) x.key = "UserName")?.value
                    End If
                    t_TextToWrite &= String.Format("{0} -> Host: {1} ({2}); OS: {3} {4}; User: {5}; LexFloatClient: {6} {7}",
                                   DateUtil.UnixTimestampToDateTime(t_FloatingLicense.createdAt),
                                   If(t_FloatingLicense.hostname, "unknown").ToLower,
                                   If(t_FloatingLicense.ip, "unknown").ToLower,
                                   If(t_FloatingLicense.os, "unknown").ToLower,
                                   If(t_FloatingLicense.osVersion, "unknown").ToLower,
                                   If(t_UserName, "unknown").ToLower,
                                   If(t_FloatingLicense.clientVersion, "unknown").ToLower,
                                   Environment.NewLine)
                Next
            Next

            m_CryptlexLicenseUsageStatus = t_TextToWrite
        Catch ex As Exception
            ' No action necessary.
        End Try
    End Sub

    ''' <summary>
    ''' Summarises the enterprise trusted-storage licenses in the usable list; both conditions are
    ''' evaluated, since And does not short-circuit. With one license A1 at 3 of 10 clients, the
    ''' result is the heading, a blank line, "A1 : 3 clients activated of 10" and two line breaks.
    ''' With no match it returns an empty string and no heading.
    ''' </summary>
    Private Function GetFlexStatus_EnterpriseInfo() As String
        Dim t_EnterpriseInfo As String = ""
        For Each t_License As License In Me.m_UsableLicenses
            If (t_License.ServerNetworkType = Licensing.ServerNetworkType.Enterprise And t_License.LicenseSource = LicenseSource.TrustedStorage) Then
                Dim t_NumActivatedUsers As Long = t_License.ServerNumActivatedUsers
                t_EnterpriseInfo &= vbNewLine & t_License.ActivationID & " : " & t_NumActivatedUsers & " clients activated of " & t_License.ServerNumUsers
            End If
        Next
        If t_EnterpriseInfo <> "" Then
            t_EnterpriseInfo = "Enterprise License Status:" & vbNewLine & t_EnterpriseInfo & vbNewLine & vbNewLine
        End If
        Return t_EnterpriseInfo
    End Function

    ''' <summary>
    ''' Uses the first SERVER line and the first VENDOR line after tabs become spaces and each line
    ''' is trimmed and uppercased, so matching ignores case and later duplicates are ignored. A
    ''' missing line, or an OPTIONS= flag on VENDOR, throws a displayable exception.
    ''' </summary>
    Private Sub ReadOptionsFromServerLicFile()
        g_DebugLog.WriteText("ReadOptionsFromServerLicFile", True)

        If Not File.Exists(m_ServerLicPath) Then
            Throw New FileNotFoundException(m_StringServer.ResourceString("UnableToLocateFile", m_ServerLicPath))
        End If

        g_DebugLog.WriteText("Reading Server.Lic")

        Dim t_FileLines As String() = File.ReadAllLines(m_ServerLicPath)
        Dim t_ServerDefinitionLine As String = Nothing
        Dim t_VendorDefinitionLine As String = Nothing

        For Each t_Line As String In t_FileLines
            t_Line = Replace(t_Line, vbTab, " ")
            t_Line = t_Line.Trim.ToUpperInvariant

            If t_ServerDefinitionLine Is Nothing Then
                If t_Line.StartsWith("SERVER ") Then
                    t_ServerDefinitionLine = t_Line
                End If
            End If

            If t_VendorDefinitionLine Is Nothing Then
                If t_Line.StartsWith("VENDOR ") Then
                    t_VendorDefinitionLine = t_Line
                End If
            End If
        Next

        If t_ServerDefinitionLine Is Nothing Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("MissingDefinitionLine", m_ServerLicPath, "SERVER"))
        ElseIf t_VendorDefinitionLine Is Nothing Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("MissingDefinitionLine", m_ServerLicPath, "VENDOR"))
        Else
            g_DebugLog.WriteText("serverDefinitionLine = " & t_ServerDefinitionLine)
            g_DebugLog.WriteText("vendorDefinitionLine = " & t_VendorDefinitionLine)
        End If

        ' Populate "SERVER" definition line values
        m_LmgrdPortNumber = 0

        ' The port is the fourth field of a split on single spaces and must be an integer from 1
        ' to 65535: "SERVER HOST1 0123 27000" gives 27000. A line with only three fields, or a
        ' non-numeric fourth field, leaves the port at 0.
        Dim t_SubStrngs As String() = t_ServerDefinitionLine.Split(New Char() {" "c})
        If t_SubStrngs.Count > 3 Then
            If StringUtil.IsInteger(t_SubStrngs(3), 1, 65535) Then
                m_LmgrdPortNumber = CInt(t_SubStrngs(3))
            End If
        End If
        g_DebugLog.WriteText("LmgrdPortNumber = " & m_LmgrdPortNumber)

        ' Populate "VENDOR" definition line values
        If t_VendorDefinitionLine.Contains("OPTIONS=") Then
            Throw New PalDisplayableException(m_StringServer.ResourceString("VendorLineMayNotContainOptionsFlag"))
        Else
            ' Every field is scanned for PORT= and the last match wins. "VENDOR GALVATOR
            ' PORT=27001" yields 27001, while a value CInt cannot convert throws the displayable
            ' UnableToReadVendorPort error.
            m_VendorDaemonPortNumber = 0
            If t_VendorDefinitionLine.Contains("PORT=") Then
                Try
                    For Each t_Field In t_VendorDefinitionLine.Split(New Char() {" "c})
                        If t_Field.StartsWith("PORT=") Then
                            m_VendorDaemonPortNumber = CInt(t_Field.Split(New Char() {"="c})(1))
                        End If
                    Next
                Catch ex As Exception
                    Throw New PalDisplayableException(m_StringServer.ResourceString("UnableToReadVendorPort"))
                End Try
            End If
        End If

        g_DebugLog.WriteText("VendorDaemonPortNumber = " & m_VendorDaemonPortNumber)
        g_DebugLog.WriteCloseIndent()
    End Sub

    ''' <summary>
    ''' Writes the in-memory settings out for one side. For Cryptlex that is config.yml and the
    ''' registry connection list; for Flexera it is both .lic files, the registry connection list
    ''' and the borrowing period. Any other view mode writes nothing.
    ''' </summary>
    Public Sub UpdateLicenseFiles(p_ViewMode As ServerViewMode)
        Select Case p_ViewMode
            Case ServerViewMode.Cryptlex
                Me.UpdateCryptlexConfigFile()
                Me.UpdateNetworkConnections_Cryptlex()
            Case ServerViewMode.Flexera
                Me.UpdateLicFile(m_ServerLicPath, False)
                Me.UpdateLicFile(m_SurvivalLicPath, True)
                Me.UpdateNetworkConnections_Flexera()
                Me.UpdateMaximumBorrowingPeriod()
        End Select
    End Sub

    ''' <summary>
    ''' Regenerates a .lic file. Every old #@&gt; header line is dropped, a fresh header is added
    ''' only for Server.lic, the first SERVER and VENDOR lines are rebuilt from the port fields,
    ''' later SERVER and VENDOR lines are dropped, and all other lines are copied unchanged. A file
    ''' without a SERVER line throws before anything is written.
    ''' </summary>
    Private Sub UpdateLicFile(p_FilePath As String, p_CommunicationsPortNumberChangeOnly As Boolean)
        Try
            g_DebugLog.WriteText("NetworkServer::UpdateLicFile [" & p_FilePath & "]")

            If Not File.Exists(p_FilePath) Then
                Throw New FileNotFoundException(m_StringServer.ResourceString("UnableToLocateFile", p_FilePath))
            End If

            Dim t_TempFilePath As String = StringUtil.AddTrailingString(Path.GetTempPath, "\") & "tmp.lic"
            If File.Exists(t_TempFilePath) Then
                File.Delete(t_TempFilePath)
            End If

            Dim t_FileLines As String() = File.ReadAllLines(p_FilePath)
            Dim t_LinesToWrite As New List(Of String)

            ' Add identifying information
            If Not p_CommunicationsPortNumberChangeOnly Then
                t_LinesToWrite.Add("#@> " & StrDup(50, "-"))
                t_LinesToWrite.Add("#@> Updated by Galvator Server Manager " & g_Context.Version.VersionString(False))
                t_LinesToWrite.Add("#@> Date = " & DateTime.Today.ToString & " " & DateTime.Now.ToShortTimeString)
                t_LinesToWrite.Add("#@> Organization = " & g_Context.RegisteredCompany)
                t_LinesToWrite.Add("#@> Server Name = " & m_ServerName)
                t_LinesToWrite.Add("#@> Ethernet Address = " & m_EthernetAddress)
                t_LinesToWrite.Add("#@> " & StrDup(50, "-"))
            End If

            ' Add the existing license file's contents (except for any existing identifying information, SERVER or VENDOR definition lines)
            Dim t_FoundServerDefinitionLine As Boolean = False
            Dim t_FoundVendorDefinitionLine As Boolean = False
            For Each t_FileLine In t_FileLines
                ' Only the uppercased leading token is matched. Blank lines give an empty token
                ' and fall through to Case Else, so they are kept.
                Dim t_Token As String = t_FileLine.Trim.Split(New Char() {" "c})(0).ToUpperInvariant
                Select Case t_Token
                    Case "#@>"
                        ' Skip lines that contain identifying information.
                    Case "SERVER"
                        If Not t_FoundServerDefinitionLine Then
                            ' Only output the first SERVER line, and replace it.
                            ' Fields: SERVER host host_id [portnumber]
                            t_FoundServerDefinitionLine = True
                            Dim a_Tokens As String() = Split(t_FileLine.Trim, " ")   ' Just split on single spaces.

                            'Change the port number.  Don't add it if the port number is 0, the ArcGIS default.
                            If m_LmgrdPortNumber = 0 Then
                                ' ReDim Preserve truncates or pads the tokens. With port 0,
                                ' "SERVER host1 0123 27000" becomes "SERVER host1 0123"; with port
                                ' 28000, the fourth token becomes "28000". Any tokens past the
                                ' fourth are discarded either way.
                                ReDim Preserve a_Tokens(2)
                            Else
                                ReDim Preserve a_Tokens(3)
                                a_Tokens(3) = CStr(m_LmgrdPortNumber)
                            End If

                            ' Add a new server definition line
                            Dim t_ModifiedLine As String = String.Join(" ", a_Tokens)
                            t_LinesToWrite.Add(t_ModifiedLine)
                        End If

                    Case "VENDOR"
                        If Not t_FoundVendorDefinitionLine Then
                            ' Only output the first VENDOR line, and replace it.
                            ' Format of VENDOR line:
                            ' VENDOR vendor [PORT=port] [OPTIONS=optionsfilepath] [GROUP=groupfilepath] [JAVA_VENDOR]
                            t_FoundVendorDefinitionLine = True
                            ' The VENDOR line is rebuilt from scratch, so attributes other than a
                            ' nonzero PORT=, such as OPTIONS= or GROUP=, are not carried over.
                            Dim t_ModifiedLine As String = "VENDOR galvator"
                            If m_VendorDaemonPortNumber Then
                                t_ModifiedLine &= " PORT=" & m_VendorDaemonPortNumber
                            End If


                            t_LinesToWrite.Add(t_ModifiedLine)
                        End If
                    Case Else
                        ' Write every other existing line.
                        t_LinesToWrite.Add(t_FileLine)
                End Select
            Next

            'Fail if we could not find a server definition line
            If Not t_FoundServerDefinitionLine Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("MissingDefinitionLine", p_FilePath, "SERVER"))
            End If

            File.WriteAllLines(p_FilePath, t_LinesToWrite)
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' Updates the registry list of Flexera server connections: every entry whose server name
    ''' matches this machine, ignoring case, gets the current lmgrd port. The value is written back
    ''' only when at least one entry changed. Whatever t_RetainedConnections holds after parsing is
    ''' handed to the builder along with the list.
    ''' </summary>
    Private Sub UpdateNetworkConnections_Flexera()
        Dim t_NetworkConnections As String = RegistryUtil.ReadValue("HKEY_LOCAL_MACHINE\Software\FLEXlm License Manager", "GALVATOR_LICENSE_FILE", "")
        If ("" <> t_NetworkConnections) Then
            'Parse out the network connections
            Dim t_RetainedConnections As List(Of String) = Nothing
            Dim t_NetworkConnectionList As List(Of NetworkConnection) = NetworkConnection.ParseNetworkConnectionsDefinitionString_Flexera(t_NetworkConnections, t_RetainedConnections)

            If (t_NetworkConnectionList IsNot Nothing) AndAlso (t_NetworkConnectionList.Count <> 0) Then
                Dim t_Changed As Boolean = False
                For t_Index As Integer = 0 To t_NetworkConnectionList.Count - 1
                    Dim t_OldNetworkConnection As NetworkConnection = t_NetworkConnectionList(t_Index)
                    If (StrComp(t_OldNetworkConnection.ServerName, m_ServerName, CompareMethod.Text) = 0) AndAlso (t_OldNetworkConnection.PortNumber <> m_LmgrdPortNumber) Then
                        Dim t_NewNetworkConnection As New NetworkConnection(t_OldNetworkConnection.ServerName, m_LmgrdPortNumber)
                        t_NetworkConnectionList(t_Index) = t_NewNetworkConnection
                        t_Changed = True
                    End If
                Next
                If (t_Changed) Then
                    Dim t_NewNetworkConnections As String = NetworkConnection.ConstructNetworkConnectionsDefinitionString_Flexera(t_NetworkConnectionList, t_RetainedConnections)
                    Call RegistryUtil.WriteValue("HKEY_LOCAL_MACHINE\Software\FLEXlm License Manager", "GALVATOR_LICENSE_FILE", t_NewNetworkConnections)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Same matching and write-only-on-change rule as the Flexera version, for the Cryptlex
    ''' connection list and the Cryptlex port.
    ''' </summary>
    Private Sub UpdateNetworkConnections_Cryptlex()
        Dim t_NetworkConnections As String = RegistryUtil.ReadValue("HKEY_LOCAL_MACHINE\Software\Galvator\Licenses", "CryptlexNetworkConnections", "")
        If ("" <> t_NetworkConnections) Then
            'Parse out the network connections
            Dim t_NetworkConnectionList As List(Of NetworkConnection) = NetworkConnection.ParseNetworkConnectionsDefinitionString_Cryptlex(t_NetworkConnections)

            If (t_NetworkConnectionList IsNot Nothing) AndAlso (t_NetworkConnectionList.Count <> 0) Then
                Dim t_Changed As Boolean = False
                For t_Index As Integer = 0 To t_NetworkConnectionList.Count - 1
                    Dim t_OldNetworkConnection As NetworkConnection = t_NetworkConnectionList(t_Index)
                    If (StrComp(t_OldNetworkConnection.ServerName, m_ServerName, CompareMethod.Text) = 0) AndAlso (t_OldNetworkConnection.PortNumber <> m_CryptlexPortNumber) Then
                        Dim t_NewNetworkConnection As New NetworkConnection(t_OldNetworkConnection.ServerName, m_CryptlexPortNumber)
                        t_NetworkConnectionList(t_Index) = t_NewNetworkConnection
                        t_Changed = True
                    End If
                Next
                If (t_Changed) Then
                    Dim t_NewNetworkConnections As String = NetworkConnection.ConstructNetworkConnectionsDefinitionString_Cryptlex(t_NetworkConnectionList)
                    RegistryUtil.WriteValue("HKEY_LOCAL_MACHINE\Software\Galvator\Licenses", "CryptlexNetworkConnections", t_NewNetworkConnections)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called from Refresh_Flexera and UpdateLicenseFiles. It writes the same value to the registry
    ''' and, through PalNetSvrUtil, to the options file, with no range check.
    ''' </summary>
    Private Sub UpdateMaximumBorrowingPeriod()
        g_DebugLog.WriteText("NetworkServer::UpdateMaximumBorrowingPeriod", False)
        RegistryUtil.WriteValue(g_Context.RootRegistryKey(RegistryBranch.LocalMachine), "MaxBorrowingPeriod", m_MaximumBorrowingPeriod)
        PalNetSvrUtil.PNS6_UpdateOptionsFile(m_MaximumBorrowingPeriod)
    End Sub

    ''' <summary>
    ''' Parses config.yml as key: value lines, taking the text between the first and second colon as
    ''' the value. Keys are trimmed and compared ignoring case, and only the first occurrence of
    ''' each is used. The numeric values go straight into the fields, so the property setters' range
    ''' checks do not apply. Missing port or apiKey throws after the scan, and every exception is
    ''' logged and rethrown.
    ''' </summary>
    Private Sub ReadOptionsFromCryptlexConfigFile()
        Try
            g_DebugLog.WriteText("ReadOptionsFromServeConfigFile", True)

            If Not File.Exists(m_CryptlexConfigFilePath) Then
                Throw New FileNotFoundException(m_StringServer.ResourceString("UnableToLocateFile", m_CryptlexConfigFilePath))
            End If

            g_DebugLog.WriteText("Reading config.yml")

            Dim t_FileLines As String() = File.ReadAllLines(m_CryptlexConfigFilePath)
            Dim t_FoundPortDefinitionLine As Boolean = False
            Dim t_FoundApiKeyDefinitionLine As Boolean = False
            Dim t_FoundMaxOfflineLeaseDurationDefinitionLine As Boolean = False
            Dim t_FoundAllowedOfflineFloatingClientsDefinitionLine As Boolean = False
            Dim t_FoundCustomDeviceFingerprint As Boolean = False
            For Each t_Line In t_FileLines
                Dim t_Elements As String() = t_Line.Split(New Char() {":"c})
                If t_Elements.Length >= 2 Then
                    Dim t_Token As String = t_Elements(0)
                    Dim t_Value As String = t_Elements(1).Trim
                    Select Case t_Token.Trim.ToUpperInvariant
                        Case "PORT"
                            If Not t_FoundPortDefinitionLine Then
                                t_FoundPortDefinitionLine = True
                                ' An out-of-range or non-numeric port keeps the previous
                                ' m_CryptlexPortNumber, but the line still counts as found.
                                If StringUtil.IsInteger(t_Value, 1, 65535) Then
                                    m_CryptlexPortNumber = CInt(t_Value)
                                End If
                                g_DebugLog.WriteText("m_CryptlexPortNumber=" & m_CryptlexPortNumber)
                            End If
                        Case "APIKEY"
                            If Not t_FoundApiKeyDefinitionLine Then
                                t_FoundApiKeyDefinitionLine = True
                                m_CryptlexApiKey = t_Value
                                g_DebugLog.WriteText("m_CryptlexApiKey=" & If(String.IsNullOrEmpty(m_CryptlexApiKey), "(empty)", "(set)"))
                            End If
                        Case "MAXOFFLINELEASEDURATION"
                            If Not t_FoundMaxOfflineLeaseDurationDefinitionLine Then
                                t_FoundMaxOfflineLeaseDurationDefinitionLine = True
                                Try
                                    m_CryptlexMaxOfflineLeaseDurationInSeconds = CInt(t_Value)
                                    g_DebugLog.WriteText("m_CryptlexMaxOfflineLeaseDuration=" & m_CryptlexMaxOfflineLeaseDurationInSeconds, False)
                                Catch ex As Exception
                                    ' m_CryptlexMaxOfflineLeaseDuration retains its default value
                                End Try
                            End If
                        Case "ALLOWEDOFFLINEFLOATINGCLIENTS"
                            If Not t_FoundAllowedOfflineFloatingClientsDefinitionLine Then
                                t_FoundAllowedOfflineFloatingClientsDefinitionLine = True
                                Try
                                    m_CryptlexAllowedOfflineFloatingClients = CInt(t_Value)
                                    g_DebugLog.WriteText("m_CryptlexAllowedOfflineFloatingClients=" & m_CryptlexAllowedOfflineFloatingClients, False)
                                Catch ex As Exception
                                    ' m_CryptlexAllowedOfflineFloatingClients retains its default value
                                End Try
                            End If
                        Case "CUSTOMDEVICEFINGERPRINT"
                            If Not t_FoundCustomDeviceFingerprint Then
                                t_FoundCustomDeviceFingerprint = True
                                m_CryptlexCustomDeviceFingerprint = t_Value
                                g_DebugLog.WriteText("m_CryptlexCustomDeviceFingerprint=" & m_CryptlexCustomDeviceFingerprint, False)
                            End If
                    End Select
                End If
            Next
            If Not t_FoundPortDefinitionLine Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("MissingDefinitionLine", m_CryptlexConfigFilePath, "port"))
            ElseIf Not t_FoundApiKeyDefinitionLine Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("MissingDefinitionLine", m_CryptlexConfigFilePath, "apiKey"))
            End If
        Catch ex As Exception
            g_DebugLog.WriteText("Exception thrown: " & ex.Message)
            Throw
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites config.yml from the current fields and keeps every other line as it is. The first
    ''' port, apiKey, cryptlexHost, maxOfflineLeaseDuration, allowedOfflineFloatingClients and
    ''' customDeviceFingerprint lines are replaced, and later duplicates are dropped. The key keeps
    ''' its original spelling and indentation: "  port: 8090" becomes "  port: 9000" when the port
    ''' is 9000.
    ''' </summary>
    Private Sub UpdateCryptlexConfigFile()
        Try
            g_DebugLog.WriteText("NetworkServer::UpdateCryptlexConfigFile [" & m_CryptlexConfigFilePath & "]")

            If Not File.Exists(m_CryptlexConfigFilePath) Then
                Throw New FileNotFoundException(m_StringServer.ResourceString("UnableToLocateFile", m_CryptlexConfigFilePath))
            End If

            g_DebugLog.WriteText("Writing config.yml")

            Dim t_FileLines As String() = File.ReadAllLines(m_CryptlexConfigFilePath)
            Dim t_LinesToWrite As New List(Of String)
            ' Add the existing license file's contents (except for the PORT and APIKEY lines which are set by the Server Manager)
            Dim t_FoundPortDefinitionLine As Boolean = False
            Dim t_FoundApiKeyDefinitionLine As Boolean = False
            Dim t_FoundCryptlexHostDefinitioLine As Boolean = False
            Dim t_FoundMaxOfflineLeaseDurationDefinitionLine As Boolean = False
            Dim t_FoundAllowedOfflineFloatingClientsDefinitionLine As Boolean = False
            Dim t_FoundCustomDeviceFingerprint As Boolean = False
            Dim t_RestrictedModeEnabled As Boolean = CryptlexLicenseUtilities.RestrictedModeEnabled()
            For Each t_FileLine In t_FileLines
                Dim t_Token As String = t_FileLine.Split(New Char() {":"c})(0)
                Dim t_Value As String
                Select Case t_Token.Trim.ToUpperInvariant
                    Case "PORT"
                        If Not t_FoundPortDefinitionLine Then
                            'Only output the first line found
                            t_FoundPortDefinitionLine = True
                            t_Value = t_Token & ": " & m_CryptlexPortNumber
                            t_LinesToWrite.Add(t_Value)
                        End If
                    Case "APIKEY"
                        If Not t_FoundApiKeyDefinitionLine Then
                            'Only output the first line found
                            t_FoundApiKeyDefinitionLine = True
                            t_Value = t_Token & ": " & m_CryptlexApiKey
                            t_LinesToWrite.Add(t_Value)
                        End If
                    Case "CRYPTLEXHOST"
                        If Not t_FoundCryptlexHostDefinitioLine Then
                            t_FoundCryptlexHostDefinitioLine = True
                            t_Value = t_Token & ": " & CryptlexLicenseUtilities.GetCryptlexHost
                            t_LinesToWrite.Add(t_Value)
                        End If
                    Case "MAXOFFLINELEASEDURATION"
                        If Not t_FoundMaxOfflineLeaseDurationDefinitionLine Then
                            t_FoundMaxOfflineLeaseDurationDefinitionLine = True
                            t_Value = t_Token & ": " & m_CryptlexMaxOfflineLeaseDurationInSeconds
                            t_LinesToWrite.Add(t_Value)
                        End If
                    Case "ALLOWEDOFFLINEFLOATINGCLIENTS"
                        If Not t_FoundAllowedOfflineFloatingClientsDefinitionLine Then
                            t_FoundAllowedOfflineFloatingClientsDefinitionLine = True
                            t_Value = t_Token & ": " & m_CryptlexAllowedOfflineFloatingClients
                            t_LinesToWrite.Add(t_Value)
                        End If
                    Case "CUSTOMDEVICEFINGERPRINT"
                        If Not t_FoundCustomDeviceFingerprint Then
                            t_FoundCustomDeviceFingerprint = True
                            ' In restricted mode the fingerprint is regenerated and quoted;
                            ' otherwise the key is written with an empty value, whatever it held
                            ' before.
                            Dim t_CustomDeviceFingerprint As String = If(t_RestrictedModeEnabled, """" & CryptlexLicenseUtilities.GetMachineFingerprint & """", "")
                            t_Value = t_Token & ": " & t_CustomDeviceFingerprint
                            t_LinesToWrite.Add(t_Value)
                        End If
                    Case Else
                        ' Write every other existing line.
                        t_LinesToWrite.Add(t_FileLine)
                End Select
            Next
            'Fail if we could not find a port number line
            If Not t_FoundPortDefinitionLine Then
                ' The three required keys are checked before anything is written, so a config.yml
                ' that lacks one of them is left untouched.
                Throw New PalDisplayableException(m_StringServer.ResourceString("MissingDefinitionLine", m_CryptlexConfigFilePath, "port"))
            ElseIf Not t_FoundApiKeyDefinitionLine Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("MissingDefinitionLine", m_CryptlexConfigFilePath, "apiKey"))
            ElseIf Not t_FoundCryptlexHostDefinitioLine Then
                Throw New PalDisplayableException(m_StringServer.ResourceString("MissingDefinitionLine", m_CryptlexConfigFilePath, "cryptlexHost"))
            End If
            ' New Cryptlex version also writes config lines which determine floating lease duration
            ' and number of allowed borrowed tokens
            If Not t_FoundMaxOfflineLeaseDurationDefinitionLine Then
                ' Optional keys absent from the file are inserted right below the server: line, so
                ' a later block ends up above an earlier one. With both keys absent, the order is
                ' server:, then the allowedOfflineFloatingClients pair, then the
                ' maxOfflineLeaseDuration pair.
                Dim t_FieldComments As New List(Of String)
                t_FieldComments.Add("  # Determines the maximum duration, in seconds, that an offline license lease can last.")
                t_FieldComments.Add("  maxOfflineLeaseDuration: " & m_CryptlexMaxOfflineLeaseDurationInSeconds)
                AddLinesToServerSectionOfCryptlexConfigFile(t_LinesToWrite, t_FieldComments)
            End If
            If Not t_FoundAllowedOfflineFloatingClientsDefinitionLine Then
                Dim t_FieldComments As New List(Of String)
                t_FieldComments.Add("  # Maximum number of clients that can simultaneously hold an offline license lease.")
                t_FieldComments.Add("  allowedOfflineFloatingClients: " & m_CryptlexAllowedOfflineFloatingClients)
                AddLinesToServerSectionOfCryptlexConfigFile(t_LinesToWrite, t_FieldComments)
            End If
            If Not t_FoundCustomDeviceFingerprint Then
                ' The fingerprint key is added only in restricted mode; otherwise a missing key
                ' stays missing.
                If t_RestrictedModeEnabled Then
                    Dim t_CustomDeviceFingerPrint As String = """" & CryptlexLicenseUtilities.GetMachineFingerprint & """"
                    Dim t_FieldComments As New List(Of String)
                    t_FieldComments.Add("  # Custom device fingeprint should be unique identifier string between 64 and 256 characters.")
                    t_FieldComments.Add("  customDeviceFingerprint: " & t_CustomDeviceFingerPrint)
                    AddLinesToServerSectionOfCryptlexConfigFile(t_LinesToWrite, t_FieldComments)
                End If
            End If

            File.WriteAllLines(m_CryptlexConfigFilePath, t_LinesToWrite)
        Catch ex As Exception
            g_DebugLog.WriteText("Exception thrown: " & ex.Message)
            Throw
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' Inserts linesToAdd after the first line that starts with server:, matched ignoring case at
    ''' the start of the line, so an indented server: does not count. When no such line exists, the
    ''' lines are appended at the end. The caller's list variable is repointed to the rebuilt list
    ''' through ByRef.
    ''' </summary>
    Private Sub AddLinesToServerSectionOfCryptlexConfigFile(ByRef fileLines As List(Of String), linesToAdd As List(Of String))
        Dim t_Result As New List(Of String)
        Dim t_FoundServerSection = False
        For Each t_Line In fileLines
            If Not t_FoundServerSection AndAlso t_Line.StartsWith("server:", StringComparison.CurrentCultureIgnoreCase) Then
                t_FoundServerSection = True
                t_Result.Add(t_Line)
                For Each t_NewLine In linesToAdd
                    t_Result.Add(t_NewLine)
                Next
            Else
                t_Result.Add(t_Line)
            End If
        Next
        If Not t_FoundServerSection Then
            For Each t_NewLine In linesToAdd
                t_Result.Add(t_NewLine)
            Next
        End If
        fileLines = t_Result
    End Sub

    ''' <summary>
    ''' Replaces DTS.dat entirely with the product data from CryptlexLicenseUtilities. The file must
    ''' already exist, although its old content is never read.
    ''' </summary>
    Private Sub UpdateCryptlexProductFile()
        Try
            g_DebugLog.WriteText("NetworkServer::UpdateCryptlexProductFile [" & m_CryptlexProductFilePath & "]")

            If Not File.Exists(m_CryptlexProductFilePath) Then
                Throw New FileNotFoundException(m_StringServer.ResourceString("UnableToLocateFile", m_CryptlexProductFilePath))
            End If

            g_DebugLog.WriteText("Writing DTS.dat")

            Dim t_ProductData As String = CryptlexLicenseUtilities.GetProductData
            File.WriteAllText(m_CryptlexProductFilePath, t_ProductData)
        Catch ex As Exception
            g_DebugLog.WriteText("Exception thrown: " & ex.Message)
            Throw
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub


#Enable Warning BC40000
    ''' <summary>
    ''' Writes a client INI with a Flexera server section and a Cryptlex server section, and returns
    ''' whether the activation ID and serial number were included. Both arguments are required, and
    ''' an existing file at the path is deleted first. Any failure propagates after the log indent
    ''' is closed.
    ''' </summary>
    Public Function CreateClientINIFile(p_FilePath As String, p_License As License) As Boolean
        If String.IsNullOrEmpty(p_FilePath) Then
            Throw New ArgumentException("FilePath")
        End If
        If p_License Is Nothing Then
            Throw New ArgumentException("License")
        End If

        Dim r_IncludeActivationID As Boolean

        Try
            g_DebugLog.WriteText("CreateClientINIFile", True)
            g_DebugLog.WriteText("FilePath = " & p_FilePath)
            g_DebugLog.WriteText("License = " & p_License(True))

            If File.Exists(p_FilePath) Then File.Delete(p_FilePath)

            ' And binds tighter than Or, so this reads as (major version 5 and not the server
            ' product) or enterprise. A version 6 enterprise license gives True; a version 5
            ' concurrent license for the server product gives False.
            r_IncludeActivationID = ((p_License.LicenseVersion.MajorVersion = 5) And (p_License.LicenseProduct <> Product.GalvatorServer) Or (p_License.ServerNetworkType = ServerNetworkType.Enterprise))

            ' Need to address this once we support a "Server" client license type beyond Concurrent and Enterprise.  
            ' See LicenseFileContents for additional LClient Ini file code that may be useful.

            Dim t_LClientINI As String = ""

            ' Server Info section
            t_LClientINI &= "[" & ClientIniSectionConstants(ClientIniSection.ServerInfo) & "]" & vbNewLine
            t_LClientINI &= ClientIniPropertyConstants(ClientIniProperty.CompanyName) & "=" & g_Context.RegisteredCompany & vbNewLine
            ' Port 0 is left out, giving "@host", the same form as ServerLocation.
            t_LClientINI &= ClientIniPropertyConstants(ClientIniProperty.ServerName) & "=" & If(m_LmgrdPortNumber = 0, "", CStr(m_LmgrdPortNumber)) & "@" & m_ServerName & vbNewLine
            ' NetworkType is written only for licenses of major version 6 or later, or when the
            ' calling product is the server.
            If (p_License.LicenseVersion.MajorVersion >= 6) Or (p_License.CallingProduct = Product.GalvatorServer) Then
                t_LClientINI &= ClientIniPropertyConstants(ClientIniProperty.NetworkType) & "=" & If(p_License.ServerNetworkType = ServerNetworkType.Enterprise, ServerNetworkTypeConstants.Enterprise, ServerNetworkTypeConstants.Concurrent) & vbNewLine
            End If
            If (r_IncludeActivationID) Then
                t_LClientINI &= ClientIniPropertyConstants(ClientIniProperty.ActivationID) & "=" & p_License.ActivationID & vbNewLine
                t_LClientINI &= ClientIniPropertyConstants(ClientIniProperty.SerialNumber) & "=" & p_License.SerialNumber & vbNewLine
            End If
            t_LClientINI &= vbNewLine

            ' Cryptlex Server Info section
            t_LClientINI &= "[" & ClientIniSectionConstants(ClientIniSection.CryptlexServerInfo) & "]" & vbNewLine
            t_LClientINI &= ClientIniPropertyConstants(ClientIniProperty.CompanyName) & "=" & g_Context.RegisteredCompany & vbNewLine
            ' Unlike the Flexera entry, the Cryptlex port is always written, even when it is 0.
            t_LClientINI &= ClientIniPropertyConstants(ClientIniProperty.ServerName) & "=" & CryptlexPortNumber & "@" & m_ServerName & vbNewLine

            ' Write the client.ini FILE.  Always make it an ASCII file.
            File.WriteAllText(p_FilePath, t_LClientINI)
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try

        Return r_IncludeActivationID
    End Function

#End Region 'Public Methods


End Class
