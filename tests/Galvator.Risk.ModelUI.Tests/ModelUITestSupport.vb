''' <summary>A Risk context over an add-in workbook in the Excel stand-in, and refusals seen as the message box they show.</summary>
Friend Module ModelUITestSupport

    Public Function NewRiskContext() As RiskContext
        UseTestFolderAsSystemDirectory()
        Return New RiskContext(NewAddinWorkbook(), Nothing,
                               New DebugLog(Path.Combine(Path.GetTempPath(), "risk-modelui-tests.log"), LogEnabledState.Disabled),
                               New ProductVersion("8.0.0"))
    End Function

    ''' <summary>Runs a validation; True when it refused the entry (returned False after showing a message, which is closed).</summary>
    Public Function Refuses(p_Validate As Func(Of Boolean)) As Boolean
        Dim l_Result As Boolean = True
        Dim l_Shown As New List(Of String)
        Dim l_Error = ClosingWindows(Sub() l_Result = p_Validate(), l_Shown)
        If l_Error IsNot Nothing Then Throw New Exception("Validation threw", l_Error)
        Return Not l_Result AndAlso l_Shown.Count > 0
    End Function

End Module
