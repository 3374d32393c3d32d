Imports Microsoft.Office.Interop
Imports Galvator.DT.Core

''' <summary>
''' Unprotects worksheets so the add-in can change them, and puts their protection back later.
''' Passwords are tried as for workbooks (blank, then those stored in the open workbooks); only
''' then is the user asked. While auto-cancel is configured nobody is asked: the sheet stays
''' protected and AutoCancelThrowExceptionIfOccurred reports it afterwards.
''' </summary>
Public Class ProtectedSheetManager

    Private Class UnprotectedSheet
        Public Worksheet As Excel.Worksheet
        Public Password As String
        Public AllowFormattingCells As Boolean
        Public AllowFormattingColumns As Boolean
        Public AllowFormattingRows As Boolean
    End Class

    Private m_Context As AddinContext
    Private m_UnprotectedSheets As New List(Of UnprotectedSheet)
    Private m_AutoCancel As Boolean
    Private m_AutoCancelOccurred As Boolean

    Public Sub New(p_Context As AddinContext)
        m_Context = p_Context
    End Sub

    Public Function UnprotectSheetByName(p_WorkbookName As String, p_WorksheetName As String) As Boolean
        If String.IsNullOrEmpty(p_WorkbookName) OrElse String.IsNullOrEmpty(p_WorksheetName) Then
            RestoreSheetProtection()
            Return False
        End If
        Dim workbook As Excel.Workbook = XLWorkbook.FromName(m_Context.ExcelApplication, p_WorkbookName)
        If workbook Is Nothing Then Return False
        Dim worksheet As Excel.Worksheet = XLWorksheet.FromName(workbook, p_WorksheetName)
        If worksheet Is Nothing Then Return False
        Return UnprotectSheet(worksheet)
    End Function

    ''' <summary>
    ''' True when code may change the sheet afterwards. A sheet that does not block code is left
    ''' as it is (and is not restored later).
    ''' </summary>
    Public Function UnprotectSheet(p_Worksheet As Excel.Worksheet, Optional p_DialogPrompt As String = Nothing) As Boolean
        If p_Worksheet Is Nothing Then Throw New ArgumentNullException("Worksheet")
        If Not XLWorksheet.IsProtectedFromChangesViaCode(p_Worksheet) Then Return True

        Dim info As New UnprotectedSheet With {.Worksheet = p_Worksheet}
        With p_Worksheet.Protection
            info.AllowFormattingCells = .AllowFormattingCells
            info.AllowFormattingColumns = .AllowFormattingColumns
            info.AllowFormattingRows = .AllowFormattingRows
        End With

        Dim passwords As New List(Of String) From {"", New ProtectedSheetInfo(m_Context).GetStoredPasswordFromWorksheet(p_Worksheet)}
        Dim workbookInfo As New ProtectedWorkbookInfo(m_Context)
        passwords.Add(workbookInfo.GetStoredPasswordFromWorkbook(CType(p_Worksheet.Parent, Excel.Workbook)))
        For Each OtherWorkbook As Excel.Workbook In m_Context.ExcelApplication.Workbooks
            passwords.Add(workbookInfo.GetStoredPasswordFromWorkbook(OtherWorkbook))
        Next
        For Each password As String In passwords.Distinct()
            If TryPassword(info, password) Then Return True
        Next

        If m_AutoCancel Then
            m_AutoCancelOccurred = True
            Return False
        End If
        If Not m_Context.DisplayAlerts Then Throw New ProtectedSheetsNotSupportedException()

        Using f As New ProtectedSheetDialog(m_Context, Function(p As String) TryPassword(info, p))
            If f.DisplayDialog(p_DialogPrompt) Then
                If info.Password <> "" Then workbookInfo.StorePasswordInWorkbook(CType(p_Worksheet.Parent, Excel.Workbook), info.Password)
                Return True
            End If
        End Using
        Return False
    End Function

    ''' <summary>True when this manager has unprotected the sheet and not yet restored its protection.</summary>
    Public Function IsWorksheetUnprotected(p_Worksheet As Excel.Worksheet) As Boolean
        Return m_UnprotectedSheets.Any(Function(x) XLWorksheet.Equivalent(x.Worksheet, p_Worksheet))
    End Function

    Private Function TryPassword(p_Info As UnprotectedSheet, p_Password As String) As Boolean
        If p_Password Is Nothing Then Return False
        Try
            p_Info.Worksheet.Unprotect(p_Password)
        Catch
            Return False
        End Try
        If XLWorksheet.IsProtectedFromChangesViaCode(p_Info.Worksheet) Then Return False
        p_Info.Password = p_Password
        m_UnprotectedSheets.Add(p_Info)
        Return True
    End Function

    ''' <summary>
    ''' Unprotects the sheets of the given cells where those cells are protected. True when every
    ''' such sheet could be unprotected.
    ''' </summary>
    Public Function HandleProtectedCellArray(p_ProtectedCells() As Excel.Range) As Boolean
        If p_ProtectedCells Is Nothing Then Return True
        For Each cell As Excel.Range In p_ProtectedCells
            If cell IsNot Nothing AndAlso XLRange.FormulaIsProtected(cell) Then
                If Not UnprotectSheet(cell.Worksheet) Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Protects again the sheets unprotected here: all of them, or with p_MostRecentOnly just the
    ''' last one (for a short inner change inside a longer operation).
    ''' </summary>
    Public Sub RestoreSheetProtection(Optional p_MostRecentOnly As Boolean = False)
        Dim restoreList As List(Of UnprotectedSheet)
        If p_MostRecentOnly Then
            If m_UnprotectedSheets.Count = 0 Then Return
            restoreList = New List(Of UnprotectedSheet) From {m_UnprotectedSheets.Last()}
        Else
            restoreList = New List(Of UnprotectedSheet)(m_UnprotectedSheets)
        End If
        For Each info As UnprotectedSheet In restoreList
            m_UnprotectedSheets.Remove(info)
            If Not XLApplication.ItemStillExists(info.Worksheet) Then Continue For
            Try
                info.Worksheet.Protect(info.Password, Contents:=True,
                                       AllowFormattingCells:=info.AllowFormattingCells,
                                       AllowFormattingColumns:=info.AllowFormattingColumns,
                                       AllowFormattingRows:=info.AllowFormattingRows)
            Catch
            End Try
        Next
    End Sub

    Public Sub AutoCancelConfigure()
        m_AutoCancel = True
        m_AutoCancelOccurred = False
    End Sub

    Public Sub AutoCancelThrowExceptionIfOccurred()
        If m_AutoCancelOccurred Then Throw New ProtectedSheetsNotSupportedException()
    End Sub

    Public Sub AutoCancelReset()
        m_AutoCancel = False
        m_AutoCancelOccurred = False
    End Sub

End Class
