' Shows the general preferences in a dialog: a language choice and a welcome-screen option.
' SetDialogState copies a Preferences object into the controls, and GetDialogState copies the
' controls back into one the caller supplies. A warning icon, and once a one-time message, appears
' when the chosen language differs from the language the shared context is running. OK sets the
' dialog result from ValidateDialog, and Help opens this dialog's help topic.
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.Evolver.Main

Public Class GeneralPreferencesDialog
    Inherits GalvatorDialog
    Implements MainUI.IGeneralPreferencesDialog

    ''' <summary>
    ''' Shared context, used for the current Language in warning checks and for showing help and
    ''' messages.
    ''' </summary>
    Private m_Context As EvolverContext
    ''' <summary>
    ''' True only while SetDialogState writes the controls, so the change handlers skip warnings
    ''' caused by loading.
    ''' </summary>
    Private m_PreventEvents As Boolean = False

    Private Event ShowPercentilePreferencesDialog() Implements MainUI.IGeneralPreferencesDialog.ShowPercentilePreferencesDialog

    ''' <summary>This constructor creates (but does not show) the dialog.</summary>
    Public Sub New(p_Context As EvolverContext)
        MyBase.New(p_Context)
        m_Context = p_Context
        'This call is required by Windows form designer
        InitializeComponent()

        'Set the title of the form.
        Me.Text = Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing)

        'Set the captions
        Localizer.SetControlText(Me.PalGroupLanguage, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetGroupWarningToolTip(Me.PalGroupLanguage, Nothing, Nothing, Nothing, Nothing)

        ' The order of these items fixes the index mapping in DXRadioGroupLanguage_Value: 0 is
        ' English and 1 is Spanish.
        Localizer.SetRadioButtonItems(Me.DXRadioGroupLanguage, {"English", "Spanish"})

        Localizer.SetControlText(Me.PalGroupOtherOptions, Nothing, Nothing, Nothing, Nothing, Nothing)
        Localizer.SetGroupWarningToolTip(Me.PalGroupOtherOptions, Nothing, Nothing, Nothing, Nothing)


        'Set the captions on Tab: Other
        Localizer.SetControlText(Me.PalTLPCheckShowWelcomeScreen, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Private Sub SetDialogState(p_Preferences As Preferences) Implements MainUI.IGeneralPreferencesDialog.SetDialogState
        ' The Finally clears the flag even if reading a preference throws; otherwise the handlers
        ' would stay silent for the rest of the dialog's life.
        Try
            m_PreventEvents = True 'start ignoring events

            With p_Preferences

                '' Set the control(s) values from the Preference(s) values.
                Me.DXRadioGroupLanguage_Value = .LanguageOnNextBootup
                Me.PalTLPCheckShowWelcomeScreen.Checked = .ShowWelcomeScreenAtStartup

            End With 'p_Preferences

        Finally
            m_PreventEvents = False 'stop ignoring events
        End Try

        ' Runs after the flag is cleared, because the handlers skipped the update while the values
        ' were loading.
        UpdateDialog()
    End Sub

    Private Sub GetDialogState(p_Preferences As Preferences) Implements MainUI.IGeneralPreferencesDialog.GetDialogState
        '' Read and copy all control values.
        p_Preferences.LanguageOnNextBootup = Me.DXRadioGroupLanguage_Value
        p_Preferences.ShowWelcomeScreenAtStartup = Me.PalTLPCheckShowWelcomeScreen.Checked

    End Sub

    Private Function ValidateDialog() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' For example, with English running and Spanish selected, the language group shows its warning
    ''' icon.
    ''' </summary>
    Private Sub UpdateDialog()
        ' Show warning icons and tooltips.
        PalGroupLanguage.ShowWarning = m_Context.Language <> DXRadioGroupLanguage_Value
    End Sub

    ''' <summary>
    ''' The base handler runs first, and then DialogResult is set; None keeps the dialog open when
    ''' validation fails.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        'Set the DialogResult 
        Me.DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        m_Context.DisplayHelp(HelpContext.GeneralPreferencesDialog)
    End Sub

#Region "Form control event handlers"

    Private Sub DXRadioGroupLanguage_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXRadioGroupLanguage.SelectedIndexChanged
        If Not m_PreventEvents Then
            ' Warn the user once that the language changes on the next start.
            UpdateDialog()

            ' A Static local in an instance method keeps its value for this dialog instance. The
            ' message therefore shows at most once, even if the user toggles back and forth. It is
            ' set only when a message actually appears.
            Static bLanguageWarned As Boolean = False

            If Not bLanguageWarned Then
                If m_Context.Language <> DXRadioGroupLanguage_Value Then
                    m_Context.DisplayFormMessage(Me, PalGroupLanguage.ShowWarningTooltip.Text, Nothing)
                    bLanguageWarned = True
                End If
            End If
        End If
    End Sub

    Private Sub PalComboPercentiles_SelectedIndexChanged(sender As Object, e As EventArgs)
        If Not m_PreventEvents Then
            UpdateDialog()

            Static bPercentilesWarned As Boolean = False
        End If
    End Sub

    Private Sub DXButtonDefinePercentiles_Click(sender As Object, e As EventArgs)
        RaiseEvent ShowPercentilePreferencesDialog()
    End Sub
#End Region

#Region "Language conversion methods"

    ''' <summary>
    ''' A SelectedIndex outside 0 and 1, such as -1 when nothing is selected, reads as English.
    ''' Setting any Language other than these two selects index 0.
    ''' </summary>
    Private Property DXRadioGroupLanguage_Value As Language
        Get
            Select Case DXRadioGroupLanguage.SelectedIndex
                Case 0
                    Return Language.English
                Case 1
                    Return Language.Spanish
                Case Else
                    Return Language.English
            End Select
        End Get
        Set
            Select Case Value
                Case Language.English
                    DXRadioGroupLanguage.SelectedIndex = 0
                Case Language.Spanish
                    DXRadioGroupLanguage.SelectedIndex = 1
                Case Else
                    DXRadioGroupLanguage.SelectedIndex = 0
            End Select
        End Set
    End Property

#End Region

End Class
