Imports System.Reflection
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Excel = Microsoft.Office.Interop.Excel

''' <summary>
''' The workbook that receives report sheets: the workbook passed in, a workbook that already holds this
''' product's report sheets when reuse is asked for, or a new one. Sheets are appended after the last sheet.
''' </summary>
Public Class ExcelReportWorkbook

    Private ReadOnly m_Context As AddinContext
    Private ReadOnly m_ExcelWorkbook As Excel.Workbook
    Private m_FirstWorksheetCreated As Excel.Worksheet

    ''' <summary>NewWorkbook makes a new workbook; any other type (None included) uses the active one.</summary>
    Public Sub New(ByVal p_Context As AddinContext, ByVal p_WorkbookType As ReportExcelWorkbookType)
        Me.New(p_Context, If(p_WorkbookType = ReportExcelWorkbookType.NewWorkbook, Nothing, p_Context.ExcelApplication.ActiveWorkbook), False)
    End Sub

    Public Sub New(ByVal p_Context As AddinContext, ByVal p_ExistingWorkbook As Excel.Workbook, ByVal p_ReusePreviouslyCreatedWorkbook As Boolean)
        If p_Context Is Nothing Then Throw New ArgumentNullException("Context")
        m_Context = p_Context

        ' Sheets cannot be added to a structure-protected workbook, so such a workbook is not used.
        If p_ExistingWorkbook IsNot Nothing AndAlso p_ExistingWorkbook.ProtectStructure Then p_ExistingWorkbook = Nothing
        m_ExcelWorkbook = p_ExistingWorkbook

        If m_ExcelWorkbook Is Nothing AndAlso p_ReusePreviouslyCreatedWorkbook Then
            For Each l_Workbook As Excel.Workbook In p_Context.ExcelApplication.Workbooks
                If Not l_Workbook.ProtectStructure AndAlso l_Workbook.Worksheets.Cast(Of Excel.Worksheet).Any(
                        Function(s) ExcelReportWorksheet.WorksheetHasCreationTag(s, p_Context.Product)) Then
                    m_ExcelWorkbook = l_Workbook
                    Exit For
                End If
            Next
        End If

        If m_ExcelWorkbook Is Nothing Then
            m_ExcelWorkbook = p_Context.ExcelApplication.Workbooks.Add(Missing.Value)
        End If
    End Sub

    Public ReadOnly Property ExcelWorkbook() As Excel.Workbook
        Get
            Return m_ExcelWorkbook
        End Get
    End Property

    ''' <summary>
    ''' Appends a report sheet under a unique name: a copy of p_SourceWorksheet when one is given (its formatting
    ''' is kept), otherwise a new sheet with the report defaults.
    ''' </summary>
    Public Function NewReportWorksheet(ByVal p_WorksheetName As String, Optional ByVal p_SourceWorksheet As Excel.Worksheet = Nothing) As ExcelReportWorksheet
        Dim l_Last As Object = m_ExcelWorkbook.Sheets(m_ExcelWorkbook.Sheets.Count)
        Dim l_Sheet As Excel.Worksheet
        If p_SourceWorksheet IsNot Nothing Then
            p_SourceWorksheet.Copy(After:=l_Last)
            l_Sheet = CType(m_ExcelWorkbook.Sheets(m_ExcelWorkbook.Sheets.Count), Excel.Worksheet)
        Else
            l_Sheet = CType(m_ExcelWorkbook.Worksheets.Add(Missing.Value, l_Last, 1, Missing.Value), Excel.Worksheet)
        End If
        l_Sheet.Name = XLWorksheet.GenerateUniqueName(m_ExcelWorkbook, p_WorksheetName)
        If m_FirstWorksheetCreated Is Nothing Then m_FirstWorksheetCreated = l_Sheet
        Return New ExcelReportWorksheet(m_Context, l_Sheet, p_SourceWorksheet IsNot Nothing)
    End Function

    ''' <summary>Makes a sheet already in the workbook (filled by an export) a report sheet; its formatting is kept.</summary>
    Public Function CreateReportWorksheetFromExistingSheet(ByVal p_Context As AddinContext, ByVal p_Worksheet As Excel.Worksheet) As ExcelReportWorksheet
        If m_FirstWorksheetCreated Is Nothing Then m_FirstWorksheetCreated = p_Worksheet
        Return New ExcelReportWorksheet(p_Context, p_Worksheet, True)
    End Function

    ''' <summary>Does nothing until a report sheet has been made.</summary>
    Public Sub ActivateFirstWorksheetCreated()
        If m_FirstWorksheetCreated IsNot Nothing Then m_FirstWorksheetCreated.Activate()
    End Sub

End Class
