' Checks and repairs the correlation and weight matrices, builds the correlation definition
' written back to the workbook, and redraws the copula dialog. Matrix checks report problems in
' one of two ways: as a message deferred until the form is shown, or as an OK/Cancel query during
' a copy. UpdateWindow is the hub. Callers OR change flags into m_DirtyState, and UpdateWindow
' re-reads and validates the copula into m_ValidationState. It then redraws the top panel and the
' active central view, and finally clears the flags. m_PreventEvents stays raised for the whole
' redraw, and only the graph and instance refreshes lower it, briefly.
Imports Galvator.DT.CoreUI
Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

Partial Public Class DefineCopulaDialog
    Inherits GalvatorDialog
    Implements IDefineCopulaDialog

    'This should be Private in Pal 7, but the GridValues class is currently Public, 
    'so to avoid API compatability checking problems, it has to stay public.
    'Change not tested (April 2017)
    Public Enum DialogView
        ''' <summary>
        ''' The view's name is passed to telemetry through ToString in UpdateWindow, so renaming a
        ''' member changes the recorded values.
        ''' </summary>
        CoefficientView
        WeightView
        GraphView
        InstanceView
        None
    End Enum

#Region "Local Enums & Class Variables"

#End Region


#Region "Copula Matrix Operations"

    ''' <summary>
    ''' Used when the matrix comes from its main location. Problems cannot be shown yet, so they are
    ''' appended to m_DeferredTextMessage and displayed by the Shown handler. The matrix itself is
    ''' repaired in place by the check.
    ''' </summary>
    Private Sub CheckAndFixMatrix_FromMainLocation(ByVal p_MatrixValues As Double(,), ByVal p_CoefficientsNotWeights As Boolean)
        Dim l_CheckResult As MatrixCheckResult = CheckAndFixMatrix_ReturnStatus(p_MatrixValues, p_CoefficientsNotWeights)
        ' Only one of these two branches can run, because the check returns Asymmetric ahead of
        ' BadValues. A matrix that is both asymmetric and out of range therefore reports only the
        ' asymmetry.
        If l_CheckResult = MatrixCheckResult.Asymmetric Then
            ' A blank line separates this message from any message already deferred.
            If m_DeferredTextMessage <> "" Then m_DeferredTextMessage &= vbCrLf & vbCrLf
            m_DeferredTextMessage &= Localizer.Message("MatrixNotSymmetric")
        End If
        If l_CheckResult = MatrixCheckResult.BadValues Then
            If m_DeferredTextMessage <> "" Then m_DeferredTextMessage &= vbCrLf & vbCrLf
            If p_CoefficientsNotWeights Then
                m_DeferredTextMessage &= Localizer.Message("MatrixWithInvalidCoefficients")
            Else
                m_DeferredTextMessage &= Localizer.Message("MatrixWithInvalidWeights")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Used during a copy. The repaired matrix is only stored if the check passes or the user
    ''' confirms with OK. Either way p_MatrixValues has already been altered in place by the check.
    ''' </summary>
    Private Sub CheckAndWriteMatrixDuringCopyOperation(ByVal p_MatrixValues As Double(,), ByVal p_CoefficientsNotWeights As Boolean)
        Dim l_CheckResult As MatrixCheckResult = CheckAndFixMatrix_ReturnStatus(p_MatrixValues, p_CoefficientsNotWeights)
        Dim l_QueryText As String = ""
        Select Case l_CheckResult
            ' The OK result leaves l_QueryText empty, which skips the query below.
            Case MatrixCheckResult.Asymmetric : l_QueryText = Localizer.Message("ConfirmMatrixNotSymmetric")
            Case MatrixCheckResult.BadValues
                If p_CoefficientsNotWeights Then
                    l_QueryText = Localizer.Message("ConfirmMatrixWithInvalidCoefficients")
                Else
                    l_QueryText = Localizer.Message("ConfirmMatrixWithInvalidWeights")
                End If
        End Select
        ' OrElse ensures the user is only asked when there is a problem. Cancel leaves the stored
        ' matrix and the window untouched.
        If l_QueryText = "" OrElse m_RiskContext.DisplayAppOKCancelQuery(l_QueryText) Then
            If p_CoefficientsNotWeights Then
                ' Stores the array reference, so the dialog shares the caller's array from here
                ' on.
                m_MatrixValues = p_MatrixValues
            Else
                m_AdjustmentWeightValues = p_MatrixValues
            End If
            ' Marks the copula as changed so UpdateWindow re-reads it and redraws the views.
            UpdateWindow(DirtyState.CopulaChanged)
        End If
    End Sub

    ''' <summary>
    ''' The callers compare against these values one at a time. The function ranks Asymmetric above
    ''' BadValues when both apply.
    ''' </summary>
    Private Enum MatrixCheckResult
        OK
        BadValues
        Asymmetric
    End Enum

    ''' <summary>
    ''' Check and fix a matrix of values. If the matrix contains coefficents of correlation, 
    ''' the diagonal is set to one, the matrix is made symmetrical, and values are forced 
    ''' to the range -1 to 1. 
    ''' If the matrix contains weights values, the values are forced to the range 0 to 100.
    ''' </summary>
    ''' <param name="p_MatrixValues">Values to check and fix - altered during the routine.</param>
    ''' <param name="p_CoefficientsNotWeights">If True, treat this matrix as holding correlations 
    ''' coefficients and force values to the range -1 to 1. If false, force values to the range 0 to 100.</param>
    ''' <returns>A value indicating the items detected.</returns>
    ''' <remarks></remarks>
    Private Function CheckAndFixMatrix_ReturnStatus( _
        ByVal p_MatrixValues As Double(,),
        ByVal p_CoefficientsNotWeights As Boolean) _
        As MatrixCheckResult

        ' Both flags start False and are only ever set, never cleared, so any offending pair
        ' anywhere decides the result.
        Dim l_Asymmetric As Boolean
        Dim l_OutOfRangeValues As Boolean
        ' Coefficients are allowed in -1 to 1 and weights in 0 to 100, inclusive at both ends.
        Dim l_MinValue As Double = If(p_CoefficientsNotWeights, -1, 0)
        Dim l_MaxValue As Double = If(p_CoefficientsNotWeights, 1, 100)
        ' A Nothing matrix is skipped and reported as OK.
        If p_MatrixValues IsNot Nothing Then
            ' The loop runs to m_NumDimensions, not the array bounds, so the array must be at
            ' least m_NumDimensions square.
            For l_GridIndex1 As Integer = 0 To m_NumDimensions - 1
                ' Coefficient diagonals become 1 (each variable correlates fully with itself) and
                ' weight diagonals become 0, whatever was there before.
                p_MatrixValues(l_GridIndex1, l_GridIndex1) = If(p_CoefficientsNotWeights, 1, 0)
                ' Only the lower triangle is walked, and each (i,j) and (j,i) pair is resolved
                ' once and written to both cells.
                For l_GridIndex2 As Integer = 0 To l_GridIndex1 - 1
                    Dim l_Value1 As Double = p_MatrixValues(l_GridIndex1, l_GridIndex2)
                    Dim l_Value2 As Double = p_MatrixValues(l_GridIndex2, l_GridIndex1)
                    Dim l_ValueToWrite As Double
                    ' NaN marks an empty cell, and the filled side of a pair wins. For example,
                    ' NaN at (1,0) and 0.4 at (0,1) gives 0.4 in both cells, and two NaNs stay
                    ' NaN.
                    If Double.IsNaN(l_Value1) Then
                        If Double.IsNaN(l_Value2) Then
                            l_ValueToWrite = Double.NaN
                        Else
                            l_ValueToWrite = l_Value2
                        End If
                    Else
                        If Double.IsNaN(l_Value2) Then
                            l_ValueToWrite = l_Value1
                        Else
                            ' When both cells hold different numbers, the lower-triangle value at
                            ' (row, column) with row > column is kept.
                            If l_Value2 <> l_Value1 Then
                                l_ValueToWrite = l_Value1
                                'Avoid a dialog within a dialog here, by selecting Coefficients. This reports an error if one or other
                                'of the values is zero, because this causes a problem in the exact simulator, but if 8.2 is to be
                                'available before its fixed, this is the best option to avoid an extra layer of dialog.
                                If l_Value2 <> 0 AndAlso l_Value1 <> 0 Then l_Asymmetric = True
                            Else
                                l_ValueToWrite = l_Value1
                            End If
                        End If
                    End If
                    ' An out-of-range value is replaced by 0 rather than clipped to the limit. For
                    ' example, a coefficient of 1.5 becomes 0 and a weight of 120 becomes 0. NaN
                    ' fails both comparisons, so it passes through unflagged.
                    If l_ValueToWrite < l_MinValue Then
                        l_ValueToWrite = 0
                        l_OutOfRangeValues = True
                    End If
                    If l_ValueToWrite > l_MaxValue Then
                        l_ValueToWrite = 0
                        l_OutOfRangeValues = True
                    End If
                    ' Writing both cells is what makes the matrix symmetric on return.
                    p_MatrixValues(l_GridIndex1, l_GridIndex2) = l_ValueToWrite
                    p_MatrixValues(l_GridIndex2, l_GridIndex1) = l_ValueToWrite
                Next
            Next
        End If
        ' Asymmetry is reported ahead of out-of-range values.
        If l_Asymmetric Then Return MatrixCheckResult.Asymmetric
        If l_OutOfRangeValues Then Return MatrixCheckResult.BadValues
        Return MatrixCheckResult.OK
    End Function

#End Region


#Region "Public API To Set NumDim, Update For Changed Attachments"
    ''' <summary>
    ''' The default of -1 means the size is unchanged. Any other value resizes first, so the grid
    ''' headers rebuilt for the attachment change use the new size.
    ''' </summary>
    Public Sub UpdateAfterDisplayingAttachMoreInputsDialog(Optional ByVal p_NewSize As Integer = -1) Implements IDefineCopulaDialog.UpdateAfterDisplayingAttachMoreInputsDialog
        If p_NewSize <> -1 Then ChangeDimensionality(p_NewSize)
        UpdateWindow(DirtyState.AttachmentConfigurationChanged)
    End Sub

#End Region

#Region "Form Control Handlers"

    ''' <summary>
    ''' Messages deferred while the dialog was being set up are shown once the form is visible, so
    ''' they appear over it.
    ''' </summary>
    Private Sub ViewCopulaWindow_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        If m_DeferredTextMessage <> "" Then m_RiskContext.DisplayFormError(Me, m_DeferredTextMessage)
    End Sub

#End Region

#Region "Housekeeping Operations"

    ''' <summary>
    ''' Builds a new definition from the dialog's current state and writes it to the model.
    ''' p_NewDefinition is set before WriteToModel runs, so the caller receives the definition even
    ''' if the write throws.
    ''' </summary>
    Public Sub WriteNewCorrelationDefinitionToModel(ByRef p_NewDefinition As CorrelationDefinition) Implements IDefineCopulaDialog.WriteNewCorrelationDefinitionToModel

        ' The name is stored without its sheet qualifier. The untrimmed-of-qualifier text is still
        ' used to decide the scope on the next lines.
        Dim l_DefinitionName As String = XLRange.DequalifiedRangeReference(Trim(PalTextEditName.Text))
        Dim l_DestinationSheetRange As Microsoft.Office.Interop.Excel.Range = ExcelTextEditLocation.Manager.ReadRangeFromControl()
        ' Scope is judged against the worksheet that holds the destination range.
        Dim l_NameIsSheetScope As Boolean = XLWorksheet.ProvidesScopeForDefinedName(l_DestinationSheetRange.Parent, Trim(PalTextEditName.Text))
        Dim l_WeightsLocationRange As Microsoft.Office.Interop.Excel.Range = Nothing
        ' A weights location is only read for a matrix that uses weights and has saving of weights
        ' ticked. Otherwise Nothing is passed as the weights location.
        If m_DialogCorrelationMethod = CorrelationMethod.Matrix AndAlso m_UseWeights AndAlso PalTLPCheckSaveAdjustmentWeights.Checked Then _
            l_WeightsLocationRange = ExcelTextEditLocationOfWeights.Manager.ReadRangeFromControl()

        ' The empirical source is read on every path but is only used by the empirical branch.
        Dim l_EmpiricalSourceRange As Microsoft.Office.Interop.Excel.Range = XLRange.FromDialogDisplayString(ExcelTextEditEmpiricalSource.Text, m_RiskContext.ExcelApplication)

        Dim l_NewCorrelationDefinition As CorrelationDefinition = Nothing
        ' The Matrix method always builds a correlation matrix, whatever m_CopulaType holds. The
        ' other methods choose a builder by the copula's classification.
        If m_DialogCorrelationMethod = CorrelationMethod.Matrix Then
            l_NewCorrelationDefinition = CorrelationDefinition.CreateNewCorrelationMatrix(m_RiskContext, m_TypeOfCorrelatedFunctions,
                    l_DefinitionName, l_NameIsSheetScope, m_NumDimensions, m_AttachmentInstances, m_MatrixValues, l_DestinationSheetRange,
                    m_AdjustmentWeightValues, l_WeightsLocationRange, PalTLPCheckFormatCorrelationMatrix.Checked,
                    PalTextEditDescription.Text.Trim)
        Else
            Select Case CopulaCoreUtil.CopulaTypeClassification(m_CopulaType)
                Case CopulaClassification.Archimedean
                    ' Archimedean copulas are defined by the dimension count and the single
                    ' standard parameter, with no matrix.
                    l_NewCorrelationDefinition = CorrelationDefinition.CreateNewArchimedeanCopula(m_RiskContext,
                        l_DefinitionName, l_NameIsSheetScope, l_DestinationSheetRange,
                        m_CopulaType, m_NumDimensions, m_CopulaStdParameter,
                        m_AttachmentInstances)
                Case CopulaClassification.Elliptical
                    ' Elliptical copulas take the coefficient matrix together with the standard
                    ' parameter.
                    l_NewCorrelationDefinition = CorrelationDefinition.CreateNewEllipticalCopula(m_RiskContext,
                        l_DefinitionName, l_NameIsSheetScope, l_DestinationSheetRange,
                        m_CopulaType, m_MatrixValues, m_CopulaStdParameter,
                        m_AttachmentInstances)
                Case CopulaClassification.Empirical
                    ' Empirical copulas take the source data range and the interpolation setting
                    ' instead of any parameter.
                    l_NewCorrelationDefinition = CorrelationDefinition.CreateNewEmpiricalCopula(m_RiskContext,
                        l_DefinitionName, l_NameIsSheetScope, l_DestinationSheetRange,
                        l_EmpiricalSourceRange, PalTLPCheckEditAllowInterpolation.Checked,
                        m_AttachmentInstances)
            End Select
        End If

        p_NewDefinition = l_NewCorrelationDefinition
        ' m_SourceDefinition is passed so the write can relate the new definition to the one the
        ' dialog started from.
        l_NewCorrelationDefinition.WriteToModel(m_SourceDefinition)
    End Sub

#End Region


#Region "Update Operations"

    ''' <summary>
    ''' This is the main internal routine which updates the dialog, 
    ''' calling others as appropriate.
    ''' </summary>
    ''' <param name="p_DirtToAdd">What has changed?</param>
    ''' <remarks></remarks>
    Private Sub UpdateWindow(p_DirtToAdd As DirtyState)

        ' Flags accumulate with Or until the end of the pass, so a flag raised by one step below
        ' is seen by later steps in the same pass.
        m_DirtyState = m_DirtyState Or p_DirtToAdd
        ' Raised for the whole redraw while controls are changed in code. The graph and instance
        ' refreshes lower it briefly and then restore it.
        m_PreventEvents = True

        'The order of rewrites here is important. In particular,
        'first any changes that need to come from the underlying copula to populate the list of available types
        'are worked out, then the top panel is updated before anything that relies on the selected type

        If (m_DirtyState And (DirtyState.ActiveInstanceChanged Or DirtyState.AttachmentConfigurationChanged Or DirtyState.AttachmentCellsChanged)) <> 0 Then UpdateGridHeaders()

        'Read the Copula Correlation, Adjustment Weights Matrix and Empirical Source (if present) to see how they look in this workbook
        If (m_DirtyState And DirtyState.CopulaChanged) <> 0 Then m_ValidationState = UpdateWindow_ReadCopula()

        ' m_ValidationState is only recomputed when the copula changes. On other passes the
        ' previous result governs which central view is shown.
        If (m_DirtyState And DirtyState.CopulaChanged) <> 0 Then
            ' Only elliptical copulas have a coefficient grid. Any other type falls back to the
            ' graph view, and ActiveViewChanged is raised so the top panel and graph are rebuilt
            ' in this same pass.
            If CopulaCoreUtil.CopulaTypeClassification(m_CopulaType) <> CopulaClassification.Elliptical AndAlso m_ActiveView = DialogView.CoefficientView Then
                m_ActiveView = DialogView.GraphView
                m_DirtyState = m_DirtyState Or DirtyState.ActiveViewChanged
            End If
        End If

        If (m_DirtyState And (DirtyState.ActiveViewChanged Or DirtyState.ActiveInstanceChanged Or
                              DirtyState.CopulaChanged Or DirtyState.AttachmentConfigurationChanged Or
                              DirtyState.DisplayWeightsModeChanged Or DirtyState.TopPanelNeedsUpdate)) _
            <> 0 Then UpdateWindow_TopPanel()

        ' The weights toggle and its separator follow m_UseWeights, but only when that mode is
        ' flagged as changed.
        If (m_DirtyState And (DirtyState.DisplayWeightsModeChanged)) _
            <> 0 Then
            DXCheckButtonWeightsView.Visible = m_UseWeights
            DXPanelSeparatorWeights.Visible = m_UseWeights
        End If

        'Set up the central section of the window
        If m_ValidationState = CopulaValidationState.Valid Then
            'Write the display portion of the grid, for whichever display mode is checked
            Select Case m_ActiveView
                Case DialogView.CoefficientView : UpdateWindow_CoefficientView()
                Case DialogView.WeightView : UpdateWindow_WeightView()
                Case DialogView.GraphView : UpdateWindow_GraphView()
                Case DialogView.InstanceView : UpdateWindow_InstanceView()
            End Select
        Else
            ' When the copula is invalid, the error text replaces all four central views.
            UpdateWindow_ErrorView()
        End If

        ' When the copula is valid, exactly one of the four central controls is visible. When it
        ' is invalid, none of them is.
        DXGridCoefficients.Visible = (m_ActiveView = DialogView.CoefficientView) And (m_ValidationState = CopulaValidationState.Valid)
        DXGridWeights.Visible = (m_ActiveView = DialogView.WeightView) And (m_ValidationState = CopulaValidationState.Valid)
        PalImageGrid.Visible = (m_ActiveView = DialogView.GraphView) And (m_ValidationState = CopulaValidationState.Valid)
        GridInstances.Visible = (m_ActiveView = DialogView.InstanceView) And (m_ValidationState = CopulaValidationState.Valid)

        TLPanelErrorText.Visible = m_ValidationState <> CopulaValidationState.Valid
        ' The coefficient toggle is enabled only for a valid elliptical copula, matching the
        ' fallback to the graph view above.
        DXCheckButtonCoefficientView.Enabled = (m_ValidationState = CopulaValidationState.Valid) AndAlso
                                            (CopulaCoreUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Elliptical)

        DXCheckButtonWeightsView.Enabled = (m_ValidationState = CopulaValidationState.Valid)
        ' Sampling copulas never offer the graph view.
        If m_TypeOfCorrelatedFunctions = TypeOfCorrelatedFunctions.SamplingCopula Then
            DXCheckButtonGraphView.Enabled = False
        Else
            DXCheckButtonGraphView.Enabled = (m_ValidationState = CopulaValidationState.Valid)
        End If

        DXCheckButtonInstanceView.Enabled = (m_ValidationState = CopulaValidationState.Valid)

        ' Each toggle's checked state mirrors m_ActiveView, so at most one toggle is checked.
        DXCheckButtonCoefficientView.Checked = (m_ValidationState = CopulaValidationState.Valid) And (m_ActiveView = DialogView.CoefficientView)
        DXCheckButtonWeightsView.Checked = (m_ValidationState = CopulaValidationState.Valid) And (m_ActiveView = DialogView.WeightView)
        DXCheckButtonGraphView.Checked = (m_ValidationState = CopulaValidationState.Valid) And (m_ActiveView = DialogView.GraphView)
        DXCheckButtonInstanceView.Checked = (m_ValidationState = CopulaValidationState.Valid) And (m_ActiveView = DialogView.InstanceView)

        Try
            ' A Static local in an instance method lives once per dialog, so the first redraw of
            ' each dialog always records a view.
            Static s_FirstRun As Boolean = True
            ' After the first pass, a view is only recorded when the accumulated flags equal
            ' exactly ActiveViewChanged or exactly ActiveInstanceChanged. A pass that carries
            ' those flags combined with other changes records nothing.
            If s_FirstRun OrElse (m_DirtyState = DirtyState.ActiveViewChanged Or m_DirtyState = DirtyState.ActiveInstanceChanged) Then
                m_RiskContext.Telemetry.RecordEvent_DefineCorrelation_View(m_ActiveView.ToString)
            End If
            ' If recording throws, this line is skipped, so the next pass tries again as a first
            ' run.
            s_FirstRun = False
        Catch ex As Exception
            ' Telemetry errors are logged and swallowed so they never interrupt the redraw.
            m_RiskContext.DebugLog.WriteText("Error writing telemetry: " & ex.Message)
        End Try

        ' Clearing the flags only at the end lets every step above see the full set of changes.
        m_DirtyState = DirtyState.None
        m_PreventEvents = False

    End Sub

#Region "UpdateWindow Subroutines"

    ''' <summary>
    ''' Returns the first problem found, stopping at it, or Valid. On the way it loads m_CopulaType,
    ''' m_CopulaStdParameter, default matrices and empirical samples into the dialog's fields.
    ''' </summary>
    Private Function UpdateWindow_ReadCopula() As CopulaValidationState

        ' With the Matrix method the copula type is left as it is. Otherwise it is taken from the
        ' type combo.
        If m_DialogCorrelationMethod <> CorrelationMethod.Matrix Then
            m_CopulaType = ComboCopulaType_SelectedItem
        End If

        'Validate Empirical Settings
        If m_CopulaType = CopulaType.Empirical Then
            'Find which range is selected
            Dim l_EmpiricalSourceRange = XLRange.FromDialogDisplayString(ExcelTextEditEmpiricalSource.Text, m_RiskContext.ExcelApplication)
            ' The checks run in order: a range exists, then it has at least 2 columns, then no
            ' more than NUM_DISPLAY_SAMPLES columns, then no blanks, then only numeric values.
            If l_EmpiricalSourceRange Is Nothing Then Return CopulaValidationState.InvalidEmpiricalSourceRange
            If l_EmpiricalSourceRange.Columns.Count < 2 Then Return CopulaValidationState.EmpiricalSourceRangeTooFewColumns
            If l_EmpiricalSourceRange.Columns.Count > NUM_DISPLAY_SAMPLES Then Return CopulaValidationState.EmpiricalSourceRangeTooManyColumns
            Dim l_HasBlank As Boolean
            Dim l_HasNonNumeric As Boolean
            Dim l_EmpiricalSourceData = XLRange.Get2DDoubleArray(l_EmpiricalSourceRange, False, False,
                                                    l_HasBlank, l_HasNonNumeric)
            If l_HasBlank Then Return CopulaValidationState.EmpiricalSourceRangeHasBlanks
            If l_HasNonNumeric Then Return CopulaValidationState.EmpiricalSourceRangeHasNonNumericValues

            ' The validated data builds a copula whose NUM_DISPLAY_SAMPLES samples drive the
            ' displayed views.
            Dim l_EmpiricalCopula As New Galvator.Risk.Main.Copula(l_EmpiricalSourceData,
                                                        PalTLPCheckEditAllowInterpolation.Checked)
            m_EmpiricalRawCopulaSamples = l_EmpiricalCopula.GenerateSamples(NUM_DISPLAY_SAMPLES, RandomNumberGenerator.MersenneTwister, 0, True)
            ' The dimension count follows the number of source columns. For example, a five-column
            ' range gives five dimensions.
            ChangeDimensionality(l_EmpiricalSourceRange.Columns.Count)
        Else
            ' An elliptical copula without a matrix gets a default matrix sized to the current
            ' dimension count.
            If CopulaCoreUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Elliptical And
                    m_MatrixValues Is Nothing Then m_MatrixValues = DefaultMatrix(m_NumDimensions)

            'Get Copula Std Parameter, if this copula type has one
            If CopulaCoreUtil.CopulaHasStdArgument(m_CopulaType) Then
                Dim l_MinValue As Double = CopulaCoreUtil.CopulaMinimumStdArgument(m_CopulaType)
                Dim l_MaxValue As Double = CopulaCoreUtil.CopulaMaximumStdArgument(m_CopulaType)
                m_CopulaStdParameter = Convert.ToDouble(DXSpinEditStdParameter.Value)
                ' The range check is inclusive at both ends. NaN is rejected explicitly because it
                ' fails every comparison.
                If Double.IsNaN(m_CopulaStdParameter) OrElse
                        m_CopulaStdParameter < l_MinValue Or m_CopulaStdParameter > l_MaxValue Then Return CopulaValidationState.StandardParameterOutOfRange
                ' For the t copula the parameter is rounded only after the range check, using
                ' Math.Round's default banker's rounding, so 4.5 becomes 4.
                If m_CopulaType = CopulaType.t Then
                    m_CopulaStdParameter = Math.Round(m_CopulaStdParameter)
                End If
            End If
        End If
        Return CopulaValidationState.Valid
    End Function

    ''' <summary>
    ''' Rows that do not apply are collapsed to zero height, and rows that are shown take the height
    ''' of row 0. Rows 3 and 4 hold the weights controls, row 6 the empirical source and row 7 the
    ''' display instance.
    ''' </summary>
    Private Sub UpdateWindow_TopPanel()

        'Display and Set Weights checkbox
        Dim l_ShowWeightsLocation As Boolean = (m_DialogCorrelationMethod = CorrelationMethod.Matrix) AndAlso m_UseWeights
        TLPanelTop.RowStyles.Item(3).Height = If(l_ShowWeightsLocation, TLPanelTop.RowStyles.Item(0).Height, 0)
        PalTLPCheckSaveAdjustmentWeights.Visible = l_ShowWeightsLocation
        TLPanelTop.RowStyles.Item(4).Height = If(l_ShowWeightsLocation, TLPanelTop.RowStyles.Item(0).Height, 0)
        PalTLPLabelLocationOfWeights.Visible = l_ShowWeightsLocation
        ExcelTextEditLocationOfWeights.Visible = l_ShowWeightsLocation
        ' The weights location can only be edited while saving weights is ticked.
        PalTLPLabelLocationOfWeights.Enabled = (PalTLPCheckSaveAdjustmentWeights.Checked)
        ExcelTextEditLocationOfWeights.Enabled = (PalTLPCheckSaveAdjustmentWeights.Checked)

        ' The type combo exists only for methods other than Matrix, so it is only refreshed for
        ' them.
        If m_DialogCorrelationMethod <> CorrelationMethod.Matrix Then
            'In this section, handle changes in the combobox listing possible types.

            ComboCopulaType_Update()

        End If

        'Standard Parameter Amount
        Dim l_ShowStdParameter As Boolean = (m_DialogCorrelationMethod <> CorrelationMethod.Matrix) AndAlso
                    CopulaCoreUtil.CopulaHasStdArgument(m_CopulaType)
        PalTLPLabelStdParameter.Visible = l_ShowStdParameter
        DXSpinEditStdParameter.Visible = l_ShowStdParameter
        ' The label gets a leading character chosen by the copula type: one for Archimedean types,
        ' another for t, and plain text otherwise.
        If l_ShowStdParameter Then
            'Update label text
            If CopulaCoreUtil.CopulaTypeClassification(m_CopulaType) = CopulaClassification.Archimedean Then
                Localizer.SetControlText(PalTLPLabelStdParameter, "WithLeadingChar", ChrW(952))
            Else
                If m_CopulaType = CopulaType.t Then
                    Localizer.SetControlText(PalTLPLabelStdParameter, "WithLeadingChar", ChrW(957))
                Else
                    Localizer.SetControlText(PalTLPLabelStdParameter)
                End If
            End If
            ' The parameter turns red while validation blames it, which pairs with the message
            ' shown in the error view.
            If m_ValidationState = CopulaValidationState.StandardParameterOutOfRange Or m_ValidationState = CopulaValidationState.StandardParameterMustBeInteger Then
                DXSpinEditStdParameter.ForeColor = Drawing.Color.Red
            Else
                DXSpinEditStdParameter.ForeColor = Drawing.SystemColors.WindowText
            End If
            ' The t copula takes whole numbers, so its spin edit steps by 1 with an integer mask.
            ' The rounded value is written back so the control shows what is used.
            If m_CopulaType = CopulaType.t Then
                DXSpinEditStdParameter.Properties.Increment = 1
                DXSpinEditStdParameter.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.Numeric
                DXSpinEditStdParameter.Properties.Mask.EditMask = "d"
                DXSpinEditStdParameter.Value = m_CopulaStdParameter
            Else
                DXSpinEditStdParameter.Properties.Increment = 0.1
                DXSpinEditStdParameter.Properties.Mask.MaskType = DevExpress.XtraEditors.Mask.MaskType.None
            End If
        End If

        'Work out if special section for empirical copula is to be displayed
        Dim l_ShowEmpirical As Boolean = (m_CopulaType = CopulaType.Empirical)
        PalTLPCheckEditAllowInterpolation.Visible = l_ShowEmpirical
        PalTLPLabelEmpiricalSource.Visible = l_ShowEmpirical
        ExcelTextEditEmpiricalSource.Visible = l_ShowEmpirical
        TLPanelTop.RowStyles.Item(6).Height = If(l_ShowEmpirical, TLPanelTop.RowStyles.Item(0).Height, 0)

        ' The source range turns red for any of the five empirical failures that
        ' UpdateWindow_ReadCopula can return.
        If m_ValidationState = CopulaValidationState.InvalidEmpiricalSourceRange _
                Or m_ValidationState = CopulaValidationState.EmpiricalSourceRangeTooFewColumns _
                Or m_ValidationState = CopulaValidationState.EmpiricalSourceRangeTooManyColumns _
                Or m_ValidationState = CopulaValidationState.EmpiricalSourceRangeHasBlanks _
                Or m_ValidationState = CopulaValidationState.EmpiricalSourceRangeHasNonNumericValues Then
            ExcelTextEditEmpiricalSource.ForeColor = Drawing.Color.Red
        Else
            ExcelTextEditEmpiricalSource.ForeColor = Drawing.SystemColors.WindowText
        End If

        'Display Instance on components not in that stage
        Dim l_ShowDisplayInstance As Boolean = (m_ActiveView <> DialogView.InstanceView) And m_AttachmentInstances.Count > 1
        PalTLPLabelDisplayInstance.Visible = l_ShowDisplayInstance
        PalComboEditDisplayInstance.Visible = l_ShowDisplayInstance
        TLPanelTop.RowStyles.Item(7).Height = If(l_ShowDisplayInstance, TLPanelTop.RowStyles.Item(0).Height, 0)
        ' The picker is repopulated and reselected on every top-panel pass, even while it is
        ' hidden.
        PalComboEditDisplayInstance_PopulateControl(m_AttachmentInstances)
        PalComboEditDisplayInstance_SelectedItem = m_DisplayInstance
        ' Without the empirical section, the picker moves into the empirical controls' positions.
        ' With it, the picker returns to its saved default position.
        If l_ShowDisplayInstance Then
            If l_ShowEmpirical Then
                PalTLPLabelDisplayInstance.Location = m_PalTLPLabelDisplayInstanceDefaultLocation
                PalComboEditDisplayInstance.Location = m_PalComboEditDisplayInstanceDefaultLocation
            Else
                PalTLPLabelDisplayInstance.Location = PalTLPLabelEmpiricalSource.Location
                PalComboEditDisplayInstance.Location = ExcelTextEditEmpiricalSource.Location
            End If
        End If
    End Sub

    Private Sub UpdateWindow_CoefficientView()

        'Update the form control - the DXGridCoefficients
        DXNumericGrid_Update(WhichNumericGrid.Coefficients)
    End Sub

    Private Sub UpdateWindow_WeightView()

        'Update the form control - the DXGridWeights
        DXNumericGrid_Update(WhichNumericGrid.Weights)
    End Sub

    ''' <summary>
    ''' Structural changes (view, instance or attachments) rebuild the graph grid. Copula or
    ''' weight-mode changes only refresh it.
    ''' </summary>
    Private Sub UpdateWindow_GraphView()

        'Create or update form control - the grid of visions
        If (m_DirtyState And (DirtyState.ActiveViewChanged Or DirtyState.ActiveInstanceChanged Or
                              DirtyState.AttachmentConfigurationChanged Or DirtyState.AttachmentCellsChanged)) <> 0 Then
            PalImageGrid_Configure()

        ElseIf (m_DirtyState And DirtyState.CopulaChanged) <> 0 _
                Or (m_DirtyState And DirtyState.DisplayWeightsModeChanged) <> 0 Then
            ' Events are lowered during the refresh and the previous setting is restored
            ' afterwards, so UpdateWindow still ends with its own reset.
            Dim l_SavedPreventProperty As Boolean = m_PreventEvents
            m_PreventEvents = False
            PalImageGrid.Refresh(True)
            m_PreventEvents = l_SavedPreventProperty
        End If

    End Sub

    ''' <summary>
    ''' Changes to the view or attachment configuration rebuild the instance grid. Changes to
    ''' attachment cells alone only refresh it.
    ''' </summary>
    Private Sub UpdateWindow_InstanceView()

        'Create or update form control - the GridInstances
        If (m_DirtyState And DirtyState.ActiveViewChanged) <> 0 _
                Or (m_DirtyState And DirtyState.AttachmentConfigurationChanged) <> 0 Then
            GridInstances_ConfigureControl(m_AttachmentInstances)

        ElseIf (m_DirtyState And DirtyState.ActiveViewChanged) <> 0 _
                Or (m_DirtyState And DirtyState.AttachmentCellsChanged) <> 0 Then
            ' The previous event setting is saved and restored around the refresh, as in the graph
            ' view.
            Dim l_SavedPreventProperty As Boolean = m_PreventEvents
            m_PreventEvents = False
            GridInstances.Refresh()
            m_PreventEvents = l_SavedPreventProperty
        End If

    End Sub

    Private Sub UpdateWindow_ErrorView()

        ' Every invalid state read from the top panel has its own message here.
        PalTLPLabelError.Text = ValidationMessageFromValidationState(m_ValidationState)

    End Sub

    ''' <summary>
    ''' The text that explains why the copula read from the top panel cannot be used; empty when it is valid.
    ''' </summary>
    Private Function ValidationMessageFromValidationState(ByVal p_ValidationState As CopulaValidationState) As String

        ' The Case Else branch returns an empty string for Valid and for any state not listed.
        Select Case p_ValidationState
            Case CopulaValidationState.StandardParameterOutOfRange
                ' The message names the current type's limits.
                Return Localizer.Message("StandardParameterOutOfRange", CopulaCoreUtil.CopulaMinimumStdArgument(m_CopulaType).ToString, CopulaCoreUtil.CopulaMaximumStdArgument(m_CopulaType).ToString)
            Case CopulaValidationState.StandardParameterMustBeInteger
                Return Localizer.Message("StandardParameterMustBeInteger")
            Case CopulaValidationState.InvalidEmpiricalSourceRange
                Return Localizer.Message("SelectEmpiricalSourceRange")
            Case CopulaValidationState.EmpiricalSourceRangeTooFewColumns
                Return Localizer.Message("SelectAtLeastTwoColumnsOfData")
            Case CopulaValidationState.EmpiricalSourceRangeTooManyColumns
                ' The limit is formatted with group separators to match the column check in
                ' UpdateWindow_ReadCopula.
                Return Localizer.Message("SelectAtMostXColumnsOfData", NUM_DISPLAY_SAMPLES.ToString("N0"))
            Case CopulaValidationState.EmpiricalSourceRangeHasBlanks
                Return Localizer.Message("EmpiricalSourceRangeHasBlanks")
            Case CopulaValidationState.EmpiricalSourceRangeHasNonNumericValues
                Return Localizer.Message("EmpiricalSourceRangeHasNonNumericValues")
            Case Else
                Return ""
        End Select

    End Function

#End Region

#End Region

End Class
