Imports Galvator.Risk.Main

''' <summary>
''' Every setter clears g_SuppressLoadSimulationSettingsQuery after it changes a setting, then
''' runs an update.
''' </summary>
Public Class SimulationCommands

#Region "Public Shared Function DisplaySimulationSettingsDialog() As Boolean"

    Public Shared Function DisplaySimulationSettingsDialog() As Boolean
        Return SimulationSettingsDialogController.Display
    End Function

#End Region

#Region "Public Shared Sub ChangeIterationsViaComboBox(ByVal p_NewValue As String)"

    Public Shared Sub ChangeIterationsViaComboBox(ByVal p_NewValue As String)
        ' Make the change
        If DT.Core.StringUtil.IsInteger(p_NewValue, 1, Integer.MaxValue) Then
            ' Only whole numbers from 1 to Integer.MaxValue are stored. Anything else, such as
            ' "0", empty text or "abc", stores -1; "500" stores 500.
            g_Simulation.Settings.NumIterations = CInt(p_NewValue)
        Else
            g_Simulation.Settings.NumIterations = SimulationSettings.AUTO_NUM_ITERATIONS
        End If

        ' Undo any suppression that may have been put in place in preparation
        ' for this change
        g_SuppressLoadSimulationSettingsQuery = False

        ' Update everything
        g_ExcelInterface.Update(False, True, True)
    End Sub

#End Region

#Region "Public Shared Sub ChangeSimulationsViaComboBox(ByVal p_NewValue As String)"

    Public Shared Sub ChangeSimulationsViaComboBox(ByVal p_NewValue As String)
        ' Make the change
        If DT.Core.StringUtil.IsInteger(p_NewValue, 1, 32767) Then
            ' The range here is 1 to 32767. Invalid text leaves NumSimulations unchanged,
            ' unlike iterations and seed, but the flag is still cleared and the update still
            ' runs.
            g_Simulation.Settings.NumSimulations = CInt(p_NewValue)
        End If

        ' Undo any suppression that may have been put in place in preparation
        ' for this change
        g_SuppressLoadSimulationSettingsQuery = False

        ' Update everything
        g_ExcelInterface.Update(False, True, True)
    End Sub

#End Region

#Region "Public Shared Sub ChangeInitialSeedViaComboBox(ByVal p_NewValue As String)"

    Public Shared Sub ChangeInitialSeedViaComboBox(ByVal p_NewValue As String)
        ' Make the change
        If DT.Core.StringUtil.IsInteger(p_NewValue, 1, Integer.MaxValue) Then
            ' Same rule as iterations: any invalid text stores -1.
            g_Simulation.Settings.RandomSeed = CInt(p_NewValue)
        Else
            g_Simulation.Settings.RandomSeed = SimulationSettings.AUTO_SEED
        End If

        ' Undo any suppression that may have been put in place in preparation
        ' for this change
        g_SuppressLoadSimulationSettingsQuery = False

        ' Update everything
        g_ExcelInterface.Update(False, True, True)
    End Sub

#End Region

#Region "Public Shared Sub ChangeMultipleCPUMode(ByVal p_NewSetting As MultipleCPUMode)"

    Public Shared Sub ChangeMultipleCPUMode(ByVal p_NewSetting As MultipleCPUMode)
        ' Do we need to make a settings change?
        Dim currentSetting As MultipleCPUMode = g_Simulation.Settings.MultipleCPUMode
        ' When the value is unchanged, the flag is left as is and no update runs.
        If p_NewSetting <> currentSetting Then
            ' Make the change
            g_Simulation.Settings.MultipleCPUMode = p_NewSetting

            ' Undo any suppression that may have been put in place in preparation
            ' for this change
            g_SuppressLoadSimulationSettingsQuery = False

            ' Update everything
            g_ExcelInterface.Update(False, True, True)
        End If
    End Sub

#End Region

#Region "Public Shared Sub ChangeAutomaticResultsDisplay(ByVal p_NewSetting As AutomaticResultsDisplay)"

    Public Shared Sub ChangeAutomaticResultsDisplay(ByVal p_NewSetting As AutomaticResultsDisplay)
        ' Do we need to make a settings change?
        Dim currentSetting As AutomaticResultsDisplay = g_Simulation.Settings.AutomaticResultsDisplay
        If p_NewSetting <> currentSetting Then
            ' If SimResults Down was previously selected, and is now being de-selected, then 
            ' NOT put the user into browsing mode 
            If currentSetting = AutomaticResultsDisplay.Down And
                    p_NewSetting <> AutomaticResultsDisplay.Down Then

                ' Leaving Down stops results browsing before the new setting is stored, and
                ' shows no status message.
                g_ExcelInterface.StopBrowsingResults()
            End If

            ' Make the change
            g_Simulation.Settings.AutomaticResultsDisplay = p_NewSetting

            ' Undo any suppression that may have been put in place in preparation
            ' for this change
            g_SuppressLoadSimulationSettingsQuery = False
            ' Update everything
            g_ExcelInterface.Update(False, True, True)
        End If
    End Sub

#End Region

#Region "Public Shared Sub ToggleStandardRecalcMode()"

    Public Shared Sub ToggleStandardRecalcMode()

        ' Get the settings
        With g_Simulation.Settings
            ' Determine the new setting
            Select Case .StdRecalcBehavior
                ' Switches between the two Exclude behaviors. Any other value is left
                ' unchanged, yet the flag is still cleared and the update still runs.
                Case StandardRecalcBehavior.ExcludeSimOutputsThroughEndOfBatch
                    .StdRecalcBehavior = StandardRecalcBehavior.ExcludeSimOutputsImmediatelyAfterChange
                Case StandardRecalcBehavior.ExcludeSimOutputsImmediatelyAfterChange
                    .StdRecalcBehavior = StandardRecalcBehavior.ExcludeSimOutputsThroughEndOfBatch

            End Select
        End With

        ' Undo any suppression that may have been put in place in preparation
        ' for this change
        g_SuppressLoadSimulationSettingsQuery = False

        ' Update everything
        g_ExcelInterface.Update(False)

        ' Telemetry reporting.
        g_Context.Telemetry.RecordEvent_SimulationSettings_StandardRecalcToggle()
    End Sub

#End Region

End Class
