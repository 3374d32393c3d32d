' Hosts the single COM-visible application object that an Excel add-in creates to start the
' optimization product, and runs its whole lifetime through shared globals: g_Application,
' g_Context, g_ExcelApplication, g_ExcelInterface, g_OptimizationRunner and the debug log. The
' constructor initializes the native libraries and temporarily switches off Excel events,
' multithreaded calculation and alerts. It then creates the context, checks out a license, loads
' the XLL and starts a separate progress process. Finally it schedules InitializationCallback
' asynchronously, and that callback finishes enabling the UI. Shutdown tears these down in roughly
' reverse order and is also called from the constructor on failure, so each of its steps tolerates
' partial initialization. The remaining members forward ribbon, command, workbook and report
' requests to the context, the interface and the report server.
Option Explicit On

Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.Core.PalExcelConst
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.Optimization
Imports Galvator.Evolver.Reporting

''' <summary>
''' Evolver-specific manager that runs the Evolver group of products.
''' </summary>
<System.Runtime.InteropServices.ComVisible(True)>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class EvolverApplication

    Private m_EvLibInitialized As Boolean
    Private m_DtoolsInitialized As Boolean
    Private m_GenerateReportsAfterOptimization As Boolean

    Public Sub New(ByVal p_AddinWorkbook As Object,
                   ByVal p_AddinCallbacks As Object)
        ' Only one instance may exist per process; Shutdown clears g_Application, so a new
        ' instance can be created only after a previous one has shut down.
        If g_Application IsNot Nothing Then Throw New InvalidOperationException("Application object already created.")

        g_Application = Me

        g_DebugLog = New DebugLog("Galvator.Evolver8.log", LogEnabledState.Enabled)

        Dim l_EnableEvents As Boolean
        Dim l_multiThreadedCalculationEnabled As Boolean
        Dim l_DisplayAlerts As Boolean

        ' Each Excel setting changed below is first saved in a local, so that both the success
        ' path and the Catch block can put it back.
        Try
            g_DebugLog.WriteText("Initializing .NET libraries", True)

            Galvator.DT.Native.Library.Initialize()
            g_DebugLog.WriteText("Galvator.DT.Native", False)
            Galvator.DT.CoreUI.Library.Initialize()
            g_DebugLog.WriteText("Galvator.DT.CoreUI", False)

            ' WriteText with True opens an indented log section, which IndentSubtract or
            ' WriteCloseIndent later closes; keeping these calls paired keeps the log layout
            ' balanced.
            g_DebugLog.IndentSubtract()

            g_DebugLog.WriteText("Preparing Excel for Evolver Initialization", False)
            g_ExcelApplication = CType(p_AddinWorkbook, Excel.Workbook).Application

            l_EnableEvents = g_ExcelApplication.EnableEvents
            g_ExcelApplication.EnableEvents = False

            l_multiThreadedCalculationEnabled = g_ExcelApplication.MultiThreadedCalculation.Enabled
            g_ExcelApplication.MultiThreadedCalculation.Enabled = False

            ' Makes sure Excel has a visible window, creating a new workbook if none is visible,
            ' before the context is built.
            XLApplication.CloseDesignMode(g_ExcelApplication)

            If Not XLApplication.HasVisibleWindow(g_ExcelApplication) Then
                XLWorkbook.Create(g_ExcelApplication)
            End If

            l_DisplayAlerts = g_ExcelApplication.DisplayAlerts
            g_ExcelApplication.DisplayAlerts = False

            g_DebugLog.WriteText("Creating EvolverContext", True)
            Dim productVersion As String = FileUtil.FileVersion(Reflection.Assembly.GetExecutingAssembly.Location, 0)
            ' Takes the text before the first dot of the assembly's file version as the major
            ' version; if the version text has no dot, IndexOf returns -1, Substring throws and
            ' the Catch block shuts everything down.
            Dim majorVersion As Integer = CInt(productVersion.Substring(0, productVersion.IndexOf(".")))
            ' The product build is read from the machine-wide registry key for that major version,
            ' with 0 passed as the default.
            Dim productBuild As Integer = RegistryUtil.ReadValue(ProductInfo.RootRegistryKey(Product.Evolver, majorVersion, RegistryBranch.LocalMachine), "Product Build", 0)
            Dim l_Version As New ProductVersion(productVersion, productBuild)

            g_Context = New Galvator.Evolver.Main.EvolverContext(CType(p_AddinWorkbook, Excel.Workbook), p_AddinCallbacks, g_DebugLog, l_Version)

            g_Context.PerformStandardProductChecksAndStartupTasks()
            g_DebugLog.IndentSubtract()

            g_DebugLog.WriteText("Initializing EvLib", True)
            ' The flag is set only after the library initializes, so Shutdown frees the library
            ' only when it was actually loaded; the same pattern guards the XLL flag further down.
            EvLib.InitializeLibrary(g_Context)

            m_EvLibInitialized = True
            g_DebugLog.IndentSubtract()

            g_ExcelInterface = New ExcelInterface()

            g_Context.ConfigureExcel4UtilityMacroSheet(g_ExcelInterface.Ribbon.RibbonWorkbook)

            XLApplication.SetStatusBar(g_ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.System, "EvolverApplication_Message_InitializingProductAuthorization"))
            ' The license is checked out before the XLL is loaded, and its authorization handle is
            ' later passed to CompleteInitialization.
            g_Context.CheckOutLicense()

            XLApplication.SetStatusBar(g_ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.System, "EvolverApplication_Message_InitializingDtools"))

            'If this doesn't agree with what's in the calls that Winterop does, errors may transpire randomly
            Dim l_XLLPath As String = g_Context.SystemDirectory & "\" & If(Environment.Is64BitProcess, "Dtools8_x64.xll", "Dtools8_x86.xll")
            Dim l_HelpOnlinePath As String = g_Context.HelpOnlinePath

            g_DebugLog.WriteText("Attempting to load Dtools XLL library at " & l_XLLPath & ".", True)

            ' The XLL file for the right bitness is chosen from Environment.Is64BitProcess.
            ' InitializeXLL returns a handle, and 0 means the load failed; that case is turned
            ' into a displayable exception and handled by the Catch below.
            Dim l_hVars As Integer = Dtools.InitializeXLL(g_Context, l_XLLPath, g_Context.Version.Major, g_ExcelApplication, l_HelpOnlinePath, False)

            If l_hVars = 0 Then Throw New PalDisplayableException(g_Context.ResourceString(LocalizedStringCategory.System, "EvolverApplication_Message_UnableToLoad", l_XLLPath))

            m_DtoolsInitialized = True

            g_DebugLog.WriteText("Successfully loaded and initialized.  hVars = " & CStr(l_hVars), False)
            g_DebugLog.WriteCloseIndent()
            'This has to be done before warning the user
            'about missing optimization files, since the
            'settings are required to find the optimization
            'files
            g_Context.CompleteInitialization(g_Context.License.AuthorizationHandle)

            ' The progress process runs as a separate executable, and Shutdown later tells it to
            ' exit through a cross-process channel.
            ProgressProcess_Start()
            g_OptimizationRunner = New OptimizationRunner()

            g_DebugLog.WriteText("Restoring Excel state", False)

            g_ExcelApplication.EnableEvents = l_EnableEvents
            If g_ExcelApplication.MultiThreadedCalculation.Enabled <> l_multiThreadedCalculationEnabled Then
                g_ExcelApplication.MultiThreadedCalculation.Enabled = l_multiThreadedCalculationEnabled
            End If
            g_ExcelApplication.DisplayAlerts = l_DisplayAlerts
            XLApplication.ClearStatusBar(g_ExcelApplication)

            ' The constructor returns before the UI is enabled; the rest of startup runs when this
            ' asynchronous request leads to InitializationCallback.
            g_Context.CallAsynchronously("EvolverCallback_InitializationCompleted")

        Catch ex As Exception
            If g_DebugLog IsNot Nothing Then
                g_DebugLog.WriteFramedText("Initialization Exception - " & ex.Message)
            End If

            ' Excel settings are restored only if the Excel application was obtained; the locals
            ' hold whatever had been saved by the time of the failure.
            If g_ExcelApplication IsNot Nothing Then
                g_ExcelApplication.EnableEvents = l_EnableEvents
                If g_ExcelApplication.MultiThreadedCalculation.Enabled <> l_multiThreadedCalculationEnabled Then
                    g_ExcelApplication.MultiThreadedCalculation.Enabled = l_multiThreadedCalculationEnabled
                End If
                g_ExcelApplication.DisplayAlerts = l_DisplayAlerts
                XLApplication.ClearStatusBar(g_ExcelApplication)
            End If

            ' Shutdown(True) also closes the add-in workbook when the context reports the add-in
            ' as loaded, which undoes a partial start.
            Shutdown(True)

            ' A cancellation ends construction quietly after cleanup, leaving g_Application
            ' cleared; any other exception is rethrown to the caller, such as GetApplication.
            If ex.GetType Is GetType(OperationCanceledException) Then Exit Sub
            Throw
        End Try
    End Sub

    Public Sub InitializationCallback()
        g_DebugLog.WriteFramedText("Initialization Callback")
        'called in response to a call to "CallAsynchronously" within ProgressProcess (or Scheduler)
        'since this must be done in a different thread, this leads to the main thread doing the
        'call to CallAsynchronously before the InitializeCompleted callback happens.

        Dim l_DisplayAlerts As Boolean = g_ExcelApplication.DisplayAlerts
        g_ExcelApplication.DisplayAlerts = False

        ' The About dialog is shown at startup only for the Trial4 and Total license types.
        If g_Context.License.LicenseType = ProductLicenseType.Trial4 Or g_Context.License.LicenseType = ProductLicenseType.Total Then
            EvolverMenuCommands.DisplayAboutDialog()
        End If

        ' When the license system change needs a reboot, the product is not set to fully enabled,
        ' and only the alerts setting is restored.
        If Not g_Context.NeedRebootAfterLicenseSystemChange Then
            g_Context.AppEnabledState = AppEnabledState.FullyEnabled

            g_ExcelInterface.SetUIMode(InterfaceMode.Disabled, True)

            If g_Context.Preferences.ShowWelcomeScreenAtStartup Then
                EvolverMenuCommands.DisplayWelcomeScreen()
            End If

            LicenseExpirationNotification.DisplayMessageAtBootupIfAppropriate(g_Context, AddressOf EvolverMenuCommands.DisplayLicenseManager)

            ' This is checked again after the expiration notification, because the license manager
            ' callback passed to that notification can run in between.
            If Not g_Context.NeedRebootAfterLicenseSystemChange Then
                ' The telemetry status message appears only when permission has not been refused,
                ' but StartTelemetryAtProductBootup is called in every case.
                If g_Context.Telemetry.Permission <> PrisalinTelemetryPermission.Refused Then
                    XLApplication.SetStatusBar(g_ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.System, "EvolverApplication_Message_InitializingTelemetry"))
                End If
                g_Context.Telemetry.StartTelemetryAtProductBootup()

                g_ExcelApplication.DisplayAlerts = l_DisplayAlerts
                XLApplication.ClearStatusBar(g_ExcelApplication)

                'try and fix the ribbon disappearing on certain machines
                g_ExcelInterface.Ribbon.ActivateAsync()

                'Start the Asynchronous Timer
                g_AsynchronousTimerForm = New AsynchronousTimerForm
                ' The timer form is shown before its timer is enabled; Shutdown disables the timer
                ' first and closes the form near the end.
                g_AsynchronousTimerForm.Show()
                g_AsynchronousTimerForm.TimerEnabled = True
                g_DebugLog.WriteText("Started Asynchronous Timer")

                WindowAPI.SetForegroundWindow(XLApplication.Hwnd(g_ExcelApplication), False)

                g_DebugLog.WriteText("Evolver Initialization completed.")
            End If
        End If

        ' Alerts are restored on every path, including when a reboot is needed and the inner block
        ' was skipped.
        g_ExcelApplication.DisplayAlerts = l_DisplayAlerts
    End Sub

    ''' <summary>
    ''' This runs both on normal unload and from the constructor's Catch, so each step checks that
    ''' its object exists or that its library flag is set. ForceAddinClose makes it close the add-in
    ''' workbook; the constructor passes True.
    ''' </summary>
    Public Sub Shutdown(Optional ByVal ForceAddinClose As Boolean = False)
        If g_DebugLog IsNot Nothing Then g_DebugLog.WriteFramedText("Shutdown")

        If g_ExcelInterface IsNot Nothing Then
            g_ExcelInterface.SetUIMode(InterfaceMode.ShuttingDown, True)
        End If

        'Shutdown the Asynchronous Timer
        If g_AsynchronousTimerForm IsNot Nothing Then
            g_AsynchronousTimerForm.TimerEnabled = False
        End If

        If g_Context IsNot Nothing Then
            If g_Context.Preferences IsNot Nothing Then
                If g_Context.Preferences.LanguageOnNextBootup <> g_Context.Language Then
                    ' A failure to switch the product language for the next start is ignored so
                    ' that the rest of shutdown still runs; the preferences are persisted
                    ' afterwards either way.
                    Try
                        ProductInfo.ChangeProductLanguage(g_Context.Product, g_Context.Preferences.LanguageOnNextBootup, g_Context.Version.Major, False)
                    Catch
                    End Try
                End If
                g_Context.Preferences.PersistChanges(False)
            End If

            If g_Context.Telemetry IsNot Nothing Then
                g_Context.Telemetry.StopTelemetryAtProductShutdown()
            End If
        End If

        If g_Context IsNot Nothing AndAlso g_Context.License IsNot Nothing Then
            ' The license is checked in before the XLL and the library are released.
            g_Context.License.CheckInLicense()
        End If

        If m_DtoolsInitialized Then Dtools.UnInitializeXLL(Product.Evolver)
        If m_EvLibInitialized Then
            ' Sets the shared flag that tells the progress process to exit, then waits for the
            ' PrintPassed flag, passing 10 as the wait limit.
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.ShutdownEvolverProgressProcess) = True
            ChannelUtil.WaitForBooleanFlag(CrossProcessChannels.PrintPassed, 10)
        End If

        ' The named mutex is released unconditionally, however far initialization got.
        MutexUtil.MutexRelease("EvolverMutexAddinLoaded8")

        If g_ExcelInterface IsNot Nothing Then
            g_ExcelInterface.Shutdown()
            g_ExcelInterface = Nothing
        End If

        If g_Context IsNot Nothing Then
            ' The add-in workbook is closed only when closing is forced and the context still
            ' reports the add-in as loaded. This must happen before the context is disposed,
            ' because AddinWorkbook is read from the context.
            If g_Context.ProductAddInLoaded(Product.Evolver) Then
                If ForceAddinClose Then
                    CType(g_Context.AddinWorkbook, Excel._Workbook).Close()
                End If
            End If
        End If

        If g_Context IsNot Nothing Then
            g_Context.Dispose()
            g_Context = Nothing
        End If

        If g_AsynchronousTimerForm IsNot Nothing Then
            g_AsynchronousTimerForm.Close()
            g_AsynchronousTimerForm = Nothing
        End If

        ' The globals are cleared before the garbage collection passes, so the objects they
        ' referenced become collectable.
        g_ExcelApplication = Nothing
        g_Application = Nothing
        g_DebugLog = Nothing

        ' Running finalizers before the native library is freed lets the objects released above
        ' finalize while that library is still loaded; the second pass runs after Free.
        GCUtil.CollectAndRunFinalizers()
        Galvator.DT.Native.Library.Free()
        GCUtil.CollectAndRunFinalizers()

        ' The library and its cross-process channels are released last, after the context and the
        ' interface that used them are gone; Shutdown does not reset the instance flags.
        If m_EvLibInitialized Then
            ChannelUtil.ClearCrossProcessChannels()
            EvLib.FreeLibrary()
        End If
    End Sub

#Region "Internal properties and methods"
    ''' <summary>
    ''' ComVisible(False) hides these accessors from COM. They expose the shared globals to .NET
    ''' callers and return Nothing before initialization or after Shutdown.
    ''' </summary>
    <System.Runtime.InteropServices.ComVisible(False)>
    Public ReadOnly Property Context() As Main.EvolverContext
        Get
            Return g_Context
        End Get
    End Property

    <System.Runtime.InteropServices.ComVisible(False)>
    Public ReadOnly Property ExcelInterface() As ExcelInterface
        Get
            Return g_ExcelInterface
        End Get
    End Property

    <System.Runtime.InteropServices.ComVisible(False)>
    Public ReadOnly Property OptimizationRunner() As OptimizationRunner
        Get
            Return g_OptimizationRunner
        End Get
    End Property

    ''' <summary>
    ''' Suppress Optimization Progress Window During UnAttended Optimizations
    ''' </summary>
    ''' <value>True if the progress window is suppressed.</value>
    Public Property SuppressProgressWindowDuringAutomatedOptimizations() As Boolean
        Get
            ' Forwards to the optimization runner created by the constructor, so this property can
            ' be used only after a successful start.
            Return g_OptimizationRunner.SuppressProgressWindowDuringAutomatedOptimizations
        End Get
        Set(ByVal Value As Boolean)
            g_OptimizationRunner.SuppressProgressWindowDuringAutomatedOptimizations = Value
        End Set
    End Property

#End Region

#Region "Ribbon commands"
    Public Sub ExecuteRibbonCommand(ByVal p_Command As String)
        ' Ribbon callbacks arrive as command strings and are dispatched with the ribbon marked as
        ' their source.
        Command.Execute(p_Command, CommandSource.Ribbon)
    End Sub

    Public Function GetRibbonDynamicMenu(ByVal p_Command As String) As String
        ' Returns the XML definition that the ribbon uses to build the dynamic menu for the given
        ' control.
        Return g_ExcelInterface.Ribbon.DynamicMenuXMLDefinition(p_Command)
    End Function
#End Region

    Friend Sub ProcessOpenedWorkbook(ByVal p_Workbook As Excel.Workbook)
        ' The log section opened here is closed in the Finally block, even if processing throws.
        g_DebugLog.WriteText("ProcessOpenedWorkbook " & p_Workbook.Name, True)
        Try
            XLWorkbook.RemoveUntouchedWorkbookIfAppropriate(p_Workbook)

            'need to determine context, requires a known workbook.
            'examine whether the workbook is already saved or whether it's an "unsaved"
            'first-time entry to the context.
            Dim l_EvolverWorkbook As EvolverWorkbook = g_Context.KnownWorkbooks(p_Workbook)

            ' The ribbon is refreshed only for a workbook that has been saved (non-empty Path) and
            ' is known to the context, while the interface update runs for every opened workbook.
            If Not String.IsNullOrEmpty(p_Workbook.Path) AndAlso l_EvolverWorkbook IsNot Nothing Then
                'refresh ribbon control
                g_ExcelInterface.Ribbon.ActivateAsync()
            End If
            g_ExcelInterface.Update(False, True, True)
        Finally
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

#Region "WORKBOOK METHODS/EVENTS"
    Public Event UpdatingKnownWorkbooks()

    Friend Sub UpdateKnownWorkbooks(Optional ByVal p_SuppressCleanup As Boolean = False, Optional ByVal p_OnlyRemoveWBs As Boolean = False)
        Dim l_WorkbooksModified As List(Of EvolverWorkbook) = Nothing
        'looping over a workbook collection with the new eventHandlers was causing a "Marshal_COMException" to be returned because 
        'the workbooks collection had changed during an enumeration of the collection.  Every time we open a workbook, along with populating from
        'the document properties, the event handlers change the properties on the workbook, which adds more events.
        If g_Context.KnownWorkbooks.Update(p_OnlyRemoveWBs, l_WorkbooksModified) Then
            Try
                RaiseEvent UpdatingKnownWorkbooks()
            Catch ex As Exception
            End Try
        End If
    End Sub

#End Region

#Region "Timer Callbacks"
    Friend Sub AsynchronousTimerFired()
    End Sub
#End Region

#Region "UI methods"
    ''' <summary>
    ''' The executable name carries the major version, so 8 gives
    ''' "Galvator.Evolver.ProgressProcess8.exe". Str adds a leading space for positive numbers, so
    ''' the argument is " 8".
    ''' </summary>
    Private Sub ProgressProcess_Start()
        Dim l_Info As New ProcessStartInfo

        l_Info.FileName = g_Context.SystemDirectory & _
                          "\Galvator.Evolver.ProgressProcess" & CStr(g_Context.Version.Major) & ".exe"
        l_Info.Arguments = Str(g_Context.Version.Major)
        l_Info.WindowStyle = ProcessWindowStyle.Normal
        Process.Start(l_Info)
    End Sub
#End Region

#Region "Command Methods"
    Public Sub ExecuteCommand(ByVal p_Command As String)
        ' Command names that are not recognized fall through and do nothing.
        Select Case p_Command
            Case "Settings"
                EvolverCommands.DisplayOptimizationSettings()

            Case "ModelDefinition"
                EvolverCommands.DisplayModelDefinition()

            Case "ResetWorkbook"
                ResetWorkbook()
        End Select
    End Sub

    Friend Sub ResetWorkbook()
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '
        '   Reset workbook
        '
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Dim l_PromptText As String = Nothing
        Dim l_DoPrompt As Boolean
        Dim l_ErrorMsg As String = ""
        ' The alerts setting decides whether the user is prompted and how failures are reported.
        ' With alerts on, messages are shown directly; with alerts off, the error text is stored
        ' and thrown at the end.
        Dim l_DisplayAlerts As Boolean = g_Context.DisplayAlerts

        If l_DisplayAlerts Then l_PromptText = g_Context.ResourceString(LocalizedStringCategory.System, "EvolverApplication_Message_ResetWorkbook")

        ' Under On Error Resume Next, a runtime error inside this block moves on to the next
        ' statement instead of leaving the method, and Err.Description is written to the log
        ' around the restore.
        On Error Resume Next
        If g_Context.OptRunInfo IsNot Nothing AndAlso g_Context.OptRunInfo.CurrentOptModel.Results IsNot Nothing AndAlso g_Context.OptRunInfo.CurrentOptModel.Results IsNot Nothing Then

            ' The active-workbook check applies only when alerts are on, so calls without alerts
            ' restore into the optimized workbook even when another workbook is active.
            If CheckIfValuesCanBeRestored(l_DisplayAlerts) Then

                If l_DisplayAlerts Then
                    l_DoPrompt = g_Context.DisplayAppOKCancelQuery(l_PromptText)
                Else
                    l_DoPrompt = True
                End If

                If l_DoPrompt Then
                    If g_Context.DebugLog.Enabled Then g_Context.DebugLog.WriteText("ResetWorkbook: about to PutValuesIntoModel, Err: " & Err.Description)
                    ' Writes the values chosen by CurrentShowModelUI back into the adjustable
                    ' cells, after which the interface is refreshed.
                    g_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel(OptimizerWhichSolution.CurrentShowModelUI, False)
                    If g_Context.DebugLog.Enabled Then g_Context.DebugLog.WriteText("ExcelUI.ResetWorkbook: PutValuesIntoModel returned, Err: " & Err.Description)

                    g_ExcelInterface.Update(True, True, False)
                End If
            ElseIf l_DisplayAlerts Then
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.System, "EvolverApplication_Message_ResetValidation_ActiveWorkbook"))
            Else
                l_ErrorMsg = "To perform this action, the workbook that was optimized must be active."
            End If
        ElseIf l_DisplayAlerts Then
            g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.System, "EvolverApplication_Message_ResetValidation_OptimizationFirst"))
        Else
            l_ErrorMsg = "This action can only be performed after running an optimization."
        End If

        On Error GoTo 0

        ' For example, with alerts off and no optimization run yet, the stored text is the one
        ' about running an optimization first, and it is thrown as a PalDisplayableException once
        ' error trapping is switched off.
        If l_ErrorMsg <> "" Then
            If l_DisplayAlerts Then
                g_Context.DisplayAppException(New PalDisplayableException(l_ErrorMsg), "Unable to reset the workbook to the original values.")
            Else
                Throw New PalDisplayableException(l_ErrorMsg)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Requires that g_Context.OptRunInfo is not Nothing; ResetWorkbook checks this first. It
    ''' returns False when no model is recorded, when the model's workbook no longer exists or, if
    ''' asked, when the active workbook is missing or has a different name (compared
    ''' case-sensitively). For example, a model in A.xlsx with B.xlsx active gives False with the
    ''' check and True without it.
    ''' </summary>
    Public Function CheckIfValuesCanBeRestored(ByVal p_CheckIfWorkbookActive As Boolean) As Boolean
        Dim l_ValuesCanBeRestored As Boolean

        If g_Context.OptRunInfo.ModelInWorkbook IsNot Nothing Then

            l_ValuesCanBeRestored = True

            If Not XLApplication.ItemStillExists(CType(g_Context.OptRunInfo.ModelInWorkbook, OptModel).ExcelWorkbook) Then
                l_ValuesCanBeRestored = False
            ElseIf p_CheckIfWorkbookActive AndAlso (g_ExcelApplication.ActiveWorkbook Is Nothing OrElse Not String.Equals(CType(g_Context.OptRunInfo.ModelInWorkbook, OptModel).ExcelWorkbook.Name, g_ExcelApplication.ActiveWorkbook.Name)) Then
                l_ValuesCanBeRestored = False
            End If
        End If

        Return l_ValuesCanBeRestored
    End Function
#End Region

#Region "API related"
    Public Property GenerateReportsAfterOptimization() As Boolean
        Get
            Return m_GenerateReportsAfterOptimization
        End Get
        Set(ByVal value As Boolean)
            m_GenerateReportsAfterOptimization = value
        End Set
    End Property

    Public Sub GenerateReport(ByVal p_ModelInWorkbook As OptModelInWorkbook, _
                              ByVal p_OptimizationReport As OptimizationReport, _
                              ByVal p_ReportPlacement As ReportExcelWorkbookType, _
                              ByVal p_SpecificExcelWorkbook As Excel.Workbook)
        ' Builds the report with the shared context, passing the placement and the specific
        ' workbook through unchanged.
        ReportServer.CreateOptimizationReport(p_ModelInWorkbook, g_Context, p_OptimizationReport, p_ReportPlacement, p_SpecificExcelWorkbook)
    End Sub
#End Region
End Class
