' Shows license server connections on two tabs, the first for Cryptlex and the second for Flexera,
' and turns button clicks into events instead of editing connections itself. Edit and Delete
' events carry the selected row index of the active tab's list. UpdateDialog takes a connection
' list, keeps it in m_Connections and redraws only the active tab's list, so row positions match
' list positions. Switching tabs raises ViewModeChanged. OK closes the dialog only if no two
' stored connections share a server name.
Imports DevExpress.XtraTab

Friend Class NetworkConnectionManagerDialog
    Inherits CoreUI.GalvatorDialog

    Public Event AddConnection()
    Public Event ImportClientINI()
    Public Event DeleteConnection(ByVal p_ConnectionIndex As Integer)
    Public Event EditConnection(ByVal p_ConnectionIndex As Integer)
    Public Event CheckForDuplicates(ByRef p_DuplicatesExists As Boolean)
    Public Event ViewModeChanged(ByVal p_ViewMode As ServerViewMode)

    ''' <summary>
    ''' Holds the list from the most recent UpdateDialog call. ValidateDialog indexes it by
    ''' position, which only lines up with the rows because both Update methods add one row per
    ''' connection in enumeration order.
    ''' </summary>
    Private m_Connections As IEnumerable(Of NetworkConnection)


#Region "View"
    ''' <summary>
    ''' Tab page order sets the mode: index 0 is Cryptlex and index 1 is Flexera. Any other index,
    ''' such as -1 when no page is selected, throws, so adding or reordering tabs needs this mapping
    ''' changed too.
    ''' </summary>
    Private ReadOnly Property ViewMode As ServerViewMode
        Get
            Select Case PalTabMain.SelectedTabPageIndex
                Case 0
                    Return ServerViewMode.Cryptlex
                Case 1
                    Return ServerViewMode.Flexera
                Case Else
                    Throw New IndexOutOfRangeException(NameOf(PalTabMain.SelectedTabPageIndex))
            End Select
        End Get
    End Property

    Public Sub New()
        MyBase.New(g_Context)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Localizer.SetWindowCaption()
        Localizer.SetTabCaptions(Me.PalTabMain)
        Localizer.SetControlText(Me.DXButtonImportClientINI)
        Localizer.SetControlText(Me.DXLabelDescription1)
        Localizer.SetControlText(Me.DXButtonAdd1)
        Localizer.SetControlText(Me.DXButtonEdit1)
        Localizer.SetControlText(Me.DXButtonDelete1)
        Localizer.SetControlText(Me.DXLabelDescription)
        Localizer.SetControlText(Me.DXButtonAdd)
        Localizer.SetControlText(Me.DXButtonEdit)
        Localizer.SetControlText(Me.DXButtonDelete)
    End Sub

    ''' <summary>
    ''' Only the visible tab's list is rebuilt, so the other tab keeps whatever it showed before
    ''' until it is updated while active.
    ''' </summary>
    Public Sub UpdateDialog(ByVal p_Connections As IEnumerable(Of NetworkConnection))
        Select Case ViewMode
            Case ServerViewMode.Cryptlex
                UpdateDialog_Cryptlex(p_Connections)
            Case ServerViewMode.Flexera
                UpdateDialog_Flexera(p_Connections)
            Case Else
                Throw New IndexOutOfRangeException(NameOf(ViewMode))
        End Select
    End Sub

    Public Sub UpdateDialog_Flexera(ByVal p_Connections As IEnumerable(Of NetworkConnection))
        m_Connections = p_Connections

        'Save list count and currently selected index. Update the select index after re-populating the list.
        Dim l_ListCount As Integer = p_Connections.Count
        ' The selection is read before Items.Clear, because clearing the list drops it.
        Dim l_SelectedIndex As Integer = DXListServers.SelectedIndex

        'Verify the previously selected index is still valid
        If l_SelectedIndex >= l_ListCount Then
            l_SelectedIndex = l_ListCount - 1

            'Select first connection if connection index is -1 (nothing selected) and we have connections defined
        ElseIf l_SelectedIndex < 0 And l_ListCount > 0 Then
            l_SelectedIndex = 0
        End If

        'For simplicity, clear this list control and repopulate it.
        DXListServers.Items.Clear()
        For Each l_Connection As NetworkConnection In p_Connections
            Dim l_PortNumber As Integer = l_Connection.PortNumber
            ' A port of 0 is shown as the localized word for Dynamic instead of the number.
            Dim l_PortDescription As String = If(l_PortNumber = 0,
                Localizer.MiscText("Dynamic"), CStr(l_PortNumber))
            ' The row text comes from the list control's localized template, filled with the
            ' server name and port text.
            Dim l_ConnectionDescription As String = Localizer.ControlText(DXListServers, Nothing, l_Connection.ServerName, l_PortDescription)
            DXListServers.Items.Add(l_ConnectionDescription)
        Next

        ' Restores the saved row after repopulating, or -1 when the list is empty.
        DXListServers.SelectedIndex = l_SelectedIndex

        'Assign button enable states
        DXButtonEdit.Enabled = l_ListCount > 0
        DXButtonDelete.Enabled = l_ListCount > 0
    End Sub

    Public Sub UpdateDialog_Cryptlex(ByVal p_Connections As IEnumerable(Of NetworkConnection))
        m_Connections = p_Connections

        'Save list count and currently selected index. Update the select index after re-populating the list.
        Dim l_ListCount As Integer = p_Connections.Count
        Dim l_SelectedIndex As Integer = DXListServers1.SelectedIndex

        'Verify the previously selected index is still valid
        If l_SelectedIndex >= l_ListCount Then
            l_SelectedIndex = l_ListCount - 1

            'Select first connection if connection index is -1 (nothing selected) and we have connections defined
        ElseIf l_SelectedIndex < 0 And l_ListCount > 0 Then
            l_SelectedIndex = 0
        End If

        'For simplicity, clear this list control and repopulate it.
        DXListServers1.Items.Clear()
        For Each l_Connection As NetworkConnection In p_Connections
            Dim l_PortNumber As Integer = l_Connection.PortNumber
            ' Unlike the Flexera list, port 0 gets no Dynamic label here; the number is converted
            ' to text as it is.
            Dim l_PortDescription As String = l_PortNumber
            Dim l_ConnectionDescription As String = Localizer.ControlText(DXListServers1, Nothing, l_Connection.ServerName, l_PortDescription)
            DXListServers1.Items.Add(l_ConnectionDescription)
        Next

        DXListServers1.SelectedIndex = l_SelectedIndex

        'Assign button enable states
        DXButtonEdit1.Enabled = l_ListCount > 0
        DXButtonDelete1.Enabled = l_ListCount > 0
    End Sub
#End Region

    ''' <summary>
    ''' Compares every pair of connections, which is quadratic in the list size. CompareMethod.Text
    ''' ignores case, so "HostA" and "hosta" count as duplicates. On the first match it selects the
    ''' later row of the pair in the active tab's list, shows an error and returns False.
    ''' </summary>
    Private Function ValidateDialog() As Boolean
        Dim l_ConnectionCount As Integer = m_Connections.Count
        For i As Integer = 0 To l_ConnectionCount - 1
            For j As Integer = i + 1 To l_ConnectionCount - 1
                If StrComp(m_Connections(i).ServerName, m_Connections(j).ServerName, CompareMethod.Text) = 0 Then
                    If ViewMode = ServerViewMode.Cryptlex Then
                        DXListServers1.SelectedIndex = j
                    Else
                        DXListServers.SelectedIndex = j
                    End If
                    g_Context.DisplayFormError(Me, Localizer.Message("DuplicateServerName", m_Connections(i).ServerName & "'"))
                    Return False
                End If
            Next
        Next
        Return True
    End Function

#Region "Overrides"
    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        g_Context.DisplayHelp()
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        ' DialogResult.None keeps the form open so the user can fix the duplicate that was just
        ' selected.
        DialogResult = If(ValidateDialog(), DialogResult.OK, DialogResult.None)
    End Sub

#End Region

#Region "Event Handlers"
    ''' <summary>
    ''' One handler serves both tabs' Add buttons, since adding needs no selected row.
    ''' </summary>
    Private Sub DXButtonAdd_Click(sender As Object, e As EventArgs) Handles DXButtonAdd.Click, DXButtonAdd1.Click
        RaiseEvent AddConnection()
    End Sub

    Private Sub DXButtonEdit_Click(sender As Object, e As EventArgs) Handles DXButtonEdit.Click
        ' Sends the Flexera list's row index, which is also the connection's position in the list
        ' given to UpdateDialog.
        RaiseEvent EditConnection(DXListServers.SelectedIndex)
    End Sub

    Private Sub DXButtonEdit1_Click(sender As Object, e As EventArgs) Handles DXButtonEdit1.Click
        RaiseEvent EditConnection(DXListServers1.SelectedIndex)
    End Sub

    Private Sub DXButtonDelete_Click(sender As Object, e As EventArgs) Handles DXButtonDelete.Click
        RaiseEvent DeleteConnection(DXListServers.SelectedIndex)
    End Sub

    Private Sub DXButtonDelete1_Click(sender As Object, e As EventArgs) Handles DXButtonDelete1.Click
        RaiseEvent DeleteConnection(DXListServers1.SelectedIndex)
    End Sub

    Private Sub DXButtonImportClientINI_Click(sender As Object, e As EventArgs) Handles DXButtonImportClientINI.Click
        RaiseEvent ImportClientINI()
    End Sub

    Private Sub PalTabMain_SelectedPageChanged(sender As Object, e As TabPageChangedEventArgs) Handles PalTabMain.SelectedPageChanged
        ' This runs after the page has changed, so ViewMode already reports the new tab.
        RaiseEvent ViewModeChanged(ViewMode)
    End Sub
#End Region

End Class
