Imports Excel = Microsoft.Office.Interop.Excel

Imports Galvator.DT.XLUtil
Imports NativeSimLib = Galvator.DT.Simulation
Imports NativeExcel = Galvator.DT.Simulation.Excel
Imports NativeModelDataGuts = Galvator.DT.Simulation.ModelData

''' <summary>
'''   Class contains information about a single cell ref function associated with
'''   a model. For the AddIn, inherits from ModelStatFunction and uses the
'''   ModelScan class to obtain information about the relationship betwen this
'''   stat function and the other input, output, and stat functions in the
'''   model.
'''   This version of the class represents a stat function that has already
'''   been "scanned".
''' </summary>
Partial Public Class ScannedModelStatFunction
	Inherits ModelStatFunction

	''' <summary>
	'''   Constructor
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeItem As NativeExcel.StatisticFunc)
		' The category is fixed by the overload; this one is always SimResult.
		MyBase.New(p_Context,
				StatFunctionCategory.SimResult,
				XLRange.FromFullyQualifiedString(s:=DirectCast(p_NativeItem, NativeExcel.CellRefFunc).Cell.FullyQualifiedAddress,
												p_ExcelApplication:=p_Context.ExcelApplication))
		m_NativeItem = p_NativeItem
	End Sub

	''' <summary>
	'''   Constructor for SixSigma functions.
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeItem As NativeExcel.SixSigmaFunc)
		' Six Sigma functions always get the SixSigma category.
		MyBase.New(p_Context,
				StatFunctionCategory.SixSigma,
				XLRange.FromFullyQualifiedString(s:=DirectCast(p_NativeItem, NativeExcel.CellRefFunc).Cell.FullyQualifiedAddress,
												p_ExcelApplication:=p_Context.ExcelApplication))
		m_NativeItem = p_NativeItem
	End Sub

	''' <summary>
	'''   Constructor for TheoreticalStatisticFunction functions.
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_NativeItem As NativeExcel.TheoStatisticFunc)
		' Theoretical statistic functions always get the Theoretical category.
		MyBase.New(p_Context,
				StatFunctionCategory.Theoretical,
				XLRange.FromFullyQualifiedString(s:=DirectCast(p_NativeItem, NativeExcel.CellRefFunc).Cell.FullyQualifiedAddress,
												p_ExcelApplication:=p_Context.ExcelApplication))
		m_NativeItem = p_NativeItem
	End Sub

	''' <summary>
	'''   Constructor for "cell ref" functions in general, with the given category.
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext, ByVal p_Category As StatFunctionCategory, ByVal p_NativeItem As NativeExcel.CellRefFunc)
		' The caller chooses the category for any other cell reference function.
		MyBase.New(p_Context:=p_Context, p_Category:=p_Category, p_Cell:=XLRange.FromFullyQualifiedString(s:=p_NativeItem.Cell.FullyQualifiedAddress, p_ExcelApplication:=p_Context.ExcelApplication))
		m_NativeItem = p_NativeItem
	End Sub

	Public Overrides ReadOnly Property FormulaSegment() As TextSegment
		Get
			Return New TextSegment(m_NativeItem.LocationInFormula.Start,
								m_NativeItem.LocationInFormula.Length)
		End Get
	End Property

	Public Overrides ReadOnly Property LocalFunction As String
		Get
			Return m_NativeItem.FormulaLocal
		End Get
	End Property

	''' <summary>
	'''   Gets the text for the address of the cell containing the RISKxxx function to which
	'''   this stat function belongs (or being prepared to belong).
	''' </summary>
	Default Public Overloads Overrides ReadOnly Property ExcelCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
		Get
			Return Context.ModelScan.NativeCellAddressDisplayText(m_NativeItem.Cell, p_Qualification)
		End Get
	End Property

	''' <summary>
	'''   String containing a "user-friendly" name for this stat function (if you want the
	'''   "native" name, use the new "Name" property).
	''' </summary>
	Public Overrides ReadOnly Property TargetName(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
		Get
			If m_TargetName Is Nothing Then
				' The native name is cached on first use; an empty string is kept as is and
				' replaced on each call.
				m_TargetName = DirectCast(m_NativeItem, NativeSimLib.InputOrOutput).Name
			End If

			Dim retval As String = m_TargetName
			If p_ReplaceBlankNamesWithCellAddress AndAlso
				String.IsNullOrWhiteSpace(retval) Then
				Dim cellAddress As String = Me.TargetCellAddressDisplayText(ExcelCellAddressQualification.Cell)
				If cellAddress IsNot Nothing Then
					retval = GetResourceString(Context,
											"BlankNameFormat",
											cellAddress,
											Nothing,
											Nothing,
											Nothing)
				End If
			End If

			If TargetIsMultiple AndAlso retval IsNot Nothing Then
				retval += "..."
			End If

			Return retval
		End Get
	End Property

	''' <summary>
	'''   Returns the anchor Excel cell for the first argument (if it corresponds to an Excel
	'''   range) of the stat function.
	''' </summary>
	Public Overrides ReadOnly Property TargetCell As Excel.Range
		Get
			' Only a successfully resolved cell is cached; an unknown target type is looked up
			' again on each call.
			If m_TargetCell IsNot Nothing Then
				Return m_TargetCell
			End If

			Dim nativeCell As NativeExcel.Cell
			' TargetIndex is read in the collection selected by TargetType: inputs, outputs or
			' cell reference function targets.
			Select Case m_NativeItem.TargetType
				Case NativeSimLib.SampleDataType.Input
					nativeCell = DirectCast(DirectCast(Context.ModelScan.NativeScan, NativeExcel.ExcelModelData).Inputs, NativeModelDataGuts.IndexedNamedChannelDataIndexer(Of NativeExcel.Input))(
							m_NativeItem.TargetIndex).Cell
				Case NativeSimLib.SampleDataType.Output
					nativeCell = DirectCast(DirectCast(Context.ModelScan.NativeScan, NativeExcel.ExcelModelData).Outputs, NativeModelDataGuts.IndexedNamedChannelDataIndexer(Of NativeExcel.Output))(
							m_NativeItem.TargetIndex).Cell
				Case NativeSimLib.SampleDataType.CellRefFuncTarget
					nativeCell = DirectCast(Context.ModelScan.NativeScan, NativeExcel.ExcelModelData).CellRefFuncTargets(m_NativeItem.TargetIndex).Cell
				Case Else
					Return Nothing
			End Select
			m_TargetCell = XLRange.FromFullyQualifiedString(s:=nativeCell.FullyQualifiedAddress,
														p_ExcelApplication:=Context.ExcelApplication)
			Return m_TargetCell
		End Get
	End Property

	''' <summary>
	'''   Indicates whether the value in the target changes each iteration.
	''' </summary>
	Public Overrides ReadOnly Property TargetIsMultiple() As Boolean
		Get
			' More than one target index marks the function as multi-target.
			Return m_NativeItem.TargetIndices.Length > 1
		End Get
	End Property

	Protected Overrides ReadOnly Property RiskFunction As DT.ParseExcelFormula.ParsedExcelFormula.RiskFunction
		Get
			' Only the first RISK function of the parsed formula is used.
			Return m_NativeItem.ParsedFormulaLocal.RiskFunctions(0)
		End Get
	End Property

End Class
