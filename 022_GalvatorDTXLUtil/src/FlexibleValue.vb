' Parses, stores, resolves and re-renders a function argument that an Excel add-in receives as
' localized text: a constant (text, number, percentage, date, Boolean or numeric array), a cell
' reference, or a formula. CreateFromExcelLocalFunctionArgument tries each constant form in a
' fixed order, then a range, and falls back to a formula, checking each match against an
' allowed-type flag set. The other two factories mostly call it. Resolve turns range and formula
' sources into new instances, reading cells through Value2 and reparsing resolved formula text
' through the same factory. ExcelLocalArgument goes the other way and rebuilds argument text,
' preferring stored defining text. Source and Type together decide what m_Value holds, and each
' typed ValueAs accessor checks them before casting.
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' A FlexibleValue is a value that's represented by a constant in Excel local format ("3.4" or "January 1, 2019")
''' or by a reference to a cell value (e.g. "H3") or by a formula that resolves into one of the basic Excel data types
''' Either type may be dynamic (e.g. it's possible to specify a time in a cell by selecting a cell containing NOW() as its value.)
''' </summary>
''' <remarks></remarks>
Public Class FlexibleValue

    ''' <summary>
    ''' Supplies the localized Boolean words and the array braces and separators used when parsing
    ''' and formatting; it is passed on to every instance derived from this one.
    ''' </summary>
    Private m_Context As AddinContext
    ''' <summary>
    ''' Formula for both Formula and Range sources; only Value-sourced instances carry a concrete
    ''' data type, which is why references must go through Resolve before typed access.
    ''' </summary>
    Private m_Type As Core.BasicValueType
    ''' <summary>
    ''' Decides how m_Value is interpreted and which branch Resolve, ExcelLocalArgument, ToString
    ''' and Equivalent take.
    ''' </summary>
    Private m_Source As FlexibleValueSource
    ''' <summary>
    ''' Argument text as given; for Formula sources it is the only definition, and for other sources
    ''' ExcelLocalArgument returns it in preference to reformatting the value.
    ''' </summary>
    Private m_DefiningText As String
    ''' <summary>
    ''' Cell whose worksheet anchors the argument; required for Formula sources, and
    ''' CheckContextCompatibility rejects use from a different worksheet.
    ''' </summary>
    Private m_DefiningContextCell As Excel.Range
    ''' <summary>
    ''' Set only for values parsed from a trailing percent sign, so the stored fraction is written
    ''' back as a percentage, e.g. 0.123 as 12.3%.
    ''' </summary>
    Private m_NumberFormattedAsPercentage As Boolean = False
    ''' <summary>
    ''' The represented value.
    ''' </summary>
    ''' <remarks>
    ''' If m_Source = Range, then this is an Excel.Range object
    ''' If m_Source = Value then this is the literal value specified, based on m_Type as:
    ''' If m_Type = BasicValueType.Boolean, then this is an actual Boolean.
    ''' If m_Type = BasicValueType.Date, then this is an actual Date.
    ''' If m_Type = BasicValueType.Array, then this is a Double() array since we do not yet support arrays of other types.
    ''' If m_Type = BasicValueType.Number, then this is an actual Double.
    ''' If m_Type = BasicValueType.Text, then this is an actual String.
    ''' </remarks>
    Private m_Value As Object
    ''' <summary>
    ''' Carried through construction and copying; no other shown member reads it.
    ''' </summary>
    Private m_ExcelRangeFromInputBox As Boolean = False

    ''' <summary>
    ''' Tries to create a FlexibleValue from an Excel local function argument string
    ''' that has been resolved and is not an Excel range reference (e.g. "H4" or "Sheet2!H4")
    ''' Supported formats (Excel local, not US English):
    ''' Empty => Nothing
    ''' "'xxx'" => String "xxx"
    ''' 1234.5 => Numeric 1234.5
    ''' January 1, 2019 => Date January 1, 2019
    ''' {2;4;6;8} => Array {2, 4, 6, 8}
    ''' TRUE => Boolean True
    ''' -12.3% => Numeric -0.123 (0.123 formatted as percentage)
    ''' </summary>
    ''' <param name="p_Context">The addin context.</param>
    ''' <param name="p_ContextCell">The context for the FlexibleValue</param>
    ''' <param name="p_FormulaText">A resolved Excel local formula.</param>
    ''' <param name="p_AllowedTypes">The acceptable value types.</param>
    ''' <returns></returns>
    ''' <remarks>An error will be thrown if the resolved value is not of one of the acceptable types.</remarks>
    Public Shared Function CreateFromResolvedExcelLocalFunctionArgument(p_Context As AddinContext,
                                                                        p_ContextCell As Excel.Range,
                                                                        p_FormulaText As String,
                                                                        Optional p_AllowedTypes As FlexibleValueAllowedType = FlexibleValueAllowedType.All) As FlexibleValue

        ' Parsing admits every type here, including ranges and formulas, because p_AllowedTypes
        ' restricts what the argument resolves to, not how it was written; a reference such as H4
        ' holding 5 passes when StaticNumber is allowed.
        Dim v As FlexibleValue = FlexibleValue.CreateFromExcelLocalFunctionArgument(p_Context, p_ContextCell, p_FormulaText, FlexibleValueAllowedType.All)
        ' Blank or whitespace text yields Nothing rather than an error.
        If v Is Nothing Then Return Nothing

        ' True makes an empty referenced cell resolve to the number 0 instead of failing.
        Dim resolvedValue As FlexibleValue = v.Resolve(True)
        ' Resolve returns Nothing for Excel error values, unsupported cell contents or any
        ' exception, and that surfaces here as a parsing error.
        If resolvedValue Is Nothing Then Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.InvalidOrUnsupported)
        ' A resolved type not listed below, such as a formula that resolved to another reference,
        ' leaves this False and is rejected.
        Dim fFound As Boolean = False
        Select Case resolvedValue.Type
            Case Core.BasicValueType.Boolean
                fFound = p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticBoolean)
            Case Core.BasicValueType.Date
                fFound = p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticDate)
            Case Core.BasicValueType.Number
                fFound = p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticNumber)
            Case Core.BasicValueType.Text
                fFound = p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticText)
            Case Core.BasicValueType.Array
                fFound = p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticArray)
        End Select
        If Not fFound Then Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.InvalidOrUnsupported)

        ' The caller gets the resolved constant, not the original reference or formula.
        Return resolvedValue
    End Function
    ''' <summary>
    ''' Tries to create a FlexibleValue from an Excel local function argument string
    ''' Supported formats (Excel local, not US English):
    ''' Empty => Nothing
    ''' "'xxx'" => String "xxx"
    ''' 1234.5 => Numeric 1234.5
    ''' "A1" or "Sheet2!B4" gets you a Range object referenced in the specified argument.
    ''' January 1, 2019 => Date January 1, 2019
    ''' {2;4;6;8} => Array {2, 4, 6, 8}
    ''' TRUE => Boolean True
    ''' -12.3% => Numeric -0.123 (0.123 formatted as percentage)
    ''' </summary>
    ''' <param name="p_Context">The addin context.</param>
    ''' <param name="p_ContextCell">The context for the FlexibleValue.</param>
    ''' <param name="p_FormulaText">The formula text.</param>
    ''' <param name="p_AllowedTypes">The acceptable value types.</param>
    ''' <returns>The FlexibleValue</returns>
    ''' <remarks></remarks>
    Public Shared Function CreateFromExcelLocalFunctionArgument(p_Context As AddinContext,
                                                                p_ContextCell As Excel.Range,
                                                                p_FormulaText As String,
                                                                Optional p_AllowedTypes As FlexibleValueAllowedType = FlexibleValueAllowedType.All) As FlexibleValue

        ' Empty and whitespace-only arguments are treated as omitted.
        If String.IsNullOrWhiteSpace(p_FormulaText) Then Return Nothing

        ' Trimmed once so every check below, and the text stored for ranges and formulas, ignores
        ' surrounding spaces.
        p_FormulaText = p_FormulaText.Trim

        ' The checks run in a fixed order and the first match wins: quoted text, localized FALSE
        ' and TRUE, plain number, the NaN literal, percentage, braced array, date, range, and
        ' finally formula. A non-Nothing result here is taken as the text constant's value.
        Dim sText As String = Galvator.DT.Core.StringUtil.TryParseExcelTextArgument(p_FormulaText)
        If sText IsNot Nothing Then
            If Not p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticText) Then _
                Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.Invalid)
            Return New FlexibleValue(p_Context, sText)
        ElseIf StrComp(p_FormulaText, p_Context.ExcelLocalization.BooleanText(False), CompareMethod.Text) = 0 Then
            If Not p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticBoolean) Then _
                Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.Invalid)
            Return New FlexibleValue(p_Context, False)
        ElseIf StrComp(p_FormulaText, p_Context.ExcelLocalization.BooleanText(True), CompareMethod.Text) = 0 Then
            If Not p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticBoolean) Then _
                Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.InvalidOrUnsupported)
            Return New FlexibleValue(p_Context, True)
        ElseIf IsNumeric(p_FormulaText) Then
            If Not p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticNumber) Then
                ' When arrays are allowed but numbers are not, a lone number is wrapped as a
                ' one-element array, e.g. "5" becomes {5}; ValueAsDouble still reads it back as 5.
                If p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticArray) Then
                    Return New FlexibleValue(p_Context, {CDbl(p_FormulaText)})
                Else
                    Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.Invalid)
                End If
            Else
                Return New FlexibleValue(p_Context, CDbl(p_FormulaText), p_NumberFormattedAsPercentage:=False)
            End If
        ElseIf p_FormulaText.Equals("-1.#QNAN") Then
            Return New FlexibleValue(p_Context, Double.NaN)
        ElseIf p_FormulaText.EndsWith("%") Then
            ' Handle numeric, percentage-formatted local values, e.g. "-12.3%"
            Dim s As String = Galvator.DT.Core.StringUtil.RemoveTrailingString(p_FormulaText, "%")
            ' Example: "-12.3%" loses its trailing percent sign, "-12.3" is numeric, and the
            ' stored value is -12.3 / 100 = -0.123 with the percentage flag set. Text such as
            ' "abc%" is not numeric and continues to the array, date, range and formula checks.
            If IsNumeric(s) Then
                If Not p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticNumber) Then _
                    Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.Invalid)
                Return New FlexibleValue(p_Context, CDbl(s) / 100, p_NumberFormattedAsPercentage:=True)
            End If
        End If

        ' An array needs the localized braces at both ends and only numeric elements; anything
        ' else gives Nothing and parsing goes on.
        Dim aDoubleArray() As Double = TryParseArray(p_Context, p_FormulaText)
        If aDoubleArray IsNot Nothing Then
            If Not p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticArray) Then _
                Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.Invalid)
            Return New FlexibleValue(p_Context, aDoubleArray)
        End If

        ' Dates are tried after numbers and arrays, so purely numeric text is never read as a
        ' date.
        Dim d As Date? = DateTimeFunction.ParseLocalFunction(p_Context, p_FormulaText)
        If d.HasValue Then
            If Not p_AllowedTypes.HasFlag(FlexibleValueAllowedType.StaticDate) Then _
                Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.UnsupportedInUI)
            Return New FlexibleValue(p_Context, d.Value)
        End If

        ' References are parsed against the context cell's worksheet, so an unqualified address
        ' such as H3 refers to that sheet.
        Dim aRng As Excel.Range = Galvator.DT.XLUtil.XLRange.FromLocalString(p_FormulaText, XLRange.ParentWorksheet(p_ContextCell))
        If aRng IsNot Nothing Then
            ' Surrounding parentheses, as written around a disjoint range, are dropped from the
            ' stored text only after the range has parsed; ExcelLocalArgument adds them back when
            ' the range has more than one area. E.g. "(A1,C3)" is stored as "A1,C3".
            If p_FormulaText.StartsWith("(") And p_FormulaText.EndsWith(")") Then
                p_FormulaText = p_FormulaText.Remove(0, 1)
                p_FormulaText = p_FormulaText.Remove(p_FormulaText.Length - 1)
            End If
            If Not p_AllowedTypes.HasFlag(FlexibleValueAllowedType.Range) Then _
                Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.Invalid)
            Return New FlexibleValue(p_Context, aRng, p_FormulaText, p_ContextCell)
        End If

        ' Anything not recognized above is kept unevaluated as formula text, to be computed later
        ' by Resolve in the context cell.
        If Not p_AllowedTypes.HasFlag(FlexibleValueAllowedType.Formula) Then _
            Throw New FunctionParsingException(p_Context, FunctionParsingStatus.BadParameterTypeOrSource, FunctionParsingErrorCategory.UnsupportedInUI)
        Return New FlexibleValue(p_Context, p_FormulaText, p_ContextCell)
    End Function
    ''' <summary>
    ''' Tries to convert the specified RiskFunction.ExtractedArgument into a FlexibleValue.
    ''' If the argument is resolvable and p_ResolveIfNeeded is True, the FlexibleValue will resolve
    ''' the value and return the resolved value (a non-Formula type). Unlike CreateFromResolvedExcelLocalFunctionArgument,
    ''' the CatFunctionArgument contains singular Excel error values. In this case a zero constant is returned.
    ''' </summary>
    ''' <param name="p_Context">The Excel addin context.</param>
    ''' <param name="p_Arg">The argument.</param>
    ''' <returns>The FlexibleValue.</returns>
    ''' <remarks></remarks>
    Public Shared Function ConvertFromRiskFunctionArgument(p_Context As AddinContext,
                                                           p_Arg As ParseExcelFormula.ParsedExcelFormula.Function.Argument,
                                                           p_Cell As Excel.Range,
                                                           Optional p_ResolveIfNeeded As Boolean = True) As FlexibleValue

        ' The token type selects a single allowed type, so text whose parsed form disagrees with
        ' its token raises a parsing error instead of yielding another type.
        Dim txt As String = p_Arg.Text

        Select Case p_Arg.Token.Types
            Case ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.String
                Return CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, txt, FlexibleValueAllowedType.StaticText)
            Case ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.Number
                Return CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, txt, FlexibleValueAllowedType.StaticNumber)
            Case ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.Array
                Return CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, txt, FlexibleValueAllowedType.StaticArray)
            Case ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.Date
                Return CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, txt, FlexibleValueAllowedType.StaticDate)
            Case ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.ExcelConstant
                Return CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, txt, FlexibleValueAllowedType.StaticBoolean)
            Case ParseExcelFormula.ParsedExcelFormula.Token.TokenTypes.ExcelConstant
                Return New FlexibleValue(p_Context, 0)
            Case Else
                ' References and expressions need a cell to be parsed and resolved against; when
                ' resolution is requested the caller receives the resolved value, or Nothing if it
                ' cannot be resolved.
                If p_Cell IsNot Nothing Then
                    ' There is an Excel defining cell.
                    Dim fv As FlexibleValue = CreateFromExcelLocalFunctionArgument(p_Context, p_Cell, txt)
                    If p_ResolveIfNeeded Then
                        Return fv.Resolve(True)
                    Else
                        Return fv
                    End If
                Else
                    ' Extracting argument from function dialog somehow.
                    Return New FlexibleValue(p_Context, txt)
                End If

        End Select
    End Function
    ''' <summary>
    ''' Type and Source are both Formula and m_Value stays Nothing; the defining cell is mandatory
    ''' because Resolve_Formula evaluates the text in that cell.
    ''' </summary>
    Public Sub New(p_Context As AddinContext, p_LocalFormulaText As String, p_DefiningContextCell As Excel.Range)
        If p_DefiningContextCell Is Nothing Then Throw New ArgumentNullException("DefiningContextCell Required.")
        m_Context = p_Context
        m_Source = FlexibleValueSource.Formula
        m_Type = Core.BasicValueType.Formula
        m_Value = Nothing
        m_DefiningText = p_LocalFormulaText
        m_DefiningContextCell = p_DefiningContextCell
    End Sub
    ''' <summary>
    ''' No defining text is kept for this text constant, so ExcelLocalArgument re-quotes the value
    ''' when writing it back.
    ''' </summary>
    Public Sub New(p_Context As AddinContext, p_Text As String)
        m_Context = p_Context
        m_Source = FlexibleValueSource.Value
        m_Type = Core.BasicValueType.Text
        m_Value = p_Text
    End Sub
    ''' <summary>
    ''' Defining text is optional, but when it is given a context cell must accompany it, since the
    ''' text is interpreted relative to that cell's worksheet.
    ''' </summary>
    Public Sub New(p_Context As AddinContext, p_Range As Excel.Range, Optional p_DefiningText As String = Nothing, Optional p_DefiningContextCell As Excel.Range = Nothing, Optional p_ExcelRangeFromInputBox As Boolean = False)
        If p_DefiningText IsNot Nothing And p_DefiningContextCell Is Nothing Then Throw New ArgumentNullException("You must supply a DefiningContextCell if you supply DefiningText.")
        m_Context = p_Context
        m_Source = FlexibleValueSource.Range
        ' Ranges report Type Formula because their data type is known only after Resolve reads the
        ' cells.
        m_Type = Core.BasicValueType.Formula
        m_Value = p_Range
        m_DefiningText = p_DefiningText
        m_DefiningContextCell = p_DefiningContextCell
        m_ExcelRangeFromInputBox = p_ExcelRangeFromInputBox
    End Sub
    ''' <summary>
    ''' The percentage flag only changes how ExcelLocalArgument writes the number, not the stored
    ''' value.
    ''' </summary>
    Public Sub New(p_Context As AddinContext, p_NumericValue As Double, Optional p_NumberFormattedAsPercentage As Boolean = False, Optional p_DefiningText As String = Nothing)
        m_Context = p_Context
        m_Source = FlexibleValueSource.Value
        m_Type = Core.BasicValueType.Number
        m_Value = p_NumericValue
        m_NumberFormattedAsPercentage = p_NumberFormattedAsPercentage
        m_DefiningText = p_DefiningText
    End Sub
    Public Sub New(p_Context As AddinContext, p_DateValue As Date, Optional p_DefiningText As String = Nothing)
        m_Context = p_Context
        m_Source = FlexibleValueSource.Value
        m_Type = Core.BasicValueType.Date
        m_Value = p_DateValue
        m_DefiningText = p_DefiningText
    End Sub
    Public Sub New(p_Context As AddinContext, p_BooleanValue As Boolean, Optional p_DefiningText As String = Nothing)
        m_Context = p_Context
        m_Source = FlexibleValueSource.Value
        m_Type = Core.BasicValueType.Boolean
        m_Value = p_BooleanValue
        m_DefiningText = p_DefiningText
    End Sub
    ''' <summary>
    ''' The array reference itself is stored, so later changes the caller makes to that array show
    ''' through.
    ''' </summary>
    Public Sub New(p_Context As AddinContext, p_ArrayValue As Double(), Optional p_DefiningText As String = Nothing)
        m_Context = p_Context
        m_Source = FlexibleValueSource.Value
        m_Type = Core.BasicValueType.Array
        m_Value = p_ArrayValue
        m_DefiningText = p_DefiningText
    End Sub

    ''' <summary>
    ''' Copies a value for use at another cell. The copy has a context cell only if the pattern had
    ''' one, and then it is the new cell; m_Value is shared, so an array or range object is the same
    ''' instance in both.
    ''' </summary>
    Public Sub New(p_Pattern As FlexibleValue, p_NewDefiningContextCell As Excel.Range)
        ' Just copying...
        m_Context = p_Pattern.m_Context
        m_Type = p_Pattern.m_Type
        m_Source = p_Pattern.m_Source
        m_DefiningText = p_Pattern.m_DefiningText
        m_DefiningContextCell = If(p_Pattern.m_DefiningContextCell Is Nothing, Nothing, p_NewDefiningContextCell)
        m_NumberFormattedAsPercentage = p_Pattern.m_NumberFormattedAsPercentage
        m_Value = p_Pattern.m_Value
        m_ExcelRangeFromInputBox = p_Pattern.m_ExcelRangeFromInputBox
        ' Only ranges that came from text are re-bound: the external A1 address is read and
        ' rebuilt relative to the new cell's worksheet, and any failure leaves the pattern's range
        ' in place.
        If m_Source = FlexibleValueSource.Range AndAlso m_DefiningText IsNot Nothing Then
            ' See if there's a new Parent worksheet for the range.
            Try
                Dim s As String = CType(m_Value, Excel.Range).Address(, , Excel.XlReferenceStyle.xlA1, True)
                m_Value = XLRange.FromUSEnglishString(s, p_NewDefiningContextCell.Parent)
            Catch ex As Exception
            End Try
        End If
    End Sub

    Public ReadOnly Property Context As AddinContext
        Get
            Return m_Context
        End Get
    End Property
    Public ReadOnly Property Type As Core.BasicValueType
        Get
            Return m_Type
        End Get
    End Property
    Public ReadOnly Property Source As FlexibleValueSource
        Get
            Return m_Source
        End Get
    End Property
    Public ReadOnly Property DefiningText As String
        Get
            Return m_DefiningText
        End Get
    End Property
    Public ReadOnly Property DefiningContextCell As Excel.Range
        Get
            Return m_DefiningContextCell
        End Get
    End Property
    Public ReadOnly Property ExcelRangeFromInputBox As Boolean
        Get
            Return m_ExcelRangeFromInputBox
        End Get
    End Property
    Public ReadOnly Property NumberFormattedAsPercentage As Boolean
        Get
            Return m_NumberFormattedAsPercentage
        End Get
    End Property
    ''' <summary>
    ''' Rebuilds argument text for writing into a formula at p_ContextCell, which must be on the
    ''' defining cell's worksheet when one is set.
    ''' </summary>
    Public ReadOnly Property ExcelLocalArgument(p_ContextCell As Excel.Range, Optional p_SurroundDisjointRangeInParentheses As Boolean = True) As String
        Get
            CheckContextCompatibility(p_ContextCell)
            Select Case Source
                Case FlexibleValueSource.Formula
                    Return DefiningText
                Case FlexibleValueSource.Range
                    If DefiningText IsNot Nothing Then
                        ' Use the source text from either the dialog or the Excel Add-in
                        Dim s As String = DefiningText.Trim
                        ' Parentheses are reconciled with the request: removed when present but
                        ' not wanted, added only when missing and the range has more than one
                        ' area. E.g. "A1,C3" with surrounding requested returns "(A1,C3)", while
                        ' "A1" stays as it is.
                        Dim bEnclosed As Boolean = (s.StartsWith("(") And s.EndsWith(")"))
                        If bEnclosed And Not p_SurroundDisjointRangeInParentheses Then
                            s = s.Remove(0, 1)
                            s = s.Remove(s.Length - 1)
                        ElseIf Not bEnclosed And p_SurroundDisjointRangeInParentheses Then
                            If CType(m_Value, Excel.Range).Areas.Count > 1 Then s = "(" & s & ")"
                        End If
                        Return s
                    Else
                        ' No defining text = specifying in the RiskFunctions dialog.
                        Dim r As Excel.Range = CType(m_Value, Excel.Range)
                        ' The sheet name is included only when the range lives on a different
                        ' worksheet from the context cell; the address is relative, e.g. A1 rather
                        ' than $A$1.
                        Dim fIncludeParentSheetName As Boolean = Not XLWorksheet.Equivalent(XLRange.ParentWorksheet(r), XLRange.ParentWorksheet(p_ContextCell))
                        Dim s As String = ValueAsRange.AddressLocal(
                            RowAbsolute:=False,
                            ColumnAbsolute:=False,
                            ReferenceStyle:=Excel.XlReferenceStyle.xlA1,
                            External:=fIncludeParentSheetName)
                        If p_SurroundDisjointRangeInParentheses Then
                            If r.Areas.Count > 1 Then s = "(" & s & ")"
                        End If
                        Return s
                    End If
                Case FlexibleValueSource.Value
                    ' Stored original text takes precedence over formatting the constant, so the
                    ' argument keeps the spelling it was defined with.
                    If DefiningText IsNot Nothing Then
                        Return DefiningText
                    Else
                        Select Case Type
                            Case Core.BasicValueType.Text
                                Return Core.StringUtil.FormatExcelTextArgument(ValueAsText)
                            Case Core.BasicValueType.Boolean
                                Return Context.ExcelLocalization.BooleanText(ValueAsBoolean)
                            Case Core.BasicValueType.Number
                                If NumberFormattedAsPercentage Then
                                    ' Percentages are written back scaled by 100 with a trailing
                                    ' percent sign, e.g. stored 0.123 gives "12.3%"; CStr uses the
                                    ' current culture's number format.
                                    Return CStr(100 * ValueAsDouble) & "%"
                                Else
                                    Return CStr(ValueAsDouble)
                                End If
                            Case Core.BasicValueType.Date
                                Return DateTimeFunction.FunctionFromDate(Context, Me.ValueAsDate, True)
                            Case Core.BasicValueType.Array
                                Return FormatArray(Context, ValueAsArray)
                            Case Else
                                Return "?"
                        End Select
                    End If
                Case Else
                    Throw New ArgumentOutOfRangeException("Source")
            End Select
        End Get
    End Property
    Public ReadOnly Property ValueAsBoolean As Boolean
        Get
            If Type <> Core.BasicValueType.Boolean Then Throw New Exception("Value is not Boolean")
            Return CBool(m_Value)
        End Get
    End Property
    Public ReadOnly Property ValueAsDate As Date
        Get
            If Type <> Core.BasicValueType.Date Then Throw New Exception("Value is not Date")
            Return CDate(m_Value)
        End Get
    End Property
    Public ReadOnly Property ValueAsDouble As Double
        Get
            ' A one-element array also counts as a number, pairing with the factory that wraps a
            ' lone number into an array when only arrays are allowed; longer arrays throw.
            If Type = Core.BasicValueType.Number Then
                Return CDbl(m_Value)
            ElseIf Type = Core.BasicValueType.Array And CType(m_Value, Double()).Length = 1 Then
                Return CType(m_Value, Double())(0)
            Else
                Throw New Exception("Value is not Double")
            End If
        End Get
    End Property
    Public ReadOnly Property ValueAsInteger As Integer
        Get
            ' Only Number values qualify. CInt rounds to the nearest integer with ties to even,
            ' e.g. 2.5 gives 2 and 3.5 gives 4, and values outside the Integer range are reported
            ' as InvalidOperationException.
            If Type <> Core.BasicValueType.Number Then Throw New Exception("Value is not Integer")
            Dim dbl As Double = CDbl(m_Value)
            Try
                Return CInt(dbl)
            Catch ex As Exception
                Throw New InvalidOperationException("Value is not Integer")
            End Try
        End Get
    End Property
    Public ReadOnly Property ValueAsText As String
        Get
            If Type <> Core.BasicValueType.Text Then Throw New Exception("Value is not Text")
            Return CStr(m_Value)
        End Get
    End Property
    Public ReadOnly Property ValueAsArray As Double()
        Get
            If Type = Core.BasicValueType.Array Then
                Return CType(m_Value, Double())
            ElseIf Type = Core.BasicValueType.Number Then
                Return {CDbl(m_Value)}
            Else
                Throw New Exception("Value is not an array of Double")
            End If
        End Get
    End Property
    Public ReadOnly Property ValueAsRange As Excel.Range
        Get
            ' Checks Source rather than Type because ranges carry Type Formula.
            If Source <> FlexibleValueSource.Range Then Throw New Exception("Value is not a range.")
            Return CType(m_Value, Excel.Range)
        End Get
    End Property
    Public ReadOnly Property ValueAsObject As Object
        Get
            ' Raw storage without checks: a Range, a constant, or Nothing for an unresolved
            ' formula.
            Return m_Value
        End Get
    End Property

    ''' <summary>
    ''' Value sources return this same instance. Range and Formula sources build a new instance from
    ''' the current cell contents on each call, so volatile cells such as NOW() give fresh results,
    ''' or Nothing when the content is an Excel error or cannot be read or parsed.
    ''' p_RegardEmptyCellAsZero affects only ranges.
    ''' </summary>
    Public Function Resolve(Optional p_RegardEmptyCellAsZero As Boolean = False) As FlexibleValue

        Select Case Source
            Case FlexibleValueSource.Value
                ' It's a constant, so return it
                Return Me
            Case FlexibleValueSource.Range
                ' Range
                Return Resolve_Range(p_RegardEmptyCellAsZero)
            Case FlexibleValueSource.Formula
                ' Formula
                Return Resolve_Formula()
            Case Else
                Throw New ArgumentOutOfRangeException("Source")
        End Select
    End Function

    ''' <summary>
    ''' Resolves as a text string that can be used for display. If the FlexibleValue is a string constant,
    ''' the text is not surrounded with quotation marks.
    ''' </summary>
    ''' <returns></returns>
    ''' <exception cref="InvalidOperationException">If an array is converted to a name (it must be resolved.)</exception>
    Public Function ResolveAsName() As String
        ' Unlike ExcelLocalArgument, constants are rendered through CStr in the current culture
        ' and text comes without quotes; a Value instance with no stored value falls back to its
        ' defining text.
        Select Case Source
            Case FlexibleValueSource.Value
                If Type = Core.BasicValueType.Array Then
                    Throw New InvalidOperationException("An array cannot be resolved as name.")
                ElseIf ValueAsObject Is Nothing Then
                    If DefiningText Is Nothing Then _
                        Throw New System.NullReferenceException("FlexibleValue undefined.")
                    Return DefiningText
                Else
                    Return CStr(ValueAsObject)
                End If
            Case FlexibleValueSource.Range
                ' An empty cell gives an empty string; otherwise the display text comes from the
                ' running simulation library context, as it does for formulas below.
                Return If(ValueAsRange.Value2 Is Nothing, "", Simulation.Excel.RunningExcelSimLibContext.ResolveCellValueToDisplayText(ValueAsRange, True))
            Case FlexibleValueSource.Formula
                Return Simulation.Excel.RunningExcelSimLibContext.ResolveFunctionArgumentToDisplayText(DefiningContextCell, m_DefiningText, True, True)
            Case Else
                Throw New Exception("Source not recognized.")
        End Select
    End Function

    ''' <summary>
    ''' Creates a string description of the value.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ToString() As String

        ' The output also serves as the identity used by EquivalentTo, so a format change here
        ' changes equivalence.
        Select Case Source
            Case FlexibleValueSource.Formula
                Return "Formula: " & DefiningText
            Case FlexibleValueSource.Range
                ' Range
                Return "Range: " & CType(m_Value, Excel.Range).Address(, , Excel.XlReferenceStyle.xlA1, True)
            Case FlexibleValueSource.Value
                Select Case Type
                    Case Core.BasicValueType.Text
                        Return "Text: " & Core.StringUtil.SurroundInQuotes(ValueAsText)
                    Case Core.BasicValueType.Boolean
                        Return "Bool: " & ValueAsBoolean
                    Case Core.BasicValueType.Number
                        Return "Num: " & ValueAsDouble
                    Case Core.BasicValueType.Date
                        Return "Date: " & ValueAsDate
                    Case Core.BasicValueType.Array
                        Return "Array: " & FormatArray(Context, ValueAsArray)
                    Case Else
                        Return "Unknown"
                End Select
            Case Else
                Throw New ArgumentOutOfRangeException("Source")
        End Select
    End Function
    ''' <summary>
    ''' Compares the string representations of two FlexibleValues.
    ''' </summary>
    ''' <param name="compareTo">The FlexibleValue to compare to.</param>
    ''' <returns>Whether the two FlexibleValues have the same string representation.</returns>
    Public Function EquivalentTo(compareTo As FlexibleValue) As Boolean
        ' Compares prefixes and formatting, not values: a number never equals a text value because
        ' their prefixes differ, and two ranges match only with identical external addresses.
        ' compareTo must not be Nothing.
        Return ToString.Equals(compareTo.ToString)
    End Function
    Private Function Resolve_Range(Optional p_RegardEmptyCellAsZero As Boolean = False) As FlexibleValue

        Try
            ' Value2 gives a scalar for a single cell and a 2-D Object array for several cells;
            ' dates arrive as serial numbers, so a date cell resolves to a Number.
            Dim v As Object = ValueAsRange.Value2

            ' Try to coerce the range contents to a value.
            If XLApplication.IsExcelErrorValue(v) Then Return Nothing
            ' An empty cell becomes 0 only when requested; otherwise Nothing matches none of the
            ' checks below and the method returns Nothing.
            If p_RegardEmptyCellAsZero AndAlso v Is Nothing Then Return New FlexibleValue(Context, 0, False)

            ' Text and Booleans are matched before IsNumeric, so a cell holding numeric-looking
            ' text stays Text.
            If TypeOf v Is String Then
                ' Return Text
                Return New FlexibleValue(Context, CStr(v))
            ElseIf TypeOf v Is Boolean Then
                ' Return Boolean
                Return New FlexibleValue(Context, CBool(v))
            ElseIf IsNumeric(v) Then
                ' Return Number
                Return New FlexibleValue(Context, CDbl(v), False)
            ElseIf TypeOf v Is Object(,) Then
                ' Try to Array
                Dim adbl As Double() = Double1DArrayFromObject2DArray(CType(v, Object(,)), p_RegardEmptyCellAsZero)
                ' Multi-cell ranges flatten row by row into a numeric array; non-numeric cells
                ' become NaN rather than failing the resolution.
                If adbl IsNot Nothing Then Return New FlexibleValue(Context, adbl)
            End If

            Return Nothing

        Catch ex As OutOfMemoryException
            ' Out-of-memory is rethrown; every other exception resolves to Nothing.
            Throw
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Private Function Resolve_Formula() As FlexibleValue
        Try
            ' The formula text is evaluated in the defining cell and the resulting local text is
            ' reparsed with every type allowed, so a result that is itself a reference comes back
            ' as a Range-sourced value. Any exception gives Nothing.
            Dim resolvedArg As String = Dtools.ResolveFormulaNet(DefiningContextCell, DefiningText, True, False, False, False, True)

            Return CreateFromExcelLocalFunctionArgument(Context, DefiningContextCell, resolvedArg, FlexibleValueAllowedType.All)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    Private Sub CheckContextCompatibility(p_ContextCell As Excel.Range)
        ' Only the worksheet matters; a value without a defining cell is compatible with any cell.
        If DefiningContextCell IsNot Nothing AndAlso Not XLWorksheet.Equivalent(DefiningContextCell.Parent, p_ContextCell.Parent) Then
            Throw New InvalidOperationException("ContextCell incompatible with FlexibleValue definition (different worksheets).")
        End If
    End Sub

    Public Shared Function Equivalent(firstValue As FlexibleValue, secondValue As FlexibleValue, Optional ignoreCase As Boolean = True) As Boolean
        ' Two Nothing values are equivalent and Nothing against a value is not; otherwise Source
        ' and Type must both match before the contents are compared.
        If firstValue Is Nothing Then Return secondValue Is Nothing
        If secondValue Is Nothing Then Return firstValue Is Nothing
        If firstValue.Source <> secondValue.Source OrElse firstValue.Type <> secondValue.Type Then Return False
        Select Case firstValue.Source
            Case FlexibleValueSource.Value
                Select Case firstValue.Type
                    Case Core.BasicValueType.Boolean
                        Return firstValue.ValueAsBoolean = secondValue.ValueAsBoolean
                    Case Core.BasicValueType.Date
                        Return firstValue.ValueAsDate = secondValue.ValueAsDate
                    Case Core.BasicValueType.Number
                        ' Plain Double equality: values that differ by rounding, or two NaN
                        ' values, are not equivalent.
                        Return firstValue.ValueAsDouble = secondValue.ValueAsDouble
                    Case Core.BasicValueType.Text
                        ' Text honours ignoreCase, which defaults to True; formula text below is
                        ' compared case-insensitively.
                        Return String.Compare(firstValue.ValueAsText, secondValue.ValueAsText, ignoreCase) = 0
                    Case Core.BasicValueType.Array
                        Return EquivalentArrays(firstValue.ValueAsArray, secondValue.ValueAsArray)
                    Case Else
                        Throw New Exception("FlexibleValue Type not recognized.")
                End Select
            Case FlexibleValueSource.Range
                Return XLRange.Equivalent(firstValue.ValueAsRange, secondValue.ValueAsRange)
            Case FlexibleValueSource.Formula
                Return String.Compare(firstValue.DefiningText, secondValue.DefiningText, True) = 0
            Case Else
                Throw New Exception("FlexibleValue Source not recognized.")
        End Select
    End Function
    ''' <summary>
    ''' The column and row separators both split elements, so a two-row array literal flattens into
    ''' one sequence, e.g. a 2x2 literal yields four values in reading order. Any empty or
    ''' non-numeric element, including the single empty element of empty braces, makes the whole
    ''' parse return Nothing.
    ''' </summary>
    Private Shared Function TryParseArray(p_Context As AddinContext, p_SourceText As String) As Double()
        If Not p_SourceText.StartsWith(p_Context.ExcelLocalization.ArrayOpenBrace) Then Return Nothing
        If Not p_SourceText.EndsWith(p_Context.ExcelLocalization.ArrayCloseBrace) Then Return Nothing
        Dim astrElements() As String = Core.StringUtil.RemoveTrailingString(
            Core.StringUtil.RemoveLeadingString(p_SourceText, p_Context.ExcelLocalization.ArrayOpenBrace),
            p_Context.ExcelLocalization.ArrayCloseBrace).Split(
                {p_Context.ExcelLocalization.ArrayColumnSeparator, p_Context.ExcelLocalization.ArrayRowSeparator}, StringSplitOptions.None)

        ' Sized from the element count, which is at least one because Split always returns at
        ' least one element.
        Dim adbl(astrElements.Length - 1) As Double
        For n As Integer = 0 To astrElements.Length - 1
            Dim s As String = astrElements(n)
            If IsNumeric(s) Then
                adbl(n) = CDbl(s)
            Else
                Return Nothing
            End If
        Next
        Return adbl
    End Function
    ''' <summary>
    ''' Splits the same way as the numeric parser, but keeps every element with its surrounding
    ''' quotes removed, so it returns Nothing only when a brace is missing.
    ''' </summary>
    Private Shared Function TryParseStringArray(p_Context As AddinContext, p_SourceText As String) As String()
        If Not p_SourceText.StartsWith(p_Context.ExcelLocalization.ArrayOpenBrace) Then Return Nothing
        If Not p_SourceText.EndsWith(p_Context.ExcelLocalization.ArrayCloseBrace) Then Return Nothing
        Dim astrElements() As String = Core.StringUtil.RemoveTrailingString(
            Core.StringUtil.RemoveLeadingString(p_SourceText, p_Context.ExcelLocalization.ArrayOpenBrace),
            p_Context.ExcelLocalization.ArrayCloseBrace).Split(
                {p_Context.ExcelLocalization.ArrayColumnSeparator, p_Context.ExcelLocalization.ArrayRowSeparator}, StringSplitOptions.None)

        Dim astr(astrElements.Length - 1) As String

        For n As Integer = 0 To astrElements.Length - 1
            Dim s As String = astrElements(n)
            astr(n) = Core.StringUtil.RemoveSurroundingQuotes(s, False)
        Next
        Return astr

    End Function
    ''' <summary>
    ''' Produces strings from any source: range cells directly (optionally as formatted text),
    ''' numbers and numeric arrays through Double.ToString in the current culture, and otherwise the
    ''' text value or defining text parsed as a braced list. Any failure, including a formula that
    ''' does not resolve, yields Nothing.
    ''' </summary>
    Public Shared Function TryParseArray(p_Value As FlexibleValue, Optional p_ReturnFormattedText As Boolean = False) As String()
        Try
            If p_Value Is Nothing Then Return Nothing
            If p_Value.Source = FlexibleValueSource.Range Then
                Return XLRange.Get1DStringArray(p_Value.ValueAsRange, p_ReturnFormattedText)
            End If

            ' If resolution gives Nothing, the next Type access throws and the catch returns
            ' Nothing.
            If p_Value.Type = Core.BasicValueType.Formula Then p_Value = p_Value.Resolve

            ' A single Number becomes a one-element list through ValueAsArray.
            If p_Value.Type = Core.BasicValueType.Number OrElse p_Value.Type = Core.BasicValueType.Array Then
                Dim l As New List(Of String)
                For Each d As Double In p_Value.ValueAsArray
                    l.Add(d.ToString)
                Next
                Return l.ToArray

            End If
            ' Text values are parsed from their content, other types from their defining text;
            ' when that is Nothing the parse throws into the catch.
            Dim s As String = If(p_Value.Type = Core.BasicValueType.Text, p_Value.ValueAsText, p_Value.DefiningText)
            Return TryParseStringArray(p_Value.Context, s)
        Catch ex As Exception
            Return Nothing
        End Try

    End Function
    ''' <summary>
    ''' Joins with the column separator only, so an array parsed from a row-separated literal is
    ''' written back as a single row; the numbers are formatted in the current culture.
    ''' </summary>
    Private Shared Function FormatArray(p_Context As AddinContext, p_Array() As Double) As String

        Return p_Context.ExcelLocalization.ArrayOpenBrace &
               String.Join(p_Context.ExcelLocalization.ArrayColumnSeparator, p_Array) &
               p_Context.ExcelLocalization.ArrayCloseBrace
    End Function
    ''' <summary>
    ''' Flattens a 2-D block row by row into a zero-based array and allows for non-zero lower
    ''' bounds. Index = columns * (row - rowLB) + (col - colLB); with 1-based bounds on a 2-row by
    ''' 3-column block, cell (2,1) lands at 3 * 1 + 0 = 3, and the result has 6 entries.
    ''' </summary>
    Private Shared Function Double1DArrayFromObject2DArray(p_SourceArray As Object(,),
                                                           Optional p_RegardEmptyCellAsZero As Boolean = False) As Double()
        Dim iDim0LB As Integer = p_SourceArray.GetLowerBound(0)
        Dim iDim0UB As Integer = p_SourceArray.GetUpperBound(0)
        Dim iDim1LB As Integer = p_SourceArray.GetLowerBound(1)
        Dim iDim1UB As Integer = p_SourceArray.GetUpperBound(1)

        Dim adbl(((iDim0UB - iDim0LB + 1) * (iDim1UB - iDim1LB + 1)) - 1) As Double

        For n0 As Integer = iDim0LB To iDim0UB
            For n1 As Integer = iDim1LB To iDim1UB
                Dim v As Object = p_SourceArray(n0, n1)
                ' Empty cells are 0 only when requested and NaN otherwise; Excel errors, text and
                ' Booleans become NaN, and dates become OLE serial numbers.
                If p_RegardEmptyCellAsZero AndAlso v Is Nothing Then
                    adbl((iDim1UB - iDim1LB + 1) * (n0 - iDim0LB) + (n1 - iDim1LB)) = 0
                ElseIf XLApplication.IsExcelErrorValue(p_SourceArray(n0, n1)) Then
                    adbl((iDim1UB - iDim1LB + 1) * (n0 - iDim0LB) + (n1 - iDim1LB)) = Double.NaN
                ElseIf TypeOf v Is Double Then
                    adbl((iDim1UB - iDim1LB + 1) * (n0 - iDim0LB) + (n1 - iDim1LB)) = DirectCast(p_SourceArray(n0, n1), Double)
                ElseIf TypeOf v Is Date Then
                    adbl((iDim1UB - iDim1LB + 1) * (n0 - iDim0LB) + (n1 - iDim1LB)) = DirectCast(p_SourceArray(n0, n1), Date).ToOADate
                Else
                    adbl((iDim1UB - iDim1LB + 1) * (n0 - iDim0LB) + (n1 - iDim1LB)) = Double.NaN
                End If
            Next
        Next

        Return adbl
    End Function
    ''' <summary>
    ''' Requires equal lengths and element-by-element Double equality; a NaN element makes an array
    ''' unequal even to itself.
    ''' </summary>
    Private Shared Function EquivalentArrays(p_A As Double(), p_B As Double()) As Boolean
        If p_A.Length <> p_B.Length Then Return False
        For n As Integer = 0 To p_A.Length - 1
            If p_A(n) <> p_B(n) Then Return False
        Next
        Return True
    End Function

End Class
