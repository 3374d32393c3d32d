' Implements a dialog in which the user edits the column settings of a table: visibility, caption,
' and a Display mode of Standard, Fixed or Grouped, optionally combined with Merged. Each field is
' one row of an unbound DevExpress grid. SetDialogState clones the caller's field collection,
' builds the grid on first use and sizes the unbound source to the field count.
' CustomUnboundColumnData then reads and writes that clone row by row, and GetDialogState copies
' the edited values back by field name into the caller's collection. The LPercentile and
' UPercentile captions are edited as percentages, with the upper one checked against the lower
' one, and OK and Set-as-defaults only go ahead when Validate passes. Help and both defaults
' actions are raised as events for the owner to handle.
Imports DevExpress.Data
Imports DevExpress.Data.Helpers
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Win
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Galvator.DT.Core
Imports System.ComponentModel
Imports Galvator.DT.Skins

Public Class TableSettingsDialog
    Inherits GalvatorDialog
    Implements ITableSettingsDialog

    ''' <summary>
    ''' Values are used as indexes into the Display combo's items, so their order must match the
    ''' order the items are added: Standard 0, Fixed 1, Grouped 2, Merged 3. The literal 3 in the
    ''' combo handlers is the Merged item.
    ''' </summary>
    Public Enum FieldProperty
        Standard
        Fixed
        Grouped
        Merged
    End Enum

#Region "  Data Members  "

    ''' <summary>
    ''' Working copy cloned in SetDialogState. A grid row's list-source index is also its index
    ''' here, so every grid handler assumes SetDialogState has already run.
    ''' </summary>
    Private m_TableFields As PalFieldInfoCollection
    ''' <summary>
    ''' Created in ApplyCustomizationsToGridView. They validate the two percentile captions both
    ''' when drawing cells and in Validate.
    ''' </summary>
    Private m_TxtMgrLPercentile As DisplayTextManager
    Private m_TxtMgrUPercentile As DisplayTextManager
    ''' <summary>
    ''' Captions as they stood when SetDialogState ran. CustomDrawCell italicises a percentile
    ''' caption whose displayed text differs from these. They stay Nothing when the field is absent.
    ''' </summary>
    Private m_OldLPercentile As String
    Private m_OldUPercentile As String

#End Region

    ''' <summary>
    ''' The dialog does not store, reset or show anything itself for these; the owner responds to
    ''' the events.
    ''' </summary>
    Public Event SetAsDefaults() Implements ITableSettingsDialog.SetAsDefaults
    Public Event ResetToDefaults() Implements ITableSettingsDialog.ResetToDefaults
    Public Event DisplayHelp() Implements ITableSettingsDialog.DisplayHelp

#Region "  Public Methods  "

    ''' <summary>
    ''' Localises the caption and group text, then builds the Defaults drop-down with two items
    ''' whose handlers raise SetAsDefaults and ResetToDefaults.
    ''' </summary>
    Public Sub New(ByVal p_Context As WinFormsProductContext)
        MyBase.New(p_Context)

        Me.InitializeComponent()

        Me.Text = Me.Localizer.WindowCaption()
        Me.PalGroupMain.Text = Me.Localizer.ControlText(Me.PalGroupMain)

        ' Set up Default button menu
        Dim l_DefaultsMenu = New DXPopupMenu()
        With l_DefaultsMenu
            .Items.Clear()
            .Items.Add(New DXMenuItem(Me.Context.CommonString(CommonString.SetAsDefaults), AddressOf Me.DXMenuItemSetDefaults_Click))
            .Items.Add(New DXMenuItem(Me.Context.CommonString(CommonString.ResetToDefaults), AddressOf Me.DXMenuItemResetDefaults_Click))
        End With
        Me.InitializeStandardDropDownButton(Me.DXDropDownButtonDefaults, StandardDropDownButton.Settings, l_DefaultsMenu)
    End Sub

    ''' <summary>
    ''' Edits go to a clone, so the caller's collection is untouched until GetDialogState copies
    ''' values back. Cancelling therefore discards all changes.
    ''' </summary>
    Public Sub SetDialogState(ByVal p_TableFields As PalFieldInfoCollection) Implements ITableSettingsDialog.SetDialogState
        ' Isolate the object, from the data at hand
        m_TableFields = CType(p_TableFields.Clone, PalFieldInfoCollection)

        ' The name indexer returns Nothing for a missing field, so a table without percentile
        ' fields leaves the old captions unset.
        If m_TableFields("LPercentile") IsNot Nothing Then
            m_OldLPercentile = m_TableFields("LPercentile").Caption
        End If

        If m_TableFields("UPercentile") IsNot Nothing Then
            m_OldUPercentile = m_TableFields("UPercentile").Caption
        End If

        ' Note that the call to apply the gridview's settings is made inside the BeginUpdate()/EndUpdate() statements so the UnboundSource's rowcount will set
        ' will change with the control locked.  Without the Lock, the RowCount is initialised in the Loaded event handler when its too early to read the properties
        ' which are written to the layout file.
        With Me.DXGridViewSettings
            .BeginUpdate()
            Try
                ' The columns, editors and unbound source are only set up while the view has no
                ' data source, so later calls reuse them and only reset the row count.
                If .DataSource Is Nothing Then
                    ApplyCustomizationsToGridView(DXGridViewSettings)
                End If
                ' The row count equals the field count, so list-source row index i maps to
                ' m_TableFields(i) in the unbound-data, filter and editor handlers.
                TryCast(.GridControl.DataSource, UnboundSource).SetRowCount(Me.m_TableFields.Count)
            Finally
                .EndUpdate()
            End Try
            ' Best fit runs after EndUpdate so it measures the loaded rows. RefreshData then
            ' re-reads every unbound value from the new working copy.
            DXGridUtil.ApplyBestFit(Me.DXGridViewSettings, GridBestFitMode.Fast, -1, .VisibleColumns.Last.FieldName, 0, 400)
            .RefreshData()
        End With

        ' The group caption embeds the table's caption. A non-empty Note turns on the warning
        ' marker and becomes its tooltip.
        Me.PalGroupMain.Text = Me.Localizer.ControlText(Me.PalGroupMain, , Me.m_TableFields.Caption())
        Me.PalGroupMain.ShowWarning = Not String.IsNullOrEmpty(Me.m_TableFields.Note)
        Me.PalGroupMain.ShowWarningTooltip.Text = Me.m_TableFields.Note
    End Sub

    ''' <summary>
    ''' Matches fields by Name and changes the items of p_TableFields in place; the reference itself
    ''' is never reassigned. Each name in the working copy must exist in p_TableFields, and only the
    ''' six properties below are copied.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_TableFields As PalFieldInfoCollection) Implements ITableSettingsDialog.GetDialogState
        ' Copy data out of dialog into caller's reference to the table field definitions
        For Each l_FieldInfo In Me.m_TableFields
            With l_FieldInfo
                Dim l_Field = (From x In p_TableFields Where x.Name = l_FieldInfo.Name).FirstOrDefault
                l_Field.Caption = l_FieldInfo.Caption
                l_Field.Visible = l_FieldInfo.Visible

                ' Other properties are edited by settings controls on the form
                l_Field.IsFixed = l_FieldInfo.IsFixed()
                l_Field.GroupEnabled = l_FieldInfo.GroupEnabled
                l_Field.AllowMerge = l_FieldInfo.AllowMerge
                l_Field.MergeEnabled = l_FieldInfo.MergeEnabled()
            End With
        Next
    End Sub

#End Region
#Region "  Private Methods  "

    ''' <summary>
    ''' Walks fields in data order, converting each data index to a row handle for the grid. Only
    ''' the two percentile rows are checked, and the first failure returns False.
    ''' </summary>
    Private Function Validate() As Boolean
        ' Validate the captions are properly formatted. Pass the caption for the LPercentile (start of range)
        ' as a parameter, so that the range validation will check that the UPercentile (End of range) is not 
        ' less than the start of the range.

        Dim l_Ident = Me.DXGridViewSettings.Columns("Caption").Caption
        For i As Integer = 0 To Me.m_TableFields.Count - 1
            Dim l_RowHandle As Integer = Me.DXGridViewSettings.GetRowHandle(i)

            If Me.m_TableFields(i).Name.Equals("LPercentile") Then
                If Not (Me.m_TxtMgrLPercentile.ValidateInteractive_GridItem(Nothing, Me.DXGridViewSettings, "Caption", l_RowHandle,
                                                                            Nothing, TextManagerComparisonCriteria.None, True, Nothing)) Then Return False
            ElseIf Me.m_TableFields(i).Name.Equals("UPercentile") Then
                Dim l_LPercentileCaption = Me.m_TableFields("LPercentile").Caption
                If Not (Me.m_TxtMgrUPercentile.ValidateInteractive_GridItem(Nothing, Me.DXGridViewSettings, "Caption", l_RowHandle, Nothing,
                                                                            TextManagerComparisonCriteria.None, True, l_LPercentileCaption)) Then Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Builds the four unbound columns and registers the editors under fixed names.
    ''' CustomRowCellEdit finds them by those same names, so a rename here must be matched there.
    ''' </summary>
    Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As GridView)
        With p_GridView
            ' Set up base grid settings
            DXGridUtil.ApplyGridViewDefaults(p_GridView, True, True, True, True)

            ' Data handling
            DXGridUtil.AttachUnboundSource(p_GridView)

            ' Set up grid control options here
            .OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
            .FocusRectStyle = DrawFocusRectStyle.CellFocus
            .OptionsBehavior.EditingMode = GridEditingMode.Default
            .OptionsBehavior.EditorShowMode = EditorShowMode.MouseDown
            .OptionsEditForm.ActionOnModifiedRowChange = EditFormModifiedAction.Cancel

            ' Setup the columns of info we will edit
            .GridControl.ForceInitialize()
            .Columns.Clear()

            Dim l_Fields As New PalFieldInfoCollection(Me.Name, Me.Text)
            With l_Fields
                ' Visible gets no localised caption and cannot be resized. Description is the only
                ' column not editable by the user.
                .Add(New PalFieldInfo("Visible") With {.AllowEdit = True, .IsFixed = True, .AllowResize = False, .HeaderHorzAlignment = PalFieldHorzAlignment.Center})
                .Add(New PalFieldInfo("Display") With {.Caption = Me.Localizer.GridColumnHeader(Me.DXTableSettings, "Display"), .AllowEdit = True, .IsFixed = True})
                .Add(New PalFieldInfo("Caption") With {.Caption = Me.Localizer.GridColumnHeader(Me.DXTableSettings, "Caption"), .AllowEdit = True, .IsFixed = True})
                .Add(New PalFieldInfo("Description") With {.Caption = Me.Localizer.GridColumnHeader(Me.DXTableSettings, "Description"), .AllowEdit = False,
                                                           .HeaderHorzAlignment = PalFieldHorzAlignment.Near, .CellHorzAlignment = PalFieldHorzAlignment.Near})
            End With

            ' apply column settings
            For Each i As PalFieldInfo In l_Fields
                DXGridUtil.AddUnboundGridColumn(p_GridView, i, True)
            Next i

            ' Add points sets to the gridcontrol data repositories
            Dim l_TxtEditDoubleLPercentile As New RepositoryItemTextEdit With {.Name = "DXTextLPercentile"}
            ' Both editors require percent input. For the upper editor, the LPercentile manager
            ' itself is passed where the lower editor takes a number, which ties its check to the
            ' lower value.
            Me.m_TxtMgrLPercentile = New DisplayTextManager(l_TxtEditDoubleLPercentile)
            Me.m_TxtMgrLPercentile.ConfigureDoubleField(Context, Me.Localizer.ValidationName(l_TxtEditDoubleLPercentile.Name), TextManagerPercentSupport.RequirePercent,
                                                        0, 1, True, True, Double.NaN, Double.NaN)
            .GridControl.RepositoryItems.Add(l_TxtEditDoubleLPercentile)

            Dim l_TxtEditDoubleUPercentile As New RepositoryItemTextEdit With {.Name = "DXTextUPercentile"}
            Me.m_TxtMgrUPercentile = New DisplayTextManager(l_TxtEditDoubleUPercentile)
            Me.m_TxtMgrUPercentile.ConfigureDoubleField(Context, Me.Localizer.ValidationName(l_TxtEditDoubleUPercentile.Name), TextManagerPercentSupport.RequirePercent,
                                                        Me.m_TxtMgrLPercentile, 1, True, True, 0, 1)
            .GridControl.RepositoryItems.Add(l_TxtEditDoubleUPercentile)

            Dim l_CheckVisible As New RepositoryItemCheckEdit With {.Name = "DXCheckVisible"}
            .GridControl.RepositoryItems.Add(l_CheckVisible)

            Dim l_ComboDisplay As New RepositoryItemCheckedComboBoxEdit With {.Name = "DXComboDisplay"}
            With l_ComboDisplay
                ' Captured by the ItemCheck lambda to stop re-entry, since setting CheckState
                ' inside the handler raises ItemCheck again.
                Dim l_Updating As Boolean
                .TextEditStyle = TextEditStyles.DisableTextEditor
                .SeparatorChar = ";"c
                .AllowMultiSelect = True
                .SelectAllItemVisible = False
                .ShowButtons = False
                .ShowPopupCloseButton = False
                .PopupSizeable = False
                .PopupWidthMode = PopupWidthMode.UseEditorWidth
                .ShowToolTipForTrimmedText = DefaultBoolean.True
                .Items.Add(Localizer.ComboBoxItem("DXTableSettings_DisplayCombo", "Standard"))
                .Items.Add(Localizer.ComboBoxItem("DXTableSettings_DisplayCombo", "Fixed"))
                .Items.Add(Localizer.ComboBoxItem("DXTableSettings_DisplayCombo", "Grouped"))
                .Items.Add(Localizer.ComboBoxItem("DXTableSettings_DisplayCombo", "Merged"))

                ' Keep a single base display choice checked, leaving the [Merged] item as it stands
                Dim l_ItemCheck = Sub(sender As Object, e As DevExpress.XtraEditors.Controls.ItemCheckEventArgs)
                                      If Not l_Updating AndAlso e.Index <> 3 Then
                                          l_Updating = True
                                          Dim l_List = CType(sender, CheckedListBoxControl)
                                          Dim l_MergedState = l_List.Items(3).CheckState
                                          l_List.UnCheckAll()
                                          l_List.Items(e.Index).CheckState = CheckState.Checked
                                          l_List.Items(3).CheckState = l_MergedState
                                          l_Updating = False
                                      End If
                                  End Sub

                ' The popup opens many times on one shared editor. The handler is removed before
                ' it is added, so ItemCheck stays attached exactly once. The list is found by its
                ' fixed position among the popup window's controls.
                AddHandler .Popup,
                    Sub(s, e)
                        ' Get the list control from the popup container...
                        Dim l_Popup = CType(s, IPopupControl)
                        Dim l_CheckedList = CType(l_Popup.PopupWindow.Controls.Item(3).Controls.Item(0), CheckedListBoxControl)
                        If l_CheckedList IsNot Nothing Then
                            RemoveHandler l_CheckedList.ItemCheck, l_ItemCheck
                            AddHandler l_CheckedList.ItemCheck, l_ItemCheck
                        End If
                        l_Popup.PopupWindow.Width = CInt(l_CheckedList.Width / 2)
                    End Sub

                ' Draw a line above the [Merged] combo box item to indicate separation from the base property class
                AddHandler .DrawListBoxItem, Sub(s, e)
                                                 If e.Index <> 3 Then Exit Sub

                                                 e.DefaultDraw()
                                                 Dim x1 = New Point(e.Bounds.Left, e.Bounds.Top)
                                                 Dim x2 = New Point(e.Bounds.Right, e.Bounds.Top)
                                                 e.Cache.Graphics.DrawLine((e.Cache.GetPen(Color.LightGray)), x1, x2)
                                                 e.Handled = True
                                             End Sub
            End With
            .GridControl.RepositoryItems.Add(l_ComboDisplay)
        End With
    End Sub

#End Region
#Region "  Event Handlers  "

    ''' <summary>
    ''' The base handling runs first, then the owner is asked to show help.
    ''' </summary>
    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        RaiseEvent DisplayHelp()
    End Sub

    ''' <summary>
    ''' Setting DialogResult to None keeps the dialog open when a percentile caption fails
    ''' validation.
    ''' </summary>
    Protected Overrides Sub OnOKClick(ByVal sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        Me.DialogResult = If(Me.Validate(), DialogResult.OK, DialogResult.None)
    End Sub

    ''' <summary>
    ''' Defaults can only be stored from valid captions. Reset needs no validation and is raised
    ''' straight away.
    ''' </summary>
    Private Sub DXMenuItemSetDefaults_Click(sender As Object, e As EventArgs)
        If Me.Validate() Then RaiseEvent SetAsDefaults()
    End Sub

    Private Sub DXMenuItemResetDefaults_Click(sender As Object, e As EventArgs)
        RaiseEvent ResetToDefaults()
    End Sub

    ''' <summary>
    ''' e.ListSourceRowIndex indexes m_TableFields directly, so filtering or sorting the grid does
    ''' not change which field a row edits.
    ''' </summary>
    Private Sub DXGridViewSettings_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewSettings.CustomUnboundColumnData
        Dim l_ColumnName As String = e.Column.FieldName
        Dim l_Field As PalFieldInfo = Me.m_TableFields(e.ListSourceRowIndex)
        If e.IsGetData Then
            Select Case l_ColumnName
                Case "Visible"
                    ' A row that cannot be shown or hidden gets no value, and its checkbox editor
                    ' is not assigned in CustomRowCellEdit.
                    If Not l_Field.AllowShowHide Then Return    ' Value will not change
                    e.Value = l_Field.Visible

                Case "Caption"
                    e.Value = l_Field.Caption()

                Case "Description"
                    e.Value = l_Field.Note

                ' The text is built with the combo's ';' separator so the checked-combo editor can
                ' mark its items. Grouped replaces the base word. Example: IsFixed True,
                ' GroupEnabled False, MergeEnabled True gives "Fixed; Merged". Adding GroupEnabled
                ' True gives "Grouped; Merged".
                Case "Display"
                    ' Combines IsFixed, GroupEnabled and MergeEnabled.
                    Dim l_ListText As String = If(l_Field.IsFixed, Localizer.ComboBoxItem("DXTableSettings_DisplayCombo", "Fixed"),
                                                  Localizer.ComboBoxItem("DXTableSettings_DisplayCombo", "Standard"))
                    l_ListText = If(l_Field.GroupEnabled, Localizer.ComboBoxItem("DXTableSettings_DisplayCombo", "Grouped"), l_ListText)
                    l_ListText = If(l_Field.MergeEnabled, l_ListText & "; " & Localizer.ComboBoxItem("DXTableSettings_DisplayCombo", "Merged"), l_ListText)
                    e.Value = l_ListText

                Case Else
                    Return      ' Unhandled column, exit immediately
            End Select

        ElseIf e.IsSetData AndAlso e.Value IsNot Nothing Then
            Select Case l_ColumnName
                Case "Visible"
                    If l_Field.AllowShowHide Then l_Field.Visible = DirectCast(e.Value, Boolean)

                Case "Caption"              ' Value changed in text style, update values
                    l_Field.Caption = e.Value.ToString()

                ' Reads the check states from the active editor rather than e.Value. IsFixed
                ' changes only when Standard or Fixed is checked. With Grouped checked alone,
                ' IsFixed keeps its prior value and GroupEnabled becomes True.
                Case "Display"              ' Value changed in combo style, complex bit mask
                    Dim l_ComboBox = TryCast(TryCast((CType(sender, GridView)).ActiveEditor, CheckedComboBoxEdit), CheckedComboBoxEdit)
                    If l_ComboBox.Properties.Items(FieldProperty.Standard).CheckState = CheckState.Checked Then l_Field.IsFixed = False
                    If l_ComboBox.Properties.Items(FieldProperty.Fixed).CheckState = CheckState.Checked Then l_Field.IsFixed = True
                    l_Field.GroupEnabled = (l_ComboBox.Properties.Items(FieldProperty.Grouped).CheckState = CheckState.Checked)
                    l_Field.MergeEnabled = (l_ComboBox.Properties.Items(FieldProperty.Merged).CheckState = CheckState.Checked)

                ' Description is defined with AllowEdit False. A set on it only re-fits the column
                ' width.
                Case "Description"
                    e.Column.BestFit()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Works only on percentile caption cells: bold always, italic once changed since
    ''' SetDialogState, and validated on every draw so the error icon follows the text as typed.
    ''' </summary>
    Private Sub DXGridViewSettings_CustomDrawCell(sender As Object, e As RowCellCustomDrawEventArgs) Handles DXGridViewSettings.CustomDrawCell
        If e.Column.FieldName <> "Caption" Then Exit Sub

        ' Get the data index of this cell given the visual row handle of the cell's location
        Dim index As Integer = CType(sender, GridView).GetDataSourceRowIndex(e.RowHandle)

        ' If the row is one that you need to process
        If Me.m_TableFields(index).Name.EndsWith("Percentile") Then
            e.Appearance.Font = e.Cache.GetFont(e.Appearance.Font, FontStyle.Bold)

            ' Now do the individual percentile edit checks for changes and Range checking
            Dim l_ErrorText As String = Nothing
            If Me.m_TableFields(index).Name.Equals("LPercentile") Then
                If e.DisplayText <> Me.m_OldLPercentile Then e.Appearance.FontStyleDelta = FontStyle.Italic
                Me.m_TxtMgrLPercentile.Validate(Nothing, l_ErrorText, e.DisplayText)
            ElseIf Me.m_TableFields(index).Name.Equals("UPercentile") Then
                If e.DisplayText <> Me.m_OldUPercentile Then e.Appearance.FontStyleDelta = FontStyle.Italic
                ' The upper value is checked against the current lower caption, so editing
                ' LPercentile can flag or clear an error on the UPercentile row at its next draw.
                Dim l_LowerCaption = Me.m_TableFields("LPercentile").Caption
                Me.m_TxtMgrUPercentile.Validate(Nothing, l_ErrorText, e.DisplayText, , , l_LowerCaption)
            End If

            ' The error is set on the cell's editor view info. CalcViewInfo recomputes its layout
            ' so the icon shows in this same paint pass.
            Dim l_ViewInfo = CType(CType(e.Cell, GridCellInfo).ViewInfo, BaseEditViewInfo)
            DXGridUtil.SetErrorOnGridViewCell(l_ViewInfo, l_ErrorText)

            ' Redraw the error notifier in this cell
            l_ViewInfo.CalcViewInfo(e.Cache.Graphics)
        End If
    End Sub

    ''' <summary>
    ''' Assigns per-row editors from the named repository items. Rows that fall through keep the
    ''' column's default editor.
    ''' </summary>
    Private Sub DXGridViewSettings_CustomRowCellEdit(sender As Object, e As CustomRowCellEditEventArgs) Handles DXGridViewSettings.CustomRowCellEdit
        If e.Column Is Nothing Then Exit Sub

        'If this code is called more than once in the same instance, it displays shared CheckBox editor settings assigned by the previous call.
        Dim l_GridView As GridView = CType(sender, GridView)
        Dim DataIndex As Integer = l_GridView.GetDataSourceRowIndex(e.RowHandle)
        Dim l_ColumnName As String = e.Column.FieldName

        Select Case l_ColumnName
            Case "Visible"
                If Not Me.m_TableFields(DataIndex).AllowShowHide Then Exit Sub
                e.RepositoryItem = DXRepositoryItemUtil.GetRepositoryItemByName(l_GridView.GridControl.RepositoryItems, "DXCheckVisible")

            Case "Display"
                ' The combo repository item is shared by all rows, so enabling Grouped or Merged
                ' changes it for every row. It is only adjusted for the focused row, where the
                ' popup opens.
                e.RepositoryItem = DXRepositoryItemUtil.GetRepositoryItemByName(l_GridView.GridControl.RepositoryItems, "DXComboDisplay")

                ' the ActiveEditor for a grid shows the last selected focused row only. Other
                ' rows are drawn with the grid's inherent style when unfocused (even if they are
                ' being edited below the user's mouse cursor).
                If e.RowHandle <> l_GridView.FocusedRowHandle Then Exit Sub

                Dim l_ComboBox As RepositoryItemCheckedComboBoxEdit = CType(e.RepositoryItem, RepositoryItemCheckedComboBoxEdit)

                ' Items are enabled from the focused field's AllowGroup and AllowMerge, so a field
                ' cannot turn on grouping or merging it does not allow.
                l_ComboBox.Items(FieldProperty.Grouped).Enabled = Me.m_TableFields(DataIndex).AllowGroup
                l_ComboBox.Items(FieldProperty.Merged).Enabled = Me.m_TableFields(DataIndex).AllowMerge

            ' Only the two percentile rows get the percent editors. Other captions keep the
            ' default editor, and ShowingEditor stops them from being edited.
            Case "Caption"
                Dim l_Field As PalFieldInfo = Me.m_TableFields(DataIndex)
                If l_Field.Name.Equals("LPercentile") Then
                    e.RepositoryItem = DXRepositoryItemUtil.GetRepositoryItemByName(l_GridView.GridControl.RepositoryItems, "DXTextLPercentile")
                ElseIf l_Field.Name.Equals("UPercentile") Then
                    e.RepositoryItem = DXRepositoryItemUtil.GetRepositoryItemByName(l_GridView.GridControl.RepositoryItems, "DXTextUPercentile")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Cancelling here blocks the editor before it opens: captions are editable only for fields
    ''' whose name ends in "Percentile", and Visible only where AllowShowHide is set.
    ''' </summary>
    Private Sub DXGridViewSettings_ShowingEditor(sender As Object, e As CancelEventArgs) Handles DXGridViewSettings.ShowingEditor
        Dim l_GridView As GridView = CType(sender, GridView)
        Select Case l_GridView.FocusedColumn.FieldName
            Case "Caption"
                If Not Me.m_TableFields(l_GridView.GetFocusedDataSourceRowIndex).Name.EndsWith("Percentile") Then
                    e.Cancel = True
                End If

            Case "Visible"
                If Not Me.m_TableFields(l_GridView.GetFocusedDataSourceRowIndex).AllowShowHide Then
                    e.Cancel = True
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Fields without AllowCustomization are hidden from view but stay in m_TableFields. Handled
    ''' skips the grid's own filtering for every row.
    ''' </summary>
    Private Sub DXGridViewSettings_CustomRowFilter(sender As Object, e As RowFilterEventArgs) Handles DXGridViewSettings.CustomRowFilter
        ' Return true to display a visual row, false for no display, corresponding to editable fields defined in class
        ' Note that visual row handles are different to data (control) row handles.
        e.Visible = Me.m_TableFields(e.ListSourceRow).AllowCustomization
        e.Handled = True
    End Sub

#End Region

End Class
