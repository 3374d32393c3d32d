Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Tracks the workbooks unprotected through this object so their protection can be reapplied
''' together. UnprotectWorkbookByName and UnprotectWorkbook build a default prompt from the workbook
''' name. They create one ProtectedWorkbookInfo per call and list it only when unprotecting
''' succeeded. RestoreWorkbookProtection reprotects every listed workbook and empties the list; an
''' empty name passed to UnprotectWorkbookByName also triggers it.
''' </summary>
Public Class ProtectedWorkbookManager
    Private m_Context As AddinContext
    Private m_DeprotectedWorkbookInfo As List(Of ProtectedWorkbookInfo)

    Public Sub New(p_Context As AddinContext)
        m_Context = p_Context
        m_DeprotectedWorkbookInfo = New List(Of XLUtil.ProtectedWorkbookInfo)
    End Sub

    Public Function UnprotectWorkbookByName(p_WorkbookName As String,
                                            Optional p_DialogPrompt As String = Nothing) As Boolean

        ' An empty or null name means restore rather than unprotect, and the result is always
        ' False.
        If String.IsNullOrEmpty(p_WorkbookName) Then
            RestoreWorkbookProtection()
            Return False
        Else
            Dim workbook As Excel.Workbook = XLWorkbook.FromName(m_Context.ExcelApplication, p_WorkbookName)
            ' If no workbook is found for the name, the result is False without an error.
            If workbook Is Nothing Then Return False

            Return UnprotectWorkbook(workbook, p_DialogPrompt)
        End If
    End Function

    Public Function UnprotectWorkbook(p_Workbook As Excel.Workbook,
                                      Optional p_DialogPrompt As String = Nothing) As Boolean
        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")

        If String.IsNullOrEmpty(p_DialogPrompt) Then
            Dim sWorkbookName As String = p_Workbook.Name
            p_DialogPrompt = m_Context.CommonString(
                Core.CommonString.STR_ProtectedWorkbookDialog, sWorkbookName, Nothing, Nothing)
        End If

        Dim pwi As ProtectedWorkbookInfo = WorkbookUnprotect(p_Workbook, p_DialogPrompt)
        UnprotectWorkbook = (pwi IsNot Nothing)
        ' Only successful unprotects are listed, so a later restore never reprotects a workbook
        ' this object failed to open.
        If pwi IsNot Nothing Then m_DeprotectedWorkbookInfo.Add(pwi)
    End Function

    Private Function WorkbookUnprotect(p_Workbook As Excel.Workbook,
                                       p_PasswordDialogPrompt As String) As ProtectedWorkbookInfo
        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")

        ' An already unprotected workbook throws here instead of returning False.
        If Not XLWorkbook.IsProtected(p_Workbook) Then Throw New InvalidOperationException("Workbook not protected.")

        WorkbookUnprotect = New ProtectedWorkbookInfo(m_Context)

        If Not WorkbookUnprotect.UnprotectWorkbook(p_Workbook, p_PasswordDialogPrompt) Then
            WorkbookUnprotect = Nothing
        End If
    End Function

    Public Sub RestoreWorkbookProtection()
        ' Errors are suppressed so one failing restore does not stop the rest, and the list is
        ' cleared either way.
        On Error Resume Next
        For Each pwi As ProtectedWorkbookInfo In m_DeprotectedWorkbookInfo
            pwi.RestoreProtection()
        Next
        m_DeprotectedWorkbookInfo.Clear()
        On Error GoTo 0
    End Sub

End Class
