Imports System.Text
Imports System.Text.RegularExpressions
Imports Galvator.DT

''' <summary>
''' All members are Shared; the only state is the two regular expressions, built once and
''' reused.
''' </summary>
Public Class StringUtil


    ''' <summary>
    ''' Three zero-width alternatives: before a capital that starts a capitalised word after
    ''' another capital, before a capital that follows a non-capital, and between a letter and a
    ''' non-letter. Only ASCII letters count. "parseXMLFile2" becomes "parse XML File 2".
    ''' </summary>
    Private Shared ReadOnly s_SplitCaseRegex As Regex = _
        New Regex("(?<=[A-Z])(?=[A-Z][a-z])|(?<=[^A-Z])(?=[A-Z])|(?<=[A-Za-z])(?=[^A-Za-z])")


    ''' <summary>
    ''' Matches each single ASCII capital; SplitWordsToUnderscoredPhrases puts an underscore
    ''' before every one except at index 0.
    ''' </summary>
    Private Shared ReadOnly s_SplitCaseLetters As Regex = _
           New Regex("[A-Z]")

    ''' <summary>
    ''' Determines whether the specified string contains only Latin
    ''' characters.
    ''' </summary>
    ''' <param name="s">
    ''' Cannot be String.Empty nor Nothing.
    ''' </param>
    Public Shared Function ContainsOnlyLatinCharacters(s As String) As Boolean

        Dim index As Integer
        Dim currChr As String

        ' Empty and Nothing are rejected because the loop would otherwise return True for
        ' them.
        If (String.IsNullOrEmpty(s) = True) Then
            Throw New System.ArgumentException("s")
        End If

        ' Only A-Z and a-z are meant to pass; the range tests are VB string comparisons, so
        ' they follow the Option Compare setting in force for this file.
        For index = 0 To s.Length - 1
            currChr = s.Substring(index, 1)

            'Check for Capital letters
            If (currChr < "A") OrElse
               (currChr > "Z") Then
                If (currChr < "a") OrElse
                   (currChr > "z") Then
                    Return False
                End If
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Determines whether the specified string contains only Numeric
    ''' characters.
    ''' </summary>
    ''' <param name="s">
    ''' Cannot be String.Empty nor Nothing.
    ''' </param>
    Public Shared Function ContainsOnlyNumericCharacters(s As String) As Boolean

        Dim index As Integer
        Dim currChr As String

        ' Empty and Nothing throw rather than counting as numeric.
        If (String.IsNullOrEmpty(s) = True) Then
            Throw New System.ArgumentException("s")
        End If

        ' With binary comparison only the digits 0-9 pass, so "-1" and "1.5" return False.
        For index = 0 To s.Length - 1
            currChr = s.Substring(index, 1)

            'Check for numbers
            If (currChr < "0") OrElse
               (currChr > "9") Then
                Return False
            End If
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the VB string form of an embedded .NET string.
    ''' </summary>
    ''' <param name="s"></param>
    Public Shared Function CStrToVBStr(s As String) As String

        Dim NullPos As Integer
        Dim VBString As String

        ' Len returns 0 for Nothing, so Nothing gives String.Empty.
        If (Len(s) <= 0) Then
            Return String.Empty
        End If

        ' Text is cut at the first null character: "abc" & vbNullChar & "xyz" gives "abc", and
        ' a leading null gives String.Empty.
        NullPos = InStr(s, vbNullChar, CompareMethod.Binary)
        Select Case NullPos
            Case 0
                VBString = s
            Case 1
                VBString = String.Empty
            Case Else
                VBString = Left(s, NullPos - 1)
        End Select

        Return VBString

    End Function

    ''' <summary>
    ''' Determines whether the specified text contains any Chinese/Japanese/Korean
    ''' characters (CJK characters).
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to analyse.
    ''' </param>
    ''' <returns>
    ''' Returns True when any Unicode CJK characters are present, otherwise 
    ''' returns False.
    ''' </returns>
    Public Shared Function ContainsChineseCharacters(p_Text As String) As Boolean

        ' p_Text must not be Nothing; Any throws on a null source.
        Return p_Text.Any(Function(c) ((AscW(c) >= &H4E00) AndAlso (AscW(c) <= &H9FFF)) OrElse
                                      ((AscW(c) >= &HAC00) AndAlso (AscW(c) <= &HD7AF)) OrElse
                                      ((AscW(c) >= &HF900) AndAlso (AscW(c) <= &HFAFF)) OrElse
                                      ((AscW(c) >= &HD840) AndAlso (AscW(c) <= &HD87E)))

    End Function
    ''' <summary>
    ''' Returns the text before the first delimiter and removes it and the delimiter from s.
    ''' With s = "a,b,c" and ",", returns "a" and leaves "b,c"; with no delimiter, returns all
    ''' of s and empties it.
    ''' </summary>
    Public Shared Function GetNextSubString(ByRef s As String, delimiter As String) As String

        Dim theString As String
        Dim delimPos As Integer

        ' Nothing equals "" in VB, so an empty or Nothing s returns "" before the delimiter is
        ' validated.
        If (s = "") Then
            theString = ""
        Else

            If (delimiter = "") Then
                Throw New ArgumentException("Delimiter")
            End If

            ' UCase on both sides makes the search case-insensitive: "AandB" split by "and"
            ' gives "A" and leaves "B".
            delimPos = InStr(UCase(s), UCase(delimiter))

            If (delimPos = 0) Then
                theString = s
                s = ""
            Else
                theString = Left(s, delimPos - 1)
                ' A delimiter at the very end leaves s empty: "a," gives "a" and "".
                If (delimPos + Len(delimiter)) <= Len(s) Then
                    s = Mid(s, delimPos + Len(delimiter))
                Else
                    s = ""
                End If
            End If

        End If

        Return theString

    End Function

    ''' <summary>
    ''' Determines whether the specified string is an integer-number.
    ''' </summary>
    ''' <param name="s">
    ''' String to validate.
    ''' </param>
    ''' <param name="minAllowedValue">
    ''' Minimum allowed integer value.
    ''' </param>
    ''' <param name="maxAllowedValue">
    ''' Maximum allowed integer value.
    ''' </param>
    Public Shared Function IsInteger(s As String,
                                     Optional minAllowedValue As Integer = Integer.MinValue,
                                     Optional maxAllowedValue As Integer = Integer.MaxValue) As Boolean

        ' Checked before s is examined, so invalid bounds throw even for non-numeric text.
        If (minAllowedValue > maxAllowedValue) Then
            Throw New System.ArgumentOutOfRangeException("minAllowedValue/maxAllowedValue")
        End If

        ' IsNumeric and CDbl follow the current culture and accept forms such as "1e3", which
        ' passes as 1000.
        If IsNumeric(s) = False Then
            Return False
        End If

        Dim dblVal As Double

        dblVal = CDbl(s)

        ' The range test runs on the Double, so "3.0" within 0 to 5 passes and "2.5" then
        ' fails at the Fix test.
        If (dblVal < minAllowedValue) Or
           (dblVal > maxAllowedValue) Then
            Return False
        End If

        If Fix(dblVal) <> dblVal Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Determines whether the specified string denotes a double-precision
    ''' number and whether this number is within the specified
    ''' range.
    ''' </summary>
    ''' <param name="s">
    ''' String to test.
    ''' </param>
    ''' <param name="p_MinAllowedValue">
    ''' Minimum allowed value to test against. Set to null for no minimum
    ''' test.
    ''' </param>
    ''' <param name="p_MaxAllowedValue">
    ''' Maximum allowed value to test against. Set to null for no maximum
    ''' test.
    ''' </param>
    ''' <param name="p_IgnoreTrailingPercentageSymbol">
    ''' When set then an optional percentage symbol is ignored.
    ''' </param>
    Public Shared Function IsDoubleInRange(s As String,
                                           Optional p_MinAllowedValue As Double = Double.NaN,
                                           Optional p_MaxAllowedValue As Double = Double.NaN,
                                           Optional p_IgnoreTrailingPercentageSymbol As Boolean = False) As Boolean

        Dim value As Double

        s = Trim(s)
        ' Only one trailing "%" is removed and the value is not scaled: "50 %" tests as 50,
        ' not 0.5.
        If (p_IgnoreTrailingPercentageSymbol = True) Then
            s = Trim(StringUtil.RemoveTrailingString(s, "%"))
        End If

        If (IsNumeric(s) = False) Then
            Return False
        End If

        value = CDbl(s)
        ' A NaN bound, the default, means that side is not checked.
        If (Double.IsNaN(p_MinAllowedValue) = False) AndAlso
           (value < p_MinAllowedValue) Then
            Return False
        End If

        If (Double.IsNaN(p_MaxAllowedValue) = False) AndAlso
           (value > p_MaxAllowedValue) Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Adds the specified leading string to a string (if it doesn't already
    ''' has it).
    ''' </summary>
    ''' <param name="p_StringToSearch">
    ''' String to search.
    ''' </param>
    ''' <param name="p_StringToAdd">
    ''' String to add. If set to null or string.empty, then the string
    ''' is unchanged.
    ''' </param>
    ''' <returns>
    ''' Returns the string with the leading string or a null string when the
    ''' string to search was null.
    ''' </returns>
    Public Shared Function AddLeadingString(p_StringToSearch As String,
                                            p_StringToAdd As String) As String
        If (p_StringToSearch Is Nothing) Then
            Return Nothing
        End If

        If (String.IsNullOrEmpty(p_StringToAdd)) Then
            Return p_StringToSearch
        End If

        ' StartsWith here compares case-sensitively with the current culture, unlike
        ' RemoveLeadingString, which ignores case.
        If (p_StringToSearch.StartsWith(p_StringToAdd)) Then
            Return p_StringToSearch
        Else
            Return (p_StringToAdd & p_StringToSearch)
        End If
    End Function

    ''' <summary>
    ''' Adds the specified trailing string to a string (if it doesn't already
    ''' has it).
    ''' </summary>
    ''' <param name="p_StringToSearch">
    ''' String to search.
    ''' </param>
    ''' <param name="p_StringToAdd">
    ''' String to add. If set to null or string.empty, then the string
    ''' is unchanged.
    ''' </param>
    ''' <returns>
    ''' Returns the string with the trailing string or a null string when the
    ''' string to search was null.
    ''' </returns>
    Public Shared Function AddTrailingString(p_StringToSearch As String,
                                             p_StringToAdd As String) As String

        If (p_StringToSearch Is Nothing) Then
            Return Nothing
        End If

        If (String.IsNullOrEmpty(p_StringToAdd)) Then
            Return p_StringToSearch
        End If

        ' The suffix is added only when missing: "C:\Temp\" with "\" stays as is, while
        ' "C:\Temp" gains one backslash.
        If (p_StringToSearch.EndsWith(p_StringToAdd)) Then
            Return p_StringToSearch
        Else
            Return (p_StringToSearch & p_StringToAdd)
        End If
    End Function

    ''' <summary>
    ''' Removes the specified leading string from a string (if it has it).
    ''' </summary>
    ''' <param name="p_StringToSearch">
    ''' String to search.
    ''' </param>
    ''' <param name="p_StringToRemove">
    ''' String to remove. If set to null or string.empty, then the string
    ''' is unchanged.
    ''' </param>
    ''' <returns>
    ''' Returns the string without the leading string or a null string when
    ''' the string to search was null.
    ''' </returns>
    Public Shared Function RemoveLeadingString(p_StringToSearch As String,
                                               p_StringToRemove As String) As String

        If (p_StringToSearch Is Nothing) Then
            Return Nothing
        End If

        If (String.IsNullOrEmpty(p_StringToRemove)) Then
            Return p_StringToSearch
        End If


        ' Case is ignored with the invariant culture, and only one occurrence is removed:
        ' "abcABCx" minus "abc" gives "ABCx".
        If Not (p_StringToSearch.StartsWith(p_StringToRemove, StringComparison.InvariantCultureIgnoreCase)) Then
            Return p_StringToSearch
        Else
            Return (p_StringToSearch.Substring(p_StringToRemove.Length))
        End If
    End Function

    ''' <summary>
    ''' Removes the specified trailing string from a string (if it has it).
    ''' </summary>
    ''' <param name="p_StringToSearch">
    ''' String to search.
    ''' </param>
    ''' <param name="p_StringToRemove">
    ''' String to remove.
    ''' </param>
    ''' <returns>
    ''' Returns the string without the trailing string.
    ''' </returns>
    Public Shared Function RemoveTrailingString(p_StringToSearch As String,
                                                p_StringToRemove As String) As String
        If (p_StringToSearch Is Nothing) Then
            Return Nothing
        End If

        If (String.IsNullOrEmpty(p_StringToRemove)) Then
            Return p_StringToSearch
        End If

        ' Case is ignored and one occurrence goes: "file.TXT" minus ".txt" gives "file", and
        ' "a%%" minus "%" gives "a%".
        If Not (p_StringToSearch.EndsWith(p_StringToRemove, StringComparison.InvariantCultureIgnoreCase)) Then
            Return p_StringToSearch
        Else
            Return (p_StringToSearch.Substring(0, p_StringToSearch.Length - p_StringToRemove.Length))
        End If
    End Function

    ''' <summary>
    ''' Surrounds a string with double-quotes.
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to surround.
    ''' </param>
    Public Shared Function SurroundInQuotes(p_Text As String) As String
        ' Embedded quotes are not doubled; FormatExcelTextArgument does that.
        Return """" & p_Text & """"
    End Function

    ''' <summary>
    ''' Surrounds a string with single-quotes.
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to surround.
    ''' </param>
    Public Shared Function SurroundInSingleQuotes(p_Text As String,
                                                  Optional p_WhenHavingSpacesOnly As Boolean = True) As String

        ' By default only text containing white space is quoted: "My Sheet" becomes "'My
        ' Sheet'" while "Sheet1" is returned unchanged.
        If (p_WhenHavingSpacesOnly) AndAlso
            Not (p_Text.Any(function(x) char.IsWhiteSpace(x))) Then
            Return p_Text
        End If

        Return "'" & p_Text & "'"
    End Function

    ''' <summary>
    ''' Determines whether the double-quotes are surrounding a string.
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to search.
    ''' </param>
    Public Shared Function HasSurroundingQuotes(p_Text As String) As Boolean
        ' A lone " satisfies both tests, so a one-character string counts as surrounded.
        Return (p_Text.StartsWith("""")) AndAlso
               (p_Text.EndsWith(""""))
    End Function

    ''' <summary>
    ''' Determines whether single-quotes are surrounding a string.
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to search.
    ''' </param>
    Public Shared Function HasSurroundingSingleQuotes(p_Text As String) As Boolean
        Return (p_Text.StartsWith("'")) AndAlso
               (p_Text.EndsWith("'"))
    End Function

    ''' <summary>
    ''' Removes surrounding double-quotes from a string
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to search.
    ''' </param>
    ''' <param name="p_ThrowExceptionIfNotPresent">
    ''' When True throws an exception when the quotes are absent. When False
    ''' and the surround quotes are absent then no error occurs.
    ''' </param>
    Public Shared Function RemoveSurroundingQuotes(p_Text As String,
                                                   Optional p_ThrowExceptionIfNotPresent As Boolean = False) As String

        ' Without the flag each end is stripped independently, so "abc with only a leading
        ' quote becomes abc.
        If (p_ThrowExceptionIfNotPresent) AndAlso
           Not (HasSurroundingQuotes(p_Text)) Then
            Throw New InvalidOperationException("Missing quotes around string.")
        End If

        ' At most one quote is removed from each end: ""x"" becomes "x".
        Return RemoveTrailingString(RemoveLeadingString(p_Text, """"), """")

    End Function

    ''' <summary>
    ''' Removes surrounding single-quotes from a string
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to search.
    ''' </param>
    ''' <param name="p_ThrowExceptionIfNotPresent">
    ''' When True throws an exception when the quotes are absent. When False
    ''' and the surround quotes are absent then no error occurs.
    ''' </param>
    Public Shared Function RemoveSurroundingSingleQuotes(p_Text As String,
                                                         Optional p_ThrowExceptionIfNotPresent As Boolean = False) As String

        If (p_ThrowExceptionIfNotPresent) AndAlso
           Not (HasSurroundingSingleQuotes(p_Text)) Then
            Throw New InvalidOperationException("Missing quotes around string.")
        End If

        Return RemoveTrailingString(RemoveLeadingString(p_Text, "'"), "'")

    End Function

    ''' <summary>
    ''' Attempts to interpret a fully surrounded string of argument text
    ''' as Excel would obtain (unescaped double-quotes type separation for 
    ''' argument text within an Excel formula) and retrieve its text
    ''' </summary>
    ''' <param name="p_Argument">
    ''' The Argument to interpret
    ''' </param>
    ''' <returns>
    ''' The interpreted and validated text or nothing if it is invalid
    ''' (Always remember to check for this when using this function)
    ''' </returns>
    Public Shared Function TryParseExcelTextArgument(p_Argument As String) As String

        ' The length test rejects a lone ", which passes both StartsWith and EndsWith.
        ' p_Argument must not be Nothing.
        If (p_Argument.Length < 2) OrElse
                Not (p_Argument.StartsWith("""")) OrElse
                Not (p_Argument.EndsWith("""")) Then
            Return Nothing
        End If

        Dim unqouted As String = RemoveSurroundingQuotes(p_Argument)
        ' Inside the outer quotes every quote must be doubled. "a""b" leaves a""b with 2
        ' quotes, unescaped to a"b with 1, and 2 = 2 * 1 passes; "a"b" leaves a"b with 1 quote
        ' both times and returns Nothing.
        Dim unEscapedQuotesCount = unqouted.Count(Function(c) c = """"c)
        Dim result As String = unqouted.Replace("""""", """")      'Unescape double-quotes
        Dim escapedQuotesCount = result.Count(Function(c) c = """"c)

        If (unEscapedQuotesCount = 2 * escapedQuotesCount) Then
            Return result
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Quotes a string of text as it would be expected to be used for a
    ''' text argument within an Excel formula
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to quote as an excel text argument
    ''' </param>
    ''' <returns>
    ''' The text as defined as an argument within an excel formula
    ''' </returns>
    Public Shared Function FormatExcelTextArgument(p_Text As String) As String
        ' Inverse of TryParseExcelTextArgument: say "hi" becomes "say ""hi""".
        Return """" & p_Text.Replace("""", """""") & """"
    End Function

    ''' <summary>
    ''' Converts a boolean to a Excel-friendly TRUE-FALSE string (not an
    ''' empty string or Nothing)
    ''' </summary>
    ''' <param name="p_Value">
    ''' The boolean value.
    ''' </param>
    ''' <returns>
    ''' Returns a value string indicating the boolean status.
    ''' </returns>
    Public Shared Function BoolToSerializedString(p_Value As Boolean) As String
        If (p_Value = True) Then
            Return "TRUE"
        Else
            Return "FALSE"
        End If
    End Function

    ''' <summary>
    ''' Converts the specified Excel-friendly TRUE-FALSE string
    ''' to a boolean.
    ''' </summary>
    ''' <param name="p_Value">
    ''' The string value obtained via <see cref="BoolToSerializedString">BoolToSerializedString</see>
    ''' (or equivalent). 
    ''' </param>
    ''' <returns>
    ''' Returns True or False</returns>
    Public Shared Function BoolFromSerializedString(p_Value As String) As Boolean
        ' Comparison ignores case, so "true" and "True" give True; Nothing, "" and any other
        ' text give False.
        Return (StrComp(p_Value, "TRUE", CompareMethod.Text) = 0)
    End Function

    ''' <summary>
    ''' Shortens a string with the ellipsis character "..." to the specified
    ''' length when the string is longer.
    ''' </summary>
    ''' <param name="s">
    ''' The string to search.
    ''' </param>
    ''' <param name="maxLength">
    ''' The maximum length.
    ''' </param>
    Public Shared Function TruncateWithEllipsis(s As String,
                                                maxLength As Integer,
                                                Optional maxLengthIncludesEllipsis As Boolean = False) As String

        Dim ellipsis As String

        ' maxLength counts only the kept characters unless maxLengthIncludesEllipsis is set; s
        ' must not be Nothing.
        If (s.Length <= maxLength) Then
            Return s
        End If

        ellipsis = "..."

        ' "abcdefgh" with 5 gives "ab..." here and "abcde..." below; with the flag, maxLength
        ' must be at least 3 or Substring gets a negative length.
        If (maxLengthIncludesEllipsis = True) Then
            Return s.Substring(0, maxLength - ellipsis.Length) & _
                   ellipsis
        Else
            Return s.Substring(0, maxLength) & _
                   ellipsis
        End If

    End Function

    ''' <summary>
    ''' Determines the position of the accelerator key in a string and
    ''' provides its value.
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to interpret.
    ''' </param>
    ''' <param name="p_StartIndex">
    ''' The start index to begin the search. This additional parameter allows
    ''' recursion and is not required otherwise.
    ''' </param>
    ''' <returns>
    ''' Returns the accelerator position or -1 if it is not present in the
    ''' string.
    ''' </returns>
    ''' <remarks>
    ''' Remember - "&amp;&amp;x" indicates a text containing an ampersand, not
    ''' an accelerator (ie, "Cats &amp;&amp; Dogs")
    ''' </remarks>
    Public Shared Function GetAcceleratorKeyPosition(p_Text As String,
                                                     Optional p_StartIndex As Integer = 0) As Integer

        Dim ampersandPos As Integer
        Dim nextCharPos As Integer
        Dim acceleratorKey As Char
        Dim AMPERSAND = "&"c

        If String.IsNullOrWhiteSpace(p_Text) Then
            Return -1
        End If

        ' Recursive calls start at most at p_Text.Length, which IndexOf accepts as a start
        ' index.
        ampersandPos = p_Text.IndexOf(AMPERSAND, p_StartIndex)
        nextCharPos = ampersandPos + 1

        'Possible accelerator character?
        If (ampersandPos >= 0) AndAlso
           (nextCharPos < p_Text.Length) Then

            acceleratorKey = p_Text(nextCharPos)

            ' "&&" is a literal ampersand, so the search resumes after the pair: "Cats &&
            ' &Dogs" returns the index of "D", and "&&&x" returns 3. An ampersand before a
            ' control character is skipped the same way.
            If (acceleratorKey <> AMPERSAND) AndAlso
               (char.IsControl(acceleratorKey) = False) Then
                Return nextCharPos
            Else
                Return GetAcceleratorKeyPosition(p_Text, nextCharPos + 1)
            End If
        End If

            ' Reached when no ampersand is left or the last one ends the text.
            Return -1

    End Function

    ''' <summary>
    ''' Splits the word-text into a phrase decoded from CamleCasing.
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to
    ''' </param>
    Public Shared Function SplitWordsToPhrase(p_Text As String) As String

        ' The matches are empty, so the replacement inserts a single space at each boundary.
        Return s_SplitCaseRegex.Replace(p_Text, Function(m As Match) " " & m.Value)

    End Function

    ''' <summary>
    ''' Splits the word-text into a underscored delimited decoded from CamleCasing.
    ''' </summary>
    ''' <param name="p_Text">
    ''' The text to
    ''' </param>
    Public Shared Function SplitWordsToUnderscoredPhrases(p_Text As String) As String

        ' "MyXMLFile" becomes "My_X_M_L_File"; letters keep their case.
        Return s_SplitCaseLetters.Replace(p_Text, Function(m As Match) If(m.Index > 0, "_" & m.Value, m.Value))
    End Function

    ''' <summary>
    ''' Returns the number of occurrences of a subString in the string.
    ''' </summary>
    ''' <param name="s">
    ''' String to search.
    ''' </param>
    ''' <param name="stringToFind">
    ''' Sub-string to find.
    ''' </param>
    ''' <param name="start">
    ''' Starting position to search. Position 1 indicates the first character
    ''' in s.
    ''' </param>
    ''' <param name="compare">
    ''' Method of string comparison.
    ''' </param>
    ''' <returns></returns>
    Public Shared Function CountSubString(s As String,
                                          stringToFind As String,
                                          Optional start As Integer = 1,
                                          Optional compare As CompareMethod = CompareMethod.Text) As Integer

        Dim countOfSubStrings As Integer
        Dim pos As Integer

        If (stringToFind = "") Then
            Throw New ArgumentException("stringToFind")
        End If

        ' start is 1-based as in InStr; 0 or less throws.
        If (start < 1) Then
            Throw New ArgumentOutOfRangeException("start")
        End If

        If (s = "") Then
            countOfSubStrings = 0
            Return (countOfSubStrings)
        End If

        pos = start
        Do
            ' The default compare is Text, so counting ignores case unless Binary is passed.
            pos = InStr(pos, s, stringToFind, compare)
            If pos > 0 Then
                countOfSubStrings += 1
                ' Advancing by one character counts overlapping matches: "aaaa" holds "aa"
                ' three times.
                pos += 1
            End If
        Loop While pos > 0

        Return (countOfSubStrings)

    End Function

    ''' <summary>
    ''' Goes through a string one character at a time and returns a string
    ''' completely stripped of any single-quote or double-quote characters.
    ''' </summary>
    ''' <param name="theS"></param>
    Public Shared Function StripSingleAndDoubleQuotesFromString(theS As String) As String
        Dim index As Integer
        Dim s As String
        s = String.Empty

        ' Len and Mid accept Nothing, which gives String.Empty. It's "ok" becomes Its ok.
        For index = 1 To Len(theS)
            If (String.Compare(Mid(theS, index, 1), """", StringComparison.Ordinal) <> 0) And (String.Compare(Mid(theS, index, 1), "'", StringComparison.Ordinal) <> 0) Then
                s &= Mid(theS, index, 1)
            End If
    Next
        Return (s)
    End Function

    ''' <summary>
    ''' Converts a string form of a number in the Invariant Culture range to
    ''' its double-precision form using a 'tolerance-free' string and double-precision comparison.
    ''' When the value cannot be converted, then either a Double.NaN, Double.PositiveInfinity
    ''' or Double.NegativeInfinity is returned. This function tests for the following
    ''' Infinities and represents them using the corresponding Double class constants:
    ''' +Infinity | Infinity | +∞ | ∞ (from String class constants prefixed with "For Infinity")
    ''' -Infinity | -∞ (from String class constants prefixed with "For NegativeInfinity")
    ''' NaN, ' (from String class constants prefixed with "For NaN")
    ''' </summary>
    ''' <param name="p_Text">
    ''' The string to interpret.
    ''' </param>
    ''' <returns>
    ''' Returns the double-precision number or Double.NaN, Double.PositiveInfinity
    ''' or Double.NegativeInfinity when the string cannot be used to represent the number.
    ''' </returns>
    Public Shared Function InvariantTextToDouble(p_Text As String) As Double

        Dim v As Double
        ' Special words are matched after upper-casing, so "infinity", "-Infinity" and "nan"
        ' are accepted in any case; p_Text must not be Nothing.
        Dim upperText As String = p_Text.ToUpperInvariant

        Select Case upperText
            Case "+INFINITY", "INFINITY", "∞", "+∞"
                Return Double.PositiveInfinity

            Case "-INFINITY", "-∞"
                Return Double.NegativeInfinity

            Case "NAN"
                Return Double.NaN

            Case Else
                ' NumberStyles.Any allows white space, thousands separators, exponents and
                ' parentheses, so "(1,234.5)" parses as -1234.5. Unparsable text also gives
                ' NaN, so a NaN result does not tell "NaN" apart from bad input.
                If Not (Double.TryParse(p_Text, Globalization.NumberStyles.Any, Globalization.CultureInfo.InvariantCulture, v)) Then
                    v = Double.NaN
                End If

                Return v
        End Select

    End Function

    ''' <summary>
    ''' Converts a double-precision number to its string form
    ''' in the Invariant Culture range using a 'tolerance-free' string and double-precision comparison.
    ''' When the value cannot be converted, then either Double.NaN, Double.PositiveInfinity
    ''' or Double.NegativeInfinity is tested for first and returns one of the following strings.
    ''' Double.PositiveInfinity -> "+Infinity".
    ''' Double.NegativeInfinity -> "-Infinity".
    ''' Double.NaN -> "NaN".
    ''' </summary>
    ''' <param name="p_Value">
    ''' The number to format.
    ''' </param>
    ''' <returns>
    ''' Returns either the value of any of the Double class' Nan-related values as a string.
    ''' </returns>
    Public Shared Function DoubleToInvariantText(p_Value As Double) As String

        ' These three strings are read back by InvariantTextToDouble.
        If Double.IsPositiveInfinity(p_Value) Then
            Return "+Infinity"

        ElseIf Double.IsNegativeInfinity(p_Value) Then
            Return "-Infinity"

        ElseIf Double.IsNaN(p_Value) Then
            Return "NaN"

        Else
            ' Str always uses "." as the decimal separator and puts a space before
            ' non-negative numbers, which Trim removes: 1.5 gives "1.5".
            Return Str(p_Value).Trim
        End If

    End Function

    ''' <summary>
    ''' Computes the SHA-256 for the specified text based on ASCII encoding.
    ''' </summary>
    Public Shared Function ComputeHash_SHA256(p_Input As String) As String

        ' ASCII encoding turns every non-ASCII character into "?", so "é" and "?" hash the
        ' same; Nothing throws.
        Dim rawData = System.Text.Encoding.ASCII.GetBytes(p_Input)
        Dim digest As Byte()
        Dim builder As Text.StringBuilder

        Using hash As Security.Cryptography.SHA256Managed =
            New Security.Cryptography.SHA256Managed
            digest = hash.ComputeHash(rawData)
        End Using

        builder = New Text.StringBuilder

        ' Two lowercase hex digits per byte give a 64-character result.
        For Each b In digest
            builder.Append(b.ToString("x2"))
        Next

        Return builder.ToString()
    End Function

    ''' <summary>
    ''' Converts the specified dictionary into a string containing
    ''' all key-value pairs with one record per row.
    ''' </summary>
    ''' <param name="p_Dictionary">
    ''' The dictionary to convert into text.
    ''' </param>
    ''' <param name="p_RecordSeparator">
    ''' String to use to separate each record.
    ''' </param>
    ''' <param name="p_KeyValueSeparator">
    ''' String to use to separate the key-value on a row.
    ''' </param>
    ''' <returns>
    ''' Returns the text produce or string.empty if the dictionary is nothing
    ''' or empty.
    ''' </returns>
    Public Shared Function DictionaryToJoinedString(p_Dictionary As Dictionary(Of String, String),
                                                    Optional p_RecordSeparator As String = "|",
                                                    Optional p_KeyValueSeparator As String = "-") As String

        If (p_Dictionary Is Nothing) OrElse
           (p_Dictionary.Count = 0) Then
            Return String.Empty
        End If

        ' Keys and values are joined as they are, without escaping; {"a":"1","b":"2"} gives
        ' "a-1|b-2" in the dictionary's enumeration order.
        Return String.Join(p_RecordSeparator,
                           p_Dictionary.Select(Function(kp) String.Format("{0}{1}{2}",
                                                                          kp.Key,
                                                                          p_KeyValueSeparator,
                                                                          kp.Value)
                                              )
                           )

    End Function

End Class
