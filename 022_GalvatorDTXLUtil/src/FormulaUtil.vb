' Builds, converts and checks Excel formula text for the add-in. It builds function calls with
' either the US comma or the workbook's local list separator, splits long strings into CONCATENATE
' pieces, and adds or removes worksheet qualification through RunningExcelSimLibContext. It also
' turns range arrays into delimited strings and back. FormulaEvaluatesToError chains the other
' helpers: it calls FormulaIsValid, then tries a qualified parse, then writes the formula into a
' utility worksheet cell and restores the application's interface state afterwards.
' FunctionParsingException turns a parsing status into display text through the context's enum
' string lookup.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.Simulation.Excel

Public Class FormulaUtil

	''' <summary>
	''' A multi-cell range is rejected first, so the String cast is only applied to a single cell's
	''' Formula. The test looks for "=" anywhere in the text, not only at the start.
	''' </summary>
	Public Shared Function CellContainsFormula(p_Cell As Excel.Range) As Boolean

		If p_Cell.Cells.Count > 1 Then Return False
		Return CType(p_Cell.Formula, String).Contains("=")

	End Function

	''' <summary>
	''' Always joins with a comma, the US list separator, whatever the workbook's locale.
	''' </summary>
	Public Shared Function ConstructUSFunction(p_FunctionName As String, p_Args As List(Of String), p_StripOffTrailingBlanks As Boolean) As String

		Return ConstructFunction(p_FunctionName, p_Args, ",", p_StripOffTrailingBlanks)

	End Function
	''' <summary>
	''' Uses the list separator reported by the context's Excel localization, for example ";" in
	''' locales that use a comma as the decimal mark.
	''' </summary>
	Public Shared Function ConstructLocalFunction(p_Context As AddinContext, p_FunctionName As String, p_Args As List(Of String), p_StripOffTrailingBlanks As Boolean) As String

		Return ConstructFunction(p_FunctionName, p_Args, p_Context.ExcelLocalization.ListSeparator, p_StripOffTrailingBlanks)

	End Function
	''' <summary>
	''' With trailing-blank stripping, args {"A1", "", " "} give l_ArgCount 0 and "SUM(A1)", and
	''' without it "SUM(A1,, )". Blank arguments before the last non-blank one are always kept. If
	''' every argument is blank, the result is "SUM()".
	''' </summary>
	Public Shared Function ConstructFunction(p_FunctionName As String, p_Args As List(Of String), p_ListSeparator As String, p_StripOffTrailingBlanks As Boolean) As String

		Dim l_Index As Integer

		Dim l_ArgCount As Integer
		If p_StripOffTrailingBlanks Then
			' -1 makes the join loop below run zero times when no argument has content.
			l_ArgCount = -1
			For l_Index = p_Args.Count - 1 To 0 Step -1

				If Not String.IsNullOrWhiteSpace(p_Args(l_Index)) Then
					l_ArgCount = l_Index
					Exit For
				End If
			Next l_Index
		Else
			l_ArgCount = p_Args.Count - 1
		End If

		Dim l_FunctionArguments = ""
		Dim l_Delimiter As String = p_ListSeparator
		' Each argument is followed by the delimiter, and the final one is removed afterwards, so
		' one argument gives "A1" with no separator.
		For l_Index = 0 To l_ArgCount
			l_FunctionArguments = l_FunctionArguments & p_Args(l_Index) & l_Delimiter
		Next l_Index
		l_FunctionArguments = StringUtil.RemoveTrailingString(l_FunctionArguments, l_Delimiter)

		ConstructFunction = p_FunctionName & "(" & l_FunctionArguments & ")"

	End Function

	''' <summary>
	''' Appends p_TextToAdd as a new last argument, so "SUM(A1)" plus "B2" becomes "SUM(A1,B2)".
	''' Both inputs are trimmed first so the closing-parenthesis check is not defeated by trailing
	''' spaces.
	''' </summary>
	Public Shared Function AddParameterToFunction(p_Context As AddinContext, p_LocalFormat As Boolean, p_SourceFunction As String, p_TextToAdd As String) As String

		'Adds extra text to the end of a function.
		p_SourceFunction = p_SourceFunction.Trim
		p_TextToAdd = p_TextToAdd.Trim

		' The insertion point is found only by removing the final ")", so any other ending cannot
		' be handled.
		If Not p_SourceFunction.EndsWith(")") Then Throw New InvalidOperationException("SourceFunction doesn't end with a closing parenthesis.")

		Dim l_Delimiter As String
		If p_LocalFormat Then
			l_Delimiter = p_Context.ExcelLocalization.ListSeparator
		Else
			l_Delimiter = ","
		End If

		Return StringUtil.RemoveTrailingString(p_SourceFunction, ")") & l_Delimiter & p_TextToAdd & ")"

	End Function
	''' <summary>
	''' A string of 250 characters or fewer becomes one quoted literal. Longer strings are cut into
	''' 250-character pieces and joined by CONCATENATE with US separators. An empty string takes the
	''' first branch.
	''' </summary>
	Public Shared Function ConvertStringIntoExcelFormula(s As String, Optional p_IncludeLeadingEqualSign As Boolean = True) As String

		' Converts a string into an Excel formula, assuming the string contains US-format Excel formula characters and using the US list separator.
		Dim l_char_count As Integer

		l_char_count = s.Length

		If l_char_count <= 250 Then
			' We can put up to 250 characters in a string constant directly.
			ConvertStringIntoExcelFormula = If(p_IncludeLeadingEqualSign, "=", "") & StringUtil.SurroundInQuotes(s)
		Else
			' We must make a string concatenation instead.
			Dim l_substrings As New List(Of String)

			Dim l_num_substrings As Integer
			Dim i As Integer, l_this_substring_length As Integer

			' Ceiling division. For 600 characters this gives 1 + 599 \ 250 = 3 pieces, and for
			' exactly 500 it gives 1 + 499 \ 250 = 2.
			l_num_substrings = 1 + (l_char_count - 1) \ 250
			For i = 0 To l_num_substrings - 1
				' Only the last piece takes the remainder. For 600 characters the lengths are 250,
				' 250 and 600 - 2*250 = 100.
				l_this_substring_length = If(i = l_num_substrings - 1, l_char_count - i * 250, 250)
				l_substrings.Add(StringUtil.SurroundInQuotes(s.Substring(i * 250, l_this_substring_length)))
			Next i

			ConvertStringIntoExcelFormula = If(p_IncludeLeadingEqualSign, "=", "") & FormulaUtil.ConstructUSFunction("CONCATENATE", l_substrings, False)
		End If

	End Function
	''' <summary>
	''' Same chunking as ConvertStringIntoExcelFormula. The difference is that the joining function
	''' name and the separator both come from the localization.
	''' </summary>
	Public Shared Function ConvertStringIntoLocalExcelFormula(p_Context As AddinContext, s As String, Optional p_IncludeLeadingEqualSign As Boolean = True) As String

		' Gets the local name of CONCATENATE from its translated template. It removes the leading
		' "=" and keeps the text before the first "(".
		Dim l_CONCATENATE = Split(StringUtil.RemoveLeadingString(p_Context.ExcelLocalization.GetTranslatedFormulaTemplate("Concatenate", New String() {}), "="), "(")(0)

		' Converts a string into an Excel formula, assuming the string contains Local-format Excel formula characters and using the Local list separator.
		Dim l_char_count As Integer

		l_char_count = s.Length

		If l_char_count <= 250 Then
			' We can put up to 250 characters in a string constant directly.
			ConvertStringIntoLocalExcelFormula = If(p_IncludeLeadingEqualSign, "=", "") & StringUtil.SurroundInQuotes(s)
		Else
			' We must make a string concatenation instead.
			Dim l_substrings As New List(Of String)

			Dim l_num_substrings As Integer
			Dim i As Integer, l_this_substring_length As Integer

			l_num_substrings = 1 + (l_char_count - 1) \ 250
			For i = 0 To l_num_substrings - 1
				l_this_substring_length = If(i = l_num_substrings - 1, l_char_count - i * 250, 250)
				l_substrings.Add(StringUtil.SurroundInQuotes(s.Substring(i * 250, l_this_substring_length)))
			Next i

			ConvertStringIntoLocalExcelFormula = If(p_IncludeLeadingEqualSign, "=", "") & FormulaUtil.ConstructLocalFunction(p_Context, l_CONCATENATE, l_substrings, False)
		End If

	End Function

	''' <summary>
	''' Returns the sheet name as it must appear before "!" in a reference. Embedded apostrophes are
	''' doubled, and the name is wrapped in apostrophes only when Excel itself quotes it in the
	''' external address of A1.
	''' </summary>
	Public Shared Function DecoratedWorksheetName(theSheet As Excel.Worksheet) As String

		Dim l_Address As String, l_VerificationAddress As String
		Dim l_InsertApostrophe As Boolean

		DecoratedWorksheetName = ""

		If theSheet Is Nothing Then Throw New ArgumentNullException("theSheet")

		l_Address = theSheet.Name
		' Doubling apostrophes matches how Excel escapes them inside a quoted sheet name.
		l_Address = Replace(l_Address, "'", "''")

		l_VerificationAddress = XLRange.Cell(theSheet, 1, 1).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, External:=True)

		' The variable now holds the position of "!$A$1" as text. The comparison with 0 and the
		' arithmetic below rely on VB's implicit conversion.
		l_VerificationAddress = InStr(l_VerificationAddress, "!$A$1")
		If l_VerificationAddress = 0 Then Throw New PalException("Failed to determine 'decorated' worksheet name.")

		' Mid is 1-based, so position - 1 is the character just before "!". An apostrophe there
		' means Excel quoted the sheet name.
		l_InsertApostrophe = Mid(XLRange.Cell(theSheet, 1, 1).Address(ReferenceStyle:=Excel.XlReferenceStyle.xlA1, External:=True), l_VerificationAddress - 1, 1) = "'"
		If l_InsertApostrophe Then l_Address = "'" & l_Address & "'"
		DecoratedWorksheetName = l_Address

	End Function

	''' <summary>
	''' Expects an unqualified multi-area address such as "$A$1,$B$2:$C$3" and prefixes every area
	''' with the sheet. For a sheet named My Sheet, this gives "'My Sheet'!$A$1,'My
	''' Sheet'!$B$2:$C$3".
	''' </summary>
	Public Shared Function QualifyDisjointRangeAddress(p_Address As String, p_QualificationWorksheet As Excel.Worksheet) As String

		Dim x As Integer
		Dim l_WorksheetAddress As String
		Dim RightPart As String, LeftPart As String

		QualifyDisjointRangeAddress = ""
		l_WorksheetAddress = ""
		RightPart = ""
		LeftPart = ""

		' Preconditions: at least 3 characters, a leading "$" and at least one comma. A
		' single-area address is rejected here.
		If Len(p_Address) < 3 Then Throw New PalException("Address passed to QualifyDisjointRangeAddress is too short.")
		If Not p_Address.StartsWith("$") Then Throw New PalException("Address passed to QualifyDisjointRangeAddress does not begin with $ sign.")

		x = InStr(1, p_Address, ",", vbTextCompare)
		If x <= 0 Then Throw New PalException("Address passed to QualifyDisjointRangeAddress is in incorrect format.")

		l_WorksheetAddress = DecoratedWorksheetName(p_QualificationWorksheet) & "!"

		' Scanning right to left keeps positions valid. Each insertion lengthens the text only to
		' the right of the comma already handled, so commas still to be visited do not move.
		' Position 1 is skipped because it holds the leading "$".
		For x = Len(p_Address) - 1 To 2 Step -1
			If String.Compare(",", Mid(p_Address, x, 1), True) = 0 Then
				' Every comma must be followed directly by "$". Anything else, such as a space,
				' raises an exception.
				If String.Compare("$", Mid(p_Address, x + 1, 1)) = 0 Then
					LeftPart = Left(p_Address, x)
					RightPart = Right(p_Address, Len(p_Address) - x)
					p_Address = LeftPart & l_WorksheetAddress & RightPart
				Else
					Throw New PalException("Error processing address in QualifyDisjointRangeAddress.")
				End If
			End If
		Next x

		' The first area has no comma before it, so it is qualified separately after the loop.
		p_Address = l_WorksheetAddress & p_Address

		QualifyDisjointRangeAddress = p_Address

	End Function

	''' <summary>
	''' Fully qualifies the formula relative to p_Cell. It then removes every "[workbook]" and
	''' "'sheet'!" text that names the context cell's own workbook and sheet, so only references to
	''' other sheets or workbooks stay qualified.
	''' </summary>
	Public Shared Function GetExternallyQualifiedFormula(p_ContextCell As Excel.Range, p_Cell As Excel.Range, p_Formula As String, p_IsLocalFormula As Boolean) As String

		Dim l_FullyQualifiedFormula As String
		Dim l_Ws As Excel.Worksheet
		Dim l_WbName As String, l_WsName As String

		l_FullyQualifiedFormula = RunningExcelSimLibContext.FullyQualifyFormula(p_Cell, p_Formula, p_IsLocalFormula)

		l_Ws = XLRange.ParentWorksheet(p_ContextCell)
		l_WbName = XLRange.ParentWorkbook(p_ContextCell).Name
		l_WsName = l_Ws.Name

		l_WbName = "[" & l_WbName & "]"
		l_WsName = "'" & l_WsName & "'!"

		Return l_FullyQualifiedFormula.Replace(l_WbName, String.Empty).Replace(l_WsName, String.Empty)

	End Function

	''' <summary>
	''' Parse the range string for the UI string
	''' </summary>
	'''<param name="p_Context">Add-in context</param>
	''' <param name="p_RangeArray">The range array</param>
	''' <param name="p_Local">local or US formatted supports</param>  
	''' <param name="p_AbsoluteRange">absolute or relative range</param>  
	''' <remarks>"=$Sheet1$A$1,Sheet3$B$4" (for range1 belongs to Sheet1 and range2 belongs to Sheet3)</remarks>
	Public Shared Function ParseRangeOfArrayToString(p_Context As AddinContext, p_RangeArray As Excel.Range(), Optional p_Local As Boolean = False, Optional p_AbsoluteRange As Boolean = False) As String

		' The result always starts with "=". A null or empty array returns just "=".
		Dim l_RangeArrayString As String = "="
		Dim l_Delimiter As String = ","

		'If nothing, return empty
		If p_RangeArray Is Nothing Then
			Return l_RangeArrayString
		End If

		If p_RangeArray.Length = 0 Then
			Return l_RangeArrayString
		End If

		' The comma is used unless local format is requested, in which case the localization's
		' separator is used.
		If p_Local Then
			l_Delimiter = p_Context.ExcelLocalization.ListSeparator
		End If

		'parse the inner range 
		For Each l_Range As Excel.Range In p_RangeArray
			' Null entries are skipped without adding a delimiter, so they leave no empty slot in
			' the text.
			If Not l_Range Is Nothing Then
				'Parse the range format as =[WorkBook.xlsx]SheetName!$xLCol$xLRow:$xLCol$xLRow
				Dim l_FormmattedRangeString As String = XLRange.GetWorkbookDequalifiedAddress(l_Range, p_Context.ExcelApplication.ActiveWorkbook, p_Local, p_AbsoluteRange, False)
				l_RangeArrayString &= l_FormmattedRangeString & l_Delimiter
			End If
		Next

		'Remove delimitor
		l_RangeArrayString = StringUtil.RemoveTrailingString(l_RangeArrayString, l_Delimiter)

		Return l_RangeArrayString

	End Function

	''' <summary>
	''' Parse the UI string for the range format
	''' </summary>
	'''<param name="p_Context">Add-in context</param>
	''' <param name="P_StringRange">Supporting US and Local formmat string</param>  
	''' <remarks>Please refer to the ParseRangeOfArrayToString for the string format example</remarks>
	Public Shared Function ParseStringToRangeOfArray(p_Context As AddinContext, p_StringRange As String) As Excel.Range()

		' Returns Nothing rather than an empty array when the context or text is missing or blank,
		' or when no piece parses to a range.
		Dim l_RangeArray As Excel.Range() = Nothing

		If p_Context Is Nothing Then
			Return l_RangeArray
		End If

		If p_StringRange Is Nothing Then
			Return l_RangeArray
		End If

		If Trim(p_StringRange) = String.Empty Then Return l_RangeArray

		'Parse the coma separator 
		Dim l_Delimiter As String = p_Context.ExcelLocalization.ListSeparator
		' The class matches a comma, a vertical bar or the local separator. The lookahead splits
		' only where an even number of apostrophes follows. In "'a,b'!$A$1;S2!$B$1" the comma has
		' one apostrophe after it and is kept, while ";" has none after it and splits.
		Dim l_RangeStrings() As String = Regex.Split(p_StringRange, "[,|" & l_Delimiter & "](?=(?:[^']*'[^']*')*[^']*$)")

		For Each l_RangeString As String In l_RangeStrings
			'Try to parse the The range format correctly
			Dim l_Range As Excel.Range = XLRange.FromFullyQualifiedString(l_RangeString, p_Context.ExcelApplication)

			' Pieces that do not resolve to a range are dropped without an error.
			If Not l_Range Is Nothing Then
				'Increase one element
				If l_RangeArray Is Nothing Then
					ReDim l_RangeArray(0)
				Else
					' The array grows one slot per parsed range, and ReDim Preserve copies the
					' existing elements each time.
					ReDim Preserve l_RangeArray(UBound(l_RangeArray) + 1)
				End If

				l_RangeArray(UBound(l_RangeArray)) = l_Range
			End If
		Next

		Return l_RangeArray

	End Function

	''' <summary>
	''' Parse the comma separated range string to list of string range
	''' </summary>
	''' <param name="p_Context">Add-in context</param>
	''' <param name="p_StringRange">Supporting US and Local formmat string</param> 
	''' <returns>list of string range</returns>
	''' <remarks>Only split the range</remarks>
	Public Shared Function ParseCommaSeparatedStringToListOfString(p_Context As AddinContext, p_StringRange As String) As List(Of String)

		' Unlike ParseStringToRangeOfArray, this returns an empty list, not Nothing, for missing
		' or blank input.
		Dim l_StringRangeList As New List(Of String)

		'Parse the fully qualified coma separator 
		If p_Context Is Nothing Then
			Return l_StringRangeList
		End If

		If p_StringRange Is Nothing Then
			Return l_StringRangeList
		End If

		If Trim(p_StringRange) = String.Empty Then Return l_StringRangeList

		'Delimiter for the main case, (',' or ';')
		Dim l_Delimiter As String = p_Context.ExcelLocalization.ListSeparator

		'Delimitors inside the quotes
		Dim l_StringRanges() As String = Regex.Split(p_StringRange, "[,|" & l_Delimiter & "](?=(?:[^']*'[^']*')*[^']*$)")
		' Pieces are added unchanged, without trimming. Adjacent separators produce empty strings
		' in the list.
		l_StringRangeList.AddRange(l_StringRanges)

		Return l_StringRangeList

	End Function

	''' <summary>
	''' Order matters. Local text is translated to US first, because qualification is then called in
	''' US mode. The protected string is swapped out only after translation, so it must be given in
	''' its US form.
	''' </summary>
	Public Shared Function GetFullyQualifiedFormulaInUSEnglishFormat(p_Context As AddinContext, sourceFormula As String, sourceFormulaIsLocal As Boolean, qualificationWorksheet As Excel.Worksheet,
			Optional stringThatShouldNotBeQualified As String = Nothing) As String

		Dim fSource As String = ""
		' Placeholder that stands in for stringThatShouldNotBeQualified while qualification runs,
		' and is swapped back afterwards.
		Dim l_TempTrigger As String = "1135792468"

		If qualificationWorksheet Is Nothing Then Throw New ArgumentNullException("qualificationWorksheet")

		fSource = Trim(sourceFormula)
		' Blank input or a bare "=" returns "", not "=". Any other text without a leading "=" gets
		' one added.
		If fSource = "" Or fSource = "=" Then Return ""
		If Not fSource.StartsWith("=") Then fSource = "=" & fSource

		If sourceFormulaIsLocal Then
			fSource = p_Context.ExcelLocalization.TranslateFormula(fSource, TranslateFormulaMode.LocalToUS)
		End If
		If Not String.IsNullOrEmpty(stringThatShouldNotBeQualified) Then
			' Replacement starts at position 1, covers every occurrence (count -1) and ignores
			' case.
			fSource = Replace(fSource, stringThatShouldNotBeQualified, l_TempTrigger, 1, -1, vbTextCompare)
		End If
		' Qualification is relative to A1 of the given worksheet, so references without a sheet
		' are taken to mean that sheet.
		fSource = RunningExcelSimLibContext.FullyQualifyFormula(XLRange.Cell(qualificationWorksheet, 1, 1), fSource, False)
		If Not String.IsNullOrEmpty(stringThatShouldNotBeQualified) Then
			fSource = Replace(fSource, l_TempTrigger, stringThatShouldNotBeQualified, 1, -1, vbTextCompare)
		End If

		Return fSource

	End Function

	''' <summary>
	''' Reverses GetFullyQualifiedFormulaInUSEnglishFormat. It dequalifies while the text is still
	''' US format, then translates to local if needed. The worksheet is required only when
	''' dequalification runs.
	''' </summary>
	Public Shared Function PrepareStoredFormulaForDisplay(p_Context As AddinContext, storedFormula As String, displayFormulaIsLocal As Boolean, dequalificationWorksheet As Excel.Worksheet, Optional p_KeepAllWorksheetNames As Boolean = False) As String

		Dim fSource As String = ""

		If Not p_KeepAllWorksheetNames Then
			If dequalificationWorksheet Is Nothing Then Throw New ArgumentNullException("dequalificationWorksheet")
		End If

		fSource = Trim(storedFormula)
		If fSource = "" Or fSource = "=" Then Return ""
		If Not fSource.StartsWith("=") Then fSource = "=" & fSource

		If Not p_KeepAllWorksheetNames Then
			' Dequalifies against A1 of the worksheet, so references to that sheet lose their
			' sheet prefix.
			fSource = RunningExcelSimLibContext.FullyDequalifyFormula(XLRange.Cell(dequalificationWorksheet, 1, 1), fSource, False)
		End If
		If displayFormulaIsLocal Then
			fSource = p_Context.ExcelLocalization.TranslateFormula(fSource, TranslateFormulaMode.USToLocal)
		End If

		Return fSource

	End Function

	''' <summary>
	''' Null throws, and an empty string counts as valid. Otherwise the formula is valid exactly
	''' when building a ParsedExcelFormula does not throw. The parsed object itself is discarded.
	''' </summary>
	Public Shared Function FormulaIsValid(p_Context As AddinContext, p_Formula As String, p_FormulaIsLocal As Boolean) As Boolean

		If p_Formula Is Nothing Then Throw New ArgumentNullException("p_Formula")

		If (Len(p_Formula) = 0) Then
			FormulaIsValid = True
		Else
			Try
				Dim l_ParsedFormula As New ParseExcelFormula.ParsedExcelFormula(p_Context.NativeContext, p_FormulaIsLocal, p_Formula)
			Catch ex As Exception
				Return False
			End Try
			FormulaIsValid = True
		End If

	End Function

	''' <summary>
	''' Each step can end the call early. An invalid formula throws, a blank one returns False, and
	''' a formula the qualifier rejects throws. Only after these does it write the formula into cell
	''' A1 of the utility worksheet and test the calculated value.
	''' </summary>
	Public Shared Function FormulaEvaluatesToError(p_Context As AddinContext, p_Formula As String, p_FormulaIsLocal As Boolean, qualificationWorksheet As Excel.Worksheet) As Boolean

		If p_Formula Is Nothing Then Throw New ArgumentNullException("p_Formula")

		If Not FormulaIsValid(p_Context, p_Formula, p_FormulaIsLocal) Then Throw New PalException("Formula is invalid.")

		p_Formula = p_Formula.Trim
		If (Len(p_Formula) = 0) Then Return False
		If Not p_Formula.StartsWith("=") Then p_Formula = "=" & p_Formula

		Try
			' attempt a fully-qualified parse
			GetFullyQualifiedFormulaInUSEnglishFormat(p_Context, p_Formula, p_FormulaIsLocal, qualificationWorksheet, Nothing)
		Catch ex As Exception
			Throw New PalException("Formula is not valid.")
		End Try

		Dim l_IState As InterfaceState = Nothing

		Try
			' set the worksheet name - check that it has been set up in the Initialize method
			Dim l_Ws As Excel.Worksheet
			l_Ws = p_Context.Excel4UtilityMacroWorksheet
			' This check is inside the Try, so a missing utility worksheet reaches the Catch below
			' and the method returns False instead of raising the error.
			If l_Ws Is Nothing Then Throw New Exception("Formula validation has not been configured for this add-in.")

			' The previous interface state is captured here, so the Finally block can restore it
			' whether the evaluation returns normally or fails.
			l_IState = XLApplication.SetInterfaceState(p_Context.ExcelApplication, "", False, True, False, False, False, False)

			' set the text into a cell
			Dim l_Cell As Excel.Range = CType(l_Ws.Cells(1, 1), Excel.Range)
			' The same cell, A1 of the utility worksheet, is overwritten on every call.
			XLRange.SetFormulaX(p_Context, l_Cell, p_Formula)

			' return false if error
			Return XLApplication.IsExcelErrorValue(l_Cell.Value)
		Catch ex As Exception
			' Any failure while writing or reading the cell is reported as "no error value", not
			' as an exception.
			Return False
		Finally
			If l_IState IsNot Nothing Then
				l_IState.Restore(p_Context.ExcelApplication, False)
				l_IState = Nothing
			End If
		End Try

	End Function

	''' <summary>
	''' Null and empty input are returned unchanged. Other text gets a leading "=" only if it has
	''' none.
	''' </summary>
	Public Shared Function AddEqual(f As String) As String

		If String.IsNullOrEmpty(f) Then Return f
		If Not f.StartsWith("=") Then f = "=" & f
		Return f

	End Function

End Class

' Presentation-level exception that flags problems parsing an Excel function.
Public Class FunctionParsingException
	Inherits PalDisplayableException
	''' <summary>
	''' The context is kept only so that Message can look up display text later. The category
	''' defaults to InvalidOrUnsupported.
	''' </summary>
	Public Sub New(p_Context As AddinContext, p_Status As FunctionParsingStatus, Optional p_Category As FunctionParsingErrorCategory = FunctionParsingErrorCategory.InvalidOrUnsupported)
		m_Context = p_Context
		m_Status = p_Status
		m_Category = p_Category
	End Sub
	Private m_Context As AddinContext
	Private m_Status As FunctionParsingStatus
	Private m_Category As FunctionParsingErrorCategory
	Public ReadOnly Property Status As FunctionParsingStatus
		Get
			Return m_Status
		End Get
	End Property
	Public ReadOnly Property Category As FunctionParsingErrorCategory
		Get
			Return m_Category
		End Get
	End Property
	Public Overrides ReadOnly Property Message As String
		Get
			' An OK status gives an empty message. Every other status is turned into text by the
			' context's EnumString.
			Select Case m_Status
				Case FunctionParsingStatus.OK
					Return ""
			End Select

			Return m_Context.EnumString(m_Status, False, Nothing, Nothing, Nothing, Nothing, Nothing)

		End Get
	End Property
End Class
