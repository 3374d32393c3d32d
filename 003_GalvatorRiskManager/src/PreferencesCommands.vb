Imports Galvator.Risk.Main
Imports Galvator.Risk.Reporting

''' <summary>
''' Command handlers for preference changes; every member used by callers is Shared.
''' </summary>
Friend Class PreferencesCommands

#Region "Public Sub New()"

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Public Shared Sub ToggleColorCells()"

    ''' <summary>
    ''' Flips the color-cells preference and saves it before the interface refresh, so the
    ''' refresh runs with the state already stored.
    ''' </summary>
    Public Shared Sub ToggleColorCells()
        ' Toggle the color cells preference, then update everything
        Dim newState As Boolean = Not g_Context.Preferences.CellFormatting.Enabled
        g_Context.Preferences.CellFormatting.Enabled = newState
        g_Context.Preferences.CellFormatting.PersistChanges()

        ' Update everthing
        g_ExcelInterface.Update(False, True, False)

        ' Telemetry reporting.
        g_Context.Telemetry.RecordEvent_Preferences_ColorToggle()
    End Sub

#End Region

#Region "Public Shared Sub ResetPreferences()"

    ''' <summary>
    ''' Nothing is touched unless the user confirms. Preferences, saved setting defaults, window
    ''' positions, dialog session settings and report ranges are all reset, then one full update
    ''' runs.
    ''' </summary>
    Public Shared Sub ResetPreferences()
        ' Text strings
        Dim strServerM As DT.Core.StringServer = g_Context.CreateStringServer(DT.Core.LocalizedStringCategory.Message, "PreferencesCommands")

        ' Ask the user for permission to reset the preferences
        Dim confirmed As Boolean = g_Context.DisplayAppYesNoQuery(strServerM.ResourceString("Message_ConfirmResetAllPreferencesAndSettings"))

        If confirmed Then
            ' Reset the prefences
            g_Context.Preferences.Reset(True)

            ' Clear any defaults that might have been saved for various settings
            g_Context.SettingDefaults.Clear()

            ' Prompt the user to restart the Risk if the cumulative preference was modified
            ' and if the "Show On Next Reboot" checkbox was unselected.
            If (g_Context.Preferences.CumulativeDescendingPercentiles = True And
                    g_Context.Preferences.CumulativeDescendingPercentilesOnNextBootup = False) Then
                g_Context.DisplayAppMessage(strServerM.ResourceString("Message_RestartToApplyCumulativeAscendingPreferences"), True)
            End If

            ' Clear the relative positions of the windows
            g_ExcelInterface.WindowControllers.ClearPositionMemory()

            ' Clear any session setting for Model Summary and Results Summary windows
            Call ModelListDialogController.ResetSessionSettings()
            Call ResultsSummaryWindowController.ResetSessionSettings()
            Call SensitivityAnalysisWindowController.ResetSessionSettings()

            ' Clear any session setting for scenario results
            Call ScenarioAnalysisWindowController.ResetSessionSettings()
            Call FunctionSwapOutDialogController.ResetSessionSettings()
            Call FunctionSwapInDialogController.ResetSessionSettings()

            ' Reset Excel ranges for reports
            Call Settings.ResetAllSelectedExcelRanges(g_Context)

            ' Update everything
            g_ExcelInterface.Update(True, True, False)

            ' Telemetry reporting.
            g_Context.Telemetry.RecordEvent_Preferences_ResetPreferences()
        End If

    End Sub

#End Region

End Class
