' A popup control that keeps an ordered list of Excel range address strings and shows them in a
' DevExpress grid through two unbound columns backed by m_RangesList. SetState parses a separated
' string into that list and GetState joins it back with the Excel list separator. The Add and Edit
' buttons do not pick ranges themselves: they raise RangeRequest_Query, and ranges come back
' through AddRangeGrid or EditRangeGrid. Remove, Move Up and Move Down change the list directly.
' After each change, UpdateControl refreshes the view and recomputes which buttons are enabled.
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.CoreUI

<System.ComponentModel.ToolboxItem(False)>
Friend Class PalExcelRangeSelectorPopupControl
#Region "Constructor"

    ''' <summary>
    ''' Button icons and click handlers are wired once here. The grid is set up last, which binds an
    ''' empty list before any caller can use SetState.
    ''' </summary>
    Public Sub New(ByVal p_AddinContext As AddinContext)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.m_AddinContext = p_AddinContext
        SVGImages.ApplySVGButtonImage(DXSimpleButtonAdd.ImageOptions, SVGButtonImage.PlusBlue, 16)
        SVGImages.ApplySVGButtonImage(DXSimpleButtonRemove.ImageOptions, SVGButtonImage.DeleteRed, 16)
        SVGImages.ApplySVGButtonImage(DXSimpleButtonMoveUp.ImageOptions, SVGButtonImage.MoveUp, 16)
        SVGImages.ApplySVGButtonImage(DXSimpleButtonMoveDown.ImageOptions, SVGButtonImage.MoveDown, 16)
        AddHandler DXSimpleButtonAdd.Click, AddressOf AddButton_Click
        AddHandler DXSimpleButtonRemove.Click, AddressOf RemoveButton_Click
        AddHandler DXSimpleButtonMoveUp.Click, AddressOf MoveUpButton_Click
        AddHandler DXSimpleButtonMoveDown.Click, AddressOf MoveDownButton_Click
        Me.InitializeGridControl()

    End Sub

    Private Sub InitializeGridControl()

        DXGridUtil.ApplyGridViewDefaults(Me.DXRangesGridView, True, False, True, True)
        DXGridUtil.AttachUnboundSource(Me.DXRangesGridView, 0)

        'Add Grid columns
        With Me.DXRangesGridView.Columns
            .Clear()
            ' Read-only, unsortable row-number column. Its value is computed in
            ' CustomUnboundColumnData as row handle plus one, so the numbers follow list order.
            Me.m_RowNumberColumn = .AddVisible("Index", " ")
            With Me.m_RowNumberColumn
                .AppearanceCell.BackColor = System.Drawing.Color.Beige
                .OptionsColumn.AllowEdit = False
                .OptionsColumn.AllowSort = DefaultBoolean.False
                .OptionsColumn.AllowSize = False
                .UnboundType = DevExpress.Data.UnboundColumnType.String
                .Width = 10
            End With

            ' Editable column showing the range text. Reads and writes go through
            ' CustomUnboundColumnData, which maps the list source row index straight to an index
            ' in m_RangesList.
            Me.m_RangeColumn = .AddVisible("Range", "Range")
            With Me.m_RangeColumn
                .Caption = "Range"
                .OptionsColumn.AllowEdit = True
                .OptionsColumn.AllowSort = DefaultBoolean.False
                .UnboundType = DevExpress.Data.UnboundColumnType.String

                ' The editor's single glyph button raises an edit request for the focused row,
                ' while its text box still allows typing an address by hand.
                Me.m_EditGridButton = New RepositoryItemButtonEdit()
                Me.m_EditGridButton.Name = "rangeEditor"
                Me.DXGridControlRanges.RepositoryItems.Add(Me.m_EditGridButton)
                Me.m_EditGridButton.TextEditStyle = TextEditStyles.Standard
                Me.m_EditGridButton.Buttons(0).Kind = ButtonPredefines.Glyph

                SVGImages.ApplySVGButtonImage(Me.m_EditGridButton.Buttons(0).ImageOptions, SVGButtonImage.Edit, 16)

                .ColumnEdit = Me.m_EditGridButton
                .ShowButtonMode = ShowButtonModeEnum.ShowAlways
                AddHandler Me.m_EditGridButton.ButtonClick, AddressOf EditGridButton_Click

            End With

        End With

        With Me.DXRangesGridView
            ' The Range column takes whatever width the narrow index column leaves.
            .AutoFillColumn = Me.m_RangeColumn
            .OptionsSelection.MultiSelect = False
            AddHandler Me.DXRangesGridView.CustomUnboundColumnData, AddressOf DXRangesGridView_CustomUnboundColumnData
            AddHandler Me.DXRangesGridView.FocusedRowChanged, AddressOf DXRangesGridView_FocusedRowChanged
            ' The editor opens on mouse down, so one click on a row can reach the glyph button.
            Me.DXRangesGridView.OptionsBehavior.EditorShowMode = EditorShowMode.MouseDown
        End With

        ' An empty list is bound at start so that CountRanges, UpdateControl and AddRangeGrid have
        ' a list to work on before SetState is called.
        Me.m_RangesList = New List(Of String)()
        Me.DXGridControlRanges.DataSource = Me.m_RangesList

    End Sub

#End Region

#Region "Custom Events"
    ''' <summary>
    ''' Raised with AddRange mode and no range, or with EditRange mode and the focused range text.
    ''' The control fills in ranges from the request only through AddRangeGrid and EditRangeGrid.
    ''' </summary>
    Public Event RangeRequest_Query(ByVal e As ExcelRangeSelectorPopupEventArgs)

#End Region

#Region "Properties"
    Public Property AddButton_Tooltip As String
        Get
            Return Me.DXSimpleButtonAdd.ToolTip
        End Get
        Set(value As String)
            Me.DXSimpleButtonAdd.ToolTip = value
        End Set
    End Property

    Public Property RemoveButton_Tooltip As String
        Get
            Return Me.DXSimpleButtonRemove.ToolTip
        End Get
        Set(value As String)
            Me.DXSimpleButtonRemove.ToolTip = value
        End Set
    End Property

    Public Property MoveUpButton_Tooltip As String
        Get
            Return Me.DXSimpleButtonMoveUp.ToolTip
        End Get
        Set(value As String)
            Me.DXSimpleButtonMoveUp.ToolTip = value
        End Set
    End Property

    Public Property MoveDownButton_Tooltip As String
        Get
            Return Me.DXSimpleButtonMoveDown.ToolTip
        End Get
        Set(value As String)
            Me.DXSimpleButtonMoveDown.ToolTip = value
        End Set
    End Property

    ''' <summary>
    ''' Prompt text for the yes/no question that RemoveButton_Click asks before deleting.
    ''' </summary>
    Public Property DeleteRange_Message As String
        Get
            Return Me.m_DeleteRangeMessage
        End Get
        Set(value As String)
            Me.m_DeleteRangeMessage = value
        End Set
    End Property

    ''' <summary>
    ''' Returns an empty string if the editor or its button does not exist. The setter quietly does
    ''' nothing in the same cases.
    ''' </summary>
    Public Property EditRange_Tooltip As String
        Get
            If Me.m_EditGridButton Is Nothing Then
                Return String.Empty
            Else
                If Me.m_EditGridButton.Buttons.Count = 0 Then
                    Return String.Empty
                Else
                    Return Me.m_EditGridButton.Buttons(0).ToolTip
                End If
            End If
        End Get
        Set(value As String)
            If Me.m_EditGridButton IsNot Nothing Then
                If Me.m_EditGridButton.Buttons.Count = 0 Then
                Else
                    Me.m_EditGridButton.Buttons(0).ToolTip = value
                End If
            End If
        End Set
    End Property

    Public Property RangeColumnHeader As String
        Get
            If Me.m_RangeColumn Is Nothing Then
                Return String.Empty
            Else
                Return Me.m_RangeColumn.Caption
            End If
        End Get
        Set(value As String)
            If Me.m_RangeColumn Is Nothing Then
            Else
                Me.m_RangeColumn.Caption = value
            End If
        End Set
    End Property

    Public ReadOnly Property CountRanges() As Integer
        Get
            If Me.m_RangesList Is Nothing Then
                Return 0
            Else
                Return Me.m_RangesList.Count
            End If
        End Get
    End Property


#End Region

#Region "Declarations"

    Private m_RangeColumn As GridColumn
    Private m_RowNumberColumn As GridColumn
    Private m_EditGridButton As RepositoryItemButtonEdit

    Private m_RangesList As List(Of String)

    Private m_AddinContext As AddinContext
    ''' <summary>
    ''' Row handle captured when the edit glyph is clicked. EditRangeGrid later uses it as the index
    ''' of the list entry to replace.
    ''' </summary>
    Private m_SelectedRow As Integer

    Private m_DeleteRangeMessage As String = "Would you like to remove the selected range?"

    ''' <summary>
    ''' When set, range text shown in the grid has this sheet's name prefix removed. Nothing means
    ''' addresses are shown as stored.
    ''' </summary>
    Private m_ContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet

    ''' <summary>
    ''' UpdateControl enables the Add button only while the list holds fewer entries than this cap.
    ''' SetState overrides the default.
    ''' </summary>
    Private m_MaximumAllowedRanges As Integer = 100

#End Region

#Region "Set state"

    ''' <summary>
    ''' Parsing creates a new list object, so the grid must be rebound to it; otherwise the view
    ''' would keep showing the old list.
    ''' </summary>
    Public Sub SetState(p_ParsedString As String, p_MaximumAllowedRanges As Integer, Optional ByVal p_ContextWorksheet As Microsoft.Office.Interop.Excel.Worksheet = Nothing)

        Me.m_ContextWorksheet = p_ContextWorksheet
        Me.m_MaximumAllowedRanges = p_MaximumAllowedRanges

        Me.DXGridControlRanges.BeginUpdate()
        Me.m_RangesList = FormulaUtil.ParseCommaSeparatedStringToListOfString(Me.m_AddinContext, p_ParsedString)
        Me.DXGridControlRanges.DataSource = Me.m_RangesList
        Me.DXGridControlRanges.EndUpdate()
        Me.UpdateControl()

    End Sub
    Public Function GetState() As String

        Dim listSeparator As String
        ' For example, the list A1:B2, D4 with separator ";" gives "A1:B2;D4". An empty list gives
        ' an empty string.
        listSeparator = Me.m_AddinContext.ExcelLocalization.ListSeparator

        Return Join(Me.m_RangesList.ToArray(), listSeparator)

    End Function

#End Region

#Region "Button events"
    Private Sub AddButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim selector_args = New ExcelRangeSelectorPopupEventArgs(ExcelRangeSelector.RangeRequestMode.AddRange, Nothing)
        RaiseEvent RangeRequest_Query(selector_args)
        Me.UpdateControl()
    End Sub

    Private Sub RemoveButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        ' Deletes only after the user confirms. The view removes the focused row from its data
        ' source, which is the bound m_RangesList.
        If Me.m_AddinContext.DisplayFormYesNoQuery(Me.ParentForm, DeleteRange_Message, Nothing, Nothing) Then

            Dim rowToDelete As Integer = Me.DXRangesGridView.FocusedRowHandle
            Me.DXRangesGridView.DeleteRow(rowToDelete)
            Me.UpdateControl()

        End If

    End Sub

    Private Sub MoveUpButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        ' A negative handle means no data row is focused. MoveItem does not check the target index
        ' itself; it relies on UpdateControl disabling Up on the first row and Down on the last.
        If Me.DXRangesGridView.FocusedRowHandle < 0 Then Return
        Me.MoveItem(-1)
    End Sub

    Private Sub MoveDownButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If Me.DXRangesGridView.FocusedRowHandle < 0 Then Return
        Me.MoveItem(1)
    End Sub


    Private Sub EditGridButton_Click(ByVal sender As Object, ByVal e As ButtonPressedEventArgs)

        Dim focusedCell As Object = Me.DXRangesGridView.GetFocusedRowCellValue(Me.m_RangeColumn)
        ' Stays Nothing when the focused cell has no value, and is sent that way in the edit
        ' request.
        Dim focusedRangeString As String = Nothing

        If focusedCell Is Nothing Then

        Else
            focusedRangeString = Me.DXRangesGridView.GetFocusedRowCellValue(Me.m_RangeColumn).ToString

        End If

        Dim selector_args = New ExcelRangeSelectorPopupEventArgs(ExcelRangeSelector.RangeRequestMode.EditRange, focusedRangeString)

        ' Saved before raising the event so that EditRangeGrid, called back from the handler,
        ' knows which entry to replace.
        Me.m_SelectedRow = Me.DXRangesGridView.FocusedRowHandle

        RaiseEvent RangeRequest_Query(selector_args)
        Me.UpdateControl()
    End Sub

    Private Sub DXRangesGridView_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs)

        If e.IsGetData Then

            Select Case e.Column.FieldName
                Case "Index"
                    ' The list index is converted to a row handle, so the first row shows 1.
                    e.Value = CInt(e.Column.View.GetRowHandle(e.ListSourceRowIndex) + 1)
                Case "Range"

                    Dim selectedRange As String = Me.m_RangesList(e.ListSourceRowIndex)

                    If Me.m_ContextWorksheet IsNot Nothing Then
                        Dim worksheetName As String = Me.m_ContextWorksheet.Name

                        ' Ordinal and case-sensitive. With sheet Data, "'Data'!A1:B2" drops 4+3=7
                        ' characters to give "A1:B2", and "Data!A1" drops 5 characters to give
                        ' "A1". Only the display changes; the stored entry keeps its prefix.
                        If selectedRange.StartsWith("'" & worksheetName & "'!", StringComparison.Ordinal) Then
                            selectedRange = selectedRange.Substring(worksheetName.Length + 3)
                        ElseIf selectedRange.StartsWith(worksheetName & "!", StringComparison.Ordinal) Then
                            selectedRange = selectedRange.Substring(worksheetName.Length + 1)
                        End If
                    End If

                    e.Value = selectedRange

            End Select

        Else
            Select Case e.Column.FieldName
                Case "Range"

                    If e.Value IsNot Nothing Then

                        ' Text typed into the cell is resolved to a live range where possible. It
                        ' is then stored as an address relative to the range's own workbook.
                        Dim selectedExcelRange As Microsoft.Office.Interop.Excel.Range = XLRange.FromDialogDisplayString(e.Value.ToString, Me.m_AddinContext.ExcelApplication)

                        If Not selectedExcelRange Is Nothing Then
                            Dim sRange As String = XLRange.GetWorkbookDequalifiedAddress(selectedExcelRange, XLRange.ParentWorkbook(selectedExcelRange), True, False, False)

                            Me.m_RangesList(e.ListSourceRowIndex) = sRange
                        Else
                            ' Text that does not resolve is kept exactly as typed.
                            Me.m_RangesList(e.ListSourceRowIndex) = e.Value.ToString()
                        End If

                    End If

            End Select

        End If

    End Sub

    ''' <summary>
    ''' Focus changes can change which move buttons are valid, so their state is recomputed here.
    ''' </summary>
    Private Sub DXRangesGridView_FocusedRowChanged(sender As Object, e As FocusedRowChangedEventArgs)

        Me.UpdateControl()

    End Sub

    Private Sub UpdateControl(Optional p_FocusedRow As Integer = -1)
        With Me.DXRangesGridView
            ' Tell the View data has been assigned, and stop it drawing and reacting to changes while updating
            .BeginUpdate()
            ' Now we have updated all rows trigger Layout and redraw
            .RefreshData()
            ' Only zero or positive values refocus. The default -1 keeps the current focus.
            If p_FocusedRow >= 0 Then
                .FocusedRowHandle = p_FocusedRow
            End If
            ' Tell the view to resume action
            .EndUpdate()
            .MakeRowVisible(p_FocusedRow)
        End With
        ' Example with three rows: focus on row 0 enables Remove and Down but not Up, and focus on
        ' row 2 disables Down.
        Me.DXSimpleButtonRemove.Enabled = (Me.DXRangesGridView.RowCount > 0)
        Me.DXSimpleButtonMoveUp.Enabled = (Me.DXRangesGridView.RowCount > 0) AndAlso (Me.DXRangesGridView.FocusedRowHandle > 0)
        Me.DXSimpleButtonMoveDown.Enabled = (Me.DXRangesGridView.RowCount > 0) AndAlso (Me.DXRangesGridView.FocusedRowHandle < Me.DXRangesGridView.RowCount - 1)
        Me.DXSimpleButtonAdd.Enabled = (Me.m_RangesList.Count < m_MaximumAllowedRanges)
    End Sub
    ''' <summary>
    ''' Swaps the focused entry with its neighbour at focus plus p_Step, then focuses the moved
    ''' item. For example, [A,B,C] with focus 1 and step -1 becomes [B,A,C] with focus 0. Sorting is
    ''' cleared so row handles match list positions.
    ''' </summary>
    Private Sub MoveItem(ByVal p_Step As Integer)
        Dim sourceItemIndex As Integer = Me.DXRangesGridView.FocusedRowHandle
        Dim targetItemIndex As Integer = sourceItemIndex + p_Step
        Me.DXRangesGridView.ClearSorting()
        Dim temp As String = Me.m_RangesList(sourceItemIndex)
        Me.m_RangesList(sourceItemIndex) = Me.m_RangesList(targetItemIndex)
        Me.m_RangesList(targetItemIndex) = temp
        Me.UpdateControl(targetItemIndex)
    End Sub

    ''' <summary>
    ''' Every range in the array returned for p_Range is appended in order, as an address relative
    ''' to the active workbook. Focus then moves to the last one appended.
    ''' </summary>
    Friend Sub AddRangeGrid(ByVal p_Range As Microsoft.Office.Interop.Excel.Range)

        Dim rangesFromUnion As Microsoft.Office.Interop.Excel.Range() = XLRange.ArrayOfRangesFromRange(Me.m_AddinContext, p_Range)
        For Each newrange In rangesFromUnion
            Me.m_RangesList.Add(XLRange.GetWorkbookDequalifiedAddress(newrange, Me.m_AddinContext.ExcelApplication.ActiveWorkbook, True, False, False))
        Next

        Me.UpdateGridSources(Me.m_RangesList.Count - 1)

    End Sub

    ''' <summary>
    ''' The first returned range replaces the entry saved in m_SelectedRow, and any further ranges
    ''' are appended. An empty array leaves the list unchanged.
    ''' </summary>
    Friend Sub EditRangeGrid(ByVal p_Range As Microsoft.Office.Interop.Excel.Range)

        Dim rangesFromUnion As Microsoft.Office.Interop.Excel.Range()

        rangesFromUnion = XLRange.ArrayOfRangesFromRange(Me.m_AddinContext, p_Range)

        Dim focusedItemIndex As Integer = -1
        For i As Integer = 0 To UBound(rangesFromUnion)
            Dim newrange As Microsoft.Office.Interop.Excel.Range = rangesFromUnion(i)
            If i = 0 Then
                'Replace selected row with the first selected range
                Me.m_RangesList(Me.m_SelectedRow) = XLRange.GetWorkbookDequalifiedAddress(newrange, Me.m_AddinContext.ExcelApplication.ActiveWorkbook, True, False, False)
                ' The edit glyph sits inside the cell editor, which may still be open. Setting
                ' EditingValue stops it from showing, and later writing back, the old text.
                Me.DXRangesGridView.EditingValue = Me.m_RangesList(Me.m_SelectedRow)
            Else
                'Add new rows with other ranges (if any)
                Me.m_RangesList.Add(XLRange.GetWorkbookDequalifiedAddress(newrange, Me.m_AddinContext.ExcelApplication.ActiveWorkbook, True, False, False))
            End If
        Next

        ' Focus jumps to the last appended row only when extra rows were added. Otherwise -1
        ' leaves focus on the edited row.
        If UBound(rangesFromUnion) > 0 Then
            focusedItemIndex = Me.m_RangesList.Count - 1
        End If

        Me.UpdateGridSources(focusedItemIndex)

    End Sub

    ''' <summary>
    ''' Refreshes the view and optionally focuses a list index, converting it to a row handle first.
    ''' Unlike UpdateControl, it leaves button states as they are.
    ''' </summary>
    Private Sub UpdateGridSources(Optional p_FocusedItemIndex As Integer = -1)

        With Me.DXRangesGridView
            ' tell the View data has been assigned, and stop it drawing and reacting to changes while updating
            .BeginUpdate()
            ' now we have updated all rows trigger Layout and redraw
            .RefreshData()
            If p_FocusedItemIndex >= 0 Then
                .FocusedRowHandle = .GetRowHandle(p_FocusedItemIndex)
            End If
            ' tell the view to resume action
            .EndUpdate()
            .MakeRowVisible(.FocusedRowHandle)
        End With

    End Sub


#End Region

End Class
