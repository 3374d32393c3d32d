Imports System.Net
Imports System.Threading

''' <summary>
''' Runs the updater's jobs through its own controllers and dialogs (under Xvfb), with the update
''' URL on a small server on this machine.
''' </summary>
Public Class UpdaterTests

    ''' <summary>
    ''' Shared by every test in the class: the first Configure call creates and shows it, and its
    ''' handle then serves as the parent window both for library initialization and for each startup
    ''' configuration.
    ''' </summary>
    Private Shared s_Parent As Form

    ''' <summary>Sets the updater's globals as its start-up does, for one update offer.</summary>
    Private Shared Sub Configure(p_Url As String, Optional p_UpdateVersion As String = "8.1.0", Optional p_UpdateBuild As Integer = 200,
                                 Optional p_License As ProductLicenseType = ProductLicenseType.Paid, Optional p_Maintenance As MaintenanceStatus = MaintenanceStatus.Sufficient)
        ' Created only once, so every test uses the same parent handle; that handle is also the
        ' one the library context was first initialized with.
        If s_Parent Is Nothing Then
            s_Parent = New Form With {.Text = "Book1 - Excel"}
            s_Parent.Show()
        End If
        ' InitializeLibrary runs only while g_Context is Nothing, so later calls keep the first
        ' context and its registry root.
        If g_Context Is Nothing Then InitializeLibrary(Product.StatTools, "8.0.0", s_Parent.Handle, Language.English)
        ' Each call replaces the whole global configuration, so a test sees only the offer it
        ' passed in. The installed release is fixed at 8.0.0 build 100, and the offered version
        ' and build come from the arguments.
        g_Configuration = New SoftwareUpdaterStartupConfiguration(Product.StatTools, p_License, "8.0.0", 100, p_UpdateVersion, p_UpdateBuild, False,
                                                                  #12/1/2026#, p_Maintenance, p_Url, Product.StatTools, True, True, False, s_Parent.Handle, Language.English)
    End Sub

    ''' <summary>
    ''' Runs the message loop in 20 ms steps until the condition holds or the budget runs out, so
    ''' 20000 ms allows no more than about 1000 passes. The last check is returned, so a condition
    ''' met on the final pass still counts.
    ''' </summary>
    Private Shared Function PumpUntil(p_Done As Func(Of Boolean), p_Milliseconds As Integer) As Boolean
        Dim l_Watch = Stopwatch.StartNew()
        While Not p_Done() AndAlso l_Watch.ElapsedMilliseconds < p_Milliseconds
            ' Dialogs and download callbacks run on this UI thread, so without pumping the
            ' condition could never change.
            Application.DoEvents()
            Thread.Sleep(20)
        End While
        Return p_Done()
    End Function

    Private Shared Sub CloseActiveForm()
        ' Skips a form that is already disposed, then pumps once so the close is processed before
        ' the test deletes files or the next test starts.
        If g_ActiveForm IsNot Nothing AndAlso Not g_ActiveForm.IsDisposed Then g_ActiveForm.Close()
        Application.DoEvents()
    End Sub

    <Fact>
    Public Sub Download_FollowsTheUpdateUrlToTheInstaller_AndOffersToInstallIt()
        ' The upper bound is 200000, so the array holds 200001 bytes. Seed 7 gives the same
        ' content on every run, and the download is compared with it byte for byte.
        Dim l_Installer(200000) As Byte
        Call New Random(7).NextBytes(l_Installer)
        ' Random.Next excludes its upper bound, so the port falls between 20000 and 39999.
        Dim l_Port = New Random().Next(20000, 40000)
        Dim l_Requests As New List(Of String)
        Using l_Server As New HttpListener()
            l_Server.Prefixes.Add($"http://localhost:{l_Port}/")
            l_Server.Start()
            Dim l_Serve As New Thread(
                Sub()
                    ' The loop ends once the listener stops at the end of the Using. The blocked
                    ' GetContext then throws, the empty Catch swallows it, and IsListening is
                    ' False.
                    While l_Server.IsListening
                        Try
                            Dim l_Call = l_Server.GetContext()
                            SyncLock l_Requests : l_Requests.Add(l_Call.Request.RawUrl) : End SyncLock
                            ' A request under /update is redirected to the installer name, and
                            ' every other request gets the installer bytes. The client therefore
                            ' has to follow the redirect to learn the file name checked below.
                            If l_Call.Request.RawUrl.StartsWith("/update") Then
                                l_Call.Response.Redirect($"http://localhost:{l_Port}/GalvatorSetup-8.1.0.exe")
                            Else
                                l_Call.Response.ContentLength64 = l_Installer.Length
                                l_Call.Response.OutputStream.Write(l_Installer, 0, l_Installer.Length)
                            End If
                            ' Closing completes the response; without it the client would keep
                            ' waiting for more data.
                            l_Call.Response.Close()
                        Catch
                        End Try
                    End While
                End Sub) With {.IsBackground = True}
            l_Serve.Start()
            ' The updater appends installed_version and installed_build to this query. The
            ' assertion below shows it sends the offered 8.1.0 and 200, not the installed 8.0.0
            ' and 100.
            Configure($"http://localhost:{l_Port}/update?product=5")

            DownloadProgressDialogController.Display(True)

            Assert.True(PumpUntil(Function() TypeOf g_ActiveForm Is InstallDialog, 20000))
            Assert.Equal("GalvatorSetup-8.1.0.exe", g_DownloadFileName)
            Assert.Equal(Path.Combine(Path.GetTempPath(), "GalvatorSetup-8.1.0.exe"), g_TempDownloadFullPath)
            Assert.Equal(l_Installer, File.ReadAllBytes(g_TempDownloadFullPath))
            Assert.Contains("/update?product=5&installed_version=8.1.0&installed_build=200", l_Requests)
            CloseActiveForm()
            ' Deleted after the dialog is closed, so each run starts without an earlier download
            ' in the temp folder.
            File.Delete(g_TempDownloadFullPath)
        End Using
    End Sub

    <Fact>
    Public Sub Download_FromAnUnreachableUrl_ShowsTheFailure()
        ' No server answers on port 9 here, so the download request fails.
        Configure("http://localhost:9/update?product=5")

        DownloadProgressDialogController.Display(True)

        ' Nothing is pumped before this read, so the failure is already on the dialog by the time
        ' Display returns.
        Dim l_Dialog = CType(g_ActiveForm, DownloadProgressDialog)
        Assert.Equal(System.Drawing.Color.Red, l_Dialog.DXLabelInfo.Appearance.ForeColor)
        Assert.Contains("localhost:9/update", l_Dialog.DXLabelInfo.Text)
        CloseActiveForm()
    End Sub

    <Fact>
    Public Sub Postpone_IsStoredForThirtyDaysWithTheVersion_AndOnlyOfferedWhenAllowed()
        Configure("http://localhost:9/update")
        Dim l_Key = g_Context.RootRegistryKey(RegistryBranch.CurrentUser)
        ' Built with True, the dialog offers Postpone, as the click below shows. Display(False) at
        ' the end yields a dialog where the button is hidden.
        Dim l_Dialog As New CheckForUpdatesDialog(True)
        Dim l_Controller As New CheckForUpdatesDialogController(l_Dialog)
        l_Controller.DisplayDialog()
        PumpUntil(Function() l_Dialog.Visible, 5000)

        l_Dialog.DXButtonPostpone.PerformClick()

        ' The value is today's OLE date plus 30, then "|", then the offered version. For example,
        ' an OADate of 46000 is stored as "46030|8.1.0".
        Dim l_Stored = RegistryUtil.ReadValue(l_Key, "SuppressProductUpdateMessages2", "")
        Assert.Equal($"{Date.Today.ToOADate() + 30}|8.1.0", l_Stored)
        Assert.True(l_Dialog.IsDisposed)
        Assert.True(Galvator.DT.CoreUI.SoftwareUpdateUtil.IsPostponed(l_Key, "SuppressProductUpdateMessages2"))
        ' Cleared so later tests and runs are not suppressed by this postponement.
        RegistryUtil.WriteValue(l_Key, "SuppressProductUpdateMessages2", "")

        CheckForUpdatesDialogController.Display(False)
        Assert.False(CType(g_ActiveForm, CheckForUpdatesDialog).DXButtonPostpone.Visible)
        CloseActiveForm()
    End Sub

    <Theory>
    <InlineData("8.0.0", 140, ProductLicenseType.Paid, "(build 140)", Nothing)>
    <InlineData("8.1.0", 140, ProductLicenseType.Paid, Nothing, "140")>
    <InlineData("8.1.0", 140, ProductLicenseType.SMA, "expired", Nothing)>
    Public Sub UpdateMessage_ShowsTheBuildOnlyForAPatch_AndMaintenanceOnlyForSMA(p_Version As String, p_Build As Integer, p_License As ProductLicenseType, p_Shown As String, p_NotShown As String)
        ' Maintenance is always Expired here, so only the licence type decides whether "expired"
        ' appears. Against the installed 8.0.0, the 8.0.0 row is a patch and the 8.1.0 rows are
        ' new versions.
        Configure("http://localhost:9/update", p_Version, p_Build, p_License, MaintenanceStatus.Expired)

        CheckForUpdatesDialogController.Display(True)

        ' The text is read before the dialog is closed.
        Dim l_Text = CType(g_ActiveForm, CheckForUpdatesDialog).DXLabelMain.Text
        CloseActiveForm()
        If p_Shown IsNot Nothing Then Assert.Contains(p_Shown, l_Text)
        If p_NotShown IsNot Nothing Then Assert.DoesNotContain(p_NotShown, l_Text)
        If p_License <> ProductLicenseType.SMA Then Assert.DoesNotContain("expired", l_Text)
    End Sub

    ''' <summary>Starts the updater exe as 044 does; its log goes to its own temp folder.</summary>
    Private Shared Function RunUpdater(p_Arguments As String, ByRef p_Log As String) As Boolean
        ' Each run gets its own random temp folder. Because TMPDIR points there, the exe's temp
        ' path and its log land in that folder.
        Dim l_Temp = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName
        Dim l_Exe = Path.Combine(Path.GetDirectoryName(GetType(StartupForm).Assembly.Location), "Galvator.DT.SoftwareUpdater8.exe")
        ' UseShellExecute must be False for EnvironmentVariables to reach the child process.
        ' MONO_IOMAP=all makes Mono ignore case and backslash differences in paths.
        Dim l_Info As New ProcessStartInfo("mono", $"""{l_Exe}"" {p_Arguments}") With {.UseShellExecute = False}
        l_Info.EnvironmentVariables("TMPDIR") = l_Temp
        l_Info.EnvironmentVariables("MONO_IOMAP") = "all"
        Using l_Process = Process.Start(l_Info)
            Dim l_Exited = l_Process.WaitForExit(30000)
            ' A run still going after 30 s is killed and counts as a failure. A missing log yields
            ' "", so text assertions still work.
            If Not l_Exited Then l_Process.Kill()
            Dim l_LogFile = Directory.GetFiles(l_Temp, "*SoftwareUpdater.log").FirstOrDefault()
            p_Log = If(l_LogFile Is Nothing, "", File.ReadAllText(l_LogFile))
            Return l_Exited AndAlso l_Process.ExitCode = 0
        End Using
    End Function

    <Fact>
    Public Sub StartUp_EndsQuietly_OnMissingArgumentsOrAParentWindowThatIsNoProcess()
        Dim l_Log As String = Nothing

        ' This call has 15 arguments. With one missing, start-up ends with exit code 0 before it
        ' logs its arguments.
        Assert.True(RunUpdater("5 1 8.0.0 100 8.1.0 200 False 12/1/2026 1 http://localhost:9/update 5 False True 0 0", l_Log))
        Assert.DoesNotContain("Startup Arguments", l_Log)

        ' With all 16 arguments and a final 0, start-up logs the invalid process id and still
        ' exits with code 0.
        Assert.True(RunUpdater("5 1 8.0.0 100 8.1.0 200 False 12/1/2026 1 http://localhost:9/update 5 False True 0 0 0", l_Log))
        Assert.Contains("Shutting Down, Invalid ProcessID", l_Log)
    End Sub

End Class
