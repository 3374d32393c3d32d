''' <summary>
''' Classifies an Excel number format string as a number, percentage, date or currency format, and
''' for currency also extracts the symbol and whether it follows the digits. All parsing happens
''' once in the constructor, which fills private fields that the read-only properties expose
''' unchanged. It only inspects the first (positive) section of the format, and it bails out early
''' on constructs it does not handle, leaving the defaults of Number and "$". FormatDistributedValue
''' then renders a value through FormatUtil according to the stored category, adding the currency
''' symbol itself.
''' </summary>
Public Class ParsedExcelNumberFormat
    ''' <summary>
    ''' Keeps the trimmed original text, not the simplified copy that the constructor parses.
    ''' </summary>
    Private m_ExcelNumberFormat As String
    Private m_Category As NumberFormatCategory
    Private m_CurrencySymbol As String
    Private m_CurrencySymbolAfterText As Boolean

    Public Sub New(ByVal p_ExcelNumberFormat As String)
        p_ExcelNumberFormat = Trim(p_ExcelNumberFormat)
        m_ExcelNumberFormat = p_ExcelNumberFormat
        ' These defaults are the result for every early exit below.
        m_Category = NumberFormatCategory.Number
        m_CurrencySymbol = "$"
        m_CurrencySymbolAfterText = False

        'Pre-processing
        If p_ExcelNumberFormat = "" Then Exit Sub
        ' Formats with escapes or conditions such as [>100] are not parsed and stay Number.
        If p_ExcelNumberFormat.Contains("\") Then Exit Sub
        If p_ExcelNumberFormat.Contains(">") Then Exit Sub
        If p_ExcelNumberFormat.Contains("<") Then Exit Sub

        Dim Index As Integer

        Index = p_ExcelNumberFormat.IndexOf(";")
        ' An empty first section, as in ";0.00", exits with the Number default. Otherwise only the
        ' text before the first ";" is examined.
        If Index = 0 Then Exit Sub
        If Index > 0 Then
            p_ExcelNumberFormat = p_ExcelNumberFormat.Substring(0, Index)
        End If

        If p_ExcelNumberFormat.EndsWith("%") Then
            m_Category = NumberFormatCategory.Percentage
            Exit Sub
        End If

        ' Any "yy", "mm" or "m/d" marks the format as a date, before any currency check runs.
        If p_ExcelNumberFormat.Contains("yy") Or _
           p_ExcelNumberFormat.Contains("mm") Or _
           p_ExcelNumberFormat.Contains("m/d") Then
            m_Category = NumberFormatCategory.Calendar
            Exit Sub
        End If

        If Not p_ExcelNumberFormat.Contains("$") Then
            m_Category = NumberFormatCategory.Number
            Exit Sub
        End If

        ' Turning "#" into "0" lets one IndexOf find the first digit placeholder of either kind.
        ' Its position later decides whether the symbol comes before or after the digits.
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("#", "0")
        Dim FirstZero As Integer = p_ExcelNumberFormat.IndexOf("0")
        If FirstZero < 0 Then Exit Sub
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("+", "")
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("/", "")
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("(", "")
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace(")", "")
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace(" ", "")
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("*", "")
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("?", "")

        'If the number format contains a special format of "[$EUR-yyy]" then we assume what comes between the "[$" and the "-" is the currency symbol
        Index = p_ExcelNumberFormat.IndexOf("[$")
        If Index >= 0 Then
            ' For "[$EUR-407]0.00", Index is 0 and Index2 is 5, so the symbol is the three
            ' characters "EUR". FirstZero is 10, so the symbol counts as leading.
            Dim Index2 As Integer = p_ExcelNumberFormat.IndexOf("-", Index)
            ' Covers a missing "-" (IndexOf gives -1) and an empty symbol such as "[$-409]". Both
            ' exit with the Number category even though the format contains "$".
            If Index2 <= Index + 2 Then Exit Sub
            m_Category = NumberFormatCategory.Currency
            m_CurrencySymbol = p_ExcelNumberFormat.Substring(Index + 2, Index2 - Index - 2)
            m_CurrencySymbolAfterText = Index > FirstZero
            Exit Sub
        End If

        Index = p_ExcelNumberFormat.IndexOf("$")
        If Index < 0 Then Exit Sub
        m_Category = NumberFormatCategory.Currency
        ' A "$" wrapped in quotes, as in """$""0.00", is taken literally. A bare "$", as in
        ' "$0.00" where Index is 0, is shown with the current culture's currency symbol instead.
        If Index > 0 And Index < Len(p_ExcelNumberFormat) - 1 AndAlso _
            (p_ExcelNumberFormat.Chars(Index - 1) = """"c And p_ExcelNumberFormat.Chars(Index + 1) = """"c Or _
             p_ExcelNumberFormat.Chars(Index - 1) = "\") Then
            m_CurrencySymbol = "$"
        Else
            m_CurrencySymbol = System.Globalization.NumberFormatInfo.CurrentInfo.CurrencySymbol
        End If

        ' For "0.00$", FirstZero is 0 and Index is 4, so the symbol is placed after the number.
        m_CurrencySymbolAfterText = Index > FirstZero

    End Sub

    Public ReadOnly Property ExcelNumberFormat() As String
        Get
            Return m_ExcelNumberFormat
        End Get
    End Property

    Public ReadOnly Property Category() As NumberFormatCategory
        Get
            Return m_Category
        End Get
    End Property

    ''' <summary>
    ''' Returns the localized label for the stored category, with a fallback label for any other
    ''' value.
    ''' </summary>
    Public ReadOnly Property CategoryText(ByVal p_Language As PalLanguageID) As String
        Get
            Select Case m_Category
                Case NumberFormatCategory.Number
                    Return LocalizationInternal.GetResourceString("NumberFormatCategory_Numeric", p_Language)
                Case NumberFormatCategory.Currency
                    Return LocalizationInternal.GetResourceString("NumberFormatCategory_Currency", p_Language)
                Case NumberFormatCategory.Percentage
                    Return LocalizationInternal.GetResourceString("NumberFormatCategory_Percentage", p_Language)
                Case NumberFormatCategory.Calendar
                    Return LocalizationInternal.GetResourceString("NumberFormatCategory_Date", p_Language)
                Case Else
                    Return LocalizationInternal.GetResourceString("NumberFormatCategory_Unknown", p_Language)
            End Select
        End Get
    End Property

    Public ReadOnly Property CurrencySymbol() As String
        Get
            Return m_CurrencySymbol
        End Get
    End Property

    Public ReadOnly Property CurrencySymbolAfterText() As Boolean
        Get
            Return m_CurrencySymbolAfterText
        End Get
    End Property

    ''' <summary>
    ''' Every branch formats in English. p_IsDifferenceValue only matters for dates, where a
    ''' difference between two dates is shown as a plain number rather than as a date.
    ''' </summary>
    Public Function FormatDistributedValue(ByVal p_Value As Double, ByVal p_DistributedScale As Double, _
                                            Optional ByVal p_IsDifferenceValue As Boolean = False) As String

        Select Case m_Category
            Case NumberFormatCategory.Number
                Return FormatUtil.FormatDistributedValue(p_Value, p_DistributedScale, NumberFormatMode.Number, PalLanguageID.English)
            Case NumberFormatCategory.Percentage
                Return FormatUtil.FormatDistributedValue(p_Value, p_DistributedScale, NumberFormatMode.Percentage, PalLanguageID.English)
            Case NumberFormatCategory.Calendar
                If p_IsDifferenceValue Then
                    Return FormatUtil.FormatDistributedValue(p_Value, p_DistributedScale, NumberFormatMode.Number, PalLanguageID.English)
                Else
                    Return FormatUtil.FormatDistributedValue(p_Value, p_DistributedScale, NumberFormatMode.DateValue, PalLanguageID.English)
                End If
            Case NumberFormatCategory.Currency
                If m_CurrencySymbolAfterText Then
                    ' A trailing symbol is appended to the signed number, for example -5 becomes
                    ' the formatted -5 followed by the symbol.
                    Return FormatUtil.FormatDistributedValue(p_Value, p_DistributedScale, NumberFormatMode.Number, PalLanguageID.English) & m_CurrencySymbol
                ElseIf p_Value < 0 Then
                    ' A leading symbol goes after the minus sign: -5 becomes "-" & symbol & the
                    ' formatted 5, which is why the absolute value is passed.
                    Return "-" & m_CurrencySymbol & FormatUtil.FormatDistributedValue(Math.Abs(p_Value), p_DistributedScale, NumberFormatMode.Number, PalLanguageID.English)
                Else
                    Return m_CurrencySymbol & FormatUtil.FormatDistributedValue(Math.Abs(p_Value), p_DistributedScale, NumberFormatMode.Number, PalLanguageID.English)
                End If
            Case Else
                ' Any category outside the four handled above throws instead of falling back to
                ' plain number formatting.
                Throw New InvalidOperationException("Invalid Category")
        End Select

    End Function

End Class
