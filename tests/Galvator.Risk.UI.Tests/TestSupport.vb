Imports Microsoft.Office.Interop

' A Risk context over an add-in workbook in the Excel stand-in, as the add-in builds one at start-up.
Friend Module RiskTestSupport
    Private s_Context As RiskContext

    Public Function Context() As RiskContext
        If s_Context Is Nothing Then
            UseTestFolderAsSystemDirectory()
            Galvator.DT.Graphing.GraphLibrary.InitializeLibrary()
            s_Context = New RiskContext(NewAddinWorkbook(), Nothing,
                                        New DebugLog(Path.Combine(Path.GetTempPath(), "risk-ui-tests.log"), LogEnabledState.Disabled),
                                        New ProductVersion("8.0.0"))
        End If
        Return s_Context
    End Function

    ''' <summary>Shows a form without blocking, lets it lay out, and closes it.</summary>
    Public Sub ShowBriefly(p_Form As Form)
        p_Form.Show()
        Application.DoEvents()
        p_Form.Close()
    End Sub
End Module
