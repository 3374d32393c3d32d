''' <summary>Commands run through the dispatcher with the globals the start sets, over a context made behind the licence check.</summary>
Public Class CommandTests
    Implements IDisposable

    Shared Sub New()
        UseTestFolderAsSystemDirectory()
    End Sub

    ' What the start leaves set up, without its licence check. The application object (the dispatcher reads only its
    ' known-workbook refresh) and the Excel interface (ribbon, menus: the commands here only ask it to update) are taken
    ' as they are before their start runs. A model workbook is active, as ribbon commands require.
    Private Shared Sub Started()
        Dim l_Workbook = NewAddinWorkbook()
        g_DebugLog = New DebugLog(IO.Path.Combine(IO.Path.GetTempPath(), "risk-manager-tests.log"), LogEnabledState.Disabled)
        g_ExcelApplication = l_Workbook.Application
        g_Context = New RiskContext(l_Workbook, Nothing, g_DebugLog, New ProductVersion("8.9.0"))
        g_Application = Unstarted(Of RiskApplication)()
        g_ExcelInterface = Unstarted(Of ExcelInterface)()
        ' Disabled, as the interface is until the start sets its mode after loading the ribbon.
        GetType(ExcelInterface).GetField("m_UIMode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(g_ExcelInterface, InterfaceMode.Disabled)
        g_Simulation = New Simulation
        g_ExcelApplication.Workbooks.Add()
    End Sub

    ' The start test needs the globals as a fresh Excel session has them.
    Public Sub Dispose() Implements IDisposable.Dispose
        g_Application = Nothing
        g_Context = Nothing
        g_ExcelInterface = Nothing
        g_Simulation = Nothing
        g_ExcelApplication = Nothing
    End Sub

    Private Shared Function Unstarted(Of T)() As T
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
    End Function

    ' Runs the command; the first window it shows is answered by p_Answer (the user's edits), then its OK button.
    Private Shared Function Answering(p_Command As String, p_Answer As Action(Of Form)) As Exception
        Using l_Timer As New Timer With {.Interval = 200}
            AddHandler l_Timer.Tick, Sub()
                                         Dim f = Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(x) x.Visible)
                                         If f Is Nothing Then Return
                                         l_Timer.Stop()
                                         p_Answer(f)
                                         CType(If(f.AcceptButton, f.Controls.Find("OKButton", True).First()), IButtonControl).PerformClick()
                                     End Sub
            l_Timer.Start()
            Return Xunit.Record.Exception(Sub() Command.Execute(p_Command, CommandSource.Ribbon))
        End Using
    End Function

    <Fact>
    Public Sub SimulationSettingsKeepWhatTheUserLeavesInTheDialog()
        Started()
        Dim l_Error = Answering("RiskCommand_SimulationSettingsDialog", Sub(f) f.Controls.Find("DXComboNoIterations", True).First().Text = "250")
        Assert.Null(l_Error)
        Assert.Equal(250, g_Simulation.Settings.NumIterations)
        ' Closing the dialog (Cancel) leaves the settings as they were.
        Dim l_Shown As New List(Of String)
        Assert.Null(ClosingWindows(Sub() Command.Execute("RiskCommand_SimulationSettingsDialog", CommandSource.Ribbon), l_Shown))
        Assert.Contains("SimulationSettingsDialog", l_Shown)
        Assert.Equal(250, g_Simulation.Settings.NumIterations)
    End Sub

End Class
