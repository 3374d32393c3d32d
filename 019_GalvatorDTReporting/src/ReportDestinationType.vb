Public Enum ReportDestinationType
    None
    Excel
    PDF
    ''' <summary>
    ''' Print is 5, so the values 3 and 4 are unused.
    ''' </summary>
    Print = 5
    ''' <summary>Destinations its callers name besides the four above; they follow Print.</summary>
    PrintOrPDF
    PrintPreview
    ExcelTemplate
    ExcelNative
    ExcelHTML
    Word
    PowerPoint
    Media
    Export
    Copy
    ActiveWorkbook
    NewWorkbook
End Enum
