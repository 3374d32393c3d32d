' Drives the optimization watcher window: a constraint-solver grid, the run/pause/stop buttons,
' tab tracking and help context, a polling timer, and the stopping-options tab. Grid cells and tab
' visits read from or write to m_StoppingInformation when m_OptimizationStopMode is True, and
' m_ProgressInfo otherwise. Each timer tick raises Excel request events, checks the population run
' status and asks for a window update; once the run is stopped, the timer shuts itself off and
' flags the Excel channel. The flags m_DisableEvents and m_DisableRunPauseStop stop handlers from
' raising commands while the code itself changes controls.
Imports Galvator
Imports Galvator.Risk.Main
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base
Imports Galvator.DT.Core
Imports Galvator.DT.Graphing
Imports DevExpress.XtraEditors.Controls


Partial Friend Class OptWatcherWindow
  Inherits Galvator.DT.CoreUI.GalvatorForm
  Implements IOptWatcherWindowStopped

  ''' <summary>
  ''' Stop-mode constructor. The configuration, stop mode and stopping information are all set
  ''' before Initialize runs, so any code run by Initialize already sees the stop-mode values.
  ''' </summary>
  Public Sub New(ByVal p_ProductContext As Galvator.DT.CoreUI.WinFormsProductContext, ByVal p_Configuration As OptWatcherConfiguration, ByVal p_StoppingInformation As OptWatcherStoppingInformation)
    MyBase.New(p_ProductContext)
    InitializeComponent()
    m_Configuration = p_Configuration
    m_OptimizationStopMode = True
    m_StoppingInformation = p_StoppingInformation
    Initialize(p_Configuration, p_StoppingInformation)
  End Sub

#Region "Form Initialization"

  '-------------------------------------------------------------------------------------
  Friend Sub ConstraintSolverTab_Initialize()
    '-------------------------------------------------------------------------------------
    ' Set up the constraint solver tab
    DT.CoreUI.DXGridUtil.ApplyGridViewDefaults(DXGridViewConstraintSolver, False, False, True, True)
    ' All grid setup sits between BeginUpdate and EndUpdate. The columns are cleared after
    ' ForceInitialize, so the grid ends up with only the five unbound columns added below.
    With DXGridViewConstraintSolver
      .OptionsCustomization.AllowFilter = False
      .OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
      .FocusRectStyle = DrawFocusRectStyle.CellFocus
      Call .GridControl.ForceInitialize()
      Call .Columns.Clear()
      Call .GridControl.BeginUpdate()

      ' Each column is an unbound string column keyed by a COSColumnsKey constant. Its values come
      ' from DXGridViewConstraintSolver_CustomUboundColumnData, not from a bound list.
      DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewConstraintSolver, COSColumnsKeyBest, localizer.GridColumnHeader(DXGridControlConstraintSolver, "Best", Nothing, Nothing, Nothing), DevExpress.Data.UnboundColumnType.String, 120, False, False, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
      DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewConstraintSolver, COSColumnsKeyOriginal, localizer.GridColumnHeader(DXGridControlConstraintSolver, "Original", Nothing, Nothing, Nothing), DevExpress.Data.UnboundColumnType.String, 120, False, False, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
      DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewConstraintSolver, COSColumnsKeyLast, localizer.GridColumnHeader(DXGridControlConstraintSolver, "Last", Nothing, Nothing, Nothing), DevExpress.Data.UnboundColumnType.String, 120, False, False, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
      DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewConstraintSolver, COSColumnsKeyDescription, localizer.GridColumnHeader(DXGridControlConstraintSolver, "Description", Nothing, Nothing, Nothing), DevExpress.Data.UnboundColumnType.String, 120, False, False, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
      DT.CoreUI.DXGridUtil.AddUnboundGridColumn(DXGridViewConstraintSolver, COSColumnsKeyFormula, localizer.GridColumnHeader(DXGridControlConstraintSolver, "Formula", Nothing, Nothing, Nothing), DevExpress.Data.UnboundColumnType.String, 120, False, False, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
      ' Colors the Best, Original and Last cells when the cell value parses as an integer: 0 is
      ' red and any other integer is green. Text that does not parse, such as "---", keeps the
      ' default color.
      AddHandler .RowCellStyle, Sub(s, e)
                                  Select Case e.Column.FieldName
                                    Case COSColumnsKeyBest, COSColumnsKeyLast, COSColumnsKeyOriginal
                                      If Not e.CellValue Is Nothing Then
                                        Dim intval As Integer
                                        If Integer.TryParse(CType(e.CellValue, String), intval) = True Then
                                          If intval = 0 Then
                                            e.Appearance.ForeColor = System.Drawing.Color.Red
                                          Else
                                            e.Appearance.ForeColor = System.Drawing.Color.Green
                                          End If
                                        End If
                                      End If
                                  End Select
                                End Sub
      ' Turning off focused-row and focused-cell appearance stops the focus highlight from hiding
      ' the red and green status colors.
      .OptionsSelection.EnableAppearanceFocusedRow = False
      .OptionsSelection.EnableAppearanceFocusedCell = False
      ' The last column added, Formula, stretches to fill the remaining grid width.
      .AutoFillColumn = .Columns.Last
      .OptionsClipboard.CopyColumnHeaders = DevExpress.Utils.DefaultBoolean.True
      Call .GridControl.EndUpdate()
    End With

    'Create unbound source
    DT.CoreUI.DXGridUtil.AttachUnboundSource(DXGridViewConstraintSolver, 0)

  End Sub 'ConstraintSolverTab_Initialize

#End Region

#Region "UI"

  ''' <summary>
  ''' Sets the row count to the number of hard constraint indexes. The data refresh then makes the
  ''' grid fetch every cell again through the CustomUnboundColumnData handler.
  ''' </summary>
  Friend Sub ConstraintSolverTab_Update()
    With DXGridControlConstraintSolver
      Call TryCast(.DataSource, DevExpress.Data.UnboundSource).SetRowCount(m_HardConstraintIndexes.Count)
      Call .RefreshDataSource()
      Call .Refresh()
    End With
  End Sub

  ''' <summary>
  ''' Supplies each unbound cell. The grid row is first mapped to a constraint index through
  ''' m_HardConstraintIndexes. For example, with indexes {0, 3, 5}, grid row 2 reads element 5 of
  ''' the value arrays and entry 5 of the description and formula lists. Each value cell fetches the
  ''' whole array for its solution kind. When no array comes back, the cell shows "---".
  ''' </summary>
  Private Sub DXGridViewConstraintSolver_CustomUboundColumnData(ByVal s As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles DXGridViewConstraintSolver.CustomUnboundColumnData
    If e.IsGetData Then
      Dim _dataIndex As Integer = Me.m_HardConstraintIndexes(e.ListSourceRowIndex)
      Select Case e.Column.FieldName
        Case COSColumnsKeyBest
          Dim _values As Double() = Nothing
          ' In stop mode the values come from the stopping snapshot; otherwise they come from the
          ' live progress info.
          If m_OptimizationStopMode Then
            Call m_StoppingInformation.GetConstraintValues(OptimizerWhichSolution.Best, _values)
          Else
            Call m_ProgressInfo.GetConstraintValues(OptimizerWhichSolution.Best, _values)
          End If
          If _values Is Nothing = False Then
            e.Value = _values(_dataIndex)
          Else
            e.Value = "---"
          End If
        Case COSColumnsKeyOriginal
          Dim _values As Double() = Nothing
          If m_OptimizationStopMode Then
            Call m_StoppingInformation.GetConstraintValues(OptimizerWhichSolution.Original, _values)
          Else
            Call m_ProgressInfo.GetConstraintValues(OptimizerWhichSolution.Original, _values)
          End If
          If _values Is Nothing = False Then
            e.Value = _values(_dataIndex)
          Else
            e.Value = "---"
          End If
        Case COSColumnsKeyLast
          Dim _values As Double() = Nothing
          If m_OptimizationStopMode Then
            Call m_StoppingInformation.GetConstraintValues(OptimizerWhichSolution.Last, _values)
          Else
            Call m_ProgressInfo.GetConstraintValues(OptimizerWhichSolution.Last, _values)
          End If
          If _values Is Nothing = False Then
            e.Value = _values(_dataIndex)
          Else
            e.Value = "---"
          End If
        Case COSColumnsKeyDescription
          e.Value = m_Configuration.ConstraintSolver_HardConstraintsDescription(_dataIndex)
        Case COSColumnsKeyFormula
          e.Value = m_Configuration.ConstraintSolver_HardConstraintsFormula(_dataIndex)
      End Select
    End If
  End Sub

  ''' <summary>
  ''' Turns the status numbers into localized text: 0 shows "not met" and 1 shows "met". Other
  ''' integers keep their default text. Null or non-integer values show "---".
  ''' </summary>
  Private Sub DXGridViewConstraintSolver_DisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles DXGridViewConstraintSolver.CustomColumnDisplayText
    Select Case e.Column.FieldName
      Case COSColumnsKeyBest, COSColumnsKeyOriginal, COSColumnsKeyLast
        Dim intval As Integer
        If Not e.Value Is Nothing AndAlso Integer.TryParse(CType(e.Value, String), intval) = True Then
          Select Case intval
            Case 0
              e.DisplayText = localizer.MiscText("ConstraintSolver_NotMet", Nothing, Nothing, Nothing)
            Case 1
              e.DisplayText = localizer.MiscText("ConstraintSolver_Met", Nothing, Nothing, Nothing)
          End Select
        Else
          e.DisplayText = "---"
        End If
    End Select
  End Sub

  ''' <summary>
  ''' Maps the selected tab index to a help context ID. The indexes are not in order: 2 is
  ''' diversity, 3 is log, 5 is the constraint solver and 6 is stopping options. An index not listed
  ''' leaves m_HelpContextID unchanged, and errors are ignored.
  ''' </summary>
  Private Sub UpdateHelpContextID()
    On Error Resume Next
    'Get the context id for the selected tab
    Select Case DXTabControlWatcher.SelectedTabPageIndex
      Case 0
        m_HelpContextID = HelpContext.IDH_riskoptimizerwatcherprogresstab
      Case 1
        m_HelpContextID = HelpContext.IDH_riskoptimizerwatchersummarytab
      Case 3
        m_HelpContextID = HelpContext.IDH_riskoptimizerwatcherlogtab
      Case 2
        m_HelpContextID = HelpContext.IDH_riskoptimizerwatcherdiversitytab
      Case 4
        m_HelpContextID = HelpContext.IDH_riskoptimizerwatcherpopulationtab
      Case 6
        m_HelpContextID = HelpContext.IDH_riskoptimizerwatcherstoppingoptionstab
      Case 5
        m_HelpContextID = HelpContext.IDH_constraintsolver
    End Select
    On Error GoTo 0
  End Sub

  ''' <summary>
  ''' Raises ShowSimpleProgress only when minimizing is allowed. An error while raising the event
  ''' jumps to the end label.
  ''' </summary>
  Private Sub DXButtonHideWatcher_Click() Handles DXButtonHideWatcher.Click
    If Not m_DisableCommandMinimizeWatcher Then
      On Error GoTo LNoXL
      RaiseEvent ShowSimpleProgress()
    End If
LNoXL:
  End Sub

  ''' <summary>
  ''' On repaint, refreshes the graph only while the run is stopping or paused, or when the window
  ''' shows a stopped run.
  ''' </summary>
  Private Sub Form_Paint() Handles Me.Paint
    On Error GoTo LNoXL
    If m_DialogConfiguration = OptimizationProgressMode.Stopping Or _
       m_DialogConfiguration = OptimizationProgressMode.Paused Or _
       m_OptimizationStopMode = True Then
      Call ColorGraph_UpdateUsingTimer()
    End If
LNoXL:
  End Sub

  ''' <summary>
  ''' Makes the watcher topmost, lets the Excel process take the foreground, and hands focus back to
  ''' Excel unless its window is minimized.
  ''' </summary>
  Public Sub OptProgressWindowSmall_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    Call DT.CoreUI.WindowAPI.SetTopmost(Me.Handle, True)
    Call DT.CoreUI.WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
    If DT.CoreUI.WindowAPI.IsMinimized(m_Configuration.ExcelHwnd) = False Then
      Call DT.CoreUI.WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
    End If

    If m_OptimizationStopMode Then
      ' StartPosition must be Manual before Location is set, or the form would not open at the
      ' saved stop-mode location.
      Me.StartPosition = FormStartPosition.Manual 'Ignore form location specified in designer
      Me.Location = m_StoppingInformation.FormLocation
    End If

  End Sub

  ''' <summary>
  ''' Cancels the close while m_PreventClosing is set. Otherwise it drops the graph references and
  ''' disables the update timer so no more ticks arrive. It then clears topmost and returns the
  ''' foreground to Excel.
  ''' </summary>
  Protected Overrides Sub OnClosing(ByVal e As System.ComponentModel.CancelEventArgs)
    If m_PreventClosing Then
      e.Cancel = True
    Else
      MyBase.OnClosing(e)
      m_GraphLastTrials = Nothing
      m_GraphAllTrials = Nothing
      Call DebugLog.WriteText("WATCHER, OptWatcherWindow.Dispose: Set m_Manager = Nothing", False)
      UpdateTimer.Enabled = False
      Call DebugLog.WriteText("WATCHER, OptWatcherWindow.Dispose: Set m_LogServer = Nothing", False)
      Call DT.CoreUI.WindowAPI.SetTopmost(Me.Handle, False)
      Call DT.CoreUI.WindowAPI.AllowSetForegroundWindow(m_Configuration.ExcelProcessID)
      Call DT.CoreUI.WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
    End If
  End Sub

  ''' <summary>
  ''' Each check-button handler raises its command only when neither suppression flag is set. This
  ''' keeps code-driven Checked changes from being treated as user commands.
  ''' </summary>
  Private Sub DXCheckStart_CheckedChange(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles DXCheckButtonStart.CheckedChanged
    If m_DisableEvents Or m_DisableRunPauseStop Then Exit Sub
    RaiseEvent CommandResume_Process()
  End Sub

  Private Sub DXCheckPause_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DXCheckButtonPause.CheckedChanged
    If m_DisableEvents Or m_DisableRunPauseStop Then Exit Sub
    RaiseEvent CommandPause_Process()
  End Sub

  Private Sub DXCheckStop_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles DXCheckButtonStop.CheckedChanged
    If m_DisableEvents Or m_DisableRunPauseStop Then Exit Sub
    RaiseEvent CommandStop_Process(Me)
  End Sub

  ''' <summary>
  ''' Puts the buttons back to match m_DialogConfiguration while m_DisableRunPauseStop blocks their
  ''' command events. When the state is Paused, Pause is checked and the timer is left as it is. In
  ''' any other state the timer is re-enabled, and Start is also checked when Running. Stop is
  ''' always unchecked.
  ''' </summary>
  Friend Sub RunPauseStopButtonsToPreviousState()
    ' Resume Next lets the method reach the line that clears the suppression flag even if a step
    ' before it fails.
    On Error Resume Next
    m_DisableRunPauseStop = True
    If m_DialogConfiguration = OptimizationProgressMode.Running Then
      DXCheckButtonStart.Checked = True
    End If
    If m_DialogConfiguration = OptimizationProgressMode.Paused Then
      DXCheckButtonPause.Checked = True
    Else
      UpdateTimer.Enabled = True
    End If
    DXCheckButtonStop.Checked = False
    m_DisableRunPauseStop = False
    On Error GoTo 0
  End Sub

  ''' <summary>
  ''' Moves focus from any action button to the tab control, so the buttons never keep keyboard
  ''' focus.
  ''' </summary>
  Private Sub ActionButtons_GotFocus(ByVal s As Object, ByVal e As System.EventArgs) _
    Handles DXCheckButtonStop.GotFocus, DXCheckButtonStart.GotFocus, DXCheckButtonPause.GotFocus, DXButtonHideWatcher.GotFocus
    Me.ActiveControl = Me.DXTabControlWatcher
  End Sub

  ''' <summary>
  ''' Updates the help context on every tab change. Unless events are suppressed, it also refreshes
  ''' the graph and records the tab's display name once in the VisitedTabs list of whichever info
  ''' object is active.
  ''' </summary>
  Private Sub TabMain_SelectedChanged(ByVal sender As System.Object, ByVal e As DevExpress.XtraTab.TabPageChangedEventArgs) _
    Handles DXTabControlWatcher.SelectedPageChanged
    On Error GoTo LNoXL
    UpdateHelpContextID()
    If m_DisableEvents = False Then
      Call ColorGraph_UpdateUsingTimer()
      Dim _pageName As String = String.Empty
      Select Case e.Page.Name
        Case DXTabPageProgress.Name
          _pageName = "Progress"
        Case DXTabPageSummary.Name
          _pageName = "Summary"
        Case DXTabPageLog.Name
          _pageName = "Log"
        Case DXTabPageDiversity.Name
          _pageName = "Diversity"
        Case DXTabPagePopulation.Name
          _pageName = "Population"
        Case DXTabPageStoppingOptions.Name
          _pageName = "Stopping Options"
      End Select
      If m_OptimizationStopMode Then
        ' The Contains check keeps each tab name in the list only once, even when a tab is visited
        ' many times.
        If m_StoppingInformation.VisitedTabs.Contains(_pageName) = False Then _
         m_StoppingInformation.VisitedTabs.Add(_pageName)
      Else
        If Not m_ProgressInfo.VisitedTabs.Contains(_pageName) Then _
         m_ProgressInfo.VisitedTabs.Add(_pageName)
      End If
    End If
LNoXL:
  End Sub

  ''' <summary>
  ''' Polling tick. m_StopTimer acts as a guard: any tick that starts while it is True exits at
  ''' once.
  ''' </summary>
  Private Sub TimerUpdate_Timer() Handles UpdateTimer.Tick

    'Code here to check for Stop signal generated by hitting Stop button in dialog
    DebugLog.WriteText(String.Format("WATCHER: entering TimerUpdate_Timer, Me.StopTimer={0}", Me.m_StopTimer), False)
    If m_StopTimer Then Exit Sub
    DebugLog.WriteText("WATCHER: entering TimerUpdate_Timer, past Me.StopTimer check", False)

    On Error Resume Next 'ignore errors talking to XL

    DebugLog.WriteText("TimerUpdate_Timer, past If Not m_Manager.FormsGotInitialized Then m_Manager.InitializeFormsIfReady", False)

    'Test XL for generation of macro requests

    If Not m_Configuration.ConstraintSolverMode Then
      ' The guard is raised while the Excel request handlers run, so a tick that fires during them
      ' exits early and does not process the request again.
      m_StopTimer = True
      RaiseEvent CheckForXLRequestToAskUserAboutSolverAndProcessTheRequest()
      m_StopTimer = False
    End If

    If Not m_Configuration.ConstraintSolverMode Then
      m_StopTimer = True
      RaiseEvent CheckForXLRequestToAskUserWhetherToRunWithPotentiallyInconsistentConstraintsAndProcessTheRequest()
      m_StopTimer = False
    End If

    ' Raised on every tick until m_GotInitializedAfterFirstTrial becomes True.
    If m_GotInitializedAfterFirstTrial = False Then
      RaiseEvent InitializeAfterFirstTrialIfReady()
    End If

    DebugLog.WriteText("TimerUpdate_Timer, past section checking initialization after 1st trial.", False)

    'Tell XL to update screen
    If Not m_ProgressInfo.ProgressMode = OptimizationProgressMode.StopPending Then
      If m_NumberOfTimesToUpdateScreen > 0 Then
        m_NumberOfTimesToUpdateScreen -= 1
        OptSharedXLWatcherUtils.WatcherXLChannel_UpdateScreen = True
      End If
    End If

    DebugLog.WriteText("TimerUpdate_Timer, past section telling XL to update screen.", False)

    'Check if XL population is stopped.  
    Dim xlStoppedOptimization As Boolean = EvLib.EvPopGetRunStatus(ProductContext, m_Configuration.PopHandle) = EvLib.EvRunStatus.Stopped

    DebugLog.WriteText(String.Format("TimerUpdate_Timer, xlStoppedOptimization: {0}", xlStoppedOptimization), False)

    ' While paused, the tick does no window update and no stop handling.
    If m_ProgressInfo.ProgressMode = OptimizationProgressMode.Paused Then

      DebugLog.WriteText("TimerUpdate_Timer: m_ProgressInfo.ProgressMode = OptimizationProgressMode.Paused", False)

    Else

      ' When the population reports Stopped, the guard flag and the disabled timer together end
      ' all further tick processing. Then one full update (True, True) is requested and Excel is
      ' told the timer has stopped. While the run continues, a plain update (False, False) is
      ' requested instead.
      If EvLib.EvPopGetRunStatus(ProductContext, m_Configuration.PopHandle) = EvLib.EvRunStatus.Stopped Then

        DebugLog.WriteText("TimerUpdate_Timer: status is EvRunStatusStopped", False)

        'Set Me.StopTimer = True here to prevent further processing of this
        'timer event
        m_StopTimer = True

        Me.UpdateTimer.Enabled = False 'in DevExpress, this stops the timer

        RaiseEvent ProgressWindowsUpdateRequired(True, True) 'update the window now

        DebugLog.WriteText("TimerUpdate_Timer: updated both dialogs", False)


        ' this is a message to XL
        OptSharedXLWatcherUtils.WatcherXLChannel_WatcherStoppedTimer = True

        DebugLog.WriteText("TimerUpdate_Timer: told Excel that timer has been stopped.", False)

      Else

        RaiseEvent ProgressWindowsUpdateRequired(False, False)

      End If

    End If

    DebugLog.WriteText("WATCHER: exiting TimerUpdate_Timer, past Me.StopTimer check", False)

    On Error GoTo 0

  End Sub 'TimerUpdate_Timer

  ''' <summary>
  ''' Sets both the timer and the guard flag, because the tick handler checks the flag as well as
  ''' relying on the timer being disabled.
  ''' </summary>
  Public Sub StopTimer()
    Me.UpdateTimer.Enabled = False
    m_StopTimer = True
  End Sub

  ''' <summary>
  ''' Reverses StopTimer. Both are needed for ticks to do work again.
  ''' </summary>
  Public Sub ResumeTimer()
    Me.UpdateTimer.Enabled = True
    m_StopTimer = False
  End Sub

  Private Function GetTickCount() As Integer

    'Note: this function is not precise.  Roughly 
    'speaking, tick counts proceed in units of about 
    '55 milleseconds.

    'Retrieves the number of milliseconds that have elapsed 
    'since the system was started. This is intended to be 
    'used for elapsed time determinations 

    'Returns the number of milliseconds since this machine was booted.
    Return Environment.TickCount

  End Function

#End Region

#Region "Form Data"

  ''' <summary>
  ''' Set the stopping options to the form
  ''' </summary>
  Public Sub SetDialogState(ByVal p_Settings As Main.OptStoppingOptions) Implements IOptWatcherWindowStopped.SetDialogState
    ' Restore-original is checked only when the solution to keep is Original. In constraint solver
    ' mode the fixed-seed box is forced on; otherwise its current state is left as it is.
    Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Checked = p_Settings.SolutionToKeep = OptimizerWhichSolution.Original
    PalEnumReportsGenerateIn.SelectedEnum = p_Settings.ReportsGenerateIn
    PalTLPCheckEditOptimizationSummary.Checked = p_Settings.AtEndGenerateOptimizationSummary
    PalTLPCheckEditLogAllTrials.Checked = p_Settings.AtEndWriteLogOfAllTrials
    PalTLPCheckEditLogProgressSteps.Checked = p_Settings.AtEndWriteLogOfProgressSteps
    If Me.m_Configuration.ConstraintSolverMode Then
      PalTLPCheckEditConstraintSolverSeed.Checked = True
    End If
  End Sub

  ''' <summary>
  ''' Get the form settings to the stopping options passed to the method
  ''' </summary>
  ''' <param name="p_Settings">The settings object to populate</param>
  Public Sub GetDialogState(ByVal p_Settings As Main.OptStoppingOptions) Implements IOptWatcherWindowStopped.GetDialogState
    ' Reverse of SetDialogState. A checked box gives Original and an unchecked box gives Best. So
    ' a setting that started as Last comes back as Best.
    p_Settings.SolutionToKeep = If(PalTLPCheckEditRestoreOriginalAdjustableCellValues.Checked, OptimizerWhichSolution.Original, OptimizerWhichSolution.Best)
    p_Settings.ReportsGenerateIn = CType(PalEnumReportsGenerateIn.SelectedEnum, DT.Reporting.ReportExcelWorkbookType)
    p_Settings.AtEndGenerateOptimizationSummary = PalTLPCheckEditOptimizationSummary.Checked
    p_Settings.AtEndWriteLogOfAllTrials = PalTLPCheckEditLogAllTrials.Checked
    p_Settings.AtEndWriteLogOfProgressSteps = PalTLPCheckEditLogProgressSteps.Checked
    p_Settings.StopConstraintSolver_FixedSeed = PalTLPCheckEditConstraintSolverSeed.Checked
  End Sub

  ''' <summary>
  ''' Configure the stopping options tab based on the type of run we are monitoring
  ''' </summary>
  Private Sub StoppingOptionsTab_Configure()
    ' Any analysis type other than Standard is configured as an EF run.
    If Me.m_Configuration.AnalysisType = OptimizerAnalysisType.Standard Then
      Me.StoppingOptionsTab_Configuration_Standard()
    Else
      Me.StoppingOptionsTab_Configuration_EF()
    End If
  End Sub

  ''' <summary>
  ''' Configure the stopping options tab based on a standard optimization run
  ''' </summary>
  Private Sub StoppingOptionsTab_Configuration_Standard()
    ' Builds the status message and the restore-original option from the stopping snapshot, with
    ' events suppressed. If there are valid trials and the best trial is number 1, the original
    ' values are selected and locked. If the best trial is a later one, the option is unchecked
    ' and can be changed. With no valid trials, the original values are selected and locked.
    Dim AllConstraintsMet As Boolean
    ' An error jumps to LExit, so m_DisableEvents is still reset to False.
    On Error GoTo LExit

    m_DisableEvents = True
    Dim selectOriginalValues As Boolean
    Dim enableOriginalValues As Boolean
    Dim statusMessage As String
    If Me.m_StoppingInformation.NumValidTrials > 0 Then
      If m_StoppingInformation.BestTrialNumber = 1 Then
        statusMessage = Me.localizer.MiscText("StopStatusMessageBest", Nothing, Nothing, Nothing)
        If AllConstraintsMet Then statusMessage = String.Format("{0}  {1}", statusMessage, Me.localizer.MiscText("StopStatusMessageAllTheConstraintsAreMet", Nothing, Nothing, Nothing))
        selectOriginalValues = True
        enableOriginalValues = False
      Else
        statusMessage = Me.localizer.MiscText("StopStatusMesageBestSolutionPlacedInWorkbook", Nothing, Nothing, Nothing)
        selectOriginalValues = False
        enableOriginalValues = True
      End If
      ' In constraint solver mode, all constraints count as met only when the best value equals
      ' the constraint count. For example, 4 constraints with a best value of 4.
      If Me.m_Configuration.ConstraintSolverMode Then
        AllConstraintsMet = Me.m_Configuration.NumConstraints = m_StoppingInformation.BestValue
      Else
        AllConstraintsMet = Me.m_Configuration.NumConstraints > 0
      End If
      If AllConstraintsMet Then statusMessage = String.Format("{0}  {1}", statusMessage, Me.localizer.MiscText("StopStatusMessageAllTheConstraintsAreMet", Nothing, Nothing, Nothing))
    Else
      statusMessage = Me.localizer.MiscText("StopStatusMessageNoSolutionMeetingConstraints", Nothing, Nothing, Nothing)
      selectOriginalValues = True
      enableOriginalValues = False
    End If

    Me.PalTLPLabelOptimizationCompletedLegend.Text = statusMessage

    Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Enabled = enableOriginalValues
    Me.PalTLPCheckEditRestoreOriginalAdjustableCellValues.Checked = selectOriginalValues
    Me.PalTLPLabelRestorOriginalValuesLegend.Enabled = enableOriginalValues
    ' The log of all trials can be chosen only if any trial ran. The progress-step log needs at
    ' least one valid trial.
    Me.PalTLPCheckEditLogAllTrials.Enabled = m_StoppingInformation.NumTrialsDone > 0
    Me.PalTLPCheckEditLogProgressSteps.Enabled = m_StoppingInformation.NumValidTrials > 0
LExit:
    m_DisableEvents = False
  End Sub

  ''' <summary>
  ''' Configure the stopping options tab based on a Watcher from an EF run
  ''' </summary>
  Private Sub StoppingOptionsTab_Configuration_EF()
    ' Counts the EF steps whose log has at least one progress step. For example, if 3 of 5 final
    ' steps have logged progress, "3" is passed to the message along with the count of initial
    ' constraining values.
    Dim ProgressStepCount As Integer
    For i As Integer = 0 To Me.m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Final.Count - 1
      If OptSharedXLWatcherUtils.Log_EFGetProgressStepCount(Me.Context, Me.m_Configuration.LogPath, i) > 0 Then
        ProgressStepCount += 1
      End If
    Next
    Dim StatusMessage As String
    StatusMessage = Me.localizer.MiscText("EFStoppingStatus", CStr(ProgressStepCount), CStr(Me.m_Configuration.EFCollectionOfConstrainingValues_OptimizationOrder_Initial.Count), Nothing)
    Me.PalTLPLabelOptimizationCompletedLegend.Text = StatusMessage
    ' Rows 2 and 3 of the stopping-options layout are hidden for EF runs.
    Dim HideRowsInTableLayout As New List(Of Integer)({2, 3})
    OptSharedXLWatcherUtils.HideTableLayoutRows(Me.TableLayoutPanelStoppingOptions, HideRowsInTableLayout)
  End Sub

#End Region

End Class
