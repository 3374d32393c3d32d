' Builds a one-cell placeholder table: a single label data row under one header row and no
' subheader rows, 340 wide in the standard layout or twice that in the wide one.
Imports Galvator.DT.Reporting


Friend Class TableNotImplemented
  Inherits DXTable

#Region " Private members "

  Private m_ColumnWidths() As Single = {170.0F}
  Private m_SubheaderColumnWidths() As Single = {170.0F}
  Private m_ColumnWidthsWide() As Single = {340.0F}
  Private m_SubheaderColumnWidthsWide() As Single = {340.0F}
  Private m_ColumnTypeTable() As CellSubType = {CellSubType.Label}
  Private m_ColumnTypeSubheader() As CellSubType = {CellSubType.Label}

  Private Const c_HeaderRows As Integer = 1
  Private Const c_SubHeaderRows As Integer = 0
  Private Const c_SubHeaderRowColumns As Integer = 0
  Private Const c_DataRows As Integer = 1
  Private Const c_DataColumns As Integer = 1

#End Region

	''' <summary>
	''' The parameterless form gives the same result as the non-wide branch of the format overload:
	''' a single 170 column in a 340 by 250 table.
	''' </summary>
	Public Sub New()
    MyBase.New(True)

    DataColumnWidths = m_ColumnWidths
    SubheaderColumnWidths = m_SubheaderColumnWidths
    Initialize( _
      c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, _
      340.0F, 250.0F, m_ColumnTypeTable, m_ColumnTypeSubheader)
  End Sub

  Public Sub New(ByVal p_TableFormat As ReportTableFormat)
    MyBase.New(True)

    ' Only Wide doubles both the column width and the table width; every other format value,
    ' including any not listed, falls back to the standard sizes.
    Select Case p_TableFormat

      Case ReportTableFormat.Wide
        DataColumnWidths = m_ColumnWidthsWide
        SubheaderColumnWidths = m_SubheaderColumnWidthsWide
        Initialize( _
          c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, _
          680.0F, 250.0F, m_ColumnTypeTable, m_ColumnTypeSubheader)
      Case Else
        DataColumnWidths = m_ColumnWidths
        SubheaderColumnWidths = m_SubheaderColumnWidths
        Initialize( _
          c_DataRows, c_DataColumns, c_HeaderRows, c_SubHeaderRows, c_SubHeaderRowColumns, _
          340.0F, 250.0F, m_ColumnTypeTable, m_ColumnTypeSubheader)
    End Select
  End Sub

End Class
