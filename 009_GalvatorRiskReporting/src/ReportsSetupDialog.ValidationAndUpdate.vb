' Checks the report setup dialog's selections when OK is pressed and refreshes its controls
' whenever the report type or tile changes. ValidateForm runs the checks in order: the range text,
' then ValidateExcelRangeOnOK, then ValidateSimulationSelection, then
' ValidateTimeSeriesParameters, then a license check for sensitivities. ValidateExcelRangeOnOK
' splits the selected cells into input and output references and writes them into m_ReportSetup.
' UpdateDialog works on the m_ReportSetupUpdate copy, swaps the options panel and enables gallery
' tiles. It is skipped entirely while m_DisableUpdates is set, and UpdateSettings is the interface
' entry point that triggers it.
Option Explicit On
Option Strict On
Option Infer Off

Imports Galvator.DT.Core
Imports Galvator.DT.XLUtil
Imports Galvator.DT.CoreUI
Imports Galvator.DT.CoreUI.UILocalization
Imports Galvator.DT.Simulation
Imports Galvator.DT.Reporting
Imports Galvator.Risk.Main
Imports Excel = Microsoft.Office.Interop.Excel

#Region " ReportsSetupDialog: Outer partial class "

Partial Public Class ReportsSetupDialog

    Inherits Galvator.DT.CoreUI.GalvatorDialog

    Implements Galvator.Risk.MainUI.IReportSetupDialog

#Region " Fields "

    ' Used to store current status of validating

    ' Stores maximum range selection allowed by report being setup, and also number of inputs and outputs.

#End Region

#Region " Designer Members "

#End Region

#Region " Helper methods "

    ''' <summary>
    ''' Validates the Excel range selected by the function
    ''' </summary>
    ''' <param name="p_Range">Range selection to validate</param>
    ''' <returns>Is range valid?</returns>
    ''' <remarks>This functions also interanally updates input and output properties</remarks>
    Private Function ValidateExcelRangeOnOK(ByRef p_Range() As Excel.Range, ByVal p_SelectionType As SelectionInputOutputType) As Boolean

        ' Collects the outcome of the whole method. Once it is False, the per-type checks further
        ' down are skipped by the early return after the selection phase.
        Dim passed As Boolean = True

        ' Temporary cells lists to validate EXCEL range
        Dim p_Outputs As New List(Of SimulatedResultReference)
        ' GetOutputsAndInputsForRange fills these lists, and they are only stored into
        ' m_ReportSetup when simulation results exist.
        Dim p_Inputs As New List(Of SimulatedResultReference)

        ' In All mode the passed range is ignored. The setup's lists are filled from every
        ' available result through SetListIfAllSelectedByVal, which is given the report's maximum
        ' count.
        If PalRadioGroupSelectionMode = ReportSelectionMode.All Then ' 1 = Selection, Mode.AllItems
            ResetRangeSelectionVariables()
            SetListIfAllSelectedByVal(m_ReportSetup, m_ReportMaximumNumberInputsOutputs, m_RiskContext)
        Else
            If p_Range Is Nothing Then

                If p_SelectionType = SelectionInputOutputType.Output Then
                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoOutputCellsSelected"))
                    passed = False
                ElseIf p_SelectionType = SelectionInputOutputType.Input Then
                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoInputCellsSelected"))
                    passed = False
                ElseIf p_SelectionType = SelectionInputOutputType.InputOutput Then
                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoInputOrOutputCellsSelected"))
                    passed = False
                End If
            Else

                ' The cell limit doubles when inputs and outputs are both allowed. For example, a
                ' report maximum of 10 gives 20 cells for InputOutput and 10 for Input or Output
                ' alone.
                Dim numberOfCells As Integer
                If p_SelectionType = SelectionInputOutputType.InputOutput Then
                    numberOfCells = m_ReportMaximumNumberInputsOutputs * 2
                Else
                    numberOfCells = m_ReportMaximumNumberInputsOutputs
                End If
                Dim exceededMaximumCellsLimit As Boolean
                ' The deduplicated array replaces the caller's array through ByRef. ValidateForm
                ' then builds the selector's display text from this reduced array, not the raw
                ' selection.
                p_Range = XLRange.RemoveDuplicatedCells(m_RiskContext, p_Range, numberOfCells, exceededMaximumCellsLimit)

                If exceededMaximumCellsLimit Then
                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("ExceededMaximumLimitOfCells", numberOfCells.ToString))
                    passed = False
                End If
                ' Returning here happens before ResetRangeSelectionVariables, so the previously
                ' stored input and output counts are left as they were.
                If Not passed Then
                    ValidateExcelRangeOnOK = False
                    Return ValidateExcelRangeOnOK
                End If

                ' The counters are cleared first so that GetOutputsAndInputsForRange recounts
                ' m_NumberOfOutputs and m_NumberOfInputs from this selection only.
                ResetRangeSelectionVariables()
                GetOutputsAndInputsForRange(p_Range, _
                                            m_SimulatedResults, _
                                            p_Outputs, _
                                            p_Inputs, _
                                            m_NumberOfOutputs, _
                                            m_NumberOfInputs, _
                                            numberOfCells)

                ' The list-level checks inside this loop do not depend on the current cell. They
                ' are repeated for each non-null cell until one of them fails and exits the loop.
                For Each singleCell As Excel.Range In p_Range

                    If Not singleCell Is Nothing Then
                        If singleCell.Cells.Count < 1 Then
                            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoCellsSelected"))
                            passed = False
                            Exit For
                        Else
                            ' Without simulation results, the workbook and count checks are
                            ' skipped, and the collected lists are not written into m_ReportSetup.
                            If Not m_ReportSetup.HasSimulationResults Then
                                Continue For
                            End If
                            ' Every selected cell must belong to the workbook the dialog was
                            ' opened for. A cell from another workbook ends validation at once.
                            If XLRange.ParentWorkbook(singleCell) IsNot m_CurrentWorkbook Then
                                m_RiskContext.DisplayFormMessage(Me, _
                                                                 Localizer.Message("SelectedCellsAreNotLocatedInActiveWorkbook"))
                                ValidateExcelRangeOnOK = False
                                Return ValidateExcelRangeOnOK
                            Else
                                ' Each kind is capped separately at the report maximum, not at the
                                ' doubled cell limit used for InputOutput.
                                If p_Outputs.Count > m_ReportMaximumNumberInputsOutputs Then
                                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("ExceededMaximumLimitOfOutputs", m_ReportMaximumNumberInputsOutputs.ToString))
                                    passed = False
                                    Exit For
                                ElseIf p_Inputs.Count > m_ReportMaximumNumberInputsOutputs Then
                                    m_RiskContext.DisplayFormMessage(Me, Localizer.Message("ExceededMaximumLimitOfInputs", m_ReportMaximumNumberInputsOutputs.ToString))
                                    passed = False
                                    Exit For
                                End If
                                If Not passed Then Continue For

                                ' The setup is updated here, before the per-type checks below. A
                                ' later failure therefore still leaves these new lists and counts
                                ' in m_ReportSetup.
                                m_ReportSetup.OutputResultsRef = p_Outputs
                                m_ReportSetup.InputResultsRef = p_Inputs
                                m_ReportSetup.NumberOfOutputs = m_NumberOfOutputs
                                m_ReportSetup.NumberOfInputs = m_NumberOfInputs
                                If p_SelectionType = SelectionInputOutputType.Output Then
                                    If m_ReportSetup.OutputResultsRef.Count < 1 Then
                                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoOutputCellsSelected"))
                                        passed = False
                                        Exit For
                                    End If
                                ElseIf p_SelectionType = SelectionInputOutputType.Input Then
                                    If m_ReportSetup.InputResultsRef.Count < 1 Then
                                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoInputCellsSelected"))
                                        passed = False
                                        Exit For
                                    ElseIf m_ReportSetup.ReportType = ReportType.InputsV8 AndAlso m_ReportSetup.SubTypeInputs = ReportInputsSubType.TimeSeries Then
                                        Dim foundTimeSeries As Boolean = False
                                        For Each inputResults As SimulatedResultReference In m_ReportSetup.InputResultsRef
                                            Dim simResults As SimulatedResult = DirectCast(m_RiskContext.SimulationResults.SimulatedInputResult(inputResults.ItemIndex), SimulatedResult)
                                            If simResults.IsTimeSeriesInput Then
                                                ' At least 1 time series selected
                                                foundTimeSeries = True
                                                Exit For
                                            End If
                                        Next inputResults
                                        If Not foundTimeSeries Then
                                            ' There are no time series in the selection
                                            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoTimeSeriesCellsSelected"))
                                            passed = False
                                            Exit For
                                        End If
                                    End If
                                ElseIf p_SelectionType = SelectionInputOutputType.InputOutput Then
                                    ' For a combined selection, only a selection with neither
                                    ' inputs nor outputs is rejected.
                                    If (m_ReportSetup.InputResultsRef.Count < 1) And (m_ReportSetup.OutputResultsRef.Count < 1) Then
                                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoInputOrOutputCellsSelected"))
                                        passed = False
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Else
                        m_RiskContext.DisplayFormMessage(Me, Localizer.Message("NoCellsSelected"))
                        passed = False
                        Exit For
                    End If
                Next singleCell
            End If
        End If

        ' The per-report-type checks below run only when the selection phase passed and simulation
        ' results exist.
        If Not passed Then
            Return passed
        ElseIf Not m_ReportSetup.HasSimulationResults Then
            ' There are no simulations results, no need to check anything as there are no selections to be viewed
            Return passed
        End If

        Dim missingOutputs As Boolean = False
        Dim missingInputs As Boolean = False
        Dim missingInputsInOverlayInputs As Boolean = False
        Dim missingOutputsInOverlayOutputs As Boolean = False

        Dim noOutputsOrInputsSelected As Boolean = False

        ' Each report type sets at most one of the flags below, so at most one message is shown by
        ' the blocks that follow.
        Select Case m_ReportSetup.ReportType

            Case ReportType.OutputsV8

                ' The overlay test is checked first, so in the overlay layout both 0 and 1 outputs
                ' produce the two-outputs message. For example, 1 output with
                ' OutputsOverlaidOutputs sets the overlay flag rather than missingOutputs.
                If ((m_ReportSetup.OutputResultsRef.Count <= 1) And (m_ReportSetup.ReportUniversalLayoutStyle = ReportUniversalLayoutStyle.OutputsOverlaidOutputs)) Then
                    missingOutputsInOverlayOutputs = True
                ElseIf m_ReportSetup.OutputResultsRef.Count <= 0 Then
                    missingOutputs = True
                End If

            Case ReportType.InputsV8

                ' The same ordering applies to overlaid inputs: fewer than two inputs in that
                ' layout is reported as an overlay problem.
                If ((m_ReportSetup.InputResultsRef.Count <= 1) And (m_ReportSetup.ReportUniversalLayoutStyle = ReportUniversalLayoutStyle.InputsOverlaidInputs)) Then
                    missingInputsInOverlayInputs = True
                ElseIf m_ReportSetup.InputResultsRef.Count <= 0 Then
                    missingInputs = True
                End If

            Case ReportType.SummaryStatisticsV8

                ' A sub-type of None accepts either kind, so it fails only when both lists are
                ' empty. A specific sub-type requires at least one item of that kind.
                If m_ReportSetup.SubTypeSummary <> ReportSummarySubType.None Then
                    If m_ReportSetup.SubTypeSummary = ReportSummarySubType.Outputs Then
                        missingOutputs = If(m_ReportSetup.OutputResultsRef.Count > 0, False, True)
                    ElseIf m_ReportSetup.SubTypeSummary = ReportSummarySubType.Inputs Then
                        missingInputs = If(m_ReportSetup.InputResultsRef.Count > 0, False, True)
                    End If
                Else
                    noOutputsOrInputsSelected = (m_ReportSetup.OutputResultsRef.Count <= 0) And (m_ReportSetup.InputResultsRef.Count <= 0)
                End If

            Case ReportType.DetailedStatisticsV8
                If m_ReportSetup.SubTypeDetails <> ReportDetailsSubType.None Then
                    If m_ReportSetup.SubTypeDetails = ReportDetailsSubType.Outputs Then
                        missingOutputs = If(m_ReportSetup.OutputResultsRef.Count > 0, False, True)
                    ElseIf m_ReportSetup.SubTypeDetails = ReportDetailsSubType.Inputs Then
                        missingInputs = If(m_ReportSetup.InputResultsRef.Count > 0, False, True)
                    End If
                Else
                    noOutputsOrInputsSelected = (m_ReportSetup.OutputResultsRef.Count <= 0) And (m_ReportSetup.InputResultsRef.Count <= 0)
                End If

            ' Sensitivity reports, and scenario reports in the next case, always need at least one
            ' output, whatever their sub-type.
            Case ReportType.SensitivitiesV8

                missingOutputs = m_ReportSetup.OutputResultsRef.Count <= 0

            Case ReportType.ScenariosV8

                missingOutputs = m_ReportSetup.OutputResultsRef.Count <= 0

            Case ReportType.SimulationData

                If (m_ReportSetup.SubTypeSimulationData <> ReportSimulationDataSubType.None) Then
                    If (m_ReportSetup.SubTypeSimulationData = ReportSimulationDataSubType.Inputs) Then
                        missingInputs = If(m_ReportSetup.InputResultsRef.Count > 0, False, True)
                    ElseIf (m_ReportSetup.SubTypeSimulationData = ReportSimulationDataSubType.Outputs) Then
                        missingOutputs = If(m_ReportSetup.OutputResultsRef.Count > 0, False, True)
                    End If
                Else
                    noOutputsOrInputsSelected = (m_ReportSetup.OutputResultsRef.Count <= 0) And (m_ReportSetup.InputResultsRef.Count <= 0)
                End If

        End Select

        ' Setting DialogResult to None keeps the dialog open after the failed OK, so the user can
        ' correct the selection.
        If missingInputs Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("AtLeastOneInputMustBeSelected"))
            Me.DialogResult = Windows.Forms.DialogResult.None
            passed = False
        End If

        If missingOutputs Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("AtLeastOneOutputMustBeSelected"))
            Me.DialogResult = Windows.Forms.DialogResult.None
            passed = False
        End If

        If noOutputsOrInputsSelected Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("AtLeastOneOutputOrInputMustBeSelected"))
            Me.DialogResult = Windows.Forms.DialogResult.None
            passed = False
        End If

        If missingInputsInOverlayInputs Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("AtLeastTwoInputsMustBeSelectedToCreateOverlayInputsReport"))
            Me.DialogResult = Windows.Forms.DialogResult.None
            passed = False
        End If

        If missingOutputsInOverlayOutputs Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("AtLeastTwoOutputsMustBeSelectedToCreateOverlayOutputsReport"))
            Me.DialogResult = Windows.Forms.DialogResult.None
            passed = False
        End If

        Return passed
    End Function

    ''' <summary>
    ''' Validate the selections made on the time-series (such as the inner and outer band)
    ''' </summary>
    ''' <returns>Indication that selections are valid</returns>
    Private Function ValidateTimeSeriesParameters() As Boolean
        ' The two bands are only compared for an inputs report with the time-series sub-type.
        ' Every other report type passes this check unchanged.
        Dim fsOuterBand As SummaryGraphRange = m_ReportTimeSeriesOptions.InnerBand
        Dim fsInnerBand As SummaryGraphRange = m_ReportTimeSeriesOptions.OuterBand
        If (m_ReportSetup.ReportType <> ReportType.InputsV8) OrElse (m_ReportSetup.SubTypeInputs <> ReportInputsSubType.TimeSeries) Then
            Return True
        ElseIf fsOuterBand = fsInnerBand Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("OuterBandCannotBeSameAsInnerBand"))
            Return False
        ElseIf (((CInt(fsOuterBand) < 5) And (CInt(fsInnerBand) < 5)) Or ((CInt(fsOuterBand) >= 5) And (CInt(fsInnerBand) >= 5))) AndAlso (CInt(fsOuterBand) > CInt(fsInnerBand)) Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("OuterBandIsNarrowerThanInnerBand"))
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Function used to perform validations on OK button.
    ''' </summary>
    Private Function ValidateForm() As Boolean

        ' Get all items selected
        Dim selectedRanges() As Excel.Range = ExcelTextRangeSelector.SelectedRanges

        ' The range text is only checked for syntax when the user chose specific items. In All
        ' mode the typed text is irrelevant.
        If PalRadioGroupSelectionModeSomeItems.Checked Then
            If Not ExcelTextRangeSelector.ValidateSelectedRanges Then
                m_RiskContext.DisplayFormMessage(Me, Localizer.Message("InvalidSelectedRange"))
                Return False
            End If
        End If

        ' This call may replace selectedRanges with its deduplicated form. The display text set
        ' below relies on that.
        If Not ValidateExcelRangeOnOK(selectedRanges, m_SelectionType) Then Return False

        ' Next blocks avoid that 'ExcelTextRangeSelector_RangeTextChanged' gets triggered when the control text changes.
        ' If 'ExcelTextRangeSelector_RangeTextChanged' gets triggered, then the text in the control gets validated 
        ' while the user is typing it (that is undesired, the validation must be called on the click of the K button)
        m_IsValidating = True
        ' Set display address for range selector
        ExcelTextRangeSelector.Value = FormulaUtil.ParseRangeOfArrayToString(m_RiskContext, selectedRanges, False, False)
        m_IsValidating = False

        ' The simulation and time-series checks run only after the range selection has passed and
        ' been written back to the selector.
        If Not ValidateSimulationSelection() Then Return False

        If Not ValidateTimeSeriesParameters() Then Return False

        ' Make sure license allows tornado graphs
        Dim validSensitivitySetting As Boolean = True
        ' The license check applies only when the sensitivity selector is enabled and the report
        ' is an outputs or sensitivities report. Any other calculation method leaves
        ' validSensitivitySetting True.
        If m_ReportGeneralOptions.PalEnumSensitivitiesSelection.Enabled Then
            If (m_ReportSetup.ReportType = ReportType.OutputsV8) Or (m_ReportSetup.ReportType = ReportType.SensitivitiesV8) Then
                Dim cachedSensitivitySetting As SensitivityTornadoFormat = SensitivitySettings.CalculationMethod
                If cachedSensitivitySetting = SensitivityTornadoFormat.CorrelationCoefficients Then
                    validSensitivitySetting = m_RiskContext.PackFeatureIsLicensed(PackFeature.tornado_graphs3)
                ElseIf cachedSensitivitySetting = SensitivityTornadoFormat.RegressionCoefficients Then
                    validSensitivitySetting = m_RiskContext.PackFeatureIsLicensed(PackFeature.beta_coefficients3)
                End If
            End If
        End If
        If Not validSensitivitySetting Then
            m_RiskContext.DisplayFormMessage(Me, Localizer.Message("InvalidTornadoSelectionLicenseRestriction"))
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Adds p_Range to p_MainRange only when the two do not intersect. An overlapping range is
    ''' dropped as a whole rather than trimmed. When p_MainRange is Nothing, the result is whatever
    ''' XLRange.Union returns for a Nothing main range.
    ''' </summary>
    Private Shared Function RangeUnionNoOverlapping(ByRef p_ExcelApplication As Excel.Application, ByVal p_MainRange As Excel.Range, ByVal p_Range As Excel.Range) As Excel.Range

        If Not p_MainRange Is Nothing Then
            If p_ExcelApplication.Intersect(p_Range, p_MainRange) Is Nothing Then
                p_MainRange = XLRange.Union(p_MainRange, p_Range)
            End If
        Else
            p_MainRange = XLRange.Union(p_MainRange, p_Range)
        End If

        Return p_MainRange

    End Function

#End Region

#Region " Update dialog "

    ''' <summary>
    ''' Refreshes the dialog for the current setup's report type, and does nothing when no setup has
    ''' been assigned yet.
    ''' </summary>
    Private Sub UpdateDialog()
        If m_DisableUpdates Then Return ' avoid inadvertently calling subroutines
        If Not m_ReportSetup Is Nothing Then
            UpdateDialog(m_ReportSetup.ReportType)
        End If
    End Sub

    Private Sub UpdateDialog(ByVal p_ReportType As ReportType)

        ' The flag is checked again here because this overload is also called directly, for
        ' example from UpdateSettings.
        If m_DisableUpdates Then Exit Sub

        ' Layout is suspended while controls are swapped and resized, and resumed once at the end
        ' of the method.
        SuspendLayout()

        Dim tempRange As Excel.Range

        ' The selector's current text is parsed back into a range and revalidated on every
        ' refresh, not only on OK.
        tempRange = XLRange.FromDialogDisplayString(ExcelTextRangeSelector.Text, m_RiskContext.ExcelApplication)

        ValidateExcelRangeForUpdate(tempRange, m_SelectionType)

        ' In All mode the simulation count reflects completed simulations when results exist, and
        ' otherwise the configured number of simulations.
        Dim selectionMode As ReportSelectionMode = PalRadioGroupSelectionMode
        Select Case selectionMode
            Case ReportSelectionMode.All
                If m_ReportSetupUpdate.HasSimulationResults Then
                    m_ReportSetupUpdate.NumberOfSimulations = m_SimulatedResults.NumCompletedSimulations
                Else
                    m_ReportSetupUpdate.NumberOfSimulations = m_ReportSetupUpdate.SimulationSettings.NumSimulations
                End If
        End Select

        ' The report type is set on the update copy before GetDialogStateForUpdates reads the
        ' dialog state into it.
        m_ReportSetupUpdate.ReportType = p_ReportType

        GetDialogStateForUpdates(m_ReportSetupUpdate)

        ' The range text box is editable only in Selection mode.
        ExcelTextRangeSelector.Enabled = selectionMode = ReportSelectionMode.Selection

        ' The layout style comes from the update copy, while the simulation count comes from
        ' m_ReportSetup.
        m_ReportGeneralOptions.UpdateControlStatus(m_ReportSetupUpdate.ReportUniversalLayoutStyle, m_ReportSetup.NumberOfSimulations)

        ' The options panel is replaced only when the report type changed or a tile changed. Only
        ' inputs and simulation-data reports swap panels, and every other type keeps whatever
        ' panel is currently in cell (0, 2).
        If m_CurrentReportType <> p_ReportType Or m_TileIsChanged Then

            If p_ReportType = ReportType.InputsV8 Then ' Overlay inputs 
                RemoveOptionsFromPanel()
                ' The selected tile's Tag is parsed as an inputs sub-type. The time-series tile
                ' gets the time-series options, and any other inputs tile gets the general
                ' options.
                If ParseEnumFromString(Of ReportInputsSubType)(TileBarReportGallery.SelectedItem.Tag.ToString) = ReportInputsSubType.TimeSeries Then
                    TLPanelOuter.Controls.Add(m_ReportTimeSeriesOptions, 0, 2)
                Else
                    TLPanelOuter.Controls.Add(m_ReportGeneralOptions, 0, 2)
                End If
            ElseIf p_ReportType = ReportType.SimulationData Then
                RemoveOptionsFromPanel()
                TLPanelOuter.Controls.Add(m_ReportSimulationDataOptions, 0, 2)
            End If

        End If

        ' The fifth tile needs at least two simulations. The count guard avoids indexing past the
        ' end of a shorter gallery.
        If TileBarGroupReportsGallery.Items.Count > 4 Then
            TileBarGroupReportsGallery.Items.Item(4).Enabled = m_ReportSetupUpdate.NumberOfSimulations >= 2
        End If

        ' Tiles are enabled by position, so these indexes depend on the gallery's item order for
        ' each report type. Some cases below override tile 4 set just above.
        If m_ReportSetup.HasSimulationResults Then ' Simulations already run
            Select Case p_ReportType
                Case ReportType.OutputsV8
                    ' For example, with one simulated output, tile 3 is disabled, and with one
                    ' completed simulation, tile 4 is disabled.
                    TileBarGroupReportsGallery.Items.Item(3).Enabled = m_SimulatedResults.NumOutputs > 1
                    TileBarGroupReportsGallery.Items.Item(4).Enabled = m_SimulatedResults.NumCompletedSimulations > 1
                Case ReportType.InputsV8
                    TileBarGroupReportsGallery.Items.Item(1).Enabled = m_SimulatedResults.NumInputsWithSavedSamples > 1
                    TileBarGroupReportsGallery.Items.Item(2).Enabled = m_SimulatedResults.NumCompletedSimulations > 1
                    TileBarGroupReportsGallery.Items.Item(3).Enabled = DialogConfiguration.SupportsTimeSeries AndAlso AreTimeSeriesFunctionsAvailable(m_SimulatedResults)
                Case ReportType.SensitivitiesV8
                    TileBarGroupReportsGallery.Items.Item(2).Enabled = DialogConfiguration.SupportsScatterPlots
                Case ReportType.ScenariosV8
                    TileBarGroupReportsGallery.Items.Item(1).Enabled = DialogConfiguration.SupportsScenarioGraphs
                    TileBarGroupReportsGallery.Items.Item(2).Enabled = DialogConfiguration.SupportsScatterPlots
            End Select
        Else ' Simulations not yet run
            ' Before any simulation, availability can only be judged from the configured
            ' simulation count, so several tiles are simply enabled.
            Select Case p_ReportType
                Case ReportType.OutputsV8
                    TileBarGroupReportsGallery.Items.Item(3).Enabled = True 'SimulateRestrictionsAdjustment1
                    TileBarGroupReportsGallery.Items.Item(4).Enabled = m_ReportSetup.SimulationSettings.NumSimulations > 1
                Case ReportType.InputsV8
                    TileBarGroupReportsGallery.Items.Item(1).Enabled = True 'SimulateRestrictionsAdjustment1
                    TileBarGroupReportsGallery.Items.Item(2).Enabled = m_ReportSetup.SimulationSettings.NumSimulations > 1
                    TileBarGroupReportsGallery.Items.Item(3).Enabled = True 'SimulateRestrictionsAdjustment1
            End Select
        End If

        ' The dialog width follows the first column's configured width, and the current height is
        ' kept.
        ClientSize = New Size(CInt(TLPanelWidth.ColumnStyles(0).Width), ClientSize.Height)

        DXButtonPreview.Visible = True
        Localizer.SetControlText(DXButtonPreview, "Preview")
        ' Each refresh returns the Preview button to its normal, non-preview state.
        m_PreviewMode = False

        ' The open-in-application choice is kept in m_SavedDestination while PDF forces it on.
        ' Going Excel to PDF saves the user's state, forces Checked and disables the box. Because
        ' the box is then disabled, a second PDF refresh does not overwrite the saved state with
        ' the forced value. Returning to Excel restores the saved state.
        Select Case ComboPlacementIndexToApplicationType(PalEnumComboApplicationType.SelectedEnum)
            Case ReportDestinationType.Excel
                DXCheckOpenInApplication.CheckState = m_SavedDestination
                DXCheckOpenInApplication.Enabled = True
            Case ReportDestinationType.PDF
                If DXCheckOpenInApplication.Enabled Then m_SavedDestination = DXCheckOpenInApplication.CheckState
                DXCheckOpenInApplication.CheckState = CheckState.Checked
                DXCheckOpenInApplication.Enabled = False
            Case ReportDestinationType.PrintPreview
                DXCheckOpenInApplication.CheckState = CheckState.Unchecked
                DXCheckOpenInApplication.Enabled = False
            Case Else
                DXCheckOpenInApplication.CheckState = CheckState.Unchecked
                DXCheckOpenInApplication.Enabled = False
        End Select

        ' Preview is only possible once simulation results exist.
        DXButtonPreview.Enabled = m_ReportSetup.HasSimulationResults

        ' The simulation selector label is formatted with the value 10 as its only argument.
        Localizer.SetControlText(PalTLPSimulationSelectorLabel, Nothing, 10.ToString, Nothing, Nothing)

        ResumeLayout()

    End Sub

#End Region

#Region " Implement IReportSetupDialog "

    ''' <summary>
    ''' Replaces the setup this dialog validates against and immediately refreshes all controls for
    ''' its report type.
    ''' </summary>
    Public Sub UpdateSettings(ByVal settings As Main.ReportSetup) Implements MainUI.IReportSetupDialog.UpdateSettings
        m_ReportSetup = settings
        UpdateDialog(m_ReportSetup.ReportType)
    End Sub

#End Region

#Region " Initialize Controls "

    ''' <summary>
    ''' The application-type combo hides its text editor, so it can only be changed by picking an
    ''' item. The selection mode starts as All.
    ''' </summary>
    Friend Sub InitializeControls()

        ' Initialize controls and settings to default values
        PalEnumComboApplicationType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.HideTextEditor
        PalRadioGroupSelectionMode = ReportSelectionMode.All

    End Sub

#End Region

End Class

#End Region
