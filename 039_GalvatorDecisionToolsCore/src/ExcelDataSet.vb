' Builds a data set over an Excel range by handing the range to the native library as a data proxy
' and then describing each variable from the worksheet. The constructor splits off an optional
' header row or column, creates the proxy over the remaining cells, and adds one DataVariable per
' column, row or single block, with its name, number format and defined-name id. Snapshots,
' suppression and correlations are then fetched through the stored proxy handle by zero-based
' variable index. Each DataVariable reads back to its parent for snapshots and suppression, and
' formats values with the snapshot's span.
Imports Microsoft.Office.Interop.Excel

''' <summary>Represents statistics returned by Dtools for a Xl Range.</summary>
Public Class ExcelDataSet
	Inherits DataSet

	'Handle into Dtools.  Must be a DataProxy.
	Private m_DtoolsHandle As IntPtr
	''' <summary>
	''' The localized external address of the range as passed in, header cells included; DisplayName
	''' returns it.
	''' </summary>
	Private m_DisplayName As String

	''' <summary>Creates a data set from an Excel Range object.</summary>
	Public Sub New _
		(ByVal p_ExcelRange As Range _
		, ByVal p_VariableLayout As ExcelVariableLayout _
		, ByVal p_NamesInFirstCells As Boolean _
		, ByVal p_ExclusionMode As DataExclusionMode _
		, ByVal p_CorrelationCalculationMethod As CorrelationCalculationMethod _
		, Optional ByVal p_MaximumCacheSize As Integer = 25 _
		, Optional ByVal p_OKToAddRangeNamesToVariablesThatDontHaveThem As Boolean = True _
		)
	' The base constructor runs before the null check below, so it is built even when p_ExcelRange
	' is Nothing.
	MyBase.New(p_ExclusionMode, p_CorrelationCalculationMethod, True, p_MaximumCacheSize)

		If p_ExcelRange Is Nothing Then Throw New ArgumentNullException("ExcelRange")

		' Oversized ranges are rejected before any proxy is made.
		If ExcelUtil.RangeIsLarge(p_ExcelRange) Then _
			Throw New ArgumentException("ExcelRange is too large.")

		m_DisplayName = p_ExcelRange.AddressLocal(True, True, XlReferenceStyle.xlA1, True)

		Dim varnamesrange As Range = Nothing
		Dim vars As Integer
		Dim vlen As Integer
		' Example: a Columns layout over A1:C11 with names gives vars 3 and vlen 10, data range
		' A2:C11, and row 1 as the names. Rows mirrors this across columns. SingleBlock treats
		' every cell as one variable.
		Select Case p_VariableLayout
			Case ExcelVariableLayout.Columns
				vars = p_ExcelRange.Columns.Count
				vlen = p_ExcelRange.Rows.Count
				If p_NamesInFirstCells Then
					vlen -= 1
					'Bump off the top row with the name on it.
					varnamesrange = p_ExcelRange.Rows(1)
					p_ExcelRange = p_ExcelRange.Resize(vlen).Offset(1, 0)
				End If
			Case ExcelVariableLayout.Rows
				vars = p_ExcelRange.Rows.Count
				vlen = p_ExcelRange.Columns.Count
				If p_NamesInFirstCells Then
					vlen -= 1
					'Bump off the first column with the name on it.
					varnamesrange = p_ExcelRange.Columns(1)
					p_ExcelRange = p_ExcelRange.Resize(, vlen).Offset(0, 1)
				End If
			Case ExcelVariableLayout.SingleBlock
				vars = 1
				vlen = p_ExcelRange.Cells.Count
		End Select
		' The proxy covers only the data cells left after the header row or column was removed.
		Me.m_DtoolsHandle = Dtools.MakeDataProxy(p_ExcelRange, p_VariableLayout, p_ExclusionMode, p_CorrelationCalculationMethod)
		' A zero handle means the native side could not build the proxy.
		If Me.m_DtoolsHandle = IntPtr.Zero Then _
			Throw New NullReferenceException("DataProxy")

		'Now compute the variable names and formats.
		For varindex As Integer = 1 To vars
			Dim varrange As Range
			Select Case p_VariableLayout
				Case ExcelVariableLayout.Columns
					varrange = p_ExcelRange.Columns(varindex)
				Case ExcelVariableLayout.Rows
					varrange = p_ExcelRange.Rows(varindex)
				Case ExcelVariableLayout.SingleBlock
					varrange = p_ExcelRange
				Case Else
					Throw New EnumerationException("VariableLayout")
			End Select

			'Get the variable name, which may be stored in one of two
			'places depending on how the range was selected.
			Dim varname As String = ""
			' The header cell is picked by the variable's position; an empty name falls back to
			' the relative address of the data, such as B2:B11.
			If p_NamesInFirstCells AndAlso varnamesrange IsNot Nothing Then _
				varname = varnamesrange.Cells(varindex).Value
			If varname = "" Then varname = varrange.Address(False, False)

			'Does this range have a defined name?
			Dim varid As String = ""
			' Range.Name throws when the range has no defined name, so the Catch handles the
			' unnamed case. When allowed, a random _PalDV_ name is defined on the range; otherwise
			' varid stays empty and DataVariable generates its own id.
			Try
				varid = varrange.Name.Name
			Catch
				If p_OKToAddRangeNamesToVariablesThatDontHaveThem Then
					varid = "_PalDV_" & MathUtil.RandomInteger(0, 2000000000)
					ExcelUtil.RangeCreateDefinedName(varrange, varid, False, False)
				End If
			End Try

			'Now the number format.
			Dim varnumberformat As String = varrange.Cells(1).NumberFormat

			'Create a data variable record.
			Me.InnerList.Add(New DataVariable(Me, varindex - 1, varname, varnumberformat, varid))
		Next
	End Sub

	''' <summary>
	''' Wraps the native snapshot handle for one variable; a zero handle throws instead of producing
	''' an empty snapshot.
	''' </summary>
	Protected Overrides Function MakeDataSnapshot(ByVal p_VariableIndex As Integer) As DataSnapshot
		Dim hds As Long = Dtools.GetDataProxySnapshot(Me.m_DtoolsHandle, p_VariableIndex)
		If hds = 0 Then _
			Throw New NullReferenceException("dssHandle")

		Return New DataSnapshot(CLng(hds), True)
	End Function

	''' <summary>
	''' Variables with no data in the proxy are reported as suppressed.
	''' </summary>
	Protected Friend Overrides Function VariableShouldBeSuppressed _
		(ByVal p_VariableIndex As Integer) _
		As Boolean
		Return Not Dtools.GetDataProxyVariableHasData(Me.m_DtoolsHandle, p_VariableIndex)
	End Function

	Public Overrides Function GetCorrelationCoefficient _
		(ByVal p_VariableIndex1 As Integer _
		, ByVal p_VariableIndex2 As Integer _
		) As Double
		Return Dtools.GetDataProxyCorrelationCoefficient _
			(Me.m_DtoolsHandle, p_VariableIndex1, p_VariableIndex2)
	End Function

	Public Overrides ReadOnly Property DisplayName() As String
		Get
			Return Me.m_DisplayName
		End Get
	End Property
End Class

''' <summary>
''' Describes one variable by its zero-based index in the parent; the snapshot and suppression state
''' are fetched from the parent on every read, not stored here.
''' </summary>
Public Class DataVariable
	Private m_Parent As DataSet
	Private m_Index As Integer
	Private m_Name As String
	Private m_ID As String
	Private m_ExcelNumberFormat As String
	Private m_ParsedNumberFormat As ParsedExcelNumberFormat

	Public Sub New _
		(ByVal p_Parent As DataSet _
		, ByVal p_Index As Integer _
		, ByVal p_Name As String _
		, Optional ByVal p_ExcelNumberFormat As String = "" _
		, Optional ByVal p_ID As String = "" _
		)
		Me.m_Parent = p_Parent
		Me.m_Index = p_Index
		Me.m_Name = p_Name
		Me.m_ExcelNumberFormat = Trim(p_ExcelNumberFormat)
		' An empty id gets a random hexadecimal one with the _DV_ prefix, so every variable ends
		' up with a non-empty ID.
		If p_ID = "" Then
			Me.m_ID = "_DV_" & Hex(MathUtil.RandomInteger(0, 2000000000))
		Else
			Me.m_ID = p_ID
		End If
	End Sub

	Public ReadOnly Property Parent() As DataSet
		Get
			Return Me.m_Parent
		End Get
	End Property
	Public ReadOnly Property Index() As Integer
		Get
			Return Me.m_Index
		End Get
	End Property
	Public Property Name() As String
		Get
			Return Me.m_Name
		End Get
		Set(ByVal p_Value As String)
			Me.m_Name = p_Value
		End Set
	End Property
	Public ReadOnly Property ID() As String
		Get
			Return Me.m_ID
		End Get
	End Property
	'The excel format code for this variable.
	Public ReadOnly Property ExcelNumberFormat() As String
		Get
			Return Me.m_ExcelNumberFormat
		End Get
	End Property
	'The parsed format.
	Public ReadOnly Property ParsedNumberFormat() As ParsedExcelNumberFormat
		Get
			' Parsed once, on first use; m_ExcelNumberFormat is fixed after construction, so the
			' cached result stays valid.
			If Me.m_ParsedNumberFormat Is Nothing Then _
				Me.m_ParsedNumberFormat = New ParsedExcelNumberFormat(Me.m_ExcelNumberFormat)
			Return Me.m_ParsedNumberFormat
		End Get
	End Property
	Public ReadOnly Property DataSnapshot() As DataSnapshot
		Get
			Return Me.m_Parent.GetDataSnapshot(Me.m_Index)
		End Get
	End Property
	Public ReadOnly Property Suppressed() As Boolean
		Get
			Return Me.m_Parent.VariableShouldBeSuppressed(Me.m_Index)
		End Get
	End Property

	''' <summary>
	''' The snapshot's maximum minus minimum is passed as the scale; for data from 10 to 250 that is
	''' 240. Without an Excel format, difference values are never formatted as dates, while other
	''' values follow ss.ValuesAreDates; with a format, the parsed format decides.
	''' </summary>
	Public Overridable Function FormatDistributedValue _
		(ByVal p_Value As Double _
		, Optional ByVal p_IsDifferenceValue As Boolean = False _
		) As String
		Dim ss As DataSnapshot = Me.DataSnapshot
		Dim mindmax As Double = ss.Maximum - ss.Minimum
		If Me.m_ExcelNumberFormat = "" Then
			If p_IsDifferenceValue Then
				Return FormatUtil.FormatDistributedValue(p_Value, mindmax, False, PalLanguageID.English)
			Else
				Return FormatUtil.FormatDistributedValue(p_Value, mindmax, ss.ValuesAreDates, PalLanguageID.English)
			End If
		Else
			Return Me.ParsedNumberFormat.FormatDistributedValue(p_Value, mindmax, p_IsDifferenceValue)
		End If
	End Function
End Class
