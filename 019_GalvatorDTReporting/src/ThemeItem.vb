''' <summary>
''' Themed report parts, numbered implicitly from ReportHeader at 0 to DataBackground at 8.
''' </summary>
Public Enum ThemeItem
    ReportHeader
    TableTitle
    TableTitleFont
    ReportTableHeader
    ModelTableHeader
    ModelTableInterior
    TableLighterBorder
    TableDarkerBorder
    DataBackground
End Enum
