Imports Galvator.Evolver.ModelUI

Public Class DialogTests

    ''' <summary>
    ''' The preferences dialog (the model and settings dialogs read the licence's edition, and no licence can be had here).
    ''' </summary>
    <Fact>
    Public Sub PreferencesDialogOpensAndGivesThePreferencesBack()
        Dim l_Context = NewContext()
        Dim l_Preferences As New Preferences(l_Context) With {.ShowWelcomeScreenAtStartup = False, .LanguageOnNextBootup = Language.English}
        Dim l_Shown As New List(Of String)
        Using l_Dialog As New GeneralPreferencesDialog(l_Context)
            Dim l_State As MainUI.IGeneralPreferencesDialog = l_Dialog
            l_State.SetDialogState(l_Preferences)
            Assert.Null(ClosingWindows(Sub() l_Dialog.ShowDialog(), l_Shown))
            Dim l_Back As New Preferences(l_Context) With {.ShowWelcomeScreenAtStartup = True}
            l_State.GetDialogState(l_Back)
            Assert.False(l_Back.ShowWelcomeScreenAtStartup)
            Assert.Equal(Language.English, l_Back.LanguageOnNextBootup)
        End Using
        Assert.Contains("GeneralPreferencesDialog", l_Shown)
    End Sub

End Class
