' Validates the adjustable-cell rows and constraints of an optimization model dialog, reacts to
' its buttons, grids and menus, and maps its combo and check controls to optimizer enum values.
' OnOKClick runs ValidateDialog and, only on success, records telemetry and closes with OK. Add,
' edit and range-selection actions raise events, and the replies come back through the interface
' methods GroupSettingsDialogClosed, ConstraintsDialogClosed and AdjustableGroupAdded, which then
' call UpdateDialog. These handlers share the group and constraint collections, the pending new
' constraint, the min/range/max text managers, the help context and the m_PreventEvents flag.
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.Main
Imports Microsoft.Office.Interop
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.MainUI
Imports DevExpress.XtraEditors
Imports DevExpress.Utils
Imports DevExpress.Data

Partial Public Class OptimizationModelDialog
    Inherits GalvatorDialog

    ''' <summary>
    ''' Returns the first problem found in one adjustable-cell row as a localized message, or
    ''' Nothing if there is none, and sets p_NameOfColumnToFocus to the grid column that holds the
    ''' problem. The checks run in a fixed order and stop at the first failure: adjustable cells
    ''' first, then the min and max cells for empty or formula content, then the value types of the
    ''' max cells, then the min cells.
    ''' </summary>
    Private Function ACGRange_GetWarning(p_Group As OptAdjustableCellGroupInMemory, p_Range As OptAdjustableCellRangeInMemory, ByVal p_GlobalIndex As Integer, ByRef p_NameOfColumnToFocus As String) As String
        'Verify that the input range is not empty and does not have formulas
        Dim rangeAdj As Excel.Range = XLRange.FromDialogDisplayString(p_Range.DisplayTextRange, m_RiskContext.ExcelApplication)
        ' The min and max ranges may be absent, so every loop over them below checks for Nothing
        ' first.
        Dim rangeMin As Excel.Range = XLRange.FromDialogDisplayString(p_Range.DisplayTextMin, m_RiskContext.ExcelApplication)
        Dim rangeMax As Excel.Range = XLRange.FromDialogDisplayString(p_Range.DisplayTextMax, m_RiskContext.ExcelApplication)

        ' Stops at the first bad cell. For example, in A1:A3 with A2 empty the result is
        ' EmptyCellInRangeColumn, and A3 is never looked at.
        For Each adjCell As Excel.Range In rangeAdj.Cells
            If XLRange.IsEmpty(adjCell) = True Then
                p_NameOfColumnToFocus = ACGColumnKeyAdjustableCells
                Return Localizer.Message("EmptyCellInRangeColumn")
            End If
            If adjCell.HasFormula Then
                p_NameOfColumnToFocus = ACGColumnKeyAdjustableCells
                Return Localizer.Message("CellWithFormulaInRangeColumn")
            End If
        Next

        'when the solving method = Multi-PSS, min and max are not used
        'Verify that the minRange and maxRange are not empty and do not have formulas
        If ((p_Group.SolvingMethod <> OptimizerSolvingMethod.Budget) AndAlso (p_Group.SolvingMethod <> OptimizerSolvingMethod.Recipe)) Then
            'no warning messages
        Else
            ' Reached only for Budget and Recipe groups, so only those methods reject empty or
            ' formula cells in the min and max columns.
            If (rangeMin IsNot Nothing) Then
                For Each minCell As Excel.Range In rangeMin.Cells
                    If XLRange.IsEmpty(minCell) = True Then
                        p_NameOfColumnToFocus = ACGColumnKeyMinimum
                        Return Localizer.Message("EmptyCellInMinColumn")
                    End If
                    If minCell.HasFormula Then
                        p_NameOfColumnToFocus = ACGColumnKeyMinimum
                        Return Localizer.Message("CellWithFormulaInMinColumn")
                    End If
                Next
            End If

            ' This has the same rules as the min loop above, but failures here focus the Maximum
            ' column.
            If (rangeMax IsNot Nothing) Then
                For Each maxCell As Excel.Range In rangeMax.Cells
                    If XLRange.IsEmpty(maxCell) = True Then
                        p_NameOfColumnToFocus = ACGColumnKeyMaximum
                        Return Localizer.Message("EmptyCellInMaxColumn")
                    End If
                    If maxCell.HasFormula Then
                        p_NameOfColumnToFocus = ACGColumnKeyMaximum
                        Return Localizer.Message("CellWithFormulaInMaxColumn")
                    End If
                Next
            End If
        End If

        'Controls the fact that min and max must be the same type as the range. AdjustableRange
        'OVERLAPING DETECTION: the overlapping itself is reduntant and should be deleted at some point.
        'Boolean overlap is checked with the conflict (with same name) propagated by excel
        'Number numbers is not checked.
        'this closes Excel 608600
        Dim dropDownListMin As List(Of KeyValuePair(Of Integer, String))
        ' These lists hold the key/value pairs from each manager's TypeDictionary whose range text
        ' overlaps this row's adjustable range. GetCellValueEvaluation checks each min or max cell
        ' against them.
        Dim dropDownListMax As List(Of KeyValuePair(Of Integer, String))
        'get the correct drop down for the given row

        Dim rangesListMinText As List(Of String) = m_ACGMinManager.TypeDictionary.ToList().Where(Function(x) XLRange.Overlap(XLRange.FromDialogDisplayString(p_Range.DisplayTextRange, m_RiskContext.ExcelApplication), XLRange.FromDialogDisplayString(x.Value, m_RiskContext.ExcelApplication))).ToList().Select(Function(x) x.Value).ToList()

        ' Each overlapping text is mapped back to the first dictionary entry with that value. If
        ' two keys share a text, the same pair is added twice and the second key is never used.
        dropDownListMin = New List(Of KeyValuePair(Of Integer, String))()
        For Each oneRangeText In rangesListMinText
            dropDownListMin.Add(m_ACGMinManager.TypeDictionary.FirstOrDefault(Function(x) x.Value = oneRangeText))
        Next

        ' The max list is built the same way from m_ACGMaxManager. Both filters rebuild the
        ' adjustable range from its display text for every dictionary entry.
        Dim rangesListMaxText As List(Of String) = m_ACGMaxManager.TypeDictionary.ToList().Where(Function(x) XLRange.Overlap(XLRange.FromDialogDisplayString(p_Range.DisplayTextRange, m_RiskContext.ExcelApplication), XLRange.FromDialogDisplayString(x.Value, m_RiskContext.ExcelApplication))).ToList().Select(Function(x) x.Value).ToList()

        dropDownListMax = New List(Of KeyValuePair(Of Integer, String))()
        For Each oneRangeText In rangesListMaxText
            dropDownListMax.Add(m_ACGMaxManager.TypeDictionary.FirstOrDefault(Function(x) x.Value = oneRangeText))
        Next

        ' Max cells are evaluated before min cells, so a row wrong in both columns focuses
        ' Maximum. Empty cells are skipped here, which means a group that is neither Budget nor
        ' Recipe passes with blank min and max cells.
        If (rangeMax IsNot Nothing) Then
            For Each minCell As Excel.Range In rangeMax.Cells
                If XLRange.IsEmpty(minCell) = False Then
                    Dim minCellEvaluation As XLRange.CellValueEvaluation = XLRange.GetCellValueEvaluation(minCell, dropDownListMax)
                    If minCellEvaluation <> XLRange.CellValueEvaluation.EvaluatedOK Then
                        p_NameOfColumnToFocus = ACGColumnKeyMaximum
                        Return XLRange.CellValueEvaluationDescription(minCellEvaluation, Localizer)
                    End If
                End If
            Next
        End If

        ' Here the min cells are checked against the min dropdown list, and the first non-OK
        ' result is returned as a message.
        If (rangeMin IsNot Nothing) Then
            For Each minCell As Excel.Range In rangeMin.Cells
                If XLRange.IsEmpty(minCell) = False Then
                    Dim minCellEvaluation As XLRange.CellValueEvaluation = XLRange.GetCellValueEvaluation(minCell, dropDownListMin)
                    If minCellEvaluation <> XLRange.CellValueEvaluation.EvaluatedOK Then
                        p_NameOfColumnToFocus = ACGColumnKeyMinimum
                        Return XLRange.CellValueEvaluationDescription(minCellEvaluation, Localizer)
                    End If
                End If
            Next
        End If

        ' When there is no warning, p_NameOfColumnToFocus keeps whatever value the caller passed
        ' in.
        Return Nothing
    End Function

    ''' <summary>
    ''' Scans the constraints and stops at the first broken one. In Simple mode that is a deleted
    ''' constrained, left or right range; in other modes it is a formula with a missing reference.
    ''' Every failure shows the same single message, and an empty constraint list returns True.
    ''' </summary>
    Private Function ConstraintsGridValidation() As Boolean
        Dim noErrors As Boolean = True
        For Each constraint As OptConstraintInMemory In m_Constraints
            If constraint.EntryMode = OptimizerConstraintEntryMode.Simple Then
                If constraint.SimpleEntry_ConstrainedRange_GotDeleted = True Then noErrors = False : Exit For
                If constraint.SimpleEntry_LeftRange_GotDeleted = True Then noErrors = False : Exit For
                If constraint.SimpleEntry_RightRange_GotDeleted = True Then noErrors = False : Exit For
            Else
                If constraint.Formula_HasMissingReference = True Then noErrors = False : Exit For
            End If
        Next
        ' The message is shown once, after the loop, whichever constraint failed.
        If noErrors = False Then m_RiskContext.DisplayFormMessage(Me, Localizer.Message("ConstraintWithDeletedRange"))
        Return noErrors
    End Function

    ''' <summary>
    ''' The base handler runs first. If validation fails, DialogResult is not set and the dialog
    ''' stays open. Telemetry is therefore recorded only for models that are accepted.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As EventArgs)
        MyBase.OnOKClick(sender, e)

        If (ValidateDialog() = True) Then
            StoreTelemetryRecords()
            Me.DialogResult = Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' This only raises an event. The selected range is written through
    ''' ExcelTextCellToOptimize.Manager by whoever handles DisplayExcelRangeSelector.
    ''' </summary>
    Private Sub ExcelTextCellToOptimize_Click(sender As Object, e As EventArgs) Handles ExcelTextCellToOptimize.Click
        Dim dialogTitle As String = Localizer.Message("SelectCellToOptimize")
        Dim DXESEventArgs As ExcelRangeSelectorEventArgs = New ExcelRangeSelectorEventArgs(m_RiskContext, ExcelTextCellToOptimize.Manager, dialogTitle, True)
        RaiseEvent DisplayExcelRangeSelector(DXESEventArgs)
    End Sub

    ''' <summary>
    ''' The new group comes back through AdjustableGroupAdded once the handler of AddAdjustableGroup
    ''' is done.
    ''' </summary>
    Private Sub DXDropDownButtonAdvanced_New(sender As Object, e As EventArgs)
        RaiseEvent AddAdjustableGroup()
    End Sub

    Private Sub DXDropDownButtonAdvanced_Edit(sender As Object, e As EventArgs)
        'Display the dialog use for settings of the selected group
        'TABLE ENTRY: ONLY DISPLAY THE FIRST GROUP SELECTED. Other table items should be ignored
        Dim firstGroupSelected As OptAdjustableCellGroup = ACGGetFirstSelectedGroupBasedOnAllSelectedRows()
        ' Nothing means no grid row belongs to a group. The user is told to select one, and no
        ' event is raised.
        If firstGroupSelected Is Nothing Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("FirstSelectGroupToBeEdited"))
            Exit Sub
        End If

        RaiseEvent DisplayGroupSettingsDialog(firstGroupSelected)
    End Sub

    ''' <summary>
    ''' A cancelled settings dialog leaves the grid untouched; on OK the whole dialog is refreshed.
    ''' </summary>
    Public Sub GroupSettingsDialogClosed(p_Cancelled As Boolean) Implements IOptimizationModelDialog.GroupSettingsDialogClosed
        If p_Cancelled = False Then
            UpdateDialog()
        End If
    End Sub

    Public Sub ConstraintsDialogClosed(p_Cancelled As Boolean) Implements IOptimizationModelDialog.ConstraintsDialogClosed
        If p_Cancelled = False Then

            'Newly added constraints are stored outside of the m_Constraints collection.
            'Otherwise, the add/edit dialog would constantly update the newly added constraints
            'We want to store them now, only at after we are sure that the dialog was closed with OK
            If m_TempNewConstraint Is Nothing = False Then
                ' The pending constraint is cleared right after it is added, so a later OK close
                ' cannot add it twice.
                m_Constraints.Add(m_TempNewConstraint)
                m_TempNewConstraint = Nothing
            End If

            UpdateDialog()
        Else
            ' On cancel the pending constraint is discarded, so it never reaches m_Constraints.
            m_TempNewConstraint = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Builds the group from the settings in p_Group and gives it one first range whose numeric
    ''' arguments are 0 and whose optional arguments are Nothing. The range's display strings are
    ''' written into the min, range and max managers before UpdateDialog refreshes the grid.
    ''' </summary>
    Public Sub AdjustableGroupAdded(p_Group As OptAdjustableCellGroupInMemory, p_FirstRange As Excel.Range) Implements IOptimizationModelDialog.AdjustableGroupAdded
        'Add the group
        'Default minimum and maximum for standard simulation are set to 0, when blank is added
        Dim groupToUpdate = m_AdjustableCellGroups.Add(p_Group.SolvingMethod, p_Group.Description, p_Group.NumTimeBlocks, p_Group.ConstraintRange, p_Group.GroupNameRange, p_Group.AllGroupsMustBeUsed)

        'Update its first range.
        Dim firstRangeAdded As OptAdjustableCellRangeInMemory = groupToUpdate.AdjustableCellRanges.Add(p_FirstRange, 0, Nothing, 0, Nothing, False, False, False, 0)

        'Write its text display in the text managers
        firstRangeAdded.SetDisplayText(m_ACGMinManager, m_ACGRangeManager, m_ACGMaxManager)

        ' The refresh comes last, after the group, its range and its texts all exist.
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Both check boxes route here. Setting them from code, as the DisplayedAnalysisType setter
    ''' does, fires this once per box, and m_PreventEvents is what stops those calls from switching
    ''' the constraints.
    ''' </summary>
    Private Sub ChangeOptimizationMethod(s As Object, e As EventArgs) Handles DXCheckStandard.CheckedChanged, DXCheckEfficientFrontier.CheckedChanged
        If m_PreventEvents = True Then Exit Sub
        ' Passes True when Efficient Frontier is checked, so the constraint set follows whichever
        ' mode the user chose.
        m_Constraints.SwitchEFStandard(DXCheckEfficientFrontier.Checked)
        UpdateDialog()
    End Sub

    Protected Overrides Sub OnHelpClick(sender As Object, e As EventArgs)
        ' The help topic depends on focus: it is the adjustable-cells topic while that grid has
        ' focus, and the report topic after it loses focus.
        m_RiskContext.DisplayHelp(m_HelpContext)
    End Sub

    Sub DXGridAdjustableCells_Enter(s As Object, e As EventArgs) Handles DXGridAdjustableCells.Enter
        m_HelpContext = HelpContext.IDH_adjustablecellranges
    End Sub

    Sub DXGridAdjustableCells_Leave(s As Object, e As EventArgs) Handles DXGridAdjustableCells.Leave
        m_HelpContext = HelpContext.Optimizer_Generate_report
    End Sub

    ''' <summary>
    ''' Makes a check-box cell toggle on a single mouse down. It focuses that cell and inverts its
    ''' Boolean value, so the user does not need one click to focus and another to edit. Clicks on
    ''' any other kind of cell fall through to the grid's own handling.
    ''' </summary>
    Private Sub DXGridView_MouseDown(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles DXGridViewConstraints.MouseDown, DXGridViewAdjustableCells.MouseDown
        'restore default behavior
        Dim clickedView As DevExpress.XtraGrid.Views.Grid.GridView = DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        Dim hi As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = clickedView.CalcHitInfo(e.Location)
        ' InRowCell is tested first, so hi.Column is only read when the hit lands on a data cell.
        If hi.InRowCell AndAlso hi.Column.RealColumnEdit.[GetType]() Is GetType(DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit) Then
            clickedView.FocusedColumn = hi.Column
            clickedView.FocusedRowHandle = hi.RowHandle
            Dim val As Boolean = DirectCast(clickedView.GetFocusedRowCellValue(clickedView.FocusedColumn), Boolean)
            'invert value
            clickedView.SetFocusedRowCellValue(clickedView.FocusedColumn, Not val)
        End If
    End Sub

    Private Property PalComboGoalType_Value As OptimizerGoalType
        Get
            ' Index 0 maps to Minimize, 1 to Maximize and 2 to TargetValue. Any other index,
            ' including -1 when nothing is selected, reads as Maximize.
            Select Case Me.PalComboGoalType.SelectedIndex
                Case 0 : Return OptimizerGoalType.Minimize
                Case 1 : Return OptimizerGoalType.Maximize
                Case 2 : Return OptimizerGoalType.TargetValue
                Case Else : Return OptimizerGoalType.Maximize
            End Select
        End Get
        Set(value As OptimizerGoalType)
            ' A goal type outside these three cases leaves the current selection unchanged.
            Select Case value
                Case OptimizerGoalType.Minimize : Me.PalComboGoalType.SelectedIndex = 0
                Case OptimizerGoalType.Maximize : Me.PalComboGoalType.SelectedIndex = 1
                Case OptimizerGoalType.TargetValue : Me.PalComboGoalType.SelectedIndex = 2
            End Select
        End Set
    End Property

    Friend Property PalComboStatisticToOptimize_Value As DT.Core.OptimizerStatistic
        Get
            ' Mean is special-cased to index 0. Every other index is cast straight to the enum, so
            ' the combo items after the first must follow the enum's numbering; for example, index
            ' 3 reads as the statistic whose value is 3.
            If Me.PalComboStatisticToOptimize.SelectedIndex = 0 Then
                Return DT.Core.OptimizerStatistic.Mean
            Else
                Return PalComboStatisticToOptimize.SelectedIndex
            End If
        End Get
        Set(value As DT.Core.OptimizerStatistic)
            ' This mirrors the getter: Mean selects index 0, and any other statistic selects the
            ' index equal to its numeric value.
            If value = DT.Core.OptimizerStatistic.Mean Then
                Me.PalComboStatisticToOptimize.SelectedIndex = 0
            Else
                Me.PalComboStatisticToOptimize.SelectedIndex = value
            End If
        End Set
    End Property

    Private Property DisplayedAnalysisType As OptimizerAnalysisType
        Get
            ' Only the Standard box decides the result. If it is unchecked, the result is
            ' EfficientFrontier even when neither box is checked.
            If Me.DXCheckStandard.Checked Then
                Return OptimizerAnalysisType.Standard
            Else
                Return OptimizerAnalysisType.EfficientFrontier
            End If
        End Get
        Set(value As OptimizerAnalysisType)
            ' Both boxes are set so that they always agree. Each assignment can fire
            ' ChangeOptimizationMethod unless m_PreventEvents is set.
            Me.DXCheckStandard.Checked = (value = OptimizerAnalysisType.Standard)
            Me.DXCheckEfficientFrontier.Checked = (value = OptimizerAnalysisType.EfficientFrontier)
        End Set
    End Property

    Private Sub DXDropDownButtonAdvanced_ShowDropDownControl(sender As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownButtonAdvanced.ShowDropDownControl
        ' The menu is rebuilt every time it opens, so the Edit item's enabled state reflects the
        ' current group count. Edit needs at least one group; New is always enabled.
        Dim menu As DevExpress.XtraBars.PopupMenu = DirectCast(e.DropDownControl, DevExpress.XtraBars.PopupMenu)

        ' Clear the collection of the menu's item links.
        menu.ItemLinks.Clear()

        'ADVANCED MENU
        DXPopupMenuUtil.AddBarHeaderItem(menu.ItemLinks, Localizer.MenuItemText(DXDropDownButtonAdvanced, "AdjustableGroups"))
        'TABLE ENTRY: IF ONE OR MORE ITEM ARE SELECTED IN TABLE ENTRY, ENABLE EDITING IN DIALOG.
        'ROW ENTRY: THIS ROUTINE IS CALLED FROM TOOLBAR ACTIONS. IF A DIALOG IS ALREADY DISPLAYED, WE ARE IN TABLE DATA ENTRY MODE.
        DXPopupMenuUtil.AddBarButtonItem(menu.ItemLinks, Localizer.MenuItemText(DXDropDownButtonAdvanced, "Edit"), New DevExpress.XtraBars.ItemClickEventHandler(AddressOf DXDropDownButtonAdvanced_Edit), m_AdjustableCellGroups.Count > 0)
        'TABLE ENTRY: NO SELECTION OF NEED BE TO ADD A NEW ROW
        'ROW ENTRY: THIS ROUTINE IS CALLED FROM TOOLBAR ACTIONS. IF A DIALOG IS ALREADY DISPLAYED, ENABLE THE ADD BUTTON
        DXPopupMenuUtil.AddBarButtonItem(menu.ItemLinks, Localizer.MenuItemText(DXDropDownButtonAdvanced, "New"), New DevExpress.XtraBars.ItemClickEventHandler(AddressOf DXDropDownButtonAdvanced_New), True)

    End Sub

    ''' <summary>
    ''' Hiding a column just clears Visible. Showing it again puts it back at the position stored in
    ''' m_ACGColumnsVisibleIndex for that key, so that dictionary must have an entry for every key
    ''' shown through here.
    ''' </summary>
    Private Sub ACG_ShowHideColumns(ByVal p_ColumnKey As String, ByVal p_IsColumnVisible As Boolean)
        Dim acgColumn As DevExpress.XtraGrid.Columns.GridColumn = DXGridViewAdjustableCells.Columns(p_ColumnKey)
        acgColumn.Visible = p_IsColumnVisible
        If (p_IsColumnVisible = True) Then
            acgColumn.VisibleIndex = m_ACGColumnsVisibleIndex.Item(p_ColumnKey)
        End If

        acgColumn = Nothing
    End Sub

    ''' <summary>
    ''' Always records one add/edit event, then counts variables and solving methods over all groups
    ''' and sends a count event only when that count is above zero.
    ''' </summary>
    Private Sub StoreTelemetryRecords()
        m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_AddEdit()

        Dim countVariables_continuous As Integer = 0
        Dim countVariables_discreteStep As Integer = 0
        Dim countVariables_integer As Integer = 0
        Dim countWizard_Budget As Integer = 0
        Dim countWizard_Grouping As Integer = 0
        Dim countWizard_Order As Integer = 0
        Dim countWizard_Project As Integer = 0
        Dim countWizard_RecipeMethod As Integer = 0
        Dim countWizard_Schedule As Integer = 0

        For Each currentGroup In m_AdjustableCellGroups
            ' Variable kinds are counted only for Recipe and Budget groups. Continuous means step
            ' 0 and not integer, discrete means a non-zero step and not integer, and integer is
            ' counted whatever the step. For example, ranges with (step 0, not integer), (step
            ' 0.5, not integer) and (step 2, integer) give one of each.
            If ((currentGroup.SolvingMethod = OptimizerSolvingMethod.Recipe) Or (currentGroup.SolvingMethod = OptimizerSolvingMethod.Budget)) Then
                countVariables_continuous += currentGroup.AdjustableCellRanges.AsEnumerable.Where(Function(x) ((x.DiscreteStepSize = 0) And Not x.IsInteger)).Count()
                countVariables_discreteStep += currentGroup.AdjustableCellRanges.AsEnumerable.Where(Function(x) ((x.DiscreteStepSize <> 0) And Not x.IsInteger)).Count()
                countVariables_integer += currentGroup.AdjustableCellRanges.AsEnumerable.Where(Function(x) x.IsInteger).Count()
            End If

            ' Each group adds one to the counter of its solving method. A method outside these six
            ' cases is counted nowhere.
            Select Case currentGroup.SolvingMethod
                Case OptimizerSolvingMethod.Budget
                    countWizard_Budget += 1
                Case OptimizerSolvingMethod.Grouping
                    countWizard_Grouping += 1
                Case OptimizerSolvingMethod.Order
                    countWizard_Order += 1
                Case OptimizerSolvingMethod.Project
                    countWizard_Project += 1
                Case OptimizerSolvingMethod.Recipe
                    countWizard_RecipeMethod += 1
                Case OptimizerSolvingMethod.Schedule
                    countWizard_Schedule += 1
            End Select
        Next

        ' Zero counts are skipped, so a model with no Budget or Recipe group sends none of the
        ' three variable events.
        If countVariables_continuous > 0 Then
            m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_AdjustableCellsValueContinuous(countVariables_continuous)
        End If
        If countVariables_discreteStep > 0 Then
            m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_AdjustableCellsValueSteps(countVariables_discreteStep)
        End If
        If countVariables_integer > 0 Then
            m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_AdjustableCellsValueInteger(countVariables_integer)
        End If

        If countWizard_Budget > 0 Then
            m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_Budget(countWizard_Budget)
        End If
        If countWizard_Grouping > 0 Then
            m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_Grouping(countWizard_Grouping)
        End If
        If countWizard_Order > 0 Then
            m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_Order(countWizard_Order)
        End If
        If countWizard_Project > 0 Then
            m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_Project(countWizard_Project)
        End If
        If countWizard_RecipeMethod > 0 Then
            m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_RecipeMethod(countWizard_RecipeMethod)
        End If
        If countWizard_Schedule > 0 Then
            m_RiskContext.Telemetry.RecordEvent_Optimizer_ModelWindow_Schedule(countWizard_Schedule)
        End If
    End Sub
End Class
