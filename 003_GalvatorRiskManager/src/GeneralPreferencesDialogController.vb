Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.ModelUI

''' <summary>
''' Controller for the general preferences dialog. On OK it saves the preferences, refreshes the
''' workbook interface and records telemetry.
''' </summary>
Friend Class GeneralPreferencesDialogController
    Inherits DialogController

#Region "Constructors"
    ''' <summary>Creates the dialog.</summary>
    ''' <param name="p_Preferences">Preferences to display</param>
    ''' <remarks></remarks>
    Public Shared Function Display(
                      ByVal p_Preferences As Preferences) As Boolean
        Using l_Form = New GeneralPreferencesDialog(g_Context)
            'Before mucking with anything look at the entry state
            Dim l_BeforeFormatDigest = CellFormattingDigest(p_Preferences.CellFormatting)
            ' Captured before the dialog so a change to the default window size can be
            ' detected after OK.
            Dim l_SavedWindowSize = p_Preferences.WindowDefaultSize               'Save win size

            Dim l_Dlg As GeneralPreferencesDialogController = New GeneralPreferencesDialogController(l_Form)
            Dim result As Boolean = l_Dlg.DisplayDialog(p_Preferences)

            If result Then
                If p_Preferences.WindowDefaultSize <> l_SavedWindowSize Then           'Win size change will just immediately take effect
                    ' Remembered window positions are cleared only when the default size
                    ' actually changed. Windows opened afterwards then use the new size.
                    g_ExcelInterface.WindowControllers.ClearPositionMemory()
                End If

                'NOTE : This update happens with only 'shallow' checks, i.e. the formatting change in these env prefs may be
                'subtle and the exact 'when' of changes isn't communicated for efficiency. This is fine as it has been hardly
                'been noticed since the inception of the Today tab.
                g_ExcelInterface.Update(True, True, False)

                ' Telemetry is recorded only for confirmed changes, never on cancel.
                g_Context.Telemetry.RecordEvent_Preferences_GeneralPreferences()

            End If

            Return result
        End Using
    End Function

    'Should not be called via public constructor.
    Private Sub New(ByVal p_Dialog As GeneralPreferencesDialog)
        MyBase.New(p_Dialog)
        m_View = p_Dialog
    End Sub
#End Region
#Region "Private members"
    Private WithEvents m_View As IGeneralPreferencesDialog
#End Region
#Region "GeneralPreferencesDialogController overrides"

    ''' <summary>        
    ''' Sets up the dialog and displays it.
    ''' </summary>
    ''' <param name="p_Options">Options populated by the dialog.</param>
    ''' <returns>True if return key was pressed; false otherwise</returns>
    ''' <remarks></remarks>
    Private Function DisplayDialog(ByVal p_Options As Preferences) As Boolean

        m_View.SetDialogState(p_Options)

        If g_Context.DisplayModalDialog(Me, Nothing, Nothing) = DialogResult.OK Then
            ' The view state must be copied into p_Options before PersistChanges, or the old
            ' values would be saved.
            m_View.GetDialogState(p_Options)
            'A 'backcompat' write back for former programs:
            p_Options.PersistChanges(False)
            Return True

        End If

        Return False
    End Function


    'A common method for constructing a digest of a formatting prefs object.
    Private Shared Function CellFormattingDigest(ByVal p_Options As CellFormattingPreferences) As String
        ' Produces text such as "Style,Output,Input,Statistic,OptimizerVariable": the style
        ' followed by the four colours, joined by commas.
        With p_Options
            Return Join(New String() {CStr(.Style), .OutputColor.ToString, .InputColor.ToString, .StatisticColor.ToString, _
                                      .OptimizerVariableColor.ToString}, ",")
        End With
    End Function
#End Region

#Region "Event handlers"

    Private Sub m_View_ShowPercentilePreferencesDialog() _
    Handles m_View.ShowPercentilePreferencesDialog

        ' Opened with this dialog as parent, so it appears above the preferences dialog.
        PercentileDefaultsDialogController.Display(Me.Form)

    End Sub

#End Region

End Class
