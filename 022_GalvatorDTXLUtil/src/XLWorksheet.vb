Imports Microsoft.Office.Interop

Public Class XLWorksheet
    ''' <summary>
    ''' Excel outline levels run from 1, meaning ungrouped, to 8.
    ''' </summary>
    Public Const MIN_OUTLINELEVEL As Integer = 1
    Public Const MAX_OUTLINELEVEL As Integer = 8

    ''' <summary>
    ''' This should be the only Public method of creating a Worksheet
    ''' </summary>
    ''' <param name="p_Workbook"></param>
    ''' <returns></returns>
    Public Shared Function Create(ByVal p_Workbook As Excel.Workbook) As Excel.Worksheet
        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")

        ' Here we will create the new _Worksheet by calling the Add method on the Worksheets collection of the Workbook that was passed in above
        Dim oSheets As Excel.Sheets = p_Workbook.Worksheets

        ' Set the initial Sheets count.
        Dim iSheetsInitialCount As Integer = oSheets.Count

        ' Create a temp _Worksheet object for filling with the result of the Add method of the Sheets object.
        ' The result from Add within the Sheets object is an Object; it is cast to a _Worksheet here.
        ' The following Excel.Worksheet object will house this result for us.
        Dim oTempSheet As Excel.Worksheet

        ' We infinitely loop waiting for OTempSheet to become a valid _Worksheet object.
        ' At this point, we have no guarantee that the API is "ready" to accept programmatic control yet.
        ' We'll exit this loop when we have a _Worksheet object.
        Do
            ' Assign TempSheet to the result from the Sheets.Add method.
            ' This is non-interpreted, early-binding code, designed for performance.
            ' It should execute as soon as the sheet is inserted [no latecomers!]
            oTempSheet = CType(oSheets.Add(, , , ), Excel.Worksheet)

            ' This is just a "mirror" of the InitSheetsCount variable. However, it keeps being polled 
            ' to determine the current count. Once we detect a count greater than the InitSheetsCount value,
            ' exit the loop.
            Dim iSheetsCurCount As Integer = oSheets.Count

            ' We know we'll exit the loop when the CurSheetsCount is greater than initial SheetsCount.
            If iSheetsInitialCount < iSheetsCurCount Then
                'Return the temp _Worksheet object.
                Return oTempSheet
            End If

            ' Keep things from locking up.
            Application.DoEvents()
        Loop

        ' This point is never reached.
    End Function

    Public Shared Sub DeleteSilently(p_Worksheet As Excel.Worksheet)

        If p_Worksheet Is Nothing Then Throw New ArgumentNullException("Worksheet")

        Dim app As Excel.Application

        app = p_Worksheet.Application
        Dim bOldDisplayAlerts As Boolean = app.DisplayAlerts
        ' Turns off Excel's delete-confirmation prompt. The old setting is restored in the Finally
        ' block even when Delete throws.
        app.Application.DisplayAlerts = False

        ' A very hidden sheet is first demoted to hidden before Delete is called.
        If p_Worksheet.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden Then
            p_Worksheet.Visible = Excel.XlSheetVisibility.xlSheetHidden
        End If

        Try
            p_Worksheet.Delete()
        Finally
            app.DisplayAlerts = bOldDisplayAlerts

        End Try
    End Sub

    Public Shared Function FromName(ByVal wb As Excel.Workbook, ByVal worksheetName As String) As Excel.Worksheet

        Dim ws As Excel.Worksheet = Nothing

        Try
            ' Any failure in the lookup, such as an unknown name, yields Nothing instead of an
            ' exception.
            ws = wb.Worksheets(worksheetName)
        Catch ex As Exception
            ws = Nothing
        End Try

        Return ws

    End Function

    Public Shared Function Exists(ByVal wb As Excel.Workbook, ByVal worksheetName As String) As Boolean
        If wb Is Nothing Then Throw New ArgumentNullException("wb")
        ' A Nothing or empty name is rejected before the lookup.
        If worksheetName Is Nothing Or worksheetName = "" Then Throw New ArgumentNullException("worksheetName")
        Dim bExists As Boolean

        On Error Resume Next

        bExists = wb.Worksheets(worksheetName) IsNot Nothing
        ' A failed lookup sets Err and is reported as not existing.
        If Err.Number <> 0 Then bExists = False

        On Error GoTo 0

        Return bExists
    End Function

    ''' <summary>
    ''' Returns the name of the sheet as it has to appear in a fully qualified
    ''' reference, such as 'MyBook'MySheet or 'A sheet name'publish etc. all properly 
    ''' escaped with quotes and whatnot.
    ''' 
    ''' For a worksheet, it looks like 'The Sheet'
    ''' </summary>
    ''' <param name="p_Worksheet"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function QualificationPrefix(p_Worksheet As Excel.Worksheet) As String

        If p_Worksheet Is Nothing Then
            Throw New ArgumentNullException("Worksheet")
        End If

        ' Apostrophes are doubled inside the quotes, e.g. Q1's Data gives 'Q1''s Data'!.
        Dim strResult As String = Replace(p_Worksheet.Name, "'", "''")
        strResult = "'" & strResult & "'!"
        QualificationPrefix = strResult

    End Function
    Public Shared Function ProvidesScopeForDefinedName(p_Worksheet As Excel.Worksheet, p_Name As Excel.Name) As Boolean
        Return ProvidesScopeForDefinedName(p_Worksheet, p_Name.Name)
    End Function
    Public Shared Function ProvidesScopeForDefinedName(p_Worksheet As Excel.Worksheet, p_Name As String) As Boolean

        'Worksheet-level scoping for defined named in a workbook_a are referred to 
        'via it's fully-qualified name
        '  ex:  '[workbook_a]worksheet_x'!name_y
        'Where workbook_a may be omitted if the defined name is referred to from the
        'same workbook as name_y belongs to.

        ' Thus, a Defined Name found in the scope of worksheet_x should look like:
        '   '[workbook_a]worksheet_x'!name_y or
        '   [workbook_a]worksheet_x'!name_y or
        '   worksheetxy'!name_y or
        '   worksheetxy!name_y

        Dim strQualifactionPrefix As String   '"[workbook_a]worksheet_x'!" (the sheet name qualifier)

        ' The prefix is quoted with the bang, e.g. "'Sheet 1'!", so it matches a name of the form
        ' 'Sheet 1'!name_y; the bare-name check below also accepts unquoted forms such as
        ' Sheet1!name_y.
        strQualifactionPrefix = XLWorksheet.QualificationPrefix(p_Worksheet)
        Dim intLastBangOffset As Integer = p_Name.LastIndexOf("!")


        ' No bang, or a bang at index 0, means there is no sheet qualifier to test, so the name is
        ' treated as workbook-scoped.
        If intLastBangOffset < 1 Then Return False

        Dim strNameWithoutRefersTo As String = p_Name.Substring(0, intLastBangOffset + 1)

        'if the sheet qualifier of strNameWithoutFormula matches this Worksheet then Name was defined in the Worksheet's scope
        If System.Globalization.CultureInfo.InvariantCulture.CompareInfo.Compare(strNameWithoutRefersTo, strQualifactionPrefix) = 0 Then Return True
        Dim strSheetPart As String = strNameWithoutRefersTo.TrimEnd("!"c).Trim("'"c).Replace("''", "'")
        strSheetPart = strSheetPart.Substring(strSheetPart.LastIndexOf("]"c) + 1)
        If System.Globalization.CultureInfo.InvariantCulture.CompareInfo.Compare(strSheetPart, p_Worksheet.Name) = 0 Then Return True

        'must be workbook level scope
        Return False
    End Function
    Public Shared Function ToDialogDisplayString(p_Worksheet As Excel.Worksheet) As String

        If p_Worksheet Is Nothing Then Return ""

        Dim strDialogDisplayString As String

        ' With a single open workbook the bare sheet name is enough. Otherwise it is shown as
        ' [Book.xlsx]Sheet1.
        If p_Worksheet.Application.Workbooks.Count = 1 Then
            strDialogDisplayString = p_Worksheet.Name
        Else
            strDialogDisplayString = String.Format("[{0}]{1}", ParentWorkbook(p_Worksheet).Name, p_Worksheet.Name)
        End If

        Return strDialogDisplayString
    End Function
    Public Shared Function Equivalent(p_Worksheet1 As Excel.Worksheet, p_Worksheet2 As Excel.Worksheet) As Boolean

        ' Two Nothing sheets are equivalent, and exactly one Nothing is not.
        If p_Worksheet1 Is Nothing And p_Worksheet2 Is Nothing Then Return True
        If p_Worksheet1 Is Nothing Or p_Worksheet2 Is Nothing Then Return False

        If XLWorkbook.Equivalent(p_Worksheet1.Parent, p_Worksheet2.Parent) = False Then Return False
        ' Excel sheet names are case-insensitive, so they are compared in upper case.
        If UCase(p_Worksheet1.Name) <> UCase(p_Worksheet2.Name) Then Return False


        Return True
    End Function
    Public Shared Function GenerateUniqueName(p_Workbook As Excel.Workbook, p_RootWorksheetName As String) As String

        'BL-62172
        'Cleaning up the user input so we don't get problems with updating the ringtoss sheet
        'when there's spaces at the beginning or end of the worksheet name
        p_RootWorksheetName = Trim(p_RootWorksheetName)


        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")
        If p_RootWorksheetName = "" Then Throw New ArgumentException("RootWorksheetName")

        ' Cut to 25 characters so that even the longest suffix, " (999)", keeps the result within
        ' Excel's 31-character sheet-name limit.
        p_RootWorksheetName = Left(p_RootWorksheetName, 25)

        '* => @
        '/ => |
        ': => |
        '? => _
        '\ => |
        '[ => (
        '] => )
        p_RootWorksheetName = Replace(p_RootWorksheetName, "*", "@")
        p_RootWorksheetName = Replace(p_RootWorksheetName, "/", "|")
        p_RootWorksheetName = Replace(p_RootWorksheetName, ":", "|")
        p_RootWorksheetName = Replace(p_RootWorksheetName, "?", "_")
        p_RootWorksheetName = Replace(p_RootWorksheetName, "\", "|")
        p_RootWorksheetName = Replace(p_RootWorksheetName, "[", "(")
        p_RootWorksheetName = Replace(p_RootWorksheetName, "]", ")")

        ' A sheet name may not start or end with an apostrophe, so an apostrophe at either end
        ' becomes a double quote.
        If p_RootWorksheetName.StartsWith("'") Then
            p_RootWorksheetName = """" & Mid(p_RootWorksheetName, 2)
        End If
        If p_RootWorksheetName.EndsWith("'") Then
            p_RootWorksheetName = Left(p_RootWorksheetName, Len(p_RootWorksheetName) - 1) & """"
        End If

        ' The first try is the bare root; after that comes "Root (2)" up to "Root (999)". For
        ' example, if "Data" and "Data (2)" exist, "Data (3)" is returned.
        For n = 1 To 999
            Dim strTestName As String
            If n = 1 Then
                strTestName = p_RootWorksheetName
            Else
                strTestName = p_RootWorksheetName & " (" & n & ")"
            End If

            If Not Exists(p_Workbook, strTestName) Then Return strTestName

        Next


        ' Reached only when the root and all 998 suffixed names are taken.
        Throw New InvalidOperationException("Could not make unique worksheet name.")
    End Function

    Public Shared Function ParentWorkbook(p_Worksheet As Excel.Worksheet) As Excel.Workbook
        If p_Worksheet Is Nothing Then Return Nothing
        Return p_Worksheet.Parent
    End Function

    Public Shared Function UsedRange(p_Worksheet As Excel.Worksheet, p_IncludeShapes As Boolean) As Excel.Range
        If p_Worksheet Is Nothing Then Return Nothing

        Dim xlUsedRange As Excel.Range = p_Worksheet.UsedRange
        If p_IncludeShapes = False Then Return xlUsedRange

        Dim xlFirstCell As Excel.Range = xlUsedRange.Cells(1)
        ' UsedRange is one rectangle, so its last cell is the bottom-right corner.
        Dim xlLastCell As Excel.Range = xlUsedRange.Cells(xlUsedRange.Cells.Count)

        Dim intTopRow As Integer = xlFirstCell.Row
        Dim intLeftCol As Integer = xlFirstCell.Column
        Dim intBottomRow As Integer = xlLastCell.Row
        Dim intRightCol As Integer = xlLastCell.Column

        For Each xlShape As Excel.Shape In p_Worksheet.Shapes
            If xlShape.TopLeftCell.Row < intTopRow Then intTopRow = xlShape.TopLeftCell.Row
            If xlShape.TopLeftCell.Column < intLeftCol Then intLeftCol = xlShape.TopLeftCell.Column
            If xlShape.BottomRightCell.Row > intBottomRow Then intBottomRow = xlShape.BottomRightCell.Row
            If xlShape.BottomRightCell.Column > intRightCol Then intRightCol = xlShape.BottomRightCell.Column
        Next

        ' This is the bounding box of the used cells and every shape's covering cells. For
        ' example, used A1:C10 plus a shape over E5:G20 gives A1:G20.
        Return p_Worksheet.Range(p_Worksheet.Cells(intTopRow, intLeftCol), p_Worksheet.Cells(intBottomRow, intRightCol))
    End Function

    Public Shared Function IsProtectedFromChangesViaCode(p_Worksheet As Excel.Worksheet) As Boolean
        If p_Worksheet Is Nothing Then Throw New ArgumentNullException("Worksheet")

        ' ProtectionMode is True for user-interface-only protection, which still lets code change
        ' the sheet. So the result is True only when contents are protected for code as well.
        Return p_Worksheet.ProtectContents AndAlso Not p_Worksheet.ProtectionMode
    End Function

    Public Shared Function AvailableRowsInWorksheet(p_Worksheet As Excel.Worksheet) As Integer
        ' This is the sheet's full grid height, not the number of used rows.
        Return p_Worksheet.Rows.Count
    End Function

    Public Shared Sub SetFrozenPanes(p_Worksheet As Excel.Worksheet, Optional p_SplitRow As Integer = 0, Optional p_SplitColumn As Integer = 0)
        If p_Worksheet Is Nothing Then Throw New ArgumentNullException(NameOf(p_Worksheet))
        ' A split must leave at least one row or column below or right of it, so the value must be
        ' less than the sheet's total rows or columns.
        If (p_SplitRow < 0 Or p_SplitRow >= p_Worksheet.Rows.Count) Then Throw New ArgumentOutOfRangeException(NameOf(p_SplitRow))
        If (p_SplitColumn < 0 Or p_SplitColumn >= p_Worksheet.Columns.Count) Then Throw New ArgumentOutOfRangeException(NameOf(p_SplitColumn))
        ' Split and freeze settings belong to the active window, so the target sheet is activated
        ' for the change and the previously active sheet is reactivated afterwards.
        Dim CurrentActiveWorksheet As Excel.Worksheet = p_Worksheet.Application.ActiveSheet
        Dim BoolCheckAndSetCurrent As Boolean = Not Equivalent(p_Worksheet, CurrentActiveWorksheet)
        With p_Worksheet

            If BoolCheckAndSetCurrent Then .Activate()
            If p_SplitRow > 0 Or .Application.ActiveWindow.SplitRow > 0 Then
                .Application.ActiveWindow.SplitRow = p_SplitRow
            End If
            If p_SplitColumn > 0 Or .Application.ActiveWindow.SplitColumn > 0 Then
                .Application.ActiveWindow.SplitColumn = p_SplitColumn
            End If
            ' Passing zero for both unfreezes the panes.
            .Application.ActiveWindow.FreezePanes = p_SplitRow > 0 Or p_SplitColumn > 0
        End With
        If BoolCheckAndSetCurrent Then CurrentActiveWorksheet.Activate()
    End Sub

    Public Shared Sub GetFrozenPanes(p_Worksheet As Excel.Worksheet, ByRef p_SplitRow As Integer, ByRef p_SplitColumn As Integer)
        If p_Worksheet Is Nothing Then Throw New ArgumentNullException(NameOf(p_Worksheet))

        Dim CurrentActiveWorksheet As Excel.Worksheet = p_Worksheet.Application.ActiveSheet
        Dim BoolCheckAndSetCurrent As Boolean = Not Equivalent(p_Worksheet, CurrentActiveWorksheet)
        With p_Worksheet

            ' The values are read from the active window, so the sheet must be active while they
            ' are read.
            If BoolCheckAndSetCurrent Then .Activate()
            p_SplitRow = .Application.ActiveWindow.SplitRow
            p_SplitColumn = .Application.ActiveWindow.SplitColumn
        End With
        If BoolCheckAndSetCurrent Then CurrentActiveWorksheet.Activate()
    End Sub
    ''' <summary>
    ''' Sets whether group indicators appear at the right side of the group or not. This only applies to the columns of <paramref name="p_Worksheet"/>.
    ''' </summary>
    ''' <param name="p_Worksheet">The worksheet on which group indicators will be set or not set.</param>
    ''' <param name="p_SummaryColumn"><c>XLSummaryColumn.Right</c> to set group indicators on the right of the group, <c>XLSummaryColumn.Left</c> to set group indicators on the left of the group.</param>
    Public Shared Sub GroupColumns(p_Worksheet As Excel.Worksheet, p_SummaryColumn As Excel.XlSummaryColumn)
        ' This only sets which side the summary column sits on. No columns are grouped here.
        p_Worksheet.Outline.SummaryColumn = p_SummaryColumn
    End Sub
    ''' <summary>
    ''' Ungroups columns by setting the outline level on the columns to the minimum. This only works on the columns of <paramref name="p_Worksheet"/>.
    ''' </summary>
    ''' <param name="p_Worksheet">The worksheet on which columns will be ungrouped.</param>
    ''' <param name="p_SpecificRange">An optional range to ungroup. If omitted, all columns of the worksheet are used.</param>
    Public Shared Sub UngroupColumns(p_Worksheet As Excel.Worksheet, Optional p_SpecificRange As Excel.Range = Nothing)
        ' Outline level 1 means not grouped. With no range given, all columns of the sheet are
        ' reset.
        With (If(p_SpecificRange, p_Worksheet.Columns))
            .Columns.OutlineLevel = MIN_OUTLINELEVEL
        End With
    End Sub

    ''' <summary>
    ''' Sets whether group indicators appear at the bottom of the group or not. This only applies to the rows of <paramref name="p_Worksheet"/>.
    ''' </summary>
    ''' <param name="p_Worksheet">The worksheet on which group indicators will be set or not set.</param>
    ''' <param name="p_SummaryRow"><c>XLSummaryRow.Below</c> to set group indicators below the group, <c>XLSummaryRow.Above</c> to set group indicators above the group.</param>
    Public Shared Sub GroupRows(p_Worksheet As Excel.Worksheet, p_SummaryRow As Excel.XlSummaryRow)
        p_Worksheet.Outline.SummaryRow = p_SummaryRow
    End Sub
    ''' <summary>
    ''' Ungroups rows by setting the outline level on the rows to the minimum. This only works on the rows of <paramref name="p_Worksheet"/>.
    ''' </summary>
    ''' <param name="p_Worksheet">The worksheet on which rows will be ungrouped.</param>
    ''' <param name="p_SpecificRange">An optional range to ungroup. If omitted, all rows of the worksheet are used.</param>
    Public Shared Sub UngroupRows(p_Worksheet As Excel.Worksheet, Optional p_SpecificRange As Excel.Range = Nothing)
        ' With no range given, all rows of the sheet are reset to level 1.
        With (If(p_SpecificRange, p_Worksheet.Rows))
            .Rows.OutlineLevel = MIN_OUTLINELEVEL
        End With
    End Sub


    Public Shared Function DefinedNameExists(ws As Excel.Worksheet, p_Name As String, Optional p_IgnoreRefErrs As Boolean = False) As Boolean
        Dim NM As Excel.Name
        Try
            ' Names.Item throws when the name is absent, which is reported as False.
            NM = ws.Names.Item(p_Name)
        Catch ex As Exception
            Return False
        End Try

        If p_IgnoreRefErrs Then
            ' With p_IgnoreRefErrs, a name whose reference has become #REF! is reported as
            ' missing.
            If InStr(NM.RefersTo, "#REF!") > 0 Then Return False
        End If
        Return True
    End Function

    Public Shared Function DefinedNameIsLegal(ws As Excel.Worksheet, p_Name As String) As Boolean

        If DefinedNameExists(ws, p_Name) Then Return True
        Try
            ' An existing name counts as legal. Otherwise legality is tested by adding the name
            ' with "=0" and deleting it at once. Add throws for an invalid name, so the sheet's
            ' names end up unchanged either way.
            ws.Names.Add(p_Name, "=0").Delete
        Catch
            Return False
        End Try

        Return True

    End Function

    Public Shared Sub DefinedNameDeleteIfExists(ws As Excel.Worksheet, p_DefinedName As String)
        Try
            ws.Names.Item(p_DefinedName).Delete()
        Catch ex As Exception
            'fine, it just doesn't exist
        End Try
    End Sub


    Public Shared Function DefinedNameGetStringValue(ws As Excel.Worksheet, p_Name As String, Optional p_DefaultValue As String = Nothing) As String

        Dim nm As Excel.Name

        Try
            nm = ws.Names.Item(p_Name)
        Catch ex As Exception
            Return p_DefaultValue
        End Try
        ' Value returns the formula text, e.g. ="abc", so the leading = and the surrounding quotes
        ' are removed to give abc. A missing name returns the default, which is Nothing unless one
        ' is given.
        Return Galvator.DT.Core.StringUtil.RemoveSurroundingQuotes(
                        Galvator.DT.Core.StringUtil.RemoveLeadingString(nm.Value, "="), False)?.Replace("""""", """")
    End Function

    Public Shared Sub DefinedNameSetStringValue(ws As Excel.Worksheet, p_Name As String, p_Value As String, Optional p_Visible As Boolean = False)

        'Deleting then adding ta DN in case it wasn't there before, and the user has choosen to
        'put something here for whereas, Lotto sheet, it was supposed to be empty formerly
        DefinedNameDeleteIfExists(ws, p_Name)
        ws.Names.Add(p_Name,
                     Visible:=p_Visible,
                     RefersToLocal:="=""" + Replace(p_Value, """", """""") + """"  'note only two marks *** DO NOT TOUCH IT ACCIDENTALLY ***
                    )
    End Sub

    Public Shared Function DefinedNameGetRange(ws As Excel.Worksheet, p_Name As String) As Excel.Range

        Try
            Return ws.Names.Item(p_Name).RefersToRange
        Catch
            Return Nothing
        End Try
    End Function

    Public Shared Sub DefinedNameSetRange(ws As Excel.Worksheet, p_Name As String, p_Range As Excel.Range, Optional p_Visible As Boolean = False, Optional p_RowAbsolute As Boolean = True, Optional p_ColAbsolute As Boolean = True)

        'Deleting then adding ta DN in case it wasn't there before, and the user has choosen to
        'put something here for whereas, Lotto sheet, it was supposed to be empty formerly
        DefinedNameDeleteIfExists(ws, p_Name)
        If p_RowAbsolute And p_ColAbsolute Then
            ' With both parts absolute, the range itself is passed as the reference.
            ws.Names.Add(p_Name, p_Range, Visible:=p_Visible)
        Else
            Dim strRefersTo As String
            strRefersTo = "=" & XLRange.DequalifiedAddress(ws, p_Range, True, p_RowAbsolute, p_ColAbsolute, False)
            ' Otherwise the name is created from the range and then its RefersToLocal is
            ' overwritten with an address that has relative rows or columns as requested.
            ws.Names.Add(p_Name, p_Range, Visible:=p_Visible).RefersToLocal = strRefersTo
        End If
    End Sub

    Public Shared Sub DefinedNameSetNumericBoolean(ws As Excel.Worksheet, p_Name As String, p_Value As Boolean, Optional p_Visible As Boolean = False)

        'Deleting then adding ta DN in case it wasn't there before, and the user has choosen to
        'put something here for whereas, Lotto sheet, it was supposed to be empty formerly
        DefinedNameDeleteIfExists(ws, p_Name)
        ' Stored as 1 or 0, which DefinedNameGetNumericBoolean reads back by evaluating the name.
        ws.Names.Add(p_Name,
                     Visible:=p_Visible,
                     RefersToLocal:="=" + If(p_Value, "1", "0")
                    )
    End Sub

    Public Shared Function DefinedNameGetNumericBoolean(ws As Excel.Worksheet, p_Name As String, Optional p_DefaultValue As Boolean = False) As Boolean

        ' The default is used only when the name is missing.
        If DefinedNameExists(ws, p_Name) = False Then Return p_DefaultValue

        Try
            Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
            ' The name is evaluated in its sheet scope as "'[Book.xlsx]Sheet1'!name", with
            ' apostrophes doubled. Only a result of exactly 1 gives True. Any other value, or an
            ' evaluation error, gives False rather than the default.
            If CInt(ws.Application.Evaluate(
                "'" & Replace("[" & wb.Name & "]" & ws.Name, "'", "''") & "'!" & p_Name)) = 1 Then Return True
        Catch ex As Exception
        End Try
        Return False
    End Function

    Public Shared Sub DefinedNameSetNumericValue(ws As Excel.Worksheet, p_Name As String, p_Value As Double, Optional p_Visible As Boolean = False)

        'Deleting then adding ta DN in case it wasn't there before, and the user has choosen to
        'put something here for whereas, Lotto sheet, it was supposed to be empty formerly
        DefinedNameDeleteIfExists(ws, p_Name)
        ws.Names.Add(p_Name,
                     Visible:=p_Visible,
                     RefersToLocal:="=" & p_Value
                    )
    End Sub

    Public Shared Function DefinedNameGetNumericValue(ws As Excel.Worksheet, p_Name As String,
                                                       Optional p_DefaultValue As Double = Double.NaN) As Double

        If DefinedNameExists(ws, p_Name) = False Then Return p_DefaultValue

        Try
            Dim wb As Excel.Workbook = CType(ws.Parent, Excel.Workbook)
            Dim v As Object = ws.Application.Evaluate(
                "'" & Replace("[" & wb.Name & "]" & ws.Name, "'", "''") & "'!" & p_Name)
            ' Excel error values and non-numeric results fall back to the default, which is NaN
            ' unless one is given.
            If v IsNot Nothing AndAlso IsNumeric(v) AndAlso Not XLApplication.IsExcelErrorValue(v) Then Return CDbl(v)
        Catch ex As Exception
        End Try
        Return p_DefaultValue
    End Function

    Public Shared Sub DefinedNameSetLocalFormula(ws As Excel.Worksheet, p_Name As String, p_LocalFormula As String, Optional p_Visible As Boolean = False)
        'Deleting then adding ta DN in case it wasn't there before, and the user has choosen to
        'put something here for whereas, Lotto sheet, it was supposed to be empty formerly
        DefinedNameDeleteIfExists(ws, p_Name)
        ws.Names.Add(p_Name,
                     Visible:=p_Visible,
                     RefersToLocal:=p_LocalFormula
                    )
    End Sub

End Class

Public Structure RangeSize
    Public Property NumRows As Integer
    Public Property NumColumns As Integer
    Public Sub New(p_NumRows As Integer, p_NumColumns As Integer)
        NumRows = p_NumRows
        NumColumns = p_NumColumns
    End Sub
End Structure
