Imports System.Globalization
Imports Galvator.DT.Core

''' <summary>
''' Number format for one kind of value on the graph. In automatic mode it follows the linked Excel
''' cell's format (currency or percentage). In manual mode it uses a .NET-style formatting string,
''' and this class places any currency symbol itself rather than leaving that to the culture.
''' </summary>
Friend Class NumberFormat
    Public Shared Function ParseNumberFormat(ByVal p_NumberFormattingString As String, ByRef p_FormatStyle As NumberFormatStyle, _
                                             Optional ByRef p_NumDigits As Integer = 0) As Boolean

        '----------------------------------------------------------------------
        'This function attempts to resolve a compatible NumberFormatStyle
        'enumeration value and a number-of-digits count for a given .net
        'number formatting string.
        '----------------------------------------------------------------------

        p_FormatStyle = NumberFormatStyle.General
        ' Outputs are reset first, so unrecognised input yields General with 0 digits. Only
        ' two-character strings are parsed: "N2" gives Fixed and 2, "c0" gives CurrencyAlways and
        ' 0, "P1" gives General and 1. The return value is False on every path, so the outcome is
        ' carried only by the ByRef outputs.
        p_NumDigits = 0

        p_NumberFormattingString = Trim(p_NumberFormattingString)

        Select Case p_NumberFormattingString
            Case "yyyy"
                p_FormatStyle = NumberFormatStyle.DateYear
            Case "d"
                p_FormatStyle = NumberFormatStyle.DateDay
            Case "g"
                p_FormatStyle = NumberFormatStyle.DateMinutes
            Case "G"
                p_FormatStyle = NumberFormatStyle.DateSeconds

            Case Else
                If Len(p_NumberFormattingString) = 2 Then
                    Select Case Mid(p_NumberFormattingString, 1, 1)
                        Case "F", "N"
                            p_FormatStyle = NumberFormatStyle.Fixed
                        ' Upper-case C is currency only when the cell allows it, while lower-case
                        ' c is always currency. DetermineCategory applies the same split.
                        Case "C"
                            p_FormatStyle = NumberFormatStyle.CurrencyWhenApplicable
                        Case "c"
                            p_FormatStyle = NumberFormatStyle.CurrencyAlways
                        Case Else
                            p_FormatStyle = NumberFormatStyle.General
                    End Select

                    ' Only the single second character is read, so digit counts are limited to 0
                    ' to 9.
                    If IsNumeric(Mid(p_NumberFormattingString, 2, 1)) Then _
                                            p_NumDigits = CInt(Mid(p_NumberFormattingString, 2, 1))
                End If
        End Select

        Return False
    End Function

    Friend Sub New(ByVal p_Visible As Boolean, ByVal p_InterfaceName As String, ByVal p_IsDateBasedFormat As Boolean)
        m_Visible = p_Visible
        m_InterfaceName = p_InterfaceName
        m_IsDateBasedFormat = p_IsDateBasedFormat
        ' The category starts as Automatic even for a date-based format. It becomes Date_ only
        ' when a setter runs DetermineCategory.
        m_Category = NumberFormatCategory.Automatic
        m_FormattingIsAutomatic = True
        m_FormattingString = ""
        m_CurrencySymbol = "$"
        m_CurrencySymbolAfterText = False
        m_CurrencySymbolExcelFormat = "$"
        m_ExcelCellNumberFormat = ""
        m_ExcelCellHasCurrencyFormat = False
        m_ExcelCellHasPercentageFormat = False
    End Sub

    Public Property Visible() As Boolean
        Get
            Return m_Visible
        End Get
        Set(ByVal value As Boolean)
            m_Visible = value
        End Set
    End Property

    Public ReadOnly Property InterfaceName() As String
        Get
            Return m_InterfaceName
        End Get
    End Property

    Public ReadOnly Property Category() As NumberFormatCategory
        Get
            Return m_Category
        End Get
    End Property
    ''' <summary>
    ''' Date formats are always Date_, and automatic formats take their category from the Excel
    ''' cell. A manual "c..." string is always Currency. A manual "C..." string is Currency only
    ''' when there is no cell format or the cell itself is currency. For example, "C2" on a cell
    ''' formatted "0.00%" yields Automatic, and FormatValue_Manual then prints it as N2 with no
    ''' symbol.
    ''' </summary>
    Private Function DetermineCategory() As NumberFormatCategory
        If m_IsDateBasedFormat Then
            Return NumberFormatCategory.DateValue
        ElseIf m_FormattingIsAutomatic Then
            If m_ExcelCellHasCurrencyFormat Then
                Return NumberFormatCategory.Currency
            ElseIf m_ExcelCellHasPercentageFormat Then
                Return NumberFormatCategory.Percentage
            Else
                Return NumberFormatCategory.Automatic
            End If
        Else
            'Non-automatic.

            If m_FormattingString = "" Then
                Return NumberFormatCategory.Automatic
            ElseIf m_FormattingString.StartsWith("c") Then
                Return NumberFormatCategory.Currency
            ElseIf m_FormattingString.StartsWith("C") Then
                If m_ExcelCellNumberFormat = "" Or m_ExcelCellHasCurrencyFormat Then
                    Return NumberFormatCategory.Currency
                Else
                    Return NumberFormatCategory.Automatic
                End If
            Else
                Return NumberFormatCategory.Automatic
            End If
        End If
    End Function

    Public Property FormattingIsAutomatic() As Boolean
        Get
            Return m_FormattingIsAutomatic
        End Get
        Set(ByVal value As Boolean)
            ' Switching to automatic discards the manual string. Switching to manual keeps an
            ' empty string until FormattingString is set.
            If value <> m_FormattingIsAutomatic Then
                m_FormattingIsAutomatic = value
                If m_FormattingIsAutomatic Then
                    m_FormattingString = ""
                End If
                m_Category = DetermineCategory()
            End If
        End Set
    End Property

    Public Property FormattingString() As String
        Get
            Return m_FormattingString
        End Get
        Set(ByVal value As String)
            '------------------------------------------------------------------
            'Need to replace F with N because the default rounding algorithm
            'for "F" has been improperly implemented at MS.  Without this step,
            '-3.5 would display with a format of "F0" as -3, while -2.5 would
            'display as -2.  With "F0" the achieved behaviors are implemented
            'according to our desired behavior, as N, E, and C are.
            '------------------------------------------------------------------
            value = StringUtilities.SafeReplace(value, "F", "N")

            ' Setting any string, even an empty one, makes the format manual. An empty manual
            ' string is still formatted by FormatDistributedValue, but the cell's currency and
            ' percentage are ignored.
            m_FormattingIsAutomatic = False
            m_FormattingString = value
            m_Category = DetermineCategory()
        End Set
    End Property

    Friend ReadOnly Property FormattingStringForSerialization() As String
        Get
            ' Stored strings carry F where the in-memory string has N, and the FormattingString
            ' setter turns them back into N on load. So "N2" is saved as "F2" and restored as
            ' "N2".
            Return StringUtilities.SafeReplace(m_FormattingString, "N", "F")
        End Get
    End Property

    Public ReadOnly Property CurrencySymbol() As String
        Get
            Return m_CurrencySymbol
        End Get
    End Property
    Public Property ExcelCellNumberFormat() As String
        Get
            Return m_ExcelCellNumberFormat
        End Get
        Set(ByVal value As String)
            ' The cell format is reparsed only on a real change, so setting the same text keeps
            ' the derived symbol fields. The category is recomputed afterwards because it depends
            ' on those fields.
            If Not value = m_ExcelCellNumberFormat Then
                ChangeExcelCellNumberFormat(value)
                m_Category = DetermineCategory()
            End If
        End Set
    End Property

    Public Function FormatValue(ByVal p_Value As Double, Optional ByVal p_RangeScale As Double = -1, _
                                Optional p_AutomaticNumberFormat As String = "") As String
        ' Non-finite values are handled before any format is applied, so NaN and infinities never
        ' reach FromOADate or a .NET format string.
        If Double.IsNaN(p_Value) Then
            Return "N/A"
        ElseIf Double.IsPositiveInfinity(p_Value) Then
            Return "+" & ChrW(&H221E) '"+∞"
        ElseIf Double.IsNegativeInfinity(p_Value) Then
            Return "−" & ChrW(&H221E) '"−∞"
        ElseIf m_FormattingIsAutomatic Then
            ' A grid-supplied format takes precedence over anything derived from the Excel cell.
            If p_AutomaticNumberFormat <> "" Then
                'Grid auto number format
                Return p_Value.ToString(p_AutomaticNumberFormat)
            Else
                Return FormatValue_Automatic(p_Value, p_RangeScale)
            End If
        Else
            Return FormatValue_Manual(p_Value, p_RangeScale)
        End If
    End Function
    Private Function FormatValue_Automatic(ByVal p_Value As Double, ByVal p_RangeScale As Double) As String
        If m_IsDateBasedFormat Then
            Return FormatUtil.FormatDistributedValue(p_Value, p_RangeScale, NumberFormatCategory.DateValue, Language.English, True, "$", False)
        ElseIf Not m_ExcelCellHasCurrencyFormat Then
            Dim p_NFCategory As NumberFormatCategory = CType(IIf(m_ExcelCellHasPercentageFormat, NumberFormatCategory.Percentage, NumberFormatCategory.Automatic), NumberFormatCategory)
            Return FormatUtil.FormatDistributedValue(p_Value, p_RangeScale, p_NFCategory, Language.English, True, "$", False)
        ElseIf m_CurrencySymbolAfterText Then
            Return FormatUtil.FormatDistributedValue(p_Value, p_RangeScale, NumberFormatCategory.Automatic, Language.English, True, "$", False) & m_CurrencySymbol
        ElseIf p_Value < 0 Then
            Return "-" & m_CurrencySymbol & FormatUtil.FormatDistributedValue(Math.Abs(p_Value), p_RangeScale, NumberFormatCategory.Automatic, Language.English, True, "$", False)
        Else
            Return m_CurrencySymbol & FormatUtil.FormatDistributedValue(Math.Abs(p_Value), p_RangeScale, NumberFormatCategory.Automatic, Language.English, True, "$", False)
        End If
    End Function
    Private Function FormatValue_Manual(ByVal p_Value As Double, ByVal p_RangeScale As Double) As String
        If m_IsDateBasedFormat Then
            ' The value is read as an OLE Automation date, and values outside that range make
            ' FromOADate throw.
            Return DateTime.FromOADate(p_Value).ToString(m_FormattingString)
        Else
            'Not date.
            Dim SFormattedValue As String

            If m_FormattingString = "" Then
                SFormattedValue = FormatUtil.FormatDistributedValue(p_Value, p_RangeScale, NumberFormatCategory.Automatic, Language.English, True, "$", False)
            ElseIf m_FormattingString.StartsWith("C", StringComparison.InvariantCultureIgnoreCase) Then
                'Cap C does not work with number format in graph properties; Handle currency format.
                Dim strFormatString As String = Replace(m_FormattingString, "C", "N", 1, -1, CompareMethod.Text)
                ' Every C or c has been turned into N without regard to case, so "c2" and "C2"
                ' both format as "N2" and the symbol is added by hand below. When the category is
                ' not Currency, as for "C" on a non-currency cell, no symbol is added.
                If m_Category <> NumberFormatCategory.Currency Then
                    SFormattedValue = p_Value.ToString(strFormatString)
                ElseIf m_CurrencySymbolAfterText Then
                    SFormattedValue = p_Value.ToString(strFormatString) + m_CurrencySymbol
                ElseIf p_Value < 0 Then
                    SFormattedValue = "-" + m_CurrencySymbol & Math.Abs(p_Value).ToString(strFormatString)
                Else
                    SFormattedValue = m_CurrencySymbol & Math.Abs(p_Value).ToString(strFormatString)
                End If
            Else
                SFormattedValue = p_Value.ToString(m_FormattingString)
            End If

            Return SFormattedValue
        End If
    End Function
    Public Function FormatValueWithAlternateFormat(ByVal p_Value As Double, ByVal p_AlternateFormat As String) As String
        Dim SFormattedValue As String

        If Double.IsNaN(p_Value) Then
            SFormattedValue = "N/A"
        ElseIf Double.IsPositiveInfinity(p_Value) Then
            SFormattedValue = "+" & ChrW(&H221E)
        ElseIf Double.IsNegativeInfinity(p_Value) Then
            SFormattedValue = "−" & ChrW(&H221E)
        Else
            ' Only the first character selects the branch, and the match is case-sensitive, so
            ' "c2" goes to the .NET format string unchanged. The rest of the string follows "N":
            ' under a US culture, "C2" formats 1234.5 as "$1,234.50".
            Select Case Left(p_AlternateFormat, 1)
                Case "C"
                    If m_CurrencySymbolAfterText Then
                        SFormattedValue = p_Value.ToString("N" & Mid(p_AlternateFormat, 2)) + m_CurrencySymbol
                    Else
                        Dim SNormalyFormattedValue As String = p_Value.ToString("N" & Mid(p_AlternateFormat, 2))
                        ' The sign is moved in front of the symbol by stripping the leading "-"
                        ' from the N output.
                        If SNormalyFormattedValue.StartsWith("-") Then
                            SFormattedValue = "-" + m_CurrencySymbol + SNormalyFormattedValue.Substring(1)
                        Else
                            SFormattedValue = m_CurrencySymbol + SNormalyFormattedValue
                        End If
                    End If

                Case "P"
                    ' Percentages are scaled and suffixed by hand, so 0.125 with "P1" gives
                    ' "12.5%".
                    SFormattedValue = (100 * p_Value).ToString("N" & Mid(p_AlternateFormat, 2)) + "%"

                Case Else
                    SFormattedValue = p_Value.ToString(p_AlternateFormat)
            End Select
        End If

        Return SFormattedValue
    End Function
    ''' <summary>
    ''' Every derived field is reset before parsing, so a cell format without currency or percentage
    ''' clears whatever an earlier format set. For example, "[$€-407]0.00" gives the symbol "€"
    ''' placed before the number and the Excel form "[$€-407]".
    ''' </summary>
    Public Sub ChangeExcelCellNumberFormat(ByVal p_ExcelCellNumberFormat As String)
        '----------------------------------------------------------------------
        'This function initializes variables that relate to formatting based
        'on Excel cell number formatting.
        '
        'Note: As of this writing, the Excel library determines the character
        'in a number format string that represents the currency symbol.  Here
        'we are changing that character into the utf string that represents it
        'in order to prevent localization issues.  (The value returned by the
        'CurrencyFormat property is whatever the computer happens to be using
        'when Excel is running.)  However, we are not making the reciprocal
        'transformation.  We will only need the symbol extension string retrieved
        'below in contexts where only wild cards are made or if the target procees
        'is a direct Excel interaction (e.g. saving the workbook or even, we hope
        'building a number format string for the grid).
        '----------------------------------------------------------------------
        m_CurrencySymbol = "$"
        m_CurrencySymbolAfterText = False
        m_CurrencySymbolExcelFormat = "$"
        m_ExcelCellHasCurrencyFormat = False
        m_ExcelCellHasPercentageFormat = False

        p_ExcelCellNumberFormat = Trim(p_ExcelCellNumberFormat)
        m_ExcelCellNumberFormat = p_ExcelCellNumberFormat

        If m_ExcelCellNumberFormat = "" Then Return

        ' Formats containing "\" (other than one escaping "$"), or a condition such as "[>100]",
        ' are not interpreted and keep the reset defaults.
        If (m_ExcelCellNumberFormat.Contains("\") AndAlso Not m_ExcelCellNumberFormat.Contains("\$")) OrElse _
                m_ExcelCellNumberFormat.Contains(">") OrElse _
                    m_ExcelCellNumberFormat.Contains("<") Then
            'Bail.
            Exit Sub
        End If

        '----------------------------------------------------------------------
        'Check if the cell is formatted as percentage or currency.
        '----------------------------------------------------------------------
        Dim NumberFormatPositivesSection As String = m_ExcelCellNumberFormat
        ' Only the first (positive-number) section of a multi-section format is examined. A format
        ' starting with ";" has an empty first section and is left unclassified.
        Dim intIdx As Integer = NumberFormatPositivesSection.IndexOf(";")
        If intIdx = 0 Then
            Exit Sub
        ElseIf intIdx > 0 Then
            'Use the positives section.
            NumberFormatPositivesSection = NumberFormatPositivesSection.Substring(0, intIdx)
        End If

        ' Percentage is detected only when the positive section ends with "%", as in "0.00%".
        If NumberFormatPositivesSection.EndsWith("%") Then
            m_ExcelCellHasPercentageFormat = True
            Exit Sub
        End If

        Dim iCurrency As Integer
        ' Currency needs a "$" and at least one digit placeholder. Replacing "#" with "0" makes
        ' iCurrency the position of the first placeholder of either kind.
        If NumberFormatPositivesSection.Contains("$") Then
            'Handle case where localized format string is presented.
            'Note: This check does not insure proper localization (anticipate currency
            'symbol of non-local currency).
            NumberFormatPositivesSection = NumberFormatPositivesSection.Replace("#", "0")
            iCurrency = NumberFormatPositivesSection.IndexOf("0")
            If iCurrency >= 0 Then
                NumberFormatPositivesSection = NumberFormatPositivesSection.Replace("+", "")
                NumberFormatPositivesSection = NumberFormatPositivesSection.Replace("/", "")
                NumberFormatPositivesSection = NumberFormatPositivesSection.Replace("(", "")
                NumberFormatPositivesSection = NumberFormatPositivesSection.Replace(")", "")
                NumberFormatPositivesSection = NumberFormatPositivesSection.Replace(" ", "")
                NumberFormatPositivesSection = NumberFormatPositivesSection.Replace("*", "")
                NumberFormatPositivesSection = NumberFormatPositivesSection.Replace("?", "")

                '----------------------------------------------------------------------
                'Here we would like to be down to something like: ["/£]0.00["/£]
                'or [£]0.00, 0.00["/Fr"], 0.00["/FLEUR"], [ddmmyyyy]0.00[" blah "]
                ' 0.00"pts", etc.  Need to know which came before and which after.
                '----------------------------------------------------------------------
                intIdx = NumberFormatPositivesSection.IndexOf("[$")
                ' For "0.00 [$€-407]", iCurrency is 0 and the space is stripped, so "[$" is found
                ' at 4 and "€" is marked as following the number.
                If intIdx >= 0 Then
                    'Currency Bracket appears.  We ignore the particular color, if any,
                    'that comes after the symbol.
                    Dim jLim As Integer = NumberFormatPositivesSection.IndexOf("-", intIdx)
                    ' At least one character must lie between "[$" and "-". "[$-409]" carries no
                    ' symbol and is not treated as currency.
                    If jLim > intIdx + 2 Then
                        'Here we extract the currency symbol.
                        m_ExcelCellHasCurrencyFormat = True
                        m_CurrencySymbol = NumberFormatPositivesSection.Substring(intIdx + 2, jLim - intIdx - 2)
                        m_CurrencySymbolAfterText = intIdx > iCurrency
                        'We find the index of the closing bracket even if it appears
                        'before the opening symbol, because this index is used as a
                        'parameter determining how many characters we will copy at most.
                        jLim = NumberFormatPositivesSection.IndexOf("]", intIdx)
                        m_CurrencySymbolExcelFormat = NumberFormatPositivesSection.Substring(intIdx, jLim - intIdx + 1)
                    End If
                Else
                    'Handle case where non-localized format string is presented
                    'or Telerik grand total is present, without brackets.
                    intIdx = NumberFormatPositivesSection.IndexOf("$")
                    ' A bare "$" always marks currency. A "$" enclosed in quotes or preceded by
                    ' "\" keeps the literal dollar with the Excel form "[$$-409]". Any other "$"
                    ' takes the current culture's symbol.
                    If intIdx >= 0 Then
                        'Insure presence of currency character does not come from
                        'some multi-character symbol like "R$"
                        m_ExcelCellHasCurrencyFormat = True
                        If intIdx > 0 And intIdx < Len(NumberFormatPositivesSection) - 1 AndAlso
                            (NumberFormatPositivesSection.Chars(intIdx - 1) = """"c And
                             NumberFormatPositivesSection.Chars(intIdx + 1) = """"c Or
                             NumberFormatPositivesSection.Chars(intIdx - 1) = "\") Then
                            'Telerek grand total configuration incorrectly interprets
                            '"\" as alternative to quotes.
                            m_CurrencySymbol = "$"
                            m_CurrencySymbolExcelFormat = "[$$-409]"
                        Else
                            m_CurrencySymbol = NumberFormatInfo.CurrentInfo.CurrencySymbol
                        End If
                        m_CurrencySymbolAfterText = intIdx > iCurrency
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Maps a formatting string to an Excel number format: "F0" gives "0", "N2" gives "0.00", "E3"
    ''' gives "0.000E+00" and "P1" gives "0.0%". Unknown letters, and strings shorter than two
    ''' characters other than the date specifiers, give "".
    ''' </summary>
    Public Function ConvertNumberFormatToExcelFormat(ByVal p_NumberFormattingString As String, _
                                                     ByVal p_LocalFormatRequired As Boolean) As String

        '----------------------------------------------------------------------
        'This function turns a PDT-expected number formatting string into
        'a string that can be used by the EXCEL formatting function.
        '
        'Notes:
        '(1) This function is built to be compatible with the Basic library
        'functions that set and get number format strings from user-interface
        'controls.  (The global standard in non-specific contexts for advanced
        'users is standard .net strings.)  Standard .net formatting strings
        'are more numerous and cumbersome than the Galvator format strings.
        '(2) DANGER.  Do NOT expect the EXCEL library to know formats for
        'currencies other than localized USD.  It will incorrectly interpret
        'the currency symbol of the language tree top and return that symbol
        'to the controls, not the one that was passed.  Thus, if you pass a
        'local format string you will get back a local format string.
        '(3) .net changes the way format strings like "#,##0" are handled,
        'thus we must convert strings like this into numeric characters
        'The new behavior we are replicating is the one we see.  We don't know
        'if international language versions would apply.
        '(4) According to Excel and the current implementation of our programs,
        'Excel does not accept variation to the rounding method so we use the
        'standard banker's rounding algorithm.
        '----------------------------------------------------------------------

        Dim SDecimalSeparator As String = If(p_LocalFormatRequired, g_Context.ExcelLocalization.DecimalSeparator, ".")

        If p_NumberFormattingString = "" Then
            Return ""
        ElseIf p_NumberFormattingString = "yyyy" Then
            Return "yyyy"
        ElseIf p_NumberFormattingString = "d" Then
            Return "m/d/yyyy"
        ElseIf p_NumberFormattingString = "g" Then
            Return "m/d/yyyy h:mm"
        ElseIf p_NumberFormattingString = "G" Then
            Return "m/d/yyyy h:mm:ss"
        ElseIf Len(p_NumberFormattingString) < 2 Then
            Return ""
        End If

        '----------------------------------------------------------------------
        'If reach statement below, then numberFormattingString is in standard
        '.net format like "F2" or "P".
        '----------------------------------------------------------------------
        Dim SMain As String, SNumDecimals As String, SNumDigitsAfterDecimal As Integer
        SMain = Left(p_NumberFormattingString, 1)
        SNumDecimals = Mid(p_NumberFormattingString, 2, 1)

        ' Upper-case C is exported as currency only when the cell is currency. Otherwise it
        ' becomes a plain number, so "C2" on a plain cell gives "0.00".
        If SMain = "C" Then
            If m_ExcelCellHasCurrencyFormat Then
                SMain = "c"
            Else
                SMain = "N"
            End If
        End If

        ' A "-" or "+" in the digit position asks for a variable number of decimals, so "P-" gives
        ' "0.0#########%". N and F have no such form and give "".
        If SNumDecimals = "-" Or SNumDecimals = "+" Then
            Select Case UCase(SMain)
                Case "E"
                    Return String.Format("0{0}0###E+00", SDecimalSeparator)
                Case "N", "F"
                    Return ""
                Case "P"
                    Return String.Format("0{0}0#########%", SDecimalSeparator)
                Case "C"
                    If m_CurrencySymbolAfterText Then
                        Return String.Format("0{0}0########## ", SDecimalSeparator) & m_CurrencySymbolExcelFormat
                    Else
                        Return m_CurrencySymbolExcelFormat & String.Format(" 0{0}0##########", SDecimalSeparator)
                    End If
                Case Else
                    Return ""
            End Select
        Else
            ' A non-digit second character makes CInt fail. The error becomes -1, which falls
            ' through to the empty result.
            On Error Resume Next
            SNumDigitsAfterDecimal = CInt(SNumDecimals)
            If Err.Number <> 0 Then SNumDigitsAfterDecimal = -1
            On Error GoTo 0

            If SNumDigitsAfterDecimal >= 0 Then
                Dim StandardFormatWithoutCurrencySymbol As String
                If SNumDigitsAfterDecimal = 0 Then
                    StandardFormatWithoutCurrencySymbol = "0"
                Else
                    StandardFormatWithoutCurrencySymbol = String.Format("0{0}", SDecimalSeparator) & StrDup(SNumDigitsAfterDecimal, "0")
                End If

                Select Case UCase(SMain)
                    Case "E"
                        Return StandardFormatWithoutCurrencySymbol & "E+00"
                    Case "N", "F"
                        Return StandardFormatWithoutCurrencySymbol
                    Case "P"
                        Return StandardFormatWithoutCurrencySymbol & "%"
                    Case "C"
                        If m_CurrencySymbolAfterText Then
                            Return StandardFormatWithoutCurrencySymbol & " " & m_CurrencySymbolExcelFormat
                        Else
                            ' For example, "c2" after the cell format "[$€-407]0.00" gives
                            ' "[$€-407] 0.00".
                            Return m_CurrencySymbolExcelFormat & " " & StandardFormatWithoutCurrencySymbol
                        End If
                    Case Else
                        Return ""
                End Select
            End If
        End If

        ConvertNumberFormatToExcelFormat = ""
    End Function
#Region "Member Variables"
    Private m_Visible As Boolean
    Private m_InterfaceName As String
    Private m_IsDateBasedFormat As Boolean
    Private m_Category As NumberFormatCategory
    Private m_FormattingIsAutomatic As Boolean
    Private m_FormattingString As String
    Private m_CurrencySymbol As String
    Private m_CurrencySymbolAfterText As Boolean
    Private m_CurrencySymbolExcelFormat As String
    Private m_ExcelCellNumberFormat As String
    Private m_ExcelCellHasCurrencyFormat As Boolean
    Private m_ExcelCellHasPercentageFormat As Boolean
#End Region
End Class

''' <summary>
''' Holds the graph's four statistic number formats and the shared automatic switch, and saves and
''' loads them.
''' </summary>
Friend Class GraphNumberFormatter
    Friend Sub New(ByVal p_StatisticXDimensioned As NumberFormat, ByVal p_StatisticYDimensioned As NumberFormat, _
                   ByVal p_StatisticDimensionless As NumberFormat, ByVal p_StatisticDate As NumberFormat, _
                   ByVal gr As GraphReader)

        ' Missing formats are replaced by invisible defaults. Only the fourth, in slot 3, is
        ' date-based.
        If p_StatisticXDimensioned Is Nothing Then : p_StatisticXDimensioned = New NumberFormat(False, "", False) : End If
        If p_StatisticYDimensioned Is Nothing Then : p_StatisticYDimensioned = New NumberFormat(False, "", False) : End If
        If p_StatisticDimensionless Is Nothing Then : p_StatisticDimensionless = New NumberFormat(False, "", False) : End If
        If p_StatisticDate Is Nothing Then : p_StatisticDate = New NumberFormat(False, "", True) : End If

        m_NumberFormats(0) = p_StatisticXDimensioned
        m_NumberFormats(1) = p_StatisticYDimensioned
        m_NumberFormats(2) = p_StatisticDimensionless
        m_NumberFormats(3) = p_StatisticDate

        m_Automatic = True 'Will be changed during startup viz display settings.

        ' Saved formats are read only when a reader is supplied and it finds a number-format
        ' offset. Otherwise the defaults above stand.
        If gr IsNot Nothing AndAlso gr.SeekOffset(OffsetTableItem.NumberFormats) Then Deserialize(gr)
    End Sub

    Friend Sub Serialize(ByVal gw As GraphWriter)
        gw.WriteCurrentOffset(OffsetTableItem.NumberFormats)

        ' Layout is the automatic flag, an entry count, that many formatting strings, then that
        ' many Excel cell formats. Deserialize reads them back in this order.
        gw.Write(m_Automatic)

        gw.Write(CByte(4))
        gw.Write(m_NumberFormats(0).FormattingStringForSerialization)
        gw.Write(m_NumberFormats(1).FormattingStringForSerialization)
        gw.Write(m_NumberFormats(2).FormattingStringForSerialization)
        gw.Write(m_NumberFormats(3).FormattingStringForSerialization)
        gw.Write(m_NumberFormats(0).ExcelCellNumberFormat)
        gw.Write(m_NumberFormats(1).ExcelCellNumberFormat)
        gw.Write(m_NumberFormats(2).ExcelCellNumberFormat)
        gw.Write(m_NumberFormats(3).ExcelCellNumberFormat)
    End Sub
    Private Sub Deserialize(ByVal gr As GraphReader)
        ' Assigned directly rather than through the setter, because every format is reset from
        ' this flag at the end.
        m_Automatic = gr.ReadBoolean

        Dim nentries As Integer = gr.ReadByte
        ' Setting FormattingString marks each format manual. When the saved flag is True, the
        ' final loop makes them automatic again and clears the strings just read.
        If nentries >= 1 Then m_NumberFormats(0).FormattingString = gr.ReadString
        If nentries >= 2 Then m_NumberFormats(1).FormattingString = gr.ReadString
        If nentries >= 3 Then m_NumberFormats(2).FormattingString = gr.ReadString
        If nentries >= 4 Then m_NumberFormats(3).FormattingString = gr.ReadString

        ' Entries beyond four are read and discarded so the stream stays aligned. Fewer than four
        ' leave the remaining formats untouched.
        For i As Integer = 5 To nentries
            gr.ReadString()
        Next i

        ' Excel cell formats are present only from reader version 1007.
        If gr.Version >= 1007 Then
            If nentries >= 1 Then m_NumberFormats(0).ExcelCellNumberFormat = gr.ReadString
            If nentries >= 2 Then m_NumberFormats(1).ExcelCellNumberFormat = gr.ReadString
            If nentries >= 3 Then m_NumberFormats(2).ExcelCellNumberFormat = gr.ReadString
            If nentries >= 4 Then m_NumberFormats(3).ExcelCellNumberFormat = gr.ReadString

            For i As Integer = 5 To nentries
                gr.ReadString()
            Next i
        End If

        'Addition November 2007 to insure that changed number formats are reflected in
        'case that graph is bound to a live source.
        m_NumberFormats(0).FormattingIsAutomatic = m_Automatic
        m_NumberFormats(1).FormattingIsAutomatic = m_Automatic
        m_NumberFormats(2).FormattingIsAutomatic = m_Automatic
        m_NumberFormats(3).FormattingIsAutomatic = m_Automatic
    End Sub
    Friend Sub RestoreDefaults()
        ' This goes through the property, so the per-format flags are forced automatic only when
        ' the graph switches from manual.
        Automatic = True
    End Sub

    Default Public ReadOnly Property Item(ByVal p_WhichFormat As NumberFormatUsage) As NumberFormat
        Get
            ' The NumberFormatUsage value is used directly as the array index.
            Return m_NumberFormats(p_WhichFormat)
        End Get
    End Property

    Public ReadOnly Property HasVisibleFormats() As Boolean
        Get
            If m_NumberFormats(0).Visible Then
                Return True
            ElseIf m_NumberFormats(1).Visible Then
                Return True
            ElseIf m_NumberFormats(2).Visible Then
                Return True
            ElseIf m_NumberFormats(3).Visible Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Public Property Automatic() As Boolean
        Get
            Return m_Automatic
        End Get
        Set(ByVal value As Boolean)
            ' Turning automatic on forces all four formats automatic and discards their manual
            ' strings. Turning it off leaves each format as it is.
            If m_Automatic <> value Then
                m_Automatic = value
                If m_Automatic Then
                    m_NumberFormats(0).FormattingIsAutomatic = True
                    m_NumberFormats(1).FormattingIsAutomatic = True
                    m_NumberFormats(2).FormattingIsAutomatic = True
                    m_NumberFormats(3).FormattingIsAutomatic = True
                End If
            End If
        End Set
    End Property

#Region "Member Variables"
    Private Const NUM_NUMBER_FORMATS As Integer = 5
    Private m_Automatic As Boolean
    ''' <summary>
    ''' Slots 0 to 3 hold the X-dimensioned, Y-dimensioned, dimensionless and date formats, and
    ''' serialization depends on this order.
    ''' </summary>
    Private m_NumberFormats(NUM_NUMBER_FORMATS - 1) As NumberFormat
#End Region
End Class
