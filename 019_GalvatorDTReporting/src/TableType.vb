''' <summary>
''' Report is 0 and therefore the default; Model is 1.
''' </summary>
Public Enum TableType
    Report
    Model
End Enum
