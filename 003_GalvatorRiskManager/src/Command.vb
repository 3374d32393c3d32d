' Routes command strings raised by the ribbon, context menus and asynchronous callbacks to the
' feature code that runs inside Excel. Execute is the single entry point. It prepares Excel by
' turning alerts off, closing design mode and requiring A1 reference style. It then has
' ParseCommandString split the raw string into a command name, a parameter and a UI
' classification, checks for an active worksheet when CommandRequiresActiveWorksheet asks for one,
' records telemetry and hands off to Dispatch. ScheduleAsynCommand and Execute share two static
' fields that carry one deferred command from the scheduling call to its callback. Any exception
' inside Execute is caught and shown through g_Context, and the Finally block puts the alert
' setting back.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

''' <summary>
''' All members are Shared. The only state the class owns is the pending asynchronous command pair.
''' Everything else comes from g_-prefixed values that are not declared in this class.
''' </summary>
Friend Class Command

    ' The only asynchronous commands are ribbon commands, all of which act upon the active cell.
    ' We need some place to store the details of an asynchronous command until we get the callback.
    ' A simple static member of the commands class is sufficient for that purpose.
    Private Shared s_AsyncCommand As String = Nothing
    ''' <summary>
    ''' Holds whatever the caller passed, including Nothing when the optional argument is omitted.
    ''' In that case Execute dispatches with a Nothing parameter rather than the empty string used
    ''' for parsed commands.
    ''' </summary>
    Private Shared s_AsyncParameter As String = Nothing

    ''' <summary>
    ''' Only one pending command can be stored, so a second call before the callback arrives
    ''' overwrites the first call's name and parameter. The literal passed to CallAsynchronously
    ''' must match the one Execute tests for. If the two differ, the callback is parsed as an
    ''' ordinary command string instead.
    ''' </summary>
    Public Shared Sub ScheduleAsynCommand(p_Command As String, Optional p_Parameter As String = Nothing)
        s_AsyncCommand = p_Command
        s_AsyncParameter = p_Parameter
        ' The fields are written before the callback is requested, so they are already in place
        ' when Execute receives "RiskEvent_AsyncCommandCallback".
        g_Context.CallAsynchronously("RiskEvent_AsyncCommandCallback")
    End Sub

    ''' <summary>
    ''' The command string is resolved in stages. The callback literal recovers the stored pair, and
    ''' anything else goes through ParseCommandString. The result then passes the worksheet check
    ''' and telemetry before Dispatch. Because every failure is caught, callers never see an
    ''' exception from this method.
    ''' </summary>
    Public Shared Sub Execute(p_Command As String, p_CommandSource As CommandSource)
        Dim l_DisplayAlertsWasOn As Boolean
        Try
            ' The log indent is reset to zero before each command, so the framed header for this
            ' command starts unindented whatever earlier logging left behind.
            g_DebugLog.IndentLevel = 0
            g_DebugLog.WriteFramedText(p_Command, True, True, False)

            ' The previous alert setting is saved here so the Finally block can restore it after
            ' the command, whether the command succeeds or throws.
            l_DisplayAlertsWasOn = g_ExcelApplication.DisplayAlerts
            g_ExcelApplication.DisplayAlerts = False

            XLApplication.CloseDesignMode(g_ExcelApplication)

            ' Any reference style other than A1 stops the command here. This
            ' InvalidOperationException is not a PalDisplayableException, so the handler below
            ' pairs it with the generic error text.
            If g_ExcelApplication.ReferenceStyle <> Microsoft.Office.Interop.Excel.XlReferenceStyle.xlA1 Then
                Throw New InvalidOperationException(GetMessageString("A1NotationRequired"))
            End If

            ' UpdateKnownWorkbooks and the forced collection run both before the command and again
            ' in Finally, so the command is bracketed by the same refresh on every path.
            g_Application.UpdateKnownWorkbooks(False, False)
            GCUtil.CollectAndRunFinalizers()

            Dim l_CommandName As String = ""
            Dim l_Parameter As String = ""
            Dim l_CommandClassification As CommandUIClassification

            ' This is the only path that skips ParseCommandString. The stored name is used exactly
            ' as it was scheduled, with no suffix stripping and no dot splitting.
            If p_Command = "RiskEvent_AsyncCommandCallback" Then
                ' For an asynchronous command, recover the details that comprise the command.
                l_CommandName = s_AsyncCommand
                l_Parameter = s_AsyncParameter

                ' Deferred commands are always classified as OtherCommand. That classification
                ' makes the worksheet check below skip them entirely.
                l_CommandClassification = CommandUIClassification.OtherCommand

                ' The slot is cleared right after it is read, so a later stray callback does not
                ' replay the same command.
                s_AsyncCommand = Nothing
                s_AsyncParameter = Nothing
            Else
                ' l_CommandName and l_Parameter start as empty strings. A command with no dot, and
                ' no InsertFunction prefix, therefore reaches Dispatch with an empty parameter.
                ParseCommandString(p_Command, p_CommandSource, l_CommandName, l_Parameter, l_CommandClassification)
            End If

            ' AndAlso short-circuits the condition. OtherCommand classifications never call
            ' CommandRequiresActiveWorksheet or query Excel for a worksheet.
            If l_CommandClassification <> CommandUIClassification.OtherCommand AndAlso
               CommandRequiresActiveWorksheet(l_CommandName) AndAlso
               Not XLApplication.HasActiveWorksheet(g_ExcelApplication) Then

                ' PalDisplayableException is the one type the handler shows without adding the
                ' generic error text.
                Throw New PalDisplayableException(GetMessageString("ActionRequiresActiveWorksheet"))
            End If

            ' Record telemetry.
            Dim l_CommandEvent As String = StringUtil.RemoveLeadingString(l_CommandName, "RiskCommand_")
            ' Only this one command has its parameter appended to the event. For example, the
            ' string "RiskCommand_RiskOpt.X" parses to the name "RiskCommand_RiskOpt" and the
            ' parameter "X", and is recorded as "RiskOpt_X".
            If l_CommandEvent = "RiskOpt" Then
                l_CommandEvent = l_CommandEvent & "_" & l_Parameter
            End If
            ' Telemetry is recorded before Dispatch runs. Commands that later throw, including
            ' unrecognized names, are still recorded.
            g_Context.Telemetry.RecordEvent_Command(l_CommandClassification, l_CommandEvent)

            Dispatch(l_CommandName, l_Parameter)

        Catch ex As Exception
            ' A PalDisplayableException is passed with no extra message. Every other exception,
            ' including the "Unrecognized Command" error from Dispatch, is passed with the
            ' localized generic error string.
            Dim l_Message As String = If(TypeOf (ex) Is PalDisplayableException, Nothing, GetMessageString("AtRISKErrorOcurred"))
            g_Context.DisplayAppException(ex, l_Message, False)
        Finally
            ' Finally repeats the workbook refresh and collection and restores DisplayAlerts. It
            ' runs on success, on a handled exception and after an early throw from one of the
            ' checks.
            g_Application.UpdateKnownWorkbooks(False, False)
            GCUtil.CollectAndRunFinalizers()
            g_ExcelApplication.DisplayAlerts = l_DisplayAlertsWasOn
        End Try
    End Sub

    ''' <summary>
    ''' Results come back through the three ByRef arguments. The classification is always assigned.
    ''' The name is always assigned. The parameter is assigned only when a prefix or a dot yields
    ''' one, so otherwise it keeps the caller's value.
    ''' </summary>
    Private Shared Sub ParseCommandString(p_Command As String,
                                          p_CommandSource As CommandSource,
                                          ByRef p_CommandName As String,
                                          ByRef p_Parameter As String,
                                          ByRef p_CommandClassification As CommandUIClassification)

        ' This routine is used to interpret and split the command string passed from the Risk Menu.
        ' Command strings typically appear in one of these formats:
        '   RiskCommand_CommandName
        '   RiskCommand_CommandName.Parameter
        '
        ' Any command string ending in .QL or .SB is a separate command used to populate the Quick Launch or Status Bar items. 
        Select Case p_CommandSource
            ' Ribbon commands are split into two groups: value changes, which have the two
            ' suffixes or the RiskComboBox_ prefix, and plain actions. The choice only affects the
            ' classification passed on to the worksheet check and to telemetry.
            Case CommandSource.Ribbon
                If p_Command.EndsWith(".QL") OrElse p_Command.EndsWith(".SB") OrElse p_Command.StartsWith("RiskComboBox_") Then
                    p_CommandClassification = CommandUIClassification.RibbonCommandFromValueChange
                Else
                    p_CommandClassification = CommandUIClassification.RibbonCommandFromAction
                End If
            Case CommandSource.ContextMenu
                p_CommandClassification = CommandUIClassification.ContextMenuCommand
            ' Every source other than Ribbon or ContextMenu becomes OtherCommand. Such commands
            ' skip the active-worksheet check in Execute.
            Case Else
                p_CommandClassification = CommandUIClassification.OtherCommand
        End Select

        p_CommandName = p_Command
        ' The suffixes are removed before any prefix or dot handling, so "X.QL" and "X" reach
        ' Dispatch under the same name. They are removed in this order, so a trailing ".QL"
        ' sitting in front of a trailing ".SB" is not removed.
        p_CommandName = StringUtil.RemoveTrailingString(p_CommandName, ".QL")
        p_CommandName = StringUtil.RemoveTrailingString(p_CommandName, ".SB")

        ' The following names contain dots, but do not contain parameters:
        '   RiskCommand_InsertFunction_Risk<FunctionClass>.<TypeName>
        '   RiskCommand_InsertFunction_Predefined_<OverloadName>
        ' For those commands, the parameter is obtained by removing an existing prefix.
        If p_CommandName.StartsWith("RiskCommand_InsertFunction_Risk") OrElse
           p_CommandName.StartsWith("RiskCommand_InsertFunction_Predefined") Then

            ' The whole remainder after "RiskCommand_InsertFunction_" becomes the parameter, dots
            ' included. For example, "RiskCommand_InsertFunction_Predefined_Foo" gives the
            ' parameter "Predefined_Foo".
            p_Parameter = StringUtil.RemoveLeadingString(p_CommandName, "RiskCommand_InsertFunction_")
            p_CommandName = "RiskCommand_InsertFunction"

            ' This early exit is what keeps the dot inside a type name from being treated as the
            ' name/parameter separator below.
            Exit Sub
        End If

        ' For all other command names, any dot acts as a separator between the command name and any parameters.
        If p_CommandName.Contains(".") Then
            ' A count of 2 splits only at the first dot. For example,
            ' "RiskCommand_ScenarioGraph.3" gives "RiskCommand_ScenarioGraph" and "3", and "A.B.C"
            ' gives "A" and "B.C". A trailing dot leaves an empty parameter.
            Dim l_Split() As String = p_CommandName.Split(New Char() {"."c}, 2)
            p_CommandName = l_Split(0)
            p_Parameter = l_Split(1)
        End If
    End Sub

    ''' <summary>
    ''' The name must match a Case exactly. Each branch converts the parameter itself if it needs a
    ''' number, a Boolean or an enum, and a failed conversion throws back to Execute. Branches that
    ''' end with RepairRibbon request a ribbon refresh after the action returns; the others leave
    ''' the ribbon alone.
    ''' </summary>
    Private Shared Sub Dispatch(p_CommandName As String, p_Parameter As String)

        ' This routine is used to connect each command with the appropriate method call.

        Select Case p_CommandName
            ' The first block is made up of ApplicationCommand_ and RiskCommand_ names that route
            ' to DebuggingCommands and related helpers. Most take no parameter.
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
            Case "ApplicationCommand_ToggleLicenseManagerDisplayMode"
                DebuggingCommands.ToggleLicenseManagerDisplayMode()
            Case "ApplicationCommand_OpenRegEdit"
                ' The raw parameter text is passed through with no conversion.
                DebuggingCommands.OpenRegistry(p_Parameter)
            Case "ApplicationCommand_SVGPreviewer"
                DebuggingCommands.ShowSVGPreviewer()
            Case "ApplicationCommand_ShowTelemetryDebugLog"
                DebuggingCommands.ShowTelemetryDebugLog()
            Case "ApplicationCommand_StandardizeExampleFileFormatting"
                ' This passes whatever sheet is active at the time. It can be any sheet type, and
                ' the worksheet check in Execute does not cover asynchronous commands.
                ExampleNavigator.StandardizeExampleFileFormatting(g_Context, g_ExcelApplication.ActiveSheet)
            Case "ApplicationCommand_CheckIfCryptlexTrialValid"
                ' The boolean result is shown to the user as the literal text "Yes" or "No".
                g_Context.DisplayAppMessage(If(PalCrypt.PCT8_CryptlexTrialIsValid(), "Yes", "No"), False, CType(Nothing, String))
            Case "ApplicationCommand_CheckExpiredCryptlexTrial"
                g_Context.DisplayAppMessage(If(PalCrypt.PCT8_CryptlexTrialIsExpired(), "Yes", "No"), False, CType(Nothing, String))
            Case "ApplicationCommand_ResetCryptlexLocalLicenses"
                DebuggingCommands.ResetCryptlexLocalLicenses()
            Case "RiskCommand_OpenUnitTester"
                DebuggingCommands.OpenTestingWorkbook()
            Case "RiskCommand_OpenSRAUnitTester"
                DebuggingCommands.OpenSRATestingWorkbook()
            Case "RiskCommand_GenericTest"
                DebuggingCommands.GenericTest()
            Case "RiskCommand_RISKOptimizerTester"
                DebuggingCommands.RISKOptimizerTester()
            Case "RiskCommand_SelectFeatureCode"
                ' The VB conversion from String to an enum parses the text as a number. The
                ' parameter must therefore be numeric text, and a name or an empty string throws
                ' here.
                DebuggingCommands.ToggleFeatureCode(CType(p_Parameter, DTSFeatureCodes))
            Case "RiskCommand_WhatIfAnalysis_EnableSimulationResultsMenu"
                DebuggingCommands.ToggleSimulationResultsMenuForWhatIfAnalysis()
            Case "RiskCommand_WhatIfAnalysis_OpenTopRankExampleList"
                DebuggingCommands.OpenTopRankExampleList()
            Case "RiskCommand_ResultsDB_Export"
                DebuggingCommands.ExportToResultsDB()
            Case "RiskEvent_NavigationKeyPressed"
                ' CBool accepts "True", "False" or numeric text. Anything else, including an empty
                ' parameter, throws back to Execute.
                g_ExcelInterface.EventHandler.NavigationKeyPressed(CBool(p_Parameter))

                ' Commands defined in RiskMenus --------------------------------------------------------------------------

            Case "RiskCommand_DeferredProcessOpenWorkbook"
                ' The parameter carries a workbook name, which XLWorkbook.FromName resolves before
                ' the workbook is processed.
                g_Application.ProcessOpenedWorkbook(XLWorkbook.FromName(g_ExcelApplication, p_Parameter))
            Case "ApplicationCommand_ShowAboutDialog"
                RiskMenuCommands.DisplayAboutDialog()
                RepairRibbon()
            Case "ApplicationCommand_DisplayPreReleaseNotes"
                ResourcesMenuCommands.DisplayReadme()
                RepairRibbon()
            Case "ApplicationCommand_SendPrereleaseFeedback"
                g_Context.ContactSupport()
                RepairRibbon()
            Case "ApplicationCommand_ShowWelcomeScreen"
                RiskMenuCommands.DisplayWelcomeScreen()
                RepairRibbon()
            Case "ApplicationCommand_FeatureRequest"
                g_Context.OpenWebLocation(GalvatorHTTP.FeatureRequest, False)
                RepairRibbon()
            Case "ApplicationCommand_LicenseManager"
                RiskMenuCommands.DisplayLicenseManager()
                RepairRibbon()
            Case "ApplicationCommand_CheckForSoftwareUpdates"
                RiskMenuCommands.CheckForUpdates(False)
                RepairRibbon()
            Case "ApplicationCommand_UsageReporting"
                RiskMenuCommands.DisplayTelemetryPermissionDialog()
            Case "ApplicationCommand_LoadAddin"
                ' As with the feature codes above, the text is converted numerically into the
                ' Product enum.
                RiskMenuCommands.LoadDTSAddin(CType(p_Parameter, Product))
            Case "ApplicationCommand_UnloadAddIn"
                RiskMenuCommands.UnloadAddin(True)
            Case "NotificationCommand"
                ' The parameter is converted with CInt into the number handed to
                ' Notifications.Invoke, so non-numeric text throws.
                g_ExcelInterface.Notifications.Invoke(CInt(p_Parameter))

                ' Commands defined in RiskRibbon_WhatIfAnalysis.vb ------------------------------------------------------

            Case "RiskCommand_WhatIfAnalysis_AddAutoVaryFunctions"
                WhatIfAnalysisCommands.AddAutoVaryFunctions()
            Case "RiskCommand_WhatIfAnalysis_RemoveAutoVaryFunctions"
                WhatIfAnalysisCommands.RemoveAutoVaryFunctions()
            Case "RiskCommand_WhatIfAnalysis_DisplaySettingsDialog"
                ' Every What-If command here takes no parameter; the settings dialog is opened
                ' with Nothing and False as its arguments.
                WhatIfAnalysisCommands.DisplaySettingsDialog(Nothing, False)
            Case "RiskCommand_WhatIfAnalysis_Start"
                WhatIfAnalysisCommands.Start()
            Case "RiskCommand_WhatIfAnalysis_Data"
                WhatIfAnalysisCommands.DisplayDataWindow()
            Case "RiskCommand_WhatIfAnalysis_DataMulti"
                WhatIfAnalysisCommands.DisplayDataMultiWindow()

                ' Commands defined in RiskMenus_Model.vb -------------------------------------------------------------

            Case "RiskCommand_DefineDistributions"
                ModelCommands.DisplayDefineDistributionDialog()
            Case "RiskCommand_DistributionArtist"
                ModelCommands.DisplayDistributionArtist()
            Case "RiskCommand_LockDistribution"
                ModelCommands.LockDistributions()
            Case "RiskCommand_RemoveDistribution"
                ModelCommands.RemoveDistributions(Nothing, False)
            Case "RiskCommand_AddOutput"
                ' The current selection range is read at dispatch time and passed to the output
                ' dialog.
                ModelCommands.DisplayAddOutputDialog(XLApplication.SelectionRange(g_ExcelApplication))
            Case "RiskCommand_RemoveOutput"
                ModelCommands.RemoveOutput()
            Case "RiskCommand_InsertFunction"
                ' The parameter here is the remainder produced by the InsertFunction branch of
                ' ParseCommandString, not a dot-separated value.
                InsertFunctionCommands.Insert(p_Parameter, Nothing)

                ' Commands defined in RiskMenus_Correlate.vb -------------------------------------------------------

            Case "RiskCommand_DefineCorrelationMatrix"
                ' Three commands share the correlation editor, each passing a different pair of
                ' method and function type: Matrix with regular distributions, Matrix with time
                ' series, and Copula with regular distributions.
                CorrelationCommands.DisplayCorrelationEditor(CorrelationMethod.Matrix, TypeOfCorrelatedFunctions.RegularDistribution)
            Case "RiskCommand_DefineRepeatedCorrelation"
                CorrelationCommands.HandleAddRepeatedCorrelationCommand()
            Case "RiskCommand_DefineTimeSeriesCorrelation"
                CorrelationCommands.DisplayCorrelationEditor(CorrelationMethod.Matrix, TypeOfCorrelatedFunctions.TimeSeries)
            Case "RiskCommand_FitCopula"
                CorrelationCommands.DisplayFitCopulaDialog(Nothing)
            Case "RiskCommand_DefineCopula"
                CorrelationCommands.DisplayCorrelationEditor(CorrelationMethod.Copula, TypeOfCorrelatedFunctions.RegularDistribution)
            Case "RiskCommand_DisableAllCorrelations"
                CorrelationCommands.ToggleDisableAllCorrelations()
            Case "RiskCommand_RemoveCorrelation"
                CorrelationCommands.HandleRemoveCorrelationCommand()

                ' Commands defined in RiskMenus_Fit.vb -------------------------------------------------------------

            Case "RiskCommand_ReviewRiskFitDistributionFunction"
                ' This reads the active cell, which the worksheet check in Execute only guarantees
                ' for non-OtherCommand sources.
                DistributionFitting.ReviewRiskFitDistributionFunction(g_ExcelApplication.ActiveCell)
            Case "RiskCommand_NewStandardDistributionFit"
                DistributionFitting.StartNewInteractiveFit(False)
            Case "RiskCommand_NewBatchDistributionFit"
                DistributionFitting.StartNewInteractiveFit(True)
            Case "RiskCommand_FitExistingDefinition"
                ' The text after the first dot is forwarded unchanged as the identifier of the
                ' existing fit.
                DistributionFitting.StartExistingInteractiveFit(p_Parameter)
            Case "RiskCommand_FitManager"
                DistributionFitting.DisplayFitManager()


                ' Commands defined in RiskMenus_TimeSeries.vb ------------------------------------------------------

            Case "RiskCommand_TimeSeries_Define"
                ' Both the active cell and the current selection are passed, so the definition can
                ' depend on either.
                DefineTSDialogController.Display(g_ExcelApplication.ActiveCell, XLApplication.SelectionRange(g_ExcelApplication))
            Case "RiskCommand_TimeSeries_Fit"
                ' Normal and batch fitting share one setup dialog, and the mode enum decides which
                ' behaviour it takes.
                TSFittingSetupDialogController.Display(Nothing, TSFittingSetup.FittingModeEnum.Normal)
            Case "RiskCommand_TimeSeries_BatchFit"
                TSFittingSetupDialogController.Display(Nothing, TSFittingSetup.FittingModeEnum.Batch)
            Case "RiskCommand_TimeSeries_Remove"
                ModelCommands.RemoveTimeSeries()

                ' Commands defined in RiskMenus_Other.vb -----------------------------------------------------------

            Case "RiskCommand_ModelList"
                ModelListDialogController.Display()
            Case "RiskCommand_RemoveAllFunctions"
                ModelCommands.RemoveAllFunctions()

                ' Commands defined in RiskMenus_Simulate.vb--------------------------------------------------------

            Case "RiskCommand_SimulationSettingsDialog"
                SimulationCommands.DisplaySimulationSettingsDialog()
            Case "RiskCommand_StandardRecalc"
                SimulationCommands.ToggleStandardRecalcMode()
            Case "RiskCommand_MultipleCPU_Automatic"
                ' Each of the three CPU commands maps to one MultipleCPUMode value. There is no
                ' parameter involved.
                SimulationCommands.ChangeMultipleCPUMode(MultipleCPUMode.Automatic)
            Case "RiskCommand_MultipleCPU_Enabled"
                SimulationCommands.ChangeMultipleCPUMode(MultipleCPUMode.Enabled)
            Case "RiskCommand_MultipleCPU_Disabled"
                SimulationCommands.ChangeMultipleCPUMode(MultipleCPUMode.Disabled)
            Case "RiskCommand_AutomaticallyShowOutputGraph"
                ' Four commands select between the automatic result display modes, each passing a
                ' fixed AutomaticResultsDisplay value.
                SimulationCommands.ChangeAutomaticResultsDisplay(AutomaticResultsDisplay.OutputGraph)
            Case "RiskCommand_AutomaticallyShowSummary"
                SimulationCommands.ChangeAutomaticResultsDisplay(AutomaticResultsDisplay.SummaryWindow)
            Case "RiskCommand_DemoMode"
                SimulationCommands.ChangeAutomaticResultsDisplay(AutomaticResultsDisplay.DemoMode)
            Case "RiskCommand_AutomaticallyShowNone"
                SimulationCommands.ChangeAutomaticResultsDisplay(AutomaticResultsDisplay.None)
            Case "RiskComboBox_Iterations"
                ' The combo box text is passed as raw text with no conversion. Because these names
                ' start with RiskComboBox_, ribbon calls to them are classified as value changes.
                SimulationCommands.ChangeIterationsViaComboBox(p_Parameter)
            Case "RiskComboBox_Simulations"
                SimulationCommands.ChangeSimulationsViaComboBox(p_Parameter)
            Case "RiskCommand_StartSimulation"
                g_Simulation.StartInternal()

                ' Commands defined in RiskRibbon_AdvancedTools.vb -------------------------------------------------------

            Case "RiskCommand_GoalSeekAnalysis"
                AdvancedToolsCommands.RunGoalSeekAnalysisInteractively()
            Case "RiskCommand_StressAnalysis"
                AdvancedToolsCommands.RunStressAnalysisInteractively()
            Case "RiskCommand_AdvancedSensitivityAnalysis"
                AdvancedToolsCommands.RunAdvSensitivityAnalysisInteractively()

                ' Commands defined in RiskMenus_Selection_SRAMenu.vb -----------------------------------------------------

            Case "RiskCommand_SRA_AuditSettings"
                ' Three commands open the same settings dialog, each on a different tab:
                ' ScheduleAudit, General and Columns.
                ScheduleCommands.DisplaySettingsDialog(SRA.SRASettingsDialogTab.ScheduleAudit)
            Case "RiskCommand_SRA_ImportScheduleFile"
                ScheduleCommands.ImportSchedule()
                RepairRibbon()
            Case "RiskCommand_SRA_ReimportScheduleFile"
                ' The Boolean is the only difference between this command and the silent reimport
                ' command below it.
                ScheduleCommands.ReimportSchedule(False)
                RepairRibbon()
            Case "RiskCommand_SRA_ReimportScheduleSilently"
                ScheduleCommands.ReimportSchedule(True)
                RepairRibbon()
            Case "RiskCommand_SRA_ClearSchedule"
                ScheduleCommands.ClearSchedule()
                RepairRibbon()
            Case "RiskCommand_SRA_ScheduleAudit"
                ScheduleCommands.DisplayScheduleAuditDialog()
            Case "RiskCommand_SRA_StandardGantt"
                ScheduleCommands.StandardGantt()
            Case "RiskCommand_SRA_ProbabilisticGantt"
                ScheduleCommands.ProbabilisticGantt()
            Case "RiskCommand_SRA_Reports_ProbabilisticGantt"
                ScheduleCommands.ProbabilisticGanttReport()
            Case "RiskCommand_SRA_Settings"
                ScheduleCommands.DisplaySettingsDialog(SRA.SRASettingsDialogTab.General)
            Case "RiskCommand_SRA_ColumnsSettings"
                ScheduleCommands.DisplaySettingsDialog(SRA.SRASettingsDialogTab.Columns)
            Case "RiskCommand_SRAUnprotect"
                g_SRAMain.Test_Unprotect()
            Case "RiskCommand_SRA_ScheduleStatistics"
                g_SRAMain.DisplayScheduleStatistics()
            Case "RiskCommand_SRARecreateSourceFile"
                g_SRAMain.SRARecreateSourceFile()
            Case "RiskCommand_SRA_ModifyModelDefinition"
                ScheduleCommands.DisplayModelDefinitionDialog()
            Case "RiskCommand_SRA_ClearModel"
                ScheduleCommands.DisplayClearModelDialog()
            Case "RiskCommand_SRA_CopyTasks"
                ScheduleCommands.CopyModelTasks()
                RepairRibbon()
            Case "RiskCommand_SRA_CopySpecial"
                ScheduleCommands.CopySpecial()
                RepairRibbon()
            Case "RiskCommand_SRA_PasteTasks"
                ScheduleCommands.PasteModelTasks()
                RepairRibbon()
            Case "RiskCommand_SRA_GanttChartPreferences"
                ' This command opens the graphing preferences dialog with a tab name. The general
                ' graph preferences command further down passes an empty string instead.
                GraphingPreferencesDialogController.Display(g_Context.Preferences.Graphing, "DXTabPageGantt")

                ' Commands defined in RiskMenus_Selection_PredictMenu.vb

            Case "RiskCommand_Predict_ImportCRA"
                PredictIntegrationCommands.DisplayImportCRAModelDialog()
            Case "RiskCommand_Predict_UploadResults"
                PredictIntegrationCommands.UploadCRAModelResults()
            Case "RiskCommand_BrowseSimulationResults"
                ResultCommands.ToggleBrowseResults()

                ' Commands defined in RiskMenus_Results_...vb -------------------------------------------------------

            Case "RiskCommand_ShowSimulationSummaryWindow"
                ResultCommands.DisplayResultsSummaryWindow()
            Case "RiskCommand_DefineFilters"
                ResultCommands.DisplayAllFiltersDialog()
            Case "RiskCommand_AutomaticDistributionGraph"
                ' Each distribution graph command is a fixed pair of display format and secondary
                ' overlay. The two overlay commands pair the Automatic format with a cumulative
                ' overlay.
                ResultCommands.DisplayDistributionGraph(DistDisplayFormat.Automatic, DistSecondaryAxisOverlay.None, Nothing, False)
            Case "RiskCommand_ProbabilityDensityGraph"
                ResultCommands.DisplayDistributionGraph(DistDisplayFormat.Density, DistSecondaryAxisOverlay.None, Nothing, False)
            Case "RiskCommand_RelativeFrequencyGraph"
                ResultCommands.DisplayDistributionGraph(DistDisplayFormat.RelativeFrequency, DistSecondaryAxisOverlay.None, Nothing, False)
            Case "RiskCommand_DiscreteProbabilityGraph"
                ResultCommands.DisplayDistributionGraph(DistDisplayFormat.DiscreteProbability, DistSecondaryAxisOverlay.None, Nothing, False)
            Case "RiskCommand_CumulativeAscendingGraph"
                ResultCommands.DisplayDistributionGraph(DistDisplayFormat.CumulativeAscending, DistSecondaryAxisOverlay.None, Nothing, False)
            Case "RiskCommand_CumulativeDescendingGraph"
                ResultCommands.DisplayDistributionGraph(DistDisplayFormat.CumulativeDescending, DistSecondaryAxisOverlay.None, Nothing, False)
            Case "RiskCommand_CumulativeOverlayAscendingGraph"
                ResultCommands.DisplayDistributionGraph(DistDisplayFormat.Automatic, DistSecondaryAxisOverlay.CumulativeAscending, Nothing, False)
            Case "RiskCommand_CumulativeOverlayDescendingGraph"
                ResultCommands.DisplayDistributionGraph(DistDisplayFormat.Automatic, DistSecondaryAxisOverlay.CumulativeDescending, Nothing, False)
            Case "RiskCommand_ChangeInOutputStatisticTornadoGraph"
                ' Each sensitivity graph command differs only in the SensitivityGraphType value it
                ' passes.
                ResultCommands.DisplaySensitivityGraph(SensitivityGraphType.TornadoChangeInOutputStatistic, Nothing, Nothing, False)
            Case "RiskCommand_RegressionCoefficientTornadoGraph"
                ResultCommands.DisplaySensitivityGraph(SensitivityGraphType.TornadoRegressionCoefficients, Nothing, Nothing, False)
            Case "RiskCommand_RegressionMappedValuesTornadoGraph"
                ResultCommands.DisplaySensitivityGraph(SensitivityGraphType.TornadoRegressionMappedValues, Nothing, Nothing, False)
            Case "RiskCommand_CorrelationCoefficientTornadoGraph"
                ResultCommands.DisplaySensitivityGraph(SensitivityGraphType.TornadoCorrelationCoefficients, Nothing, Nothing, False)
            Case "RiskCommand_ContributionToVarianceTornado"
                ResultCommands.DisplaySensitivityGraph(SensitivityGraphType.TornadoContributionToVariance, Nothing, Nothing, False)
            Case "RiskCommand_ChangeInOutputStatisticSpiderGraph"
                ResultCommands.DisplaySensitivityGraph(SensitivityGraphType.SpiderChangeInOutputStatistic, Nothing, Nothing, False)
            Case "RiskCommand_ScenarioGraph"
                ' The numeric parameter is passed one lower, so "3" becomes 2. A missing or
                ' non-numeric parameter makes CInt throw.
                ResultCommands.DisplayScenarioGraph(CInt(p_Parameter) - 1, Nothing, Nothing)
            Case "RiskCommand_ScatterGraph"
                ' The scatter and summary graph windows are opened with an empty reference array
                ' rather than Nothing.
                ResultCommands.DisplayScatterGraphWindow(New SimulatedResultReference() {})
            Case "RiskCommand_SummaryTrendGraph"
                ResultCommands.DisplaySummaryGraphWindow(SummaryGraphWindowDisplayMode.SummaryTrend, New SimulatedResultReference() {})
            Case "RiskCommand_SummaryBoxPlot"
                ResultCommands.DisplaySummaryGraphWindow(SummaryGraphWindowDisplayMode.SummaryBoxPlot, New SimulatedResultReference() {})
            Case "RiskCommand_SummaryLetterValue"
                ResultCommands.DisplaySummaryGraphWindow(SummaryGraphWindowDisplayMode.SummaryLetterValue, New SimulatedResultReference() {})
            Case "RiskCommand_ShowSimulationDetailsWindow"
                ResultCommands.DisplayDetailedStatisticsWindow()
            Case "RiskCommand_ShowSimulationDataWindow"
                ResultCommands.DisplayDataWindow()
            Case "RiskCommand_ShowSimulationSensitivityWindow"
                ResultCommands.DisplaySensitivityAnalysisWindow()
            Case "RiskCommand_ShowSimulationScenariosWindow"
                ResultCommands.DisplayScenarioAnalysisWindow()

                ' Commands defined in RiskMenus_Results_Excel.vb -------------------------------------------------------

            Case "RiskCommand_Reports_OutputReport"
                ' Each quick report command maps to one ReportType value. The Multiple command
                ' selects MultipleV8.
                QuickReport.Start(ReportType.OutputsV8)
            Case "RiskCommand_Reports_InputReport"
                QuickReport.Start(ReportType.InputsV8)
            Case "RiskCommand_Reports_SimulationSummary"
                QuickReport.Start(ReportType.SummaryStatisticsV8)
            Case "RiskCommand_Reports_DetailedStatistics"
                QuickReport.Start(ReportType.DetailedStatisticsV8)
            Case "RiskCommand_Reports_Sensitivities"
                QuickReport.Start(ReportType.SensitivitiesV8)
            Case "RiskCommand_Reports_Scenarios"
                QuickReport.Start(ReportType.ScenariosV8)
            Case "RiskCommand_Reports_SimulationData"
                QuickReport.Start(ReportType.SimulationData)
            Case "RiskCommand_Reports_TemplateSheets"
                TemplateSheetDialogController.Display(CType(Nothing, Form))
            Case "RiskCommand_Reports_Multiple"
                QuickReport.Start(ReportType.MultipleV8)

                ' Commands defined in RiskMenus_Results...BI ---------------------------------------------------------

            Case "RiskCommand_BIExport_ExportSimulationResults"
                ResultsDBCommands.DisplayDataSelectorDialog()

                ' Commands defined in RiskMenus_Sim cells ---------------------------------------------------------

            Case "RiskCommand_DataViewer"
                UtilityCommands.ShowDataViewer()

                ' Commands defined in RiskMenus_Optimizer ---------------------------------------------------------

            Case "RiskCommand_RiskOpt"
                ' The full parameter after the first dot is forwarded as the command's own
                ' sub-command text. The same text is appended to the telemetry event in Execute.
                g_RISKOptimizer.ExecuteCommand(p_Parameter)

                ' Commands defined in RiskToolbar_Simulation.vb --------------------------------------------------

            Case "RiskCommand_FileOpen"
                UtilityCommands.OpenSimulationFile()
            Case "RiskCommand_FileSave"
                UtilityCommands.SaveSimulationFile()

                ' Commands defined in RiskMenus_More.vb -------------------------------------------------------------

            Case "RiskCommand_SwapInFunctions"
                FunctionSwapInDialogController.Display(CType(Nothing, Form))
            Case "RiskCommand_SwapOutFunctions"
                FunctionSwapOutDialogController.Display(CType(Nothing, Form))
            Case "RiskCommand_ClearAtRiskData"
                ClearAtRiskDataDialogController.Display()

                ' Commands defined in RiskMenus_Preferences.vb ----------------------------------------------------

            Case "RiskCommand_GeneralPreferences"
                GeneralPreferencesDialogController.Display(g_Context.Preferences)
            Case "RiskCommand_GraphPreferences"
                GraphingPreferencesDialogController.Display(g_Context.Preferences.Graphing, "")
            Case "RiskCommand_ColorCellsPreferences"
                ColorCellsPreferencesDialogController.Display(g_Context.Preferences.CellFormatting)
            Case "RiskCommand_ColorCellsToggle"
                PreferencesCommands.ToggleColorCells()
            Case "RiskCommand_ResetPreferences"
                PreferencesCommands.ResetPreferences()

                ' Commands defined in ExampleNavigator.vb ----------------------------------------------------

            Case "RiskCommand_OpenExampleFile"
                ' For example, "RiskCommand_OpenExampleFile.A.B" forwards "A.B", since only the
                ' first dot splits the string.
                ExamplesMenu.OpenExampleFromCommand(p_Parameter)

                ' Commands defined in RiskRibbon_Resources.vb ----------------------------------------------------

            Case "RiskCommand_OnlineModelLibrary"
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
                ' The web resource commands differ only in the GalvatorHTTP location they open,
                ' and each one refreshes the ribbon afterwards.
                g_Context.OpenWebLocation(GalvatorHTTP.AtRISK, False)
                RepairRibbon()
            Case "ResourcesCommand_CustomerCaseStudies"
                g_Context.OpenWebLocation(GalvatorHTTP.CustomerCaseStudies, False)
                RepairRibbon()
            Case "ResourcesCommand_TrainingAndEvents"
                g_Context.OpenWebLocation(GalvatorHTTP.TrainingAndEvents, False)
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
                ' The address opened here is the text currently stored on the ribbon's news
                ' button.
                WebUtil.OpenWebLocation(g_ExcelInterface.Ribbon.NewsButton.CustomText)
                RepairRibbon()
            Case "CydavioCommand_AIChatbot"
                ChatbotWindowController.DisplayWindow()


                ' None of the above ------------------------------------------------------------------------------
            Case Else
                ' An unmatched name throws a plain Exception. Execute catches it and shows it with
                ' the generic error text, after telemetry has already been recorded.
                Throw New Exception("Unrecognized Command : " & p_CommandName)
        End Select
    End Sub

    ''' <summary>
    ''' This receives the parsed name, with suffixes and parameters already removed, so entries must
    ''' match that bare form. Execute only calls it for ribbon and context menu commands.
    ''' </summary>
    Private Shared Function CommandRequiresActiveWorksheet(p_Command As String) As Boolean

        ' This function is used to determine whether a given command needs to present an error message
        ' if executed when no worksheet is active.

        If p_Command.StartsWith("DTSCommand_") Then
            ' Any name with this prefix is exempt before the list is consulted.
            Return False
        End If

        Select Case p_Command
            ' Only the names listed in this Select return False. Matching is exact and
            ' case-sensitive.
            Case "RiskCommand_ShowAboutDialog"
                Return False
            Case "RiskCommand_DisplayPreReleaseNotes"
                Return False
            Case "RiskCommand_SendPrereleaseFeedback"
                Return False
            Case "RiskCommand_Notification"
                Return False
            Case "RiskCommand_ShowWelcomeScreen"
                Return False
            Case "RiskCommand_LicenseManager"
                Return False
            Case "RiskCommand_CheckForSoftwareUpdates"
                Return False
            Case "RiskCommand_UnloadAddIn"
                Return False

            Case "RiskCommand_GeneralPreferences"
                Return False
            Case "RiskCommand_GraphPreferences"
                Return False
            Case "RiskCommand_ColorCellsToggle"
                Return False
            Case "RiskCommand_OpenExampleFile"
                Return False

            Case "RiskCommand_ShowAtRiskHelp"
                Return False
            Case "RiskCommand_ShowGettingStartedGuide"
                Return False
            Case "RiskCommand_ShowTransitionGuide"
                Return False
            Case "RiskCommand_InstallationGuide"
                Return False
            Case "RiskCommand_ShowAutomationGuide"
                Return False
            Case "RiskCommand_ShowDeveloperKitHelp"
                Return False
            Case "RiskCommand_OpenXDKExampleFile"
                Return False
            Case "RiskCommand_ShowEULA"
                Return False
            Case "RiskCommand_ShowReadme"
                Return False
            Case "RiskCommand_WhatsNew"
                Return False
            Case "RiskCommand_VideoLibrary"
                Return False
            Case "RiskCommand_OnDemandWebinars"
                Return False
            Case "RiskCommand_KnowledgeBase"
                Return False
            Case "RiskCommand_ContactSupport"
                Return False
            Case "RiskCommand_Diagnostics"
                Return False

            ' Any name not listed defaults to True, so a new command requires an active worksheet
            ' unless its exact parsed name is added above.
            Case Else
                Return True
        End Select
    End Function

    Private Shared Sub RepairRibbon()
        ' The refresh is requested asynchronously, so RepairRibbon returns without waiting for the
        ' ribbon to redraw.
        g_ExcelInterface.Ribbon.RefreshAsync()
    End Sub

    Private Shared Function GetMessageString(p_PartialResourceKey As String,
                                             Optional p_SubstitutionArg0 As String = Nothing,
                                             Optional p_SubstitutionArg1 As String = Nothing,
                                             Optional p_SubstitutionArg2 As String = Nothing,
                                             Optional p_SubstitutionArg3 As String = Nothing) As String

        ' The key is built by prefixing "Command_Message_", so "A1NotationRequired" is looked up
        ' as "Command_Message_A1NotationRequired" in the ErrorMessage category. Unused
        ' substitution arguments are passed as Nothing, and every caller shown passes none.
        Return g_Context.ResourceString(LocalizedStringCategory.ErrorMessage,
                                        "Command_Message_" & p_PartialResourceKey,
                                        p_SubstitutionArg0,
                                        p_SubstitutionArg1,
                                        p_SubstitutionArg2,
                                        p_SubstitutionArg3)
    End Function
End Class
