Imports Microsoft.Office.Interop

''' <summary>The globals the start sets, over a context made behind the licence check; they are dropped after each test.</summary>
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
    End Class

    Private Shared Function Unstarted(Of T)() As T
        Return CType(Runtime.Serialization.FormatterServices.GetUninitializedObject(GetType(T)), T)
    End Function

    ' What the start leaves set up, without its licence check: the application object (the dispatcher reads its
    ' known-workbook refresh) and the Excel interface as they are before their start runs; a user workbook is active.
    Protected Shared Function Started() As ShowingContext
        UseTestFolderAsSystemDirectory()
        Dim l_Workbook = NewAddinWorkbook()
        l_Workbook.IsAddin = True
        g_DebugLog = New DebugLog(IO.Path.Combine(IO.Path.GetTempPath(), "evolver-manager-tests.log"), LogEnabledState.Disabled)
        g_ExcelApplication = l_Workbook.Application
        Dim l_Context As New ShowingContext(l_Workbook)
        g_Context = l_Context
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

    ''' <summary>The stack of a failure, as one text (Mono names each method it passed).</summary>
    Protected Shared Function Trace(p_Error As Exception) As String
        Return If(p_Error Is Nothing, "(none)", p_Error.ToString())
    End Function

End Class
