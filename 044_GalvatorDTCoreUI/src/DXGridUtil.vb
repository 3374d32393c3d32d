Option Explicit On
Option Infer On

Imports System.Text
Imports DevExpress.Utils
Imports DevExpress.XtraBars
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.DXErrorProvider
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.Utils.Controls
Imports DevExpress.Utils.Drawing
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Controls
Imports DevExpress.XtraGrid.Views.BandedGrid
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraVerticalGrid
Imports DevExpress.XtraVerticalGrid.Events
Imports DevExpress.XtraVerticalGrid.Rows
Imports DevExpress.XtraVerticalGrid.ViewInfo
Imports DevExpress.Data
Imports DevExpress.Export
Imports DevExpress.XtraPrinting
Imports Galvator.DT.Core

#Region " DXGridUtil Class "

''' <summary>
''' This class contains utility functions that relate to DevExpress XtraGrid
''' and XtraVerticalGrid objects. Unlike GridUtil, these methods are directly
''' dependent upon DevExpress and cannot be used when running headless on the
''' ExportManager. They are part of Galvator.DT.CoreUI8.dll.
''' </summary>
''' <remarks></remarks>
Public Class DXGridUtil
#Region " CellMergeSelectionHelper Class "

    ''' <summary>
    ''' The DevExpress XtraGrid control does not provide an option that will return
    ''' a list of the DataRows within a group of merged cells. This class supplies
    ''' the support necessary to add this functionality and then rely on the 
    ''' DevExpress GridView's AllowCellMerge feature.
    ''' </summary>
    ''' <remarks></remarks>
    Public Class CellMergeSelectionHelper
#Region " Instance Fields "

        ''' <summary>
        ''' This is changed only through Attach and Detach, which move the event handlers along
        ''' with it.
        ''' </summary>
        Protected m_View As GridView
        ''' <summary>
        ''' Row handles selected while cell merging is on. They are kept here because in that
        ''' mode the view's own selection is not used. Membership tests search the list
        ''' linearly.
        ''' </summary>
        Protected m_Selection As List(Of Integer)
        ''' <summary>
        ''' The visible index of the last plain or Ctrl click. A Shift focus change selects from
        ''' here. Integer.MinValue means no anchor has been set yet.
        ''' </summary>
        Private m_Anchor As Integer

#End Region
#Region " Constructor "

        Public Sub New()
            m_Anchor = Integer.MinValue
            m_Selection = New List(Of Integer)()
        End Sub

        Public Sub New(view As GridView)
            ' The parameterless constructor runs first, so the list exists before Attach
            ' clears it.
            MyClass.New()
            Me.View = view
            ' The anchor starts at the focused row, so a first Shift move selects from there.
            m_Anchor = m_View.GetVisibleIndex(view.FocusedRowHandle)
        End Sub
#End Region
#Region " View Property "

        Public Property View As GridView
            Get
                Return m_View
            End Get
            Set(value As GridView)
                ' Assigning the same view does nothing, so handlers are never attached twice.
                ' A different view starts with an empty selection because Attach clears it.
                If m_View IsNot value Then
                    Detach()
                    Attach(value)
                End If
            End Set
        End Property
#End Region
#Region " SelectedCount Property "

        Public ReadOnly Property SelectedCount As Integer
            Get
                Return m_Selection.Count
            End Get
        End Property
#End Region
#Region " MergedRows Property "

        Public Function GetSelectedRows() As Integer()
            ' Without cell merging the view's own selection is used and the helper list is
            ' ignored.
            If View.OptionsView.AllowCellMerge Then
                Return m_Selection.ToArray()
            Else
                Return View.GetSelectedRows()
            End If
        End Function
#End Region
#Region " Selection Methods "

        Public Sub ClearSelection()
            m_Selection.Clear()
            Invalidate()
        End Sub

        Public Sub SelectAll()
            If View.OptionsView.AllowCellMerge Then
                m_Selection.Clear()

                ' Data row handles run from 0 to DataRowCount - 1, so this stores every data
                ' row. Group rows are never stored.
                For j As Integer = 0 To m_View.DataRowCount - 1
                    m_Selection.Add(j)
                Next j

                Invalidate()
            Else
                View.SelectAll()
            End If
        End Sub

        Public Sub SelectGroup(rowHandle As Integer, [select] As Boolean)
            ' A group that is already fully selected is left alone when selecting. Deselecting
            ' always walks all of its children.
            If Not IsGroupRowSelected(rowHandle) OrElse Not [select] Then
                Dim count As Integer = m_View.GetChildRowCount(rowHandle)

                For j As Integer = 0 To count - 1
                    Dim childRowHandle As Integer = m_View.GetChildRowHandle(rowHandle, j)

                    If m_View.IsGroupRow(childRowHandle) Then
                        SelectGroup(childRowHandle, [select])
                    Else
                        ' Children change without a repaint each time, and one Invalidate
                        ' follows the whole group.
                        SelectRow(childRowHandle, [select], False)
                    End If
                Next j

                Invalidate()
            End If
        End Sub

        Public Sub SelectRow(rowHandle As Integer, [select] As Boolean)
            SelectRow(rowHandle, [select], True)
        End Sub

        Public Sub InvertRowSelection(rowHandle As Integer)
            ' A handle is either a data row or a group row, so at most one of these two
            ' branches runs.
            If View.IsDataRow(rowHandle) Then
                SelectRow(rowHandle, Not IsRowSelected(rowHandle))
            End If

            If View.IsGroupRow(rowHandle) Then
                SelectGroup(rowHandle, Not IsGroupRowSelected(rowHandle))
            End If
        End Sub

        ''' <summary>
        ''' This recurses through nested groups. A group with no children counts as selected.
        ''' </summary>
        Public Function IsGroupRowSelected(rowHandle As Integer) As Boolean
            Dim count As Integer = m_View.GetChildRowCount(rowHandle)

            For j As Integer = 0 To count - 1
                Dim childRowHandle As Integer = m_View.GetChildRowHandle(rowHandle, j)

                If m_View.IsGroupRow(childRowHandle) Then
                    If Not IsGroupRowSelected(childRowHandle) Then
                        Return False
                    End If
                ElseIf Not IsRowSelected(childRowHandle) Then
                    Return False
                End If
            Next j

            Return True
        End Function

        Public Function IsRowSelected(rowHandle As Integer) As Boolean
            If m_View.IsGroupRow(rowHandle) Then
                Return IsGroupRowSelected(rowHandle)
            End If

            ' Group rows are never in the list; their state is always derived from their
            ' children.
            Return m_Selection.Contains(rowHandle)
        End Function

#End Region
#Region " Attach/Detach Methods "

        Protected Overridable Sub Attach(view As GridView)
            If view Is Nothing Then Return
            ' A selection belongs to one view, so it is discarded when the view changes.
            m_Selection.Clear()
            Me.m_View = view
            ' BeginUpdate and EndUpdate around the subscriptions make the view repaint once
            ' afterwards.
            view.BeginUpdate()
            Try
                AddHandler view.FocusedRowChanged, AddressOf View_FocusedRowChanged
                AddHandler view.RowStyle, AddressOf View_RowStyle
            Finally
                view.EndUpdate()
            End Try
        End Sub

        Protected Overridable Sub Detach()
            If m_View Is Nothing Then Return
            ' Handlers must be removed from the same view instance they were added to, which
            ' is why this runs before m_View is cleared.
            RemoveHandler m_View.FocusedRowChanged, AddressOf View_FocusedRowChanged
            RemoveHandler m_View.RowStyle, AddressOf View_RowStyle
            m_View = Nothing
        End Sub

#End Region
#Region " Invalidate Method "

        Private Sub Invalidate()
            ' The editor is closed first so it does not paint over the new highlight. The
            ' empty BeginUpdate and EndUpdate pair forces a repaint, which raises RowStyle
            ' again for every row.
            m_View.CloseEditor()
            m_View.BeginUpdate()
            m_View.EndUpdate()
        End Sub

#End Region

        Private Sub SelectRow(rowHandle As Integer, [select] As Boolean, invalidateView As Boolean)
            ' Nothing changes when the row is already in the requested state, so the list
            ' never holds a handle twice.
            If [IsRowSelected](rowHandle) <> [select] Then
                If [select] Then
                    m_Selection.Add(rowHandle)
                Else
                    m_Selection.Remove(rowHandle)
                End If

                If invalidateView Then Invalidate()
            End If
        End Sub

#Region " FocusedRowChanged Event Handler "

        Private Sub View_FocusedRowChanged(sender As Object, e As DevExpress.XtraGrid.Views.Base.FocusedRowChangedEventArgs)
            ' This handler does nothing unless cell merging is on. Otherwise the view handles
            ' selection itself.
            If View.OptionsView.AllowCellMerge Then
                Dim rowHandle As Integer = e.FocusedRowHandle

                ' The comparison is exact, so Shift held together with Ctrl does not take this
                ' path.
                If Control.ModifierKeys = Keys.Shift Then
                    m_Selection.Clear()
                    Dim anchorIndex As Integer = If(m_Anchor = Integer.MinValue, m_View.GetVisibleIndex(rowHandle), m_Anchor)
                    Dim currentIndex As Integer = m_View.GetVisibleIndex(rowHandle)

                    ' The bounds are swapped so the loop always runs upward. For example,
                    ' anchor 8 and current 3 become the range 3 to 8.
                    If anchorIndex > currentIndex Then
                        Dim t As Integer = anchorIndex
                        anchorIndex = currentIndex
                        currentIndex = t
                    End If

                    For j As Integer = anchorIndex To currentIndex
                        ' Visible indices are turned back into row handles because the list
                        ' stores handles.
                        Dim handle As Integer = m_View.GetVisibleRowHandle(j)
                        SelectRow(handle, True, False)
                    Next j

                    ' The anchor is kept, so repeated Shift moves keep extending from the same
                    ' starting row.
                    Invalidate()
                Else
                    ' Only Ctrl on its own keeps the earlier selection; any other modifier
                    ' state starts a new one.
                    If Control.ModifierKeys <> Keys.Control Then
                        m_Selection.Clear()
                    End If

                    InvertRowSelection(rowHandle)
                    m_Anchor = m_View.GetVisibleIndex(rowHandle)
                End If

                If Control.ModifierKeys = Keys.Shift AndAlso m_View.IsGroupRow(rowHandle) Then
                    InvertRowSelection(rowHandle)
                    m_Anchor = m_View.GetVisibleIndex(rowHandle)
                End If
            End If
        End Sub

        Private Sub View_RowStyle(sender As Object, e As RowStyleEventArgs)
            If View.OptionsView.AllowCellMerge Then
                If Not View.IsGroupRow(e.RowHandle) Then
                    If [IsRowSelected](e.RowHandle) Then
                        ' Only data rows are highlighted, and only while cell merging is on.
                        e.Appearance.BackColor = DrawingUtil.GetHighlightColor()
                    End If
                End If
            End If
        End Sub

#End Region
    End Class
#End Region

#Region " Default Setup and Style Methods "

    ''' <summary>
    ''' This method applies default options to the passed DevExpress XtraGrid.Views.GridView object.
    ''' These standardized option settings allow the Galvator DT screens to share a uniform look
    ''' and feel.
    ''' </summary>
    ''' <param name="p_GridView"></param>
    ''' <param name="p_Editable"></param>
    ''' <param name="p_ColumnAutoWidth"></param>
    ''' <param name="p_AllowMultipleCellSelection"></param>
    ''' <param name="p_HandleCtrlC"></param>
    ''' <remarks></remarks>
    Public Shared Sub ApplyGridViewDefaults(ByRef p_GridView As GridView, Optional p_Editable As Boolean = False,
                                            Optional p_ColumnAutoWidth As Boolean = False, Optional p_AllowMultipleCellSelection As Boolean = True,
                                            Optional p_HandleCtrlC As Boolean = True)
        ' The handlers below are added on every call, so calling this twice on the same view
        ' attaches each handler twice.
        With p_GridView

            ' Set default header behavior to wrap header text by word 
            .Appearance.HeaderPanel.Options.UseTextOptions = True

            .Appearance.HeaderPanel.TextOptions.WordWrap = WordWrap.Wrap

            ' Set the print appearance of the headers to be left aligned without wrapping
            .AppearancePrint.HeaderPanel.Options.UseTextOptions = True

            .AppearancePrint.HeaderPanel.TextOptions.WordWrap = WordWrap.NoWrap

            .AppearancePrint.HeaderPanel.TextOptions.HAlignment = HorzAlignment.Near

            'Control whether view creates UI columns and rows for every data field.
            .OptionsBehavior.AutoPopulateColumns = False

            ' Determines whether group rows are expanded when data is first fetched or changed.
            .OptionsBehavior.AutoExpandAllGroups = True

            ' Determines whether the end-user can clear all group rows at a time by clicking
            ' the bound Group Panel's close button
            .OptionsBehavior.AllowFixedGroups = DefaultBoolean.True

            ' Allows or forbids editing cells
            .OptionsBehavior.Editable = p_Editable

            ' Specifies how the editor is shown within cells
            .OptionsBehavior.EditorShowMode = EditorShowMode.MouseUp

            ' Disable the ability to filter anything except payload data
            .OptionsCustomization.AllowFilter = False

            ' Allow the user to resize columns
            .OptionsCustomization.AllowColumnResizing = True

            ' Disable the ability of the user to move columns
            .OptionsCustomization.AllowColumnMoving = False

            ' Enable clicking on multiple cells
            .OptionsSelection.MultiSelect = p_AllowMultipleCellSelection

            ' Allow ctrl-click and shift-click to extend selection (this feature requires
            ' the above option to be set to True
            .OptionsSelection.MultiSelectMode = GridMultiSelectMode.CellSelect

            ' Make the selection visible even after focus is lost
            .OptionsSelection.EnableAppearanceHideSelection = True

            .OptionsSelection.EnableAppearanceFocusedCell = True

            .OptionsSelection.EnableAppearanceFocusedRow = True

            ' Allow copying; copy plain text without column headers or collapsed data
            .OptionsClipboard.AllowCopy = DefaultBoolean.[True]

            ' These clipboard options govern the view's built-in copy. Ctrl+C is handled below
            ' through CopyGridView, which takes only CopyColumnHeaders from here.
            .OptionsClipboard.CopyColumnHeaders = DefaultBoolean.False

            .OptionsClipboard.CopyCollapsedData = DefaultBoolean.False

            .OptionsClipboard.PasteMode = DevExpress.Export.PasteMode.Append

            .OptionsClipboard.ClipboardMode = DevExpress.Export.ClipboardMode.PlainText

            ' Disable the display of the Group Panel within a GridControl
            .OptionsView.ShowGroupPanel = False

            ' Disable the display of the indicator field
            .OptionsView.ShowIndicator = False

            ' Disable the display of the automatic filter row
            .OptionsView.ShowAutoFilterRow = False

            ' Disable showing the automatic filter panel
            .OptionsView.ShowFilterPanelMode = ShowFilterPanelMode.Never

            ' Disable the default style option (in favor of custom route appearance)
            .OptionsPrint.UsePrintStyles = False

            ' Enable user to set the column width as needed on the payload
            .OptionsPrint.AutoWidth = False

            ' Allows column headers to be multiline
            .OptionsPrint.AllowMultilineHeaders = True

            ' Allows the user to cancel the print or export operation
            .OptionsPrint.AllowCancelPrintExport = True

            ' Determines whether all group rows become expanded when printing
            .OptionsPrint.ExpandAllGroups = False

            ' Determines whether all details become expanded when printing
            .OptionsPrint.ExpandAllDetails = False

            ' Determines whether to include a View's details in the printout
            .OptionsPrint.PrintDetails = True

            ' Determines whether to print only the selected rows
            .OptionsPrint.PrintSelectedRowsOnly = False

            ' Determines whether to display the progress window when printing or exporting.
            .OptionsPrint.ShowPrintExportProgress = False

            .OptionsView.ColumnHeaderAutoHeight = DefaultBoolean.True

            ' if false - width set manually.
            .OptionsView.ColumnAutoWidth = p_ColumnAutoWidth

            .OptionsView.ShowGroupExpandCollapseButtons = True

            .OptionsView.HeaderFilterButtonShowMode = FilterButtonShowMode.SmartTag

            ' show column hints in case horizontal scrollbar hides any columns
            .OptionsHint.ShowColumnHeaderHints = True

            ' Enables the column menu
            .OptionsMenu.EnableColumnMenu = True

            ' Allows selection when using keyboard to move from cell to cell
            .OptionsNavigation.EnterMoveNextColumn = True

            ' Controls the display of the horizontal / vertical scrollbar
            .HorzScrollVisibility = ScrollVisibility.Auto

            .VertScrollVisibility = ScrollVisibility.Auto

            ' Specifies the width, in pixels, of the focus rectangle painted around a focused row
            ' 2 is more visible, helps to aid user see visually where the focus is on the grid, this increases the width of the left most rectangle around a focused cell.
            ' value of 1 is same as default, in this case while displaying, the left most cell of the focused cell is highlighted as well, this is hard to see.
            .FixedLineWidth = 2

            ' Hides any child indentation which would move child data over
            .LevelIndent = 5
            ' Hide the items of the group row popup menu.
            AddHandler .PopupMenuShowing, Sub(sender, e)
                                              ' Only the group row menu is emptied. Column header
                                              ' menus keep their items.
                                              If e.MenuType = GridMenuType.Group Then

                                                  For Each menuItem As DevExpress.Utils.Menu.DXMenuItem In CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items

                                                      If menuItem IsNot Nothing Then
                                                          menuItem.Visible = False
                                                      End If

                                                  Next

                                              End If
                                          End Sub

            ' Replace the context menu of the active editor when it is shown.
            AddHandler .ShownEditor, Sub(sender, e)
                                         Dim activeEditor As BaseEdit = .ActiveEditor
                                         If activeEditor IsNot Nothing Then
                                             ' An empty ContextMenu replaces the editor's own
                                             ' menu, so right-clicking while editing shows
                                             ' nothing.
                                             activeEditor.ContextMenu = New ContextMenu()
                                             If p_HandleCtrlC Then
                                                 ' The Ctrl+C handling inside an open editor is set
                                                 ' up only when p_HandleCtrlC is True.
                                                 Dim editorHandler As New DXGridActiveEditorEventHandler(activeEditor)
                                             End If
                                         End If
                                     End Sub
            ' Handle the Tab, Space and Ctrl-C keyboard keys when they are pushed.
            AddHandler .GridControl.ProcessGridKey, Sub(sender, e)
                                                        ' Tab always leaves the grid instead of moving
                                                        ' between cells. An open editor is closed first so
                                                        ' its value is committed.
                                                        If e.KeyCode = Keys.Tab Then
                                                            If .IsEditing Then
                                                                .CloseEditor()
                                                            End If
                                                            ' Tab with no modifiers moves to the next control,
                                                            ' and with any modifier, such as Shift, to the
                                                            ' previous one.
                                                            .GridControl.FindForm().SelectNextControl(.GridControl, e.Modifiers = Keys.None, True, True, True)
                                                            e.Handled = True
                                                        ElseIf e.KeyCode = Keys.Space AndAlso .IsEditorFocused Then
                                                            ' Space opens the popup only for combo box editors.
                                                            ' For other editors it passes through unchanged.
                                                            If GetType(ComboBoxEdit).IsInstanceOfType(.ActiveEditor) Then
                                                                CType(.ActiveEditor, ComboBoxEdit).ShowPopup()
                                                                e.Handled = True
                                                            End If
                                                        ElseIf e.Control And e.KeyCode = Keys.C Then
                                                            ' The focused view may be a detail view inside this
                                                            ' grid control, so that view is the one copied.
                                                            Dim focusedGridView As GridView = TryCast(TryCast(sender, GridControl).FocusedView, GridView)
                                                            ' Headers follow the view's CopyColumnHeaders
                                                            ' setting, which defaults to False above. The copy
                                                            ' is limited to 100000 rows and 16000 columns.
                                                            DXGridUtil.CopyGridView(focusedGridView, focusedGridView.OptionsClipboard.CopyColumnHeaders = DefaultBoolean.True, False, 100000, 16000, Nothing)
                                                            e.Handled = True
                                                        End If
                                                    End Sub
            ' Add an event to highlight the selected cells with the standard select color
            AddHandler .CustomDrawCell, Sub(sender, e)
                                            ' Every selected cell is painted with the highlight
                                            ' color, whether or not it is focused.
                                            If .IsCellSelected(e.RowHandle, e.Column) Then
                                                e.Appearance.BackColor = DrawingUtil.GetHighlightColor()
                                            End If
                                        End Sub
            ' Add an event to prevent horizontal scrolling with the arrow keys.
            AddHandler .KeyDown, Sub(sender, e)
                                     Dim focusedColumn As GridColumn = .FocusedColumn
                                     If focusedColumn IsNot Nothing Then
                                         ' AndAlso binds tighter than OrElse, so this reads as
                                         ' (first column and Left) or (last column and Right).
                                         ' Only the bare arrow keys are blocked, since KeyData
                                         ' includes modifiers.
                                         If focusedColumn.VisibleIndex = 0 AndAlso e.KeyData = Keys.Left OrElse focusedColumn.VisibleIndex = .VisibleColumns.Count - 1 AndAlso e.KeyData = Keys.Right Then
                                             e.Handled = True
                                         End If
                                     End If
                                 End Sub

            ' Add an event handler to allow a mouse click on a column header to select the column.
            AddHandler .MouseDown, Sub(sender, e)
                                       Dim view As GridView = TryCast(sender, GridView)
                                       If view IsNot Nothing Then
                                           Dim hitInfo As GridHitInfo = view.CalcHitInfo(e.Location)
                                           ' Only clicks on a column header are handled. Clicks
                                           ' on cells keep the default behavior.
                                           If hitInfo.HitTest = GridHitTest.Column Then
                                               ' Focus moves only to columns that allow it, but the
                                               ' column is selected either way.
                                               If hitInfo.Column.OptionsColumn.AllowFocus Then
                                                   view.FocusedColumn = hitInfo.Column
                                               End If
                                               ' Shift is not honoured here. Each header click
                                               ' replaces the selection unless Ctrl is held.
                                               SelectAllInColumn(view, hitInfo.Column, False, False)
                                           End If
                                       End If
                                   End Sub


        End With
    End Sub

    ''' <summary>
    ''' This method applies default options to the passed DevExpress XtraVerticalGrid.VGridControl object.
    ''' These standardized option settings allow the Galvator DT screens to share a uniform look
    ''' and feel.
    ''' </summary>
    ''' <param name="p_VGridControl"></param>
    ''' <param name="p_Editable"></param>
    ''' <remarks></remarks>
    Public Shared Sub ApplyVGridControlDefaults(ByRef p_VGridControl As VGridControl, Optional p_Editable As Boolean = False, Optional p_LevelIndent As Integer = 0)
        With p_VGridControl

            '//////////// Appearance settings ////////////////////////////////////////////////////////////////

            ' Set the background color for the rows at the left hand side
            .Appearance.RowHeaderPanel.BackColor = Color.Beige

            'Do not display a beige background in a high contrast display
            .Appearance.RowHeaderPanel.Options.UseBackColor = Not SystemInformation.HighContrast

            '//////////// Behavior settings ////////////////////////////////////////////////////////////////

            'When copying the vertical grid behavior is to copy only values to the clipboard, excluding the first column.
            'This rarely works well with the Galvator Data Tools.  Instead the rows and values that are selected are copied
            'to the clipboard, including the first column.
            .OptionsBehavior.CopyToClipboardWithRowHeaders = False

            .OptionsBehavior.DragRowHeaders = False

            'Allows or forbids editing cells.
            .OptionsBehavior.Editable = p_Editable

            .OptionsBehavior.ResizeRowHeaders = True

            .OptionsBehavior.ResizeHeaderPanel = True

            .OptionsBehavior.ResizeRowValues = True

            .OptionsBehavior.SmartExpand = True

            '//////////// Filtering settings ////////////////////////////////////////////////////////////////

            'Disable the ability to filter
            .OptionsFilter.AllowFilter = False
            .OptionsFilter.AllowFilterEditor = False

            '//////////// View settings ////////////////////////////////////////////////////////////////

            'Specifies the width, in pixels, of the focus rectangle painted around a focused row.
            .OptionsView.FixedLineWidth = 2

            'Determines how category indentation values are calculated.
            .OptionsView.CategoryLevelIndentStyle = CategoryLevelIndentStyle.SameForAllCategories

            'Hides any child indentation which would move child data over.
            .OptionsView.ShowRootLevelIndent = False
            .OptionsView.LevelIndent = p_LevelIndent

            'Displays toggle buttons for each category.
            .OptionsView.ShowButtons = True

            '//////////// Selection and Focus settings ////////////////////////////////////////////////////////////////
            'Enables the end-user to select more than one cell at a time.
            .OptionsSelectionAndFocus.MultiSelect = True

            .OptionsSelectionAndFocus.MultiSelectMode = MultiSelectMode.CellSelect

            .OptionsSelectionAndFocus.EnableAppearanceSelectedRowHeader = True

            .OptionsSelectionAndFocus.EnableAppearanceFocusedRow = True

            ' Add an event to ensure that the popup context menu items are hidden.
            AddHandler .PopupMenuShowing, Sub(sender, e)
                                              ' Only menus of the Menu view type are emptied.
                                              ' Other popup kinds keep their items.
                                              If e.Menu.MenuViewType = DevExpress.Utils.Menu.MenuViewType.Menu Then

                                                  For Each menuItem As DevExpress.Utils.Menu.DXMenuItem In CType(e.Menu, DevExpress.Utils.Menu.DXSubMenuItem).Items

                                                      If menuItem IsNot Nothing Then
                                                          menuItem.Visible = False
                                                      End If

                                                  Next

                                              End If
                                          End Sub

            ' Ctrl+C passes the control's current CopyToClipboardWithRowHeaders value, which
            ' is set to False above, so captions are left out unless that option is changed
            ' later.
            AddHandler .KeyDown, Sub(s, e)
                                     If e.Control And e.KeyCode = Keys.C Then
                                         Dim vGridControl As VGridControl = CType(s, VGridControl)
                                         DXGridUtil.CopyVGridControl(vGridControl, vGridControl.OptionsBehavior.CopyToClipboardWithRowHeaders, False)
                                         e.Handled = True
                                     End If
                                 End Sub

        End With
    End Sub

    ''' <summary>
    ''' This method applies general XtraGrid column settings to a PalGridColumnInfo
    ''' </summary>
    ''' <param name="p_GridColumn">The grid column</param>
    ''' <param name="p_UnboundType">The column data type</param>
    ''' <param name="p_Width"></param>
    ''' <param name="p_IsFixed"></param>
    ''' <param name="p_AllowEdit"></param>
    ''' <param name="p_AllowSort"></param>
    ''' <param name="p_AllowMove"></param>
    ''' <param name="p_AllowShowHide"></param>
    ''' <param name="p_AllowFilter"></param>
    ''' <param name="p_AllowResize"></param>
    ''' <param name="p_AllowCellMerge"></param>
    ''' <param name="p_CellHorzAlignment"></param>
    ''' <param name="p_HeaderHorzAlignment"></param>
    ''' <param name="p_CorrectDPI"></param>
    ''' <param name="p_CellWrap"></param>
    ''' <param name="p_HeaderWrap"></param>
    ''' <remarks></remarks>
    Public Shared Sub ApplyDefaultsToGridColumn(ByRef p_GridColumn As GridColumn, p_UnboundType As UnboundColumnType, Optional p_Width As Integer = 0,
                                                Optional p_IsFixed As Boolean = False,
                                                Optional p_AllowEdit As Boolean = False, Optional p_AllowSort As Boolean = False, Optional p_AllowMove As Boolean = False,
                                                Optional p_AllowShowHide As Boolean = False, Optional p_AllowFilter As Boolean = False, Optional p_AllowResize As Boolean = True,
                                                Optional p_AllowCellMerge As Boolean = False,
                                                Optional p_CellHorzAlignment As HorzAlignment = Nothing, Optional p_HeaderHorzAlignment As HorzAlignment = Nothing,
                                                Optional p_CorrectDPI As Boolean = True, Optional p_CellWrap As Boolean = False, Optional p_HeaderWrap As Boolean = False)

        With p_GridColumn

            '////////////////////////////////////////////////////////////////////
            ' Set the unbound type for sorting
            .UnboundType = p_UnboundType

            ' Allows text options to be set
            .AppearanceCell.Options.UseTextOptions = True

            ' Allows line wrapping and vertical alignment for containing line feeds
            .AppearanceCell.TextOptions.VAlignment = VertAlignment.Center

            ' HorizAlign the data based on the DataType
            If p_CellHorzAlignment = Nothing Then
                ' HorzAlignment passed as Nothing is HorzAlignment.Default, so passing Default
                ' explicitly also selects the alignment based on the column type.
                .AppearanceCell.TextOptions.HAlignment = GetDefaultGridColumnHAlignment(p_UnboundType, p_IsFixed)
            Else
                .AppearanceCell.TextOptions.HAlignment = p_CellHorzAlignment
            End If

            ' Line wrapping of the cells
            .AppearanceCell.TextOptions.WordWrap = If(p_CellWrap, WordWrap.Wrap, WordWrap.NoWrap)

            ' Allows header text options to be set
            .AppearanceHeader.Options.UseTextOptions = True

            ' Use the default trimming for header text
            .AppearanceHeader.TextOptions.Trimming = Trimming.Default

            ' Sets header alignment to same as cells
            If p_HeaderHorzAlignment = Nothing Then
                ' With no header override, the header gets the same type-based alignment as
                ' the cells.
                .AppearanceHeader.TextOptions.HAlignment = GetDefaultGridColumnHAlignment(p_UnboundType, p_IsFixed)
            Else
                .AppearanceHeader.TextOptions.HAlignment = p_HeaderHorzAlignment
            End If

            ' Line wrapping of the header
            .AppearanceHeader.TextOptions.WordWrap = If(p_HeaderWrap, WordWrap.Wrap, WordWrap.NoWrap)


            If p_IsFixed Then
                .Fixed = FixedStyle.Left
            Else
                .Fixed = FixedStyle.None
            End If

            .OptionsColumn.AllowSort = If(p_AllowSort, DefaultBoolean.True, DefaultBoolean.False)

            ' Restrict the editing of a column
            .OptionsColumn.AllowEdit = p_AllowEdit

            ' Restrict the showing or hiding of a column
            .OptionsColumn.AllowShowHide = p_AllowShowHide

            ' Restrict the moving of a column
            .OptionsColumn.AllowMove = p_AllowMove

            ' Restrict the filtering of a column
            .OptionsFilter.AllowFilter = p_AllowFilter

            ' Restrict the filtering of a column
            .OptionsFilter.AllowAutoFilter = p_AllowFilter

            ' Restrict the resizing of a column
            .OptionsColumn.AllowSize = p_AllowResize

            ' Disallow the cell merging frature
            .OptionsColumn.AllowMerge = If(p_AllowCellMerge, DefaultBoolean.True, DefaultBoolean.False)

            ' A width of 0 or less leaves both the width and FixedWidth untouched. Any
            ' positive width is fixed, which also makes ApplyBestFit skip the column.
            If p_Width > 0 Then
                .OptionsColumn.FixedWidth = True
                If p_CorrectDPI AndAlso .View IsNot Nothing Then
                    ' For example, 100 at a ScaleFactor.Width of 1.5 gives 150 pixels. This
                    ' reads the grid through .View; a column without a view keeps the
                    ' unscaled width.
                    .Width = CInt(.View.GridControl.ScaleFactor.Width * p_Width)
                Else
                    .Width = p_Width
                End If
            End If
        End With

    End Sub
#End Region


    ''' <summary>
    ''' This method will calculate the appropriate width of all visible columns and, if possible,
    ''' set the grid to auto-fill. If auto-fill is not possible, then it will set ColumnAutoWidth.
    ''' </summary>
    ''' <param name="p_GridView"></param>
    ''' <param name="p_GridBestFitMode"></param>
    ''' <param name="p_BestFitMaxRowCount"></param>
    ''' <param name="p_AutoFillColumnName"></param>
    ''' <param name="p_MaxAutoWidthColumnCount"></param>
    ''' <param name="p_MaxAutoColumnWidth"></param>
    ''' <remarks></remarks>
    Public Shared Sub ApplyBestFit(p_GridView As GridView, Optional p_GridBestFitMode As GridBestFitMode = GridBestFitMode.Fast,
                                   Optional p_BestFitMaxRowCount As Integer = -1, Optional p_AutoFillColumnName As String = Nothing,
                                   Optional p_MaxAutoWidthColumnCount As Integer = Nothing, Optional p_MaxAutoColumnWidth As Integer = 300)
        With p_GridView
            ' The mode is saved here so the Finally block can restore it even if measuring
            ' fails.
            Dim showButtonMode = .OptionsView.ShowButtonMode
            Try
                .OptionsView.BeginUpdate()
                ' Auto width is turned off so the measured widths are not stretched. It is
                ' turned back on only by the branch further down.
                .OptionsView.ColumnAutoWidth = False
                .OptionsView.BestFitMode = p_GridBestFitMode
                ' When the view has more than 100 rows, at most 100 rows are measured. The
                ' value -1 is kept only when it was requested and RowCount is 100 or less.
                .OptionsView.BestFitMaxRowCount = If(p_BestFitMaxRowCount = -1 AndAlso .RowCount <= 100, p_BestFitMaxRowCount, 100)
                ' Buttons are shown in every cell while measuring, so the button width is
                ' included in each best width.
                .OptionsView.ShowButtonMode = ShowButtonModeEnum.ShowAlways
                ' Show the editor buttons in all cells while calculating best width.
                Dim totalVisibleWidth As Integer = 0
                For Each gridColumn In .VisibleColumns.ToArray()
                    ' Fixed-width columns keep their width but still count toward the total.
                    If Not gridColumn.OptionsColumn.FixedWidth Then
                        Dim bestWidth As Integer = gridColumn.GetBestWidth()
                        ' The cap is scaled for DPI. For example, the default 300 at a scale
                        ' of 1.25 gives 375 pixels.
                        Dim maxWidth As Integer = CInt(.GridControl.ScaleFactor.Width * p_MaxAutoColumnWidth)
                        gridColumn.Width = If(bestWidth > maxWidth, maxWidth, bestWidth)
                    End If

                    totalVisibleWidth += gridColumn.VisibleWidth
                Next

                ' if the total width of all visible columns is less than the view width ...
                If totalVisibleWidth <= .ViewRect.Width Then
                    'Find column that AutoFill will fill
                    Dim AutoFillColumn As GridColumn = .Columns.ColumnByFieldName(p_AutoFillColumnName)
                    ' A named fill column takes precedence. A name that is not found, or a
                    ' hidden column, falls through to the column-count test.
                    If AutoFillColumn IsNot Nothing AndAlso AutoFillColumn.Visible Then
                        .AutoFillColumn = AutoFillColumn
                    ' All columns are stretched only when the visible column count is no more
                    ' than p_MaxAutoWidthColumnCount.
                    ElseIf .VisibleColumns.Count <= p_MaxAutoWidthColumnCount Then
                        .OptionsView.ColumnAutoWidth = True
                    End If
                End If
            Catch ex As Exception
            Finally
                ' Both restores run in the Finally block, so the view is left usable even
                ' after an exception.
                .OptionsView.ShowButtonMode = showButtonMode
                .OptionsView.EndUpdate()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' This method will sort a column of a gridview based upon the provided sort order.
    ''' The previous sort order will be cleared and the new sort order will be applied. 
    ''' </summary>
    ''' <param name="p_GridColumn">The column to sort</param>
    ''' <param name="p_SortOrder">The order in which to absolutely sort the column (don't toggle)</param>
    ''' <remarks></remarks>
    Public Shared Sub SortColumn(p_GridColumn As GridColumn, p_SortOrder As ColumnSortOrder)

        With p_GridColumn.View
            ' BeginSort and EndSort turn clearing the old sort and setting the new one into a
            ' single resort.
            .BeginSort()
            Try
                .ClearSorting()
                ' Setting SortOrder directly applies the order given instead of toggling it.
                p_GridColumn.SortOrder = p_SortOrder
            Finally
                .EndSort()
            End Try
        End With

    End Sub

#Region " Drawing Methods "

    ''' <summary>
    ''' This method is used to draw whole-row separators on the given DevExpress
    ''' XtraVerticalGrid.VGridControl object.
    ''' </summary>
    ''' <param name="p_VGridControl">The control</param>
    ''' <param name="p_Graphics">The graphics object</param>
    ''' <param name="p_SeperatorIdentifier">Row name leading character that signifies a special division. 
    ''' Default is always to use the pipe symbol.</param>
    ''' <remarks></remarks>
    Public Shared Sub DrawRowSeparator(p_VGridControl As VGridControl, p_Graphics As Graphics, Optional p_SeperatorIdentifier As Char = "|"c)
        ' Only rows in the current view info get a line, so rows scrolled out of view are
        ' skipped.
        For Each row As BaseRowViewInfo In p_VGridControl.ViewInfo.RowsViewInfo

            If row.Row.Properties.FieldName.StartsWith(p_SeperatorIdentifier) Then
                ' The line is drawn along the top edge of the row, across its full width.
                p_Graphics.DrawLine(Pens.LightGray, New Point(row.RowRect.Left, row.RowRect.Top), New Point(row.RowRect.Right, row.RowRect.Top))
            End If
        Next
    End Sub

#Region " DrawRowSeparators Method "

    ''' <summary>
    ''' Draws a separator line across all columns as, given Rows that start
    ''' with one of the provided Names.
    ''' </summary>
    ''' <param name="p_GridView"></param>
    ''' <param name="p_Graphics"></param>
    ''' <param name="p_Names"></param>
    ''' <param name="p_SeperatorIdentifier">Row name leading character that signifies a special division. 
    ''' Default is always to use the pipe symbol.</param>
    ''' <remarks></remarks>
    Public Shared Sub DrawRowSeparator(p_GridView As GridView, p_Graphics As Graphics, p_Names As IEnumerable(Of String), Optional p_SeperatorIdentifier As Char = "|"c)

        ' ensure viewinfo is valid
        p_GridView.GetViewInfo()

        ' transform collection into collection of (Index, Name) tuples
        ' filter out items that begin with named Divider characters
        ' select just the rowindex
        Dim rowIndices As IEnumerable(Of Integer) = p_Names _
            .Select(Function(x, i) New With {.Position = i, .Value = x}) _
            .Where(Function(item) item.Value.StartsWith(p_SeperatorIdentifier)) _
            .Select(Function(item) item.Position)

        ' draw the line
        DrawRowSeparator(p_GridView, p_Graphics, rowIndices)

    End Sub

#End Region
#Region " DrawRowSeparators Method "

    ''' <summary>
    ''' Draws a separator line above all columns as given RowHandles.
    ''' </summary>
    ''' <param name="p_GridView"></param>
    ''' <param name="p_Graphics"></param>
    ''' <param name="p_RowIndices"></param>
    ''' <param name="p_DrawBottom"></param>
    ''' <remarks></remarks>
    Public Shared Sub DrawRowSeparator(p_GridView As GridView, p_Graphics As Graphics, p_RowIndices As IEnumerable(Of Int32),
                                       Optional p_DrawBottom As Boolean = False)

        ' extract the current view info
        Dim gridViewInfo As GridViewInfo = TryCast(p_GridView.GetViewInfo(), GridViewInfo)

        ' RowsInfo holds only the rows currently laid out on screen.
        For Each row As GridRowInfo In gridViewInfo.RowsInfo

            ' Rows are matched by data source index, so positions in the names list must
            ' follow data source order, not the sorted or filtered display order.
            Dim rowIndex As Int32 = p_GridView.GetDataSourceRowIndex(row.RowHandle)

            ' p_RowIndices may be a deferred query, and Contains evaluates it again for every
            ' row drawn.
            If p_RowIndices.Contains(rowIndex) Then

                ' p_DrawBottom draws the line under the row instead of over it.
                If p_DrawBottom Then

                    p_Graphics.DrawLine(Pens.Gray, New Point(row.Bounds.Left, row.Bounds.Bottom), New Point(row.Bounds.Right, row.Bounds.Bottom))

                Else

                    p_Graphics.DrawLine(Pens.Gray, New Point(row.Bounds.Left, row.Bounds.Top), New Point(row.Bounds.Right, row.Bounds.Top))

                End If

            End If

        Next

    End Sub

#End Region

#End Region

    ''' <summary>
    ''' Sets a given error in a given control's editor
    ''' </summary>
    ''' <param name="p_CellInfo"></param>
    ''' <param name="p_ErrorIconText"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetErrorOnGridViewCell(p_CellInfo As BaseEditViewInfo, p_ErrorIconText As String)

        ' A null or empty text leaves the cell as it is. An error set earlier is not cleared
        ' here.
        If Not String.IsNullOrEmpty(p_ErrorIconText) Then
            p_CellInfo.ErrorIconText = p_ErrorIconText
            p_CellInfo.ShowErrorIcon = True
            ' The background is filled so the error icon is drawn on a painted cell.
            p_CellInfo.FillBackground = True
            p_CellInfo.ErrorIcon = DevExpress.XtraEditors.DXErrorProvider.DXErrorProvider.GetErrorIconInternal(ErrorType.Critical)
        End If

    End Sub

    ''' <summary>
    ''' Removes the small 'edit' pencil from data cells in a gridview
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Public Shared Sub CustomDrawRowIndicator_RemovePencil(sender As Object, e As RowIndicatorCustomDrawEventArgs)

        Try
            Dim gv As GridView = TryCast(sender, GridView)
            If e.RowHandle = gv.FocusedRowHandle Then
                e.Info.ImageIndex = 10 ' GridPainter.Indicator.ImageIndexEmpty
            End If
        Catch ex As Exception

        End Try

    End Sub

#Region " RemoveIconsFromFileterPanelPopups Method "

    ''' <summary>
    ''' Removes images (icons) from Find and Filter popup menu items inside a grid control
    ''' for Galvator DevExpress Upgrade
    ''' Reference Class file.
    ''' </summary>
    ''' <param name="p_Grid"></param>
    ''' <param name="p_BarManager"></param>
    ''' <remarks></remarks>
    Public Shared Sub RemoveIconsFromFindPanelPopups(ByVal p_Grid As GridControl, ByVal p_BarManager As BarManager)

        ' The handler runs each time a FindControl is added to the grid, so it must be
        ' attached before the find panel first appears.
        AddHandler p_Grid.ControlAdded, Sub(sender As Object, e As ControlEventArgs)
                                            Dim control As FindControl = TryCast(e.Control, FindControl)

                                            If control IsNot Nothing Then
                                                WinFormUtil.RemoveIconsFromTextEditContextMenu(control, p_BarManager)
                                            End If
                                        End Sub

    End Sub

#End Region

    ''' <summary>
    ''' Determine whether a column is or is not fixed.
    ''' </summary>
    ''' <param name="p_Column"></param>
    ''' <param name="p_FixedStyle"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function IsFixedColumn(p_Column As GridColumn, Optional p_FixedStyle As FixedStyle = FixedStyle.Left) As Boolean

        ' A banded column takes its fixed state from its owner band, and the column's own
        ' Fixed value is ignored.
        If TypeOf p_Column Is BandedGridColumn Then
            Dim bandedColumn As BandedGridColumn = CType(p_Column, BandedGridColumn)

            ' A banded column with no band is never reported as fixed.
            If bandedColumn.OwnerBand Is Nothing Then Return False

            Return bandedColumn.OwnerBand.Fixed = p_FixedStyle
        End If

        Return p_Column.Fixed = p_FixedStyle

    End Function

    ''' <summary>
    ''' Sets focus on a given cell/field name in a given row of a grid
    ''' </summary>
    ''' <param name="p_GridView"></param>
    ''' <param name="p_FieldName"></param>
    ''' <param name="p_RowHandle"></param>
    ''' <param name="p_ShowEditor"></param>
    ''' <remarks></remarks>
    Public Shared Sub SetFocusOnCell(p_GridView As GridView, p_FieldName As String, p_RowHandle As Integer, Optional p_ShowEditor As Boolean = True)

        With p_GridView

            ' If they are the same, the focus is not set
            ' Hence the need to unfocus the current row and then focus it again
            If .FocusedRowHandle = p_RowHandle Then
                .FocusInvalidRow()
            End If

            ' In order for the ShowEditor method to work, the focused column must be different
            ' than the one to be focused
            If .FocusedColumn IsNot Nothing AndAlso .FocusedColumn.FieldName.Equals(p_FieldName) Then
                .FocusedColumn = Nothing
            End If

            ' Focus the specified row and cell
            .FocusedRowHandle = p_RowHandle
            .FocusedColumn = p_GridView.Columns(p_FieldName)

            ' Select all other cells in the row
            SelectAllInRow(p_GridView, p_RowHandle, False)

            ' The editor is opened only after the row and column are focused and the row is
            ' selected. RefreshEditor(True) reloads its value.
            If p_ShowEditor Then
                .ShowEditor()
                .RefreshEditor(True)
            End If

        End With

    End Sub

#Region " SelectAll Methods "

    ''' <summary>
    ''' Determines the MinRowIndex, MaxRowIndex, MinColIndex and MaxColIndex of a grid
    ''' </summary>
    ''' <param name="p_GridView"></param>
    ''' <param name="p_CellCount"></param>
    ''' <param name="p_MinRowIndex"></param>
    ''' <param name="p_MaxRowIndex"></param>
    ''' <param name="p_MinColIndex"></param>
    ''' <param name="p_MaxColIndex"></param>
    ''' <remarks></remarks>
    Public Shared Sub GetSelectionInfo(p_GridView As GridView, ByRef p_CellCount As Integer, ByRef p_MinRowIndex As Integer, ByRef p_MaxRowIndex As Integer, ByRef p_MinColIndex As Integer, ByRef p_MaxColIndex As Integer)

        Dim rowIndex, colIndex As Integer

        p_CellCount = 0
        ' With an empty selection p_CellCount stays 0 and the minimums and maximums keep these
        ' sentinel values, so callers must check p_CellCount before using them.
        p_MinRowIndex = Integer.MaxValue
        p_MaxRowIndex = Integer.MinValue
        p_MinColIndex = Integer.MaxValue
        p_MaxColIndex = Integer.MinValue

        For Each rowHandle In p_GridView.GetSelectedRows()
            ' Row bounds are data source indices and column bounds are AbsoluteIndex values,
            ' neither of which is a visible position.
            rowIndex = p_GridView.GetDataSourceRowIndex(rowHandle)
            If rowIndex < p_MinRowIndex Then p_MinRowIndex = rowIndex
            If rowIndex > p_MaxRowIndex Then p_MaxRowIndex = rowIndex

            For Each c As GridColumn In p_GridView.GetSelectedCells(rowHandle)
                colIndex = c.AbsoluteIndex
                If colIndex < p_MinColIndex Then p_MinColIndex = colIndex
                If colIndex > p_MaxColIndex Then p_MaxColIndex = colIndex
                p_CellCount += 1
            Next

        Next

    End Sub

    ''' <summary>
    ''' Programmatically selects all the cells in the given column 
    ''' </summary>
    ''' <param name="p_GridView">The gridview</param>
    ''' <param name="p_GridColumn">The column to select</param>
    ''' <remarks></remarks>
    Public Shared Sub SelectAllInColumn(p_GridView As GridView, p_GridColumn As GridColumn, Optional p_FocusColumn As Boolean = False, Optional p_SupportShiftKey As Boolean = False)
        With p_GridView

            Try

                ' Focus changes happen before BeginSelection, so the focus change is not
                ' batched with the selection.
                If p_FocusColumn Then
                    ' Set focus on a different column
                    ' Otherwise on the last row p_GridColumn does not get selected because it is already focused
                    ' and then p_FocusColumn assignment does nothing
                    .FocusedColumn = Nothing

                    ' Set focus on the specified column
                    .FocusedColumn = p_GridColumn
                End If

                ' Prevent graphic oscillation by designating the start of this update block
                .BeginSelection()

                ' Test if the shift-key is pressed
                ' If so select (add) a range of columns to the selection. Otherwise select alone.
                If p_SupportShiftKey AndAlso Control.ModifierKeys = Keys.Shift Then

                    ' Obtain the current range of selected rows so it can be augmented and then programmatically replace.
                    ' NOTE this is unfortunately necessary because the DevExpress grid does not provide a per range selection
                    Dim selectedCellCount As Integer, selectedMinRowIndex, selectedMaxRowIndex, selectedMinColIndex, selectedMaxColIndex As Integer
                    GetSelectionInfo(p_GridView, selectedCellCount, selectedMinRowIndex, selectedMaxRowIndex, selectedMinColIndex, selectedMaxColIndex)

                    ' determine the starting point of the added range of columns
                    Dim referenceCol As Integer

                    referenceCol = p_GridColumn.AbsoluteIndex
                    Dim startCol As Integer = referenceCol
                    Dim endCol As Integer = referenceCol
                    If selectedCellCount > 0 Then
                        ' For example, with columns 2 to 5 selected, Shift-clicking column 7
                        ' selects 2 to 7 and column 1 selects 1 to 5. Column 3, inside the
                        ' range, adds only column 3, because nothing is cleared on this path.
                        If referenceCol <= selectedMinColIndex Then
                            startCol = referenceCol
                            endCol = selectedMaxColIndex
                        ElseIf referenceCol >= selectedMaxColIndex Then
                            startCol = selectedMinColIndex
                            endCol = referenceCol
                        End If
                    End If

                    ' Add (select) rows in range of columns less reference column
                    For col = startCol To endCol
                        For row = 0 To .RowCount - 1
                            ' Columns(col) is indexed by absolute index, which matches the
                            ' AbsoluteIndex values the range was built from.
                            .SelectCell(p_GridView.GetRowHandle(row), p_GridView.Columns(col))
                        Next
                    Next

                Else

                    ' clear the selection if not holding the Ctrl key down.
                    If Control.ModifierKeys <> Keys.Control Then
                        .ClearSelection()
                    End If

                    ' Select (add) the specified cells highlighting all in the named column
                    For row = 0 To .RowCount - 1
                        ' Without Ctrl the new column replaces the selection; with Ctrl it is
                        ' added.
                        .SelectCell(row, p_GridColumn)
                    Next

                End If
            Finally
                'End updating operation
                .EndSelection()
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Programmatically selects all the cells in the given row
    ''' </summary>
    ''' <param name="p_GridView">The gridview</param>
    ''' <param name="p_RowHandle"></param>
    ''' <remarks></remarks>
    Public Shared Sub SelectAllInRow(p_GridView As GridView, p_RowHandle As Integer, Optional p_SupportShiftKey As Boolean = False)
        With p_GridView

            Try

                ' Prevent graphic oscillation by designating the start of this update block
                .BeginSelection()

                ' Test if the shift-key is pressed
                ' If so select (add) a range of rows to the selection. Otherwise select alone.
                If p_SupportShiftKey AndAlso Control.ModifierKeys = Keys.Shift Then

                    ' Obtain the current range of selected rows so it can be augmented and then programmatically replace.
                    ' NOTE this is unfortunately necessary because the DevExpress grid does not provide a per range selection
                    Dim selectedCellCount As Integer, selectedMinRowIndex, selectedMaxRowIndex, selectedMinColIndex, selectedMaxColIndex As Integer
                    GetSelectionInfo(p_GridView, selectedCellCount, selectedMinRowIndex, selectedMaxRowIndex, selectedMinColIndex, selectedMaxColIndex)

                    ' determine the start point of the added range of rows
                    Dim referenceRow As Integer
                    referenceRow = p_GridView.GetDataSourceRowIndex(p_RowHandle)

                    Dim startRow As Integer = referenceRow
                    Dim endRow As Integer = referenceRow
                    If selectedCellCount > 0 Then
                        ' For example, with data rows 4 to 9 selected, Shift-selecting row 12
                        ' gives 4 to 12 and row 2 gives 2 to 9. A row inside the range adds
                        ' only that row.
                        If referenceRow <= selectedMinRowIndex Then
                            startRow = referenceRow
                            endRow = selectedMaxRowIndex
                        ElseIf referenceRow >= selectedMaxRowIndex Then
                            startRow = selectedMinRowIndex
                            endRow = referenceRow
                        End If
                    End If

                    ' Add (select) rows in range of rows less reference row
                    For row = startRow To endRow
                        .SelectRow(p_GridView.GetRowHandle(row))
                    Next

                Else

                    ' clear the selection to enforce single row selection regardless of the shift-key
                    If Control.ModifierKeys <> Keys.Control Then
                        .ClearSelection()
                    End If

                    ' Select (add) the row
                    .SelectRow(p_RowHandle)

                End If
            Finally
                ' End updating operation
                .EndSelection()
            End Try
        End With
    End Sub

#End Region

    ''' <summary>
    ''' Programmatically selects all records in VGridControl - BUT will not scroll up to record 1, keeps the view on record 1 now selected,
    ''' this is the max records that VGrid knows about.
    ''' 
    ''' When used in R8 and is passed a datasource bound VGridControl, no matter how many records are selected, will always copy max 1000 records,
    ''' as the datasource initially holds 1000 records at most and when R8 is used, datasource is set.
    ''' </summary>
    ''' <param name="p_VGridControl">The VGridControl</param>
    ''' <remarks></remarks>
    Public Shared Sub SelectAllRecords(p_VGridControl As VGridControl)

        With p_VGridControl

            'If datasource is set then only the first 1000 records get selected.
            If .OptionsSelectionAndFocus.MultiSelect Then

                Try

                    ' BeginUpdate and EndUpdate keep the control from repainting for every
                    ' single selection.
                    .BeginUpdate()

                    Select Case .OptionsSelectionAndFocus.MultiSelectMode

                        Case MultiSelectMode.CellSelect

                            ' In cell mode every visible row is crossed with every record, so
                            ' the work grows with rows times records.
                            For i = 0 To .VisibleRows.Count - 1
                                Dim rowProperties As DevExpress.XtraVerticalGrid.Rows.RowProperties = .VisibleRows(i).Properties
                                For r = 0 To .RecordCount - 1
                                    Dim recordIndex As Integer = .GetDataSourceRecordIndex(r)
                                    .SelectCell(recordIndex, rowProperties)
                                Next
                            Next

                        Case MultiSelectMode.RecordSelect ' called by Extract Listing.

                            For i = 0 To .RecordCount - 1
                                .GetDataSourceRecordIndex(i)
                                .SelectRecord(i)
                            Next

                        Case MultiSelectMode.RowSelect

                            ' In row mode whole rows are selected, so RecordCount does not
                            ' matter here.
                            For i = 0 To .VisibleRows.Count - 1
                                Dim row As BaseRow = .VisibleRows(i)
                                .SelectRow(row)
                            Next

                    End Select

                Catch ex As Exception
                Finally
                    .EndUpdate()
                End Try

            End If

        End With

    End Sub

    ''' <summary>
    ''' Returns True if the selected rows in a GridView do not have gaps (specified as rows
    ''' that are not selected)
    ''' </summary>
    ''' <param name="p_GridView">The GridView.</param>
    ''' <returns>True if the selected rows are contiguous.</returns>
    ''' <remarks></remarks>
    Public Shared Function RowSelectionHasNoGaps(p_GridView As GridView) As Boolean
        Dim selectedRows As Integer() = p_GridView.GetSelectedRows()
        ' For example, {3, 4, 5} matches Range(3, 3) and has no gaps, while {3, 5} does not.
        ' The test also requires the handles to be in ascending order. Zero or one selected
        ' row always passes.
        Return selectedRows.Count() < 2 OrElse Enumerable.Range(selectedRows.Min(), selectedRows.Count()).SequenceEqual(selectedRows)
    End Function

    ''' <summary>
    ''' Returns an array of the selected rows, first checking if cell merge is active,
    ''' and if it is, then first consulting the optional CellMergeSelectionHelper.
    ''' </summary>
    ''' <param name="p_GridView">The GridView.</param>
    ''' <param name="p_SelectionHelper">A CellMergeSelectionHelper that determines the
    ''' selected rows if cell merge is active. No effect if cell merge is not active.</param>
    ''' <returns>A Integer array containing the indices of the selected rows.</returns>
    ''' <remarks></remarks>
    Public Shared Function GetSelectedRows(p_GridView As GridView, Optional p_SelectionHelper As CellMergeSelectionHelper = Nothing) As Integer()

        ' The helper's array is used whenever a helper is given. The view's selection is the
        ' fallback.
        Dim selectedRows As Integer() = If(p_SelectionHelper IsNot Nothing, p_SelectionHelper.GetSelectedRows(), Nothing)
        If selectedRows Is Nothing Then selectedRows = p_GridView.GetSelectedRows()

        ' if the grid row handles do not displayed in ascending order (after filtering) ...
        ' reorder the selected rows before constructing the array
        Dim d As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
        For Each rowHandle In selectedRows
            Dim index As Integer = p_GridView.GetVisibleIndex(rowHandle)
            ' Dictionary.Add throws ArgumentException if two handles share a visible index, so
            ' each handle may appear only once in the input.
            d.Add(index, rowHandle)
        Next

        ' Rows come back in on-screen order by visible index, not in the order the selection
        ' was made or the handles' numeric order.
        Return (From item In d Order By item.Key Select item.Value).ToArray()

    End Function

    ''' <summary>
    ''' Gets an array of the selected GridCells in a GridView.
    ''' </summary>
    ''' <param name="p_GridView">The GridView.</param>
    ''' <returns>An array of GridCell objects that represent the selected cell in the specified GridView
    ''' </returns>
    ''' <remarks></remarks>
    Public Shared Function GetSelectedCells(p_GridView As GridView) As GridCell()


        Dim selectedCells As GridCell() = p_GridView.GetSelectedCells()

        Dim d = New Dictionary(Of Long, GridCell)
        For Each gc In selectedCells
            ' The sort key is (visible row index + 1) * 100000 + visible column index, so
            ' sorting by key gives screen order row by row. For example, row 2, column 7 gives
            ' 300007, which sorts after row 1, column 50 at 200050. This ordering holds only
            ' while visible column indices stay below 100000.
            Dim index As Long = (CLng(p_GridView.GetVisibleIndex(gc.RowHandle)) + 1) * 100000 + gc.Column.VisibleIndex ' Use the address as key, not value (i.e. RowHandle + "-" + Col.FieldName), as this is faster
            d.Add(index, gc)
        Next

        Return (From item In d Order By item.Key Select item.Value).ToArray()
    End Function

    ''' <summary>
    ''' Copies the given GridView's cells to the clipboard if the conditions are met.
    ''' </summary>
    ''' <param name="p_GridView">The GridView. This will be modified by the passage of the reference argument.</param>
    ''' <param name="p_CopyColumnHeaders"></param>
    ''' <param name="p_CopyAll"></param>
    ''' <param name="p_MaximumNumberOfRowsToCopy"></param>
    ''' <param name="p_MaximumNumberOfColumnsToCopy">Old: what about when GridControl contains a GridView with Bands.</param>
    ''' <param name="p_SelectionHelper"></param>
    ''' <remarks></remarks>
    Public Shared Sub CopyGridView(ByRef p_GridView As GridView, p_CopyColumnHeaders As Boolean, Optional p_CopyAll As Boolean = False,
                                   Optional p_MaximumNumberOfRowsToCopy As Integer = 100000, Optional p_MaximumNumberOfColumnsToCopy As Integer = 16000,
                                   Optional p_SelectionHelper As CellMergeSelectionHelper = Nothing)

        ' Without a product context there is nowhere to report errors, so the copy silently
        ' does nothing.
        Dim winFormsContext As WinFormsProductContext = GalvatorForm.FormToContext(p_GridView.GridControl.FindForm())

        If winFormsContext Is Nothing Then
            Exit Sub
        End If

        ' get current property values so as to restore them at any time during execution
        With p_GridView

            Dim form As Form = Nothing
            Dim savedCursor As Cursor = Cursors.Default
            Dim progressWindow As ISimpleProgressWindow = Nothing
            Dim gridControlCopyColumnHeaders = .OptionsClipboard.CopyColumnHeaders
            Dim gridViewMultiSelectMode = .OptionsSelection.MultiSelectMode
            Dim gridViewAllowCellMerge = .OptionsView.AllowCellMerge

            Try
                ' Pending window messages are processed before the wait cursor is set and the
                ' copy begins.
                Application.DoEvents()
                form = p_GridView.GridControl.FindForm()
                savedCursor = form.Cursor
                form.Cursor = Cursors.WaitCursor

                ' WARNING - assignment followed by destructor causes a stack overflow in FCoreUI1.dll
                If p_CopyColumnHeaders Then
                    ' Forcing headers on applies only to this copy; the Finally block puts the
                    ' old value back.
                    .OptionsClipboard.CopyColumnHeaders = DefaultBoolean.True ' Copy headings regardless of gridControl setting
                End If

                ' next part corresponds to CTRL+A
                If p_CopyAll Then

                    ' copy whole grid, not only selected cells. Cell merging usually prevents this
                    If gridViewAllowCellMerge Then .OptionsView.AllowCellMerge = False
                    ' Only this local selector changes. The view's own MultiSelectMode is not
                    ' touched, so a copy-all always takes the whole-row path after SelectAll.
                    gridViewMultiSelectMode = GridMultiSelectMode.RowSelect ' not DevExpress.XtraPivotGrid.MultiSelectMode.ColumnRowSelect

                    ' This BeginSelection is paired with the EndSelection in the Finally
                    ' block. That block runs it only when p_CopyAll is set, and only after
                    ' clearing the selection, so a copy-all leaves the grid with nothing
                    ' selected.
                    .BeginSelection()
                    .SelectAll()
                Else

                    ' Special case to allow copy of a picture cell directly
                    Dim focusedValue = .GetFocusedValue()
                    Dim focusedImage = TryCast(focusedValue, Image)
                    If focusedImage IsNot Nothing Then
                        Clipboard.SetImage(focusedImage)
                        ' Exit Sub inside the Try still runs the Finally block, so the cursor
                        ' and the header option are restored. The image replaces the clipboard
                        ' contents and no text is copied.
                        Exit Sub
                    End If

                End If
                ' The exception is caught below and shown as a copy failure, so nothing
                ' reaches the clipboard. Merged grids can be copied only through a
                ' CellMergeSelectionHelper.
                If .OptionsView.AllowCellMerge AndAlso p_SelectionHelper Is Nothing Then
                    Throw New InvalidOperationException(PalTable.Message(winFormsContext, PalTableMessage.UnableToCopyMergedCells))
                End If

                Dim stringBuilder As New StringBuilder()

                ' Determine whether or not the selection is within the limits to paste into Excel.
                ' Throws if a limit is exceeded, returns true if copy should occur.
                Dim ShouldCopy_SelectionIsNotCorrctlyStructuredToPaste = Function(p_SelectedRowsCount As Integer, p_SelectedColumnsCount As Integer) As Boolean

                                                                             ' An empty selection returns False, and the caller
                                                                             ' then exits without touching the clipboard. The
                                                                             ' limits allow a margin of 10: with the defaults, up
                                                                             ' to 100010 rows and 16010 columns are accepted.
                                                                             If p_SelectedRowsCount = 0 Or p_SelectedColumnsCount = 0 Then
                                                                                 Return False
                                                                             ElseIf p_SelectedRowsCount > p_MaximumNumberOfRowsToCopy + 10 Then
                                                                                 Throw New Exception(PalTable.Message(winFormsContext, PalTableMessage.MaxRowsToCopyExceeded, p_MaximumNumberOfRowsToCopy))
                                                                             ElseIf p_SelectedColumnsCount > p_MaximumNumberOfColumnsToCopy + 10 Then
                                                                                 Throw New Exception(PalTable.Message(winFormsContext, PalTableMessage.MaxColumnsToCopyExceeded, p_MaximumNumberOfColumnsToCopy))
                                                                             Else
                                                                                 Return True
                                                                             End If

                                                                         End Function

                ' copy column headers to the string builder
                Dim CopyVisibleCaptionsToStringBuilder =
                    Sub(p_StringBuilder As StringBuilder, p_SelectedColumns As IEnumerable(Of GridColumn))
                        ' Captions come from the same ordered columns as the values, so
                        ' headers line up with the data.
                        Dim visibleColumnsCount As Integer = p_SelectedColumns.Count()

                        For i = 0 To visibleColumnsCount - 1

                            Dim visibleColumn As GridColumn = p_SelectedColumns(i)

                            If visibleColumn.OptionsColumn.Printable <> DefaultBoolean.False Then

                                ' Line breaks inside a caption become spaces, so the header
                                ' stays on a single clipboard line.
                                Dim caption As String = visibleColumn.Caption.Replace(vbCrLf, " ")

                                p_StringBuilder.Append(caption)

                                ' The last column gets no tab; the header line then ends with
                                ' a line break.
                                If i < visibleColumnsCount - 1 Then
                                    p_StringBuilder.Append(vbTab)
                                End If

                            End If

                        Next
                        p_StringBuilder.Append(vbCrLf)
                    End Sub

                ' The mode comes from the local copy, which a copy-all has switched to
                ' RowSelect.
                Select Case gridViewMultiSelectMode ' not DevExpress.XtraPivotGrid.MultiSelectMode.ColumnRowSelect

                    Case GridMultiSelectMode.CellSelect

                        ' Cells are taken in screen order, row by row, from the sorted
                        ' GetSelectedCells helper.
                        Dim selectedCells As GridCell() = GetSelectedCells(p_GridView)
                        Dim selectedCellsCount As Integer = selectedCells.Length
                        Dim selectedRowsCount As Integer = .SelectedRowsCount

                        ' Check whether selection is continguous
                        If selectedCellsCount = .VisibleColumns.Count * selectedRowsCount Then
                            GoTo case_copy_RowSelect
                        End If

                        'sorts the columns visible so that they are not displayed out of order in spreadsheet programs when displaed on the screen
                        Dim selectedColumnsInOrder =
                            From c In (From x In selectedCells Select x.Column).Distinct() Order By c.VisibleIndex

                        Dim selectedColumnsCount As Integer = selectedColumnsInOrder.Count()

                        Dim copy As Boolean = ShouldCopy_SelectionIsNotCorrctlyStructuredToPaste(selectedRowsCount, selectedColumnsCount)
                        If Not copy Then
                            Exit Sub
                        End If

                        If p_CopyColumnHeaders Then
                            CopyVisibleCaptionsToStringBuilder(stringBuilder, selectedColumnsInOrder)
                        End If

                        ' create a pump status for larger queries
                        progressWindow = If(selectedCellsCount > 1000, winFormsContext.ShowSimpleProgressWindow(PalTable.ProgressText(winFormsContext, PalTableProgressText.CopyingCells), Nothing, form, Nothing, True), Nothing)

                        ' Keep track of the first selected row
                        Dim firstSelectedRowHandle As Integer = selectedCells.First().RowHandle
                        ' Values are read by data source index through
                        ' GetListSourceRowCellValue, so raw cell values are copied rather than
                        ' display text.
                        Dim firstSelectedRowIndex As Integer = p_GridView.GetDataSourceRowIndex(firstSelectedRowHandle)

                        Dim currentColumn As Integer = 0
                        Dim currentGroupRow As Integer = 0

                        ' Loop through all the selected cells
                        For i = 0 To selectedCellsCount - 1

                            Dim gridCell As GridCell = selectedCells(i)

                            ' If we are on a new row, add the newline char
                            If gridCell.RowHandle <> firstSelectedRowHandle Then

                                ' A line break is written only when the row handle changes.
                                ' This depends on selectedCells being in row-major screen
                                ' order, which GetSelectedCells guarantees through its sort
                                ' key.
                                stringBuilder.Append(vbCrLf)

                                ' Update the rowhandle of interest
                                firstSelectedRowHandle = gridCell.RowHandle

                                ' Get the start of the new row
                                firstSelectedRowIndex = p_GridView.GetDataSourceRowIndex(firstSelectedRowHandle)

                                currentColumn = 0
                            End If

                            ' Data rows write cell values. Group rows write their display text
                            ' once, and later cells on the same group handle are skipped
                            ' through currentGroupRow.
                            If p_GridView.IsDataRow(firstSelectedRowHandle) Then
                                Dim gridColumn As GridColumn
                                ' This walks the ordered selected columns from where the
                                ' previous cell of this row stopped, writing a tab for each
                                ' column passed over. With columns A, B, C and a row where
                                ' only A and C are selected, the output is "a", then two tabs,
                                ' then "c", so C stays under its own header.
                                For currentSelectedColumn = currentColumn To selectedColumnsCount - 1

                                    ' Append the tab and continue
                                    gridColumn = selectedColumnsInOrder(currentSelectedColumn)

                                    If gridColumn.OptionsColumn.Printable <> DefaultBoolean.False Then

                                        ' Take the rowhandle and grab the cell value for our column
                                        If gridCell.Column Is gridColumn Then

                                            ' Picture cells are written as empty text, so the
                                            ' tab positions of the following columns stay the
                                            ' same.
                                            If gridColumn.RealColumnEdit.GetType() Is GetType(RepositoryItemPictureEdit) Then
                                                stringBuilder.Append(String.Empty)
                                            Else
                                                stringBuilder.Append(p_GridView.GetListSourceRowCellValue(firstSelectedRowIndex, gridColumn))
                                            End If

                                            ' The next cell in this row starts from this column
                                            ' again, so the first step of the next walk writes
                                            ' the tab that follows this value.
                                            currentColumn = currentSelectedColumn
                                            Exit For
                                        Else
                                            stringBuilder.Append(vbTab)
                                        End If
                                    End If

                                Next

                            ElseIf p_GridView.IsGroupRow(firstSelectedRowHandle) Then
                                ' Make sure we are not on the same grouping row
                                If firstSelectedRowHandle <> currentGroupRow Then
                                    stringBuilder.Append(p_GridView.GetGroupRowDisplayText(firstSelectedRowHandle))
                                    currentGroupRow = firstSelectedRowHandle
                                End If

                            End If

                            If progressWindow Is Nothing = False Then

                                Dim progressIndex = i + 1
                                ' The progress bar is updated every 1000 cells. For example,
                                ' 25000 cells at cell 5000 show 20 percent.
                                If progressIndex Mod 1000 = 0 Then
                                    progressWindow.PercentDone = ((progressIndex * 100) \ selectedCellsCount)
                                End If

                                ' Cancelling leaves the clipboard unchanged. The Finally block
                                ' still closes the window and restores the cursor.
                                If progressWindow.Canceled Then
                                    Exit Sub
                                End If

                            End If

                        Next

                    Case GridMultiSelectMode.RowSelect
case_copy_RowSelect:
                        ' Row handles are put in visible order first, so the lines appear in
                        ' the order shown on screen.
                        Dim selectedRows As Integer() = GetSelectedRows(p_GridView, p_SelectionHelper)
                        Dim selectedRowsCount As Integer = selectedRows.Length
                        Dim visibleColumns = .VisibleColumns
                        Dim visibleColumnsCount As Integer = visibleColumns.Count
                        Dim selectedCellsCount = (selectedRowsCount * visibleColumnsCount)

                        ' This check also guarantees at least one visible column, which the
                        ' split loop below needs for its last-column read.
                        Dim copy As Boolean = ShouldCopy_SelectionIsNotCorrctlyStructuredToPaste(selectedRowsCount, visibleColumnsCount)
                        If Not copy Then
                            Exit Sub
                        End If

                        If p_CopyColumnHeaders Then
                            CopyVisibleCaptionsToStringBuilder(stringBuilder, visibleColumns)
                        End If


                        ' create a pump status for larger queries
                        progressWindow = If(selectedCellsCount > 1000, winFormsContext.ShowSimpleProgressWindow(PalTable.ProgressText(winFormsContext, PalTableProgressText.CopyingCells), Nothing, form, Nothing, True), Nothing)

                        For rowIndex As Integer = 0 To selectedRowsCount - 1

                            Dim rowHandle As Integer = selectedRows(rowIndex)
                            Dim datasourceRowIndex As Integer = p_GridView.GetDataSourceRowIndex(rowHandle)

                            If p_GridView.IsDataRow(rowHandle) Then

                                ' The last column is written separately after this loop, so no
                                ' line ends with a tab.
                                For i As Integer = 0 To visibleColumnsCount - 2
                                    Dim gridColumn As GridColumn = visibleColumns(i)

                                    If gridColumn.OptionsColumn.Printable <> DefaultBoolean.False Then
                                        ' Fix handling of picture columns when copying to clipboard
                                        If gridColumn.RealColumnEdit.GetType() Is GetType(RepositoryItemPictureEdit) Then
                                            stringBuilder.Append(String.Empty)
                                        Else
                                            stringBuilder.Append(p_GridView.GetListSourceRowCellValue(datasourceRowIndex, gridColumn))
                                        End If

                                        stringBuilder.Append(vbTab)

                                        If progressWindow Is Nothing = False Then

                                            ' This is the running cell number across all rows.
                                            ' For example, with 10 columns, row 2 and column
                                            ' index 4 give 25.
                                            Dim progressIndex = (rowIndex * visibleColumnsCount) + (i + 1)

                                            If progressIndex Mod 1000 = 0 Then
                                                progressWindow.PercentDone = ((progressIndex * 100) \ selectedCellsCount)
                                            End If

                                            If progressWindow.Canceled Then
                                                Exit Sub
                                            End If
                                        End If

                                    End If
                                Next i

                                Dim gridColumn2 As GridColumn = visibleColumns(visibleColumnsCount - 1)

                                If gridColumn2.OptionsColumn.Printable <> DefaultBoolean.False Then
                                    ' Fix handling of picture columns when copying to clipboard
                                    If gridColumn2.RealColumnEdit.GetType() Is GetType(RepositoryItemPictureEdit) Then
                                        stringBuilder.Append(String.Empty)
                                    Else
                                        stringBuilder.Append(p_GridView.GetListSourceRowCellValue(datasourceRowIndex, gridColumn2))
                                    End If
                                End If
                                stringBuilder.Append(vbCrLf)

                            ElseIf p_GridView.IsGroupRow(rowHandle) Then
                                ' A group row becomes one line holding only its display text,
                                ' with no tabs.
                                stringBuilder.Append(p_GridView.GetGroupRowDisplayText(rowHandle))
                                stringBuilder.Append(vbCrLf)
                            End If
                        Next

                        '****END of middle routines, end part of this sub****.

                End Select

                ' The clipboard is replaced only once the whole text has been built. Every
                ' early exit above leaves it as it was.
                Clipboard.SetText(stringBuilder.ToString())

            Catch ex As Exception
                winFormsContext.DisplayAppException(ex, PalTable.Message(winFormsContext, PalTableMessage.UnableToCopyCells), False)
            Finally

                ' restore the original grid properties
                If p_CopyColumnHeaders Then
                    .OptionsClipboard.CopyColumnHeaders = gridControlCopyColumnHeaders
                End If

                If p_CopyAll Then
                    If gridViewAllowCellMerge Then
                        .OptionsView.AllowCellMerge = True
                    End If

                    ' A copy-all always ends with an empty selection, whatever was selected
                    ' before the copy.
                    .ClearSelection()
                    .EndSelection()
                End If

                If form Is Nothing = False Then
                    form.Cursor = savedCursor
                End If

                If progressWindow Is Nothing = False Then
                    progressWindow.Close()
                    progressWindow = Nothing
                End If

                ' This runs after every copy attempt, including early exits and failures.
                GCUtil.CollectAndRunFinalizers()
            End Try

        End With

    End Sub


    ''' <summary>
    ''' Copies the given VGridControl's cells to the clipboard if the conditions are met.
    ''' </summary>
    ''' <param name="p_VGridControl">The VGridControl. This will be modified by the passage of the reference argument.</param>
    ''' <param name="p_CopyRowHeaders">This option should always be set to True, as we want the row heading to be pasted as well, otherwise columns data will not line up with the correct headings.</param>
    ''' <param name="p_CopyAll">This option is rarely used, set to False if on screen only the visible data should be copied, set to True if to copy all data in the grid including those that are hidden.</param>
    ''' <remarks></remarks>
    Public Shared Sub CopyVGridControl(ByRef p_VGridControl As VGridControl, p_CopyRowHeaders As Boolean, Optional p_CopyAll As Boolean = False)

        ' get current property values so as to restore them at any time during execution
        Dim winFormsContext As WinFormsProductContext = GalvatorForm.FormToContext(p_VGridControl.FindForm())

        If winFormsContext Is Nothing Then
            Exit Sub
        End If

        With p_VGridControl

            Dim VGridControlCopyRowHeaders = .OptionsBehavior.CopyToClipboardWithRowHeaders

            Dim form As Form = Nothing
            Dim savedCursor As Cursor = Cursors.Default

            Try
                Application.DoEvents()
                form = .FindForm()
                savedCursor = form.Cursor
                form.Cursor = Cursors.WaitCursor

                If p_CopyRowHeaders Then
                    .OptionsBehavior.CopyToClipboardWithRowHeaders = True
                    ' Initially this property was set to False, as the option in R7
                    ' was far too simple, as in R7.2, Extract Listing needed to have its copy
                    ' to clipboard function change to make it a needed feature.
                End If

                If p_CopyAll Then
                    ' SelectAllRecords does nothing when MultiSelect is off. In that case only
                    ' the existing selection is copied.
                    SelectAllRecords(p_VGridControl)
                Else
                    ' Special case to allow copy of a picture cell directly
                    Dim focusedValue = .GetCellValue(.FocusedRow, .FocusedRecord)
                    Dim focusedImage = TryCast(focusedValue, Image)
                    If focusedImage IsNot Nothing Then
                        ' An image in the focused cell is copied as a picture and the method
                        ' ends. The Finally block still restores the cursor and the row header
                        ' option.
                        Clipboard.SetImage(focusedImage)
                        Exit Sub
                    End If
                End If

                Dim stringBuilder As New StringBuilder()
                Select Case .OptionsSelectionAndFocus.MultiSelectMode

                    Case MultiSelectMode.RecordSelect

                        Dim rows() As Integer = .GetSelectedRecords()

                        ' Records become columns in the copied text, so the column limit
                        ' applies here, with the same margin of 10 over 16000.
                        If rows IsNot Nothing AndAlso rows.Length > 16010 Then
                            Throw New Exception(PalTable.Message(winFormsContext, PalTableMessage.MaxRecordsToCopyExceeded, 16000.ToString("N0")))
                        End If

                        ' Each visible row becomes one line: the caption if requested, then
                        ' one value per selected record, separated by tabs and with no
                        ' trailing tab.
                        For i As Integer = 0 To .VisibleRows.Count - 1

                            Dim row As RowProperties = .VisibleRows(i).Properties

                            If p_CopyRowHeaders Then
                                stringBuilder.Append(row.Caption)
                                stringBuilder.Append(vbTab)
                            End If

                            For j As Integer = 0 To rows.Length - 2

                                Dim r As Integer = rows(j)
                                ' Selected record numbers are mapped through GetRecordIndex
                                ' before reading display text. Unlike the grid copy, this
                                ' copies formatted display text rather than raw values.
                                Dim Rec As Integer = .GetRecordIndex(r)

                                stringBuilder.Append(.GetCellDisplayText(row, Rec))
                                stringBuilder.Append(vbTab)
                            Next

                            Dim r2 As Integer = rows(rows.Length - 1)
                            Dim rec2 As Integer = .GetRecordIndex(r2)

                            stringBuilder.Append(.GetCellDisplayText(row, rec2))
                            stringBuilder.Append(vbCrLf)

                        Next

                    Case MultiSelectMode.CellSelect
                        Dim selectedCells() As RowValueInfo = .GetSelectedCells()

                        ' sorts the rows visible so that they are not displayed out of order in spreadsheet programs when displayed on the screen
                        selectedCells = (From x In selectedCells Order By x.Row.VisibleIndex).ToArray()

                        Dim addedRows As List(Of String) = New List(Of String)()

                        For Each rowValue In selectedCells
                            'each row
                            Dim fieldName As String = rowValue.Row.Properties.FieldName
                            ' Each field produces exactly one line, however many of its cells
                            ' are selected.
                            If addedRows.Contains(fieldName) Then
                                Continue For
                            End If

                            addedRows.Add(fieldName)

                            If p_CopyRowHeaders Then
                                stringBuilder.Append(rowValue.Row.Properties.Caption)
                                stringBuilder.Append(vbTab)
                            End If

                            Dim currentRowValues = (From row In selectedCells Where row.Properties.FieldName = fieldName)

                            ' Values follow their order in the sorted array, and every value,
                            ' including the last, is followed by a tab.
                            For Each currentRowValue In currentRowValues
                                stringBuilder.Append(.GetCellDisplayText(currentRowValue.Row, currentRowValue.RecordIndex))
                                stringBuilder.Append(vbTab)
                            Next
                            stringBuilder.Append(vbCrLf)
                        Next
                    Case DevExpress.XtraVerticalGrid.MultiSelectMode.RowSelect
                        Dim rows() As DevExpress.XtraVerticalGrid.Rows.BaseRow = .GetSelectedRows
                        'Excel restricts the clipboard to 16000 columns, and to 100000 rows, leaving 10 free
                        'in each direction, so a 16K x 100K conveyance can occur.
                        If rows IsNot Nothing AndAlso rows.Length > 100010 Then
                            Throw New Exception(PalTable.Message(winFormsContext, PalTableMessage.MaxRowsToCopyExceeded, 100000.ToString("N0")))
                        End If

                        For Each selectedRow As BaseRow In rows

                            Dim r As RowProperties = selectedRow.Properties

                            If p_CopyRowHeaders Then
                                stringBuilder.Append(r.Caption)
                                stringBuilder.Append(vbTab)
                            End If

                            ' In row mode every record of the selected rows is copied, not
                            ' just the visible ones, and the last value is written without a
                            ' tab.
                            For j = 0 To .RecordCount - 2
                                stringBuilder.Append(.GetCellDisplayText(r, j))
                                stringBuilder.Append(vbTab)
                            Next
                            stringBuilder.Append(.GetCellDisplayText(r, .RecordCount - 1))
                            stringBuilder.Append(vbCrLf)

                        Next
                End Select

                Clipboard.SetText(stringBuilder.ToString())

            Catch ex As Exception
                winFormsContext.DisplayAppException(ex, PalTable.Message(winFormsContext, PalTableMessage.UnableToCopyCells), False)
            Finally

                ' The row header option is restored only when this method changed it.
                If p_CopyRowHeaders Then
                    .OptionsBehavior.CopyToClipboardWithRowHeaders = VGridControlCopyRowHeaders
                End If

                ' A copy-all clears the selection that SelectAllRecords made.
                If p_CopyAll Then
                    .ClearSelection()
                End If

                If form Is Nothing = False Then
                    form.Cursor = savedCursor
                End If

            End Try

        End With

    End Sub

#Region " Adding and Refreshing Unbound Columns Methods "

    ''' <summary>
    ''' Create an unbound type column object using default properties.
    ''' </summary>
    ''' <param name="p_InternalName">The name of the field that this column will be associated with.</param>
    ''' <param name="p_Caption">The caption to display for this column</param>
    ''' <param name="p_UnboundType">The <see cref="DevExpress.Data.UnboundColumnType">unbound column object type</see></param>
    ''' <param name="p_Width">The desired column width.</param>
    ''' <param name="p_IsFixed">Indicates if this column should be fixed or not.</param>
    ''' <param name="p_AllowEdit">Indicates if this column should be editable.</param>
    ''' <param name="p_AllowSort">Indicates if this column can be sorted by the user.</param>
    ''' <param name="p_AllowMove">Indicates if this column can be moved.</param>
    ''' <param name="p_AllowShowHide">Indicates if this column can be hidden and redisplayed by the user.</param>
    ''' <param name="p_AllowFilter">Indicates if this column can be fitered.</param>
    ''' <param name="p_AllowResize">Indicates if this column can be resized</param>
    ''' <param name="p_AllowCellMerge">Indicates if cells can be merged.</param>
    ''' <param name="p_CellHorzAlignment">Optionally overrides the cell horizontal alignment rules</param>
    ''' <param name="p_HeaderHorzAlignment">Optionally overrides the header horizontal alignment rules.</param>
    ''' <param name="p_CorrectDPI">Indicates adjustment should be made for display DPI.</param>
    ''' <param name="p_CellWrap">Indicates that cell contents can wrap.</param>
    ''' <param name="p_HeaderWrap">Indicates that the header can wrap.</param>
    ''' <returns>A GridColumn that can be added to a GridView</returns>
    Public Shared Function CreateUnboundGridColumn(p_InternalName As String, p_Caption As String, p_UnboundType As UnboundColumnType,
                                                   Optional p_Width As Integer = Nothing, Optional p_IsFixed As Boolean = Nothing,
                                                   Optional p_AllowEdit As Boolean = Nothing, Optional p_AllowSort As Boolean = Nothing,
                                                   Optional p_AllowMove As Boolean = Nothing, Optional p_AllowShowHide As Boolean = Nothing,
                                                   Optional ByRef p_AllowFilter As Boolean = Nothing,
                                                   Optional ByRef p_AllowResize As Boolean = True,
                                                   Optional p_AllowCellMerge As Boolean = False,
                                                   Optional p_CellHorzAlignment As HorzAlignment = Nothing,
                                                   Optional p_HeaderHorzAlignment As HorzAlignment = Nothing,
                                                   Optional p_CorrectDPI As Boolean = True,
                                                   Optional p_CellWrap As Boolean = False, Optional p_HeaderWrap As Boolean = False) As GridColumn


        ' display name cannot be empty string, because if it is then it could cause problems with the grid control
        Dim nonNullCap = If(String.IsNullOrEmpty(p_Caption), " ", p_Caption)

        ' The column is not added to any view; the caller must add it.
        Dim newColumn As GridColumn = New GridColumn With {.FieldName = p_InternalName, .Caption = nonNullCap}

        ' apply default column parameters
        ApplyDefaultsToGridColumn(newColumn, p_UnboundType, p_Width, p_IsFixed, p_AllowEdit, p_AllowSort, p_AllowMove, p_AllowShowHide,
                                       p_AllowFilter, p_AllowResize, p_AllowCellMerge, p_CellHorzAlignment, p_HeaderHorzAlignment, p_CorrectDPI, p_CellWrap, p_HeaderWrap)
        Return newColumn

    End Function

    ''' <summary>
    ''' Add an unbound type column object to a GridView using default properties.
    ''' </summary>
    ''' <param name="p_GridView">The gridview that will contain this column</param>
    ''' <param name="p_InternalName">The name of the field that this column will be associated with.</param>
    ''' <param name="p_Caption">The caption to display for this column</param>
    ''' <param name="p_UnboundType">The <see cref="DevExpress.Data.UnboundColumnType">unbound column object type</see></param>
    ''' <param name="p_Width">The desired column width.</param>
    ''' <param name="p_IsFixed">Indicates if this column should be fixed or not.</param>
    ''' <param name="p_AllowEdit">Indicates if this column should be editable.</param>
    ''' <param name="p_AllowSort">Indicates if this column can be sorted by the user.</param>
    ''' <param name="p_AllowMove">Indicates if this column can be moved.</param>
    ''' <param name="p_AllowShowHide">Indicates if this column can be hidden and redisplayed by the user.</param>
    ''' <param name="p_AllowFilter">Indicates if this column can be fitered.</param>
    ''' <param name="p_AllowResize">Indicates if this column can be resized</param>
    ''' <param name="p_AllowCellMerge">Indicates if cells can be merged.</param>
    ''' <param name="p_CellHorzAlignment">Optionally overrides the cell horizontal alignment rules</param>
    ''' <param name="p_HeaderHorzAlignment">Optionally overrides the header horizontal alignment rules.</param>
    ''' <param name="p_CorrectDPI">Indicates adjustment should be made for display DPI.</param>
    ''' <param name="p_CellWrap">Indicates that cell contents can wrap.</param>
    ''' <param name="p_HeaderWrap">Indicates that the header can wrap.</param>
    Public Shared Function AddUnboundGridColumn(p_GridView As GridView, p_InternalName As String, p_Caption As String, p_UnboundType As UnboundColumnType,
                                                Optional p_Width As Integer = Nothing, Optional p_IsFixed As Boolean = Nothing,
                                                Optional p_AllowEdit As Boolean = Nothing, Optional p_AllowSort As Boolean = Nothing,
                                                Optional p_AllowMove As Boolean = Nothing, Optional p_AllowShowHide As Boolean = Nothing,
                                                Optional ByRef p_AllowFilter As Boolean = Nothing,
                                                Optional ByRef p_AllowResize As Boolean = True,
                                                Optional p_AllowCellMerge As Boolean = False,
                                                Optional p_CellHorzAlignment As HorzAlignment = Nothing,
                                                Optional p_HeaderHorzAlignment As HorzAlignment = Nothing,
                                                Optional p_CorrectDPI As Boolean = True,
                                                Optional p_CellWrap As Boolean = False, Optional p_HeaderWrap As Boolean = False) As GridColumn

        ' display name cannot be empty string, because if it is then it could cause problems with the grid control
        Dim nonNullCap = If(String.IsNullOrEmpty(p_Caption), " ", p_Caption)
        ' AddVisible adds the column to the view and makes it visible at the end.
        Dim newColumn As GridColumn = p_GridView.Columns.AddVisible(p_InternalName, nonNullCap)

        ' set default properties
        ApplyDefaultsToGridColumn(newColumn, p_UnboundType, p_Width, p_IsFixed, p_AllowEdit, p_AllowSort, p_AllowMove, p_AllowShowHide,
                                       p_AllowFilter, p_AllowResize, p_AllowCellMerge, p_CellHorzAlignment, p_HeaderHorzAlignment, p_CorrectDPI, p_CellWrap, p_HeaderWrap)
        Return newColumn

    End Function

    ''' <summary>
    ''' Add an unbound type column object to a GridView using a PalFieldInfo object
    ''' </summary>
    ''' <param name="p_GridView">The gridview that will contain the column.</param>
    ''' <param name="p_Field">The PalFieldInfo object that contains the column settings.</param>
    ''' <param name="p_CorrectDPI">Indicates adjustment should be made for display DPI</param>
    Public Shared Function AddUnboundGridColumn(ByRef p_GridView As GridView,
                                                p_Field As PalFieldInfo,
                                                Optional p_CorrectDPI As Boolean = True) As GridColumn


        Dim newColumn As GridColumn

        With p_Field

            ' The column is created with the defaults first. UpdateUnboundGridColumnProperties
            ' then reapplies width, fixed state and visibility from the same field.
            newColumn = AddUnboundGridColumn(p_GridView, .Name, .Caption, .DataType, .Width, .IsFixed, .AllowEdit, .AllowSort,
                                             .AllowMove, .AllowShowHide, .AllowFilter, .AllowResize, .AllowMerge,
                                             .CellHorzAlignment, .HeaderHorzAlignment, p_CorrectDPI, .AllowCellWrap, .AllowHeaderWrap)

            'Set the tooltip
            newColumn.ToolTip = .Note
            ' The back color is always stored. UseBackColor decides whether it is shown, so in
            ' high contrast mode the system colors apply.
            newColumn.AppearanceCell.BackColor = .CellBackColor

            'set the backcolor only if we're not in a highcontrast mode, otherwise always use the system colors which have 
            'insured contrast.
            newColumn.AppearanceCell.Options.UseBackColor = Not SystemInformation.HighContrast

            ' Set advanced properties
            UpdateUnboundGridColumnProperties(newColumn, p_Field)

        End With

        Return newColumn

    End Function

    ''' <summary>
    ''' Add an unbound type column object to a GridView using a PalFieldInfo object
    ''' </summary>
    ''' <param name="p_GridView">The gridview that will contain the column.</param>
    ''' <param name="p_Field">The PalFieldInfo object that contains the column settings.</param>
    ''' <param name="p_CorrectDPI">Indicates adjustement needed for display DPI</param>
    Public Shared Function AddUnboundGridColumn(ByRef p_GridView As BandedGridView,
                                               p_Field As PalFieldInfo,
                                               Optional p_CorrectDPI As Boolean = True) As BandedGridColumn

        ' The cast back succeeds because a BandedGridView adds BandedGridColumn objects.
        Dim newColumn As GridColumn = AddUnboundGridColumn(CType(p_GridView, GridView), p_Field, p_CorrectDPI)

        Return CType(newColumn, BandedGridColumn)

    End Function

    ''' <summary>
    ''' Adds an unbound grouping column to the specifed GridView.  This method is
    ''' unique because as soon as a 'group' in the column is identified, and UnboundType of Value
    ''' is set, all groups in the column get converted to Value types.  This behavior ensure that there
    ''' is only a single group that contains the source data.  This is in contrast to all other
    ''' unbound columns, whose UnboundType MUST be set to something other than Value.  When set to 
    ''' Value, the DevExpress software replicates that same value for every row of the column.
    ''' </summary>
    ''' <param name="p_GridView">The gridview that will contain this column.</param>
    ''' <param name="p_InternalName"></param>
    ''' <returns></returns>
    Public Shared Function AddUnboundGroupingColumn(p_GridView As GridView, p_InternalName As String) As GridColumn

        ' The caption is always "Group", whatever the field name.
        Dim result As GridColumn = p_GridView.Columns.AddVisible(p_InternalName, "Group")
        ' String is used rather than Bound, so the column is unbound.
        result.UnboundType = UnboundColumnType.String
        result.SortOrder = ColumnSortOrder.Ascending
        ' Custom sort mode means the row order within groups is set by the view's custom sort
        ' handler, not by value.
        result.SortMode = ColumnSortMode.Custom
        ' Group index 0 makes this column the outermost grouping level.
        result.GroupIndex = 0

        Return result

    End Function

    ''' <summary>
    ''' Attaches a new UnboundSource to the DataSource property of a GridControl
    ''' that contains the GridView 
    ''' </summary>
    ''' <param name="p_GridView"></param>
    ''' <param name="p_RowCount"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Shared Function AttachUnboundSource(ByRef p_GridView As GridView, Optional p_RowCount As Integer = Nothing) As UnboundSource

        ' attach DataSource to data
        With p_GridView

            ' A new source is created on every call. Any earlier source is simply replaced.
            Dim unboundData As New UnboundSource

            ' clear the GridControl DataSource
            ' probably not needed, but let's do it
            .GridControl.DataSource = Nothing

            ' set DataSource to new UnboundSource
            .GridControl.DataSource = unboundData

            'If row count is specified
            If p_RowCount > 0 Then

                ' The default of 0, or any negative count, leaves the row count unset.
                unboundData.SetRowCount(p_RowCount)

            End If

            Return unboundData

        End With

    End Function

    ''' <summary>
    ''' Updates gridcolumn properties using the PalFieldInfo object and optionally repositions
    ''' and resizes the column
    ''' </summary>
    ''' <param name="p_GridColumn"></param>
    ''' <param name="p_Field"></param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateUnboundGridColumnProperties(ByRef p_GridColumn As GridColumn, p_Field As PalFieldInfo)

        With p_GridColumn

            ' Set the field definition object within the DevExpress column
            .Tag = p_Field

            'If p_Field.Width = Nothing, the program reverts to its default setting to work out the column width, if false, the grid logic will not change the column width.
            If p_Field.Width > 0 And p_Field.Width <> .Width Then
                ' The stored width is scaled for DPI. For example, 80 at a scale of 1.25 gives
                ' 100 pixels. A field width of 0 keeps the current width.
                .Width = CInt(p_Field.Width * .View.GridControl.ScaleFactor.Width)
            End If
            ' Visibility comes from the field, which overrides the visible state set by
            ' AddVisible.
            .Visible = p_Field.Visible
            .Fixed = If(p_Field.IsFixed, FixedStyle.Left, FixedStyle.None)

            'This option will allow user to select cells.
            .OptionsColumn.AllowFocus = p_Field.AllowFocus

            ' option to lock the column from cell merge (not default behavior)
            .OptionsColumn.AllowMerge = If(p_Field.MergeEnabled, DefaultBoolean.True, DefaultBoolean.False)

            ' When set to false, this Option will prohibit a user from grouping on this column.
            .OptionsColumn.AllowGroup = If(p_Field.AllowGroup, DefaultBoolean.True, DefaultBoolean.False)

            ' When set to False, the column is not displayed in the column chooser or in the Group Panel.
            .OptionsColumn.ShowInCustomizationForm = p_Field.AllowCustomization

            ' Specifies whether the column should be printed. Only columns whose Printable option is set
            ' to Utils.DefaultBoolean.True are theoretically printed. Setting this option to
            ' Utils.DefaultBoolean.True is equivalent to adding the GridColumn to the Columns
            ' of the GridView and no effect if the GridColumn is not added to the Columns collection.


            .OptionsColumn.Printable = If(p_Field.Printable, DefaultBoolean.True, DefaultBoolean.False)

            ' the DevExpress controls will only sort customized columns if also groupable
            .GroupIndex = If(p_Field.Visible AndAlso p_Field.GroupEnabled, Math.Min(.View.GroupCount, p_Field.GroupIndex), -1)

            ' Grouping is applied before this. The group index is capped at the view's current
            ' GroupCount, so with one existing group a requested index of 3 becomes 1 and no
            ' level is skipped.
            .OptionsColumn.AllowSort = If(p_Field.AllowSort, DefaultBoolean.True, DefaultBoolean.False)

            ' set the initial sort order
            Dim sortOrder As ColumnSortOrder = p_Field.SortOrder

            ' test to see if the sortOrder has been specified, has not been previously applied, and is allowed by other settings
            If .SortOrder <> sortOrder AndAlso Not p_Field.GroupEnabled Then
                ' Group-enabled fields are never sorted here. SortColumn clears all other
                ' sorting on the view, so a later column's sort replaces an earlier one.
                SortColumn(p_GridColumn, sortOrder)
            End If

        End With

    End Sub

    ''' <summary>
    ''' Updates gridcolumn properties using the PalFieldInfo object and optionally repositions
    ''' and resizes the column
    ''' </summary>
    ''' <param name="p_GridColumn"></param>
    ''' <param name="p_Field"></param>
    ''' <remarks></remarks>
    Public Shared Sub UpdateUnboundGridColumnProperties(ByRef p_GridColumn As BandedGridColumn, p_Field As PalFieldInfo)

        ' The method for BandedGridViews has to have a gridcolumn and not a bandedgridcolumn type.
        Dim tempColumn As GridColumn = p_GridColumn

        ' The call goes through a GridColumn variable, so the ByRef parameter matches that
        ' overload's type.
        UpdateUnboundGridColumnProperties(tempColumn, p_Field)

    End Sub

#End Region

#Region " XtraGrid Event Handlers "

    ''' <summary>
    ''' Return true if all of the rows selected in a gridview are contiguous.
    ''' 
    ''' This function supports multi-selection by Ctrl+Click as well as the more common
    ''' shift+click.  It seems that you can't select non-contiguous rows by shift+click, however
    ''' apparently you can de-select rows in the grid by the shift key.  In this case, this
    ''' function also returns true if all of the still selected rows are contiguous.  In fact,
    ''' the function should return true if there are no selected rows or exactly one selected row.
    ''' </summary>
    ''' <param name="p_GridView">The Gridview to test.</param>
    ''' <returns>True if selection is contiguous or if two or less rows are selected, false if not.</returns>
    ''' <remarks></remarks>
    Public Shared Function SelectionIsContinuous(p_GridView As GridView) As Boolean

        Dim selectedRows As Integer() = p_GridView.GetSelectedRows()

        ' Disregard LaterStage setup rows: In regards to incremental filtering.
        Dim selectionInIndexOrder As Integer() = Array.FindAll(selectedRows, Function(x) x >= 0)

        ' Negative handles, such as group rows, are dropped before the test. For example, {-1,
        ' 4, 5, 6} becomes {4, 5, 6}, which is contiguous. Fewer than two remaining rows
        ' always pass.
        Return selectionInIndexOrder.Length < 2 OrElse Enumerable.Range(selectionInIndexOrder.Min(),
                                                            selectionInIndexOrder.Count()) _
            .SequenceEqual(selectionInIndexOrder)

    End Function

    ''' <summary>
    ''' Event that fires following a change in the GridView selected rows, this code can then be inserted into the grid's SelectionChanged Event to enforce
    ''' or prompt that only contiguous blocks of rows may be selected in the GridView.
    ''' </summary>
    ''' <param name="p_GridView">The GridView to monitor</param>
    ''' <param name="e">Selection info from the SelectionChanged event.</param>
    ''' <remarks></remarks>
    Public Shared Sub SelectionChangedEvent_MakeContinuous(ByVal p_GridView As GridView, e As SelectionChangedEventArgs)

        Select Case e.Action

            Case System.ComponentModel.CollectionChangeAction.Add

                ' Adding a row that leaves a gap is undone by unselecting that same row.
                If Not SelectionIsContinuous(p_GridView) Then
                    ' User added a non-contiguous row and broke the contiguous selection.
                    ' Could not find enough info on using the DevX framework to change the selected rows
                    ' so instead remove the added non-contiguous rows from the selection
                    p_GridView.UnselectRow(e.ControllerRow)
                End If

            Case System.ComponentModel.CollectionChangeAction.Remove

                ' Removing a row from the middle of a block is undone by selecting it again.
                If Not SelectionIsContinuous(p_GridView) Then
                    ' User removed a row that should not be deselected (a previously selected row that ended up in the middle of the selection)
                    ' Could not find enough info on using the DevX framework to change the selected rows
                    ' so instead select all the rows again, including deselected rows. Hopefully breaking the empty hole on the screen.
                    p_GridView.SelectRow(e.ControllerRow)
                End If

            Case System.ComponentModel.CollectionChangeAction.Refresh

                ' A bulk change that leaves gaps clears the whole selection.
                If Not SelectionIsContinuous(p_GridView) Then
                    ' User carries out a block action, such as pushing the keypad to select range of rows, or page down to select.
                    ' Hopefully should always generate a contiguous selection of cells or rows.
                    ' Cannot find a method in R7 framework to fix this code if it is broken somehow - Alternatively, clear all selections in the grid
                    p_GridView.ClearSelection()
                End If

        End Select
    End Sub

#End Region


#Region " Functions "

    ''' <summary>
    ''' Returns the default GridColumn HorzAlignment for a given UnboundColumnType
    ''' </summary>
    ''' <param name="p_UnboundType">The UnboundColumnTyle</param>
    ''' <param name="p_IsFixed">True to specify fixed column occurence</param>
    ''' <returns>The Grid Textoption HorzAlignment</returns>
    ''' <remarks>
    ''' This is PRIVATE because no other code, other than the column default methods, uses it.  
    ''' </remarks>
    Private Shared Function GetDefaultGridColumnHAlignment(p_UnboundType As UnboundColumnType,
                                                           Optional p_IsFixed As Boolean = False) As HorzAlignment

        Select Case p_UnboundType

            ' specific to the data type
            Case UnboundColumnType.Bound
                ' Bound columns keep the default alignment of their editor.
                Return HorzAlignment.Default

            ' text data get aligned to the left
            Case UnboundColumnType.String
                ' Text is aligned left.
                Return HorzAlignment.Near

            ' boolean data get centered
            Case UnboundColumnType.Boolean
                Return HorzAlignment.Center

            ' Numbers, dates and other types are aligned right, except in fixed columns, which
            ' are aligned left.
            Case Else
                ' all other data are aligned to the right
                ' unless the column is fixed (group columns), which is aligned left
                Return If(p_IsFixed, HorzAlignment.Near, HorzAlignment.Far)

        End Select

    End Function

#End Region

End Class
#End Region
