''' <summary>The Risk product context over the Risk add-in workbook in the Excel stand-in, as the Risk manager builds it.</summary>
Friend Module TestSupport
    Private ReadOnly s_ExcelWindow As New System.Windows.Forms.Form()

    Public Function NewRiskContext() As RiskContext
        UseTestFolderAsSystemDirectory()
        Dim l_Addin = NewAddinWorkbook()
        ' The add-in's formula templates: report settings are stored in the model as a CONCATENATE formula.
        l_Addin.Worksheets(1).Range("E1").Value = "Concatenate"
        l_Addin.Worksheets(1).Range("F1").Formula = "=CONCATENATE(_P1)"
        l_Addin.Names.Add("TranslatedFormulaTemplates", "=Sheet1!$E$1:$F$1")
        ' Excel's main window, as the host shows one: the progress windows are owned by it.
        CType(l_Addin.Application, Microsoft.Office.Interop.Excel.ApplicationClass).HostWindowHandle = s_ExcelWindow.Handle
        Return New RiskContext(l_Addin, Nothing, New DebugLog(Path.Combine(Path.GetTempPath(), "risk-reporting-tests.log"), LogEnabledState.Disabled),
                               New ProductVersion("8.9.0"))
    End Function

End Module
