Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Menu
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Views.Grid.ViewInfo
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports Galvator.Evolver.MainUI
Imports Microsoft.Office.Interop

''' <summary>
''' Dialog for editing evolver table constraint values
''' </summary>
Public Class OptimizationConstraintTableValuesDialog
    Inherits GalvatorDialog
    Implements IOptimizationConstraintTableValuesDialog

    ''' <summary>
    ''' Only UpdateGridOptions uses this. Validate and DeleteRows use the literal 2 as their lower
    ''' bound.
    ''' </summary>
    Private Const MIN_NUM_TABLE_ITEMS As Integer = 2

    'Events that we want this class to raise.  The Owner of this instance will
    ' subscribe to these events and will perform others' bidding here.
    Public Event DisplayExcelRangeSelector As IOptimizationConstraintTableValuesDialog.DisplayExcelRangeSelectorEventHandler Implements IOptimizationConstraintTableValuesDialog.DisplayExcelRangeSelector

    Private m_TextManager As DisplayTextManager

    ''' <summary>
    ''' Create a new dialog for table constraint values
    ''' </summary>
    ''' <param name="p_Context">The shared context for this instance</param>
    Public Sub New(ByVal p_Context As EvolverContext)
        MyBase.New(p_Context)
        InitializeComponent()

        Me.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(DXButtonFromExcelRange, Nothing, Nothing, Nothing, Nothing, Nothing)
    End Sub

    Private Sub InitializeValuesGrid(ByVal p_Values As ComponentModel.BindingList(Of Double))

        With DXGridViewTableValues
            DXGridUtil.ApplyGridViewDefaults(DXGridViewTableValues, True, True, True, True)
            .OptionsBehavior.AllowAddRows = DevExpress.Utils.DefaultBoolean.True
            .OptionsBehavior.AllowDeleteRows = DevExpress.Utils.DefaultBoolean.True
            .OptionsBehavior.EditingMode = GridEditingMode.Default
            .OptionsEditForm.ActionOnModifiedRowChange = EditFormModifiedAction.Save
            .OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom

            ' ForceInitialize makes the view's columns exist before they are cleared and rebuilt.
            .GridControl.ForceInitialize()
            .Columns.Clear()

            With .Columns

                'Create column information for each member of an evolver constraint.  These will be shared by the UI and the VBA API.
                Dim evolverConstraintFieldInfos As New EvolverFieldInfoCollection(Me.Name, Me.Text)
                With evolverConstraintFieldInfos
                    ' The index column is fixed and cannot be focused, so only the value column is
                    ' edited.
                    .Add(New EvolverFieldInfo("TableRowIndex", Me.Localizer.GridColumnHeader(DXGridControlTableValues, "Index", Nothing, Nothing, Nothing), -1) With {
                         .IsFixed = True,
                         .AllowFocus = False,
                         .CellBackColor = Color.Beige
                    })
                    .Add(New EvolverFieldInfo("TableValue", Me.Localizer.GridColumnHeader(DXGridControlTableValues, "Value", Nothing, Nothing, Nothing), -1) With {.AllowEdit = True})
                End With

                For Each evolverConstraintFieldInfo As EvolverFieldInfo In evolverConstraintFieldInfos
                    Dim column As GridColumn = DXGridUtil.AddUnboundGridColumn(DXGridViewTableValues, evolverConstraintFieldInfo, True)

                    Select Case column.FieldName

                        Case "TableRowIndex"
                                ' Configure the index column
                                column.DisplayFormat.FormatType = DevExpress.Utils.FormatType.Numeric

                        Case "TableValue"
                                ' Configure the constraint values
                                Dim style As New DevExpress.XtraEditors.Repository.RepositoryItemTextEdit
                                ' m_TextManager is created only here. The unbound data handler,
                                ' Validate and the value column editor all depend on it, so
                                ' SetDialogState must run before the grid shows data.
                                m_TextManager = New Galvator.DT.CoreUI.DisplayTextManager(style)
                                ' Any finite double is accepted, with no percent handling.
                                m_TextManager.ConfigureDoubleField(DirectCast(Me.Context, WinFormsProductContext), column.Caption, TextManagerPercentSupport.DisallowPercent,
                                                                    Double.MinValue, Double.MaxValue, True, True, Double.NaN, Double.NaN)
                                column.ColumnEdit = style
                    End Select

                Next

            End With
        End With
        ' Bind the gridcontrol to the values
        Me.DXGridControlTableValues.DataSource = p_Values

        ' This sets the add and remove limits from the initial value count.
        UpdateGridOptions()
    End Sub

    ''' <summary>
    ''' The Evolver context for this instance.  This context is global to the Evolver UI.
    ''' </summary>
    Public Overloads ReadOnly Property Context As EvolverContext
        Get
            Return DirectCast(MyBase.Context, EvolverContext)
        End Get
    End Property

    ''' <summary>
    ''' Set the initial state of the dialog.  This interface allows the model-ui to push values into dialog controls.
    ''' This technique is used to display values from a data source.
    ''' NOTE: It is not good practice to write to the model from this procedure.
    ''' </summary>
    ''' <param name="p_Values">The temporary values which will hold the edited contents of the evolver constraint values.</param>
    Public Sub SetDialogState(ByVal p_Values As List(Of Double)) Implements IOptimizationConstraintTableValuesDialog.SetDialogState
        m_TempValues = New ComponentModel.BindingList(Of Double)(p_Values)
        InitializeValuesGrid(m_TempValues)
    End Sub


    ''' <summary>
    ''' Set the temporary values with the current list
    ''' </summary>
    ''' <param name="p_Values">The temporary values which will hold the edited contents of the evolver constraint values.</param>
    Public Sub GetDialogState(ByRef p_Values As List(Of Double)) Implements IOptimizationConstraintTableValuesDialog.GetDialogState
        ' ToList returns a new list, so later grid edits do not reach the returned value.
        p_Values = m_TempValues.ToList
    End Sub


    Private Sub DXButtonFromExcelRange_Click(s As Object, e As EventArgs) Handles DXButtonFromExcelRange.Click
        ' This helper is used to call the Owner of this instance.  The Form does not directly call the model.
        ' Instead, this form calls its owner by raising an event which the form's owner will perform on
        ' behalf of this form.  When the form has completed its task, it will call the specified callback 
        Dim args As New ExcelRangeSelectorEventArgs(Context, AddressOf DXButtonFromExcelRange_Callback, "", "", Nothing, Nothing)
        ' The owner shows the range selector and later calls DXButtonFromExcelRange_Callback with
        ' the chosen range.
        RaiseEvent DisplayExcelRangeSelector(args)
    End Sub

    Private Sub DXButtonFromExcelRange_Callback(p_Range As Microsoft.Office.Interop.Excel.Range)
        ' With no range, there is nothing to import.
        If p_Range Is Nothing Then
            Exit Sub
        End If

        'p_Range contains the range returned by the Selector.
        ImportFromExcelRange(p_Range, DXGridViewTableValues.FocusedRowHandle)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' DialogResult is set only when validation passes, so an invalid list keeps the dialog
        ' open.
        If Validate() Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Context.DisplayHelp(HelpContext.OptimizationConstraintDialog)
    End Sub

    Private Sub DXGridViewTableValues_KeyDown(sender As Object, e As KeyEventArgs) Handles DXGridViewTableValues.KeyDown
        ' Delete and Backspace set the selected values to 0. They never remove rows.
        If e.KeyCode = Keys.Delete Or e.KeyCode = Keys.Back Then
            ClearContents(sender, e)
        End If
        ' Tab on an empty new-item row moves focus to the Help button instead of committing a
        ' blank row.
        If DXGridViewTableValues.FocusedRowHandle = DevExpress.XtraGrid.GridControl.NewItemRowHandle And String.IsNullOrEmpty(DirectCast(DXGridViewTableValues.EditingValue, String)) And e.KeyCode = Keys.Tab Then
            e.Handled = True
            MyBase.ButtonHelp_Select()
        End If
    End Sub

    Private Sub DXGridViewTableValues_CustomUnboundColumnData(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles DXGridViewTableValues.CustomUnboundColumnData
        'NOTES: e.ListSourceRowIndex is the index in the m_TempValues list (Row's DataSourceRowIndex) which corresponds to the row whose data is being requested.

        If e.ListSourceRowIndex < m_TempValues.Count Then
            If e.IsGetData Then 'gets data from the binding list into the grid

                If e.Column.FieldName = "TableRowIndex" Then
                    ' The index column is 1-based for display, so list index 0 shows as 1.
                    e.Value = CInt(e.ListSourceRowIndex) + 1

                ElseIf e.Column.FieldName = "TableValue" Then
                    Dim value As Double = m_TempValues(CInt(e.ListSourceRowIndex))
                    e.Value = m_TextManager.DoubleToDisplayText(value)
                End If

            ElseIf e.IsSetData Then 'gets data from the grid into the binding list
                If (e.Value IsNot Nothing) Then
                    If e.Column.FieldName = "TableValue" Then
                        ' The value is read back through the text manager rather than from
                        ' e.Value. NaN, meaning unparseable text, leaves the stored value
                        ' unchanged.
                        Dim newValue As Double = m_TextManager.ReadDoubleFromControl
                        If Not Double.IsNaN(newValue) Then
                            m_TempValues(CInt(e.ListSourceRowIndex)) = newValue
                        End If
                    End If
                End If
            End If
        End If
    End Sub

    Private Sub DXGridViewTableValues_RowUpdated(s As Object, e As EventArgs) Handles DXGridViewTableValues.RowUpdated
        UpdateGridOptions()
    End Sub

    Private Sub DXGridViewTableValues_PopupMenuShowing(s As Object, e As PopupMenuShowingEventArgs) Handles DXGridViewTableValues.PopupMenuShowing
        If e.Menu IsNot Nothing Then
            With e.Menu.Items
                ' Add and insert are enabled while AllowNew is set, that is, while there are fewer
                ' than 50 values. Delete is enabled while AllowRemove is set, that is, while there are
                ' more than 2 values. Clear is always enabled.
                .Insert(0, New DevExpress.Utils.Menu.DXMenuItem(Me.Localizer.MenuItemText("DXGridViewTableValues_PopupMenu", "AddRow", Nothing, Nothing, Nothing), AddressOf AddRow) With {.Enabled = m_TempValues.AllowNew})
                .Insert(1, New DevExpress.Utils.Menu.DXMenuItem(Me.Localizer.MenuItemText("DXGridViewTableValues_PopupMenu", "InsertRow", Nothing, Nothing, Nothing), AddressOf InsertRow) With {.Enabled = m_TempValues.AllowNew})
                .Insert(2, New DevExpress.Utils.Menu.DXMenuItem(Me.Localizer.MenuItemText("DXGridViewTableValues_PopupMenu", "DeleteRows", Nothing, Nothing, Nothing), AddressOf DeleteRows) With {.Enabled = m_TempValues.AllowRemove})
                .Insert(3, New DevExpress.Utils.Menu.DXMenuItem(Me.Localizer.MenuItemText("DXGridViewTableValues_PopupMenu", "ClearContents", Nothing, Nothing, Nothing), AddressOf ClearContents))
                'NOTE: Breaking Group cannot be first item
                If .VisibleItemCount > 4 Then .Item(4).BeginGroup = True
            End With
        End If
    End Sub

    Private Sub AddRow(sender As Object, e As EventArgs)
        With DXGridViewTableValues
            .AddNewRow()
            .ShowEditor()
            UpdateGridOptions()
        End With
    End Sub

    Private Sub InsertRow(sender As Object, e As EventArgs)
        With DXGridViewTableValues
            If .IsNewItemRow(.FocusedRowHandle) Then
                ' On the new-item row, Insert behaves like Add.
                .AddNewRow()
                .ShowEditor()
            ElseIf .IsDataRow(.FocusedRowHandle) Then
                Dim rowIndex As Integer = .GetFocusedDataSourceRowIndex
                ' The inserted value is 0. It takes the focused index and pushes the focused value
                ' down one row.
                m_TempValues.Insert(rowIndex, 0)
                .MovePrev()
                .ShowEditor()
            Else
                Exit Sub
            End If
        End With
        UpdateGridOptions()
    End Sub

    Private Sub DeleteRows(sender As Object, e As EventArgs)
        With DXGridViewTableValues
            If .IsNewItemRow(.FocusedRowHandle) Then
                ' On the new-item row, the last value in the list is removed, down to 2 values.
                If m_TempValues.Count > 2 Then m_TempValues.RemoveAt(m_TempValues.Count - 1)
            Else
                ' Removing from the bottom row up, in whatever order the rows were selected, means
                ' each removal leaves the lower indices still to be removed unchanged.
                For Each viewRowIndex As Integer In DXGridViewTableValues.GetSelectedRows.OrderByDescending(Function(selectedRow) selectedRow)
                    'Ensure no data is deleted if the specified rows would result in less than the minimum.
                    If m_TempValues.Count <= 2 Then Exit For
                    If .IsDataRow(viewRowIndex) Then
                        Dim rowIndex As Integer = .GetDataSourceRowIndex(viewRowIndex)
                        m_TempValues.RemoveAt(rowIndex)
                    End If
                Next
            End If
        End With
        UpdateGridOptions()
    End Sub

    Private Sub ClearContents(s As Object, e As EventArgs)
        With DXGridViewTableValues
            For Each viewRowIndex As Integer In .GetSelectedRows
                If .IsDataRow(viewRowIndex) Then
                    Dim rowSourceIndex = .GetDataSourceRowIndex(viewRowIndex)
                    ' Cleared rows stay in the list with value 0.
                    m_TempValues(rowSourceIndex) = 0
                End If
            Next
        End With
    End Sub

    Private Function Validate() As Boolean
        Dim valuesAreValid As Boolean = True
        ' Valid counts are 2 to 50 inclusive. Outside that range the per-value checks are skipped
        ' and only the count error is shown.
        If m_TempValues.Count > 50 Or m_TempValues.Count < 2 Then
            valuesAreValid = False
            Context.DisplayFormError(Me, Context.ResourceString(LocalizedStringCategory.EvolverApplicationError, "EvolverApplication_Message_EFInvalidTableValues", Nothing, Nothing, Nothing, Nothing), Nothing, Nothing, Nothing, -1)
        Else
            For i = 0 To m_TempValues.Count - 1
                ' Checking stops at the first value that fails, so at most one value error is
                ' reported.
                If Not m_TextManager.ValidateInteractive_GridItem(Nothing, DXGridViewTableValues, "TableValue", i, Nothing, TextManagerComparisonCriteria.None, False, Nothing, Nothing) Then
                    valuesAreValid = False
                    Exit For
                End If
            Next
        End If
        Return valuesAreValid
    End Function

    Private m_TempValues As ComponentModel.BindingList(Of Double)
    Private Sub UpdateGridOptions()
        ' At 50 values, the new-item row is hidden and the list refuses new items.
        If m_TempValues.Count >= 50 Then
            DXGridViewTableValues.OptionsView.NewItemRowPosition = NewItemRowPosition.None
            m_TempValues.AllowNew = False
        Else
            DXGridViewTableValues.OptionsView.NewItemRowPosition = NewItemRowPosition.Bottom
            m_TempValues.AllowNew = True
        End If

        ' The list is marked non-removable at MIN_NUM_TABLE_ITEMS values or fewer.
        If m_TempValues.Count <= MIN_NUM_TABLE_ITEMS Then
            m_TempValues.AllowRemove = False
        Else
            m_TempValues.AllowRemove = True
        End If
    End Sub

    Private Sub ImportFromExcelRange(p_Range As Excel.Range, p_FocusedRowHandle As Integer)
        ' An invalid focused row handle, for example when no row is focused, imports nothing.
        If Not DXGridViewTableValues.IsValidRowHandle(p_FocusedRowHandle) Then
            Exit Sub
        End If

        'Cache values from selection in evolver constraint values collection.
        Dim startIndex As Integer = If(DXGridViewTableValues.IsNewItemRow(p_FocusedRowHandle), m_TempValues.Count, DXGridViewTableValues.GetDataSourceRowIndex(p_FocusedRowHandle))
        Dim rowCount As Integer = m_TempValues.Count
        Dim valueCount As Integer = 50
        For Each cell As Excel.Range In p_Range.Cells
            Dim fv As FlexibleValue = New FlexibleValue(Context, cell, Nothing, Nothing, False).Resolve(False)
            ' Any cell that does not resolve to a number, such as text, an error or a blank, is
            ' imported as 0 rather than skipped, so cell positions still line up with rows.
            Dim value As Double = If(fv IsNot Nothing AndAlso fv.Type = BasicValueType.Number, fv.ValueAsDouble, 0)
            ' rowCount is taken before the loop, so cells overwrite existing values until the old
            ' end of the list and are appended after it.
            If startIndex < rowCount Then
                m_TempValues(startIndex) = value
            Else
                m_TempValues.Add(value)
            End If
            startIndex += 1
            ' Import stops once the write index reaches 50, the most values Validate accepts. For
            ' example, importing 10 cells with focus on list index 45 fills indices 45 to 49 and
            ' ignores the last 5 cells.
            If startIndex >= valueCount Then
                Exit For
            End If
        Next
        UpdateGridOptions()
    End Sub
End Class
