' Sets up the optimization-model dialog, loads an OptModel into its controls and writes the user's
' edits back into a model. The constructor localizes captions, fills the goal and statistic
' combos, configures the numeric and Excel-range fields, binds an UnboundSource to each grid, and
' only then hooks the combo change handlers. SetDialogState builds in-memory working copies of the
' adjustable cell groups and constraints and fills the controls. GetDialogState reads the controls
' and copies the working collections into the passed model. The shared m_PreventEvents flag stops
' UpdateDialog from running while code, not the user, is writing to the controls.
Imports System.ComponentModel
Imports System.Windows.Forms
Imports DevExpress.XtraEditors
Imports DevExpress.XtraEditors.Controls
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil.DataTypes

Partial Public Class OptimizationModelDialog
    Inherits GalvatorDialog

    '------------------------------------------------------------------------
    ' Controls
    '------------------------------------------------------------------------

    '------------------------------------------------------------------------
    ' Privates
    '------------------------------------------------------------------------
    Private m_ACGColumnsVisibleIndex As New System.Collections.Generic.Dictionary(Of String, Integer)

    'Constraints that are open for editing

    'used in Excel Text Handling to remember which Range needs to be updated

    'context sensitive help
    Private m_HelpContext As HelpContext = HelpContext.OptimizationModelDialog

#Region " Initialization "
    Public Sub New(ByVal p_Context As RiskContext)
        MyBase.New(p_Context)
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Raised for the whole setup and cleared in the Finally, so it is reset even if a setup
        ' step throws.
        m_PreventEvents = True
        Try

            Me.m_RiskContext = p_Context

            'Localizable Strings (Setting Default Values)
            Me.Localizer.SetWindowCaption(Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.PalGroupOptimization, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXLabelGoalType, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXLabelCellToOptimize, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXLabelStatisticToOptimize, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXCheckStandard, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXCheckEfficientFrontier, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXButtonRangeAdd, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXButtonRangeDelete, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXDropDownButtonAdvanced, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXButtonAddConstraint, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXButtonEditConstraint, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXButtonDeleteConstraint, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.PalTLPLabelAdjustableCellRanges, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.PalTLPLabelConstraints, Nothing, Nothing, Nothing, Nothing, Nothing)
            Me.Localizer.SetControlText(Me.DXLabelAnalysisType, Nothing, Nothing, Nothing, Nothing, Nothing)

            'Initialize the various groups
            Me.InitializeOptimizationGroup()

            'Add an empty context menu to the dropdown to get the arrow
            'context menu will be populated later
            Me.DXDropDownButtonAdvanced.DropDownControl = New DevExpress.XtraBars.PopupMenu(Me.BarManager)

            ACGridApplyCustomizations()

            'Bind an unbound source to the grid
            Me.DXGridAdjustableCells.DataSource = New DevExpress.Data.UnboundSource

            CTGGridApllyCustomizations()

            'Bind an unbound source to the grid
            Me.DXGridConstraints.DataSource = New DevExpress.Data.UnboundSource

            ' Handlers are attached last, so filling the combo items earlier in the constructor
            ' cannot fire UpdateDialog.
            MakeControlsUpdateDialog()
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Only the goal type and statistic combos trigger a refresh, because only they change which
    ''' parameter fields are visible.
    ''' </summary>
    Private Sub MakeControlsUpdateDialog()
        AddHandler PalComboGoalType.TextChanged, AddressOf UpdateDialogIfPossible
        AddHandler PalComboStatisticToOptimize.TextChanged, AddressOf UpdateDialogIfPossible
    End Sub

    ''' <summary>
    ''' Goal items are added as Maximize, Minimize, TargetValue, and statistic items as Value
    ''' followed by every statistic from Mean to Target.
    ''' </summary>
    Private Sub InitializeOptimizationGroup()
        Dim l_Items As ComboBoxItemCollection
        'PalComboGoalType
        l_Items = Me.PalComboGoalType.Properties.Items
        l_Items.Add(OptUtilsGeneral.GoalTypeToDisplayString(Me.m_RiskContext, OptimizerGoalType.Maximize))
        l_Items.Add(OptUtilsGeneral.GoalTypeToDisplayString(Me.m_RiskContext, OptimizerGoalType.Minimize))
        l_Items.Add(OptUtilsGeneral.GoalTypeToDisplayString(Me.m_RiskContext, OptimizerGoalType.TargetValue))
        ' The target value field takes its label from the TargetValue display string and is
        ' bounded by the VB6 infinities, so any finite value passes the range check.
        Me.PalTextTargetValue.Manager().ConfigureDoubleField(Me.m_RiskContext, OptUtilsGeneral.GoalTypeToDisplayString(Me.m_RiskContext, OptimizerGoalType.TargetValue), 0, DoubleUtil.VB6NegativeInfinity, DoubleUtil.VB6PositiveInfinity, True, True, Double.NaN, Double.NaN)

        Me.ExcelTextCellToOptimize.Manager().ConfigureForExcelRangeSupport(Me.m_RiskContext, Me.DXLabelCellToOptimize, True, False, False, True, 1, 1, False, True)

        'PalComboStatisticToOptimize
        l_Items = Me.PalComboStatisticToOptimize.Properties.Items
        l_Items.Add(OptUtilsGeneral.StatisticToDisplayString(Me.m_RiskContext, OptimizerStatistic.Value))
        ' The loop steps through the integer values of OptimizerStatistic from Mean to Target, so
        ' each enum member in that span gets an item. Value is added separately above, so it sits
        ' first in the list.
        For lp_Stat As Integer = OptimizerStatistic.Mean To OptimizerStatistic.Target
            l_Items.Add(OptUtilsGeneral.StatisticToDisplayString(Me.m_RiskContext, lp_Stat))
        Next

        ' Moves the X value field into row 2 of the optimization layout panel at runtime.
        Me.TLPanelOptimization.SetRow(Me.PalTextXValue, 2)
        Me.PalTextXValue.Manager.ConfigureDoubleField(Me.m_RiskContext, OptUtilsGeneral.StatisticToDisplayString(Me.m_RiskContext, OptimizerStatistic.Target), 0, DoubleUtil.VB6NegativeInfinity, DoubleUtil.VB6PositiveInfinity, True, True, Double.NaN, Double.NaN)

        ' The P value is bounded to 0 through 1, the range of a percentile fraction;
        ' SetDialogState's default of 0.5 lies inside it.
        Me.PalTextPValue.Manager.ConfigureDoubleField(Me.m_RiskContext, OptUtilsGeneral.StatisticToDisplayString(Me.m_RiskContext, OptimizerStatistic.Percentile), 1, 0, 1, True, True, Double.NaN, Double.NaN) 'min value of P Value is zero
    End Sub

    Public Sub SetDialogState(ByVal p_OptimizationModel As OptModel) Implements MainUI.IOptimizationModelDialog.SetDialogState
        ' The dialog edits a fresh in-memory copy of the groups. The caller's model only receives
        ' the changes when GetDialogState copies them back.
        m_AdjustableCellGroups = New OptAdjustableCellGroupsInMemory(Nothing)
        CType(m_AdjustableCellGroups, OptAdjustableCellGroups).CopyFrom(p_OptimizationModel.AdjustableCellGroups)

        ' Then we update the display strings.
        Dim l_Model As OptModelInMemory
        ' Each range gets its grid text from the min, range and max managers, so the grid shows
        ' current values before the user edits them.
        For Each lp_ACG As OptAdjustableCellGroupInMemory In m_AdjustableCellGroups
            For Each lp_ACR As OptAdjustableCellRangeInMemory In CType(lp_ACG, OptAdjustableCellGroup).AdjustableCellRanges
                lp_ACR.SetDisplayText(m_ACGMinManager, m_ACGRangeManager, m_ACGMaxManager)
            Next lp_ACR
        Next lp_ACG

        ' next we get the constraints
        l_Model = TryCast(p_OptimizationModel, OptModelInMemory)
        ' An in-memory model's Constraints are used without a CopyFrom step. Any other model must
        ' be an OptModelInWorkbook, or the CType throws; its constraints are copied into a new
        ' in-memory model.
        If l_Model Is Nothing Then
            l_Model = New OptModelInMemory(CType(p_OptimizationModel, OptModelInWorkbook))
            CType(l_Model, OptModel).Constraints.CopyFrom(p_OptimizationModel.Constraints)
        End If
        m_Constraints = CType(CType(l_Model, OptModel).Constraints, OptConstraintsInMemory)
        ' Suppresses UpdateDialogIfPossible while the combos are written below; one UpdateDialog
        ' runs at the end instead.
        m_PreventEvents = True
        Try
            Me.PalComboGoalType_Value = p_OptimizationModel.Goal.GoalType
            Me.PalTextTargetValue.Manager.WriteDoubleToControl(p_OptimizationModel.Goal.TargetValue)
            If p_OptimizationModel.Goal.CellToOptimize Is Nothing Then
                'try picking up selected cell on workbook
                Dim l_XLRange As Microsoft.Office.Interop.Excel.Range
                l_XLRange = TryCast(m_RiskContext.ExcelApplication.Selection, Microsoft.Office.Interop.Excel.Range)
                ' Falls back to the workbook selection only if it is a Range of exactly one area
                ' and one cell. A selection such as A1:B2 has 4 cells and is ignored, and a
                ' non-range selection makes TryCast yield Nothing; either way the control is left
                ' unchanged.
                If (l_XLRange IsNot Nothing) AndAlso (l_XLRange.Areas.Count = 1) AndAlso (l_XLRange.Cells.Count = 1) Then
                    ExcelTextCellToOptimize.Manager.WriteRangeToControl(l_XLRange)
                End If
            Else
                ExcelTextCellToOptimize.Manager.WriteRangeToControl(p_OptimizationModel.Goal.CellToOptimize)
            End If
            Me.PalComboStatisticToOptimize_Value = p_OptimizationModel.Goal.StatisticToOptimize
            ' StatisticParameter serves both Percentile and Target. Each field receives it only
            ' when its own statistic is selected and otherwise gets a default. For example,
            ' Percentile with parameter 0.9 puts 0.9 in the P field and 0 in the X field.
            If p_OptimizationModel.Goal.StatisticToOptimize = OptimizerStatistic.Percentile Then
                PalTextPValue.Manager.WriteDoubleToControl(p_OptimizationModel.Goal.StatisticParameter)
            Else
                PalTextPValue.Manager.WriteDoubleToControl(0.5)
            End If
            ' For X|Op 
            If p_OptimizationModel.Goal.StatisticToOptimize = OptimizerStatistic.Target Then
                PalTextXValue.Manager.WriteDoubleToControl(p_OptimizationModel.Goal.StatisticParameter)
            Else
                PalTextXValue.Manager.WriteDoubleToControl(0)
            End If

            'About analysis type
            Me.DisplayedAnalysisType = p_OptimizationModel.AnalysisType
        Finally
            m_PreventEvents = False
        End Try
        ' Runs after the flag is cleared because the combo TextChanged events were suppressed
        ' above, so visibility and grids are refreshed here once.
        Me.UpdateDialog()
    End Sub

    ''' <summary>
    ''' TargetValue and StatisticParameter are written only when the goal type or statistic uses
    ''' them, so the model keeps its earlier values in the other cases. CellToOptimize is always
    ''' overwritten from the control.
    ''' </summary>
    Public Sub GetDialogState(ByVal p_OptimizationModel As OptModel) Implements MainUI.IOptimizationModelDialog.GetDialogState
        p_OptimizationModel.Goal.GoalType = Me.PalComboGoalType_Value
        If Me.PalComboGoalType_Value = OptimizerGoalType.TargetValue Then
            p_OptimizationModel.Goal.TargetValue = Me.PalTextTargetValue.Manager.ReadDoubleFromControl()
        End If
        p_OptimizationModel.Goal.CellToOptimize = Me.ExcelTextCellToOptimize.Manager.ReadRangeFromControl
        p_OptimizationModel.Goal.StatisticToOptimize = Me.PalComboStatisticToOptimize_Value
        If Me.PalComboStatisticToOptimize_Value = OptimizerStatistic.Percentile Then
            p_OptimizationModel.Goal.StatisticParameter = Me.PalTextPValue.Manager.ReadDoubleFromControl()
        End If
        If Me.PalComboStatisticToOptimize_Value = OptimizerStatistic.Target Then
            p_OptimizationModel.Goal.StatisticParameter = Me.PalTextXValue.Manager.ReadDoubleFromControl()
        End If

        'analysis type
        p_OptimizationModel.AnalysisType = Me.DisplayedAnalysisType

        ' We read the display strings and set the Adjustable Cell Group objects to them.
        For Each lp_ACG As OptAdjustableCellGroupInMemory In m_AdjustableCellGroups
            ' Grid text is parsed back into each range object first, so the CopyFrom calls below
            ' carry the user's edits.
            For Each lp_ACR As OptAdjustableCellRangeInMemory In CType(lp_ACG, OptAdjustableCellGroup).AdjustableCellRanges
                lp_ACR.ReadDisplayText(Me.m_RiskContext, m_ACGMinManager, m_ACGRangeManager, m_ACGMaxManager)
            Next lp_ACR
        Next lp_ACG

        ' Copies the working collections into the passed model, the only point where group and
        ' constraint edits reach it.
        p_OptimizationModel.AdjustableCellGroups.CopyFrom(CType(m_AdjustableCellGroups, OptAdjustableCellGroups))
        p_OptimizationModel.Constraints.CopyFrom(CType(m_Constraints, OptConstraints))
    End Sub

    ''' <summary>
    ''' Typically fired when the user changes information in the GoalType or statistic to optimize controls
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UpdateDialogIfPossible(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Ignores combo changes made by code while m_PreventEvents is set, such as in
        ' SetDialogState or inside UpdateDialog itself.
        If Not Me.m_PreventEvents Then
            Me.UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Sets the flag itself, so control changes during the grid refresh cannot re-enter through
    ''' UpdateDialogIfPossible. The Finally always clears it. It reads m_AdjustableCellGroups, which
    ''' SetDialogState assigns before its own call here.
    ''' </summary>
    Private Sub UpdateDialog()
        Try
            m_PreventEvents = True

            ' Goal type TargetValue shows the target field; statistic Percentile shows the P field
            ' and Target shows the X field. Any other statistic hides both.
            Me.PalTextTargetValue.Visible = (Me.PalComboGoalType_Value = OptimizerGoalType.TargetValue)
            Me.PalTextXValue.Visible = (Me.PalComboStatisticToOptimize_Value = OptimizerStatistic.Target)
            Me.PalTextPValue.Visible = (Me.PalComboStatisticToOptimize_Value = OptimizerStatistic.Percentile)
            'Disable delete if there is no item to delete
            Me.DXButtonRangeDelete.Enabled = (CType(Me.m_AdjustableCellGroups, OptAdjustableCellGroups).Count > 0)

            ' now update the various grids.
            ' -- adjustable cell grid
            UpdateDialog_ACGrid()

            ' -- constraint grid
            Me.UpdateDialog_ContraintsGrid()
        Finally
            m_PreventEvents = False
        End Try
    End Sub
#End Region

#Region "GRID - Adjustable Cell Grids"


    ''' <summary>
    ''' Sizes the adjustable cell grid to the range count and shows or hides the min/max/values
    ''' columns.
    ''' </summary>
    Private Sub UpdateDialog_ACGrid()

        Dim l_Grid As DevExpress.XtraGrid.GridControl = Me.DXGridAdjustableCells
        Dim l_GridCount As Integer = 0

        ' we update the number of rows displaye in the grid.
        l_GridCount = DirectCast(m_AdjustableCellGroups, OptAdjustableCellGroups).GetAdjustableRangeCount()
        ' Depends on the DataSource being the UnboundSource bound in the constructor; any other
        ' source makes TryCast return Nothing.
        TryCast(l_Grid.DataSource, DevExpress.Data.UnboundSource).SetRowCount(l_GridCount)

        ' we hide/show the min/max/values columns depending on what we have entered
        Dim l_DisplayMinMaxValue As Boolean = (DirectCast(Me.m_AdjustableCellGroups, OptAdjustableCellGroups).Count = 0) OrElse
                                              ((DirectCast(Me.m_AdjustableCellGroups, OptAdjustableCellGroups)).ThereAreRecipeOrBudgetGroups())
        ' The columns show when there are no groups or when ThereAreRecipeOrBudgetGroups is true.
        ' They are hidden only when groups exist and that check is false.
        ACG_ShowHideColumns(ACGColumnKeyMinimum, l_DisplayMinMaxValue)
        ACG_ShowHideColumns(ACGColumnKeyExcludeMinimum, l_DisplayMinMaxValue)
        ACG_ShowHideColumns(ACGColumnKeyExcludeMaximum, l_DisplayMinMaxValue)
        ACG_ShowHideColumns(ACGColumnKeyMaximum, l_DisplayMinMaxValue)
        ACG_ShowHideColumns(ACGColumnKeyValues, l_DisplayMinMaxValue)

        ' We make sure to refresh the grid.
        l_Grid.RefreshDataSource()
        l_Grid.Refresh()

    End Sub
#End Region

End Class
