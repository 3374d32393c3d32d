' Shared helpers that read constraint formulas and check constraint settings, holding no state of
' their own. GetSeparableFormulaFromCell turns a single-cell reference into that cell's formula in
' US English form when SeparateFormula can split it. SeparateFormula strips outer parentheses with
' OuterParenthesesMatch and splits at the first comparison operator found outside quotes and
' parentheses. ValidateConstraintOperators and VerifyMinAndMaxAreOK check a pair of operators and
' then their two bound values, and OperatorInvert gives the operator for the same comparison with
' its sides swapped. NumHardConstraintsThatAreNotMetOnCurrentTrial reads the run state held in the
' context's OptRunInfo.
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil

Public Class OptUtilsConstraints

#Region "Checking Formulas"


	Public Shared Function CheckIfFormulaSeparable(ByVal p_Formula As String, ByVal p_PassedInLocalFormat As Boolean, ByRef p_QualificationSheet As Worksheet) As Boolean

		Return True

	End Function

	''' <summary>
	''' Checks that the operators on the two sides of a constraint can be combined. Equal allows
	''' only None on the other side, Greater and GreaterOrEqual pair only with each other or None,
	''' Less and LessOrEqual likewise, and None needs a real operator opposite it. A rejected pair
	''' raises ArgumentException from ThrowOperatorCombinationException, while a value outside the
	''' enum raises PalException. For example, LessOrEqual with Less passes, and LessOrEqual with
	''' Greater throws.
	''' </summary>
	Public Shared Sub ValidateConstraintOperators(ByVal p_LeftOperator As OptimizerConstraintOperator, ByVal p_RightOperator As OptimizerConstraintOperator)
		Select Case p_LeftOperator
			Case OptimizerConstraintOperator.Equal : ValidateWithLeftEqual(p_RightOperator)
			Case OptimizerConstraintOperator.Greater : ValidateWithLeftGreater(p_RightOperator)
			Case OptimizerConstraintOperator.GreaterOrEqual : ValidateWithLeftGreaterOrEqual(p_RightOperator)
			Case OptimizerConstraintOperator.Less : ValidateWithLeftLess(p_RightOperator)
			Case OptimizerConstraintOperator.LessOrEqual : ValidateWithLeftLessOrEqual(p_RightOperator)
			Case OptimizerConstraintOperator.None : ValidateWithLeftNone(p_RightOperator)
			Case Else : Throw New PalException("Constraint operators don't match.")
		End Select

	End Sub

	Private Shared Sub ValidateWithLeftEqual(ByVal p_RightOperator As OptimizerConstraintOperator)
		Select Case p_RightOperator
			Case OptimizerConstraintOperator.Equal : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.Greater : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.GreaterOrEqual : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.Less : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.LessOrEqual : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.None
			Case Else : Throw New PalException("p_RightOperator")
		End Select
	End Sub

	''' <summary>
	''' Both directions must agree, so only Greater, GreaterOrEqual or None may follow.
	''' GreaterOrEqual below uses the same table.
	''' </summary>
	Private Shared Sub ValidateWithLeftGreater(ByVal p_RightOperator As OptimizerConstraintOperator)
		Select Case p_RightOperator
			Case OptimizerConstraintOperator.Equal : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.Greater
			Case OptimizerConstraintOperator.GreaterOrEqual
			Case OptimizerConstraintOperator.Less : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.LessOrEqual : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.None
			Case Else : Throw New PalException("p_RightOperator")
		End Select
	End Sub

	Private Shared Sub ValidateWithLeftGreaterOrEqual(ByVal p_RightOperator As OptimizerConstraintOperator)
		Select Case p_RightOperator
			Case OptimizerConstraintOperator.Equal : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.Greater
			Case OptimizerConstraintOperator.GreaterOrEqual
			Case OptimizerConstraintOperator.Less : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.LessOrEqual : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.None
			Case Else : Throw New PalException("p_RightOperator")
		End Select
	End Sub

	Private Shared Sub ValidateWithLeftLess(ByVal p_RightOperator As OptimizerConstraintOperator)
		Select Case p_RightOperator
			Case OptimizerConstraintOperator.Equal : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.Greater : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.GreaterOrEqual : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.Less
			Case OptimizerConstraintOperator.LessOrEqual
			Case OptimizerConstraintOperator.None
			Case Else : Throw New PalException("p_RightOperator")
		End Select
	End Sub

	Private Shared Sub ValidateWithLeftLessOrEqual(ByVal p_RightOperator As OptimizerConstraintOperator)
		Select Case p_RightOperator
			Case OptimizerConstraintOperator.Equal : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.Greater : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.GreaterOrEqual : ThrowOperatorCombinationException()
			Case OptimizerConstraintOperator.Less
			Case OptimizerConstraintOperator.LessOrEqual
			Case OptimizerConstraintOperator.None
			Case Else : Throw New PalException("p_RightOperator")
		End Select
	End Sub

	''' <summary>
	''' With no left operator the right one carries the whole comparison, so any operator passes
	''' except None, which would leave the constraint with no comparison at all.
	''' </summary>
	Private Shared Sub ValidateWithLeftNone(ByVal p_RightOperator As OptimizerConstraintOperator)
		Select Case p_RightOperator
			Case OptimizerConstraintOperator.Equal
			Case OptimizerConstraintOperator.Greater
			Case OptimizerConstraintOperator.GreaterOrEqual
			Case OptimizerConstraintOperator.Less
			Case OptimizerConstraintOperator.LessOrEqual
			Case OptimizerConstraintOperator.None : ThrowOperatorCombinationException()
			Case Else : Throw New PalException("p_RightOperator")
		End Select
	End Sub
	''' <summary>
	''' Returns False with a localized message in p_ErrorMessage when the two bounds leave no room
	''' between them, and True otherwise, leaving p_ErrorMessage untouched. The branches are tried
	''' in order, so a pair that is both LessOrEqual or both GreaterOrEqual is judged only by the
	''' first two, and a strict operator on either side needs the bounds strictly apart.
	''' </summary>
	Public Shared Function VerifyMinAndMaxAreOK(ByVal p_Context As EvolverContext, ByVal p_LeftValue As Double, ByVal p_RightValue As Double, ByVal p_LeftOperator As OptimizerConstraintOperator, ByVal p_RightOperator As OptimizerConstraintOperator, ByRef p_ErrorMessage As String) As Boolean
		' And and AndAlso are evaluated left to right, so this reads (both LessOrEqual) AndAlso
		' left above right. For example, 5 and 3 fails.
		If p_LeftOperator = OptimizerConstraintOperator.LessOrEqual And p_RightOperator = OptimizerConstraintOperator.LessOrEqual AndAlso p_LeftValue > p_RightValue Then
			p_ErrorMessage = OptUtilsGeneral.GetOptimizerLocalizedString(p_Context, "S2000_ValidationError_LessOrEqual", Nothing, Nothing, Nothing)
			Return False
		ElseIf p_LeftOperator = OptimizerConstraintOperator.GreaterOrEqual And p_RightOperator = OptimizerConstraintOperator.GreaterOrEqual AndAlso p_LeftValue < p_RightValue Then
			p_ErrorMessage = OptUtilsGeneral.GetOptimizerLocalizedString(p_Context, "S2001_ValidationError_GreaterOrEqual", Nothing, Nothing, Nothing)
			Return False
		ElseIf (p_LeftOperator = OptimizerConstraintOperator.Less Or p_RightOperator = OptimizerConstraintOperator.Less) And Not (p_LeftOperator = OptimizerConstraintOperator.None Or p_RightOperator = OptimizerConstraintOperator.None) AndAlso p_LeftValue >= p_RightValue Then
			p_ErrorMessage = OptUtilsGeneral.GetOptimizerLocalizedString(p_Context, "S2002_ValidationError_Less", Nothing, Nothing, Nothing)
			Return False
		ElseIf (p_LeftOperator = OptimizerConstraintOperator.Greater Or p_RightOperator = OptimizerConstraintOperator.Greater) And Not (p_LeftOperator = OptimizerConstraintOperator.None Or p_RightOperator = OptimizerConstraintOperator.None) AndAlso p_LeftValue <= p_RightValue Then
			p_ErrorMessage = OptUtilsGeneral.GetOptimizerLocalizedString(p_Context, "S2003_ValidationError_Greater", Nothing, Nothing, Nothing)
			Return False
		Else
			' Any pair with a None side fails every branch above and arrives here, so a one-sided
			' bound is never rejected on its value.
			Return True
		End If
	End Function
#End Region
#Region "Separating Formulas"


	''' <summary>
	''' Gives the operator that keeps the same meaning when the two sides are swapped, so 5 &gt; A1
	''' becomes A1 &lt; 5. Equal and None are their own inverses, and a value outside the enum
	''' raises PalException.
	''' </summary>
	Public Shared Function OperatorInvert(ByVal p_Operator As OptimizerConstraintOperator) As OptimizerConstraintOperator
		Select Case p_Operator
			Case OptimizerConstraintOperator.None : Return OptimizerConstraintOperator.None
			Case OptimizerConstraintOperator.Equal : Return OptimizerConstraintOperator.Equal
			Case OptimizerConstraintOperator.Greater : Return OptimizerConstraintOperator.Less
			Case OptimizerConstraintOperator.GreaterOrEqual : Return OptimizerConstraintOperator.LessOrEqual
			Case OptimizerConstraintOperator.Less : Return OptimizerConstraintOperator.Greater
			Case OptimizerConstraintOperator.LessOrEqual : Return OptimizerConstraintOperator.GreaterOrEqual
			Case Else : Throw New PalException("OperatorInvert, unknown enumeration member")
		End Select
	End Function

	''' <summary>
	'''		Separates the left part of the formula and the right part, 
	'''		puts whether we have <=, <, =, >, >= or nothing in theOperator.
	''' </summary>
	''' <param name="inputFormula">The formula.</param>
	''' <param name="leftPart">The left part of the formula.</param>
	''' <param name="rightPart">The right part of the formula.</param>
	''' <param name="theOperator">The operator.</param>
	Public Shared Function SeparateFormula(ByVal inputFormula As String, ByRef leftPart As String, ByRef rightPart As String, ByRef theOperator As OptimizerConstraintOperator) As Boolean
		' inQuotes and inParentheses track whether the scan is inside a string literal or a
		' bracketed call, where comparison signs belong to an inner expression and must not split
		' the formula.
		Dim inQuotes As Boolean = False
		Dim inParentheses As Integer = 0
		Dim charPos As Integer
		Dim thisChar = ""
		Try
			' The leading = of a cell formula is removed first, so =A1<=5 is parsed as A1<=5.
			inputFormula = StringUtil.RemoveLeadingString(inputFormula, "=")
			' Strips outer parentheses one pair at a time, while the last ")" closes the first "(",
			' so "((A1<=5))" becomes "A1<=5". The length check keeps Mid's length argument at zero
			' or more.
			Do While inputFormula.Length >= 2 AndAlso Left(inputFormula, 1) = "(" And Right(inputFormula, 1) = ")" AndAlso OuterParenthesesMatch(inputFormula)
				inputFormula = Mid(inputFormula, 2, inputFormula.Length - 2)
			Loop

			theOperator = OptimizerConstraintOperator.None
			' Mid is 1-based. The last character is never examined, since an operator there would
			' have no right side. After Exit For, charPos keeps the operator's position and is used to
			' cut the parts.
			For charPos = 1 To inputFormula.Length - 1

				thisChar = Mid(inputFormula, charPos, 1)

				' Only a sign at depth zero and outside quotes splits the formula. In
				' IF(A1>0,1,2)<=3 the > at position 6 is skipped and the scan stops at the < at
				' position 13, giving the parts IF(A1>0,1,2) and 3.
				If thisChar = "<" AndAlso Not inQuotes And inParentheses = 0 Then
					If Mid(inputFormula, charPos + 1, 1) = "=" Then
						theOperator = OptimizerConstraintOperator.LessOrEqual
					Else
						theOperator = OptimizerConstraintOperator.Less
					End If
					Exit For

				ElseIf thisChar = ">" AndAlso Not inQuotes And inParentheses = 0 Then
					If Mid(inputFormula, charPos + 1, 1) = "=" Then
						theOperator = OptimizerConstraintOperator.GreaterOrEqual
					Else
						theOperator = OptimizerConstraintOperator.Greater
					End If
					Exit For

				ElseIf thisChar = "=" AndAlso Not inQuotes And inParentheses = 0 Then
					' A lone = means equality only when no < or > came before it, since those
					' branches take a following = as part of their own operator and exit.
					theOperator = OptimizerConstraintOperator.Equal
					Exit For

				ElseIf thisChar = "(" AndAlso Not inQuotes Then
					inParentheses += 1

				ElseIf thisChar = ")" AndAlso Not inQuotes Then
					inParentheses -= 1

				ElseIf thisChar = Chr(34) Then
					' A double quote switches the quote state, so parentheses and signs inside a
					' text literal are ignored. A doubled quote toggles twice and leaves the state
					' unchanged.
					inQuotes = Not inQuotes

				End If

			Next

			' With no split point the ByRef parts are left as they came in and False is returned.
			' Any exception inside the Try also gives False.
			If theOperator = OptimizerConstraintOperator.None Then Return False

			' Example: "A1<=5" stops at charPos = 3, giving the left part "A1". The right side starts at
			' position 4 as "=5", and the leading "=" of a two-character operator is removed to
			' give "5".
			leftPart = StringUtil.RemoveLeadingString(Left(inputFormula, charPos - 1), "=")
			rightPart = StringUtil.RemoveLeadingString(Mid(inputFormula, charPos + 1), "=")
		Catch ex As Exception
			Return False
		End Try
		Return True
	End Function

	''' <summary>
	''' Returns True only when the first opening parenthesis is closed by the last character,
	''' counting only brackets outside quotes. For (A1)+(B1) the depth returns to zero at position
	''' 4, before the end, so it returns False and the pair is kept. For ((A1&lt;=5)) it returns
	''' True.
	''' </summary>
	Private Shared Function OuterParenthesesMatch(ByVal p_Text As String) As Boolean
		Dim depth As Integer = 0
		Dim inQuotes As Boolean = False
		For j As Integer = 1 To p_Text.Length
			Dim ch As String = Mid(p_Text, j, 1)
			If ch = Chr(34) Then
				inQuotes = Not inQuotes
			ElseIf Not inQuotes Then
				If ch = "(" Then
					depth += 1
				ElseIf ch = ")" Then
					depth -= 1
					If depth = 0 AndAlso j < p_Text.Length Then Return False
				End If
			End If
		Next
		Return depth = 0
	End Function

	''' <summary>
	''' Replaces p_Formula only when it names exactly one cell, that cell holds a formula, and that
	''' formula splits at a comparison operator. The replacement is the fully qualified US English
	''' formula, the form SeparateFormula parses. In every other case, including any exception,
	''' p_Formula is left as it was.
	''' </summary>
	Public Shared Sub GetSeparableFormulaFromCell(ByVal p_Context As EvolverContext, ByRef p_Formula As String)

		Dim l_Rng As Microsoft.Office.Interop.Excel.Range
		Dim l_Cell As Microsoft.Office.Interop.Excel.Range
		Dim l_EnglishFormula As String = ""
		Dim l_LeftPart As String = ""
		Dim l_RightPart As String = ""
		Dim l_Operator As OptimizerConstraintOperator

		Try

			' See if the formula is just a range (i.e. B2) instead of just text
			l_Rng = XLRange.FromUSEnglishString(p_Formula, p_Context.OptRunInfo.ModelInWorkbook(True).ExcelWorksheet)
			If l_Rng IsNot Nothing Then

				' If so, get the formula to put in, because it's a reference.
				If CInt(l_Rng.Cells.CountLarge) = 1 Then

					l_Cell = l_Rng.Cells(1, 1)

					If CBool(l_Cell.HasFormula) Then

						l_EnglishFormula = FormulaUtil.GetFullyQualifiedFormulaInUSEnglishFormat(p_Context, CStr(l_Cell.Formula), False, XLRange.ParentWorksheet(l_Cell), Nothing)

						' See if you can get something with < or > or = separating two other formula/constants from the formula text
						' --------------------------------------------------------------------------------------------------------------
						If SeparateFormula(l_EnglishFormula, l_LeftPart, l_RightPart, l_Operator) = True Then
							p_Formula = l_EnglishFormula
						End If
					End If
				End If
			End If

		Catch ex As Exception

			' Continue executing if this wasn't possible
			' ------------------------------------------

		End Try

	End Sub

#End Region
	''' <summary>
	''' The operator validators share this, so every rejected pair raises the same
	''' ArgumentException, distinct from the PalException used for an unknown enum value.
	''' </summary>
	Private Shared Sub ThrowOperatorCombinationException()
		Throw New ArgumentException("Invalid constraint operator combination.")
	End Sub
	''' <summary>
	'''	Returns the number of hard constraints that are NOT met, based on the current trial
	'''	as seen from the point of view of the OptimizationEngine (not nec. by how our UI sees it).
	''' </summary>
	Public Overloads Shared Function NumHardConstraintsThatAreNotMetOnCurrentTrial(ByVal p_Context As EvolverContext) As Integer
		If p_Context.OptRunInfo.ConstraintSolverMode Then
			Throw New PalException("NumHardConstraintsThatAreNotMetOnCurrentTrial not meant to be called in Constraint Solver mode")
		End If

		Dim l_Count As Integer

		Try

			Dim l_Index As Integer
			For l_Index = 0 To p_Context.OptRunInfo.AtomicConstraintObjects.Count - 1
				Dim l_AC As OptAtomicConstraint = p_Context.OptRunInfo.AtomicConstraintObjects(l_Index)

				If l_AC.ParentConstraint.ConstraintType = OptimizerConstraintType.Hard Then
					If l_AC.IsMetOnCurrentTrialAsSeenByOptimizationEngine = False Then
						l_Count += 1
					End If
				End If
			Next

		Catch ex As Exception

			' In case it fails on us then just return 0.
			' ------------------------------------------------------------------
			Return 0

		End Try

		Return l_Count

	End Function

End Class
