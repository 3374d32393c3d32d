Imports Microsoft.Office.Interop

''' <summary>The Risk product context as the Risk manager builds it, over an add-in workbook in the Excel stand-in.</summary>
Friend Module RiskTestSupport

    Public Function NewRiskContext() As RiskContext
        UseTestFolderAsSystemDirectory()
        Return New RiskContext(NewAddinWorkbook(), Nothing,
                               New DebugLog(Path.Combine(Path.GetTempPath(), "risk-main-tests.log"), LogEnabledState.Disabled),
                               New ProductVersion("8.0.0"))
    End Function

End Module
