' Edits the default percentile list in a grid, keeping a working copy that should hold between 3
' and 25 values. SetDialogState must run first: it sorts and trims the input, rebuilds the grid
' columns and creates the text manager that the cell data, drawing and validation handlers all
' use. Values reach the grid only through CustomUnboundColumnData. Context-menu commands,
' Delete/Backspace and the Excel range callback change the list directly, and UpdateEditOptions
' then works out from the count whether rows may still be added or removed. On OK, Validate checks
' the count and every cell, and GetDialogState returns the values sorted.
Imports System.ComponentModel
Imports Galvator.DT.CoreUI
Imports DevExpress.XtraEditors.Repository
Imports Galvator.Risk.MainUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraEditors.ViewInfo
Imports DevExpress.XtraGrid.Columns

Public Class PercentileDefaultsDialog
    Inherits GalvatorDialog
    Implements IPercentileDefaultsDialog

    ' Declarations
    '
    Private m_TmpPercentiles As BindingList(Of Double)
    ''' <summary>
    ''' Set only in ApplyCustomizationsToGridView when a "Percentile" field is present; the unbound
    ''' data, draw and validation handlers call it without checking, so it must exist before the
    ''' grid shows rows.
    ''' </summary>
    Private m_TextManager As DisplayTextManager

    ''' <summary>
    ''' The arguments raised with this event carry DXButtonCopyFromRange_Callback, so whoever
    ''' handles it can pass the chosen range back into this dialog.
    ''' </summary>
    Public Event DisplayExcelRangeSelector(obj As ExcelRangeSelectorEventArgs) Implements IPercentileDefaultsDialog.DisplayExcelRangeSelector

    Public Sub New(p_Context As RiskContext)
        MyBase.New(p_Context)

        InitializeComponent()

        ' Created before SetDialogState reads DialogConfiguration.Fields to build the grid
        ' columns.
        _DialogConfiguration = New PercentileDefaultsDialogConfiguration

        ' Localized text defaults
        '
        Localizer.SetWindowCaption()
        Localizer.SetControlText(DXButtonCopyFromRange)
    End Sub

    Public ReadOnly Property Context As RiskContext
        Get
            ' Narrows the base class's Context to the RiskContext type this dialog is constructed
            ' with.
            Return DirectCast(MyBase.Context, RiskContext)
        End Get
    End Property

    Private _DialogConfiguration As PercentileDefaultsDialogConfiguration
    Public ReadOnly Property DialogConfiguration As PercentileDefaultsDialogConfiguration Implements IPercentileDefaultsDialog.DialogConfiguration
        Get
            Return _DialogConfiguration
        End Get
    End Property

    Public Sub SetDialogState(p_Percentiles As IEnumerable(Of Double)) Implements IPercentileDefaultsDialog.SetDialogState
        ' Take(25) is applied before sorting, so the first 25 inputs in their given order are
        ' kept, whatever their values; for example, 30 inputs lose the last 5. Fewer than 3 values
        ' are accepted here and only rejected by Validate on OK.
        Dim l_Sorted As List(Of Double) = (From p In p_Percentiles.Take(25) Order By p).ToList
        ' A new list on each call, so the grid is rebound and the Allow* flags are set again by
        ' UpdateEditOptions.
        m_TmpPercentiles = New BindingList(Of Double)(l_Sorted)
        ApplyCustomizationsToGridView(DXGridViewPercentiles, DialogConfiguration.Fields, m_TmpPercentiles)
    End Sub

    Public Sub GetDialogState(ByRef p_Percentiles As IEnumerable(Of Double)) Implements IPercentileDefaultsDialog.GetDialogState
        ' Sorted again because inserts, pastes and edits can leave the working list out of order;
        ' the working list itself is not reordered.
        p_Percentiles = (From p In m_TmpPercentiles Order By p).ToArray
    End Sub

    Private Function Validate() As Boolean
        ' The accepted count is 3 to 25 inclusive, matching the limits kept by UpdateEditOptions
        ' and DeleteRows.
        If (m_TmpPercentiles.Count > 25 Or m_TmpPercentiles.Count < 3) Then
            Context.DisplayFormError(Me, Localizer.Message("InvalidNumPercentiles", 3, 25))
            Return False
        End If

        ' Each row is checked through the text manager, and the first invalid cell stops
        ' validation.
        For l_Index As Int32 = 0 To m_TmpPercentiles.Count - 1
            If Not m_TextManager.ValidateInteractive_GridItem(Nothing, DXGridViewPercentiles, "Percentile", l_Index, Nothing) Then
                Return False
            End If
        Next
        Return True
    End Function

    ''' <summary>
    ''' Turns on adding and deleting with a new-item row at the bottom, rebuilds the columns from
    ''' the configured fields and binds the list.
    ''' </summary>
    Private Sub ApplyCustomizationsToGridView(ByRef p_GridView As GridView, p_Fields As RiskFieldInfoCollection, p_DataSource As BindingList(Of Double))
        With p_GridView
            MainUI.Utilities.ApplyGridViewDefaults(Context, p_GridView)
            .OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.True
            .OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.True
            .OptionsBehavior.EditingMode = GridEditingMode.Default
            .OptionsEditForm.ActionOnModifiedRowChange = EditFormModifiedAction.Cancel
            .OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom

            .GridControl.ForceInitialize()  ' Fix a bug with UnboundColumn display format
            .Columns.Clear() ' Note that Columns is a readonly property so we can't assign to it

            ' Add all the fields to the view
            For Each l_FieldInfo As RiskFieldInfo In p_Fields
                ' All columns are unbound since their values are supplied in the CustomUnboundColumnData Event Handler
                Dim l_Column As GridColumn = DXGridUtil.AddUnboundGridColumn(p_GridView, l_FieldInfo)
                With l_Column
                    ' Only "Index" and "Percentile" get extra setup; any other field keeps what
                    ' AddUnboundGridColumn gives it.
                    Select Case .FieldName
                        Case "Index"
                            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric
                        Case "Percentile"
                            Dim txtPercentile As New RepositoryItemTextEdit()
                            m_TextManager = New DisplayTextManager(txtPercentile)
                            ' The same text edit becomes both the manager's control and the cell
                            ' editor, so ReadDoubleFromControl in the set-data branch reads what
                            ' the user typed in the cell.
                            m_TextManager.ConfigureDoubleField(Me.Context,
                                                               l_Column.Caption,
                                                               TextManagerPercentSupport.RequirePercent,
                                                               0, 1, True, True,
                                                               Double.NaN, Double.NaN)
                            .ColumnEdit = txtPercentile
                    End Select
                End With
            Next
            ' Bound after the columns exist, so the unbound handler fills the new columns.
            .GridControl.DataSource = p_DataSource
        End With

        ' AllowNew and AllowRemove belong to the list just bound, so they must be set again for
        ' each new list.
        UpdateEditOptions()
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As System.EventArgs)
        MyBase.OnHelpClick(sender, e)

        Context.DisplayHelp(HelpContext.eHelp_riskmidistributiondlg)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As System.EventArgs)
        MyBase.OnOKClick(sender, e)

        ' A failed Validate gives DialogResult.None, which keeps the dialog open so the user can
        ' correct the values.
        DialogResult = CType(IIf(Validate(), DialogResult.OK, DialogResult.None), System.Windows.Forms.DialogResult)
    End Sub

    Private Sub DXButtonCopyFromRange_Click(sender As Object, e As EventArgs) Handles DXButtonCopyFromRange.Click
        ' Only the context and callback are given; the other arguments are left at their defaults.
        Dim arg As New ExcelRangeSelectorEventArgs(Context, AddressOf DXButtonCopyFromRange_Callback,,,,)
        RaiseEvent DisplayExcelRangeSelector(arg)
    End Sub

    Private Sub DXButtonCopyFromRange_Callback(p_Range As Microsoft.Office.Interop.Excel.Range)
        ' Retrieve an Excel Range and load it into the GridView DataSource

        If Not p_Range Is Nothing Then
            ' Pasting starts at the focused row, so focusing the new-item row appends the range
            ' after the existing values.
            LoadExcelRange(p_Range, DXGridViewPercentiles.FocusedRowHandle)
        End If

    End Sub

    Private Sub DXGridViewPercentiles_KeyDown(sender As Object, e As KeyEventArgs) Handles DXGridViewPercentiles.KeyDown
        ' Delete and Backspace reset the selected values to 0 rather than removing rows, so the
        ' count never changes from the keyboard.
        If (e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back) Then
            ClearContents(sender, e)
        End If
        ' Tab on an empty new-item row leaves the grid for the Help button instead of committing
        ' an empty row.
        If (DXGridViewPercentiles.FocusedRowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle And
            String.IsNullOrEmpty(DirectCast(DXGridViewPercentiles.EditingValue, String)) And
            e.KeyCode = Keys.Tab) Then
            e.Handled = True
            MyBase.ButtonHelp_Select()
        End If
    End Sub

    Private Sub DXGridViewPercentiles_CustomUnboundColumnData(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles DXGridViewPercentiles.CustomUnboundColumnData

        ' Row indexes at or past the list count, such as the new-item row's, have no stored value,
        ' so the handler does nothing for them.
        If e.ListSourceRowIndex >= m_TmpPercentiles.Count Then Exit Sub


        Dim l_FieldName As String = e.Column.FieldName
        If e.IsGetData() Then
            Select Case l_FieldName
                Case "Index"
                    ' Shown as a 1-based position: list index 0 displays as 1.
                    e.Value = e.ListSourceRowIndex + 1
                Case "Percentile"
                    Dim l_Percentile As Double = m_TmpPercentiles(e.ListSourceRowIndex)
                    ' The cell shows the manager's formatted text, not the raw double.
                    e.Value = m_TextManager.DoubleToDisplayText(l_Percentile)
            End Select

        ElseIf e.IsSetData() Then
            Dim l_Value As Object = e.Value
            If Not l_Value Is Nothing Then
                Select Case l_FieldName
                    Case "Percentile"
                        ' The value comes from the editor control, not e.Value. NaN means the text
                        ' could not be read as a number, so the stored value stays unchanged.
                        Dim l_Percentile As Double = m_TextManager.ReadDoubleFromControl
                        If Not Double.IsNaN(l_Percentile) Then
                            m_TmpPercentiles(e.ListSourceRowIndex) = l_Percentile
                        End If
                End Select
            End If
        End If
    End Sub

    Private Sub DXGridViewPercentiles_RowUpdated(sender As Object, e As RowObjectEventArgs) Handles DXGridViewPercentiles.RowUpdated
        UpdateEditOptions()
    End Sub

    Private Sub DXGridViewPercentiles_PopupMenuShowing(sender As Object, e As DevExpress.XtraGrid.Views.Grid.PopupMenuShowingEventArgs) Handles DXGridViewPercentiles.PopupMenuShowing
        If Not e.Menu Is Nothing Then
            With e.Menu.Items
                ' The four commands go ahead of the grid's own menu items, and each one's enabled
                ' state follows the list flags set by UpdateEditOptions.
                .Insert(0, New DevExpress.Utils.Menu.DXMenuItem(Localizer.MenuItemText("DXGridPercentiles_PopUpMenu", "AddRow"), AddressOf AddRow) With {
                .Enabled = m_TmpPercentiles.AllowNew})
                .Insert(1, New DevExpress.Utils.Menu.DXMenuItem(Localizer.MenuItemText("DXGridPercentiles_PopUpMenu", "InsertRow"), AddressOf InsertRow) With {
                .Enabled = m_TmpPercentiles.AllowNew})
                .Insert(2, New DevExpress.Utils.Menu.DXMenuItem(Localizer.MenuItemText("DXGridPercentiles_PopUpMenu", "DeleteRows"), AddressOf DeleteRows) With {
                    .Enabled = m_TmpPercentiles.AllowRemove})
                .Insert(3, New DevExpress.Utils.Menu.DXMenuItem(Localizer.MenuItemText("DXGridPercentiles_PopUpMenu", "ClearContents"), AddressOf ClearContents) With {
                    .Enabled = m_TmpPercentiles.AllowEdit})
                ' A group separator goes before the first built-in item, only when the grid added
                ' items after these four.
                If .VisibleItemCount > 4 Then .Item(4).BeginGroup = True
            End With
        End If
    End Sub

    Private Sub DXGridViewPercentiles_CustomDrawCell(sender As Object, e As DevExpress.XtraGrid.Views.Base.RowCellCustomDrawEventArgs) Handles DXGridViewPercentiles.CustomDrawCell
        If e.Column.FieldName = "Percentile" AndAlso Not e.CellValue Is Nothing Then
            ' Each percentile cell is validated as it is drawn, and the view info is recalculated
            ' so the error state set on it shows in this paint.
            Dim viewInfo As BaseEditViewInfo = (CType(e.Cell, GridCellInfo)).ViewInfo
            Dim ErrorText As String = Nothing
            m_TextManager.Validate(e.Column.Caption, ErrorText, e.DisplayText)
            DXGridUtil.SetErrorOnGridViewCell(viewInfo, ErrorText)
            viewInfo.CalcViewInfo(e.Cache.Graphics)
        End If
    End Sub

    Private Sub AddRow(s As Object, e As EventArgs)
        With DXGridViewPercentiles
            ' The editor opens on the new-item row at once so the user can type the value.
            .AddNewRow()
            .ShowEditor()
            UpdateEditOptions()
        End With
    End Sub

    Private Sub InsertRow(s As Object, e As EventArgs)
        With DXGridViewPercentiles
            ' If we are brand spanking new, treat like add rather than insert
            '
            If .IsNewItemRow(.FocusedRowHandle) Then
                .AddNewRow()
                .ShowEditor()
                UpdateEditOptions()
            Else
                If .IsDataRow(.FocusedRowHandle) Then
                    'Insert a row above the current row
                    Dim selectedIndex As Integer = .GetFocusedDataSourceRowIndex()
                    ' A 0 placeholder goes in at the focused index, pushing the current value and
                    ' the rows below it down one place; the menu item is disabled once AllowNew is
                    ' false at 25 values.
                    m_TmpPercentiles.Insert(selectedIndex, 0)
                    .MovePrev()
                    .ShowEditor()
                    UpdateEditOptions()
                End If
            End If
        End With
    End Sub

    Private Sub DeleteRows(s As Object, e As EventArgs)
        With DXGridViewPercentiles
            ' On the new-item row only its pending edit is dropped; it has no stored value yet.
            If .IsNewItemRow(.FocusedRowHandle) Then
                .CancelUpdateCurrentRow()
            Else
                ' We need to work backwards through the selection to preserve indices.
                For Each l_rowHandle In .GetSelectedRows.OrderByDescending(Function(h) DXGridViewPercentiles.GetDataSourceRowIndex(h))
                    ' We don't want to allow the number of percentiles to go below 3
                    ' even if we are selecting and deleting multiple rows.
                    If m_TmpPercentiles.Count <= 3 Then
                        ' For example, with 5 values and rows 1, 3 and 4 selected, indexes 4 and 3
                        ' are removed, the count reaches 3 and row 1 stays.
                        Exit For
                    End If
                    If .IsDataRow(l_rowHandle) Then
                        Dim l_ItemIndex As Int32 = .GetDataSourceRowIndex(l_rowHandle)
                        m_TmpPercentiles.RemoveAt(l_ItemIndex)
                    End If
                Next
            End If
            UpdateEditOptions()
        End With
    End Sub

    Private Sub ClearContents(s As Object, e As EventArgs)
        With DXGridViewPercentiles
            For Each l_rowHandle In .GetSelectedRows

                If .IsDataRow(l_rowHandle) Then

                    Dim l_ItemIndex As Int32 = .GetDataSourceRowIndex(l_rowHandle)
                    ' Clearing writes 0 in place, so the count is unchanged and the edit options
                    ' need no refresh.
                    m_TmpPercentiles.Item(l_ItemIndex) = 0
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' p_StartIndex is a grid row handle, not a list index; it is turned into a list position
    ''' below.
    ''' </summary>
    Sub LoadExcelRange(p_Range As Microsoft.Office.Interop.Excel.Range, Optional p_StartIndex As Int32 = 0)
        ' Copy p_Range into the percentiles list starting at row p_StartIndex
        If DXGridViewPercentiles.IsValidRowHandle(p_StartIndex) Then

            ' Compute the index (in the data source) at which the new data should be entered
            Dim l_StartIndex As Int32
            If DXGridViewPercentiles.IsNewItemRow(p_StartIndex) Then
                ' On the new-item row, pasted values are appended after the last existing value.
                l_StartIndex = m_TmpPercentiles.Count
            Else
                l_StartIndex = DXGridViewPercentiles.GetDataSourceRowIndex(p_StartIndex)
            End If

            ' Indexes >= originalCount will be inserted, indexes < originalCount will be replaced
            Dim l_OriginalCount As Int32 = m_TmpPercentiles.Count

            ' Streamline data input... only take up to 25 entries, model will then validate/limit
            Dim l_MaxIndex As Int32 = 25

            ' Copy the excel values into the data source
            '
            For Each l_Cell As Microsoft.Office.Interop.Excel.Range In p_Range.Cells
                ' Cells that do not resolve to a double, including empty cells, are stored as 0.0.
                Dim l_Value As FlexibleValue = (New FlexibleValue(Context, l_Cell)).Resolve()

                Dim l_Percentile As Double
                If l_Value IsNot Nothing AndAlso l_Value.Type = Galvator.DT.Core.BasicValueType.Double Then
                    l_Percentile = l_Value.ValueAsDouble
                Else
                    l_Percentile = 0.0
                End If

                ' Positions inside the original list are overwritten and later ones appended: with
                ' 4 values, start 2 and 5 cells, indexes 2 and 3 are replaced and 3 values added,
                ' giving 7.
                If l_StartIndex < l_OriginalCount Then
                    m_TmpPercentiles(l_StartIndex) = l_Percentile
                Else
                    m_TmpPercentiles.Add(l_Percentile)
                End If

                ' Since l_StartIndex is zero based, this check indexes after we increment through
                ' the last valid element of the list
                l_StartIndex += 1
                ' Copying stops once position 24 is filled; for example, starting at 20 with 10
                ' cells fills 20 to 24 and ignores the other 5.
                If l_StartIndex >= l_MaxIndex Then
                    Exit For ' The last allowed element is filled.
                End If
            Next
            ' The paste may have grown the list, so the add and remove limits are worked out
            ' again.
            UpdateEditOptions()
        End If

    End Sub

    Private Sub UpdateEditOptions()
        ' Set GridView options based on the current state of the dialog's underlying data source.

        ' If we have the maximum number of percentiles, we shouldn't be able to add more
        If m_TmpPercentiles.Count >= 25 Then
            ' At 25 values the new-item row is hidden and AllowNew cleared, which also disables
            ' the Add Row and Insert Row menu items.
            DXGridViewPercentiles.OptionsView.NewItemRowPosition = NewItemRowPosition.None
            m_TmpPercentiles.AllowNew = False
        Else
            DXGridViewPercentiles.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
            m_TmpPercentiles.AllowNew = True
        End If

        ' If the number of percentiles is the minimum, we shouldn't be able to remove percentiles without editing them
        If m_TmpPercentiles.Count <= 3 Then
            ' Clearing AllowRemove disables the Delete Rows menu item; DeleteRows also stops at 3
            ' values on its own.
            m_TmpPercentiles.AllowRemove = False
        Else
            m_TmpPercentiles.AllowRemove = True
        End If
    End Sub

End Class
