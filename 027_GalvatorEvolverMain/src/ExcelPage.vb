''' <summary>
''' Describes one worksheet page of a generated optimization report (the Evolver's counterpart of the page the
''' Risk report setup keeps). As a Structure, an item read from a list is a copy.
''' </summary>
Public Structure ExcelPage
    Public ExcelSheetName As String
    Public ExcelSheetIsLandscape As Boolean
    Public RequirePostDevExUpdate As Boolean
    Public OptIsLogReport As Boolean
    Public ReportTitle As String
    Public ModelName As String
    Public OptIDForEvLogReadRecordVB As Integer
    Public OptIsEFResult As Boolean
End Structure
