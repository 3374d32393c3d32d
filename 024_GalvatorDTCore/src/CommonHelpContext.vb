''' <summary>Help topics shared by the add-ins.</summary>
Public Enum CommonHelpContext
    None = 0
    Graph
    GraphOptionsDialog
    ChartInExcel
    ChartOptions
    MainHelpFile
End Enum
