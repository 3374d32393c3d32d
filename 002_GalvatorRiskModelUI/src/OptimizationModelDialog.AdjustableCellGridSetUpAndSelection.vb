Option Strict On
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.DXGridUtil
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Core
Imports Galvator.DT.Reporting
Imports Galvator.Risk.ResultsUI
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraEditors.Repository
Imports DevExpress.XtraEditors
Imports DevExpress.Data
Imports DevExpress.Utils


Partial Public Class OptimizationModelDialog : Inherits GalvatorDialog

    '_______________________________________________________________________________________ Adjustable Group Column Support 

    Private Sub ACGridApplyCustomizations()
        With DXGridViewAdjustableCells
            ApplyGridViewDefaults(DXGridViewAdjustableCells, True, True, True, True)
            .OptionsCustomization.AllowFilter = False
            .OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
            .FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
            .GroupFormat = "{1}"
            ' Initialization is forced before the columns are cleared, so any columns the grid
            ' creates on initialization are removed by the Clear that follows.
            .GridControl.ForceInitialize()
            .Columns.Clear()
            ' Repainting is suspended from here until the EndUpdate at the end of the loop. The
            ' two calls must stay paired.
            .GridControl.BeginUpdate()

            ' The order of these Add calls sets each column's visible index, so a row reads
            ' minimum, operator, cells, operator, maximum, for example "0 < A1:A5 <= 10".
            ' Dictionary.Add throws on a repeated key, so this method can run only once per
            ' dictionary instance.
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyGroupIndex, AddUnboundGridColumn(DXGridViewAdjustableCells, ACGColumnKeyGroupIndex, "", UnboundColumnType.Integer, 1, False, False, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyEnabled, AddUnboundGridColumn(DXGridViewAdjustableCells, ACGColumnKeyEnabled, "", UnboundColumnType.Boolean, ENABLED_COLUMN_WIDTH, False, True, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).VisibleIndex)
            ' Minimum and maximum are String columns rather than Double columns. This lets a cell
            ' hold the text of a range reference as well as a number.
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyMinimum, AddUnboundGridColumn(DXGridViewAdjustableCells, ACGColumnKeyMinimum, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyMinimum, Nothing, Nothing, Nothing), UnboundColumnType.String, 0, False, True, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyExcludeMinimum, AddUnboundGridColumn(DXGridViewAdjustableCells, ACGColumnKeyExcludeMinimum, "", UnboundColumnType.String, ACG_OPERATOR_COLUMN_WIDTH, False, True, False, False, False, False, False, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyAdjustableCells, AddUnboundGridColumn(DXGridViewAdjustableCells, ACGColumnKeyAdjustableCells, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyAdjustableCells, Nothing, Nothing, Nothing), UnboundColumnType.String, 0, False, True, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyExcludeMaximum, AddUnboundGridColumn(DXGridViewAdjustableCells, ACGColumnKeyExcludeMaximum, "", UnboundColumnType.String, ACG_OPERATOR_COLUMN_WIDTH, False, True, False, False, False, False, False, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyMaximum, AddUnboundGridColumn(DXGridViewAdjustableCells, ACGColumnKeyMaximum, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyMaximum, Nothing, Nothing, Nothing), UnboundColumnType.String, 0, False, True, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyValues, AddUnboundGridColumn(DXGridViewAdjustableCells, ACGColumnKeyValues, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyValues, Nothing, Nothing, Nothing), UnboundColumnType.String, ACG_VALUES_COLUMN_WIDTH, False, True, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).VisibleIndex)

            'Formatting of group index and other columns. The purpose of this is to group the columns by Group Index 
            'but similtaneously to plot the rows between the group date rows within the appropriate group. All 
            'other columns are not grouped by group index but rather unbound data is plotted. 
            For Each column As GridColumn In .Columns
                ' This comparison ignores case, but the Select Case below matches field names
                ' exactly. Field names must therefore keep the exact casing of the constants.
                If String.Compare(column.FieldName, ACGColumnKeyGroupIndex, True) = 0 Then
                    'This is a hidden component and used for grouping only 
                    column.Visible = False
                    ' The hidden column is the only grouping column. GroupFormat "{1}" makes each
                    ' group row show just the value text, with no column caption.
                    column.GroupIndex = 0
                Else
                    ACGSharedColumnFormatting(column)
                    ' An explicit -1 keeps every visible column out of the grouping, so only the
                    ' hidden group index column forms groups.
                    column.GroupIndex = -1
                End If

                'Specialized column formatting 
                Dim colRepo As RepositoryItemButtonEdit = Nothing
                Select Case column.FieldName
                    Case ACGColumnKeyMinimum
                        'Minimum column value 
                        colRepo = ACGSharedFormattingOfMinRangeMaxColumns(column, column.FieldName)
                        ' The minimum and maximum managers are configured identically, so both
                        ' bounds accept the same input, including percent entry and range
                        ' references.
                        m_ACGMinManager = New ExcelDisplayTextManager(colRepo)
                        m_ACGMinManager.ConfigureDoubleField(m_RiskContext, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyMinimum, Nothing, Nothing, Nothing), TextManagerPercentSupport.AllowPercentDefaultNonPercent, DoubleUtil.VB6NegativeInfinity, DoubleUtil.VB6PositiveInfinity, True, True, Double.NaN, Double.NaN)
                        m_ACGMinManager.ConfigureForExcelRangeSupport(m_RiskContext, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyMinimum, Nothing, Nothing, Nothing), False, False, False, False, 1, 10000000, True, False)

                    Case ACGColumnKeyAdjustableCells
                        'Range column 
                        colRepo = ACGSharedFormattingOfMinRangeMaxColumns(column, column.FieldName)
                        m_ACGRangeManager = New ExcelDisplayTextManager(colRepo)
                        m_ACGRangeManager.ConfigureTextField(m_RiskContext, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyAdjustableCells, Nothing, Nothing, Nothing), False)
                        m_ACGRangeManager.ConfigureForExcelRangeSupport(m_RiskContext, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyAdjustableCells, Nothing, Nothing, Nothing), True, True, False, False, 1, 10000000, True, False)

                    Case ACGColumnKeyMaximum
                        'Maximum column value 
                        colRepo = ACGSharedFormattingOfMinRangeMaxColumns(column, column.FieldName)
                        m_ACGMaxManager = New ExcelDisplayTextManager(colRepo)
                        m_ACGMaxManager.ConfigureDoubleField(m_RiskContext, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyMaximum, Nothing, Nothing, Nothing), TextManagerPercentSupport.AllowPercentDefaultNonPercent, DoubleUtil.VB6NegativeInfinity, DoubleUtil.VB6PositiveInfinity, True, True, Double.NaN, Double.NaN)
                        m_ACGMaxManager.ConfigureForExcelRangeSupport(m_RiskContext, Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyMaximum, Nothing, Nothing, Nothing), False, False, False, False, 1, 10000000, True, False)

                    Case ACGColumnKeyExcludeMinimum, ACGColumnKeyExcludeMaximum
                        'Exclusion column 
                        Dim combo As RepositoryItemComboBox = New RepositoryItemComboBox
                        With combo
                            .Items.Add("<")
                            .Items.Add("<=")
                            ' With the text editor hidden, the user can only pick "<" or "<=" and
                            ' cannot type another operator.
                            .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
                            ' The handler runs only when the chosen operator changes. Both
                            ' operator columns get separate combos, but each one calls the same
                            ' method.
                            AddHandler .SelectedIndexChanged, Sub()
                                                                  ACGSet_After_ExcludeMinimum_ExcludeMaximum_ValueChange()
                                                              End Sub

                        End With
                        ' Each editor is registered in the grid's repository before it is assigned
                        ' to the column.
                        DXGridAdjustableCells.RepositoryItems.Add(combo)
                        column.ColumnEdit = combo
                    Case ACGColumnKeyValues
                        m_ValueColumnRIPopupContainerEdit = New DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
                        m_ValuesPopupControl = New PalOptimizationValuesPopupControl(m_RiskContext)

                        m_ValuesPopupControl.Width = m_ValuesPopupControl.Width * 4

                        With m_ValueColumnRIPopupContainerEdit
                            .PopupControl = New PopupContainerControl
                            ' Add the control to the popup container
                            .PopupControl.Controls.Add(m_ValuesPopupControl)
                            ' Set popup behaviors
                            .PopupSizeable = False
                            .ShowPopupCloseButton = False
                            .ShowPopupShadow = True
                            ' The popup's size is fixed to the control's MinimumSize. Because
                            ' PopupSizeable is False, the user cannot resize it.
                            .PopupFormSize = New Size(m_ValuesPopupControl.MinimumSize.Width, m_ValuesPopupControl.MinimumSize.Height)
                            .PopupFormMinSize = New Size(m_ValuesPopupControl.MinimumSize.Width, m_ValuesPopupControl.MinimumSize.Height)
                        End With
                        ' Popup loads the focused range's state into the control, and Closed
                        ' stores the edited state back into that range.
                        AddHandler m_ValueColumnRIPopupContainerEdit.Popup, AddressOf HandlePopupEvent
                        AddHandler m_ValueColumnRIPopupContainerEdit.Closed, AddressOf HandleClosedEvent
                        DXGridAdjustableCells.RepositoryItems.Add(m_ValueColumnRIPopupContainerEdit)
                        column.ColumnEdit = m_ValueColumnRIPopupContainerEdit
                    Case Else
                        'All other columns flow to this "shared columns formatting method" (e.g column hidden index for grouping). 
                End Select

            Next
            .GridControl.EndUpdate()
        End With
    End Sub

    Private Sub HandlePopupEvent(sender As Object, e As EventArgs)
        ' This assumes the focused row is a range row. The Values editor opens from a data cell,
        ' and its integer flag and step size are loaded from that range.
        Dim focusedRange As OptAdjustableCellRange = ACGGetFocusedRange()
        m_ValuesPopupControl.SetState(focusedRange.IsInteger, focusedRange.DiscreteStepSize)
    End Sub

    Private Sub HandleClosedEvent(sender As Object, e As DevExpress.XtraEditors.Controls.ClosedEventArgs)
        ' Edits made in the popup are written back only when ValidatePopup passes. Closing with
        ' input that fails validation leaves the range unchanged.
        If m_ValuesPopupControl.ValidatePopup() Then
            Dim focusedRange As OptAdjustableCellRange = ACGGetFocusedRange()
            Dim isInt As Boolean
            Dim discreteStepSize As Double
            m_ValuesPopupControl.GetState(isInt, discreteStepSize)

            ' The range object is changed directly rather than through the grid, so the view is
            ' refreshed afterwards to redisplay the unbound Values cell.
            focusedRange.IsInteger = isInt
            focusedRange.DiscreteStepSize = discreteStepSize
            DXGridViewAdjustableCells.RefreshData()
            DXGridViewAdjustableCells.RefreshRow(DXGridViewAdjustableCells.FocusedRowHandle)
            DXGridAdjustableCells.Refresh()
        End If
    End Sub

    Private Function ACGGetFocusedRange() As OptAdjustableCellRange
        Dim grlGlobalIndex As Integer = DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(DXGridViewAdjustableCells.FocusedRowHandle)
        Dim groupIndex As Integer
        Dim rangeIndex As Integer
        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(grlGlobalIndex, groupIndex, rangeIndex)
        Return m_AdjustableCellGroups.Item(groupIndex).AdjustableCellRanges(rangeIndex)
    End Function

    'Returns nothing only if no groups exist. Otherwise returns the currently focused group. 
    Private Function ACGGetFocusedGroup() As OptAdjustableCellGroup
        Dim groupIndex As Integer
        Dim rangeIndex As Integer

        If m_AdjustableCellGroups.Count = 0 Then Return Nothing
        Try
            Dim grlGlobalIndex As Integer = DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(DXGridViewAdjustableCells.FocusedRowHandle)
            m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(grlGlobalIndex, groupIndex, rangeIndex)
        Catch ex As Exception
            'Last row could be selected. 
        End Try
        ' If resolving the focused row fails, the exception is swallowed and groupIndex keeps its
        ' default of 0, so the first group is returned. Nothing is returned only when the
        ' collection is empty.
        Return m_AdjustableCellGroups.Item(groupIndex)
    End Function

    'Obtains the first Group index that intersects with the entire range of an individual selected row. 
    'Thus you can select 5 rows within a group and receive the same group index for any blot on the 
    'selected 5 rows. You can also select across two or more groups, in which case your receive
    'the first group index for the first row selected which intersects with a group. 
    '
    'This provides the minimum group (in the orignial group index order) that intersects with a current 
    'selected row. 
    '
    'Use this function if you use a blot to select multiple entire rows. 
    'Otherwise use the focus cell functions if the user is moving the mouse which reselects a single 
    'cell at a time. 
    Private Function ACGGetFirstSelectedGroupBasedOnAllSelectedRows() As OptAdjustableCellGroup
        Dim selRows() As Integer = DXGridViewAdjustableCells.GetSelectedRows
        If selRows.Count = 0 Then
            Return Nothing
        End If

        Dim grlGlobalIndex As Integer
        Dim groupIndex As Integer
        Dim rangeIndex As Integer

        'Obtain first group 
        Dim globalMinGroupIndex As Integer = Integer.MaxValue
        For n As Integer = 0 To selRows.Count - 1
            grlGlobalIndex = DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(selRows(n))
            m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(grlGlobalIndex, groupIndex, rangeIndex)
            If groupIndex < globalMinGroupIndex Then
                globalMinGroupIndex = groupIndex
            End If
        Next
        Return m_AdjustableCellGroups.Item(globalMinGroupIndex)
    End Function

    'Returns true if all selected rows are group rows. In this case the number of characteristic
    'groups can range from one to any number. 
    Private Function ACGOnlyGroupRowsSelected(ByRef p_GroupIndices As List(Of Integer)) As Boolean
        Dim grlGlobalIndex As Integer
        Dim groupIndex As Integer
        Dim rangeIndex As Integer

        'Obtain all selected rows 
        Dim selRows() As Integer = DXGridViewAdjustableCells.GetSelectedRows
        If selRows.Count = 0 Then
            Return False
        End If

        'Determine if all rows are groups. If not a group return false 
        Dim selGroupRows() As Integer = Array.FindAll(selRows, Function(p As Integer) DXGridViewAdjustableCells.IsGroupRow(p))
        If selRows.Count <> selGroupRows.Count Then
            Return False
        End If

        'Loop through the row indices. convert to group, order finding to find lowest characteristic 
        p_GroupIndices = New List(Of Integer)
        For cndx As Integer = 0 To selGroupRows.Count - 1
            grlGlobalIndex = DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(DXGridViewAdjustableCells.GetDataRowHandleByGroupRowHandle(selGroupRows(cndx)))
            m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(grlGlobalIndex, groupIndex, rangeIndex)
            p_GroupIndices.Add(groupIndex)
        Next

        'Return vrai 
        Return True
    End Function

    'Returns all ranges indices that are selected. If an adjutable cell group row is selected or
    'a condition block goes through a group, then all Index obtained. 
    '
    'This is the preferred method of getting range index. 
    Private Sub ACGGetFirstRangeInfoBasedOnNonGroupRows(ByRef p_GroupIndex As Integer, ByRef p_RangeIndex As Integer)
        Dim grlGlobalIndex As Integer
        ' When no range rows are selected, both outputs are -1, and callers must check for that
        ' before indexing groups or ranges.
        Dim selNonGroupRows() As Integer = Array.FindAll(DXGridViewAdjustableCells.GetSelectedRows, Function(p As Integer) Not DXGridViewAdjustableCells.IsGroupRow(p))
        If selNonGroupRows.Count = 0 Then
            p_GroupIndex = -1
            p_RangeIndex = -1
            Exit Sub
        End If

        'Obtain the minimum selected row value 
        Dim minimumRowIndex As Integer = selNonGroupRows.Min

        'Obtain group and range index. 
        grlGlobalIndex = DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(minimumRowIndex)
        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(grlGlobalIndex, p_GroupIndex, p_RangeIndex)
    End Sub

    'This set of functions computes the last adjsutable cell index. See the above function for 
    'more clarification. 
    Private Sub ACGGetLastRangeInfoBasedOnNonGroupRows(ByRef p_GroupIndex As Integer, ByRef p_RangeIndex As Integer)
        Dim grlGlobalIndex As Integer
        Dim selNonGroupRows() As Integer = Array.FindAll(DXGridViewAdjustableCells.GetSelectedRows, Function(p As Integer) Not DXGridViewAdjustableCells.IsGroupRow(p))
        If selNonGroupRows.Count = 0 Then
            p_GroupIndex = -1
            p_RangeIndex = -1
            Exit Sub
        End If

        'Obtain the maximum selected row value 
        Dim maximumRowIndex As Integer = selNonGroupRows.Max

        'Obtain group and range index. 
        grlGlobalIndex = DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(maximumRowIndex)
        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(grlGlobalIndex, p_GroupIndex, p_RangeIndex)
    End Sub


    'Shared column formatting between all columns 
    Private Sub ACGSharedColumnFormatting(p_GridColumn As DevExpress.XtraGrid.Columns.GridColumn)
        With p_GridColumn
            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.None
            ' Color.Empty drops any per-column back color, so cells fall back to the view's
            ' appearance.
            .AppearanceCell.BackColor = Color.Empty
        End With
    End Sub

    'This function performs two operations. It sets the minimum column width, permits user to edit and sets up
    'the button edit for the range buttons to trigger. 
    Private Function ACGSharedFormattingOfMinRangeMaxColumns(p_GridColumn As DevExpress.XtraGrid.Columns.GridColumn, p_ColumnName As String) As RepositoryItemButtonEdit
        ' Minimum, cells and maximum share one minimum width so their range buttons stay visible.
        p_GridColumn.MinWidth = MIN_COLUMN_WIDTH

        'Create button edit 
        Dim buttonRepo As New RepositoryItemButtonEdit
        Dim bt As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        With buttonRepo
            ' The default button of a new button edit is removed, so the range glyph is the only
            ' button.
            .Buttons.Clear()
            bt.ToolTip = Localizer.RepositoryButtonToolTip("RangeButton", Nothing, Nothing, Nothing, Nothing)
            .Buttons.Add(bt)
            Select Case p_ColumnName
                Case ACGColumnKeyMinimum
                    AddHandler bt.Click, AddressOf HandleRangeButtonClickMin
                Case ACGColumnKeyAdjustableCells
                    AddHandler bt.Click, AddressOf HandleRangeButtonClickAdjustableCells
                Case ACGColumnKeyMaximum
                    AddHandler bt.Click, AddressOf HandleRangeButtonClickMax
                ' For any other column no click handler is attached, so its button does nothing.
                Case Else
            End Select
        End With
        DXGridAdjustableCells.RepositoryItems.Add(buttonRepo)
        p_GridColumn.ColumnEdit = buttonRepo
        SVGImages.ApplySVGButtonImage(bt.ImageOptions, SVGButtonImage.Range, 16)

        'Return repository item button 
        Return buttonRepo
    End Function

    'Selects the approrpite adjutsable cell range row in the list of rows 
    Private Sub ACGSelectRangeRow(p_GroupIndex As Integer, p_RangeIndex As Integer)
        Try
            ' The selection is cleared first so that only the target row ends up selected. If
            ' SelectRow then throws, the error is swallowed and no row remains selected.
            DXGridViewAdjustableCells.ClearSelection()
            DXGridViewAdjustableCells.SelectRow(m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Get(p_GroupIndex, p_RangeIndex))
        Catch ex As Exception
            'Last row could be selected. 
        End Try
    End Sub

    'Selects the appropriate group row in the list of rows
    Private Sub ACGSelectGroupRow(p_GroupIndex As Integer)
        Try
            DXGridViewAdjustableCells.ClearSelection()
            ' Group rows are addressed by negative handles derived from the group index. Group 0
            ' maps to handle -1 and group 2 maps to -3. The mapping is only arithmetic and assumes
            ' groups appear in index order.
            DXGridViewAdjustableCells.SelectRow((p_GroupIndex + 1) * -1) 'Group rows have negative index 
        Catch ex As Exception
            'Last row could be selected. 
        End Try
    End Sub

End Class
