' Captures Excel's regional formula settings once, when the add-in workbook is loaded, and uses
' them to convert predefined add-in formulas between US English and the user's local form. The
' constructor reads separators and array braces from Application.International. It reads localized
' error texts, Boolean words and date/time function names from formulas stored in named ranges of
' the add-in workbook, and it loads optional formula templates keyed by name.
' LocalFormulasRequireTranslation is computed from these settings and gates both translators,
' which return their input unchanged when it is false. TranslateFormula lets Excel itself do the
' conversion through a scratch cell, while TranslateSimpleFormula swaps punctuation characters one
' by one.
Imports Galvator.DT.Core
Imports Microsoft.Office.Interop

Public Class AddinLocalization

    Public ReadOnly Property LocalFormulasRequireTranslation As Boolean
        Get
            Return _LocalFormulasRequireTranslation
        End Get
    End Property

    ''' <summary>
    ''' Supplies the Excel application and the utility worksheet that TranslateFormula uses as
    ''' scratch space.
    ''' </summary>
    Private m_Context As AddinContext

    Private _LocalFormulasRequireTranslation As Boolean
    Private _ListSeparator As String
    Private _DecimalSeparator As String
    Private _DateSeparator As String
    Private _ArrayOpenBrace As String
    Private _ArrayCloseBrace As String
    Private _ArrayColumnSeparator As String
    Private _ArrayRowSeparator As String
    Private _ArrayAltSeparator As String
    ''' <summary>
    ''' Not read from Excel but derived by DetermineArrayDateSeparator from the array separators.
    ''' </summary>
    Private _ArrayDateSeparator As String
    Private _NAErrorText As String
    Private _ValueErrorText As String
    Private _DateFunctionName As String
    Private _TimeFunctionName As String
    Private _DateValueFunctionName As String
    Private _DateOrder As String
    ''' <summary>
    ''' Local spellings of TRUE and FALSE, used by BooleanText to write and by BooleanValue to
    ''' parse.
    ''' </summary>
    Private m_BooleanTrueText As String
    Private m_BooleanFalseText As String

    ''' <summary>
    ''' Stays Nothing when the add-in workbook defines no TranslatedFormulaTemplates name, and
    ''' GetTranslatedFormulaTemplate then throws.
    ''' </summary>
    Private m_TranslatedFormulaTemplates As Dictionary(Of String, String)

    Public ReadOnly Property ListSeparator As String
        Get
            Return _ListSeparator
        End Get
    End Property

    Public ReadOnly Property DecimalSeparator As String
        Get
            Return _DecimalSeparator
        End Get
    End Property

    Public ReadOnly Property DateSeparator As String
        Get
            Return _DateSeparator
        End Get
    End Property

    Public ReadOnly Property ArrayOpenBrace As String
        Get
            Return _ArrayOpenBrace
        End Get
    End Property

    Public ReadOnly Property ArrayCloseBrace As String
        Get
            Return _ArrayCloseBrace
        End Get
    End Property

    Public ReadOnly Property ArrayColumnSeparator As String
        Get
            Return _ArrayColumnSeparator
        End Get
    End Property

    Public ReadOnly Property ArrayRowSeparator As String
        Get
            Return _ArrayRowSeparator
        End Get
    End Property

    Public ReadOnly Property ArrayAltSeparator As String
        Get
            Return _ArrayAltSeparator
        End Get
    End Property

    Public ReadOnly Property ArrayDateSeparator As String
        Get
            Return _ArrayDateSeparator
        End Get
    End Property

    Public ReadOnly Property NAErrorText As String
        Get
            Return _NAErrorText
        End Get
    End Property

    Public ReadOnly Property ValueErrorText As String
        Get
            Return _ValueErrorText
        End Get
    End Property

    Public ReadOnly Property DateFunctionName As String
        Get
            Return _DateFunctionName
        End Get
    End Property

    Public ReadOnly Property TimeFunctionName As String
        Get
            Return _TimeFunctionName
        End Get
    End Property

    Public ReadOnly Property DateValueFunctionName As String
        Get
            Return _DateValueFunctionName
        End Get
    End Property

    Public ReadOnly Property DateOrder As String
        Get
            Return _DateOrder
        End Get
    End Property

    ''' <summary>
    ''' Collection of localization settings (e.g., day/month order, alternative row/column separator, etc.)
    ''' as defined in the Excel application when the addin is initialized.
    ''' </summary>
    Public Sub New(p_Context As AddinContext,
                   p_AddinWorkbook As Excel.Workbook)
        m_Context = p_Context
        Dim xla = p_AddinWorkbook.Application
        Dim rngLoc As Excel.Range

        ' Any failure in this block, such as a missing named range, surfaces to the caller as a
        ' single InvalidOperationException.
        Try
            _ListSeparator = xla.International(Excel.XlApplicationInternational.xlListSeparator)
            _DecimalSeparator = xla.International(Excel.XlApplicationInternational.xlDecimalSeparator)
            _DateSeparator = xla.International(Excel.XlApplicationInternational.xlDateSeparator)
            _DateOrder = xla.International(Excel.XlApplicationInternational.xlDateOrder)
            _ArrayColumnSeparator = xla.International(Excel.XlApplicationInternational.xlColumnSeparator)
            _ArrayRowSeparator = xla.International(Excel.XlApplicationInternational.xlRowSeparator)
            _ArrayAltSeparator = xla.International(Excel.XlApplicationInternational.xlAlternateArraySeparator)
            _ArrayOpenBrace = xla.International(Excel.XlApplicationInternational.xlLeftBrace)
            _ArrayCloseBrace = xla.International(Excel.XlApplicationInternational.xlRightBrace)
            ' Must run after the column and row separators are assigned, because
            ' DetermineArrayDateSeparator compares against them.
            _ArrayDateSeparator = DetermineArrayDateSeparator()

            ' These cells hold formulas, and FormulaLocal returns them in the running Excel's
            ' language. Removing the leading "=" leaves only the localized text, so a cell holding
            ' =TRUE yields the local word for TRUE.
            rngLoc = p_AddinWorkbook.Names("Dtools5ExcelStrings").RefersToRange
            _NAErrorText = StringUtil.RemoveLeadingString(XLRange.Cell(rngLoc, 2, 1).FormulaLocal, "=")
            _ValueErrorText = StringUtil.RemoveLeadingString(XLRange.Cell(rngLoc, 7, 1).FormulaLocal, "=")
            m_BooleanTrueText = StringUtil.RemoveLeadingString(XLRange.Cell(rngLoc, 8, 1).FormulaLocal, "=")
            m_BooleanFalseText = StringUtil.RemoveLeadingString(XLRange.Cell(rngLoc, 9, 1).FormulaLocal, "=")

            rngLoc = p_AddinWorkbook.Names("DateAndTimeExcelStrings").RefersToRange
            ' Rows 1 to 3 hold sample calls to the date, time and date-value functions, and only
            ' the localized name before the first parenthesis is kept.
            _DateFunctionName = ExtractLocalizedFunctionName(XLRange.Cell(rngLoc, 1, 1))
            _TimeFunctionName = ExtractLocalizedFunctionName(XLRange.Cell(rngLoc, 2, 1))
            _DateValueFunctionName = ExtractLocalizedFunctionName(XLRange.Cell(rngLoc, 3, 1))

            ' True if Excel shows non-English function names or if any separator or brace differs
            ' from the US set. A comma decimal separator alone makes this true even when function
            ' names are English.
            _LocalFormulasRequireTranslation = CBool(xla.International(Excel.XlApplicationInternational.xlNonEnglishFunctions)) _
                                               Or ListSeparator <> "," _
                                               Or DecimalSeparator <> "." _
                                               Or ArrayOpenBrace <> "{" _
                                               Or ArrayCloseBrace <> "}" _
                                               Or ArrayColumnSeparator <> "," _
                                               Or ArrayRowSeparator <> ";"

            ' Column 1 gives the key through Value and column 2 gives the template through
            ' FormulaLocal, so templates are stored in local form. A duplicate key makes
            ' Dictionary.Add throw, and the constructor then fails through the Catch.
            If XLWorkbook.DefinedNameExists(p_AddinWorkbook, "TranslatedFormulaTemplates", False) Then
                m_TranslatedFormulaTemplates = New Dictionary(Of String, String)
                rngLoc = p_AddinWorkbook.Names("TranslatedFormulaTemplates").RefersToRange
                For iRow As Integer = 1 To rngLoc.Rows.Count Step 1
                    Dim templateKey As String = CStr(XLRange.Cell(rngLoc, iRow, 1).Value)
                    Dim template As String = CStr(XLRange.Cell(rngLoc, iRow, 2).FormulaLocal)
                    m_TranslatedFormulaTemplates.Add(templateKey, template)
                Next
            End If
        Catch ex As Exception
            Throw New InvalidOperationException("Unable to read add-in localization information.")
        End Try
    End Sub

    ''' <summary>
    ''' Find a localization-safe character to use as a date separator when working form array formulas.
    ''' </summary>
    ''' <returns></returns>
    Private Function DetermineArrayDateSeparator() As String
        ' CStr formats this date-time sample with the current culture, so the text shows which
        ' characters local dates and times actually use.
        Dim candidate As String = CStr(DateTime.FromOADate(40000.5))

        ' Prefers the column separator, then the row separator, and falls back to a backslash only
        ' when both appear in the sample. For example, a sample containing "," but not ";" with
        ' those separators returns ";".
        If Not candidate.Contains(ArrayColumnSeparator) Then Return ArrayColumnSeparator
        If Not candidate.Contains(ArrayRowSeparator) Then Return ArrayRowSeparator

        Return "\"
    End Function

    ''' <summary>
    ''' For a cell whose formula is =DATE(2000,1,1) in an English Excel this returns "DATE". A
    ''' formula without "(" is returned whole, without the "=".
    ''' </summary>
    Private Function ExtractLocalizedFunctionName(p_Cell As Excel.Range) As String
        Dim fml As String = StringUtil.RemoveLeadingString(p_Cell.FormulaLocal, "=")
        Return fml.Split("("c)(0)
    End Function

    Public Function BooleanText(p_Value As Boolean) As String
        If p_Value Then
            Return m_BooleanTrueText
        Else
            Return m_BooleanFalseText
        End If
    End Function

    ''' <summary>
    ''' Compares the trimmed text to the local Boolean words without regard to case. Any other text,
    ''' including an empty one, throws.
    ''' </summary>
    Public Function BooleanValue(p_Value As String) As Boolean
        p_Value = Trim(p_Value)

        If StrComp(p_Value, m_BooleanTrueText, CompareMethod.Text) = 0 Then
            Return True
        ElseIf StrComp(p_Value, m_BooleanFalseText, CompareMethod.Text) = 0 Then
            Return False
        Else
            Throw New Exception("Unrecognized Boolean Value")
        End If
    End Function

    ''' <summary>
    ''' Translate a formula between English (US) and the current user locale. 
    ''' This method is intended only for use with predefined addin formulas, because user-specified formulas must 
    ''' always be specified in the current user locale/UI. 
    ''' The p_Mode argument allows for a conversion in either direction, *but* it should only be used with addin
    ''' formulas that are expected to be known in advance and may vary depending on the Excel version and settings.
    ''' Any formula that is user entered should *not* be passed thru this method.
    ''' </summary>
    ''' <param name="p_SourceFormula">Formula to be translated.</param>
    ''' <param name="p_Mode">Whether to translate from US->Local or Local->US.</param>
    ''' <returns>Translated formula.</returns>
    ''' <remarks>For use only with predefined addin formulas (see above).</remarks>
    Public Function TranslateFormula(p_SourceFormula As String, Optional p_Mode As TranslateFormulaMode = TranslateFormulaMode.LocalToUS) As String
        ' Blank input and settings that already match US formula syntax need no Excel round trip.
        If String.IsNullOrWhiteSpace(p_SourceFormula) Then Return p_SourceFormula
        If Not LocalFormulasRequireTranslation Then Return p_SourceFormula

        Dim ips As InterfaceState = Nothing

        Try
            ' Cell A1 of this worksheet is overwritten on every call, so it must hold nothing that
            ' matters.
            Dim wksUtil As Excel.Worksheet = m_Context.Excel4UtilityMacroWorksheet
            If wksUtil Is Nothing Then Throw New Exception("Formula translations have not been configured for this add-in.")

            'We must speed up Excel in order to translate into local, or else errors or incorrect results occur:
            ips = XLApplication.SetInterfaceState(m_Context.ExcelApplication, "", False, True, False, False, False, False)

            'We must trim the add-in formula prior to use, or the "form" feature used below does not work:
            p_SourceFormula = p_SourceFormula.Trim

            Dim formulaStartsWithEqualSign As Boolean = p_SourceFormula.StartsWith("=")
            If Not formulaStartsWithEqualSign Then p_SourceFormula = "=" & p_SourceFormula

            Dim translatedFormula As String
            Dim outputCell As Excel.Range = wksUtil.Cells(1, 1)
            ' Writes the text in the source dialect and reads it back in the target dialect. For
            ' example, US to local uses the Formula setter and the FormulaLocal getter. The
            ' default mode is local to US.
            Select Case p_Mode
                Case TranslateFormulaMode.USToLocal
                    XLRange.SetFormulaX(m_Context, outputCell, p_SourceFormula)
                    translatedFormula = XLRange.GetFormulaXLocal(m_Context, outputCell, False)
                Case TranslateFormulaMode.LocalToUS
                    XLRange.SetFormulaXLocal(m_Context, outputCell, p_SourceFormula)
                    translatedFormula = XLRange.GetFormulaX(m_Context, outputCell, False)
                Case Else
                    Throw New ArgumentOutOfRangeException("Mode")
            End Select

            If Not formulaStartsWithEqualSign Then translatedFormula = StringUtil.RemoveLeadingString(translatedFormula, "=")
            Return translatedFormula
        Catch ex As Exception
            ' Every failure, including an unconfigured worksheet or an unknown mode, reaches the
            ' caller as a displayable exception with the inner message appended.
            Throw New PalDisplayableException(Localization.UTStr("Unable to translate formula." & Chr(13) & Chr(10) & ex.Message))
        Finally
            ' ips stays Nothing if the failure came before SetInterfaceState, so only a state that
            ' was actually changed gets restored.
            If ips IsNot Nothing Then
                ips.Restore(m_Context.ExcelApplication, False)
                ips = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Translate a formula between English (US) and the current user locale. 
    ''' This method performs a simple character-by-character translation between US and local formulas.
    ''' It exists for translating named ranges when originally written in local but later stored in English.
    ''' </summary>
    ''' <param name="p_SourceFormula">Formula to be translated.</param>
    ''' <param name="p_Mode">Whether to translate from US->Local or Local->US.</param>
    ''' <returns>Translated formula.</returns>
    ''' <remarks>For use only with predefined addin formulas (see above).</remarks>
    Public Function TranslateSimpleFormula(p_SourceFormula As String,
                                           p_Mode As TranslateFormulaMode) As String

        Dim formula As String = p_SourceFormula

        If String.IsNullOrWhiteSpace(formula) Then Return formula
        If Not LocalFormulasRequireTranslation Then Return formula

        Dim UsListSeparator As Char
        Dim UsDecimalSeparator As Char
        Dim UsArrayOpen As Char
        Dim UsArrayClose As Char
        Dim UsArrayRowSep As Char
        Dim UsArrayColSep As Char
        Dim UsArrayAltSep As Char
        Dim LocalListSeparator As Char
        Dim LocalDecimalSeparator As Char
        Dim LocalArrayOpen As Char
        Dim LocalArrayClose As Char
        Dim LocalArrayRowSep As Char
        Dim LocalArrayColSep As Char

        ' In LocalToUS the Local variables hold this Excel's characters and the Us variables hold
        ' US ones. The other mode swaps the roles, so one loop converts either way, with the Us
        ' variables always meaning the target. Assigning a String to a Char keeps only its first
        ' character.
        If p_Mode = TranslateFormulaMode.LocalToUS Then
            LocalListSeparator = Me.ListSeparator
            UsListSeparator = ","
            LocalDecimalSeparator = Me.DecimalSeparator
            UsDecimalSeparator = "."
            LocalArrayOpen = Me.ArrayOpenBrace
            UsArrayOpen = "{"
            LocalArrayClose = Me.ArrayCloseBrace
            UsArrayClose = "}"
            LocalArrayRowSep = Me.ArrayRowSeparator
            UsArrayRowSep = ";"
            LocalArrayColSep = Me.ArrayColumnSeparator
            UsArrayColSep = ","
            ' The US alternate array separator replaces a target row or column separator that
            ' would collide with the target decimal separator.
            UsArrayAltSep = "@"
        Else
            LocalListSeparator = ","
            UsListSeparator = Me.ListSeparator
            LocalDecimalSeparator = "."
            UsDecimalSeparator = Me.DecimalSeparator
            LocalArrayOpen = "{"
            UsArrayOpen = Me.ArrayOpenBrace
            LocalArrayClose = "}"
            UsArrayClose = Me.ArrayCloseBrace
            LocalArrayRowSep = ";"
            UsArrayRowSep = Me.ArrayRowSeparator
            LocalArrayColSep = ","
            UsArrayColSep = Me.ArrayColumnSeparator
            UsArrayAltSep = Me.ArrayAltSeparator
        End If

        ' Walks the characters and tracks whether the scan is inside a quoted string, where
        ' nothing is changed, or inside an array constant. A doubled quote toggles inString twice
        ' and so leaves it unchanged.
        Dim formLen As Integer = p_SourceFormula.Length
        Dim inString As Boolean = False
        Dim inArray As Boolean = False

        For i = 0 To formLen - 1
            Dim currentChar As Char = formula(i)

            If currentChar = """"c Then
                inString = Not inString
            ElseIf currentChar = LocalArrayOpen AndAlso Not inString Then
                inArray = True
                currentChar = UsArrayOpen
            ElseIf currentChar = LocalArrayClose AndAlso Not inString Then
                inArray = False
                currentChar = UsArrayClose
            ElseIf inArray Then
                Select Case currentChar
                    Case LocalArrayRowSep
                        currentChar = UsArrayRowSep
                        If currentChar = UsDecimalSeparator Then currentChar = UsArrayAltSep
                    Case LocalArrayColSep
                        currentChar = UsArrayColSep
                        If currentChar = UsDecimalSeparator Then currentChar = UsArrayAltSep
                    Case LocalDecimalSeparator
                        currentChar = UsDecimalSeparator
                End Select
            ElseIf Not inString Then
                Select Case currentChar
                    Case LocalListSeparator
                        currentChar = UsListSeparator
                    Case LocalDecimalSeparator
                        currentChar = UsDecimalSeparator
                End Select
            End If

            ' The Mid statement overwrites the single character at 1-based position i+1 in place,
            ' so the formula keeps its length.
            Mid(formula, i + 1) = currentChar
        Next

        Return formula
    End Function

    ''' <summary>
    ''' Placeholders are written _P1, _P2 and so on and are filled from the parameters in order, and
    ''' placeholders without a parameter are left as they are. The result is in local form because
    ''' templates were read through FormulaLocal.
    ''' </summary>
    Public Function GetTranslatedFormulaTemplate(p_TemplateKey As String,
                                                 ParamArray p_SubstitutedParameters() As String) As String

        Dim template As String = Nothing

        If m_TranslatedFormulaTemplates Is Nothing Then Throw New Exception("There are not translation formula templates in this addin.")
        If Not m_TranslatedFormulaTemplates.TryGetValue(p_TemplateKey, template) Then Throw New Exception("No translated formula template could be found for the key '" & p_TemplateKey & "'.")

        ' Replaces from the highest index downward, so _P1 never eats the start of _P10 to _P19.
        ' Replacing _P1 first in "_P10" would leave the first parameter followed by "0".
        For i As Integer = p_SubstitutedParameters.Length - 1 To 0 Step -1
            template = template.Replace("_P" & (i + 1), p_SubstitutedParameters(i))
        Next

        Return template
    End Function

End Class
