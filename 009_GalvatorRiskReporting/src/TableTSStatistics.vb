' Lays out a fixed six-column time-series statistics table with one wide first column and five
' narrower ones. Subheader cells are labels and body cells are data. Both are passed with the
' period count to the base time-series initializer.
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main

''' <summary>
''' TableTSStatistics
''' </summary>
Public Class TableTSStatistics
    Inherits DXTable

#Region "Constructors and intializers"


    ''' <summary>
    ''' Maximum number of rows allowed per results table.
    ''' </summary>
    Public Const C_MAXIMUM_NUMBER_ROWS As Integer = 24


    Sub New(ByVal p_NumberOfPeriods As Integer)
        'Header Row, with subheaders
        MyBase.New(True)
        Dim N As Integer = 6

        ' Define cell types
        Dim columnTypeSubheader(N) As CellSubType
        Dim columnTypeData(N) As CellSubType
        Dim columnWidth(N) As Single
        ' The arrays are declared with upper bound N, so they hold seven entries, and this loop
        ' fills the first six. The widths sum to 120 + 5 × 95 = 595.
        For i = 0 To 5
            columnTypeSubheader(i) = CellSubType.Label
            columnTypeData(i) = CellSubType.Data
            If (i = 0) Then
                columnWidth(i) = 120.0
            Else
                columnWidth(i) = 95.0
            End If
        Next

        ' The same width array serves both data rows and subheaders, so their columns line up.
        MyBase.DataColumnWidths = columnWidth
        MyBase.SubheaderColumnWidths = columnWidth

        MyBase.InitializeTSTable(p_NumberOfPeriods, N, 1, 1, 6, 690.0!, columnTypeData, columnTypeSubheader)
    End Sub

#End Region

End Class
