Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ModelUI
Imports Galvator.DT.XLUtil

''' <summary>
''' The <see cref="DialogController"/> for the <see cref="ColorCellsPreferencesDialog"/>.
''' </summary>
''' <remarks></remarks>
Class ColorCellsPreferencesDialogController
    Inherits DialogController

    ''' <summary>
    ''' Holds the <see cref="IColorCellsPreferencesDialog"/> view assigned to this controller.
    ''' </summary>
    Private WithEvents m_View As IColorCellsPreferencesDialog

#Region "Constructor"

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    ''' <param name="p_Dialog"></param>
    ''' <remarks></remarks>
    Private Sub New(ByVal p_Dialog As ColorCellsPreferencesDialog)
        ' call the base class with the associated dialog type
        MyBase.New(p_Dialog)
        ' save the view
        m_View = p_Dialog
    End Sub

#End Region

#Region "Display"

    ''' <summary>
    ''' Instructs the controller to display the <see cref="ColorCellsPreferencesDialog"/>.
    ''' </summary>
    ''' <param name="p_Preferences">CellFormattingPreferences to configure the dialog.</param>
    ''' <remarks></remarks>
    Public Shared Function Display(ByVal p_Preferences As CellFormattingPreferences) As Boolean

        Using _Form As New ColorCellsPreferencesDialog(g_Context)

            ' Enabled is captured before the dialog so that a toggle can be detected. The
            ' later check reads g_Context.Preferences, not p_Preferences.
            Dim previouslyEnabled As Boolean = g_Context.Preferences.CellFormatting.Enabled
            ' wrap the view with the controller and have it invoke the view on our behalf
            Dim _Controller As New ColorCellsPreferencesDialogController(_Form)
            Dim result As Boolean = _Controller.DisplayDialog(p_Preferences)

            If result Then
                ' The refresh and the telemetry happen only when the dialog was accepted.
                g_ExcelInterface.Update(True, True, False)
                g_Context.Telemetry.RecordEvent_Preferences_ColorPreferences()
                'record telemetry if user enabled/disabled formatting
                If previouslyEnabled <> g_Context.Preferences.CellFormatting.Enabled Then
                    ' The toggle event fires only when Enabled on the context preferences
                    ' differs from its value before the dialog.
                    g_Context.Telemetry.RecordEvent_Preferences_ColorToggle()
                End If
            End If
            Return result
        End Using

    End Function

    ''' <summary>
    ''' Displays the <see cref="ColorCellsPreferencesDialog"/> view to the user.
    ''' </summary>
    ''' <param name="p_Preferences">The CellFormattingPreferences to display.</param>
    ''' <remarks></remarks>
    Private Function DisplayDialog(ByVal p_Preferences As CellFormattingPreferences) As Boolean

        ' initialize the state of the dialog based on the parameters passed in
        m_View.SetDialogState(p_Preferences)
        ' invoke the dialog
        If g_Context.DisplayModalDialog(Me, Nothing, Nothing) = Windows.Forms.DialogResult.OK Then

            ' The state is read from the view first and then persisted, so the saved values
            ' are the ones the user accepted.
            m_View.GetDialogState(p_Preferences)
            p_Preferences.PersistChanges()
            Return True
        Else ' cancel
            ' Cancel neither reads nor persists anything, so p_Preferences keeps its incoming
            ' values.
            Return False
        End If

    End Function


#End Region


End Class
