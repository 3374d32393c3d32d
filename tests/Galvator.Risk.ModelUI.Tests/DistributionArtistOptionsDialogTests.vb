''' <summary>The options dialog of the distribution artist, filled as its controller fills it.</summary>
Public Class DistributionArtistOptionsDialogTests

    <Fact>
    Public Sub DialogReturnsTheOptionsOnOKAndRefusesEqualDates()
        Dim l_Context = NewRiskContext()
        Using l_Dialog As New DistributionArtistOptionsDialog(l_Context)
            ' The options are set through the dialog's properties before UpdateDialogState and
            ' Show; after OK, GetDialogState hands them back, with the texts "2" and "8" read as
            ' 2.0 and 8.0.
            Dim l_Settings As New Galvator.Risk.MainUI.DistributionArtistDialogConfiguration
            l_Dialog.DistributionName = "Sales"
            l_Dialog.DistributionFormat = ArtistCurveFormat.Cumul
            l_Dialog.DateFormatting = False
            l_Dialog.Minimum = "2"
            l_Dialog.Maximum = "8"
            l_Dialog.NumberOfPoints = 12
            l_Dialog.UpdateDialogState(l_Settings)
            l_Dialog.Show()
            l_Dialog.AcceptButton.PerformClick()
            Assert.Equal(System.Windows.Forms.DialogResult.OK, l_Dialog.DialogResult)
            l_Dialog.GetDialogState(l_Settings)
            Assert.Equal("Sales", l_Settings.DistributionName)
            Assert.Equal(ArtistCurveFormat.Cumul, l_Settings.DistributionFormat)
            Assert.Equal(2.0, l_Settings.Minimum)
            Assert.Equal(8.0, l_Settings.Maximum)
            Assert.Equal(12, l_Settings.NumberOfPoints)

            ' Date mode: a maximum equal to the minimum keeps the dialog open with a message.
            l_Dialog.DialogResult = System.Windows.Forms.DialogResult.None
            l_Settings.DateMode = True
            l_Dialog.DateFormatting = True
            l_Dialog.UpdateDialogState(l_Settings)
            l_Dialog.Minimum = New Date(2026, 3, 1).ToShortDateString()
            ' Setting the same date string as both ends gives a range of zero width.
            l_Dialog.Maximum = l_Dialog.Minimum
            Assert.True(Refuses(Function()
                                    l_Dialog.AcceptButton.PerformClick()
                                    Return l_Dialog.DialogResult = System.Windows.Forms.DialogResult.OK
                                End Function))
        End Using
    End Sub

End Class
