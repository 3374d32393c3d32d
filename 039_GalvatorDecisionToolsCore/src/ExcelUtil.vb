' Shared helpers over the Excel interop object model: reading application state, closing workbooks
' and deleting sheets without prompts, naming and comparing sheets, parsing and formatting range
' addresses, copying range contents into arrays, asking the user for a range, and managing defined
' names. No instance state is kept. The helpers that change DisplayAlerts or ScreenUpdating save
' the old value first and put it back before returning or throwing. Address text typed by a user
' flows through EvaluationSheetFromRangeString, which picks the sheet a reference must be
' evaluated on, and then through Worksheet.Evaluate. ApplicationModifiedSelection trims blank
' edges with four binary searches that rely on RangeResize, RangeOffset and RangeIsEmpty.
Imports Microsoft.Office.Interop.Excel
Imports Excel = Microsoft.Office.Interop.Excel

Public Class ExcelUtil

#Region "Constants and Enumerations"
    ''' <summary>
    ''' Member values equal Excel's major version numbers, so ApplicationVersion can cast the parsed
    ''' integer straight to this type; an unlisted number such as 16 is kept as an unnamed value
    ''' rather than mapped to a member.
    ''' </summary>
    Enum ExcelMajorVersion
        ExcelUnknown = 0

        Excel2007 = 12
        Excel2010 = 14
        Excel2013 = 15
    End Enum

    ''' <summary>
    ''' Row and column counts passed as one value to RangeResizeFitsOnSpreadsheet, which rejects
    ''' zero or negative counts.
    ''' </summary>
    Structure RangeSize
        Dim NumRows As Integer
        Dim NumColumns As Integer
        Sub New(ByVal p_NumRows As Integer, ByVal p_NumColumns As Integer)
            Me.NumRows = p_NumRows
            Me.NumColumns = p_NumColumns
        End Sub
    End Structure

    ''' <summary>
    ''' Commands for the user32 GetWindow call: 0 returns the highest window in Z order at the same
    ''' level as the given handle, 2 the next one below it. HideChildWindows walks the window list
    ''' with them.
    ''' </summary>
    Private Const GW_HWNDFIRST As UInteger = 0
    Private Const GW_HWNDNEXT As UInteger = 2
#End Region

#Region "Win32 API Declarations"
    ''' <summary>
    ''' A nonzero fEnable lets the window take mouse and keyboard input and 0 blocks it;
    ''' RangeQueryUser unblocks Excel around its input box and blocks it again afterwards.
    ''' </summary>
    Private Declare Function EnableWindow Lib "user32" (ByVal hwnd As IntPtr, _
        ByVal fEnable As Integer) As Integer

    ''' <summary>
    ''' Returns IntPtr.Zero when there is no further window, which ends the walk in
    ''' HideChildWindows.
    ''' </summary>
    Private Declare Function GetWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal uCmd As UInteger) As IntPtr

    ''' <summary>
    ''' Brings Excel to the front before its input box is shown.
    ''' </summary>
    Private Declare Function SetForegroundWindow Lib "user32" (ByVal hwnd As IntPtr) As Integer
#End Region

#Region "ApplicationObject Operations"
    ''' <summary>
    ''' Chart sheets and other non-worksheet sheets make this False, as does having no active sheet
    ''' at all.
    ''' </summary>
    Public Shared Function ApplicationHasActiveWorksheet(ByVal xlApp As Excel.Application) As Boolean
        If xlApp Is Nothing Then Throw New ArgumentNullException("xlApp")

        If xlApp.ActiveSheet Is Nothing Then Return False
        Return TypeOf xlApp.ActiveSheet Is Worksheet
    End Function


    ''' <summary>
    ''' A fresh ExcelMsgBox is built for each call, and the message is shown against the given Excel
    ''' application.
    ''' </summary>
    Public Shared Sub ApplicationMsgBox(ByVal p_ExcelApplication As Excel.Application, _
            ByVal p_Message As String, ByVal p_WindowCaption As String)

        Dim ExcelMsgBox As New ExcelMsgBox
        ExcelMsgBox.DisplayMessage(p_ExcelApplication, p_Message, p_WindowCaption)
    End Sub


    ''' <summary>
    ''' Selection can be a shape, chart or other non-range object; in that case the active cell
    ''' stands in, so callers receive a Range.
    ''' </summary>
    Public Shared Function ApplicationSelectionRange(ByVal p_ExcelApplication As Excel.Application) As Range
        Dim xlSelection As Object = p_ExcelApplication.Selection

        If TypeOf xlSelection Is Range Then
            Return xlSelection
        Else
            Return p_ExcelApplication.ActiveCell
        End If
    End Function


    ''' <summary>
    ''' Same pattern as ApplicationMsgBox, returning whatever DisplayYesNoQuery answers.
    ''' </summary>
    Public Shared Function ApplicationYesNoQuery(ByVal p_ExcelApplication As Excel.Application, _
            ByVal p_Message As String, ByVal p_WindowCaption As String) As Boolean

        Dim ExcelMsgBox As New ExcelMsgBox
        Return ExcelMsgBox.DisplayYesNoQuery(p_ExcelApplication, p_Message, p_WindowCaption)
    End Function


    Public Shared Function ApplicationVersion(ByVal xlApp As Excel.Application) As ExcelMajorVersion
        If xlApp Is Nothing Then Throw New ArgumentNullException("xlApp")

        Dim majorVersion As ExcelMajorVersion
        Try
            ' The version text is converted to an integer and cast to ExcelMajorVersion, so a
            ' version of 15 maps to Excel2013. Any conversion error yields ExcelUnknown (0), which
            ' RangeIsLarge treats like an old version.
            majorVersion = CInt(Str(xlApp.Version))
        Catch ex As Exception
            'Version string could not be converted; cannot determine, assume unknown.
            majorVersion = ExcelMajorVersion.ExcelUnknown
        End Try

        Return majorVersion
    End Function

    ''' <summary>
    ''' Wraps Excel's main window handle so it can be passed wherever Windows Forms expects an
    ''' IWin32Window, for instance as a dialog owner.
    ''' </summary>
    Public Shared Function ApplicationWin32Window(ByVal xlApp As Excel.Application) As System.Windows.Forms.IWin32Window
        Return New WinWrapperX(CType(xlApp.Hwnd, IntPtr))
    End Function

    ''' <summary>
    ''' The handle returned here is what the user32 calls in this class take.
    ''' </summary>
    Public Shared Function ApplicationHwnd(ByVal xlApp As Excel.Application) As IntPtr
        Return CType(xlApp.Hwnd, IntPtr)
    End Function
#End Region

#Region "Generic Object Operations"
    Public Shared Function ItemStillExists(ByVal p_Object As Object) As Boolean
        If p_Object Is Nothing Then Throw New ArgumentNullException("Object")

        ' Reading the late-bound Application property forces a call into Excel; any error from
        ' that read, whatever its number, makes the object count as no longer existing.
        On Error Resume Next
        Dim xlTmp As Excel.Application = CallByName(p_Object, "Application", CallType.Get)
        If Err.Number <> 0 Then xlTmp = Nothing
        On Error Goto 0

        Return (xlTmp IsNot Nothing)
    End Function

#End Region

#Region "Selection Operations"

    ''' <summary>
    ''' Builds the range a command should work on from the current selection. Adjustments run in a
    ''' fixed order: keep only the first area, grow a single cell to its CurrentRegion, trim blank
    ''' outer rows and columns, then select the result if asked. A non-range selection falls back to
    ''' the active cell, as in ApplicationSelectionRange.
    ''' </summary>
    Public Shared Function ApplicationModifiedSelection(ByVal p_ExcelApplication As Excel.Application, _
            ByVal p_DisjointRangesOK As Boolean, _
            ByVal p_ExpandSingleCellsToSurroundingRegion As Boolean, _
            ByVal p_RemoveBlankRowsAndColumns As Boolean, _
            ByVal p_ChangeSelectionToReflectModification As Boolean) As Range

        Dim xlResultSelection As Range = Nothing

        If TypeOf p_ExcelApplication.Selection Is Range Then
            xlResultSelection = p_ExcelApplication.Selection
        Else
            xlResultSelection = p_ExcelApplication.ActiveCell
        End If


        '*** Restrict selection to non-disjoint selection if disjoint selections are not accepted

        If Not p_DisjointRangesOK Then
            ' Areas.Item is 1-based, so this keeps the first area of a multi-area selection.
            If xlResultSelection.Areas.Count > 1 Then xlResultSelection = xlResultSelection.Areas.Item(1)
        End If


        '*** Expand single-cell selection to shape of surrounding region as defined by Excel

        If p_ExpandSingleCellsToSurroundingRegion Then
            ' Only a single cell is expanded; a multi-cell pick is kept as the user made it.
            If Not RangeContainsMultipleCells(xlResultSelection) Then xlResultSelection = xlResultSelection.CurrentRegion
        End If


        '*** Remove blank leading rows / columns from selection

        If p_RemoveBlankRowsAndColumns AndAlso xlResultSelection.Areas.Count <= 1 Then

            ' Trimming is limited to one-area ranges because RangeOffset and RangeResize, used by
            ' the four searches, throw on disjoint ranges. Each search returns a 1-based position
            ' within the range, or 0 when the range is blank.
            Dim FirstNonBlankRowIdx As Integer = RangeFirstNonEmptyRow(xlResultSelection)
            Dim LastNonBlankRowIdx As Integer = RangeLastNonEmptyRow(xlResultSelection)
            Dim FirstNonBlankColIdx As Integer = RangeFirstNonEmptyColumn(xlResultSelection)
            Dim LastNonBlankColIdx As Integer = RangeLastNonEmptyColumn(xlResultSelection)

            ' A zero from any search means the range holds nothing, so it is left untouched.
            ' Example: for A1:E10 with data only in B2:D8 the searches give rows 2 and 8 and
            ' columns 2 and 4, so Offset(1, 1) moves the corner to B2 and Resize(7, 3) yields
            ' B2:D8.
            If FirstNonBlankRowIdx <> 0 And LastNonBlankRowIdx <> 0 And _
                    FirstNonBlankColIdx <> 0 And LastNonBlankColIdx <> 0 Then

                xlResultSelection = xlResultSelection.Offset(FirstNonBlankRowIdx - 1, FirstNonBlankColIdx - 1). _
                    Resize(LastNonBlankRowIdx - FirstNonBlankRowIdx + 1, LastNonBlankColIdx - FirstNonBlankColIdx + 1)
            End If
        End If


        '*** Change active selection to reflect modifications, if specified

        If p_ChangeSelectionToReflectModification Then ExcelUtil.RangeSelect(xlResultSelection)


        Return xlResultSelection
    End Function

#End Region

#Region "Workbook Operations"
    ''' <summary>
    ''' Closes with DisplayAlerts off, so no prompt blocks the call.
    ''' </summary>
    Public Shared Sub WorkbookCloseSilently(ByVal wb As Workbook)
        If wb Is Nothing Then Throw New ArgumentNullException("wb")

        Dim displayAlerts As Boolean
        Dim workbookCloseFailed As Boolean

        Dim xlApp As Excel.Application = wb.Application
        displayAlerts = xlApp.DisplayAlerts
        xlApp.Application.DisplayAlerts = False

        ' A close error is only remembered here; DisplayAlerts is restored first, and only then is
        ' OperationFailedException raised.
        On Error Resume Next
        wb.Close()
        workbookCloseFailed = (Err.Number <> 0)
        On Error GoTo 0
        xlApp.DisplayAlerts = displayAlerts

        If workbookCloseFailed Then _
            Throw New OperationFailedException("Could not close workbook '" & wb.Name & "'.")
    End Sub


    ''' <summary>
    ''' A blank or Nothing name is an argument error, while a name that is simply not open gives
    ''' False.
    ''' </summary>
    Public Shared Function WorkbookExists(ByVal xlApp As Excel.Application, _
            ByVal workbookName As String) As Boolean

        If xlApp Is Nothing Then Throw New ArgumentNullException("xlApp")
        If workbookName Is Nothing OrElse workbookName = "" Then Throw New ArgumentNullException("workbookName")
        Dim result As Boolean
        ' Looking up a missing name in Workbooks raises an error, which the catch turns into
        ' False.
        Try
            result = (xlApp.Workbooks(workbookName) IsNot Nothing)
        Catch ex As Exception
            result = False
        End Try
        Return result
    End Function


    ''' <summary>
    ''' Two Nothing values count as the same and one Nothing as different. Live workbooks compare by
    ''' name ignoring case, so Book1.xlsx and BOOK1.XLSX match. If either fails ItemStillExists,
    ''' only the same object reference counts as a match.
    ''' </summary>
    Public Shared Function WorkbooksAreTheSame(ByVal wb1 As Workbook, ByVal wb2 As Workbook) As Boolean
        If wb1 Is Nothing And wb2 Is Nothing Then Return True
        If wb1 Is Nothing Or wb2 Is Nothing Then Return False

        If ItemStillExists(wb1) And ItemStillExists(wb2) Then
            Return (UCase(wb1.Name) = UCase(wb2.Name))
        Else
            Return (wb1 Is wb2)
        End If
    End Function

#End Region

#Region "Worksheet Operations"
    Public Shared Sub WorksheetDeleteSilently(ByVal p_Worksheet As Worksheet)
        ' A sheet that no longer answers ItemStillExists is rejected with the same
        ' ArgumentNullException as Nothing.
        If p_Worksheet Is Nothing OrElse Not ItemStillExists(p_Worksheet) Then Throw New ArgumentNullException("Worksheet")

        Dim displayAlerts As Boolean
        Dim deleteFailed As Boolean

        Dim xlApp As Excel.Application = p_Worksheet.Application
        displayAlerts = xlApp.DisplayAlerts
        xlApp.Application.DisplayAlerts = False

        ' A very hidden sheet is lowered to hidden before Delete is attempted; either way it has
        ' no visible tab.
        If p_Worksheet.Visible = XlSheetVisibility.xlSheetVeryHidden Then _
            p_Worksheet.Visible = XlSheetVisibility.xlSheetHidden

        ' As in WorkbookCloseSilently, the failure is noted, DisplayAlerts is restored, and only
        ' then is the exception thrown.
        On Error Resume Next
        p_Worksheet.Delete()
        deleteFailed = (Err.Number <> 0)
        On Error GoTo 0
        xlApp.DisplayAlerts = displayAlerts

        If deleteFailed Then _
            Throw New InvalidOperationException("Unable to delete worksheet " & p_Worksheet.Name & ".")
    End Sub


    ''' <summary>
    ''' Any lookup failure, including a missing sheet name or a Nothing workbook, ends in the catch,
    ''' so callers get Nothing instead of an exception.
    ''' </summary>
    Public Shared Function WorksheetGetSafe(ByVal wb As Workbook, ByVal worksheetName As String) As Worksheet
        Dim ws As Worksheet = Nothing
        Try
            ws = CType(wb.Worksheets(worksheetName), Worksheet)
        Catch ex As Exception
            ws = Nothing
        End Try
        Return ws
    End Function


    Public Shared Function WorksheetExists(ByVal wb As Workbook, ByVal worksheetName As String) As Boolean
        If wb Is Nothing Then Throw New ArgumentNullException("wb")
        If worksheetName Is Nothing OrElse worksheetName = "" Then Throw New ArgumentNullException("worksheetName")

        ' The function name doubles as the result variable; an error from the Worksheets lookup,
        ' which a missing name produces, resets it to False.
        On Error Resume Next
        WorksheetExists = (wb.Worksheets(worksheetName) IsNot Nothing)
        If Err.Number <> 0 Then WorksheetExists = False
        On Error Goto 0

        Return WorksheetExists
    End Function


    Public Shared Function WorksheetQualificationPrefix(ByVal p_Worksheet As Worksheet) As String
        If p_Worksheet Is Nothing Then Throw New ArgumentNullException("Worksheet")

        ' Single quotes inside the name are doubled and the whole name is quoted, so a sheet named
        ' Bob's Data gives 'Bob''s Data'! ready to go in front of an address. The quotes are added
        ' even when the name would not need them.
        Dim Prefix As String = Replace(p_Worksheet.Name, "'", "''")
        Prefix = "'" & Prefix & "'!"

        Return Prefix
    End Function


    ''' <summary>
    ''' Sheets match only when their parent workbooks match by WorkbooksAreTheSame and their names
    ''' are equal ignoring case; two Nothing values match.
    ''' </summary>
    Public Shared Function WorksheetsAreTheSame(ByVal p_Worksheet1 As Worksheet, _
            ByVal p_Worksheet2 As Worksheet) As Boolean

        If p_Worksheet1 Is Nothing And p_Worksheet2 Is Nothing Then Return True
        If p_Worksheet1 Is Nothing Or p_Worksheet2 Is Nothing Then Return False

        If Not WorkbooksAreTheSame(p_Worksheet1.Parent, p_Worksheet2.Parent) Then Return False
        Return (UCase(p_Worksheet1.Name) = UCase(p_Worksheet2.Name))
    End Function


    ''' <summary>
    ''' Turns a requested name into one Excel accepts and that no sheet in the workbook already
    ''' uses. Example: the root Q1/Q2: Sales? becomes Q1|Q2| Sales_, and if that exists the next try
    ''' is Q1|Q2| Sales_ (2), then (3), up to (999).
    ''' </summary>
    Public Shared Function WorksheetUniqueName(ByVal p_Workbook As Workbook, _
            ByVal p_RootWorksheetName As String) As String

        ' Caps the suffix at three digits, matching the six characters the truncation below leaves
        ' room for.
        Const MAX_UNIQUIFYING_NUMBER As Integer = 999

        '*** Simplify root name to remove special characters

        p_RootWorksheetName = Trim(p_RootWorksheetName)
        ' Trimming runs before the checks, so a Nothing or all-space root fails the empty test
        ' with ArgumentException.
        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")
        If p_RootWorksheetName = "" Then Throw New ArgumentException("RootWorksheetName")

        '*** Truncate name at 25 characters (can later mushroom by 6 characters: " (999)")

        p_RootWorksheetName = Microsoft.VisualBasic.Left(p_RootWorksheetName, 25)

        '*** Now substitute distinctive characters for those characters
        '*** that cannot appear in Excel worksheet names

        p_RootWorksheetName = Replace(p_RootWorksheetName, "*", "@")
        ' Each character Excel refuses in a sheet name is swapped for a look-alike instead of
        ' being dropped, so the name stays readable and keeps its length.
        p_RootWorksheetName = Replace(p_RootWorksheetName, "/", "|")
        p_RootWorksheetName = Replace(p_RootWorksheetName, ":", "|")
        p_RootWorksheetName = Replace(p_RootWorksheetName, "?", "_")
        p_RootWorksheetName = Replace(p_RootWorksheetName, "\", "|")
        p_RootWorksheetName = Replace(p_RootWorksheetName, "[", "(")
        p_RootWorksheetName = Replace(p_RootWorksheetName, "]", ")")

        '* A single-quote cannot be the first or last character of an Excel worksheet name,
        '* so a leading or trailing single-quote is replaced by a literal double-quote.

        If p_RootWorksheetName.StartsWith("'") Then p_RootWorksheetName = """" & Mid(p_RootWorksheetName, 2)
        ' Mid from position 2 and Left with one fewer character keep the length while swapping in
        ' the double quote. A root that is just one single quote is changed by the first test and
        ' then no longer ends with one.
        If p_RootWorksheetName.EndsWith("'") Then _
            p_RootWorksheetName = Left(p_RootWorksheetName, Len(p_RootWorksheetName) - 1) & """"


        '*** Make this name unique within the workbook

        Dim testWorksheetName As String

        ' Try 1 uses the bare name and tries 2 to 999 append a space and the number in
        ' parentheses, so the first duplicate gets (2), never (1). WorksheetExists is called once
        ' per candidate.
        For Uniquifier As Integer = 1 To MAX_UNIQUIFYING_NUMBER
            If Uniquifier = 1 Then
                testWorksheetName = p_RootWorksheetName
            Else
                testWorksheetName = p_RootWorksheetName & " (" & Uniquifier & ")"
            End If
            If Not WorksheetExists(p_Workbook, testWorksheetName) Then Return testWorksheetName
        Next

        'Having failed all tests, we give up.
        Throw New InvalidOperationException("Could not make unique worksheet name.")
    End Function

#End Region

#Region "Range Operations"
    ''' <summary>
    ''' The external form includes workbook and sheet, so A1 on two different sheets is not
    ''' equivalent, while two separately obtained Range objects for the same cells are.
    ''' </summary>
    Public Shared Function RangesAreEquivalent(ByVal rangeA As Range, ByVal rangeB As Range) As Boolean
        If rangeA Is Nothing And rangeB Is Nothing Then Return True
        If rangeA Is Nothing Or rangeB Is Nothing Then Return False
        Return (rangeA.Address(external:=True) = rangeB.Address(external:=True))
    End Function
    Public Shared Function RangeContainsMultipleCells(ByVal r As Range) As Boolean
        If r Is Nothing Then Return False

        ' Cells.Count is an Integer and raises error 6 (Overflow) when the range has more cells
        ' than it can hold; such a range has more than one cell, so that error maps to True. Any
        ' other error leaves the default False.
        On Error Resume Next
        Dim containsMultipleCells As Boolean = (r.Cells.Count > 1)
        If Err.Number = 6 Then containsMultipleCells = True
        On Error GoTo 0

        Return containsMultipleCells
    End Function

    ''' <summary>
    ''' Defines a name referring to the range's full external address. With worksheetLevelName the
    ''' name gets the quoted sheet prefix, so Totals on sheet Q1 becomes 'Q1'!Totals, local to that
    ''' sheet. The visible flag is passed to Names.Add as its Visible argument.
    ''' </summary>
    Public Shared Sub RangeCreateDefinedName(ByVal r As Range, ByVal rangeName As String, _
            Optional ByVal visible As Boolean = True, _
            Optional ByVal worksheetLevelName As Boolean = False)

        Dim nameCreationFailed As Boolean

        If r Is Nothing Then Throw New ArgumentNullException("r")
        If rangeName = "" Then Throw New ArgumentException("rangeName")

        If worksheetLevelName Then rangeName = "'" & r.Worksheet.Name & "'!" & rangeName

        ' Names.Add rejects illegal names with an error, which is captured and rethrown as
        ' InvalidOperationException naming the attempted name.
        On Error Resume Next
        r.Worksheet.Parent.Names.Add(rangeName, "=" & r.Address(external:=True), visible)
        nameCreationFailed = (Err.Number <> 0)
        On Error Goto 0

        If nameCreationFailed Then _
            Throw New InvalidOperationException("Unable to create defined name '" & rangeName & "'.")
    End Sub

    Public Shared Function RangeIsEmpty(ByVal p_Range As Range) As Boolean
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")

        ' CountA counts every non-blank cell, including text, errors and formulas returning an
        ' empty string, so only truly blank cells give True.
        Return (p_Range.Application.WorksheetFunction.CountA(p_Range) = 0)
    End Function

    ''' <summary>
    ''' CountLarge is read only for Excel 2007 or later; older or unknown versions report False. The
    ''' count is compared against Integer.MaxValue, the limit Cells.Count can report.
    ''' </summary>
    Public Shared Function RangeIsLarge(ByVal p_Range As Range) As Boolean
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        If ExcelUtil.ApplicationVersion(p_Range.Application) < ExcelMajorVersion.Excel2007 Then Return False

        Return CLng(p_Range.Cells.CountLarge) > Integer.MaxValue
    End Function

    ''' <summary>
    ''' Shifts a one-area range without changing its size by recomputing its corner cells on the
    ''' parent worksheet. Example: B2:C4 with row offset 3 and column offset -1 gives corners at row
    ''' 5, column 1 and row 7, column 2, that is A5:B7.
    ''' </summary>
    Public Shared Function RangeOffset(ByVal p_Range As Range, Optional ByVal p_RowOffset As Long = 0, _
            Optional ByVal p_ColumnOffset As Long = 0) As Range
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        If p_Range.Areas.Count > 1 Then Throw New ArgumentException("Range must not be disjoint.")

        Dim OffsetTopRow As Long = p_Range.Row + p_RowOffset
        Dim OffsetLeftColumn As Long = p_Range.Column + p_ColumnOffset
        Dim OffsetBottomRow As Long = OffsetTopRow + p_Range.Rows.Count - 1
        Dim OffsetRightColumn As Long = OffsetLeftColumn + p_Range.Columns.Count - 1

        With CType(p_Range.Parent, Worksheet)
            Return .Range(.Cells.Item(OffsetTopRow, OffsetLeftColumn), _
                    .Cells.Item(OffsetBottomRow, OffsetRightColumn))
        End With
    End Function

    ''' <summary>
    ''' Intersect returns Nothing when the ranges share no cell, and any error it raises also counts
    ''' as no overlap.
    ''' </summary>
    Public Shared Function RangesOverlap(ByVal A As Range, ByVal B As Range) As Boolean
        If A Is Nothing Or B Is Nothing Then Return False

        On Error Resume Next
        Dim intersection As Range = A.Application.Intersect(A, B)
        If Err.Number <> 0 Then intersection = Nothing
        On Error GoTo 0

        Return (intersection IsNot Nothing)
    End Function

    ''' <summary>
    ''' Integer.MinValue marks an omitted size and keeps the current row or column count, so callers
    ''' can change one dimension only; explicit zero or negative sizes are rejected. The top-left
    ''' cell stays put: B2:C4 resized to 1 row gives B2:C2.
    ''' </summary>
    Public Shared Function RangeResize(ByVal p_Range As Range, Optional ByVal p_NewRowSize As Integer = Integer.MinValue, _
            Optional ByVal p_NewColumnSize As Integer = Integer.MinValue) As Range

        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        If p_Range.Areas.Count > 1 Then Throw New ArgumentException("Range cannot be disjoint.")
        If p_NewRowSize = Integer.MinValue Then
            p_NewRowSize = p_Range.Rows.Count
        ElseIf p_NewRowSize <= 0 Then
            Throw New ArgumentOutOfRangeException("NewRowSize")
        End If
        If p_NewColumnSize = Integer.MinValue Then
            p_NewColumnSize = p_Range.Columns.Count
        ElseIf p_NewColumnSize <= 0 Then
            Throw New ArgumentOutOfRangeException("NewColumnSize")
        End If

        Dim ResizeTopRow As Long = p_Range.Row
        Dim ResizeLeftColumn As Long = p_Range.Column
        Dim ResizeBottomRow As Long = ResizeTopRow + p_NewRowSize - 1
        Dim ResizeRightColumn As Long = ResizeLeftColumn + p_NewColumnSize - 1

        With CType(p_Range.Parent, Worksheet)
            Return .Range(.Cells.Item(ResizeTopRow, ResizeLeftColumn), _
                    .Cells.Item(ResizeBottomRow, ResizeRightColumn))
        End With
    End Function

    ''' <summary>
    ''' Gives the relative, localized address a user would type in a dialog, measured against the
    ''' active sheet; ranges on other sheets keep their sheet qualifier. Nothing gives an empty
    ''' string.
    ''' </summary>
    Public Shared Function RangeToDialogDisplayString(ByVal r As Range) As String
        If r Is Nothing Then Return ""
        Return RangeDequalifiedAddress(r, CType(r.Application.ActiveSheet, Worksheet), True, False)
    End Function

    ''' <summary>
    ''' Reverses RangeToDialogDisplayString: blank text and text that does not evaluate to a range
    ''' both give Nothing, not an exception.
    ''' </summary>
    Public Shared Function RangeFromDialogDisplayString(ByVal s As String, _
            ByVal xlApp As Excel.Application) As Range

        s = Trim(s)

        If xlApp Is Nothing Then Throw New ArgumentNullException("xlApp")
        If s = "" Then Return Nothing

        ' Errors while finding the target sheet are ignored, and a reference without a resolvable
        ' qualifier is then evaluated on the active sheet.
        On Error Resume Next
        Dim evaluationSheet As Worksheet = EvaluationSheetFromRangeString(s, _
            CType(xlApp.ActiveSheet, Worksheet).Parent)
        On Error GoTo 0
        If evaluationSheet Is Nothing Then evaluationSheet = CType(xlApp.ActiveSheet, Worksheet)

        ' Localized addresses separate areas with the locale's list separator, such as a
        ' semicolon; it is replaced by the comma Evaluate expects, so A1;C3 becomes A1,C3.
        s = Replace(s, CStr(xlApp.International(XlApplicationInternational.xlListSeparator)), ",")

        On Error Resume Next
        ' Evaluate on the chosen sheet resolves unqualified references against that sheet; a
        ' result that is not a Range fails the cast and yields Nothing.
        Dim result As Range = CType(evaluationSheet.Evaluate(s), Range)
        If Err.Number <> 0 Then result = Nothing
        On Error GoTo 0

        Return result
    End Function

    ''' <summary>
    ''' Turns A1-style address text into a Range. Data!B2:B9 is evaluated on sheet Data, while B2:B9
    ''' alone is evaluated on worksheetContext; blank text gives Nothing.
    ''' </summary>
    Public Shared Function RangeFromString(ByVal s As String, _
            ByVal worksheetContext As Worksheet) As Range

        If worksheetContext Is Nothing Then Throw New ArgumentNullException("worksheetContext")

        Dim xlApp As Excel.Application = worksheetContext.Application
        ' Only A1 reference style is accepted; in R1C1 mode the call throws before any parsing.
        If xlApp.ReferenceStyle = XlReferenceStyle.xlR1C1 Then _
            Throw New InvalidOperationException("Operation requires Excel to be useing A1 reference style.")

        '*** Get rid of leading or trailing spaces
        '    If no address to be evaluated, return Nothing

        s = Trim(s)
        If s = "" Then Return Nothing

        '*** Evaluate string, trapping for errors
        '    And convert the expression that results to a Range object.

        Try
            Dim evaluationSheet As Worksheet = _
                EvaluationSheetFromRangeString(s, worksheetContext.Parent)
            If evaluationSheet Is Nothing Then evaluationSheet = worksheetContext


            ' A text, number or error result from Evaluate fails the Range cast and, like any
            ' evaluation failure, is turned into Nothing by the catch.
            Return CType(evaluationSheet.Evaluate(s), Range)

        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Formats r's address relative to wsContext: the same sheet gives a bare address, another
    ''' sheet of the same workbook gives sheet and address, and another workbook keeps the full
    ''' external form. absolute sets the $ signs on rows and columns together; inLocalizedFormat
    ''' picks AddressLocal over Address.
    ''' </summary>
    Public Shared Function RangeDequalifiedAddress(ByVal r As Range, ByVal wsContext As Worksheet, _
            ByVal inLocalizedFormat As Boolean, Optional ByVal absolute As Boolean = True) As String

        If r Is Nothing Then Throw New ArgumentNullException("r")
        If wsContext Is Nothing Then Throw New ArgumentNullException("wsContext")

        ' Generate the local address of the range of cells
        ' If the workbook name is the same as the active workbook
        ' strip out the workbook name complete with the external reference
        ' brackets.

        Dim r_localAddress As String

        'Is the range local to the Workbook or does it point to another Workbook.

        If wsContext Is r.Parent Then

            'The range is within the same workbook.  Generate the local address of the range of cells

            If inLocalizedFormat Then
                r_localAddress = r.AddressLocal(absolute, absolute, XlReferenceStyle.xlA1, False)
            Else
                r_localAddress = r.Address(rowabsolute:=absolute, columnabsolute:=absolute, _
                    referencestyle:=XlReferenceStyle.xlA1, External:=False)
            End If

        Else  'r_address is external to the workbook.

            If inLocalizedFormat Then
                r_localAddress = r.AddressLocal(absolute, absolute, XlReferenceStyle.xlA1, True)
            Else
                r_localAddress = r.Address(rowabsolute:=absolute, columnabsolute:=absolute, _
                                    referencestyle:=XlReferenceStyle.xlA1, External:=True)
            End If

            ' If the range is in the same workbook as the context sheet, strip the workbook
            ' name from the local address including the external reference brackets

            If wsContext.Parent Is CType(r.Parent, Worksheet).Parent Then
                ' External addresses look like [Book1.xlsx]Data!$A$1 or '[My Book.xlsx]My
                ' Data'!$A$1; cutting from the first [ through the first ] leaves Data!$A$1 or 'My
                ' Data'!$A$1, keeping any quotes the sheet name needs.
                Dim i1 As Integer = r_localAddress.IndexOf("[")
                Dim i2 As Integer = r_localAddress.IndexOf("]")
                ' Both brackets must be found in that order; otherwise the address is returned
                ' unchanged.
                If i1 > -1 And i2 > -1 And i2 > i1 Then
                    r_localAddress = r_localAddress.Remove(i1, i2 - i1 + 1)
                End If
            End If
        End If

        Return r_localAddress
    End Function
#End Region

#Region "Range Value Array Extraction"

    ''' <summary>
    ''' Copies the formulas of a single row or a single column into a 0-based String array in cell
    ''' order; a range both wider and taller than one cell is rejected.
    ''' </summary>
    Public Shared Function RangeGet1DFormulaArray(ByVal p_Range As Range) As String()
        Dim RangeHeight As Integer = p_Range.Rows.Count
        Dim RangeWidth As Integer = p_Range.Columns.Count
        If RangeWidth <> 1 And RangeHeight <> 1 Then Throw New ArgumentException("Range")

        Dim ArraySize As Integer = Math.Max(RangeHeight, RangeWidth)
        Dim Result(ArraySize - 1) As String
        Dim rangeFormula As Object = p_Range.Formula
        Dim ArrayFromRangeValue(,) As Object
        ' A one-cell range returns a scalar, so it is wrapped in a 1x1 array with lower bounds 1,
        ' matching the 1-based arrays Excel returns for larger ranges; the copy loops then index
        ' both cases the same way.
        If TypeOf rangeFormula Is Object(,) Then
            ArrayFromRangeValue = DirectCast(rangeFormula, Object(,))
        Else
            ArrayFromRangeValue = DirectCast(Array.CreateInstance(GetType(Object), New Integer() {1, 1}, New Integer() {1, 1}), Object(,))
            ArrayFromRangeValue(1, 1) = rangeFormula
        End If

        Dim NumRowsInArray As Integer = ArrayFromRangeValue.GetLength(0)
        Dim NumColumnsInArray As Integer = ArrayFromRangeValue.GetLength(1)

        '*** If the range was a column, copy the first column of the array to the result array
        If RangeWidth = 1 Then
            ' Element i comes from array row i+1, so C1:C3 fills Result(0) to Result(2) from rows
            ' 1 to 3; a one-cell range also takes this branch since its width is 1.
            For RowIdx As Integer = 0 To ArraySize - 1
                Result(RowIdx) = ArrayFromRangeValue(RowIdx + 1, 1)
            Next

            '*** Otherwise the range was a row; copy the first row of the array to the result array
        Else
            For ColIdx As Integer = 0 To ArraySize - 1
                Result(ColIdx) = ArrayFromRangeValue(1, ColIdx + 1)
            Next
        End If

        Return Result
    End Function

    ''' <summary>
    ''' Copies the values of a one-row range into a 0-based String array using implicit string
    ''' conversion; empty cells yield Nothing.
    ''' </summary>
    Public Shared Function RangeGet1DStringArrayFromRow(ByVal p_Range As Range) As String()
        Dim RangeHeight As Integer = p_Range.Rows.Count
        Dim RangeWidth As Integer = p_Range.Columns.Count
        If RangeHeight <> 1 Then Throw New ArgumentException("Range")

        Dim rangeValue As Object = p_Range.Value
        Dim Rows2D(,) As Object
        If TypeOf rangeValue Is Object(,) Then
            Rows2D = DirectCast(rangeValue, Object(,))
        Else
            Rows2D = DirectCast(Array.CreateInstance(GetType(Object), New Integer() {1, 1}, New Integer() {1, 1}), Object(,))
            Rows2D(1, 1) = rangeValue
        End If
        Dim NumRowsIn2DArray As Integer = Rows2D.GetLength(0)
        Dim NumColumnsIn2DArray As Integer = Rows2D.GetLength(1)
        Dim Result(RangeWidth - 1) As String

        Dim ColumnIdx As Integer
        For ColumnIdx = 0 To RangeWidth - 1
            Result(ColumnIdx) = Rows2D(1, ColumnIdx + 1)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Reads a block of cells as doubles. Value2 is used so dates and currency arrive as plain
    ''' doubles; blanks become NaN and set p_DataHasBlankValues, while text, booleans and errors
    ''' become NaN and set p_DataHasNonNumericValues.
    ''' </summary>
    Public Shared Function RangeGet2DDoubleArray( _
            ByVal p_Range As Range, _
            ByVal p_StripRowsWithBlanksOrNonNumericValues As Boolean, _
            Optional ByRef p_DataHasBlankValues As Boolean = False, _
            Optional ByRef p_DataHasNonNumericValues As Boolean = False _
            ) As Double(,)

        Dim rangeValue2 As Object = p_Range.Value2
        Dim myArray(,) As Object
        If TypeOf rangeValue2 Is Object(,) Then
            myArray = DirectCast(rangeValue2, Object(,))
        Else
            myArray = DirectCast(Array.CreateInstance(GetType(Object), New Integer() {1, 1}, New Integer() {1, 1}), Object(,))
            myArray(1, 1) = rangeValue2
        End If
        Dim NumRowsInArray As Integer = myArray.GetLength(0)
        Dim NumColumnsInArray As Integer = myArray.GetLength(1)

        ' Both flags are reset on every call, so values left in the caller's variables never carry
        ' over.
        p_DataHasBlankValues = False
        p_DataHasNonNumericValues = False

        '*** Perform initial extraction of double values from range into Result workarray

        Dim Result(NumRowsInArray - 1, NumColumnsInArray - 1) As Double
        Dim RowElementIdx, ColElementIdx As Integer
        Dim NumNumericRows As Integer
        Dim ThisRowContainsInvalidData As Boolean

        ' Excel's array is 1-based and Result is 0-based, hence the +1 on every read. Rows with no
        ' bad cell are counted to size the stripped copy.
        For RowElementIdx = 0 To NumRowsInArray - 1
            ThisRowContainsInvalidData = False

            For ColElementIdx = 0 To NumColumnsInArray - 1
                If myArray(RowElementIdx + 1, ColElementIdx + 1) Is Nothing Then
                    p_DataHasBlankValues = True
                    ThisRowContainsInvalidData = True
                    Result(RowElementIdx, ColElementIdx) = Double.NaN
                ElseIf TypeOf myArray(RowElementIdx + 1, ColElementIdx + 1) Is Double Then
                    Result(RowElementIdx, ColElementIdx) = myArray(RowElementIdx + 1, ColElementIdx + 1)
                Else
                    Result(RowElementIdx, ColElementIdx) = Double.NaN
                    p_DataHasNonNumericValues = True
                    ThisRowContainsInvalidData = True
                End If
            Next

            If Not ThisRowContainsInvalidData Then
                NumNumericRows += 1
            End If
        Next


        '*** If the caller wishes, strip out any rows that contain blank or non-numeric values
        '*** and where rows with such values were found.

        If Not p_StripRowsWithBlanksOrNonNumericValues Or _
                Not (p_DataHasBlankValues Or p_DataHasNonNumericValues) Then Return Result
        ' Reached only when stripping was asked for and at least one row had a blank or
        ' non-numeric cell; if every row had one, Nothing is returned. Example: rows {1, 2},
        ' {blank, 4}, {5, 6} give two clean rows and come back as {1, 2}, {5, 6}.
        If NumNumericRows = 0 Then Return Nothing

        '*** Else copy the numeric data into a properly sized output array

        Dim Stripped(NumNumericRows - 1, NumColumnsInArray - 1) As Double
        Dim RowIdx As Integer = 0
        For RowElementIdx = 0 To NumRowsInArray - 1
            ThisRowContainsInvalidData = False
            For ColElementIdx = 0 To NumColumnsInArray - 1
                ' NaN marks the bad cells found in the first pass, and one such cell is enough to
                ' skip the row.
                If Double.IsNaN(Result(RowElementIdx, ColElementIdx)) Then
                    ThisRowContainsInvalidData = True
                    Exit For
                End If
            Next

            If Not ThisRowContainsInvalidData Then
                For ColElementIdx = 0 To NumColumnsInArray - 1
                    Stripped(RowIdx, ColElementIdx) = Result(RowElementIdx, ColElementIdx)
                Next
                ' RowIdx advances only for copied rows, so Stripped holds the clean rows packed
                ' together in their original order.
                RowIdx += 1
            End If
        Next

        Return Stripped
    End Function

#End Region

#Region "Range Query from User Operations"

    ' Visible for testing, otherwise would be private
    Public Shared Function RangeQueryUser(ByVal xlApp As Excel.Application, ByVal p_OwnerForm As Form, _
            ByVal prompt As String, ByVal title As String, ByVal defaultText As String, _
            ByVal p_HideExcelChildWindows As Boolean) As Range

        ' Shows Excel's InputBox repeatedly until the user enters a valid range or gives up;
        ' cancel, an empty entry or a non-string result returns Nothing. The locals below record
        ' exactly what was changed, so the Finally block can show hidden windows again, restore
        ' ScreenUpdating and disable the main window again only if it was enabled here.
        Dim screenUpdating As Boolean
        Dim inputBoxEnablingRequired As Boolean
        Dim touchedHwndArray() As IntPtr = Nothing
        Dim numTouchedWindows As Integer

        If xlApp Is Nothing Then Throw New ArgumentNullException("xlApp")
        ' A worksheet must be active because typed addresses are resolved against it through
        ' RangeFromString.
        If Not ApplicationHasActiveWorksheet(xlApp) Then Throw New RequiresActiveExcelWorksheetException()


        '*** If necessary, turn screen updating on so that the InputBox dialog may be displayed.

        Try
            ' The old ScreenUpdating value is captured inside the Try, so the Finally block puts
            ' it back on every exit path.
            screenUpdating = xlApp.ScreenUpdating
            If Not xlApp.ScreenUpdating Then xlApp.ScreenUpdating = True
            SetForegroundWindow(ApplicationHwnd(xlApp))

            ' The main window is enabled only when it was disabled, and the flag tells the Finally
            ' block to disable it again; an already enabled window is left alone.
            If Not WindowsUtil.IsEnabled(ApplicationHwnd(xlApp)) Then inputBoxEnablingRequired = True
            If inputBoxEnablingRequired Then EnableWindow(ApplicationHwnd(xlApp), 1)

            '*** Screen updating has to be turned on and Excel windows forced to the front or
            '*** else the input box does not display properly.  It may be better to LEAVE those
            '*** windows displaced and not go through all this hassle of hiding child windows
            '*** and minimizing alterations to screen settings.  Someone else
            '*** will argue that of course screen updating should be turned on and windows
            '*** left in their normal positions.

            If p_HideExcelChildWindows Then
                ' The count and the filled handle array are what RestoreHiddenChildWindows later
                ' uses to show the same windows again.
                numTouchedWindows = HideChildWindows(ApplicationHwnd(xlApp), touchedHwndArray)
            End If

            ' A leading = is removed from the default, so =A1:B5 is offered as A1:B5.
            defaultText = StringUtil.RemoveLeadingString(Trim(defaultText), "=")
            ' Prompts over 255 characters are cut to 252 plus three dots, exactly 255.
            If prompt.Length > 255 Then prompt = prompt.Substring(0, 252) & "..."

            Do
                ' Type 0 asks InputBox for a formula; cancel returns the Boolean False, which
                ' fails the String test and ends the query.
                Dim inputBoxResult As Object = xlApp.InputBox(prompt, title, defaultText, , , , , 0)
                If Not (TypeOf inputBoxResult Is String) Then Return Nothing
                Dim resultText As String = Trim(CStr(inputBoxResult))

                If resultText = "" Then
                    Return Nothing

                ElseIf resultText.StartsWith("=""") And resultText.EndsWith("""") Then
                    ' An entry given as a string constant such as ="Data!A1" arrives wrapped in ="
                    ' and "; skipping two characters and dropping the last one yields Data!A1.
                    resultText = resultText.Substring(2, resultText.Length - 3)

                Else
                    Try
                        ' Other entries are converted from R1C1 to A1 so RangeFromString can read
                        ' them, and the leading = is dropped. A conversion failure empties the
                        ' text, which makes RangeFromString return Nothing and the loop prompt
                        ' again.
                        resultText = xlApp.ConvertFormula(resultText, XlReferenceStyle.xlR1C1, _
                            XlReferenceStyle.xlA1, True)
                        resultText = StringUtil.RemoveLeadingString(resultText, "=")
                    Catch ex As Exception
                        resultText = ""
                    End Try
                End If

                ' Only a successful evaluation ends the loop with a result; an invalid address
                ' shows the input box again with the same prompt and default.
                Dim validatedRange As Range = RangeFromString(resultText, CType(xlApp.ActiveSheet, Worksheet))
                If validatedRange IsNot Nothing Then Return validatedRange
            Loop


        Finally
            '*** If other windows were hidden in the course of change input query,
            '*** restore them to the same absence of visibility as they had originally.

            If numTouchedWindows > 0 Then RestoreHiddenChildWindows(touchedHwndArray)

            '*** Restore old value of screen updating

            If xlApp.ScreenUpdating <> screenUpdating Then xlApp.ScreenUpdating = screenUpdating

            '*** Disable usage of main excel application window

            If inputBoxEnablingRequired Then _
                EnableWindow(ApplicationHwnd(xlApp), 0)
        End Try

    End Function

    ''' <summary>
    ''' Hides visible windows tied to Excel so they do not cover the input box, returning their
    ''' handles through hwndArray. Windows are visited from the top of the Z order at Excel's own
    ''' level; each that WindowsUtil.WindowHasAncestor links to Excel, that is visible, and whose
    ''' caption is not GraphThumbnail is recorded.
    ''' </summary>
    Private Shared Function HideChildWindows(ByVal p_ExcelHwnd As IntPtr, ByRef hwndArray() As IntPtr) As Integer
        hwndArray = Nothing
        Dim VisibleWindowsFound As Integer

        Dim hwnd As IntPtr = GetWindow(p_ExcelHwnd, GW_HWNDFIRST)
        If hwnd = IntPtr.Zero Then Return 0

        ReDim hwndArray(99)   'Starting with capacity of 100; holds at most 100.

        Do
            If WindowsUtil.WindowHasAncestor(hwnd, p_ExcelHwnd) AndAlso _
                    WindowsUtil.IsVisible(hwnd) AndAlso StrComp(WindowsUtil.GetCaption(hwnd), "GraphThumbnail") <> 0 Then
                hwndArray(VisibleWindowsFound) = hwnd
                VisibleWindowsFound += 1
                ' Collection stops at 100 handles, the array's size, so any further windows stay
                ' visible.
                If VisibleWindowsFound >= 100 Then Exit Do
            End If
            hwnd = GetWindow(hwnd, GW_HWNDNEXT)
            If hwnd = IntPtr.Zero Then Exit Do
        Loop

        ' ReDim Preserve trims the array to the count found, so its Length equals the return
        ' value; with none found the array is Nothing and the caller skips restoring.
        If VisibleWindowsFound > 0 Then
            'Shrink array down to size that exactly holds hwnds of visible windows.
            ReDim Preserve hwndArray(VisibleWindowsFound - 1)

        Else
            hwndArray = Nothing
        End If


        '*** Make visible child windows of Excel invisible

        Dim windowIdx As Integer
        ' Windows are hidden last to first, and RestoreHiddenChildWindows shows them in that same
        ' order.
        For windowIdx = VisibleWindowsFound - 1 To 0 Step -1
            WindowsUtil.SetVisibility(hwndArray(windowIdx), False, True)
        Next

        Return VisibleWindowsFound
    End Function

    ''' <summary>
    ''' Expects a non-empty array; RangeQueryUser calls it only when HideChildWindows reported at
    ''' least one window.
    ''' </summary>
    Private Shared Sub RestoreHiddenChildWindows(ByVal hwndArray() As IntPtr)
        Dim numTouchedWindows As Integer = hwndArray.Length
        Dim windowIdx As Integer
        For windowIdx = numTouchedWindows - 1 To 0 Step -1
            WindowsUtil.SetVisibility(hwndArray(windowIdx), True, True)
        Next
    End Sub


#End Region

#Region "Range Selection Operations"


    Public Shared Sub RangeSelect(ByVal r As Range)
        If r Is Nothing Then Throw New ArgumentNullException("r")

        ' Range.Select fails unless the range's sheet is active, so the parent sheet is activated
        ' first when needed. Any error from Activate or Select is ignored, and the selection may
        ' then stay unchanged.
        On Error Resume Next
        If r.Application.ActiveSheet IsNot r.Parent Then _
            CType(r.Parent, Worksheet).Activate()       ' This may have flickering effect.
        r.Select()
        On Error Goto 0
    End Sub
#End Region

#Region "Range Address Evaluation"

    ''' <summary>
    ''' Finds the worksheet a qualified address should be evaluated on, or Nothing when there is no
    ''' usable qualifier. Data!A1 gives sheet Data of referenceWorkbook; '[Book2.xlsx]Data'!A1 gives
    ''' sheet Data of open workbook Book2.xlsx; [Book2.xlsx]!A1 and Book2.xlsx!A1 give that
    ''' workbook's first worksheet.
    ''' </summary>
    Private Shared Function EvaluationSheetFromRangeString(ByVal s As String, _
            ByVal referenceWorkbook As Workbook) As Worksheet

        Try
            Dim locationQualifier As String
            Dim exclamationIdx As Integer

            '*** Strip sheet name / A1 reference qualifier from reference string
            '    (This must be "foo!bar" or "'foo'!bar" or "[file.xls]foo!bar" followed by a string of letters
            '	and/or digits.)

            exclamationIdx = s.LastIndexOf("!")
            ' The last ! separates the qualifier from the cell part; an index below 1 means there
            ' is no qualifier text before it.
            If exclamationIdx < 1 Then Return Nothing
            locationQualifier = s.Substring(0, exclamationIdx)

            ' The = is removed before the quotes, so ='My Data'!A1 reduces to My Data.
            locationQualifier = StringUtil.RemoveLeadingString(locationQualifier, "=")
            locationQualifier = StringUtil.RemoveLeadingString(locationQualifier, "'")
            locationQualifier = StringUtil.RemoveTrailingString(locationQualifier, "'")


            '*** Parse and evaluate sheet name qualifier
            '    (It may be a sheet qualifier of the form [file.xls]foo or an unqualified sheet name.)

            Dim leftBracketIdx As Integer = locationQualifier.IndexOf("[")
            Dim rightBracketIdx As Integer = locationQualifier.LastIndexOf("]")
            ' A qualifier that starts with [ and has its ] after at least one character names a
            ' workbook; any text after ] is a sheet name.
            If leftBracketIdx = 0 And rightBracketIdx > 1 Then                      'It is a workbook/possibly sheet leading qualifier
                Dim bookPortion As String = locationQualifier.Substring(leftBracketIdx + 1, rightBracketIdx - leftBracketIdx - 1)
                If WorkbookExists(referenceWorkbook.Application, bookPortion) Then
                    Dim wb As Workbook = referenceWorkbook.Application.Workbooks(bookPortion)
                    ' Nothing after the bracket selects the workbook's first worksheet.
                    If rightBracketIdx = locationQualifier.Length - 1 Then
                        Return CType(wb.Worksheets(1), Worksheet)
                    Else
                        Dim sheetPortion As String = locationQualifier.Substring(rightBracketIdx + 1)
                        If WorksheetExists(wb, sheetPortion) Then
                            Return CType(wb.Worksheets(sheetPortion), Worksheet)
                        Else
                            Return Nothing
                        End If
                    End If
                Else
                    Return Nothing
                End If

            Else                                                                    'It is a local sheet name or a workbook name
                ' An unbracketed qualifier is tried first as a sheet of referenceWorkbook, then as
                ' the name of an open workbook whose first worksheet is used.
                If WorksheetExists(referenceWorkbook, locationQualifier) Then
                    Return CType(referenceWorkbook.Worksheets(locationQualifier), Worksheet)
                ElseIf WorkbookExists(referenceWorkbook.Application, locationQualifier) Then
                    Return CType(referenceWorkbook.Application.Workbooks(locationQualifier).Worksheets(1), Worksheet)
                Else
                    Return Nothing
                End If
            End If

        Catch ex As Exception
            ' Any failure during lookup, such as a Nothing referenceWorkbook, yields Nothing, so
            ' callers fall back to their context sheet.
            Return Nothing
        End Try
    End Function

#End Region

#Region "Range Size Operations"

    ''' <summary>
    ''' Checks whether a block of the required size, anchored at p_Range's top-left cell, stays
    ''' within the sheet. Example on a sheet of 1,048,576 rows: starting at row 1,048,570, ten rows
    ''' end at 1,048,570 + 10 - 1 = 1,048,579, past the limit, so the result is False.
    ''' </summary>
    Public Shared Function RangeResizeFitsOnSpreadsheet(ByVal p_Range As Range, ByVal p_RequiredSize As RangeSize) As Boolean
        If p_Range Is Nothing Then Throw New ArgumentNullException("Range")
        If p_RequiredSize.NumRows <= 0 Or p_RequiredSize.NumColumns <= 0 Then Throw New ArgumentOutOfRangeException("RequiredSize")

        Dim MaxLegalRow As Integer = p_Range.Worksheet.Rows.Count
        Dim MaxLegalColumn As Integer = p_Range.Worksheet.Columns.Count
        Return (p_Range.Row + p_RequiredSize.NumRows - 1 <= MaxLegalRow And p_Range.Column + p_RequiredSize.NumColumns - 1 <= MaxLegalColumn)
    End Function


    ''' <summary>
    ''' Binary search for the last row with any content, as a 1-based index within p_Range; Nothing
    ''' or an all-blank range gives 0. For a 5-row range with data only in row 3: rows 4-5 are blank
    ''' so the bottom becomes 3, then row 3 has data so the top becomes 3, and 3 is returned.
    ''' </summary>
    Public Shared Function RangeLastNonEmptyRow(ByVal p_Range As Range) As Integer
        If p_Range Is Nothing Then Return Nothing
        If RangeIsEmpty(p_Range) Then Return Nothing

        Dim RangeTopRow As Integer = 1
        Dim RangeBottomRow As Integer = p_Range.Rows.Count()
        Dim TestRowIdx As Integer
        Dim TestRowRange As Range

        Do
            TestRowIdx = (RangeTopRow + RangeBottomRow) \ 2
            If (RangeTopRow = RangeBottomRow) Then Return TestRowIdx

            ' RangeResize keeps the top edge and column count, giving bottom minus midpoint rows,
            ' and RangeOffset moves them down by the midpoint, so the block covers rows midpoint+1
            ' through bottom.
            TestRowRange = RangeOffset(RangeResize(p_Range, RangeBottomRow - TestRowIdx, Integer.MinValue), TestRowIdx)
            If RangeIsEmpty(TestRowRange) Then
                RangeBottomRow = TestRowIdx
            Else
                RangeTopRow = TestRowIdx + 1
            End If
        Loop
    End Function

    ''' <summary>
    ''' Binary search for the first row with any content, as a 1-based index within p_Range; Nothing
    ''' or an all-blank range gives 0. For a 5-row range with data only in row 3: rows 1-2 are blank
    ''' so the top becomes 3, then row 3 has data so the bottom becomes 3, and 3 is returned.
    ''' </summary>
    Public Shared Function RangeFirstNonEmptyRow(ByVal p_Range As Range) As Integer
        If p_Range Is Nothing Then Return Nothing
        If RangeIsEmpty(p_Range) Then Return Nothing

        Dim RangeTopRow As Integer = 1
        Dim RangeBottomRow As Integer = p_Range.Rows.Count
        Dim TestRowIdx As Integer
        Dim TestRowRange As Range

        Do
            ' The division is floating point and rounds up, so top 3 and bottom 4 give 4 and the
            ' tested block is never zero rows tall.
            TestRowIdx = CInt(Math.Ceiling((RangeTopRow + RangeBottomRow) / 2))
            If RangeTopRow = RangeBottomRow Then Return TestRowIdx

            ' Tests rows top through midpoint-1: a block of midpoint-top rows shifted down by
            ' top-1.
            TestRowRange = RangeOffset(RangeResize(p_Range, TestRowIdx - RangeTopRow, Integer.MinValue),
                RangeTopRow - 1)
            If RangeIsEmpty(TestRowRange) Then
                RangeTopRow = TestRowIdx
            Else
                RangeBottomRow = TestRowIdx - 1
            End If
        Loop
    End Function

    ''' <summary>
    ''' Same search as RangeLastNonEmptyRow applied to columns, testing the columns right of the
    ''' midpoint; Nothing or an all-blank range gives 0.
    ''' </summary>
    Public Shared Function RangeLastNonEmptyColumn(ByVal p_Range As Range) As Integer
        If p_Range Is Nothing Then Return Nothing
        If RangeIsEmpty(p_Range) Then Return Nothing

        Dim RangeLeftColumn As Integer = 1
        Dim RangeRightColumn As Integer = p_Range.Columns.Count()
        Dim TestColumnIdx As Integer
        Dim TestColumnRange As Range

        Do
            TestColumnIdx = (RangeLeftColumn + RangeRightColumn) \ 2
            If (RangeLeftColumn = RangeRightColumn) Then Return TestColumnIdx

            TestColumnRange = RangeOffset(RangeResize(p_Range, Integer.MinValue, RangeRightColumn - TestColumnIdx), 0,
                TestColumnIdx)
            If RangeIsEmpty(TestColumnRange) Then
                RangeRightColumn = TestColumnIdx
            Else
                RangeLeftColumn = TestColumnIdx + 1
            End If
        Loop
    End Function

    ''' <summary>
    ''' Same search as RangeFirstNonEmptyRow applied to columns, with the midpoint rounded up;
    ''' Nothing or an all-blank range gives 0.
    ''' </summary>
    Public Shared Function RangeFirstNonEmptyColumn(ByVal p_Range As Range) As Integer
        If p_Range Is Nothing Then Return Nothing
        If RangeIsEmpty(p_Range) Then Return Nothing

        Dim RangeLeftColumn As Integer = 1
        Dim RangeRightColumn As Integer = p_Range.Columns.Count
        Dim TestColumnIdx As Integer
        Dim TestColumnRange As Range

        Do
            TestColumnIdx = CInt(Math.Ceiling((RangeLeftColumn + RangeRightColumn) / 2))
            If RangeLeftColumn = RangeRightColumn Then Return TestColumnIdx

            TestColumnRange = RangeOffset(RangeResize(p_Range, Integer.MinValue, TestColumnIdx - RangeLeftColumn), 0,
                RangeLeftColumn - 1)
            If RangeIsEmpty(TestColumnRange) Then
                RangeLeftColumn = TestColumnIdx
            Else
                RangeRightColumn = TestColumnIdx - 1
            End If
        Loop
    End Function

#End Region

#Region "Defined Name Operations"
    ''' <summary>
    ''' Returns True once the name is deleted and False for any failure, including a name that does
    ''' not exist.
    ''' </summary>
    Public Shared Function DefinedNameDelete(ByVal wb As Workbook, ByVal p_Name As String) As Boolean
        Try
            wb.Names.Item(p_Name).Delete()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function DefinedNameExists(ByVal wb As Workbook, _
            ByVal p_Name As String, _
            Optional ByVal p_IgnoreRefErrs As Boolean = False) As Boolean

        Dim nm As Name
        Try
            nm = wb.Names.Item(p_Name)
        Catch ex As Exception
            Return False
        End Try

        ' With p_IgnoreRefErrs, a name whose RefersTo contains #REF! counts as absent.
        If p_IgnoreRefErrs AndAlso (InStr(nm.RefersTo, "#REF!") > 0) Then Return False
        Return True
    End Function

    ''' <summary>
    ''' An existing name counts as legal; otherwise a throwaway name referring to =0 is added and
    ''' deleted at once, and any error marks the name illegal. The workbook's names are briefly
    ''' changed by this probe.
    ''' </summary>
    Public Shared Function DefinedNameIsLegal(ByVal wb As Workbook, _
            ByVal p_Name As String) As Boolean

        If DefinedNameExists(wb, p_Name) Then Return True
        Try
            With wb.Names.Add(p_Name, "=0")
                .Delete()
            End With
        Catch
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Builds a name Excel accepts from arbitrary text by keeping only ASCII letters, digits and
    ''' underscores, then prefixing an underscore when the result could be read as a number, a cell
    ''' address or an R1C1 reference.
    ''' </summary>
    Public Shared Function DefinedNameMakeLegal(ByVal p_SourceString As String) As String
        Dim Result As String = ""
        p_SourceString = Trim(p_SourceString)
        If p_SourceString = "" Then Throw New ArgumentException("SourceString")

        Dim SourceStringLength As Integer = p_SourceString.Length
        Dim CharIdx As Integer
        Dim thisChar As String
        For CharIdx = 0 To SourceStringLength - 1
            thisChar = p_SourceString.Substring(CharIdx, 1)
            Select Case thisChar
                ' Character ranges compare single-character strings, so spaces and punctuation are
                ' dropped: Q1 Sales-Total becomes Q1SalesTotal.
                Case "A" To "Z", "a" To "z", "0" To "9", "_"
                    Result &= thisChar
                Case Else
                    ' Illegal character for name.
                    ' Don't include character in return value.
            End Select
        Next

        '*** Insure that the changed string cannot be mistaken for a number or a cell reference

        thisChar = Left(Result, 1)
        ' Examples of the prefix rules: 1stQtr starts with a digit and becomes _1stQtr, while R2D2
        ' and a lone C look like R1C1 references and become _R2D2 and _C.
        If IsNumeric(thisChar) Then
            Result = "_" & Result
            Return Result
        End If
        If StringIsRangeName(Result) Then
            Result = "_" & Result
            Return Result
        End If
        thisChar = Left(Result, 1)
        If UCase(thisChar) = "R" Or UCase(thisChar) = "C" Then
            If Len(Result) = 1 Then
                Result = "_" & Result
                Return Result
            End If
            If StringUtil.ContainsOnlyNumericCharacters(Mid(Result, 2, 1)) Then
                Result = "_" & Result
                Return Result
            End If
        End If

        ' If every character was dropped, the result is an empty string.
        Return Result

    End Function


    ''' <summary>
    ''' Reports whether s looks like an A1 cell address: one to three leading characters accepted by
    ''' StringUtil.ContainsOnlyLatinCharacters, then only characters
    ''' StringUtil.ContainsOnlyNumericCharacters accepts, with a column no later than XFD and a row
    ''' no more than 1,048,576. Lengths outside 2 to 10 are rejected at once.
    ''' </summary>
    Private Shared Function StringIsRangeName(ByVal s As String) As Boolean
        Dim idx As Integer
        Dim leadingPortion As String
        Dim trailingPortion As String

        If s.Length <= 1 Or s.Length > 10 Then Return False

        '*** Capture leading non-digit portion of string (and that portion only has latin chars)

        For idx = 0 To s.Length - 1
            ' idx stops at the first rejected character, or equals the length when every character
            ' passes, which the length test below then rejects.
            If Not StringUtil.ContainsOnlyLatinCharacters(s.Substring(idx, 1)) Then Exit For
        Next

        '*** Checks to see of any numeric data portion of string is there, has the right characters,
        '*** and has an appropriate value.  (Value must not be too large.)

        If idx = 0 Or idx >= Len(s) Or idx >= 4 Then Return False  'Must be at least one and no more than 3 
        '                                                  ' non-numeric characters at beginning of string		
        If Not StringUtil.ContainsOnlyNumericCharacters(s.Substring(idx)) Then Return False  'All characters
        '                                                  ' remaining must be numeric.
        leadingPortion = s.Substring(0, idx)
        ' With at most ten characters in s, the digit part converts to Long without overflow.
        trailingPortion = s.Substring(idx)

        ' A three-letter column is checked by string comparison against XFD, so XFE1 fails while
        ' XFA1 passes; one- or two-letter columns are always in range.
        If leadingPortion.Length = 3 AndAlso UCase(leadingPortion) > "XFD" Then Return False  'Must be within the
        '                                                                    ' 16,384 column limit
        If CLng(trailingPortion) > 1048576 Then Return False  'Must be within the 1,048,576 row limit


        Return True
        'Note that this function does not check for the absence of intervening punctuation,
        'such as in the sequence  "R.O.C."


    End Function


#End Region

End Class
