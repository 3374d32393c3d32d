' Edits an optimization model in a form: the goal (maximize, minimize or reach a target value,
' plus the cell to optimize), the analysis type, groups of adjustable cell ranges and a list of
' constraints. SetDialogState copies the caller's groups into a private in-memory collection and
' obtains an in-memory constraints collection. The user then edits that state through two unbound
' grids whose callbacks read and write it. GetDialogState copies everything back into a model, and
' OnOKClick sets DialogResult OK only after ValidateDialog passes. Range picking, group settings
' and constraint editing are handed to the host through events; the host answers through callbacks
' or the *Closed and AdjustableGroupAdded methods, after which UpdateDialog resizes and redraws
' the grids.
Imports Galvator.DT
Imports Galvator.DT.CoreUI
Imports Galvator.DT.XLUtil
Imports Galvator.Evolver.Main
Imports DevExpress.Data
Imports Microsoft.Office.Interop

Partial Public Class OptimizationModelDialog
    Inherits GalvatorDialog
    Implements Galvator.Evolver.MainUI.IOptimizationModelDialog

#Region "Constants"
    ''' <summary>
    ''' Each key serves both as the FieldName of an unbound column in the adjustable cells grid and
    ''' as the lookup key for that column's localized header. CustomUnboundColumnData,
    ''' ShowingEditor, RowCellStyle and the validators all switch on these same strings, so changing
    ''' one value changes every one of those paths together.
    ''' </summary>
    Private Const ACGColumnKeyGroupIndex As String = "ACGColumnKeyChromosomeIndex"
    Private Const ACGColumnKeyEnabled As String = "ACGColumnKeyEnabled"
    Private Const ACGColumnKeyMinimum As String = "ACGColumnKeyMinimum"
    Private Const ACGColumnKeyExcludeMinimum As String = "ACGColumnKeyExcludeMinimum"
    Private Const ACGColumnKeyAdjustableCells As String = "ACGColumnKeyAdjustableCells"
    Private Const ACGColumnKeyMaximum As String = "ACGColumnKeyMaximum"
    Private Const ACGColumnKeyExcludeMaximum As String = "ACGColumnKeyExcludeMaximum"
    Private Const ACGColumnKeyValues As String = "ACGColumnKeyValues"

    ''' <summary>
    ''' Records the VisibleIndex each adjustable-cell column received when ACGridApplyCustomizations
    ''' created it. A hidden grid column loses its position, so ACG_ShowHideColumns reads this map
    ''' to put a re-shown column back in its original slot instead of at the end.
    ''' </summary>
    Private m_ACGColumnsVisibleIndex As New Dictionary(Of String, Integer)()

    ''' <summary>
    ''' Field names of the four unbound columns in the constraints grid. Only the Enabled and
    ''' Description keys are ever written back in DXGridViewConstraints_CustomUboundColumnData.
    ''' </summary>
    Private Const CTGColumnKeyEnabled As String = "CTGColumnKeyEnabled"
    Private Const CTGColumnKeyDescription As String = "CTGColumnKeyDescription"
    Private Const CTGColumnKeyFormula As String = "CTGColumnKeyFormula"
    Private Const CTGColumnKeyType As String = "CTGColumnKeyType"

    ''' <summary>
    ''' Pixel widths passed to DXGridUtil.AddUnboundGridColumn. MIN_COLUMN_WIDTH is set as the
    ''' minimum width of the minimum, cells and maximum columns.
    ''' </summary>
    Private Const ENABLED_COLUMN_WIDTH As Integer = 20
    Private Const MIN_COLUMN_WIDTH As Integer = 60
    Private Const ACG_OPERATOR_COLUMN_WIDTH As Integer = 40
    Private Const ACG_VALUES_COLUMN_WIDTH As Integer = 70
#End Region

#Region "Bookkeeping Variables"
    Private m_EvolverContext As EvolverContext
    ''' <summary>
    ''' True while the dialog itself is changing control values. UpdateDialogIfPossible and
    ''' ChangeOptimizationMethod return at once while it is set, so programmatic changes to the goal
    ''' combo or the analysis checkboxes neither start a nested update nor switch the constraints.
    ''' Each place that sets it resets it in a Finally block.
    ''' </summary>
    Private m_PreventEvents As Boolean
    ''' <summary>
    ''' Constraints being edited. The field is Nothing until SetDialogState runs, so the constraint
    ''' grid callbacks, UpdateDialog and the constraint buttons all depend on SetDialogState having
    ''' been called first.
    ''' </summary>
    Private m_Constraints As OptConstraintsInMemory
    Private m_ValueColumnRIPopupContainerEdit As DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit
    Private m_ValuesPopupControl As PalOptimizationValuesPopupControl
    ''' <summary>
    ''' Target of a pending Excel range pick started from a grid cell button.
    ''' HandleRangeButtonClickShared sets it before raising the selector event, and
    ''' ACGHandleRangeButtonClick_ClickCallback writes into it when the host answers.
    ''' </summary>
    Private m_RangeForWhichExcelRangeIsBeingSelected As OptAdjustableCellRangeInMemory = Nothing
    ''' <summary>
    ''' Records which of the minimum, cells or maximum columns the pending pick belongs to. The
    ''' callback switches on it to choose the display text property and the text manager.
    ''' </summary>
    Private m_NameOfColumnForWhichExcelRangeIsBeingSelected As String = Nothing
    ''' <summary>
    ''' Topic passed to DisplayHelp. It switches to the adjustable-groups topic while the adjustable
    ''' cells grid has focus, and back to the model topic when focus leaves the grid.
    ''' </summary>
    Private m_HelpContext As HelpContext = HelpContext.Model
#End Region

#Region "Events"
    ''' <summary>
    ''' Raised with an ExcelRangeSelectorEventArgs that carries either a callback method or a text
    ''' manager. The host shows the selector and reports the picked range back through whichever of
    ''' the two was given.
    ''' </summary>
    Public Event DisplayExcelRangeSelector As Galvator.Evolver.MainUI.IOptimizationModelDialog.DisplayExcelRangeSelectorEventHandler Implements Galvator.Evolver.MainUI.IOptimizationModelDialog.DisplayExcelRangeSelector
    ''' <summary>
    ''' Raised with the live group to edit. GroupSettingsDialogClosed is the matching method through
    ''' which a confirmed settings dialog leads to a grid refresh.
    ''' </summary>
    Public Event DisplayGroupSettingsDialog As Galvator.Evolver.MainUI.IOptimizationModelDialog.DisplayGroupSettingsDialogEventHandler Implements Galvator.Evolver.MainUI.IOptimizationModelDialog.DisplayGroupSettingsDialog
    ''' <summary>
    ''' Raised from the Advanced menu's New item. AdjustableGroupAdded receives the new group's
    ''' settings and its first range in return.
    ''' </summary>
    Public Event AddAdjustableGroup As Galvator.Evolver.MainUI.IOptimizationModelDialog.AddAdjustableGroupEventHandler Implements Galvator.Evolver.MainUI.IOptimizationModelDialog.AddAdjustableGroup
    ''' <summary>
    ''' Raised by the add and edit constraint buttons with the constraint and the efficient-frontier
    ''' checkbox state. ConstraintsDialogClosed is the matching return path; it adds a newly created
    ''' constraint only when the dialog was not cancelled.
    ''' </summary>
    Private Event DisplayConstraintsDialog As Galvator.Evolver.MainUI.IOptimizationModelDialog.DisplayConstraintsDialogEventHandler Implements Galvator.Evolver.MainUI.IOptimizationModelDialog.DisplayConstraintsDialog
#End Region

    ''' <summary>
    ''' Builds the controls in a fixed order: localized texts, goal combo items, the Advanced popup
    ''' menu, then each grid's columns before its UnboundSource is assigned, and finally the goal
    ''' combo's change handler. No model data is loaded here; SetDialogState does that.
    ''' </summary>
    Sub New(ByVal p_Context As EvolverContext)
        MyBase.New(p_Context)
        InitializeComponent()

        'Prevent Changed events from being fired during initial setup of the dialog
        m_PreventEvents = True

        Try
            m_EvolverContext = p_Context
            'Localize controls in the dialog
            Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)

            Localizer.SetControlText(Me.PalGroupOptimization, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(Me.DXLabelGoalType, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(Me.DXLabelCellToOptimize, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(Me.DXCheckStandard, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(Me.DXCheckEfficientFrontier, Nothing, Nothing, Nothing, Nothing, Nothing)

            Localizer.SetControlText(Me.DXButtonRangeAdd, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(Me.DXButtonRangeDelete, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(Me.DXDropDownButtonAdvanced, Nothing, Nothing, Nothing, Nothing, Nothing)

            Localizer.SetControlText(Me.DXButtonAddConstraint, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(Me.DXButtonEditConstraint, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(Me.DXButtonDeleteConstraint, Nothing, Nothing, Nothing, Nothing, Nothing)

            Localizer.SetControlText(Me.PalTLPLabelAdjustableCellRanges, Nothing, Nothing, Nothing, Nothing, Nothing)
            Localizer.SetControlText(Me.PalTLPLabelConstraints, Nothing, Nothing, Nothing, Nothing, Nothing)

            Localizer.SetControlText(Me.DXLabelAnalysisType, Nothing, Nothing, Nothing, Nothing, Nothing)

            'Set up the items in the Optimization group
            InitializeOptimizationGroup()

            'Build up the Advanced drop down button's drop down control
            Me.DXDropDownButtonAdvanced.DropDownControl = New DevExpress.XtraBars.PopupMenu(Me.BarManager)

            'Setup the Adjustable cell grid control
            ACGridApplyCustomizations()
            ' The UnboundSource starts with no rows. UpdateDialog_ACGrid later sets the row count
            ' to the number of ranges across all groups, and every cell value is pulled through
            ' CustomUnboundColumnData.
            Me.DXGridAdjustableCells.DataSource = New DevExpress.Data.UnboundSource

            'Setup the constraint grid control
            CTGGridApllyCustomizations()
            Me.DXGridConstraints.DataSource = New DevExpress.Data.UnboundSource

            ' The handler is wired last, while m_PreventEvents is still True, so filling the combo
            ' above cannot trigger UpdateDialog before any model is loaded.
            MakeControlsUpdateDialog()
        Finally
            'Done
            m_PreventEvents = False
        End Try

    End Sub

    ''' <summary>
    ''' The TextChanged handler reaches UpdateDialog only when m_PreventEvents is False, so the
    ''' combo setter calls in SetDialogState do not cause an extra refresh.
    ''' </summary>
    Private Sub MakeControlsUpdateDialog()
        'The control events wired up here only make sense in the context of a fully set up dialog. So they can not be part of a forms designer based Initialize call. Rather
        'they are wired up manually as part of the dialog set up code.
        AddHandler Me.PalComboGoalType.TextChanged, AddressOf UpdateDialogIfPossible
    End Sub

    ''' <summary>
    ''' The three goal items are added in the order Maximize, Minimize, TargetValue.
    ''' PalComboGoalType_Value maps SelectedIndex 0, 1 and 2 to exactly that order, so the two must
    ''' change together.
    ''' </summary>
    Private Sub InitializeOptimizationGroup()
        Dim items As DevExpress.XtraEditors.Controls.ComboBoxItemCollection = Me.PalComboGoalType.Properties.Items

        items.Add(OptUtilsGeneral.GoalTypeToDisplayString(m_EvolverContext, OptimizerGoalType.Maximize))
        items.Add(OptUtilsGeneral.GoalTypeToDisplayString(m_EvolverContext, OptimizerGoalType.Minimize))
        items.Add(OptUtilsGeneral.GoalTypeToDisplayString(m_EvolverContext, OptimizerGoalType.TargetValue))

        ' The target value box takes a double without percent input, bounded by the VB6 negative
        ' and positive infinity values. It is shown, validated and read back only when the goal is
        ' TargetValue.
        Me.PalTextTargetValue.Manager().ConfigureDoubleField(m_EvolverContext, OptUtilsGeneral.GoalTypeToDisplayString(m_EvolverContext, OptimizerGoalType.TargetValue), CoreUI.TextManagerPercentSupport.DisallowPercent, DT.Core.DoubleUtil.VB6NegativeInfinity, DT.Core.DoubleUtil.VB6PositiveInfinity, True, True, Double.NaN, Double.NaN)

        Me.ExcelTextCellToOptimize.Manager.ConfigureForExcelRangeSupport(m_EvolverContext, Me.DXLabelCellToOptimize, True, False, False, True, 1, 1, False, True)
    End Sub


    ''' <summary>
    ''' Loads a model into the dialog. Groups are always copied into a fresh in-memory collection,
    ''' so grid edits do not reach the caller's model until GetDialogState copies them back. Each
    ''' range's display text is filled through the three column managers, which must already exist
    ''' from ACGridApplyCustomizations. Control writes run with m_PreventEvents set, and a single
    ''' UpdateDialog at the end sizes both grids.
    ''' </summary>
    Public Sub SetDialogState(ByVal p_OptimizationModel As OptModel) Implements Galvator.Evolver.MainUI.IOptimizationModelDialog.SetDialogState
        'Convert OptimizationModel to ACGridModel
        m_AdjustableCellGroups = New OptAdjustableCellGroupsInMemory(Nothing)
        m_AdjustableCellGroups.CopyFrom(p_OptimizationModel.AdjustableCellGroups)

        ' The grid shows and edits text rather than the stored values, so every range gets its
        ' minimum, cells and maximum text generated here. GetDialogState parses that text back
        ' with ReadDisplayText.
        For Each group As OptAdjustableCellGroupInMemory In m_AdjustableCellGroups
            For Each range As OptAdjustableCellRangeInMemory In group.AdjustableCellRanges
                range.SetDisplayText(m_ACGMinManager, m_ACGRangeManager, m_ACGMaxManager)
            Next
        Next

        ' When the model is already in memory, its own Constraints collection is used directly.
        ' Otherwise a new in-memory model is built from the workbook model and the constraints are
        ' copied into it. Either way, the dialog always edits an OptConstraintsInMemory.
        Dim inMemoryModel = TryCast(p_OptimizationModel, OptModelInMemory)
        If inMemoryModel Is Nothing Then
            inMemoryModel = New OptModelInMemory(TryCast(p_OptimizationModel, OptModelInWorkbook))
            inMemoryModel.Constraints.CopyFrom(p_OptimizationModel.Constraints)
        End If
        m_Constraints = DirectCast(inMemoryModel.Constraints, OptConstraintsInMemory)

        ' Suppresses the combo TextChanged and checkbox CheckedChanged handlers while the goal,
        ' target and analysis type are written. Without this, setting the efficient-frontier
        ' checkbox would call SwitchEFStandard on the freshly loaded constraints.
        m_PreventEvents = True
        Try
            Me.PalComboGoalType_Value = p_OptimizationModel.Goal.GoalType

            Me.PalTextTargetValue.Manager().WriteDoubleToControl(p_OptimizationModel.Goal.TargetValue)

            ' When no cell to optimize is stored, the active Excel selection is offered as the
            ' default, but only when it is one area of exactly one cell. A multi-cell or
            ' multi-area selection, or a selection that is not a Range, leaves the box empty.
            If p_OptimizationModel.Goal.CellToOptimize Is Nothing Then
                Dim selection As Microsoft.Office.Interop.Excel.Range = TryCast(m_EvolverContext.ExcelApplication.Selection, Excel.Range)

                If selection IsNot Nothing AndAlso selection.Areas.Count = 1 AndAlso selection.Cells.Count = 1 Then
                    Me.ExcelTextCellToOptimize.Manager.WriteRangeToControl(selection)
                End If
            Else
                Me.ExcelTextCellToOptimize.Manager.WriteRangeToControl(p_OptimizationModel.Goal.CellToOptimize)
            End If
            Me.DisplayedAnalysisType = p_OptimizationModel.AnalysisType
            ' In the standard edition, a model that is already a standard analysis cannot be
            ' switched to efficient frontier. A model that already uses efficient frontier keeps
            ' the checkbox enabled.
            If m_EvolverContext.License.Edition = DT.Core.ProductEdition.EvolverStandard AndAlso p_OptimizationModel.AnalysisType = OptimizerAnalysisType.Standard Then
                Me.DXCheckEfficientFrontier.Enabled = False
            End If
        Finally
            m_PreventEvents = False
        End Try

        ' Runs after the flag is cleared, because UpdateDialog sets and clears the flag itself.
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Writes the edited state into p_OptimizationModel. It parses the display text without
    ''' checking it again; OnOKClick sets DialogResult OK only after ValidateDialog has passed.
    ''' </summary>
    Public Sub GetDialogState(ByVal p_OptimizationModel As OptModel) Implements Galvator.Evolver.MainUI.IOptimizationModelDialog.GetDialogState
        p_OptimizationModel.Goal.GoalType = PalComboGoalType_Value
        ' The target value is read only for a TargetValue goal; for the other goals the model
        ' keeps whatever target it already had.
        If PalComboGoalType_Value = OptimizerGoalType.TargetValue Then
            p_OptimizationModel.Goal.TargetValue = Me.PalTextTargetValue.Manager().ReadDoubleFromControl()
        End If
        p_OptimizationModel.Goal.CellToOptimize = Me.ExcelTextCellToOptimize.Manager().ReadRangeFromControl()

        p_OptimizationModel.AnalysisType = DisplayedAnalysisType

        ' Parses each range's edited minimum, cells and maximum text back into the range before
        ' the whole group collection is copied into the model.
        For Each group As OptAdjustableCellGroupInMemory In m_AdjustableCellGroups
            For Each range As OptAdjustableCellRangeInMemory In group.AdjustableCellRanges
                range.ReadDisplayText(m_EvolverContext, m_ACGMinManager, m_ACGRangeManager, m_ACGMaxManager)
            Next
        Next

        p_OptimizationModel.AdjustableCellGroups.CopyFrom(m_AdjustableCellGroups)

        p_OptimizationModel.Constraints.CopyFrom(m_Constraints)
    End Sub

    ''' <summary>
    ''' Event-handler form of UpdateDialog, used for the goal combo. It ignores changes made while
    ''' m_PreventEvents is set.
    ''' </summary>
    Private Sub UpdateDialogIfPossible(ByVal sender As Object, ByVal e As System.EventArgs)
        If m_PreventEvents = False Then
            UpdateDialog()
        End If

    End Sub

    ''' <summary>
    ''' Brings control visibility, button state and both grids in line with the current goal, groups
    ''' and constraints. It is the single refresh point called after every change to groups or
    ''' constraints. It holds m_PreventEvents for its whole run and always clears it afterwards,
    ''' even if a grid update throws.
    ''' </summary>
    Private Sub UpdateDialog()
        'Prevent events from being fired during this dialog update
        Try
            m_PreventEvents = True

            ' The target box appears only for the TargetValue goal, which is also the only goal
            ' for which GetDialogState reads it and ValidateDialog checks it.
            Me.PalTextTargetValue.Visible = (PalComboGoalType_Value = OptimizerGoalType.TargetValue)

            ' With no groups there is nothing to delete, so the button is disabled.
            Me.DXButtonRangeDelete.Enabled = (m_AdjustableCellGroups.Count > 0)

            UpdateDialog_ACGrid()
            UpdateDialog_ContraintsGrid()
        Finally
            'Reset the prevent flag
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' The grid has one data row per adjustable range across all groups; for example, groups with 3
    ''' and 2 ranges give 5 data rows. GlobalAdjustableRangeIndex_Resolve turns a data index back
    ''' into a group index and range index. Grouping on the hidden group index column then places a
    ''' header row above each group's ranges.
    ''' </summary>
    Private Sub UpdateDialog_ACGrid()
        Dim gridControl As DevExpress.XtraGrid.GridControl = Me.DXGridAdjustableCells
        Dim rowCount As Integer = 0

        'Determine how many rows are going to be visible (same as how many adjustable ranges are there in the optimization model)
        rowCount = m_AdjustableCellGroups.GetAdjustableRangeCount()

        'Set the row count
        TryCast(gridControl.DataSource, DevExpress.Data.UnboundSource).SetRowCount(rowCount)

        ' The five value columns are shown when there are no groups or when at least one group is
        ' a recipe or budget group, so a grid holding only other solving methods hides them. In a
        ' mixed grid they stay visible, and ShowingEditor and RowCellStyle block and grey them on
        ' rows of the other groups.
        Dim groupsAreReadOnly = ((m_AdjustableCellGroups.Count = 0) OrElse (m_AdjustableCellGroups.ThereAreRecipeOrBudgetGroups()))

        ACG_ShowHideColumns(ACGColumnKeyMinimum, groupsAreReadOnly)
        ACG_ShowHideColumns(ACGColumnKeyExcludeMinimum, groupsAreReadOnly)
        ACG_ShowHideColumns(ACGColumnKeyExcludeMaximum, groupsAreReadOnly)
        ACG_ShowHideColumns(ACGColumnKeyMaximum, groupsAreReadOnly)
        ACG_ShowHideColumns(ACGColumnKeyValues, groupsAreReadOnly)

        'Refresh the data source
        gridControl.RefreshDataSource()
        ' RefreshDataSource makes the grid re-pull every unbound value after the row count
        ' changes; Refresh then repaints the control.
        gridControl.Refresh()
    End Sub

    ''' <summary>
    ''' Creates every column of the adjustable cells grid once, during construction. The hidden
    ''' group index column drives grouping. The minimum, cells and maximum columns get a button
    ''' editor plus an ExcelDisplayTextManager that converts between cell text and ranges or
    ''' numbers. The two operator columns get a fixed '&lt;' or '&lt;=' list, and the values column
    ''' gets a popup editor. SetDialogState, GetDialogState and the validators all use the managers
    ''' created here, so this must run before any of them.
    ''' </summary>
    Private Sub ACGridApplyCustomizations()
        With Me.DXGridViewAdjustableCells
            DXGridUtil.ApplyGridViewDefaults(DXGridViewAdjustableCells, True, True, True, True)
            .OptionsCustomization.AllowFilter = False
            .OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
            .FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus
            ' In a group format string, {1} is the grouped value's display text. The header
            ' therefore shows only the text that CustomColumnDisplayText builds for the group,
            ' without the column caption.
            .GroupFormat = "{1}"

            .GridControl.ForceInitialize()
            'Suppress events and sorting while the columns are being setup
            .Columns.Clear()
            ' BeginUpdate and the EndUpdate after the loop bracket all the column additions, so
            ' the grid lays out only once.
            .GridControl.BeginUpdate()

            ' Each column's VisibleIndex right after creation is stored under its key. Columns are
            ' added in left-to-right order, so these become the positions ACG_ShowHideColumns
            ' restores.
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyGroupIndex, DXGridUtil.AddUnboundGridColumn(Me.DXGridViewAdjustableCells, ACGColumnKeyGroupIndex, "", UnboundColumnType.Integer, 1, False, False, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyEnabled, DXGridUtil.AddUnboundGridColumn(Me.DXGridViewAdjustableCells, ACGColumnKeyEnabled, "", UnboundColumnType.Boolean, ENABLED_COLUMN_WIDTH, False, True, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyMinimum, DXGridUtil.AddUnboundGridColumn(Me.DXGridViewAdjustableCells, ACGColumnKeyMinimum, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyMinimum), UnboundColumnType.String, 0, False, True, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyExcludeMinimum, DXGridUtil.AddUnboundGridColumn(Me.DXGridViewAdjustableCells, ACGColumnKeyExcludeMinimum, "", UnboundColumnType.String, ACG_OPERATOR_COLUMN_WIDTH, False, True, False, False, False, False, False, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyAdjustableCells, DXGridUtil.AddUnboundGridColumn(Me.DXGridViewAdjustableCells, ACGColumnKeyAdjustableCells, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyAdjustableCells), UnboundColumnType.String, 0, False, True, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyExcludeMaximum, DXGridUtil.AddUnboundGridColumn(Me.DXGridViewAdjustableCells, ACGColumnKeyExcludeMaximum, "", UnboundColumnType.String, ACG_OPERATOR_COLUMN_WIDTH, False, True, False, False, False, False, False, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyMaximum, DXGridUtil.AddUnboundGridColumn(Me.DXGridViewAdjustableCells, ACGColumnKeyMaximum, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyMaximum), UnboundColumnType.String, 0, False, True, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).VisibleIndex)
            m_ACGColumnsVisibleIndex.Add(ACGColumnKeyValues, DXGridUtil.AddUnboundGridColumn(Me.DXGridViewAdjustableCells, ACGColumnKeyValues, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyValues), UnboundColumnType.String, ACG_VALUES_COLUMN_WIDTH, False, True, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).VisibleIndex)

            ' Each column gets grouping settings and, for the editable value columns, a custom
            ' editor. The Select Case matches on FieldName, so a column added above without a
            ' matching case here keeps the grid's default editor.
            For Each col As DevExpress.XtraGrid.Columns.GridColumn In Me.DXGridViewAdjustableCells.Columns
                'Handle the columns that are hardwired in the dialog
                If String.Compare(col.FieldName, ACGColumnKeyGroupIndex, True) = 0 Then
                    col.Visible = False
                    ' Grouping on this hidden column splits the rows into one group per adjustable
                    ' group. Every other column gets GroupIndex -1, so it is never grouped.
                    col.GroupIndex = 0
                Else
                    ACGSharedColumnFormatting(col)
                    col.GroupIndex = -1
                End If

                Dim columnEdit As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit = Nothing

                Select Case col.FieldName
                    ' The minimum cell accepts either a number (percent allowed) or an Excel
                    ' range. The same manager turns stored values into text in SetDialogState and
                    ' turns text back into doubles in ACGRange_Validate.
                    Case ACGColumnKeyMinimum
                        columnEdit = ACGSharedFormattingOfMinRangeMaxColumns(col, col.FieldName)
                        m_ACGMinManager = New ExcelDisplayTextManager(columnEdit)
                        m_ACGMinManager.ConfigureDoubleField(m_EvolverContext, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyMinimum), CoreUI.TextManagerPercentSupport.AllowPercentDefaultNonPercent, DT.Core.DoubleUtil.VB6NegativeInfinity, DT.Core.DoubleUtil.VB6PositiveInfinity, True, True, Double.NaN, Double.NaN)
                        m_ACGMinManager.ConfigureForExcelRangeSupport(m_EvolverContext, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyMinimum), False, False, False, False, 1, 10000000, True, False)

                    ' The cells column accepts a range only, configured as a text field rather
                    ' than a number field.
                    Case ACGColumnKeyAdjustableCells
                        columnEdit = ACGSharedFormattingOfMinRangeMaxColumns(col, col.FieldName)

                        m_ACGRangeManager = New ExcelDisplayTextManager(columnEdit)
                        m_ACGRangeManager.ConfigureTextField(m_EvolverContext, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyAdjustableCells), False)
                        m_ACGRangeManager.ConfigureForExcelRangeSupport(m_EvolverContext, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyAdjustableCells), True, True, False, False, 1, 10000000, True, False)

                    Case ACGColumnKeyMaximum
                        columnEdit = ACGSharedFormattingOfMinRangeMaxColumns(col, col.FieldName)

                        m_ACGMaxManager = New ExcelDisplayTextManager(columnEdit)
                        m_ACGMaxManager.ConfigureDoubleField(m_EvolverContext, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyMaximum), CoreUI.TextManagerPercentSupport.AllowPercentDefaultNonPercent, DT.Core.DoubleUtil.VB6NegativeInfinity, DT.Core.DoubleUtil.VB6PositiveInfinity, True, True, Double.NaN, Double.NaN)
                        m_ACGMaxManager.ConfigureForExcelRangeSupport(m_EvolverContext, Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyMaximum), False, False, False, False, 1, 10000000, True, False)

                    ' Both operator columns get the same kind of editor: a list holding '<' and
                    ' '<=' with free typing disabled. CustomUnboundColumnData stores '<' as an
                    ' excluded bound and any other text as an included bound.
                    Case ACGColumnKeyExcludeMinimum, ACGColumnKeyExcludeMaximum
                        Dim ACG_ComboBoxEdit As New DevExpress.XtraEditors.Repository.RepositoryItemComboBox

                        With ACG_ComboBoxEdit
                            .Items.Add("<")
                            .Items.Add("<=")
                            .TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
                        End With
                        ' Closing the editor as soon as the choice changes posts the value through
                        ' CustomUnboundColumnData immediately, instead of waiting until the cell
                        ' loses focus.
                        AddHandler ACG_ComboBoxEdit.SelectedIndexChanged, Sub() Me.DXGridViewAdjustableCells.CloseEditor()

                        Me.DXGridAdjustableCells.RepositoryItems.Add(ACG_ComboBoxEdit)
                        col.ColumnEdit = ACG_ComboBoxEdit

                    ' The values column opens a popup holding a PalOptimizationValuesPopupControl.
                    ' The same control instance is reused for every row, so HandlePopupEvent must
                    ' load the focused range's state into it each time the popup opens.
                    Case ACGColumnKeyValues
                        m_ValueColumnRIPopupContainerEdit = New DevExpress.XtraEditors.Repository.RepositoryItemPopupContainerEdit

                        m_ValuesPopupControl = New PalOptimizationValuesPopupControl(m_EvolverContext)
                        m_ValuesPopupControl.Width *= 4

                        Dim popupContainerControl As New DevExpress.XtraEditors.PopupContainerControl()

                        m_ValueColumnRIPopupContainerEdit.PopupControl = popupContainerControl

                        m_ValueColumnRIPopupContainerEdit.PopupControl.Controls.Add(m_ValuesPopupControl)

                        With m_ValueColumnRIPopupContainerEdit
                            .PopupSizeable = False
                            .ShowPopupCloseButton = False
                            .ShowPopupShadow = True
                            ' The size and the minimum size both equal the control's MinimumSize,
                            ' and PopupSizeable is off, so the popup always opens at that fixed
                            ' size.
                            .PopupFormSize = New Drawing.Size(m_ValuesPopupControl.MinimumSize.Width, m_ValuesPopupControl.MinimumSize.Height)
                            .PopupFormMinSize = New Drawing.Size(m_ValuesPopupControl.MinimumSize.Width, m_ValuesPopupControl.MinimumSize.Height)
                        End With

                        ' Popup loads the focused range into the control, and Closed writes the
                        ' result back. Together they are the only path by which the values column
                        ' is edited, since CustomUnboundColumnData has no set case for that
                        ' column.
                        AddHandler m_ValueColumnRIPopupContainerEdit.Popup, AddressOf HandlePopupEvent
                        AddHandler m_ValueColumnRIPopupContainerEdit.Closed, AddressOf HandleClosedEvent

                        Me.DXGridAdjustableCells.RepositoryItems.Add(m_ValueColumnRIPopupContainerEdit)
                        col.ColumnEdit = m_ValueColumnRIPopupContainerEdit

                End Select
            Next

            .GridControl.EndUpdate()
            'Restore events and sorting
        End With
    End Sub

    ''' <summary>
    ''' Loads the integer flag and discrete step size of the range in the focused row into the
    ''' shared popup control.
    ''' </summary>
    Private Sub HandlePopupEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim chromosomeRange As OptAdjustableCellRange = ACGGetFocusedRange()
        m_ValuesPopupControl.SetState(chromosomeRange.IsInteger, chromosomeRange.DiscreteStepSize)
    End Sub

    ''' <summary>
    ''' Writes the popup's integer flag and step size back to the focused range only when
    ''' ValidatePopup accepts the input; otherwise the range keeps its old values. The refreshes
    ''' then redraw the values text, which CustomUnboundColumnData rebuilds from those two fields.
    ''' </summary>
    Private Sub HandleClosedEvent(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.Controls.ClosedEventArgs)
        Dim isInteger As Boolean
        Dim discreteStepSize As Double

        If m_ValuesPopupControl.ValidatePopup Then
            Dim chromosomeRange As OptAdjustableCellRange = ACGGetFocusedRange()

            m_ValuesPopupControl.GetState(isInteger, discreteStepSize)

            chromosomeRange.IsInteger = isInteger
            chromosomeRange.DiscreteStepSize = discreteStepSize

            DXGridViewAdjustableCells.RefreshData()
            Me.DXGridViewAdjustableCells.RefreshRow(Me.DXGridViewAdjustableCells.FocusedRowHandle)
            Me.DXGridAdjustableCells.Refresh()
        End If
    End Sub


    ''' <summary>
    ''' Maps the focused view row to its data index, then resolves that index into the group and
    ''' range it came from. The conversion is needed because, with group headers in the view, view
    ''' row handles differ from data indices.
    ''' </summary>
    Private Function ACGGetFocusedRange() As OptAdjustableCellRange
        Dim gridRowIndex As Integer = Me.DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(Me.DXGridViewAdjustableCells.FocusedRowHandle)
        Dim globalChromosomeIndex As Integer
        Dim globalChromosomeRangeIndex As Integer
        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(gridRowIndex, globalChromosomeIndex, globalChromosomeRangeIndex)
        Return m_AdjustableCellGroups(globalChromosomeIndex).AdjustableCellRanges(globalChromosomeRangeIndex)
    End Function

    ''' <summary>
    ''' Returns Nothing when there are no groups. If resolving the focused row throws, both indices
    ''' keep their default of 0 and the first group is returned.
    ''' </summary>
    Private Function ACGGetFocusedGroup() As OptAdjustableCellGroup
        Dim globalChromosomeIndex As Integer
        Dim globalChromosomeRangeIndex As Integer

        'Return the group containing the focused cell
        If m_AdjustableCellGroups.Count = 0 Then
            Return Nothing
        End If
        Try
            Dim gridRowIndex As Integer = Me.DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(Me.DXGridViewAdjustableCells.FocusedRowHandle)
            m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(gridRowIndex, globalChromosomeIndex, globalChromosomeRangeIndex)
        Catch ex As Exception
        End Try

        Return m_AdjustableCellGroups(globalChromosomeIndex)
    End Function

    ''' <summary>
    ''' Returns the group with the smallest index among all selected rows, or Nothing when nothing
    ''' is selected. Each selected handle, whether a header or a data row, is turned into a data
    ''' index and resolved; for example, rows selected from groups 2 and 1 give group 1. The
    ''' range-add button and the group-edit menu item use this to pick their target group.
    ''' </summary>
    Private Function ACGGetFirstSelectedGroupBasedOnAllSelectedRows() As OptAdjustableCellGroup
        Dim selectedRows() As Integer = Me.DXGridViewAdjustableCells.GetSelectedRows()
        Dim gridRowIndex As Integer

        If selectedRows.Count = 0 Then
            Return Nothing
        End If

        'Loop through the selected rows so as to find the smallest group index.
        Dim minimumGroupIndex As Integer = Integer.MaxValue
        For idx As Integer = 0 To selectedRows.Count - 1
            gridRowIndex = Me.DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(selectedRows(idx))
            Dim groupIndex As Integer
            Dim rangeIndex As Integer
            m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(gridRowIndex, groupIndex, rangeIndex)
            If groupIndex < minimumGroupIndex Then
                minimumGroupIndex = groupIndex
            End If
        Next

        Return m_AdjustableCellGroups(minimumGroupIndex)
    End Function


    ''' <summary>
    ''' Returns True only when at least one row is selected and every selected row is a group
    ''' header; in that case p_GroupIndices is replaced with one group index per header. Any
    ''' selected data row makes the function return False and leaves p_GroupIndices untouched.
    ''' </summary>
    Private Function ACGOnlyGroupRowsSelected(ByRef p_GroupIndices As List(Of Integer)) As Boolean
        Dim selectedRows() As Integer = Me.DXGridViewAdjustableCells.GetSelectedRows()
        If selectedRows.Count = 0 Then
            Return False
        End If

        Dim groupSelectedRows() As Integer = Array.FindAll(selectedRows, Function(p As Integer) Me.DXGridViewAdjustableCells.IsGroupRow(p))
        If selectedRows.Count <> groupSelectedRows.Count Then
            Return False
        End If

        p_GroupIndices = New List(Of Integer)
        For idx As Integer = 0 To groupSelectedRows.Count - 1
            ' A header row has no data index of its own, so its first data row is taken and
            ' resolved instead; the group of that row is the header's group.
            Dim gridRowIndex As Integer = Me.DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(Me.DXGridViewAdjustableCells.GetDataRowHandleByGroupRowHandle(groupSelectedRows(idx)))
            Dim rangeStartGroupIndex As Integer
            Dim rangeStartRangeIndex As Integer
            m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(gridRowIndex, rangeStartGroupIndex, rangeStartRangeIndex)
            p_GroupIndices.Add(rangeStartGroupIndex)
        Next

        Return True
    End Function

    ''' <summary>
    ''' Finds the first selected range row, using the smallest row handle among the selected data
    ''' rows, and resolves it to group and range indices. Header rows are ignored. With no data rows
    ''' selected, both outputs are -1.
    ''' </summary>
    Private Sub ACGGetFirstRangeInfoBasedOnNonGroupRows(ByRef p_GroupIndex As Integer, ByRef p_RangeIndex As Integer)
        Dim selectedRows() As Integer = Me.DXGridViewAdjustableCells.GetSelectedRows()
        Dim rangeSelectedRows() As Integer = Array.FindAll(selectedRows, Function(p As Integer) Not Me.DXGridViewAdjustableCells.IsGroupRow(p))
        If rangeSelectedRows.Count = 0 Then
            p_GroupIndex = -1
            p_RangeIndex = -1
            Exit Sub
        End If

        Dim minRowHandle As Integer = rangeSelectedRows.Min()

        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(Me.DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(minRowHandle), p_GroupIndex, p_RangeIndex)
    End Sub

    ''' <summary>
    ''' Mirror of ACGGetFirstRangeInfoBasedOnNonGroupRows that uses the largest selected data row
    ''' handle. The delete button uses the two results as the two ends of the selection.
    ''' </summary>
    Private Sub ACGGetLastRangeInfoBasedOnNonGroupRows(ByRef p_GroupIndex As Integer, ByRef p_RangeIndex As Integer)
        Dim selectedRows() As Integer = Me.DXGridViewAdjustableCells.GetSelectedRows()
        Dim rangeSelectedRows() As Integer = Array.FindAll(selectedRows, Function(p As Integer) Not Me.DXGridViewAdjustableCells.IsGroupRow(p))
        If rangeSelectedRows.Count = 0 Then
            p_GroupIndex = -1
            p_RangeIndex = -1
            Exit Sub
        End If

        Dim maxRowHandle As Integer = rangeSelectedRows.Max()

        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(Me.DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(maxRowHandle), p_GroupIndex, p_RangeIndex)
    End Sub

    ''' <summary>
    ''' Clears any format type and background colour, so cell text shows exactly the display text
    ''' from CustomUnboundColumnData and the row style handler can set the colour.
    ''' </summary>
    Private Sub ACGSharedColumnFormatting(ByVal p_GridColumn As DevExpress.XtraGrid.Columns.GridColumn)
        With p_GridColumn
            .DisplayFormat.FormatType = DevExpress.Utils.FormatType.None
            .AppearanceCell.BackColor = System.Drawing.Color.Empty
        End With
    End Sub

    ''' <summary>
    ''' Gives the minimum, cells or maximum column a text editor with a single range-selector
    ''' button. p_ColumnName picks which click handler is attached, so each button knows which
    ''' display text to edit; any other name gets a button with no handler. The editor is returned
    ''' so that an ExcelDisplayTextManager can be built on it.
    ''' </summary>
    Private Function ACGSharedFormattingOfMinRangeMaxColumns(ByVal p_GridColumn As DevExpress.XtraGrid.Columns.GridColumn, ByVal p_ColumnName As String) As DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
        'Configure the column
        p_GridColumn.MinWidth = MIN_COLUMN_WIDTH

        'Setup Excel range button
        Dim riTextEditForRangeSelectorAndTextEntry As New DevExpress.XtraEditors.Repository.RepositoryItemButtonEdit
        Dim riTextEditForRangeSelectorAndTextEntryRangeButton As New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Glyph)
        With riTextEditForRangeSelectorAndTextEntry
            .Buttons.Clear()

            riTextEditForRangeSelectorAndTextEntryRangeButton.ToolTip = Localizer.RepositoryButtonToolTip("RangeButton")
            .Buttons.Add(riTextEditForRangeSelectorAndTextEntryRangeButton)


            Select Case p_ColumnName
                Case ACGColumnKeyMinimum
                    AddHandler riTextEditForRangeSelectorAndTextEntryRangeButton.Click, AddressOf HandleRangeButtonClickMin

                Case ACGColumnKeyAdjustableCells
                    AddHandler riTextEditForRangeSelectorAndTextEntryRangeButton.Click, AddressOf HandleRangeButtonClickAdjustableCells

                Case ACGColumnKeyMaximum
                    AddHandler riTextEditForRangeSelectorAndTextEntryRangeButton.Click, AddressOf HandleRangeButtonClickMax

            End Select
        End With
        Me.DXGridAdjustableCells.RepositoryItems.Add(riTextEditForRangeSelectorAndTextEntry)
        p_GridColumn.ColumnEdit = riTextEditForRangeSelectorAndTextEntry
        CoreUI.SVGImages.ApplySVGButtonImage(riTextEditForRangeSelectorAndTextEntryRangeButton.ImageOptions, CoreUI.SVGButtonImage.RangeSelection, 16)

        Return riTextEditForRangeSelectorAndTextEntry
    End Function

    ''' <summary>
    ''' Selects the data row of a given group and range by passing its flattened index to SelectRow.
    ''' Any exception is ignored, which leaves the selection cleared; the delete code passes -1 for
    ''' both indices when no row should be selected.
    ''' </summary>
    Private Sub ACGSelectRangeRow(ByVal p_GroupIndex As Integer, ByVal p_RangeIndex As Integer)
        Try
            Me.DXGridViewAdjustableCells.ClearSelection()
            Me.DXGridViewAdjustableCells.SelectRow(m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Get(p_GroupIndex, p_RangeIndex))
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Group header rows have negative handles: group index g becomes row handle -(g + 1), so group
    ''' 0 is -1 and group 2 is -3. This mapping relies on group rows appearing in group index order.
    ''' </summary>
    Private Sub ACGSelectGroupRow(ByVal p_GroupIndex As Integer)
        Try
            Me.DXGridViewAdjustableCells.ClearSelection()
            Me.DXGridViewAdjustableCells.SelectRow((p_GroupIndex + 1) * -1)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Supplies and stores every cell of the adjustable cells grid. e.ListSourceRowIndex is the
    ''' flattened data index and is resolved to the group and range it belongs to. Value columns
    ''' show empty text and ignore edits unless the range's group uses the recipe or budget solving
    ''' method. The group index column returns the group index, which is the value the grid groups
    ''' on.
    ''' </summary>
    Private Sub DXGridViewAdjustableCells_CustomUnboundColumnData(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles DXGridViewAdjustableCells.CustomUnboundColumnData
        Dim columnName As String = e.Column.FieldName
        Dim chromosomeIndex As Integer = 0
        Dim chromosomeRangeIndex As Integer = 0

        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(e.ListSourceRowIndex, chromosomeIndex, chromosomeRangeIndex)

        Dim chromosome As OptAdjustableCellGroup = m_AdjustableCellGroups(chromosomeIndex)
        Dim adjustableRange As OptAdjustableCellRangeInMemory = DirectCast(m_AdjustableCellGroups(chromosomeIndex).AdjustableCellRanges(chromosomeRangeIndex), OptAdjustableCellRangeInMemory)
        ' In this grid, only recipe and budget groups carry minimum, maximum, operator and values
        ' settings.
        Dim displayRangeValueControls As Boolean = chromosome.SolvingMethod = OptimizerSolvingMethod.Recipe Or chromosome.SolvingMethod = OptimizerSolvingMethod.Budget


        If e.IsGetData Then
            'We need to supply the value as desired
            Select Case columnName
                Case ACGColumnKeyGroupIndex
                    e.Value = chromosomeIndex

                Case ACGColumnKeyEnabled
                    e.Value = adjustableRange.Enabled

                Case ACGColumnKeyMinimum
                    If displayRangeValueControls Then
                        e.Value = adjustableRange.DisplayTextMin
                    Else
                        e.Value = ""
                    End If

                ' An excluded bound is shown as '<' and an included bound as '<=', matching the
                ' two items in the operator list.
                Case ACGColumnKeyExcludeMinimum
                    If displayRangeValueControls Then
                        If adjustableRange.ExcludeMinValue Then
                            e.Value = "<"
                        Else
                            e.Value = "<="
                        End If
                    Else
                        e.Value = ""
                    End If


                Case ACGColumnKeyAdjustableCells
                    e.Value = adjustableRange.DisplayTextRange

                Case ACGColumnKeyExcludeMaximum
                    If displayRangeValueControls Then
                        If adjustableRange.ExcludeMaxValue Then
                            e.Value = "<"
                        Else
                            e.Value = "<="
                        End If
                    Else
                        e.Value = ""
                    End If


                Case ACGColumnKeyMaximum
                    If displayRangeValueControls Then
                        e.Value = adjustableRange.DisplayTextMax
                    Else
                        e.Value = ""
                    End If


                Case ACGColumnKeyValues
                    If displayRangeValueControls Then
                        e.Value = OptUtilsGeneral.PermittedVariableValuesString_Create(m_EvolverContext, adjustableRange.IsInteger, adjustableRange.DiscreteStepSize)
                    Else
                        e.Value = ""
                    End If

            End Select

        ElseIf e.IsSetData AndAlso e.Value IsNot Nothing Then

            'We need to set the value
            Select Case columnName
                ' Set requests carrying a Nothing value are ignored. Only the enabled flag, the
                ' bounds, the operators and the cell text can be written here; the group index is
                ' derived, and the values column is written by HandleClosedEvent.
                Case ACGColumnKeyEnabled
                    adjustableRange.Enabled = CBool(e.Value)

                Case ACGColumnKeyMinimum
                    If displayRangeValueControls Then
                        adjustableRange.DisplayTextMin = CStr(e.Value)
                    End If

                Case ACGColumnKeyExcludeMinimum
                    If displayRangeValueControls Then
                        ' Anything other than exactly '<' counts as an included bound, so choosing
                        ' '<=' clears ExcludeMinValue.
                        adjustableRange.ExcludeMinValue = (String.Compare(CStr(e.Value), "<") = 0)
                    End If

                Case ACGColumnKeyAdjustableCells
                    adjustableRange.DisplayTextRange = CStr(e.Value)

                Case ACGColumnKeyExcludeMaximum
                    If displayRangeValueControls Then
                        adjustableRange.ExcludeMaxValue = (String.Compare(CStr(e.Value), "<") = 0)
                    End If

                Case ACGColumnKeyMaximum
                    If displayRangeValueControls Then
                        adjustableRange.DisplayTextMax = CStr(e.Value)
                    End If

            End Select

        End If

    End Sub

    Private Sub HandleRangeButtonClickMin(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HandleRangeButtonClickShared(sender, e, ACGColumnKeyMinimum)
    End Sub
    Private Sub HandleRangeButtonClickAdjustableCells(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HandleRangeButtonClickShared(sender, e, ACGColumnKeyAdjustableCells)
    End Sub
    Private Sub HandleRangeButtonClickMax(ByVal sender As System.Object, ByVal e As System.EventArgs)
        HandleRangeButtonClickShared(sender, e, ACGColumnKeyMaximum)
    End Sub

    ''' <summary>
    ''' Starts a range pick for a button in the focused row. The target range and column are stored
    ''' in fields because the answer arrives later through ACGHandleRangeButtonClick_ClickCallback.
    ''' The cell's current text is offered as the initial selection only when it parses as a range;
    ''' a plain number in the minimum column yields an empty initial text.
    ''' </summary>
    Private Sub HandleRangeButtonClickShared(ByVal sender As System.Object, ByVal e As System.EventArgs, ByVal p_ColumnName As String)
        m_RangeForWhichExcelRangeIsBeingSelected = Nothing
        m_NameOfColumnForWhichExcelRangeIsBeingSelected = p_ColumnName

        'Read the range from the currently focused row
        Dim globalChromosomeIndex As Integer
        Dim globalChromosomeRangeIndex As Integer
        Dim gridRowIndex As Integer = Me.DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(Me.DXGridViewAdjustableCells.FocusedRowHandle)
        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(gridRowIndex, globalChromosomeIndex, globalChromosomeRangeIndex)
        m_RangeForWhichExcelRangeIsBeingSelected = DirectCast(m_AdjustableCellGroups(globalChromosomeIndex).AdjustableCellRanges(globalChromosomeRangeIndex), OptAdjustableCellRangeInMemory)

        Dim rangeAsText As String = ""
        Select Case p_ColumnName
            Case ACGColumnKeyMinimum
                rangeAsText = m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextMin

            Case ACGColumnKeyAdjustableCells
                rangeAsText = m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextRange

            Case ACGColumnKeyMaximum
                rangeAsText = m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextMax


        End Select

        Dim excelRange As Microsoft.Office.Interop.Excel.Range = XLUtil.XLRange.FromDialogDisplayString(rangeAsText, m_EvolverContext.ExcelApplication)
        Dim args As New Galvator.DT.XLUtil.ExcelRangeSelectorEventArgs(m_EvolverContext, AddressOf ACGHandleRangeButtonClick_ClickCallback, If(excelRange Is Nothing, "", rangeAsText), "", Nothing, Nothing)
        RaiseEvent DisplayExcelRangeSelector(args)
    End Sub

    ''' <summary>
    ''' Runs when the host returns a picked range. It converts the range to display text with the
    ''' manager of the column stored by HandleRangeButtonClickShared and writes that text into the
    ''' stored range. It relies on both fields still describing that pick; an unknown column name
    ''' changes nothing but still triggers the refresh.
    ''' </summary>
    Private Sub ACGHandleRangeButtonClick_ClickCallback(ByVal p_Range As Excel.Range)
        Dim manager As ExcelDisplayTextManager = Nothing

        Select Case m_NameOfColumnForWhichExcelRangeIsBeingSelected
            Case ACGColumnKeyMinimum
                manager = m_ACGMinManager
                m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextMin = manager.RangeToDisplayText(p_Range)

            Case ACGColumnKeyAdjustableCells
                manager = m_ACGRangeManager
                m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextRange = manager.RangeToDisplayText(p_Range)

            Case ACGColumnKeyMaximum
                manager = m_ACGMaxManager
                m_RangeForWhichExcelRangeIsBeingSelected.DisplayTextMax = manager.RangeToDisplayText(p_Range)


        End Select

        ' Refreshing the data, the focused row and the control makes the unbound grid re-query the
        ' changed text.
        DXGridViewAdjustableCells.RefreshData()
        Me.DXGridViewAdjustableCells.RefreshRow(Me.DXGridViewAdjustableCells.FocusedRowHandle)
        Me.DXGridAdjustableCells.Refresh()
    End Sub

    ''' <summary>
    ''' Builds each group header's text from the group index stored in the hidden column: the
    ''' solving method's display string, followed by ': ' and the description when one is set. For
    ''' example, method text M with description 'Mix' gives 'M: Mix'. A failed lookup shows an empty
    ''' header.
    ''' </summary>
    Private Sub DXGridViewAdjustableCells_CustomColumnDisplayText(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDisplayTextEventArgs) Handles DXGridViewAdjustableCells.CustomColumnDisplayText
        If e.Column.FieldName = ACGColumnKeyGroupIndex And e.IsForGroupRow Then
            Try
                Dim group As OptAdjustableCellGroup = m_AdjustableCellGroups(CInt(e.Value))
                e.DisplayText = OptUtilsGeneral.SolvingMethodToDisplayString(m_EvolverContext, group.SolvingMethod) & If(String.IsNullOrEmpty(group.Description), "", ": " & group.Description)
            Catch ex As Exception
                e.DisplayText = ""
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Every selection change in this grid is passed to
    ''' DXGridUtil.SelectionChangedEvent_MakeContinuous, and any exception it throws is ignored. The
    ''' delete button works on the span between the first and last selected range rows.
    ''' </summary>
    Private Sub DXGridViewAdjustableCells_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs) Handles DXGridViewAdjustableCells.SelectionChanged
        Try
            DXGridUtil.SelectionChangedEvent_MakeContinuous(CType(sender, DevExpress.XtraGrid.Views.Grid.GridView), e)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Cancels editing of the value columns on rows whose group is neither recipe nor budget. When
    ''' every group is recipe or budget, the check ends at once, because every row may edit those
    ''' columns.
    ''' </summary>
    Private Sub DXGridViewAdjustableCells_ShowingEditor(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles DXGridViewAdjustableCells.ShowingEditor
        If m_AdjustableCellGroups.ThereAreGroupsOtherThanBudgetOrRecipe = False Then
            Exit Sub
        End If

        Dim gridRowIndex As Integer
        Dim groupIndex As Integer
        Dim chromosomeRangeIndex As Integer

        gridRowIndex = Me.DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(Me.DXGridViewAdjustableCells.FocusedRowHandle)
        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(gridRowIndex, groupIndex, chromosomeRangeIndex)
        Dim group As OptAdjustableCellGroup = m_AdjustableCellGroups(groupIndex)

        ' Rows of recipe and budget groups keep every column editable.
        If group.SolvingMethod = OptimizerSolvingMethod.Recipe OrElse group.SolvingMethod = OptimizerSolvingMethod.Budget Then
            Exit Sub
        End If

        Dim columnName As String = Me.DXGridViewAdjustableCells.FocusedColumn.FieldName
        ' For other groups, the cells column and the enabled flag stay editable; only the five
        ' value columns are blocked, matching the grey cells set in RowCellStyle.
        If columnName = ACGColumnKeyMinimum OrElse columnName = ACGColumnKeyMaximum OrElse columnName = ACGColumnKeyExcludeMinimum OrElse columnName = ACGColumnKeyExcludeMaximum OrElse columnName = ACGColumnKeyValues Then
            e.Cancel = True
            Exit Sub
        End If

    End Sub

    ''' <summary>
    ''' Greys the five value columns on rows whose group is neither recipe nor budget, which are the
    ''' same rows and columns for which ShowingEditor cancels editing. It does nothing when every
    ''' group is recipe or budget.
    ''' </summary>
    Private Sub DXGridViewAdjustableCells_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles DXGridViewAdjustableCells.RowCellStyle
        'Set the color of disabled parts
        If m_AdjustableCellGroups.ThereAreGroupsOtherThanBudgetOrRecipe = False Then
            Exit Sub
        End If

        Dim gridRowIndex As Integer
        Dim chromosomeIndex As Integer
        Dim chromosomeRangeIndex As Integer

        gridRowIndex = Me.DXGridViewAdjustableCells.ViewRowHandleToDataSourceIndex(e.RowHandle)
        m_AdjustableCellGroups.GlobalAdjustableRangeIndex_Resolve(gridRowIndex, chromosomeIndex, chromosomeRangeIndex)
        Dim chromosome As OptAdjustableCellGroup = m_AdjustableCellGroups(chromosomeIndex)

        If chromosome.SolvingMethod = OptimizerSolvingMethod.Recipe OrElse chromosome.SolvingMethod = OptimizerSolvingMethod.Budget Then
            Exit Sub
        End If

        Dim columnName As String = e.Column.FieldName
        If columnName = ACGColumnKeyMinimum OrElse columnName = ACGColumnKeyMaximum OrElse columnName = ACGColumnKeyExcludeMinimum OrElse columnName = ACGColumnKeyExcludeMaximum OrElse columnName = ACGColumnKeyValues Then
            e.Appearance.BackColor = Color.LightGray
        End If
    End Sub

    ''' <summary>
    ''' Starts adding a range. When groups exist, the range goes to the smallest-index group among
    ''' the selected rows, and having nothing selected is an error. With no groups,
    ''' m_GroupToWhichRangeIsBeingAdded stays Nothing, so the callback creates a group. The range
    ''' itself is then picked through the host's selector, which is given a validation callback.
    ''' </summary>
    Private Sub DXButtonRangeAdd_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DXButtonRangeAdd.Click
        'Make sure that if a group is already selected then it will be used. Otherwise display and error
        m_GroupToWhichRangeIsBeingAdded = Nothing
        If m_AdjustableCellGroups.Count > 0 Then
            m_GroupToWhichRangeIsBeingAdded = ACGGetFirstSelectedGroupBasedOnAllSelectedRows()

            If m_GroupToWhichRangeIsBeingAdded Is Nothing Then
                m_EvolverContext.DisplayFormMessage(Me, Localizer.Message("FirstSelectGroupToWhichRangeShouldBeAdded"))
                Exit Sub
            End If
        End If

        'Prompt the user to add a range
        Dim prompt As String = Localizer.Message("SelectAdjustableCellRange")
        Dim args As New Galvator.DT.XLUtil.ExcelRangeSelectorEventArgs(m_EvolverContext, AddressOf DXButtonRangeAdd_Callback, "", prompt, AddressOf DXButtonRangeAdd_ValidationCallback, Nothing)
        RaiseEvent DisplayExcelRangeSelector(args)
    End Sub

    ''' <summary>
    ''' Receives the picked range; Nothing means the pick was cancelled, and then nothing changes.
    ''' </summary>
    Private Sub DXButtonRangeAdd_Callback(ByVal p_SelectedRange As Microsoft.Office.Interop.Excel.Range)
        'Add to existing group if one is selected. Otherwise offer to add to a default group
        If p_SelectedRange Is Nothing Then
            Exit Sub
        End If

        Dim group As OptAdjustableCellGroup = Nothing
        If m_GroupToWhichRangeIsBeingAdded Is Nothing Then
            ' With no target group, a recipe group with an empty description is created to hold
            ' the range.
            group = m_AdjustableCellGroups.Add(OptimizerSolvingMethod.Recipe, "", 2, Nothing, Nothing, False)
        Else
            group = m_GroupToWhichRangeIsBeingAdded
        End If

        ' The new range starts from fixed defaults and gets display text at once, because the grid
        ' shows only display text. UpdateDialog then adds the range's row.
        Dim range As OptAdjustableCellRangeInMemory = DirectCast(group.AdjustableCellRanges.Add(p_SelectedRange, 0.0, Nothing, 0.0, Nothing, False, False, False, 0.0), OptAdjustableCellRangeInMemory)

        range.SetDisplayText(m_ACGMinManager, m_ACGRangeManager, m_ACGMaxManager)
        UpdateDialog()

        ' Selects the new row after UpdateDialog has set the row count, using the group's and the
        ' range's positions in their collections.
        ACGSelectRangeRow(group.CollectionIndex, range.CollectionIndex)
    End Sub

    ''' <summary>
    ''' Accepts a picked range only when it lies in the active workbook. The selector is given this
    ''' method as its validation callback.
    ''' </summary>
    Private Function DXButtonRangeAdd_ValidationCallback(ByVal p_Range As Excel.Range) As Boolean
        If XLUtil.XLRange.IsInWorkbook(p_Range, m_EvolverContext.ExcelApplication.ActiveWorkbook) = False Then
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Deletes the selection in the adjustable cells grid. If only group headers are selected,
    ''' those whole groups are removed after one confirmation. Otherwise the first and last selected
    ''' range rows bound the deletion: the first group loses its ranges from the first selected one
    ''' onward, groups strictly in between are removed, and the last group loses its ranges up to
    ''' the last selected one. A boundary group that would lose all its ranges is removed as a group
    ''' instead.
    ''' </summary>
    Private Sub DXButtonRangeDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DXButtonRangeDelete.Click
        Dim selectedRowHandles() As Integer = Me.DXGridViewAdjustableCells.GetSelectedRows()

        If selectedRowHandles.Count = 0 Then
            m_EvolverContext.DisplayFormMessage(Me, Localizer.Message("SelectRangesToBeDeleted"))
            Exit Sub
        End If

        Dim discardGroupIndices As New List(Of Integer)()
        Dim rangeStartGroupIndex As Integer
        Dim rangeEndGroupIndex As Integer
        Dim rangeStartIndex As Integer
        Dim rangeEndIndex As Integer
        If Me.ACGOnlyGroupRowsSelected(discardGroupIndices) Then
            Dim prompt As String = ""
            If discardGroupIndices.Count = 1 Then
                prompt = Localizer.Message("QueryDeleteGroup")
            Else
                prompt = Localizer.Message("QueryDeleteGroups")
            End If

            If m_EvolverContext.DisplayFormYesNoQuery(Me, prompt) = False Then
                Exit Sub
            End If
            Me.DeleteGroups(discardGroupIndices, True)
        Else
            ' Worked example: groups have 3, 2 and 4 ranges, and the selection runs from group 0
            ' range 1 to group 2 range 1. Start is (0,1) and end is (2,1), the selection spans
            ' groups, neither boundary group is fully covered, and only group 1 is discarded.
            Me.ACGGetFirstRangeInfoBasedOnNonGroupRows(rangeStartGroupIndex, rangeStartIndex)
            Me.ACGGetLastRangeInfoBasedOnNonGroupRows(rangeEndGroupIndex, rangeEndIndex)

            Dim selectionSpansMultipleGroups = rangeStartGroupIndex <> rangeEndGroupIndex
            ' True only when the first and last selected range rows are the same row; it selects
            ' the singular wording of the prompt.
            Dim selectionCoversSingleGroup = (selectionSpansMultipleGroups = False) And (rangeStartIndex = rangeEndIndex)
            ' The first group is removed when the selection starts at its range 0 and either
            ' continues into a later group or ends at the group's last range. For example,
            ' selecting ranges 0 to 2 of a three-range group removes the whole group.
            Dim deleteGroupStart As Boolean = ((rangeStartIndex = 0) And (selectionSpansMultipleGroups Or (rangeEndIndex = m_AdjustableCellGroups(rangeStartGroupIndex).AdjustableCellRanges.Count - 1)))
            Dim deleteGroupEnd As Boolean = False

            ' When the selection spans groups, the last group is removed only if the selection
            ' reaches its last range.
            If selectionSpansMultipleGroups Then
                'Delete last selected group also if all its ranges are selected
                deleteGroupEnd = ((rangeEndIndex = m_AdjustableCellGroups(rangeEndGroupIndex).AdjustableCellRanges.Count - 1) And (selectionSpansMultipleGroups Or (rangeStartIndex = 0)))
            End If

            If deleteGroupStart Then
                discardGroupIndices.Add(rangeStartGroupIndex)
            End If

            Dim k As Integer
            ' Groups strictly between the first and last groups lie wholly inside the selection,
            ' so they are all discarded.
            If selectionSpansMultipleGroups Then
                'Add rows for all groups fully included in selection
                For k = rangeStartGroupIndex + 1 To rangeEndGroupIndex - 1
                    discardGroupIndices.Add(k)
                Next
                If deleteGroupEnd Then
                    discardGroupIndices.Add(rangeEndGroupIndex)
                End If
            End If

            Dim prompt As String = ""
            ' The prompt wording depends on how many groups will be removed (none, one or several)
            ' and on whether a single range row was selected. The several-group prompts receive
            ' the count as an argument.
            If discardGroupIndices.Count = 0 Then
                prompt = If(selectionCoversSingleGroup, Localizer.Message("QueryDeleteRange"), Localizer.Message("QueryDeleteRanges"))
            ElseIf discardGroupIndices.Count = 1 Then
                prompt = If(selectionCoversSingleGroup, Localizer.Message("QueryDeleteRangeAndSettingsInOneGroup"), Localizer.Message("QueryDeleteRangesAndSettingsInOneGroup"))
            Else
                prompt = If(selectionCoversSingleGroup, Localizer.Message("QueryDeleteRangeAndSettingsInMultipleGroups", CStr(discardGroupIndices.Count)), Localizer.Message("QueryDeleteRangesAndSettingsInMultipleGroups", CStr(discardGroupIndices.Count)))
            End If

            If m_EvolverContext.DisplayFormYesNoQuery(Me, prompt) = False Then
                Exit Sub
            End If

            Dim rowToSelectGroupIndex As Integer = -1
            Dim rowToSelectRangeIndex As Integer = -1

            ' Ranges 0 through rangeEndIndex of the last group are removed before any group is
            ' deleted, because deleting earlier groups would shift rangeEndGroupIndex. Removing
            ' from the highest index down keeps the lower indices valid. In the worked example,
            ' ranges 1 and 0 of group 2 are removed here.
            If selectionSpansMultipleGroups AndAlso Not deleteGroupEnd Then
                'Remove included ranges for last selected group as the group itself is not deleted
                For k = rangeEndIndex To 0 Step -1
                    m_AdjustableCellGroups(rangeEndGroupIndex).AdjustableCellRanges.Remove(k)
                Next
            End If

            ' Groups are deleted here without their own refresh. The row to select becomes the
            ' last range of the group just before the lowest deleted group, or no row when group 0
            ' was deleted. In the worked example this points at group 0 range 2, which the block
            ' below then overrides.
            If discardGroupIndices.Count > 0 Then
                Me.DeleteGroups(discardGroupIndices, False)
                If discardGroupIndices.Min > 0 Then
                    rowToSelectGroupIndex = discardGroupIndices.Min - 1
                    rowToSelectRangeIndex = m_AdjustableCellGroups(rowToSelectGroupIndex).AdjustableCellRanges.Count - 1
                End If
            End If

            'If the first selected group is not deleted then
            'we have to remove the selected ranges from it, and select the appropriate range from that group.
            If deleteGroupStart = False Then
                ' When the first group survives, its ranges are removed from the top down,
                ' starting either at its last range (when the selection spans groups) or at
                ' rangeEndIndex, and ending at rangeStartIndex. Its group index is still valid,
                ' because only later groups were removed. The row before the first removed range
                ' is then selected, or range 0. In the worked example, ranges 2 and 1 of group 0
                ' are removed and range 0 is selected.
                Dim rangeEndRemovalIndex As Integer
                If selectionSpansMultipleGroups Then
                    rangeEndRemovalIndex = m_AdjustableCellGroups(rangeStartGroupIndex).AdjustableCellRanges.Count - 1
                Else
                    rangeEndRemovalIndex = rangeEndIndex
                End If
                For k = rangeEndRemovalIndex To rangeStartIndex Step -1
                    m_AdjustableCellGroups(rangeStartGroupIndex).AdjustableCellRanges.Remove(k)
                Next
                rowToSelectGroupIndex = rangeStartGroupIndex
                If rangeStartIndex > 0 Then
                    rowToSelectRangeIndex = rangeStartIndex - 1
                Else
                    rowToSelectRangeIndex = 0
                End If
            End If

            ' The row count shrinks before the selection is set, so the selected indices refer to
            ' the new layout.
            UpdateDialog()
            ACGSelectRangeRow(rowToSelectGroupIndex, rowToSelectRangeIndex)

        End If
    End Sub

    ''' <summary>
    ''' Removes groups from the highest index down so that the indices still to be removed keep
    ''' pointing at the same groups; for example, [1, 3] removes 3 and then 1. With p_UpdateDialog,
    ''' the grid is refreshed and the header of the group just before the lowest removed one is
    ''' selected, or group 0 if the lowest removed index was 0.
    ''' </summary>
    Private Sub DeleteGroups(ByVal p_GroupIndices As List(Of Integer), ByVal p_UpdateDialog As Boolean)
        'Delete in descending order so that the remaining indices stay valid
        For Each groupIndex As Integer In p_GroupIndices.OrderByDescending(Function(x) x)
            m_AdjustableCellGroups.Remove(groupIndex)
        Next
        If p_UpdateDialog Then
            UpdateDialog()
            If m_AdjustableCellGroups.Count > 0 Then
                Dim rowToSelect As Integer = 0
                If p_GroupIndices.Min > 0 Then
                    rowToSelect = p_GroupIndices.Min - 1
                End If
                ACGSelectGroupRow(rowToSelect)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Creates the four constraint grid columns once, during construction. The Tab key skips the
    ''' formula and type columns; edits to them would be ignored anyway, since the data handler
    ''' stores only the enabled flag and the description.
    ''' </summary>
    Private Sub CTGGridApllyCustomizations()
        With Me.DXGridViewConstraints
            DXGridUtil.ApplyGridViewDefaults(DXGridViewConstraints, True, True, True, False)
            .OptionsCustomization.AllowFilter = False
            .OptionsSelection.MultiSelectMode = DevExpress.XtraGrid.Views.Grid.GridMultiSelectMode.RowSelect
            .FocusRectStyle = DevExpress.XtraGrid.Views.Grid.DrawFocusRectStyle.CellFocus

            .GridControl.ForceInitialize()
            'Suppress events and sorting while the columns are being setup
            .Columns.Clear()
            .GridControl.BeginUpdate()

            DXGridUtil.AddUnboundGridColumn(Me.DXGridViewConstraints, CTGColumnKeyEnabled, "", UnboundColumnType.Boolean, ENABLED_COLUMN_WIDTH, False, True, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
            DXGridUtil.AddUnboundGridColumn(Me.DXGridViewConstraints, CTGColumnKeyDescription, Localizer.GridColumnHeader(Me.DXGridConstraints, CTGColumnKeyDescription), UnboundColumnType.String, 0, False, True, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False)
            DXGridUtil.AddUnboundGridColumn(Me.DXGridViewConstraints, CTGColumnKeyFormula, Localizer.GridColumnHeader(Me.DXGridConstraints, CTGColumnKeyFormula), UnboundColumnType.String, 0, False, False, False, False, False, False, True, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).OptionsColumn.TabStop = False
            DXGridUtil.AddUnboundGridColumn(Me.DXGridViewConstraints, CTGColumnKeyType, Localizer.GridColumnHeader(Me.DXGridConstraints, CTGColumnKeyType), UnboundColumnType.String, 0, False, False, False, False, False, False, False, False, DevExpress.Utils.HorzAlignment.Default, DevExpress.Utils.HorzAlignment.Default, True, False, False).OptionsColumn.TabStop = False

            .GridControl.EndUpdate()
            'Restore events and sorting
        End With
    End Sub

    ''' <summary>
    ''' One grid row per constraint, in collection order; each row's data index is an index into
    ''' m_Constraints.
    ''' </summary>
    Private Sub UpdateDialog_ContraintsGrid()
        Dim gridControl As DevExpress.XtraGrid.GridControl = Me.DXGridConstraints
        Dim rowCount As Integer = 0

        rowCount = m_Constraints.Count

        'Set the row count
        TryCast(gridControl.DataSource, DevExpress.Data.UnboundSource).SetRowCount(rowCount)

        'Refresh the data source
        gridControl.RefreshDataSource()
        gridControl.Refresh()
    End Sub

    ''' <summary>
    ''' Supplies and stores constraint grid cells. e.ListSourceRowIndex indexes m_Constraints
    ''' directly, and every item is cast to OptConstraintInMemory.
    ''' </summary>
    Private Sub DXGridViewConstraints_CustomUboundColumnData(ByVal s As Object, ByVal e As DevExpress.XtraGrid.Views.Base.CustomColumnDataEventArgs) Handles DXGridViewConstraints.CustomUnboundColumnData
        Dim columnName As String = e.Column.FieldName
        Dim index As Integer = e.ListSourceRowIndex

        Dim constraint As OptConstraintInMemory = DirectCast(m_Constraints(index), OptConstraintInMemory)

        If e.IsGetData Then
            'We need to supply the value as desired
            Select Case columnName
                Case CTGColumnKeyEnabled
                    e.Value = constraint.Enabled

                Case CTGColumnKeyDescription
                    e.Value = constraint.Description

                Case CTGColumnKeyFormula
                    e.Value = constraint.FormulaToDisplay(True, True)

                Case CTGColumnKeyType
                    ' An efficient-frontier constraint shows the fixed efficient-frontier label
                    ' instead of its constraint type.
                    If constraint.UseForEfficientFrontier Then
                        e.Value = Localizer.MiscText("EfficientFrontier")
                    Else
                        e.Value = OptUtilsGeneral.ConstraintTypeToDisplayString(m_EvolverContext, constraint.ConstraintType)
                    End If
            End Select

        ElseIf e.IsSetData AndAlso e.Value IsNot Nothing Then

            'We need to set the value
            Select Case columnName
                ' Set requests carrying a Nothing value are ignored; only Enabled and Description
                ' are stored.
                Case CTGColumnKeyEnabled
                    constraint.Enabled = CBool(e.Value)

                Case CTGColumnKeyDescription
                    constraint.Description = e.Value.ToString()
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Applies the same selection handling as the adjustable cells grid.
    ''' </summary>
    Private Sub DXGridViewConstraints_SelectionChanged(ByVal sender As Object, ByVal e As DevExpress.Data.SelectionChangedEventArgs) Handles DXGridViewConstraints.SelectionChanged
        Try
            DXGridUtil.SelectionChangedEvent_MakeContinuous(CType(sender, DevExpress.XtraGrid.Views.Grid.GridView), e)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Greys the description, formula and type of a disabled constraint; the enabled checkbox keeps
    ''' its normal look.
    ''' </summary>
    Private Sub DXGridViewConstraint_RowCellStyle(ByVal sender As Object, ByVal e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles DXGridViewConstraints.RowCellStyle
        Dim constraintIndex As Integer = Me.DXGridViewConstraints.ViewRowHandleToDataSourceIndex(e.RowHandle)
        Dim constraint As OptConstraintInMemory = DirectCast(m_Constraints(constraintIndex), OptConstraintInMemory)
        If constraint.Enabled Then
            'No need to update anything
            Exit Sub
        End If
        Dim columnName As String = e.Column.FieldName

        'Grey out the cells of a disabled constraint
        If columnName = CTGColumnKeyDescription OrElse columnName = CTGColumnKeyFormula OrElse columnName = CTGColumnKeyType Then
            e.Appearance.BackColor = Color.LightGray
        End If
    End Sub

    ''' <summary>
    ''' Creates a constraint with AddNewConstraint and keeps it in m_TempNewConstraint.
    ''' ConstraintsDialogClosed adds it to m_Constraints only when the constraints dialog is not
    ''' cancelled, and drops it otherwise.
    ''' </summary>
    Private Sub DXButtonAddConstraint_Click(ByVal s As Object, ByVal e As System.EventArgs) Handles DXButtonAddConstraint.Click
        m_TempNewConstraint = m_Constraints.AddNewConstraint()
        RaiseEvent DisplayConstraintsDialog(m_TempNewConstraint, DXCheckEfficientFrontier.Checked)
    End Sub

    ''' <summary>
    ''' Opens the focused constraint for editing; an invalid focused handle, as in an empty grid,
    ''' does nothing. The constraint passed is the live object in m_Constraints, and
    ''' ConstraintsDialogClosed refreshes the grid unless the dialog was cancelled.
    ''' </summary>
    Private Sub DXButtonEditEditConstraint_Click(ByVal s As Object, ByVal e As System.EventArgs) Handles DXButtonEditConstraint.Click
        Dim index As Integer = 1
        Dim rowHandle As Integer = Me.DXGridViewConstraints.FocusedRowHandle

        If Me.DXGridViewConstraints.IsValidRowHandle(rowHandle) Then
            index = Me.DXGridViewConstraints.ViewRowHandleToDataSourceIndex(rowHandle)
            Dim constraint As OptConstraintInMemory = DirectCast(m_Constraints(index), OptConstraintInMemory)
            RaiseEvent DisplayConstraintsDialog(constraint, DXCheckEfficientFrontier.Checked)
        End If
    End Sub

    ''' <summary>
    ''' Deletes every selected constraint after one confirmation. Handles that are not valid rows
    ''' are filtered out, and an empty selection before or after filtering shows an error. Indices
    ''' are removed from highest to lowest, for example 4 and then 1, so earlier removals do not
    ''' shift the ones still pending.
    ''' </summary>
    Private Sub DXButtonEditDeleteConstraint_Click(ByVal s As Object, ByVal e As System.EventArgs) Handles DXButtonDeleteConstraint.Click
        Dim selection() As Integer = Me.DXGridViewConstraints.GetSelectedRows()

        If selection.Count = 0 Then
            m_EvolverContext.DisplayFormError(Me, Localizer.Message("SelectConstraintBeforeDeleting"))
            Exit Sub
        End If
        'Filter out any distinct group row selections as they are not meaningful to this control
        selection = selection.Where(Function(x) DXGridViewConstraints.IsValidRowHandle(x) = True).ToArray()

        If selection.Count = 0 Then
            m_EvolverContext.DisplayFormError(Me, Localizer.Message("SelectConstraintBeforeDeleting"))
            Exit Sub
        End If

        'Delete from the highest data source index down so as not to screw up the indices in the process
        Dim prompt As String
        If selection.Count > 1 Then
            prompt = Localizer.Message("QueryDeleteConstraints")
        Else
            prompt = Localizer.Message("QueryDeleteConstraint")
        End If

        If m_EvolverContext.DisplayFormYesNoQuery(Me, prompt) Then
            For Each index As Integer In selection.Select(Function(x) Me.DXGridViewConstraints.ViewRowHandleToDataSourceIndex(x)).OrderByDescending(Function(x) x)
                m_Constraints.Remove(index)
            Next
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Checks run in a fixed order and stop at the first failure: the target value (only if
    ''' visible), the cell to optimize, each adjustable range, at least one enabled range, then
    ''' warnings the user can override, constraints with deleted references, and finally that at
    ''' most one enabled constraint is used for efficient frontier. Having zero such constraints
    ''' passes.
    ''' </summary>
    Public Function ValidateDialog() As Boolean
        'If there are any validation errors then return right away. Otherwise display warnings
        If Me.PalTextTargetValue.Visible AndAlso Not Me.PalTextTargetValue.Manager.ValidateInteractive Then
            Return False
        End If

        If Not DirectCast(Me.ExcelTextCellToOptimize.Manager, DT.CoreUI.DisplayTextManager).ValidateInteractive Then
            Return False
        End If

        If Not ACGValidateAdjustableRanges() Then
            Return False
        End If

        ' Warnings are looked for only once the ranges are free of errors and at least one is
        ' enabled. Answering No to a warning fails validation.
        If Not ACGCheckIfThereAreEnabledRanges() Then
            Return False
        Else
            If Not ACGAdjustableRanges_Warn() Then
                Return False
            End If
        End If

        If Not ConstraintsGridValidation() Then
            Return False
        End If

        ' OfType skips any item that is not an OptConstraint before counting.
        Dim linqQuery As IQueryable(Of OptConstraint) = m_Constraints.AsQueryable().OfType(Of OptConstraint)()

        Dim eFCount As Integer = linqQuery.Count(Function(x) (x.UseForEfficientFrontier And x.Enabled))
        If eFCount > 1 Then
            m_EvolverContext.DisplayFormError(Me, Localizer.Message("ExactlyOneConstraintMustContainEfficientFrontierAnalysisSettings"), Me.DXGridConstraints)
            Return False
        End If

        Return True
    End Function


    ''' <summary>
    ''' Fails when there are no groups at all, or when no range in any group is enabled. The second
    ''' error is shown against the enabled column of the first row.
    ''' </summary>
    Private Function ACGCheckIfThereAreEnabledRanges() As Boolean
        Dim msg As String = ""

        If (m_AdjustableCellGroups.Count = 0) Then
            msg = Localizer.Message("NoAdjustableCellsSpecified")
            m_EvolverContext.DisplayFormError(Me, msg)
            Return False
        End If

        If (Not m_AdjustableCellGroups.ThereAreEnabledRanges()) Then
            msg = Localizer.Message("NoAdjustableCellsEnabled")
            m_ACGMinManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyEnabled, 0)
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Validates every range in grid order, keeping a running flattened index so that errors land
    ''' on the right row; with groups of 2 and 3 ranges, for example, the first range of the second
    ''' group has index 2. Validation stops at the first failing range.
    ''' </summary>
    Private Function ACGValidateAdjustableRanges() As Boolean
        Dim ACGGlobalRangeIndex As Integer = -1
        Dim ACGRangeList As New Dictionary(Of Integer, String)

        For Each group As OptAdjustableCellGroupInMemory In m_AdjustableCellGroups
            For Each range As OptAdjustableCellRangeInMemory In group.AdjustableCellRanges
                ACGGlobalRangeIndex += 1

                If ACGRange_Validate(group, range, ACGGlobalRangeIndex) = False Then
                    Return False
                End If

                'Check whether the given range overlaps with any other range that has been encountered so far
                If ACGRangeList.Where(Function(x) XLUtil.XLRange.Overlap(XLUtil.XLRange.FromDialogDisplayString(range.DisplayTextRange, m_EvolverContext.ExcelApplication), XLUtil.XLRange.FromDialogDisplayString(x.Value, m_EvolverContext.ExcelApplication))).Count > 0 Then
                    ' Each range is compared with every earlier accepted range, so an overlap is
                    ' always reported on the later of the two. A range is recorded only after it
                    ' passes both checks.
                    m_ACGRangeManager.DisplayError_GridItem(Localizer.Message("OverlapingRangesNotSupported"), Me.DXGridViewAdjustableCells, ACGColumnKeyAdjustableCells, ACGGlobalRangeIndex)
                    Return False
                End If
                ACGRangeList.Add(ACGGlobalRangeIndex, range.DisplayTextRange)
            Next
        Next
        Return True
    End Function

    ''' <summary>
    ''' Checks one range. The cells text must be a valid range in every group. Recipe and budget
    ''' groups also need: valid minimum and maximum entries; range-based bounds with the same cell
    ''' count as the adjustable cells and no overlap with them; no excluded minimum combined with a
    ''' discrete step; consistent numeric bounds; and a discrete step that allows at least two
    ''' values without too many steps.
    ''' </summary>
    Private Function ACGRange_Validate(ByVal p_Group As OptAdjustableCellGroupInMemory, ByVal p_Range As OptAdjustableCellRangeInMemory, ByVal p_GlobalIndex As Integer) As Boolean
        Dim msg As String = ""
        Dim min As Double = Double.NaN
        Dim max As Double = Double.NaN

        ' The texts are converted to Excel ranges up front. A Nothing result for the minimum or
        ' maximum skips the range-based checks below for that bound.
        Dim adjcellsWb As Microsoft.Office.Interop.Excel.Range = XLUtil.XLRange.FromDialogDisplayString(p_Range.DisplayTextRange, DirectCast(m_EvolverContext, XLUtil.AddinContext).ExcelApplication)
        Dim minWb As Microsoft.Office.Interop.Excel.Range = XLUtil.XLRange.FromDialogDisplayString(p_Range.DisplayTextMin, DirectCast(m_EvolverContext, XLUtil.AddinContext).ExcelApplication)
        Dim maxWb As Microsoft.Office.Interop.Excel.Range = XLUtil.XLRange.FromDialogDisplayString(p_Range.DisplayTextMax, DirectCast(m_EvolverContext, XLUtil.AddinContext).ExcelApplication)

        If Not m_ACGRangeManager.ValidateInteractive_GridItem(Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyAdjustableCells), Me.DXGridViewAdjustableCells, ACGColumnKeyAdjustableCells, p_GlobalIndex) Then
            Return False
        End If

        If p_Group.SolvingMethod = OptimizerSolvingMethod.Recipe OrElse p_Group.SolvingMethod = OptimizerSolvingMethod.Budget Then

            If Not m_ACGMinManager.ValidateInteractive_GridItem(Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyMinimum), Me.DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex) Then
                Return False
            End If

            If Not m_ACGMaxManager.ValidateInteractive_GridItem(Localizer.GridColumnHeader(Me.DXGridAdjustableCells, ACGColumnKeyMaximum), Me.DXGridViewAdjustableCells, ACGColumnKeyMaximum, p_GlobalIndex) Then
                Return False
            End If

            ' A bound given as a range needs one cell per adjustable cell, so five adjustable
            ' cells need a five-cell minimum range. The bound range must also share no cells with
            ' the adjustable cells.
            If minWb IsNot Nothing Then
                If CDbl(minWb.Cells.CountLarge) <> CDbl(adjcellsWb.Cells.CountLarge) Then
                    msg = Localizer.Message("MinimumRangeCellCount")
                    m_ACGMinManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex)
                    Return False
                End If
                If XLUtil.XLRange.Overlap(minWb, adjcellsWb) Then
                    msg = Localizer.Message("MinCellCannotBeAdjustable")
                    m_ACGMinManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex)
                    Return False
                End If
            End If

            If maxWb IsNot Nothing Then
                If CDbl(maxWb.Cells.CountLarge) <> CDbl(adjcellsWb.Cells.CountLarge) Then
                    msg = Localizer.Message("MaximumRangeCellCount")
                    m_ACGMaxManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyMaximum, p_GlobalIndex)
                    Return False
                End If

                If XLUtil.XLRange.Overlap(maxWb, adjcellsWb) Then
                    msg = Localizer.Message("MaxCellCannotBeAdjustable")
                    m_ACGMaxManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyMaximum, p_GlobalIndex)
                    Return False
                End If
            End If

            ' A discrete step combined with an excluded minimum is rejected, and the error is
            ' shown on the minimum operator column.
            If (p_Range.DiscreteStepSize > 0) AndAlso (p_Range.ExcludeMinValue = True) Then
                msg = Localizer.Message("AdjustableCellsAndSharpOperators")
                m_ACGRangeManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyExcludeMinimum, p_GlobalIndex)
                Return False
            End If

            ' If either text does not convert to a double, the exception is ignored and that bound
            ' stays NaN, which skips every numeric comparison below.
            Try
                min = m_ACGMinManager.DisplayTextToDouble(p_Range.DisplayTextMin)
                max = m_ACGMaxManager.DisplayTextToDouble(p_Range.DisplayTextMax)
            Catch ex As Exception
            End Try
            ' min must not exceed max, and when either bound is excluded they must also differ.
            ' For example, min 5 and max 5 pass with '<=' on both sides but fail if either side is
            ' '<'.
            If (Not Double.IsNaN(min) AndAlso Not Double.IsNaN(max)) Then
                If (min > max) Then
                    msg = Localizer.Message("MinLessOrEqualMax")
                    m_ACGMinManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex)
                    Return False
                ElseIf (p_Range.ExcludeMinValue = True) OrElse (p_Range.ExcludeMaxValue = True) Then
                    If (min >= max) Then
                        msg = Localizer.Message("MinLessThanMax")
                        m_ACGMinManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex)
                        Return False
                    End If
                End If

                ' A discrete step must leave room for a second value. With min 0, step 3 and max
                ' 3, the range passes with an included maximum (0 + 3 <= 3) but fails with an
                ' excluded one (0 + 3 < 3 is false).
                If p_Range.DiscreteStepSize > 0 Then
                    Dim minIsFeasible As Boolean
                    If (p_Range.ExcludeMaxValue = True) Then
                        minIsFeasible = ((min + p_Range.DiscreteStepSize) < max)
                    Else
                        minIsFeasible = ((min + p_Range.DiscreteStepSize) <= max)
                    End If
                    If (Not minIsFeasible) Then
                        msg = Localizer.Message("DiscreteCellsAtLeastTwoValues")
                        m_ACGMinManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyValues, p_GlobalIndex)
                        Return False
                    End If

                    ' The step-count limit is decided by
                    ' OptUtilsGeneral.DiscreteVariable_ThereAreTooManySteps; the error is shown on
                    ' the values column.
                    If OptUtilsGeneral.DiscreteVariable_ThereAreTooManySteps(min, max, p_Range.DiscreteStepSize) Then
                        msg = Localizer.Message("TooManyStepsInDiscreteVariable")
                        m_ACGMinManager.DisplayError_GridItem(msg, Me.DXGridViewAdjustableCells, ACGColumnKeyValues, p_GlobalIndex)
                        Return False
                    End If
                End If
            End If
        End If

        Return True
    End Function

    ''' <summary>
    ''' Looks for the first range with a warning in grid order, focuses the offending cell and asks
    ''' whether to save anyway. The user's answer becomes the result, and no further ranges are
    ''' checked. Returns True when no range has a warning.
    ''' </summary>
    Private Function ACGAdjustableRanges_Warn() As Boolean
        Dim msg As String = Nothing
        Dim firstRangeWithWarningColumnName As String = ""
        Dim ACGGlobalRangeIndex As Integer = -1

        For Each group As OptAdjustableCellGroupInMemory In m_AdjustableCellGroups
            For Each range As OptAdjustableCellRangeInMemory In group.AdjustableCellRanges
                ACGGlobalRangeIndex += 1

                ' Defaults the column to focus to the cells column; ACGRange_GetWarning overwrites
                ' it by reference when it finds a problem.
                If String.IsNullOrEmpty(firstRangeWithWarningColumnName) Then
                    firstRangeWithWarningColumnName = ACGColumnKeyAdjustableCells
                End If

                msg = ACGRange_GetWarning(group, range, ACGGlobalRangeIndex, firstRangeWithWarningColumnName)
                If msg IsNot Nothing Then
                    msg &= " " & Localizer.Message("SaveDespiteWarning")
                    DXGridUtil.SetFocusOnCell(Me.DXGridViewAdjustableCells, firstRangeWithWarningColumnName, ACGGlobalRangeIndex, False)
                    Return m_EvolverContext.DisplayFormYesNoQuery(Me, msg, Me.DXGridAdjustableCells)
                End If
            Next
        Next

        Return True
    End Function

    ''' <summary>
    ''' Returns the first warning message for a range, or Nothing. Every adjustable cell is checked
    ''' for being empty or holding a formula. For recipe and budget groups, the cells of a
    ''' range-based minimum and maximum are checked the same way. p_NameOfColumnToFocus is set to
    ''' the column where the problem was found.
    ''' </summary>
    Private Function ACGRange_GetWarning(ByVal p_Group As OptAdjustableCellGroupInMemory, ByVal p_Range As OptAdjustableCellRangeInMemory, ByVal p_GlobalIndex As Integer, ByRef p_NameOfColumnToFocus As String) As String
        Dim rangeEx As Microsoft.Office.Interop.Excel.Range = XLUtil.XLRange.FromDialogDisplayString(p_Range.DisplayTextRange, DirectCast(m_EvolverContext, XLUtil.AddinContext).ExcelApplication)
        Dim minimumRange As Microsoft.Office.Interop.Excel.Range = XLUtil.XLRange.FromDialogDisplayString(p_Range.DisplayTextMin, DirectCast(m_EvolverContext, XLUtil.AddinContext).ExcelApplication)
        Dim maximumRange As Microsoft.Office.Interop.Excel.Range = XLUtil.XLRange.FromDialogDisplayString(p_Range.DisplayTextMax, DirectCast(m_EvolverContext, XLUtil.AddinContext).ExcelApplication)
        ' Cells are checked one at a time, and the first empty or formula cell ends the scan. A
        ' range whose second cell is empty therefore reports the empty cell even if a later cell
        ' holds a formula.
        For Each cell As Microsoft.Office.Interop.Excel.Range In rangeEx.Cells
            If XLUtil.XLRange.IsEmpty(cell) Then
                p_NameOfColumnToFocus = ACGColumnKeyAdjustableCells
                Return Localizer.Message("EmptyCellInRangeColumn")
            End If
            If cell.HasFormula Then
                p_NameOfColumnToFocus = ACGColumnKeyAdjustableCells
                Return Localizer.Message("CellWithFormulaInRangeColumn")
            End If
        Next

        ' Bound cells are checked only for recipe and budget groups, the same groups for which the
        ' grid shows and validates bounds.
        If p_Group.SolvingMethod = OptimizerSolvingMethod.Budget OrElse p_Group.SolvingMethod = OptimizerSolvingMethod.Recipe Then
            If minimumRange IsNot Nothing Then
                For Each cell As Microsoft.Office.Interop.Excel.Range In minimumRange.Cells
                    If XLUtil.XLRange.IsEmpty(cell) Then
                        p_NameOfColumnToFocus = ACGColumnKeyMinimum
                        Return Localizer.Message("EmptyCellInMinColumn")
                    End If
                    If cell.HasFormula Then
                        p_NameOfColumnToFocus = ACGColumnKeyMinimum
                        Return Localizer.Message("CellWithFormulaInMinColumn")
                    End If
                Next
            End If

            If maximumRange IsNot Nothing Then
                For Each cell As Microsoft.Office.Interop.Excel.Range In maximumRange.Cells
                    If XLUtil.XLRange.IsEmpty(cell) Then
                        p_NameOfColumnToFocus = ACGColumnKeyMaximum
                        Return Localizer.Message("EmptyCellInMaxColumn")
                    End If
                    If cell.HasFormula Then
                        p_NameOfColumnToFocus = ACGColumnKeyMaximum
                        Return Localizer.Message("CellWithFormulaInMaxColumn")
                    End If
                Next
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Returns False and shows one message when any constraint refers to a deleted range.
    ''' Simple-entry constraints check their constrained, left and right ranges; other entry modes
    ''' check the formula for missing references. The loop stops at the first bad constraint.
    ''' </summary>
    Private Function ConstraintsGridValidation() As Boolean
        Dim isValid As Boolean = True

        For Each constraint As OptConstraintInMemory In m_Constraints
            If constraint.EntryMode = OptimizerConstraintEntryMode.Simple Then
                If constraint.SimpleEntry_ConstrainedRange_GotDeleted Then
                    isValid = False
                    Exit For
                End If

                If constraint.SimpleEntry_LeftRange_GotDeleted Then
                    isValid = False
                    Exit For
                End If

                If constraint.SimpleEntry_RightRange_GotDeleted Then
                    isValid = False
                    Exit For
                End If
            Else
                If constraint.Formula_HasMissingReference Then
                    isValid = False
                    Exit For
                End If
            End If
        Next

        ' The message is shown once, however many constraints are affected, because the loop stops
        ' at the first one found.
        If Not isValid Then
            m_EvolverContext.DisplayFormMessage(Me, Localizer.Message("ConstraintWithDeletedRange"))
        End If

        Return isValid
    End Function

    ''' <summary>
    ''' The base click runs first. This method sets DialogResult to OK only after ValidateDialog
    ''' passes, and runs StoreTelemetryRecords only in that case.
    ''' </summary>
    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnOKClick(sender, e)
        If Me.ValidateDialog() Then
            StoreTelemetryRecords()
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Opens the range selector for the cell to optimize by handing the box's own text manager to
    ''' the host in place of a callback method.
    ''' </summary>
    Private Sub ExcelTextCellToOptimize_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExcelTextCellToOptimize.Click
        Dim prompt As String = Localizer.Message("SelectCellToOptimize")

        Dim args As New Galvator.DT.XLUtil.ExcelRangeSelectorEventArgs(m_EvolverContext, Me.ExcelTextCellToOptimize.Manager, prompt, True, "", Nothing, Nothing)
        RaiseEvent DisplayExcelRangeSelector(args)
    End Sub

    ''' <summary>
    ''' The host collects the new group's settings and first range and answers through
    ''' AdjustableGroupAdded.
    ''' </summary>
    Private Sub DXDropDownButtonAdvanced_New(ByVal sender As Object, ByVal e As System.EventArgs)
        RaiseEvent AddAdjustableGroup()
    End Sub

    ''' <summary>
    ''' Edits the smallest-index group among the selected rows, and shows a message when nothing is
    ''' selected. The group is passed as the live object from m_AdjustableCellGroups.
    ''' </summary>
    Private Sub DXDropDownButtonAdvanced_Edit(ByVal sender As Object, ByVal e As System.EventArgs)
        'Get the group that is being edited
        Dim group As OptAdjustableCellGroup = ACGGetFirstSelectedGroupBasedOnAllSelectedRows()
        If group Is Nothing Then
            m_EvolverContext.DisplayFormMessage(Me, Localizer.Message("FirstSelectGroupToBeEdited"))
            Exit Sub
        End If

        RaiseEvent DisplayGroupSettingsDialog(group)
    End Sub

    ''' <summary>
    ''' Only a confirmed settings dialog refreshes the grid, which picks up changed group headers
    ''' and column visibility.
    ''' </summary>
    Public Sub GroupSettingsDialogClosed(ByVal p_Cancelled As Boolean) Implements Galvator.Evolver.MainUI.IOptimizationModelDialog.GroupSettingsDialogClosed
        If p_Cancelled = False Then
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Completes the add/edit round trip started by the constraint buttons. A pending new
    ''' constraint is added on confirm and dropped on cancel; for an edit, confirming only refreshes
    ''' the grid.
    ''' </summary>
    Public Sub ConstraintsDialogClosed(ByVal p_Cancelled As Boolean) Implements Galvator.Evolver.MainUI.IOptimizationModelDialog.ConstraintsDialogClosed
        If p_Cancelled = False Then
            If m_TempNewConstraint IsNot Nothing Then
                m_Constraints.Add(m_TempNewConstraint)
                m_TempNewConstraint = Nothing
            End If

            UpdateDialog()
        Else
            m_TempNewConstraint = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Creates a group with the settings of p_Group and adds p_FirstRange to it with the same
    ''' defaults the Add button's callback uses. p_Group itself is not stored; only its settings are
    ''' passed on. The new range gets display text before UpdateDialog adds its row.
    ''' </summary>
    Public Sub AdjustableGroupAdded(ByVal p_Group As OptAdjustableCellGroupInMemory, ByVal p_FirstRange As Excel.Range) Implements Galvator.Evolver.MainUI.IOptimizationModelDialog.AdjustableGroupAdded
        Dim range As OptAdjustableCellRangeInMemory = DirectCast(m_AdjustableCellGroups.Add(p_Group.SolvingMethod, p_Group.Description, p_Group.NumTimeBlocks, p_Group.ConstraintRange, p_Group.GroupNameRange, p_Group.AllGroupsMustBeUsed).AdjustableCellRanges.Add(p_FirstRange, 0.0, Nothing, 0.0, Nothing, False, False, False, 0.0), OptAdjustableCellRangeInMemory)
        range.SetDisplayText(m_ACGMinManager, m_ACGRangeManager, m_ACGMaxManager)
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Handles both analysis checkboxes. Changes are ignored while the dialog sets the boxes
    ''' itself. Otherwise, the constraints are switched according to the efficient-frontier
    ''' checkbox, and the grid is refreshed so the type column reflects the change.
    ''' </summary>
    Private Sub ChangeOptimizationMethod(ByVal s As Object, ByVal e As System.EventArgs) Handles DXCheckStandard.CheckedChanged, DXCheckEfficientFrontier.CheckedChanged

        If m_PreventEvents Then
            Exit Sub
        End If

        m_Constraints.SwitchEFStandard(Me.DXCheckEfficientFrontier.Checked)
        UpdateDialog()

    End Sub

    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As System.EventArgs)
        m_EvolverContext.DisplayHelp(m_HelpContext)
    End Sub

    ''' <summary>
    ''' Entering the adjustable cells grid switches the help topic, and leaving it restores the
    ''' model topic.
    ''' </summary>
    Public Sub DXGridAdjustableCells_Enter(ByVal s As Object, ByVal e As System.EventArgs) Handles DXGridAdjustableCells.Enter
        m_HelpContext = HelpContext.AdjustableCellGroupsAreaP1
    End Sub

    Public Sub DXGridAdjustableCells_Leave(ByVal s As Object, ByVal e As System.EventArgs) Handles DXGridAdjustableCells.Leave
        m_HelpContext = HelpContext.Model
    End Sub

    ''' <summary>
    ''' Lets a single click toggle a checkbox cell in either grid. The clicked cell is focused and
    ''' its boolean flipped directly, which then goes through the grid's unbound set path. Only
    ''' editors whose type is exactly RepositoryItemCheckEdit qualify.
    ''' </summary>
    Private Sub DXGridView_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles DXGridViewAdjustableCells.MouseDown, DXGridViewConstraints.MouseDown
        Dim view As DevExpress.XtraGrid.Views.Grid.GridView = DirectCast(sender, DevExpress.XtraGrid.Views.Grid.GridView)
        Dim hinfo As DevExpress.XtraGrid.Views.Grid.ViewInfo.GridHitInfo = view.CalcHitInfo(e.Location)
        If hinfo.InRowCell AndAlso hinfo.Column.RealColumnEdit.GetType() = GetType(DevExpress.XtraEditors.Repository.RepositoryItemCheckEdit) Then
            view.FocusedColumn = hinfo.Column
            view.FocusedRowHandle = hinfo.RowHandle
            Dim value As Boolean = DirectCast(view.GetFocusedRowCellValue(view.FocusedColumn), Boolean)
            view.SetFocusedRowCellValue(view.FocusedColumn, Not value)
        End If
    End Sub

    ''' <summary>
    ''' Maps the combo's SelectedIndex to a goal, following the item order from
    ''' InitializeOptimizationGroup. With no selection or any other index, the getter returns
    ''' Minimize. The setter leaves the selection unchanged for a goal outside the three.
    ''' </summary>
    Private Property PalComboGoalType_Value As OptimizerGoalType
        Get
            Dim selectedValue As OptimizerGoalType = OptimizerGoalType.Minimize

            Select Case Me.PalComboGoalType.SelectedIndex
                Case 0
                    selectedValue = OptimizerGoalType.Maximize
                Case 1
                    selectedValue = OptimizerGoalType.Minimize
                Case 2
                    selectedValue = OptimizerGoalType.TargetValue
            End Select
            Return selectedValue
        End Get
        Set(ByVal value As OptimizerGoalType)
            Dim selectedValue As OptimizerGoalType = value

            Select Case selectedValue
                Case OptimizerGoalType.Maximize
                    Me.PalComboGoalType.SelectedIndex = 0
                Case OptimizerGoalType.Minimize
                    Me.PalComboGoalType.SelectedIndex = 1
                Case OptimizerGoalType.TargetValue
                    Me.PalComboGoalType.SelectedIndex = 2
            End Select
        End Set
    End Property


    ''' <summary>
    ''' Only the Standard checkbox is read, so any state other than Standard checked counts as
    ''' efficient frontier. The setter checks exactly one box for Standard or EfficientFrontier, and
    ''' clears both for any other value.
    ''' </summary>
    Private Property DisplayedAnalysisType As OptimizerAnalysisType
        Get
            If Me.DXCheckStandard.Checked Then
                Return OptimizerAnalysisType.Standard
            Else
                Return OptimizerAnalysisType.EfficientFrontier
            End If
        End Get
        Set(ByVal value As OptimizerAnalysisType)
            Me.DXCheckStandard.Checked = (value = OptimizerAnalysisType.Standard)
            Me.DXCheckEfficientFrontier.Checked = (value = OptimizerAnalysisType.EfficientFrontier)
        End Set
    End Property

    ''' <summary>
    ''' The menu is cleared and rebuilt each time it opens, so the Edit item's enabled state follows
    ''' the current group count: it is disabled when there are no groups, while New is always
    ''' enabled.
    ''' </summary>
    Private Sub DXDropDownButtonAdvanced_ShowDropDownControl(ByVal sender As System.Object, ByVal e As DevExpress.XtraEditors.ShowDropDownControlEventArgs) Handles DXDropDownButtonAdvanced.ShowDropDownControl
        Dim popupMenu As DevExpress.XtraBars.PopupMenu = DirectCast(e.DropDownControl, DevExpress.XtraBars.PopupMenu)
        popupMenu.ItemLinks.Clear()

        DXPopupMenuUtil.AddBarHeaderItem(popupMenu.ItemLinks, Localizer.MenuItemText(Me.DXDropDownButtonAdvanced, "AdjustableGroups"), True, False, Nothing)

        DXPopupMenuUtil.AddBarButtonItem(popupMenu.ItemLinks, Localizer.MenuItemText(Me.DXDropDownButtonAdvanced, "Edit"), AddressOf DXDropDownButtonAdvanced_Edit, m_AdjustableCellGroups.Count > 0, False, Nothing, Nothing)
        DXPopupMenuUtil.AddBarButtonItem(popupMenu.ItemLinks, Localizer.MenuItemText(Me.DXDropDownButtonAdvanced, "New"), AddressOf DXDropDownButtonAdvanced_New, True, False, Nothing, Nothing)
    End Sub

    ''' <summary>
    ''' Shows or hides one adjustable cells column. When showing it, the VisibleIndex stored by
    ''' ACGridApplyCustomizations is restored, so the columns keep their original order.
    ''' </summary>
    Private Sub ACG_ShowHideColumns(ByVal p_ColumnKey As String, ByVal p_IsColumnVisible As Boolean)
        With Me.DXGridViewAdjustableCells.Columns(p_ColumnKey)
            .Visible = p_IsColumnVisible

            If p_IsColumnVisible Then
                .VisibleIndex = m_ACGColumnsVisibleIndex(p_ColumnKey)
            End If
        End With
    End Sub

    Private Sub StoreTelemetryRecords()

    End Sub

End Class
