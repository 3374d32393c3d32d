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

    ''' <summary>
    ''' The exclusive risk method's group names range is checked as the other methods' ranges are: a range of two areas,
    ''' which a group's names may not be, is refused with a message, so OK leaves the dialog open.
    ''' </summary>
    <Fact>
    Public Sub GroupSettingsRefuseGroupNamesOfTwoAreas()
        Dim l_Context = NewContext()
        Dim l_Workbook = NewUserWorkbook(l_Context)
        Dim l_Model As New OptModelInMemory(l_Context, l_Workbook, True)
        Dim l_Group = l_Model.AdjustableCellGroups.Add(OptimizerSolvingMethod.Grouping)
        Dim l_Shown As New List(Of String)
        Dim l_Valid As Boolean = True
        Using l_Dialog As New OptimizationGroupSettingsDialog(l_Context)
            Dim l_State As MainUI.IOptimizationGroupSettingsDialog = l_Dialog
            l_Dialog.Show()
            ' Mono's table layout places hidden controls too, and throws where the method's check box spans the row of the
            ' hidden time-block controls, so the panel's layout is held while the dialog is tested.
            l_Dialog.Controls.Find("TLPanelMain", True).Single().SuspendLayout()
            l_State.SetDialogState(l_Group)
            l_Dialog.Controls.Find("ExcelTextConstraintRange", True).Single().Text = "=A1:A3,C1:C3"
            Assert.Null(ClosingWindows(Sub() l_Valid = l_Dialog.ValidateDialog(), l_Shown))
        End Using
        Assert.False(l_Valid)
        Assert.NotEmpty(l_Shown)
    End Sub

End Class
