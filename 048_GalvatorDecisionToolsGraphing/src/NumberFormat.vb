Imports Galvator.DecisionTools.Core

''' <summary>
''' This class stores settins for numeric formatting. NumberFormat objects are used to specify formatting for
''' both numeric and date-based values.
''' </summary>
''' <remarks></remarks>
Friend Class NumberFormat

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

	''' <summary>
	''' Recognizes only the date specifiers yyyy, d, g and G, plus two-character forms whose first
	''' character is the style and second the digit count. Worked: "N2" gives Fixed with 2 digits,
	''' "c0" gives CurrencyAlways with 0, and "N10" (three characters) gives General with 0.
	''' </summary>
	Public Shared Function ParseNumberFormat(ByVal p_NumberFormattingString As String, ByRef p_FormatStyle As NumberFormatStyle, _
	Optional ByRef p_NumDigits As Integer = 0) As Boolean

		'   *********************************************************************************************
		'   *                                                                                           *
		'   *  THIS ROUTINE IS ONLY MEANT TO PARSE THE AUTOMATIC NUMBER FORMATS. IT WILL NOT WORK FOR   *
		'   *  PARSING NUMBER FORMATS IN EXCEL VIEWS, WHERE MANY MORE TYPES OF NUMBER FORMATTING        *
		'   *  OPTIONS ARE POSSIBLE. IN A PINCH, YOU COULD USE A NUMBER FORMATTER OBJECT AND CHECK      *
		'   *  ITS CATEGORY USING THE REGULAR FUNCTION CALL.                                            *
		'   *                                                                                           *
		'   *********************************************************************************************
		p_FormatStyle = NumberFormatStyle.General
		' Outputs are reset first, so unrecognized input leaves General with 0 digits.
		p_NumDigits = 0

		'first trim
		p_NumberFormattingString = Trim(p_NumberFormattingString)

		' Exact match. Other capitalizations fall through to the two-character rule.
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
				If Len(p_NumberFormattingString) <> 2 Then Exit Function

				'second char is a num digits spec
				Select Case Mid(p_NumberFormattingString, 1, 1)
					Case "F", "N"
						p_FormatStyle = NumberFormatStyle.Fixed
					Case "C"
						p_FormatStyle = NumberFormatStyle.CurrencyWhenApplicable
					Case "c"
						p_FormatStyle = NumberFormatStyle.CurrencyAlways
					Case Else
						p_FormatStyle = NumberFormatStyle.General
				End Select

				' A non-digit second character such as "-" or "+" leaves the digit count at 0.
				If IsNumeric(Mid(p_NumberFormattingString, 2, 1)) Then p_NumDigits = CInt(Mid(p_NumberFormattingString, 2, 1))
		End Select
		Return True
	End Function

	''' <summary>
	''' New formats start automatic and General, with "$" as the symbol and no Excel cell format.
	''' </summary>
	Friend Sub New(ByVal p_Visible As Boolean, ByVal p_InterfaceName As String, ByVal p_IsDateBasedFormat As Boolean)
		MyBase.New()

		m_Visible = p_Visible
		m_InterfaceName = p_InterfaceName
		m_IsDateBasedFormat = p_IsDateBasedFormat
		m_Category = NumberFormatCategory.General
		m_FormattingIsAutomatic = True
		m_FormattingString = ""
		m_CurrencySymbol = "$"
		m_CurrencySymbolAfterText = False
		m_CurrencySymbolExcelFormat = "$"
		m_ExcelCellNumberFormat = ""
		m_ExcelCellHasCurrencyFormat = False
		m_ExcelCellHasPercentageFormat = False
	End Sub

    ''' <summary>
    ''' Gets or sets the visibility of the format.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Visible() As Boolean
		Get
			Return m_Visible
		End Get
		Set(ByVal value As Boolean)
			m_Visible = value
		End Set
	End Property

    ''' <summary>
    ''' Gets the interface name.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property InterfaceName() As String
        Get
            Return m_InterfaceName
        End Get
    End Property

    ''' <summary>
    ''' Gets the formatting category.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property Category() As NumberFormatCategory
        Get
            Return m_Category
        End Get
    End Property

    Private Function DetermineCategory() As NumberFormatCategory
        '   if this number format is used for displaying dates, then the category
        '   is always date
        If m_IsDateBasedFormat Then Return NumberFormatCategory.Date

        ' Percentage is reachable only in automatic mode. A currency cell format takes precedence
        ' over a percentage one.
        If m_FormattingIsAutomatic Then
            If m_ExcelCellHasCurrencyFormat Then
                Return NumberFormatCategory.Currency
            ElseIf m_ExcelCellHasPercentageFormat Then
                Return NumberFormatCategory.Percentage
            Else
                Return NumberFormatCategory.General
            End If
        Else
            '   for a dimensionless type do not accept a currency format
            '   a currency-family category (c or C) numeric formatting string is not valid.
            '   treat this as a general format instead - this should not normally happen, as currency
            '   format should not have been allowed to be set for a type that is not dimensioned.
            '   However PSI _Date tyhpes are an exception - this is only used as a format to 
            '   display dates as if they were managed values, so it can't be considered as a
            '   currency type.
            If m_FormattingString = "" Then
                '   an empty self-determined formatity is allowed for either dimensioned or
                '   dimensionless types, and is considered general
                Return NumberFormatCategory.General
            ElseIf m_FormattingString.StartsWith("c") Then '   the use of lower case is not allowed in any category
                Return NumberFormatCategory.Currency
            ElseIf m_FormattingString.StartsWith("C") Then
                If m_ExcelCellNumberFormat = "" Or m_ExcelCellHasCurrencyFormat Then
                    '   with no number format (indicated by empty excel cell number format) the 
                    '   formatting will be considered currency (note, this is different from an
                    '   empty format - with no format, the formatting will be automatic.)
                    '   if the excel cell has a currency format that is recognized, then the
                    '   category is also currency - even if the manual formatting string is 
                    '   something other than currency.
                    Return NumberFormatCategory.Currency
                Else
                    '  otherwise if the excel cell has a non currency number format, it is
                    '  considered to be general
                    Return NumberFormatCategory.General
                End If
            Else
                '   any number format that is not either percentage, currency, or date is
                '   considered general
                Return NumberFormatCategory.General
            End If
        End If
    End Function

    ''' <summary>
    ''' Gets or sets whether the formatting is automatic or not.
    ''' </summary>
    ''' <value><c>True</c> if automatic, <c>false</c> if manual.</value>
    ''' <returns><c>True</c> if automatic, <c>false</c> if manual.</returns>
    ''' <remarks></remarks>
    Public Property FormattingIsAutomatic() As Boolean
        Get
            Return m_FormattingIsAutomatic
        End Get
        Set(ByVal p_Automatic As Boolean)
            ' Switching to automatic discards the manual string. In manual mode an empty string
            ' counts as General.
            If p_Automatic <> m_FormattingIsAutomatic Then
                m_FormattingIsAutomatic = p_Automatic
                If m_FormattingIsAutomatic Then m_FormattingString = ""
                m_Category = Me.DetermineCategory
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or saves the formatting string used to format a number.
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Property FormattingString() As String
		Get
			Return m_FormattingString
		End Get
		Set(ByVal value As String)
			'   a treat "F" as "N", as they are identical
			value = StringUtilities.SafeReplace(value, "F", "N")

			' Every set switches to manual, even for an empty or unchanged value, and recomputes
			' the category. Worked: "F2" is stored as "N2".
			m_FormattingIsAutomatic = False
			m_FormattingString = value
			m_Category = Me.DetermineCategory
		End Set
	End Property

	''' <summary>
	''' Writes "F" wherever the stored string has "N", e.g. "N2" is saved as "F2". Loading through
	''' FormattingString turns it back into "N2".
	''' </summary>
	Friend ReadOnly Property FormattingStringForSerialization() As String
		Get
			'   To preserve backwards compatibility, we store "F" instead of "N" in 
			'   serialization
			Return StringUtilities.SafeReplace(m_FormattingString, "N", "F")
		End Get
	End Property

    ''' <summary>
    ''' Gets the currency symbol used to display the number.
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public ReadOnly Property CurrencySymbol() As String
        Get
            Return m_CurrencySymbol
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the number format string from Excel.
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Property ExcelCellNumberFormat() As String
        Get
            Return m_ExcelCellNumberFormat
        End Get
        Set(ByVal p_ExcelCellNumberFormat As String)
            ' ChangeExcelCellNumberFormat does not update m_Category itself, so this recompute
            ' keeps Category in step; calling that method directly leaves Category as it was. The
            ' comparison is against the trimmed stored value, so a padded string reparses but
            ' gives the same result.
            If p_ExcelCellNumberFormat <> m_ExcelCellNumberFormat Then
                Me.ChangeExcelCellNumberFormat(p_ExcelCellNumberFormat)
                m_Category = Me.DetermineCategory
            End If
        End Set
    End Property

    ''' <summary>
    ''' Formats a number with respect to this <see cref="NumberFormat" />.
    ''' </summary>
    ''' <param name="p_Value">Value to convert to string.</param>
    ''' <param name="p_RangeScale">Distribution scale (or given the value).</param>
    ''' <param name="p_AutomaticNumberFormat">Automatic number format.</param>
    ''' <returns>String</returns>
    ''' <remarks></remarks>
    Public Function FormatValue(ByVal p_Value As Double, Optional ByVal p_RangeScale As Double = -1, _
    Optional ByVal p_AutomaticNumberFormat As String = "") As String
        ' Non-finite values are caught first, so they never reach ToString and never get a
        ' currency or percent sign.
        If Double.IsNaN(p_Value) Then Return "N/A"
        If Double.IsPositiveInfinity(p_Value) Then Return "+∞"
        If Double.IsNegativeInfinity(p_Value) Then Return "−∞"
        If m_FormattingIsAutomatic Then
            ' A caller-supplied format overrides everything in automatic mode, including the
            ' currency symbol and date handling.
            If p_AutomaticNumberFormat <> "" Then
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
            Return FormatDistributedValue(p_Value, p_RangeScale, NumberFormatMode.Date, PalLanguageID.English)
        Else
            ' Without a currency cell format the output has no symbol. When the symbol follows the
            ' text, the sign stays on the number. Otherwise the sign is placed ahead of the
            ' symbol, e.g. -12.5 with "$" gives "-$" followed by the formatted 12.5.
            If Not m_ExcelCellHasCurrencyFormat Then
                Return FormatDistributedValue(p_Value, p_RangeScale, _
                        CInt(IIf(m_ExcelCellHasPercentageFormat, NumberFormatMode.AutomaticPercentage, NumberFormatMode.AutomaticNumeric)), PalLanguageID.English)
            ElseIf m_CurrencySymbolAfterText Then
                Return FormatDistributedValue(p_Value, p_RangeScale, NumberFormatMode.AutomaticNumeric, PalLanguageID.English) & m_CurrencySymbol
            ElseIf p_Value < 0 Then
                Return "-" & m_CurrencySymbol & FormatDistributedValue(Math.Abs(p_Value), p_RangeScale, NumberFormatMode.AutomaticNumeric, PalLanguageID.English)
            Else
                Return m_CurrencySymbol & FormatDistributedValue(Math.Abs(p_Value), p_RangeScale, NumberFormatMode.AutomaticNumeric, PalLanguageID.English)
            End If

        End If
    End Function

    Private Function FormatValue_Manual(ByVal p_Value As Double, ByVal p_RangeScale As Double) As String
        ' Values are OLE Automation dates, e.g. 0 is 30 December 1899. Values outside the range
        ' FromOADate accepts throw ArgumentException.
        If m_IsDateBasedFormat Then
            'return the date using the dotNet method
            Return Date.FromOADate(p_Value).ToString(m_FormattingString)
        Else
            Dim ret As String
            Dim newFormattingString As String

            ' An empty manual string formats like automatic numeric output.
            If m_FormattingString = "" Then
                ret = FormatDistributedValue(p_Value, p_RangeScale, NumberFormatMode.AutomaticNumeric, PalLanguageID.English)
            ElseIf m_FormattingString.StartsWith("C", StringComparison.InvariantCultureIgnoreCase) Then
                'format as "N", etc
                newFormattingString = Replace(m_FormattingString, "C", "N", 1, -1, CompareMethod.Text)
                ' The test above ignores case, and the replacement maps both "C" and "c" to "N".
                ' When the category is not Currency, the number is printed with no symbol. Worked
                ' (en-US culture): -1234.5 with "C2" and "$" before the text gives "-$1,234.50".
                If m_Category <> NumberFormatCategory.Currency Then
                    ret = p_Value.ToString(newFormattingString)
                ElseIf m_CurrencySymbolAfterText Then
                    ret = p_Value.ToString(newFormattingString) & m_CurrencySymbol
                ElseIf p_Value < 0 Then
                    ret = "-" & m_CurrencySymbol & Math.Abs(p_Value).ToString(newFormattingString)
                Else
                    ret = m_CurrencySymbol & Math.Abs(p_Value).ToString(newFormattingString)
                End If
            Else
                'use the dotNet value.ToString method
                ret = p_Value.ToString(m_FormattingString)
            End If

            Return ret
        End If
    End Function

    ''' <summary>
    ''' Formats the value based on the included formatting string.
    ''' </summary>
    ''' <param name="p_Value">Value to format</param>
    ''' <param name="p_AlternateFormat">Format string</param>
    ''' <returns>Formatted string</returns>
    ''' <remarks></remarks>
    Public Function FormatValueWithAlternateFormat(ByVal p_Value As Double, ByVal p_AlternateFormat As String) As String
        'switch strategies depending on the sign of the value
        'originally used for formatting tickmarks
        If Double.IsNaN(p_Value) Then Return "N/A"
        If Double.IsPositiveInfinity(p_Value) Then Return "+∞"
        If Double.IsNegativeInfinity(p_Value) Then Return "−∞"

        Dim result As String
        ' Only a leading C or P is intercepted. The currency symbol is added whenever the format
        ' starts with C, whatever the category. Worked: 0.125 with "P1" gives "12.5%".
        If Left(p_AlternateFormat, 1) = "C" Then
            'use currency symbol
            If m_CurrencySymbolAfterText Then
                Return p_Value.ToString("N" & Mid(p_AlternateFormat, 2)) & m_CurrencySymbol
            Else
                result = p_Value.ToString("N" & Mid(p_AlternateFormat, 2))
                ' The sign is detected in the formatted text, so it moves ahead of the symbol only
                ' when the output actually starts with "-".
                If result.StartsWith("-") Then
                    Return "-" & m_CurrencySymbol & result.Substring(1)
                Else
                    Return m_CurrencySymbol & result
                End If
            End If
        ElseIf Left(p_AlternateFormat, 1) = "P" Then
            'use percent symbol
            Return (100 * p_Value).ToString("N" & Mid(p_AlternateFormat, 2)) & "%"
        Else
            'original format is being used
            Return p_Value.ToString(p_AlternateFormat)
        End If
    End Function

    ''' <summary>
    ''' Changes the number format to that specified in Excel.
    ''' </summary>
    ''' <param name="p_ExcelCellNumberFormat">Excel number format to use</param>
    ''' <remarks></remarks>
    Public Sub ChangeExcelCellNumberFormat(ByVal p_ExcelCellNumberFormat As String)

        'reset data
        m_CurrencySymbol = "$"
        ' Every derived field is reset before any early exit. An unrecognized format therefore
        ' leaves a plain state that is neither currency nor percentage.
        m_CurrencySymbolAfterText = False
        m_CurrencySymbolExcelFormat = "$"
        m_ExcelCellHasCurrencyFormat = False
        m_ExcelCellHasPercentageFormat = False

        p_ExcelCellNumberFormat = Trim(p_ExcelCellNumberFormat)
        ' The trimmed text is stored even when parsing stops early below.
        m_ExcelCellNumberFormat = p_ExcelCellNumberFormat

        If m_ExcelCellNumberFormat = "" Then Exit Sub

        'if it contains the backslash character (other than one escaping "$"), format it as a date.  We will always
        'display the full dd/mm/yyyy date and not concern ourselves with the specific excel 
        'date format settings in such cases.
        If m_ExcelCellNumberFormat.Contains("\") AndAlso Not m_ExcelCellNumberFormat.Contains("\$") Then Exit Sub

        'if it contains "<" or ">" assume it is some type of text format
        If m_ExcelCellNumberFormat.Contains(">") Then Exit Sub
        If m_ExcelCellNumberFormat.Contains("<") Then Exit Sub

        'if it is accounting or one of the other multi part rules, for now
        'we simply use the first comma-separated format, until we find a better way
        'to deal with this
        Dim nf As String = m_ExcelCellNumberFormat
        Dim pos As Integer = nf.IndexOf(";")
        ' A format starting with ";" has an empty first section and is treated as neither currency
        ' nor percentage. Worked: "0.00;(0.00)" is reduced to "0.00".
        If pos = 0 Then
            'if it is a default format, exit and do not set this number format
            'to currency.
            Exit Sub
        ElseIf pos > 0 Then
            'otherwise take the firs sub-format
            nf = nf.Substring(0, pos)
        End If

        'if it contains the "%" sign at the end, consider it a percentage number format
        'and exit.
        If nf.EndsWith("%") Then
            ' Only a "%" at the end of the first section counts, e.g. "0.0%". Percentage is
            ' checked before currency, so a section with a "$" and a trailing "%" is a percentage.
            m_ExcelCellHasPercentageFormat = True
            Exit Sub
        End If

        'exit if we cannot find a "$" formatting sign.  Note for now we assume that a 
        'format with no "$" symbol is simply a number format and we ignore it.
        If nf.Contains("$") = False Then Exit Sub

        'look for a narrow set of currency symbols, all of which must contain a digit
        'shoot an exception if one of the following characters is encountered... "\", "_", "%" 
        'excel does not escape the currency symbol - it just places a "\" at the end - you
        'must check that there is a "\" contiguous with the "$" in order to tell if it is a symbol or not
        nf = nf.Replace("#", "0")    'make sure skippers are converted to zeros to facilitate searching
        Dim pos1 As Integer
        ' Index of the first digit placeholder, taken after "#" became "0" and before the removals
        ' below. It is later compared with the symbol position to decide whether the symbol
        ' follows the number.
        Dim dollarPos As Integer = nf.IndexOf("0")
        If dollarPos < 0 Then Exit Sub   'no numeric digits found.  This excludes most external currency formatting - good!

        nf = nf.Replace("+", "")     'many currency formats are multi part - we will take out the + and - signs and look
        nf = nf.Replace("/", "")     'for the complete parenthetical set - this will cover payables and receivables formats,
        nf = nf.Replace("(", "")     'if we see any else, it is a currency format with a conditional subformat and we exit
        nf = nf.Replace(")", "")     'all other characters are meant literally so it doesn't matter if they appear twice.
        nf = nf.Replace(" ", "")
        nf = nf.Replace("*", "")     'multiple patterns not allowed in the same format. (as we know this is a currency format
        nf = nf.Replace("?", "")     'or we already would have shot out.

        'check for newer "[$ ... ]" format used in 2010
        pos = nf.IndexOf("[$")
        If pos >= 0 Then
            'pos1 is the start of the symbol followed by the style guide number.  Note that the symbol can have a dash in it, so the only
            'characters that are prohibited from appearing in the symbol are "_", "[", and "]" (everything else can and should be escaped with
            'a backslash - however we look for an unescaped "-" character, as this terminates the symbol and starts the style guide)
            pos1 = nf.IndexOf("-", pos)    'don't include anything before "[$" in our string index search
            ' A "[$" with no "-" after it, or with a "-" straight after it, is not treated as
            ' currency. The first "-" ends the symbol, so the symbol taken here never contains
            ' "-".
            If pos1 <= (pos + 2) Then Exit Sub
            m_ExcelCellHasCurrencyFormat = True
            ' Worked: "[$EUR-x]0.00" gives the symbol "EUR", placed before the number, with
            ' "[$EUR-x]" kept whole as the Excel currency token.
            m_CurrencySymbol = nf.Substring(pos + 2, pos1 - pos - 2)   'figure out the symbol
            'see if the dollar sign comes after the first digit before the style:
            m_CurrencySymbolAfterText = (pos > dollarPos)
            pos1 = nf.IndexOf("]", pos)
            m_CurrencySymbolExcelFormat = nf.Substring(pos, pos1 - pos + 1)
            Exit Sub
        End If

        'now look for the old format.  A missing "[" is the key indicator.  Digit is already checked.
        'from now on if we find a dollar sign, we are confident it is a currency symbol, if it is not
        'escaped by a "\" or enclosed in quotes.
        pos = nf.IndexOf("$")
        If pos < 0 Then Exit Sub   'this is a natural exit point for percentage and other non-specified formatting.
        ' From here, any "$" makes the cell a currency format.
        m_ExcelCellHasCurrencyFormat = True
        ' A "$" wrapped in double quotes, as in "$" quoted before 0.00, keeps "$" as the symbol
        ' with the fixed bracketed token. An unquoted "$" takes the symbol from the current
        ' culture, so the output depends on machine settings while the Excel token stays "$".
        If (pos > 0 And pos < Len(nf) - 1) AndAlso _
        (nf.Chars(pos - 1) = """"c And nf.Chars(pos + 1) = """"c Or nf.Chars(pos - 1) = "\") Then
            ' escaped by quotes or backslash
            m_CurrencySymbol = "$"
            m_CurrencySymbolExcelFormat = "[$$-409]"
        Else
            'use the current default currency settings:
            m_CurrencySymbol = System.Globalization.NumberFormatInfo.CurrentInfo.CurrencySymbol
        End If
        'see if the dollar sign comes after the first digit - we do not include currency accounting windows if the symbol
        'is first, note it should always be first there is no setting on the accounting window for putting it at the end
        'that is a number format that shoots above as an unrecognized number format.
        m_CurrencySymbolAfterText = (pos > dollarPos)

    End Sub

    ''' <summary>
    ''' Converts the number format string to an Excel format.
    ''' </summary>
    ''' <param name="p_NumberFormattingString">Number format</param>
    ''' <returns>Function</returns>
    ''' <remarks></remarks>
    Public Function ConvertNumberFormatToExcelFormat(ByVal p_NumberFormattingString As String) As String

        '   *********************************************************************************************
        '   *                                                                                           *
        '   *  THIS ROUTINE IS ONLY MEANT TO PARSE THE AUTOMATIC NUMBER FORMATS. IT WILL NOT WORK FOR   *
        '   *  CONVERTING FORMATS IN EXCEL VIEWS, WHERE MANY MORE TYPES OF NUMBER FORMATTING OPTIONS    *
        '   *  ARE POSSIBLE. INSTEAD, SIMPLY ASSIGN THE EXCEL NUMBER FORMAT TO THE VIEW IN QUESTION     *
        '   *  AND IT WILL AUTOMATICALLY BE COPIED OVER. THIS IS THE BEST WAY TO ARRANGE THIS.          *
        '   *                                                                                           *
        '   *********************************************************************************************
        If p_NumberFormattingString = "" Then Return ""

        'special case
        If p_NumberFormattingString = "yyyy" Then Return "yyyy"

        ' Date specifiers map to fixed month-first patterns, whatever the culture.
        If p_NumberFormattingString = "d" Then Return "m/d/yyyy"
        If p_NumberFormattingString = "g" Then Return "m/d/yyyy h:mm"
        If p_NumberFormattingString = "G" Then Return "m/d/yyyy h:mm:ss"

        ' Any other one-character string, such as "N", has no digit count and gives "".
        If Len(p_NumberFormattingString) < 2 Then Return ""

        Dim ret As String
        Dim formatStyle As String = Left(p_NumberFormattingString, 1)
        Dim NumDigits As Integer
        Dim ExcelMask As String
        ' Only the first two characters are read, so "N12" converts like "N1" and gives "0.0".
        Dim strNumDigits As String = Mid(p_NumberFormattingString, 2, 1)

        'cover special case with currency and format automatic, since
        'excel does not have "automatic" currency formatting, nor exponential.
        'we consider automatic formatting for currency as having no cents and adding 
        'commas and currency symbol when appropriate.
        If formatStyle = "C" Then
            ' "C" is treated as currency only when the Excel cell has a currency format. Otherwise
            ' it converts as a plain number with no symbol. A lowercase "c" input reaches the
            ' currency branch through UCase.
            If m_ExcelCellHasCurrencyFormat Then
                formatStyle = "c"
            Else
                formatStyle = "N"
            End If
        End If

        '   if automatic, the returnstring is the empty string
        If strNumDigits = "-" Or strNumDigits = "+" Then
            ' A "-" or "+" digit count means automatic. Automatic N or F returns an empty string.
            Select Case UCase(formatStyle)
                Case "E"
                    'automatic exponential format is not in Excel -
                    'so return a fixed format with a lot of sig digits.
                    Return "0.0###E+00"
                Case "N", "F"
                    Return ""
                Case "P"
                    Return "0.0#########%"
                Case "C"
                    If m_CurrencySymbolAfterText Then
                        Return "0.0########## " & m_CurrencySymbolExcelFormat
                    Else
                        Return m_CurrencySymbolExcelFormat & " 0.0##########"
                    End If
                Case Else
                    Return ""
            End Select
        End If

        'turn off error catch so we don't have to Err.Clear all the time
        On Error Resume Next
        ' A non-digit character makes CInt fail. The error is caught and the function returns "".
        NumDigits = CInt(strNumDigits)
        If Err.Number <> 0 Then NumDigits = -1
        On Error GoTo 0

        If NumDigits <= -1 Then Return ""

        'Excel format string
        If NumDigits = 0 Then
            ExcelMask = "0"
        Else
            ' Worked: "N2" gives "0.00", "P0" gives "0%", and "E3" gives "0.000E+00". "C2" with a
            ' currency cell, the symbol before the text and the default token "$" gives "$ 0.00".
            ExcelMask = "0." & StrDup(NumDigits, "0")
        End If

        'format using the "ExcelMask" string.
        Select Case UCase(formatStyle)
            Case "E" : Return ExcelMask & "E+00"
            Case "N", "F" : Return ExcelMask
            Case "P" : Return ExcelMask & "%"
            Case "C"
                If m_CurrencySymbolAfterText Then
                    Return ExcelMask & " " & m_CurrencySymbolExcelFormat
                Else
                    Return m_CurrencySymbolExcelFormat & " " & ExcelMask
                End If
            Case Else
                '  shoud not get here
                Return ""
        End Select
    End Function

End Class
