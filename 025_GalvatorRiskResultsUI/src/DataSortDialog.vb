' Lets the user choose how a simulation results grid is ordered and filtered: either by iteration
' number, or by the values of a single result column. SetDialogState reads the grid's current sort
' and filter criteria to preset the controls, and GetDialogState clears the grid's sorting and
' writes new criteria and sort order back. The grid is kept in the result lookup's Tag, which the
' column-focus helper and the lookup's row-value handler both read, so SetDialogState must run
' before either is used. Lookup row n stands for the grid column at visible index n + 1, because
' visible index 0 is treated as the iteration column. Existing filters are recognised only by
' whether their operand text contains the localized "Error" or "Filtered" strings.
Imports Galvator.Risk.Main
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports DevExpress
Imports DevExpress.Data.Filtering
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Views.Grid
Imports DevExpress.XtraGrid.Columns
Imports Galvator.Risk.MainUI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI.Native
Imports DevExpress.XtraPrinting
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Views.Base

Partial Public Class DataSortDialog
    Inherits BaseResultsDialog

    ''' <summary>
    ''' The numeric values must follow the order of the items added to DXComboShowByIteration,
    ''' because SelectedIndex is assigned from and compared against these members directly.
    ''' </summary>
    Protected Enum ShowByIteration
        AllIterations = 0
        IterationsWithErrors = 1
        IterationsWithFilteredValues = 2
    End Enum

    ''' <summary>
    ''' The values follow the item order of DXComboShowByResult. ErrorValues shows only the rows
    ''' where the chosen result is an error, with no sort applied.
    ''' </summary>
    Protected Enum ShowByResult
        AscendingValues = 0
        DescendingValues = 1
        ErrorValues = 2
    End Enum

    Public Sub New(ByVal p_Context As RiskContext)

        MyBase.New(p_Context)

        Me.InitializeComponent()

        Me.Text = Me.Localizer.WindowCaption(Nothing, Nothing, Nothing, Nothing)

        ' The two radio-style checks use different RadioGroupIndex values, so the editor does not
        ' make them exclusive; UpdateSelection keeps them opposite instead.
        With Me.DXCheckIteration.Properties
            .CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
            .RadioGroupIndex = 0
        End With
        With Me.DXCheckResult.Properties
            .CheckStyle = DevExpress.XtraEditors.Controls.CheckStyles.Radio
            .RadioGroupIndex = 1
        End With

        ' Hiding the text editor stops typed input, so each combo only ever holds one of its
        ' listed items.
        Me.DXComboShowByIteration.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        Me.DXComboShowByResult.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor

        Me.Localizer.SetControlText(PalGroupSortBy, Nothing, Nothing, Nothing, Nothing, Nothing)

        Me.Localizer.SetControlText(Me.DXCheckIteration, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(Me.DXLabelShowByIteration, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(Me.DXLabelResultName, Nothing, Nothing, Nothing, Nothing, Nothing)

        Me.Localizer.SetControlText(Me.DXCheckResult, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(Me.DXLabelShowByResult, Nothing, Nothing, Nothing, Nothing, Nothing)

        Me.Localizer.SetControlText(Me.DXCheckHideFiltered, Nothing, Nothing, Nothing, Nothing, Nothing)
        Me.Localizer.SetControlText(Me.DXCheckHideErrors, Nothing, Nothing, Nothing, Nothing, Nothing)

        ' The item order here is the enum order that SelectedIndex relies on.
        Me.Localizer.AddComboBoxItems(Me.DXComboShowByIteration, {"AllIterations", "OnlyIterationsWhereAnErrorOccurred", "IterationsRemainingAfterIterationFilters"}, Nothing, Nothing, Nothing)
        Me.Localizer.AddComboBoxItems(Me.DXComboShowByResult, {"AscendingValues", "DescendingValues", "OnlyErrorValues"}, Nothing, Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Expects the grid to have a focused column. Only the first sorted column is considered.
    ''' Together with filters that name it, that column decides between iteration mode and result
    ''' mode.
    ''' </summary>
    Public Sub SetDialogState(ByVal p_GridView As GridView)

        ' Get info from the current state of the grid
        Dim s_FocusedColumn As GridColumn = p_GridView.FocusedColumn
        Dim s_SortedColumn As GridColumn = p_GridView.SortedColumns.FirstOrDefault()

        ' Set defaults
        Dim s_ShowByIter As ShowByIteration = ShowByIteration.AllIterations
        Dim s_ShowByRes As ShowByResult = ShowByResult.AscendingValues
        ' For example, a focused result column at visible index 3 selects lookup row 2. The
        ' iteration column at index 0 gives -1, which later selects iteration mode.
        Dim s_ResultIndex As Integer = s_FocusedColumn.VisibleIndex - 1
        Dim s_HideErrors As Boolean = False
        Dim s_HideFiltered As Boolean = False

        '' Set HideErrors, HideFiltered state
        Dim s_Filters As CriteriaOperatorCollection = Nothing
        ' Puts the active criteria into one list: the operands of a group, or a single binary
        ' operator wrapped on its own. Any other criteria type leaves the list empty of state, and
        ' the defaults stand.
        If TypeOf p_GridView.ActiveFilterCriteria Is GroupOperator Then
            s_Filters = TryCast(p_GridView.ActiveFilterCriteria, GroupOperator).Operands
        ElseIf TypeOf p_GridView.ActiveFilterCriteria Is BinaryOperator Then
            Dim s_Filter As BinaryOperator = TryCast(p_GridView.ActiveFilterCriteria, BinaryOperator)
            s_Filters = New CriteriaOperatorCollection
            s_Filters.Add(s_Filter)
        End If
        If s_Filters IsNot Nothing Then
            For Each s_CO As CriteriaOperator In s_Filters
                Dim s_Filter As BinaryOperator = TryCast(s_CO, BinaryOperator)
                ' Only direct binary operators are examined; nested groups are skipped.
                If s_Filter Is Nothing Then Continue For

                ' Get the column to use when checking against the error criteria
                If s_SortedColumn Is Nothing AndAlso s_Filter.RightOperand.ToString.Contains(Me.Context.ResourceString(LocalizedStringCategory.General, "Error", Nothing, Nothing, Nothing, Nothing)) Then
                    s_SortedColumn = p_GridView.Columns.ColumnByFieldName(s_Filter.LeftOperand.ToString.Substring(1, s_Filter.LeftOperand.ToString.Length - 2))
                End If

                If s_FocusedColumn.FieldName = "Iteration" Then
                    ' If the iteration column is the column that is selected we are sorting by iteration number
                    ' Check if the error/filtered criteria match what is selected for trial, overriding ShowByIteration if so
                    ' Otherwise see if the error or filtered criteria are set in the secondary column and if so set the 
                    ' HideErrors/HideFiltered values
                    If s_FocusedColumn Is s_SortedColumn Then
                        If s_Filter.RightOperand.ToString.Contains(Me.Context.ResourceString(LocalizedStringCategory.General, "Error", Nothing, Nothing, Nothing, Nothing)) Then
                            s_ShowByIter = ShowByIteration.IterationsWithErrors
                        End If
                        If s_Filter.RightOperand.ToString.Contains(Me.Context.ResourceString(LocalizedStringCategory.General, "Filtered", Nothing, Nothing, Nothing, Nothing)) Then
                            s_ShowByIter = ShowByIteration.IterationsWithFilteredValues
                        End If
                    Else
                        ' When iteration is focused but another column is sorted, filters on that
                        ' column set the hide checkboxes.
                        If s_SortedColumn IsNot Nothing AndAlso s_Filter.LeftOperand.ToString.Contains(s_SortedColumn.FieldName) Then
                            If s_Filter.RightOperand.ToString.Contains(Me.Context.ResourceString(LocalizedStringCategory.General, "Error", Nothing, Nothing, Nothing, Nothing)) Then
                                s_HideErrors = True
                            End If
                            If s_Filter.RightOperand.ToString.Contains(Me.Context.ResourceString(LocalizedStringCategory.General, "Filtered", Nothing, Nothing, Nothing, Nothing)) Then
                                s_HideFiltered = True
                            End If
                        End If
                    End If
                Else
                    ' If the iteration column is not the column that is selected we are sorting by result value
                    ' See if the error or filtered criteria are set in the sorted column and if so set the 
                    ' HideErrors/HideFiltered values
                    If s_SortedColumn IsNot Nothing AndAlso s_Filter.LeftOperand.ToString.Contains(s_SortedColumn.FieldName) Then
                        If s_Filter.RightOperand.ToString.Contains(Me.Context.ResourceString(LocalizedStringCategory.General, "Error", Nothing, Nothing, Nothing, Nothing)) Then
                            s_HideErrors = True
                        End If
                        If s_Filter.RightOperand.ToString.Contains(Me.Context.ResourceString(LocalizedStringCategory.General, "Filtered", Nothing, Nothing, Nothing, Nothing)) Then
                            s_HideFiltered = True
                        End If
                    End If
                End If
            Next
        End If

        ' Set ShowByResult/sort state
        If s_FocusedColumn.FieldName = "Iteration" Then
            ' With iteration focused and no separate sorted column, the defaults stand and
            ' iteration mode follows from the -1 index.
            If s_SortedColumn Is Nothing OrElse s_FocusedColumn Is s_SortedColumn Then
                ' do nothing
            Else
                ' A sorted result column picks the lookup row, even though the iteration column
                ' has focus.
                s_ResultIndex = s_SortedColumn.VisibleIndex - 1
                ' If the iteration column is the column that is selected we are sorting by iteration number
                ' Check if there is a sort applied to the non-iteration column and if so set the ShowByResult
                ' appropriately
                Select Case s_SortedColumn.SortOrder
                    Case DevExpress.Data.ColumnSortOrder.Ascending
                        s_ShowByRes = ShowByResult.AscendingValues
                    Case DevExpress.Data.ColumnSortOrder.Descending
                        s_ShowByRes = ShowByResult.DescendingValues
                    ' GetDialogState leaves a column unsorted only in error-values mode, so a
                    ' sorted-column candidate without a sort order means ErrorValues.
                    Case DevExpress.Data.ColumnSortOrder.None
                        s_ShowByRes = ShowByResult.ErrorValues
                End Select
            End If
        Else
            s_ResultIndex = s_FocusedColumn.VisibleIndex - 1
            ' If the iteration column is not the column that is selected we are sorting by result value
            ' Check the sort of the selected column and if one is applied set the ShowByResult appropriately
            Select Case s_FocusedColumn.SortOrder
                Case DevExpress.Data.ColumnSortOrder.Ascending
                    s_ShowByRes = ShowByResult.AscendingValues
                Case DevExpress.Data.ColumnSortOrder.Descending
                    s_ShowByRes = ShowByResult.DescendingValues
                Case DevExpress.Data.ColumnSortOrder.None
                    ' An unsorted focused column means ErrorValues only when it was recovered from
                    ' an error filter above; otherwise Ascending stays as the default.
                    If s_FocusedColumn Is s_SortedColumn Then
                        s_ShowByRes = ShowByResult.ErrorValues
                    End If
            End Select
        End If

        ' Set the currently selected result in the result lookup
        Me.DXLookUpEditResultName.Tag = p_GridView    ' Tag field of the lookup holds the grid it uses
        ' The data source is set up only once and reused on later calls. The cast below expects it
        ' to be an UnboundSource by then.
        If Me.DXLookUpEditResultName.Properties.DataSource Is Nothing Then
            Utilities.ApplyDefaultsToLookUpEdit(Me.DXLookUpEditResultName, True)
        End If
        ' The simulation name column is shown only when more than one simulation has completed.
        Me.DXLookUpEditResultName.Properties.Columns("Simulation").Visible = (Me.Context.SimulationResults.NumCompletedSimulations > 1)
        ' There is one lookup row per visible column except the iteration column. Row contents are
        ' supplied on demand by the GetNotInListValue handler.
        TryCast(Me.DXLookUpEditResultName.Properties.DataSource, DevExpress.Data.UnboundSource).SetRowCount(p_GridView.VisibleColumns.Count - 1)
        Me.DXLookUpEditResultName.Properties.ForceInitialize()
        Me.DXLookUpEditResultName.ItemIndex = s_ResultIndex

        ' Enable/disable controls based on the current show by
        UpdateSelection(s_ResultIndex >= 0)

        ' Set other options
        Me.DXCheckHideErrors.Checked = s_HideErrors
        Me.DXCheckHideFiltered.Checked = s_HideFiltered
        Me.DXComboShowByIteration.SelectedIndex = s_ShowByIter
        Me.DXComboShowByResult.SelectedIndex = s_ShowByRes
    End Sub

    ''' <summary>
    ''' Sorting is cleared first, so afterwards only the one column set below carries a sort order.
    ''' </summary>
    Public Sub GetDialogState(ByRef p_GridView As GridView)

        ' Clear existing sorting on the current grid
        p_GridView.ClearSorting()

        ' Operators gathered here are combined into a single criteria at the end of each mode.
        Dim la_Ops As New List(Of CriteriaOperator)
        If Me.DXCheckIteration.Checked Then
            Select Case Me.DXComboShowByIteration.SelectedIndex
                Case ShowByIteration.AllIterations
                    ' Showing all iterations removes every filter.
                    p_GridView.ActiveFilterCriteria = Nothing

                Case ShowByIteration.IterationsWithErrors
                    ' One "= Error" operator is built per visible column other than iteration,
                    ' then joined with Or. For example, Col1 and Col2 give "[Col1] = Error Or
                    ' [Col2] = Error", so a row shows if any result errored.
                    For Each s_Column As GridColumn In p_GridView.VisibleColumns
                        If s_Column.Visible AndAlso s_Column.FieldName <> "Iteration" Then
                            Dim s_Op As New BinaryOperator(s_Column.FieldName, Me.Context.ResourceString(LocalizedStringCategory.General, "Error", Nothing, Nothing, Nothing, Nothing), BinaryOperatorType.Equal)
                            la_Ops.Add(s_Op)
                        End If
                    Next
                    p_GridView.ActiveFilterCriteria = CriteriaOperator.Or(la_Ops)

                Case ShowByIteration.IterationsWithFilteredValues
                    ' These "<> Filtered" operators are joined with And, so a row shows only if no
                    ' result in it was filtered.
                    For Each s_Column As GridColumn In p_GridView.VisibleColumns
                        If s_Column.Visible AndAlso s_Column.FieldName <> "Iteration" Then
                            Dim s_Op As New BinaryOperator(s_Column.FieldName, Me.Context.ResourceString(LocalizedStringCategory.General, "Filtered", Nothing, Nothing, Nothing, Nothing), BinaryOperatorType.NotEqual)
                            la_Ops.Add(s_Op)
                        End If
                    Next
                    p_GridView.ActiveFilterCriteria = CriteriaOperator.And(la_Ops)
            End Select
            ' Iteration mode always orders rows by ascending iteration number.
            p_GridView.Columns("Iteration").SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
        Else
            ' The lookup's "Index" field holds the column's AbsoluteIndex, supplied by the
            ' GetNotInListValue handler. The column is then found by the name "Col" plus that
            ' index, e.g. 4 gives "Col4".
            Dim s_ResultIndex As Integer = CInt(Me.DXLookUpEditResultName.Properties.GetDataSourceValue("Index", Me.DXLookUpEditResultName.ItemIndex))
            Dim s_GridColumn As GridColumn = p_GridView.Columns("Col" & s_ResultIndex)

            If Me.DXCheckHideFiltered.Checked Then
                Dim s_Op As New BinaryOperator(s_GridColumn.FieldName, Me.Context.ResourceString(LocalizedStringCategory.General, "Filtered", Nothing, Nothing, Nothing, Nothing), BinaryOperatorType.NotEqual)
                la_Ops.Add(s_Op)
            End If
            ' The Enabled check matters because error-values mode disables this box. Otherwise its
            ' "<> Error" would be combined with the "= Error" added below.
            If Me.DXCheckHideErrors.Checked AndAlso Me.DXCheckHideErrors.Enabled Then
                Dim s_Op As New BinaryOperator(s_GridColumn.FieldName, Me.Context.ResourceString(LocalizedStringCategory.General, "Error", Nothing, Nothing, Nothing, Nothing), BinaryOperatorType.NotEqual)
                la_Ops.Add(s_Op)
            End If
            Select Case Me.DXComboShowByResult.SelectedIndex
                Case ShowByResult.AscendingValues
                    s_GridColumn.SortOrder = DevExpress.Data.ColumnSortOrder.Ascending
                Case ShowByResult.DescendingValues
                    s_GridColumn.SortOrder = DevExpress.Data.ColumnSortOrder.Descending
                ' No sort plus an "= Error" filter is the combination SetDialogState reads back as
                ' ErrorValues.
                Case ShowByResult.ErrorValues
                    s_GridColumn.SortOrder = DevExpress.Data.ColumnSortOrder.None
                    Dim s_Op As New BinaryOperator(s_GridColumn.FieldName, Me.Context.ResourceString(LocalizedStringCategory.General, "Error", Nothing, Nothing, Nothing, Nothing), BinaryOperatorType.Equal)
                    la_Ops.Add(s_Op)
            End Select

            ' Add filters that need to be included
            p_GridView.ActiveFilterCriteria = CriteriaOperator.And(la_Ops)
        End If
    End Sub

    Private Function Validate() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Keeps the radio checks, the enabled state of the controls and the grid's focused column in
    ''' step with the chosen mode. In result mode with no lookup row selected, row 0 is chosen, and
    ''' the lookup's EditValueChanged handler then moves grid focus. Otherwise the focus is moved
    ''' here, to visible index row + 1, or to 0 for iteration mode.
    ''' </summary>
    Private Sub UpdateSelection(p_SortByResult As Boolean)
        If p_SortByResult Then
            If Me.DXLookUpEditResultName.ItemIndex < 0 Then
                Me.DXLookUpEditResultName.ItemIndex = 0
            Else
                ' Based on the selected result update the selection in the gridview
                UpdateGridColumnSelection(Me.DXLookUpEditResultName.ItemIndex + 1)
            End If
        Else
            UpdateGridColumnSelection(0)
        End If

        With Me.DXCheckIteration
            ' Handlers are detached while Checked is set, so this call does not re-enter itself
            ' through either radio's CheckedChanged.
            RemoveHandler Me.DXCheckIteration.CheckedChanged, AddressOf DXCheckIteration_CheckedChanged
            .Checked = Not p_SortByResult
            AddHandler Me.DXCheckIteration.CheckedChanged, AddressOf DXCheckIteration_CheckedChanged
        End With
        With Me.DXCheckResult
            RemoveHandler Me.DXCheckResult.CheckedChanged, AddressOf DXCheckResult_CheckedChanged
            .Checked = p_SortByResult
            AddHandler Me.DXCheckResult.CheckedChanged, AddressOf DXCheckResult_CheckedChanged
        End With

        Me.DXLabelShowByIteration.Enabled = Not p_SortByResult
        Me.DXComboShowByIteration.Enabled = Not p_SortByResult

        Me.DXLabelResultName.Enabled = p_SortByResult
        Me.DXLabelShowByResult.Enabled = p_SortByResult
        Me.DXLookUpEditResultName.Enabled = p_SortByResult
        Me.DXComboShowByResult.Enabled = p_SortByResult
        ' Result mode enables the hide checkboxes; the result combo's handler disables them again
        ' for ErrorValues.
        Me.DXCheckHideFiltered.Enabled = p_SortByResult
        Me.DXCheckHideErrors.Enabled = p_SortByResult

    End Sub

    ''' <summary>
    ''' p_ColIndex is a visible index in the grid stored in the lookup's Tag. If no column has that
    ''' index, focus and selection are left unchanged.
    ''' </summary>
    Private Sub UpdateGridColumnSelection(ByVal p_ColIndex As Integer)
        Dim s_GridView As GridView = TryCast(Me.DXLookUpEditResultName.Tag, GridView)
        Dim s_GridColumn As GridColumn = s_GridView.Columns.Where(Function(x) x.VisibleIndex = p_ColIndex).FirstOrDefault()

        ' Change focus to the updated column
        If s_GridColumn IsNot Nothing Then
            s_GridView.FocusedColumn = s_GridColumn
            DXGridUtil.SelectAllInColumn(s_GridView, s_GridColumn, False, False)
        End If
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, ByVal e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        Me.Context.DisplayHelp(HelpContext.DataSortDialog)
    End Sub

    Protected Overrides Sub OnOKClick(sender As Object, ByVal e As EventArgs)
        MyBase.OnOKClick(sender, e)
        ' Setting DialogResult on a modally shown form closes it, reporting OK to the caller,
        ' which then calls GetDialogState.
        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

    Private Sub DXCheckIteration_CheckedChanged(sender As Object, ByVal e As EventArgs) Handles DXCheckIteration.CheckedChanged
        Dim s_CheckEdit As CheckEdit = CType(sender, CheckEdit)
        ' Checking the iteration radio means leaving result mode, so the inverted state is passed.
        UpdateSelection(Not s_CheckEdit.Checked)
    End Sub

    Private Sub DXCheckResult_CheckedChanged(sender As Object, ByVal e As EventArgs) Handles DXCheckResult.CheckedChanged
        Dim s_CheckEdit As CheckEdit = CType(sender, CheckEdit)
        UpdateSelection(s_CheckEdit.Checked)
    End Sub

    Private Sub DXComboShowByResult_SelectedIndexChanged(sender As Object, e As EventArgs) Handles DXComboShowByResult.SelectedIndexChanged
        ' Error-values mode disables both hide checkboxes, because hiding does not apply when only
        ' error rows are shown.
        Dim s_Enabled As Boolean = CType(sender, ComboBoxEdit).SelectedIndex <> ShowByResult.ErrorValues
        Me.DXCheckHideFiltered.Enabled = s_Enabled
        Me.DXCheckHideErrors.Enabled = s_Enabled
    End Sub

    ''' <summary>
    ''' Supplies each field of the unbound lookup rows. Row e.RecordIndex maps to the grid column at
    ''' visible index RecordIndex + 1, so row 0 describes visible column 1. Nothing is set when no
    ''' such column or simulated result exists.
    ''' </summary>
    Private Sub DXLookUpEditResultName_GetNotInListValue(sender As Object, ByVal e As DevExpress.XtraEditors.Controls.GetNotInListValueEventArgs) Handles DXLookUpEditResultName.GetNotInListValue
        Dim s_GridView As GridView = TryCast(CType(sender, LookUpEdit).Tag, GridView)
        Dim s_GridColumn As GridColumn = s_GridView.Columns.Where(Function(x) x.VisibleIndex = e.RecordIndex + 1).FirstOrDefault()
        If s_GridColumn IsNot Nothing Then
            Dim s_SimulatedResult As SimulatedResult = Utilities.GetSimulationResultByFullIndex(Me.Context.SimulationResults, s_GridColumn.AbsoluteIndex, -1)
            If s_SimulatedResult IsNot Nothing Then
                Select Case e.FieldName
                    Case "Index"
                        ' The AbsoluteIndex returned here is what GetDialogState turns into the
                        ' "Col" column name.
                        e.Value = s_GridColumn.AbsoluteIndex
                    Case "Cell"
                        e.Value = s_SimulatedResult.ExcelCellAddressDisplayText(ExcelCellAddressQualification.Workbook)
                    Case "Name"
                        e.Value = s_SimulatedResult.Name(True)
                    Case "Simulation"
                        e.Value = s_SimulatedResult.SimulationName
                End Select
            End If
        End If
    End Sub

    Private Sub DXLookUpEditResultName_EditValueChanged(sender As Object, ByVal e As EventArgs) Handles DXLookUpEditResultName.EditValueChanged
        ' Picking a result focuses and selects its grid column, at lookup row + 1 in visible
        ' order.
        UpdateGridColumnSelection(CType(sender, LookUpEdit).ItemIndex + 1)
    End Sub
End Class
