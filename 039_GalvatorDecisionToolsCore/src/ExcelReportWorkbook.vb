' Wraps an Excel workbook that holds generated report sheets. The constructor picks, in this
' order, a caller-supplied workbook whose structure is not protected, an open workbook tagged for
' the same owner when reuse is requested, or a new one-sheet workbook carrying a hidden workbook
' name as its owner tag. A placeholder sheet keeps the workbook from running out of sheets.
' NewReportWorksheet removes it once a real sheet exists, and DeleteReportWorksheets restores it
' before deleting tagged sheets and removes it again afterwards.
Imports System.Reflection
Imports System.Windows.Forms

Public Class ExcelReportWorkbook
    Implements IDisposable

#Region "Constants"
    Private Const WORKBOOK_CREATION_TAG_NAME As String = "GalvatorReportWorkbookCreatedBy"
    Private Const PLACEHOLDER_SHEET_NAME As String = "_ReportPlaceholder_"
#End Region

#Region "Member Variables"
    Private m_ExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook
    Private m_OwnerIdentifier As String
    Private m_Language As PalLanguageID
    Private m_FirstWorksheetCreated As Microsoft.Office.Interop.Excel.Worksheet
#End Region

#Region "Shared Methods"
    ''' <summary>
    ''' Reads back the tag written by AddCreationTagToWorkbook by evaluating the workbook name on
    ''' the first sheet. An empty owner matches any tagged workbook; otherwise owners compare
    ''' case-insensitively after trimming.
    ''' </summary>
    Public Shared Function WorkbookHasCreationTag(
            ByVal p_ExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook,
            Optional ByVal p_OwnerIdentifier As String = "") As Boolean

        If (p_ExcelWorkbook Is Nothing) Then _
            Throw New ArgumentNullException("ExcelWorkbook")

        p_OwnerIdentifier = Trim(p_OwnerIdentifier)

        ' Any failure while evaluating the name, or a result that is not a string, leaves s empty,
        ' so a workbook without the name counts as untagged.
        On Error Resume Next
        Dim v As Object = p_ExcelWorkbook.Worksheets(1).Evaluate(WORKBOOK_CREATION_TAG_NAME)
        Dim s As String = ""
        If Err.Number = 0 AndAlso TypeOf v Is String Then s = CStr(v)
        On Error GoTo 0

        If s = "" Then Return False
        If p_OwnerIdentifier = "" Then Return True
        Return (UCase(s) = UCase(p_OwnerIdentifier))

    End Function

    Public Shared Sub AddCreationTagToWorkbook(
                ByVal p_ExcelWorkbook As Microsoft.Office.Interop.Excel.Workbook,
                ByVal p_OwnerIdentifier As String)

        If (p_ExcelWorkbook Is Nothing) Then Throw New ArgumentNullException("ExcelWorkbook")
        p_OwnerIdentifier = Trim(p_OwnerIdentifier)
        If (p_OwnerIdentifier = "") Then Throw New ArgumentException("OwnerIdentifier")

        ' The name refers to a string constant, so for owner ABC it holds ="ABC" and evaluates to
        ' ABC. The False argument hides the name from Excel's name dialogs.
        p_ExcelWorkbook.Names.Add(WORKBOOK_CREATION_TAG_NAME,
            "=""" & p_OwnerIdentifier & """", False,
            Missing.Value, Missing.Value, Missing.Value, Missing.Value,
            Missing.Value, Missing.Value, Missing.Value, Missing.Value)

    End Sub
#End Region

#Region "Constructor and Dispose"
    Public Sub New(
                ByVal p_ExcelApplication As Microsoft.Office.Interop.Excel.Application,
                ByVal p_OwnerIdentifier As String,
                Optional ByVal p_ExistingWorkbook As Microsoft.Office.Interop.Excel.Workbook = Nothing,
                Optional ByVal p_ReusePreviouslyCreatedWorkbook As Boolean = False,
                Optional ByVal p_Language As PalLanguageID = PalLanguageID.English)

        If (p_ExcelApplication Is Nothing) Then Throw New ArgumentNullException("ExcelApplication")
        p_OwnerIdentifier = Trim(p_OwnerIdentifier)
        If (p_OwnerIdentifier = "") Then Throw New ArgumentException("OwnerIdentifier")

        If (p_ExistingWorkbook IsNot Nothing) Then
            If p_ExistingWorkbook.Application IsNot p_ExcelApplication _
                    Then Throw New ArgumentException("ExistingWorkbook is not in the same instance of Excel as the passed in ExcelApplication.")
        End If

        m_OwnerIdentifier = p_OwnerIdentifier
        m_Language = p_Language

        If (p_ExistingWorkbook IsNot Nothing) Then
            ' A workbook with protected structure cannot take added or deleted sheets. It is
            ' dropped, and the code falls through to reuse or creation as if no workbook had been
            ' passed.
            If p_ExistingWorkbook.ProtectStructure Then p_ExistingWorkbook = Nothing
        End If

        If (p_ExistingWorkbook IsNot Nothing) Then
            ' A caller-supplied workbook is used as it is: it gets no placeholder sheet and no
            ' owner tag.
            m_ExcelWorkbook = p_ExistingWorkbook

        Else
            If p_ReusePreviouslyCreatedWorkbook Then
                Dim w As Microsoft.Office.Interop.Excel.Workbook
                For Each w In p_ExcelApplication.Workbooks
                    ' The first open workbook tagged for this owner wins; if none matches, a new
                    ' one is created below.
                    If WorkbookHasCreationTag(w, p_OwnerIdentifier) Then
                        m_ExcelWorkbook = w
                        Exit For
                    End If
                Next
            End If

            If (m_ExcelWorkbook Is Nothing) Then
                Dim prevSheetCount As Integer = p_ExcelApplication.SheetsInNewWorkbook
                ' SheetsInNewWorkbook is set to 1 only for this Add and then restored, so the new
                ' workbook has exactly the one sheet renamed below and the user's Excel setting is
                ' left unchanged.
                p_ExcelApplication.SheetsInNewWorkbook = 1
                m_ExcelWorkbook = p_ExcelApplication.Workbooks.Add(Missing.Value)
                p_ExcelApplication.SheetsInNewWorkbook = prevSheetCount
                ' That single sheet becomes the placeholder, so the workbook keeps a sheet until
                ' the first report sheet arrives.
                m_ExcelWorkbook.Worksheets(1).Name = PLACEHOLDER_SHEET_NAME
                AddCreationTagToWorkbook(m_ExcelWorkbook, p_OwnerIdentifier)
            End If
        End If

        m_ExcelWorkbook.Activate()

    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If

            ' Only references are cleared; the workbook and its sheets stay open in Excel.
            m_ExcelWorkbook = Nothing
            m_FirstWorksheetCreated = Nothing
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region

#Region "INTERFACE"
#Region "Properties"
    Public ReadOnly Property ExcelWorkbook() As Microsoft.Office.Interop.Excel.Workbook
        Get
            Return m_ExcelWorkbook
        End Get
    End Property
    Public ReadOnly Property OwnerIdentifier() As String
        Get
            Return m_OwnerIdentifier
        End Get
    End Property
    Public ReadOnly Property Language() As Long
        Get
            Return m_Language
        End Get
    End Property
#End Region

#Region "Methods"
    Public Function NewReportWorksheet(ByVal p_WorksheetName As String) As ExcelReportWorksheet
        p_WorksheetName = Trim(p_WorksheetName)
        If (p_WorksheetName = "") Then Throw New ArgumentException("WorksheetName")

        ' Worksheets.Add with After set to the current last sheet and Count 1 appends exactly one
        ' sheet at the end, so report sheets keep their creation order.
        Dim sh As Microsoft.Office.Interop.Excel.Worksheet = _
            m_ExcelWorkbook.Worksheets.Add(Missing.Value, CType(m_ExcelWorkbook.Sheets(m_ExcelWorkbook.Sheets.Count), Object), 1, Missing.Value)

        sh.Name = ExcelUtil.WorksheetUniqueName(m_ExcelWorkbook, p_WorksheetName)
        ' Only the first sheet ever created is remembered, for ActivateFirstWorksheetCreated.
        If m_FirstWorksheetCreated Is Nothing Then m_FirstWorksheetCreated = sh

        Dim retVal As New ExcelReportWorksheet(sh, m_OwnerIdentifier, m_Language)

        ' The placeholder is removed only after the new sheet exists, so the workbook never drops
        ' to zero sheets, which Excel does not allow.
        DeletePlaceholderSheet()

        Return retVal

    End Function

    Public Sub DeleteReportWorksheets(Optional ByVal p_DeleteSheetsCreatedByAllGalvatorApplications As Boolean = False)
        Dim ownerIdentifier As String
        If p_DeleteSheetsCreatedByAllGalvatorApplications Then
            ' With the flag set, an empty identifier goes to the tag test instead of this
            ' workbook's owner.
            ownerIdentifier = ""
        Else
            ownerIdentifier = m_OwnerIdentifier
        End If

        ' A placeholder is ensured first so that deleting every report sheet still leaves one
        ' sheet; it is removed again after the loop.
        If (Not HasPlaceholderSheet()) Then AddPlaceholderSheet()

        Dim sh As Microsoft.Office.Interop.Excel.Worksheet
        For i As Integer = m_ExcelWorkbook.Worksheets.Count To 1 Step -1 'go backwards through the collection here, since the collection will change as we loop
            sh = CType(m_ExcelWorkbook.Worksheets(i), Microsoft.Office.Interop.Excel.Worksheet)
            If ExcelReportWorksheet.WorksheetHasCreationTag(sh, ownerIdentifier) Then ExcelUtil.WorksheetDeleteSilently(sh)
        Next

        DeletePlaceholderSheet()

    End Sub
#End Region
#End Region

#Region "Private methods"
    Private Function HasPlaceholderSheet() As Boolean
        Return ExcelUtil.WorksheetExists(m_ExcelWorkbook, PLACEHOLDER_SHEET_NAME)
    End Function

    Private Function AddPlaceholderSheet() As Microsoft.Office.Interop.Excel.Worksheet
        Dim sh As Microsoft.Office.Interop.Excel.Worksheet = _
            m_ExcelWorkbook.Worksheets.Add(Missing.Value, CType(m_ExcelWorkbook.Sheets(m_ExcelWorkbook.Sheets.Count), Object), 1, Missing.Value)
        sh.Name = PLACEHOLDER_SHEET_NAME
        Return sh
    End Function

    Private Sub DeletePlaceholderSheet()
        On Error Resume Next
        ' A missing placeholder makes the lookup by name raise an error, which becomes Nothing
        ' here. A failed delete in the next block is ignored too, so calling this when there is no
        ' placeholder does nothing.
        Dim sh As Microsoft.Office.Interop.Excel.Worksheet = m_ExcelWorkbook.Worksheets(PLACEHOLDER_SHEET_NAME)
        If Err.Number <> 0 Then sh = Nothing
        On Error GoTo 0

        On Error Resume Next
        If sh IsNot Nothing Then ExcelUtil.WorksheetDeleteSilently(sh)
        On Error GoTo 0
    End Sub
#End Region

#Region "Methods that need exposed"
    Public Sub ActivateFirstWorksheetCreated()
        ' Does nothing until NewReportWorksheet has created at least one sheet.
        If m_FirstWorksheetCreated IsNot Nothing Then m_FirstWorksheetCreated.Activate()
    End Sub
#End Region
End Class
