Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.ModelUI
Imports Galvator.Risk.Optimization
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ReportingNET
Imports Microsoft.Office.Core
Imports Excel = Microsoft.Office.Interop.Excel
Imports Galvator.DT.Licensing

Public Class RISKOptimizerNET

    'RISKOptimizer Object
    'This class is the public interface between CAOS and the Optimization namespace.


#Region "Private Constants and Member Data"

    'The name of the "sheet" (range) where detailed settings about the optimization is maintained
    Const HIDDEN_SHEET_NAME As String = "ro_HiddenInfo"

    Const DEFAULTS_REGISTRY_KEY_NAME As String = "Optimization Settings"

    Private m_FeatureAvailable As Boolean
    Private m_FeatureIsLoaded As Boolean
    Private m_DefaultsRegistryPath As String

    Private m_GenerateReportsAfterOptimization As Boolean

    Private m_OptimizationStartedFromGUI As Boolean = False
    Private m_SuppressProgressWindowDuringAutomatedOptimizations As Boolean = False

#End Region

    Public Sub New()
        g_DebugLog.WriteText("Initializing RiskOptimizer wrapper.", False)
        If g_Context Is Nothing Then
            Throw New PalException("g_Conext Is Nothing in the RISKOptimizer constructor.")
        End If
        ' g_Context must be checked first because UpdateStatus reads the license from it. Nothing
        ' is loaded at construction yet, so no unload can happen here.
        UpdateStatus()
        ' For example, a persistence path of P gives the key P\Optimization Settings. ReadDefault
        ' and WriteDefault both use this key.
        m_DefaultsRegistryPath = g_Context.SettingDefaults.RegistryPersistencePath(False) & "\" & DEFAULTS_REGISTRY_KEY_NAME
    End Sub

#Region "Feature Status Properties"

    ''' <summary>
    ''' Indicates if the RISKOptimizer feature is licensed.  Shared confusingly with <see cref="FeatureIsLoaded"/>
    ''' </summary>
    Public ReadOnly Property FeatureAvailable() As Boolean
        Get
            Return m_FeatureAvailable
        End Get
    End Property

    ''' <summary>
    ''' Indicates if the RISKOptimizer feature has been loaded.  'Loaded' if the user explicitly enabled the
    ''' RISKOptimizer process via the tools menu of Excel
    ''' </summary>
    Public ReadOnly Property FeatureIsLoaded() As Boolean
        Get
            Return m_FeatureIsLoaded
        End Get
    End Property

    ''' <summary>
    ''' Updates the status of the <see cref="FeatureAvailable"/> property with the current licensing state of the 
    ''' product and unloads the feature if it is no longer licensed.
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub UpdateStatus()

        ' Rechecked on every call, so losing the license while the feature is loaded unloads it at
        ' the next update.
        m_FeatureAvailable = g_Context.PackFeatureIsLicensed(PackFeature.FFOptimizer64)
        If Not m_FeatureAvailable And FeatureIsLoaded Then
            UnloadFeature()
        End If
    End Sub


#End Region

#Region "Load/Unload the Feature; Restore/Unrestore the Application"

    ''' <summary>
    '''     Prepares RISKOptimizer for use.
    '''     Throws an Exception if the RISKOptimizer feature is not licensed.
    ''' </summary>
    Public Sub LoadFeature()

        ' Loading twice does nothing; an unlicensed load throws a displayable exception before the
        ' Excel interface is touched.
        If FeatureIsLoaded = True Then Return

        If m_FeatureAvailable = False Then Throw New PalDisplayableException(g_Context.CommonString(CommonString.RESID_RISKOPTIMIZER_FEATURENOTLICENSED, Nothing, Nothing, Nothing))
        ' Restore the application until we're done loading
        Dim Restore As InterfaceState = Nothing
        Dim lastState As AppEnabledState
        Dim fDisableCalled As Boolean
        Try
            g_DebugLog.WriteText("Loading RISKOptimizer Feature", False)
            Restore = XLApplication.SetInterfaceState(g_Context.ExcelApplication, g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RiskOptimizer_Message_LoadingOptimizer", Nothing, Nothing, Nothing, Nothing), False, True, False, False, True, True)

            ' Set ApplicationEnabledState to Partial so that the user gets access to GoTo Specification menu
            lastState = g_Context.AppEnabledState
            If (g_Context.AppEnabledState <> AppEnabledState.Partial) Then g_Context.AppEnabledState = AppEnabledState.Partial

            'We load in the Dt object.  These objects are used by RiskOptimizer and Pro (native code).
            If g_RISKOptimizer.FeatureAvailable Then
                ' The last argument tells Dtools whether simulation is licensed as well.
                Dtools.InitializeForRISKOptimizer(g_Context, g_Interop, g_Context.HelpOnlinePath, g_Context.PackFeatureIsLicensed(PackFeature.FFSimulation))
            End If
            Exit Sub
        Catch ex As Exception
            UnloadFeature()
            Exit Sub
        Finally
            ' This block runs after Exit Sub in the Try and after the Catch alike, so the enabled
            ' state and the Excel interface state are put back on both paths.
            m_FeatureIsLoaded = True
            ''If we had disabled the interface, then put things back
            If lastState <> g_Context.AppEnabledState Then g_Context.AppEnabledState = lastState
            If Not Restore Is Nothing Then
                Restore.Restore(g_Context.ExcelApplication, fDisableCalled)
                Restore = Nothing
            End If
        End Try


    End Sub

    ''' <summary>
    ''' Unload the RISKOptimizer Feature from the current session
    ''' </summary>
    Public Sub UnloadFeature()
        'Check for licensing to see whether we actually loaded the dt 
        'library in the first place.  'FeatureIsLoaded' is based only
        'on if the user explicitly asked for the tool to be loaded.

        If g_RISKOptimizer.FeatureAvailable Then
            ' Each link of the chain is checked for Nothing because results exist only after a
            ' run. They are disposed before Dtools is uninitialized.
            If Not g_Context.OptRunInfo Is Nothing Then
                If Not g_Context.OptRunInfo.CurrentOptModel Is Nothing Then
                    If Not g_Context.OptRunInfo.CurrentOptModel.Results Is Nothing Then
                        g_Context.OptRunInfo.CurrentOptModel.Results.Dispose()
                    End If
                End If
            End If
            Dtools.UnInitializeForRISKOptimizer()
        End If

    End Sub

#End Region

#Region "Methods"

    ''' <summary>
    '''  Returns true if optimization was started from the GUI
    '''  Returns "False" in all other cases.
    ''' </summary>

    Public ReadOnly Property OptimizationStartedFromGUI() As Boolean
        Get
            OptimizationStartedFromGUI = m_OptimizationStartedFromGUI
        End Get
    End Property

    ''' <summary>
    '''     Temporarily suppresses the display of the optimization progress window while the
    '''     Risk Optimizer Per-Trial Macro is being run from RunOptimization or RunSimulation.
    ''' </summary>
    Public Property SuppressProgressWindowDuringAutomatedOptimizations() As Boolean
        Get
            SuppressProgressWindowDuringAutomatedOptimizations = m_SuppressProgressWindowDuringAutomatedOptimizations
        End Get

        Set(ByVal Value As Boolean)
            ' The run server receives this value when it is constructed, so changing it during a
            ' run does not affect that run.
            m_SuppressProgressWindowDuringAutomatedOptimizations = Value
        End Set

    End Property

    ''' <summary>
    '''     Read an optimization default
    ''' </summary>
    ''' <param name="p_ItemName">The default to read</param>
    ''' <param name="p_DefaultValue">The value to use if there is no entry in the registry of that default</param>
    ''' <returns>The requested default from the registry if it exists, else the default value passed in as p_DefaultValue</returns>
    Public Function ReadDefault(ByVal p_ItemName As String, ByVal p_DefaultValue As Object) As Object
        Return Galvator.DT.Core.RegistryUtil.ReadValue(m_DefaultsRegistryPath, p_ItemName, p_DefaultValue)
    End Function


    ''' <summary>
    '''     Write an optimization default
    ''' </summary>
    ''' <param name="p_ItemName">The default to write</param>
    ''' <param name="p_Value">The value to use.</param>
    Public Sub WriteDefault(ByVal p_ItemName As String, ByVal p_Value As Object)

        RegistryUtil.WriteValue(m_DefaultsRegistryPath, p_ItemName, p_Value)
    End Sub


#Region "Command Execution"

    ''' <summary>
    '''     Executes the Run Optimization, Define Model, and Specify Settings commands.
    ''' </summary>
    ''' <param name="p_CommandName">The name of the command to be executed</param>
    Public Sub ExecuteCommand(ByVal p_CommandName As String)

        ' Commands are matched by suffix only, so any prefix routes to the same action. Only
        ' "Start" ignores case; the other suffixes are case-sensitive. A name matching no suffix
        ' reaches the NotImplementedException at the end.
        If p_CommandName.EndsWith("ModelDefinition") Then

            ' The SRA checks return True when they have already shown a message and the command
            ' must stop.
            If Not CheckForSRABeforeSetup() Then _
                    OptimizationModelDialogController.Display()
            Exit Sub
        ElseIf p_CommandName.EndsWith("Settings") Then
            If Not CheckForSRABeforeSetup() Then _
                    OptimizationSettingsController.Display()
            Exit Sub
        ElseIf p_CommandName.EndsWith("Start", StringComparison.CurrentCultureIgnoreCase) Then


            If Not CheckForSRABeforeOptimization() Then _
                   ExecuteOptimizationCommandAndGenerateReports(False)
            Exit Sub
        ElseIf p_CommandName.EndsWith("OptimizationSummary") Then
            Dim QReport As New QuickReport()
            QReport.OptimizationReport(OptimizationReport.Summary)
            Exit Sub
        ElseIf p_CommandName.EndsWith("Log_All") Then
            Dim QReport As New QuickReport()
            QReport.OptimizationReport(OptimizationReport.LogAllTrials)
            Exit Sub
        ElseIf p_CommandName.EndsWith("Log_Best") Then
            Dim QReport As New QuickReport()
            QReport.OptimizationReport(OptimizationReport.LogProgressSteps)
            Exit Sub
        ElseIf p_CommandName.EndsWith("EfficientFrontierSolutions") Then
            ' This uses the OptUtilsGeneral check, not EfficientFrontierSolutionsDialogCanBeShown
            ' in this class, which always returns False.
            If Galvator.Risk.Main.OptUtilsGeneral.EfficientFrontierSolutionsDialogCanBeShown(g_Context, True) Then
                Dim wbWithOptimization As OptModelInWorkbook = OptUtilsGeneral.GetWorkbookWithCompletedOptimization(g_Context)
                Dim OptimizationMultiAnalysisDialog = New ModelUI.OptimizationEfficientFrontierSolutionsDialog(g_Context, wbWithOptimization)
                Dim ModalController = New AddinModalDialogController(g_Context, OptimizationMultiAnalysisDialog)
                g_Context.DisplayModalDialog(ModalController, Nothing, Nothing)
                g_Context.Telemetry.RecordEvent_Optimizer_EFSolutions_Display()
            End If
            Exit Sub
        ElseIf p_CommandName.EndsWith("ResetWorkbook") Then
            ResetWorkbook()
            Exit Sub
        ElseIf p_CommandName.EndsWith("ConstraintSolver") Then
            If Not CheckForSRABeforeOptimization() Then _
           ExecuteOptimizationCommandAndGenerateReports(True)
            Exit Sub
        End If

        Throw New NotImplementedException
    End Sub


    ''' <summary>
    ''' Deletes the RISKOptimizer settings from the Active workbook.
    ''' </summary>
    Public Sub DeleteRISKOptimizerSettingsInActiveWorkbook()

        ' Expects the active workbook to be in KnownWorkbooks. Cell groups and constraints are
        ' removed before the hidden sheet is deleted.
        Dim model As OptModelInWorkbook = g_Context.KnownWorkbooks.Item(g_Context.ExcelApplication.ActiveWorkbook).OptimizerModel
        model.AdjustableCellGroups.RemoveAll()
        model.Constraints.RemoveAll()
        model.DeleteHiddenSheet()
    End Sub

    Public Function ResetCommandShouldBeShown() As Boolean

        ' Hidden when there is no run info or the run info says so. Otherwise it is shown whenever
        ' the optimized workbook still exists, whether or not it is active.
        If g_Context.OptRunInfo Is Nothing OrElse Not g_Context.OptRunInfo.ResetCommandShouldBeShown Then Return False
        Return CheckIfValuesCanBeRestored(False)
    End Function

    Public Function EfficientFrontierSolutionsDialogCanBeShown(p_Interactive As Boolean) As Boolean
        Return False
    End Function

#End Region

#End Region 'Methods


    Public Function HiddenSheetExists(ByVal p_Workbook As Excel.Workbook) As Boolean
        Return XLWorksheet.Exists(p_Workbook, HIDDEN_SHEET_NAME)
    End Function

    Friend Sub RunOptimization_GUI(Optional p_ConstraintSolverMode As Boolean = False)
        ' Set before Optimize because the run server constructor takes this value. The Finally
        ' clears it even if the run throws, so later non-GUI calls never see True.
        m_OptimizationStartedFromGUI = True
        Try
            Call SharedPreOptimizationCode_GUI()
            ' SharedPreOptimizationCode_GUI has just cleared these options, so Optimize receives
            ' False for every report flag and None for SolutionToKeep.
            With g_Context.OptStoppingOptions
                Optimize(True, "", .AtEndGenerateOptimizationSummary, .AtEndWriteLogOfAllTrials, .AtEndWriteLogOfProgressSteps, .SolutionToKeep, p_ConstraintSolverMode)
            End With
        Finally
            m_OptimizationStartedFromGUI = False
        End Try

    End Sub

    'Pass in function arguments or set them on the model
    ''' <summary>
    '''     Starts an optimization
    ''' </summary>
    ''' <param name="AtEndShowOptionsToUser"></param>
    ''' <param name="StopRoutine"></param>
    ''' <param name="AtEndGenerateOptimizationSummary"></param>
    ''' <param name="AtEndWriteLogOfAllTrials"></param>
    ''' <param name="AtEndWriteLogOfProgressSteps"></param>
    ''' <param name="SolutionToKeep"></param>
    Public Sub Optimize(Optional AtEndShowOptionsToUser As Boolean = False, Optional StopRoutine As String = "", Optional AtEndGenerateOptimizationSummary As Boolean = False, Optional AtEndWriteLogOfAllTrials As Boolean = False, Optional AtEndWriteLogOfProgressSteps As Boolean = False, Optional SolutionToKeep As OptimizerWhichSolution = OptimizerWhichSolution.Undefined, Optional p_ConstraintSolverMode As Boolean = False)

        ' A new run server is built for every run and dropped in the Finally below.
        ' SetupOptimizationPhase1, SetupOptimizationPhase2, RunOptimization and
        ' RISKOptimizerCleanup all use this field, so they only work while
        ' PerformOptimizationSimulation is executing; at any other time the field is Nothing.
        m_OptimizationRunServer = New OptimizationRunServer(g_Context, m_OptimizationStartedFromGUI, m_SuppressProgressWindowDuringAutomatedOptimizations)
        Try
            m_OptimizationRunServer.SetUpRunInfoBeforeOptimization(AtEndShowOptionsToUser,
                                                             StopRoutine,
                                                             AtEndGenerateOptimizationSummary,
                                                             AtEndWriteLogOfAllTrials,
                                                             AtEndWriteLogOfProgressSteps,
                                                             SolutionToKeep,
                                                             p_ConstraintSolverMode)

            g_Simulation.PerformOptimizationSimulation()
        Finally
            'SetUpRunInfoBeforeOptimization() holds a reference to RunOptimizationDll, if data is not saved the objects 
            'are not reclaimed until excel is closed, this forces cleanup
            m_OptimizationRunServer = Nothing
        End Try

    End Sub

    Private Sub SharedPreOptimizationCode_GUI()

        With g_Context.OptStoppingOptions
            .AtEndGenerateOptimizationSummary = False
            .AtEndWriteLogOfAllTrials = False
            .AtEndWriteLogOfProgressSteps = False
            .SolutionToKeep = OptimizerWhichSolution.Undefined
        End With

    End Sub

    ''' <summary>
    ''' Notably this is executed through the ConstraintSolver Command and the Start Command for RISKOptimizer.
    ''' </summary>
    Private Sub ExecuteOptimizationCommandAndGenerateReports(p_ConstraintSolverRun As Boolean)

        ' Reset before each run; only a set of GenerateReportsAfterOptimization during the run
        ' turns report generation on.
        m_GenerateReportsAfterOptimization = False
        RunOptimization_GUI(p_ConstraintSolverRun)
        ' Starts with no flags, and each enabled option is ORed in. For example, summary plus the
        ' all-trials log gives Summary Or WriteLogOfAllTrials.
        Dim reportOptions As OptimizationReport
        ' The report flags are read from OptStoppingOptions after the run returns, so they hold
        ' whatever the run left there, not the values cleared before it.
        If m_GenerateReportsAfterOptimization Then
            If g_Context.OptStoppingOptions.AtEndGenerateOptimizationSummary Then reportOptions = reportOptions Or OptimizationReport.Summary
            If g_Context.OptStoppingOptions.AtEndWriteLogOfAllTrials Then reportOptions = reportOptions Or OptimizationReport.LogAllTrials
            If g_Context.OptStoppingOptions.AtEndWriteLogOfProgressSteps Then reportOptions = reportOptions Or OptimizationReport.LogProgressSteps
            GenerateReport(g_Context.OptRunInfo.ModelInWorkbook, reportOptions, g_Context.OptStoppingOptions.ReportsGenerateIn, g_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook)
        End If
    End Sub

    ''' <summary>
    ''' Declared WithEvents so its RequestUpdateOfSimulationResults event is forwarded by the
    ''' handler at the end of the class; assigning Nothing to the field unhooks that handler.
    ''' </summary>
    Private WithEvents m_OptimizationRunServer As OptimizationRunServer

    ''' <summary>
    ''' First step in setting up the optimization.  Requires a toplevel null array to be
    ''' fed into this call.
    ''' </summary>
    ''' <param name="p_MainOutputCell">Main output cell of the model</param>
    ''' <param name="p_OptimizationMode">Type of optimization model.</param>
    Public Sub SetupOptimizationPhase1(ByRef p_MainOutputCell As Excel.Range, ByRef p_OptimizationMode As Integer)

        m_OptimizationRunServer.SetupOptimizationPhase1(p_MainOutputCell, p_OptimizationMode)
    End Sub

    ''' <summary>
    ''' Call this after InitRiskOpt, performs extra transfer functions
    ''' </summary>
    Public Sub SetupOptimizationPhase2()
        m_OptimizationRunServer.InitRiskOpt()
    End Sub


    ''' <summary>
    '''     The main cleanup routine called after finishing an optimization or catching an error
    '''</summary>
    ''' <param name="p_ErrorOrCanceledMessage"></param>
    Public Sub RISKOptimizerCleanup(ByVal p_ErrorOrCanceledMessage As String)

        ' Without a model in a workbook there is nothing to clean up.
        If Globals.g_Context.OptRunInfo.ModelInWorkbook Is Nothing Then Exit Sub

        ' Read before the run server cleans up, so the test below uses the analysis type of the
        ' run that just ended.
        Dim analysisTypeBeforeCleanup As OptimizerAnalysisType = Globals.g_Context.OptRunInfo.ModelInWorkbook.AnalysisType
        ' Afterwards simulation results are cleared when a solution was to be kept or the run was
        ' Sequential; with SolutionToKeep None and any other analysis type they stay.
        m_OptimizationRunServer.RISKOptimizerCleanup(p_ErrorOrCanceledMessage)

        ' If we got an error or cancel during optimization, make sure we clear the simulation data from the workbook
        If Not Globals.g_Context.OptStoppingOptions.SolutionToKeep = OptimizerWhichSolution.Undefined Or analysisTypeBeforeCleanup = OptimizerAnalysisType.Sequential Then
            ' Setting to clear all simulation data.
            Globals.g_Application.Simulation.ClearResults(False, True)
        End If

    End Sub
    ''' <summary>
    ''' The main optimization engine called from Simulation.  It calculates,
    ''' per trial, the input values and keeps iterating until a stop condition is reached
    ''' </summary>
    Public Function RunOptimization(ByRef p_ReportsWillBeGenerated As Boolean, ByRef p_AfterOptimizationShowSimulationResults As Boolean) As Integer

        RunOptimization = m_OptimizationRunServer.RunOptimization(p_ReportsWillBeGenerated, p_AfterOptimizationShowSimulationResults)

    End Function


    Public Property GenerateReportsAfterOptimization() As Boolean
        Get
            GenerateReportsAfterOptimization = m_GenerateReportsAfterOptimization
        End Get
        Set(ByVal value As Boolean)
            m_GenerateReportsAfterOptimization = value
        End Set
    End Property

    ''' <summary>
    ''' Generates an Optimization specific report.  
    ''' </summary>
    ''' <param name="p_ModelInWorkbook">The optimization model to generate the report for</param>
    ''' <param name="p_OptimizationReport">The type of optimization report to generate</param>
    ''' <param name="p_ReportPlacement">Where ancillary information needs to be placed</param>
    ''' <param name="p_SpecificExcelWorkbook">Where the report needs to be placed.  Used in Full Report generation.  Ignored otherwise.</param>
    Public Sub GenerateReport(p_ModelInWorkbook As OptModelInWorkbook, p_OptimizationReport As OptimizationReport, p_ReportPlacement As ReportExcelWorkbookType, p_SpecificExcelWorkbook As Excel.Workbook)
        Galvator.Risk.Reporting.ReportServer.CreateOptimizationReport(p_ModelInWorkbook, Globals.g_Context, p_OptimizationReport, p_ReportPlacement, p_SpecificExcelWorkbook)
    End Sub
    ''' <summary>
    '''     Handles the closing workbookEventHandler, "disposes" the optimization engine used for reporting, 
    '''  </summary>
    '''  <param name="Wb">The workbook being closed.</param>
    '''  <param name="Cancel">False in most instances so events should no cancel this event</param>
    Public Sub HandleWorkbookBeforeCloseEvent(ByVal Wb As Excel.Workbook, ByVal Cancel As Boolean)

        If FeatureIsLoaded = False Then Return

        If Not g_Context.OptRunInfo Is Nothing Then
            If Not g_Context.OptRunInfo.CurrentOptModel Is Nothing Then
                'If results are still held in memory...
                If Not g_Context.OptRunInfo.CurrentOptModel.Results Is Nothing Then
                    'If the current workbook with results held in memory is being closed, clear these results
                    If Wb Is g_Context.OptRunInfo.CurrentOptModel.ExcelWorkbook Then
                        g_Context.OptRunInfo.CurrentOptModel.Results.Dispose()
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Called when the model is first marked as being defined.
    ''' </summary>
    ''' <param name="p_Workbook"></param>
    Public Sub RISKOptimizerModelDefinitionChanged(ByVal p_Workbook As Excel.Workbook)
        g_ExcelInterface.ColorCellsManager.RISKOptimizerModelDefinitionChanged(p_Workbook)
    End Sub

    Friend Sub ResetWorkbook()

        Dim DisplayMessage As String = ""
        Dim ErrMessage As String = ""
        Dim Response As Boolean

        Dim DisplayAlerts As Boolean = g_Context.DisplayAlerts

        If DisplayAlerts Then
            g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "", Nothing, Nothing, Nothing, Nothing)
            DisplayMessage = g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_Message_ResetWorkbook", Nothing, Nothing, Nothing, Nothing)

        End If
        ' From here to On Error GoTo 0 any runtime error is skipped and execution continues with
        ' the next statement. Err.Description is written to the debug log around
        ' PutValuesIntoModel to show whether that step failed.
        On Error Resume Next

        If Not g_Context.OptRunInfo Is Nothing Then
            'RO7 doesn't have a dialog with a "Restore my original Sheet Values checkbox.
            If Not g_Context.OptRunInfo.CurrentOptModel.Results Is Nothing Then

                ' DisplayAlerts is also passed as the active-workbook requirement, so with alerts
                ' off the reset only needs the optimized workbook to still be open.
                If Not CheckIfValuesCanBeRestored(DisplayAlerts) Then
                    If DisplayAlerts Then
                        g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RiskOptimizer_Message_ResetValidation_ActiveWorkbook", Nothing, Nothing, Nothing, Nothing), False, Nothing)
                    Else
                        ErrMessage = "To perform this action, the workbook that was optimized must be active."
                    End If

                Else

                    If DisplayAlerts Then
                        Response = g_Context.DisplayAppOKCancelQuery(DisplayMessage, DisplayAlertsOffQueryAction.ReturnTrue, Nothing)
                    Else
                        ' With alerts off nobody can answer the query, so the reset goes ahead as
                        ' if OK were chosen.
                        Response = True
                    End If
                    If Response Then

                        If g_Context.DebugLog.Enabled Then
                            g_Context.DebugLog.WriteText("ResetWorkbook: about to PutValuesIntoModel, Err: " & Err.Description, False)
                        End If
                        ' The original adjustable-cell values are written back first; only then is
                        ' the simulation data removed and the interface refreshed.
                        g_Context.OptRunInfo.AdjustableCellWriterReader.PutValuesIntoModel(OptimizerWhichSolution.Original, False)

                        If g_Context.DebugLog.Enabled Then
                            g_Context.DebugLog.WriteText("ExcelUI.ResetWorkbook: PutValuesIntoModel returned, Err: " & Err.Description, False)
                        End If

                        g_Context.KnownWorkbook(g_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook).SimulationDataRemoveFromWorkbook()
                        g_ExcelInterface.Update(True, True, False)

                        g_Context.Telemetry.RecordEvent_Optimizer_ResetResults()

                    End If

                End If

            Else
                If DisplayAlerts Then
                    g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RiskOptimizer_Message_ResetValidation_OptimizationFirst", Nothing, Nothing, Nothing, Nothing), False, Nothing)
                Else
                    ErrMessage = "This action can only be performed after running an optimization."
                End If

            End If
        Else
            If DisplayAlerts Then
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RiskOptimizer_Message_ResetValidation_OptimizationFirst", Nothing, Nothing, Nothing, Nothing), False, Nothing)
            Else
                ErrMessage = "This action can only be performed after running an optimization."
            End If
        End If
        ' Error trapping is switched back on before the check below, so the exception thrown when
        ' alerts are off reaches the caller instead of being skipped by Resume Next.
        On Error GoTo 0

        ' ErrMessage is only filled when alerts are off; with alerts on, each message has already
        ' been shown above.
        If ErrMessage <> "" Then

            If DisplayAlerts Then
                g_Context.DisplayAppException(New PalDisplayableException(ErrMessage), "Unable to reset the workbook to the original values.", False)
            Else
                Throw New PalDisplayableException(ErrMessage)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Determines if the values for the optimization can be restored to the workbook,and if a 
    ''' WhatIf table already exists in the sheet, the values can be restored without deleting that 
    ''' table.  Used to hide or disable the user interface until these conditions are met.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CheckIfValuesCanBeRestored(ByVal p_CheckIfWorkbookActive As Boolean) As Boolean


        'Data must be created to restore values
        If g_Context.OptRunInfo.ModelInWorkbook Is Nothing Then

            ' Without a model there are no original values to put back.
            Return False

        End If
        CheckIfValuesCanBeRestored = True

        'Target workbook must still exist and, if requested, be active
        If Not XLApplication.ItemStillExists(g_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook) Then CheckIfValuesCanBeRestored = False

        ' Workbook names are compared exactly, case included.
        If p_CheckIfWorkbookActive AndAlso Not String.Equals(g_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook.Name,
                                                             g_ExcelApplication.ActiveWorkbook.Name) Then
            CheckIfValuesCanBeRestored = False

        End If
    End Function

    ''' <summary>
    ''' Returns True only when an SRA workbook is active or open, after telling the user which one.
    ''' If none is found, or the check throws, it returns False and the command goes ahead.
    ''' </summary>
    Private Function CheckForSRABeforeSetup() As Boolean
        Try
            'Check if SRA is active
            If g_Context.ExcelApplication.ActiveWorkbook IsNot Nothing AndAlso SRA.SRAMain.IsSRAWorkbook(g_Context.ExcelApplication.ActiveWorkbook) Then
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_Message_ActiveWorkbookIsSRABeforeSetup", Nothing, Nothing, Nothing, Nothing), False, Nothing)
                Return True
            Else
                'Check if SRA is open
                Dim wbName As String = FindSRAWorkbook()
                If wbName IsNot Nothing Then
                    g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_Message_SRAWorkbookFoundBeforeSetup", wbName, Nothing, Nothing, Nothing), False, Nothing)
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same rule as CheckForSRABeforeSetup, with messages worded for starting an optimization.
    ''' </summary>
    Private Function CheckForSRABeforeOptimization() As Boolean
        Try
            'Check if SRA is active
            If g_Context.ExcelApplication.ActiveWorkbook IsNot Nothing AndAlso SRA.SRAMain.IsSRAWorkbook(g_Context.ExcelApplication.ActiveWorkbook) Then
                g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_Message_ActiveWorkbookIsSRABeforeOptimization", Nothing, Nothing, Nothing, Nothing), False, Nothing)
                Return True
            Else
                'Check if SRA is open
                Dim wbName As String = FindSRAWorkbook()
                If wbName IsNot Nothing Then
                    g_Context.DisplayAppMessage(g_Context.ResourceString(LocalizedStringCategory.RiskOptimizer, "RISKOptimizer_Message_SRAWorkbookFoundBeforeOptimization", wbName, Nothing, Nothing, Nothing), False, Nothing)
                    Return True
                End If
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns the name of the first known workbook that is an SRA workbook, or Nothing when there
    ''' is none.
    ''' </summary>
    Private Function FindSRAWorkbook() As String
        For Each riskWb As RiskWorkbook In g_Context.KnownWorkbooks
            Dim wb As Excel.Workbook = riskWb.Workbook
            If SRA.SRAMain.IsSRAWorkbook(wb) Then
                Return wb.Name
            End If
        Next
        Return Nothing
    End Function


    Friend Event RequestUpdateOfSimulationResults(p_OptimizationCompleted As Boolean)

    Private Sub m_OptimizationRunServer_RequestUpdateOfSimulationResults(p_OptimizationCompleted As Boolean) Handles m_OptimizationRunServer.RequestUpdateOfSimulationResults
        RaiseEvent RequestUpdateOfSimulationResults(p_OptimizationCompleted)
    End Sub
End Class
