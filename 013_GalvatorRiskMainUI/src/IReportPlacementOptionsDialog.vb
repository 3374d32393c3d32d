' Sets a ReportExcelWorkbookType and reads it back through a ByRef parameter.
Imports Galvator.DT.Reporting

Public Interface IReportPlacementOptionsDialog

#Region "Method Interface"

    Sub SetDialogState(ByVal p_Location As ReportExcelWorkbookType)

    Sub GetDialogState(ByRef p_Location As ReportExcelWorkbookType)

#End Region

End Interface
