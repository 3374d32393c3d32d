Imports Galvator.DT
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports System.Windows.Forms

''' <summary>
''' Controls the Preferences dialog box functionality.
''' </summary>
Friend Class GeneralPreferencesDialogController
    Inherits DialogController

#Region "Public Methods"
    ''' <summary>
    ''' Displays the Preferences dialog box.
    ''' </summary>
    ''' <param name="p_Preferences">Current preferences settings.</param>
    ''' <returns>TRUE if user accepts dialog and preferences change.</returns>
    Public Shared Function Display(ByVal p_Preferences As Evolver.Main.Preferences) As Boolean
        ' Using disposes the dialog on every exit path, including exceptions.
        Using dialog As New Evolver.ModelUI.GeneralPreferencesDialog(g_Context)
            ' Captured before the dialog runs, because GetDialogState writes into the same
            ' preferences object. Without this copy a size change could not be detected.
            Dim windowSize As Evolver.Main.WindowSize = p_Preferences.WindowDefaultSize

            Dim controller As New GeneralPreferencesDialogController(dialog)
            ' True whenever the user accepts with OK, even if no value actually differs.
            Dim somethingChanged As Boolean = controller.DisplayDialog(p_Preferences)
            If somethingChanged Then
                If p_Preferences.WindowDefaultSize <> windowSize Then
                    'we need to get rid of old positions and sizes for the windows,
                    'since now they're outdated. 
                    g_ExcelInterface.WindowControllers.ClearPositionMemory()
                End If

                ' A full update including open windows, so they reflect the new preferences.
                g_ExcelInterface.Update(True)
            End If

            Return somethingChanged
        End Using
    End Function
#End Region
#Region "IDialogController"


#End Region
#Region "View"
    Private WithEvents m_View As Evolver.MainUI.IGeneralPreferencesDialog
#End Region
#Region "Constructor"
    Private Sub New(ByVal p_Dialog As Evolver.ModelUI.GeneralPreferencesDialog)
        MyBase.New(p_Dialog)
        Me.m_View = p_Dialog
    End Sub

#End Region
#Region "Private Methods"
    Private Function DisplayDialog(ByVal p_Options As Evolver.Main.Preferences) As Boolean
        ' initialize the dialog
        m_View.SetDialogState(p_Options)

        ' display the dialog and check the result (return value);
        ' this method invokes the event handlers that get dialog
        ' events while the dialog is active
        Dim dialogResult As DialogResult = g_Context.DisplayModalDialog(Me, Nothing, Nothing)
        If dialogResult = DialogResult.OK Then
            ' user has accepted the preferences dialog: get the updated values and
            ' save our settings
            m_View.GetDialogState(p_Options)
            ' Values are read back and persisted only on OK. Cancel leaves p_Options as
            ' SetDialogState found it.
            p_Options.PersistChanges(False)
            Return True
        End If

        ' dialog was cancelled; return false
        Return False
    End Function


#End Region

End Class
