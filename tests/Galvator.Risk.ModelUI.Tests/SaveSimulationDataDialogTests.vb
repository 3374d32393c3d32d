''' <summary>The dialog that chooses where a workbook's simulation results are saved.</summary>
Public Class SaveSimulationDataDialogTests

    <Fact>
    Public Sub DialogShowsTheLocationAndRefusesAWorkbookForTooLargeResults()
        Dim l_Context = NewRiskContext()
        Dim l_Settings As New SimulationDataStorageSettings(l_Context.ExcelApplication.Workbooks.Add(), ResultsStorage.SaveInWorkbook)
        Using l_Dialog As New SaveSimulationDataDialog(l_Context)
            ' 1000 is the results size passed with the settings. A workbook can hold results of
            ' that size, so the first validation passes.
            l_Dialog.SetDialogState(l_Settings, 1000)
            l_Dialog.Show()
            Assert.True(l_Dialog.ValidateDialog())
            ' Index 1 of the radio group selects the external file.
            l_Dialog.PalRadioGroupLocation.SelectedIndex = 1
            l_Dialog.PalFileSelectorExternalFile.Text = Path.Combine(Path.GetTempPath(), "results.rsk8")
            l_Dialog.GetDialogState(l_Settings)
            Assert.Equal(ResultsStorage.SaveToExternalFile, l_Settings.Location)
            Assert.EndsWith("results.rsk8", l_Settings.ExternalFileName)

            ' A fresh settings object resets the location to the workbook. The size of 300000000
            ' is then too large for a workbook, so the dialog refuses.
            l_Dialog.SetDialogState(New SimulationDataStorageSettings(l_Settings.Workbook, ResultsStorage.SaveInWorkbook), 300000000)
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
        End Using
    End Sub

End Class
