' Shared helpers for a WinForms DataGridView. InitializeControl resets a grid, the Add helpers
' then append configured columns, and the other functions read the cell selection. They reduce a
' scattered set of selected cells to a top-left cell or to sorted, distinct row and column
' indices, and fall back to CurrentCell when nothing is selected.
Imports System.Windows.Forms

Public Class DGVUtil

	Public Shared Sub InitializeControl(ByVal p_Grid As DataGridView, ByVal p_VirtualMode As Boolean)
		p_Grid.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
		p_Grid.RowHeadersWidthSizeMode = DataGridViewRowHeadersWidthSizeMode.DisableResizing
		With p_Grid
			' Any existing columns are cleared, so call this before AddTextColumn or
			' AddCheckBoxColumn, not after.
			.Columns.Clear()
			.SelectionMode = DataGridViewSelectionMode.CellSelect
			.VirtualMode = p_VirtualMode
		End With
	End Sub

	Public Shared Function AddTextColumn(ByVal p_Grid As DataGridView, ByVal p_ColumnName As String, ByVal p_HeaderText As String, Optional ByVal p_ColumnWidth As Integer = -1,
																			Optional ByVal p_ReadOnly As Boolean = False, Optional ByVal p_Resizable As Boolean = True) As DataGridViewTextBoxColumn
		' Columns.Add(name, header) creates a DataGridViewTextBoxColumn, which is why the cast
		' below succeeds. A negative width (the default -1) makes the column fill the remaining
		' space, while zero or more fixes it at that width.
		Dim l_ColIdx As Integer = p_Grid.Columns.Add(p_ColumnName, p_HeaderText)
		Dim l_TextboxColumn As DataGridViewTextBoxColumn = CType(p_Grid.Columns(l_ColIdx), DataGridViewTextBoxColumn)
		With l_TextboxColumn
			If p_ColumnWidth < 0 Then
				.AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
			Else
				.AutoSizeMode = DataGridViewAutoSizeColumnMode.None
				.Width = p_ColumnWidth
			End If
			.ReadOnly = p_ReadOnly
			.SortMode = DataGridViewColumnSortMode.NotSortable
			If p_Resizable Then
				.Resizable = DataGridViewTriState.True
			Else
				.Resizable = DataGridViewTriState.False
			End If
		End With
		Return l_TextboxColumn
	End Function

	Public Shared Function AddCheckBoxColumn(ByVal p_Grid As DataGridView, ByVal p_ColumnName As String) As DataGridViewCheckBoxColumn
		' The header text is left unset, and the Boolean TrueValue and FalseValue make checked
		' cells hold True and unchecked cells hold False.
		Dim l_CheckBoxColumn As DataGridViewCheckBoxColumn = New DataGridViewCheckBoxColumn()
		With l_CheckBoxColumn
			.Name = p_ColumnName
			.TrueValue = True
			.FalseValue = False
			.Width = 25
			.Resizable = DataGridViewTriState.False
		End With
		p_Grid.Columns.Add(l_CheckBoxColumn)
		Return l_CheckBoxColumn
	End Function

	Public Shared Function FirstSelectedCell(ByVal p_Grid As DataGridView) As DataGridViewCell
		Dim l_FirstSelectedCell As DataGridViewCell

		' With no selection the current cell is returned as is, and it may be Nothing.
		If p_Grid.SelectedCells.Count = 0 Then
			l_FirstSelectedCell = p_Grid.CurrentCell
		Else
			' The row and column minima are taken separately, so the returned cell may not itself
			' be selected: with (row 2, col 5) and (row 4, col 1) selected, the result is row 2,
			' col 1.
			Dim l_MinRowIdx As Integer = Integer.MaxValue
			Dim l_MinColIdx As Integer = Integer.MaxValue
			For Each l_Cell As DataGridViewCell In p_Grid.SelectedCells
				l_MinRowIdx = Math.Min(l_MinRowIdx, l_Cell.RowIndex)
				l_MinColIdx = Math.Min(l_MinColIdx, l_Cell.ColumnIndex)
			Next
			l_FirstSelectedCell = p_Grid.Rows(l_MinRowIdx).Cells(l_MinColIdx)
		End If

		Return l_FirstSelectedCell
	End Function

	Public Shared Function IndicesOfColumnsOverlappingSelection(ByVal p_Grid As DataGridView) As List(Of Integer)
		' The dictionary acts as a set, so each column index appears once, and the values are then
		' sorted ascending: cells in columns 3, 1, 3 give [1, 3]. When nothing is selected,
		' CurrentCell must be set.
		Dim l_IndicesOfColumnsOverlappingSelection As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

		If p_Grid.SelectedCells.Count = 0 Then
			l_IndicesOfColumnsOverlappingSelection.Add(p_Grid.CurrentCell.ColumnIndex, p_Grid.CurrentCell.ColumnIndex)
		Else
			For Each l_Cell As DataGridViewCell In p_Grid.SelectedCells
				If Not l_IndicesOfColumnsOverlappingSelection.ContainsKey(l_Cell.ColumnIndex) Then
					l_IndicesOfColumnsOverlappingSelection.Add(l_Cell.ColumnIndex, l_Cell.ColumnIndex)
				End If
			Next
		End If

		Dim l_OrderedList As List(Of Integer) = l_IndicesOfColumnsOverlappingSelection.Values.ToList
		l_OrderedList.Sort()

		Return l_OrderedList
	End Function

	Public Shared Function IndicesOfRowsOverlappingSelection(ByVal p_Grid As DataGridView) As List(Of Integer)
		' This works like the column version but for row indices: each row appears once, in
		' ascending order, taken from CurrentCell when nothing is selected.
		Dim l_IndicesOfRowsOverlappingSelection As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)

		If p_Grid.SelectedCells.Count = 0 Then
			l_IndicesOfRowsOverlappingSelection.Add(p_Grid.CurrentCell.RowIndex, p_Grid.CurrentCell.RowIndex)
		Else
			For Each l_Cell As DataGridViewCell In p_Grid.SelectedCells
				If Not l_IndicesOfRowsOverlappingSelection.ContainsKey(l_Cell.RowIndex) Then
					l_IndicesOfRowsOverlappingSelection.Add(l_Cell.RowIndex, l_Cell.RowIndex)
				End If
			Next
		End If

		Dim l_OrderedList As List(Of Integer) = l_IndicesOfRowsOverlappingSelection.Values.ToList
		l_OrderedList.Sort()

		Return l_OrderedList
	End Function

End Class
