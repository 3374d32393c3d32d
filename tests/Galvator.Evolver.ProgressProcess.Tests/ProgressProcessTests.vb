Imports Galvator.Evolver.Progress

''' <summary>The Evolver progress process as Evolver starts it: its loop answers the add-in over the cross-process channels.</summary>
Public Class ProgressProcessTests

    Private Shared Function Flag(p_Channel As CrossProcessChannels) As Boolean
        Return ChannelUtil.CrossProcessChannel_BooleanValue(p_Channel)
    End Function

    Private Shared Sub Raise(p_Channel As CrossProcessChannels)
        ChannelUtil.CrossProcessChannel_BooleanValue(p_Channel) = True
    End Sub

    Private Shared Function WaitFor(p_Condition As Func(Of Boolean), Optional p_Seconds As Integer = 20) As Boolean
        Dim l_End As Date = Date.Now.AddSeconds(p_Seconds)
        While Date.Now < l_End
            If p_Condition() Then Return True
            Thread.Sleep(100)
        End While
        Return p_Condition()
    End Function

    Private Shared Function WatcherShown() As Boolean
        Return Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Visible AndAlso f.GetType().Name = "OptProgressWindowSmall")
    End Function

    ''' <summary>Starts the program's Main (" 8", as Evolver passes its major version) on its own thread.</summary>
    Private Shared s_Failure As Exception

    Private Shared Function Started() As Thread
        UseTestFolderAsSystemDirectory()
        ' The channels live in a file of the test folder, so other runs on this machine do not share them.
        Environment.SetEnvironmentVariable("EVLIB_TEMPDATA_DIR", AppDomain.CurrentDomain.BaseDirectory)
        ChannelUtil.ClearCrossProcessChannels()
        s_Failure = Nothing
        Dim l_Main As New Thread(Sub() s_Failure = Record.Exception(Sub() Reflection.Assembly.Load("Galvator.Evolver.ProgressProcess8").EntryPoint.Invoke(Nothing, {New String() {" 8"}})))
        l_Main.SetApartmentState(ApartmentState.STA)
        l_Main.IsBackground = True
        l_Main.Start()
        Return l_Main
    End Function

    <Fact>
    Public Sub ProgressProcessOpensTheWatcherWithItsTextsAndClosesItOnTheChannels()
        ' Evolver holds this mutex while it is loaded; here the test's thread holds it.
        Using l_AddinLoaded As New Mutex(True, MutexUtil.EVOLVER_MUTEX_ADDIN_LOADED)
            Dim l_Main = Started()
            ' As a run starts: the configuration goes to the temp file, then the request.
            SerializationUtil.SerializeObjectToTempFile(New OptWatcherConfiguration With {
                .ExcelProcessID = Process.GetCurrentProcess().Id, .Language = Language.English,
                .OptimizationEngine = OptimizerEngine.GeneticAlgorithm, .Runtime_TrialCount = 100,
                .ProgressGraphPath = IO.Path.Combine(IO.Path.GetTempPath(), "EvolverProgressGraph.png")})
            Raise(CrossProcessChannels.StartWatcherWindow)
            Assert.True(WaitFor(Function() Flag(CrossProcessChannels.WatcherInstantiatedInProgressProcessResponseReceived)), s_Failure?.ToString())
            Assert.False(Flag(CrossProcessChannels.StartWatcherWindow))
            Assert.True(WaitFor(AddressOf WatcherShown))
            ' Its caption and controls show English text, read on the window's thread (a missing string reads as "<key>").
            Dim l_Window As Form = Application.OpenForms.Cast(Of Form)().First(Function(f) f.GetType().Name = "OptProgressWindowSmall")
            Dim l_Texts As New List(Of String)
            Dim l_Add As Action(Of Control) = Sub(c)
                                                  l_Texts.Add(c.Text)
                                                  For Each l_Child As Control In c.Controls
                                                      l_Add(l_Child)
                                                  Next
                                              End Sub
            l_Window.Invoke(Sub() l_Add(l_Window))
            Assert.Contains("Evolver - Optimization Progress", l_Texts)
            Assert.Empty(l_Texts.Where(Function(t) Text.RegularExpressions.Regex.IsMatch(t, "<[\w\.]+>")))

            ' As the run ends: the window closes and its stopping information is left for Evolver.
            Raise(CrossProcessChannels.CloseProgressWindow)
            Assert.True(WaitFor(Function() Flag(CrossProcessChannels.ShutDownWatcherInProgressProcessResponseReceived)))
            Dim l_Stopping = CType(SerializationUtil.DeserializeObjectFromTempFile(GetType(OptWatcherStoppingInformation), True), OptWatcherStoppingInformation)
            Assert.Equal("Hello from OptWatcherStoppingInformation", l_Stopping.TestString)
            Assert.False(WatcherShown())

            ' Evolver's shutdown: answered with PrintPassed, then the program ends.
            Raise(CrossProcessChannels.ShutdownEvolverProgressProcess)
            Assert.True(WaitFor(Function() Flag(CrossProcessChannels.PrintPassed)), "No answer to the shutdown.")
            Assert.True(l_Main.Join(20000), "The program did not end.")
            Assert.Null(s_Failure)
            l_AddinLoaded.ReleaseMutex()
        End Using
        ChannelUtil.ClearCrossProcessChannels()
    End Sub

    <Fact>
    Public Sub ProgressProcessEndsWhenEvolverIsNotLoaded()
        UseTestFolderAsSystemDirectory()
        ' Mono writes registry changes out later; the new process must read the system directory now.
        Using l_Key = Microsoft.Win32.Registry.LocalMachine.OpenSubKey("Software\Wow6432Node\Galvator", True)
            l_Key.Flush()
        End Using
        Dim l_Exe As String = Reflection.Assembly.Load("Galvator.Evolver.ProgressProcess8").Location
        Using l_Process As Process = Process.Start(New ProcessStartInfo("mono", """" & l_Exe & """ "" 8""") With {.UseShellExecute = False, .RedirectStandardError = True})
            Dim l_Errors As String = l_Process.StandardError.ReadToEnd()
            Assert.True(l_Process.WaitForExit(30000))
            Assert.True(l_Process.ExitCode = 0, l_Errors)
        End Using
    End Sub

End Class
