' Shows an editable, ordered list of simulated result references (curves) in a grid and returns
' the list in the order the grid displays it. The grid is unbound: m_CurveSources is the only
' store, UpdateDialog sets the grid's row count to match it, and CustomUnboundColumnData fills
' each cell from it by source row index. Add, insert, delete, move and reorder all edit
' m_CurveSources first and then call UpdateDialog with the focus and selection to restore. New
' references come from whoever handles QueryModelReferences. m_PreventEvents stops the selection
' handler from re-entering UpdateDialog while the grid is being rebuilt.
Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Public Class SummaryGraphManagerDialog
    Inherits BaseResultsDialog
    Implements ISummaryGraphManagerDialog

    ''' <summary>
    ''' Upper limit on the list length. The constructor replaces this default, and every path that
    ''' adds curves checks against it.
    ''' </summary>
    Private m_MaxNumCurves As Integer = 500
    ''' <summary>
    ''' The list the grid rows map to through their source row index. Row handles and source indexes
    ''' match except while a sort is applied during ReorderCurves.
    ''' </summary>
    Private m_CurveSources As List(Of SimulatedResultReference)
    ''' <summary>
    ''' Set while code changes the grid itself, so that the SelectionChanged events it raises do not
    ''' call UpdateDialog again.
    ''' </summary>
    Private m_PreventEvents As Boolean = False

    Private Event QueryModelReferences As ISummaryGraphManagerDialog.QueryModelReferencesEventHandler Implements ISummaryGraphManagerDialog.QueryModelReferences

    Public Sub New(p_Context As RiskContext, p_MaxNumCurves As Integer)
        MyBase.New(p_Context)

        InitializeComponent()

        ' Overrides the field default before anything reads the limit.
        m_MaxNumCurves = p_MaxNumCurves

        ApplySVGButtonImage(CType(DXDropButtonAdd, SimpleButton).ImageOptions, SVGButtonImage.List, 16)
        ApplySVGButtonImage(DXButtonDelete.ImageOptions, SVGButtonImage.Delete, 16)
        ApplySVGButtonImage(DXButtonMoveUp.ImageOptions, SVGButtonImage.ArrowUp, 16)
        ApplySVGButtonImage(DXButtonMoveDown.ImageOptions, SVGButtonImage.ArrowDown, 16)

        Localizer.SetWindowCaption()
        Localizer.SetControlText(PalGroupCurves)
        Localizer.SetControlTooltip(DXDropButtonAdd)
        Localizer.SetControlTooltip(DXButtonDelete)
        Localizer.SetControlTooltip(DXButtonMoveUp)
        Localizer.SetControlTooltip(DXButtonMoveDown)
        ' The Add drop button offers append only. Insert at the focused row is available only from
        ' the grid's context menu.
        Dim popupMenu_Append As New DXPopupMenu()
        popupMenu_Append.Items.Add(New DXMenuItem(Localizer.MenuItemText(DXDropButtonAdd, "AppendOutputs"), AddressOf Menu_AppendOutputs))
        popupMenu_Append.Items.Add(New DXMenuItem(Localizer.MenuItemText(DXDropButtonAdd, "AppendInputs"), AddressOf Menu_AppendInputs))
        DXDropButtonAdd.DropDownControl = popupMenu_Append

    End Sub

    ''' <summary>
    ''' Copies the caller's list rather than keeping it and stops at the limit. For example, with a
    ''' limit of 500, a 600-item list keeps its first 500 entries. The grid is set up with events
    ''' suppressed, and UpdateDialog then sizes it and sets the button states.
    ''' </summary>
    Public Sub SetDialogState(ByRef p_CurveSources As List(Of SimulatedResultReference)) Implements ISummaryGraphManagerDialog.SetDialogState
        m_PreventEvents = True
        m_CurveSources = New List(Of SimulatedResultReference)
        For Each curveSource As SimulatedResultReference In p_CurveSources
            If m_CurveSources.Count >= m_MaxNumCurves Then Exit For
            m_CurveSources.Add(curveSource)
        Next
        DXGridViewCurves_Initialize()
        m_PreventEvents = False
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Returns the curves in displayed order, built from a new list, so the caller never receives
    ''' m_CurveSources itself.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_CurveSources As List(Of SimulatedResultReference)) Implements ISummaryGraphManagerDialog.GetDialogState
        p_CurveSources = GetCurvesAsDisplayed()
    End Sub

    ''' <summary>
    ''' OK is refused when the list is empty. A message is shown and False keeps the dialog open.
    ''' </summary>
    Private Function Validate() As Boolean
        If m_CurveSources.Count = 0 Then
            Context.DisplayFormMessage(Me, Localizer.Message("AtLeastOneResultIsRequired"))
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Resizes the unbound source to the list length and refreshes the grid, which pulls every cell
    ''' again through CustomUnboundColumnData. Focus and selection are then restored when given.
    ''' Without a selection argument, the grid's current selection drives the button states.
    ''' </summary>
    Private Sub UpdateDialog(Optional p_FocusedRow As Integer = -1, Optional p_SelectedRows As IEnumerable(Of Integer) = Nothing)
        m_PreventEvents = True

        Dim rowCount As Integer
        Dim gridView As GridView = DXGridViewCurves
        ' BeginUpdate/EndUpdate around the row count, focus and selection changes makes them
        ' redraw once, and m_PreventEvents keeps the selection changes from re-entering this
        ' method.
        gridView.BeginUpdate()
        Dim unboundSource As UnboundSource = gridView.GridControl.DataSource
        unboundSource.SetRowCount(m_CurveSources.Count)
        gridView.RefreshData()
        If p_FocusedRow >= 0 Then gridView.FocusedRowHandle = p_FocusedRow
        If p_SelectedRows IsNot Nothing AndAlso p_SelectedRows.Count > 0 Then
            gridView.ClearSelection()
            For Each rowhandle As Integer In p_SelectedRows
                gridView.SelectRow(rowhandle)
            Next
        Else
            p_SelectedRows = gridView.GetSelectedRows()
        End If
        gridView.EndUpdate()
        gridView = Nothing
        rowCount = m_CurveSources.Count
        ' These enable rules match the ones PopupMenuShowing computes for the context menu. Move
        ' up needs the first selected row to be below row 0, and move down needs the last one to
        ' be above the final row.
        DXDropButtonAdd.Enabled = rowCount < m_MaxNumCurves
        DXButtonDelete.Enabled = rowCount > 0 And p_SelectedRows.Count > 0
        DXButtonMoveUp.Enabled = rowCount > 0 And p_SelectedRows.FirstOrDefault > 0
        DXButtonMoveDown.Enabled = rowCount > 0 And p_SelectedRows.LastOrDefault < rowCount - 1

        m_PreventEvents = False
    End Sub

    ''' <summary>
    ''' Returns text for the two curve types. Any other type gives an empty cell.
    ''' </summary>
    Private Function CurveTypeDescription(p_ReferenceType As SimulatedResultReferenceType) As String
        Select Case p_ReferenceType
            Case SimulatedResultReferenceType.SimulatedOutput : Return Localizer.MiscText("CurveDescriptionOutput")
            Case SimulatedResultReferenceType.SimulatedInput : Return Localizer.MiscText("CurveDescriptionInput")
            Case Else : Return ""
        End Select
    End Function

    ''' <summary>
    ''' Walks the visible data rows in order and maps each back to its source index. While a column
    ''' sort is active, this yields the sorted order, which ReorderCurves relies on.
    ''' </summary>
    Private Function GetCurvesAsDisplayed() As List(Of SimulatedResultReference)
        Dim newCollection As New List(Of SimulatedResultReference)
        For i As Integer = 0 To DXGridViewCurves.DataRowCount - 1
            Dim sourceRowIndex As Integer = DXGridViewCurves.GetDataSourceRowIndex(i)
            Dim curveSource As SimulatedResultReference = m_CurveSources.Item(sourceRowIndex)
            newCollection.Add(curveSource)
        Next
        Return newCollection
    End Function

    ''' <summary>
    ''' Rebuilds the columns from scratch each time state is set. All four are unbound string
    ''' columns, so their values come only from CustomUnboundColumnData.
    ''' </summary>
    Private Sub DXGridViewCurves_Initialize()
        Dim gridView As GridView = DXGridViewCurves
        DXGridUtil.ApplyGridViewDefaults(DXGridViewCurves)
        DXGridUtil.AttachUnboundSource(DXGridViewCurves)
        gridView.OptionsBehavior.AllowAddRows = DefaultBoolean.False
        gridView.OptionsBehavior.AllowDeleteRows = DefaultBoolean.False
        gridView.OptionsBehavior.EditingMode = GridEditingMode.Default
        gridView.OptionsBehavior.EditorShowMode = EditorShowMode.MouseDownFocused
        gridView.OptionsEditForm.ActionOnModifiedRowChange = DevExpress.XtraGrid.Views.Grid.EditFormModifiedAction.[Nothing]
        gridView.VertScrollVisibility = ScrollVisibility.Auto
        gridView.OptionsSelection.MultiSelect = True
        gridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
        gridView.OptionsView.ShowButtonMode = ShowButtonModeEnum.ShowAlways

        gridView.Columns.Clear()
        CreateGridColumn("Index", " ", 30).AppearanceCell.BackColor = Color.Beige
        CreateGridColumn("Type", Localizer.GridColumnHeader(Me.DXGridCurves, "Type"), 80)
        CreateGridColumn("Cell", Localizer.GridColumnHeader(Me.DXGridCurves, "Cell"), 100)
        CreateGridColumn("Name", Localizer.GridColumnHeader(Me.DXGridCurves, "Name"), 100)

        ' Name absorbs the spare width, while the other columns keep their fixed widths.
        gridView.AutoFillColumn = gridView.Columns("Name")
    End Sub

    ''' <summary>
    ''' Columns are read-only and cannot be sorted, moved, hidden or resized by the user. Sorting
    ''' happens only through code in ReorderCurves. The width is applied only once the form itself
    ''' has a positive width.
    ''' </summary>
    Private Function CreateGridColumn(p_InternalName As String, p_Caption As String, p_Width As Integer) As GridColumn
        Dim col As GridColumn = DXGridViewCurves.Columns.AddVisible(p_InternalName, p_Caption)
        With col
            .OptionsColumn.AllowSort = DevExpress.Utils.DefaultBoolean.False
            .OptionsColumn.AllowEdit = False
            .OptionsColumn.AllowShowHide = False
            .OptionsColumn.AllowMove = False
            .OptionsColumn.AllowFocus = True
            .OptionsColumn.AllowSize = False
            .OptionsFilter.AllowAutoFilter = False
            .AppearanceHeader.TextOptions.HAlignment = HorzAlignment.Near
            .AppearanceHeader.TextOptions.WordWrap = WordWrap.Wrap
            .AppearanceCell.TextOptions.HAlignment = HorzAlignment.Near
            .UnboundType = DevExpress.Data.UnboundColumnType.String
            If Me.Width > 0 Then .Width = p_Width
        End With
        Return col
    End Function

    ''' <summary>
    ''' Only reads are handled, because no column allows editing.
    ''' </summary>
    Private Sub DXGridViewCurves_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles DXGridViewCurves.CustomUnboundColumnData
        Dim sourceRowIndex As Integer = e.ListSourceRowIndex
        If e.IsGetData Then
            Select Case e.Column.FieldName
                ' Index shows the 1-based displayed position, not the list position. While a sort
                ' is active it therefore numbers rows as they appear.
                Case "Index" : e.Value = e.Column.View.GetRowHandle(sourceRowIndex) + 1
                Case "Type" : e.Value = CurveTypeDescription(m_CurveSources.Item(sourceRowIndex).Type)
                ' Cell and Name resolve the reference against the context's simulation results
                ' each time a cell is drawn or refreshed.
                Case "Cell" : e.Value = Context.SimulationResults.SimulatedResult(m_CurveSources.Item(sourceRowIndex), -1).ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook)
                Case "Name" : e.Value = Context.SimulationResults.SimulatedResult(m_CurveSources.Item(sourceRowIndex), -1).Name(True)
            End Select
        End If
    End Sub

    Private Sub DXGridViewCurves_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles DXGridViewCurves.SelectionChanged
        If m_PreventEvents Then Return

        UpdateDialog()
    End Sub

    Private Sub DXGridViewCurves_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles DXGridViewCurves.PopupMenuShowing
        ' Adds items only to the menu for the row area and never on group rows. The menu is built
        ' fresh on every right-click.
        If e.MenuType <> DevExpress.XtraGrid.Views.Grid.GridMenuType.User Or e.HitInfo.InGroupRow Then Exit Sub
        Dim gridView As GridView = e.HitInfo.View
        Dim col As GridColumn = e.HitInfo.Column
        Dim selectedRows() As Integer = gridView.GetSelectedRows()

        Dim rowCount As Integer = m_CurveSources.Count
        Dim canAdd As Boolean = rowCount < m_MaxNumCurves
        Dim canDelete As Boolean = rowCount > 0 And selectedRows.Count > 0
        Dim canMoveUp As Boolean = rowCount > 0 And selectedRows.FirstOrDefault > 0
        Dim canMoveDown As Boolean = rowCount > 0 And selectedRows.LastOrDefault < rowCount - 1
        ' Reordering needs at least two rows. The sort submenu is shown only when a non-Index
        ' column is under the pointer, and that column is passed along with its items.
        Dim canReorder As Boolean = rowCount > 1

        ' The grid control's name plus "_PopUpMenu" is the prefix for looking up localized menu
        ' text.
        Dim popupAppendPrefix As String = gridView.GridControl.Name & "_PopUpMenu"

        Dim popupMenu_Append As DXSubMenuItem = DXPopupMenuUtil.AddSubMenu(e.Menu, Localizer.MenuItemText(popupAppendPrefix, "Append"), canAdd)
        DXPopupMenuUtil.AddMenuItem(popupMenu_Append, Localizer.MenuItemText(popupAppendPrefix, "AppendOutputs"), AddressOf Menu_AppendOutputs)
        DXPopupMenuUtil.AddMenuItem(popupMenu_Append, Localizer.MenuItemText(popupAppendPrefix, "AppendInputs"), AddressOf Menu_AppendInputs)

        Dim popupMenu_Insert As DXSubMenuItem = DXPopupMenuUtil.AddSubMenu(e.Menu, Localizer.MenuItemText(popupAppendPrefix, "Insert"), canAdd)
        DXPopupMenuUtil.AddMenuItem(popupMenu_Insert, Localizer.MenuItemText(popupAppendPrefix, "InsertOutputs"), AddressOf Menu_InsertOutputs)
        DXPopupMenuUtil.AddMenuItem(popupMenu_Insert, Localizer.MenuItemText(popupAppendPrefix, "InsertInputs"), AddressOf Menu_InsertInputs)

        DXPopupMenuUtil.AddMenuItem(e.Menu, Localizer.MenuItemText(popupAppendPrefix, "Delete"), AddressOf Menu_Delete, canDelete)
        DXPopupMenuUtil.AddMenuItem(e.Menu, Localizer.MenuItemText(popupAppendPrefix, "MoveUp"), AddressOf Menu_MoveUp, canMoveUp, True)
        DXPopupMenuUtil.AddMenuItem(e.Menu, Localizer.MenuItemText(popupAppendPrefix, "MoveDown"), AddressOf Menu_MoveDown, canMoveDown)
        If col IsNot Nothing AndAlso col.FieldName <> "Index" Then
            Dim popupMenu_Reorder As DXSubMenuItem = DXPopupMenuUtil.AddSubMenu(e.Menu, Localizer.MenuItemText(popupAppendPrefix, "ReorderByX", col.Caption), canReorder)
            DXPopupMenuUtil.AddMenuItem(popupMenu_Reorder, Localizer.MenuItemText(popupAppendPrefix, "ReorderAscending"), AddressOf Menu_ReorderAscending, True, False, col)
            DXPopupMenuUtil.AddMenuItem(popupMenu_Reorder, Localizer.MenuItemText(popupAppendPrefix, "ReorderDescending"), AddressOf Menu_ReorderDescending, True, False, col)
        End If
        ' Select all and the two copy commands act directly on the grid view, not on
        ' m_CurveSources.
        DXPopupMenuUtil.AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.SelectAll), Sub() gridView.SelectAll(), True, True)
        DXPopupMenuUtil.AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.CopySelection), Sub() Galvator.DT.CoreUI.DXGridUtil.CopyGridView(gridView, False))
        DXPopupMenuUtil.AddMenuItem(e.Menu, RiskTable.PopUpMenu(Context, RiskTablePopUpMenu.CopyWithHeaders), Sub() Galvator.DT.CoreUI.DXGridUtil.CopyGridView(gridView, True))

    End Sub

    Private Sub Menu_AppendOutputs(sender As Object, e As EventArgs)
        AddCurves(SimulatedResultReferenceType.SimulatedOutput, False)
    End Sub

    Private Sub Menu_AppendInputs(sender As Object, e As EventArgs)
        AddCurves(SimulatedResultReferenceType.SimulatedInput, False)
    End Sub

    Private Sub Menu_InsertOutputs(sender As Object, e As EventArgs)
        AddCurves(SimulatedResultReferenceType.SimulatedOutput, True)
    End Sub

    Private Sub Menu_InsertInputs(sender As Object, e As EventArgs)
        AddCurves(SimulatedResultReferenceType.SimulatedInput, True)
    End Sub

    Private Sub Menu_MoveUp(sender As Object, e As EventArgs) Handles DXButtonMoveUp.Click
        MoveCurves(-1)
    End Sub

    Private Sub Menu_MoveDown(sender As Object, e As EventArgs) Handles DXButtonMoveDown.Click
        MoveCurves(1)
    End Sub

    Private Sub Menu_ReorderAscending(sender As Object, e As EventArgs)
        ' The column to sort by arrives as the menu item's Tag, which was set when the reorder
        ' submenu was built.
        ReorderCurves(CType(sender, DXMenuItem).Tag, ColumnSortOrder.Ascending)
    End Sub

    Private Sub Menu_ReorderDescending(sender As Object, e As EventArgs)
        ReorderCurves(CType(sender, DXMenuItem).Tag, ColumnSortOrder.Descending)
    End Sub

    Private Sub Menu_Delete(sender As Object, e As EventArgs) Handles DXButtonDelete.Click
        DeleteCurves()
    End Sub

    ''' <summary>
    ''' Asks the event handler for references of the requested type. If the variable is still
    ''' Nothing after the event, nothing changes. References already in the list are skipped, and
    ''' additions stop at the limit. For example, with 498 of 500 used and 5 offered, only the first
    ''' 2 new ones are taken.
    ''' </summary>
    Private Sub AddCurves(p_Type As SimulatedResultReferenceType, p_IsInsert As Boolean)
        Dim newReferences As List(Of SimulatedResultReference) = Nothing
        RaiseEvent QueryModelReferences(p_Type, newReferences)

        If newReferences IsNot Nothing Then
            Dim gridView As GridView = DXGridViewCurves
            Dim focusedRow As Integer = gridView.FocusedRowHandle
            ' Insert goes before the focused row's source entry. When no valid source row is
            ' focused (negative index), the code falls back to appending.
            Dim focusedSourceRow As Integer = gridView.GetDataSourceRowIndex(focusedRow)
            Dim additions As New List(Of SimulatedResultReference)
            Dim newFocusedRow As Integer
            Dim selectedRows As New List(Of Integer)
            For Each curveSource As SimulatedResultReference In newReferences
                If m_CurveSources.Count + additions.Count >= m_MaxNumCurves Then Exit For
                If Not m_CurveSources.Contains(curveSource) Then
                    additions.Add(curveSource)
                End If
            Next

            If p_IsInsert AndAlso focusedSourceRow >= 0 Then
                m_CurveSources.InsertRange(focusedSourceRow, additions)
                ' After inserting, the focused row handle now shows the first new curve, so focus
                ' stays where it was.
                newFocusedRow = focusedRow
            Else
                m_CurveSources.AddRange(additions)
                ' DataRowCount is read before UpdateDialog resizes the grid, so it still equals
                ' the old count, which is the index of the first appended row.
                newFocusedRow = gridView.DataRowCount
            End If

            ' The new rows are contiguous from the first one and become the selection. For
            ' example, appending 3 to 10 rows selects 10, 11 and 12.
            For i As Integer = 0 To additions.Count - 1
                selectedRows.Add(newFocusedRow + i)
            Next

            UpdateDialog(newFocusedRow, selectedRows)
            gridView = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Removes every selected curve and then refocuses the row at the same position. If that
    ''' position no longer exists, the last remaining row is focused. For example, with 5 rows and
    ''' rows 3 and 4 selected while 4 has focus, 3 rows remain and focus moves to row 2.
    ''' </summary>
    Private Sub DeleteCurves()
        Dim gridView As GridView = DXGridViewCurves
        Dim focusedRow As Integer = gridView.FocusedRowHandle
        Dim selectedRows() As Integer = gridView.GetSelectedRows()
        Array.Sort(selectedRows)

        Dim rowCount As Integer = gridView.DataRowCount - selectedRows.Length
        Dim newFocusedRow As Integer = If(focusedRow < rowCount, focusedRow, rowCount - 1)
        Dim newSelectedRows() As Integer = New Integer() {newFocusedRow}

        ' Removes from the highest selected row down, so each RemoveAt leaves the indexes of rows
        ' still to be removed unchanged. The grid still has the old row count here, so source
        ' indexes can be mapped safely.
        For i As Integer = selectedRows.Length - 1 To 0 Step -1
            Dim selectedRow As Integer = selectedRows(i)
            Dim sourceRowIndex As Integer = gridView.GetDataSourceRowIndex(selectedRow)
            m_CurveSources.RemoveAt(sourceRowIndex)
        Next
        UpdateDialog(newFocusedRow, newSelectedRows)
        gridView = Nothing
    End Sub

    ''' <summary>
    ''' Shifts the whole selection one step, swapping each selected item with its neighbour. Nothing
    ''' happens if the row beyond the selection's edge in the move direction is not a data row.
    ''' </summary>
    Private Sub MoveCurves(p_NumSteps As Integer)
        Dim gridView As GridView = DXGridViewCurves
        Dim focusedRow As Integer = gridView.FocusedRowHandle
        Dim selectedRows() As Integer = gridView.GetSelectedRows()
        Array.Sort(selectedRows)
        Dim min As Integer = selectedRows.FirstOrDefault()
        Dim max As Integer = selectedRows.LastOrDefault()

        Dim newFocusedRow As Integer = focusedRow + p_NumSteps
        Dim newSelectedRows(selectedRows.Count - 1) As Integer

        If Not ((p_NumSteps > 0 AndAlso gridView.IsDataRow(max + p_NumSteps)) OrElse (p_NumSteps < 0 AndAlso gridView.IsDataRow(min + p_NumSteps))) Then Return
        ' When moving down, rows are processed from the bottom. With A B C D E and rows 1 and 2
        ' selected, C swaps with D and then B swaps with D, giving A D B C E. Going top-first
        ' would carry B down twice and give A C D B E.
        If p_NumSteps > 0 Then Array.Reverse(selectedRows)

        For i As Integer = 0 To selectedRows.Length - 1
            Dim selectedRow As Integer = selectedRows(i)

            Dim oldSelectedIndex As Integer = gridView.GetDataSourceRowIndex(selectedRow)
            Dim newSelectedIndex As Integer = oldSelectedIndex + p_NumSteps

            Dim movedSource As SimulatedResultReference = m_CurveSources.Item(oldSelectedIndex)
            Dim neighbourSource As SimulatedResultReference = m_CurveSources.Item(newSelectedIndex)
            m_CurveSources(oldSelectedIndex) = neighbourSource
            m_CurveSources(newSelectedIndex) = movedSource

            newSelectedRows(i) = selectedRow + p_NumSteps
        Next

        ' Puts the new selection back in ascending order after the reversed walk.
        If p_NumSteps > 0 Then Array.Reverse(newSelectedRows)

        UpdateDialog(newFocusedRow, newSelectedRows)
        gridView = Nothing
    End Sub

    ''' <summary>
    ''' Lets the grid sort by the chosen column, captures that displayed order as the new list, and
    ''' then clears the sort. The grid's unsorted source order then matches what was shown.
    ''' </summary>
    Private Sub ReorderCurves(p_Column As GridColumn, p_SortOrder As ColumnSortOrder)
        Dim gridView As GridView = DXGridViewCurves
        p_Column.SortOrder = p_SortOrder
        m_CurveSources = GetCurvesAsDisplayed()
        gridView.ClearSorting()
    End Sub

    ' Dialog Buttons

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        Context.DisplayHelp(HelpContext.SummaryGraphManager)
    End Sub

    ''' <summary>
    ''' The base handler runs first. If validation fails, the result is set to None afterwards so
    ''' the dialog stays open.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        Me.DialogResult = If(Validate(), DialogResult.OK, DialogResult.None)
    End Sub

End Class
