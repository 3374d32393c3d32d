Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

''' <summary>A clearing house for various functions needed by Excel applications.</summary>
''' <remarks></remarks>
Public Class Utilities
    ' Under GW_HWNDFIRST, the retrieved handle identifies the child window at the top of the Z order, 
    ' if the specified window is a parent window; otherwise, the 
    ' retrieved handle is NULL. The function examines only child windows of the specified window. It 
    ' does not examine descendant windows.
    ' 
    ' Under GW_HWNDNEXT, the retrieved handle identifies the window 
    ' below the specified window in the Z order. 
    ' 
    ' If the specified window is a topmost window, the handle identifies a topmost window. 
    ' If the specified window is a top-level window, the handle identifies a top-level window. 
    ' If the specified window is a child window, the handle identifies a sibling window. 
    '
    Private Const GW_HWNDFIRST As UInteger = 0
    Private Const GW_HWNDNEXT As UInteger = 2

    ''' <summary>
    ''' Handles are walked with GW_HWNDFIRST and then GW_HWNDNEXT. The walk ends when GetWindow
    ''' returns IntPtr.Zero.
    ''' </summary>
    Private Declare Function GetWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal uCmd As UInteger) As IntPtr

    ''' <summary>
    ''' FindExecutable reports success with a value greater than 32 and writes the path into the
    ''' preallocated buffer passed as sResult.
    ''' </summary>
    Private Declare Function FindExecutable Lib "shell32" Alias "FindExecutableA" (ByVal lpFile As String, ByVal lpDirectory As String, ByVal sResult As String) As Long

    ''' <summary>
    ''' The major release number of all versions of Excel relevant to the DT product line.
    ''' For example, version 12.0.4518 of Excel is represented here as 12.
    ''' </summary>
    ''' <remarks>
    ''' Since microsoft Office 2007 has changed the file format to XLSX and XLSM, do not forget to adjust other libraries ParseExcelFormula and Simulation as well
    ''' </remarks>
    Public Enum ExcelMajorVersion

        ' ReSharper disable InconsistentNaming
        ''' <summary>Excel version is unknown.</summary>
        ExcelUnknown = 0
        ''' <summary>Version 8 of Microsoft Excel (Excel 97).</summary>
Excel97 = 8
        ''' <summary>Version 9 of Microsoft Excel (Excel 2000).</summary>
        Excel2000 = 9
        ''' <summary>Version 10 of Microsoft Excel (Excel XP).</summary>
        ExcelXP = 10
        ''' <summary>Version 11 of Microsoft Excel (Excel 2003).</summary>
        Excel2003 = 11
        ''' <summary>Version 12 of Microsoft Excel (Excel 2007).</summary>
        Excel2007 = 12
        ''' <summary>Version 14 of Microsoft Excel (Excel 2010).</summary>
        Excel2010 = 14
        ''' <summary>Version 15 of Microsoft Excel (Excel 2013).</summary>
        Excel2013 = 15
        ''' <summary>Version 16 of Microsoft Excel (Excel 2016).</summary>
Excel2016 = 16
        ' ReSharper restore InconsistentNaming
End Enum

''' <summary>
''' For a given window, determine whether the window in the Windows desktop.
''' This function is used to temporarily hide the child windows of the Add-In
''' window prior to the activation of another COM add-in. They are restored after
''' the activation is completed.
''' </summary>
''' <param name="p_ExcelHwnd">A window handle to the Excel application window</param>
''' <param name="hwndArray">Output array element  to store the first visible window handles at
''' the same level in the window hierarchy as the p_ExcelHwnd</param>
Friend Shared Function HideChildWindows(p_ExcelHwnd As IntPtr, ByRef hwndArray As IntPtr()) As Integer
' Erase the array and set default return value of number of hidden children to 0
hwndArray = Nothing
' Returns how many windows were hidden. hwndArray is Nothing when the count is 0;
' otherwise it holds exactly that many handles.
Dim i, visibleCount As Integer

        ' The walk starts at the window GetWindow reports first for p_ExcelHwnd. When there is
        ' none, nothing is hidden.
        Dim thisHwnd As IntPtr = GetWindow(p_ExcelHwnd, GW_HWNDFIRST)
If thisHwnd = IntPtr.Zero Then Return 0

' Examine up to the first 100 windows in the window order as returned by GetWindow. 
hwndArray = New IntPtr(99) {}
Do
' Only visible windows that have p_ExcelHwnd as an ancestor are captured, so
' windows already hidden are not made visible by the later restore.
If WindowAPI.HasAncestor(thisHwnd, p_ExcelHwnd, False) AndAlso
   WindowAPI.IsVisible(thisHwnd) Then
	hwndArray(visibleCount) = thisHwnd
	visibleCount = visibleCount + 1
	' Capture stops at 100 handles, the size of the array, and any further windows
	' stay visible.
	If visibleCount >= 100 Then Exit Do
End If
thisHwnd = GetWindow(thisHwnd, GW_HWNDNEXT)
Loop While Not thisHwnd = IntPtr.Zero

' Trim the array to the number of captured windows.
If visibleCount > 0 Then
' The array is trimmed so that Length equals the return value, which
' RestoreHiddenChildWindows relies on.
ReDim Preserve hwndArray(0 To visibleCount - 1)
Else
hwndArray = Nothing
End If


' Hide the captured windows, looping backward
For i = visibleCount - 1 To 0 Step -1
' Hiding runs from the last captured handle to the first.
' RestoreHiddenChildWindows walks the array in the same direction.
WindowAPI.SetVisibility(hwndArray(i), False, True)
Next i
Return visibleCount  ' report popups count         
End Function

''' <summary>
''' Restore a previously provided list of (hidden) window handles to their visible state
''' provided by this array
''' </summary>
''' <param name="hwndArray">An array of window handles</param>
Friend Shared Sub RestoreHiddenChildWindows(hwndArray As IntPtr())
' hwndArray must not be Nothing. HideChildWindows leaves it Nothing when it hid
' nothing, so call this only after a non-zero count.
For i As Integer = hwndArray.Length - 1 To 0 Step -1
WindowAPI.SetVisibility(hwndArray(i), True, True)
Next i
End Sub

    ''' <summary>
    ''' Returns a string which mimicks @Risk's percentile labels
''' </summary>
''' <param name="p_Value">Numeric value</param>
    ''' <param name="p_CumulativeDescendingPercentiles">Reverse the tails (for display purposes only)?
    ''' <para>Default is False</para>
    ''' <para>Beyond the obvious uses, this would (initially) be useful for determining
    ''' ConditionalAnalysis probabilities. Instead we handle it numerically, with no display strings.
    ''' </para></param>
    ''' <remarks></remarks>
    Public Shared Function DefinePercentileXLFormat(ByVal p_Value As Double,
                                                    Optional p_CumulativeDescendingPercentiles As Boolean =
                                                        False) As String
' Get the percentile label from the shared formatting utilities
        Dim result As String = "0"
        ' v4.5 changes to formatting
' Get the trimmed string, up to 2 decimital points
        Dim percentileLabelString As String = FormatUtil.FormatPercentileLabel(p_Value,
                                                                               p_CumulativeDescendingPercentiles)
        Dim decimalSeparator As String = System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator

        ' InStr is 1-based and returns 0 when the culture's separator is absent; the format is
        ' then just "0%".
        Dim decimalSeparatorPosition As Integer = InStr(percentileLabelString, decimalSeparator)
        Dim numDecimals As Integer = 0
        If decimalSeparatorPosition <> 0 Then
            ' Counts the characters after the separator, less one. A label with three
            ' characters there gives two zeros, "0.00%". The separator written is always ".",
            ' whatever the culture.
            numDecimals = Len(Mid(percentileLabelString, decimalSeparatorPosition + 1)) - 1
            result = result & "." & StrDup(numDecimals, "0") & "%"
        Else
            result = result & "%"
        End If

' Then translate to the final Excel number format
        Return result
    End Function

    ''' <summary>
    ''' Indicates whether Excel version is 64-bit.
    ''' </summary>
    ''' <param name="p_Application">An Excel Application instance</param>
    ''' <returns>True if the running instance of Excel is 64-bit</returns>
    ''' <remarks>
    ''' <para>If an ArgumentNullException is raised, this function is being
    ''' called before an Application has been passed to the invoking process.
    ''' It is likely that this is happening from deep within the guts of an
    ''' add-in on a pre-startup or pre-build call. At that point, an Application
    ''' object is not available and this function is not immediately useful.
    ''' Wrap the call in a Try-Catch if the function must be called during
    ''' pre-startup activities.</para>
    ''' </remarks>
    ''' <example>
    ''' <code>
    ''' Try
    '''     Is64Bit = Galvator.DT.XLUtil.Utilities.ApplicationIs64Bit(xlApp)
    ''' Catch ArgumentNullException
    '''     'continue to run - Application is being passed by late in the
    '''     'pre-startup process; can't find a way to set one way or the other
    ''' End Try
    ''' </code>
    ''' </example>
    Public Shared Function ApplicationIs64Bit(p_Application As Microsoft.Office.Interop.Excel.Application) As Boolean
        ' The exception names "Application". Callers that may run before an Application exists
        ' catch ArgumentNullException.
        If p_Application Is Nothing Then Throw New ArgumentNullException("Application")

        ' Versions before 2010 are reported as not 64-bit without touching HinstancePtr. An
        ' unknown version (0) also returns False here.
        If ApplicationVersion(p_Application) < Utilities.ExcelMajorVersion.Excel2010 Then Return False
        ' NOTE: Do not use .Hwnd for 64-bit DT applications when running
        ' under a 64-bit environment!
        Return p_Application.HinstancePtr.GetType Is GetType(UInt64)
    End Function

    ''' <summary>
    ''' This function determines if the Excel version is correct. If the version
    ''' is a beta version, the version numbers must still match.
    ''' </summary>
    ''' <param name="p_XlApp">The XL application object to be checked.</param>
    ''' <returns><see cref="ExcelMajorVersion" /></returns>
    ''' <remarks>
    ''' Used by various DT products including @RISK professional
    ''' <list type="number">
    ''' <item><description>Get the version string from the application.</description></item>
    ''' <item><description>Create an object of the OptionStringReader class and
    ''' set the delimiter character to a dot (.) with the string obtained in step 1.</description></item>
    ''' <item><description>Read the first number as the major version; if it cannot
    ''' be read, ExcelUnknown is returned.</description></item>
    ''' </list>
    ''' </remarks>
    Public Shared Function ApplicationVersion(p_XlApp As Microsoft.Office.Interop.Excel.Application) _
        As Utilities.ExcelMajorVersion
        ' A failure while parsing the first dot-separated number of Version yields
        ' ExcelUnknown instead of an exception.
        If p_XlApp Is Nothing Then Throw New ArgumentNullException("xlApp")
        'xlApp.Version is of the form "x.x.x.x" where the first number is the major version number
        Dim version As String = p_XlApp.Application.Version
        Dim majorVersion As Long
        Try
            Dim reader As New Core.OptionStringReader(version, "."c, True)
            ' CType to the enum does not check the value. A major number with no named member,
            ' such as 13 or 17, is returned as that number, and comparisons like < Excel2010
            ' still work numerically.
            majorVersion = reader.GetNextInteger()
            ' ReSharper disable once RedundantCast
            Return CType(majorVersion, Utilities.ExcelMajorVersion)
        Catch
            Return Utilities.ExcelMajorVersion.ExcelUnknown
        End Try
    End Function

    ' ********************************************
    Public Shared Sub AddinRemoveFromRegistry(ByVal p_FileName As String,
                                               Optional ByVal p_ExcelVersion As Utilities.ExcelMajorVersion =
                                                   CType(-1, Utilities.ExcelMajorVersion))
        ' The default of -1 means every major number from 9 to 16 is processed.
        If String.IsNullOrWhiteSpace(p_FileName) Then Throw New ArgumentNullException("FileName")

        Const CLASSNAME As String = "XLMAIN"
        Dim winHandle As Integer = CoreUI.WindowAPI.FindWindow(CLASSNAME, vbNullString)
        ' Entries are removed only while no window of class XLMAIN exists. With Excel running,
        ' the call does nothing and reports nothing.
        If winHandle <> 0 Then Return 'return if Excel is running

        If p_ExcelVersion = CType(-1, Utilities.ExcelMajorVersion) Then
            ' Steps through every integer from 9 to 16, including 13, which has no named
            ' member. A version whose key is absent is skipped by the removal helpers.
            For ver As Utilities.ExcelMajorVersion = Utilities.ExcelMajorVersion.Excel2000 To _
                Utilities.ExcelMajorVersion.Excel2016
	RemoveCheckedAddin(p_FileName, ver)
	RemoveUncheckedAddin(p_FileName, ver)
Next
        Else
            ' An explicit version must lie in 9 to 16. Excel97 (8) and ExcelUnknown raise
            ' ArgumentException.
            If p_ExcelVersion < Utilities.ExcelMajorVersion.Excel2000 Or p_ExcelVersion > Utilities.ExcelMajorVersion.Excel2016 _
Then Throw New ArgumentException("ExcelVersion")
RemoveCheckedAddin(p_FileName, p_ExcelVersion)
RemoveUncheckedAddin(p_FileName, p_ExcelVersion)
End If
    End Sub

    ''' <summary>
    ''' Returns an empty string when neither the override value nor the .xlsx file association
    ''' yields a path.
    ''' </summary>
    Public Shared Function DefaultExecutablePath(Optional ByVal p_IgnoreGalvatorOverride As Boolean = False) As String
        Dim galvatorExcelPath As String = String.Empty
        Dim tempExcelFile As String = String.Empty
        Dim executablePath As String = New String(" "c, 1024)
        If Not p_IgnoreGalvatorOverride Then
            ' The "Excel Path" value under the LocalMachine root takes precedence unless
            ' p_IgnoreGalvatorOverride is True.
            galvatorExcelPath = RegistryUtil.ReadValue(RegistryUtil.GalvatorRootKey(RegistryBranch.LocalMachine),
                                                       "Excel Path", String.Empty)
        End If
        If galvatorExcelPath = String.Empty Then
            tempExcelFile = System.IO.Path.GetTempPath() & "\GalvatorLaunchTemp.xlsx"
            ' FindExecutable looks up the association of an existing file. An empty .xlsx is
            ' therefore created in the temp folder first and deleted below.
            IO.File.Create(tempExcelFile).Close()
            If FindExecutable(tempExcelFile, System.IO.Path.GetTempPath(), executablePath) > 32 Then
                galvatorExcelPath = Galvator.DT.Core.StringUtil.CStrToVBStr(
                    executablePath)
            End If
        End If
        If galvatorExcelPath <> String.Empty Then
            ' Surrounding quotes are removed from either source before returning.
            galvatorExcelPath = Core.StringUtil.RemoveSurroundingQuotes(galvatorExcelPath, False)
        End If

        Try
            ' Failure to delete the temp file is ignored, so the path found is still returned.
            If tempExcelFile <> String.Empty Then IO.File.Delete(tempExcelFile)
        Catch
        End Try
        Return galvatorExcelPath
    End Function

Private Shared Sub RemoveUncheckedAddin(p_FileName As String, P_ExcelVersion As Utilities.ExcelMajorVersion)

        ' Unchecked add-ins are values in the current user's Add-in Manager key whose names
        ' hold the file path.
        Dim addinKeyPath As String = "Software\Microsoft\Office\" & CInt(P_ExcelVersion) & ".0\Excel\Add-in Manager"

        If Not RegistryUtil.KeyExists(RegistryUtil.RootKey(RegistryBranch.CurrentUser, False) _
                                      & addinKeyPath) Then Return

        Dim addinValueName As String = RegistryUtil.GetValueNameWithSubstring(
            RegistryUtil.RootKey(RegistryBranch.CurrentUser, False) _
            & addinKeyPath, p_FileName)
        ' Only the single value name returned is deleted. An empty result means there is no
        ' entry for this file.
        If Not String.IsNullOrEmpty(addinValueName) Then
            RegistryUtil.DeleteValue(RegistryUtil.RootKey(RegistryBranch.CurrentUser, False) & _
                                     addinKeyPath, addinValueName)
        End If
    End Sub

    Private Shared Sub RemoveCheckedAddin(ByVal fileName As String,
                                          ByVal ExcelVersion As Utilities.ExcelMajorVersion)
        ' Checked add-ins are stored in the Options key as OPEN, OPEN1, OPEN2 and so on, with
        ' no gaps.
        Dim addinKeyPath As String = Core.RegistryUtil.RootKey(Core.RegistryBranch.CurrentUser, False) _
                                     & "Software\Microsoft\Office\" & CInt(ExcelVersion) & ".0\Excel\Options"

        If Not RegistryUtil.KeyExists(addinKeyPath) Then Return
        Dim checkedAddinCount As Long = CountCheckedXLAddins(ExcelVersion)
        ' CountCheckedXLAddins stops at the first missing name, so entries beyond a gap are
        ' never examined.
        If checkedAddinCount = 0 Then Return
        'read values (from OPEN, OPEN1, OPEN2, ... OPENn  until we find a match))
        Dim locationFound As Long = -1
        Dim openIndex As Long
        Dim name As String
        Dim value As String
        'first find if there is a register that needs to be removed
        For openIndex = 0 To (checkedAddinCount - 1)
            ' The first value whose text contains fileName, ignoring case, is the one removed.
            ' Later matches stay.
            If Core.StringUtil.CountSubString(Core.RegistryUtil.ReadValue(addinKeyPath, If(openIndex = 0, "OPEN", "OPEN" & openIndex), String.Empty), fileName, 1, CompareMethod.Text) > 0 Then
                locationFound = openIndex
                Exit For
            End If
        Next
        If locationFound < 0 Then Return
        name = If(locationFound = 0, "OPEN", "OPEN" & locationFound)
        RegistryUtil.DeleteValue(addinKeyPath, name)
        ' Each delete is verified. A value that survives raises PalException before anything
        ' further is renamed.
        If RegistryUtil.ValueExists(addinKeyPath, name) Then _
            Throw New PalException("Failure to delete registry value while removing checked add-in.")
        ' Later entries move down one slot to keep the names contiguous. With OPEN, OPEN1 and
        ' OPEN2 and a match in OPEN1: OPEN1 is deleted, OPEN2's value is read, OPEN2 is
        ' deleted, and the value is written to OPEN1.
        For openIndex = (locationFound + 1) To (checkedAddinCount - 1)
            value = RegistryUtil.ReadValue(addinKeyPath, "OPEN" & openIndex, String.Empty)
            'first delete the current value
            RegistryUtil.DeleteValue(addinKeyPath, "OPEN" & openIndex)
            If RegistryUtil.ValueExists(addinKeyPath, "OPEN" & openIndex) Then _
                Throw New PalException("Failure to delete registry value while removing checked add-in.")
            ' if that worked then write value to "OPEN" & (openIndex-1)
            RegistryUtil.WriteValue(addinKeyPath, If(openIndex - 1 = 0, "OPEN", "OPEN" & (openIndex - 1)), value)
        Next openIndex
    End Sub

    Private Shared Function CountCheckedXLAddins(ByVal ExcelVersion As Utilities.ExcelMajorVersion) As Long
        Dim addinKeyPath As String = Core.RegistryUtil.RootKey(Core.RegistryBranch.CurrentUser, False) _
                                     & "Software\Microsoft\Office\" & CInt(ExcelVersion) & ".0\Excel\Options"
        If Not RegistryUtil.KeyExists(addinKeyPath) Then Return 0 'error

        Dim countXlAddins As Long
        'Start by determing how many entries are there.
        Do
            ' The first slot is named "OPEN" with no number. Counting ends at the first
            ' missing name, so three values give 3.
            If RegistryUtil.ValueExists(addinKeyPath, If(countXlAddins = 0, "OPEN", "OPEN" & countXlAddins)) Then
                countXlAddins = countXlAddins + 1
            Else
                Exit Do
            End If
        Loop

        Return countXlAddins
    End Function

    Friend Shared Function GetLocalizedStringCategoryByProduct(p_Product As Product) As LocalizedStringCategory
        Select Case p_Product
            Case Product.Risk
                Return Core.LocalizedStringCategory.RiskReference
            Case Product.Evolver
                Return Core.LocalizedStringCategory.OptQuestReference
            Case Else
                ' Only Risk and Evolver have a reference category; any other product
                ' throws.
                Throw New ArgumentOutOfRangeException("p_Product")
        End Select
    End Function


End Class
