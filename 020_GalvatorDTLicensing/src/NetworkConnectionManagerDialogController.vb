' Controller for a modal dialog that edits two separate lists of network license server
' connections, one for Flexera and one for Cryptlex. The constructor reads both stored definition
' strings and parses them into editable lists, keeping the original strings for comparison. Dialog
' events for adding, editing, deleting and INI import change only the list matching the current
' view mode (import fills both), then redraw the dialog. On OK the lists are rebuilt into
' definition strings, and each is written back only if it differs from its original. Without
' administrator privileges every change attempt is refused with a localized error.
Imports System.IO
Imports Galvator.DT.CoreUI

Friend Class NetworkConnectionManagerDialogController
    ''' <summary>
    ''' Declared WithEvents so the Handles clauses below receive the dialog's add, edit, delete,
    ''' import and view-mode events.
    ''' </summary>
    Private WithEvents m_Dialog As NetworkConnectionManagerDialog
    Private m_Localizer As FormLocalizer
    ''' <summary>
    ''' Fixed at construction from the privilege check. It blocks every mutating handler and also
    ''' stops saving on OK.
    ''' </summary>
    Private m_ReadOnlyMode As Boolean
    ''' <summary>
    ''' Snapshot of the stored Flexera string, compared on OK so unchanged settings are not
    ''' rewritten.
    ''' </summary>
    Private m_OriginalDefinitionString As String
    Private m_OriginalDefinitionString_Cryptlex As String
    Private m_EditableConnections As List(Of NetworkConnection)
    Private m_EditableConnections_Cryptlex As List(Of NetworkConnection)
    ''' <summary>
    ''' Flexera entries the parser did not return as editable. They are kept out of the dialog but
    ''' passed back into the string builder so they survive a save.
    ''' </summary>
    Private m_UneditableConnections As List(Of String)
    ''' <summary>
    ''' Chooses which list UpdateDialog shows and which list the add, edit and delete handlers
    ''' change. It is set only by the ViewModeChanged event.
    ''' </summary>
    Private m_ViewMode As ServerViewMode

    ''' <summary>
    ''' Owns the dialog's lifetime. The Using block disposes it after the controller has shown it
    ''' and copied any changes back to storage.
    ''' </summary>
    Public Shared Function Display(p_ParentForm As System.Windows.Forms.Form) As Boolean

        Using l_Dialog As New NetworkConnectionManagerDialog
            Dim l_Controller As New NetworkConnectionManagerDialogController(l_Dialog)
            Return l_Controller.DisplayDialog(p_ParentForm)
        End Using

    End Function

    Private Sub New(p_Dialog As NetworkConnectionManagerDialog)
        g_DebugLog.WriteFramedText("NetworkConnectionsDialog")
        m_Dialog = p_Dialog
        m_Localizer = m_Dialog.Localizer
        m_ReadOnlyMode = Not LicenseUtilities.HasAdministratorPrivileges()
        g_DebugLog.WriteText("ReadOnlyMode = " & m_ReadOnlyMode)
        m_OriginalDefinitionString = NetworkConnection.NetworkServerConnectionDefinitionString_Flexera
        ' The parser fills m_UneditableConnections through its second argument, which starts as
        ' Nothing.
        m_EditableConnections = NetworkConnection.ParseNetworkConnectionsDefinitionString_Flexera(m_OriginalDefinitionString, m_UneditableConnections)
        m_OriginalDefinitionString_Cryptlex = NetworkConnection.NetworkServerConnectionDefinitionString_Cryptlex
        m_EditableConnections_Cryptlex = NetworkConnection.ParseNetworkConnectionsDefinitionString_Cryptlex(m_OriginalDefinitionString_Cryptlex)
    End Sub

    Private Function DisplayDialog(p_ParentForm As System.Windows.Forms.Form) As Boolean

        g_DebugLog.WriteText("DisplayDialog")
        UpdateDialog()

        ' Only vbOK leads to saving. Any other result, such as cancel, discards every change made
        ' to the in-memory lists.
        Select Case g_Context.DisplayModalDialog(m_Dialog, p_ParentForm)

            Case vbOK
                ' In read-only mode the handlers refuse all changes. Returning False here also
                ' reports that nothing was saved.
                If m_ReadOnlyMode Then Return False

                Dim l_NewDefinitionString As String = NetworkConnection.ConstructNetworkConnectionsDefinitionString_Flexera(m_EditableConnections, m_UneditableConnections)
                If l_NewDefinitionString <> m_OriginalDefinitionString Then
                    g_DebugLog.WriteText("Updating NetworkServerConnectionDefinitionString_Flexera = " & l_NewDefinitionString)
                    NetworkConnection.NetworkServerConnectionDefinitionString_Flexera = l_NewDefinitionString
                End If

                Dim l_NewDefinitionString_Cryptlex As String = NetworkConnection.ConstructNetworkConnectionsDefinitionString_Cryptlex(m_EditableConnections_Cryptlex)
                If l_NewDefinitionString_Cryptlex <> m_OriginalDefinitionString_Cryptlex Then
                    g_DebugLog.WriteText("Updating NetworkServerConnectionDefinitionString_Cryptlex = " & l_NewDefinitionString_Cryptlex)
                    NetworkConnection.NetworkServerConnectionDefinitionString_Cryptlex = l_NewDefinitionString_Cryptlex
                End If
                Return True

            Case Else
                Return False

        End Select

    End Function

    ''' <summary>
    ''' Pushes the active list to the dialog. It is called after every change because the dialog
    ''' only shows what it is given.
    ''' </summary>
    Private Sub UpdateDialog()
        Select Case m_ViewMode
            Case ServerViewMode.Cryptlex
                m_Dialog.UpdateDialog(m_EditableConnections_Cryptlex)
            Case ServerViewMode.Flexera
                m_Dialog.UpdateDialog(m_EditableConnections)
        End Select
    End Sub

    Private Sub Dialog_AddConnection() Handles m_Dialog.AddConnection

        Try
            ' Throws before any dialog opens, so the Catch below shows the no-admin-rights message
            ' instead.
            CheckIfInReadOnlyMode()
            Select Case m_ViewMode
                Case ServerViewMode.Cryptlex
                    Dim l_Connection As NetworkConnection = Nothing
                    ' The properties dialog starts from Nothing, so it creates a new connection.
                    ' If the user cancels, nothing is added and the view is not refreshed.
                    If Not NetworkConnectionPropertiesDialog.DisplayDialog(m_Dialog, l_Connection, m_ViewMode) Then Exit Sub
                    m_EditableConnections_Cryptlex.Add(l_Connection)

                Case ServerViewMode.Flexera
                    Dim l_Connection As NetworkConnection = Nothing
                    If Not NetworkConnectionPropertiesDialog.DisplayDialog(m_Dialog, l_Connection, m_ViewMode) Then Exit Sub
                    m_EditableConnections.Add(l_Connection)
            End Select

            UpdateDialog()

        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub

    Private Sub Dialog_EditConnection(p_ConnectionIndex As Integer) Handles m_Dialog.EditConnection

        Try
            CheckIfInReadOnlyMode()
            Select Case m_ViewMode
                Case ServerViewMode.Cryptlex
                    ' An index outside 0 to Count-1, such as -1 when nothing is selected, is
                    ' ignored without an error or a redraw.
                    If p_ConnectionIndex < 0 Or p_ConnectionIndex >= m_EditableConnections_Cryptlex.Count Then Return

                    Dim l_Connection As NetworkConnection = m_EditableConnections_Cryptlex(p_ConnectionIndex)
                    ' The connection is handed to the properties dialog. Whatever l_Connection
                    ' holds after a confirmed edit replaces the entry at the same index.
                    If Not NetworkConnectionPropertiesDialog.DisplayDialog(m_Dialog, l_Connection, m_ViewMode) Then Exit Sub
                    m_EditableConnections_Cryptlex(p_ConnectionIndex) = l_Connection

                Case ServerViewMode.Flexera
                    If p_ConnectionIndex < 0 Or p_ConnectionIndex >= m_EditableConnections.Count Then Return
                    Dim l_Connection As NetworkConnection = m_EditableConnections(p_ConnectionIndex)
                    If Not NetworkConnectionPropertiesDialog.DisplayDialog(m_Dialog, l_Connection, m_ViewMode) Then Exit Sub
                    m_EditableConnections(p_ConnectionIndex) = l_Connection
            End Select

            UpdateDialog()

        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub

    Private Sub Dialog_DeleteConnection(p_ConnectionIndex As Integer) Handles m_Dialog.DeleteConnection

        Try
            CheckIfInReadOnlyMode()

            Select Case m_ViewMode
                Case ServerViewMode.Cryptlex
                    If p_ConnectionIndex < 0 Or p_ConnectionIndex >= m_EditableConnections_Cryptlex.Count Then Return
                    ' RemoveAt shifts later entries down by one, so an index of 2 in a list of 4
                    ' leaves 3 entries, and the old index 3 becomes 2.
                    m_EditableConnections_Cryptlex.RemoveAt(p_ConnectionIndex)

                Case ServerViewMode.Flexera
                    If p_ConnectionIndex < 0 Or p_ConnectionIndex >= m_EditableConnections.Count Then Return
                    m_EditableConnections.RemoveAt(p_ConnectionIndex)
            End Select

            UpdateDialog()

        Catch ex As Exception
            g_Context.DisplayFormError(m_Dialog, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Appends servers from a client INI file to both lists instead of replacing them. Importing
    ''' the same file twice therefore duplicates every entry.
    ''' </summary>
    Private Sub Dialog_ImportClientINI() Handles m_Dialog.ImportClientINI
        Try
            g_DebugLog.WriteText("Import Client.INI File", True)
            CheckIfInReadOnlyMode()

            Dim l_INIFilePath As String = Nothing
            Using l_FileDialog As New System.Windows.Forms.OpenFileDialog()
                l_FileDialog.Title = m_Localizer.MiscText("LoadClientINIFileCaption")
                l_FileDialog.AddExtension = True
                l_FileDialog.Filter = "INI File|*.ini"
                l_FileDialog.FileName = "Galvator_NetworkClient.ini"
                l_FileDialog.InitialDirectory = g_Context.DefaultFileDirectory

                ' Cancelling the file picker ends the import quietly. The Finally block still
                ' runs.
                If l_FileDialog.ShowDialog <> Windows.Forms.DialogResult.OK Then Exit Sub
                l_INIFilePath = l_FileDialog.FileName
            End Using
            ' Remembers the chosen folder so the next file dialog opens there.
            g_Context.DefaultFileDirectory = Path.GetDirectoryName(l_INIFilePath)

            g_DebugLog.WriteText("INI File Path = " & l_INIFilePath)

            Dim l_Store As New Galvator.DT.Core.PersistenceStore(DT.Core.PersistenceStore.StorageLocation.SettingsFile, l_INIFilePath)
            Dim l_FlexeraServerDefinition As String = l_Store.ReadValue("SERVERNAME", "SERVERINFO", "")
            ' A missing or blank SERVERINFO section stops the import with a localized message
            ' naming that section.
            If String.IsNullOrWhiteSpace(l_FlexeraServerDefinition) Then
                Throw New Exception(m_Localizer.Message("ClientINIMissingX", "SERVERINFO"))
            End If
            g_DebugLog.WriteText("Flexera serverDefinition = " & l_FlexeraServerDefinition)

            ' Each semicolon-separated segment becomes one connection, so a value of "A;B" yields
            ' two segments.
            Dim l_Connections() As String = l_FlexeraServerDefinition.Split(";"c)
            Dim l_Connections_Flexera As New List(Of NetworkConnection)

            For Each l_ConnectionString As String In l_Connections
                Try
                    Dim l_Connection As New NetworkConnection(l_ConnectionString)
                    g_DebugLog.WriteText("Connection = " & l_Connection.DefinitionString)
                    l_Connections_Flexera.Add(l_Connection)
                Catch ex As Exception
                    Throw New System.Exception(m_Localizer.Message("BadServerNameField"))
                End Try
            Next
            ' The Flexera entries are added only after every segment has parsed.
            m_EditableConnections.AddRange(l_Connections_Flexera)

            Dim l_CryptlexServerDefinition As String = l_Store.ReadValue("SERVERNAME", "CRYPTLEXSERVERINFO", "")
            If String.IsNullOrWhiteSpace(l_CryptlexServerDefinition) Then
                ' Same required-section rule as above, checked for the Cryptlex section.
                Throw New Exception(m_Localizer.Message("ClientINIMissingX", "CRYPTLEXSERVERINFO"))
            End If
            g_DebugLog.WriteText("Cryptlex serverDefinition = " & l_CryptlexServerDefinition)
            Dim l_Connections_Cryptlex() As String = l_CryptlexServerDefinition.Split(";"c)
            Dim l_Connections_Cryptlex_List As New List(Of NetworkConnection)

            For Each l_ConnectionString As String In l_Connections_Cryptlex
                Try
                    Dim l_Connection As New NetworkConnection(l_ConnectionString)
                    g_DebugLog.WriteText("Connection = " & l_Connection.DefinitionString)
                    l_Connections_Cryptlex_List.Add(l_Connection)
                Catch ex As Exception
                    Throw New System.Exception(m_Localizer.Message("BadServerNameField"))
                End Try
            Next
            ' The dialog is redrawn after both lists are extended, showing whichever list the
            ' current view mode selects.
            m_EditableConnections_Cryptlex.AddRange(l_Connections_Cryptlex_List)
            UpdateDialog()

        Catch ex As Exception
            g_DebugLog.WriteText("Exception = " & ex.Message)
            g_Context.DisplayFormError(m_Dialog, ex.Message)

        Finally
            ' Runs WriteCloseIndent on every exit path, including cancel at the file picker and
            ' thrown errors.
            g_DebugLog.WriteCloseIndent()
        End Try
    End Sub

    ''' <summary>
    ''' Switching views keeps both lists intact. Only the displayed list and the target of later
    ''' edits change.
    ''' </summary>
    Private Sub Dialog_ViewModeChanged(p_ViewMode As ServerViewMode) Handles m_Dialog.ViewModeChanged
        m_ViewMode = p_ViewMode
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Raises a localized exception rather than returning a flag. Each caller relies on its own
    ''' Catch to show the message and skip the rest of its work.
    ''' </summary>
    Private Sub CheckIfInReadOnlyMode()
        If m_ReadOnlyMode Then
            Throw New System.Exception(m_Localizer.Message("NoAdminRights"))
        End If
    End Sub

End Class
