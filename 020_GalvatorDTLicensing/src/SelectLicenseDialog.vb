' Shows the licenses of two license systems in two checked lists and returns which list and item
' the user checked. Callers first call ConfigureDialog_BeginLongProcess to clear the lists and
' show the wait label, then ConfigureDialog to fill them; after OK they read SelectedLicenseSystem
' and then SelectedLicenseIndex. Checking an item in one list clears the checks in the other list,
' and unchecking a checked item is refused. The m_PreventEvents flag is shared by the checking and
' measuring handlers. The timer and the tools menu only raise events, leaving the work to whoever
' handles them.
Imports System.ComponentModel
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI

Friend Class SelectLicenseDialog
    Inherits GalvatorDialog

    Public Sub New
        MyBase.New(g_Context)
        InitializeComponent()

        '' Setup localization.
        Localizer.SetWindowCaption()
        Localizer.SetControlText(DXLabelPleaseWait)
        Localizer.SetControlText(PalGroupCryptlexLicenses)
        Localizer.SetControlText(PalGroupFlexeraLicenses)

        '' Add the "tools" button and menu.
        Dim DropDownMenu As New DevExpress.Utils.Menu.DXPopupMenu()
        ' Each menu item's handler only raises an event, so the owner of the dialog does the
        ' actual work.
        DXPopupMenuUtil.AddMenuItem(DropDownMenu, Localizer.MenuItemText(DXDropDownButtonTools, "ManageNetworkServerConnections"),
            AddressOf ToolsMenu_ManageNetworkServerConnections_ItemClick, True)
        DXPopupMenuUtil.AddMenuItem(DropDownMenu, Localizer.MenuItemText(DXDropDownButtonTools, "Refresh"),
            AddressOf ToolsMenu_Refresh_ItemClick, True)

        InitializeStandardDropDownButton(DXDropDownButtonTools, StandardDropDownButton.Settings, DropDownMenu)
    End Sub

    ''' <summary>
    ''' Puts the dialog into its waiting state: the wait cursor, both lists emptied, and the
    ''' please-wait label shown.
    ''' </summary>
    Public Sub ConfigureDialog_BeginLongProcess
        Me.Cursor = Cursors.WaitCursor
        DXCheckedListLicenses.ShowToolTipForTrimmedText = DevExpress.Utils.DefaultBoolean.True
        DXCheckedListLicenses.Items.Clear()

        DXCheckedListCryptlexLicenses.ShowToolTipForTrimmedText = DevExpress.Utils.DefaultBoolean.True
        DXCheckedListCryptlexLicenses.Items.Clear()

        DXLabelPleaseWait.Visible = True
        ' Refresh repaints immediately rather than waiting for the message loop, which matters if
        ' the caller does lengthy work before control returns.
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Fills the lists with the license descriptions and uses the check state to indicate the
    ''' selected one.  Only the first usable items of each list are enabled.
    ''' </summary>
    Public Sub ConfigureDialog(ByVal p_CryptlexLicenseDescriptions As IEnumerable(Of String),
                               ByVal p_NumUsableCryptlexLicenses As Integer,
                               ByVal p_CheckedCryptlexItem As Integer,
                               ByVal p_FlexeraLicenseDescriptions As IEnumerable(Of String),
                               ByVal p_NumUsableFlexeraLicenses As Integer,
                               ByVal p_CheckedFlexeraItem As Integer,
                               ByVal p_HasCryptlexBorrowedLicense As Boolean)

        Dim ItemChecked As Boolean
        Dim ItemEnabled As Boolean

        Me.Cursor = Cursors.Default
        DXLabelPleaseWait.Visible = False

        DXCheckedListCryptlexLicenses.Items.Clear()
        If p_CryptlexLicenseDescriptions IsNot Nothing Then
            ' Example: with three descriptions, two usable and the checked index at 0, item 0 is
            ' checked and enabled, item 1 is unchecked and enabled, and item 2 is unchecked and
            ' disabled. A checked index of -1 leaves nothing checked.
            For ItemIndex As Integer = 0 To p_CryptlexLicenseDescriptions.Count - 1
                ItemChecked = (ItemIndex = p_CheckedCryptlexItem)
                ItemEnabled = (ItemIndex < p_NumUsableCryptlexLicenses)
                DXCheckedListCryptlexLicenses.Items.Add(p_CryptlexLicenseDescriptions(ItemIndex),
                  If(ItemChecked, CheckState.Checked, CheckState.Unchecked), ItemEnabled)
            Next
        End If

        DXCheckedListLicenses.Items.Clear()
        If p_FlexeraLicenseDescriptions IsNot Nothing Then
            For ItemIndex As Integer = 0 To p_FlexeraLicenseDescriptions.Count - 1
                ItemChecked = (ItemIndex = p_CheckedFlexeraItem)
                ItemEnabled = (ItemIndex < p_NumUsableFlexeraLicenses)
                DXCheckedListLicenses.Items.Add(p_FlexeraLicenseDescriptions(ItemIndex),
                  If(ItemChecked, CheckState.Checked, CheckState.Unchecked), ItemEnabled)
            Next
        End If

        'Show a warning if the user has a borrowed Cryptlex license
        PalGroupCryptlexLicenses.ShowWarning = p_HasCryptlexBorrowedLicense
        ' The tooltip title and text are set only when the warning is shown; otherwise they are
        ' left as they were.
        If PalGroupCryptlexLicenses.ShowWarning Then
            Localizer.SetGroupWarningToolTipTitle(PalGroupCryptlexLicenses)
            Localizer.SetGroupWarningToolTip(PalGroupCryptlexLicenses)
        End If

    End Sub

    Public ReadOnly Property SelectedLicenseSystem As LicenseSystem
        Get
            ' A list counts as selected only when exactly one of its items is checked. The list
            ' tested first wins, and if neither list has exactly one check the result is None.
            If DXCheckedListCryptlexLicenses.CheckedItemsCount = 1 Then
                Return LicenseSystem.Cryptlex
            ElseIf DXCheckedListLicenses.CheckedItemsCount = 1 Then
                Return LicenseSystem.PalFlex
            Else
                Return LicenseSystem.None
            End If
        End Get
    End Property

    ''' <summary>
    ''' If there is a selection, returns the index of the selected item in the list of the
    ''' selected license system.  If there is no selected item, returns -1.
    ''' </summary>
    Public ReadOnly Property SelectedLicenseIndex As Integer
        Get
            Select Case SelectedLicenseSystem
                Case LicenseSystem.PalFlex
                    ' CheckedIndices(0) is safe here because SelectedLicenseSystem has just
                    ' confirmed that this list has exactly one checked item. The index is the
                    ' position in the description sequence given to ConfigureDialog.
                    Return DXCheckedListLicenses.CheckedIndices.Item(0)
                Case LicenseSystem.Cryptlex
                    Return DXCheckedListCryptlexLicenses.CheckedIndices.Item(0)
                Case Else
                    Return -1
            End Select
        End Get
    End Property 'SelectedLicenseIndex


#Region "Overrides"

    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        g_Context.DisplayHelp()
    End Sub

    ''' <summary>
    ''' Setting DialogResult closes a modal form. The selection is not checked here, so callers must
    ''' handle None and -1.
    ''' </summary>
    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As EventArgs)
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub

#End Region 'Overrides

#Region "Events"

    Public Event InitialUpdate()

    Private Sub TimerFirstUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerFirstUpdate.Tick
        ' Disabling the timer before raising the event makes InitialUpdate fire once per timer
        ' start, even if the handler runs long.
        TimerFirstUpdate.Enabled = False
        RaiseEvent InitialUpdate()
    End Sub


    Public Event ShowNetworkConnectionsDialog()

    Private Sub ToolsMenu_ManageNetworkServerConnections_ItemClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent ShowNetworkConnectionsDialog()
    End Sub

    Public Event RefreshRequested()

    Private Sub ToolsMenu_Refresh_ItemClick(ByVal sender As Object, ByVal e As EventArgs)
        RaiseEvent RefreshRequested()
    End Sub

#End Region 'Events

#Region "Checkboxes Modeled on RadioButtonList"

    Private m_PreventEvents As Boolean

    ''' <summary>
    ''' ItemChecking fires before the change, so an OldValue of Checked means the user is trying to
    ''' uncheck.
    ''' </summary>
    Private Sub DXCheckedListLicenses_ItemChecking(sender As Object, e As ItemCheckingEventArgs) Handles DXCheckedListLicenses.ItemChecking
        If Not m_PreventEvents Then
            If e.OldValue = CheckState.Checked Then
                'Assert: User clicked on a checked item.  Disallow this to avoid all uncheck conditions.
                e.Cancel = True
            Else
                'Assert: User clicked on an enabled and unchecked item.  Uncheck any other controls and allow the check.
                m_PreventEvents = True
                ' While the flag is set, SetItemChecked on the other list raises that list's
                ' ItemChecking. Without the flag, that handler would see OldValue Checked and
                ' cancel the very uncheck being made here.
                ClearCheckMarks(DXCheckedListCryptlexLicenses)
                m_PreventEvents = False
            End If
        End If
    End Sub

    Private Sub DXCheckedListCryptlexLicenses_ItemChecking(sender As Object, e As ItemCheckingEventArgs) Handles DXCheckedListCryptlexLicenses.ItemChecking
        If Not m_PreventEvents Then
            If e.OldValue = CheckState.Checked Then
                'Assert: User clicked on a checked item.  Disallow this to avoid all uncheck conditions.
                e.Cancel = True
            Else
                'Assert: User clicked on an enabled and unchecked item.  Uncheck any other controls and allow the check.
                m_PreventEvents = True
                ClearCheckMarks(DXCheckedListLicenses)
                m_PreventEvents = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Unchecks every item in the given list. Any exception from the loop is swallowed, so it never
    ''' reaches the checking handler that called it.
    ''' </summary>
    Private Sub ClearCheckMarks(theList As CheckedListBoxControl)

        Try
            For Each index As Integer In theList.CheckedIndices
                theList.SetItemChecked(index, False)
            Next
        Catch
        End Try

    End Sub

#End Region 'Checkboxes Modeled on RadioButtonList

#Region "Word Wrap"

    ''' <summary>
    ''' While m_PreventEvents is set, the measuring is skipped and the item keeps its default
    ''' height.
    ''' </summary>
    Private Sub DXCheckedListLicenses_MeasureItem(sender As Object, e As MeasureItemEventArgs) Handles DXCheckedListLicenses.MeasureItem
        If Not m_PreventEvents Then _
          CheckedList_MeasureItem_Shared(sender, e)
    End Sub
    Private Sub DXCheckedListCryptlexLicenses_MeasureItem(sender As Object, e As MeasureItemEventArgs) Handles DXCheckedListCryptlexLicenses.MeasureItem
        If Not m_PreventEvents Then _
          CheckedList_MeasureItem_Shared(sender, e)
    End Sub

    ''' <summary>
    ''' Gives an item two lines of height when its label contains a CR+LF line break. For example, a
    ''' default height of 18 becomes 36. A label with several breaks is still only doubled once.
    ''' Indexes outside the list are ignored.
    ''' </summary>
    Private Sub CheckedList_MeasureItem_Shared(sender As Object, e As MeasureItemEventArgs)
        Dim theList As CheckedListBoxControl = sender
        If e.Index >= 0 And e.Index < theList.ItemCount Then
            Dim label As String = theList.Items(e.Index).Value?.ToString
            If label IsNot Nothing AndAlso label.Contains(ControlChars.NewLine) Then
                e.ItemHeight *= 2
            End If
        End If
    End Sub
#End Region 'Word Wrap

End Class
