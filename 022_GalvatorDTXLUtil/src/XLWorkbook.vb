Public Class XLWorkbook
    ''' <summary>
    ''' Excel workbooks have a hidden property named 'AutoSaveOn' which, if True, causes them
    ''' to be saved automatically as they are closed. This property is not exposed through the
    ''' strongly-typed Excel object model, so we have to access it through this late binding
    ''' wrapper.
    ''' </summary>
    ''' <returns>Boolean</returns>
    ''' <remarks>
    ''' If the property is retrieved or set on Excel 4 the VB error object will contain an error.
    ''' </remarks>
    Public Shared Property AutoSaveOn(p_Workbook As Microsoft.Office.Interop.Excel.Workbook) As Boolean
        Get
            Try
                ' This member is reached by late binding. Any failure, including a missing member,
                ' reads as False.
                Return CBool(CallByName(p_Workbook, "AutoSaveOn", CallType.Get))
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                ' Failures are ignored, so the setting may silently not apply.
                CallByName(p_Workbook, "AutoSaveOn", CallType.Let, value)
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Returns the specified workbook or Nothing.
    ''' </summary>
    ''' <param name="p_Application"></param>
    ''' <param name="p_Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function FromName(ByVal p_Application As Microsoft.Office.Interop.Excel.Application, _
     ByVal p_Name As String) As Microsoft.Office.Interop.Excel.Workbook
        Try
            ' Workbooks(name) throws when no open workbook has that name, and that becomes
            ' Nothing.
            Return p_Application.Workbooks(p_Name)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function


    ''' <summary>
    ''' Creates and returns a new workbook. If p_Application.ScreenUpdating = False, the workbook
    ''' will be invisible. (Just creating the workbook makes it visible, even if it is subsequently
    ''' hidden.)
    ''' </summary>
    ''' <param name="p_Application"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Create(ByVal p_Application As Microsoft.Office.Interop.Excel.Application) As Microsoft.Office.Interop.Excel.Workbook
        With p_Application
            Dim wb As Microsoft.Office.Interop.Excel.Workbook = .Workbooks.Add()
            If Not .ScreenUpdating Then
                ' Need to preserve window state, because hiding window merely to preserve
                ' Application.ScreenUpdating is not acceptable.
                On Error Resume Next
                With wb.Windows(1)
                    ' The window is minimized and then returned to its saved state, so it ends as
                    ' it began. Failures in either step are ignored, and On Error GoTo 0 restores
                    ' normal error flow before returning.
                    Dim ws As Microsoft.Office.Interop.Excel.XlWindowState = .WindowState
                    .WindowState = Microsoft.Office.Interop.Excel.XlWindowState.xlMinimized
                    .WindowState = ws
                End With
                On Error GoTo 0
            End If

            Return wb
        End With
    End Function

    ''' <summary>
    ''' Closes the workbook without asking the user to save it.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <remarks></remarks>
    Public Shared Sub CloseSilently(ByVal wb As Microsoft.Office.Interop.Excel.Workbook)
        If wb Is Nothing Then Throw New ArgumentNullException("wb")

        Dim xlApp As Microsoft.Office.Interop.Excel.Application = wb.Application

        Dim l_DisplayAlerts As Boolean       ' A placeholder for the user's Application.DisplayAlerts setting

        ' This is read before alerts are turned off, so the restore puts back the user's own
        ' value.
        l_DisplayAlerts = xlApp.DisplayAlerts

        ' With alerts off, Close does not prompt to save.
        xlApp.Application.DisplayAlerts = False

        Try
            wb.Close()
        Finally
            ' Restoring in Finally keeps the user's DisplayAlerts setting even if Close throws.
            xlApp.DisplayAlerts = l_DisplayAlerts
        End Try
    End Sub

    ''' <summary>
    ''' If a worksheet with the specified name exists in the specfied workbook,
    ''' then delete the worksheet.
    ''' </summary>
    ''' <param name="p_Workbook"></param>
    ''' <param name="p_WorksheetName"></param>
    ''' <returns>True if the worksheet already existed.</returns>
    ''' <remarks></remarks>
    Public Shared Function DeleteWorksheetIfExists(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook, _
     ByVal p_WorksheetName As String) As Boolean
        If Not XLWorksheet.Exists(p_Workbook, p_WorksheetName) Then Return False
        ' Worksheets returns an untyped item, so it is cast to Worksheet before deletion.
        XLWorksheet.DeleteSilently(CType(p_Workbook.Worksheets(p_WorksheetName), Microsoft.Office.Interop.Excel.Worksheet))

        Return True
    End Function

    ''' <summary>
    ''' Returns the specified worksheet if it exists; else returns null.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_WorksheetName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Worksheet(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByVal p_WorksheetName As String) _
     As Microsoft.Office.Interop.Excel.Worksheet
        Try
            ' Worksheets(name) throws for an unknown sheet name, and that becomes Nothing.
            Return wb.Worksheets(p_WorksheetName)
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns True if the specified workbook is already open in the specified application.
    ''' </summary>
    ''' <param name="xlApp"></param>
    ''' <param name="workbookName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function Exists(ByVal xlApp As Microsoft.Office.Interop.Excel.Application, ByVal workbookName As String) _
     As Boolean
        If xlApp Is Nothing Then Throw New ArgumentNullException("xlApp")
        ' An empty name is rejected the same way as Nothing. An unknown name makes Workbooks
        ' throw, which reads as False.
        If workbookName Is Nothing OrElse workbookName = "" Then Throw New ArgumentNullException("workbookName")

        Try
            Return (xlApp.Workbooks(workbookName) IsNot Nothing)
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' True if and only if the same workbook is referred to by both the specified RC_WorkbookOpen
    ''' objects, by name.
    ''' </summary>
    ''' <param name="wb1"></param>
    ''' <param name="wb2"></param>
    ''' <returns></returns>
    Public Shared Function Equivalent(ByVal wb1 As Microsoft.Office.Interop.Excel.Workbook, ByVal wb2 As Microsoft.Office.Interop.Excel.Workbook) As Boolean
        If wb1 Is Nothing And wb2 Is Nothing Then
            Return True
        ElseIf wb1 Is Nothing Or wb2 Is Nothing Then
            Return False
        Else

            If XLApplication.ItemStillExists(wb1) And XLApplication.ItemStillExists(wb2) Then
                ' Name is read only after both workbooks are confirmed to still exist. The
                ' comparison ignores case, so Book1.xlsx and BOOK1.XLSX match.
                Return UCase(wb1.Name) = UCase(wb2.Name)
            Else
                ' When either workbook cannot be confirmed to exist, Name is not read and
                ' reference identity alone decides.
                Return wb1 Is wb2
            End If
        End If
    End Function

    ''' <summary>
    ''' Returns True if and only if the specified workbook has a defined name of the specified name.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_Name"></param>
    ''' <param name="p_IgnoreRefErrs"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DefinedNameExists(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
     ByVal p_Name As String, Optional ByVal p_IgnoreRefErrs As Boolean = False) _
     As Boolean
        Dim xlName As Microsoft.Office.Interop.Excel.Name
        Try
            ' Names.Item throws for an unknown name, and that exception serves as the not-found
            ' signal.
            xlName = wb.Names.Item(p_Name)
        Catch ex As Exception
            Return False
        End Try

        ' With p_IgnoreRefErrs set, a name whose RefersTo contains #REF! counts as absent.
        If p_IgnoreRefErrs AndAlso InStr(xlName.RefersTo, "#REF!") > 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Workbook defined names may be case sensitive or case insensitive, depending on locale
    ''' and version of Excel. So they cannot be relied upon as a means of ensuring that Excel
    ''' permits us to define names. This function tests a name for legality without altering
    ''' the state of the workbook in any way. 
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_Name"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DefinedNameIsLegal(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
     ByVal p_Name As String) As Boolean
        ' This check comes first because Names.Add with an existing name would redefine it.
        ' Returning here means the probe below never touches a real definition.
        If DefinedNameExists(wb, p_Name) Then Return True

        Try
            ' The temporary name is deleted at once, so a legal name leaves the workbook as it
            ' was.
            wb.Names.Add(p_Name, "=0").Delete()
        Catch      ' 'p_Name' is a reserved name in this version of Excel, or not a valid name
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Makes the specified string into a string which Excel is highly likely to consider to
    ''' be legal as a defined name.
    ''' 
    ''' Reference: Excel Help, Create or change a name for a cell or a range.
    ''' </summary>
    ''' <param name="p_SourceString"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DefinedNameMakeLegal(ByVal p_SourceString As String) As String
        Dim l_OutString As String = ""
        p_SourceString = Trim(p_SourceString)

        If p_SourceString = "" Then Throw New ArgumentException("SourceString")

        For i As Integer = 0 To p_SourceString.Length - 1
            Dim l_FocalCharacter As String = p_SourceString.Substring(i, 1)
            Select Case l_FocalCharacter
                Case "A" To "Z", "a" To "z", "0" To "9", "_"
                    l_OutString = l_OutString & l_FocalCharacter
                Case Else
                    ' Skip it
            End Select
        Next i

        Dim c As String = Left(l_OutString, 1)

        ' The tests look at the first character of the filtered result, and the prefix goes on the
        ' filtered result. For example, "1 abc" becomes "_1abc".
        If IsNumeric(c) Then        ' Names cannot consist entirely of numbers
            l_OutString = "_" & l_OutString
            Return l_OutString
        ElseIf StringIsRangeReference(l_OutString) Then   ' Names cannot look like range references
            l_OutString = "_" & l_OutString
            Return l_OutString
        ElseIf UCase(c) = "R" Or UCase(c) = "C" Then
            If Len(l_OutString) = 1 Then        ' Excel reserves "C" as a shortcut for "column selected", "R" for "row selected"
                l_OutString = "_" & l_OutString
                Return l_OutString
            ElseIf Galvator.DT.Core.StringUtil.ContainsOnlyNumericCharacters(Mid(l_OutString, 2, 1)) Then ' Two or more characters
                l_OutString = "_" & l_OutString             ' Excel reserves "R[n]C" ie R1C1 for a cell reference
                Return l_OutString
            End If
        End If
        ' Only ASCII letters, digits and underscores survive the filter, so a source made solely
        ' of other characters returns an empty string.
        Return l_OutString
    End Function

    Private Shared Function StringIsRangeReference(ByVal s As String) As Boolean
        ' A reference-like string is one to three letters followed by digits. The shortest is 2
        ' characters (A1) and the longest is 10 (XFD1048576), so anything outside that span cannot
        ' be a cell address.
        If s.Length <= 1 Or s.Length > 10 Then Return False

        Dim i As Integer
        For i = 0 To s.Length - 1
            If Not Galvator.DT.Core.StringUtil.ContainsOnlyLatinCharacters(s.Substring(i, 1)) Then Exit For
        Next i

        ' i is the count of leading letters. Zero means there is no column part, i equal to the
        ' length means there is no row part, and four or more letters exceed the widest column
        ' name.
        If i = 0 Or i >= Len(s) Or i >= 4 Then Return False

        If Not Galvator.DT.Core.StringUtil.ContainsOnlyNumericCharacters(s.Substring(i)) Then Return False

        Dim l_Columns As String = s.Substring(0, i)
        Dim l_Rows As String = s.Substring(i)

        ' Same-length uppercase strings compare in column order, so XFE and above lie past the
        ' last column. One- and two-letter columns are always in range.
        If l_Columns.Length = 3 AndAlso UCase(l_Columns) > "XFD" Then Return False

        ' 1048576 is the last row, so A1048577 stays a legal name. At most 9 row digits reach this
        ' point, so CLng cannot overflow.
        If CLng(l_Rows) > 1048576 Then Return False

        Return True
    End Function

    ''' <summary>
    ''' Returns the string value of the workbook-global defined name p_Name, or p_DefaultValue.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_Name"></param>
    ''' <param name="p_DefaultValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function DefinedNameGetStringValue(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
     ByVal p_Name As String, Optional ByVal p_DefaultValue As String = Nothing) As String
        If Not DefinedNameExists(wb, p_Name) Then
            Return p_DefaultValue
        End If

        Dim xlName As Microsoft.Office.Interop.Excel.Name = wb.Names.Item(p_Name)

        ' If the defined name was created by Galvator indirectly, through XL8Init, then
        ' the expression will take the form =[Workbook.xls]name.
        ' If the defined name was created by the user directly, through Excel, then
        ' the expression will take the form =name.
        If xlName.Name.Contains("!" & p_Name) Then
            ' When the match carries a sheet qualifier ("!" before p_Name), this getter deletes it
            ' and looks again. If nothing remains under that name, p_DefaultValue is returned.
            xlName.Delete()
            Try
                xlName = wb.Names.Item(p_Name)
            Catch
                Return p_DefaultValue
            End Try
        End If

        ' Stored text ="abc" comes back as abc: first the leading = is removed, then the
        ' surrounding quotes.
        Return Galvator.DT.Core.StringUtil.RemoveSurroundingQuotes( _
         Galvator.DT.Core.StringUtil.RemoveLeadingString(xlName.Value, "="), False)?.Replace("""""", """")
    End Function

    ''' <summary>
    ''' Sets a defined name to contain a string value.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_Name"></param>
    ''' <param name="p_Value"></param>
    ''' <param name="p_Visible"></param>
    ''' <remarks></remarks>
    Public Shared Sub DefinedNameSetStringValue(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
     ByVal p_Name As String, ByVal p_Value As String, _
     Optional ByVal p_Visible As Boolean = False)       ' Out of sight, out of mind
        DefinedNameDeleteIfExists(wb, p_Name)
        ' The value is wrapped in double quotes so Excel stores it as a text constant. It is
        ' passed as RefersToLocal, the eighth argument.
        wb.Names.Add(p_Name, Type.Missing, p_Visible, Type.Missing, Type.Missing, Type.Missing, Type.Missing, "=""" & Replace(p_Value, """", """""") & """", Type.Missing, Type.Missing, Type.Missing)
    End Sub

    ''' <summary>
    ''' Deletes the specified defined name if it exists; else takes no action.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_DefinedName"></param>
    ''' <remarks></remarks>
    Public Shared Sub DefinedNameDeleteIfExists(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByVal p_DefinedName As String)
        Try
            wb.Names.Item(p_DefinedName).Delete()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the range referred to by the specified defined name, if any; else returns Nothing.
    ''' Any defined name which is an integer, like a column width, is treated as invalid.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_Name"></param>
    ''' <returns></returns>
    Public Overloads Shared Function DefinedNameGetRange(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
     ByVal p_Name As String) As Microsoft.Office.Interop.Excel.Range
        Try
            ' RefersToRange throws for names that hold no range, such as a number, so those return
            ' Nothing.
            Return wb.Names.Item(p_Name).RefersToRange
        Catch
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Sets a workbook-level defined name to refer to the specified range.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_Name"></param>
    ''' <param name="p_Range"></param>
    ''' <param name="p_Visible"></param>
    ''' <remarks></remarks>
    Public Shared Sub DefinedNameSetRange(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
     ByVal p_Name As String, ByVal p_Range As Microsoft.Office.Interop.Excel.Range, _
     Optional ByVal p_Visible As Boolean = False)       ' Out of sight, out of mind
        ' Get rid of any existing one
        DefinedNameDeleteIfExists(wb, p_Name)
        wb.Names.Add(p_Name, p_Range, p_Visible)
    End Sub

    ''' <summary>
    ''' Returns the part of the defined name formula which, for cell ranges, describes the range.
    ''' For numeric values, returns Nothing.
    ''' </summary>
    ''' <param name="p_Name"></param>
    ''' <param name="p_R1C1Format"></param>
    ''' <param name="p_IncludeRangeFormulas"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function DefinedNameGetFormula(ByVal p_Name As Microsoft.Office.Interop.Excel.Name, _
     ByVal p_R1C1Format As Boolean, ByVal p_IncludeRangeFormulas As Boolean) As String
        If Not p_IncludeRangeFormulas Then
            Try
                ' RefersToRange throws for names that hold a constant or formula. The empty Catch
                ' lets those go on to the formula read below.
                If p_Name.RefersToRange IsNot Nothing Then Return Nothing
            Catch
            End Try
        End If

        Try
            Dim sFormula As String
            If p_R1C1Format Then
                sFormula = TryCast(p_Name.RefersToR1C1, String)
            Else
                sFormula = TryCast(p_Name.RefersTo, String)
            End If

            ' Only text beginning with = is returned. Any failure here, including a formula that
            ' is Nothing, ends in Nothing.
            If String.IsNullOrEmpty(sFormula) Or Not sFormula.StartsWith("=") Then Return Nothing
            Return sFormula
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Sub DefinedNameSetNumericBoolean(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByVal p_Name As String, _
            ByVal p_Value As Boolean, Optional ByVal p_Visible As Boolean = False)
        DefinedNameDeleteIfExists(wb, p_Name)
        ' The texts 1 and 0 contain no locale-specific words or separators, so they read the same
        ' in any language. The reader accepts these numbers as well as Boolean values.
        wb.Names.Add(p_Name, Type.Missing, p_Visible, Type.Missing, Type.Missing, Type.Missing, Type.Missing, "=" & If(p_Value, "1", "0"))
    End Sub

    Public Shared Function DefinedNameGetNumericBoolean(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
            ByVal p_Name As String, _
            Optional ByVal p_DefaultValue As Boolean = False) As Boolean
        If Not DefinedNameExists(wb, p_Name) Then Return p_DefaultValue

        Try
            ' Qualifying with the workbook name makes Evaluate read this workbook's name rather
            ' than one in the active workbook. Quotes are doubled, so Q1's.xlsx becomes
            ' 'Q1''s.xlsx'!flag.
            Dim oResult As Object = wb.Application.Evaluate("'" & Replace(wb.Name, "'", "''") & "'!" & p_Name)
            ' CInt(True) is -1 in VB, so a Boolean TRUE fails this test and is caught by the type
            ' check below. Numbers other than 1, such as 2 or 0, give False. A value that cannot
            ' convert, such as text, throws and also ends in False, not p_DefaultValue.
            If CInt(oResult) = 1 Then
                Return True
            ElseIf oResult.GetType Is GetType(Boolean) Then
                Return CBool(oResult)
            End If
        Catch
            ' Do nothing; fall through
        End Try
        Return False
    End Function


    ''' <summary>
    ''' Replaces the current definition with the one specified, which will now be 
    ''' interpreted given the xlUS1 notation
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_Name">The name to create</param>
    ''' <param name="p_LocalFormula">Its new definition, an xlUS1 formula eg =COUNTIF(A1:A5,"dog")+2^2.</param>
    Public Shared Sub DefinedNameSetLocalFormula(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByVal p_Name As String, _
        ByVal p_LocalFormula As String, Optional ByVal p_Visible As Boolean = False)
        DefinedNameDeleteIfExists(wb, p_Name)
        ' p_LocalFormula is passed as RefersToLocal, the eighth argument of Names.Add.
        wb.Names.Add(p_Name, Type.Missing, p_Visible, Type.Missing, Type.Missing, Type.Missing, Type.Missing, p_LocalFormula)
    End Sub

    ''' <summary>
    ''' This function expects as input a string in the form of xlUS Reference. That is not
    ''' the kind of reference in R1C1 format, it is the local format of the user such as
    ''' $A$1:$B$2
    ''' The benefit of this function is that convert from local language syntax to US notation
    ''' that can be processed by defined names
    ''' </summary>
    Public Shared Sub DefinedNameSetStringRangeReferenceUS(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
            ByVal p_Name As String, ByVal p_Reference As String, Optional ByVal p_Visible As Boolean = False)
        ' p_Reference is passed as RefersTo, the second argument of Names.Add.
        wb.Names.Add(p_Name, p_Reference, p_Visible)
    End Sub

    ''' <summary>
    ''' This function expects as input a string in the form of xlUS Reference. That is not
    ''' the kind of reference in R1C1 format, it is the local format of the user such as
    ''' $A$1:$B$2
    ''' The benefit of this function is that convert from local language syntax to US notation
    ''' that can be processed by defined names
    ''' </summary>
    Public Shared Sub DefinedNameSetStringRangeReferenceLocal(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
            ByVal p_Name As String, ByVal p_Reference As String, Optional ByVal p_Visible As Boolean = False)
        ' p_Reference is passed as RefersToLocal, the eighth argument. The skipped positions stay
        ' unset.
        wb.Names.Add(p_Name, , p_Visible, , , , , p_Reference)
    End Sub

    Public Shared Sub DefinedNameSetNumericValue(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
            ByVal p_Name As String, ByVal p_Value As Double, Optional ByVal p_Visible As Boolean = False)
        DefinedNameDeleteIfExists(wb, p_Name)
        ' "=" & p_Value formats the Double in the current culture, so 1.5 may become =1,5. It is
        ' passed as RefersToLocal, the eighth argument of Names.Add, which is read in local
        ' syntax.
        wb.Names.Add(p_Name, Type.Missing, p_Visible, Type.Missing, Type.Missing, Type.Missing, _
            Type.Missing, "=" & p_Value)
    End Sub


    ''' <summary>
    ''' Returns the numeric value of the workbook-global defined name p_Name, or p_DefaultValue. It must be a numeric value.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_Name"></param>
    ''' <param name="p_DefaultValue"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overloads Shared Function DefinedNameGetNumericValue(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByVal p_Name As String, Optional ByVal p_DefaultValue As Double = Double.NaN) As Double
        ' The NaN default lets callers tell a missing name apart from a stored 0.
        If Not DefinedNameExists(wb, p_Name) Then Return p_DefaultValue

        Try
            Dim oResult As Object = wb.Application.Evaluate("'" & Replace(wb.Name, "'", "''") & "'!" & p_Name)
            ' Excel error values can arrive from Evaluate as integers, which IsNumeric accepts, so
            ' they are excluded here. Such values, and any failure, give p_DefaultValue.
            If Not oResult Is Nothing AndAlso IsNumeric(oResult) AndAlso Not XLApplication.IsExcelErrorValue(oResult) Then Return CDbl(oResult)
        Catch
            ' Do nothing; fall through
        End Try

        Return p_DefaultValue
    End Function


    ''' <summary>
    ''' This method is designed to deal with a bug in Excel which was frequently seen
    ''' when used Excel from a macro or as part of a VSTO addin. In those circumstances
    ''' whenever a new workbook was opened Excel behaved as though the user had
    ''' immediately chosen File > New. It created a blank new workbook and then
    ''' opened the one that we wanted.
    ''' This method implements a published workaround.
    ''' Remove the blank new workbook if appropriate.
    ''' </summary>
    ''' <param name="p_WorkbookJustOpened"></param>
    ''' <remarks></remarks>
    Public Shared Sub RemoveUntouchedWorkbookIfAppropriate(ByVal p_WorkbookJustOpened As Microsoft.Office.Interop.Excel.Workbook)
        ' A just-opened workbook with an empty Path has never been saved, and nothing is closed in
        ' that case.
        Dim nWorkbooksWithVisibleWindow As Integer = 0
        Dim pWorkbookCreatedAccidentally As Microsoft.Office.Interop.Excel.Workbook = Nothing

        '   Is the workbook we've just opened a normally-named one or does it have a generated name?
        If p_WorkbookJustOpened.Path <> "" Then
            '   We've just opened a workbook with a normal name: Is it safe to close one with a generated name?
            '   We can only close a workbook created accidentally if there are only two open workbooks
            '   one of which is the workbook created accidentally
            For Each openWorkbook As Microsoft.Office.Interop.Excel.Workbook In p_WorkbookJustOpened.Application.Workbooks
                ' Every open workbook is assumed to have at least one window. Only visible windows
                ' are counted, so hidden workbooks do not block the cleanup.
                If openWorkbook.Windows(1).Visible Then nWorkbooksWithVisibleWindow = nWorkbooksWithVisibleWindow + 1
                ' The candidate ends up as the last workbook in collection order other than the
                ' one just opened.
                If p_WorkbookJustOpened IsNot openWorkbook Then pWorkbookCreatedAccidentally = openWorkbook
            Next openWorkbook

            ' Cleanup needs exactly two visible workbooks. Even then, the candidate is closed only
            ' if it was never saved and has no changes.
            If nWorkbooksWithVisibleWindow = 2 Then
                '   In these circumstances, closing a workbook should always be OK
                If IsBlankNew(pWorkbookCreatedAccidentally) Then
                    CloseSilently(pWorkbookCreatedAccidentally)
                Else
                    ' Don't delete worksheets from our accidental 'new' workbook, because it
                    ' isn't new
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Is this a workbook with a generated name, which is unsaved? I.e. at very early stages of
    ''' development, Excel creates a new blank workbook with a name 'Workbook1' upwards for each
    ''' instance which is opened, and this code returns True for these workbooks.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsBlankNew(ByVal wb As Microsoft.Office.Interop.Excel.Workbook) As Boolean
        ' In VB, = treats Nothing and "" alike, so an empty Path counts. Saved True means nothing
        ' has changed since the workbook was created.
        Return (wb.Path = Nothing AndAlso wb.Saved)
    End Function
    ''' <summary>
    ''' Opens the specified workbook and returns it. If necessary, blocks any Workbook_Open
    ''' event handler or other Excel events from running.
    ''' </summary>
    ''' <param name="p_ExcelApplication"></param>
    ''' <param name="p_FilePath"></param>
    ''' <param name="p_BlockExcelEvents"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function OpenFromFile(ByVal p_ExcelApplication As Microsoft.Office.Interop.Excel.Application, _
     ByVal p_FilePath As String, ByVal p_BlockExcelEvents As Boolean) As Microsoft.Office.Interop.Excel.Workbook

        ' Don't permit Excel's 'new' event for the workbook which is going to be deleted to fire

        Dim l_EnableEvents As Boolean = p_ExcelApplication.EnableEvents

        Try
            If p_BlockExcelEvents Then
                p_ExcelApplication.EnableEvents = False
            End If
            ' Return inside Try still runs Finally first, so EnableEvents is restored whether Open
            ' succeeds or throws. The setting is written back only when it was changed.
            Return p_ExcelApplication.Workbooks.Open(p_FilePath)
        Finally
            If p_BlockExcelEvents Then
                p_ExcelApplication.EnableEvents = l_EnableEvents
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the workbook name, single-quoted, with embedded single quotes doubled up, followed
    ''' by '!'. This is the standard way of qualifying the source workbook name in Excel.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <remarks></remarks>
    Public Shared Function WorkbookQualificationPrefix(ByVal wb As Microsoft.Office.Interop.Excel.Workbook) As String
        If wb Is Nothing Then Throw New ArgumentNullException(("wb"))

        ' For example, Q1's.xlsx becomes 'Q1''s.xlsx'!.
        Dim s As String = Replace(wb.Name, "'", "''")
        s = "'" & s & "'!"
        Return s
    End Function

    ''' <summary>
    ''' Qualifies a macro name with the name of the specified workbook.
    ''' </summary>
    ''' <param name="Wb"></param>
    ''' <param name="macroName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function QualifyMacroName(ByVal Wb As Microsoft.Office.Interop.Excel.Workbook, _
     ByVal macroName As String) As String
        ' Any ! is taken to mean the name already has a workbook prefix, so it is returned
        ' unchanged.
        If InStr(macroName, "!") = 0 Then
            Return WorkbookQualificationPrefix(Wb) & macroName
        Else
            Return macroName
        End If
    End Function


    ''' <summary>
    ''' True if either the workbook structure or the workbook window is protected against changes
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsProtected(ByVal wb As Microsoft.Office.Interop.Excel.Workbook) As Boolean
        If wb Is Nothing Then Throw New ArgumentNullException("wb")
        ' Either kind of protection on its own makes this True.
        Return wb.ProtectStructure Or wb.ProtectWindows
    End Function

    ''' <summary>
    ''' Adds the specified workbook to the AddIns collection. If p_CheckAsInstalled is True,
    ''' sets the Installed checkbox, to ensure that the addin is re-opened at the next startup.
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_CheckAsInstalled"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function WorkbookPutInAddinsList(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, _
     Optional ByVal p_CheckAsInstalled As Boolean = True) As Boolean
        If wb Is Nothing Then Throw New ArgumentNullException("wb")

        Dim ai As Microsoft.Office.Interop.Excel.AddIn
        ' 1. If this add-in is already registered, get the addin
        Try
            ' The Title is the short name - but it may not be unique - 'matching' could give the 
            ' wrong answer!!
            Dim docProps As Microsoft.Office.Core.DocumentProperties = wb.BuiltinDocumentProperties
            ' The lookup uses the Title document property. A missing Title, or no add-in with that
            ' title, throws and leads to adding by full path.
            ai = wb.Application.AddIns(docProps("Title").Value)
        Catch
            ai = Nothing
        End Try

        ' 2. Otherwise, add it.
        If ai Is Nothing Then
            Try
                ' Pass CopyFile instead to copy the addin to the Library subdirectory for the current user, for example on Windows 8 C:\Users\{username}\AppData\Roaming\Microsoft\AddIns
                ' But then there are two - which is correct? How do you copy over changes?
                ai = wb.Application.AddIns.Add(wb.FullName)  ' Not CopyFile = True
            Catch
                ai = Nothing
            End Try
        End If

        ' 3. Register the addin in the list of installed addins
        If p_CheckAsInstalled AndAlso ai IsNot Nothing Then
            ai.Installed = True
        End If
        ' This is False only when both the lookup and the add failed, and Installed is not set in
        ' that case.
        Return (ai IsNot Nothing)
    End Function

    ''' <summary>
    ''' Whenever Excel creates a new workbook, it is treated as though it had been
    ''' modified, and if the user tries to close Excel without doing anything further, a dialog
    ''' appears asking if s/he wants to save the changes. Or possibly it doesn't appear, but the
    ''' interface is disabled.
    ''' 
    ''' This has to be investigated on each new version of Excel. The best procedure is to write
    ''' a test routine which determines two things:
    ''' 
    ''' - Whether accessing the FileFormat property of an Excel 12 workbook will make the workbook
    '''   appear as though it had been modified. (In Excel 9, and up to Excel 12, the OOXML file
    '''   format property is unavailable, and in any event it is only available on Excel 12. So this
    '''   test is only applicable to that version. But it could change!
    ''' 
    ''' - For subsequent versions of Excel, whether setting the StatusBar property will make the
    '''   workbook appear to have been modified. (StatusBar did not exist in Excel 9)
    ''' </summary>
    ''' <param name="wb"></param>
    ''' <param name="p_Context"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CheckIfPropertyAccessMarksWorkbookModified(ByVal wb As Microsoft.Office.Interop.Excel.Workbook, ByVal p_Context As AddinContext) As Boolean
        Dim bBugApplies As Boolean
        Dim bWasSaved As Boolean = wb.Saved
        ' Versions below Excel2010 match no Case and return False.
        Select Case p_Context.ExcelMajorVersion
            Case XLMajorVersion.Excel2010
                ' Does accessing Workbook.FileFormat (an Excel 2010 concept which is not
                ' available in earlier versions of Excel) render the file 'modified' ? RC_WorkbookOpen is
                ' disabled while this test takes place!
                On Error Resume Next
                Dim VoidResult As Object
                VoidResult = wb.FileFormat
                ' The bug applies when reading FileFormat turns a saved workbook into a modified
                ' one.
                bBugApplies = bWasSaved AndAlso Not wb.Saved
                On Error GoTo 0
            Case Is >= XLMajorVersion.Excel2013
                ' Does setting Application.StatusBar render the workbook 'modified'? In Excel 2010 
                ' RC_WorkbookOpen is disabled while this test takes place!
                On Error Resume Next

                p_Context.ExcelApplication.StatusBar = p_Context.ExcelApplication.StatusBar
                ' Writing StatusBar back to itself leaves the visible text unchanged. Only whether
                ' the assignment turns a saved workbook into a modified one matters.
                bBugApplies = bWasSaved AndAlso Not wb.Saved

                On Error GoTo 0
        End Select
        Return bBugApplies
    End Function
End Class
