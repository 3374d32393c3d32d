Imports Galvator.DT.Core

''' <summary>
''' Allows easy access to examine the content of a non-date Excel number format. The
''' constructors and <see cref="Initialize" /> methods scan these legally to
''' determine if they are Numeric, Currency, or Percentage and what currency symbol is
''' used. Date number formats do not fall into any of these categories and which 
''' further analysis is required before attempting to make XL support API calls. 
''' </summary>
''' <remarks>
''' <note>As of this writing (6/30/15), all DT applications should be utilizing @RISK's
''' class which does not limit the scope of Excel number formats to this set.</note>
''' <list type="bullet">
''' <item>Format code tokens like @ and color are not currently parsed or stored.</item>
''' <item>Although support is declared for Date formats, there is currently no
''' parsing of Date subcomponents like mm, yyyy or "mmm". </item> 
''' <item>There are two groups of date format code tokens:</item>
''' <list type="bullet">
''' 	<item> d, dd, ddd, dddd, yy, yyyy, m, mm, mmm, mmmm </item>
'''		<item> h, hh, m, mm, s, ss, [h], [m], [s] </item>
''' </list>
'''  The mm and m between group one and two cannot be used interchangeably, nor
''' can they be exchanged between date separators for time separators or vice versa.
''' </list>
''' </remarks>
Public Class ParsedExcelNumberFormat
    ''' <summary>
    ''' Category, symbol and placement are set only by Initialize. After an early return they
    ''' keep the defaults: category 0, "$" and False.
    ''' </summary>
    Private m_Category As NumberFormatCategory
    Private m_CurrencySymbol As String
    Private m_CurrencySymbolAfterText As Boolean

    ''' <summary>
    ''' Default constructor
    ''' </summary>
    ''' <param name="p_NumberFormat">A valid Excel number format</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal p_NumberFormat As String)
        Initialize(p_NumberFormat)
    End Sub


    ''' <summary>
    ''' Parses and does rudimentary analysis of number formats.
    ''' </summary>
    ''' <param name="p_ExcelNumberFormat">Any valid Excel number format</param>
    ''' <remarks>
    ''' <p>On exit it characterizes the category of number format as one of:</p>
    ''' <list type="number">
    ''' <item>Numeric Format Category Numeric (the default)</item>
    ''' <item>Numeric Format Category Currency</item>
    ''' <item>Numeric Format Category Percentage</item>
    ''' <item>Numeric Format Category Date</item>
    ''' </list>
    ''' </remarks>
    Private Sub Initialize(ByVal p_ExcelNumberFormat As String)
        ' Defaults are assigned before any check. Empty input and formats containing a
        ' backslash, "<" or ">" all come back as category 0 with "$" as the symbol.
        p_ExcelNumberFormat = Trim(p_ExcelNumberFormat)
        m_Category = 0
        m_CurrencySymbol = "$"
        m_CurrencySymbolAfterText = False
        If p_ExcelNumberFormat = "" Then Return
        ' Bail if it contains a backslash
        If p_ExcelNumberFormat.Contains("\") Then Return
        ' Bail if it contains a greater than sign
        If p_ExcelNumberFormat.Contains(">") Then Return
        ' Bail if it contains a lesser than sign
        If p_ExcelNumberFormat.Contains("<") Then Return

        Dim iFirstZeroPos As Integer
        Dim iSemicolonPos As Int32 = p_ExcelNumberFormat.IndexOf(";")
        ' A leading semicolon means the first section is empty, so there is nothing to
        ' classify and the defaults stand.
        If iSemicolonPos = 0 Then Return
        ' If the format code has more than one part separated by 
        ' semicolons just look at the first part
        If iSemicolonPos > 0 Then
            ' Only the first section is examined, so "$#,##0;($#,##0)" is classified from
            ' "$#,##0" alone.
            p_ExcelNumberFormat = p_ExcelNumberFormat.Substring(0, iSemicolonPos)
        End If

        ' Is it a percentage?
        If p_ExcelNumberFormat.EndsWith("%") Then
            ' Percentage wins over every later test: "0.00%" and "$0%" are both Percentage.
            m_Category = NumberFormatCategory.Percentage
            Return
        End If

        ' Is it a date?
        If p_ExcelNumberFormat.Contains("yy") OrElse p_ExcelNumberFormat.Contains("mm") OrElse p_ExcelNumberFormat.Contains("m/d") Then
            ' This runs before the currency test, so a section holding "yy", "mm" or "m/d" is
            ' Date even if it also has "$". "hh:mm" counts as Date too. The matches are
            ' case-sensitive.
            m_Category = NumberFormatCategory.DateValue
            Return
        End If

        ' Not a percentage or a date, so bail if it doesn't contain a dollar sign
        If Not p_ExcelNumberFormat.Contains("$") Then
            ' Currency is recognised only through a "$" character, either plain or inside a
            ' "[$...-...]" tag.
            m_Category = 0
            Return
        End If

        ' Simplify before looking for a currency symbol:
        ' Change the # symbols to 0 symbols
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("#", "0")
        ' Remove the plus symbols
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("+", "")
        ' Also remove any slashes (forward slashes in date formats)
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("/", "")
        ' Remove all parentheses: these can only be literals
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("(", "")
        ' Removing characters shifts positions, so every index found below refers to the
        ' stripped string, not the caller's format.
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace(")", "")
        ' Also remove any spaces, asterisk and question mark characters since we simplified the string
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace(" ", "")
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("*", "")
        p_ExcelNumberFormat = p_ExcelNumberFormat.Replace("?", "")

        ' iFirstZeroPos marks where the digits begin. A symbol found after it is treated as
        ' following the number.
        iFirstZeroPos = p_ExcelNumberFormat.IndexOf("0")
        If iFirstZeroPos >= 0 Then

            ' Looks like a number format. Get the symbol now.
            ' First, Look for the "[$" followed by setting a delimiter to look for as the "-".
            ' Do we have a tag?
            iSemicolonPos = p_ExcelNumberFormat.IndexOf("[$")
            ' iSemicolonPos is reused from here on as the position of "[$" or of a plain "$".
            If iSemicolonPos >= 0 Then
                Dim iEndTagPos As Int32 = p_ExcelNumberFormat.IndexOf("-", iSemicolonPos)
                ' The "-" must come at least one character after "[$". An empty symbol or a
                ' tag with no "-" leaves category 0. Example: "#,##0.00 [$€-407]" strips to
                ' "0,000.00[$€-407]". The tag starts at 8 and "-" is at 11, so the symbol is
                ' the single character "€", and it is after the text because 8 > 0.
                If iEndTagPos > iSemicolonPos + 2 Then
                    ' OK, found the end tag. Parse.
                    m_Category = NumberFormatCategory.Currency
                    m_CurrencySymbol = p_ExcelNumberFormat.Substring(iSemicolonPos + 2, iEndTagPos - iSemicolonPos - 2)
                    m_CurrencySymbolAfterText = iSemicolonPos > iFirstZeroPos
                    Return
                End If
            Else

                ' Alternatively, if there's no "[$" then look for a plain dollar sign,
                ' for example if it's just a dollar sign or a slash followed by a dollar sign.
                iSemicolonPos = p_ExcelNumberFormat.IndexOf("$")
                If iSemicolonPos >= 0 Then
                    ' A plain "$" written between double quotes, as in "$"0.00 with the quotes
                    ' included, keeps "$" as the symbol. Any other plain "$" takes the current
                    ' culture's currency symbol.
                    m_Category = NumberFormatCategory.Currency

                    ' Unfortunately in Excel 2013 and earlier (maybe later too), if you put the text between
                    ' quote symbols, it adds a single backslash just before the goofy character, instead
                    ' of adding quotes. In US regional settings, the backslash becomes a dollar sign.
                    ' However, I'm not sure if other countries might use the backslash or some other
                    ' character for their local currencies. Thus, we look for both backslash and dollar sign
                    ' around the iSemicolonPos spot, and if that's the case, assume that they are supposed
                    ' to be dollar signs.
                    If (iSemicolonPos > 0 And iSemicolonPos < Len(p_ExcelNumberFormat) - 1) _
                        AndAlso ((p_ExcelNumberFormat.Chars(iSemicolonPos - 1) = """"c _
                            And p_ExcelNumberFormat.Chars(iSemicolonPos + 1) = """"c) _
                            Or p_ExcelNumberFormat.Chars(iSemicolonPos - 1) = "\") Then
                        ' Default to asuming that they meant a dollar sign.
                        m_CurrencySymbol = "$"
                    Else
                        ' No backslash, so fill with the current culture's currency symbol from the operating system
                        m_CurrencySymbol = System.Globalization.NumberFormatInfo.CurrentInfo.CurrencySymbol
                    End If

                    ' True when the symbol appears after the first digit. For example, "0.00$"
                    ' has "$" at 4, which is after the zero at 0.
                    m_CurrencySymbolAfterText = iSemicolonPos > iFirstZeroPos
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the numeric format category of the expression as determined
    ''' by the constructor and Initialize function.
    ''' </summary>
    Public ReadOnly Property Category() As NumberFormatCategory
        Get
            Return m_Category
        End Get
    End Property

    ''' <summary>
    ''' Returns a localized user-readable string of the category of this
    ''' Excel number format. 
    ''' </summary>
    ''' <param name="p_Language">Requested language</param>
    ''' <remarks></remarks>
    Default Public ReadOnly Property CategoryText(ByVal p_Language As Language) As String
        Get
            ' Any category value other than the four named ones maps to the "Category_Unknown"
            ' resource.
            Select Case m_Category

                Case NumberFormatCategory.Number
                    Return Localization.ResourceString(Core.LocalizedStringCategory.Numeric, "Category_Numeric", p_Language)

                Case NumberFormatCategory.Currency
                    Return Localization.ResourceString(Core.LocalizedStringCategory.Numeric, "Category_Currency", p_Language)

                Case NumberFormatCategory.Percentage
                    Return Localization.ResourceString(Core.LocalizedStringCategory.Numeric, "Category_Percentage", p_Language)

                Case NumberFormatCategory.DateValue
                    Return Localization.ResourceString(Core.LocalizedStringCategory.Numeric, "Category_Date", p_Language)

                Case Else
                    Return Localization.ResourceString(Core.LocalizedStringCategory.Numeric, "Category_Unknown", p_Language)
            End Select
        End Get
    End Property


    ''' <summary>
    ''' Returns the raw Excel currency symbol.  This will <b>include</b>
    ''' a dollar sign if that happens to be the symbol used.  This also differs
    ''' from how we usually store things in a <see cref="Core.NumberFormatDef" /> - we normally
    ''' strip the dollar sign in order to store the symbol.
    ''' </summary>
    Public ReadOnly Property CurrencySymbol() As String
        Get
            ' "$" is also returned for non-currency formats, since it is the default set in
            ' Initialize.
            Return m_CurrencySymbol
        End Get
    End Property

    ''' <summary>
    ''' Specifies whether the currency symbol appears before or after
    ''' the text on the cell.
    ''' </summary>
    Public ReadOnly Property CurrencySymbolAfterText() As Boolean
        Get
            Return m_CurrencySymbolAfterText
        End Get
    End Property


''' <summary>
''' Converts formatted number values to a more simple numberic Excel number format. (ie. $1,250.25 becomes $0,000.00)
''' </summary>
''' <param name="p_FormattedNumber"> Value to be translated to an Excel Number Format. (ex. $1,250.25)</param>
    ''' <URLs>
    ''' https://support.office.com/en-us/article/Create-or-delete-a-custom-number-format-78f2a361-936b-4c03-8772-09fab54be7f4#bm2
    ''' </URLs>
Public Shared Function ExcelNumberFormatString(ByVal p_FormattedNumber As String,
                                                   Optional ByVal p_DefaultIfError As String = "General") As String
' Any exception returns p_DefaultIfError. This includes Nothing input, empty input,
' and input with no digit before the decimal separator such as ".5".
Try
            ' Replace the actual number with a pound sign.

            Dim cultureInfo As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture

' Variables for text in format
            Dim decimalSeparator As String = cultureInfo.NumberFormat.NumberDecimalSeparator
            Dim thousandsIndicator As String = cultureInfo.NumberFormat.NumberGroupSeparator
            Dim positivePosition As String = cultureInfo.NumberFormat.PositiveSign
            Dim negativePosition As String = cultureInfo.NumberFormat.NegativeSign
            ' Only an upper-case "E" is recognised. A sign after it is written as the positive
            ' sign, so "1.5E-03" becomes "0.0E+00".
            Dim scientificIndicator As String = "E"

' Variables for digits in format
            Dim digit As Char = "#"c
            Dim mandatoryDigit As Char = "0"c

' Loop index
            Dim i As Integer

' Control booleans
            Dim hasNegativePosition As Boolean = False
            Dim hasPositivePosition As Boolean = False
            Dim hasDecimalSeparator As Boolean = False
            Dim adjustNegativePosition As Boolean = False

' Storage variables
            Dim negativePosIndex As Integer = -1
            Dim lastDigitPos As Integer = -1
            Dim firstDigitPos As Integer = -1
            Dim thousandsPos As Integer = -1

' Data from input
            Dim inputChar() As Char = p_FormattedNumber.ToCharArray()
            ' With single-character culture signs, each branch appends one character per input
            ' character. Input indexes therefore address the builder until the first Remove.
            Dim stringbuilder As New System.Text.StringBuilder 

' Examine each character of input and replace as necessary
            For i = 0 To inputChar.Length - 1
                Select Case True
                    Case Char.IsDigit(inputChar(i))
                        If firstDigitPos = -1 Then
                            firstDigitPos = i
                        End If

                        ' Digits after the decimal separator or the exponent marker become
                        ' mandatory "0". Those before them become "#", and lastDigitPos tracks
                        ' the last integer digit.
                        If hasDecimalSeparator OrElse adjustNegativePosition Then
                            stringbuilder.Append(mandatoryDigit)
                        Else
                            stringbuilder.Append(digit)
                            lastDigitPos = i
                        End If
                        
                    Case inputChar(i) = decimalSeparator
                        hasDecimalSeparator = True
                        stringbuilder.Append(inputChar(i))
                    Case inputChar(i) = negativePosition, inputChar(i) = positivePosition
                        If adjustNegativePosition Then
                            stringbuilder.Append(positivePosition)
                        Else
                            hasNegativePosition = True
                            negativePosIndex = i
                            stringbuilder.Append(inputChar(i))
                        End If
                    Case inputChar(i) = thousandsIndicator
                        hasPositivePosition = True
                        thousandsPos = i
                        stringbuilder.Append(inputChar(i))
                    Case inputChar(i) = scientificIndicator
                        adjustNegativePosition = True
                        stringbuilder.Append(inputChar(i))
                    Case Else
                        stringbuilder.Append(inputChar(i))
                End Select
            Next

            ' Adjust digits precision portion of format
            stringbuilder(lastDigitPos) = mandatoryDigit

            ' Adjust thousands indicator portion of format
            If hasPositivePosition Then
                ' Worked example, "$1,250.25" in an en-US culture: the loop builds
                ' "$#,###.00", and the last integer digit at 5 becomes "0", giving
                ' "$#,##0.00". This Remove drops 2 - 1 - 1 = 0 characters, so the result is
                ' "$#,##0.00".
                stringbuilder.Remove(firstDigitPos, thousandsPos - firstDigitPos - 1)
            Else
                ' Without a group separator, all integer digits but the last are dropped.
                ' "1250.5" builds "###0.0" and loses three characters, giving "0.0".
                stringbuilder.Remove(firstDigitPos, lastDigitPos - firstDigitPos)
                If negativePosIndex > firstDigitPos Then negativePosIndex -= lastDigitPos - firstDigitPos
            End If

            ' Adjust negative position portion of format
            If hasNegativePosition Then
                ' Runs after the digit removal. For "-1250" the builder is "-0" by now, and
                ' removing the sign at index 0 leaves "0".
                stringbuilder.Remove(negativePosIndex, 1)
            End If

            'Return formatted excel number format string
            Return stringbuilder.ToString()

        Catch ex As Exception
            Return p_DefaultIfError
End Try
    End Function
End Class
