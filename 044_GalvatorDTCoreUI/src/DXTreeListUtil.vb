' Gives DevExpress TreeList controls a shared look and behaviour and sizes their columns.
' ApplyDefaults sets appearance, selection, clipboard and print options. It also wires event
' handlers that limit context menus and arrow-key navigation. ApplyBestFit sizes the visible
' columns from their header widths and then decides whether any column should take up the leftover
' space.
Imports System.Windows.Forms
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraEditors
Imports DevExpress.XtraTreeList.Columns
Imports DevExpress.Utils.Controls
Imports DevExpress.XtraTreeList.Menu
Imports DevExpress.Utils.Menu
Imports DevExpress.Export
Imports DevExpress.Utils

Public Class DXTreeListUtil

	Public Shared Sub ApplyDefaults(ByRef p_TreeList As TreeList, Optional ByVal p_Editable As Boolean = False, Optional ByVal p_ColumnAutoWidth As Boolean = False,
																	Optional ByVal p_AllowMultipleCellSelection As Boolean = True, Optional ByVal p_HandleCtrlC As Boolean = True)
		With p_TreeList
			.Appearance.HeaderPanel.Options.UseTextOptions = True
			.Appearance.HeaderPanel.TextOptions.WordWrap = WordWrap.Wrap
			.AppearancePrint.HeaderPanel.Options.UseTextOptions = True
			.AppearancePrint.HeaderPanel.TextOptions.WordWrap = WordWrap.NoWrap
			.AppearancePrint.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Near
			.OptionsBehavior.AutoPopulateColumns = False
			.OptionsBehavior.Editable = p_Editable
			.OptionsBehavior.EditorShowMode = TreeListEditorShowMode.MouseUp
			.OptionsCustomization.AllowFilter = False
			.OptionsCustomization.AllowColumnResizing = True
			.OptionsCustomization.AllowColumnMoving = False
			.OptionsSelection.MultiSelect = p_AllowMultipleCellSelection
			.OptionsSelection.MultiSelectMode = TreeListMultiSelectMode.CellSelect
			.OptionsSelection.EnableAppearanceFocusedCell = True
			.OptionsSelection.EnableAppearanceFocusedRow = True
			.OptionsClipboard.AllowCopy = DefaultBoolean.True
			.OptionsClipboard.CopyColumnHeaders = DefaultBoolean.False
			.OptionsClipboard.CopyCollapsedData = DefaultBoolean.False
			.OptionsClipboard.PasteMode = PasteMode.Append
			.OptionsClipboard.ClipboardMode = ClipboardMode.PlainText
			.OptionsView.ShowIndicator = False
			.OptionsView.ShowAutoFilterRow = False
			.OptionsView.ShowFilterPanelMode = ShowFilterPanelMode.Never
			.OptionsPrint.UsePrintStyles = False
			.OptionsPrint.AutoWidth = False
			.OptionsPrint.AllowCancelPrintExport = True
			.OptionsPrint.ShowPrintExportProgress = False
			.OptionsView.ColumnHeaderAutoHeight = DefaultBoolean.True
			.OptionsView.AutoWidth = p_ColumnAutoWidth
			.OptionsView.HeaderFilterButtonShowMode = DevExpress.XtraEditors.Controls.FilterButtonShowMode.Button
			.OptionsMenu.EnableColumnMenu = True
			.HorzScrollVisibility = ScrollVisibility.Auto
			.VertScrollVisibility = ScrollVisibility.Auto
			.FixedLineWidth = 2
			' Column header menus are still shown, but with every item hidden; every other menu
			' type is cancelled through e.Allow.
			AddHandler .PopupMenuShowing, Sub(sender, e)
																			If e.MenuType = TreeListMenuType.Column Then
																				For Each l_MenuItem As DXMenuItem In CType(e.Menu, DXSubMenuItem).Items
																					If (l_MenuItem IsNot Nothing) Then l_MenuItem.Visible = False
																				Next
																			Else
																				e.Allow = False
																			End If
																		End Sub
			AddHandler .ShownEditor, Sub(sender As Object, e As EventArgs)
																 Dim l_ActiveControl As BaseEdit = .ActiveEditor
																 If l_ActiveControl IsNot Nothing Then
																	 ' An empty ContextMenu replaces the editor's default
																	 ' text-box menu, so right-clicking an in-place
																	 ' editor shows no menu.
																	 l_ActiveControl.ContextMenu = New ContextMenu
																	 If p_HandleCtrlC Then
																		 ' The handler is created only when p_HandleCtrlC is
																		 ' set, and it is built around the editor that was
																		 ' just shown.
																		 Dim l_EventHandler As New DXGridActiveEditorEventHandler(l_ActiveControl)
																	 End If
																 End If
															 End Sub
			AddHandler CType(p_TreeList, Control).KeyDown, Sub(sender As Object, e As KeyEventArgs)
																											 Dim l_Column As TreeListColumn = .FocusedColumn
																											 If l_Column IsNot Nothing Then
																												 ' Left on the first visible column and Right on the
																												 ' last are marked handled, so these keys stop at the
																												 ' edges and are not processed further.
																												 If (l_Column.VisibleIndex = 0 AndAlso e.KeyData = Keys.Left) OrElse _
																													 (l_Column.VisibleIndex = .VisibleColumns.Count - 1 AndAlso e.KeyData = Keys.Right) Then
																													 e.Handled = True
																												 End If
																											 End If
																										 End Sub

		End With
	End Sub

	Public Shared Sub ApplyBestFit(ByVal p_TreeList As TreeList, Optional ByVal p_BestFitMode As TreeListBestFitMode = TreeListBestFitMode.VisibleCells,
																	Optional ByVal p_BestFitMaxRowCount As Integer = -1, Optional ByVal p_AutoFillColumnName As String = Nothing,
														Optional ByVal p_MaxAutoWidthColumnCount As Integer = 0, Optional ByVal p_MaxAutoColumnWidth As Integer = 300)

		With p_TreeList
			' ShowButtons is forced on while widths are computed, so it is saved here and restored
			' in Finally. EndUpdate also runs in Finally, which keeps it paired with BeginUpdate
			' even when an exception occurs.
			Dim l_ShowButtons As Boolean = .OptionsView.ShowButtons
			Try
				.OptionsView.BeginUpdate()
				.OptionsView.AutoWidth = False
				.OptionsView.BestFitMode = p_BestFitMode
				' Only the default -1 combined with at most 100 visible nodes keeps -1. Anything
				' else becomes 100: -1 with 500 nodes gives 100, and so does 20 with 50 nodes.
				.OptionsView.BestFitMaxNodeCount = If(p_BestFitMaxRowCount = -1 AndAlso .VisibleNodesCount <= 100, p_BestFitMaxRowCount, 100)
				.OptionsView.ShowButtons = True

				Dim l_TotalWidth As Integer = 0
				For Each l_Column As TreeListColumn In .VisibleColumns.ToArray
					If Not l_Column.OptionsColumn.FixedWidth Then
						' Widths come from the header text only and are capped at
						' p_MaxAutoColumnWidth scaled by ScaleFactor. At a factor of 1.5 the cap
						' is 450, so a header best width of 500 becomes 450. Fixed-width columns
						' keep their width but still count toward the total.
						Dim l_HeaderWidth As Integer = l_Column.GetHeaderBestWidth
						Dim l_MaxColWidth As Integer = CInt(.ScaleFactor.Width * p_MaxAutoColumnWidth)
						l_Column.Width = If(l_HeaderWidth > l_MaxColWidth, l_MaxColWidth, l_HeaderWidth)
					End If
					l_TotalWidth += l_Column.VisibleWidth
				Next

				' Spare space is handed out only when the columns fit within the control. It goes
				' first to the named auto-fill column if that column is visible. Otherwise
				' AutoWidth is used if there are no more visible columns than
				' p_MaxAutoWidthColumnCount, which with the default of 0 does not happen while any
				' column is visible.
				If l_TotalWidth <= .Width Then
					Dim l_AutoFillColumn As TreeListColumn = .Columns.ColumnByFieldName(p_AutoFillColumnName)
					If l_AutoFillColumn IsNot Nothing AndAlso l_AutoFillColumn.Visible Then
						.AutoFillColumn = l_AutoFillColumn
					ElseIf .VisibleColumns.Count <= p_MaxAutoWidthColumnCount Then
						.OptionsView.AutoWidth = True
					End If
				End If

			Catch ex As Exception

			Finally
				.OptionsView.ShowButtons = l_ShowButtons
				.OptionsView.EndUpdate()
			End Try
		End With

	End Sub

End Class
