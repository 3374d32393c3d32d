Imports Galvator.DT.TimeSeries

''' <summary>The time-series fit results window on models fitted to an autoregressive series.</summary>
Public Class TSFittingResultsDialogTests

    <Fact>
    Public Sub FitsAreRankedByTheChosenStatisticAndBackReturnsToTheSettings()
        Dim l_Context = NewRiskContext()
        ' Seed 1 makes the series the same on every run, and with it the fits and their ranking.
        Dim l_Random As New Random(1)
        Dim l_Data(299) As Double
        For i As Integer = 0 To 299
            ' The series is AR(1) around 10 with coefficient 0.8 and uniform noise in [-1.5, 1.5).
            ' For example, a previous value of 12 gives 10 + 0.8*2 = 11.6 plus noise. The first
            ' point uses 10 as its predecessor.
            l_Data(i) = 10 + 0.8 * (If(i = 0, 10, l_Data(i - 1)) - 10) + (l_Random.NextDouble() - 0.5) * 3
        Next
        Dim l_Input As New Galvator.DT.TimeSeries.FitInput(l_Data, Nothing, "Demand")
        ' Three models are fitted by maximum likelihood in a single pass over the same input.
        Dim l_Results = New Galvator.DT.TimeSeries.FitDefinition(l_Input, Galvator.DT.TimeSeries.FitDefinition.FitMethod.MLE,
                                                                   New ObjectModel.Collection(Of Model) From {New ModelGBM(), New ModelMA1(), New ModelAR1()}).Fit()
        ' AIC is the statistic the list of fits is ranked by.
        Dim l_Setup As New TSFittingSetup(l_Context, TSFittingSetup.FittingModeEnum.Normal, "Demand", Nothing, True) With {.FitStatisticType = Statistic.StatisticType.AIC}
        Using l_Dialog As New TSFittingResultsDialog(l_Context)
            ' The window receives the setup, the input series and the fit results together.
            l_Dialog.UpdateWindow(l_Setup, l_Input, l_Results)
            l_Dialog.Show()
            ' GBM needs log returns: only the two fits that succeeded are listed, the autoregressive one first.
            Assert.Equal(2, l_Dialog.ListViewFits.Items.Count)
            ' The top item must be the AR1 fit, shown with the model's own ToString text.
            Assert.Equal(New ModelAR1().ToString(), l_Dialog.ListViewFits.Items(0).Text)
            Assert.Contains("AR1", l_Dialog.DXTextFunction.Text)
            Assert.False(l_Dialog.BackToSettings)
            ' Back closes the window with Cancel but sets BackToSettings, so the caller can tell a
            ' return to settings from a plain cancel.
            l_Dialog.DXButtonBack.PerformClick()
            Assert.True(l_Dialog.BackToSettings)
            Assert.Equal(System.Windows.Forms.DialogResult.Cancel, l_Dialog.DialogResult)
        End Using
    End Sub

End Class
