' Lets a dialog control hold an Excel range reference, an Excel formula or a plain value of the
' configured basic type, and converts between the control's text and a FlexibleValue. Callers set
' the public flags directly or through ConfigureForExcelRangeSupport,
' ConfigureForExcelFormulaSupport or ConfigureArrayField, and parsing, display and validation all
' read those flags later. Writing runs FlexibleValue or Range, then display text, then
' DisplayedText. Reading runs DisplayedText through DisplayTextToFlexibleValue, which tries a
' range first, then a formula, then a value of BasicValueType. ValidatePassedText uses the same
' order and hands range checks to ValidateRange, which also backs the callback given to a range
' selector. Members that reach Excel cast ProductContext to AddinContext, so it has to be set, for
' example by a configure call, before they run.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core

''' <summary>
''' Implements functionality in addition to CoreUI.DisplayTextManager for parsing
''' Excel ranges and Excel formulas and dealing with Excel ranges.
''' </summary>
Public Class ExcelDisplayTextManager
	Inherits DisplayTextManager

#Region "Properties"

	''' <summary>
	''' Assigned only by the UserControl constructor when the control is exactly an ExcelComboEdit,
	''' so only that case forwards TextChanged to HandleTextChange.
	''' </summary>
	Private WithEvents m_ComboRangeSelector As ExcelComboEdit

	' set these to specify how the control using this manager supports Excel ranges.
	Public Property ExcelRangesSupported() As Boolean

	''' <summary>
	''' When True, text without a leading "=" is still tried as a range, and validation fails with
	''' an ExcelRangeMustBeSelected message when the text does not parse as one.
	''' </summary>
	Public Property ExcelRangeRequired As Boolean

	''' <summary>
	''' When equal to ExcelRangeMaxCells, ValidateRange requires exactly this many cells; otherwise
	''' it is a lower bound.
	''' </summary>
	Public Property ExcelRangeMinCells As Integer

	''' <summary>
	''' A negative value switches off the upper bound check in ValidateRange.
	''' </summary>
	Public Property ExcelRangeMaxCells As Integer

	''' <summary>
	''' Disjoint means the range has more than one entry in Areas, as ValidateRange checks.
	''' </summary>
	Public Property ExcelDisjointRangesAllowed As Boolean

	''' <summary>
	''' When True, the typed text is kept as the parsed range's DefiningText and shown again as
	''' typed; when False, display always re-renders the text from the Range object.
	''' </summary>
	Public Property ExcelDistinguishAbsoluteAndRelativeReferences As Boolean

	''' <summary>
	''' Read only in FlexibleValueToDisplayText. InitializeSettings does not set it, so it stays
	''' False until set directly or through ConfigureForExcelRangeSupport.
	''' </summary>
	Public Property PreferRelativeReferences As Boolean

       ''' <summary>
       ''' Chooses which XLRange formatter RangeToDisplayText calls.
       ''' </summary>
       Public Property DisplayNamesOfExcelRanges As Boolean

	' set this to specify whether the control using this manager supports Excel formulas.
	' you must also set the DefiningContextCell if you set this to True
	Public Property ExcelFormulasSupported() As Boolean

	''' <summary>
	''' DisplayTextToFlexibleValue throws a PalException when it parses a formula while this is
	''' Nothing.
	''' </summary>
	Public Property DefiningContextCell As Microsoft.Office.Interop.Excel.Range

	' set this to indicate that array represents dates or not
	Public Property ArrayDateMode As Boolean

	''' <summary>
	''' ValidateRange checks it only while Excel reports an active workbook; with no workbook open,
	''' the check is skipped.
	''' </summary>
	Public Property MustBeInActiveWorkbook As Boolean
	''' <summary>The texts of this manager's grid column, by data source row, as the owning dialog shows them.</summary>
	Public ReadOnly Property TypeDictionary As New Dictionary(Of Integer, String)

	''' <summary>
	''' Does nothing beyond the implicit base parameterless constructor and hooks up no combo
	''' control.
	''' </summary>
	Public Sub New()

	End Sub

	''' <summary>
	''' The type test is an exact match, so a subclass of ExcelComboEdit is not hooked to
	''' TextChanged.
	''' </summary>
	Public Sub New(p_UserControl As System.Windows.Forms.UserControl)
		MyBase.New(p_UserControl)
		If p_UserControl.GetType Is GetType(ExcelComboEdit) Then
			Me.m_ComboRangeSelector = DirectCast(p_UserControl, ExcelComboEdit)
		End If
	End Sub

	''' <summary>
	''' A repository item gives no control to hook, so m_ComboRangeSelector stays Nothing.
	''' </summary>
	Public Sub New(p_RepositoryItem As DevExpress.XtraEditors.Repository.RepositoryItem)
		MyBase.New(p_RepositoryItem)
	End Sub

#End Region

	''' <summary>
	''' PreferRelativeReferences, MustBeInActiveWorkbook and ArrayDateMode are not touched here and
	''' keep whatever values they already have.
	''' </summary>
	Protected Overrides Sub InitializeSettings()
		MyBase.InitializeSettings()

		' these are the basic Excel range settings
		ExcelRangesSupported = True
		ExcelRangeRequired = False
		ExcelRangeMinCells = 1
		ExcelRangeMaxCells = 1
		ExcelDisjointRangesAllowed = False
		ExcelDistinguishAbsoluteAndRelativeReferences = True
           DisplayNamesOfExcelRanges = False

		ExcelFormulasSupported = False
		DefiningContextCell = Nothing
	End Sub

	' call this to configure the manager
	Public Sub ConfigureForExcelRangeSupport(p_AddinContext As Galvator.DT.XLUtil.AddinContext,
											 Optional p_DefaultValidationNameOrControl As Object = Nothing,
											 Optional p_RangeRequired As Boolean = False,
											 Optional p_DisjointRangesAllowed As Boolean = False,
											 Optional p_DistinguishAbsoluteAndRelativeAddresses As Boolean = True,
											 Optional p_PreferRelativeReferences As Boolean = True,
											 Optional p_RangeMinCells As Integer = 1,
											 Optional p_RangeMaxCells As Integer = 1,
											 Optional p_MustBeInActiveWorkbook As Boolean = False,
                                                Optional p_DisplayNamesOfExcelRanges As Boolean = False)
		' Range support is switched on again here because a caller may have cleared it after
		' InitializeSettings ran.
		ExcelRangesSupported = True
		ProductContext = p_AddinContext
		ProcessDefaultValidationNameOrControlParam(p_DefaultValidationNameOrControl)
		ExcelRangeRequired = p_RangeRequired
		ExcelDisjointRangesAllowed = p_DisjointRangesAllowed
		ExcelRangeMinCells = p_RangeMinCells
		ExcelRangeMaxCells = p_RangeMaxCells
		ExcelDistinguishAbsoluteAndRelativeReferences = p_DistinguishAbsoluteAndRelativeAddresses
		PreferRelativeReferences = p_PreferRelativeReferences
		MustBeInActiveWorkbook = p_MustBeInActiveWorkbook
           DisplayNamesOfExcelRanges = p_DisplayNamesOfExcelRanges
       End Sub

	' call this if you also want to configure the control to support Excel formulas.
	Public Sub ConfigureForExcelFormulaSupport(p_AddinContext As Galvator.DT.XLUtil.AddinContext,
											   p_DefiningContextCell As Microsoft.Office.Interop.Excel.Range)
		' Formula text is only recognized when it starts with "=", and parsing it needs the
		' context cell set here.
		ExcelFormulasSupported = True
		ProductContext = p_AddinContext
		DefiningContextCell = p_DefiningContextCell
	End Sub

	' call this to configure an array field into a double array
	' DateMode if you want to show array as date array
	Public Sub ConfigureArrayField(p_AddinContext As AddinContext,
	  									  Optional p_DefaultValidationNameOrControl As Object = Nothing,
									 				Optional p_DateMode As Boolean = False)
		ProductContext = p_AddinContext
		' Unlike the other configure calls, this one resets the basic settings before it applies
		' the validation parameter, the array type and the date mode.
		ResetBasicSettings()
		ProcessDefaultValidationNameOrControlParam(p_DefaultValidationNameOrControl)

		BasicValueType = BasicValueType.Array
		ArrayDateMode = p_DateMode
	End Sub

#Region "Getting returning display text instead of value string"

#Region "Simple ,compositing-focused uses"

	''' <summary>
	''' Any exception from the base accessor makes the getter and setter fall back to the Text of an
	''' ExcelTextEdit or ExcelComboEdit. Both tests are exact type matches, and any other control
	''' type makes them throw.
	''' </summary>
	Public Overrides Property DisplayedText() As String
		Get
			Dim v_DisplayText As String = Nothing
			Dim v_UseAlternateMethod As Boolean
			Try
				v_DisplayText = MyBase.DisplayedText
			Catch ex As Exception
				v_UseAlternateMethod = True
			End Try

			If v_UseAlternateMethod Then
				If m_UserControl.GetType Is GetType(ExcelTextEdit) Then
					Return DirectCast(m_UserControl, ExcelTextEdit).Text
				ElseIf m_UserControl.GetType Is GetType(ExcelComboEdit) Then
					Return DirectCast(m_UserControl, ExcelComboEdit).Text
				Else
					Throw New Exception("Type of control unknown.")
				End If
			Else
				Return v_DisplayText
			End If
		End Get
		Set(ByVal value As String)
			Dim v_UseAlternateMethod As Boolean
			Try
				MyBase.DisplayedText = value
			Catch ex As Exception
				v_UseAlternateMethod = True
			End Try

			If v_UseAlternateMethod Then
				If m_UserControl.GetType Is GetType(ExcelTextEdit) Then
					DirectCast(m_UserControl, ExcelTextEdit).Text = value
				ElseIf m_UserControl.GetType Is GetType(ExcelComboEdit) Then
					DirectCast(m_UserControl, ExcelComboEdit).Text = value
				Else
					Throw New Exception("Type of control unknown.")
				End If
			End If
		End Set
	End Property

	''' <summary>
	''' Both branches prefix "=", so the result starts with "=" and can be parsed again by
	''' DisplayString_TryConversionToRange.
	''' </summary>
	Public Function RangeToDisplayText(p_Value As Microsoft.Office.Interop.Excel.Range) As String
		If Me.DisplayNamesOfExcelRanges Then
			Return "=" & XLRange.ToDialogDisplayString_SupportExcelNames(p_Value)
		Else
			Return "=" & XLRange.ToDialogDisplayString(p_Value)
		End If
	End Function

	''' <summary>
	''' Nothing gives "". For formulas and ranges, DefiningText is preferred and gets "=" added only
	''' when missing, so "SUM(A1:A3)" and "=SUM(A1:A3)" both display as "=SUM(A1:A3)". Values are
	''' formatted by type.
	''' </summary>
	Public Function FlexibleValueToDisplayText(p_Value As Galvator.DT.XLUtil.FlexibleValue) As String
		If p_Value Is Nothing Then
			' no value
			Return ""
		Else
               Select Case p_Value.Source
                   Case FlexibleValueSource.Formula
                       ' formula
                       If p_Value.DefiningText IsNot Nothing AndAlso p_Value.DefiningText.Length > 0 Then
                           ' When DefiningText is empty, the formula's value text is shown
                           ' instead, with the same single "=" rule.
                           Return If(p_Value.DefiningText.StartsWith("="), "", "=") & p_Value.DefiningText
                       Else
                           Return If(p_Value.ValueAsObject.ToString.StartsWith("="), "", "=") & p_Value.ValueAsObject.ToString
                       End If

                   Case FlexibleValueSource.Range
                       ' range
                       If PreferRelativeReferences And p_Value.ExcelRangeFromInputBox Then
                           Return RangeToDisplayText(p_Value.ValueAsRange)
                       End If
                       ' Typed text is kept only when references are distinguished; otherwise the
                       ' Range object decides the text.
                       If p_Value.DefiningText IsNot Nothing AndAlso p_Value.DefiningText.Length > 0 AndAlso Me.ExcelDistinguishAbsoluteAndRelativeReferences Then
                           Return If(p_Value.DefiningText.StartsWith("="), "", "=") & p_Value.DefiningText
                       Else
                           Return RangeToDisplayText(p_Value.ValueAsRange)
                       End If

                   Case FlexibleValueSource.Value
                       Select Case p_Value.Type
                           Case BasicValueType.Boolean
                               Return BooleanToDisplayText(p_Value.ValueAsBoolean)

                           Case BasicValueType.Date
                               Return DateToDisplayText(p_Value.ValueAsDate)

                           Case BasicValueType.Double, BasicValueType.Number
                               ' Passes the percentage flag and its negation as the two formatting
                               ' switches.
                               Return ValueToDisplayString_Double(p_Value.ValueAsDouble, p_Value.NumberFormattedAsPercentage, Not p_Value.NumberFormattedAsPercentage)

                           Case BasicValueType.Text
                               Return p_Value.ValueAsText

                           Case BasicValueType.Array
                               Return ArrayToDisplayText(p_Value.ValueAsArray)

                           Case Else
                               ' Reached for any Type not listed, for example one added to the
                               ' enum later.
                               Throw New PalException("FlexibleValue.Type not recognized.")
                       End Select

                   Case Else
                       Throw New PalException("FlexibleValue.source not recognized.")
               End Select
		End If
	End Function

	''' <summary>
	''' In date mode, every element must be a valid date serial. If one is not, or formatting
	''' throws, the whole date attempt is dropped and the array is shown as numbers. An empty input
	''' gives just the open and close braces.
	''' </summary>
	Public Function ArrayToDisplayText(p_Value As Double()) As String

           Dim v_ArrayValues As String()
           ' Shared by both passes; the numeric pass overwrites every entry, so nothing left over
           ' from a failed date pass can show.
           ReDim v_ArrayValues(p_Value.Length - 1)
           If ArrayDateMode Then
               Try
                   For v_Index As Integer = 0 To p_Value.Length - 1
                       If Not DateUtil.IsValidDateSerial(p_Value(v_Index)) Then
                           Throw New Exception
                       End If
                       Dim value As Date = Date.FromOADate(p_Value(v_Index))
                       v_ArrayValues(v_Index) = DateToDisplayText(value)
                   Next
                   ' Dates are joined with ArrayDateSeparator and numbers with
                   ' ArrayColumnSeparator, the same split DisplayString_TryConversionToArray uses
                   ' when it reads them back.
                   Return Me.AddinContext.ExcelLocalization.ArrayOpenBrace & String.Join(Me.AddinContext.ExcelLocalization.ArrayDateSeparator, v_ArrayValues) & Me.AddinContext.ExcelLocalization.ArrayCloseBrace
               Catch ex As Exception
               End Try
           End If
		For v_Index As Integer = 0 To p_Value.Length - 1
			v_ArrayValues(v_Index) = DoubleToDisplayText(p_Value(v_Index))
		Next
		Return Me.AddinContext.ExcelLocalization.ArrayOpenBrace & String.Join(Me.AddinContext.ExcelLocalization.ArrayColumnSeparator, v_ArrayValues) & Me.AddinContext.ExcelLocalization.ArrayCloseBrace
	End Function

#End Region

#Region "Complex, value parsing-focused uses"
	''' <summary>
	''' Parses the given string for a range address based on what kind of ranges are allowed, returning Nothing if it couldn't
	''' return a range or the range if it could.
	''' </summary>
	Public Function DisplayTextToRange(p_DisplayText As String) As Microsoft.Office.Interop.Excel.Range
		' Returns Nothing unless the text starts with "=", the value type is Double or a range is
		' required.
		Return DisplayString_TryConversionToRange(p_DisplayText)
	End Function

	' parses the string and returns a FlexibleValue, or nothing if there was an error parsing the text.
	Public Function DisplayTextToFlexibleValue(p_DisplayText As String) As Galvator.DT.XLUtil.FlexibleValue
		' Nothing is a caller error, but text that is only whitespace returns Nothing because it
		' is trimmed below.
		If IsNothing(p_DisplayText) Then
			Throw New ArgumentException("Argument should not be null.", "p_DisplayText")
		End If

		p_DisplayText = p_DisplayText.Trim

		If p_DisplayText.Length = 0 Then
			Return Nothing
		End If

		' handle ranges first, in case there is a formula range as a[MYRANGE], which in base
		' displaytext manager could be the leading "a" and if not handled first as range would
		' result would be the "a" as a text value..

		If ExcelRangesSupported Then
			' For example, with BasicValueType Double, "A1" becomes a range here rather than
			' failing as a number.
			Dim v_Range As Microsoft.Office.Interop.Excel.Range = DisplayTextToRange(p_DisplayText)

			If v_Range IsNot Nothing Then
				If ExcelDistinguishAbsoluteAndRelativeReferences Then
					' The stored defining text loses its leading "=", and the top-left cell of the
					' active sheet is passed as a reference cell.
					Return New FlexibleValue(Me.AddinContext, v_Range, p_DisplayText.RemoveLeadingString("="), DirectCast(Me.AddinContext.ExcelApplication.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet).Cells(1, 1), False)
				Else
					Return New FlexibleValue(Me.AddinContext, v_Range, Nothing, Nothing, False)
				End If
			End If
		End If

		' Text starting with "=" that did not parse as a range becomes a formula only when
		' formulas are supported; otherwise it falls through to value parsing.
		If Me.ExcelFormulasSupported AndAlso p_DisplayText.StartsWith("=") Then
			If DefiningContextCell Is Nothing Then
				Throw New PalException("DefiningContextCell should be specified if ExcelFormulasSupported is set to True.")
			End If

			' formula
			Return New FlexibleValue(Me.AddinContext,
									 p_DisplayText.RemoveLeadingString("="),
									 DefiningContextCell)
		Else
			Select Case Me.BasicValueType
				Case BasicValueType.Boolean
					Dim v_Value As Boolean
					' Boolean.TryParse ignores case, so "true" and "FALSE" parse, but "1" and
					' "yes" give Nothing.
					If Boolean.TryParse(p_DisplayText, v_Value) Then
						Return New FlexibleValue(Me.AddinContext, v_Value, Nothing)
					Else
						Return Nothing
					End If

				Case BasicValueType.Date
					' DisplayTextToDate runs twice, once to test and once to take the value.
					If Not Me.DisplayTextToDate(p_DisplayText).HasValue Then
						Return Nothing
					End If
					Return New FlexibleValue(Me.AddinContext, Me.DisplayTextToDate(p_DisplayText).Value, Nothing)

				Case BasicValueType.Double
					' NaN marks a failed parse. The percentage flag is True when the text ends
					' with the current culture's percent symbol, so "12%" is flagged in en-US.
					If Double.IsNaN(Me.DisplayTextToDouble(p_DisplayText)) Then
						Return Nothing
					End If
					Return New FlexibleValue(Me.AddinContext, Me.DisplayTextToDouble(p_DisplayText), p_DisplayText.Trim.EndsWith(Globalization.CultureInfo.CurrentCulture.NumberFormat.PercentSymbol), Nothing)

				Case BasicValueType.Array
					' Nothing marks a failed array parse, for example an empty element or one that
					' is not a number.
					Dim v_Value() As Double = DisplayString_TryConversionToArray(p_DisplayText)

					If v_Value Is Nothing Then
						Return Nothing
					End If
					Return New FlexibleValue(Me.AddinContext, v_Value, Nothing)

				Case BasicValueType.Text
					' Text never fails once the input is not empty.
					Return New FlexibleValue(Me.AddinContext, p_DisplayText)

				Case Else
					Throw New Exception("BasicValueType not recognized.")
			End Select
		End If
	End Function

	Public Sub WriteRangeToControl(p_Value As Microsoft.Office.Interop.Excel.Range)
		If p_Value Is Nothing Then
			' Clears the control instead of passing Nothing to RangeToDisplayText.
			DisplayedText = ""
		Else
			DisplayedText = RangeToDisplayText(p_Value)
		End If
	End Sub

	Public Sub WriteFlexibleValueToControl(p_Value As Galvator.DT.XLUtil.FlexibleValue)
		DisplayedText = FlexibleValueToDisplayText(p_Value)
	End Sub

	''' <summary>
	''' Ignores ExcelRangesSupported and applies only the "=", Double or required rule from
	''' DisplayString_TryConversionToRange.
	''' </summary>
	Public Function ReadRangeFromControl() As Microsoft.Office.Interop.Excel.Range
		Return DisplayString_TryConversionToRange(DisplayedText)
	End Function

	Public Function ReadFlexibleValueFromControl() As Galvator.DT.XLUtil.FlexibleValue
		' The control's text can give Nothing for empty or unparseable input, and a Nothing text
		' throws ArgumentException.
		Return Me.DisplayTextToFlexibleValue(Me.DisplayedText)
	End Function
#End Region

#Region "Composite validation"
	' This Function checks the passed string for the appropriate format and if valid returns True,
	' otherwise it returns a message to be displayed by the parent dialog.
	Protected Overrides Function ValidatePassedText(ByVal p_DisplayText As String,
													ByVal p_ValidationName As String,
													ByVal p_MinimumFieldText As String,
													ByVal p_MaximumFieldText As String,
													ByRef p_ErrorMessage As String) As Boolean
		' p_DisplayText is the display text that will be converted into a flexible value

		Dim v_RangeFromString As Microsoft.Office.Interop.Excel.Range = Nothing

		' The empty check comes first, so the range, formula and value checks below always get
		' text.
		If Not ValidatePassedText_CheckForNullOrEmpty(p_DisplayText, p_ValidationName, p_ErrorMessage) Then
			Return False
		End If

		If ExcelRangesSupported Then
			v_RangeFromString = DisplayString_TryConversionToRange(p_DisplayText)
			' A failed range parse is final only when a range is required; otherwise the formula
			' and value checks get their turn.
			If v_RangeFromString Is Nothing Then
				If Not ExcelRangeRequired Then
					' skip to other tests
				Else
					Dim v_StringServer As StringServer = MakeStringServer("ValidateRange")
					Dim v_ValidationName As String = ResolvedValidationName(p_ValidationName)
					If String.IsNullOrEmpty(v_ValidationName) Then
						p_ErrorMessage = v_StringServer.ResourceString("ExcelRangeMustBeSelected_WithoutValidationName", Nothing, Nothing, Nothing)
					Else
						p_ErrorMessage = v_StringServer.ResourceString("ExcelRangeMustBeSelected_WithValidationName", v_ValidationName, Nothing, Nothing)
					End If
					Return False
				End If
			Else
				' Once the text parses as a range, ValidateRange alone decides the result, and the
				' formula and value checks are skipped.
				Return ValidateRange(v_RangeFromString, p_ValidationName, p_ErrorMessage)
			End If
		End If

		' if we get to this point, the range string did represent a valid range or we aren't
		' requiring a range

		If Me.ExcelFormulasSupported AndAlso p_DisplayText.StartsWith("=") Then
			' Same condition as DisplayTextToFlexibleValue, so validation and parsing agree on
			' which text counts as a formula.
			Return ValidatePassedText_CheckFormula(p_DisplayText, Me.DefiningContextCell, p_ValidationName, p_ErrorMessage)
		Else
			' this method handles a variety of potential types
			Return ValidatePassedText_CheckValue(p_DisplayText, p_ValidationName, p_MinimumFieldText, p_MaximumFieldText, p_ErrorMessage)
		End If
	End Function
#End Region

#Region "Excel formulas"
	Private Function ValidatePassedText_CheckFormula(ByVal p_DisplayText As String, p_DefiningContextCell As Microsoft.Office.Interop.Excel.Range, ByVal p_ValidationName As String, ByRef p_ErrorMessage As String) As Boolean
		p_ErrorMessage = "Display Text Manager doesn't validate formulas yet."
		Return False
	End Function
#End Region

#Region "Excel range"
	''' <summary>
	''' Checks run in a fixed order (workbook, disjointness, then cell count) and the first failure
	''' sets the message. Each message has a variant with the resolved validation name and one
	''' without it.
	''' </summary>
	Private Function ValidateRange(ByVal p_Range As Microsoft.Office.Interop.Excel.Range, ByVal p_ValidationName As String, ByRef p_ErrorMessage As String) As Boolean

		Dim v_StringServer As StringServer = MakeStringServer("ValidateRange")
		Dim v_ValidationName As String = ResolvedValidationName(p_ValidationName)

		If Me.AddinContext.ExcelApplication.ActiveWorkbook IsNot Nothing Then
			If MustBeInActiveWorkbook AndAlso Not XLRange.IsInWorkbook(p_Range, Me.AddinContext.ExcelApplication.ActiveWorkbook) Then
				If String.IsNullOrEmpty(v_ValidationName) Then
					p_ErrorMessage = v_StringServer.ResourceString("MustBeInActiveWorkbook_WithoutValidationName", Nothing, Nothing, Nothing)
				Else
					p_ErrorMessage = v_StringServer.ResourceString("MustBeInActiveWorkbook_WithValidationName", v_ValidationName, Nothing, Nothing)
				End If
				Return False
			End If
		End If

           ' A selection such as A1,C3 has two areas and is rejected unless disjoint ranges are
           ' allowed.
           If Not Me.ExcelDisjointRangesAllowed AndAlso p_Range.Areas.Count > 1 Then
               If String.IsNullOrEmpty(v_ValidationName) Then
                   p_ErrorMessage = v_StringServer.ResourceString("CannotBeDisjoint_WithoutValidationName", Nothing, Nothing, Nothing)
               Else
                   p_ErrorMessage = v_StringServer.ResourceString("CannotBeDisjoint_WithValidationName", v_ValidationName, Nothing, Nothing)
               End If
               Return False
           End If

           ' With min and max both 1, A1:B2 (4 cells) gets CannotHaveMoreThanOneCell. With both 3,
           ' a 2-cell range gets MustHaveExactNumberOfCells with "3" filled in.
           If Me.ExcelRangeMinCells = Me.ExcelRangeMaxCells Then
               ' must be an exact number of cells
               If p_Range.Cells.Count <> Me.ExcelRangeMinCells Then
                   If Me.ExcelRangeMinCells = 1 Then
                       ' exactly one cell
                       If String.IsNullOrEmpty(v_ValidationName) Then
                           p_ErrorMessage = v_StringServer.ResourceString("CannotHaveMoreThanOneCell_WithoutValidationName", Nothing, Nothing, Nothing)
                       Else
                           p_ErrorMessage = v_StringServer.ResourceString("CannotHaveMoreThanOneCell_WithValidationName", v_ValidationName, Nothing, Nothing)
                       End If
                   Else
                       If String.IsNullOrEmpty(v_ValidationName) Then
                           p_ErrorMessage = v_StringServer.ResourceString("MustHaveExactNumberOfCells_WithoutValidationName", Nothing, Nothing, Nothing)
                       Else
                           p_ErrorMessage = v_StringServer.ResourceString("MustHaveExactNumberOfCells_WithValidationName", v_ValidationName, Me.ExcelRangeMinCells.ToString, Nothing)
                       End If
                   End If
                   Return False
               End If
           Else
               ' a range of cells are allowed
               If Not XLRange.IsLarge(p_Range) Then
                   If p_Range.Cells.Count < Me.ExcelRangeMinCells Then
                       If String.IsNullOrEmpty(v_ValidationName) Then
                           p_ErrorMessage = v_StringServer.ResourceString("MustHaveAtLeastNumberOfCells_WithoutValidationName", Nothing, Nothing, Nothing)
                       Else
                           p_ErrorMessage = v_StringServer.ResourceString("MustHaveAtLeastNumberOfCells_WithValidationName", v_ValidationName, Me.ExcelRangeMinCells.ToString, Nothing)
                       End If
                       Return False
                   End If
               End If
               ' For example, with min 2 and max -1, a 1-cell range fails and a 100-cell range
               ' passes.
               If Me.ExcelRangeMaxCells >= 0 Then
                   If XLRange.IsLarge(p_Range) OrElse p_Range.Cells.Count > Me.ExcelRangeMaxCells Then
                       If String.IsNullOrEmpty(v_ValidationName) Then
                           p_ErrorMessage = v_StringServer.ResourceString("MustHaveAtMostNumberOfCells_WithoutValidationName", Nothing, Nothing, Nothing)
                       Else
                           p_ErrorMessage = v_StringServer.ResourceString("MustHaveAtMostNumberOfCells_WithValidationName", v_ValidationName, Me.ExcelRangeMaxCells.ToString, Nothing)
                       End If
                       Return False
                   End If
               End If
           End If

		Return True
	End Function

	''' <summary>
	''' With BasicValueType Text and no range required, "A1" stays text while "=A1" is tried as a
	''' range.
	''' </summary>
	Private Function DisplayString_TryConversionToRange(p_DisplayText As String) As Microsoft.Office.Interop.Excel.Range
		Dim v_Range As Microsoft.Office.Interop.Excel.Range = Nothing

		' we support a range string if it always starts with an equal, or it is not first an equal
		' OR
		' the basic value type is double and it cannot be any other basic type, which supports our ability to use it as a value instead of always requiring an equal sign.
		If p_DisplayText.Trim.StartsWith("=") OrElse Me.BasicValueType = BasicValueType.Double OrElse ExcelRangeRequired Then
			' The cast throws if ProductContext holds a different context type.
			v_Range = XLRange.FromDialogDisplayString(p_DisplayText.RemoveLeadingString("="), DirectCast(Me.ProductContext, AddinContext).ExcelApplication)
		End If

		Return v_Range
	End Function

	''' <summary>
	''' Text must both start and end with the localized braces to be split; otherwise the whole text
	''' is read as a single element. "{}" leaves one empty element and returns Nothing.
	''' </summary>
	Private Function DisplayString_TryConversionToArray(p_DisplayText As String) As Double()
		p_DisplayText = p_DisplayText.Trim

           Dim v_ArrayValues() As String
           If p_DisplayText.StartsWith(Me.AddinContext.ExcelLocalization.ArrayOpenBrace) AndAlso p_DisplayText.EndsWith(Me.AddinContext.ExcelLocalization.ArrayCloseBrace) Then
               Dim v_ArrayText As String = p_DisplayText.RemoveLeadingString(Me.AddinContext.ExcelLocalization.ArrayOpenBrace)
               v_ArrayText = v_ArrayText.RemoveTrailingString(Me.AddinContext.ExcelLocalization.ArrayCloseBrace)
               If ArrayDateMode Then
                   v_ArrayValues = v_ArrayText.Split(Me.AddinContext.ExcelLocalization.ArrayDateSeparator)
               Else
                   ' Row and column separators split alike, so a two-row literal becomes one flat
                   ' list.
                   v_ArrayValues = v_ArrayText.Split({Me.AddinContext.ExcelLocalization.ArrayColumnSeparator, Me.AddinContext.ExcelLocalization.ArrayRowSeparator}, StringSplitOptions.None)
               End If

           Else
               v_ArrayValues = {p_DisplayText}
           End If

           Dim v_Array(v_ArrayValues.Length - 1) As Double

           For v_Index As Integer = 0 To v_ArrayValues.Length - 1
               Dim v_Value As String = v_ArrayValues(v_Index)
               ' Two adjacent separators give an empty element, and the whole array is rejected.
               If String.IsNullOrWhiteSpace(v_Value) Then
                   Return Nothing
               End If

               If ArrayDateMode Then
                   Dim v_Date As Date? = Me.DisplayTextToDate(v_Value)
                   If Not v_Date.HasValue Then
                       Return Nothing
                   End If
                   ' ToOADate turns the date into the serial double that ArrayToDisplayText reads
                   ' back with FromOADate.
                   v_Array(v_Index) = v_Date.Value.ToOADate
               Else
                   Dim v_Double As Double = Me.DisplayTextToDouble(v_Value)
                   If Double.IsNaN(v_Double) Then
                       Return Nothing
                   End If
                   v_Array(v_Index) = v_Double
               End If
           Next

           Return v_Array
       End Function

	''' <summary>
	''' m_ValidationName is one field shared by every callback from this instance, so a later call
	''' with a different name changes the name that earlier callbacks report.
	''' </summary>
	Public Function GetExcelRangeSelectorValidationCallback(ByVal p_ValidationName As String) As Galvator.DT.XLUtil.ExcelRangeSelectorValidationCallback
		' this is used to set m_ValidationName so that RangeValidationCallback
		' will know it
		m_ValidationName = p_ValidationName

		Dim v_ExcelRangeSelectorValidationCallback As New Galvator.DT.XLUtil.ExcelRangeSelectorValidationCallback(AddressOf RangeValidationCallback)
		Return v_ExcelRangeSelectorValidationCallback
	End Function

	''' <summary>
	''' Shows the first failing rule's message through the add-in and returns False; the selector
	''' decides what happens next.
	''' </summary>
	Private Function RangeValidationCallback(ByVal p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean
		Dim v_ErrorMessage As String = Nothing

		If Not ValidateRange(p_Range, m_ValidationName, v_ErrorMessage) Then
			Me.AddinContext.DisplayAppMessage(v_ErrorMessage, False, Nothing)
			Return False
		End If

		Return True
	End Function

	''' <summary>
	''' Only fires when the manager was built around an ExcelComboEdit.
	''' </summary>
	Private Sub m_ComboRangeSelector_TextChanged(sender As Object, e As EventArgs) Handles m_ComboRangeSelector.TextChanged
		HandleTextChange()
	End Sub

#End Region

	''' <summary>
	''' Returns Nothing while ProductContext is Nothing, and throws InvalidCastException when it
	''' holds some other context type.
	''' </summary>
	Public ReadOnly Property AddinContext As Galvator.DT.XLUtil.AddinContext
		Get
			Return DirectCast(ProductContext, Galvator.DT.XLUtil.AddinContext)
		End Get
	End Property

#End Region

End Class
