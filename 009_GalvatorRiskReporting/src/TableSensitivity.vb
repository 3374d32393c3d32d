' Lays out a sensitivity table for one output, sizing its columns from the chosen method and table
' format. The constructor picks a standard or wide total width. It uses four columns for the
' change-in-output-statistic and automatic methods and three otherwise. It computes per-column
' widths and cell types, then hands them, with fixed row counts and height, to the base
' Initialize. Subheader rows reuse the data layout.
Imports Galvator.Risk.Main
Imports Galvator.DT.Reporting
Imports Galvator.DT.Graphing
''' <summary>
''' Flag-style values, where InputOutput equals Input plus Output.
''' </summary>
Friend Enum SelectionInputOutputType
    None = 0
    Input = 1
    Output = 2
    InputOutput = 3
End Enum
Friend Class TableSensitivity
    Inherits DXTable
    ''' <summary>
    ''' One header row and one subheader row sit above the thirteen data rows passed to Initialize.
    ''' </summary>
    Const c_HeaderRows As Integer = 1
    ' Sensitivity Table - Change In Output Statistics     
    Const c_SubHeaderRows As Integer = 1
    Const c_SubHeaderRowColumns As Integer = 4
    Const c_SubHeaderRowColumnsChangeInOutputStatistics As Integer = 4
    Const c_SubHeaderRowColumnsRegression As Integer = 3
    Const c_SubHeaderRowColumnsRegressionMapped As Integer = 3
    Const c_SubHeaderRowColumnsCorrelation As Integer = 3
    Const c_SubHeaderRowColumnsContributionToVariance As Integer = 3
    Const c_DataRows As Integer = 13
    Const c_DataColumns As Integer = 4
    Const c_DataColumnsChangeInOutputStatistics As Integer = 4
    Const c_DataColumnsRegression As Integer = 3
    Const c_DataColumnsRegressionMapped As Integer = 3
    Const c_DataColumnsCorrelation As Integer = 3
    Const c_DataColumnsContributionToVariance As Integer = 3
    Const c_StandardTableWidth As Single = 340.0       ' Change In Output Statistics Table width
    Const c_WideTableWidth As Single = 680.0           ' Regression, Rank Order Correlation, Change In Output Percentiles, and Contribution to Variance tables
    Const c_StandardTableHeight As Single = 250.0
    Private m_ColumnWidths() As Single
    Private m_SubheaderColumnWidths() As Single
    Private m_ColumnWidthsChangeInOutputStatistics() As Single
    Private m_SubheaderColumnWidthsChangeInOutputStatistics() As Single
    Private m_ColumnWidthsRegression() As Single
    Private m_SubheaderColumnWidthsRegression() As Single
    Private m_ColumnWidthsRegressionMapped() As Single
    Private m_SubheaderColumnWidthsRegressionMapped() As Single
    Private m_ColumnWidthsCorrelation() As Single
    Private m_SubheaderColumnWidthsCorrelation() As Single
    Private m_ColumnWidthsContributionToVariance() As Single
    Private m_SubheaderColumnWidthsContributionToVariance() As Single
    Private m_ColumnWidthsChangeInOutputStatisticsWide() As Single
    Private m_SubheaderColumnWidthsChangeInOutputStatisticsWide() As Single
    Private m_ColumnWidthsRegressionWide() As Single
    Private m_SubheaderColumnWidthsRegressionWide() As Single
    Private m_ColumnWidthsRegressionMappedWide() As Single
    Private m_SubheaderColumnWidthsRegressionMappedWide() As Single
    Private m_ColumnWidthsCorrelationWide() As Single
    Private m_SubheaderColumnWidthsCorrelationWide() As Single
    Private m_ColumnWidthsContributionToVarianceWide() As Single
    Private m_SubheaderColumnWidthsContributionToVarianceWide() As Single
    Private m_ColumnTypeTableChangeInOutputStatistics() As CellSubType
    Private m_ColumnTypeSubheaderChangeInOutputStatistics() As CellSubType
    Private m_ColumnTypeTableRegression() As CellSubType
    Private m_ColumnTypeSubheaderRegression() As CellSubType
    Private m_ColumnTypeTableRegressionMapped() As CellSubType
    Private m_ColumnTypeSubheaderRegressionMapped() As CellSubType
    Private m_ColumnTypeTableCorrelation() As CellSubType
    Private m_ColumnTypeSubheaderCorrelation() As CellSubType
    Private m_ColumnTypeTableContributionToVariance() As CellSubType
    Private m_ColumnTypeSubheaderContributionToVariance() As CellSubType

    ''' <summary>
    ''' Sensitivity table for one output: rank, input name and the value columns of the method
    ''' (lower and upper for Change In Output Statistics, one value for the others).
    ''' </summary>
    Public Sub New(ByVal p_Method As SensitivityTornadoFormat, Optional ByVal p_TableFormat As ReportTableFormat = ReportTableFormat.None)
        MyBase.New(True)
        ' Only Wide and WideAndTall get the wide width; None and any other format use the standard
        ' width.
        Dim wide As Boolean = (p_TableFormat = ReportTableFormat.Wide OrElse p_TableFormat = ReportTableFormat.WideAndTall)
        Dim width As Single = If(wide, c_WideTableWidth, c_StandardTableWidth)
        ' Regression is the default, so every method other than the two tested below gets three
        ' columns.
        Dim columns As Integer = c_DataColumnsRegression
        Dim subColumns As Integer = c_SubHeaderRowColumnsRegression
        ' Automatic is sized the same as ChangeInOutputStatistic, giving room for a lower and an
        ' upper value column.
        If p_Method = SensitivityTornadoFormat.ChangeInOutputStatistic OrElse p_Method = SensitivityTornadoFormat.Automatic Then
            columns = c_DataColumnsChangeInOutputStatistics
            subColumns = c_SubHeaderRowColumnsChangeInOutputStatistics
        End If
        ' Rank takes an eighth of the width, each value a quarter and the name the rest.
        m_ColumnWidths = New Single(columns - 1) {}
        Dim types(columns - 1) As CellSubType
        m_ColumnWidths(0) = width / 8
        types(0) = CellSubType.Data
        ' The name column takes whatever the rank and value columns leave. Standard width with
        ' four columns gives 340 - 42.5 - 85*2 = 127.5, and wide with three columns gives 680 - 85
        ' - 170 = 425. This assumes at least two columns, which holds because columns is always
        ' three or four.
        m_ColumnWidths(1) = width - width / 8 - (width / 4) * (columns - 2)
        types(1) = CellSubType.Label
        ' Every column from index 2 on is a value column of equal width and Data type.
        For i As Integer = 2 To columns - 1
            m_ColumnWidths(i) = width / 4
            types(i) = CellSubType.Data
        Next
        ' Arrays are reference types, so the subheader widths are the same array as the data
        ' widths; changing one changes both.
        m_SubheaderColumnWidths = m_ColumnWidths
        DataColumnWidths = m_ColumnWidths
        SubheaderColumnWidths = m_SubheaderColumnWidths
        ' The same types array is passed for both data and subheader cells. The height stays at
        ' the standard value even for tall formats, because only the width depends on the format.
        Initialize(c_DataRows, columns, c_HeaderRows, c_SubHeaderRows, subColumns, width, c_StandardTableHeight, types, types)
    End Sub
End Class
