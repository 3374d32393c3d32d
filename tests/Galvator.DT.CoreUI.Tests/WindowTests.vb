Imports DevExpress.XtraEditors

' The standard windows, opened through WinFormsProductContext as the add-ins open them (run under Xvfb).
Public Class WindowTests

    <Fact>
    Public Sub AboutDialogShowsTheVersionAndHidesTheRegisteredUserForATrial()
        Dim ctx As New TestContext()
        ctx.AttachLicense(New ReadOnlyLicense(ProductLicenseType.Trial))
        ' The dialog exists before the probe starts polling; DisplayDialog then runs the modal
        ' loop in which the probe's timer fires.
        Dim dialog As New AboutDialog(ctx)
        ' Inside the window: the version from TestContext, no registered user and the trial
        ' message for a Trial licence, then the licence manager button, whose click ends the
        ' dialog with DisplayLicenseManager.
        Dim probe As New WindowProbe(Of AboutDialog)(
            Sub(f)
                Assert.Contains("8.6.1", Named(Of Control)(f, "PalTLPLabelProductVersion").Text)
                Assert.False(Named(Of Control)(f, "PalTLPLabelLicenseRegisteredUser").Visible)
                Assert.True(Named(Of Control)(f, "PalTLPLabelTrialMessage").Visible)
                Named(Of SimpleButton)(f, "ButtonLicenseManager").PerformClick()
            End Sub)
        Dim result As AboutDialogResult = dialog.DisplayDialog()
        ' Rethrows any assertion that failed inside the window before the returned result is
        ' checked.
        probe.Check()
        Assert.Equal(AboutDialogResult.DisplayLicenseManager, result)
    End Sub

    <Fact>
    Public Sub WelcomeScreenListsRecentFilesAndReportsTheClickedOne()
        Dim ctx As New TestContext()
        Dim screen As New WelcomeScreen(ctx)
        Dim clicked As String = Nothing
        Dim showAtStartup As Boolean? = Nothing
        AddHandler screen.SelectedLinkClick, Sub(link) clicked = link
        AddHandler screen.ShowAtStartupChecked, Sub(value) showAtStartup = value
        ' Two recent files fill links 1 and 2 only, so link 3 stays hidden; the startup box is
        ' ticked here, before the window is shown.
        screen.UpdateDialogState({"C:\Models\First.xlsx", "C:\Models\Second.xlsx"}, {"Examples"}, True)
        Dim probe As New WindowProbe(Of WelcomeScreen)(
            Sub(f)
                Assert.True(Named(Of Control)(f, "DXHLabelRecentFile2").Visible)
                Assert.False(Named(Of Control)(f, "DXHLabelRecentFile3").Visible)
                ' The box was ticked by UpdateDialogState; only the user's change is reported.
                Assert.Null(showAtStartup)
                ' Unticking is reported as False, and clicking link 2 reports the second file's
                ' path.
                Named(Of CheckEdit)(f, "DXCheckShowAtStartUp").Checked = False
                Click(Named(Of Control)(f, "DXHLabelRecentFile2"))
                f.Close()
            End Sub)
        ' Blocks until the probe closes the window.
        ctx.DisplayModalDialog(screen)
        probe.Check()
        Assert.Equal("C:\Models\Second.xlsx", clicked)
        Assert.Equal(False, showAtStartup)
    End Sub

    <Fact>
    Public Sub ProgressWindowShowsItsTextAndCancelIsRecorded()
        Dim ctx As New TestContext()
        ' Shown modelessly, so DoEvents lets it become visible; Finally closes it even when an
        ' assertion fails, which gives the application back its enabled state.
        Dim progress As ISimpleProgressWindow = ctx.ShowSimpleProgressWindow("Copying cells", "Copy", Nothing, Nothing, True)
        Try
            Application.DoEvents()
            Dim form As Form = CType(progress, Form)
            Assert.True(form.Visible)
            ' The caption is the product name, a dash, then the given title.
            Assert.Equal(ctx.ProductName & " - Copy", form.Text)
            Assert.Equal("Copying cells", Named(Of Control)(form, "DXLabelProgressText").Text)
            progress.PercentDone = 40
            Assert.False(progress.Canceled)
            Named(Of SimpleButton)(form, "DXButtonCancel").PerformClick()
            Assert.True(progress.Canceled)
        Finally
            progress.Close()
        End Try
        ' Closing gives the application back the state it had before the window.
        Assert.Equal(AppEnabledState.FullyEnabled, ctx.AppEnabledState)
    End Sub

    <Fact>
    Public Sub ExplicitUpdateCheckWithoutALicenceSystemTellsTheUser()
        Dim ctx As New TestContext()
        ' A bought licence whose System is LicenseSystem.None, so the explicit check cannot go
        ' ahead.
        ctx.AttachLicense(New ReadOnlyLicense(ProductLicenseType.Bought))
        Dim caption As String = Nothing
        ' A probe of Form matches the first visible form of any kind, here the message box, whose
        ' caption is kept before it is closed.
        Dim probe As New WindowProbe(Of Form)(
            Sub(f)
                caption = f.Text
                f.Close()
            End Sub)
        ' The check returns False, shows one message in a box captioned with the product name, and
        ' records that text once in Messages.
        Assert.False(SoftwareUpdateUtil.CheckForUpdates(ctx, True, True, IntPtr.Zero))
        probe.Check()
        Assert.Equal(ProductInfo.ProductName(Product.Risk), caption)
        Assert.Equal({"Error checking for updates: Unsupported licensing system."}, ctx.Messages)
    End Sub

End Class
