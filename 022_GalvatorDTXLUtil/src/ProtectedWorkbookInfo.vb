Imports Microsoft.Office.Interop
Imports Galvator.DT.Core
Imports System.Runtime.InteropServices.Marshal

''' <summary>
''' Unprotects one Excel workbook and later reapplies its protection. UnprotectWorkbook first
''' records the current structure and window flags. It then tries a blank password, the password
''' remembered in the workbook's own defined name and those remembered in every open workbook. After
''' that it falls back to the password dialog, or throws when alerts are off. Each successful try
''' keeps the password in m_Password and writes it, encoded, into the workbook's defined name, so
''' RestoreProtection can reapply the same password and flags and later attempts can find it.
''' </summary>
Public Class ProtectedWorkbookInfo

    ''' <summary>
    ''' Passed to Unprotect in place of an empty password; m_Password still keeps the empty
    ''' original.
    ''' </summary>
    Private Const BLANK_PASSWORD_PROXY As String = "_Galvator_Blank_Password_"

    Private m_Workbook As Excel.Workbook
    Private m_Password As String
    Private m_ProtectStructure As Boolean
    Private m_ProtectWindows As Boolean

    Private m_Context As AddinContext
    Public Sub New(p_Context As AddinContext)
        m_Context = p_Context
    End Sub

    Friend Function UnprotectWorkbook(p_Workbook As Excel.Workbook,
                                      p_DialogPrompt As String) As Boolean
        If p_Workbook Is Nothing Then Throw New ArgumentNullException("Workbook")
        m_Workbook = p_Workbook

        ' Flags are read before any unprotect attempt, because after a successful unprotect Excel
        ' reports them as False.
        StoreProtectionProperties(p_Workbook)

        Dim bSuccess As Boolean
        If AttemptToUnprotectUsingKnownPasswords() Then Return True

        ' With alerts off no prompt can be shown, so an unknown password ends in
        ' ProtectedWorkbooksNotSupportedException rather than False.
        If m_Context.DisplayAlerts Then
            bSuccess = AskUserForPassword(p_DialogPrompt)
            If bSuccess Then Return True
        Else
            Throw New ProtectedWorkbooksNotSupportedException()
        End If

        Return False
    End Function

    Private Sub StoreProtectionProperties(p_Workbook As Excel.Workbook)
        With p_Workbook
            m_ProtectStructure = .ProtectStructure
            m_ProtectWindows = .ProtectWindows
        End With
    End Sub

    Private Function AttemptToUnprotectUsingKnownPasswords() As Boolean
        If AttemptToUnprotect_TryPassword("") Then Return True

        Dim sPassword As String = GetStoredPasswordFromWorkbook(m_Workbook)
        If sPassword <> "" Then
            If AttemptToUnprotect_TryPassword(sPassword) Then Return True
        End If

        ' The loop includes m_Workbook itself, so its own stored password can be tried a second
        ' time.
        For Each OtherWorkbook As Excel.Workbook In m_Workbook.Application.Workbooks
            sPassword = GetStoredPasswordFromWorkbook(OtherWorkbook)
            If sPassword <> "" Then
                If AttemptToUnprotect_TryPassword(sPassword) Then Return True
            End If
        Next
        Return False

    End Function

    Friend Function AttemptToUnprotect_TryPassword(ByVal p_Password As String) As Boolean
        Dim sPassword As String = p_Password
        If sPassword = "" Then sPassword = BLANK_PASSWORD_PROXY

        ' Any error from Unprotect, such as a wrong password, counts as failure instead of
        ' propagating.
        On Error Resume Next
        m_Workbook.Unprotect(sPassword)
        AttemptToUnprotect_TryPassword = (Err.Number = 0)
        On Error GoTo 0

        If AttemptToUnprotect_TryPassword Then
            m_Password = p_Password
            ' An empty password is skipped by StorePasswordInWorkbook, so blank-password workbooks
            ' get no defined name.
            StorePasswordInWorkbook(m_Workbook, p_Password)
        End If

    End Function

    Private Function AskUserForPassword(p_DialogPrompt As String) As Boolean
        Using f As New ProtectedWorkbookDialog(m_Context, Me)
            Return f.DisplayDialog(p_DialogPrompt)
        End Using
    End Function

    Public Function GetStoredPasswordFromWorkbook(p_Workbook As Excel.Workbook) As String
        On Error Resume Next
        ' A missing name and a read error both yield an empty string, which callers treat as no
        ' stored password.
        Dim sPasswordEncoded As String = XLWorkbook.DefinedNameGetStringValue(p_Workbook, "GalvatorPermission", Nothing)
        If Err.Number <> 0 Then sPasswordEncoded = ""
        On Error GoTo 0
        If sPasswordEncoded = "" Then
            GetStoredPasswordFromWorkbook = ""
        Else
            GetStoredPasswordFromWorkbook = DecodeString(sPasswordEncoded)
        End If
    End Function

    Public Sub StorePasswordInWorkbook(p_Workbook As Excel.Workbook, p_Password As String)
        If p_Password = "" Then Exit Sub

        Dim sName As String = "GalvatorPermission"
        Dim sPasswordEncoded As String = EncodeString(p_Password)

        On Error Resume Next
        XLWorkbook.DefinedNameSetStringValue(p_Workbook, sName, sPasswordEncoded, False)
        On Error GoTo 0
    End Sub

    ''' <summary>
    ''' Output is "P" followed, for each character, by "_" and its UTF-16 code XORed with its
    ''' 1-based position minus 5; e.g. "A" (65) at position 1 gives 65 Xor -4 = -67, so "A" encodes
    ''' to "P_-67".
    ''' </summary>
    Friend Function EncodeString(ByVal p_String As String) As String
        Dim sAns As String = "P"
        Dim nChar As Integer

        For nIndex As Integer = 1 To Len(p_String)
            nChar = AscW(Mid(p_String, nIndex, 1)) Xor (nIndex - 5)
            sAns &= "_" & CStr(nChar)
        Next
        Return sAns
    End Function


    ''' <summary>
    ''' Reverses EncodeString by requiring a leading "P" token and XORing each numeric token with
    ''' its position minus 5; a wrong prefix, non-numeric token or invalid code returns an empty
    ''' string.
    ''' </summary>
    Friend Function DecodeString(ByVal p_String As String) As String
        Dim sAns As String = String.Empty
        Dim sToken As String
        Dim nChar As Integer
        Dim nIndex As Integer

        On Error GoTo error_handler
        sToken = StringUtil.GetNextSubString(p_String, "_")
        If Not sToken = "P" Then GoTo error_handler
        Do While Not p_String = ""
            nIndex = nIndex + 1
            nChar = CInt(StringUtil.GetNextSubString(p_String, "_")) Xor (nIndex - 5)
            sAns = sAns & ChrW(nChar)
        Loop

error_handler:
        If Err.Number <> 0 Then sAns = ""
        On Error GoTo 0
        Return sAns
    End Function
    Public Sub RestoreProtection()

        ' Skips workbooks that were closed after being unprotected.
        If Not XLApplication.ItemStillExists(m_Workbook) Then Exit Sub

        On Error Resume Next
        ' Reapplies the password that worked (empty if it was blank) with the flags recorded
        ' before unprotecting.
        m_Workbook.Protect(m_Password, m_ProtectStructure, m_ProtectWindows)
        On Error GoTo 0
    End Sub

End Class
