Imports Galvator.Risk.Progress
Imports System.Windows.Forms

''' <summary>The progress process as Risk starts it: its main loop answers the add-in over the cross-process channels.</summary>
Public Class ProgressProcessTests

    ''' <summary>The channels live in a file of the test folder, so other runs on this machine do not share them.</summary>
    Private Shared Sub UseTestFolderForChannels()
        UseTestFolderAsSystemDirectory()
        Environment.SetEnvironmentVariable("EVLIB_TEMPDATA_DIR", AppDomain.CurrentDomain.BaseDirectory)
    End Sub

    Private Shared Function Flag(p_Channel As CrossProcessChannels) As Boolean
        Return ChannelUtil.CrossProcessChannel_BooleanValue(p_Channel)
    End Function

    Private Shared Function WaitFor(p_Condition As Func(Of Boolean), Optional p_Seconds As Integer = 20) As Boolean
        Dim l_End As Date = Date.Now.AddSeconds(p_Seconds)
        While Date.Now < l_End
            If p_Condition() Then Return True
            Thread.Sleep(100)
        End While
        Return p_Condition()
    End Function

    <Fact>
    Public Sub ProgressProcessAnswersTheAddinsRequestsAndEndsWhenTold()
        UseTestFolderForChannels()
        ChannelUtil.ClearCrossProcessChannels()
        ' The add-in holds this mutex while it is loaded; here another thread of this process holds it.
        Using l_AddinLoaded As New Mutex(True, MutexUtil.ATRISK_MUTEX_ADDIN_LOADED)
            Dim l_Failure As Exception = Nothing
            Dim l_Main As New Thread(Sub() l_Failure = Record.Exception(Sub() GetType(Galvator.Risk.ProgressProcess.FormMain).Assembly.EntryPoint.Invoke(Nothing, {New String() {" 1"}})))
            l_Main.SetApartmentState(ApartmentState.STA)
            l_Main.Start()

            ' A request that finds no watcher is consumed and not answered.
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.ShutDownWatcherInProgressProcessRequested) = True
            Assert.True(WaitFor(Function() Not Flag(CrossProcessChannels.ShutDownWatcherInProgressProcessRequested)), l_Failure?.ToString())
            Assert.False(Flag(CrossProcessChannels.ShutDownWatcherInProgressProcessResponseReceived))

            ' A close request is answered once handled, also when no window is open.
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CloseProgressWindowInProgressProcessRequested) = True
            Assert.True(WaitFor(Function() Flag(CrossProcessChannels.CloseProgressWindowInProgressProcessResponseReceived)))
            Assert.False(Flag(CrossProcessChannels.CloseProgressWindowInProgressProcessRequested))

            ' An optimization's request opens RISKOptimizer's small progress window (its button shows the watcher); both
            ' show English text, where a key the string table lacks would show as "<key>". The watcher is closed on request.
            SerializationUtil.SerializeObjectToTempFile(New OptWatcherConfiguration With {
                .ExcelProcessID = Process.GetCurrentProcess().Id, .Language = Language.English, .OptimizationEngine = Galvator.Risk.Main.OptimizerEngine.GeneticAlgorithm,
                .Runtime_TrialCount = 100, .ProgressGraphPath = IO.Path.Combine(IO.Path.GetTempPath(), "RiskProgressGraph.png")})
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CreateWatcherViewInProgressProcessRequested) = True
            Assert.True(WaitFor(Function() Flag(CrossProcessChannels.WatcherInstantiatedInProgressProcessResponseReceived)), l_Failure?.ToString())
            Dim l_Small As Form = Application.OpenForms.OfType(Of OptProgressWindowSmall)().Single()
            Dim l_Texts As Func(Of Control, IEnumerable(Of String)) = Nothing
            l_Texts = Function(c) {c.Text}.Concat(c.Controls.Cast(Of Control)().SelectMany(l_Texts))
            Dim l_Raw = CType(l_Small.Invoke(Function()
                                                 CType(l_Small.Controls.Find("DXButtonShowWatcher", True).Single(), IButtonControl).PerformClick()
                                                 Return {l_Small}.Concat(Application.OpenForms.OfType(Of OptWatcherWindow)()).SelectMany(l_Texts).
                                                     Where(Function(t) Text.RegularExpressions.Regex.IsMatch(If(t, ""), "<[\w.]+_[\w.]+>")).ToList()
                                             End Function), List(Of String))
            Assert.Empty(l_Raw)
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.ShutDownWatcherInProgressProcessRequested) = True
            Assert.True(WaitFor(Function() Flag(CrossProcessChannels.ShutDownWatcherInProgressProcessResponseReceived)))

            ' While it runs, the progress window's place is kept between runs; an unsaved place (also 0,0) reads back empty.
            Call New SerializedInformation(New Drawing.Point(120, 40), True).WriteToRegistry()
            Assert.Equal(New Drawing.Point(120, 40), SerializedInformation.ReadFromRegistry().Location)
            Assert.True(SerializedInformation.ReadFromRegistry().SuppressCPUMonitor)
            Call New SerializedInformation(Drawing.Point.Empty, False).WriteToRegistry()
            Assert.Equal(Drawing.Point.Empty, SerializedInformation.ReadFromRegistry().Location)

            ' Termination is answered first and wins over a request raised in the same tick.
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.TerminateProgressProcess) = True
            ChannelUtil.CrossProcessChannel_BooleanValue(CrossProcessChannels.CreateProgressWindowInProgressProcessRequested) = True
            Assert.True(WaitFor(Function() Flag(CrossProcessChannels.TerminateProgressProcessAckd)))
            Assert.True(l_Main.Join(20000))
            Assert.True(Flag(CrossProcessChannels.CreateProgressWindowInProgressProcessRequested))
            l_AddinLoaded.ReleaseMutex()
        End Using
        ChannelUtil.ClearCrossProcessChannels()
    End Sub

    <Fact>
    Public Sub ProgressProcessEndsWhenTheAddinIsNotLoaded()
        UseTestFolderForChannels()
        ' Mono writes registry changes out later; the new process must read the system directory now.
        Using l_Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\Galvator", True)
            l_Key.Flush()
        End Using
        Dim l_Exe As String = GetType(Galvator.Risk.ProgressProcess.FormMain).Assembly.Location
        Using l_Process As Process = Process.Start(New ProcessStartInfo("mono", """" & l_Exe & """ "" 1""") With {.UseShellExecute = False, .RedirectStandardError = True})
            Dim l_Errors As String = l_Process.StandardError.ReadToEnd()
            Assert.True(l_Process.WaitForExit(30000))
            Assert.True(l_Process.ExitCode = 0, l_Errors)
        End Using
    End Sub

End Class
