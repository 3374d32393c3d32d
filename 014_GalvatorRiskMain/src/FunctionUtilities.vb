' Edits Risk function text inside Excel cell formulas. It derives default category or range names
' from heading labels, toggles property functions on distributions, and removes inputs, outputs,
' statistic and correlation functions. It also adds outputs and resolves distributions into plain
' PDF form. Many editors follow one pattern: check that the cell may be edited, read its formula,
' locate the function by a parsed text segment or by its local function text, splice in new text,
' and write the formula back. When several positions come from one parse, they are applied from
' last to first, so each splice leaves earlier offsets valid.
Option Strict On

Imports Galvator.DT.Core
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel
Imports XLUtil = Galvator.DT.XLUtil

''' <summary>
''' Holds only Shared members and no fields. Every call works only from the context, cell and text
''' it is given.
''' </summary>
Public Class FunctionUtilities

	''' <summary>
	''' Picks the category text for an input function. The order of precedence is: explicit text,
	''' then nothing, then a value derived from the name, optionally wrapped in a time-series label.
	''' </summary>
	Public Shared Function DetermineInputFunctionCategory(p_Context As RiskContext, p_HeadingType As HeadingType, p_CategoryPropertyFunctionText As String,
																											p_InputName As String, Optional p_TimeSeriesRange As Excel.Range = Nothing) As String
		' An explicit category wins. For a user-defined heading the given text is returned as is,
		' even when it is empty or Nothing.
		If p_HeadingType = HeadingType.UserDefined OrElse Not String.IsNullOrEmpty(p_CategoryPropertyFunctionText) Then
			Return p_CategoryPropertyFunctionText
		ElseIf String.IsNullOrWhiteSpace(p_InputName) AndAlso p_TimeSeriesRange Is Nothing Then
			' With neither a name nor a time-series range there is nothing to derive from.
			Return Nothing
		Else
			Dim categoryOrRange As String = DetermineCategoryOrRangeFromName(p_HeadingType, p_InputName)
			If p_TimeSeriesRange IsNot Nothing Then
				' For a time series the whole input name is the fallback, so a name without " / "
				' still labels the range. Only an empty name leads to the range-only resource
				' text.
				If String.IsNullOrEmpty(categoryOrRange) Then categoryOrRange = p_InputName
				' The address is relative, e.g. B2:B10 rather than $B$2:$B$10.
				Dim newRange As String = p_TimeSeriesRange.Address(RowAbsolute:=False, ColumnAbsolute:=False)
				' Both resource texts get the relative address, and the second also gets the name
				' or the derived part.
				Return If(String.IsNullOrEmpty(categoryOrRange),
					GetResourceString(p_Context, "TimeSeriesCategory", newRange),
					GetResourceString(p_Context, "TimeSeriesCategoryWithName", newRange, categoryOrRange))
			Else
				Return categoryOrRange
			End If
		End If
	End Function

	''' <summary>
	''' Uses the same precedence as the input category: explicit range text or a user-defined
	''' heading first, then Nothing for a blank name, else the part of the name picked by heading
	''' type.
	''' </summary>
	Public Shared Function DetermineOutputFunctionRange(p_HeadingType As HeadingType, p_RangeText As String, p_OutputName As String) As String
		If p_HeadingType = HeadingType.UserDefined OrElse Not String.IsNullOrEmpty(p_RangeText) Then
			Return p_RangeText
		ElseIf String.IsNullOrWhiteSpace(p_OutputName) Then
			Return Nothing
		Else
			Return DetermineCategoryOrRangeFromName(p_HeadingType, p_OutputName)
		End If
	End Function

	''' <summary>
	''' Splits a heading-derived name at the first " / " only. For "Revenue / East / Q1" a column
	''' heading gives "East / Q1" and any other heading type gives "Revenue". A name without the
	''' separator gives Nothing.
	''' </summary>
	Private Shared Function DetermineCategoryOrRangeFromName(p_HeadingType As HeadingType, p_OutputName As String) As String
		Dim groupSeparator As String = " / "
		Dim i As Integer = If(String.IsNullOrWhiteSpace(p_OutputName), -1, p_OutputName.IndexOf(groupSeparator))
		If i >= 0 Then
			If p_HeadingType = HeadingType.ColumnHeading Then
				Return p_OutputName.Substring(i + groupSeparator.Length)
			Else
				Return p_OutputName.Substring(0, i)
			End If
		End If
		Return Nothing
	End Function

	Public Shared Sub EditDistributionsInCell(p_Context As RiskContext, p_Cell As Excel.Range, p_PropertyToEdit As DistributionProperty, p_PropertyValue As Object)

		' Applies one property edit to every input in a single cell. A multi-cell range is
		' rejected before any formula is read.
		If XLRange.ContainsMultipleCells(p_Cell) Then Throw New ArgumentException("Cell must be a single cell.")

		Dim formula As New ModelFormula(p_Context, p_Cell)
		If Not formula.Inputs.Count = 0 Then
			Dim editedSomething As Boolean = False
			For Each inpt As ModelInput In formula.Inputs
				' The call sits to the left of OrElse, so it runs for every input even after an
				' earlier one reported a change.
				editedSomething = EditDistribution(p_Context, inpt, p_PropertyToEdit, p_PropertyValue) OrElse editedSomething
			Next
		End If

	End Sub

	''' <summary>
	''' Sets one property on one input and rewrites its cell, returning True only when the formula
	''' was written. Lock, Collect and MultiWay need a value whose text parses as a Boolean. Seed,
	''' Generator, StaticValue and Category need a FlexibleValue or Nothing, where Nothing removes
	''' the property. Any other property throws before the formula is touched.
	''' </summary>
	Public Shared Function EditDistribution(p_Context As RiskContext, p_Input As ModelInput, p_PropertyToEdit As DistributionProperty, p_PropertyValue As Object) As Boolean

		Dim c As Excel.Range = p_Input.Cell
		' Throws before any parsing when the cell formula may not be edited.
		XLRange.CheckSingleCellFormulaIsEditable(p_Context, c, True)
		Dim newBool As Boolean
		Dim newVal As XLUtil.FlexibleValue = Nothing

		Select Case p_PropertyToEdit
			Case DistributionProperty.Lock,
					 DistributionProperty.Collect, DistributionProperty.MultiWay
				If Not Boolean.TryParse(p_PropertyValue.ToString, newBool) Then Throw New ArgumentException("PropertyValue is invalid.")
			Case DistributionProperty.Seed,
					 DistributionProperty.Generator, DistributionProperty.StaticValue, DistributionProperty.Category
				If p_PropertyValue IsNot Nothing Then
					' This is an exact type check, so a value of a derived type is rejected too.
					If p_PropertyValue.GetType Is GetType(XLUtil.FlexibleValue) Then
						newVal = CType(p_PropertyValue, XLUtil.FlexibleValue)
					Else
						Throw New ArgumentException("PropertyValue is invalid.")
					End If
				End If
			Case Else : Throw New ArgumentException("PropertyToEdit is invalid.")
		End Select

		' Local text is needed because the input's LocalFunction is matched against it by plain
		' string replacement. That replacement changes every occurrence of the same text in the
		' formula.
		Dim currentFormula As String = XLRange.GetFormulaXLocal(p_Context, c, False)
		Dim funcName = p_Input.FunctionName
		Dim VaryTable As Boolean = funcName.Equals("VaryTable", StringComparison.InvariantCultureIgnoreCase)
		Dim VaryMultiTable As Boolean = funcName.Equals("VaryMultiTable", StringComparison.InvariantCultureIgnoreCase)
		' Vary table functions are edited as text, not through a definition. Seed, Generator and
		' StaticValue edits fall through to Return False for them.
		If VaryTable OrElse VaryMultiTable Then
			With p_Input
				Select Case p_PropertyToEdit
					Case DistributionProperty.Lock
						If .HasLock <> newBool Then
							Dim newFunctionText As String
							If newBool Then
								' For example, "RiskVaryTable(A1:A3)" becomes
								' "RiskVaryTable(A1:A3,RiskLock())" when the list separator is a
								' comma.
								newFunctionText = AppendPropertyFunction(p_Context, .LocalFunction, "RiskLock()")
							Else
								newFunctionText = FunctionUtilities.RemovePropertyFunction(p_Context, .LocalFunction, Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Lock)
							End If
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(.LocalFunction, newFunctionText))
							Return True
						End If
					Case DistributionProperty.Collect
						If .HasCollect <> newBool Then
							Dim newFunctionText As String
							If newBool Then
								newFunctionText = AppendPropertyFunction(p_Context, .LocalFunction, "RiskCollect()")
							Else
								newFunctionText = FunctionUtilities.RemovePropertyFunction(p_Context, .LocalFunction, Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Collect)
							End If
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(.LocalFunction, newFunctionText))
							Return True
						End If
					Case DistributionProperty.Category
						' For vary tables Category is always rewritten: any existing RiskCategory
						' is removed and, when a value is given, a new one is appended. This
						' returns True even when the text ends up the same.
						Dim newFunctionText As String = FunctionUtilities.RemovePropertyFunction(p_Context, .LocalFunction, Galvator.DT.ParseExcelFormula.ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Category)
						If newVal IsNot Nothing Then newFunctionText = AppendPropertyFunction(p_Context, newFunctionText, "RiskCategory(" & newVal.ExcelLocalArgument(c, True) & ")")
						XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(.LocalFunction, newFunctionText))
						Return True
					Case DistributionProperty.MultiWay
						If .IsMultiWay <> newBool Then
							' Switches the function name while keeping its arguments.
							' "RiskVaryTable(A1:A3)" is stripped to "(A1:A3)", then prefixed with
							' "RiskVaryMultiTable" when multi-way is turned on.
							Dim funcNameNew As String = StringUtil.RemoveLeadingString(.LocalFunction, "Risk" & funcName)
							If newBool Then
								If VaryTable Then funcNameNew = "RiskVaryMultiTable" & funcNameNew
							Else
								If VaryMultiTable Then funcNameNew = "RiskVaryTable" & funcNameNew
							End If
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(.LocalFunction, funcNameNew))
							Return True
						End If
				End Select
			End With
		Else
			' Other distributions are edited through a definition object, whose ExcelFunction
			' produces the whole function text including the changed property.
			Dim editableDefinition As RiskDistributionDefinition = p_Input.ConstructEditableDefinition()
			With editableDefinition
				Select Case p_PropertyToEdit
					Case DistributionProperty.Lock
						If .Lock <> newBool Then
							.Lock = newBool
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(p_Input.LocalFunction, .ExcelFunction))
							Return True
						End If
					Case DistributionProperty.Collect
						If .Collect <> newBool Then
							.Collect = newBool
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(p_Input.LocalFunction, .ExcelFunction))
							Return True
						End If
					Case DistributionProperty.Seed
						' Writes when either the current seed or the new value is missing, or when
						' their defining texts differ. The values are compared as text, not as
						' numbers.
						If .Seed Is Nothing Or newVal Is Nothing OrElse Not .Seed.SeedValue.DefiningText = newVal.DefiningText Then
							' RiskSeed needs both its arguments: Nothing removes it, and a distribution
							' without one gets one with the seed dialog's first generator.
							If newVal Is Nothing Then
								.Seed = Nothing
							Else
								' The seed value 1 is overwritten on the next line, so only the
								' MersenneTwister generator and the other defaults remain.
								If .Seed Is Nothing Then .Seed = New RiskSeedDefinition(editableDefinition, RandomNumberGenerator.MersenneTwister, 1, False)
								.Seed.SeedValue = newVal
							End If
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(p_Input.LocalFunction, .ExcelFunction))
							Return True
						End If
					Case DistributionProperty.Generator
						If .Seed Is Nothing Or newVal Is Nothing OrElse Not .Seed.Generator.DefiningText = newVal.DefiningText Then
							' As for the seed value, with the seed dialog's seed value 1 for a new RiskSeed.
							If newVal Is Nothing Then
								.Seed = Nothing
							Else
								' The generator given here is overwritten on the next line, so
								' only the seed value 1 remains from these defaults.
								If .Seed Is Nothing Then .Seed = New RiskSeedDefinition(editableDefinition, RandomNumberGenerator.MersenneTwister, 1, False)
								.Seed.Generator = newVal
							End If
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(p_Input.LocalFunction, .ExcelFunction))
							Return True
						End If
					Case DistributionProperty.StaticValue
						' StaticValue and Category are compared by defining text in the same way.
						' Assigning Nothing clears the property on the definition before the text
						' is produced.
						If .StaticValue Is Nothing Or newVal Is Nothing OrElse Not .StaticValue.DefiningText = newVal.DefiningText Then
							.StaticValue = newVal
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(p_Input.LocalFunction, .ExcelFunction))
							Return True
						End If
					Case DistributionProperty.Category
						If .Category Is Nothing Or newVal Is Nothing OrElse Not .Category.DefiningText = newVal.DefiningText Then
							.Category = newVal
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(p_Input.LocalFunction, .ExcelFunction))
							Return True
						End If
					Case DistributionProperty.MultiWay
						If .IsMultiWay <> newBool Then
							.IsMultiWay = newBool
							XLRange.SetFormulaXLocal(p_Context, c, currentFormula.Replace(p_Input.LocalFunction, .ExcelFunction))
							Return True
						End If
					Case Else : Return False
				End Select
			End With
		End If

		' Reached when the requested value already matched the current one, so the cell was not
		' written.
		Return False
	End Function

	' Returns the number of top-level inputs found in the cell
	Public Shared Function RemoveInputsInCell(p_Context As RiskContext, p_Cell As Excel.Range, Optional p_OKToDeleteTimeSeries As Boolean = True, Optional p_OKtoDeleteNonTimeSeries As Boolean = True) As Integer

		' A cell with no inputs, or whose time-series status is excluded by the flags, returns 0
		' without being checked or edited.
		Dim formula As New ModelFormula(p_Context, p_Cell)
		If formula.Inputs.Count = 0 Then Return 0
		If Not p_OKToDeleteTimeSeries AndAlso formula.IsTimeSeries Then Return 0
		If Not p_OKtoDeleteNonTimeSeries AndAlso Not formula.IsTimeSeries Then Return 0

		' The list is copied so nested inputs can be dropped without altering the formula's own
		' list.
		Dim inpts As New List(Of ModelInput)(formula.Inputs)

		' find tertiary inputs to remove
		For i As Integer = inpts.Count - 1 To 0 Step -1
			' Input i is dropped when any other input's segment encompasses it. Removing the outer
			' input also removes the nested text, so the inner one must not be edited separately.
			' The outer loop runs backward so RemoveAt does not shift indices still to be visited.
			For j As Integer = 0 To inpts.Count - 1
				If i <> j Then
					If inpts(j).FormulaSegment.Encompasses(inpts(i).FormulaSegment) Then
						inpts.RemoveAt(i)
						Exit For
					End If
				End If
			Next
		Next

		' Removal runs from the last input backward, because each input's segment was found in the
		' original formula. Rewriting later text first keeps the segments of earlier inputs
		' pointing at the right characters.
		For i As Integer = inpts.Count - 1 To 0 Step -1
			Dim inp As ModelInput = inpts(i)
			Dim hadTimeSeries As Boolean = inp.IsTimeSeries
			RemoveInput(p_Context, inp)
			' Once a time-series input has been removed the loop stops, and any inputs before it
			' stay in place.
			If hadTimeSeries Then Exit For
		Next

		' The count is of top-level inputs found, not of inputs actually changed.
		Return inpts.Count
	End Function

	''' <summary>
	''' Removes one input by one of three routes and returns whether the cell changed.
	''' </summary>
	Public Shared Function RemoveInput(p_Context As RiskContext, p_Input As ModelInput) As Boolean

		Dim c As Excel.Range = p_Input.Cell
		If p_Input.IsTimeSeries Then
			' Time-series and RiskMakeInput inputs are checked with CheckFormulaIsProtected. They
			' are then handed to helpers that receive only the cell, not the input's segment.
			XLRange.CheckFormulaIsProtected(p_Context, c)
			Return TSUtil.RemoveTSFunctions(p_Context, c)
		ElseIf p_Input.IsRiskMakeInput Then
			XLRange.CheckFormulaIsProtected(p_Context, c)
			Return RemoveRiskMakeInputFunction(p_Context, c)
		Else
			XLRange.CheckSingleCellFormulaIsEditable(p_Context, c, True)
			Dim initialText As String = XLRange.GetFormulaXLocal(p_Context, c, False)
			' An ordinary input's segment is replaced by the input's ReplacementText, and the cell
			' is written only when that changed the text.
			Dim newText As String = p_Input.FormulaSegment.ReplaceText(initialText, p_Input.ReplacementText())
			If Not initialText = newText Then
				XLRange.SetFormulaXLocal(p_Context, c, newText)
				Return True
			Else
				Return False
			End If
		End If

	End Function

	' Removes all input functions (including Stoch Proc ones) from a cell formula
	Private Shared Function RemoveRiskMakeInputFunction(p_Context As RiskContext, p_Cell As Excel.Range) As Boolean
		' Works on a copy of the local formula and writes it back only if the final text differs
		' from what was read.
		Dim formula As String = XLRange.GetFormulaXLocal(p_Context, p_Cell, False)
		Dim cleanedFormula As String = formula

		Const maxIterations As Integer = 25
		Dim currentIteration As Integer = 0

		Dim inputsPerToken As New Dictionary(Of String, ParsedExcelFormula.Token)

		' Splice helper: it deletes functionLength characters at startPos and inserts the
		' replacement there.
		Dim removeTextFunction As Func(Of String, Integer, Integer, String, String) = Function(functionText As String, startPos As Integer, functionLength As Integer, functionReplacement As String) _
																																									functionText.Remove(startPos, functionLength).Insert(startPos, functionReplacement)

		Using pf As New ParsedExcelFormula(p_Context.NativeContext, True, formula)
			' replace dist functions with their params
			' do this first because we do not want to apply any other inputs to the params
			Dim stochProcFuncs = pf.Functions.Where(Function(f) (f.Token.Types And ParsedExcelFormula.Token.TokenTypes.RiskDistributionFunction) <> 0).OrderBy(Function(o) o.Token.Position.Start).Reverse.ToArray()
			For Each stochProcFunc As ParsedExcelFormula.Function In stochProcFuncs
				Dim startPos As Integer = stochProcFunc.Token.Position.Start
				Dim functionLength As Integer = stochProcFunc.Token.Position.Length

				' A preceding "@" belongs to the function call and is removed with it.
				If startPos > 0 AndAlso cleanedFormula(startPos - 1) = "@"c Then
					startPos -= 1
					functionLength += 1
				End If

				' Each distribution is replaced by its first argument in parentheses, so
				' "RiskNormal(10,1)*2" becomes "(10)*2" and operator precedence is kept.
				Dim replacement As String = stochProcFunc.Arguments(0).Text

				' Add parentheses to replacement
				replacement = "(" & replacement & ")"
				cleanedFormula = removeTextFunction(cleanedFormula, startPos, functionLength, replacement)
			Next
		End Using

		Dim tokensChanged As Boolean = True
		' Each pass reparses the current text and removes what it can. Passes repeat until one
		' makes no change, capped at 25.
		While tokensChanged AndAlso currentIteration < maxIterations
			tokensChanged = False
			currentIteration += 1

			' Find any tokens ("inputs") in the formula
			Using pfInputs As New ParsedExcelFormula(p_Context.NativeContext, True, cleanedFormula)
				' Get inputs but filter out dist functions because these were all replaced with their params above
				Dim tokens = pfInputs.Functions.Where(Function(f) (f.Token.Types And ParsedExcelFormula.Token.TokenTypes.RiskDistributionFunction) = 0).OrderBy(Function(o) o.Token.Position.Start).Reverse.ToArray()
				For Each token In tokens
					' True for another function whose position contains this token, meaning the
					' token is nested inside a function call.
					Dim getDPFunc As Func(Of ParsedExcelFormula.Function, Boolean) = Function(f) Not (f Is token) AndAlso f.Token.Position.Contains(token.Token.Position)

					Dim tokenName As String = ""
					Dim startPos As Integer = token.Token.Position.Start
					Dim functionLength As Integer = token.Token.Position.Length
					' If this is a RiskArray function find out it there is a nested inputs in it and if there is (like in RiskArray( RiskNormal(), RiskExpon())) 
					' then skip as array function is not editable. If the array only contains values then go ahead and remove them
					If (token.Token.Types And ParsedExcelFormula.Token.TokenTypes.RiskOtherFunction) <> 0 Then
						' A RiskOtherFunction is resolved only when no other RiskOtherFunction
						' lies inside it. The inner one is resolved in this pass, and the outer
						' one is reached in a later pass after reparsing.
						Dim innerInputFound As Boolean = False
						For Each t In tokens
							If t IsNot token AndAlso token.Token.Position.Contains(t.Token.Position) AndAlso (t.Token.Types And ParsedExcelFormula.Token.TokenTypes.RiskOtherFunction) <> 0 Then
								innerInputFound = True
								Exit For
							End If
						Next
						If Not innerInputFound Then
							If startPos > 0 AndAlso cleanedFormula(startPos - 1) = "@"c Then
								startPos -= 1
								functionLength += 1
							End If
							' ResolveFormulaNet turns the function into replacement text. A result
							' starting with "#" leaves the token untouched and does not count as a
							' change.
							tokenName = Dtools.ResolveFormulaNet(p_Cell, token.Text, True, False, True, True, True)
							If Not tokenName.StartsWith("#") Then
								cleanedFormula = removeTextFunction(cleanedFormula, startPos, functionLength, tokenName)
								tokensChanged = True
							End If
						End If
					ElseIf (token.Token.Types And ParsedExcelFormula.Token.TokenTypes.Array) <> 0 Then
						' An array token that is not inside any function is deleted together with
						' a comma directly before it. tokenName is still empty here, so the other
						' branch also deletes the array text.
						If Not tokens.Any(getDPFunc) Then
							Dim prevCharPos As Integer = CInt(token.Token.Position.Start - 1)
							If prevCharPos >= 0 AndAlso cleanedFormula(prevCharPos) = ","c Then
								cleanedFormula = removeTextFunction(cleanedFormula, CInt(token.Token.Position.Start - 1), functionLength + 1, "")
							Else
								cleanedFormula = removeTextFunction(cleanedFormula, startPos, functionLength, tokenName)
							End If
							tokensChanged = True
						End If
					End If
				Next
			End Using
		End While
		' Reaching the cap throws instead of writing a partly cleaned formula.
		If currentIteration >= maxIterations Then
			Throw New InvalidOperationException($"Maximum iteration count ({maxIterations}) reached while replacing functions in cell {p_Cell.Address}. The formula may be incomplete.")
		End If
		If Not formula = cleanedFormula Then
			XLRange.SetFormulaXLocal(p_Context, p_Cell, cleanedFormula)
			Return True
		Else
			Return False
		End If
	End Function

	''' <summary>
	''' Builds, without writing it, the formula a cell would have after inserting the given
	''' function.
	''' </summary>
	Public Shared Function ReplaceFirstInputOrAppend(p_Context As RiskContext, p_Cell As Excel.Range, p_LocalFunctionToAdd As String) As String

		p_LocalFunctionToAdd = StringUtil.RemoveLeadingString(p_LocalFunctionToAdd, "=")
		' Return the new formula as a string
		If Not CBool(p_Cell.HasFormula) Then
			' A cell without a formula, whether constant or empty, yields just the function, e.g.
			' "=RiskNormal(0,1)".
			Return StringUtil.AddLeadingString(p_LocalFunctionToAdd, "=")
		End If

		Dim formula As New ModelFormula(p_Context, p_Cell)

		Dim formulaLocal As String = formula.LocalFormula

		If formula.Inputs.Count = 0 Then

			' With no existing input the function is added at the end, so "=A1*2" becomes
			' "=A1*2+RiskNormal(0,1)".
			Return formulaLocal & "+" & p_LocalFunctionToAdd

		Else

			' Otherwise only the first input's segment is replaced, and later inputs stay.
			Return formula.Inputs(0).FormulaSegment.ReplaceText(formulaLocal, p_LocalFunctionToAdd)

		End If

	End Function

	' Detecting Output(s) in a Formula
	Public Shared Function RiskOutputInFormula(p_Context As RiskContext, p_Formula As String, p_FormulaIsLocal As Boolean) As Boolean
		' The flag tells the parser whether the text uses local or US syntax.
		Using p As New ParsedExcelFormula(p_Context.NativeContext, p_FormulaIsLocal, p_Formula)
			Return p.HasRiskOutputFunction
		End Using
	End Function

	''' <summary>
	''' Returns Nothing when the formula has no output function. Otherwise it builds a definition
	''' from the first output function's text.
	''' </summary>
	Public Shared Function GetRiskOutputInCell(p_Context As RiskContext, p_Cell As Excel.Range, Optional p_AlwaysMakeChildObjects As Boolean = False) As RiskOutputDefinition
		Dim formula As String = XLRange.GetFormulaXLocal(p_Context, p_Cell, True)
		Dim seg As TextSegment = LocateRiskOutputInFormula(p_Context, formula)
		If seg.IsEmpty Then Return Nothing
		Return New RiskOutputDefinition(p_Context, p_Cell, formula.Substring(seg.Start, seg.Length), p_AlwaysMakeChildObjects)
	End Function

	Public Shared Function RemoveRiskOutputFromCell(p_Context As RiskContext, p_Cell As Excel.Range) As Boolean

		' Only one cell can be searched. The first output function's segment is wrapped as an
		' output and removed by RemoveRiskOutput.
		If XLRange.ContainsMultipleCells(p_Cell) Then Throw New InvalidOperationException("Cell range may not contain multiple cells.")

		Dim formula As String = XLRange.GetFormulaXLocal(p_Context, p_Cell, False)
		Dim seg As TextSegment = LocateRiskOutputInFormula(p_Context, formula)
		If seg.IsEmpty Then Return False ' there is no output in this cell

		Dim functext As String = seg.TextSubstring(formula)
		Dim output As New UnscannedModelOutput(p_Context, p_Cell, seg, functext)

		Return RemoveRiskOutput(p_Context, output)

	End Function

	Public Shared Function RemoveRiskOutput(p_Context As RiskContext, p_Output As ModelOutput) As Boolean

		' The purpose of this function is to remove an Risk Output and concatenating operators on either 
		' side of the Risk Output (i.e. +, *). 
		' For this purpose, the Risk Output segment index is extended to include whitespace and trailing operators

		Dim c As Excel.Range = p_Output.Cell
		XLRange.CheckSingleCellFormulaIsEditable(p_Context, c, True)

		Dim initialText As String = XLRange.GetFormulaXLocal(p_Context, c, False)
		Dim seg As TextSegment = p_Output.FormulaSegment
		' These are the operators that can join the output to the rest of the formula. "-" is not
		' among them, so a minus next to the output stays.
		Dim relevantChars() As Char = {" "c, "+"c, "*"c, "/"c}
		' The segment grows forward over trailing spaces and operators, so "=RiskOutput()+A1*2"
		' loses "RiskOutput()+" and becomes "=A1*2".
		While seg.Finish < initialText.Length AndAlso
					relevantChars.Contains(initialText(seg.Finish))
			seg.Length += 1
		End While

		' Trimming the same characters from both ends removes an operator left in front of the
		' output: "=A1+RiskOutput()" becomes "=A1+" and then "=A1".
		Dim fin As String = seg.ReplaceText(initialText, "").Trim(relevantChars)
		' A formula that held only the output is cleared rather than left as a bare "=".
		If fin = "=" Then
			fin = ""
		End If

		XLRange.SetFormulaXLocal(p_Context, c, fin)
		' Always True, because the formula is written even when it did not change.
		Return True

	End Function

	''' <summary>
	''' Mirrors ordinary input removal: the stat function's segment becomes its ReplacementText, and
	''' the cell is written only when the text changed.
	''' </summary>
	Public Shared Function RemoveStatFunction(p_Context As RiskContext, p_StatFunction As ModelStatFunction) As Boolean

		Dim c As Excel.Range = p_StatFunction.Cell
		XLRange.CheckSingleCellFormulaIsEditable(p_Context, c, True)
		Dim initialText As String = XLRange.GetFormulaXLocal(p_Context, c, False)
		Dim newText As String = p_StatFunction.FormulaSegment.ReplaceText(initialText, p_StatFunction.ReplacementText())

		If Not initialText = newText Then
			XLRange.SetFormulaXLocal(p_Context, c, newText)
			Return True
		Else
			Return False
		End If

	End Function

	''' <summary>
	''' Takes the cell, and the input's position among the formula's distribution functions, from
	''' the input itself.
	''' </summary>
	Public Shared Function RemoveCorrelationFunction(p_Input As ModelInput) As Boolean
		Return RemoveCorrelationFunction(p_Input.Context, p_Input.Cell, p_Input.InputIndexInFormula)
	End Function

	Public Shared Function RemoveCorrelationFunction(p_Context As RiskContext, p_Cell As Excel.Range, p_InputIndexInFormula As Integer) As Boolean

		XLRange.CheckFormulaIsProtected(p_Context, p_Cell)

		' The US-syntax formula is used because the parser is told the text is not local, so token
		' positions match this string.
		Dim formula As String = XLRange.GetFormulaX(p_Context, p_Cell, False)
		Dim pf As New ParsedExcelFormula(p_Context.NativeContext, False, formula)

		' The index counts distribution functions in formula order, and any index past the last
		' one throws.
		If p_InputIndexInFormula > pf.RiskDistributionFunctions.Length - 1 Then
			Throw New InvalidOperationException("Could not find input function in cell " & p_InputIndexInFormula & ".")
		End If

		Dim pfuncs = pf.RiskDistributionFunctions(p_InputIndexInFormula).PropertyFunctions
		' Property functions are removed from last to first so earlier positions stay valid after
		' each Remove.
		For i As Integer = pfuncs.Length - 1 To 0 Step -1
			Dim pf_i As ParsedExcelFormula.RiskPropertyFunction = pfuncs(i)
			' Both Corrmat and Copula property functions are removed.
			If pf_i.Type = ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Corrmat _
													Or pf_i.Type = ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType.Copula Then
				Dim seg_i As ParsedExcelFormula.Token.Pos = pf_i.Token.Position
				Dim length_i As Integer = seg_i.Length
				Dim start_i As Integer = seg_i.Start
				' The span grows left over spaces and commas to take the separator in front, so
				' "RiskNormal(0,1,RiskCorrmat(M,1))" becomes "RiskNormal(0,1)".
				While formula.Substring(start_i - 1, 1) = " " _
															Or formula.Substring(start_i - 1, 1) = ","
					start_i -= 1
					length_i += 1
				End While
				While formula.Substring(start_i + length_i, 1) = " " ' remove any trailing whitespace
					length_i += 1
				End While
				formula = formula.Remove(start_i, length_i)
			End If
		Next

		' The formula is written and True returned even when no property function matched.
		XLRange.SetFormulaX(p_Context, p_Cell, formula)
		Return True

	End Function

	''' <summary>
	''' Applies one truncation type, with optional bounds, to every input of a cell, then writes the
	''' formula once.
	''' </summary>
	Public Shared Sub EditDistributionTruncation(p_Context As RiskContext, p_Cell As Excel.Range, p_TruncationType As DistributionTruncation,
																							 Optional p_Min As XLUtil.FlexibleValue = Nothing, Optional p_Max As XLUtil.FlexibleValue = Nothing)
		XLRange.CheckSingleCellFormulaIsEditable(p_Context, p_Cell, True)
		Dim formula As New ModelFormula(p_Context, p_Cell)
		' A cell without inputs is left unwritten.
		If formula.Inputs.Count = 0 Then Exit Sub
		Dim formulaText As String = XLRange.GetFormulaXLocal(p_Context, p_Cell, False)
		For Each inpt As ModelInput In formula.Inputs
			Dim rfDef As RiskDistributionDefinition = inpt.ConstructEditableDefinition()
			' ReparameterizeTruncation returns the definition to use from here on, so its result
			' replaces rfDef.
			rfDef = rfDef.ReparameterizeTruncation(p_TruncationType)
			' Bounds are set only for a truncating type; with None the given min and max are
			' ignored.
			If Not p_TruncationType = DistributionTruncation.None Then
				rfDef.TruncationMinParameter.Value = p_Min
				rfDef.TruncationMaxParameter.Value = p_Max
			End If
			' String replacement changes every occurrence of the input's text, so identical inputs
			' in one cell get the same edit.
			formulaText = formulaText.Replace(inpt.LocalFunction, rfDef.ExcelFunction)
		Next

		XLRange.SetFormulaXLocal(p_Context, p_Cell, formulaText)

	End Sub

	''' <summary>
	''' Inserts the definition's output function text, or swaps it for an existing output, depending
	''' on three cases.
	''' </summary>
	Public Shared Sub AddRiskOutputToCell(p_Context As RiskContext, p_Definition As RiskOutputDefinition)

		Dim c As Excel.Range = p_Definition.Cell
		XLRange.CheckSingleCellFormulaIsEditable(p_Context, c, True)

		Dim initialText As String = XLRange.GetFormulaXLocal(p_Context, c, False)
		Dim seg As TextSegment = LocateRiskOutputInFormula(p_Context, initialText)
		Dim newOutputText As String = p_Definition.ExcelFunction

		Dim fin As String = ""
		If String.IsNullOrWhiteSpace(initialText) Then
			' An empty cell gets the output alone as its formula.
			fin = "=" & newOutputText
		ElseIf seg.IsEmpty Then
			' With no output yet, the new one goes first and is joined with "+" unless the old
			' text starts with a sign. With O as the output text, "=A1*2" becomes "=O+A1*2",
			' "=-A1" becomes "=O-A1", and a constant 5 becomes "=O+5".
			Dim orig As String = StringUtil.RemoveLeadingString(initialText, "=")
			Dim addPlus As Boolean = Not (orig.StartsWith("+") Or orig.StartsWith("-"))
			fin = "=" & newOutputText & If(addPlus, "+", "") & orig
		Else
			' An existing output is swapped in place, keeping all text around it.
			fin = initialText.Substring(0, seg.Start) & newOutputText & initialText.Substring(seg.Finish)
		End If

		XLRange.SetFormulaXLocal(p_Context, c, fin)

	End Sub

	Public Shared Sub TurnCellIntoRiskOutput(p_Context As RiskContext, p_Cell As Excel.Range)
		' Does nothing when the cell already has an output, so repeated calls do not stack
		' outputs.
		If CellContainsRiskOutput(p_Context, p_Cell) Then Exit Sub
		Dim def As RiskOutputDefinition = New RiskOutputDefinition(p_Context, p_Cell, False)
		AddRiskOutputToCell(p_Context, def)
	End Sub

	Public Shared Function CellContainsRiskOutput(p_Context As RiskContext, p_Cell As Excel.Range) As Boolean
		If Not CBool(p_Cell.HasFormula) Then Return False
		' Reads US syntax to match the parser flag False below.
		Dim formula As String = XLRange.GetFormulaX(p_Context, p_Cell, True)
		If String.IsNullOrWhiteSpace(formula) Then Return False
		Using p As New ParsedExcelFormula(p_Context.NativeContext, False, formula)
			Return p.HasRiskOutputFunction
		End Using
	End Function

	''' <summary>
	''' Returns an empty segment for blank text or when no output token is found. Otherwise it
	''' returns the first output's start and length in the local formula.
	''' </summary>
	Private Shared Function LocateRiskOutputInFormula(p_Context As RiskContext, p_Formula As String) As TextSegment
		If String.IsNullOrWhiteSpace(p_Formula) Then Return New TextSegment
		Using p As New ParsedExcelFormula(p_Context.NativeContext, True, p_Formula)
			Dim toks = p.FilterTokens(ParsedExcelFormula.Token.TokenTypes.RiskOutputFunction)
			If toks.Length <= 0 Then Return New TextSegment
			Return New TextSegment(toks(0).Position.Start, toks(0).Length)
		End Using
	End Function

	Public Shared Function ResolveRiskFunctionIntoPDFFunction(p_Context As RiskContext, p_Formula As String, p_FormulaIsLocal As Boolean,
																														p_Cell As Excel.Range, p_RemoveNonPDFAffectingPropertyFunctions As Boolean) As String

		' Strips surrounding space and any leading "=", resolves the rest, and restores the "="
		' only if it was there.
		If p_Formula Is Nothing Then Throw New ArgumentNullException(NameOf(p_Formula))

		p_Formula = p_Formula.Trim
		Dim hasLeadingEquals As Boolean = p_Formula.StartsWith("=")
		p_Formula = StringUtil.RemoveLeadingString(p_Formula, "=")

		Dim newFormula As String
		' RiskSplice is resolved argument by argument; every other formula goes to
		' ResolveFormulaNet whole.
		If p_Formula.StartsWith("RiskSplice", StringComparison.InvariantCultureIgnoreCase) Then
			newFormula = ResolveSpliceFunction(p_Context, p_Formula, p_FormulaIsLocal, p_Cell, p_RemoveNonPDFAffectingPropertyFunctions)
		Else
			newFormula = Dtools.ResolveFormulaNet(p_Cell, p_Formula, p_FormulaIsLocal, True, True,
																										 p_RemoveNonPDFAffectingPropertyFunctions, False)
		End If
		If hasLeadingEquals Then newFormula = StringUtil.AddLeadingString(newFormula, "=")

		Return newFormula
	End Function

	Private Shared Function ResolveSpliceFunction(p_Context As RiskContext, p_Formula As String, p_FormulaIsLocal As Boolean,
																								p_Cell As Excel.Range, p_RemoveNonPDFAffectingPropertyFunctions As Boolean) As String
		' Local text is translated to US syntax first, so the result comes back in US syntax
		' either way.
		If p_FormulaIsLocal Then p_Formula = p_Context.ExcelLocalization.TranslateFormula(p_Formula, TranslateFormulaMode.LocalToUS)
		Using pf As New ParsedExcelFormula(p_Context.NativeContext, False, p_Formula)
			' Only the first distribution function is handled, and its first two arguments are
			' taken as the spliced parts.
			Dim dist = pf.RiskDistributionFunctions(0)

			Dim workingString As String = p_Formula

			' Argument 1 is replaced before argument 0. Because it lies later in the text, the
			' positions of argument 0 still fit afterward.
			workingString = New TextSegment(dist.Arguments(1).Token.Position.Start, dist.Arguments(1).Token.Position.Length).ReplaceText(workingString, "1234567891")
			workingString = New TextSegment(dist.Arguments(0).Token.Position.Start, dist.Arguments(0).Token.Position.Length).ReplaceText(workingString, "1234567890")

			' Splice fields 0 and 1 are replaced with placeholders above.
			' This way, any other inputs in the model do not interfere with the resolution of the DP functions. 

			Dim rla1 As String = ResolveSpliceInnerDistribution(p_Context, dist.Arguments(1).Text, p_Cell)
			Dim rla0 As String = ResolveSpliceInnerDistribution(p_Context, dist.Arguments(0).Text, p_Cell)

			' put the strings back in the resulting string
			workingString = workingString.Replace("1234567891", rla1)
			' Replace changes every occurrence, so each placeholder text must appear only where it
			' was inserted.
			workingString = workingString.Replace("1234567890", rla0)

			Return workingString
		End Using
	End Function

	''' <summary>
	''' Resolves one spliced argument, which may be written inline or be a reference to a cell
	''' holding the distribution.
	''' </summary>
	Private Shared Function ResolveSpliceInnerDistribution(p_Context As RiskContext, p_ArgText As String, p_Cell As Excel.Range) As String
		' The text is read as a US-syntax range on the cell's own sheet; Nothing means it is not a
		' range.
		Dim r As Excel.Range = XLRange.FromUSEnglishString(p_ArgText, XLRange.ParentWorksheet(p_Cell))

		If r IsNot Nothing Then ' it's a range
			' For a range, the range's US formula without its "=" is resolved instead of the
			' reference text.
			p_ArgText = StringUtil.RemoveLeadingString(XLRange.GetFormulaX(p_Context, r, False), "=")
		End If

		p_ArgText = Dtools.ResolveFormulaNet(p_Cell, p_ArgText, False, True, True, True, False)
		Return Dtools.RemoveLeadingAmpersandsFromTokens(p_ArgText, False,
																										ParsedExcelFormula.Token.TokenTypes.RiskDistributionFunction Or
																										ParsedExcelFormula.Token.TokenTypes.RiskMakeInputFunction Or
																										ParsedExcelFormula.Token.TokenTypes.Constant)
	End Function

	''' <summary>
	''' True only for a cell holding a formula that contains a distribution function.
	''' </summary>
	Public Shared Function CellContainsRiskDistribution(p_Context As RiskContext, p_Cell As Excel.Range) As Boolean
		If Not CBool(p_Cell.HasFormula) Then Return False
		Dim formula As String = XLRange.GetFormulaX(p_Context, p_Cell, True)
		If String.IsNullOrWhiteSpace(formula) Then Return False
		Using p As New ParsedExcelFormula(p_Context.NativeContext, False, formula)
			Return p.HasDistributionFunction
		End Using
	End Function

	Public Shared Function CellContainsRiskFitDistribution(p_Context As RiskContext, p_Cell As Excel.Range) As Boolean
		If Not CBool(p_Cell.HasFormula) Then Return False
		Dim formula As String = XLRange.GetFormulaX(p_Context, p_Cell, True)
		If String.IsNullOrWhiteSpace(formula) Then Return False
		Using p As New ParsedExcelFormula(p_Context.NativeContext, False, formula)
			' Holds the DistributionsNonEditableInUI category of function names.
			Dim editableInUI = RiskFunctions.List(p_Context, RiskFunctions.Category.DistributionsNonEditableInUI)
			' False as soon as any distribution's name, minus its "Risk" prefix, is absent from
			' that list. A True result therefore needs every distribution listed and at least one
			' fit distribution, and a formula without distributions gives False.
			If p.RiskDistributionFunctions.Any(Function(x) Not editableInUI.Contains(x.Name.RemoveLeadingString("Risk"), System.StringComparer.CurrentCultureIgnoreCase)) Then Return False
			Return p.RiskDistributionFunctions.Any(Function(x) x.InputIsRiskFitDistribution())
		End Using
	End Function

	''' <summary>
	''' Adds a property function as the last argument: the trailing ")" is removed, then the
	''' separator, the property function and ")" are appended. For example, "RiskNormal(10,2)" with
	''' "," gives "RiskNormal(10,2,RiskLock())".
	''' </summary>
	Public Shared Function AppendPropertyFunction(p_Context As RiskContext, p_LocalFunction As String, p_PropertyFunction As String) As String
		' The local list separator is used because the function text is local.
		Dim listSep As String = p_Context.ExcelLocalization.ListSeparator
		Return String.Concat(
				p_LocalFunction.RemoveTrailingString(")"),
				listSep,
				p_PropertyFunction,
				")")
	End Function

	Public Shared Function RemovePropertyFunction(p_Context As RiskContext, p_LocalFunction As String,
																								p_PropertyType As ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType) As String
		Dim newFunction As String = p_LocalFunction

		Using pf As New ParsedExcelFormula(p_Context.NativeContext, True, p_LocalFunction)
			If pf.HasRiskFunction Then
				' Only the first Risk function in the text, and its first property function of the
				' given type, are considered.
				Dim propFunc As ParsedExcelFormula.RiskPropertyFunction = pf.RiskFunctions(0).PropertyFunctions.Where(Function(x) x.Type = p_PropertyType).FirstOrDefault
				If propFunc IsNot Nothing Then
					Dim fnSep As String = p_Context.ExcelLocalization.ListSeparator
					Dim pos As ParsedExcelFormula.Token.Pos = propFunc.Token.Position
					' Searches backward from the property function's start for the separator's
					' first character. The removed text therefore runs from that separator to the
					' property function's end, e.g. ",RiskLock()" out of
					' "RiskNormal(10,2,RiskLock())".
					Dim index As Integer = Array.LastIndexOf(p_LocalFunction.ToCharArray(), CChar(fnSep), pos.Start)
					Dim textToRemove As String = p_LocalFunction.Substring(index, pos.[End] - index)
					' Replace removes every occurrence of that text, not only the one found.
					newFunction = newFunction.Replace(textToRemove, "")
				End If
			End If
		End Using

		' The input comes back unchanged when there is no Risk function or no matching property
		' function.
		Return newFunction
	End Function

	''' <summary>
	''' Reads one argument of the first property function of a type, converted relative to the given
	''' cell.
	''' </summary>
	Public Shared Function ReadPropertyFunctionArgument(p_Context As RiskContext, p_Cell As Excel.Range, p_LocalFunction As String,
																											p_PropertyType As ParsedExcelFormula.RiskPropertyFunction.PropertyFunctionType,
																											p_ArgIndex As Integer) As XLUtil.FlexibleValue

		Dim newVal As XLUtil.FlexibleValue = Nothing

		Using pf As New ParsedExcelFormula(p_Context.NativeContext, True, p_LocalFunction)
			If pf.HasRiskFunction Then
				Dim propFunc As ParsedExcelFormula.RiskPropertyFunction = pf.RiskFunctions(0).PropertyFunctions.Where(Function(x) x.Type = p_PropertyType).FirstOrDefault
				' Nothing is returned for a missing property function or an argument index past
				' its last argument.
				If propFunc IsNot Nothing AndAlso p_ArgIndex < propFunc.Arguments.Length Then
					Dim arg = propFunc.Arguments(p_ArgIndex)
					newVal = XLUtil.FlexibleValue.ConvertFromRiskFunctionArgument(p_Context, arg, p_Cell, False)
				End If
			End If
		End Using

		Return newVal
	End Function

#Region "Resource Strings"

	Protected Shared Function GetResourceString(p_Context As RiskContext, p_PartialResourceKey As String,
																							Optional p_SubstitutionArg0 As String = Nothing,
																							Optional p_SubstitutionArg1 As String = Nothing,
																							Optional p_SubstitutionArg2 As String = Nothing,
																							Optional p_SubstitutionArg3 As String = Nothing) As String
		' Keys are prefixed, so "TimeSeriesCategory" looks up
		' "FunctionUtilities_TimeSeriesCategory". Substitution arguments that are not supplied
		' stay Nothing.
		Dim key As String = "FunctionUtilities_" & p_PartialResourceKey
		' DirectCast throws InvalidCastException when the context is not a ProductContext.
		Return DirectCast(p_Context, ProductContext).ResourceString(LocalizedStringCategory.ReportsGlobalObjects, key, p_SubstitutionArg0, p_SubstitutionArg1, p_SubstitutionArg2, p_SubstitutionArg3)
	End Function

#End Region

End Class
