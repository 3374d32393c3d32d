Option Explicit On
Option Strict On
Option Compare Binary

Imports System.Runtime.InteropServices
Imports Galvator.DT
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.SRA
Imports Excel = Microsoft.Office.Interop.Excel


''' <summary>
''' Root parent object for all functionality. There can only be one per workbook load.
''' </summary>
''' <remarks></remarks>
<ComVisible(True), ClassInterface(ClassInterfaceType.AutoDual)>
Public Class RiskApplication
    'Fields
    '--------------------------------------------------------------------
    'Addin references
    Private m_TemporaryWorkbookCreatedAtStartup As Excel.Workbook 'stays null if startup workbook was available

    'Flags for partial shutdown
    Private m_DtoolsInitialized As Boolean
    ''' <summary>
    ''' Each flag is set only after its library has initialised. Shutdown uninitialises Dtools
    ''' or frees EvLib only when the matching flag is True, so a start that failed part way does
    ''' not free what never loaded.
    ''' </summary>
    Private m_EvLibInitialized As Boolean

    'Events
    '--------------------------------------------------------------------
    'Public so that assembly which is a client of this one can hook.
    Public Event UpdatingKnownWorkbooks()

    'Structors
    '--------------------------------------------------------------------
    ''' <summary>
    ''' Constructor. Only one instance per workbook load allowed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal p_AddinWorkbook As Object, ByVal p_AddinCallbacks As Object)
        MyBase.New()


        ' This check comes before g_Application is assigned, so a second construction throws
        ' and leaves the first instance in place. Shutdown clears g_Application, after which a
        ' new instance may be built.
        If g_Application IsNot Nothing Then Throw New InvalidOperationException("Application object already created.")

        g_Application = Me

        'Need to set up the debug log first
        g_DebugLog = New DebugLog("Galvator.Risk8.log", LogEnabledState.EnabledAlwaysBeforeUpgrade)

        ' These are declared outside the Try so that the Catch can write the captured Excel
        ' settings back.
        Dim l_ExcelEnableEvents As Boolean
        Dim l_ExcelDisplayAlerts As Boolean
        Dim l_ExcelMultiThreadedState As Boolean
        Try
            'Initialize the .NET libraries
            ' do these before construction of RiskContext, since
            ' it may use some of the services provided here.
            g_DebugLog.WriteText("Initializing .NET libraries", True)

            'Native code library
            Native.Library.Initialize()
            g_DebugLog.WriteText("Galvator.DT.Native", False)

            'CoreUI library 
            CoreUI.Library.Initialize()
            g_DebugLog.WriteText("Galvator.DT.CoreUI", False)

            'Graphlib
            Galvator.DT.Graphing.GraphLibrary.InitializeLibrary()
            g_DebugLog.WriteText("Galvator.DT.Graphing", False)

            g_DebugLog.IndentSubtract()

            g_DebugLog.WriteText("Preparing Excel for @RISK Initialization", False)

            g_ExcelApplication = CType(p_AddinWorkbook, Excel.Workbook).Application
            l_ExcelEnableEvents = g_ExcelApplication.EnableEvents
            l_ExcelMultiThreadedState = g_ExcelApplication.MultiThreadedCalculation.Enabled
            l_ExcelDisplayAlerts = g_ExcelApplication.DisplayAlerts
            ' With events off, opening the temporary workbook and the later setup steps do not
            ' raise Excel application events. The captured value is put back both at the end
            ' of the Try and in the Catch.
            g_ExcelApplication.EnableEvents = False

            'This is a guess: multi-threading causes the interop method calls that query hidden workbooks to return dummy values 
            '(Hidden and VBProjectLocked both return True when they should be False).  Dunno how to better fix it.
            '14500
            g_ExcelApplication.MultiThreadedCalculation.Enabled = False

            'This must be done before any workbook manipulations take place.
            XLApplication.CloseDesignMode(g_ExcelApplication)

            ' A temporary workbook is opened only when Excel has no visible window. It is
            ' closed either in InitializationCallback or in Shutdown.
            If Not XLApplication.HasVisibleWindow(g_ExcelApplication) Then
                m_TemporaryWorkbookCreatedAtStartup = CreateTemporaryStartupWorkbook(g_ExcelApplication, CType(p_AddinWorkbook, Microsoft.Office.Interop.Excel.Workbook).Path)
            End If

            g_ExcelApplication.DisplayAlerts = False

            g_DebugLog.WriteText("Creating RiskContext", True)

            'inform RiskContext (ultimately, InformationContext) of what library it lives in - 
            'don't need to know specifics, but these are used to decode where
            'application-specific files, like PALX language files will live
            Dim l_VersionMajor As Integer
            Dim l_Version As String
            Dim l_BuildNumber As Integer

            l_Version = FileUtil.FileVersion(System.Reflection.Assembly.GetExecutingAssembly.Location, 0)
            l_VersionMajor = CInt(l_Version.Substring(0, l_Version.IndexOf(".")))
            ' The build number is 0 when the registry value is missing.
            l_BuildNumber = RegistryUtil.ReadValue(ProductInfo.RootRegistryKey(Product.Risk, l_VersionMajor, RegistryBranch.LocalMachine), "Product Build", 0)
            Dim l_ApplicationVersion As New ProductVersion(l_Version, l_BuildNumber)

            g_Context = New RiskContext(CType(p_AddinWorkbook, Microsoft.Office.Interop.Excel.Workbook), p_AddinCallbacks, g_DebugLog, l_ApplicationVersion)
            g_Context.PerformStandardProductChecksAndStartupTasks()

            g_DebugLog.IndentSubtract()

            'Context must be available at Interop construction time.
            g_ExcelInterface = New ExcelInterface

            g_Context.ConfigureExcel4UtilityMacroSheet(g_ExcelInterface.Ribbon.RibbonWorkbook)

            g_Simulation = New Simulation
            g_Interop = New Interop

            XLApplication.SetStatusBar(g_ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.XLGeneral, "RiskApplication_Message_InitializingProductAuthorization"))


            ' Shutdown checks the licence back in whenever License is set, including after a
            ' failed start.
            g_Context.CheckOutLicense()


            'Initialize EvLib
            Galvator.DT.Core.EvLib.InitializeLibrary(g_Context)
            ' This is set only after InitializeLibrary returns. If that call throws, Shutdown
            ' skips the cross-process handshake and FreeLibrary.
            m_EvLibInitialized = True

            'Load and initialize the distribution tools DLL
            XLApplication.SetStatusBar(g_ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.XLGeneral, "RiskApplication_Message_InitializingDtools"))
            ' The XLL is chosen to match the bitness of the Excel process.
            Dim l_DlxlPath As String = g_Context.SystemDirectory & "\" & If(Environment.Is64BitProcess, "Dtools8_x64.xll", "Dtools8_x86.xll")
            Dim l_HelpOnlinePath As String = g_Context.HelpOnlinePath

            g_DebugLog.WriteText("Attempting to load Dtools XLL library at " & l_DlxlPath & ".", True)
            Dim l_HVars As Integer = Dtools.InitializeXLL(g_Context, l_DlxlPath, g_Context.Version.Major, g_Interop, l_HelpOnlinePath, g_Context.PackFeatureIsLicensed(PackFeature.Risk_Professional_177))
            ' A zero hVars means the XLL did not load. m_DtoolsInitialized then stays False,
            ' so Shutdown does not call UnInitializeXLL.
            If l_HVars = 0 Then Throw New PalDisplayableException(g_Context.ResourceString(LocalizedStringCategory.XLGeneral, "RiskApplication_Message_UnableToLoad", l_DlxlPath))
            m_DtoolsInitialized = True
            g_DebugLog.WriteText("Successfully loaded and initialized.  hVars = " & l_HVars, False)

            g_DebugLog.WriteCloseIndent()


            ' This needs the authorization handle from CheckOutLicense, so it must stay after
            ' the checkout.
            g_Context.CompleteInitialization(g_Context.License.AuthorizationHandle)

            'Launch Progress Process
            ProgressProcess_Start()


            'The @RISK optimizer feature
            g_RISKOptimizer = New RISKOptimizerNET

            ' The optimizer is loaded here only if its feature is available. Otherwise
            ' ProcessOpenedWorkbook may load it later, once a workbook carrying its hidden
            ' sheet is opened.
            If g_RISKOptimizer.FeatureAvailable Then
                g_RISKOptimizer.LoadFeature()
            End If

            'SRA initialization
            g_DebugLog.WriteText("Initializing SRA", False)
            g_SRAMain = SRAMain.Instance(g_Context, g_ExcelInterface.WindowControllers)

            ' Schedule cleanup runs only when SRA already holds entries.
            If g_SRAMain.Count() > 0 Then g_SRAMain.CleanupSchedules()

            ' Set the Vary default ranges
            WhatIfAnalysisCommands.SetVaryDefaults()


            g_DebugLog.WriteText("Restoring Excel state", False)
            g_ExcelApplication.EnableEvents = l_ExcelEnableEvents
            ' The multi-threaded setting is written only when it differs from the captured
            ' value.
            If g_ExcelApplication.MultiThreadedCalculation.Enabled <> l_ExcelMultiThreadedState Then
                g_ExcelApplication.MultiThreadedCalculation.Enabled = l_ExcelMultiThreadedState
            End If
            g_ExcelApplication.DisplayAlerts = l_ExcelDisplayAlerts
            XLApplication.ClearStatusBar(g_ExcelApplication)

            ' The rest of startup is queued under this callback name rather than run here, so
            ' the constructor returns before workbooks are processed or the ribbon is
            ' activated.
            g_Context.CallAsynchronously("RiskCallback_InitializationCompleted")




        Catch ex As Exception
            If g_DebugLog IsNot Nothing Then
                g_DebugLog.WriteFramedText("Initialization Exception - " & ex.Message, True, True, False)
            End If

            If g_ExcelApplication IsNot Nothing Then
                g_ExcelApplication.EnableEvents = l_ExcelEnableEvents
                If g_ExcelApplication.MultiThreadedCalculation.Enabled <> l_ExcelMultiThreadedState Then
                    g_ExcelApplication.MultiThreadedCalculation.Enabled = l_ExcelMultiThreadedState
                End If
                g_ExcelApplication.DisplayAlerts = l_ExcelDisplayAlerts
                XLApplication.ClearStatusBar(g_ExcelApplication)
            End If

            ' Shutdown checks each global and flag before tearing it down, so it is safe to
            ' run from any point of a failed start. Throw then rethrows the original exception
            ' with its stack trace.
            Shutdown()
            Throw

        End Try

    End Sub

    ''' <summary>
    ''' The file is looked for in the add-in workbook's folder. Any failure to open it falls
    ''' back to a new blank workbook, so a workbook is always returned unless Add itself fails.
    ''' </summary>
    Private Function CreateTemporaryStartupWorkbook(ByVal p_ExcelApplication As Excel.Application, ByVal p_Path As String) As Excel.Workbook
        Try
            g_DebugLog.WriteText("Creating Temporary Startup Workbook", False)
            Return g_ExcelApplication.Workbooks.Open(p_Path & "\RiskTempStartup.xlsx")

        Catch ex As Exception
            g_DebugLog.WriteText("Could not open RiskTempStartup.xlsx.  Creating blank workbook instead.", False)
            Return g_ExcelApplication.Workbooks.Add()
        End Try

    End Function

    Public Sub InitializationCallback()
        g_DebugLog.WriteFramedText("Initialization Callback", True, True, False)

        Dim l_ExcelDisplayAlerts = g_ExcelApplication.DisplayAlerts
        ' Alerts stay off through the full recalculation and workbook processing. The saved
        ' value is put back at the end of this callback.
        g_ExcelApplication.DisplayAlerts = False

        g_ExcelApplication.CalculateFull()
        g_DebugLog.WriteText("CalculateFull", False)

        'This initialization needs to wait until a workbook is open for ribbon inits to take place 
        'Note that if a user uses the dropdown icons in Excel 2007, the init will be completed
        'already (but the inits are harmless if done twice).
        g_ExcelInterface.InitializeColorCellsManager()

        'display the about dialog box
        If g_Context.License.LicenseType = ProductLicenseType.TimeLimited_Exhausted OrElse
            g_Context.License.LicenseType = ProductLicenseType.UseLimited_Exhausted Then
            RiskMenuCommands.DisplayAboutDialog()
        End If

        ' When a reboot is needed after a licence change, open workbooks are not processed and
        ' the application is not enabled.
        If Not g_Context.NeedRebootAfterLicenseSystemChange Then

            ProcessWorkbooksOpenAtProductLaunch()

            If m_TemporaryWorkbookCreatedAtStartup IsNot Nothing Then
                g_DebugLog.WriteText("Closing temporary startup workbook", False)
                XLWorkbook.CloseSilently(m_TemporaryWorkbookCreatedAtStartup)
                ' The COM wrapper is released and the field cleared, so Shutdown does not try
                ' to close this workbook a second time.
                Runtime.InteropServices.Marshal.FinalReleaseComObject(m_TemporaryWorkbookCreatedAtStartup)
                m_TemporaryWorkbookCreatedAtStartup = Nothing
                ' The temporary workbook is replaced by a new blank one.
                g_ExcelApplication.Workbooks.Add()
            End If

            g_Context.AppEnabledState = AppEnabledState.FullyEnabled
            ' The interface starts in function-swapped mode if any known workbook has its
            ' functions swapped out.
            g_ExcelInterface.SetUIMode(If(g_Context.KnownWorkbooks.HasFunctionSwappedOutWorkbook, InterfaceMode.FunctionsRemoved, InterfaceMode.StandardOperation), True)

            If g_Context.Preferences.ShowWelcomeScreenAtStartup Then
                RiskMenuCommands.DisplayWelcomeScreen()
            End If
            DT.XLUtil.LicenseExpirationNotification.DisplayMessageAtBootupIfAppropriate(g_Context, AddressOf RiskMenuCommands.DisplayLicenseManager)

            ' This is read again because the licence message above can open the licence
            ' manager.
            If Not g_Context.NeedRebootAfterLicenseSystemChange Then

                If g_Context.Telemetry.Permission <> PrisalinTelemetryPermission.NotYetAsked Then
                    XLApplication.SetStatusBar(g_ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.XLGeneral, "RiskApplication_Message_InitializingTelemetry"))
                End If


                g_Context.Telemetry.StartTelemetryAtProductBootup()

                g_ExcelApplication.DisplayAlerts = l_ExcelDisplayAlerts
                XLApplication.ClearStatusBar(g_ExcelApplication)

                'Get the RibbonWorkbook started loading
                g_ExcelInterface.Ribbon.ActivateAsync()

                g_AsynchronousTimerForm = New AsynchronousTimerForm
                g_AsynchronousTimerForm.Show()
                g_AsynchronousTimerForm.TimerEnabled = True
                g_DebugLog.WriteText("Started Asynchronous Timer", False)

                ' Excel is brought back to the foreground after the dialogs and the timer form
                ' have been shown.
                WindowAPI.SetForegroundWindow(XLApplication.Hwnd(g_ExcelApplication), False)

                g_ExcelInterface.StartCheckingFunctionErrorsInCell()

                g_DebugLog.WriteText("@RISK Initialization completed.", False)
            End If


        End If
        g_ExcelApplication.DisplayAlerts = l_ExcelDisplayAlerts
        XLApplication.ClearStatusBar(g_ExcelApplication)
    End Sub

    ''' <summary>
    ''' Shut down and clean up.  Good idea not to use exception-handling capability, 
    ''' because it's used besides cleanup when unexpected runtime problems occur!
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Shutdown()

        'check out any success data
        Try
            'Since this is executed at the beginning of shutodown, this will get initialized with the current shutdown 
            'event pending; this same information is in the shutdown event, that necessarily comes at the completion of 
            'this shutdown sequence.  A small breach of logic, leave it here to provide this information a chance to 
            'make it to the end of the successdata file.
            g_Context.Telemetry.RecordEvent_Dtools_CountEvents(Dtools.RiskGetCountEventsString())
        Catch ex As Exception
            'ignore errors: will crash if license revoked while shutting down @RISK Notepad file with no model open
        End Try

        ' Every global below is checked for Nothing, because Shutdown also runs from the
        ' constructor's Catch with only part of startup done.
        If g_DebugLog IsNot Nothing Then g_DebugLog.WriteFramedText("Shutdown", True, True, False)

        If g_ExcelInterface IsNot Nothing Then g_ExcelInterface.SetUIMode(InterfaceMode.Disabled, True)

        If m_TemporaryWorkbookCreatedAtStartup IsNot Nothing Then
            XLWorkbook.CloseSilently(m_TemporaryWorkbookCreatedAtStartup)
            m_TemporaryWorkbookCreatedAtStartup = Nothing
        End If

        ' The timer is stopped before teardown so that AsynchronousTimerFired does not reach
        ' the objects being released.
        If g_AsynchronousTimerForm IsNot Nothing Then g_AsynchronousTimerForm.TimerEnabled = False

        ' context is everythign goes away, don't do post-destruction activity
        ' with a null context
        If g_Context IsNot Nothing Then

            If g_Context.Preferences IsNot Nothing Then

                ' A failed language change is ignored, and the preferences are persisted
                ' either way.
                If g_Context.Preferences.LanguageOnNextBootup <> g_Context.Language Then
                    Try
                        ProductInfo.ChangeProductLanguage(g_Context.Product, g_Context.Preferences.LanguageOnNextBootup, g_Context.Version.Major, False)
                    Catch
                    End Try
                End If
                ' changing lang in manager for later restarts. sucks. change it here now.
                g_Context.Preferences.PersistChanges(False)
            End If

            g_Context.CloseAllModelessWindows()

            If g_Context.Telemetry IsNot Nothing Then g_Context.Telemetry.StopTelemetryAtProductShutdown()

        End If

        If g_RISKOptimizer IsNot Nothing Then
            If g_RISKOptimizer.FeatureIsLoaded Then g_RISKOptimizer.UnloadFeature()
            g_RISKOptimizer = Nothing
        End If

        If g_SRAMain IsNot Nothing Then
            g_SRAMain = Nothing
        End If

        ' The licence is checked in after the optimizer is unloaded and SRA is released, and
        ' before Dtools is uninitialised.
        If g_Context IsNot Nothing AndAlso g_Context.License IsNot Nothing Then
            g_Context.License.CheckInLicense()
        End If

        'Unload the dtools DLL
        If m_DtoolsInitialized Then g_returnVal = Dtools.UnInitializeXLL(Product.Risk)

        'Un-initialize EvLib
        If m_EvLibInitialized Then
            ' The end flag is raised first and the wait follows, so the other side of the
            ' channel sees the request before the add-in waits for permission to exit.
            Galvator.DT.Core.ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.PopMessagesEndAddinFlag) = True
            Galvator.DT.Core.ChannelUtil.WaitForBooleanFlag(CrossProcessChannels.PopMessagesAddinMayExitFlag, 10) 'check about each second for 10 seconds
        End If

        'Release the class mutex that tells other processes that we've loaded
        MutexUtil.MutexRelease("AtRiskMutexAddinLoaded8")


        'Set the reference to nothing
        If g_ExcelInterface IsNot Nothing Then
            ' ExcelInterface is shut down before the context it uses is disposed.
            g_ExcelInterface.Shutdown()
            g_ExcelInterface = Nothing
        End If

        If g_Context IsNot Nothing Then
            g_Context.Dispose()
            g_Context = Nothing
        End If

        'Make sure that the asynchronous timer is killed.

        If g_AsynchronousTimerForm IsNot Nothing Then
            g_AsynchronousTimerForm.Close()
            g_AsynchronousTimerForm = Nothing
        End If

        'Release the global references
        g_ExcelApplication = Nothing
        g_Interop = Nothing
        g_Simulation = Nothing
        ' Clearing g_Application lets a new RiskApplication be constructed afterwards.
        g_Application = Nothing
        g_DebugLog = Nothing

        'And collect
        GCUtil.CollectAndRunFinalizers()

        'Free any libraries that have a shutdown not wanted to be called from a DLL_PROCESS_DETACH
        'This was causing crashes in GraphLib during shutdown
        Galvator.DT.Graphing.GraphLibrary.FreeLibrary()

        ' shutdown after product shutdown has completed - may be needed by finalizers above
        Native.Library.Free()

        'Must collect to cause finalizers to run, and then again to collect the leftovers.
        GCUtil.CollectAndRunFinalizers()


        'This is done after finalizers more or less because we send a final message as the application 
        'is shutting down, and the final message created another Interop object for which we've already 
        'lost the reference, and it's not finalized yet.  That's a bug.
        If m_EvLibInitialized Then
            'No further messages: finalizers have been run.
            Galvator.DT.Core.ChannelUtil.ClearCrossProcessChannels()
            ' EvLib is freed only after its channels are cleared and the finalizers have run.
            Galvator.DT.Core.EvLib.FreeLibrary()
        End If


    End Sub

    'Properties
    '--------------------------------------------------------------------
    <ComVisible(False)>
    Public ReadOnly Property Context() As RiskContext
        Get
            Return g_Context
        End Get
    End Property

    Public ReadOnly Property Interop() As Interop
        Get
            Return g_Interop
        End Get
    End Property

    ''' <summary>
    ''' Unlike the other properties, which return Nothing after Shutdown, this one throws
    ''' PalCancelException once the context is gone.
    ''' </summary>
    <ComVisible(False)>
    Public ReadOnly Property Preferences() As Preferences
        Get
            'First check to see if we are in shut down.
            If g_Context Is Nothing Then
                'COM user shut the manager without releasing us
                Throw New PalCancelException
            Else
                Return g_Context.Preferences
            End If
        End Get
    End Property

    Public ReadOnly Property Simulation() As Simulation
        Get
            Return g_Simulation
        End Get
    End Property

    <ComVisible(False)>
    Public ReadOnly Property ExcelInterface() As ExcelInterface
        Get
            Return g_ExcelInterface
        End Get
    End Property

    <ComVisible(False)>
    Public ReadOnly Property RISKOptimizer() As RISKOptimizerNET
        Get
            Return g_RISKOptimizer
        End Get
    End Property

    'Methods
    '--------------------------------------------------------------------
    Public Sub ExecuteRibbonCommand(ByVal p_Command As String)
        ' The command source tells Command.Execute whether the call came from the ribbon, a
        ' context menu or elsewhere.
        Command.Execute(p_Command, CommandSource.Ribbon)
    End Sub

    Public Sub ExecuteContextMenuCommand(ByVal p_Command As String)
        Command.Execute(p_Command, CommandSource.ContextMenu)
    End Sub

    Public Sub ExecuteCommand(ByVal p_Command As String)
        Command.Execute(p_Command, CommandSource.Other)
    End Sub

    Public Function GetRibbonDynamicMenu(ByVal p_Command As String) As String
        Return g_ExcelInterface.Ribbon.DynamicMenuXMLDefinition(p_Command)
    End Function

    Public Sub ExampleShapeClicked(ByVal p_Worksheet As Excel.Worksheet, ByVal p_ShapeName As String)
        ExampleNavigator.HandleShapeClick(g_Context, p_Worksheet, p_ShapeName)
    End Sub


    Public Sub PrepareForAddinTermination()


    End Sub


    <ComVisible(False)>
    Public Sub WriteWorkbookInformation(ByVal p_Workbook As Excel.Workbook, Optional ByVal p_XDKStorageSettings As SimulationDataStorageSettings = Nothing)
        ' A workbook the context does not track is skipped without error.
        Dim l_KnownWorkbook As RiskWorkbook = g_Context.KnownWorkbooks.Item(p_Workbook)
        If l_KnownWorkbook IsNot Nothing Then
            FileIO.WriteWorkbookInformation(l_KnownWorkbook, p_XDKStorageSettings)
        End If
    End Sub

    'When a user-opened workbook gets opened
    Friend Sub ProcessOpenedWorkbook(ByVal p_Workbook As Excel.Workbook)
        g_DebugLog.WriteText("ProcessOpenedWorkbook " & p_Workbook.Name, True)

        ' Whatever happens, the Finally restores this interface state and closes the log
        ' indent.
        Dim l_ExcelState As InterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.XLGeneral, "RiskApplication_Message_CheckingWorkbookForRiskInformation", p_Workbook.Name))

        Try
            'Close if the book is totally untouched
            XLWorkbook.RemoveUntouchedWorkbookIfAppropriate(p_Workbook)

            'Ask the context to check to see if this workbook should go into
            'Function-swapped mode - does not attempt to turn functions back on 
            'if they are missing
            Dim l_KnownWorkbookForOpenWorkbook As RiskWorkbook = g_Context.KnownWorkbooks.Item(p_Workbook)

            FunctionSwapCommands.CheckIfSwapInRequired(l_KnownWorkbookForOpenWorkbook)

            'If we can, read the workbook information and place it in the Simulation object
            'and update the Excel menu
            If p_Workbook.Path <> "" AndAlso l_KnownWorkbookForOpenWorkbook IsNot Nothing Then

                'Check to see if we should load the RISKOptimizer
                If g_RISKOptimizer.FeatureAvailable AndAlso Not g_RISKOptimizer.FeatureIsLoaded Then
                    ' The optimizer is loaded at most once, and only when this workbook holds
                    ' its hidden sheet.
                    If g_RISKOptimizer.HiddenSheetExists(p_Workbook) Then
                        g_RISKOptimizer.LoadFeature()
                    End If
                End If

                ' This is reached only for workbooks that have a saved path and are tracked by
                ' the context; new unsaved books load no information.
                FileIO.LoadInformationInteractively(l_KnownWorkbookForOpenWorkbook)
                g_ExcelInterface.ColorCellsManager.HandleWorkbookOpen()

                g_DebugLog.WriteText("Checking for NavigableExampleFile", False)
                If ExampleNavigator.IsNavigableExampleFile(g_Context, p_Workbook) Then
                    ExampleNavigator.HandleExampleFileOpen(g_Context, p_Workbook)
                End If

                g_ExcelInterface.Ribbon.ActivateAsync()

                l_KnownWorkbookForOpenWorkbook.DisplayWarningIfModelContainsAtRiskForProjectInformation()

                Try
                    'Must do, feature of Excel that formulas always get calculated after workbook open, but
                    'where we defer calc, we defeat this.  See comment attached to DeferCalculation.
                    '
                    'Formulas don't get calculated if process is CPU-tuned any other way.  See branch 14390 
                    'comments and check-in comments.
                    '
                    'Too many calculations can cause crashes.  We sometimes see crashes in the repaired file if 
                    'the hotmarks that can be expressed as formulas exist.
                    g_DebugLog.WriteText("Calculating Excel", False)
                    g_ExcelApplication.Calculate()
                    g_DebugLog.WriteText("Excel Recalc Completed", False)
                    ' The number of extra recalculations comes from the registry and defaults
                    ' to 0, in which case the loop does not run.
                    For ExtraRecalcIndex As Integer = 1 To RegistryUtil.ReadValue(g_Context.RootRegistryKey(), "ExtraCalcsForWorkbookOpenEvent", 0)
                        g_DebugLog.WriteText("Extra Recalc #" & ExtraRecalcIndex, False)
                        g_ExcelApplication.Calculate()
                    Next ExtraRecalcIndex
                Catch ex As Exception
                    ' A calculation failure is only logged, so the remaining open-workbook
                    ' steps still run.
                    g_Context.DebugLog.WriteText("Calculation Exception (Suppressed) = " & ex.Message, False)
                    'Don't let a calculation error prevent the rest of the code in this subroutine to execute
                End Try

            End If

            ' only calling update on known workbooks, because need to put menu icons up for the workbook itself.
            ' cleanup tasks are NOT called. 
            g_ExcelInterface.Update(False, True)

        Finally
            g_DebugLog.WriteText("Restoring Excel Interface State", False)
            l_ExcelState.Restore(g_ExcelApplication)

            g_DebugLog.WriteCloseIndent()
        End Try

    End Sub

    'Although we always attempt to load workbook information, we make an attempt
    'not to repeatedly add refers in this case

    'Handle workbooks that are already open as the add-in gets loaded
    Private Sub ProcessWorkbooksOpenAtProductLaunch()
        ' This starts as Nothing so that the Finally restores the state only if it was
        ' actually set.
        Dim l_ExcelInterfaceState As InterfaceState = Nothing

        Try

            ' With no known workbooks the method returns before the interface state is
            ' changed.
            If g_Context.KnownWorkbooks.Count = 0 Then Exit Sub

            g_DebugLog.WriteText("Processing Open Workbooks", True)

            l_ExcelInterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.XLGeneral, "RiskApplication_Message_ProcessingOpenWorkbooks"))

            g_DebugLog.WriteText("Swap in workbooks", False)

            For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                ' Only the first workbook whose functions the user swapped out is checked; the
                ' loop stops there.
                If l_KnownWorkbook.FunctionSwapState = FunctionSwapState.SwapOut Then
                    FunctionSwapCommands.CheckIfSwapInRequired(l_KnownWorkbook)
                    Exit For
                End If
            Next l_KnownWorkbook

            g_DebugLog.WriteText("Read simulation settings", False)
            For Each l_RiskWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                ' Simulation settings come from the first workbook that holds them; later
                ' workbooks are not read.
                If SimulationSettings.WorkbookContainsSettings(g_Context, l_RiskWorkbook.Workbook) > 0 Then
                    g_Simulation.Settings = New SimulationSettings(g_Context, l_RiskWorkbook.Workbook)
                    Exit For
                End If
            Next l_RiskWorkbook

            g_DebugLog.WriteText("Read what-if analysis settings", False)
            For Each l_RiskWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                ' The same first-match rule applies to what-if settings.
                If WhatIfAnalysisSettings.WorkbookContainsSettings(l_RiskWorkbook.Workbook) Then
                    g_Simulation.WhatIfAnalysisSettings = New WhatIfAnalysisSettings(g_Context, l_RiskWorkbook.Workbook)
                    Exit For
                End If
            Next l_RiskWorkbook


            g_DebugLog.WriteText("Load fit definitions", False)
            For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                ' Each workbook step is in its own Try, so one bad workbook does not stop the
                ' others from loading.
                Try
                    l_KnownWorkbook.ScanForFitDefinitions()
                Catch ex As Exception
                    g_DebugLog.WriteText("Error: " & l_KnownWorkbook.Workbook.Name & " - " & ex.Message, False)
                End Try
            Next l_KnownWorkbook


            g_DebugLog.WriteText("Load Serialization Records", False)
            For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                Try
                    l_KnownWorkbook.ReadSerializationRecordsFromWorkbook()
                Catch ex As Exception
                    g_DebugLog.WriteText("Error: " & l_KnownWorkbook.Workbook.Name & " - " & ex.Message, False)
                End Try
            Next l_KnownWorkbook


            g_DebugLog.WriteText("Load simulation results", False)
            For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                Try
                    ' Only the first workbook that yields results sets them. A failure is
                    ' shown to the user as well as logged.
                    Dim l_SimulationResults As SimulationResults = FileIO.LoadSimulationDataIfAppropriate(l_KnownWorkbook)
                    If l_SimulationResults IsNot Nothing Then
                        g_Simulation.SetResults(l_SimulationResults)
                        Exit For
                    End If
                Catch ex As Exception
                    CType(g_Context, CoreUI.WinFormsProductContext).DisplayAppException(ex, g_Context.ResourceString(LocalizedStringCategory.XLGeneral, "Manager_Message_ErrorOpeningWorkbook", g_Context.ProductName, l_KnownWorkbook.Workbook.Name))
                    g_DebugLog.WriteText("Error: " & l_KnownWorkbook.Workbook.Name & " - " & ex.Message, False)
                End Try
            Next l_KnownWorkbook

            g_DebugLog.WriteText("Load SRA Schedule Serialization", False)
            For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                Try
                    ' The step is skipped when SRA was not created.
                    g_SRAMain?.LoadSRAModel(l_KnownWorkbook.Workbook)
                Catch ex As Exception
                    g_DebugLog.WriteText("Error: " & l_KnownWorkbook.Workbook.Name & " - " & ex.Message, False)
                End Try
            Next l_KnownWorkbook

            For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks

                l_KnownWorkbook.DisplayWarningIfModelContainsAtRiskForProjectInformation()

            Next

            g_DebugLog.WriteText("Rewrite formulas on Predict! workbooks.", False)
            For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                Try
                    PredictIntegrationCommands.RewriteFormulas(l_KnownWorkbook.Workbook)
                Catch ex As Exception
                    g_DebugLog.WriteText("Error: " & l_KnownWorkbook.Workbook.Name & " - " & ex.Message, False)
                End Try
            Next l_KnownWorkbook

        Finally
            If l_ExcelInterfaceState IsNot Nothing Then
                l_ExcelInterfaceState.Restore(g_ExcelApplication)
                l_ExcelInterfaceState = Nothing
            End If
            g_DebugLog.WriteCloseIndent()
        End Try

    End Sub

    Public Sub ProcessWorkbooksOpenAtProductShutdown()
        'Get rid of the EI's cell manager, no longer needed
        If g_ExcelInterface IsNot Nothing AndAlso
            g_ExcelInterface.ColorCellsManager IsNot Nothing Then
            g_ExcelInterface.ColorCellsManager.HandleProductShutdown()
        End If

        If g_Context.KnownWorkbooks.Count = 0 Then Exit Sub

        For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
            ' Only unsaved workbooks get their information written, and write failures are
            ' ignored.
            If Not l_KnownWorkbook.Workbook.Saved Then
                Try
                    FileIO.WriteWorkbookInformation(l_KnownWorkbook, Nothing)
                Catch
                End Try
            End If
        Next l_KnownWorkbook

    End Sub

    Friend Sub UpdateKnownWorkbooks(Optional ByVal p_SuppressCleanup As Boolean = False, Optional ByVal p_OnlyRemoveWBs As Boolean = False)
        Try
            Dim l_closedWBs As Generic.List(Of RiskWorkbook) = Nothing

            ' Update returns True only when the set of known workbooks changed, and fills
            ' l_closedWBs with the workbooks that closed.
            If g_Context.KnownWorkbooks.Update(p_OnlyRemoveWBs, l_closedWBs) Then
                'skip things if we don't have to
                If Not p_SuppressCleanup Then

                    'Clear simulation settings if we don't have any more risk models open any more

                    Dim l_ResultsUserDidntWant As Boolean = False
                    For Each l_KnownWorkbook As RiskWorkbook In l_closedWBs
                        ' Any closed workbook with a non-negative native index triggers the
                        ' results check below.
                        If l_KnownWorkbook.SimModelWorkbookNativeIndex >= 0 Then
                            l_ResultsUserDidntWant = True

                        End If
                    Next
                    If l_ResultsUserDidntWant Then

                        Dim l_OtherResults As Boolean = False

                        For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                            If l_KnownWorkbook.HasSimulationResults Then
                                l_OtherResults = True
                                Exit For
                            End If

                        Next

                        ' Results are cleared only when no workbook that is still open holds
                        ' results.
                        If Not l_OtherResults Then g_Simulation.ClearResults(False, True)

                    End If
                    ' When no workbook is active, settings are reset to defaults.
                    If Not XLApplication.HasActiveWorkbook(g_ExcelApplication) Then
                        g_Simulation.Settings = New SimulationSettings(g_Context, Nothing)
                        g_Simulation.WhatIfAnalysisSettings = New WhatIfAnalysisSettings(g_Context)
                    End If

                    'If we have any windows open, close them down
                    'The window is responsible for cancelling the close if they
                    'want to maintain their state
                    For WindowIndex As Integer = g_ExcelInterface.WindowControllers.Count - 1 To 0 Step -1
                        Dim l_Controller As AddinModelessWindowController = g_ExcelInterface.WindowControllers(WindowIndex)
                        If Not l_Controller.SurvivalCheck Then
                            l_Controller.CloseWindow()
                        End If
                    Next

                    g_Context.KnownWorkbooks.RemoveDeadFitDefinitions()

                    g_Context.NativeContext.WorkbookClosed()

                End If

                ' The event is raised whenever the set changed, even when cleanup is
                ' suppressed.
                RaiseEvent UpdatingKnownWorkbooks()

            End If

        Catch ex As Exception
            'Ignore for right now
        End Try
    End Sub

    Friend Sub ClearData(ByVal p_ItemsToClear As ClearDataItem)
        Dim l_ExcelInterfaceState As InterfaceState = Nothing

        ' An empty flag set does nothing, not even an interface update.
        If p_ItemsToClear <> 0 Then
            Try
                l_ExcelInterfaceState = XLApplication.SetInterfaceState(g_ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.XLGeneral, "RiskApplication_Message_ClearingRiskData"), True, True, True, True, True)

                ' previous settings need to be explicitly cleared as well. 
                If p_ItemsToClear.HasFlag(ClearDataItem.FitDefinitions) Then
                    For Each l_KnownWorkbook As RiskWorkbook In g_Context.KnownWorkbooks
                        l_KnownWorkbook.ClearFitDefinitions(True)
                    Next
                End If

                If p_ItemsToClear.HasFlag(ClearDataItem.Settings) Then
                    g_Simulation.Settings = New SimulationSettings(g_Context, Nothing)
                    g_Simulation.WhatIfAnalysisSettings = New WhatIfAnalysisSettings(g_Context)

                    ' Optimizer settings are deleted only in the active workbook, while
                    ' simulation and what-if settings are cleared in every unprotected
                    ' workbook.
                    g_RISKOptimizer.DeleteRISKOptimizerSettingsInActiveWorkbook()

                    For Each l_Workbook As Excel.Workbook In g_ExcelApplication.Workbooks
                        ' Workbooks with a protected structure are skipped, since their sheets
                        ' cannot be changed.
                        If Not l_Workbook.ProtectStructure Then
                            SimulationSettings.ClearSettingsFromWorkbook(l_Workbook)
                            WhatIfAnalysisSettings.ClearSettingsFromWorkbook(l_Workbook)

                            AdvancedToolsCommands.ClearWorkbookInformation(l_Workbook)
                        End If
                    Next

                End If

                If p_ItemsToClear.HasFlag(ClearDataItem.SimulationResults) Then
                    g_Simulation.ClearResults(False, True)
                    'Clear the browse records
                    g_Context.KnownWorkbooks.ClearBrowseRecords()
                End If

                ' The temporary utility sheet is deleted whatever flags were passed.
                For Each l_Workbook As Excel.Workbook In g_ExcelApplication.Workbooks
                    If Not l_Workbook.ProtectStructure AndAlso XLWorksheet.Exists(l_Workbook, "_PalUtilTempWorksheet") Then
                        XLWorksheet.DeleteSilently(XLWorksheet.FromName(l_Workbook, "_PalUtilTempWorksheet"))
                    End If
                Next

            Finally
                g_ExcelInterface.Update(True, True)
                If l_ExcelInterfaceState IsNot Nothing Then
                    l_ExcelInterfaceState.Restore(g_ExcelApplication)
                    l_ExcelInterfaceState = Nothing
                End If
            End Try
        End If

    End Sub


    ''' <summary>
    ''' Called by the asynchronous timer to clean things up.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub AsynchronousTimerFired()
        Try
            'Determine if we have lost our way at the shutdown of the product
            UpdateKnownWorkbooks(False, True)
            g_ExcelInterface.AsynchronousTimerUpdate()
        Catch ex As Exception
            'Ignore for right now
        End Try
    End Sub

    Private Sub ProgressProcess_Start()
        Dim l_Proc As New System.Diagnostics.ProcessStartInfo()
        ' For example, major version 8 gives "Galvator.Risk.ProgressProcess8.exe".
        l_Proc.FileName = g_Context.SystemDirectory & "\Galvator.Risk.ProgressProcess" & g_Context.Version.Major & ".exe"
        ' Str puts a leading space before non-negative numbers, e.g. Str(5) gives " 5".
        l_Proc.Arguments = Str(g_Context.HVars)
        l_Proc.WindowStyle = ProcessWindowStyle.Normal
        ' This runs inside the constructor's Try, so a failure to start the process aborts
        ' startup and runs Shutdown.
        System.Diagnostics.Process.Start(l_Proc)
    End Sub


End Class
