Imports DevExpress.XtraPrinting
Imports DevExpress.XtraReports.UI
Imports DevExpress.XtraReports.Wizards
Imports Galvator.DT.CoreUI

Public Class Utilities

    ''' <summary>
    ''' This equals Integer.MaxValue.
    ''' </summary>
    Public Const c_ExcelPageHeight As Integer = 2147483647   'Constant - maximum Excel page height;
    Public Const c_ExcelPageWidth As Integer = 8000000   'Constant - maximum Excel page width;
    Private Const c_GraphBorderWidth As Single = 1.0F

    ''' <summary>
    ''' Gets the default report filename.
    ''' </summary>
    ''' <param name="p_Context">The context.</param>
    ''' <param name="p_WorkbookName">Name of the p_workbook.</param>
    ''' <returns>System.String.</returns>
    Public Shared Function GetDefaultReportFileName(p_Context As XLUtil.AddinContext, p_ReportApplicationType As ReportDestinationType, p_WorkbookName As String) As String
        Dim l_ReportFileName As String = p_WorkbookName
        ' Only the last extension is removed, so "Q1.data.xlsm" becomes "Q1.data". A name without
        ' a dot is kept whole.
        If (InStrRev(l_ReportFileName, ".") > 0) Then
            l_ReportFileName = Mid(l_ReportFileName, 1, InStrRev(l_ReportFileName, ".") - 1)
        End If
        l_ReportFileName = l_ReportFileName & GetFileExtensionForReportDestinationType(p_ReportApplicationType)
        ' The localized prefix goes in front of the whole name, not just the base name.
        Return p_Context.ResourceString(Core.LocalizedStringCategory.Utilities, "Utilities_MiscText_ReportFilenamePrefix") & l_ReportFileName
    End Function


    ''' <summary>
    '''   Gets a valid report directory
    '''   If an active excel workbook exists and hasn't been saved, then returns
    '''   My Documents, otherwise, returns the current directory of the active workbook.
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <returns></returns>
    Public Shared Function GetValidReportDirectory(p_Context As XLUtil.AddinContext) As String
        Dim l_DefaultDir As String = Environment.GetFolderPath(Environment.SpecialFolder.Personal)
        Dim l_Directory As String = p_Context.ExcelApplication.ActiveWorkbook.Path
        ' An unsaved workbook has an empty Path, so the Personal folder is used instead.
        If String.IsNullOrEmpty(l_Directory) Then
            l_Directory = l_DefaultDir
        End If
        If Not CheckDirectoryAvailability(l_Directory) Then
            ' The Personal folder fallback is not probed again.
            l_Directory = l_DefaultDir
        End If
        ' Callers can append a file name directly because the result always ends with "\".
        If (l_Directory.Last <> "\"c) Then
            l_Directory &= "\"
        End If
        Return l_Directory
    End Function

    ''' <summary>
    ''' Checks the directory availability.
    ''' </summary>
    ''' <param name="p_Directory">The p_ directory.</param>
    ''' <returns>System.Boolean.</returns>
    Public Shared Function CheckDirectoryAvailability(p_Directory As String) As Boolean
        If (p_Directory.Last <> "\"c) Then
            p_Directory &= "\"
        End If
        ' Writability is probed by actually creating and deleting a file. File.Create replaces an
        ' existing "test.pdf" here, and Kill then removes it.
        Dim l_FakePath As String = p_Directory & "test.pdf"
        Try
            System.IO.File.Create(l_FakePath).Close()
            Kill(l_FakePath)
            Return True
        Catch e As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets the file extension for report destination type.
    ''' </summary>
    ''' <param name="p_ReportDestinationType"></param>
    ''' <returns></returns>
    Public Shared Function GetFileExtensionForReportDestinationType(p_ReportDestinationType As ReportDestinationType) As String
        Select Case p_ReportDestinationType
            Case ReportDestinationType.EXCEL
                Return ".xlsx"
            Case ReportDestinationType.PDF
                Return ".pdf"
            ' Every destination other than PDF gets ".xlsx".
            Case Else
                Return ".xlsx"
        End Select

    End Function
    ''' <summary>
    ''' Checks the file availability.
    ''' </summary>
    ''' <param name="p_FileFullName">Full name of the p_ file.</param>
    ''' <returns>System.String.</returns>
    Public Shared Function CheckFileAvailability(p_FileFullName As String) As String
        Dim l_FileInfo As New System.IO.FileInfo(p_FileFullName)
        Dim l_FileName As String = l_FileInfo.Name
        Dim l_BaseFileName As String = l_FileInfo.Name.Replace(l_FileInfo.Extension, "")
        l_FileName = l_BaseFileName

        Dim counter As Integer = 1
        Dim l_NewFileInfo As System.IO.FileInfo = Nothing

        ' The counter starts at 1 but is incremented before its first use, so the first
        ' alternative is "(2)". For example, "report.pdf" becomes "report(2).pdf", then
        ' "report(3).pdf".
        Do
            l_NewFileInfo = New System.IO.FileInfo(l_FileInfo.DirectoryName & "\" & l_FileName & l_FileInfo.Extension)
            If Not IsFileUsed(l_NewFileInfo) And Not l_NewFileInfo.Exists Then
                Exit Do
            End If
            counter += 1
            l_FileName = l_BaseFileName & "(" & counter.ToString("###") & ")"
        Loop

        Return l_NewFileInfo.FullName
    End Function

    ''' <summary>
    ''' Checks the file availability.
    ''' </summary>
    ''' <param name="p_FileDirectory">The p_ file directory.</param>
    ''' <param name="p_FileName">Name of the p_ file.</param>
    ''' <param name="p_FileExtension">The p_ file extension.</param>
    ''' <returns>System.String.</returns>
    Public Shared Function CheckFileAvailability(p_FileDirectory As String, p_FileName As String, p_FileExtension As String) As String
        Dim l_FileName As String = p_FileName
        Dim l_FileInfo As New System.IO.FileInfo(p_FileName)
        Dim l_BaseFileName = l_FileInfo.Name.Replace(l_FileInfo.Extension, "")
        l_FileName = l_BaseFileName

        Dim counter As Integer = 1
        Dim l_NewFileInfo As System.IO.FileInfo = Nothing

        Do
            ' The "." is added here, so p_FileExtension is expected without a leading dot. Any
            ' extension on p_FileName itself is dropped.
            l_NewFileInfo = New System.IO.FileInfo(p_FileDirectory & "\" & l_FileName & "." & p_FileExtension)
            If Not IsFileUsed(l_NewFileInfo) And Not l_NewFileInfo.Exists Then
                Exit Do
            End If
            counter += 1
            l_FileName = l_BaseFileName & "(" & counter.ToString("###") & ")"
        Loop

        ' Only the file name is returned, not the directory.
        Return l_NewFileInfo.Name
    End Function

    ''' <summary>
    ''' Determines whether [is file used] [the specified p_ file info].
    ''' </summary>
    ''' <param name="p_FileInfo">The p_ file info.</param>
    ''' <returns><c>true</c> if [is file used] [the specified p_ file info]; otherwise, <c>false</c>.</returns>
    Public Shared Function IsFileUsed(p_FileInfo As System.IO.FileInfo) As Boolean

        Try

            ' An exclusive open with FileShare.None fails while any other handle holds the file.
            Using l_Stream As System.IO.FileStream = p_FileInfo.Open(System.IO.FileMode.Open, System.IO.FileAccess.ReadWrite, System.IO.FileShare.None)
                l_Stream.Close() 'close file
            End Using

            Return False
        Catch l_FileNotFoundException As System.IO.FileNotFoundException
            'the file is unavailable because it is still being written to
            'or being processed by another thread
            'or does not exist (has already been processed)
            Return False
        Catch l_FileLoadException As System.IO.FileLoadException
            'File correspond to another process
            Return True
        Catch l_Exception As Exception
            Return True
        End Try

    End Function


    ''' <summary>
    ''' Determines whether [is known file extension] [the specified p_ file extension].
    ''' </summary>
    ''' <param name="p_FileExtension">The p_ file extension.</param>
    ''' <returns><c>true</c> if [is known file extension] [the specified p_ file extension]; otherwise, <c>false</c>.</returns>
    Public Shared Function IsKnownFileExtension(p_FileExtension As String) As Boolean
        Dim l_IsKnownFileExtension As Boolean = False

        Select Case True
            ' The comparison ignores case and expects the leading dot, so "PDF" without the dot is
            ' not matched.
            Case p_FileExtension.ToLower().CompareTo(".pdf") = 0
                l_IsKnownFileExtension = True
            Case p_FileExtension.ToLower().CompareTo(".xlsx") = 0
                l_IsKnownFileExtension = True
            Case Else
                l_IsKnownFileExtension = False
        End Select

        Return l_IsKnownFileExtension
    End Function

    ''' <summary>
    ''' Setup graph picture box with given style
    ''' </summary>
    ''' <param name="p_PictureBox">Given picture box</param>
    Public Shared Sub SetupGraphPictureBox(ByRef p_PictureBox As DevExpress.XtraReports.UI.XRPictureBox)
        p_PictureBox.Borders = BorderSide.All
        p_PictureBox.BorderWidth = c_GraphBorderWidth
        p_PictureBox.BorderColor = System.Drawing.Color.DarkGray
        p_PictureBox.UseImageResolution = False
        p_PictureBox.CanPublish = True
    End Sub


    ''' <summary>
    ''' Check -> Change sheet name if already exists
    '''    while adding them to workbook of the report.
    ''' </summary>
    ''' <param name="p_Workbook">    The current workbook (optional).</param>
    ''' <param name="p_sheetName">The name of sheet need to be added and change</param>
    ''' <param name="excelPages">The list of added sheets that need to check duplicates name</param>
    Public Shared Function ValidateUniqueSheetName(p_Workbook As Microsoft.Office.Interop.Excel.Workbook, p_sheetName As String, excelPages As List(Of String), Optional p_OptimizationReports As Boolean = False) As String

        Dim l_sheetName As String

        l_sheetName = p_sheetName

        Dim counter As Integer = 1
        Dim wsNamelist As List(Of String) = New List(Of String)

        If p_Workbook IsNot Nothing Then
            wsNamelist = p_Workbook.Worksheets.Cast(Of Microsoft.Office.Interop.Excel.Worksheet).Select(Function(x) x.Name).ToList()
        End If

        ' The loop checks both the sheets already queued for this report and those already in the
        ' workbook. Each retry builds the suffix from the original name, not the last candidate.
        ' For "Sales": "Sales(1)", "Sales(2)"... by default, or "Sales (2)", "Sales (3)"... when
        ' p_OptimizationReports is True.
        Do While excelPages.Contains(l_sheetName) Or wsNamelist.Contains(l_sheetName)
            'if p_OptimizationReports = 0, add sheetName by (1)
            If p_OptimizationReports = False Then
                l_sheetName = p_sheetName & "(" & counter.ToString() & ")"
            Else
                ' if p_OptimizationReports = 1, add sheet name by (2)
                l_sheetName = p_sheetName & " (" & (counter + 1).ToString() & ")"
            End If

            ' if sheet name > 31 truncate name (Excel worksheet names cannot exceed 31 characters)
            If l_sheetName.Length > 31 Then
                l_sheetName = Left(p_sheetName, 25)
                ' This is the same test as above, since False compares equal to 0.
                If p_OptimizationReports = 0 Then
                    l_sheetName = l_sheetName & "(" & counter.ToString() & ")"
                Else
                    l_sheetName = l_sheetName & " (" & (counter + 1).ToString() & ")"
                End If
            End If
            counter += 1
        Loop

        Return l_sheetName
    End Function

    Private Shared Sub InitializeProgressWindowIfExist(p_SimpleProgressWindow As ISimpleProgressWindow, p_ReportType As ReportTypeTemp, p_ProgressBarText As String, p_ExpectedItems As Integer)
        InitializeProgressWindowIfExist(p_SimpleProgressWindow, p_ProgressBarText, p_ExpectedItems)
    End Sub

    Public Shared Sub InitializeProgressWindowIfExist(p_SimpleProgressWindow As ISimpleProgressWindow, p_ProgressBarText As String, p_ExpectedItems As Integer)
        ' With no progress window these helpers do nothing, so callers can pass Nothing.
        If p_SimpleProgressWindow IsNot Nothing Then
            p_SimpleProgressWindow.PercentDone = 0
            p_SimpleProgressWindow.ProgressText = p_ProgressBarText
            p_SimpleProgressWindow.MaxCount = p_ExpectedItems
        End If
    End Sub

    Public Shared Function CheckReportGenerationCancel(p_SimpleProgressWindow As ISimpleProgressWindow) As Boolean
        If p_SimpleProgressWindow IsNot Nothing Then
            Return p_SimpleProgressWindow.Canceled
        End If
        ' Without a window, generation can never be reported as canceled.
        Return False
    End Function

    Public Shared Sub IncreaseProgressWindowCountIfExist(p_SimpleProgressWindow As ISimpleProgressWindow, Optional increaseNumber As Integer = 1)
        If p_SimpleProgressWindow IsNot Nothing Then
            ' A step that would go past MaxCount is skipped entirely, not clamped. With MaxCount
            ' 10 and CurrentCount 9, a step of 2 leaves the count at 9 and does not refresh.
            If p_SimpleProgressWindow.MaxCount >= p_SimpleProgressWindow.CurrentCount + increaseNumber Then
                p_SimpleProgressWindow.CurrentCount += increaseNumber
                p_SimpleProgressWindow.Refresh()
            End If
        End If
    End Sub


End Class
