''' <summary>
''' Keeps a most-recently-used list of up to MAX_COUNT workbook full paths, newest first. The list
''' is loaded from the registry on construction and written back only when PersistToRegistry is
''' called.
''' </summary>
Public Class RecentlyRunWorkbooks

    Public Const MAX_COUNT As Integer = 5
    Private m_Context As AddinContext
    Private m_List As New List(Of String)

    Public Sub New(ByVal p_Context As AddinContext)
        m_Context = p_Context
        ReadFromRegistry()
    End Sub

    ''' <summary>
    ''' Each path is followed by vbCrLf, so a non-empty result ends with a line break and an empty
    ''' list gives "".
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim l_Result As String = ""
        For Each item In m_list
            l_Result &= item & vbCrLf
        Next
        Return l_Result
    End Function

    Public Sub AddWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)
        ' A workbook with an empty Path has never been saved, so it is skipped and only files on
        ' disk enter the list.
        If Not String.IsNullOrEmpty(p_Workbook.Path) Then
            Dim l_Path As String = p_Workbook.FullName
            ' The existing entry is removed first, so adding it again moves it to the front
            ' instead of duplicating it; the match is an exact, case-sensitive string comparison.
            ' Example: with A,B,C,D,E, adding C gives C,A,B,D,E, while adding F gives F,A,B,C,D,E
            ' and then drops E.
            If m_List.Contains(l_Path) Then
                m_List.Remove(l_Path)
            End If
            m_List.Insert(0, l_Path)
            If m_List.Count > MAX_COUNT Then
                m_List.RemoveAt(MAX_COUNT)
            End If
        End If
    End Sub

    Public ReadOnly Property List As IEnumerable(Of String)
        Get
            Return m_List.AsEnumerable()
        End Get
    End Property

    Public Sub Clear()
        m_List.Clear()
    End Sub

    Public Sub PersistToRegistry()
        Dim l_RegistryKey As String = RegistryKey
        Dim l_ListCount As Integer = m_List.Count
        ' All five slots MRU0 to MRU4 are written each time, with "" in unused ones, so entries
        ' left from a longer earlier list are cleared.
        For i = 0 To MAX_COUNT - 1
            Galvator.DT.Core.RegistryUtil.WriteValue(l_RegistryKey, "MRU" & i, If(i < l_ListCount, m_List(i), ""))
        Next
    End Sub

    Private Sub ReadFromRegistry()
        m_List.Clear()
        Dim l_RegistryKey As String = RegistryKey
        For i = 0 To MAX_COUNT - 1
            Dim l_value As String = Galvator.DT.Core.RegistryUtil.ReadValue(l_RegistryKey, "MRU" & i, "")
            ' Blank or whitespace-only slots are skipped, and the remaining values keep their slot
            ' order.
            If Not String.IsNullOrWhiteSpace(l_value) Then
                m_List.Add(l_value)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Risk uses its own subkey, so each product keeps a separate list under
    ''' HKEY_CURRENT_USER.
    ''' </summary>
    Private ReadOnly Property RegistryKey As String
        Get
            ' Product.Risk reads and writes a different subkey name from every other product.
            Dim l_KeyBranch As String = If(m_Context.Product = Core.Product.Risk, "\Recently Simulated Workbooks", "\Recently Run Workbooks")
            Return m_Context.RootRegistryKey(Core.RegistryBranch.CurrentUser) & l_KeyBranch
        End Get
    End Property
End Class
