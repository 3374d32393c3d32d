' Reads and writes optimizer working data kept in cells of the hidden worksheet m_ExcelWorksheet.
' One part keeps a list of efficient-frontier constraining values in each constraint row, with its
' length tracked in a separate count property, so the list getter, setter and clear routine must
' keep the cells and the count in step. Another part lays out an atomic-constraint table whose
' header sits in the base row, with data rows below it and column offsets taken from either the
' OptQuest or the GA column enum. Both layouts share the same corner cell, so they overlap. The
' last part stores GA operator selections as one comma-separated string of integer flags, which
' each select, deselect and query parses again.
Imports Galvator.DT.XLUtil

Partial Public Class OptHiddenSheet

	''' <summary>
	''' Tests one fixed column of the constraint's row. The row is
	''' ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW plus ConstraintIndex, the same row scheme the list
	''' members below use.
	''' </summary>
	Private Function Constraints_EF_NumberOfConstrainingValuesListed_CellIsEmpty(ConstraintIndex As Integer) As Boolean
		Return XLRange.IsEmpty(XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, 73))
	End Function


	''' <summary>
	''' The getter reads as many cells as the stored count says, moving right from
	''' EF_CONSTRAINING_VALUE_LIST_BASE_COLUMN, so with a count of zero or less it returns a new
	''' empty list. An empty cell inside that span gives a Value2 of Nothing, which CDbl turns into
	''' 0, while a text cell raises InvalidCastException. For example, a count of 3 reads offsets 0,
	''' 1 and 2.
	''' </summary>
	Public Property Constraints_EF_ListOfConstrainingValues(ConstraintIndex As Integer) As List(Of Double)
		Get
			Dim oConstRngBase As Microsoft.Office.Interop.Excel.Range
			Dim oCol As New List(Of Double)
			If Constraints_EF_NumberOfConstrainingValuesListed(ConstraintIndex) > 0 Then
				With m_ExcelWorksheet
					oConstRngBase = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, EF_CONSTRAINING_VALUE_LIST_BASE_COLUMN)
					' The For upper bound is evaluated once, so the count is read here one more
					' time, not on every pass.
					For VariableNum As Integer = 1 To Constraints_EF_NumberOfConstrainingValuesListed(ConstraintIndex)
						oCol.Add(CDbl(oConstRngBase.Offset(0, VariableNum - 1).Value2))
					Next
				End With
			End If
			Return oCol
		End Get
		Set(ByVal p_NewCol As List(Of Double))
			Constraints_EF_ClearListOfConstrainingValues(ConstraintIndex)
			If p_NewCol.Count > 0 Then
				' Copy the constraining values into the appropriate area
				With XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, EF_CONSTRAINING_VALUE_LIST_BASE_COLUMN)
					For ConstrainingValueCounter As Integer = 0 To p_NewCol.Count - 1
						.Offset(0, ConstrainingValueCounter).Value = p_NewCol(ConstrainingValueCounter)
					Next
				End With
				' Set the count of constraining values listed at the end of this block of cells
				Me.Constraints_EF_NumberOfConstrainingValuesListed(ConstraintIndex) = p_NewCol.Count
			End If
		End Set
	End Property


	''' <summary>
	''' Clears exactly as many cells as the count, starting at the list base column, then resets the
	''' count so the list getter returns empty afterwards. For example, a count of 4 clears offsets
	''' 0 through 3. With a count of 0 or less nothing is touched.
	''' </summary>
	Public Sub Constraints_EF_ClearListOfConstrainingValues(ConstraintIndex As Integer)
		If Constraints_EF_NumberOfConstrainingValuesListed(ConstraintIndex) > 0 Then
			Dim oFirstCell As Microsoft.Office.Interop.Excel.Range = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW + ConstraintIndex, EF_CONSTRAINING_VALUE_LIST_BASE_COLUMN)
			m_ExcelWorksheet.Range(oFirstCell, oFirstCell.Offset(0, Me.Constraints_EF_NumberOfConstrainingValuesListed(ConstraintIndex) - 1)).ClearContents()
			' remember we don't have any constraining values listed
			Me.Constraints_EF_NumberOfConstrainingValuesListed(ConstraintIndex) = 0
		End If
	End Sub


#Region "Atomic Constraint Formulas Section"
	''' <summary>
	''' Header labels go in the base row itself (row offset 0), each at the column offset equal to
	''' its OptimizerOQConstraintTempColumn value. Renumbering the enum therefore moves the columns.
	''' Data rows begin at row offset 1.
	''' </summary>
	Public Sub AtomicConstraintSection_OptQuest_AddHeaderInfo()
		' Note that all of the functions relating to accessing the Atomic Constraint Formulas
		' range can and probably should be moved into a different class, since all of this information
		' should really be model-level analysis info anyway, but maybe eventually.

		Dim OptQuestHeaderProperties As Microsoft.Office.Interop.Excel.Range

		' Set the upper left corner of the Header info section
		OptQuestHeaderProperties = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.InterfaceConstraintIndex).Value = "Constraint Index"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.AtomicConstraintIndex).Value = "Atomic Index"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.AtomicFormula).Value = "Formula (Atomic)"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.RequirementLowerLimit).Value = "Lower Limit (OptQuest Requirement)"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.RequirementUpperLimit).Value = "Upper Limit (OptQuest Requirement)"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.RequirementValueInitial).Value = "Initial Requirement Value"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.RequirementValueAverage).Value = "Average Requirement Value"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.LowerDeviation).Value = "Lower Deviation (positive if value below lower limit)"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.UpperDeviation).Value = "Upper Deviation (positive if value above upper limit)"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.LowerDeviationAverage).Value = "Lower Deviation Average"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.UpperDeviationAverage).Value = "Upper Deviation Average"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.RequirementValueFinal).Value = "Final Requirement Value"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.Delta).Value = "Delta"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.Deviation).Value = "Deviation"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.SoftConstraintPenalty).Value = "Soft Constraint Penalty"
		OptQuestHeaderProperties.Offset(0, OptimizerOQConstraintTempColumn.OriginalValueOfEqualityConstraint).Value = "OriginalValueOfEqualityConstraint"
	End Sub

	''' <summary>
	''' Clears from the base cell, header row included, down p_NumAtomicConstraints rows and across
	''' as many column offsets as the enum has names. For example, 3 constraints clear row offsets 0
	''' to 3.
	''' </summary>
	Public Sub AtomicConstraintSection_OptQuest_Clear(p_NumAtomicConstraints As Integer)
		Dim AtomicConstraintSection As Microsoft.Office.Interop.Excel.Range

		' Set the upper left corner of the Header info section
		AtomicConstraintSection = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		m_ExcelWorksheet.Range(AtomicConstraintSection, AtomicConstraintSection.Offset(p_NumAtomicConstraints, System.Enum.GetNames(GetType(OptimizerOQConstraintTempColumn)).Count)).ClearContents()

	End Sub

	''' <summary>
	''' Returns the data block only. It starts at row and column offset 1, skipping the header row
	''' and column offset 0, and ends at row p_NumAtomicConstraints and a column offset equal to the
	''' enum's name count. It lines up with the enum columns only while their values run from 1 to
	''' that count.
	''' </summary>
	Public Function AtomicConstraintSection_OptQuest_GetRange(p_NumAtomicConstraints As Integer) As Microsoft.Office.Interop.Excel.Range
		Dim AtomicConstraintSection As Microsoft.Office.Interop.Excel.Range

		AtomicConstraintSection = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		Return m_ExcelWorksheet.Range(AtomicConstraintSection.Offset(1, 1), AtomicConstraintSection.Offset(p_NumAtomicConstraints, System.Enum.GetNames(GetType(OptimizerOQConstraintTempColumn)).Count))
	End Function

	''' <summary>
	''' Covers rows 1 through p_NumAtomicConstraints of one enum column. With 0 constraints the two
	''' corners are reversed and Excel spans rows 0 to 1, so the header cell is included; callers
	''' need at least one constraint.
	''' </summary>
	Public Function AtomicConstraintSection_OptQuest_GetColumn(p_NumAtomicConstraints As Integer, p_WhichColumn As OptimizerOQConstraintTempColumn) As Microsoft.Office.Interop.Excel.Range
		Dim AtomicConstraintSection As Microsoft.Office.Interop.Excel.Range

		AtomicConstraintSection = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		Return m_ExcelWorksheet.Range(AtomicConstraintSection.Offset(1, p_WhichColumn), AtomicConstraintSection.Offset(p_NumAtomicConstraints, p_WhichColumn))
	End Function

	''' <summary>
	''' p_AtomicConstraintIndex is a row offset from the header row, so the first atomic constraint
	''' is index 1 and index 0 returns the header cell.
	''' </summary>
	Public Function AtomicConstraintSection_OptQuest_GetCell(p_AtomicConstraintIndex As Integer, p_WhichColumn As OptimizerOQConstraintTempColumn) As Microsoft.Office.Interop.Excel.Range
		Dim AtomicConstraintSection As Microsoft.Office.Interop.Excel.Range

		AtomicConstraintSection = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		Return AtomicConstraintSection.Offset(p_AtomicConstraintIndex, p_WhichColumn)
	End Function

	''' <summary>
	''' Uses the same layout as the OptQuest header but with OptimizerGAConstraintTempColumn
	''' offsets. Because it writes over the same corner, the two header sets overwrite each other
	''' where their offsets coincide.
	''' </summary>
	Public Sub AtomicConstraintSection_GA_AddHeaderInfo()
		' Note that all of the functions relating to accessing the Atomic Constraint Formulas
		' range can and probably should be moved into a different class, since all of this information
		' should really be model-level analysis info anyway, but maybe eventually.

		Dim GAHeaderProperties As Microsoft.Office.Interop.Excel.Range

		' Set the upper left corner of the Header info section
		GAHeaderProperties = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.InterfaceConstraintIndex).Value = "Interface Constraint Index"
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.AtomicConstraintIndex).Value = "Atomic Index"
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.AtomicFormula).Value = "Formula (Atomic)"
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.SimpleFormatLeftValue).Value = "Left Value (Simple Format)"
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.SimpleFormatRightValue).Value = "Right Value (Simple Format)"
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.SimpleFormatConstrainedValue).Value = "Constrained Value (Simple Format)"
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.Deviation).Value = "Deviation (for Soft Constraint or for purposes of Constraint Solver)"
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.ConstraintValue).Value = "Constraint Value"
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.RISKOptimizerValue).Value = "RISKOptimizer Value"
		GAHeaderProperties.Offset(0, OptimizerGAConstraintTempColumn.ConstraintSolverValue).Value = "Constraint Solver Value"
	End Sub

	''' <summary>
	''' Follows the same rectangle rule as the OptQuest clear, with the width taken from the GA
	''' enum's name count.
	''' </summary>
	Public Sub AtomicConstraintSection_GA_Clear(p_NumAtomicConstraints As Integer)
		Dim AtomicConstraintSection As Microsoft.Office.Interop.Excel.Range

		AtomicConstraintSection = m_ExcelWorksheet.Cells(ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		m_ExcelWorksheet.Range(AtomicConstraintSection, AtomicConstraintSection.Offset(p_NumAtomicConstraints, System.Enum.GetNames(GetType(OptimizerGAConstraintTempColumn)).Count)).ClearContents()

	End Sub

	Public Function AtomicConstraintSection_GA_GetRange(p_NumAtomicConstraints As Integer) As Microsoft.Office.Interop.Excel.Range
		Dim AtomicConstraintSection As Microsoft.Office.Interop.Excel.Range

		AtomicConstraintSection = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		Return m_ExcelWorksheet.Range(AtomicConstraintSection.Offset(1, 1), AtomicConstraintSection.Offset(p_NumAtomicConstraints, System.Enum.GetNames(GetType(OptimizerGAConstraintTempColumn)).Count))
	End Function

	''' <summary>
	''' As in the OptQuest version, 0 constraints makes this span the header row as well.
	''' </summary>
	Public Function AtomicConstraintSection_GA_GetColumn(p_NumAtomicConstraints As Integer, p_WhichColumn As OptimizerGAConstraintTempColumn) As Microsoft.Office.Interop.Excel.Range
		Dim AtomicConstraintSection As Microsoft.Office.Interop.Excel.Range

		AtomicConstraintSection = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		Return m_ExcelWorksheet.Range(AtomicConstraintSection.Offset(1, p_WhichColumn), AtomicConstraintSection.Offset(p_NumAtomicConstraints, p_WhichColumn))
	End Function

	''' <summary>
	''' Index 1 is the first data row; index 0 is the header.
	''' </summary>
	Public Function AtomicConstraintSection_GA_GetCell(p_AtomicConstraintIndex As Integer, p_WhichColumn As OptimizerGAConstraintTempColumn) As Microsoft.Office.Interop.Excel.Range
		Dim AtomicConstraintSection As Microsoft.Office.Interop.Excel.Range

		AtomicConstraintSection = XLRange.Cell(m_ExcelWorksheet, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_ROW, ATOMIC_CONSTRAINT_FORMULAS_BASE_CELL_COLUMN)
		Return AtomicConstraintSection.Offset(p_AtomicConstraintIndex, p_WhichColumn)
	End Function
#End Region


	''' <summary>
	''' The whole selection is held as text in the range named by MODEL_ENGINE_GA_OPERATORS, and the
	''' setter writes the string there unchanged.
	''' </summary>
	Private Property Engine_GAOperatorsString As String
		Get
			Return XLRange.CellToString(m_ExcelWorksheet.Range(MODEL_ENGINE_GA_OPERATORS).Cells(), msg.STR_WB_GA_OPERATORS_CANNOT_BE_ACCESSED, False)
		End Get
		Set(value As String)
			m_ExcelWorksheet.Range(MODEL_ENGINE_GA_OPERATORS).Cells.Value() = value
		End Set
	End Property

	Private Function Engine_GAOperators_CellIsEmpty() As Boolean
		Return Engine_GAOperatorsString = ""
	End Function

	''' <summary>
	''' ReDim replaces whatever the caller passed with a zero-filled array of ADJ_RANGE_FLAGS_COLUMN
	''' elements, so the caller always gets an array back, even on an empty cell or a failure, with
	''' every unread slot left at 0. Slots 0 through ADJ_RANGE_MAX_COLUMN are filled in order from
	''' the comma-separated integers. Exceptions from reading the cell or parsing are swallowed,
	''' keeping the slots read so far.
	''' </summary>
	Private Sub Engine_GAOperators_GetArray(ByRef p_Array As Integer())
		Dim OperatorsString As String = ""

		ReDim p_Array(ADJ_RANGE_FLAGS_COLUMN - 1)

		Try
			OperatorsString = Engine_GAOperatorsString

			' Remember if Opt is not configured
			If OperatorsString = "" Then
				Exit Sub
			End If

			Dim l_Reader As New Galvator.DT.Core.OptionStringReader(OperatorsString, ","c, True)

			For OperatorCounter As Integer = 0 To ADJ_RANGE_MAX_COLUMN
				p_Array(OperatorCounter) = l_Reader.GetNextInteger()
			Next

		Catch ex As Exception

		End Try
	End Sub

	''' <summary>
	''' Joins slots 0 through ADJ_RANGE_MAX_COLUMN with commas and no trailing comma. With
	''' ADJ_RANGE_MAX_COLUMN at 2, {1,0,1} gives "1,0,1", the format GetArray reads back. The array
	''' must hold at least ADJ_RANGE_MAX_COLUMN + 1 slots, or indexing throws.
	''' </summary>
	Private Sub Engine_GAOperators_SetArray(ByRef p_Array As Integer())
		Dim OperatorsString As String = ""
		Dim i As Integer

		For i = 0 To ADJ_RANGE_MAX_COLUMN
			OperatorsString = OperatorsString & p_Array(i)
			If i < ADJ_RANGE_MAX_COLUMN Then OperatorsString = OperatorsString & ","
		Next i

		Engine_GAOperatorsString = OperatorsString
	End Sub

	''' <summary>
	''' Operator enum value n maps to array slot n − 1. The read-modify-write rewrites the whole
	''' string, and any exception is swallowed. When IsSelected falls back to True, nothing is
	''' written.
	''' </summary>
	Public Sub Engine_GAOperatorSelect(l_Operator As OptimizerOperator)
		Dim OperatorsArray As Integer() = Nothing
		If Not Engine_GAOperatorIsSelected(l_Operator) Then
			Try
				Engine_GAOperators_GetArray(OperatorsArray)
				OperatorsArray(CInt(l_Operator) - 1) = 1
				Engine_GAOperators_SetArray(OperatorsArray)
			Catch ex As Exception

			End Try
		End If
	End Sub

	''' <summary>
	''' Mirrors select: it writes 0 into slot n − 1 only when the operator currently reads as
	''' selected.
	''' </summary>
	Public Sub Engine_GAOperatorDeselect(l_Operator As OptimizerOperator)
		Dim OperatorsArray As Integer() = Nothing
		If Engine_GAOperatorIsSelected(l_Operator) Then
			Try
				Engine_GAOperators_GetArray(OperatorsArray)
				OperatorsArray(CInt(l_Operator) - 1) = 0
				Engine_GAOperators_SetArray(OperatorsArray)
			Catch ex As Exception

			End Try
		End If
	End Sub

	''' <summary>
	''' Only a stored 1 counts as selected; 0 or any other integer does not. An empty cell gives an
	''' all-zero array, so every operator then reads as unselected.
	''' </summary>
	Public Function Engine_GAOperatorIsSelected(p_Operator As OptimizerOperator) As Boolean
		Dim OperatorsArray As Integer() = Nothing

		Try
			Engine_GAOperators_GetArray(OperatorsArray)
			Return OperatorsArray(p_Operator - 1) = 1
		Catch ex As Exception
			' Reached only when this method itself throws, for example when an operator value of 0
			' indexes slot −1. Values up to OPERATOR_MAX_DEFAULT_ENUM_VALUE then report True and
			' larger ones report False.
			Return p_Operator <= OptModel.OPERATOR_MAX_DEFAULT_ENUM_VALUE
		End Try
	End Function

End Class
