' Shared helpers that give the risk UI's DevExpress grids a common look and behaviour, plus a
' culture-aware parser for percent or plain number strings. The Apply methods set base options
' through DXGridUtil and then attach the private handlers, which later add context-menu items,
' draw the empty-grid message, custom group rows and status-icon cells, show status tooltips and
' move focus off group rows. The handlers keep no state: each one finds its RiskContext from the
' owning form through GalvatorForm.FormToContext and leaves the menu unchanged if none is found.
' The icon geometry in the cell-drawing handler and the mouse-move handler must stay identical so
' tooltips match the drawn icons. Each AddHandler adds a new subscription, so applying defaults
' twice to one view makes every handler run twice.
Option Explicit On
Option Strict On

Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.Utils.Extensions
Imports DevExpress.Utils.Menu
Imports DevExpress.Utils.Svg
Imports DevExpress.XtraBars
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraVerticalGrid.Rows
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports System.Globalization

''' <summary>
''' All members are Shared and no fields are kept, so callers use the class without creating an
''' instance.
''' </summary>
Public Class Utilities

    'Returns array of default percentiles
    Public Shared Function GetDefaultPercentiles() As Double()
        ' The array literal builds a new nine-element array on each call, running from 1% to 99%,
        ' so a caller can change its copy without affecting later callers.
        Return {0.01, 0.05, 0.1, 0.25, 0.5, 0.75, 0.9, 0.95, 0.99}
    End Function


    ''' <summary>
    '''     Converts a string  value to it's unformatted double equivalent
    '''     0.01 -> 0.01 (from text "1%")
    '''     0.01 -> 0.01 (from text "0.01")
    '''     3000.0 -> 3000
    ''' </summary>
    ''' <param name="p_FormattedValue"></param>
    ''' <returns></returns>
    Public Shared Function GetUnformattedValue(ByVal p_FormattedValue As String) As Double
        ' Percent input is detected only by a trailing percent symbol of the current culture, and
        ' a Nothing argument throws at this call. For example, with en-US settings "25%" gives
        ' True here, becomes "25" below, parses to 25 and is returned as 0.25.
        Dim pct As Boolean = p_FormattedValue.EndsWith(CultureInfo.CurrentCulture.NumberFormat.PercentSymbol)
        Dim val As Double
        ' Replace strips every percent symbol in the text, not just the last one. NumberStyles.Any
        ' also accepts group separators, currency symbols, exponents and parentheses, so with
        ' en-US settings "3,000" parses to 3000.
        If Double.TryParse(If(pct, p_FormattedValue.Replace(CultureInfo.CurrentCulture.NumberFormat.PercentSymbol, ""), p_FormattedValue),
                             NumberStyles.Any, CultureInfo.CurrentCulture, val) Then
            Return If(pct, val / 100, val)
        Else
            ' Empty or unparseable text yields NaN instead of an exception, so callers must test
            ' the result with Double.IsNaN rather than comparing it to a number.
            Return Double.NaN
        End If
    End Function
    ''' <summary>
    ''' Sets the default properties for a dxGridView
    ''' </summary>
    ''' <param name="p_Context"></param>
    ''' <param name="p_GridView"></param>
    Public Shared Sub ApplyGridViewDefaults(ByVal p_Context As RiskContext, _
                                             ByRef p_GridView As GridView,
                                             Optional ByVal p_Editable As Boolean = False,
                                             Optional ByVal p_ColumnAutoWidth As Boolean = False,
                                             Optional ByVal p_AttachUnboundSource As Boolean = True,
                                             Optional ByVal p_ShowDefaultContextMenu As Boolean = True,
                                             Optional ByVal p_AllowMultipleCellSelection As Boolean = True,
                                             Optional ByVal p_HandleCtrlC As Boolean = True)

        ' The context is not used after this check, but it is still required, and a missing
        ' context or view is reported as ArgumentException with the parameter's name as the
        ' message.
        If (p_Context Is Nothing) Then
            Throw New ArgumentException("Context")
        End If

        If (p_GridView Is Nothing) Then
            Throw New ArgumentException("GridView")
        End If
        With p_GridView
            ' The library defaults run first, so the filter and column-moving settings that follow
            ' are applied after them and take precedence.
            DXGridUtil.ApplyGridViewDefaults(p_GridView, p_Editable, p_ColumnAutoWidth, p_AllowMultipleCellSelection, p_HandleCtrlC)
            .OptionsCustomization.AllowFilter = True
            .OptionsCustomization.AllowColumnMoving = True

            ' The context-menu handler is attached only on request, and it later adds items only
            ' for row and summary menus.
            If p_ShowDefaultContextMenu Then
                AddHandler .PopupMenuShowing, AddressOf OnGridView_PopupMenuShowing
            End If
            AddHandler .CustomDrawGroupRow, AddressOf OnGridView_CustomDrawGroupRow
            AddHandler .CustomDrawEmptyForeground, AddressOf OnGridView_CustomDrawEmptyForeground
            ' Both grouping events send focus from a group row down to a data row. Because these
            ' are lambdas, they cannot be detached later with RemoveHandler.
            AddHandler .EndGrouping, Sub(s, e) FocusChildRow(s)
            AddHandler .GroupRowExpanded, Sub(s, e) FocusChildRow(s)
            AddHandler .CustomDrawCell, AddressOf OnGridView_CustomDrawCell
            AddHandler .MouseMove, AddressOf OnGridView_MouseMove
        End With

        ' When requested, an unbound source is bound so the view can be filled without an external
        ' data source. The 0 is passed through to DXGridUtil unchanged.
        If p_AttachUnboundSource Then
            DXGridUtil.AttachUnboundSource(p_GridView, 0)
        End If

    End Sub

    ''' <summary>
    ''' Matches ApplyGridViewDefaults, except that it attaches no EndGrouping or GroupRowExpanded
    ''' handlers, so focus is not moved off group rows after grouping or expanding.
    ''' </summary>
    Public Shared Sub ApplyGridViewWithCheckboxesDefaults(ByVal p_Context As RiskContext, _
                                             ByRef p_GridView As GridView,
                                             Optional ByVal p_Editable As Boolean = False,
                                             Optional ByVal p_ColumnAutoWidth As Boolean = False,
                                             Optional ByVal p_AttachUnboundSource As Boolean = True,
                                             Optional ByVal p_ShowDefaultContextMenu As Boolean = True,
                                             Optional ByVal p_AllowMultipleCellSelection As Boolean = True,
                                             Optional ByVal p_HandleCtrlC As Boolean = True)

        If (p_Context Is Nothing) Then
            Throw New ArgumentException("Context")
        End If

        If (p_GridView Is Nothing) Then
            Throw New ArgumentException("GridView")
        End If
        With p_GridView
            DXGridUtil.ApplyGridViewDefaults(p_GridView, p_Editable, p_ColumnAutoWidth, p_AllowMultipleCellSelection, p_HandleCtrlC)
            .OptionsCustomization.AllowFilter = True
            .OptionsCustomization.AllowColumnMoving = True

            If p_ShowDefaultContextMenu Then
                AddHandler .PopupMenuShowing, AddressOf OnGridView_PopupMenuShowing
            End If
            AddHandler .CustomDrawGroupRow, AddressOf OnGridView_CustomDrawGroupRow
            AddHandler .CustomDrawEmptyForeground, AddressOf OnGridView_CustomDrawEmptyForeground
            AddHandler .CustomDrawCell, AddressOf OnGridView_CustomDrawCell
            AddHandler .MouseMove, AddressOf OnGridView_MouseMove
        End With

        If p_AttachUnboundSource Then
            DXGridUtil.AttachUnboundSource(p_GridView, 0)
        End If

    End Sub

    Public Shared Sub ApplyGridViewDefaults(ByVal p_Context As RiskContext, _
                                             ByRef p_GridView As BandedGridView,
                                             Optional ByVal p_Editable As Boolean = False,
                                             Optional ByVal p_ColumnAutoWidth As Boolean = False,
                                             Optional ByVal p_AttachUnboundSource As Boolean = True,
                                             Optional ByVal p_ShowDefaultContextMenu As Boolean = True,
                                             Optional ByVal p_AllowMultipleCellSelection As Boolean = True,
                                             Optional ByVal p_HandleCtrlC As Boolean = True)
        ' BandedGridView derives from GridView, so the banded overload reuses the GridView setup
        ' without change.
        ApplyGridViewDefaults(p_Context, DirectCast(p_GridView, GridView), p_Editable, p_ColumnAutoWidth, p_AttachUnboundSource, p_ShowDefaultContextMenu, p_AllowMultipleCellSelection, p_HandleCtrlC)
    End Sub

    ''' <summary>
    ''' Sets up a vertical grid with the library defaults and the optional context menu. None of the
    ''' custom-draw or mouse handlers used for GridView are attached here.
    ''' </summary>
    Public Shared Sub ApplyVGridControlDefaults(ByVal p_Context As RiskContext, _
                                             ByRef p_VGridControl As VGridControl,
                                             Optional ByVal p_Editable As Boolean = False,
                                             Optional ByVal p_LevelIndent As Integer = 0,
                                             Optional ByVal p_AttachUnboundSource As Boolean = True,
                                             Optional ByVal p_ShowDefaultContextMenu As Boolean = True)
        If (p_Context Is Nothing) Then
            Throw New ArgumentException("Context")
        End If

        If (p_VGridControl Is Nothing) Then
            Throw New ArgumentException("VGridControl")
        End If
        With p_VGridControl
            DXGridUtil.ApplyVGridControlDefaults(p_VGridControl, p_Editable, p_LevelIndent)
            If p_ShowDefaultContextMenu Then
                AddHandler .PopupMenuShowing, AddressOf OnVGridControl_PopupMenuShowing
            End If
            If p_AttachUnboundSource Then
                ' A new UnboundSource replaces any data source already bound to the control.
                Dim newSource As New UnboundSource
                .DataSource = newSource
            End If
        End With
    End Sub

    ''' <summary>
    ''' Appends up to five export items in a fixed order: copy, copy with headers, print, save as
    ''' PDF and export to Excel. BeginGroupIndex picks, by that position, the item that starts a
    ''' separator, so the default 2 puts the separator before Print. A Nothing handler leaves its
    ''' item out, and if that item was the one chosen, or the index is outside 0 to 4, no separator
    ''' appears.
    ''' </summary>
    Public Shared Sub ApplyDefaultsToExportMenu(ByVal p_Context As RiskContext, ByRef p_Menu As DXPopupMenu, ByVal p_CopyDataEventHandler As EventHandler, ByVal p_CopyDataWithHeadersEventHandler As EventHandler, ByVal p_PrintTableEventHandler As EventHandler, ByVal p_SaveTableEventHandler As EventHandler, ByVal p_ExportTableEventHandler As EventHandler, Optional ByVal BeginGroupIndex As Integer = 2)
        Dim menuItems As DXMenuItemCollection = p_Menu.Items
        If p_CopyDataEventHandler IsNot Nothing Then
            menuItems.Add(New DXMenuItem(RiskTable.ExportMenu(p_Context, RiskTableExportMenu.CopyData, Nothing, Nothing, Nothing), p_CopyDataEventHandler) With {.BeginGroup = (BeginGroupIndex = 0)})
        End If
        If p_CopyDataWithHeadersEventHandler IsNot Nothing Then
            menuItems.Add(New DXMenuItem(RiskTable.ExportMenu(p_Context, RiskTableExportMenu.CopyDataWithHeaders, Nothing, Nothing, Nothing), p_CopyDataWithHeadersEventHandler) With {.BeginGroup = (BeginGroupIndex = 1)})
        End If
        If p_PrintTableEventHandler IsNot Nothing Then
            menuItems.Add(New DXMenuItem(RiskTable.ExportMenu(p_Context, RiskTableExportMenu.PrintTable, Nothing, Nothing, Nothing), p_PrintTableEventHandler) With {.BeginGroup = (BeginGroupIndex = 2)})
        End If
        If p_SaveTableEventHandler IsNot Nothing Then
            menuItems.Add(New DXMenuItem(RiskTable.ExportMenu(p_Context, RiskTableExportMenu.SaveAsPDF, Nothing, Nothing, Nothing), p_SaveTableEventHandler) With {.BeginGroup = (BeginGroupIndex = 3)})
        End If
        If p_ExportTableEventHandler IsNot Nothing Then
            menuItems.Add(New DXMenuItem(RiskTable.ExportMenu(p_Context, RiskTableExportMenu.ExportToExcel, Nothing, Nothing, Nothing), p_ExportTableEventHandler) With {.BeginGroup = (BeginGroupIndex = 4)})
        End If
    End Sub

    ''' <summary>
    ''' Same items, order and BeginGroupIndex rule as the DXPopupMenu overload, but added as bar
    ''' buttons. Each EventHandler is wrapped in a lambda so it can be passed to
    ''' DXPopupMenuUtil.AddBarButtonItem.
    ''' </summary>
    Public Shared Sub ApplyDefaultsToExportMenu(ByVal p_Context As RiskContext, ByRef p_Menu As BarItemLinkCollection, ByVal p_CopyDataEventHandler As EventHandler, ByVal p_CopyDataWithHeadersEventHandler As EventHandler, ByVal p_PrintTableEventHandler As EventHandler, ByVal p_SaveTableEventHandler As EventHandler, ByVal p_ExportTableEventHandler As EventHandler, Optional ByVal BeginGroupIndex As Integer = 2)
        If p_CopyDataEventHandler IsNot Nothing Then
            DXPopupMenuUtil.AddBarButtonItem(p_Menu, RiskTable.ExportMenu(p_Context, RiskTableExportMenu.CopyData, Nothing, Nothing, Nothing), Sub(s, e) p_CopyDataEventHandler.Invoke(s, e), True, BeginGroupIndex = 0, Nothing, Nothing)
        End If
        If p_CopyDataWithHeadersEventHandler IsNot Nothing Then
            DXPopupMenuUtil.AddBarButtonItem(p_Menu, RiskTable.ExportMenu(p_Context, RiskTableExportMenu.CopyDataWithHeaders, Nothing, Nothing, Nothing), Sub(s, e) p_CopyDataWithHeadersEventHandler.Invoke(s, e), True, BeginGroupIndex = 1, Nothing, Nothing)
        End If
        If p_PrintTableEventHandler IsNot Nothing Then
            DXPopupMenuUtil.AddBarButtonItem(p_Menu, RiskTable.ExportMenu(p_Context, RiskTableExportMenu.PrintTable, Nothing, Nothing, Nothing), Sub(s, e) p_PrintTableEventHandler.Invoke(s, e), True, BeginGroupIndex = 2, Nothing, Nothing)
        End If
        If p_SaveTableEventHandler IsNot Nothing Then
            DXPopupMenuUtil.AddBarButtonItem(p_Menu, RiskTable.ExportMenu(p_Context, RiskTableExportMenu.SaveAsPDF, Nothing, Nothing, Nothing), Sub(s, e) p_SaveTableEventHandler.Invoke(s, e), True, BeginGroupIndex = 3, Nothing, Nothing)
        End If
        If p_ExportTableEventHandler IsNot Nothing Then
            DXPopupMenuUtil.AddBarButtonItem(p_Menu, RiskTable.ExportMenu(p_Context, RiskTableExportMenu.ExportToExcel, Nothing, Nothing, Nothing), Sub(s, e) p_ExportTableEventHandler.Invoke(s, e), True, BeginGroupIndex = 4, Nothing, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Adds select and copy commands to the vertical grid's context menu. In this control records
    ''' are laid out as columns and rows hold the fields.
    ''' </summary>
    Private Shared Sub OnVGridControl_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraVerticalGrid.Events.PopupMenuShowingEventArgs)
        Dim vGrid As VGridControl = TryCast(sender, VGridControl)
        If vGrid Is Nothing Then
            Return
        End If
        ' The context supplies the localized captions, so without a RiskContext on the form the
        ' menu is left as the control built it.
        Dim context As RiskContext = TryCast(GalvatorForm.FormToContext(vGrid.FindForm()), RiskContext)
        If context Is Nothing Then
            Return
        End If
        With e.Menu.Items
            ' Column and row selection are offered only when more than two rows are visible and
            ' cell selection mode is on.
            Dim multiSelect As Boolean = vGrid.VisibleRows.Count > 2 AndAlso vGrid.OptionsSelectionAndFocus.MultiSelectMode = MultiSelectMode.CellSelect
            Dim validFocusedCell As Boolean = vGrid.IsValidRecordHandle(vGrid.FocusedRecord)
            ' Select All starts a separator only when the menu already has a visible item, and it
            ' is disabled when multi-select is off.
            .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.SelectAll, Nothing, Nothing, Nothing), Sub() DXGridUtil.SelectAllRecords(vGrid)) With {.BeginGroup = e.Menu.Items.Any(Function(x) x.Visible), .Enabled = vGrid.OptionsSelectionAndFocus.MultiSelect})
            If multiSelect Then
                ' Selects the focused record's cell in every visible row, which selects the whole
                ' visible column of that record.
                .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.SelectColumn, Nothing, Nothing, Nothing),
                                    Sub()
                                        With vGrid
                                            For i As Integer = 0 To .VisibleRows.Count - 1
                                                Dim rowProperties As RowProperties = .VisibleRows(i).Properties
                                                Dim recordIndex As Integer = .GetDataSourceRecordIndex(.FocusedRecord)
                                                .SelectCell(recordIndex, rowProperties)
                                            Next
                                        End With
                                    End Sub))
                ' Selects the focused row's cell in every record, from 0 to RecordCount - 1, which
                ' selects the whole row across records.
                .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.SelectRow, Nothing, Nothing, Nothing),
                                    Sub()
                                        With vGrid
                                            Dim rowProperties As RowProperties = .FocusedRow.Properties
                                            For i As Integer = 0 To .RecordCount - 1
                                                Dim recordIndex As Integer = .GetDataSourceRecordIndex(i)
                                                .SelectCell(recordIndex, rowProperties)
                                            Next
                                        End With
                                    End Sub))
            End If
            ' Both copy items are disabled unless the focused record handle is valid. The
            ' separator appears only when the select-column and select-row items were added above
            ' it.
            .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.CopySelection, Nothing, Nothing, Nothing), Sub() DXGridUtil.CopyVGridControl(vGrid, False, False)) With {.Enabled = validFocusedCell, .BeginGroup = multiSelect})
            .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.CopyWithHeaders, Nothing, Nothing, Nothing), Sub() DXGridUtil.CopyVGridControl(vGrid, True, False)) With {.Enabled = validFocusedCell})
        End With
    End Sub

    ''' <summary>
    ''' Adds items only to row and summary menus; column-header and group-panel menus pass through
    ''' unchanged.
    ''' </summary>
    Private Shared Sub OnGridView_PopupMenuShowing(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs)
        If e.MenuType = GridMenuType.Row Or e.MenuType = GridMenuType.Summary Then
            Dim currentGridView As GridView = TryCast(sender, GridView)
            If currentGridView Is Nothing Then
                Return
            End If
            Dim context As RiskContext = TryCast(GalvatorForm.FormToContext(currentGridView.GridControl.FindForm()), RiskContext)
            If context Is Nothing Then
                Return
            End If
            With e.Menu.Items
                ' multiSelect controls Select All and copy with headers, while multiSelectCells
                ' requires more than two visible columns in cell selection mode and controls the
                ' column and row items.
                Dim multiSelect As Boolean = currentGridView.OptionsSelection.MultiSelect
                Dim multiSelectCells As Boolean = currentGridView.VisibleColumns.Count > 2 AndAlso currentGridView.OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect
                Dim validFocusedCell As Boolean = currentGridView.IsValidRowHandle(currentGridView.FocusedRowHandle)
                If multiSelect Then
                    .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.SelectAll, Nothing, Nothing, Nothing), Sub() currentGridView.SelectAll()) With {.BeginGroup = e.Menu.Items.Any(Function(x) x.Visible), .Enabled = currentGridView.OptionsSelection.MultiSelect})
                End If
                If multiSelectCells Then
                    If multiSelect Then
                        .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.SelectColumn, Nothing, Nothing, Nothing),
                                            Sub()
                                                ' The cursor position is read when the item is
                                                ' clicked and converted to grid client coordinates.
                                                ' If no column is hit there, nothing is selected.
                                                Dim clientPoint As Point = currentGridView.GridControl.PointToClient(Control.MousePosition)
                                                Dim hitInfo As GridHitInfo = currentGridView.CalcHitInfo(clientPoint)
                                                If hitInfo.Column IsNot Nothing Then
                                                    DXGridUtil.SelectAllInColumn(currentGridView, hitInfo.Column, False, False)
                                                End If
                                            End Sub))
                        ' Selects every cell in the row that has focus when the item is clicked.
                        .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.SelectRow, Nothing, Nothing, Nothing), Sub() DXGridUtil.SelectAllInRow(currentGridView, currentGridView.FocusedRowHandle, False)))
                    End If
                End If
                ' The copy call passes the grid, a headers flag and fixed numeric arguments
                ' straight through to DXGridUtil.CopyGridView. The item is disabled without a
                ' valid focused row.
                .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.CopySelection, Nothing, Nothing, Nothing), Sub() DXGridUtil.CopyGridView(currentGridView, False, False, 100000, 16000, Nothing)) With {.Enabled = validFocusedCell, .BeginGroup = multiSelectCells})
                ' Copy with headers is offered only when the view allows multi-select.
                If multiSelect Then
                    .Add(New DXMenuItem(RiskTable.PopUpMenu(context, RiskTablePopUpMenu.CopyWithHeaders, Nothing, Nothing, Nothing), Sub() DXGridUtil.CopyGridView(currentGridView, True, False, 100000, 16000, Nothing)) With {.Enabled = validFocusedCell})
                End If
            End With
        End If
    End Sub

    ''' <summary>
    ''' Draws a localized "no data" message centered over the empty grid, unless another handler has
    ''' already handled the event.
    ''' </summary>
    Private Shared Sub OnGridView_CustomDrawEmptyForeground(ByVal sender As Object, ByVal e As CustomDrawEventArgs)
        If e.Handled = False Then
            Dim currentGridView As GridView = TryCast(sender, GridView)
            If currentGridView Is Nothing Then
                Return
            End If
            Dim context As WinFormsProductContext = GalvatorForm.FormToContext(currentGridView.GridControl.FindForm())
            If context Is Nothing Then
                Return
            End If
            ' The default background is drawn first, so the message appears on top of it and not
            ' on a blank area.
            e.DefaultDraw()
            Dim noDataText As String = PalTable.Message(context, PalTableMessage.NoDataText, Nothing, Nothing, Nothing)
            Dim fontTextSize As Size = e.Appearance.CalcTextSize(e.Cache, noDataText, e.Bounds.Width).ToSize
            ' Integer division centers the text. For example, bounds at X 10 and width 400 with
            ' text 100 wide give 10 + 300 \ 2 = 160. Text wider than the bounds gives a negative
            ' offset.
            Dim X As Integer = e.Bounds.X + (e.Bounds.Width - fontTextSize.Width) \ 2
            Dim Y As Integer = e.Bounds.Y + (e.Bounds.Height - fontTextSize.Height) \ 2
            Dim rect As New Rectangle(New Point(X, Y), fontTextSize)
            e.Appearance.DrawString(e.Cache, noDataText, rect)
        End If
    End Sub

    ''' <summary>
    ''' Redraws group rows for four known field names, and leaves all other group rows to the grid's
    ''' default painting because Handled stays False.
    ''' </summary>
    Private Shared Sub OnGridView_CustomDrawGroupRow(ByVal sender As Object, ByVal e As RowObjectCustomDrawEventArgs)
        Dim rowInfo As GridGroupRowInfo = TryCast(e.Info, GridGroupRowInfo)
        If rowInfo IsNot Nothing Then
            Dim text As String = Nothing
            Dim image As Bitmap = Nothing
            Dim column As GridColumn = rowInfo.Column
            Select Case column.FieldName
                Case "DataType"
                    ' Removes the "Caption: " prefix the grid puts in group text, so "DataType:
                    ' Curve" is shown as "Curve".
                    text = rowInfo.GroupText.TrimStart.Replace(column.Caption & ": ", String.Empty)
                Case "Workbook"
                    ' The five leading spaces leave room for the Excel icon, which is drawn over
                    ' the start of the text further down.
                    text = "     " & rowInfo.GroupText.TrimStart.Replace(column.Caption & ": ", String.Empty)
                    image = My.Resources.Resources.Excel.ToBitmap
                Case "Worksheet"
                    text = "     " & rowInfo.GroupText.TrimStart.Replace(column.Caption & ": ", String.Empty)
                    image = My.Resources.Resources.SpreadSheet.ToBitmap
                Case "Category"
                    ' Builds text such as "Category: Market (12)", where the count is the number
                    ' of child rows directly under this group row.
                    text = String.Format("{0}: {1} ({2})", _
                                       column.Caption, _
                                       rowInfo.GroupValueText, _
                                       rowInfo.View.GetChildRowCount(e.RowHandle))
                Case Else
                    Return
            End Select
            ' The background is filled before the text is painted, because the default painting is
            ' suppressed at the end.
            e.Info.Paint.FillRectangle(e.Graphics, e.Appearance.GetBackBrush(e.Cache), e.Bounds)
            If text IsNot Nothing Then
                rowInfo.GroupText = text
                e.Painter.DrawObject(rowInfo)
            End If
            ' TryCast is followed directly by a member access, so this line throws if the sender
            ' is not a GridView.
            Dim showCheckBox = TryCast(sender, GridView).OptionsSelection.ShowCheckBoxSelectorInGroupRow = DefaultBoolean.True
            ' The icon is placed just right of the expand button, at its natural size, and is left
            ' out when group rows show a selection checkbox.
            If image IsNot Nothing AndAlso showCheckBox = False Then
                Dim bounds As Rectangle = New Rectangle(rowInfo.ButtonBounds.Right, rowInfo.Bounds.Y, image.Width, image.Height)
                e.Graphics.DrawImage(image, bounds)
            End If
            ' Marking the event handled stops the grid from painting the default group row over
            ' this drawing.
            e.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Draws status cells as a row of SVG icons. This applies only to columns with field name
    ''' "Status" whose value is a non-empty RiskTableStatusItemCollection and whose Tag holds a
    ''' RiskFieldInfoStatus.
    ''' </summary>
    Private Shared Sub OnGridView_CustomDrawCell(ByVal sender As Object, ByVal e As RowCellCustomDrawEventArgs)
        ' Any exception is swallowed, and the cell is then left with its default drawing.
        Try
            If Not e.Column.FieldName = "Status" OrElse e.CellValue Is Nothing Then
                Return
            End If
            Dim view = TryCast(sender, GridView)
            If view Is Nothing Then Return
            Dim collection = TryCast(e.CellValue, RiskTableStatusItemCollection)
            If collection Is Nothing OrElse collection.Count = 0 Then Return
            Dim status = TryCast(e.Column.Tag, RiskFieldInfoStatus)
            If status Is Nothing Then Return

            Dim scaleFactor As SizeF = view.GridControl.ScaleFactor

            'check if the column needs to be resized
            With status
                ' Keys are copied to an array first so the loop can write back into the collection
                ' it is reading. Flags only go from False to True, so a location seen in any
                ' painted cell stays active for the whole column.
                For Each key In .ActiveLocations.Keys.ToArray
                    .ActiveLocations(key) = .ActiveLocations(key) OrElse collection.HasItem(key)
                Next
                ' Adds one indent for each group level and detail level. For example, a best width
                ' of 60 with two groups and an indent of 20 gives 100.
                Dim svgBestWidth As Integer = .GetBestWidth + (view.GroupCount + view.DetailLevel) * view.LevelIndent
                ' The stored width only grows. The real resize is posted to run after this paint,
                ' so the layout does not change while the cell is being drawn, and it is scaled to
                ' pixels, so 100 at a 1.5 factor becomes 150.
                If .Width < svgBestWidth Then
                    .Width = svgBestWidth
                    view.GridControl.BeginInvokeSafe(
                                 Sub()
                                     Dim newWidth As Integer = CType(scaleFactor.Width * svgBestWidth, Integer)
                                     e.Column.Resize(newWidth)
                                 End Sub)
                End If
            End With

            'get the number of locations that could be active for the column
            Dim locationCount = status.GetActiveCount()

            ' Each active location owns one slot, whether or not this cell has an item for it, so
            ' icons line up across rows. The cell is split into 2 × count parts and icons are
            ' centered on the odd parts; a width of 120 with three locations gives parts of 20 and
            ' centers at 20, 60 and 100.
            Dim locationIndex = -1
            For Each location In status.ActiveLocations
                If collection.HasItem(location.Key) Then
                    locationIndex += 1
                    Dim locationBounds = e.Bounds
                    ' CType from Double to Integer rounds to the nearest integer, with ties going
                    ' to the even number.
                    Dim widthPerImage = CType(locationBounds.Width / (2 * locationCount), Integer)
                    Dim xMargin = ((2 * locationIndex) + 1) * widthPerImage
                    Dim yMargin = CInt(locationBounds.Height / 2)
                    ' Icons are 16 logical pixels, scaled by the control's DPI factor and centered
                    ' vertically in the cell.
                    Dim imageSize As New Size(CType(16 * scaleFactor.Width, Integer), CType(16 * scaleFactor.Height, Integer))
                    Dim imageLocation As New Point(locationBounds.X + xMargin - CInt(imageSize.Width / 2), locationBounds.Y + yMargin - CInt(imageSize.Height / 2))
                    Dim imageRectangle As New Rectangle(imageLocation, imageSize)
                    ' The collection decides which button image each location shows. The SVG is
                    ' rendered at the scaled size on every paint.
                    Dim image = SvgImageExtension.Render(SVGImages.GetButtonImage(collection.GetImageToDisplay(location.Key)), imageSize, Nothing, DefaultBoolean.Default, DefaultBoolean.Default)
                    e.Graphics.DrawImage(image, imageRectangle)
                ElseIf location.Value Then
                    locationIndex += 1
                End If
            Next
            ' The display text is cleared so the grid's own drawing does not print the cell value
            ' over the icons.
            e.DisplayText = ""
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Shows the tooltip of the status icon under the cursor. The slot arithmetic copies
    ''' OnGridView_CustomDrawCell exactly, so hit tests match the drawn icons, and any change to one
    ''' must be made in the other.
    ''' </summary>
    Private Shared Sub OnGridView_MouseMove(ByVal sender As Object, ByVal e As MouseEventArgs)
        Try
            Dim View As GridView = DirectCast(sender, GridView)
            Dim info As GridHitInfo = View.CalcHitInfo(e.Location)
            ' OrElse skips the Column access when the cursor is not over a data cell, because
            ' Column can be Nothing there.
            If Not info.InRowCell OrElse Not info.Column.FieldName = "Status" Then
                Return
            End If
            Dim vi As GridViewInfo = DirectCast(View.GetViewInfo(), GridViewInfo)
            If vi Is Nothing Then
                Return
            End If
            ' Cell bounds are taken from the view info, so they are the same bounds the paint
            ' handler received.
            Dim cellInfo As GridCellInfo = vi.GetGridCellInfo(info)
            If cellInfo Is Nothing OrElse cellInfo.CellValue Is Nothing Then Return
            Dim collection = TryCast(cellInfo.CellValue, RiskTableStatusItemCollection)
            If collection Is Nothing OrElse collection.Count = 0 Then Return
            Dim status = TryCast(cellInfo.Column.Tag, RiskFieldInfoStatus)
            If status Is Nothing Then Return
            Dim scaleFactor As SizeF = info.Column.View.GridControl.ScaleFactor
            Dim locationCount = status.GetActiveCount
            Dim locationIndex = -1
            Dim ToolTipText As String = Nothing

            For Each location In status.ActiveLocations
                If collection.HasItem(location.Key) Then
                    locationIndex += 1
                    Dim locationBounds = cellInfo.Bounds
                    Dim widthPerImage = CType(locationBounds.Width / (2 * locationCount), Integer)
                    Dim xMargin = ((2 * locationIndex) + 1) * widthPerImage
                    Dim yMargin = CInt(locationBounds.Height / 2)
                    Dim imageSize As New Size(CType(16 * scaleFactor.Width, Integer), CType(16 * scaleFactor.Height, Integer))
                    Dim imageLocation As New Point(locationBounds.X + xMargin - CInt(imageSize.Width / 2), locationBounds.Y + yMargin - CInt(imageSize.Height / 2))
                    Dim imageRectangle As New Rectangle(imageLocation, imageSize)
                    ' HitPoint and the cell bounds are both in grid client coordinates. The first
                    ' icon that contains the point wins.
                    If imageRectangle.Contains(info.HitPoint) Then
                        ToolTipText = collection.GetToolTipToDisplay(location.Key)
                        Exit For
                    End If
                ElseIf location.Value Then
                    locationIndex += 1
                End If
            Next

            ' The hint is shown at the screen cursor position. Moving over an empty slot or a gap
            ' hides it, but leaving the cell through the early returns above does not.
            If Not String.IsNullOrEmpty(ToolTipText) Then
                ToolTipController.DefaultController.ShowHint(ToolTipText, "", Control.MousePosition)
            Else
                ToolTipController.DefaultController.HideHint()
            End If
        Catch ex As Exception
            'do nothing
        End Try
    End Sub

    ''' <summary>
    ''' Starting from the focused group row, keeps moving down through expanded groups until a data
    ''' row is focused. A collapsed group is expanded instead and focus stays on it, so nested
    ''' expanded groups such as Category then Workbook step down to their first data row.
    ''' </summary>
    Private Shared Sub FocusChildRow(ByVal s As Object)
        Try
            Dim currentGridView As GridView = TryCast(s, GridView)
            If currentGridView Is Nothing Then
                Return
            End If
            With currentGridView
                Dim initialRow As Integer = .FocusedRowHandle
                While .IsGroupRow(.FocusedRowHandle)
                    If (.GetRowExpanded(.FocusedRowHandle)) Then
                        .MoveNext()
                        ' If MoveNext leaves focus on the starting row, the loop stops so it
                        ' cannot spin forever.
                        If (initialRow = .FocusedRowHandle) Then
                            Exit While
                        End If
                    Else
                        .ExpandGroupRow(.FocusedRowHandle)
                        Exit While
                    End If
                End While
            End With
        Catch ex As Exception
            'do nothing
        End Try
    End Sub
End Class
