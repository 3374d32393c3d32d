Imports Cydavio.Telemetry.Client.CSharp
Imports Cydavio.Telemetry.Client.CSharp.Plugins
Imports Cydavio.Telemetry.Client.CSharp.WindowsHelpers.Plugins
Imports System.Threading
Imports System.Threading.Thread

''' <summary>
''' This is the base class for the PrisalinTelemetry classes.
''' Developers have to inherit from this class to define the data recorded for each specific product.
''' Basic usage:
'''     In MyProduct.vb, override the RecordProductProperties method to record your specific data fields.
'''     In your Thisaddin.vb, create the PrisalinTelemetry object. For example:
'''        Private PrisalinTelemetry As MyProductTelemetry
'''        PrisalinTelemetry = New MyProductTelemetry(Globals.ThisAddIn.Context)
'''        PrisalinTelemetry.StartTelemetryAtProductBootup()
'''     If you plan on using the default permission-request workflow, override the DisplayPermissionQueryToUser method
'''        in MyProduct.vb and then call it in Thisaddin.vb like this:
'''        Call PrisalinTelemetry.DisplayTelemetryDialog()
'''        This is usually done in the Application_SheetActivate event handler.
''' </summary>
Public Class PrisalinTelemetry
    Implements IDisposable

    ''' <summary>
    ''' Telemetry server URI.
    ''' </summary>
    Private Const CYDAVIO_TELEMETRY_SERVER_URI As String = "https://telemetry-prod.example"
    ' Update to the new test telemetry server (9/20/2023)
    Private Const CYDAVIO_TELEMETRY_SERVER_URI_TEST As String = "https://telemetry-sandbox.example"
    Private Const CYDAVIO_TELEMETRY_SERVER_URI_DEV As String = "https://telemetry-sandbox.example"

    ''' <summary>
    ''' Specifies that the telemetry communication with the server should
    ''' occur every so 'X' seconds interval.
    ''' </summary>
    Private Const CYDAVIO_TELEMETRY_COMMUNICATION_INTERVAL As Byte = 5

    ''' <summary>
    ''' Telemetry core classes, used to communicate with the Telemetry Data Server.
    ''' ---
    ''' The current Telemetry configuration uses a singleton, one instance for the duration of
    ''' the plugin. It needs to be disposed when releasing plugin resources.	There is no other
    ''' SDK API to release the resources.
    ''' ---
    ''' There are two objects that are being initialized on first use:
    ''' Cydavio.Telemetry.Client.CSharp.TelemetryClient
    ''' Cydavio.Telemetry.Client.CSharp.TelemetrySession
    ''' </summary>
    Private m_TelemetryClient As Cydavio.Telemetry.Client.CSharp.TelemetryClient
    Private m_TelemetrySessionConfiguration As Cydavio.Telemetry.Client.CSharp.Models.TelemetrySessionConfiguration
    Private m_TelemetrySession As Cydavio.Telemetry.Client.CSharp.TelemetrySession

    ''' <summary>
    ''' Passed into constructor
    ''' </summary>
    Private m_Context As ProductContext
    Private m_LocalStorage As LocalStorage

    ''' <summary>
    ''' State/temporary variables to keep track of long-running things
    ''' </summary>
    Private m_UsageTrackerCollection As Dictionary(Of String, Cydavio.Telemetry.Client.CSharp.UsageTracker)

    ''' <summary>
    ''' Constructor. Defining the m_Context member variable.
    ''' </summary>
    Public Sub New(p_Context As ProductContext)
        m_Context = p_Context
        m_LocalStorage = New LocalStorage(m_Context)

        ' Registered in the constructor so that, when normal probing fails,
        ' System.ComponentModel.Annotations can be loaded from this add-in's own folder.
        AddHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf TelemetryAssemblyResolveHandler
    End Sub

    ''' <summary>
    ''' Load required non-native assemblies 
    ''' when an AssemblyResolve event occurs.
    ''' </summary>
    Private Function TelemetryAssemblyResolveHandler(sender As Object, args As ResolveEventArgs) As Reflection.Assembly
        ' Only this one assembly is handled. For any other name, returning Nothing lets other
        ' resolve handlers or the normal load failure take over.
        If args.Name.StartsWith("System.ComponentModel.Annotations,") Then
            ' The file is looked for next to the executing assembly, not in the host process's
            ' directory.
            Dim path As String = IO.Path.Combine(
                                    IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location),
                                    "System.ComponentModel.Annotations.dll")
            If IO.File.Exists(path) Then
                Try
                    ' A load failure is logged and reported as unresolved rather than thrown out
                    ' of the resolve event.
                    Return Reflection.Assembly.LoadFile(path)
                Catch ex As Exception
                    m_Context.DebugLog.WriteText($"Telemetry - Error loading the assembly: {args.Name} from path {path}, Exception: {ex.Message}")
                    Return Nothing
                End Try
            Else
                m_Context.DebugLog.WriteText($"Telemetry - The assembly: {args.Name} couldn't be found at path {path}")
            End If
        End If
        Return Nothing
    End Function

    Private Sub ConfigureSession(config As Cydavio.Telemetry.Client.CSharp.Models.TelemetrySessionConfiguration)
        ' Consent is the stored bit mask, where 0 means refused. It is copied into every
        ' configuration, so the SDK always sees the current choice.
        config.Consent = LocalStorage.TelemetryConsent

        ' These fields are required by the SDK. Don't omit them.
        config.EnvironmentData = Cydavio.Telemetry.Client.CSharp.WindowsHelpers.WindowsEnvironmentData.Collect()

        config.ProductData = New Cydavio.Telemetry.DataContracts.ProductData With {
            .Id = $"dts-{m_Context.Product}",
            .Version = m_Context.Version(False),
            .Build = m_Context.Version.Build.ToString(),
            .Architecture = Cydavio.Telemetry.Client.CSharp.WindowsHelpers.WindowsEnvironmentData.CollectProcessArchitecture(),
            .Edition = m_Context.License.Edition.ToString()
        }

        config.UserData = New Cydavio.Telemetry.DataContracts.UserData()

        ' Edition, licence type and the concurrent-network flag are joined with commas, e.g.
        ' "<edition>,<licence type>,False".
        Dim strCustomerType As String = String.Join(",",
                                                        m_Context.License.Edition,
                                                        m_Context.License.LicenseType.ToString,
                                                        m_Context.License.IsConcurrentNetworkLicense.ToString)

        config.LicenseData = New Cydavio.Telemetry.DataContracts.LicenseData With {
            .Key = m_Context.License.SerialNumber, ' Note: Could be empty.
            .IsTrial = (m_Context.License.LicenseType = ProductLicenseType.Trial),
            .CustomerType = strCustomerType,
            .IsExpiring = (m_Context.License.DaysUntilLicenseExpiration <= 60)
        }

        ' Runs after every field above is filled, so it receives the complete configuration.
        LocalStorage.UpdateTelemetrySessionConfig(config)
    End Sub

    Public Sub StopTelemetrySession()
        Try
            Context.DebugLog.WriteText($"Telemetry - Shutting down the telemetry session.")
            ' The client is Nothing when recording never started, for example when consent was
            ' refused.
            Dim ongoingSession As Cydavio.Telemetry.Client.CSharp.TelemetrySession = m_TelemetryClient?.OngoingSession
            If (ongoingSession IsNot Nothing) Then
                Dim timeoutEndMs As Integer = 5000

                ' End runs on a background thread so a hanging End cannot block shutdown or keep
                ' the process alive.
                Dim stopThread As New Thread(
                    Sub()
                        ongoingSession.End(Cydavio.Telemetry.DataContracts.EndReason.Normal)
                        Sleep(timeoutEndMs)
                    End Sub) With {
                    .IsBackground = True
                }

                stopThread.Start()
                ' Join returns when End plus the 5-second sleep finishes, or after 5.5 s,
                ' whichever comes first. Shutdown therefore waits at least 5 s whenever a session
                ' is open.
                stopThread.Join(timeoutEndMs + 500)
                ' The client keeps the ended session as its ongoing one until told, and would hand
                ' it back to the next StartSession; End runs once, so this only clears it.
                m_TelemetryClient.EndSession()
                m_TelemetrySession = Nothing
            End If

            Context.DebugLog.IndentSubtract()
        Catch ex As Exception
            Context.DebugLog.WriteText($"Telemetry - Error while ending the telemetry session: {ex.ToString}")
        End Try
    End Sub

    Public ReadOnly Property Context As ProductContext
        Get
            Return m_Context
        End Get
    End Property

    Private ReadOnly Property LocalStorage As LocalStorage
        Get
            Return m_LocalStorage
        End Get
    End Property

    Public ReadOnly Property Permission As PrisalinTelemetryPermission
        Get
            ' Demo licences with no stored consent count as Granted even if the user was never
            ' prompted. This check comes before the prompt flag.
            If m_Context.License.LicenseType = ProductLicenseType.Demo AndAlso LocalStorage.TelemetryConsent = 0 Then
                Return PrisalinTelemetryPermission.Granted
            End If

            If (Not LocalStorage.HasAlreadyPromptedForTelemetryConsent) Then
                Return PrisalinTelemetryPermission.NotYetAsked
            End If

            ' Any non-zero mask counts as Granted, not only the full set of categories.
            If (LocalStorage.TelemetryConsent <> 0) Then
                ' Customer has accepted telemetry.
                Return PrisalinTelemetryPermission.Granted
            Else
                ' Customer has refused telemetry.
                Return PrisalinTelemetryPermission.Refused
            End If
        End Get
    End Property

    Private ReadOnly Property TelemetryServerUri As String
        Get
            ' Same key as RegistryKey(). For example, major version 9 gives "...\UsageData\9.0".
            Dim sGalvatorRegistrySubKey As String = RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser) &
                                                    "\UsageData\" & m_Context.Version.Major & ".0"

            ' Default telemetry is PROD, which is the safest solution.
            Dim sDefaultTelemetryServer As String = "PROD"

            Context.DebugLog.WriteText($"Telemetry - Define the default telemetry server")

            ' Step 2: check if its available on the registry
            If (RegistryUtil.ValueExists(sGalvatorRegistrySubKey, "PrisalinTelemetryServer")) Then
                ' The registry value takes priority over the config file and is not upper-cased.
                ' Any value other than exactly TEST, DEV or PROD, including an empty one, selects
                ' the test server.
                sDefaultTelemetryServer = RegistryUtil.ReadValue(sGalvatorRegistrySubKey, "PrisalinTelemetryServer", "")
            Else
                ' Step 3: get it from the config file
                Dim configFile = Configuration.ConfigurationManager.OpenExeConfiguration(Reflection.Assembly.GetExecutingAssembly().Location)
                Dim strConfig As String = Nothing
                ' A missing file, section or key leaves the PROD default in place.
                strConfig = configFile?.AppSettings?.Settings("DefaultTelemetry")?.Value
                If (Not String.IsNullOrEmpty(strConfig)) Then
                    ' Upper-cased, so "test" in the config file also matches.
                    sDefaultTelemetryServer = strConfig.ToUpperInvariant()
                End If
            End If

            Context.DebugLog.WriteText($"Telemetry - Using the default telemetry server: {sDefaultTelemetryServer}")

            Select Case sDefaultTelemetryServer

                Case "TEST"
                    Return CYDAVIO_TELEMETRY_SERVER_URI_TEST
                Case "DEV"
                    Return CYDAVIO_TELEMETRY_SERVER_URI_DEV
                Case "PROD"
                    Return CYDAVIO_TELEMETRY_SERVER_URI
                Case Else
                    Return CYDAVIO_TELEMETRY_SERVER_URI_TEST
            End Select
        End Get
    End Property

    Public Overridable Sub StartTelemetryAtProductBootup()
        m_Context.DebugLog.WriteText("StartTelemetryAtProductBootup - Permission = " & Permission.ToString)

        ' If the customer is new, display a permission-request messagebox.
        If Not RegistryUtil.ReadValue(RegistryKey(), "InitialBootMessageShown", False) Then
            ' Telemetry information for the first software run
            DisplayTelemetryInfoMessage()
            RegistryUtil.WriteValue(RegistryKey(), "InitialBootMessageShown", True)

            ' Permission given until the user modifies its preferences
            ChangePermission(PrisalinTelemetryPermission.Granted)
        End If

        ' Runs on every boot and does nothing while the stored consent is 0.
        StartRecordingIfAllowed()

        m_Context.DebugLog.IndentSubtract()
    End Sub

    ''' <summary>
    ''' Override this method to display a permission-request mesagebox to the user.
    ''' The default permission-request workflow is to simply call this method once at product boot-up, 
    ''' inside the StartTelemetryAtProductBootup method.
    ''' </summary>
    Protected Overridable Function DisplayPermissionQueryToUser() As PrisalinTelemetryPermission
        Dim result As MsgBoxResult = MsgBox(
            "Collect telemetry information?",
            MsgBoxStyle.OkCancel)

        If result = MsgBoxResult.Ok Then
            ' Accept all telemetry categories.
            LocalStorage.TelemetryConsent = Cydavio.Telemetry.DataContracts.Consent.OptionalEnvironment Or
            Cydavio.Telemetry.DataContracts.Consent.OptionalExceptions Or
            Cydavio.Telemetry.DataContracts.Consent.Usage
        Else
            LocalStorage.TelemetryConsent = 0
        End If

        Return Permission
    End Function

    ''' <summary>
    ''' This method must be overriden in the product-specific PrisalinTelemetry class.
    ''' </summary>
    Protected Overridable Sub RecordProductProperties()
    End Sub

    Protected Overridable Sub DisplayTelemetryInfoMessage()
        MsgBox("Telemetry collection is active.")
    End Sub

    Public Overridable Sub StopTelemetryAtProductShutdown()
        StopTelemetrySession()
    End Sub

    ''' <summary>
    ''' Call after ChangePermission to apply the new choice to the running session.
    ''' </summary>
    Public Sub UpdateTelemetryStatus()
        If (Permission = PrisalinTelemetryPermission.Granted) Then
            StartRecordingIfAllowed()
        Else
            StopTelemetrySession()
        End If
    End Sub

    Private Sub StartRecordingIfAllowed()
        m_Context.DebugLog.WriteText("Telemetry - StartRecordingIfAllowed", True)

        ' Gated on stored consent, not on Permission. A Demo licence with zero consent therefore
        ' records nothing, even though Permission reports Granted.
        If LocalStorage.TelemetryConsent <> 0 Then
            Try
                m_Context.DebugLog.WriteText("Telemetry - Defining the connection options.", True)

                ' Built on every call but used only when the client is first created. A server
                ' change is not picked up by an existing client.
                Dim connectionString As New Cydavio.Telemetry.Client.CSharp.TelemetryOptions() With {
                    .TelemetryServiceUri = TelemetryServerUri,
                    .SendInterval = CYDAVIO_TELEMETRY_COMMUNICATION_INTERVAL
                }

                m_Context.DebugLog.IndentSubtract()

                ' Client, plugins and configuration are created once per instance; later calls
                ' only start or update the session.
                If (m_TelemetryClient Is Nothing) Then
                    m_Context.DebugLog.WriteText("Telemetry - Creating the connection client.", True)
                    m_TelemetryClient = Cydavio.Telemetry.Client.CSharp.TelemetryClient.CreateDefault(connectionString)
                    m_Context.DebugLog.IndentSubtract()

                    m_Context.DebugLog.WriteText("Telemetry - Initializing the plugins.", True)
                    ' Initialize the ExceptionCollector telemetry plugin.
                    m_TelemetryClient.UseUnhandledExceptionCollectorPlugin()

                    ' Initialize the WindowsCrash telemetry plugin.
                    m_TelemetryClient.UseWindowsCrashReportingCollectorPlugin(Nothing, Nothing)
                    m_Context.DebugLog.IndentSubtract()

                    m_Context.DebugLog.WriteText("Telemetry - Creating the telemetry session configuration.", True)
                    ' Note: Each session is defined by a product-specific configuration, and an action flow.
                    m_TelemetrySessionConfiguration = New Cydavio.Telemetry.Client.CSharp.Models.TelemetrySessionConfiguration
                    ' Runs before RecordProductProperties so that overrides find
                    ' m_TelemetrySessionConfiguration populated. RecordExcelProperties
                    ' dereferences its EnvironmentData.
                    ConfigureSession(m_TelemetrySessionConfiguration)
                    m_Context.DebugLog.IndentSubtract()

                    ' RecordProductProperties
                    m_Context.DebugLog.WriteText("RecordProductProperties")
                    RecordProductProperties()
                    m_Context.DebugLog.IndentSubtract()

                End If

                m_Context.DebugLog.WriteText("Telemetry - Creating the telemetry session.", True)

                ' Start telemetry if we haven't already. Otherwise, update the config to keep it current.
                If (m_TelemetrySession Is Nothing) Then
                    m_TelemetrySession = m_TelemetryClient.StartSession(m_TelemetrySessionConfiguration)
                Else
                    ' Later calls refresh consent, licence and product data on the running
                    ' session.
                    m_TelemetrySession.UpdateSession(
                                                    Sub(config)
                                                        ConfigureSession(config)
                                                    End Sub)
                End If

                m_Context.DebugLog.IndentSubtract()
            Catch ex As Exception
                ' Wraps every failure in one exception type, which propagates out of
                ' StartTelemetryAtProductBootup, UpdateTelemetryStatus and DisplayTelemetryDialog.
                ' The Finally closes the log indent either way.
                Throw New PrisalinTelemetryException("Exception while telemetry is being initialized.", ex)
            Finally
                m_Context.DebugLog.WriteCloseIndent()
            End Try
        End If
    End Sub

    Public Sub DisplayTelemetryDialog()
        If m_Context.LicenseType = ProductLicenseType.Demo Then

            ' The Demo product cannot provide info.
            DisplayTelemetryInfoMessage()

        Else

            ChangePermission(DisplayPermissionQueryToUser())

            ' Starts only when no session exists, and stops only when one does.
            If (Permission = PrisalinTelemetryPermission.Granted And m_TelemetrySession Is Nothing) Then
                StartRecordingIfAllowed()
            ElseIf (Permission = PrisalinTelemetryPermission.Refused And m_TelemetrySession IsNot Nothing) Then
                StopTelemetrySession()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Change permission at runtime
    ''' Warning: Revoking permission DELETES all queued data.
    ''' </summary>
    Public Sub ChangePermission(ByVal telemetryPermissionNEW As PrisalinTelemetryPermission)
        ' Any value other than Granted, including NotYetAsked, stores 0. This only stores consent;
        ' the session is not started or stopped here.
        If (telemetryPermissionNEW = PrisalinTelemetryPermission.Granted) Then
            LocalStorage.TelemetryConsent = Cydavio.Telemetry.DataContracts.Consent.OptionalEnvironment Or
            Cydavio.Telemetry.DataContracts.Consent.OptionalExceptions Or
            Cydavio.Telemetry.DataContracts.Consent.Usage

        Else
            LocalStorage.TelemetryConsent = 0
        End If
    End Sub

    Private Function RegistryKey() As String
        Return RegistryUtil.GalvatorRootKey(RegistryBranch.CurrentUser) & "\UsageData\" & m_Context.Version.Major & ".0"
    End Function

    ''' <summary>
    ''' Writes both the stored configuration, used if the session starts later, and the live
    ''' session, so the values survive either order. Must be called only after the client exists,
    ''' e.g. from RecordProductProperties, because the configuration is Nothing before that.
    ''' </summary>
    Protected Sub RecordExcelProperties(p_ExcelVersion As String, p_ExcelBitness As String)
        m_TelemetrySessionConfiguration.EnvironmentData.ExcelVersion = p_ExcelVersion
        m_TelemetrySessionConfiguration.EnvironmentData.ExcelEdition = p_ExcelBitness

        m_TelemetrySession?.UpdateSession(
            Sub(config)
                config.EnvironmentData.ExcelVersion = p_ExcelVersion
                config.EnvironmentData.ExcelEdition = p_ExcelBitness
            End Sub)
    End Sub

    Public Sub RecordException(p_Exception As Exception)
        ' Sends nothing when no session exists. A Nothing exception sends Nothing for code,
        ' message and stack.
        m_TelemetrySession?.Error("UnhandledException", p_Exception?.HResult.ToString(),
                                  p_Exception?.Message, p_Exception?.StackTrace)
    End Sub

    ''' <summary>
    ''' TEST METHOD: Not available for now.
    ''' </summary>
    Public Sub DisplayDebugLog()
    End Sub

#Region "Usage tracker API"

    ''' <summary>
    ''' Add throws for a feature already being traced, so a feature must be stopped before it is
    ''' started again. When there is no session a Nothing tracker is stored, so StopTrace still
    ''' finds and removes the name.
    ''' </summary>
    Private Sub AddUsageTracker(p_FeatureName As String, p_UsageTracker As UsageTracker)
        If (m_UsageTrackerCollection Is Nothing) Then
            m_UsageTrackerCollection = New Dictionary(Of String, UsageTracker)
        End If

        m_UsageTrackerCollection.Add(p_FeatureName, p_UsageTracker)
    End Sub

    Public Sub StartTrace(p_FeatureName As String, p_TelemetryCustomData As Dictionary(Of String, String))
        AddUsageTracker(p_FeatureName, m_TelemetrySession?.StartUsage(p_FeatureName, p_TelemetryCustomData))
    End Sub

    Public Sub StopTrace(p_FeatureName As String, Optional p_TelemetryCustomData As Dictionary(Of String, String) = Nothing)
        Try

            ' An unknown name is only logged, and any exception here is logged and swallowed.
            If (m_UsageTrackerCollection IsNot Nothing AndAlso m_UsageTrackerCollection.ContainsKey(p_FeatureName)) Then
                ' Note: Custom data is passed on start on v0.2.
                m_UsageTrackerCollection(p_FeatureName)?.End(Nothing)
                m_UsageTrackerCollection.Remove(p_FeatureName)
            Else
                Context.DebugLog?.WriteText($"Required usage couldn't be found: {p_FeatureName}")
            End If
        Catch ex As Exception
            Context.DebugLog?.WriteText($"Telemetry exception: {ex.Message}")
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Records an event. The two text parameters are joined with the underscore character "_" in between to separate the two parts.
    ''' E.g.: RecordEventSimple("GhostConstraint", "Add") -> sends the event "GhostConstraint_Add" to the server.
    ''' If "MainFeature" has no second part and you prefer to specify the whole name at once (e.g. "Recent Files"), then you can omit the Operation.
    ''' </summary>
    Public Sub RecordEventSimple(p_MainFeature As String, Optional p_Operation As String = Nothing,
                                 Optional p_CustomData As Dictionary(Of String, String) = Nothing)

        If (p_Operation IsNot Nothing) Then
            Context.DebugLog?.WriteText($"Telemetry - RecordEventSimple: {p_MainFeature}_{p_Operation}")
            ' Example: "GhostConstraint" and "Add" are sent as "GhostConstraint_Add".
            m_TelemetrySession?.Usage($"{p_MainFeature}_{p_Operation}", p_CustomData)
        Else
            Dim customDataString As String = StringUtil.DictionaryToJoinedString(p_CustomData, "|", "-")
            Context.DebugLog?.WriteText($"Telemetry - RecordEventSimple: {p_MainFeature} -> {customDataString}")
            m_TelemetrySession?.Usage(p_MainFeature, p_CustomData)
        End If
    End Sub

#Region "IDisposable Support"

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Cleanup the session information and close the libraries.
        m_TelemetrySession = Nothing
        m_TelemetrySessionConfiguration = Nothing
        m_LocalStorage = Nothing
        m_TelemetryClient = Nothing

        RemoveHandler AppDomain.CurrentDomain.AssemblyResolve, AddressOf TelemetryAssemblyResolveHandler

        ' Dispose of remaining objects like Windows performance counters and logging sessions.
        GCUtil.CollectAndRunFinalizers()

        GC.SuppressFinalize(Me)
    End Sub

#End Region

    ''' <summary>
    ''' Correctly set the telemetry IDs.
    ''' </summary>
    Public Sub RecordEvent_DataViewer_Display()
        RecordEventSimple(TelemetryCategoryToText(PrisalinTelemetryCategory.DataViewer),
                          "Display")
    End Sub

    ''' <summary>
    ''' Correctly set the telemetry IDs.
    ''' </summary>
    Public Sub RecordEvent_Graphing_ChartInExcel()
        RecordEventSimple(TelemetryCategoryToText(PrisalinTelemetryCategory.Graphing),
                                         "ChartInExcel")
    End Sub

    Public Sub RecordEvent_GraphingOptionsWindow_Edit()
        RecordEventSimple(TelemetryCategoryToText(PrisalinTelemetryCategory.GraphingOptionsWindow),
                                         "Edit")
    End Sub

    Public Sub RecordEvent_GraphingOptionsWindow_DisableOutliers()
        ' The event sent is "GraphingOptionsWindow_DisablingOutliers".
        RecordEventSimple(TelemetryCategoryToText(PrisalinTelemetryCategory.GraphingOptionsWindow),
                          "DisablingOutliers")
    End Sub


    Public Sub RecordEvent_GraphingOptionsWindow_ComplementaryColor()
        RecordEventSimple(TelemetryCategoryToText(PrisalinTelemetryCategory.GraphingOptionsWindow),
                          "ComplementaryColor")
    End Sub

    Public Sub RecordEvent_Graphing_LegendDataGrid()
        ' The event sent is "Graphing_Legend_DataGrid".
        RecordEventSimple(TelemetryCategoryToText(PrisalinTelemetryCategory.Graphing),
                                         "Legend_DataGrid")
    End Sub

    ''' <summary>
    ''' p_ViewMode must not be Nothing. It is lower-cased first, so "GridView" and "gridview" give
    ''' the same view_mode.
    ''' </summary>
    Public Sub RecordEvent_DataViewer_View(p_ViewMode As String)
        ' Another recording option, that provides more details.
        RecordEventSimple("feature_view",
                          p_CustomData:=New Dictionary(Of String, String) From {
                          {"view_type", "data_viewer"},
                          {"view_mode", StringUtil.RemoveTrailingString(p_ViewMode.ToLower(), "view")}
                          }
                          )
    End Sub

    Private Function TelemetryCategoryToText(category As PrisalinTelemetryCategory) As String
        Select Case category
            Case PrisalinTelemetryCategory.DataViewer
                Return "DataViewer"
            Case PrisalinTelemetryCategory.Graphing
                Return "Graphing"
            Case PrisalinTelemetryCategory.GraphingOptionsWindow
                Return "GraphingOptionsWindow"
            Case Else
                ' An unknown category gives an empty main feature, so the event is sent as
                ' "_<operation>".
                Return ""
        End Select
    End Function
End Class
