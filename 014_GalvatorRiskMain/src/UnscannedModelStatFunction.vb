Imports Excel = Microsoft.Office.Interop.Excel

Imports Galvator.DT.Core
Imports Galvator.DT.Native
Imports Galvator.DT.XLUtil
Imports ParseExcelFormulaLib = Galvator.DT.ParseExcelFormula

''' <summary>
'''   Class contains information about a single statistic function associated with
'''   a model. For the AddIn, inherits from ModelStatFunction and uses the
'''   ModelScan class to obtain information about the relationship betwen this
'''   stat function and the other input, output, and stat functions in the
'''   model.
'''   This version of the class represents a function taking a "target" reference.
'''   It is for a function on the worksheet that has not yet been "scanned".
''' </summary>
Partial Public Class UnscannedModelStatFunction
	Inherits ModelStatFunction

	''' <summary>
	'''   Constructor
	''' </summary>
	Public Sub New(ByVal p_Context As RiskContext,
			ByVal p_Category As StatFunctionCategory,
			ByVal p_Cell As Excel.Range,
			ByVal p_FormulaSegment As DT.XLUtil.TextSegment,
			ByVal p_LocalFunction As String)
		MyBase.New(p_Context, p_Category, p_Cell)
		_FormulaSegment = p_FormulaSegment
		_LocalFunction = p_LocalFunction
		' The formula is parsed once here; RiskFunction and the target lookups read from this
		' parse.
		m_ParsedFormula = New DT.ParseExcelFormula.ParsedExcelFormula(CType(p_Context.NativeContext, DT.Native.LibContext), True, p_LocalFunction)
	End Sub

	Public Overrides ReadOnly Property FormulaSegment As Galvator.DT.XLUtil.TextSegment
		Get
			Return _FormulaSegment
		End Get
	End Property

	Public Overrides ReadOnly Property LocalFunction As String
		Get
			Return _LocalFunction
		End Get
	End Property

	''' <summary>
	'''   Gets the text for the address of the cell containing the RISKxxx function to which
	'''   this stat function belongs (or being prepared to belong).
	''' </summary>
	Default Public Overloads Overrides ReadOnly Property ExcelCellAddressDisplayText(ByVal p_Qualification As ExcelCellAddressQualification) As String
		Get
			Return ModelScan.ExcelCellAddressDisplayText(Cell, p_Qualification)
		End Get
	End Property

	''' <summary>
	'''   String containing a "user-friendly" name for this stat function (if you want the
	'''   "native" name, use the new "Name" property).
	''' </summary>
	Public Overrides ReadOnly Property TargetName(Optional ByVal p_ReplaceBlankNamesWithCellAddress As Boolean = True) As String
		Get
			' A name resolved by an earlier call is kept whatever flag later calls pass.
			If m_TargetName Is Nothing Then
				ReadTargetFromArgument(p_TargetCell:=m_TargetCell,
									p_TargetName:=m_TargetName,
									p_ArgIndex:=0)

				' If the argument gave a cell but no name, look for a model item living in
				' that cell.
				If m_TargetName Is Nothing AndAlso m_TargetCell IsNot Nothing Then
					Dim foundOutput As Boolean = False
					' Theoretical stat functions skip outputs and search only inputs.
					If Not Me.Category = StatFunctionCategory.Theoretical Then
						Dim targetIndices As IEnumerable(Of Integer)
						targetIndices = Context.ModelScan.GetModelIndicesByCell(
								m_TargetCell,
								RiskFunctionType.Output,
								0)

						If targetIndices.Count > 0 Then
							' When several outputs share the cell, the last index is used.
							Dim targetOutput = Context.ModelScan.GetModelOutput(targetIndices.Last)
							m_TargetName = targetOutput.Name(False)
							foundOutput = True
						End If
					End If

					If Not foundOutput Then
						Dim targetModelIndices As IEnumerable(Of Integer) = Context.ModelScan.GetModelIndicesByCell(
								m_TargetCell,
								RiskFunctionType.Input,
								0)

						' When several inputs share the cell, the last index is used.
						If targetModelIndices.Count > 0 Then
							Dim targetInput = Context.ModelScan.GetModelInput(targetModelIndices.Last)
							m_TargetName = targetInput.Name(False)
						End If
					End If
				End If
			End If

			Dim retval As String = m_TargetName
			If p_ReplaceBlankNamesWithCellAddress AndAlso
					String.IsNullOrWhiteSpace(retval) Then
				Dim cellAddress = Me.TargetCellAddressDisplayText(ExcelCellAddressQualification.Cell)
				If cellAddress IsNot Nothing Then
					retval = GetResourceString(Context,
											"BlankNameFormat",
											cellAddress,
											Nothing,
											Nothing,
											Nothing)
				End If
			End If

			' "..." marks a function that takes several targets.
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
			If m_TargetCell Is Nothing Then
				ReadTargetFromArgument(p_TargetCell:=m_TargetCell,
									p_TargetName:=m_TargetName,
									p_ArgIndex:=0)

				' If only a name is known, map it back to a cell: outputs first (except for
				' theoretical functions), then inputs.
				If m_TargetCell Is Nothing AndAlso m_TargetName IsNot Nothing Then
					If Not Me.Category = StatFunctionCategory.Theoretical Then
						Dim attemptedOutput As ModelOutput = Context.ModelScan.GetModelOutput(m_TargetName, False)
						If attemptedOutput IsNot Nothing Then
							m_TargetCell = attemptedOutput.Cell
							Return m_TargetCell
						End If
					End If

					Dim attemptedInput As ModelInput = Context.ModelScan.GetModelInput(m_TargetName, False)
					If attemptedInput IsNot Nothing Then
						m_TargetCell = attemptedInput.Cell
					End If
				End If
			End If

			Return m_TargetCell
		End Get
	End Property

	''' <summary>
	'''   Indicates whether the value in the target changes each iteration.
	''' </summary>
	Public Overrides ReadOnly Property TargetIsMultiple() As Boolean
		Get
			' The comparison is case-insensitive on the function name with its prefix
			' stripped.
			Select Case GetFunctionNameWithoutPrefix(FunctionName).ToUpper()
				Case "CORREL", "JOINTPROB2DIM", "JOINTPROBMULTIDIM"
					Return True
				Case Else
					Return False
			End Select
		End Get
	End Property

	Protected Overrides ReadOnly Property RiskFunction As ParseExcelFormulaLib.ParsedExcelFormula.RiskFunction
		Get
			Return m_ParsedFormula.RiskFunctions(0)
		End Get
	End Property

	Private Sub ReadTargetFromArgument(ByRef p_TargetCell As Excel.Range,
			ByRef p_TargetName As String,
			Optional ByVal p_ArgIndex As Integer = 0)
		Dim result As FlexibleValue = FlexibleValue.ConvertFromRiskFunctionArgument(
				DirectCast(Context, AddinContext),
				CType(RiskFunction, ParseExcelFormulaLib.ParsedExcelFormula.Function).Arguments(p_ArgIndex),
				Me.Cell,
				False)
		' For a range argument, the anchor cell is kept. A name is read only when that cell
		' holds a non-empty constant rather than a formula.
		If result.Source = FlexibleValueSource.Range And result.Type = BasicValueType.Formula Then
			p_TargetCell = result.ValueAsRange

			If Not CBool(p_TargetCell.HasFormula) AndAlso p_TargetCell.Value2 IsNot Nothing Then
				p_TargetName = result.ResolveAsName
			End If
		ElseIf result.Source = FlexibleValueSource.Value And result.Type = BasicValueType.Text Then
			p_TargetName = result.ResolveAsName
		End If
	End Sub

End Class
