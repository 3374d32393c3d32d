' Turns the toolbar, the settings and export menus, the iteration spin edit and an animation timer
' into events on ISummaryGraphWindow, leaving the graph work to the listeners. UpdateWindowState
' copies the display mode, current iteration and enable flags from the shared
' SummaryGraphWindowConfiguration into the controls. It sets m_PreventEvents while doing so, so
' that the control changes it makes don't come back as user events. SetTimerState decides whether
' the animation timer runs, and the timer raises GraphAnimationTick. The iteration spin edit
' raises CurrentIterationChanged twice, once before the change and once after.
Imports System.ComponentModel
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Graphing
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

''' <summary>
''' Result window for summary graphs, whose configuration is read as a
''' SummaryGraphWindowConfiguration.
''' </summary>
Public Class SummaryGraphWindow
    Inherits ResultGraphWindow
    Implements ISummaryGraphWindow

    ''' <summary>
    ''' The events are Private but implement the interface, so listeners can only subscribe through
    ''' an ISummaryGraphWindow reference.
    ''' </summary>
    Private Event GraphChanged(ByVal p_DisplayModeOptions As SummaryGraphWindowDisplayMode) Implements ISummaryGraphWindow.GraphChanged
    Private Event ActiveSimulationChanged(ByVal p_SimulationIndex As Integer) Implements ISummaryGraphWindow.ActiveSimulationChanged
    Private Event DisplayFilterDialog() Implements ISummaryGraphWindow.DisplayFilterDialog
    Private Event DisplayGraphFormattingOptions() Implements ISummaryGraphWindow.DisplayGraphFormattingOptions
    Private Event ResetSettingsToDefaults() Implements ISummaryGraphWindow.ResetSettingsToDefaults
    Private Event DisplayModeChanged(ByVal p_DisplayMode As SummaryGraphWindowDisplayMode) Implements ISummaryGraphWindow.DisplayModeChanged
    Private Event SwitchedShowSimulationPath() Implements ISummaryGraphWindow.SwitchedShowSimulationPath
    Private Event SwitchedGraphAnimation() Implements ISummaryGraphWindow.SwitchedGraphAnimation
    Private Event GraphAnimationTick() Implements ISummaryGraphWindow.GraphAnimationTick
    ''' <summary>
    ''' ByRef lets a handler replace the proposed iteration during the pre-event, and p_IsPreEvent
    ''' tells that proposal apart from the final notification.
    ''' </summary>
    Private Event CurrentIterationChanged(ByRef p_CurrentIteration As Integer, p_IsPreEvent As Boolean) Implements ISummaryGraphWindow.CurrentIterationChanged
    Private Event AddResults() Implements ISummaryGraphWindow.AddResults
    Private Event ReplaceResults() Implements ISummaryGraphWindow.ReplaceResults
    Private Event DisplaySummaryGraphManager() Implements ISummaryGraphWindow.DisplaySummaryGraphManager
    Private Event CopyDataToClipboard() Implements ISummaryGraphWindow.CopyDataToClipboard
    Private Event ExportDataToExcel() Implements ISummaryGraphWindow.ExportDataToExcel

    ''' <summary>
    ''' Re-entrancy guard: while True, the mode buttons, the spin edit's EditValueChanging and the
    ''' timer tick raise nothing.
    ''' </summary>
    Private m_PreventEvents As Boolean = False
    ''' <summary>
    ''' Local toggle that starts True and is flipped from the settings menu; together with the
    ''' configuration flags it gates animation and the iteration controls.
    ''' </summary>
    Private m_ShowSimulationPath As Boolean = True
    ''' <summary>
    ''' Last animation state that was reported, so SwitchedGraphAnimation fires only on a
    ''' transition.
    ''' </summary>
    Private m_GraphAnimationIsOn As Boolean
    ''' <summary>
    ''' Last iteration this window accepted; UpdateWindowState compares it with the configuration to
    ''' avoid rewriting the spin edit when nothing changed.
    ''' </summary>
    Private m_CurrentIteration As Integer

    Public Sub New(p_Context As RiskContext)
        ' WindowConfiguration casts the base's configuration back to
        ' SummaryGraphWindowConfiguration, so the base must keep a configuration of that type,
        ' like the one created here.
        MyBase.New(p_Context, New SummaryGraphWindowConfiguration())
        InitializeComponent()

        'Set the display icons for the check buttons in the button bar
        InitializeCheckButton(Me.DXCheckButtonSummaryTrend, SVGButtonImage.SummaryTrendGraph, Me.Localizer.ControlToolTip(Me.DXCheckButtonSummaryTrend, Nothing, Nothing, Nothing, Nothing))
        InitializeCheckButton(Me.DXCheckButtonSummaryBoxPlot, SVGButtonImage.SummaryBoxPlot, Me.Localizer.ControlToolTip(Me.DXCheckButtonSummaryBoxPlot, Nothing, Nothing, Nothing, Nothing))
        InitializeCheckButton(Me.DXCheckButtonSummaryLetterValue, SVGButtonImage.SummaryLetterValue, Me.Localizer.ControlToolTip(Me.DXCheckButtonSummaryLetterValue, Nothing, Nothing, Nothing, Nothing))
        InitializeCheckButton(Me.DXCheckButtonAnimateGraph, SVGButtonImage.Play, Me.Localizer.ControlToolTip(Me.DXCheckButtonAnimateGraph, Nothing, Nothing, Nothing, Nothing))

        'Set the Tooltips for the drop-down buttons
        Me.DXDropDownButtonOverlays.ToolTip = Me.Localizer.ControlToolTip(Me.DXDropDownButtonOverlays, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Public ReadOnly Property GraphControl As GraphControl Implements ISummaryGraphWindow.GraphControl
        Get
            Return GraphCtrl
        End Get
    End Property

    ''' <summary>
    ''' Shadows replaces the base property with a typed one, and it still implements the interface
    ''' member despite being Private.
    ''' </summary>
    Private Shadows ReadOnly Property WindowConfiguration As SummaryGraphWindowConfiguration Implements ISummaryGraphWindow.WindowConfiguration
        Get
            Return CType(MyBase.WindowConfiguration, SummaryGraphWindowConfiguration)
        End Get
    End Property

    Public ReadOnly Property ShowSimulationPath As Boolean Implements ISummaryGraphWindow.ShowSimulationPath
        Get
            Return m_ShowSimulationPath
        End Get
    End Property

    Public ReadOnly Property GraphAnimationIsOn As Boolean Implements ISummaryGraphWindow.GraphAnimationIsOn
        Get
            Return m_GraphAnimationIsOn
        End Get
    End Property

    Public Overrides Sub UpdateWindowState() Implements ISummaryGraphWindow.UpdateWindowState
        MyBase.UpdateWindowState()

        Try
            ' Held for the whole body because setting Checked on the mode buttons and Value on the
            ' spin edit would otherwise raise DisplayModeChanged and CurrentIterationChanged as if
            ' the user had acted.
            m_PreventEvents = True

            Dim configuration As SummaryGraphWindowConfiguration = Me.WindowConfiguration()
            Dim isTrendMode As Boolean = configuration.DisplayMode = SummaryGraphWindowDisplayMode.SummaryTrend
            ' Example: with ShowSimulationPathEnabled True but the path hidden from the menu, this
            ' is False, so the animate button and the spin edit stay visible in trend mode but are
            ' disabled.
            Dim enableShowSimulationPath = configuration.ShowSimulationPathEnabled AndAlso m_ShowSimulationPath AndAlso Not configuration.DisableGraphAnimationControls

            ' Exactly one button is checked when the mode is one of these three; any other mode
            ' leaves all three unchecked.
            Me.DXCheckButtonSummaryTrend.Checked = configuration.DisplayMode = SummaryGraphWindowDisplayMode.SummaryTrend
            Me.DXCheckButtonSummaryBoxPlot.Checked = configuration.DisplayMode = SummaryGraphWindowDisplayMode.SummaryBoxPlot
            Me.DXCheckButtonSummaryLetterValue.Checked = configuration.DisplayMode = SummaryGraphWindowDisplayMode.SummaryLetterValue

            Me.DXCheckButtonSummaryBoxPlot.Enabled = Me.WindowConfiguration.SupportsSummaryBoxPlots
            Me.DXCheckButtonSummaryLetterValue.Enabled = Me.WindowConfiguration.SupportsSummaryLetterValueGraphs

            ' The animate button and the spin edit are shown only in trend mode, while their
            ' enabled state follows enableShowSimulationPath.
            Me.DXCheckButtonAnimateGraph.Visible = isTrendMode
            Me.DXCheckButtonAnimateGraph.Enabled = enableShowSimulationPath
            Me.DXSpinEditCurrentIteration.Visible = isTrendMode
            Me.DXSpinEditCurrentIteration.Enabled = enableShowSimulationPath


            If configuration.CurrentIteration <> m_CurrentIteration Then
                ' Runs under the guard, so the new value is not sent back out as
                ' CurrentIterationChanged.
                Me.DXSpinEditCurrentIteration_ChangeValue(configuration.CurrentIteration)
            End If

            ' SetTimerState does not check m_PreventEvents, so SwitchedGraphAnimation can still
            ' fire from here when the animation state flips.
            Me.SetTimerState()
            configuration = Nothing

        Finally
            'Don't super like about this code but other fix introduced 
            'race condition. This will make logic sound if rarely used.
            m_PreventEvents = False
        End Try
    End Sub

    Private Sub TimerAnimate_Tick(sender As Object, e As EventArgs) Handles TimerAnimate.Tick
        ' The flags are checked again on every tick. A tick is skipped while an update or another
        ' tick holds the guard, and during the tick the guard mutes control events that handlers
        ' cause.
        If Me.WindowConfiguration.ShowSimulationPathEnabled AndAlso m_ShowSimulationPath AndAlso Not Me.WindowConfiguration.DisableGraphAnimation AndAlso Not m_PreventEvents Then
            m_PreventEvents = True
            Try
                RaiseEvent GraphAnimationTick()
            Finally
                m_PreventEvents = False
            End Try
        End If
    End Sub

    Private Sub DXCheckButtonAnimateGraph_CheckedChanged(sender As Object, e As EventArgs) Handles DXCheckButtonAnimateGraph.CheckedChanged
        Me.SetTimerState()
    End Sub

    Private Sub SetTimerState()
        ' Animation needs all four conditions. Example: the user unchecks the animate button while
        ' it runs, this becomes False, the timer stops and SwitchedGraphAnimation is raised once;
        ' calling again with no change raises nothing.
        Dim newAnimationState = Me.WindowConfiguration.ShowSimulationPathEnabled AndAlso m_ShowSimulationPath AndAlso Me.DXCheckButtonAnimateGraph.Checked AndAlso Not Me.WindowConfiguration.DisableGraphAnimation
        Me.TimerAnimate.Enabled = newAnimationState
        If m_GraphAnimationIsOn <> newAnimationState Then
            m_GraphAnimationIsOn = newAnimationState
            RaiseEvent SwitchedGraphAnimation()
        End If
    End Sub

    Private Sub DXSpinEditCurrentIteration_EditValueChanging(sender As Object, e As ChangingEventArgs) Handles DXSpinEditCurrentIteration.EditValueChanging
        Dim l_ValueAsInt As Integer
        ' The new value goes through CStr and Integer.TryParse; a value that doesn't parse as an
        ' integer raises no events and the change goes ahead unrecorded.
        If Not m_PreventEvents AndAlso Integer.TryParse(CStr(e.NewValue), l_ValueAsInt) Then

            Dim l_ProposedNewValue = l_ValueAsInt
            'Notify listeners on what the new value is so they have the opportunity
            'to intercept it
            RaiseEvent CurrentIterationChanged(l_ProposedNewValue, True)
            ' Example: the user spins to 12 and a handler clamps it to 10; the values differ, so
            ' the edit is set to 10, the change to 12 is cancelled and the post-event reports 10.
            If l_ProposedNewValue = l_ValueAsInt Then
                'They are happy with the new value so just record it
                m_CurrentIteration = l_ProposedNewValue
            Else
                'They have changed it - don't let the user change it but display
                'whatever they have set it to so the user can try again
                m_PreventEvents = True
                ' The guard is needed because setting Value below re-enters EditValueChanging.
                Try
                    Me.DXSpinEditCurrentIteration_ChangeValue(l_ProposedNewValue)
                Finally
                    m_PreventEvents = False
                End Try
                ' Cancelling keeps the user's value from overwriting the one ChangeValue just
                ' displayed.
                e.Cancel = True
            End If
            'Notify listeners on what the final result of the set is
            RaiseEvent CurrentIterationChanged(l_ProposedNewValue, False)
        End If
    End Sub

    ''' <summary>
    ''' Records the iteration, shows it and puts the caret after the text. Both callers hold
    ''' m_PreventEvents first, because setting Value triggers EditValueChanging.
    ''' </summary>
    Private Sub DXSpinEditCurrentIteration_ChangeValue(p_NewValue As Integer)
        m_CurrentIteration = p_NewValue
        Me.DXSpinEditCurrentIteration.Value = p_NewValue
        Me.DXSpinEditCurrentIteration.SelectionStart = Me.DXSpinEditCurrentIteration.Text.Length
    End Sub

    Private Sub DXSpinEditCurrentIteration_Spin(sender As Object, e As SpinEventArgs) Handles DXSpinEditCurrentIteration.Spin
        ' BeginInvoke posts the caret move to the message loop, so it runs after the spin has
        ' updated the text.
        BeginInvoke(New System.Action(Sub() Me.DXSpinEditCurrentIteration.SelectionStart = Me.DXSpinEditCurrentIteration.Text.Length))
    End Sub

    'We are overriding all of the toolbar methods from ResultWindow so that we can add our specific actions

    Protected Overrides Sub OnSettingsMenuShowing(p_Menu As DXPopupMenu)
        ' Base items come first, and the summary-graph items are appended after them.
        MyBase.OnSettingsMenuShowing(p_Menu)

        Dim configuration As SummaryGraphWindowConfiguration = Me.WindowConfiguration()

        DXPopupMenuUtil.AddMenuItem(p_Menu, Me.Localizer.MenuItemText("DXDropDownButtonSettings", "GraphOptions", Nothing, Nothing, Nothing), AddressOf Me.DXDropButtonSettings_DisplayGraphFormattingOptions, True, False, Nothing, Nothing)

        DXPopupMenuUtil.AddMenuItem(p_Menu, Me.Localizer.MenuItemText("DXDropDownButtonSettings", "ResetGraphToDefaults", Nothing, Nothing, Nothing), AddressOf Me.DXDropButtonSettings_ResetToDefaults, True, False, Nothing, Nothing)

        If configuration.DisplayMode = SummaryGraphWindowDisplayMode.SummaryTrend Then
            ' The show-path toggle appears only in trend mode; it is checked from
            ' m_ShowSimulationPath and enabled by the configuration.
            DXPopupMenuUtil.AddCheckMenuItem(p_Menu, Me.Localizer.MenuItemText("DXDropDownButtonSettings", "ShowSamplePath", Nothing, Nothing, Nothing), AddressOf Me.DXDropDownSettings_ShowSimulationPath, m_ShowSimulationPath, configuration.ShowSimulationPathEnabled, True, Nothing, Nothing)
        End If

        ' Appending results is the only item here whose availability comes from the configuration.
        DXPopupMenuUtil.AddMenuItem(p_Menu, Me.Localizer.MenuItemText("DXDropDownButtonSettings", "AppendAdditionalResults", Nothing, Nothing, Nothing), AddressOf Me.DXDropButtonSettings_AddResults, configuration.AddResultsEnabled, True, Nothing, Nothing)

        DXPopupMenuUtil.AddMenuItem(p_Menu, Me.Localizer.MenuItemText("DXDropDownButtonSettings", "ReplaceResults", Nothing, Nothing, Nothing), AddressOf Me.DXDropButtonSettings_ReplaceResults, True, False, Nothing, Nothing)

        DXPopupMenuUtil.AddMenuItem(p_Menu, Me.Localizer.MenuItemText("DXDropDownButtonSettings", "DisplaySummaryManager", Nothing, Nothing, Nothing), AddressOf Me.DXDropButtonSettings_DisplaySummaryGraphManager, True, False, Nothing, Nothing)

    End Sub

    Public Sub DXDropButtonSettings_DisplayGraphFormattingOptions(sender As Object, e As EventArgs)
        RaiseEvent DisplayGraphFormattingOptions()
    End Sub
    Public Sub DXDropButtonSettings_AddResults(sender As Object, e As EventArgs)
        RaiseEvent AddResults()
    End Sub
    Public Sub DXDropButtonSettings_ReplaceResults(sender As Object, e As EventArgs)
        RaiseEvent ReplaceResults()
    End Sub
    Public Sub DXDropButtonSettings_DisplaySummaryGraphManager(sender As Object, e As EventArgs)
        RaiseEvent DisplaySummaryGraphManager()
    End Sub

    Public Sub DXDropButtonSettings_ResetToDefaults(sender As Object, e As EventArgs)

        ' The previous guard value is restored rather than forced to False, so a call made inside
        ' another guarded section keeps that section muted. The guard is held while the modal
        ' yes/no query is open, which stops timer ticks and control events.
        Dim l_PreventEvents As Boolean = m_PreventEvents
        m_PreventEvents = True
        Try
            If Not Me.Context.DisplayFormYesNoQuery(Me, Me.Localizer.Message("ResetToDefaultsConfirmation", Nothing, Nothing, Nothing), Nothing, Nothing) Then
                ' Declining leaves through Exit Sub, and Finally still restores the guard before
                ' ResetSettingsToDefaults is skipped.
                Exit Sub
            End If
        Finally
            m_PreventEvents = l_PreventEvents
        End Try

        RaiseEvent ResetSettingsToDefaults()
    End Sub

    Private Sub DXDropDownSettings_ShowSimulationPath(sender As Object, e As EventArgs)
        ' Only the flag changes here; the timer and controls pick it up the next time
        ' UpdateWindowState or SetTimerState runs.
        m_ShowSimulationPath = Not m_ShowSimulationPath
        RaiseEvent SwitchedShowSimulationPath()
    End Sub

    Protected Overrides Sub OnExportMenuShowing(p_Menu As BarItemLinkCollection)
        MyBase.OnExportMenuShowing(p_Menu)

        ' The localizer is keyed on ResultGraphWindow, so the export texts are looked up under the
        ' base window type rather than through Me.Localizer.
        Dim l_Localizer As New FormLocalizer(Me.Context, Me, GetType(ResultGraphWindow))
        DXPopupMenuUtil.AddBarHeaderItem(p_Menu, l_Localizer.MenuItemText("DXDropDownButtonExport", "SimulationData", Nothing, Nothing, Nothing), True, False, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, l_Localizer.MenuItemText("DXDropDownButtonExport", "CopyData", Nothing, Nothing, Nothing), AddressOf Me.ExportMenu_CopyData, True, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(p_Menu, l_Localizer.MenuItemText("DXDropDownButtonExport", "ExportData", Nothing, Nothing, Nothing), AddressOf Me.ExportMenu_ExportData, True, False, Nothing, Nothing)
    End Sub

    Private Sub ExportMenu_CopyData(sender As Object, e As EventArgs)
        RaiseEvent CopyDataToClipboard()
    End Sub

    Private Sub ExportMenu_ExportData(sender As Object, e As EventArgs)
        RaiseEvent ExportDataToExcel()
    End Sub

    Private Sub DXCheckButtonSummaryTrend_CheckChanged(sender As Object, e As EventArgs) Handles DXCheckButtonSummaryTrend.CheckedChanged
        ' Fires on every CheckedChanged, including an uncheck, and always reports this button's
        ' mode; clearing ActiveControl removes focus from the button.
        If Not m_PreventEvents Then
            RaiseEvent DisplayModeChanged(SummaryGraphWindowDisplayMode.SummaryTrend)
            Me.ActiveControl = Nothing
        End If
    End Sub

    Private Sub DXCheckButtonSummaryBoxplot_CheckChanged(sender As Object, e As EventArgs) Handles DXCheckButtonSummaryBoxPlot.CheckedChanged
        If Not m_PreventEvents Then
            RaiseEvent DisplayModeChanged(SummaryGraphWindowDisplayMode.SummaryBoxPlot)
            Me.ActiveControl = Nothing
        End If
    End Sub

    Private Sub DXCheckButtonSummaryLetterValue_CheckChanged(sender As Object, e As EventArgs) Handles DXCheckButtonSummaryLetterValue.CheckedChanged
        If Not m_PreventEvents Then
            RaiseEvent DisplayModeChanged(SummaryGraphWindowDisplayMode.SummaryLetterValue)
            Me.ActiveControl = Nothing
        End If
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        ' Every mode other than trend, letter value included, opens the box-plot help topic.
        Dim l_HelpContext As HelpContext = If(Me.WindowConfiguration.DisplayMode = SummaryGraphWindowDisplayMode.SummaryTrend, Main.HelpContext.SummaryGraphWindow_TrendView, Main.HelpContext.SummaryGraphWindow_BoxPlotView)
        Me.Context.DisplayHelp(l_HelpContext)
    End Sub

    Protected Overrides Sub OnSimulationChanged(p_SimulationIndex As Integer)
        ' Base handling runs first, and then listeners learn the new simulation index.
        MyBase.OnSimulationChanged(p_SimulationIndex)
        RaiseEvent ActiveSimulationChanged(p_SimulationIndex)
    End Sub

    Protected Overrides Sub OnFilterClick(p_IsChecked As Boolean)
        ' Base handling of the filter button runs first, and then listeners are asked to show the
        ' filter dialog, whatever p_IsChecked is.
        MyBase.OnFilterClick(p_IsChecked)
        RaiseEvent DisplayFilterDialog()
    End Sub

End Class
