Imports Microsoft.Office.Interop

''' <summary>
''' Keeps the protection password of a worksheet in the sheet itself (a hidden sheet-level name), encoded as
''' ProtectedWorkbookInfo encodes a workbook's, so that ProtectedSheetManager can unprotect the sheet later.
''' </summary>
Public Class ProtectedSheetInfo

    Private Const PASSWORD_NAME As String = "GalvatorSheetPermission"
    Private ReadOnly m_WorkbookInfo As ProtectedWorkbookInfo

    Public Sub New(p_Context As AddinContext)
        m_WorkbookInfo = New ProtectedWorkbookInfo(p_Context)
    End Sub

    Public Sub StorePasswordInWorksheet(p_Worksheet As Excel.Worksheet, p_Password As String)
        If p_Worksheet Is Nothing Then Throw New ArgumentNullException("Worksheet")
        If String.IsNullOrEmpty(p_Password) Then Exit Sub
        XLWorksheet.DefinedNameSetStringValue(p_Worksheet, PASSWORD_NAME, m_WorkbookInfo.EncodeString(p_Password), False)
    End Sub

    ''' <summary>The password stored in the sheet, or "" when none is.</summary>
    Public Function GetStoredPasswordFromWorksheet(p_Worksheet As Excel.Worksheet) As String
        If p_Worksheet Is Nothing OrElse Not XLWorksheet.DefinedNameExists(p_Worksheet, PASSWORD_NAME) Then Return ""
        Dim encoded As String = XLWorksheet.DefinedNameGetStringValue(p_Worksheet, PASSWORD_NAME, "")
        Return If(String.IsNullOrEmpty(encoded), "", m_WorkbookInfo.DecodeString(encoded))
    End Function

End Class
