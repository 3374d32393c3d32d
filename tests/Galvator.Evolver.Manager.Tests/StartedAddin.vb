Imports Microsoft.Office.Interop

''' <summary>The globals the start sets, over a context made behind the licence check (a checked-out licence of
''' the given edition is attached); they are dropped after each test.</summary>
Public MustInherit Class StartedAddin
    Implements IDisposable

    ''' <summary>The context as the start makes it; what it would show the user is kept here instead.</summary>
    Protected Class ShowingContext
        Inherits EvolverContext
        Public ReadOnly Shown As New List(Of Exception)
        Public Sub New(p_Workbook As Excel.Workbook)
            MyBase.New(p_Workbook, Nothing, g_DebugLog, New ProductVersion("8.0.0"))
        End Sub
        Public Overrides Sub DisplayAppException(p_Exception As Exception, Optional p_DescriptionOfHighLevelFailure As String = Nothing, Optional p_IgnoreDisplayAlertsOff As Boolean = False)
            Shown.Add(p_Exception)
        End Sub
        ' Usage counts go to the licensing library through the licence's handle, which a test licence has not.
        Protected Overrides Function MakeTelemetryObject() As PrisalinTelemetry
            Return Nothing
        End Function
    End Class

    Private Shared Function Unstarted(Of T)() As T
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
    End Function

    ' What the start leaves set up, without its licence check: the application object (the dispatcher reads its
    ' known-workbook refresh) and the Excel interface as they are before their start runs; a user workbook is active.
    ' Given a folder, the add-in workbook is saved there first: the add-in's program folder (its examples) is that one.
    Protected Shared Function Started(Optional p_Edition As ProductEdition = ProductEdition.Professional, Optional p_AddinFolder As String = Nothing) As ShowingContext
        UseTestFolderAsSystemDirectory()
        Dim l_Workbook = NewAddinWorkbook()
        If p_AddinFolder IsNot Nothing Then l_Workbook.SaveAs(IO.Path.Combine(p_AddinFolder, "Evolver.xlsx"))
        l_Workbook.IsAddin = True
        g_DebugLog = New DebugLog(IO.Path.Combine(IO.Path.GetTempPath(), "evolver-manager-tests.log"), LogEnabledState.Disabled)
        g_ExcelApplication = l_Workbook.Application
        Dim l_Context As New ShowingContext(l_Workbook)
        g_Context = l_Context
        AddinTestLicense.Attach(l_Context, p_Edition)
        l_Context.ConfigureExcel4UtilityMacroSheet(l_Workbook)
        g_Application = Unstarted(Of EvolverApplication)()
        g_ExcelInterface = Unstarted(Of ExcelInterface)()
        GetType(ExcelInterface).GetField("m_UIMode", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(g_ExcelInterface, InterfaceMode.Initializing)
        g_OptimizationRunner = New OptimizationRunner()
        g_ExcelApplication.Workbooks.Add()
        g_Context.KnownWorkbooks.Update()
        Return l_Context
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        g_Application = Nothing
        g_Context = Nothing
        g_ExcelInterface = Nothing
        g_OptimizationRunner = Nothing
        g_ExcelApplication = Nothing
    End Sub

    ''' <summary>
    ''' Runs the command as the ribbon sends it; its dialog is answered by p_Answer (the user's edits), then OK, from
    ''' the window's own message loop; a later window (a refusal) is closed with the dialog. Gives the failures shown and
    ''' the names of later windows.
    ''' </summary>
    Protected Shared Function Answering(p_Command As String, p_Answer As Action(Of Form)) As List(Of String)
        Dim l_Shown As New List(Of String), l_Done As New HashSet(Of Form)
        Using l_Timer As New System.Windows.Forms.Timer With {.Interval = 200}
            AddHandler l_Timer.Tick, Sub()
                                         Dim f = System.Windows.Forms.Application.OpenForms.Cast(Of Form)().LastOrDefault(Function(x) x.Visible)
                                         If f Is Nothing OrElse Not l_Done.Add(f) Then Return
                                         Dim l_First = l_Done.Count = 1
                                         If Not l_First Then l_Shown.Add(f.GetType().Name)
                                         f.BeginInvoke(New Action(Sub()
                                                                      Try
                                                                          If l_First Then p_Answer(f) : f.AcceptButton.PerformClick() Else f.Close() : l_Done.First().Close()
                                                                      Catch ex As Exception
                                                                          l_Shown.Add("In the window: " & ex.ToString()) : f.Close()
                                                                      End Try
                                                                  End Sub))
                                     End Sub
            l_Timer.Start()
            Dim l_Count = CType(g_Context, ShowingContext).Shown.Count
            Command.Execute(p_Command, CommandSource.Ribbon)
            l_Shown.AddRange(CType(g_Context, ShowingContext).Shown.Skip(l_Count).Select(Function(e) e.ToString()))
        End Using
        Return l_Shown
    End Function

    Protected Shared Function Control(p_Form As Form, p_Name As String) As Object
        Return p_Form.Controls.Find(p_Name, True).Single()
    End Function

End Class
