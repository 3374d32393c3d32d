Imports Microsoft.Office.Interop

''' <summary>The Risk product context as the Risk manager builds it, over an add-in workbook in the Excel stand-in.</summary>
Friend Module RiskTestSupport

    Public Function NewRiskContext(Optional p_Version As String = "8.9.0") As RiskContext
        UseTestFolderAsSystemDirectory()
        Return New RiskContext(NewAddinWorkbook(), Nothing,
                               New DebugLog(Path.Combine(Path.GetTempPath(), "risk-main-tests.log"), LogEnabledState.Disabled),
                               New ProductVersion(p_Version))
    End Function

End Module
