Imports Microsoft.Office.Core
Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.Windows.Forms

Public Class XLApplication

    '!
    '! VERSION INFORMATION
    '!

    Public Shared Function VersionNaive(ByVal xlApp As Excel.Application) As XLMajorVersion

        'In theory, we can infer the Excel version from the version number reported by Excel 2007 and above.
        'However, Excel 2016 and Excel 2019/O365 report the same version number, so we can't distinguish them with version numbers alone.

        'Therefore, this function is intended to be a faster and "naive" means.  Use VersionBetter to differentiate Excel 2019/O365.

        Select Case xlApp.Version
            ' Matches the exact version string. Any other string, including formats like "16.0.1",
            ' gives ExcelUnknown.
            Case "12.0"
                VersionNaive = XLMajorVersion.Excel2007
            Case "14.0"
                VersionNaive = XLMajorVersion.Excel2010
            Case "15.0"
                VersionNaive = XLMajorVersion.Excel2013
            Case "16.0"
                VersionNaive = XLMajorVersion.Excel2016
            Case Else
                VersionNaive = XLMajorVersion.ExcelUnknown
        End Select

    End Function

    ''' <summary>
    ''' Calls VersionNaive first and probes the workbook only when that returns Excel2016, so only
    ''' 16.0 builds pay for the late-bound probe.
    ''' </summary>
    Public Shared Function VersionBetter(ByVal p_TestWorkbook As Excel.Workbook) As XLMajorVersion

        'Even though VersionNaive cannot distinguish functionality between Excel 2016 and Excel 2019/O365,
        'it can distinguish Excel 2016, Excel 2013, and Excel 2010.
        'Therefore, while there is a "run-time" cost to VersionNaive, there is little cost to using it.

        'This method uses the AutoSaveOn property to differentiate 2016 and 2019/O365.
        '         (Neither Excel 2013 and 2010 support AutoSaveOn.)

        Dim xlVersion As XLMajorVersion

        xlVersion = VersionNaive(p_TestWorkbook.Application)

        'Only Excel 2016 has ambiguity between Excel 2019/O365, so only go additional steps if given a version number of "Excel version 2016".

        If xlVersion <> XLMajorVersion.Excel2016 Then

            Return xlVersion

        Else

            ' Only whether AutoSaveOn can be read matters; its value is discarded. Any exception
            ' here, not just a missing member, is reported as Excel2016.
            Try

                'Excel 2019/O365 has the AutoSaveOn property
                Dim AutoSaveOn As Boolean = CallByName(p_TestWorkbook, "AutoSaveOn", CallType.Get)

            Catch e As Exception

                'Getting to this point in code means we must have been given a workbook from Excel 2016 (because an exception occurred).
                Return XLMajorVersion.Excel2016

            End Try

            'If code gets here then we really have Excel 2019/O365.

            Return XLMajorVersion.Excel2019OrO365

        End If

    End Function

    Public Shared Function VersionName(ByVal p_Version As XLMajorVersion) As String

        Select Case p_Version
            Case XLMajorVersion.Excel2007
                VersionName = "2007"
            Case XLMajorVersion.Excel2010
                VersionName = "2010"
            Case XLMajorVersion.Excel2013
                VersionName = "2013"
            Case XLMajorVersion.Excel2016
                VersionName = "2016"
            Case XLMajorVersion.Excel2019OrO365
                VersionName = "2019/O365"
            Case Else
                VersionName = "Unknown"
        End Select

    End Function

    ''' <summary>
    ''' Depends on the order of XLMajorVersion values. Excel2010 maps to "7.0" and every later
    ''' member maps to "7.1"; Excel2007 and anything ordered below Excel2010 throw
    ''' ArgumentException.
    ''' </summary>
    Private Shared Function ExcelVersionToVBAVersion(ByVal p_Version As XLMajorVersion) As String

        'Reference:
        '     http://blogs.msdn.com/b/vsofficedeveloper/archive/2008/06/02/office-vba-add-in-compatibility-for-office-versions-tip-3-of-4.aspx
        '               Table 1 - Xl (Xb) version numbers

        If p_Version < XLMajorVersion.Excel2010 Then
            Throw New ArgumentException()
        End If

        Select Case p_Version
            Case XLMajorVersion.Excel2010
                ExcelVersionToVBAVersion = "7.0"
            Case Is > XLMajorVersion.Excel2010
                ExcelVersionToVBAVersion = "7.1"
            Case Else
                Throw New PalException("p_Version not recognized.")
        End Select

    End Function

    '!
    '! DESIGN MODE
    '!

    ''' <summary>
    ''' Turns off the design mode of Excel.Application if it is on.
    ''' </summary>
    ''' <param name="p_ExcelApplication"></param>
    ''' <remarks></remarks>
    Public Shared Sub CloseDesignMode(ByVal p_ExcelApplication As Excel.Application)
        On Error Resume Next
        ' ExecuteMso toggles the control, so it runs only while DesignMode is pressed; running it
        ' unconditionally would turn design mode on. Errors from CommandBars are swallowed.
        If p_ExcelApplication.CommandBars.GetPressedMso("DesignMode") Then
            p_ExcelApplication.CommandBars.ExecuteMso("DesignMode")
        End If
        On Error GoTo 0
    End Sub

    '!
    '! UI WINDOW / HANDLE
    '!

    ''' <summary>
    ''' Provides an IWin32Window wrapper around the native main Excel window (with handle pointer XLApplication.Hwnd).
    ''' This is the window that would be in the taskbar.  Each Excel process has only one.
    ''' </summary>
    ''' <param name="p_ExcelApplication"></param>
    ''' <returns></returns>
    Public Shared Function Win32Window(ByVal p_ExcelApplication As Excel.Application) As System.Windows.Forms.IWin32Window
        Return New HwndWrapper(New IntPtr(p_ExcelApplication.Hwnd))
    End Function

    Public Shared Function Hwnd(ByVal p_ExcelApplication As Excel.Application) As IntPtr
        Return New IntPtr(p_ExcelApplication.Hwnd)
    End Function

    ''' <summary>
    ''' Before Excel 2013 the list always has exactly one handle. From 2013 on it has one per Excel
    ''' window, and it is empty when no window is open.
    ''' </summary>
    Public Shared Function TopLevelHwnds(ByVal p_ExcelApplication As Excel.Application) As IEnumerable(Of IntPtr)

        Dim L As New List(Of IntPtr)

        If VersionNaive(p_ExcelApplication) < XLMajorVersion.Excel2013 Then

            'Single main window for Excel Application:
            L.Add(New IntPtr(p_ExcelApplication.Hwnd))

        Else

            'Each Excel workbook has a separate modeless top-level window:
            For Each wb As Excel.Window In p_ExcelApplication.Windows
                L.Add(New IntPtr(wb.Hwnd))
            Next

        End If

        Return L

    End Function

    ''' <summary>
    ''' Minimizes all windows of Excel.Application.  To restore windows, call RestoreAllWindows.
    ''' Excel 2013+ "minimizes" each workbook individually.
    ''' </summary>
    ''' <param name="p_ExcelApplication"></param>
    ''' <returns>The current state, for restoration by caller later.</returns>
    Public Shared Function MinimizeAllWindows(ByVal p_ExcelApplication As Excel.Application) As XLUtil.MinimizedWindows
        Return New XLUtil.MinimizedWindows(p_ExcelApplication)
    End Function

    '!
    '! MISC CONTEXT QUERY
    '!

    Public Shared Function HasActiveWorkbook(ByVal p_Application As Excel.Application) As Boolean
        If p_Application Is Nothing Then Throw New ArgumentNullException("Application")
        ' Any COM failure reading ActiveWorkbook counts as no active workbook.
        Try
            Return (p_Application.ActiveWorkbook IsNot Nothing)
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Unlike HasActiveWorkbook, COM errors propagate here. A chart sheet or any other
    ''' non-Worksheet active sheet returns False.
    ''' </summary>
    Public Shared Function HasActiveWorksheet(ByVal p_Application As Excel.Application) As Boolean
        If p_Application Is Nothing Then Throw New ArgumentNullException("Application")
        If p_Application.ActiveSheet Is Nothing Then
            Return False
        Else
            Return (TypeOf p_Application.ActiveSheet Is Excel.Worksheet)
        End If
    End Function

    Public Shared Function HasVisibleWindow(ByVal p_Application As Excel.Application) As Boolean
        If p_Application Is Nothing Then Throw New ArgumentNullException("Application")
        For Each w As Excel.Window In p_Application.Windows
            If w.Visible Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Check whether we are in Excel cell editing mode.  Excel will throw ERR_MSO_END_EDIT_FAILED.
    ''' </summary>
    ''' <param name="p_Application"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function InCellEditingMode(ByVal p_Application As Excel.Application) As Boolean
        ' A disabled FileNewDefault command is taken to mean a cell is being edited; if the query
        ' itself fails, the answer is False.
        Try
            Return Not p_Application.CommandBars.GetEnabledMso("FileNewDefault")
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Function SelectionRange(ByVal p_ExcelApplication As Excel.Application) As Excel.Range
        Dim x As Object
        x = p_ExcelApplication.Selection
        ' Any selection that is not a Range falls back to the active cell.
        If TypeOf x Is Excel.Range Then
            SelectionRange = CType(x, Excel.Range)
        Else
            SelectionRange = p_ExcelApplication.ActiveCell
        End If
    End Function

    ''' <summary>
    ''' Returns a modified version of SelectionRange where the range selection has been "adjusted" according to the 4 given parameters.
    ''' </summary>
    ''' <param name="p_ExcelApplication"></param>
    ''' <param name="p_DisjointRangesOK">      If false, only the first Area of a multi-range selection is returned.</param>
    ''' <param name="p_ExpandSingleCellsToSurroundingRegion">     If true, then if SelectionRange is a single cell, the "CurrentRegion" is returned.</param>
    ''' <param name="p_RemoveBlankRowsAndColumns">     If true, then return resizes the selection and removes blank rows/columns on all 4 sides.</param>
    ''' <param name="p_ChangeSelectionToReflectModification">     If true, selection on the spreadsheet is modified to reflect the range returned by this function.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function SelectionModified(ByVal p_ExcelApplication As Excel.Application, _
                                             ByVal p_DisjointRangesOK As Boolean, _
                                             ByVal p_ExpandSingleCellsToSurroundingRegion As Boolean, _
                                             ByVal p_RemoveBlankRowsAndColumns As Boolean, _
                                             ByVal p_ChangeSelectionToReflectModification As Boolean) As Excel.Range

        Dim xlSelection As Excel.Range = Nothing

        'Start with simple Excel selection.

        If TypeOf p_ExcelApplication.Selection Is Excel.Range Then
            xlSelection = CType(p_ExcelApplication.Selection, Excel.Range)
        Else
            xlSelection = p_ExcelApplication.ActiveCell
        End If

        ' Dropping extra areas comes first, so the single-cell test and trimming below only ever
        ' see one area.
        If Not p_DisjointRangesOK Then
            If xlSelection.Areas.Count > 1 Then
                xlSelection = xlSelection.Areas.Item(1)
            End If
        End If

        If p_ExpandSingleCellsToSurroundingRegion Then
            If Not XLRange.ContainsMultipleCells(xlSelection) Then
                ' CurrentRegion is skipped on sheets protected from code changes, and the single
                ' cell is kept.
                If Not XLWorksheet.IsProtectedFromChangesViaCode(xlSelection.Worksheet) Then
                    xlSelection = xlSelection.CurrentRegion
                End If
            End If
        End If

        If p_RemoveBlankRowsAndColumns Then
            ' Resize and Offset work from the first area, so a multi-area selection is left
            ' untouched.
            If xlSelection.Areas.Count <= 1 Then
                Dim FNER As Integer = XLRange.FirstNonEmptyRow(xlSelection)
                Dim LNER As Integer = XLRange.LastNonEmptyRow(xlSelection)
                Dim FNEC As Integer = XLRange.FirstNonEmptyColumn(xlSelection)
                Dim LNEC As Integer = XLRange.LastNonEmptyColumn(xlSelection)
                ' A zero from any of the four calls means no non-empty cell was found, and the
                ' range is kept as is. The values are used as 1-based positions within
                ' xlSelection.
                If FNER <> 0 And LNER <> 0 And FNEC <> 0 And LNEC <> 0 Then
                    ' Example: with non-empty rows 3 to 7 and columns 2 to 4, Resize(5, 3) keeps
                    ' the same top-left cell, then Offset(2, 1) moves it onto the data. Resize
                    ' must come before Offset, because both count from the top-left cell.
                    xlSelection = xlSelection.Resize(LNER - FNER + 1, LNEC - FNEC + 1).Offset(FNER - 1, FNEC - 1)
                End If
            End If
        End If


        If p_ChangeSelectionToReflectModification Then
            XLRange.SetAsSelection(xlSelection, False)
        End If

        Return xlSelection

    End Function

    ''' <summary>
    ''' Call method specified in p_MethodName using p_CallType and p_Args of p_VBAObject using late binding.
    ''' This solves the Excel problem of not opening dialog boxes to the front when called with late binding over automation.
    ''' The method to solve--save state and restore at end of procedure--was mentioned in the KB article:
    ''' http://msdn.microsoft.com/en-us/library/office/ff163716.aspx
    ''' </summary>
    ''' <param name="p_Application"></param>
    ''' <param name="p_VBAObject"></param>
    ''' <param name="p_MethodName"></param>
    ''' <param name="p_CallType"></param>
    ''' <param name="p_Args"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function CallVBAObjectByName(ByVal p_Application As Excel.Application, _
                                               ByVal p_VBAObject As Object, _
                                               ByVal p_MethodName As String, _
                                               ByVal p_CallType As CallType, _
                                               ByVal ParamArray p_Args() As Object) As Object
        'ScreenUpdating and DisplayAlerts are restored afterwards if they were off.
        '(Excel 2013 appears to have a rare bug related to CallByName.)
        Dim displayAlerts As Boolean = p_Application.DisplayAlerts
        Dim screenUpdating As Boolean = p_Application.ScreenUpdating
        Try
            Return CallByName(p_VBAObject, p_MethodName, p_CallType, p_Args)
        Finally
            If Not displayAlerts Then p_Application.DisplayAlerts = displayAlerts
            If Not screenUpdating Then p_Application.ScreenUpdating = screenUpdating
        End Try
    End Function


    ''' <summary>
    ''' Attempt to access a COM object.  If the object has been detached, returns false.
    ''' </summary>
    ''' <param name="p_Object"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ItemStillExists(ByVal p_Object As Object) As Boolean
        If p_Object Is Nothing Then Throw New ArgumentNullException("Object")
        ' Any error reading Application, such as from a detached COM object, makes the result
        ' False.
        On Error Resume Next
        Dim xl As Excel.Application
        xl = CallByName(p_Object, "Application", CallType.Get)
        If Err.Number Then xl = Nothing
        On Error GoTo 0
        Return (xl IsNot Nothing)
    End Function

    '!
    '! BATCH MODE
    '!

    ''' <summary>
    ''' Change multiple settings in Excel Application at the same time until Dispose() is called on returned.
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function SetInterfaceState(ByVal p_Application As Excel.Application, _
                                             Optional ByVal p_StatusBarMessage As String = "", _
                                             Optional ByVal p_ShowTimerCursor As Boolean = False, _
                                             Optional ByVal p_TurnDisplayAlertsOff As Boolean = False, _
                                             Optional ByVal p_TurnScreenUpdateOff As Boolean = False, _
                                             Optional ByVal p_PutInManualCalcMode As Boolean = False, _
                                             Optional ByVal p_TurnOffExcelEvents As Boolean = False, _
                                             Optional ByVal p_DisableCancelKey As Boolean = False _
                                            ) As XLUtil.InterfaceState

        ' The returned InterfaceState must be disposed for the batch to end.
        If p_Application Is Nothing Then Throw New ArgumentNullException("Application")
        Return New XLUtil.InterfaceState( _
         p_Application, p_StatusBarMessage, p_ShowTimerCursor, _
         p_TurnDisplayAlertsOff, p_TurnScreenUpdateOff, p_PutInManualCalcMode, _
         p_TurnOffExcelEvents, p_DisableCancelKey)

    End Function

    ''' <summary>
    ''' Are we working with an Excel error value of some kind?
    ''' </summary>
    ''' <param name="v"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsExcelErrorValue(ByVal v As Object) As Boolean
        ' Only a boxed Int32 inside the inclusive range qualifies. Other numeric types holding the
        ' same number, such as Double or Int16, return False.
        If v Is Nothing Then
            Return False
        ElseIf TypeOf v IsNot Int32 Then
            Return False
        Else
            Dim vv As Int32 = CType(v, Int32)
            Return vv >= -2146826288 AndAlso vv <= -2146826230
        End If
    End Function

    ''' <summary>
    ''' Are we working with a particular Excel error value?
    ''' </summary>
    ''' <param name="v"></param>
    ''' <param name="p_SpecificErrorToCheckFor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsExcelErrorValue(ByVal v As Object, ByVal p_SpecificErrorToCheckFor As ExcelError) As Boolean
        If v Is Nothing Then
            Return False
        ElseIf TypeOf v IsNot Int32 Then
            Return False
        Else
            ' Same type rule as the other overload: a value that is not a boxed Int32 never
            ' matches.
            Dim vv As Int32 = CType(v, Int32)
            Return vv = CType(p_SpecificErrorToCheckFor, Int32)
        End If
    End Function

    ''' <summary>
    ''' Return registry-based setting returning what VBA error trapping currently established mode is active.
    ''' </summary>
    ''' <param name="p_Application"></param>
    ''' <returns>See VBAErrorTrapping for detailed description of possible return values.</returns>
    ''' <remarks></remarks>
    Public Shared Function VBAErrorTrapping(ByVal p_Application As Excel.Application) As XLUtil.VBAErrorTrapping

        ' Throws ArgumentException for Excel 2007, via ExcelVersionToVBAVersion. For Excel 2016
        ' the key is "HKEY_CURRENT_USER\Software\Microsoft\VBA\7.1\Common".
        Dim XLVersion As String = ExcelVersionToVBAVersion(XLApplication.VersionNaive(p_Application))
        Dim VbaCommonSettingsKeyPath As String = "HKEY_CURRENT_USER\Software\Microsoft\VBA\" & XLVersion & "\Common"

        ' BreakOnAllErrors is tested first, so it wins when both flags are 1. A missing value
        ' reads as 0.
        If RegistryUtil.ReadValue(VbaCommonSettingsKeyPath, "BreakOnAllErrors", 0) = 1 Then
            '[BreakOnAllErrors]: Break on All Errors (regardless of VBA error handling)
            Return XLUtil.VBAErrorTrapping.BreakOnAllErrors
        ElseIf RegistryUtil.ReadValue(VbaCommonSettingsKeyPath, "BreakOnServerErrors", 0) = 1 Then
            '[BreakOnServerErrors]: Break in Class Module
            Return XLUtil.VBAErrorTrapping.BreakInClassModules
        Else
            '[ both off ]: Break on Unhandled Errors
            Return XLUtil.VBAErrorTrapping.BreakOnUnhandledErrors
        End If

    End Function

    '!
    '! MISC UTILITY
    '!

    Public Shared Sub ClearStatusBar(ByVal p_Application As Excel.Application)
        Try
            ' Setting False hands the status bar back to Excel. Failures are ignored so status
            ' updates never interrupt the caller.
            p_Application.StatusBar = False
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Modify Excel StatusBar by writing the given text.  Long items are truncated with ellipsis.
    ''' </summary>
    ''' <param name="p_Application"></param>
    ''' <param name="p_Text"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetStatusBar(ByVal p_Application As Excel.Application, ByVal p_Text As String)
        Try
            ' Capped at 255 characters, with the ellipsis counted inside the limit by
            ' TruncateWithEllipsis.
            p_Application.StatusBar = StringUtil.TruncateWithEllipsis(p_Text, 255, True)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Assuming p_RefText is a reference string to a 2-D range, convert it into the version with letters and digits.
    ''' </summary>
    ''' <param name="p_ExcelApplication">Context</param>
    ''' <param name="p_RefText">Input R1C1 reference</param>
    ''' <returns>Reference with A1-style letters and numerals, or Nothing on failure.</returns>
    Public Shared Function ConvertR1C1Reference(ByVal p_ExcelApplication As Excel.Application, ByVal p_RefText As String) As String

        Dim res As String

        Try

            res = p_ExcelApplication.ConvertFormula(p_RefText, _
                                                    Excel.XlReferenceStyle.xlR1C1, _
                                                    Excel.XlReferenceStyle.xlA1, _
                                                    Reflection.Missing.Value, _
                                                    Reflection.Missing.Value)

            'The above could be a single xlCVErrors() value, or it could be an expression containing multiple range addresses.

            Dim intResult As Integer
            ' A failed conversion comes back as an error number rather than text. In that case
            ' each comma-separated part is retried on its own.
            If Int32.TryParse(res, intResult) Then
                If XLApplication.IsExcelErrorValue(intResult) Then
                    Dim sb As New System.Text.StringBuilder(p_RefText)
                    Const cSplitChar As Char = ChrW(1)
                    'Locate all commas that are NOT contained in quotes and replace those with a non-printing char
                    Dim fQuoted As Boolean = False
                    ' A comma inside an apostrophe-quoted sheet name is not a separator. Example:
                    ' "'A,B'!R1C1,R2C2" splits into "'A,B'!R1C1" and "R2C2".
                    For ii As Integer = 0 To sb.Length - 1
                        Select Case sb(ii)
                            Case "'"c
                                fQuoted = Not fQuoted
                            Case ","c
                                If Not fQuoted Then sb(ii) = cSplitChar
                        End Select
                    Next
                    'Split on that non-printing char.
                    Dim SplitRefs() As String = sb.ToString.Split(cSplitChar)

                    For jj As Integer = 0 To SplitRefs.Length - 1
                        SplitRefs(jj) = p_ExcelApplication.ConvertFormula(SplitRefs(jj), _
                                                                          Excel.XlReferenceStyle.xlR1C1, _
                                                                          Excel.XlReferenceStyle.xlA1, _
                                                                          Reflection.Missing.Value, _
                                                                          Reflection.Missing.Value)

                        'Bail if this items' not convertible at all
                        If Int32.TryParse(SplitRefs(jj), intResult) Then If XLApplication.IsExcelErrorValue(intResult) Then Throw New Exception
                    Next

                    'Rejoin the converted items here with commas (they'll be concatenated)
                    res = String.Join(",", SplitRefs)

                End If
            End If

            'Can't have leading "="
            res = StringUtil.RemoveLeadingString(res, "=")

            'Can't reference local workbook, because that would become an "external" reference:
            Dim localWorkbookName As String = XLRange.ParentWorkbook(p_ExcelApplication.ActiveCell).Name
            ' Example: with the active workbook named Book1.xlsx, "[Book1.xlsx]Sheet1!A1" becomes
            ' "Sheet1!A1". ActiveCell must exist; otherwise the call returns Nothing.
            res = res.Replace("[" & localWorkbookName & "]", "")

            'Return that result.  All done.
            Return res

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Query user for a formula (if validations succeeds)
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <param name="p_Prompt"></param>
    ''' <param name="p_Title"></param>
    ''' <param name="p_DefaultFormula"></param>
    ''' <param name="p_HideExcelChildWindows"></param>
    ''' <param name="p_ValidationCallback"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function QueryExcelFormula(ByVal p_Context As AddinContext, ByVal p_Prompt As String, ByVal p_Title As String, ByVal p_DefaultFormula As String, ByVal p_HideExcelChildWindows As Boolean, ByVal p_ValidationCallback As ExcelUserFormulaEventArgs.ExcelUserFormulaValidationCallback) As String

        Dim xlApp As Excel.Application = p_Context.ExcelApplication
        If xlApp Is Nothing Then Throw New ArgumentNullException("xlApp")

        If Not XLApplication.HasActiveWorksheet(xlApp) Then
            Throw New InvalidOperationException("Requires an active Excel worksheet.")
        End If

        Dim UserFormulaString As String

        Dim ForegroundWindow As IntPtr = WindowAPI.GetForegroundWindow
        Dim setScreenUpdating As Boolean
        Dim setEnableXLWindow As Boolean
        Dim hiddenWindowCount As Integer

        Dim hiddenChildWindowHwnds() As IntPtr = Nothing

        'Check this here because will affect the function (and pose opportunity for message loop)
        p_DefaultFormula = Trim$(p_DefaultFormula)

        Try

            ' Lets pending messages run before ScreenUpdating is read and Excel is brought
            ' forward.
            System.Windows.Forms.Application.DoEvents()

            '!
            '! SETUP
            '!

            'Ensure the InputBox is seen on screen
            setScreenUpdating = xlApp.ScreenUpdating

            If Not xlApp.ScreenUpdating Then xlApp.ScreenUpdating = True

            Dim hEXCEL As IntPtr = XLApplication.Hwnd(xlApp)
            WindowAPI.SetForegroundWindow(hEXCEL, False)

            'Disabled Excel will cause InputBox to throw fatal error.
            If Not WindowAPI.IsEnabled(hEXCEL) Then
                setEnableXLWindow = True
                WindowAPI.Enable(hEXCEL)
            End If

            If p_HideExcelChildWindows Then
                'Get rid of tiny icons or grotty small window that typically sits in bottom-left corner when a spreadsheet is open.
                'Hides (using ShowWindow of Windows API) any visible, maximized Excel child window.  The unmaximized variety are
                'not an issue, and Excel doesn't allow the user to move them around at all, so their positions are always deterministic
                'with respect to the main Excel window
                hiddenWindowCount = Utilities.HideChildWindows(XLApplication.Hwnd(xlApp), hiddenChildWindowHwnds)
            End If

            ' InputBox prompts are kept to 255 characters: 252 characters plus "..." gives exactly
            ' 255.
            If p_Prompt.Length > 255 Then
                p_Prompt = p_Prompt.Substring(0, 252) + "..."
            End If

            '!
            '! FETCH
            '!

            Do 'Loop until a valid Formula is obtained or user cancels out.

                ' Comparing with Nothing is also true for an empty string, so a blank default
                ' becomes "=".
                If p_DefaultFormula = Nothing Then
                    p_DefaultFormula = "="
                End If

                ' Type:=0 asks for a formula. On Cancel, InputBox returns the Boolean False, which
                ' the String test below turns into Nothing.
                Dim res As Object = xlApp.InputBox(p_Prompt, p_Title, p_DefaultFormula, Type:=0)
                ' Brings Excel back to the front after each prompt, before post-processing or the
                ' next prompt.
                WindowAPI.SetForegroundWindow(hEXCEL, False)
                If TypeOf res IsNot String Then
                    Return Nothing
                End If
                UserFormulaString = Trim$(CType(res, String))
                If UserFormulaString = "" Then
                    Return Nothing
                End If

                '!
                '! POST-PROCESS
                '!

                '   R1C1-style reference to A1-style reference
                UserFormulaString = ConvertR1C1Reference(xlApp, UserFormulaString)

                '   Convert to canonical form w/static sheet names
                UserFormulaString = FormulaUtil.PrepareStoredFormulaForDisplay( _
                 p_Context, _
                 UserFormulaString, _
                 True, _
                 xlApp.ActiveSheet, _
                 False)

                ' ConvertR1C1Reference removes the leading "=", so it is put back here. The
                ' callback and the caller always see an "=" prefix.
                If Left$(UserFormulaString, 1) <> "=" Then UserFormulaString = "=" & UserFormulaString

                '!
                '! VALIDATE
                '!

                If p_ValidationCallback Is Nothing OrElse p_ValidationCallback(UserFormulaString) Then
                    Return UserFormulaString
                Else
                    'The entered text may be less-than-perfect, but don't start from scratch after validation
                    'failure occurs.
                    p_DefaultFormula = UserFormulaString
                End If

            Loop

        Finally

            '!
            '! TEARDOWN
            '!

            'Show again any Excel child windows that were hidden:
            If hiddenWindowCount > 0 Then
                Utilities.RestoreHiddenChildWindows(hiddenChildWindowHwnds)
            End If

            'Restore whatever was focused prior, if anything, to the snapshot that was taken
            'at the beginning of call:
            If ForegroundWindow <> IntPtr.Zero Then
                WindowAPI.SetForegroundWindow(ForegroundWindow, False)
            End If

            'Don't mess with the presence/absence of updating inside of Excel Forms windows.
            'Resture to what it was before Excel form was displayed:
            If xlApp.ScreenUpdating <> setScreenUpdating Then
                xlApp.ScreenUpdating = setScreenUpdating
            End If

            'Prevent loophole whereby Excel window can appear non-modal to Windows, but
            'via code, it is modal and yet does not allow spawning modal child dialog boxes:
            If setEnableXLWindow Then
                WindowAPI.Disable(XLApplication.Hwnd(xlApp))
            End If

        End Try

    End Function

    ''' <summary>
    ''' Equivalent to Dialogs.ShowFunctionWizard().  See that article for a detailed description of return values.
    ''' </summary>
    ''' <param name="p_ExcelApplication"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function ShowFunctionWizard(ByVal p_ExcelApplication As Excel.Application) As Boolean

        'Workaround the bug in Excel where Function Wizard fails to activate the Excel window of
        'p_ExcelApplication.  (Note that if we don't activate, there are visible/enabled/disabled
        'problems.)

        Dim retval          As Boolean
        Dim screenUpdating  As Boolean
        Dim enableXLWindow  As Boolean

        Dim numChildWindowsHidden As Int32 = 0                  '# Excel child windows that we've actually hidden and later need to unhide again
        Dim childWindowHwnds() As IntPtr = Nothing              'Windows that have bee temporarily hidden (always visible, of course)

        Dim fgHwnd As IntPtr = WindowAPI.GetForegroundWindow  'Save foreground window

        ' State is captured outside the Try, so the Finally restores only what was read before the
        ' dialog opened.
        System.Windows.Forms.Application.DoEvents()
        screenUpdating = p_ExcelApplication.ScreenUpdating
        If Not screenUpdating Then p_ExcelApplication.ScreenUpdating = True
        Dim hEXCEL As IntPtr = XLApplication.Hwnd(p_ExcelApplication)
        WindowAPI.SetForegroundWindow(hEXCEL, False)
        'Disabled Excel will cause Function Wizard to crash.
        If Not WindowAPI.IsEnabled(hEXCEL) Then
            enableXLWindow = True
            WindowAPI.Enable(hEXCEL)
        End If

        Try
            ' Unlike QueryExcelFormula, child windows are always hidden here. The count decides
            ' whether the Finally restores them.
            numChildWindowsHidden = Utilities.HideChildWindows(XLApplication.Hwnd(p_ExcelApplication), childWindowHwnds)
            retval = p_ExcelApplication.Dialogs(Excel.XlBuiltInDialog.xlDialogFunctionWizard).Show()
        Finally
            If numChildWindowsHidden > 0 Then
                Utilities.RestoreHiddenChildWindows(childWindowHwnds) 'Unhide all child windows that we hid earlier.
            End If
            If fgHwnd <> IntPtr.Zero Then
                WindowAPI.SetForegroundWindow(fgHwnd, False)
            End If

            'Overly full coverage; will probably almost never happen but included "just in case":
            'Don't mess with the presence/absence of updating inside of Excel Forms windows.
            'Resture to what it was before XL form was displayed:
            If p_ExcelApplication.ScreenUpdating <> screenUpdating Then
                p_ExcelApplication.ScreenUpdating = screenUpdating
            End If

            'Prevent loophole whereby Excel window can appear non-modal to Windows, but
            'via code, it is modal and yet does not allow spawning modal child dialog boxes:
            If enableXLWindow Then
                WindowAPI.Disable(XLApplication.Hwnd(p_ExcelApplication))
            End If
        End Try

        Return retval

    End Function

End Class
