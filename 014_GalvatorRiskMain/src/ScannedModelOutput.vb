Imports System.Reflection
Imports Excel = Microsoft.Office.Interop.Excel

Imports Galvator.DT.XLUtil
Imports NativeSimLib = Galvator.DT.Simulation.Excel

''' <summary>
'''   Represents a "live" output corresponding to a RISKxxx function in a formula in a model.
'''   This is the Excel AddIn-specific implementation of the abstract ModelOutput class.
''' </summary>
Partial Public Class ScannedModelOutput
	Inherits ModelOutput

	''' <summary>
	'''   Constructor
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeOutput As NativeSimLib.Output)
		MyBase.New(p_Context:=p_Context)
		m_NativeOutput = p_NativeOutput
	End Sub

	Public Overloads ReadOnly Property NativeOutput() As NativeSimLib.Output
		Get
			Return m_NativeOutput
		End Get
	End Property


	''' <summary>
	'''   Text label for this output.
	''' </summary>
	Public Overloads Overrides ReadOnly Property Name(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
		Get
			' A blank or whitespace-only name falls back to the resource format with the cell
			' address.
			Dim retval As String = DirectCast(m_NativeOutput, DT.Simulation.InputOrOutput).Name
			If p_ReplaceBlankNamesWithCellAddress AndAlso
					String.IsNullOrWhiteSpace(retval) Then
				retval = m_StringServer.ResourceString("BlankNameFormat", Me.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Cell), Nothing, Nothing)
			End If
			Return retval
		End Get
	End Property

	Public Overrides ReadOnly Property DefaultNameInUse As Boolean
		Get
			Return m_NativeOutput.UseDefaultName
		End Get
	End Property

	Public Overrides ReadOnly Property LocalFunction As String
		Get
			Return m_NativeOutput.FormulaLocal
		End Get
	End Property

	Public Overrides ReadOnly Property FormulaSegment As TextSegment
		Get
			Return New TextSegment(
					m_NativeOutput.LocationInFormula.Start,
					m_NativeOutput.LocationInFormula.Length)
		End Get
	End Property

	Public Overrides ReadOnly Property Cell As Excel.Range
		Get
			Dim MEMBER_NAME As String = MethodBase.GetCurrentMethod().Name

			' The reflected name ("get_Cell") keys the cache; the range is resolved once per
			' instance.
			If m_CachedData.ContainsKey(key:=MEMBER_NAME) Then
				Return CType(m_CachedData(key:=MEMBER_NAME), Excel.Range)
			Else
				Dim retval As Excel.Range = XLRange.FromFullyQualifiedString(
						s:=m_NativeOutput.Cell.FullyQualifiedAddress,
						p_ExcelApplication:=Context.ExcelApplication)
				m_CachedData.Add(key:=MEMBER_NAME, value:=retval)
				Return retval
			End If
		End Get
	End Property

	''' <summary>
	'''   Returns the string that names the range. This may or may not be the same as the
	'''   actual Excel range name.
	'''   This string also gets the filenames moved back into it.
	''' </summary>
	''' <param name="p_HeadingType">Indicates which version of the name you want.</param>
	Public Overloads Overrides ReadOnly Property RangeName(ByVal p_HeadingType As HeadingType) As String
		Get
			Try
				Dim MEMBER_NAME As String = MethodBase.GetCurrentMethod().Name

				Dim retval As String
				' The key depends only on the heading type, for example "get_RangeName_1".
				Dim retval_key = MEMBER_NAME & "_" & CInt(p_HeadingType)
				If m_CachedData.ContainsKey(key:=retval_key) Then
					retval = CStr(m_CachedData(key:=retval_key))
				Else
					' The result depends on the native range name and the output's own name.
					retval = FunctionUtilities.DetermineOutputFunctionRange(
							p_HeadingType,
							m_NativeOutput.RangeName,
							DirectCast(m_NativeOutput, DT.Simulation.InputOrOutput).Name)

					m_CachedData.Add(key:=retval_key, value:=retval)
				End If

				Return retval
			Catch ex As Exception
				Return Nothing
			End Try
		End Get
	End Property

	''' <summary>
	'''   Indicates whether this output belongs to a range of outputs (for example a pivot table).
	'''   Returns an integer indicating which array element this output has from the pivot table.
	'''   -1 if output does not belong to a range.
	''' </summary>
	Public Overrides ReadOnly Property RangeIndex() As Integer
		Get
			' Returns -1 when the output is not part of a range.
			Return m_NativeOutput.IndexInRange
		End Get
	End Property

	''' <summary>
	'''   Gets the text for the address of the cell containing the RISKxxx function to which
	'''   this output corresponds.
	''' </summary>
	Public Overloads Overrides ReadOnly Property ExcelCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
		Get
			Return Context.ModelScan.NativeCellAddressDisplayText(m_NativeOutput.Cell, p_Qualification)
		End Get
	End Property

	''' <summary>
	'''   String containing the output's units text (if you want the output's "native" units,
	'''   formatted according to Excel locale preferences).
	''' </summary>
	Public Overrides ReadOnly Property Units() As String
		Get
			Return m_NativeOutput.Units
		End Get
	End Property

	''' <summary>
	'''   Indicates whether the output should display dates (according to the global setting
	'''   of the DateFlag internal property).
	''' </summary>
	Public Overrides ReadOnly Property UseDateFormatting() As Boolean
		Get
			' Only TriBool.True enables date formatting.
			Return DirectCast(Me.m_NativeOutput, DT.Simulation.InputOrOutput).DateFlag = DT.Native.TriBool.yes
		End Get
	End Property

End Class
