Imports System.Drawing

''' <summary>The color-cells preferences dialog on the context's preferences.</summary>
Public Class ColorCellsPreferencesDialogTests

    <Fact>
    Public Sub DialogShowsThePreferencesAndWritesTheEditedOnesBack()
        Dim l_Context = NewRiskContext()
        Dim l_Preferences As New CellFormattingPreferences(l_Context.Preferences, True)
        Using l_Dialog As New ColorCellsPreferencesDialog(l_Context)
            l_Dialog.SetDialogState(l_Preferences)
            l_Dialog.Show()
            Assert.Equal(l_Preferences.InputColor, l_Dialog.DXColorInput.Color)
            l_Dialog.PalTLPCheckEnabled.Checked = True
            ' Style index 1 is read back as CellFormattingStyle.FontColor.
            l_Dialog.DXComboStyle.SelectedIndex = 1
            l_Dialog.DXColorOutput.Color = Color.Orange
            l_Dialog.PalTextMaxCount.Text = "500"
            Assert.True(l_Dialog.ValidateDialog())
            l_Dialog.GetDialogState(l_Preferences)
            Assert.Equal(CellFormattingStyle.FontColor, l_Preferences.Style)
            ' ToArgb is compared because Color equality also compares how the colour was named,
            ' not only its channels.
            Assert.Equal(Color.Orange.ToArgb(), l_Preferences.OutputColor.ToArgb())
            Assert.Equal(500, l_Preferences.MaxCount)
            ' A maximum count of 500 is accepted and 100001 is refused.
            l_Dialog.PalTextMaxCount.Text = "100001"
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
        End Using
    End Sub

End Class
