' Keeps up to five workbook paths, most recently simulated first. The list loads from the current
' user's registry section when the object is built. It is written back only when PersistToRegistry
' is called, so AddWorkbook and Clear change memory alone until then.
Imports Galvator.DT.Core.RegistryUtil
Imports Galvator.DT.Core

Public Class RecentlySimulatedWorkbooks


    Public Const MAX_COUNT As Integer = 5

    Public Sub New(ByVal p_Context As RiskContext)
        m_Context = p_Context
        ReadFromRegistry()
    End Sub

    Public Overrides Function ToString() As String
        Dim to_return As String = ""
        For Each val As String In m_List
            to_return &= val & ControlChars.NewLine
        Next
        Return to_return
    End Function

    Public Sub AddWorkbook(ByVal p_Workbook As Microsoft.Office.Interop.Excel.Workbook)

        ' A workbook with an empty Path has never been saved, so it is not recorded.
        If (Not String.IsNullOrEmpty(p_Workbook.Path)) Then
            Dim wb_path As String = p_Workbook.FullName
            ' Removing an existing entry before inserting keeps each path unique and moves it to
            ' the front. For example, A,B,C with B added becomes B,A,C.
            If (m_List.Contains(wb_path)) Then
                m_List.Remove(wb_path)
            End If
            m_List.Insert(0, wb_path)
            ' An insert can exceed the limit by only one, so dropping index MAX_COUNT restores
            ' five entries.
            If (m_List.Count > RecentlySimulatedWorkbooks.MAX_COUNT) Then
                m_List.RemoveAt(RecentlySimulatedWorkbooks.MAX_COUNT)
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

        Dim registry_key As String = Me.RegistryKey
        Dim num_entries As Integer = m_List.Count

        ' All five slots are written, with unused ones set to "". With two entries, MRU2 through
        ' MRU4 are blanked, so stale paths from a longer earlier list are overwritten.
        For i As Integer = 0 To MAX_COUNT - 1
            WriteValue(registry_key, "MRU" & i, If((i < num_entries), m_List(i), ""))
        Next

    End Sub

    Private Sub ReadFromRegistry()

        m_List.Clear()

        Dim registry_key As String = Me.RegistryKey
        For i As Integer = 0 To MAX_COUNT - 1
            Dim mru_entry As String = ReadValue(registry_key, "MRU" & i, "")
            If Not String.IsNullOrWhiteSpace(mru_entry) Then
                m_List.Add(mru_entry) ' This makes sure there are no blank entries.
            End If
        Next

    End Sub

    Private ReadOnly Property RegistryKey As String
        Get
            Return m_Context.RootRegistryKey(RegistryBranch.CurrentUser) & "\" & REGISTRY_SECTION
        End Get
    End Property


    Private m_List As New List(Of String)
    Private m_Context As RiskContext

    Private Const REGISTRY_SECTION As String = "Recently Simulated Workbooks"

End Class
