Imports DevExpress.XtraEditors

''' <summary>The simulation settings dialog (Simulation Settings command) on a stand-in model.</summary>
Public Class SimulationSettingsDialogTests

    <Fact>
    Public Sub DialogShowsSettingsAndWritesTheEditedOnesBack()
        ' Each test makes its own context, so settings from one test cannot carry into the next.
        Dim l_Context = NewRiskContext()
        Dim l_Settings As New SimulationSettings(l_Context)
        l_Settings.NumIterations = 1000
        l_Settings.NumSimulations = 3
        ' Active simulation 2 of 3 lies inside the range the validator accepts, so the round trip
        ' should keep it.
        l_Settings.StdRecalcActiveSimulationNumber = 2
        Using l_Dialog As New SimulationSettingsDialog(l_Context)
            ' The settings are pushed in before the form is shown, and the simulation count then
            ' appears as plain text in its combo.
            l_Dialog.SetDialogState(l_Settings)
            l_Dialog.Show()
            Assert.Equal("3", l_Dialog.DXComboNoSimulations.Text)
            ' The thousands separator in "2,500" must still parse, to the 2500 that the
            ' NumIterations check below expects.
            l_Dialog.DXComboNoIterations.Text = "2,500"
            ' Index 1 of the sampling combo comes back as SamplingType.MonteCarlo.
            l_Dialog.DXComboSamplingType.SelectedIndex = 1
            ' Index 1 of the seed combo makes the typed 42 come back as RandomSeed.
            l_Dialog.DXComboInitialSeed.SelectedIndex = 1
            l_Dialog.DXTextInitialSeed.Text = "42"
            ' The VBA check sets MacroMode.VBAMacro. The after-recalculation tick and its text set
            ' the enabled flag and the macro name.
            l_Dialog.DXCheckEditVBAMacros.Checked = True
            l_Dialog.PalTLPCheckMacroAfterRecalc.Checked = True
            l_Dialog.DXTextMacroAfterRecalc.Text = "Recalc"
            ' Validation must accept the entries before GetDialogState is read, because only
            ' accepted entries are checked.
            Assert.True(l_Dialog.ValidateDialog())

            ' A fresh settings object receives the values, so each assert shows what the dialog
            ' wrote rather than what was set at first.
            Dim l_Result As New SimulationSettings(l_Context)
            l_Dialog.GetDialogState(l_Result)
            Assert.Equal(2500, l_Result.NumIterations)
            ' The fields the test did not touch, 3 simulations and active number 2, must come back
            ' unchanged.
            Assert.Equal(3, l_Result.NumSimulations)
            Assert.Equal(2, l_Result.StdRecalcActiveSimulationNumber)
            Assert.Equal(SamplingType.MonteCarlo, l_Result.SamplingType)
            Assert.Equal(42, l_Result.RandomSeed)
            Assert.Equal(MacroMode.VBAMacro, l_Result.MacroMode)
            Assert.True(l_Result.MacroAfterRecalculationEnabled)
            Assert.Equal("Recalc", l_Result.MacroAfterRecalculation)
        End Using
    End Sub

    <Fact>
    Public Sub EntriesTheSettingsCannotHoldAreRefused()
        Dim l_Context = NewRiskContext()
        Using l_Dialog As New SimulationSettingsDialog(l_Context)
            ' Default settings give each refused entry a known starting point.
            l_Dialog.SetDialogState(New SimulationSettings(l_Context))
            l_Dialog.Show()
            ' Zero iterations is refused outright.
            l_Dialog.DXComboNoIterations.Text = "0"
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            ' Automatic iterations run a single simulation.
            l_Dialog.DXComboNoIterations.SelectedIndex = 0
            ' With automatic iterations chosen at index 0, asking for two simulations breaks that
            ' rule.
            l_Dialog.DXComboNoSimulations.Text = "2"
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            ' The active simulation must be one of those run.
            l_Dialog.DXComboNoIterations.Text = "100"
            ' With 100 iterations and 2 simulations, only 1 and 2 are valid active numbers, so 3
            ' is refused.
            l_Dialog.DXTextActiveSimulationNumber.Text = "3"
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            ' A ticked macro needs a name.
            l_Dialog.DXTextActiveSimulationNumber.Text = "2"
            ' The before-simulation macro counts only once the VBA macros check is also ticked.
            l_Dialog.DXCheckEditVBAMacros.Checked = True
            l_Dialog.PalTLPCheckMacroBeforeSimulation.Checked = True
            ' A single space counts as no name, so the blank is trimmed before the check.
            l_Dialog.DXTextMacroBeforeSimulation.Text = " "
            Assert.True(Refuses(AddressOf l_Dialog.ValidateDialog))
            l_Dialog.DXTextMacroBeforeSimulation.Text = "Setup"
            ' Once every rule holds (100 iterations, 2 simulations, active 2, a named macro),
            ' validation passes. This shows each earlier refusal came from its own entry.
            Assert.True(l_Dialog.ValidateDialog())
        End Using
    End Sub

End Class
