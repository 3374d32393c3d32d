' Builds wide sensitivity DXTables that list inputs as rows against one or more outputs, with four
' label columns (rank, cell reference, name, description) ahead of the data columns. Both
' constructors derive the data column count as outputs times (extra columns + 1). Both then call
' DefineColumnWidthsNTypes, which sets the width properties and returns the type arrays. The first
' constructor then uses the sensitivity or scatter base initializer with one row per input; the
' second uses a simple header layout.
Imports Galvator.DT.Reporting
Imports Galvator.DT.Core
Imports Galvator.Risk.Main

Friend Class TableSensitivityMultiple
  Inherits DXTable

#Region " Private members "

  Private Const c_WideTableWidth As Single = 680.0F
  ''' <summary>
  ''' The four label widths total 550, leaving 130 of the 680 table width, while each data column is
  ''' 180.
  ''' </summary>
  Private Const c_RankWidthSingle As Single = 50.0F
  Private Const c_CellRefWidthSingle As Single = 100.0F
  Private Const c_NameWidthSingle As Single = 200.0F
  Private Const c_DescriptionWidthSingle As Single = 200.0F
  Private Const c_DataColumnWidth As Integer = 180

#End Region

  Private m_NumberOfOutputs As Integer
  Private m_NumberOfInputs As Integer

  ''' <summary>Initializes a sensitivity table for inputs against multiple outputs.</summary>
  ''' <param name="p_NumberOfOutputs">Specifies the number of outputs in the table.</param>
  ''' <param name="p_NumberOfInputs">Specifies the number of inputs.</param>
  ''' <param name="p_NumberOfExtraColumns">Specifies the number of columns other than the main one for every output.</param>
  Public Sub New(ByVal p_NumberOfOutputs As Integer, _
  ByVal p_NumberOfInputs As Integer, ByVal p_NumberOfExtraColumns As Integer, _
  Optional ByVal p_ForScatterResults As Boolean = False, Optional ByVal p_HasHeader As Boolean = True)

    MyBase.New(p_HasHeader)

    Dim l_NumberOfDataRows As Integer = 0, l_NumberOfDataColumns As Integer = 0
    Dim l_ColumnTypeTable As CellSubType() = Nothing
    Dim l_ColumnTypeSubheader As CellSubType() = Nothing
    Dim l_ColumnWidthsWide As Single() = Nothing
    Dim l_SubheaderColumnWidthsWide As Single() = Nothing

    m_NumberOfOutputs = p_NumberOfOutputs
    m_NumberOfInputs = p_NumberOfInputs
    l_NumberOfDataRows = p_NumberOfInputs
    ' For example 3 outputs with 1 extra column each give 6 data columns, and 10 columns overall
    ' once the four label columns are added.
    l_NumberOfDataColumns = p_NumberOfOutputs * (p_NumberOfExtraColumns + 1)

    DefineColumnWidthsNTypes(p_NumberOfExtraColumns, l_NumberOfDataColumns, _
      l_ColumnWidthsWide, l_SubheaderColumnWidthsWide, _
      l_ColumnTypeTable, l_ColumnTypeSubheader)

    If Not p_ForScatterResults Then
      MyBase.InitializeSensitivityMultiple(l_NumberOfDataColumns + 4, l_NumberOfDataRows, _
                                           c_WideTableWidth, l_ColumnTypeTable, l_ColumnTypeSubheader)
    Else
      ' The scatter variant takes the total column count twice, while the sensitivity variant
      ' takes it once.
      MyBase.InitializeSensitivityScatters(l_NumberOfDataColumns + 4, l_NumberOfDataColumns + 4, l_NumberOfDataRows, _
                                           c_WideTableWidth, l_ColumnTypeTable, l_ColumnTypeSubheader)
    End If

  End Sub

  ''' <summary>
  ''' Always creates a header and uses the same column layout as the main constructor. It passes
  ''' that layout to InitializeSimpleHeader with a height of 70 instead of one row per input.
  ''' </summary>
  Public Sub New(ByVal p_NumberOfOutputs As Integer, _
  ByVal p_NumberOfInputs As Integer, ByVal p_NumberOfExtraColumns As Integer)
    MyBase.New(True)
    Dim l_NumberOfDataColumns As Integer = 0
    Dim l_ColumnTypeTable As CellSubType() = Nothing
    Dim l_ColumnTypeSubheader As CellSubType() = Nothing
    Dim l_ColumnWidthsWide As Single() = Nothing
    Dim l_SubheaderColumnWidthsWide As Single() = Nothing

    m_NumberOfOutputs = p_NumberOfOutputs
    m_NumberOfInputs = p_NumberOfInputs
    l_NumberOfDataColumns = p_NumberOfOutputs * (p_NumberOfExtraColumns + 1)

    DefineColumnWidthsNTypes(p_NumberOfExtraColumns, l_NumberOfDataColumns, _
      l_ColumnWidthsWide, l_SubheaderColumnWidthsWide, _
      l_ColumnTypeTable, l_ColumnTypeSubheader)

    MyBase.InitializeSimpleHeader(0, l_NumberOfDataColumns + 4, 1, 1, l_NumberOfDataColumns + 4, _
      c_WideTableWidth, 70.0F, l_ColumnTypeTable, l_ColumnTypeSubheader)

  End Sub

  ''' <summary>
  ''' Sizes all four arrays to an upper bound of numberOfDataColumns + 5, fills the four label
  ''' columns at indices 0 to 3 and the data columns from index 4, then assigns the width arrays to
  ''' the properties. Both branches of the p_NumberOfExtraColumns test produce the same layout. For
  ''' 6 data columns the arrays hold 12 entries, indices 0 to 9 are set and the last two keep their
  ''' defaults.
  ''' </summary>
  Private Sub DefineColumnWidthsNTypes(p_NumberOfExtraColumns As Integer, _
                                       numberOfDataColumns As Integer, _
                                       ByRef dataColumnsWide As Single(), _
                                       ByRef subheaderColumnsWide As Single(), _
                                       ByRef columnTypeTable As CellSubType(), ByRef columnTypeSubheader As CellSubType())

    If p_NumberOfExtraColumns = 0 Then
      'Expand column array to cover all columnns
      ReDim dataColumnsWide(numberOfDataColumns + 5)
      ReDim subheaderColumnsWide(numberOfDataColumns + 5)
      ReDim columnTypeTable(numberOfDataColumns + 5)
      ReDim columnTypeSubheader(numberOfDataColumns + 5)

      dataColumnsWide(0) = c_RankWidthSingle : subheaderColumnsWide(0) = c_RankWidthSingle
      columnTypeTable(0) = CellSubType.Label
      columnTypeSubheader(0) = CellSubType.Label

      dataColumnsWide(1) = c_CellRefWidthSingle : subheaderColumnsWide(1) = c_CellRefWidthSingle
      columnTypeTable(1) = CellSubType.Label
      columnTypeSubheader(1) = CellSubType.Label

      dataColumnsWide(2) = c_NameWidthSingle : subheaderColumnsWide(2) = c_NameWidthSingle
      columnTypeTable(2) = CellSubType.Label
      columnTypeSubheader(2) = CellSubType.Label

      dataColumnsWide(3) = c_DescriptionWidthSingle : subheaderColumnsWide(3) = c_DescriptionWidthSingle
      columnTypeTable(3) = CellSubType.Label
      columnTypeSubheader(3) = CellSubType.Label

      ' With zero outputs numberOfDataColumns is 0 and this loop is skipped, leaving only the
      ' label columns.
      For index As Integer = 0 To numberOfDataColumns - 1
        dataColumnsWide(index + 4) = c_DataColumnWidth : subheaderColumnsWide(index + 4) = c_DataColumnWidth
        columnTypeTable(index + 4) = CellSubType.Data
        columnTypeSubheader(index + 4) = CellSubType.Data
      Next
    Else
      'Pad array for all columns
      ReDim dataColumnsWide(numberOfDataColumns + 5)
      ReDim subheaderColumnsWide(numberOfDataColumns + 5)
      ReDim columnTypeTable(numberOfDataColumns + 5)
      ReDim columnTypeSubheader(numberOfDataColumns + 5)

      dataColumnsWide(0) = c_RankWidthSingle : subheaderColumnsWide(0) = c_RankWidthSingle
      columnTypeTable(0) = CellSubType.Label
      columnTypeSubheader(0) = CellSubType.Label

      dataColumnsWide(1) = c_CellRefWidthSingle : subheaderColumnsWide(1) = c_CellRefWidthSingle

      columnTypeTable(1) = CellSubType.Label
      columnTypeSubheader(1) = CellSubType.Label

      dataColumnsWide(2) = c_NameWidthSingle : subheaderColumnsWide(2) = c_NameWidthSingle
      columnTypeTable(2) = CellSubType.Label
      columnTypeSubheader(2) = CellSubType.Label

      dataColumnsWide(3) = c_DescriptionWidthSingle : subheaderColumnsWide(3) = c_DescriptionWidthSingle
      columnTypeTable(3) = CellSubType.Label
      columnTypeSubheader(3) = CellSubType.Label

      For index As Integer = 0 To numberOfDataColumns - 1
        dataColumnsWide(index + 4) = c_DataColumnWidth : subheaderColumnsWide(index + 4) = c_DataColumnWidth
        columnTypeTable(index + 4) = CellSubType.Data
        columnTypeSubheader(index + 4) = CellSubType.Data
      Next
    End If

    ' The arrays also go back to the caller ByRef, and the caller passes the type arrays on to the
    ' base initializer.
    DataColumnWidths = dataColumnsWide
    SubheaderColumnWidths = subheaderColumnsWide
  End Sub

End Class
