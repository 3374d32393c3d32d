''' <summary>
''' Report destinations; the placement dialog offers NewWorkbook and ActiveWorkbook, and any other
''' value shows as ActiveWorkbook.
''' </summary>
Public Enum ReportExcelWorkbookType
    None
    ActiveWorkbook
    NewWorkbook
    SpecifiedExcelWorkbook
End Enum
