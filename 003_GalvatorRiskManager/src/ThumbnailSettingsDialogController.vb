' Shows the thumbnail settings dialog, and on OK writes the view state into the settings object
' and refreshes Excel right away. One Display overload edits a caller-supplied settings object;
' the other builds its own and discards it afterwards. Set-as-defaults copies the view into a
' fresh settings object and saves it. Reset only reloads the view from a new object, so nothing
' changes until OK.
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core
Imports Galvator.Risk.ModelUI

Friend Class ThumbnailSettingsDialogController
    Inherits DialogController

    Private m_Parent As System.Windows.Forms.Form

#Region "Constructors"

    ''' <summary>Creates the dialog.</summary>
    ''' <param name="p_Settings">Settings object to populate or set defaults to.</param>
    ''' <param name="p_Parent">Window handle of parent.</param>
    ''' <remarks></remarks>
    Public Shared Function Display(
                      ByRef p_Settings As FunctionSwapThumbnailSettings,
                      Optional ByVal p_Parent As System.Windows.Forms.Form = Nothing) As Boolean
        Using l_Form = New FunctionSwapThumbnailSettingsDialog(g_Context)
            Dim l_Dlg As ThumbnailSettingsDialogController = New ThumbnailSettingsDialogController(l_Form)
            Return l_Dlg.DisplayDialog(p_Parent, p_Settings)
        End Using
    End Function

    Public Shared Function Display(
                      Optional ByVal p_Parent As System.Windows.Forms.Form = Nothing) As Boolean

        ' The settings object is local here, so the caller sees only the Boolean result; the
        ' edit's effect comes through the Excel update in DisplayDialog.
        Dim l_Settings As New FunctionSwapThumbnailSettings(g_Context, False)
        Return Display(l_Settings, p_Parent)

    End Function

    'Should not be called via public constructor.
    Private Sub New(ByVal p_Form As FunctionSwapThumbnailSettingsDialog)
        MyBase.New(p_Form)

        m_View = p_Form

    End Sub

#End Region

#Region "Private members"
    Private WithEvents m_View As IThumbnailSettingsDialog


#End Region

#Region "ThumbnailSettingsDialogController overrides"

    Private Function DisplayDialog(
                      ByVal p_Parent As System.Windows.Forms.Form,
                      ByRef p_Settings As FunctionSwapThumbnailSettings) As Boolean

        m_Parent = p_Parent

        m_View.SetDialogState(p_Settings)

        ' A non-OK result returns before the view is read and before Excel is updated.
        If g_Context.DisplayModalDialog(Me, p_Parent, Nothing) <> DialogResult.OK Then
            Return False
        End If

        m_View.GetDialogState(p_Settings)

        'Folks don't realize they need to press apply to get their setting events applied. This addresses this
        'deficiency by calling the core method to apply settings.
        g_ExcelInterface.Update(True, True, False)

        Return True

    End Function

#Region "Event handlers"

    Private Sub m_View_SetAsDefaults() Handles m_View.SetAsDefaults

        Try
            ' Uses a fresh object filled from the view, so saving defaults leaves the settings
            ' being edited untouched.
            Dim l_Settings As New FunctionSwapThumbnailSettings(g_Context, True)
            m_View.GetDialogState(l_Settings)
            l_Settings.SaveAsDefaults()

        Catch ex As Exception
            g_Context.DisplayAppException(ex, g_Context.CommonString(CommonString.UnableToSetThumbnailDefaults, Nothing, Nothing, Nothing), False)
        End Try

    End Sub

    Private Sub m_View_ResetToDefaults() Handles m_View.ResetToDefaults

        Try
            Dim l_Settings As New FunctionSwapThumbnailSettings(g_Context, False)
            ' Only the view is refreshed here; unlike set-as-defaults nothing is saved, and
            ' p_Settings changes only if the user then presses OK.
            m_View.SetDialogState(l_Settings)

        Catch ex As Exception
            g_Context.DisplayAppException(ex, g_Context.CommonString(CommonString.UnableToResetThumbnails, Nothing, Nothing, Nothing), False)
        End Try


    End Sub
#End Region

#End Region

End Class
