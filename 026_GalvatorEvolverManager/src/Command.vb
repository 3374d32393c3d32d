' Turns command strings that come from the ribbon, context menus or a deferred callback into calls
' on the add-in's menu, debugging, resource and optimization handlers inside Excel. Execute is the
' single entry point. It turns off Excel alerts, checks the workbook environment and releases
' objects of closed workbooks. It then resolves the raw string into a command name, a parameter
' and a UI classification, records usage, and hands off to Dispatch. ScheduleAsynCommand stores a
' command and parameter in two shared fields and asks the host to call back later with a fixed
' callback name, which Execute recognizes and swaps for the stored values. Exceptions are shown to
' the user by Execute rather than propagated, and the alert setting and workbook cleanup are
' restored in every case.
Imports System.Diagnostics.CodeAnalysis
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil

Friend Class Command

    ''' <summary>
    ''' Holds the command waiting for the deferred callback; there is only one slot, so scheduling
    ''' twice before the callback runs keeps only the second command.
    ''' </summary>
    Private Shared s_AsyncCommand As String = Nothing
    ''' <summary>
    ''' Parameter paired with s_AsyncCommand; it is set and cleared together with it, and stays
    ''' Nothing when the caller omits the optional argument.
    ''' </summary>
    Private Shared s_AsyncParameter As String = Nothing

    ''' <summary>
    ''' The name and parameter are stored before the host is asked to invoke the callback, so they
    ''' are already in place whenever that callback reaches Execute and is replaced by them.
    ''' </summary>
    Public Shared Sub ScheduleAsynCommand(p_Command As String, Optional p_Parameter As String = Nothing)
        s_AsyncCommand = p_Command
        s_AsyncParameter = p_Parameter

        g_Context.CallAsynchronously("RiskEvent_AsyncCommandCallback")
    End Sub

    ''' <summary>
    ''' Runs one command from start to finish and never lets an exception escape, because failures
    ''' are shown through DisplayAppException. The environment checks and workbook cleanup come
    ''' before resolving and dispatching, so a refused command never reaches a handler.
    ''' </summary>
    <SuppressMessage("Microsoft.Performance", "CA1501:AvoidExcessiveInheritance")> _
    Public Shared Sub Execute(p_Command As String, p_CommandSource As CommandSource)
        ' Captures Excel's alert setting so the Finally block can put it back; alerts stay off
        ' while the command runs so Excel prompts do not interrupt it.
        Dim displayAlerts As Boolean
        Try
            ' Resetting the indent makes each command's log entries start at the left margin,
            ' under a framed header that names the raw command string.
            g_DebugLog.IndentLevel = 0
            g_DebugLog.WriteFramedText(p_Command, True, True, False)

            displayAlerts = g_ExcelApplication.DisplayAlerts
            g_ExcelApplication.DisplayAlerts = False

            XLApplication.CloseDesignMode(g_ExcelApplication)

            If g_ExcelApplication.ReferenceStyle <> Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1 Then
                ' Commands run only in A1 reference style; in R1C1 mode the command is refused
                ' with a localized message before any workbook cleanup or dispatch happens.
                Throw New InvalidOperationException(GetMessageString("A1NotationRequired"))
            End If

            ' Workbook closing events are not reliable, and for workbooks that are not explicitly referenced
            ' the Risk objects are considered out of scope (and therefore subject to the whims of finalization (e.g., .Net)
            '. So to guard against this, update the know workbooks to
            ' check for closed workbooks before executing each command.
            g_Application.UpdateKnownWorkbooks(False, False)

            ' Run finalizers to handle cleanup of closed workbooks that may have objects still alive in .Net that need to be
            ' released
            GCUtil.CollectAndRunFinalizers()

            ' These start empty, so a command string without a dot leaves the parameter as an
            ' empty string, while a deferred command may still bring Nothing from
            ' s_AsyncParameter.
            Dim commandName = ""
            Dim parameter = ""
            Dim classification As CommandUIClassification

            ' The callback name is not a real command: it is swapped for the stored command and
            ' parameter, and both fields are cleared so a stale value is not reused by a later
            ' callback.
            If (p_Command = "RiskEvent_AsyncCommandCallback") Then
                commandName = s_AsyncCommand
                parameter = s_AsyncParameter
                classification = CommandUIClassification.Job ' These are Jobs, executed asynchronously and we don't want to display UI restrictively disabled.

                s_AsyncCommand = Nothing
                s_AsyncParameter = Nothing
            Else
                ParseCommandString(p_Command, p_CommandSource, commandName, parameter, classification)
            End If

            ' We need to do a mix of checks on whether or not the UI is in a state to actually execute a command.
            ' They can't execute directly from the ribbon, but they can execute most commands from the result.

            ' To ensure consistency, the UI should have already cared of most logic to control whether or not the corresponding command
            ' is enabled with code in the UI state classes.  However those state classes are designed more to be optimized for fast
            ' repeated enable/disable checks in the UI.   This is our last line of defense and more exhausive.
            ' Pretty much anything that isn't restrictively disabled by the UI should be able to execute here.

            ' Checks for Evolver
            If (classification <> CommandUIClassification.Job) AndAlso CommandRequiresActiveWorksheet(commandName) AndAlso Not XLApplication.HasActiveWorksheet(g_ExcelApplication) Then
                ' Job-classified commands, which include every deferred command, skip this check;
                ' other commands that CommandRequiresActiveWorksheet does not exempt are refused
                ' when Excel has no active worksheet.
                Throw New PalDisplayableException(GetMessageString("ActionRequiresActiveWorksheet"))
            End If

            ' Usage is counted under the name with its prefix replaced, e.g.
            ' ApplicationCommand_ShowAboutDialog is counted as OptCommand_ShowAboutDialog; the
            ' null-conditional call skips counting when there is no telemetry object.
            Dim optimizationCommand As String = ReplaceBeforeDelimiter(commandName, "_", "OptCommand")
            g_Context.Telemetry?.LegacyTelemetry_IncrementUsageCount(optimizationCommand, 1)

            Dispatch(commandName, parameter)

        Catch ex As Exception
            ' PalDisplayableException is shown without the generic error message key. Every other
            ' exception, including an unrecognized command from Dispatch or a non-numeric
            ' parameter, is shown with that key.
            Dim resourceKey = If(TypeOf ex Is PalDisplayableException, Nothing, GetMessageString("EvolverErrorOcurred"))
            g_Context.DisplayAppException(ex, resourceKey, False)

        Finally
            ' Update the workbook and run the finalizers in case any commands have created garbage.
            g_Application.UpdateKnownWorkbooks(False, False)
            GCUtil.CollectAndRunFinalizers()
            ' Restoring the saved alert setting in Finally means it comes back even when a check
            ' or the command itself threw.
            g_ExcelApplication.DisplayAlerts = displayAlerts

        End Try
    End Sub
    ' Replaces everything before the first instance of the substring delimiter
    ' with the input replacement value
    Private Shared Function ReplaceBeforeDelimiter(ByVal input As String, ByVal delimiter As String, ByVal replacement As String) As String
        ' Only the first delimiter counts and the delimiter is kept: "A_B_C" with "_" and "X"
        ' gives "X_B_C". A delimiter at index 0 puts the replacement in front of the whole input.
        Dim delimiherIndex As Integer = input.IndexOf(delimiter)

        If delimiherIndex <> -1 Then
            Return replacement & input.Substring(delimiherIndex)
        Else
            ' Return the input string unchanged if the substring is not found
            Return input
        End If
    End Function

    ''' <summary>
    ''' Splits a raw command into name, parameter and classification through its ByRef arguments.
    ''' The classification depends only on the source: ribbon controls ending in .QL or .SB, or
    ''' starting with RiskComboBox_, are nonterminating, and other ribbon controls are terminating.
    ''' Context menu entries get their own class, and anything else is a Job. p_Parameter is
    ''' assigned only when data is packed into the name, so otherwise it keeps the caller's value.
    ''' </summary>
    Private Shared Sub ParseCommandString(p_Command As String, p_CommandSource As CommandSource, ByRef p_CommandName As String, ByRef p_Parameter As String, ByRef p_CommandClassification As CommandUIClassification)
        Select Case p_CommandSource
            Case CommandSource.Ribbon
                If p_Command.EndsWith(".QL") OrElse p_Command.EndsWith(".SB") OrElse p_Command.StartsWith("RiskComboBox_") Then
                    ' Command Name is *not* a terminating action, need to wait since they also trigger showing the content controls / menu UI
                    p_CommandClassification = CommandUIClassification.NonterminatingCommand
                Else
                    p_CommandClassification = CommandUIClassification.TerminatingCommand
                End If
            Case CommandSource.ContextMenu
                p_CommandClassification = CommandUIClassification.ContextMenuCommand
            Case Else
                p_CommandClassification = CommandUIClassification.Job
        End Select

        p_CommandName = p_Command
        ' Suffixes are stripped only after classification, so "X.QL" from the ribbon is first
        ' classified as nonterminating and then dispatched as "X".
        p_CommandName = StringUtil.RemoveTrailingString(p_CommandName, ".QL")
        p_CommandName = StringUtil.RemoveTrailingString(p_CommandName, ".SB")

        ' Some commands (such as PredefinedFunction) pack "data" into the otherwise static command.  Parse commands that start with that, removing
        ' that data from the Command Name and putting it into the Parameter for Dispatch()
        If p_CommandName.StartsWith("RiskCommand_InsertFunction_Risk") OrElse p_CommandName.StartsWith("RiskCommand_InsertFunction_Predefined") Then
            ' The whole tail after the prefix becomes the parameter, e.g.
            ' RiskCommand_InsertFunction_PredefinedA.B gives parameter PredefinedA.B; returning
            ' here keeps any dots in it from being split off below.
            p_Parameter = StringUtil.RemoveLeadingString(p_CommandName, "RiskCommand_InsertFunction_")
            p_CommandName = "RiskCommand_InsertFunction"
            Return
        End If

        If p_CommandName.Contains(".") Then
            ' Splitting into at most two parts cuts at the first dot only, so
            ' ApplicationCommand_LoadAddin.3 yields name ApplicationCommand_LoadAddin and
            ' parameter 3, and A.b.c yields A and b.c.
            Dim words As String() = p_CommandName.Split(New Char() {"."c}, 2)
            p_CommandName = words(0)
            p_Parameter = words(1)
        End If
    End Sub

    ''' <summary>
    ''' Maps a resolved command name to its handler by matching the whole string. Commands that open
    ''' a dialog, document or web page are followed by RepairRibbon, which requests a ribbon
    ''' refresh. A name with no matching case throws, and Execute turns that into an error display.
    ''' </summary>
    Private Shared Sub Dispatch(p_CommandName As String, p_Parameter As String)

        Select Case p_CommandName
            Case "ApplicationCommand_ShowAboutDialog"
                EvolverMenuCommands.DisplayAboutDialog()
                RepairRibbon()
            Case "ApplicationCommand_ShowWelcomeScreen"
                EvolverMenuCommands.DisplayWelcomeScreen()
                RepairRibbon()
            Case "ApplicationCommand_FeatureRequest"
                g_Context.OpenWebLocation(GalvatorHTTP.FeatureRequest, False)
                RepairRibbon()
            Case "ApplicationCommand_LicenseManager"
                EvolverMenuCommands.DisplayLicenseManager()
                RepairRibbon()
            Case "ApplicationCommand_CheckForSoftwareUpdates"
                EvolverMenuCommands.CheckForUpdates(False)
                RepairRibbon()
            Case "ApplicationCommand_UsageReporting"
                EvolverMenuCommands.DisplayTelemetryPermissionDialog()
            Case "ApplicationCommand_LoadAddin"
                ' The parameter must be an integer string: CInt on an empty or non-numeric
                ' parameter throws, and Execute reports that as an error. The number is then cast
                ' to the Product enum.
                EvolverMenuCommands.LoadDTSAddin(CType(CInt(p_Parameter), Product))
            Case "ApplicationCommand_UnloadAddIn"
                EvolverMenuCommands.UnloadAddin(True)
            Case "NotificationCommand"
                ' Same integer rule as LoadAddin: the parameter is converted with CInt and passed
                ' to Notifications.Invoke.
                g_ExcelInterface.Notifications.Invoke(CInt(p_Parameter))
            Case "ApplicationCommand_ToggleDevelopmentMode"
                DebuggingCommands.ToggleDevelopmentMode()
            Case "ApplicationCommand_ToggleDeveloperUpdates"
                DebuggingCommands.ToggleDeveloperUpdates()
            Case "ApplicationCommand_ToggleUseTestHelp"
                DebuggingCommands.ToggleUseTestHelp()
            Case "ApplicationCommand_ToggleUseTestNews"
                DebuggingCommands.ToggleUseTestNews()
            Case "ApplicationCommand_ToggleUseTelemetrySandbox"
                DebuggingCommands.ToggleUseTelemetrySandbox()
            Case "ApplicationCommand_ToggleLocalizationDebugging"
                DebuggingCommands.ToggleLocalizationDebugging()
            Case "ApplicationCommand_ToggleLicenseManagerDisplay"
                DebuggingCommands.ToggleLicenseManagerDisplay()
            Case "ApplicationCommand_OpenRegEdit"
                DebuggingCommands.OpenRegistry(p_Parameter)
            Case "ApplicationCommand_SVGPreviewer"
                DebuggingCommands.ShowSVGPreviewer()
            Case "ApplicationCommand_ShowTelemetryDebugLog"
                DebuggingCommands.ShowTelemetryDebugLog()
            Case "ApplicationCommand_StandardizeExampleFileFormatting"
                ' This name is neither exempted by CommandRequiresActiveWorksheet nor prefixed
                ' with DTSCommand_, so unless it arrives as a Job, Execute has already confirmed
                ' an active worksheet before it runs.
                ExampleNavigator.StandardizeExampleFileFormatting(g_Context, g_ExcelApplication.ActiveSheet)
            Case "EvolverCommand_GenericTest"
                DebuggingCommands.GenericTest()
            Case "EvolverCommand_OpenUnitTester"
                DebuggingCommands.OpentTestingWorkbook()
            Case "EvolverCommand_WorkbookTester"
                DebuggingCommands.OpentWorkbookTester()
            Case "EvolverCommand_Model"
                EvolverCommands.DisplayModelDefinition()
            Case "EvolverCommand_Settings"
                EvolverCommands.DisplayOptimizationSettings()
            Case "EvolverCommand_Start"
                ' Both optimization commands share one runner method; the Boolean is False for a
                ' normal start and True for the constraint solver case below.
                g_Application.OptimizationRunner.ExecuteOptimizationCommandAndGenerateReports(False)
            Case "EvolverCommand_OptimizationSummary"
                EvolverCommands.CreateReport(OptimizationReport.Summary)
            Case "EvolverCommand_LogAll"
                EvolverCommands.CreateReport(OptimizationReport.LogAllTrials)
            Case "EvolverCommand_LogBest"
                EvolverCommands.CreateReport(OptimizationReport.LogProgressSteps)
            Case "EvolverCommand_EfficientFrontierSolutions"
                EvolverCommands.DisplayEFSolutions()
            Case "EvolverCommand_ConstraintSolver"
                g_Application.OptimizationRunner.ExecuteOptimizationCommandAndGenerateReports(True)
            Case "EvolverCommand_ResetWorkbook"
                g_Application.ResetWorkbook()
            Case "EvolverCommand_GeneralPreferences"
                EvolverCommands.DisplayGeneralPreferences()
            Case "EvolverCommand_ResetPreferences"
                EvolverCommands.ResetPreferences()
            Case "EvolverCommand_OpenExampleFile"
                ExamplesMenu.OpenExampleFromCommand(p_Parameter)
            Case "EvolverCommand_OnlineModelLibrary"
                ExamplesMenu.OpenOnlineModelLibrary()
            Case "ResourcesCommand_ShowHelp"
                ResourcesMenuCommands.DisplayHelp()
                RepairRibbon()
            Case "ResourcesCommand_ShowGettingStartedGuide"
                ResourcesMenuCommands.DisplayGettingStartedGuide()
                RepairRibbon()
            Case "ResourcesCommand_InstallationGuide"
                ResourcesMenuCommands.DisplayInstallationGuide()
                RepairRibbon()
            Case "ResourcesCommand_ShowAutomationGuide"
                ResourcesMenuCommands.DisplayXDKAutomationGuide()
                RepairRibbon()
            Case "ResourcesCommand_ShowDeveloperKitHelp"
                ResourcesMenuCommands.DisplayXDKHelpFile(False)
                RepairRibbon()
            Case "ResourcesCommand_OpenXDKExampleFile"
                ResourcesMenuCommands.OpenXDKExampleFromCommand(p_Parameter)
            Case "ResourcesCommand_ShowEULA"
                ResourcesMenuCommands.DisplayEULA()
                RepairRibbon()
            Case "ResourcesCommand_ShowReadme"
                ResourcesMenuCommands.DisplayReadme()
                RepairRibbon()
            Case "ResourcesCommand_HomePage"
                g_Context.OpenWebLocation(GalvatorHTTP.Evolver, False)
                RepairRibbon()
            Case "ResourcesCommand_CustomerCaseStudies"
                g_Context.OpenWebLocation(GalvatorHTTP.CustomerCaseStudies, False)
                RepairRibbon()
            Case "ResourcesCommand_TrainingAndEvents"
                g_Context.OpenWebLocation(GalvatorHTTP.Webinars, False)
                RepairRibbon()
            Case "ResourcesCommand_OnDemandWebinars"
                g_Context.OpenWebLocation(GalvatorHTTP.Webinars, False)
                RepairRibbon()
            Case "ResourcesCommand_VideoLibrary"
                g_Context.OpenWebLocation(GalvatorHTTP.Videos, False)
                RepairRibbon()
            Case "ResourcesCommand_KnowledgeBase"
                g_Context.OpenWebLocation(GalvatorHTTP.SupportKnowledgebase, False)
                RepairRibbon()
            Case "ResourcesCommand_ContactSupport"
                g_Context.ContactSupport()
                RepairRibbon()
            Case "ResourcesCommand_Diagnostics"
                ResourcesMenuCommands.LaunchDiagnostics()
                RepairRibbon()
            Case "CydavioCommand_News"
                WebUtil.OpenWebLocation(g_ExcelInterface.Ribbon.NewsButton.CustomText)
                RepairRibbon()
            Case Else
                ' Raised for any name not listed above; Execute catches it and shows it with the
                ' generic error message.
                Throw New Exception("Unrecognized Command : " & p_CommandName)

        End Select
    End Sub

    ''' <summary>
    ''' Decides whether Execute must insist on an active worksheet. Names starting with DTSCommand_
    ''' and the listed names return False; every other name, including one that Dispatch does not
    ''' recognize, returns True. Execute consults this only for commands that are not Jobs.
    ''' </summary>
    Private Shared Function CommandRequiresActiveWorksheet(p_Command As String) As Boolean
        If p_Command.StartsWith("DTSCommand_") Then ' XDK command
            Return False
        End If

        Select Case p_Command
            Case "EvolverCommand_ShowAboutDialog",
                 "EvolverCommand_DisplayPreReleaseNotes",
                 "EvolverCommand_SendPrereleaseFeedback",
                 "EvolverCommand_Notification",
                 "EvolverCommand_ShowWelcomeScreen",
                 "EvolverCommand_LicenseManager",
                 "EvolverCommand_CheckForSoftwareUpdates",
                 "EvolverCommand_UnloadAddIn",
                 "EvolverCommand_GeneralPreferences",
                 "EvolverCommand_GraphPreferences",
                 "EvolverCommand_ColorCellsToggle",
                 "EvolverCommand_OpenExampleFile",
                 "EvolverCommand_ShowAtRiskHelp",
                 "EvolverCommand_ShowGettingStartedGuide",
                 "EvolverCommand_ShowTransitionGuide",
                 "EvolverCommand_InstallationGuide",
                 "EvolverCommand_ShowAutomationGuide",
                 "EvolverCommand_ShowDeveloperKitHelp",
                 "ResourcesCommand_OpenXDKExampleFile",
                 "EvolverCommand_ShowEULA",
                 "EvolverCommand_ShowReadme",
                 "EvolverCommand_WhatsNew",
                 "EvolverCommand_VideoLibrary",
                 "EvolverCommand_OnDemandWebinars",
                 "EvolverCommand_KnowledgeBase",
                 "EvolverCommand_ContactSupport",
                 "EvolverCommand_Diagnostics"
                Return False
            Case Else
                Return True
        End Select
    End Function

    Private Shared Sub RepairRibbon()
        ' The refresh is requested asynchronously, so the ribbon may redraw after Execute has
        ' already returned.
        g_ExcelInterface.Ribbon.RefreshAsync()
    End Sub

    Private Shared Function GetMessageString(p_PartialResourceKey As String, Optional p_SubstitutionArg0 As String = Nothing, Optional p_SubstitutionArg1 As String = Nothing, Optional p_SubstitutionArg2 As String = Nothing, Optional p_SubstitutionArg3 As String = Nothing) As String
        ' Resource keys are built by prefixing: "A1NotationRequired" is looked up as
        ' Command_Message_A1NotationRequired in the user message category, with up to four
        ' substitution values passed through unchanged.
        Return g_Context.ResourceString(LocalizedStringCategory.UserMessage, "Command_Message_" & p_PartialResourceKey, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
    End Function

End Class
