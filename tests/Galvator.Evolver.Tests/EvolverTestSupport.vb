Imports Microsoft.Office.Interop

''' <summary>An Evolver context over an add-in workbook in the Excel stand-in, and a user workbook beside it.</summary>
Friend Module EvolverTestSupport

    Public Function NewContext() As EvolverContext
        UseTestFolderAsSystemDirectory()
        Dim l_Context As New EvolverContext(NewAddinWorkbook(), Nothing,
                                            New DebugLog(Path.Combine(Path.GetTempPath(), "evolver-tests.log"), LogEnabledState.Disabled),
                                            New ProductVersion("8.0.0"))
        ' Excel's main window, which the add-in's windows are placed on and owned by.
        Dim l_MainWindow As New System.Windows.Forms.Form With {.Text = "Excel", .ShowInTaskbar = False, .Tag = "NoAutoClose"}
        l_MainWindow.Show()
        CType(l_Context.ExcelApplication, Excel.ApplicationClass).HostWindowHandle = l_MainWindow.Handle
        ' As the add-in's start does: the utility macro sheet that formula translation runs on.
        l_Context.ConfigureExcel4UtilityMacroSheet(l_Context.AddinWorkbook)
        Return l_Context
    End Function

    Public Function NewUserWorkbook(p_Context As EvolverContext) As Excel.Workbook
        Dim l_Workbook As Excel.Workbook = p_Context.ExcelApplication.Workbooks.Add()
        p_Context.KnownWorkbooks.Update()
        Return l_Workbook
    End Function

End Module
