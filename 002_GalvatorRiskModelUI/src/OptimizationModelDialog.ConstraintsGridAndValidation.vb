Imports DevExpress.Data
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid
Imports DevExpress.XtraGrid.Columns
Imports DevExpress.XtraGrid.Views.Base
Imports DevExpress.XtraGrid.Views.Grid
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class OptimizationModelDialog
    Inherits GalvatorDialog


#Region "GlobalMembers"

#End Region

#Region "Global Controls"

#End Region

#Region "Grid Controls - Adjustable Ranges"

#End Region

#Region "Grid Controls - Constraints"

#End Region

#Region "General Utilities"

#Region "Constraints Grid Utilities"

  Private Sub CTGGridApllyCustomizations()

    With DXGridViewConstraints

      DXGridUtil.ApplyGridViewDefaults(DXGridViewConstraints)

      .OptionsCustomization.AllowFilter = False
      .OptionsSelection.MultiSelectMode = GridMultiSelectMode.RowSelect
      .FocusRectStyle = DrawFocusRectStyle.RowFocus

      ' Columns are cleared after initialization and re-added between BeginUpdate and EndUpdate,
      ' so the grid redraws once with only these columns.
      .GridControl.ForceInitialize()
      .Columns.Clear()

      .GridControl.BeginUpdate()

      ' The Enabled column has no header text and a fixed narrow width.
      DXGridUtil.AddUnboundGridColumn(DXGridViewConstraints, CTGColumnKeyEnabled, "", UnboundColumnType.Boolean, ENABLED_COLUMN_WIDTH,
                                                             False, True, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False)
      DXGridUtil.AddUnboundGridColumn(DXGridViewConstraints, CTGColumnKeyDescription, Localizer.GridColumnHeader(DXGridConstraints, CTGColumnKeyDescription), UnboundColumnType.String, 0,
                                                             False, True, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False)


      DXGridUtil.AddUnboundGridColumn(DXGridViewConstraints, CTGColumnKeyFormula, Localizer.GridColumnHeader(DXGridConstraints, CTGColumnKeyFormula), UnboundColumnType.String, 0,
                                                             False, False, False, False, False, False, True, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).OptionsColumn.TabStop = False
      DXGridUtil.AddUnboundGridColumn(DXGridViewConstraints, CTGColumnKeyType, Localizer.GridColumnHeader(DXGridConstraints, CTGColumnKeyType), UnboundColumnType.String, 0,
                                                             False, False, False, False, False, False, False, False, HorzAlignment.Default, HorzAlignment.Default, True, False, False).OptionsColumn.TabStop = False

      .GridControl.EndUpdate()

    End With

  End Sub

  Private Sub UpdateDialog_ContraintsGrid()

    With DXGridConstraints

      Dim newRowCount As Integer = 0
      newRowCount = m_Constraints.Count

      ' The grid holds only a row count; cell values come from CustomUnboundColumnData by index
      ' into m_Constraints, so the count must be reset after every change to the collection.
      Dim rowSource As UnboundSource = TryCast(.DataSource, UnboundSource)
      rowSource.SetRowCount(newRowCount)

      .RefreshDataSource()
      .Refresh()

    End With

  End Sub
#End Region

#End Region

#Region "Grid Events - Constraints"

  ''' <summary>
  ''' ListSourceRowIndex indexes m_Constraints directly, so it relies on the row count matching
  ''' m_Constraints.Count.
  ''' </summary>
  Private Sub DXGridViewConstraints_CustomUboundColumnData(s As Object, e As CustomColumnDataEventArgs) Handles DXGridViewConstraints.CustomUnboundColumnData

    Dim columnKey As String = e.Column.FieldName
    Dim dataSourceIndex As Integer = e.ListSourceRowIndex
    Dim constraint As OptConstraintInMemory = DirectCast(m_Constraints.Item(dataSourceIndex), OptConstraintInMemory)

    If e.IsGetData Then
      Select Case columnKey
        Case CTGColumnKeyEnabled : e.Value = constraint.Enabled
        Case CTGColumnKeyDescription : e.Value = constraint.Description
        Case CTGColumnKeyFormula : e.Value = constraint.FormulaToDisplay(True, True)
        Case CTGColumnKeyType
          If constraint.UseForEfficientFrontier Then
            e.Value = Localizer.MiscText("EfficientFrontier")
          Else
            e.Value = OptUtilsGeneral.ConstraintTypeToDisplayString(m_RiskContext, constraint.ConstraintType)
          End If
      End Select
    End If
    ' Only Enabled and Description are written back; a Nothing value is ignored and the other
    ' columns are display only.
    If e.IsSetData Then
      If e.Value IsNot Nothing Then
        Select Case columnKey
          Case CTGColumnKeyEnabled : constraint.Enabled = CType(e.Value, Boolean)
          Case CTGColumnKeyDescription : constraint.Description = e.Value.ToString
        End Select
      End If
    End If

  End Sub

  Private Sub DXGridViewConstraints_SelectionChanged(sender As Object, e As DevExpress.Data.SelectionChangedEventArgs) Handles DXGridViewConstraints.SelectionChanged

    'Curiously the event gets fired several times on cell focus changed 

    Try
      ' Any failure while making the selection continuous is ignored, so this handler never
      ' raises.
      DXGridUtil.SelectionChangedEvent_MakeContinuous(CType(sender, GridView), e)
    Catch ex As Exception
      Exit Try
    End Try

  End Sub

  Private Sub DXGridViewConstraint_RowCellStyle(sender As Object, e As DevExpress.XtraGrid.Views.Grid.RowCellStyleEventArgs) Handles DXGridViewConstraints.RowCellStyle

    ' The view handle is mapped to the data source index so styling follows the constraint even
    ' when the grid is sorted.
    Dim dataSourceIndex As Integer = DXGridViewConstraints.ViewRowHandleToDataSourceIndex(e.RowHandle)
    Dim constraint As OptConstraintInMemory = DirectCast(m_Constraints.Item(dataSourceIndex), OptConstraintInMemory)

    ' Disabled constraints are greyed in every column except the Enabled checkbox, which stays
    ' editable.
    If constraint.Enabled = False Then
      Dim columnKey As String = e.Column.FieldName
      Select Case columnKey
        Case CTGColumnKeyDescription, CTGColumnKeyFormula, CTGColumnKeyType
          e.Appearance.BackColor = Color.LightGray
      End Select
    End If

  End Sub

#Region "Constraints Tab: Buttons - add, edit, delete"

  Private Sub DXButtonAddConstraint_Click(s As Object, e As EventArgs) Handles DXButtonAddConstraint.Click

    'add a new Constraint
    m_TempNewConstraint = m_Constraints.AddNewConstraint()

    ' The new constraint is already in the collection when the edit dialog is shown; the efficient
    ' frontier checkbox state is passed along.
    RaiseEvent DisplayConstraintsDialog(m_TempNewConstraint, DXCheckEfficientFrontier.Checked)

  End Sub

  Private Sub DXButtonEditEditConstraint_Click(s As Object, e As EventArgs) Handles DXButtonEditConstraint.Click

    'editing a Constraint

    Dim dataSourceIndex As Integer = 1
    Dim rowHandle As Integer = DXGridViewConstraints.FocusedRowHandle
    ' With no focused row, the edit does nothing.
    If Not DXGridViewConstraints.IsValidRowHandle(rowHandle) Then Exit Sub
    dataSourceIndex = DXGridViewConstraints.ViewRowHandleToDataSourceIndex(rowHandle)
    Dim constraint As OptConstraintInMemory = DirectCast(m_Constraints.Item(dataSourceIndex), OptConstraintInMemory)

    RaiseEvent DisplayConstraintsDialog(constraint, DXCheckEfficientFrontier.Checked)

  End Sub

  Private Sub DXButtonEditDeleteConstraint_Click(s As Object, e As EventArgs) Handles DXButtonDeleteConstraint.Click

    'ask to delete the selected constraint or constraints

    Dim selectedRows As Integer() = DXGridViewConstraints.GetSelectedRows()
    If selectedRows.Count = 0 Then
      m_RiskContext.DisplayFormError(Me, Localizer.Message("SelectConstraintBeforeDeleting"))
      Exit Sub
    Else
      ' Handles the view no longer accepts are dropped; if none remain, the same error as for an
      ' empty selection is shown below.
      selectedRows = selectedRows.Where(Function(x) DXGridViewConstraints.IsValidRowHandle(x)).ToArray
    End If

    If selectedRows.Count = 0 Then
      m_RiskContext.DisplayFormError(Me, Localizer.Message("SelectConstraintBeforeDeleting"))
      Exit Sub
    End If

    Dim secondaryText As String
    If selectedRows.Count > 1 Then
      secondaryText = Localizer.Message("QueryDeleteConstraints")
    Else
      secondaryText = Localizer.Message("QueryDeleteConstraint")
    End If

    If m_RiskContext.DisplayFormYesNoQuery(Me, secondaryText) Then

      ' Handles are mapped to data source indices first, and indices are removed from highest to
      ' lowest so that removing one item does not shift the index of an item still to be removed.
      ' The grid is only refreshed afterwards by UpdateDialog.
      Dim itemIndices As Integer() = selectedRows.Select(Function(x) DXGridViewConstraints.ViewRowHandleToDataSourceIndex(x)).OrderByDescending(Function(x) x).ToArray
      For Each itemIndex As Integer In itemIndices
        m_Constraints.Remove(itemIndex)
      Next

      UpdateDialog()

    End If

  End Sub

#End Region

#End Region

#Region "Global Validation"

  Public Function ValidateDialog() As Boolean

    ' Hidden inputs are skipped, so they never block validation.
    If PalTextTargetValue.Visible AndAlso PalTextTargetValue.Manager.ValidateInteractive() = False Then
      Return False
    End If

    If ExcelTextCellToOptimize.Manager.ValidateInteractive() = False Then
      Return False
    End If

    If PalTextXValue.Visible AndAlso PalTextXValue.Manager.ValidateInteractive() = False Then
      Return False
    End If

    If PalTextPValue.Visible AndAlso PalTextPValue.Manager.ValidateInteractive() = False Then
      Return False
    End If

    ' Hard range errors are checked before the enabled check and before the warning query, so the
    ' user is only asked to accept warnings once everything else is valid.
    If ACGValidateAdjustableRanges() = False Then Return False

    If ACGCheckIfThereAreEnabledRanges() = False Then Return False
    If ACGAdjustableRanges_Warn() = False Then Return False

    If ConstraintsGridValidation() = False Then
      Return False
    End If

    'and make sure we have at most one enabled constraint set to use for efficient frontier analysis

    Dim numEF As Integer = Aggregate x As OptConstraint In m_Constraints Into Count(x.UseForEfficientFrontier And x.Enabled)

    ' Only enabled constraints count, so a disabled efficient frontier constraint is ignored; a
    ' count of zero passes.
    If numEF > 1 Then
      m_RiskContext.DisplayFormError(Me, Localizer.Message("ExactlyOneConstraintMustContainEfficientFrontierAnalysisSettings"), DXGridConstraints)
      Return False
    End If

    Return True

  End Function

  Private Function ACGCheckIfThereAreEnabledRanges() As Boolean

    'see if at least one range is enabled

    Dim errMsg As String = ""
    ' An empty group list gets a plain form error; a list with nothing enabled points at the
    ' Enabled cell of the first row.
    If m_AdjustableCellGroups.Count = 0 Then
      errMsg = Localizer.Message("NoAdjustableCellsSpecified")
      m_RiskContext.DisplayFormError(Me, errMsg)
      Return False
    End If
    If m_AdjustableCellGroups.ThereAreEnabledRanges = False Then
      errMsg = Localizer.Message("NoAdjustableCellsEnabled")
      ' The error is attached to the Enabled cell of row 0.
      m_ACGMinManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyEnabled, 0)
      Return False
    End If

    Return True

  End Function

  Private Function ACGValidateAdjustableRanges() As Boolean

    'and validate cell ranges, min/max ranges, formatting properties etc.

    Dim previousRangeCount As Integer = -1
    Dim ranges As New Dictionary(Of Integer, String)

    For Each acg As OptAdjustableCellGroupInMemory In m_AdjustableCellGroups
      For Each acr As OptAdjustableCellRangeInMemory In acg.AdjustableCellRanges
        ' Starts at -1 so the first range gets index 0; this flat count across all groups is used
        ' as the grid row index, and the warning pass counts the same way.
        previousRangeCount += 1
        If Not ACGRange_Validate(acg, acr, previousRangeCount) Then Return False
        ' Duplicates are detected by exact display text only; the dictionary key is the flat grid
        ' row index across all groups.
        If ranges.Where(Function(x) x.Value = acr.DisplayTextRange).Count > 0 Then
          m_ACGRangeManager.DisplayError_GridItem(Localizer.Message("OverlapingRangesNotSupported"), DXGridViewAdjustableCells, ACGColumnKeyAdjustableCells, previousRangeCount)
          Return False
        End If
        ranges.Add(previousRangeCount, acr.DisplayTextRange)
      Next
    Next

    Return True

  End Function

  Private Function ACGRange_Validate(p_Group As OptAdjustableCellGroupInMemory, ByVal p_Range As OptAdjustableCellRangeInMemory, ByVal p_GlobalIndex As Integer) As Boolean

    Dim errMsg As String = ""
    Dim val_Min As Double = Double.NaN
    Dim val_Max As Double = Double.NaN
    Dim rng As Microsoft.Office.Interop.Excel.Range = XLRange.FromDialogDisplayString(p_Range.DisplayTextRange, m_RiskContext.ExcelApplication)
    Dim rng_Min As Microsoft.Office.Interop.Excel.Range = XLRange.FromDialogDisplayString(p_Range.DisplayTextMin, m_RiskContext.ExcelApplication)
    Dim rng_Max As Microsoft.Office.Interop.Excel.Range = XLRange.FromDialogDisplayString(p_Range.DisplayTextMax, m_RiskContext.ExcelApplication)

    If m_ACGRangeManager.ValidateInteractive_GridItem(Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyAdjustableCells), DXGridViewAdjustableCells, ACGColumnKeyAdjustableCells, p_GlobalIndex) = False Then Return False 'shows error if any

    'the following is for discrete cells for the given solving method
    If p_Group.SolvingMethod <> OptimizerSolvingMethod.DiscretePopulationBased AndAlso
       p_Group.SolvingMethod <> OptimizerSolvingMethod.DiscreteTabuSearch Then Return True

    ' Reached only for the two discrete solving methods; for every other method the range column
    ' check above is the whole validation.
    If m_ACGMinManager.ValidateInteractive_GridItem(Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyMinimum), DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex) = False Then Return False
    If m_ACGMaxManager.ValidateInteractive_GridItem(Localizer.GridColumnHeader(DXGridAdjustableCells, ACGColumnKeyMaximum), DXGridViewAdjustableCells, ACGColumnKeyMaximum, p_GlobalIndex) = False Then Return False

    'cell counts, min/max ranges
    If rng_Min IsNot Nothing Then
      ' CountLarge comes back as an Object, so both sides are converted to Double before
      ' comparing. A bound range needs one cell per adjustable cell, e.g. A1:A5 needs a five-cell
      ' minimum range.
      If CDbl(rng_Min.Cells.CountLarge) <> CDbl(rng.Cells.CountLarge) Then
        errMsg = Localizer.Message("MinimumRangeCellCount")
        m_ACGMinManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex)
        Return False
      ElseIf XLRange.Overlap(rng_Min, rng) Then
        errMsg = Localizer.Message("MinCellCannotBeAdjustable")
        m_ACGMinManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex)
        Return False
      End If
    End If
    If rng_Max IsNot Nothing Then
      If CDbl(rng_Max.Cells.CountLarge) <> CDbl(rng.Cells.CountLarge) Then
        errMsg = Localizer.Message("MaximumRangeCellCount")
        m_ACGMaxManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyMaximum, p_GlobalIndex)
        Return False
      ElseIf XLRange.Overlap(rng_Max, rng) Then
        errMsg = Localizer.Message("MaxCellCannotBeAdjustable")
        m_ACGMaxManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyMaximum, p_GlobalIndex)
        Return False
      End If
    End If

    'using sharp inequalities for discrete cells does not make sense!
    If p_Range.DiscreteStepSize > 0.0 AndAlso p_Range.ExcludeMinValue Then
      errMsg = Localizer.Message("AdjustableCellsAndSharpOperators")
      m_ACGRangeManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyExcludeMinimum, p_GlobalIndex)
      Return False
    End If

    'and should not let the range falsly validate because this gets called from
    'simulation Run automatically (e.g, validation requires that Min/Max values
    'must have priority over min/max inequalities, etc.

    'this is for handling discrete ranges. Having discrete ranges, we do not need
    'to add sharp inequalities to min and max values as the ends are dispatched appropriatelly
    'to generate only discrete points, to do that we need to know the actual values of min and max

    Try
      ' If either conversion throws, the value stays NaN and all numeric checks below are skipped,
      ' so non-numeric bounds pass this function.
      val_Min = m_ACGMinManager.DisplayTextToDouble(p_Range.DisplayTextMin)
      val_Max = m_ACGMaxManager.DisplayTextToDouble(p_Range.DisplayTextMax)
    Catch ex As Exception
      'Handle variables, Excel formats like percents, billions and/or multiplication, etc.
    End Try

    If Not Double.IsNaN(val_Min) AndAlso Not Double.IsNaN(val_Max) Then
      ' min > max always fails; min = max fails only when a bound is excluded, e.g. min 5 and max
      ' 5 pass with both ends inclusive.
      If val_Min > val_Max Then
        'oh, wait, there  is a swap 
        errMsg = Localizer.Message("MinLessOrEqualMax")
        m_ACGMinManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex)
        Return False
      ElseIf (p_Range.ExcludeMinValue OrElse p_Range.ExcludeMaxValue) AndAlso val_Min >= val_Max Then
        'Excel does actually accept min >= max so we just catch the swap in that case
        'When the sharp inequalities are there, then min >= max is actually incorrect
        'at least for discrete cells
        errMsg = Localizer.Message("MinLessThanMax")
        m_ACGMinManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyMinimum, p_GlobalIndex)
        Return False
      End If

      'in a 'discrete' mode we check that min and max give at least two values right away,
      'and that the number of steps in general does not result in too many values

      If p_Range.DiscreteStepSize > 0.0 Then
        'there should be at least two discrete values between min and max in simulation range or it is invalid discrete cell
        Dim twoStepsOK As Boolean = If(p_Range.ExcludeMaxValue, (val_Min + p_Range.DiscreteStepSize) < val_Max, (val_Min + p_Range.DiscreteStepSize) <= val_Max)
        ' With a step, at least min and min + step must fit. Example: min 0, step 1, max 1 passes
        ' inclusive (0 + 1 <= 1) but fails with the maximum excluded (0 + 1 < 1 is false). The
        ' step-count limit is checked next.
        If Not twoStepsOK Then
          errMsg = Localizer.Message("DiscreteCellsAtLeastTwoValues")
          m_ACGMinManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyValues, p_GlobalIndex)
          Return False
        End If
        'there is a limit on the number of steps from min to max in Optimizer
        If OptUtilsGeneral.DiscreteVariable_ThereAreTooManySteps(val_Min, val_Max, p_Range.DiscreteStepSize) Then
          errMsg = Localizer.Message("TooManyStepsInDiscreteVariable")
          m_ACGMinManager.DisplayError_GridItem(errMsg, DXGridViewAdjustableCells, ACGColumnKeyValues, p_GlobalIndex)
          Return False
        End If
      End If

    End If

    Return True

  End Function

  Private Function ACGAdjustableRanges_Warn() As Boolean

    'and validate cell ranges, min/max ranges, formatting properties etc.

    Dim errMsgW As String = Nothing
    Dim DisplayHeader As String = ""
    Dim previousRangeCount As Integer = -1
    For Each acg As OptAdjustableCellGroupInMemory In m_AdjustableCellGroups
      For Each acr As OptAdjustableCellRangeInMemory In acg.AdjustableCellRanges
        previousRangeCount += 1
        ' The warning always points at the adjustable cells column.
        If String.IsNullOrEmpty(DisplayHeader) Then
          DisplayHeader = ACGColumnKeyAdjustableCells
        End If
        errMsgW = ACGRange_GetWarning(acg, acr, previousRangeCount, DisplayHeader)
        If errMsgW IsNot Nothing Then
          errMsgW = errMsgW & " " & Localizer.Message("SaveDespiteWarning")
          DXGridUtil.SetFocusOnCell(DXGridViewAdjustableCells, DisplayHeader, previousRangeCount, False)
          ' Only the first range with a warning is asked about; answering yes returns True without
          ' looking at any later ranges, and answering no fails the whole dialog validation.
          Return m_RiskContext.DisplayFormYesNoQuery(Me, errMsgW, DXGridAdjustableCells, Nothing)
        End If
      Next
    Next

    Return True

  End Function
#End Region


End Class
