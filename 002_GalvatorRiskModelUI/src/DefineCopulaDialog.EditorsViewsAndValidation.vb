' Drives the interactive side of the correlation matrix and copula dialog: exchanging matrices
' with Excel ranges, in-place coefficient editing, view and weight-mode switching, and final
' validation. Coefficient edits use a floating spin editor driven by a timer through the states
' RequestToEnterEditMode, UserEditing, RequestToExitEditMode and Inactive, writing mirrored
' entries into m_MatrixValues and marking the matching PalImageGrid cells dirty. Handlers that
' change state call UpdateWindow with DirtyState flags and do nothing while m_PreventEvents is
' set, which is how code changes controls without re-entering their handlers. OK runs
' ValidateDialog, whose first failure is reported through DisplayDialogError, and
' ChangeDimensionality resizes both matrices while keeping their overlapping upper-left block.
Imports DevExpress.XtraEditors
Imports DevExpress.XtraGrid.Columns
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.PaletteSystem
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Graphing
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.ResultsUI
Imports Galvator.Risk.ModelUI.MatrixTypes

Partial Public Class DefineCopulaDialog
    Inherits GalvatorDialog
    Implements IDefineCopulaDialog


#Region " Private implementation "
    ''' <summary>
    ''' Prompts until the user cancels or selects exactly m_NumDimensions rows by m_NumDimensions
    ''' columns; with three dimensions a 3×4 selection just repeats the prompt. A range holding no
    ''' numbers gets a message, and anything else goes to CheckAndWriteMatrixDuringCopyOperation,
    ''' with the flag choosing the coefficient matrix or the weight matrix.
    ''' </summary>
    Private Sub CopyValuesFromExcel(ByVal p_CoefficientsNotWeights As Boolean)
        Dim rangeToCopyFrom As Microsoft.Office.Interop.Excel.Range = Nothing

        ' A cancelled prompt returns Nothing, which ends the loop; only a wrongly shaped range
        ' asks again.
        Do
            rangeToCopyFrom = XLRange.QueryUser(m_RiskContext.ExcelApplication, Localizer.Message("SelectXByXRange", m_NumDimensions.ToString("N0")), Context.ProductName, "", True)
        Loop While ((rangeToCopyFrom IsNot Nothing) AndAlso ((rangeToCopyFrom.Rows.Count <> m_NumDimensions) OrElse (rangeToCopyFrom.Columns.Count <> m_NumDimensions)))

        If rangeToCopyFrom IsNot Nothing Then
            ' WorksheetFunction.Count counts only numeric cells, so a range of text or blanks
            ' gives zero here.
            If m_RiskContext.ExcelApplication.WorksheetFunction.Count(rangeToCopyFrom) = 0 Then
                m_RiskContext.DisplayAppMessage(Localizer.Message("RangeWithoutNumericValues"))
            Else
                CheckAndWriteMatrixDuringCopyOperation(XLRange.Get2DDoubleArray(rangeToCopyFrom, False, True), p_CoefficientsNotWeights)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Any selection is reshaped to m_NumDimensions square through XLRange.Resize. If the target
    ''' already has non-empty cells the user must confirm overwriting, declining asks for another
    ''' range, and cancelling the prompt leaves without writing. The whole 2D array is then written
    ''' in one Value assignment.
    ''' </summary>
    Private Sub PasteValuesToExcel(ByVal p_CoefficientsNotWeights As Boolean)
        Dim rangeToPasteTo As Microsoft.Office.Interop.Excel.Range

        Do
            rangeToPasteTo = XLRange.QueryUser(m_RiskContext.ExcelApplication, Localizer.Message("SelectTopLeftCellToPaste"), Context.ProductName, "", True)
            If rangeToPasteTo Is Nothing Then
                Exit Sub
            ElseIf (rangeToPasteTo.Rows.Count <> m_NumDimensions) OrElse (rangeToPasteTo.Columns.Count <> m_NumDimensions) Then
                ' For four dimensions a single-cell selection becomes a four-by-four block before
                ' the overwrite check runs on it.
                rangeToPasteTo = XLRange.Resize(rangeToPasteTo, m_NumDimensions, m_NumDimensions)
            End If
        Loop While m_RiskContext.ExcelApplication.WorksheetFunction.CountA(rangeToPasteTo) AndAlso Not m_RiskContext.DisplayAppOKCancelQuery(Localizer.Message("ConfirmOKToOverwriteCells"))

        If rangeToPasteTo IsNot Nothing Then
            If p_CoefficientsNotWeights Then
                rangeToPasteTo.Value = m_MatrixValues
            Else
                rangeToPasteTo.Value = m_AdjustmentWeightValues
            End If
        End If
    End Sub

    ''' <summary>
    ''' Positions the editor centred horizontally over the cell, for example a cell 80 wide and an
    ''' editor 60 wide give an x offset of 10, lowered by 2 in weights mode and 7 otherwise. It is
    ''' not shown here: the cell and a request state are recorded and the timer tick makes it
    ''' visible and focused.
    ''' </summary>
    Private Sub DXSpinEditCoefficientEditor_StartEditing(ByVal p_RowIndex As Integer, ByVal p_ColumnIndex As Integer)
        Dim rect As Rectangle = PalImageGrid.CellRectangle(p_RowIndex, p_ColumnIndex)
        Dim location As Point = rect.Location
        location.Offset((rect.Width - DXSpinEditCoefficientEditor.Width) \ 2, If(m_UseWeights, 2, 7))
        DXSpinEditCoefficientEditor.Location = location
        m_CoefficientEditorFocusState = ActiveEditorState.RequestToEnterEditMode
        m_CoefficientEditorRow = p_RowIndex
        m_CoefficientEditorColumn = p_ColumnIndex
        TimerCoefficientEditor.Enabled = True
    End Sub
    ''' <summary>
    ''' Cancelling restores the value captured when editing began; committing clamps to the range -1
    ''' to 1, so 1.4 becomes 1. The result goes to both mirrored cells, both graph cells are marked
    ''' dirty, and the editor state returns to Inactive at cell (0,0).
    ''' </summary>
    Private Sub DXSpinEditCoefficientEditor_FinishEditing(ByVal p_CancelChanges As Boolean)
        DXSpinEditCoefficientEditor.Visible = False

        Dim newCoefficientValue As Double
        If p_CancelChanges Then 'Reset original value
            newCoefficientValue = CType(m_OriginalSpinEditCoefficientValue, Double)
        Else
            newCoefficientValue = CType(DXSpinEditCoefficientEditor.Value, Double)
            If newCoefficientValue < -1 Then newCoefficientValue = -1
            If newCoefficientValue > 1 Then newCoefficientValue = 1
        End If

        ' Writing both (row, column) and (column, row) keeps the matrix symmetric, which
        ' ValidateDialog relies on when it checks only the upper triangle.
        m_MatrixValues(m_CoefficientEditorRow, m_CoefficientEditorColumn) = newCoefficientValue
        m_MatrixValues(m_CoefficientEditorColumn, m_CoefficientEditorRow) = newCoefficientValue
        PalImageGrid.MarkGraphAsDirty(m_CoefficientEditorRow, m_CoefficientEditorColumn)
        PalImageGrid.MarkGraphAsDirty(m_CoefficientEditorColumn, m_CoefficientEditorRow)
        PalImageGrid.Refresh(False)

        m_CoefficientEditorFocusState = ActiveEditorState.Inactive
        m_CoefficientEditorRow = 0 : m_CoefficientEditorColumn = 0
    End Sub
    ''' <summary>
    ''' Marking these keys as input keys lets them reach the KeyDown handler below instead of being
    ''' taken by the form's own key processing.
    ''' </summary>
    Private Sub DXSpinEditCoefficientEditor_PreviewKeyDown(ByVal sender As Object, ByVal e As PreviewKeyDownEventArgs) Handles DXSpinEditCoefficientEditor.PreviewKeyDown
        Select Case e.KeyCode
            Case Keys.Enter, Keys.LineFeed, Keys.Escape
                e.IsInputKey = True
        End Select
    End Sub
    ''' <summary>
    ''' Enter and line feed commit the edit and Escape cancels it; Handled stops further processing
    ''' of the key.
    ''' </summary>
    Private Sub DXSpinEditCoefficientEditor_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles DXSpinEditCoefficientEditor.KeyDown
        Select Case e.KeyCode
            Case Keys.Enter, Keys.LineFeed
                DXSpinEditCoefficientEditor_FinishEditing(False)
                e.Handled = True
            Case Keys.Escape
                DXSpinEditCoefficientEditor_FinishEditing(True)
                e.Handled = True
        End Select
    End Sub
    ''' <summary>
    ''' Applies each change live while the user edits, without clamping; the clamp to -1 to 1
    ''' happens only in FinishEditing. The state check makes the value assignment in the timer tick,
    ''' made before the state becomes UserEditing, leave the matrix alone.
    ''' </summary>
    Private Sub DXSpinEditCoefficientEditor_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXSpinEditCoefficientEditor.ValueChanged
        If m_CoefficientEditorFocusState = ActiveEditorState.UserEditing Then
            Dim newCoefficientValue As Double = CType(CType(sender, SpinEdit).Value, Double)
            m_MatrixValues(m_CoefficientEditorRow, m_CoefficientEditorColumn) = newCoefficientValue
            m_MatrixValues(m_CoefficientEditorColumn, m_CoefficientEditorRow) = newCoefficientValue
            PalImageGrid.MarkGraphAsDirty(m_CoefficientEditorRow, m_CoefficientEditorColumn)
            PalImageGrid.MarkGraphAsDirty(m_CoefficientEditorColumn, m_CoefficientEditorRow)
            PalImageGrid.Refresh(False)
        End If
    End Sub
    ''' <summary>
    ''' Finishing is deferred to the timer rather than done inside the focus change; the image-grid
    ''' click counter is set to 1 at the same time.
    ''' </summary>
    Private Sub DXSpinEditCoefficientEditor_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles DXSpinEditCoefficientEditor.LostFocus
        If m_CoefficientEditorFocusState = ActiveEditorState.UserEditing Then
            m_CoefficientEditorFocusState = ActiveEditorState.RequestToExitEditMode
            m_NumberOfImageGridClicksToEat = 1
            TimerCoefficientEditor.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The timer is switched off first so each request is handled on one tick only.
    ''' </summary>
    Private Sub TimerCoefficientEditor_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerCoefficientEditor.Tick
        TimerCoefficientEditor.Enabled = False

        Select Case m_CoefficientEditorFocusState
            Case ActiveEditorState.RequestToEnterEditMode
                DXSpinEditCoefficientEditor.Visible = True
                DXSpinEditCoefficientEditor.Focus()
                ' The cell value rounded to three places, for example 0.12345 becomes 0.123, is
                ' both the editor's starting value and the value Escape writes back, so a
                ' cancelled edit still stores the rounded value.
                m_OriginalSpinEditCoefficientValue = CDec(Math.Round(m_MatrixValues(m_CoefficientEditorRow, m_CoefficientEditorColumn), 3))
                DXSpinEditCoefficientEditor.Value = m_OriginalSpinEditCoefficientValue
                ' Selecting the text lets the first keystroke replace the whole number.
                DXSpinEditCoefficientEditor.Select(0, 100)
                ' Only now does ValueChanged start writing into the matrix.
                m_CoefficientEditorFocusState = ActiveEditorState.UserEditing
            Case ActiveEditorState.RequestToExitEditMode
                DXSpinEditCoefficientEditor_FinishEditing(False)
        End Select
    End Sub

    ''' <summary>
    ''' Runs the consistency check on user request and redraws the copula only when it returns True;
    ''' ValidateDialog calls the same check with False.
    ''' </summary>
    Private Sub CheckMatrixConsistency_MenuItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        If CheckMatrixConsistency(True) Then
            UpdateWindow(DirtyState.CopulaChanged)
        End If
    End Sub

    ''' <summary>
    ''' Turning weights on also ticks the save-weights box and opens the weight view. Turning them
    ''' off while any weight is non-zero needs confirmation: confirming replaces the weights with a
    ''' zero-filled matrix, and declining re-checks the menu item under m_PreventEvents so this
    ''' handler ignores its own change, then leaves without a redraw.
    ''' </summary>
    Private Sub UseWeights_MenuItemClicked(ByVal sender As Object, ByVal e As EventArgs)
        If Not m_PreventEvents Then
            If m_MenuItemUseWeights.Checked Then
                m_UseWeights = True
                If Not PalTLPCheckSaveAdjustmentWeights.Checked Then
                    PalTLPCheckSaveAdjustmentWeights.Checked = True
                End If

                m_ActiveView = DialogView.WeightView
            Else
                m_UseWeights = False

                If GotNonZeroValuesIn2DArray(m_AdjustmentWeightValues) Then
                    If m_RiskContext.DisplayFormOKCancelQuery(Me, Localizer.Message("ConfirmDeleteAdjustmentWeights"), Nothing) Then
                        ' Array.CreateInstance fills the new Double array with zeros.
                        m_AdjustmentWeightValues = CType(Array.CreateInstance(GetType(Double), m_NumDimensions, m_NumDimensions), Double(,))
                    Else
                        m_PreventEvents = True : m_MenuItemUseWeights.Checked = True : m_UseWeights = True : m_PreventEvents = False : Exit Sub
                    End If
                End If

                ' m_UseWeights is False on this branch, so the test only moves the user off the
                ' weight view when it is showing.
                If Not m_UseWeights AndAlso m_ActiveView = DialogView.WeightView Then
                    m_ActiveView = DialogView.CoefficientView
                End If
            End If
            UpdateWindow(DirtyState.ActiveViewChanged Or DirtyState.DisplayWeightsModeChanged)
        End If
    End Sub

    ''' <summary>
    ''' The help page depends on the correlation method and the active view; the copula branch has
    ''' no weight page, and an unmatched view leaves helpPage at its default value.
    ''' </summary>
    Private Sub DisplayHelp()
        Dim helpPage As HelpContext
        If m_DialogCorrelationMethod = CorrelationMethod.Matrix Then
            Select Case m_ActiveView
                Case DialogView.CoefficientView
                    helpPage = HelpContext.RulerReference_Correlations_EditCorrMatrix_CorrCoeffView
                Case DialogView.GraphView
                    helpPage = HelpContext.RulerReference_Correlations_EditCorrMatrix_GraphView
                Case DialogView.WeightView
                    helpPage = HelpContext.RulerReference_Correlations_EditCorrMatrix_WeightsView
                Case DialogView.InstanceView
                    helpPage = HelpContext.RulerReference_Correlations_EditCorrMatrix_SampleValuesView
            End Select
        Else
            Select Case m_ActiveView
                Case DialogView.CoefficientView
                    helpPage = HelpContext.RulerReference_Correlations_EditCopula_CoeffView
                Case DialogView.GraphView
                    helpPage = HelpContext.RulerReference_Correlations_EditCopula_GraphView
                Case DialogView.InstanceView
                    helpPage = HelpContext.RulerReference_Correlations_EditCopula_SampleValuesView
            End Select
        End If

        m_RiskContext.DisplayHelp(helpPage)
    End Sub

    ''' <summary>
    ''' The current text is offered as the prompt's starting range. In matrix mode with weight
    ''' saving ticked, choosing a location may also fill in the weights location.
    ''' </summary>
    Private Sub ExcelTextEditLocation_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ExcelTextEditLocation.Click
        Dim queryResult As Microsoft.Office.Interop.Excel.Range
        queryResult = XLRange.QueryUser(m_RiskContext.ExcelApplication, If(m_DialogCorrelationMethod = CorrelationMethod.Matrix, Localizer.Message("SelectFirstCellToPlaceCorrelationMatrix"), Localizer.Message("SpecifyCopulaLocation")), Context.ProductName, ExcelTextEditLocation.Text, True)
        If queryResult IsNot Nothing Then
            ExcelTextEditLocation.Manager().WriteRangeToControl(queryResult)

            'Set adjustment weights location semi-automatically if box is checked
            If m_DialogCorrelationMethod = CorrelationMethod.Matrix AndAlso PalTLPCheckSaveAdjustmentWeights.Checked Then
                SetAdjustmentWeightLocationAutomatically()
            End If

        End If

    End Sub

    ''' <summary>
    ''' Only the chosen range is written back; unlike the main location, this picker triggers no
    ''' other update.
    ''' </summary>
    Private Sub ExcelTextEditLocationOfWeights_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExcelTextEditLocationOfWeights.Click
        Dim queryResult As Microsoft.Office.Interop.Excel.Range

        queryResult = XLRange.QueryUser(m_RiskContext.ExcelApplication, If(m_DialogCorrelationMethod = CorrelationMethod.Matrix, Localizer.Message("SelectFirstCellToPlaceWeightsMatrix"), Localizer.Message("SpecifyCopulaLocation")), Context.ProductName, ExcelTextEditLocation.Text, True)
        If queryResult IsNot Nothing Then
            ExcelTextEditLocationOfWeights.Manager().WriteRangeToControl(queryResult)
        End If

    End Sub

    ''' <summary>
    ''' Selecting the text is deferred to a timer tick after the focus change instead of being done
    ''' here.
    ''' </summary>
    Private Sub DXSpinEditStdParameter_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles DXSpinEditStdParameter.GotFocus
        TimerStdParameterDelay.Enabled = True
    End Sub
    Private Sub TimerStdParameterDelay_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerStdParameterDelay.Tick
        TimerStdParameterDelay.Enabled = False
        DXSpinEditStdParameter.Select(0, 100)
    End Sub
    ''' <summary>
    ''' A value change cancels any pending text selection before the copula is redrawn.
    ''' </summary>
    Private Sub DXSpinEditStdParameter_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXSpinEditStdParameter.ValueChanged
        If Not m_PreventEvents Then
            TimerStdParameterDelay.Enabled = False
            UpdateWindow(DirtyState.CopulaChanged)
        End If
    End Sub

    Private Sub PalTLPCheckEditAllowInterpolation_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PalTLPCheckEditAllowInterpolation.CheckedChanged
        If Not m_PreventEvents Then
            UpdateWindow(DirtyState.CopulaChanged)
        End If
    End Sub

#Region " EmpiricalType functionality "
    ''' <summary>
    ''' Only an accepted source updates the text box, and the redraw covers the view, the copula and
    ''' the attachment configuration together.
    ''' </summary>
    Private Sub ExcelTextEditEmpiricalSource_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ExcelTextEditEmpiricalSource.Click
        Dim newEmpiricalSource As Microsoft.Office.Interop.Excel.Range = QueryEmpiricalSource()
        If newEmpiricalSource IsNot Nothing Then
            ExcelTextEditEmpiricalSource.Text = XLRange.ToDialogDisplayString(newEmpiricalSource)
            UpdateWindow(DirtyState.ActiveViewChanged Or DirtyState.CopulaChanged Or DirtyState.AttachmentConfigurationChanged)
        End If
    End Sub
    ''' <summary>
    ''' Repeats the prompt until the user cancels or picks a single-area range of 2 to
    ''' NUM_DISPLAY_SAMPLES columns; for example one column is rejected, and so is a range made of
    ''' two separate blocks. An accepted range is still dropped when attachments sit beyond its
    ''' column count and the user declines the warning.
    ''' </summary>
    Private Function QueryEmpiricalSource() As Microsoft.Office.Interop.Excel.Range
        Dim candidateSource As Microsoft.Office.Interop.Excel.Range = Nothing
        Dim numCols As Integer = 0

        Do
            candidateSource = XLRange.QueryUser(m_RiskContext.ExcelApplication, Localizer.Message("SelectEmpiricalSourceRange"), Context.ProductName, ExcelTextEditEmpiricalSource.Text, True)
            If candidateSource Is Nothing Then
                Return Nothing
            End If

            If candidateSource.Areas.Count > 1 Then
                DisplayDialogError(Localizer.Message("TheRangeCannotBeDisjoint"), Nothing, DialogView.None, -1, -1)
                candidateSource = Nothing
            Else
                ' Range should be just two or more columns...
                numCols = candidateSource.Columns.Count
                If numCols < 2 Then
                    DisplayDialogError(Localizer.Message("SelectAtLeastTwoColumnsOfData"), Nothing, DialogView.None, -1, -1)
                    candidateSource = Nothing
                ElseIf numCols > NUM_DISPLAY_SAMPLES Then
                    DisplayDialogError(Localizer.Message("SelectAtMostXColumnsOfData", NUM_DISPLAY_SAMPLES.ToString("N0")), Nothing, DialogView.None, -1, -1)
                    candidateSource = Nothing
                End If
            End If
        Loop While candidateSource Is Nothing

        ' With three columns selected, an input attached at position 4 or above has no matching
        ' column, so the user must agree before the new range is returned; this function itself
        ' removes nothing.
        If m_AttachmentInstances.HasAttachmentAtBiggerThanSpecifiedPosition(numCols) Then
            If Not m_RiskContext.DisplayFormOKCancelQuery(Me, Localizer.Message("ConfirmMakingChangeWillRemoveInputs"), Nothing) Then
                Return Nothing
            End If
        End If

        Return candidateSource
    End Function

#End Region

#Region " View Buttons "
    ''' <summary>
    ''' Each view button acts only when it becomes checked, so the previous button being unchecked
    ''' does not switch the view a second time.
    ''' </summary>
    Private Sub DXCheckButtonCoefficientView_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXCheckButtonCoefficientView.CheckedChanged
        If Not m_PreventEvents AndAlso DXCheckButtonCoefficientView.Checked Then
            m_ActiveView = DialogView.CoefficientView
            UpdateWindow(DirtyState.ActiveViewChanged)
        End If
    End Sub
    Private Sub DXCheckButtonWeightsView_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXCheckButtonWeightsView.CheckedChanged
        If Not m_PreventEvents AndAlso DXCheckButtonWeightsView.Checked Then
            m_ActiveView = DialogView.WeightView
            UpdateWindow(DirtyState.ActiveViewChanged)
        End If
    End Sub
    Private Sub DXCheckButtonGraphView_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXCheckButtonGraphView.CheckedChanged
        If Not m_PreventEvents AndAlso DXCheckButtonGraphView.Checked Then
            m_ActiveView = DialogView.GraphView
            UpdateWindow(DirtyState.ActiveViewChanged)
        End If
    End Sub
    Private Sub DXCheckButtonInstanceView_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles DXCheckButtonInstanceView.CheckedChanged
        If Not m_PreventEvents AndAlso DXCheckButtonInstanceView.Checked Then
            m_ActiveView = DialogView.InstanceView
            UpdateWindow(DirtyState.ActiveViewChanged)
        End If
    End Sub
#End Region

#End Region

#Region " Public implementation "

    ''' <summary>
    ''' Closes without setting DialogResult, so no OK result is returned.
    ''' </summary>
    Protected Overrides Sub OnCancelClick(ByVal sender As Object, ByVal e As EventArgs)
        Me.Close()
    End Sub
    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As EventArgs)
        MyBase.OnHelpClick(sender, e)
        DisplayHelp()
    End Sub
    ''' <summary>
    ''' DialogResult is set to OK only after validation succeeds; a failed check leaves the dialog
    ''' open for correction.
    ''' </summary>
    Protected Overrides Sub OnOKClick(ByVal sender As Object, ByVal e As System.EventArgs)
        MyBase.OnOKClick(sender, e)

        If ValidateDialog() Then

            ' Record a user action telemetry event 
            Try
                Select Case m_DialogCorrelationMethod
                    Case CorrelationMethod.Matrix
                        m_RiskContext.Telemetry.RecordEvent_DefineCorrelation_AddEditMatrix()
                    Case CorrelationMethod.Copula
                        m_RiskContext.Telemetry.RecordEvent_DefineCorrelation_AddEditCopula()
                End Select
            Catch TelemetryEx As Exception
                Context.DebugLog.WriteText("Error writing telemetry: " & TelemetryEx.Message, False)
            End Try

            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    ''' <summary>
    ''' Checks, in order, what WriteNewCorrelationDefinitionToModel relies on. The first failure is shown
    ''' and leaves the dialog open; the matrix check may replace the matrix with its corrected form.
    ''' </summary>
    Private Function ValidateDialog() As Boolean

        ' A validation state other than Valid is reported first, before any per-field check.
        If m_ValidationState <> CopulaValidationState.Valid Then
            DisplayDialogError(ValidationMessageFromValidationState(m_ValidationState), Nothing, DialogView.None, -1, -1)
            Return False
        End If

        ' Coefficients hold a correlation matrix or an elliptical copula; only the upper triangle is
        ' checked because the matrix is kept symmetric.
        If m_DialogCorrelationMethod = CorrelationMethod.Matrix OrElse DT.Core.CopulaCoreUtil.CopulaTypeClassification(m_CopulaType) = DT.Core.CopulaClassification.Elliptical Then
            For l_Row As Integer = 0 To m_NumDimensions - 1
                For l_Col As Integer = l_Row + 1 To m_NumDimensions - 1
                    ' NaN has to be tested on its own because it fails every comparison; 1.0001 is
                    ' rejected and exactly -1 or 1 is accepted.
                    If Double.IsNaN(m_MatrixValues(l_Row, l_Col)) OrElse Math.Abs(m_MatrixValues(l_Row, l_Col)) > 1.0 Then
                        DisplayDialogError(Localizer.Message("MatrixWithInvalidCoefficients"), DXGridCoefficients, DialogView.CoefficientView, l_Row, l_Col)
                        Return False
                    End If
                Next
            Next
            ' The consistency check may replace the matrix; False is passed where the menu command
            ' passes True.
            If Not CheckMatrixConsistency(False) Then Return False
        End If

        Dim l_EmpiricalSourceRange As Microsoft.Office.Interop.Excel.Range = Nothing
        If m_DialogCorrelationMethod = CorrelationMethod.Copula AndAlso m_CopulaType = DT.Core.CopulaType.Empirical Then
            ' The empirical source is only read in empirical copula mode; elsewhere it stays
            ' Nothing and the overlap test below skips it.
            l_EmpiricalSourceRange = XLRange.FromDialogDisplayString(ExcelTextEditEmpiricalSource.Text, m_RiskContext.ExcelApplication)
            ' The empirical data may not include a cell that is attached as an input.
            If m_AttachmentInstances.HasAttachmentInRange(l_EmpiricalSourceRange) Then
                DisplayDialogError(Localizer.Message("EmpiricalSourceRangeContainsInputs"), ExcelTextEditEmpiricalSource, DialogView.None, -1, -1)
                Return False
            End If
        End If

        Dim l_Location As Microsoft.Office.Interop.Excel.Range = ExcelTextEditLocation.Manager.ReadRangeFromControl()
        If l_Location Is Nothing Then
            DisplayDialogError(If(m_DialogCorrelationMethod = CorrelationMethod.Matrix, Localizer.Message("SelectFirstCellToPlaceCorrelationMatrix"), Localizer.Message("SpecifyCopulaLocation")), ExcelTextEditLocation, DialogView.None, -1, -1)
            Return False
        End If
        ' The output location may hold no attached input and may not overlap the empirical data it
        ' is built from.
        If m_AttachmentInstances.HasAttachmentInRange(l_Location) OrElse (l_EmpiricalSourceRange IsNot Nothing AndAlso XLRange.Overlap(l_EmpiricalSourceRange, l_Location)) Then
            DisplayDialogError(Localizer.Message("SelectedRangeOverlapsExistingOne"), ExcelTextEditLocation, DialogView.None, -1, -1)
            Return False
        End If
        ' A weights location is only required when weights are in use and saving them is ticked,
        ' in matrix mode.
        If m_DialogCorrelationMethod = CorrelationMethod.Matrix AndAlso m_UseWeights AndAlso PalTLPCheckSaveAdjustmentWeights.Checked AndAlso
                ExcelTextEditLocationOfWeights.Manager.ReadRangeFromControl() Is Nothing Then
            DisplayDialogError(Localizer.Message("SelectFirstCellToPlaceWeightsMatrix"), ExcelTextEditLocationOfWeights, DialogView.None, -1, -1)
            Return False
        End If

        ' The definition's own name is in use by itself; any other name must be legal and free.
        Dim l_Name As String = XLRange.DequalifiedRangeReference(Trim(PalTextEditName.Text))
        Dim l_Workbook As Microsoft.Office.Interop.Excel.Workbook = CType(l_Location.Worksheet.Parent, Microsoft.Office.Interop.Excel.Workbook)
        ' The exemption applies only when the name is unchanged and the existing definition still
        ' has an Excel range.
        If Not (m_SourceDefinition IsNot Nothing AndAlso l_Name = m_SourceDefinition.Name AndAlso m_SourceDefinition.ExcelRange IsNot Nothing) Then
            ' An empty, illegal or already defined name fails with the same message.
            If l_Name = "" OrElse Not XLWorkbook.DefinedNameIsLegal(l_Workbook, l_Name) OrElse XLWorkbook.DefinedNameExists(l_Workbook, l_Name, True) Then
                DisplayDialogError(Localizer.Message("NameAlreadyInUse"), PalTextEditName, DialogView.None, -1, -1)
                Return False
            End If
        End If

        ' CorrelationPosition is 1-based; the instance grid has a row per position and a column per instance.
        Dim l_Duplicate As CorrelationAttachmentInput = m_AttachmentInstances.HasSameInputAttachedTwice
        If l_Duplicate IsNot Nothing Then
            DisplayDialogError(Localizer.Message(If(m_DialogCorrelationMethod = CorrelationMethod.Matrix, "MultipleInputsAssignToSameCorrMatrixPosition", "MultipleInputsAssignToSameCopulaPosition")),
                               GridInstances, DialogView.InstanceView, l_Duplicate.CorrelationPosition - 1, m_AttachmentInstances.IndexOf(l_Duplicate.Instance))
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' Shows an error for the dialog. A view other than None is brought up first; with a row and a
    ''' column the cell there is selected in that view's grid.
    ''' </summary>
    Private Sub DisplayDialogError(ByVal p_Message As String, ByVal p_ContextControl As Control, ByVal p_DialogView As DialogView,
                                   ByVal p_ContextRow As Integer, ByVal p_ContextColumn As Integer)

        ' Switching the view first makes the grid that holds the faulty cell visible before it is
        ' selected.
        If p_DialogView <> DialogView.None AndAlso p_DialogView <> m_ActiveView Then
            m_ActiveView = p_DialogView
            UpdateWindow(DirtyState.ActiveViewChanged)
        End If

        If p_ContextRow >= 0 AndAlso p_ContextColumn >= 0 Then
            Select Case p_DialogView
                Case DialogView.CoefficientView, DialogView.WeightView
                    Dim l_View As DevExpress.XtraGrid.Views.Grid.GridView = If(p_DialogView = DialogView.CoefficientView, DXGridViewCoefficients, DXGridViewWeights)
                    ' A column past the grid's end falls through to the plain error at the bottom
                    ' instead of pointing at a cell.
                    If p_ContextColumn < l_View.Columns.Count Then
                        ' The grid path reports the error at the cell itself and returns, so the
                        ' general message below is not shown as well.
                        m_RiskContext.DisplayFormError(Me, p_Message, l_View.GridControl, Nothing, l_View.Columns(p_ContextColumn).FieldName, l_View.GetRowHandle(p_ContextRow))
                        Exit Sub
                    End If
                Case DialogView.InstanceView
                    GridInstances.ClearSelection()
                    ' The instance grid only gets its cell selected; the message itself comes from
                    ' the general call below.
                    GridInstances.Rows(p_ContextRow).Cells(p_ContextColumn).Selected = True
            End Select
        End If

        m_RiskContext.DisplayFormError(Me, p_Message, p_ContextControl)

    End Sub

    ''' <summary>
    ''' Ticking or unticking the box may fill an empty weights location, then the top panel is
    ''' refreshed.
    ''' </summary>
    Private Sub PalTLPCheckSaveAdjustmentWeights_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles PalTLPCheckSaveAdjustmentWeights.CheckedChanged
        If Not m_PreventEvents Then

            SetAdjustmentWeightLocationAutomatically()
            UpdateWindow(DirtyState.TopPanelNeedsUpdate)
        End If
    End Sub

    ''' <summary>
    ''' Fills the weights location only when it is empty and a main location exists: the same
    ''' column, m_NumDimensions + 1 rows below the first cell, plus one more row when matrix
    ''' formatting is on. With three dimensions, B2 and formatting on give 3+1+1 = 5 rows down, so
    ''' B7. Any exception leaves the field as it was.
    ''' </summary>
    Private Sub SetAdjustmentWeightLocationAutomatically()
        Try
            Dim WeightsLocation As Microsoft.Office.Interop.Excel.Range = ExcelTextEditLocationOfWeights.Manager().ReadRangeFromControl()
            Dim newLocation As Microsoft.Office.Interop.Excel.Range
            If WeightsLocation Is Nothing Then
                Dim IsFormatOn As Boolean = PalTLPCheckFormatCorrelationMatrix.Checked
                Dim Location As Microsoft.Office.Interop.Excel.Range = ExcelTextEditLocation.Manager().ReadRangeFromControl()
                If Location IsNot Nothing Then
                    newLocation = CType(Location.Cells(1, 1), Microsoft.Office.Interop.Excel.Range).Offset(CInt(m_NumDimensions + 1 + If(IsFormatOn, 1, 0)), 0)
                    ExcelTextEditLocationOfWeights.Manager().WriteRangeToControl(newLocation)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' This help function makes the identity matrix
    Public Function DefaultMatrix(ByVal p_Size As Integer) As Double(,)
        ' A size of zero gives an empty array, since both upper bounds are -1.
        Dim returnMatrix(p_Size - 1, p_Size - 1) As Double

        For i As Integer = 0 To p_Size - 1
            For j As Integer = 0 To p_Size - 1
                returnMatrix(i, j) = CType(If(i = j, 1.0, 0.0), Double)
            Next
        Next

        Return returnMatrix
    End Function

    ' This changes the size of the matrix
    Public Sub ChangeDimensionality(ByVal p_NewSize As Integer)

        ' On a shrink, attachments beyond the new size are removed before the matrices lose those
        ' rows.
        If p_NewSize <> m_NumDimensions Then

            If p_NewSize < m_NumDimensions Then
                m_AttachmentInstances.RemoveAttachmentsAtBiggerThanSpecifiedPosition(p_NewSize)
            End If

            ' Resize the matrices.
            m_MatrixValues = ChangeDimensionality_ResizeMatrix(m_MatrixValues, p_NewSize)
            m_AdjustmentWeightValues = ChangeDimensionality_ResizeMatrix(m_AdjustmentWeightValues, p_NewSize)
            ' The count is updated after both resizes, and the grid headers below are rebuilt from
            ' it.
            m_NumDimensions = p_NewSize

            ' Redraw the controls. 
            UpdateGridHeaders()
            ' Setting the combo again under m_PreventEvents refreshes it without running its
            ' change handler.
            m_PreventEvents = True : ComboCopulaType_SelectedItem = m_CopulaType : m_PreventEvents = False
        End If
    End Sub

    ' Help function to resize matrices
    Private Function ChangeDimensionality_ResizeMatrix(ByVal p_OriginalMatrix As Double(,), ByVal p_NewSize As Integer) As Double(,)
        ' Returns Nothing for a non-positive size or a missing matrix; the size is read from the
        ' first dimension alone, so the input is taken as square.
        If p_NewSize <= 0 OrElse p_OriginalMatrix Is Nothing Then
            Return Nothing
        End If

        ' Cheat and exit early if p_OriginalMatrix is already the right size
        Dim OriginalSize As Integer = p_OriginalMatrix.GetUpperBound(0) + 1
        If OriginalSize = p_NewSize Then
            ' The same array instance is returned unchanged, not a copy.
            Return p_OriginalMatrix
        End If

        Dim newMatrix(p_NewSize - 1, p_NewSize - 1) As Double
        Dim minimumSize As Integer = Math.Min(OriginalSize, p_NewSize)
        ' Growing from 2 to 4 copies the 2×2 block and then puts 1 at (2,2) and (3,3), leaving the
        ' new off-diagonal cells zero; shrinking from 4 to 2 keeps the top-left 2×2 and the
        ' diagonal loop runs zero times.
        Dim positionToAddOnesMinusOne As Integer = minimumSize - 1

        ' Copy over the old values
        For i As Integer = 0 To positionToAddOnesMinusOne
            For j As Integer = 0 To positionToAddOnesMinusOne
                newMatrix(i, j) = p_OriginalMatrix(i, j)
            Next
        Next

        ' If the corr matrix has grown, add 1s on the diagonal
        For i As Integer = minimumSize To p_NewSize - 1
            newMatrix(i, i) = 1.0
        Next

        Return newMatrix
    End Function

#End Region

 
End Class
