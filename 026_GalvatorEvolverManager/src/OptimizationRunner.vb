' Runs optimizations for the add-in, one session at a time. RunOptimization_GUI clears the
' end-of-run reporting options and, in the Professional edition, may run a hidden first pass to
' detect linearity and warn the user. It then calls Optimize, which builds a fresh run server,
' configures it, runs it and always cleans it up in its Finally block. Optimize refuses to start
' while another session is in progress, restores Excel screen updating afterwards and adds
' workbooks holding results to the recently-run list. ExecuteOptimizationCommandAndGenerateReports
' resets m_GenerateReportsAfterOptimization before the run and reads it afterwards to decide
' whether to build reports.
Option Explicit On
Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports System.Math
Imports System.Diagnostics

'''*****************************************************************************
''' <summary>
''' Class for running Optimization. 
''' </summary>
''' <remarks></remarks>
'''*****************************************************************************
Public Class OptimizationRunner
#Region "Private_Properties"
    '''*****************************************************************************
    ''' <summary>
    ''' Boolean property to decide if Optimization report should generate.
    ''' </summary>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Private m_GenerateReportsAfterOptimization As Boolean

    '''*****************************************************************************
    ''' <summary>
    ''' Boolean property to optimization status.
    ''' This property will be True when Optimization strt from GUI
    ''' False when started from ribbon.
    ''' </summary>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Private m_OptimizationStartedFromGUI As Boolean = False
    '''*****************************************************************************
    ''' <summary>
    ''' Runs optimization one time.
    ''' </summary>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Private m_OptimizationRunServer As Optimization.OptimizationRunServer

    '''*****************************************************************************
    ''' <summary>
    ''' Boolean property to progress window settings.
    ''' This property is used to manage the visiblility of progress bar during optimization.
    ''' </summary>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Private m_SuppressProgressWindowDuringAutomatedOptimizations As Boolean = False

    '''*****************************************************************************
    ''' <summary>
    ''' Optimization mode general form, Onestep or Incremental.
    ''' </summary>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Private m_OptimizationMode As Main.OptimizationMode

    '''*****************************************************************************
    ''' <summary>
    ''' Completion status after the optimization completes
    ''' </summary>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Private m_OptimizationCompletionStatus As Main.OptimizationCompletionStatus

    ''' <summary>
    ''' Holds the message of the exception caught in Optimize so that OptimizationCleanup can be
    ''' told how the run ended; Optimize sets it to Nothing at the start of each run, so a
    ''' successful run passes Nothing rather than this initial empty string.
    ''' </summary>
    Private m_OptimizationExceptionText As String = ""
    ''' <summary>
    ''' Set to True when Optimize receives the StopRoutine "SuppressTrialPopups". Nothing here sets
    ''' it back to False, so once set it stays True for every later Optimize call on this instance.
    ''' </summary>
    Private m_SuppressTrialPopups As Boolean = False
#End Region

#Region "General_procedure"
    '''*****************************************************************************
    ''' <summary>
    ''' General Constructor for Instance creation.
    ''' </summary>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Public Sub New()
        g_DebugLog.WriteText("Initializing RiskOptimizer wrapper.", False)
        ' Every method of this class reads g_Context, so construction fails at once when it is
        ' missing instead of failing later in the middle of a run.
        If g_Context Is Nothing Then
            Throw New DT.Core.PalException("g_Context Is Nothing in the RISKOptimizer constructor.")
        End If
    End Sub
#End Region


#Region "Running optimization..."
    '''*****************************************************************************
    ''' <summary>
    ''' Performs optimization, without putting up a dialog with the run stopping options.
    ''' </summary>
    ''' <param name="p_ConstraintSolverMode"></param>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Friend Sub RunOptimization_GUI(Optional ByVal p_ConstraintSolverMode As Boolean = False)
        ' Set before any work so that each run server created by Optimize during this call,
        ' including the hidden Professional first pass, is built with the GUI flag True. The
        ' Finally block clears it even when Optimize throws.
        m_OptimizationStartedFromGUI = True
        Try
            ' Optimize below reads its reporting arguments from these options, so the run is given
            ' all three end-of-run report flags as False and SolutionToKeep as -1, unless
            ' something changes the options in between.
            SharedPreOptimizationCode_GUI()

            ' The linearity warning pass runs only in the Professional edition and only when the
            ' constraint solver mode is off.
            If CType(g_Context, DT.XLUtil.AddinContext).License.Edition = DT.Core.ProductEdition.Professional Then
                If p_ConstraintSolverMode = False Then
                    WarnAboutProLimitationsInHandlingLinearProblems()
                End If
            End If

            With g_Context.OptStoppingOptions
                ' This is the real run: options may be shown to the user at the end, there is no
                ' stop routine, and it is not a first pass.
                Optimize(True, "", .AtEndGenerateOptimizationSummary, .AtEndWriteLogOfAllTrials, .AtEndWriteLogOfProgressSteps, _
                            .SolutionToKeep, p_ConstraintSolverMode, False)
            End With
        Finally
            m_OptimizationStartedFromGUI = False
        End Try
    End Sub

    '''*****************************************************************************
    ''' <summary>
    ''' Runs a first optimization pass to detect linearity of the problem in the Professional edition.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Private Function TryOptimizingAndSeeIfWeHaveEvolverProWithAutomaticEngineThatCouldBeRunWithOptQuest() As String
        ' Stays Nothing when the first pass finishes without an exception, or fails with a message
        ' not recognized below; the caller treats Nothing as no warning needed.
        Dim ReturnCode As String = Nothing
        Try
            ' The first pass reports what it finds about linearity by throwing an exception whose
            ' message is a known keyword. Optimize's Finally block has already cleaned up the
            ' server and restored screen updating by the time the exception arrives here.
            Optimize(False, Nothing, False, False, False, Main.OptimizerWhichSolution.Best, False, True)
        Catch ex As Exception
            'need to handle each on separately
            If String.Compare(ex.Message, "LinearConstraintsDetectedInEvolverPro", True) = 0 Then
                ' The comparisons ignore case, so any casing of the keyword is accepted; the
                ' recognized message itself becomes the return value.
                ReturnCode = ex.Message
            ElseIf String.Compare(ex.Message, "LinearOptimizationProblemDetectedInEvolverPro", True) = 0 Then
                ReturnCode = ex.Message
            ElseIf String.Compare(ex.Message, "LinearConstraintsNotDetectedInEvolverPro", True) Then
            End If
        End Try
        Return ReturnCode
    End Function

    '''*****************************************************************************
    ''' <summary>
    ''' Warn user about limitation of the Evolver Professional product when attempting to handle LP/QP problems.
    ''' </summary>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Private Sub WarnAboutProLimitationsInHandlingLinearProblems()
        ' The existence of this workbook-level defined name is a saved opt-out: when it exists,
        ' both the first pass and the dialog are skipped. Only its existence is checked, never its
        ' value.
        Const SuppressMessageRangeName As String = "SuppressLinearityMessagesInEvolverPro" 'hides messages about linear constraint

        Dim TypeOfDetectedLinearityOfOptProblem As Optimization.OptimizationWarningDialog.WhichWarning
        Dim WarningDialog As Optimization.OptimizationWarningDialog = Nothing

        Try
            ' Without an active workbook there is nowhere to look up or store the opt-out, so no
            ' warning is attempted.
            If g_Context.ExcelApplication.ActiveWorkbook Is Nothing Then Exit Sub
            If DT.XLUtil.XLWorkbook.DefinedNameExists(g_Context.ExcelApplication.ActiveWorkbook, SuppressMessageRangeName, False) Then
                Exit Sub
            End If

            Dim ReturnStringOfFirstPass As String
            ' This is a complete Optimize call that runs before the real one. Because Optimize
            ' throws while another session is in progress, it must finish before
            ' RunOptimization_GUI starts the real run.
            ReturnStringOfFirstPass = TryOptimizingAndSeeIfWeHaveEvolverProWithAutomaticEngineThatCouldBeRunWithOptQuest()

            ' An empty or Nothing result means no linearity was reported, so no dialog is shown.
            If String.IsNullOrEmpty(ReturnStringOfFirstPass) Then
                Exit Sub
            Else
                ' Each of the two recognized keywords maps to the warning variant the dialog
                ' should display; the comparison ignores case, matching how the first pass result
                ' was captured.
                If String.Compare(ReturnStringOfFirstPass, "LinearConstraintsDetectedInEvolverPro", True) = 0 Then
                    TypeOfDetectedLinearityOfOptProblem = Optimization.OptimizationWarningDialog.WhichWarning.LinearConstraints
                ElseIf String.Compare(ReturnStringOfFirstPass, "LinearOptimizationProblemDetectedInEvolverPro", True) = 0 Then
                    TypeOfDetectedLinearityOfOptProblem = Optimization.OptimizationWarningDialog.WhichWarning.LinearProblem
                End If

                WarningDialog = New Optimization.OptimizationWarningDialog(g_Context, TypeOfDetectedLinearityOfOptProblem)
            End If

            ' The dialog is shown modally through the add-in context, so execution waits here
            ' until the user closes it.
            Dim l_ModalDialogController = New DT.XLUtil.AddinModalDialogController(g_Context, WarningDialog)
            g_Context.DisplayModalDialog(l_ModalDialogController, Nothing, Nothing)

            ' The opt-out is saved only when the user confirms with OK and the dialog's checkbox
            ' state comes back True.
            If WarningDialog.DialogResult = DialogResult.OK Then
                Dim CheckBoxStatus As Boolean = False
                WarningDialog.GetDialogState(CheckBoxStatus)
                If CheckBoxStatus = True Then
                    If Not DT.XLUtil.XLWorkbook.DefinedNameExists(g_Context.ExcelApplication.ActiveWorkbook, SuppressMessageRangeName, False) Then
                        ' Creates the opt-out name with the formula "=1"; from then on the early
                        ' exit above skips the warning for this workbook.
                        g_Context.ExcelApplication.ActiveWorkbook.Names.Add(SuppressMessageRangeName, "=1", False)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any failure in the first pass or the dialog is swallowed, so the real optimization
            ' in RunOptimization_GUI still goes ahead.
            Return
        End Try

    End Sub

    '''*****************************************************************************
    ''' <summary>
    ''' General Optimize Model Process.
    ''' </summary>
    ''' <param name="AtEndShowOptionsToUser">Default value False</param>
    ''' <param name="StopRoutine">Default value Nothing</param>
    ''' <param name="AtEndGenerateOptimizationSummary">Default value False</param>
    ''' <param name="AtEndWriteLogOfAllTrials">Default value False</param>
    ''' <param name="AtEndWriteLogOfProgressSteps">Default value False</param>
    ''' <param name="SolutionToKeep"></param>
    ''' <param name="p_ConstraintSolverMode"></param>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Public Sub Optimize(Optional ByVal AtEndShowOptionsToUser As Boolean = False, _
                        Optional ByVal StopRoutine As String = Nothing, _
                        Optional ByVal AtEndGenerateOptimizationSummary As Boolean = False, _
                        Optional ByVal AtEndWriteLogOfAllTrials As Boolean = False, _
                        Optional ByVal AtEndWriteLogOfProgressSteps As Boolean = False, _
                        Optional ByVal SolutionToKeep As Main.OptimizerWhichSolution = Main.OptimizerWhichSolution.Best, _
                        Optional ByVal p_ConstraintSolverMode As Boolean = False, _
                        Optional ByVal p_FirstPassInEvolverPro As Boolean = False)

        ' Guards against re-entry, for example starting a run from the ribbon while one is already
        ' active.
        If g_Context.OptRunInfo.OptimizationInProgress Then
            Throw New DT.Core.PalException("Cannot start optimization because optimization session is in progress")
        End If

        ' A Nothing stop routine becomes an empty string so that the CompareTo call below can run;
        ' calling a method on Nothing would throw.
        If StopRoutine Is Nothing Then StopRoutine = ""
        ' CompareTo needs an exact, case-sensitive match with "SuppressTrialPopups"; any other
        ' value is passed on to the run server unchanged.
        If StopRoutine.CompareTo("SuppressTrialPopups") = 0 Then
            m_SuppressTrialPopups = True
        End If

        ' The earlier state is remembered so that the Finally block turns screen updating back on
        ' only if it was on before. If it was already off, it stays off after the run.
        Dim prevScreenUpdating As Boolean = g_Context.ExcelApplication.ScreenUpdating
        If g_ExcelApplication.ScreenUpdating Then
            g_ExcelApplication.ScreenUpdating = False
        End If

        ' A new server is built for every call and captures the GUI flag and the progress-window
        ' setting as they stand right now; changing them during a run has no effect on it.
        m_OptimizationRunServer = New Optimization.OptimizationRunServer(g_Context, m_OptimizationStartedFromGUI, m_SuppressProgressWindowDuringAutomatedOptimizations, p_FirstPassInEvolverPro)
        ' Cleared before the Try so that a successful run passes Nothing to OptimizationCleanup.
        m_OptimizationExceptionText = Nothing
        Try
            If g_Context.DebugLog.Enabled Then g_Context.DebugLog.WriteFramedText("Starting optimization", True, True, False)
            ' This indent is matched by IndentSubtract in the Finally block, so log nesting stays
            ' balanced even when the run throws.
            If g_Context.DebugLog.Enabled Then g_Context.DebugLog.IndentAdd()
            If g_Context.DebugLog.Enabled Then g_Context.DebugLog.WriteText("Entering Optimize method", False)

            ' The order matters: the run information is filled in first, then the optimization is
            ' set up with the mode, then it runs.
            m_OptimizationRunServer.SetUpRunInfoBeforeOptimization(AtEndShowOptionsToUser, StopRoutine,
                                      AtEndGenerateOptimizationSummary, AtEndWriteLogOfAllTrials,
                                      AtEndWriteLogOfProgressSteps, SolutionToKeep,
                                      p_ConstraintSolverMode, m_SuppressTrialPopups)

            m_OptimizationRunServer.SetUpOptimization(m_OptimizationMode)
            ' m_GenerateReportsAfterOptimization is handed to the server here;
            ' ExecuteOptimizationCommandAndGenerateReports checks it after RunOptimization_GUI
            ' returns.
            m_OptimizationCompletionStatus = m_OptimizationRunServer.RunOptimization(m_GenerateReportsAfterOptimization)
        Catch ex As Exception
            'Track for finallisation info
            m_OptimizationExceptionText = ex.Message
            ' Rethrows the original exception after recording its message; RunOptimization_GUI and
            ' the first pass depend on it reaching them.
            Throw
        Finally
            ' Cleanup always runs and receives the failure text or Nothing. Afterwards the server
            ' reference is dropped, so m_OptimizationRunServer is set only while Optimize is
            ' executing.
            m_OptimizationRunServer.OptimizationCleanup(m_OptimizationExceptionText)
            m_OptimizationRunServer = Nothing
            If prevScreenUpdating = True Then g_ExcelApplication.ScreenUpdating = True
            If g_Context.DebugLog.Enabled Then g_Context.DebugLog.WriteText("Exiting Optimize method", False)
            If g_Context.DebugLog.Enabled Then g_Context.DebugLog.IndentSubtract()

            'Track recently run workbooks
            For Each lwb As Main.EvolverWorkbook In g_Context.KnownWorkbooks
                ' Every known workbook that has results is added, not only the one just optimized.
                ' The list is saved to the registry even when the run failed.
                If lwb.HasOptimizationResults Then
                    g_Context.RecentlyRunWorkbooks.AddWorkbook(lwb.Workbook)
                End If
            Next
            g_Context.RecentlyRunWorkbooks.PersistToRegistry()
        End Try

    End Sub
    '''*****************************************************************************
    ''' <summary>
    ''' Initializes Optimization setting and Fix to turn off reporting at end
    ''' </summary>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Private Sub SharedPreOptimizationCode_GUI()
        'Set settings to avoid extra reporting
        With g_Context.OptStoppingOptions
            .AtEndGenerateOptimizationSummary = False
            .AtEndWriteLogOfAllTrials = False
            .AtEndWriteLogOfProgressSteps = False
            ' -1 is assigned to an enum-typed option; Optimize later receives it as its
            ' SolutionToKeep argument.
            .SolutionToKeep = -1
        End With
    End Sub

    '''*****************************************************************************
    ''' <summary>
    ''' Runs optimization and then generate report.
    ''' </summary>
    ''' <param name="p_ConstraintSolverRun"></param>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Public Sub ExecuteOptimizationCommandAndGenerateReports( _
                                        ByVal p_ConstraintSolverRun As Boolean
                                        )
        ' Reset first, so reports are built only if the run sets the flag back to True.
        m_GenerateReportsAfterOptimization = False
        Call RunOptimization_GUI(p_ConstraintSolverRun)
        If m_GenerateReportsAfterOptimization Then
            Dim lReportType As DT.Reporting.OptimizationReport
            If g_Context.OptStoppingOptions.AtEndGenerateOptimizationSummary Then
                ' The report kinds are combined with bitwise Or, starting from the enum's zero
                ' value. For example, with the summary and progress-step options on and the trial
                ' log off, the result is Summary Or LogProgressSteps. With all three off, the zero
                ' value is still passed on.
                lReportType = lReportType Or DT.Reporting.OptimizationReport.Summary
            End If
            If g_Context.OptStoppingOptions.AtEndWriteLogOfAllTrials Then
                lReportType = lReportType Or DT.Reporting.OptimizationReport.LogAllTrials
            End If
            If g_Context.OptStoppingOptions.AtEndWriteLogOfProgressSteps Then
                lReportType = lReportType Or DT.Reporting.OptimizationReport.LogProgressSteps
            End If
            ' The reports are built for the model of the run that just finished, in that model's
            ' own Excel workbook, with placement taken from the saved options.
            GenerateReport(g_Context.OptRunInfo.ModelInWorkbook, _
                lReportType, g_Context.OptStoppingOptions.ReportsGenerateIn, _
                g_Context.OptRunInfo.ModelInWorkbook.ExcelWorkbook)
        End If
    End Sub

    '''*****************************************************************************
    ''' <summary>
    ''' Performs optimization.
    ''' </summary>
    ''' <param name="p_ReportsWillBeGenerated"></param>
    ''' <param name="p_AfterOptimizationShowSimulationResults"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Public Function RunOptimization(ByRef p_ReportsWillBeGenerated As Boolean, _
                                    ByRef p_AfterOptimizationShowSimulationResults As Boolean) _
                                      As Main.OptimizationCompletionStatus
        ' Delegates to the server created by Optimize, so it can only work while an Optimize call
        ' is in progress; outside a run m_OptimizationRunServer is Nothing.
        Return m_OptimizationRunServer.RunOptimization(p_ReportsWillBeGenerated)
    End Function

    '''*****************************************************************************
    ''' <summary>
    ''' Prop to expose progress window settings.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Friend Property SuppressProgressWindowDuringAutomatedOptimizations() As Boolean
        Get
            Return m_SuppressProgressWindowDuringAutomatedOptimizations
        End Get
        Set(ByVal value As Boolean)
            m_SuppressProgressWindowDuringAutomatedOptimizations = value
        End Set
    End Property

#End Region

#Region "Creating optimization report"

    '''*****************************************************************************
    ''' <summary>
    ''' Generates Optimization reports.
    ''' </summary>
    ''' <param name="p_ModelInWorkbook"></param>
    ''' <param name="p_OptimizationReport"></param>
    ''' <param name="p_ReportPlacement"></param>
    ''' <param name="p_SpecificExcelWorkbook"></param>
    ''' <remarks></remarks>
    '''*****************************************************************************
    Public Sub GenerateReport(p_ModelInWorkbook As Main.OptModelInWorkbook, _
                              p_OptimizationReport As DT.Reporting.OptimizationReport, _
                              p_ReportPlacement As DT.Reporting.ReportExcelWorkbookType, _
                              p_SpecificExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook)
        ' A thin pass-through that adds g_Context; building and placing the report is done
        ' entirely by ReportServer.
        Reporting.ReportServer.CreateOptimizationReport(p_ModelInWorkbook, g_Context, p_OptimizationReport, p_ReportPlacement, p_SpecificExcelWorkbook)
    End Sub

#End Region

End Class
