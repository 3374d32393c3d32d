''' <summary>The sensitivity settings of tornado and spider graphs.</summary>
Public Class SensitivitySettingsDialogTests

    <Fact>
    Public Sub DialogShowsTheSettingsAndRefusesDivisionsOutOfRange()
        Dim l_Context = NewRiskContext()
        Dim l_Settings As New SensitivitySettings(l_Context, True)
        ' In tornado graph mode the spider lines box is hidden.
        Using l_Dialog As New SensitivitySettingsDialog(l_Context, MainUI.ISensitivitySettingsDialog.DisplayMode.TornadoGraph)
            l_Dialog.SetDialogState(l_Settings)
            l_Dialog.Show()
            Assert.False(l_Dialog.PalTextMaxSpiderLines.Visible)
            ' The combo's index is the value's position in the enum, so the items must stand in
            ' the enum's order.
            l_Dialog.DXComboMethod.SelectedIndex = Array.IndexOf([Enum].GetValues(GetType(SensitivityTornadoFormat)), SensitivityTornadoFormat.ChangeInOutputStatistic)
            l_Dialog.PalTextNumDivisions.Text = "20"
            l_Dialog.DXComboStatistic.SelectedIndex = 2
            ' "90%" is read back as 0.9, compared to six decimals.
            l_Dialog.PalTextPercentile.Text = "90%"
            l_Dialog.PalTextMaxTornadoBars.Text = "8"
            Assert.True(l_Dialog.ValidateDialog())
            l_Dialog.GetDialogState(l_Settings)
            Assert.Equal(SensitivityTornadoFormat.ChangeInOutputStatistic, l_Settings.CalculationMethod)
            Assert.Equal(20, l_Settings.NumDivisions)
            Assert.Equal(0.9, l_Settings.Percentile, 6)
            Assert.Equal(8, l_Settings.GraphMaxTornadoBars)
            ' 20 divisions were accepted and 200 are refused, so 200 lies outside the allowed
            ' range.
            l_Dialog.PalTextNumDivisions.Text = "200"
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
        End Using
    End Sub

End Class
