' Shows a topmost progress window for a simulation that runs alongside an Excel window. The
' constructor restores the saved position and sets the captions, and each UpdateTimer tick calls
' UpdateWindow, which refreshes a ProgressInformation snapshot and copies it into the progress
' bar, the text boxes and the worker grid. User actions (the start, pause and stop check buttons,
' the settings handlers, NumLock and a Ctrl+right-click) call RskLib or toggle flags, then call
' UpdateWindow(True) to redo the layout and button states. m_PreventEvents is held while code
' changes the check buttons, so their CheckedChanged handlers ignore those programmatic changes.
' On closing, the position and the CPU monitor choice go back to the registry and the foreground
' returns to Excel.
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports System.ComponentModel

Friend Class ProgressWindow
    Inherits GalvatorForm
    ''' <summary>
    ''' Startup data holding the Excel window handle, its process ID and the mode flags; it is read
    ''' throughout and never replaced after construction.
    ''' </summary>
    Private m_Configuration As ProgressWindowStartupConfiguration
    Private m_ProgressInfo As ProgressInformation
    ''' <summary>
    ''' True while the CPU monitor grid is shown; the settings handler toggles it, and OnClosing
    ''' saves its inverse as the suppress flag.
    ''' </summary>
    Private m_DisplayCPUMonitor As Boolean
    Private m_DisplayDebugging As Boolean = False
    ''' <summary>
    ''' Set while code itself changes controls, so the CheckedChanged handlers don't mistake a
    ''' programmatic change for a user click.
    ''' </summary>
    Private m_PreventEvents As Boolean = False
    ''' <summary>
    ''' Once true, the single-CPU recommendation is not evaluated again; it starts true when the
    ''' configuration says never to show it.
    ''' </summary>
    Private m_MultipleCPUWarningStateDetermined As Boolean = False

    Public Sub New(p_Configuration As ProgressWindowStartupConfiguration)
        MyBase.New(Globals.g_ProductContext)
        m_Configuration = p_Configuration
        ExcelParentHwnd = m_Configuration.ExcelHwnd
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        Dim l_SerializedInformation = SerializedInformation.ReadFromRegistry()

        ' Manual positioning is required, otherwise WinForms would ignore the Location assigned
        ' below.
        StartPosition = FormStartPosition.Manual
        Dim l_Location As Point = l_SerializedInformation.Location
        ' Screen.FromPoint returns the nearest screen when the point lies on none, so testing that
        ' screen's Bounds detects a saved point that is off every screen.
        If Not l_Location.IsEmpty AndAlso Not Screen.FromPoint(l_Location).Bounds.Contains(l_Location) Then
            ' There are saved screen coordinates - but the location is NOT contained on *any* screen
            ' This could happen if the current configuration is a "Remote Desktop" and the screen resolution is less than it was when the location was saved
            l_Location = Point.Empty
        End If
        ' An empty point means no saved position, since OnClosing stores Point.Empty when the
        ' window sat at its default spot; either way it falls back to the bottom-left of Excel's
        ' monitor.
        If l_Location.IsEmpty Then
            l_Location = DefaultFormLocation()
        End If
        Location = l_Location

        m_ProgressInfo = New ProgressInformation(Localizer)
        ' The NumberOfCPUs is determined in the constructor of ProgresInformation
        m_DisplayCPUMonitor = (m_ProgressInfo.NumberOfCPUs > 1) And Not l_SerializedInformation.SuppressCPUMonitor
        If m_ProgressInfo.NumberOfCPUs <= 1 Then
            Localizer.SetWindowCaption("SingleCPU", Nothing, Nothing, Nothing)
        Else
            Localizer.SetWindowCaption("MultipleCPU", CStr(m_ProgressInfo.NumberOfCPUs), Nothing, Nothing)
        End If
        ' What-if runs pass the "WhatIfAnalysis" key for the iteration, simulation and rate
        ' labels; other runs pass Nothing in that position.
        If m_Configuration.IsWhatIfAnalysis Then
            Localizer.SetControlText(PalLabelIterations, "WhatIfAnalysis", Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(PalLabelSimulations, "WhatIfAnalysis", Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(PalLabelItersPerSecond, "WhatIfAnalysis", Nothing, Nothing, Nothing, Nothing)
        Else
            Localizer.SetControlText(PalLabelIterations, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(PalLabelSimulations, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(PalLabelItersPerSecond, Nothing, Nothing, Nothing, Nothing, Nothing)
        End If
        Localizer.SetControlText(PalLabelRuntime, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlTooltip(DXPictureMultipleCPUMessage, Nothing, Nothing, Nothing, Nothing)

        Localizer.SetControlTooltip(DXCheckButtonStartSimulation, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlTooltip(DXCheckButtonPauseSimulation, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetControlTooltip(DXCheckButtonStopSimulation, Nothing, Nothing, Nothing, Nothing)
        ApplySVGButtonImage(DXPictureMultipleCPUMessage, SVGButtonImage.Lightbulb, 16)
        ApplySVGButtonImage(DXCheckButtonStartSimulation.ImageOptions, SVGButtonImage.StartSimulation, 16)
        ApplySVGButtonImage(DXCheckButtonPauseSimulation.ImageOptions, SVGButtonImage.PauseSimulation, 16)
        ApplySVGButtonImage(DXCheckButtonStopSimulation.ImageOptions, SVGButtonImage.StopSimulation, 16)
        InitializeStandardDropDownButton(DXDropDownButtonSettings, StandardDropDownButton.Settings, Nothing)

        ' The lightbulb recommendation stays hidden until UpdateWindow has watched a running
        ' simulation for more than 15 seconds.
        DXPictureMultipleCPUMessage.Visible = False
        ' The grid is bound to the worker data only on multi-CPU machines; with one CPU
        ' m_DisplayCPUMonitor is False, so the grid panel appears only if debugging is switched
        ' on.
        If m_ProgressInfo.NumberOfCPUs > 1 Then
            GridCPUMonitor_Initialize()
        End If
        ' Putting focus on the progress bar keeps it off the display text boxes, which
        ' TextBoxGotFocus also clears.
        ActiveControl = DXProgress
        If m_Configuration.NeverDisplayMultiCPURecommendation Then
            m_MultipleCPUWarningStateDetermined = True
        End If
        ' Passing True forces the first layout and button pass whatever the current mode is.
        UpdateWindow(True)
    End Sub
    Private Sub SimulationProgressWindow_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Makes the window topmost, then allows the Excel process to take the foreground and hands
        ' it back to Excel unless Excel is minimized.
        WindowAPI.SetTopmost(Handle, True)
        WindowAPI.AllowSetForegroundWindow(m_Configuration.ProcessID)
        If Not WindowAPI.IsMinimized(m_Configuration.ExcelHwnd) Then
            WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
        End If
    End Sub
    Protected Overrides Sub OnClosing(e As CancelEventArgs)
        MyBase.OnClosing(e)
        ' The timer stops first so that no tick runs UpdateWindow while the form is closing.
        UpdateTimer.Enabled = False
        ' An open settings drop-down is dismissed with Escape before the window goes away.
        If DXDropDownButtonSettings.IsOpened Then
            SendKeys.SendWait("{ESC}")
        End If
        Dim l_Location As Point = Me.Location
        ' Storing Empty for the default spot makes the next window follow Excel's monitor. For
        ' example, with a working area whose left is 0 and bottom is 1040 and a form height of
        ' 200, the default is (0, 840); a form left there saves Point.Empty.
        If l_Location = DefaultFormLocation() Then
            l_Location = Point.Empty
        End If

        ' The suppress flag is True only when a multi-CPU machine had the monitor hidden; a
        ' single-CPU machine always saves False.
        Dim l_SerializedInformation As New SerializedInformation(l_Location, (m_ProgressInfo.NumberOfCPUs > 1) And Not m_DisplayCPUMonitor)
        l_SerializedInformation.WriteToRegistry()

        ' Drops topmost and returns the foreground to Excel so that focus doesn't stay with a
        ' closing window.
        WindowAPI.SetTopmost(Handle, False)
        WindowAPI.AllowSetForegroundWindow(m_Configuration.ProcessID)
        WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
    End Sub
    ''' <summary>
    ''' Places the form's bottom edge on the bottom of the working area of the monitor that holds
    ''' Excel, using the current Height.
    ''' </summary>
    Private Function DefaultFormLocation() As Point
        Dim l_Monitor As Screen = Screen.FromHandle(m_Configuration.ExcelHwnd)
        Dim l_MonitorArea As Rectangle = l_Monitor.WorkingArea
        Return New Point(l_MonitorArea.Left, l_MonitorArea.Bottom - Height)
    End Function
    Private Sub UpdateWindow(p_IncludeInterfaceStateChanges As Boolean)
        Static l_CurrentMode As SimulationProgressMode = SimulationProgressMode.Initializing
        Try
            ' Held for the whole update because UpdateButtons changes Checked states; Finally
            ' clears it even when an exception occurs.
            m_PreventEvents = True
            m_ProgressInfo.Update()
            ' The layout and button pass runs on forced calls and whenever the mode differs from
            ' l_CurrentMode.
            If p_IncludeInterfaceStateChanges Or l_CurrentMode <> m_ProgressInfo.ProgressMode Then
                ' Debugging shares the wide CPU monitor panel. The width is that panel's right
                ' edge plus the root panel's left margin on both sides; for example left 10, width
                ' 300 and margin 8 give 326.
                Dim l_DXPanelCurrentlyDisplayed As PanelControl = If(m_DisplayCPUMonitor Or m_DisplayDebugging, DXPanelCPUMonitor, DXPanelSimple)
                ClientSize = New Size(l_DXPanelCurrentlyDisplayed.Left + l_DXPanelCurrentlyDisplayed.Width + 2 * DXPanelRoot.Left, ClientSize.Height)

                DXMemoDebuggingInfo.Visible = m_DisplayDebugging
                ' The memo and the grid sit in the same panel, and debugging takes precedence over
                ' the grid.
                DXGridCPUMonitor.Visible = m_DisplayCPUMonitor And Not m_DisplayDebugging
                UpdateButtons(m_ProgressInfo.ProgressMode)
            End If
            ' The recommendation is decided once, after more than 15 seconds of running: it shows
            ' only for a single CPU with an estimated total above 60 seconds. For example, 16
            ' seconds in with a 90-second estimate on one CPU shows it; any other result hides it
            ' for the rest of the run.
            If Not m_MultipleCPUWarningStateDetermined AndAlso m_ProgressInfo.ProgressMode = SimulationProgressMode.Running Then
                If m_ProgressInfo.ElapsedRunTime.TotalSeconds > 15 Then
                    DXPictureMultipleCPUMessage.Visible = (m_ProgressInfo.NumberOfCPUs = 1) AndAlso (m_ProgressInfo.EstimatedRunTime.TotalSeconds > 60)
                    m_MultipleCPUWarningStateDetermined = True
                End If
            End If

            ' Rounds up, so 0.2 percent displays as 1 and 99.1 displays as 100.
            DXProgress.Position = CInt(Math.Ceiling(m_ProgressInfo.PercentComplete))
            DXProgress.Refresh()
            ' The counters are zero-based and 1 is added for display; for example
            ' CurrentSimulation 0 with MaxSimulations 3 reads as 1 and 3.
            Localizer.SetControlText(DXTextSimulations, Nothing, Format(m_ProgressInfo.CurrentSimulation + 1, "N0"), Format(m_ProgressInfo.MaxSimulations, "N0"), Nothing, Nothing)
            ' Auto mode has no fixed iteration total, so only the current iteration is passed.
            If m_Configuration.AutoNumIterations Then
                Localizer.SetControlText(DXTextIterations, "AutoMode", Format(m_ProgressInfo.CurrentIteration + 1, "N0"), Nothing, Nothing, Nothing)
            Else
                Localizer.SetControlText(DXTextIterations, "StandardMode", Format(m_ProgressInfo.CurrentIteration + 1, "N0"), Format(m_ProgressInfo.MaxIterations, "N0"), Nothing, Nothing)
            End If
            DXTextRuntime.Text = DetermineRuntimeText()
            DXTextItersPerSec.Text = DetermineIterationPerSecondText()
            ' The grid is refreshed only while it is visible, and never while the debugging memo
            ' replaces it.
            If m_DisplayDebugging Then
                DXMemoDebuggingInfo.Text = m_ProgressInfo.DebugText
            ElseIf m_DisplayCPUMonitor Then
                GridCPUMonitor_Update()
            End If
            ' On forced updates during a run, the foreground goes back to Excel unless Excel is
            ' minimized.
            If p_IncludeInterfaceStateChanges Then
                WindowAPI.AllowSetForegroundWindow(m_Configuration.ProcessID)
                If m_ProgressInfo.ProgressMode = SimulationProgressMode.Running Then
                    If Not WindowAPI.IsMinimized(m_Configuration.ExcelHwnd) Then
                        WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are shown in the debugging memo instead of escaping the timer tick; they
            ' are visible only while debugging is on.
            DXMemoDebuggingInfo.Text = "Exception in Update Code = " & ex.Message
        Finally
            If p_IncludeInterfaceStateChanges Then
                Refresh()
            End If
            m_PreventEvents = False
        End Try
    End Sub
    Private Sub UpdateButtons(p_Mode As SimulationProgressMode)
        ' Saves the caller's flag and restores it afterwards, so calls from inside UpdateWindow
        ' leave it set and calls from the stop handler leave it as it was.
        Dim l_PreventEvents As Boolean = m_PreventEvents
        m_PreventEvents = True
        ' At most one button is checked per mode. During StopPending only Stop stays enabled and
        ' checked; at Completed none is checked and all are disabled.
        DXCheckButtonStartSimulation.Checked = (p_Mode = SimulationProgressMode.Running)
        DXCheckButtonPauseSimulation.Checked = (p_Mode = SimulationProgressMode.Paused)
        DXCheckButtonStopSimulation.Checked = (p_Mode = SimulationProgressMode.StopPending)
        DXCheckButtonStartSimulation.Enabled = (p_Mode <> SimulationProgressMode.StopPending) And (p_Mode <> SimulationProgressMode.Completed)
        DXCheckButtonPauseSimulation.Enabled = (p_Mode <> SimulationProgressMode.StopPending) And (p_Mode <> SimulationProgressMode.Completed)
        DXCheckButtonStopSimulation.Enabled = (p_Mode <> SimulationProgressMode.Completed)
        m_PreventEvents = l_PreventEvents
    End Sub

    Private Function DetermineRuntimeText() As String
        Try
            ' The text is empty outside Running and Paused. In auto mode it shows elapsed time
            ' only, and any exception yields empty text.
            If m_ProgressInfo.ProgressMode <> SimulationProgressMode.Running AndAlso m_ProgressInfo.ProgressMode <> SimulationProgressMode.Paused Then
                Return ""
            End If
            If m_Configuration.AutoNumIterations Then
                Return Risk.Main.OptUtilsGeneral.StandardTimeSpanText(m_ProgressInfo.ElapsedRunTime)
            Else
                Dim l_EstimatedRuntimeHours As Double = m_ProgressInfo.EstimatedRunTime.TotalHours
                ' Estimates of 10 hours or more switch to decimal hours, for example 2.5 of 12.0;
                ' shorter runs show elapsed against estimate, or elapsed alone while the estimate
                ' is still zero ticks.
                If l_EstimatedRuntimeHours >= 10 Then
                    Dim l_CompletedHours As Double = m_ProgressInfo.ElapsedRunTime.TotalHours
                    Return Localizer.MiscText("RuntimeText_Hours", Format(l_CompletedHours, "F1"), Format(l_EstimatedRuntimeHours, "F1"), Nothing)
                Else
                    If m_ProgressInfo.EstimatedRunTime.Ticks > 0 Then
                        Return Localizer.MiscText("RuntimeText_Standard", Risk.Main.OptUtilsGeneral.StandardTimeSpanText(m_ProgressInfo.ElapsedRunTime), Risk.Main.OptUtilsGeneral.StandardTimeSpanText(m_ProgressInfo.EstimatedRunTime), Nothing)
                    Else
                        Return Risk.Main.OptUtilsGeneral.StandardTimeSpanText(m_ProgressInfo.ElapsedRunTime)
                    End If
                End If
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Private Function DetermineIterationPerSecondText() As String
        Try
            Dim l_Value As Double = m_ProgressInfo.IterationsPerSecond
            ' NaN gives blank text. Above 100 the value is rounded to a whole number with group
            ' separators (1234.6 gives 1,235). Above 0.1 it keeps one decimal (3.46 gives 3.5).
            ' Anything else, including zero, reads "< 0.1".
            If Double.IsNaN(l_Value) Then
                Return ""
            ElseIf l_Value > 100 Then
                Return Format(Math.Round(l_Value, 0), "N0")
            ElseIf l_Value > 0.1 Then
                Return CStr(Math.Round(l_Value, 1))
            Else
                Return "< " & CStr(0.1)
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function

    Private Sub DXCheckButtonStartSimulation_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonStartSimulation.CheckedChanged
        If Not m_PreventEvents Then
            ' The mode is read again before acting, so resume is sent only when actually paused;
            ' clicking while running just lets UpdateWindow(True) restore the button states.
            m_ProgressInfo.Update()
            If m_ProgressInfo.ProgressMode = SimulationProgressMode.Paused Then
                SetPauseState(PauseState.None)
            End If
            UpdateWindow(True)
        End If
    End Sub
    Private Sub DXCheckButtonPauseSimulation_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonPauseSimulation.CheckedChanged
        If Not m_PreventEvents Then
            ' A pause is requested only from Running; in any other mode the forced update simply
            ' restores the buttons.
            m_ProgressInfo.Update()
            If m_ProgressInfo.ProgressMode = SimulationProgressMode.Running Then
                SetPauseState(PauseState.StandardPause) ' Windows it's Optimizer called it "Manual Pause" - but everyone else would called it "Standard Pause"
            End If
            UpdateWindow(True)
        End If
    End Sub
    Private Sub DXCheckButtonStopSimulation_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonStopSimulation.CheckedChanged
        If Not m_PreventEvents Then
            m_ProgressInfo.Update()
            Dim l_OriginalState As SimulationProgressMode = m_ProgressInfo.ProgressMode
            Select Case l_OriginalState
                ' A click while a stop is already pending is ignored apart from the refresh below.
                Case SimulationProgressMode.StopPending ' Do nothing
                Case Else
                    If l_OriginalState <> SimulationProgressMode.Paused Then
                        SetPauseState(PauseState.StandardPause) ' Windows it's Optimizer called it "Manual Pause" - but everyone else would called it "Standard Pause" - We'll pause before before so the message box doesn't get obscured by the time we display it.
                    End If
                    UpdateButtons(SimulationProgressMode.StopPending)
                    ' Stopped so that ticks during the modal query can't run UpdateWindow and
                    ' overwrite the StopPending button state.
                    UpdateTimer.Enabled = False
                    ' Kept topmost so the query's owner stays above other windows while it waits
                    ' for an answer.
                    TopMost = True
                    Dim l_Result As Boolean = g_ProductContext.DisplayFormYesNoQuery(Me, Localizer.Message("StopSimulationQuery", Nothing, Nothing, Nothing), Nothing, Nothing)
                    WindowAPI.SetForegroundWindow(m_Configuration.ExcelHwnd, False)
                    UpdateTimer.Enabled = True
                    If l_Result Then
                        SetPauseState(PauseState.None) ' If we don't do this, then we'll "pause" in C code at the end of the current iteration and StopSimulation will not be acted upon.
                        RskLib.RSK4_StopSimulation(g_HVars, 1, 1)
                        m_ProgressInfo.StopInitiated()
                    Else
                        SetPauseState(If(l_OriginalState = SimulationProgressMode.Paused, PauseState.StandardPause, PauseState.None)) ' If the user was "paused" before hitting stop - then set the state back to paused.
                    End If
            End Select
            UpdateWindow(True)
        End If
    End Sub
    Private Sub SettingsMenu_CPUMonitor(sender As Object, e As EventArgs)
        ' Flips the monitor; the forced update resizes the form to the wide or simple panel.
        m_DisplayCPUMonitor = Not m_DisplayCPUMonitor
        UpdateWindow(True)
    End Sub
    Private Sub SettingsMenu_MinimizeExcel(sender As Object, e As EventArgs)
        Dim l_Minimized As Boolean = WindowAPI.IsMinimized(m_Configuration.ExcelHwnd)
        ' Keeps an existing pause and ORs in the minimize or unminimize flag, so changing Excel's
        ' window state does not clear a pause.
        Dim l_PauseState As PauseState = If(m_ProgressInfo.ProgressMode = SimulationProgressMode.Paused, PauseState.StandardPause, PauseState.None)
        l_PauseState = l_PauseState Or (If(l_Minimized, PauseState.UnminimizeExcel, PauseState.MinimizeExcel))
        SetPauseState(l_PauseState)
        UpdateWindow(True)
    End Sub
    Private Sub SettingsMenu_ShowExcelRecalculations(sender As Object, e As EventArgs)
        ' Sends 0 when recalculations are currently shown and 1 otherwise, the opposite of the
        ' current state.
        RskLib.RSK5_SetScreenUpdateFlag(g_HVars, If(m_ProgressInfo.ShowExcelRecalculations, 0, 1))
        UpdateWindow(True)
    End Sub
    Private Sub SettingsMenu_LiveUpdate(sender As Object, e As EventArgs)
        ' Sends -2 when result windows currently update and 0 otherwise, based on the current
        ' state.
        RskLib.RSK5_SetRealTimeResultsPeriod(g_HVars, If(m_ProgressInfo.UpdateResultWindows, -2, 0))
        UpdateWindow(True)
    End Sub

    Private Sub GridCPUMonitor_Initialize()
        ' The grid is bound directly to the worker list; GridCPUMonitor_Update only refreshes it,
        ' so this list must remain the data source.
        DXGridCPUMonitor.DataSource = m_ProgressInfo.WorkerInformation
        GridColumnProcessName.Caption = Localizer.GridColumnHeader(DXGridCPUMonitor, "Name", Nothing, Nothing, Nothing)
        GridColumnStatus.Caption = Localizer.GridColumnHeader(DXGridCPUMonitor, "Status", Nothing, Nothing, Nothing)
        GridColumnIterationsCompleted.Caption = Localizer.GridColumnHeader(DXGridCPUMonitor, "Iterations", Nothing, Nothing, Nothing)
    End Sub
    Private Sub GridCPUMonitor_Update()
        DXGridCPUMonitor.RefreshDataSource()
    End Sub

    Private Sub DXProgress_CustomDisplayText(sender As Object, e As CustomDisplayTextEventArgs) Handles DXProgress.CustomDisplayText
        ' StopPending and Completed show no percentage; any mode not listed falls back to its enum
        ' name.
        Select Case m_ProgressInfo.ProgressMode
            Case SimulationProgressMode.Initializing
                e.DisplayText = Localizer.MiscText("ProgressInitializing", CStr(e.Value), Nothing, Nothing)
            Case SimulationProgressMode.Running
                e.DisplayText = Localizer.MiscText("ProgressRunning", CStr(e.Value), Nothing, Nothing)
            Case SimulationProgressMode.Paused
                e.DisplayText = Localizer.MiscText("ProgressPaused", CStr(e.Value), Nothing, Nothing)
            Case SimulationProgressMode.StopPending
                e.DisplayText = Localizer.MiscText("ProgressStopPending", Nothing, Nothing, Nothing)
            Case SimulationProgressMode.Stopping
                e.DisplayText = Localizer.MiscText("ProgressStopping", CStr(e.Value), Nothing, Nothing)
            Case SimulationProgressMode.Completed
                e.DisplayText = Localizer.MiscText("ProgressCompleted", Nothing, Nothing, Nothing)
            Case Else
                e.DisplayText = m_ProgressInfo.ProgressMode.ToString
        End Select
    End Sub

    Private Sub UpdateTimer_Tick(sender As Object, e As EventArgs) Handles UpdateTimer.Tick
        UpdateWindow(False)
    End Sub

    Private Sub TextBoxGotFocus(sender As Object, e As EventArgs) Handles DXTextIterations.GotFocus, DXTextItersPerSec.GotFocus, DXTextRuntime.GotFocus, DXTextSimulations.GotFocus
        ' Clearing ActiveControl keeps the caret out of the display text boxes.
        ActiveControl = Nothing
    End Sub

    Private Sub SetPauseState(p_PauseState As PauseState)
        RskLib.RSK5_SetRealTimeResultsPause(g_HVars, p_PauseState)
    End Sub

    Private Sub ProgressWindow_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' NumLock sends the same inverted screen-update flag as the settings handler, after
        ' refreshing the snapshot so the inversion uses the current state.
        If e.KeyCode = Keys.NumLock Then
            m_ProgressInfo.Update()
            RskLib.RSK5_SetScreenUpdateFlag(g_HVars, If(m_ProgressInfo.ShowExcelRecalculations, 0, 1))
        End If
    End Sub
    Private Sub DXDropDownButtonSettings_Click(sender As Object, e As MouseEventArgs) Handles DXDropDownButtonSettings.MouseUp
        ' Ctrl+right-click on the settings button toggles the debugging memo in place of the CPU
        ' grid.
        If e.Button = MouseButtons.Right And My.Computer.Keyboard.CtrlKeyDown Then
            m_DisplayDebugging = Not m_DisplayDebugging
            UpdateWindow(True)
        End If
    End Sub
End Class
