' Display text of the enum values the watcher window lists, from the product's string resources.
Friend Class EnumText
    Public Shared Function ReportExcelWorkbookType(ByVal p_Context As ProductContext, ByVal p_Value As Galvator.DT.Reporting.ReportExcelWorkbookType) As String
        Return p_Context.EnumString(p_Value, False)
    End Function
End Class
