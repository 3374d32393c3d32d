Imports DevExpress.XtraEditors

' The welcome screen's state as the add-ins pass it.
Public Class WelcomeScreenTests

    <Fact>
    Public Sub UpdateWithoutRecentFilesOrResourcesClearsTheLinksAndSetsTheStartupBox()
        Dim ctx As New TestContext()
        Using screen As New WelcomeScreen(ctx)
            screen.UpdateDialogState({"C:\Models\First.xlsx"}, {"Examples"}, False)
            ' No list at all is allowed for either.
            screen.UpdateDialogState(Nothing, Nothing, True)
            Assert.True(String.IsNullOrEmpty(Named(Of HyperlinkLabelControl)(screen, "DXHLabelRecentFile1").ToolTip))
            Assert.Equal("<href=></href>", Named(Of HyperlinkLabelControl)(screen, "DXHLabelResource1").Text)
            Assert.True(Named(Of CheckEdit)(screen, "DXCheckShowAtStartUp").Checked)
        End Using
    End Sub

End Class
