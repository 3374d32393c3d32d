' Drives the DevExpress grid that lists the optimizer's adjustable cell ranges, one row per range
' across all groups. Each handler turns a row into a global range index and resolves it through
' GlobalAdjustableRangeIndex_Resolve into a group index and a range index within
' m_AdjustableCellGroups. Bound, exclusion and permitted-value cells apply only to Recipe and
' Budget groups; for other groups they are blank, greyed out and not editable. Picking an Excel
' range is done through the DisplayExcelRangeSelector event with a callback, so the target range,
' group and column are kept in fields between raising the event and the callback. Deletions remove
' items from the highest index down so that indices computed earlier stay valid.
Imports System.ComponentModel
Imports DevExpress.Data
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main

Partial Public Class OptimizationModelDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

#Region "Variable definitions"

#Region "Adjustable Cell Groups"

#End Region ' Adjustable Cell Groups

#End Region ' Variable definitions


#Region "Adjustable Cell Groups UI Event handlers and Utility functions"

''' *************************************************************************
''' The event handlers
''' *************************************************************************
#Region " UnboundColumnData "

''' <summary>
''' The grid's columns are unbound, so DevExpress calls this for each row and column, both to read a
''' value (IsGetData) and to push an edited value back (IsSetData). e.ListSourceRowIndex is the
''' global range index counted over all groups, and it is resolved into a group index and a range
''' index before any column is handled.
''' </summary>
Private Sub DXGridViewAdjustableCells_CustomUnboundColumnData(sender As Object, e As CustomColumnDataEventArgs) Handles DXGridViewAdjustableCells.CustomUnboundColumnData
    Dim l_ColumnName As String = e.Column.FieldName
    ' Both indices start at 0 and are filled in by the resolve call on the next line.
    Dim l_GroupIndex As Integer = Nothing
    Dim l_RangeIndex As Integer = Nothing
    m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(e.ListSourceRowIndex, l_GroupIndex, l_RangeIndex)                       ' get the indices into m_AdjustableCellGroups
    Dim l_Group As OptAdjustableCellGroup = m_AdjustableCellGroups.Item(l_GroupIndex)                       ' Get the group
    Dim l_Range As OptAdjustableCellRangeInMemory = CType(m_AdjustableCellGroups.Item(l_GroupIndex).AdjustableCellRanges.Item(l_RangeIndex), OptAdjustableCellRangeInMemory)                       ' Get the range
    ' Only Recipe and Budget groups carry bounds and permitted values. For any other solving
    ' method those columns read as empty text and writes to them are dropped.
    Dim l_IsRecipeOrBudget As Boolean = l_Group.SolvingMethod = OptimizerSolvingMethod.Recipe Or l_Group.SolvingMethod = OptimizerSolvingMethod.Budget
    If e.IsGetData Then
        Select Case l_ColumnName
            Case ACGColumnKeyGroupIndex
                e.Value = l_GroupIndex
            Case ACGColumnKeyEnabled
                e.Value = l_Range.Enabled
            Case ACGColumnKeyMinimum
                If l_IsRecipeOrBudget Then
                    e.Value = l_Range.DisplayTextMin
                    ' The column's texts by row, for the bound checks of ValidateAdjustableRange.
                    If m_ACGMinManager IsNot Nothing Then m_ACGMinManager.TypeDictionary(e.ListSourceRowIndex) = l_Range.DisplayTextMin
                Else
                    e.Value = ""
                End If
            ' An excluded bound is shown as "<" and an included one as "<=". The set branch maps
            ' this back.
            Case ACGColumnKeyExcludeMinimum
                If l_IsRecipeOrBudget Then
                    If l_Range.ExcludeMinValue Then
                        e.Value = "<"
                    Else
                        e.Value = "<="
                    End If
                Else
                    e.Value = ""
                End If
            Case ACGColumnKeyAdjustableCells
                e.Value = l_Range.DisplayTextRange
            Case ACGColumnKeyExcludeMaximum
                If l_IsRecipeOrBudget Then
                    If l_Range.ExcludeMaxValue Then
                        e.Value = "<"
                    Else
                        e.Value = "<="
                    End If
                Else
                    e.Value = ""
                End If
            Case ACGColumnKeyMaximum
                If l_IsRecipeOrBudget Then
                    e.Value = l_Range.DisplayTextMax
                    ' The column's texts by row, for the bound checks of ValidateAdjustableRange.
                    If m_ACGMaxManager IsNot Nothing Then m_ACGMaxManager.TypeDictionary(e.ListSourceRowIndex) = l_Range.DisplayTextMax
                Else
                    e.Value = ""
                End If
            ' This column is derived text built from IsInteger and DiscreteStepSize. It has no set
            ' case, so edits to it are never stored.
            Case ACGColumnKeyValues
                If l_IsRecipeOrBudget Then
                    e.Value = OptUtilsGeneral.PermittedVariableValuesString_Create(m_RiskContext, l_Range.IsInteger, l_Range.DiscreteStepSize)
                Else
                    e.Value = ""
                End If
        End Select
    ElseIf e.IsSetData AndAlso e.Value IsNot Nothing Then
        Select Case l_ColumnName
            Case ACGColumnKeyEnabled
                l_Range.Enabled = CBool(e.Value)
            Case ACGColumnKeyMinimum
                If l_IsRecipeOrBudget Then
                    l_Range.DisplayTextMin = CStr(e.Value)
                End If
            Case ACGColumnKeyExcludeMinimum
                If l_IsRecipeOrBudget Then
                    ' Only an exact "<" makes the bound exclusive. For example, "<=" compares as
                    ' non-zero and gives False, which means the bound is inclusive.
                    l_Range.ExcludeMinValue = String.Compare(CStr(e.Value), "<") = 0
                End If
            Case ACGColumnKeyAdjustableCells
                l_Range.DisplayTextRange = CStr(e.Value)
            Case ACGColumnKeyExcludeMaximum
                If l_IsRecipeOrBudget Then
                    l_Range.ExcludeMaxValue = String.Compare(CStr(e.Value), "<") = 0
                End If
            Case ACGColumnKeyMaximum
                If l_IsRecipeOrBudget Then
                    l_Range.DisplayTextMax = CStr(e.Value)
                End If
        End Select
    End If
End Sub

#End Region ' UnboundColumnData

#Region " RangeButtonClick "

''' <summary>
''' Each of the three button handlers passes its own column key, so the shared handler knows which
''' display text is being edited.
''' </summary>
Private Sub HandleRangeButtonClickMin(sender As Object, e As EventArgs)
    HandleRangeButtonClickShared(sender, e, ACGColumnKeyMinimum)
End Sub

Private Sub HandleRangeButtonClickAdjustableCells(sender As Object, e As EventArgs)
    HandleRangeButtonClickShared(sender, e, ACGColumnKeyAdjustableCells)
End Sub

Private Sub HandleRangeButtonClickMax(sender As Object, e As EventArgs)
    HandleRangeButtonClickShared(sender, e, ACGColumnKeyMaximum)
End Sub

''' <summary>
''' Works on the focused row, not on the sender. It stores the range and the column name in fields
''' because the result arrives later in ACGHandleRangeButtonClick_ClickCallback, which reads both.
''' </summary>
Private Sub HandleRangeButtonClickShared(sender As Object, e As EventArgs, p_ColumnName As String)

    Dim l_GroupIndex As Integer
    Dim l_RangeIndex As Integer
    m_RangeForWhichExcelRangeIsBeingSelected = Nothing
    m_NameOfColumnForWhichExcelRangeIsBeingSelected = p_ColumnName
    ' FocusedRowHandle is a view handle, which changes with grouping and sorting. It is converted
    ' to the data-source index, and that index is the global range index the resolver expects.
    Dim l_GlobalRangeIndex As Integer = DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(DXGridViewAdjustableCells.FocusedRowHandle)
    m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(l_GlobalRangeIndex, l_GroupIndex, l_RangeIndex)
    m_RangeForWhichExcelRangeIsBeingSelected = CType(m_AdjustableCellGroups.Item(l_GroupIndex).AdjustableCellRanges.Item(l_RangeIndex), OptAdjustableCellRangeInMemory)

    Dim l_DisplayText As String = ""
    Select Case p_ColumnName
        Case ACGColumnKeyMinimum
            l_DisplayText = m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextMin
        Case ACGColumnKeyAdjustableCells
            l_DisplayText = m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextRange
        Case ACGColumnKeyMaximum
            l_DisplayText = m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextMax
    End Select
    ' If the current text does not parse into an Excel range, the selector opens with empty text
    ' instead of the unparsable text.
    Dim l_Range As Microsoft.Office.Interop.Excel.Range = XLRange.FromDialogDisplayString(l_DisplayText, m_RiskContext.ExcelApplication)
    ' No prompt message and no validation callback are given, so any selected range is passed
    ' through to the callback.
    Dim l_Args As New ExcelRangeSelectorEventArgs(m_RiskContext, AddressOf ACGHandleRangeButtonClick_ClickCallback, If(l_Range IsNot Nothing, l_DisplayText, ""), "", Nothing, Nothing)
    RaiseEvent DisplayExcelRangeSelector(l_Args)
End Sub

''' <summary>
''' Called with the range chosen in the selector. Each column has its own display-text manager,
''' which turns the range into the text stored on the range recorded by
''' HandleRangeButtonClickShared.
''' </summary>
Private Sub ACGHandleRangeButtonClick_ClickCallback(p_Range As Microsoft.Office.Interop.Excel.Range)
    Dim l_ExcelDisplayTextManager As ExcelDisplayTextManager = Nothing
    Select Case m_NameOfColumnForWhichExcelRangeIsBeingSelected
        Case ACGColumnKeyMinimum
            l_ExcelDisplayTextManager = m_ACGMinManager
            m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextMin = l_ExcelDisplayTextManager.RangeToDisplayText(p_Range)
        Case ACGColumnKeyAdjustableCells
            l_ExcelDisplayTextManager = m_ACGRangeManager
            m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextRange = l_ExcelDisplayTextManager.RangeToDisplayText(p_Range)
        Case ACGColumnKeyMaximum
            l_ExcelDisplayTextManager = m_ACGMaxManager
            m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextMax = l_ExcelDisplayTextManager.RangeToDisplayText(p_Range)
    End Select
    ' RefreshData makes the grid pull values through CustomUnboundColumnData again. That shows the
    ' new text and also refreshes the managers' per-row text dictionaries for Min and Max.
    DXGridViewAdjustableCells.RefreshData()
    DXGridViewAdjustableCells.RefreshRow(DXGridViewAdjustableCells.FocusedRowHandle)
    DXGridAdjustableCells.Refresh()
End Sub

#End Region ' RangeButtonClick

#Region " Display Texts "

''' <summary>
''' Only group rows of the group index column are changed. The value is the group index, shown as
''' the solving method's display string followed by ": description" when the description is not
''' empty.
''' </summary>
Private Sub DXGridViewAdjustableCells_CustomColumnDisplayText(sender As Object, e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles DXGridViewAdjustableCells.CustomColumnDisplayText
    If e.Column.FieldName = ACGColumnKeyGroupIndex And e.IsForGroupRow Then
        Try
            Dim l_Group As OptAdjustableCellGroup = CType(m_AdjustableCellGroups.Item(CType(e.Value, Integer)), OptAdjustableCellGroup)
            e.DisplayText = OptUtilsGeneral.SolvingMethodToDisplayString(m_RiskContext, l_Group.SolvingMethod) + If(String.IsNullOrEmpty(l_Group.Description), "", ": " + l_Group.Description)
        Catch ex As Exception
            e.DisplayText = ""
        End Try
    End If
End Sub

#End Region ' Display Texts

''' <summary>
''' Hands the selection to DXGridUtil.SelectionChangedEvent_MakeContinuous and swallows any
''' exception. The delete handler relies on the first and last selected range rows and treats every
''' row between them as selected.
''' </summary>
Private Sub DXGridViewAdjustableCells_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles DXGridViewAdjustableCells.SelectionChanged
    Try
        DXGridUtil.SelectionChangedEvent_MakeContinuous(CType(sender, GridView), e)
    Catch ex As Exception
    End Try
End Sub

''' <summary>
''' Cancels the editor for the Min, Max, Exclude and Values cells of rows whose group is neither
''' Recipe nor Budget. When all groups are Recipe or Budget, the per-row lookup is skipped entirely.
''' </summary>
Private Sub DXGridViewAdjustableCells_ShowingEditor(sender As Object, e As CancelEventArgs) Handles DXGridViewAdjustableCells.ShowingEditor
    If m_AdjustableCellGroups.ThereAreGroupsOtherThanBudgetOrRecipe() Then
        Dim l_GlobalRangeIndex As Integer = DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(DXGridViewAdjustableCells.FocusedRowHandle)       ' translate from "view"/"visual" index to global index
        Dim l_GroupIndex As Integer = Nothing
        Dim l_RangeIndex As Integer = Nothing
        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(l_GlobalRangeIndex, l_GroupIndex, l_RangeIndex)                       ' get the indices into m_AdjustableCellGroups
        Dim l_Group As OptAdjustableCellGroup = m_AdjustableCellGroups.Item(l_GroupIndex)                       ' Get the group
        If l_Group.SolvingMethod <> OptimizerSolvingMethod.Recipe AndAlso l_Group.SolvingMethod <> OptimizerSolvingMethod.Budget Then
            ' ShowingEditor concerns the focused cell, so the focused column decides whether the
            ' edit is blocked.
            Dim l_ColumnName As String = DXGridViewAdjustableCells.FocusedColumn.FieldName
            If l_ColumnName = ACGColumnKeyMinimum OrElse l_ColumnName = ACGColumnKeyMaximum OrElse l_ColumnName = ACGColumnKeyExcludeMinimum OrElse l_ColumnName = ACGColumnKeyExcludeMaximum OrElse l_ColumnName = ACGColumnKeyValues Then
                e.Cancel = True
            End If
        End If
    End If
End Sub

''' <summary>
''' Applies the same rule as ShowingEditor to each painted cell, using e.RowHandle. Blocked cells
''' look grey, while their values stay blank through CustomUnboundColumnData.
''' </summary>
Private Sub DXGridViewAdjustableCells_RowCellStyle(sender As Object, e As RowCellStyleEventArgs) Handles DXGridViewAdjustableCells.RowCellStyle
    If m_AdjustableCellGroups.ThereAreGroupsOtherThanBudgetOrRecipe() Then
        Dim l_GlobalRangeIndex As Integer = DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(e.RowHandle)       ' translate from "view"/"visual" index to global index
        Dim l_GroupIndex As Integer = Nothing
        Dim l_RangeIndex As Integer = Nothing
        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(l_GlobalRangeIndex, l_GroupIndex, l_RangeIndex)                       ' get the indices into m_AdjustableCellGroups
        Dim l_Group As OptAdjustableCellGroup = m_AdjustableCellGroups.Item(l_GroupIndex)                       ' Get the group
        If l_Group.SolvingMethod <> OptimizerSolvingMethod.Recipe AndAlso l_Group.SolvingMethod <> OptimizerSolvingMethod.Budget Then
            Dim l_ColumnName As String = e.Column.FieldName
            If l_ColumnName = ACGColumnKeyMinimum OrElse l_ColumnName = ACGColumnKeyMaximum OrElse l_ColumnName = ACGColumnKeyExcludeMinimum OrElse l_ColumnName = ACGColumnKeyExcludeMaximum OrElse l_ColumnName = ACGColumnKeyValues Then
                e.Appearance.BackColor = Color.LightGray                                    ' grey out the Min and Max values when dealing with special group types
            End If
        End If
    End If
End Sub

''' *************************************************************************
''' The utility functions for the Optimizer Groups and their ranges
''' Adjustable Cell Groups -> Grid buttons
''' Sub DXButtonRangeAdd_Click(sender, e)                           add a range
''' Sub DXButtonRangeDelete_Click(sender, e)                        delete range(s)
''' *************************************************************************
#Region " GridButtons - Range "

Private Sub DXButtonRangeAdd_Click(sender As Object, e As EventArgs) Handles DXButtonRangeAdd.Click
    ' Cleared first so that a group left from an earlier add is not reused. When no groups exist
    ' it stays Nothing, and the callback then creates a new group.
    m_GroupToWhichRangeIsBeingAdded = Nothing
    If m_AdjustableCellGroups.Count > 0 Then
        ' ------------------------------------------
        ' if we have groups then we have to know to which group the range should be added so look for a selected row; if no group is selected, complain
        ' ------------------------------------------ 
        m_GroupToWhichRangeIsBeingAdded = ACGGetFirstSelectedGroupBasedOnAllSelectedRows()
        If m_GroupToWhichRangeIsBeingAdded Is Nothing Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("FirstSelectGroupToWhichRangeShouldBeAdded", Nothing, Nothing, Nothing), Nothing)
            Exit Sub
        End If
    End If
    Dim l_Msg As String = Localizer.Message("SelectAdjustableCellRange", Nothing, Nothing, Nothing) ' display a range selector so the user can select a range
    ' The validation callback limits the selection to the active workbook.
    ' DXButtonRangeAdd_Callback receives the result.
    Dim l_SelectionChangedArgs As New ExcelRangeSelectorEventArgs(m_RiskContext, AddressOf DXButtonRangeAdd_Callback, "", l_Msg, AddressOf DXButtonRangeAdd_ValidationCallback, Nothing)
    RaiseEvent DisplayExcelRangeSelector(l_SelectionChangedArgs)
End Sub

''' <summary>
''' A Nothing range means no selection was made, and nothing changes.
''' </summary>
Private Sub DXButtonRangeAdd_Callback(p_SelectedRange As Microsoft.Office.Interop.Excel.Range)
    If p_SelectedRange IsNot Nothing Then                           ' add a range to the collection
        ' A range was successfully selected
        ' add the new range to the indicated group
        Dim l_Group As OptAdjustableCellGroup = Nothing
        If m_GroupToWhichRangeIsBeingAdded Is Nothing Then          ' create a new group
            ' A new group created here is always a Recipe group with an empty description.
            l_Group = m_AdjustableCellGroups.Add(OptimizerSolvingMethod.Recipe, "", 2, Nothing, Nothing, False)
        Else
            l_Group = m_GroupToWhichRangeIsBeingAdded               ' add to this group
        End If
        ' add the range
        Dim l_Range As OptAdjustableCellRangeInMemory = CType(l_Group.AdjustableCellRanges.Add(p_SelectedRange, 0, Nothing, 0, Nothing, False, False, False, 0), OptAdjustableCellRangeInMemory)
        l_Range.SetDisplayText(m_ACGMinManager, m_ACGRangeManager, m_ACGMaxManager)
        ' UpdateDialog rebuilds the grid first, because the new row exists only after the rebuild
        ' and can be selected only then.
        UpdateDialog()
        ACGSelectRangeRow(l_Group.CollectionIndex, l_Range.CollectionIndex)                                                                  ' select this row
    End If
End Sub

''' <summary>
''' Returning False lets the range selector reject a range that lies outside the active workbook.
''' </summary>
Private Function DXButtonRangeAdd_ValidationCallback(p_Range As Microsoft.Office.Interop.Excel.Range) As Boolean
    If Not XLRange.IsInWorkbook(p_Range, m_RiskContext.ExcelApplication.ActiveWorkbook) Then
        ' inputs must be in the active workbook
        Return False
    End If
    Return True
End Function

''' <summary>
''' Covers three cases: no rows selected (the user is told so), only group rows selected (whole
''' groups are deleted after confirmation), and range rows selected. In the last case the span from
''' the first to the last selected range is deleted, and any group covered completely is deleted as
''' a group.
''' </summary>
Private Sub DXButtonRangeDelete_Click(sender As Object, e As EventArgs) Handles DXButtonRangeDelete.Click
    Dim l_ListOfGroupsToDelete As New List(Of Integer)

    Dim l_MessageText As String = ""
    If DXGridViewAdjustableCells.GetSelectedRows().Count = 0 Then
        ' no rows selected => inform the user
        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("SelectRangesToBeDeleted", Nothing, Nothing, Nothing), Nothing)
    ElseIf ACGOnlyGroupRowsSelected(l_ListOfGroupsToDelete) Then
        ' ------------------------------------------
        ' Delete one or more Groups (and also all of the ranges in those groups)
        ' ------------------------------------------
        If l_ListOfGroupsToDelete.Count = 1 Then
            l_MessageText = Localizer.Message("QueryDeleteGroup", Nothing, Nothing, Nothing)
        Else
            l_MessageText = Localizer.Message("QueryDeleteGroups", Nothing, Nothing, Nothing)
        End If
        If m_RiskContext.DisplayFormYesNoQuery(Me, l_MessageText, Nothing, Nothing) Then
            ' The user wants to delete the selected groups (and also all of the ranges in those groups)
            DeleteGroups(l_ListOfGroupsToDelete, True)
        End If
    Else
        ' ------------------------------------------
        ' Delete one or more Ranges and possibly entire groups if all of their ranges are selected
        ' ------------------------------------------
        Dim l_RangeBegIndexInGroupBeg As Integer = Nothing
        Dim l_SettingBegIndex As Integer = Nothing
        Dim l_RangeEndIndexInGroupEnd As Integer = Nothing
        Dim l_SettingEndIndex As Integer = Nothing
        ' The "RangeBeg/RangeEnd" variables hold group indices, and the "Setting" variables hold
        ' range indices within those groups.
        ACGGetFirstRangeInfoBasedOnNonGroupRows(l_RangeBegIndexInGroupBeg, l_SettingBegIndex)                       ' get the group index and the range index for the first and last selected range rows
        ACGGetLastRangeInfoBasedOnNonGroupRows(l_RangeEndIndexInGroupEnd, l_SettingEndIndex)
        ' Which ranges are we deleting
        Dim l_MultiGroup As Boolean = Not l_RangeBegIndexInGroupBeg = l_RangeEndIndexInGroupEnd                       ' wrt groups
        ' Single-range is true only when the first and last selected ranges are the same range in
        ' the same group. It only chooses the singular wording of the query.
        Dim l_SingleGroupCompleteRanges As Boolean = Not l_MultiGroup And l_SettingBegIndex = l_SettingEndIndex
        ' The first group goes as a whole when the selection starts at its range 0 and either
        ' continues into a later group or ends at its last range. For example, a group with 3
        ' ranges and a selection of ranges 0 to 2 is deleted whole.
        Dim l_BegGroupDeleteWholeRange As Boolean = l_SettingBegIndex = 0 And (l_MultiGroup Or l_SettingEndIndex = m_AdjustableCellGroups.Item(l_RangeBegIndexInGroupBeg).AdjustableCellRanges.Count - 1)
        Dim l_EndGroupDeleteWholeRange As Boolean = False
        If l_MultiGroup Then
            ' In the multi-group case, the last group goes as a whole when the selection reaches
            ' its last range.
            l_EndGroupDeleteWholeRange = l_SettingEndIndex = m_AdjustableCellGroups.Item(l_RangeEndIndexInGroupEnd).AdjustableCellRanges.Count - 1 And (l_MultiGroup Or l_SettingBegIndex = 0)
        End If
        ' Setup for query
        If l_BegGroupDeleteWholeRange Then
            ' delete the first selected group as a whole
            l_ListOfGroupsToDelete.Add(l_RangeBegIndexInGroupBeg)
        End If
        ' Groups strictly between the first and the last selected group are fully covered by a
        ' continuous selection, so they are always deleted whole.
        If l_MultiGroup Then
            ' delete the groups between the first and the last selected group, which are completely selected
            For l_Index As Integer = l_RangeBegIndexInGroupBeg + 1 To l_RangeEndIndexInGroupEnd - 1
                l_ListOfGroupsToDelete.Add(l_Index)
            Next l_Index
            If l_EndGroupDeleteWholeRange Then
                l_ListOfGroupsToDelete.Add(l_RangeEndIndexInGroupEnd)
            End If
        End If
        ' The query wording depends on how many whole groups will go (none, one or several) and
        ' whether a single range is involved. For several groups, the count is passed into the
        ' message.
        If l_ListOfGroupsToDelete.Count = 0 Then
            l_MessageText = If(l_SingleGroupCompleteRanges, Localizer.Message("QueryDeleteRange", Nothing, Nothing, Nothing), Localizer.Message("QueryDeleteRanges", Nothing, Nothing, Nothing))
        ElseIf l_ListOfGroupsToDelete.Count = 1 Then
            l_MessageText = If(l_SingleGroupCompleteRanges, Localizer.Message("QueryDeleteRangeAndSettingsInOneGroup", Nothing, Nothing, Nothing), Localizer.Message("QueryDeleteRangesAndSettingsInOneGroup", Nothing, Nothing, Nothing))
        Else
            l_MessageText = If(l_SingleGroupCompleteRanges, Localizer.Message("QueryDeleteRangeAndSettingsInMultipleGroups", CStr(l_ListOfGroupsToDelete.Count), Nothing, Nothing), Localizer.Message("QueryDeleteRangesAndSettingsInMultipleGroups", CStr(l_ListOfGroupsToDelete.Count), Nothing, Nothing))
        End If
        ' Removal order matters. The partial ranges of the last group go first, then whole groups,
        ' then the ranges of the first group. Every earlier step only touches indices above the
        ' first group's index, so l_RangeBegIndexInGroupBeg still points at the same group.
        If m_RiskContext.DisplayFormYesNoQuery(Me, l_MessageText, Nothing, Nothing) Then
            Dim l_RemovedGroupsGetFocus As Integer = -1
            Dim l_RemovedGroupsGetFocusRange As Integer = -1
            If l_MultiGroup Then
                If Not l_EndGroupDeleteWholeRange Then
                    ' ... remove the selected ranges in the last group that is partially selected
                    For l_Index As Integer = l_SettingEndIndex To 0 Step -1
                        m_AdjustableCellGroups.Item(l_RangeEndIndexInGroupEnd).AdjustableCellRanges.Remove(l_Index)
                    Next l_Index
                End If
            End If
            If l_ListOfGroupsToDelete.Count > 0 Then
                ' The False argument skips the grid rebuild here, because more ranges are removed
                ' below and the dialog is updated once at the end.
                DeleteGroups(l_ListOfGroupsToDelete, False)
                ' Focus moves to the last range of the group just before the lowest deleted group.
                ' For example, deleting groups 3 and 4 focuses the last range of group 2. That
                ' group has a lower index, so deleting the higher groups does not shift it.
                If l_ListOfGroupsToDelete.Min > 0 Then                                    ' the focus will go to the preceding group if there is one
                    l_RemovedGroupsGetFocus = l_ListOfGroupsToDelete.Min - 1
                    l_RemovedGroupsGetFocusRange = m_AdjustableCellGroups.Item(l_RemovedGroupsGetFocus).AdjustableCellRanges.Count - 1
                End If
            End If
            If Not l_BegGroupDeleteWholeRange Then
                ' In the multi-group case, the first group's selection runs to its last range;
                ' otherwise it ends at SettingEndIndex. For example, a single-group selection of
                ' ranges 1 to 3 removes 3, 2 and 1, and focus then goes to range 0.
                Dim l_EndSettingIndex As Integer = If(l_MultiGroup, m_AdjustableCellGroups.Item(l_RangeBegIndexInGroupBeg).AdjustableCellRanges.Count - 1, l_SettingEndIndex)
                For l_Index As Integer = l_EndSettingIndex To l_SettingBegIndex Step -1
                    m_AdjustableCellGroups.Item(l_RangeBegIndexInGroupBeg).AdjustableCellRanges.Remove(l_Index)
                Next l_Index
                l_RemovedGroupsGetFocus = l_RangeBegIndexInGroupBeg
                If l_SettingBegIndex > 0 Then                                     ' the focus will go to the preceding range if there is one
                    l_RemovedGroupsGetFocusRange = l_SettingBegIndex - 1
                Else
                    l_RemovedGroupsGetFocusRange = 0
                End If
            End If
            UpdateDialog()                                                                              ' update the grid
            ACGSelectRangeRow(l_RemovedGroupsGetFocus, l_RemovedGroupsGetFocusRange)                                                    ' select this row
        End If
    End If
End Sub

''' <summary>
''' Deletes groups in descending index order so that removing one group does not shift the indices
''' still waiting to be removed. For example, [1, 3] removes 3 and then 1. The range-deletion path
''' passes False and handles the grid update and focus itself.
''' </summary>
Private Sub DeleteGroups(ByVal p_GroupIndices As List(Of Integer), p_UpdateDialog As Boolean)
    For Each l_GroupIndex As Integer In p_GroupIndices.OrderByDescending(Function(x) x)
        m_AdjustableCellGroups.Remove(l_GroupIndex)
    Next
    If p_UpdateDialog Then
        UpdateDialog()
        ' Focus goes to the group before the lowest deleted index, or to group 0 when group 0
        ' itself was deleted. Nothing is focused when no groups remain.
        If m_AdjustableCellGroups.Count > 0 Then
            Dim l_RemovedGroupsGetFocus As Integer = 0
            If p_GroupIndices.Min > 0 Then                                    ' the focus will go to the preceding group if there is one
                l_RemovedGroupsGetFocus = p_GroupIndices.Min - 1
            End If
            ACGSelectGroupRow(l_RemovedGroupsGetFocus)
        End If
    End If
End Sub

#End Region ' GridButtons - Range

#End Region ' Adjustable Cell Groups

End Class
