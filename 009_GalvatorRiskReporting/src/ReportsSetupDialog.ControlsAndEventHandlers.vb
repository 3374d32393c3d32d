' Lays out the report setup dialog and reacts to its controls. SetupControls arranges the window
' for a chosen report type: it mounts one option panel in the outer table, sets whether inputs,
' outputs or both are picked, enables the simulation selector, and then restores the All/Selected
' mode and Excel range from the ReportSetup before filling its result references. Range edits,
' radio changes, option-panel events and combo changes all end in UpdateDialog, and range edits
' first clear the stored references and counts. ValidateExcelRangeForUpdate checks a range against
' the per-kind limit on a separate setup copy. The preview button switches between the setup view
' and a rendered report, and the gear menu and tile bar pass settings outward by raising events.
Imports DevExpress.XtraReports.UI
Imports Galvator.DT.Reporting
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports DevExpress.Utils
Imports DevExpress.XtraEditors
Imports DevExpress.Utils.Menu
Imports Galvator.DT.CoreUI
Imports Galvator.Risk.MainUI
Imports System.ComponentModel


Partial Public Class ReportsSetupDialog
    Inherits GalvatorDialog
    Implements IReportSetupDialog

#Region " Private Methods Supporting Changes to the Dialog Display or Underlying Data "

    ''' <summary>
    ''' Rebuilds the dialog for one report type, and the order of steps matters. The option panel
    ''' and m_SelectionType are set first, then the simulation list, and
    ''' SetupSelectionBasedOnReportType runs after the simulation list is ready. A report type that
    ''' no Case names leaves cell (0, 2) empty after RemoveOptionsFromPanel and keeps the previous
    ''' m_SelectionType.
    ''' </summary>
    Friend Sub SetupControls(p_ReportType As ReportType)
        Dim l_CanSelectMultipleSimulations As Boolean

        ' Clears cell (0, 2) before the new panel is added, so the outer table never holds two
        ' option panels in the same cell.
        Call RemoveOptionsFromPanel()

        Select Case p_ReportType

            Case ReportType.OutputsV8
                m_SelectionType = SelectionInputOutputType.Output
                Localizer.SetWindowCaption("OutputReportSetup", Nothing, Nothing, Nothing)
                TLPanelOuter.Controls.Add(m_ReportGeneralOptions, 0, 2)
            Case ReportType.InputsV8
                m_SelectionType = SelectionInputOutputType.Input
                Localizer.SetWindowCaption("InputReportSetup", Nothing, Nothing, Nothing)
                ' Check if we want to Show TimeSeries options instead of ReportGeneralOptions instance
                If (m_ReportSetup.SubTypeInputs = ReportInputsSubType.TimeSeries) Then
                    ' Add this control as an instance of ReportTimeSeriesOptions
                    TLPanelOuter.Controls.Add(m_ReportTimeSeriesOptions, 0, 2)
                Else ' All other standard types, which share in the same General Report Options
                    TLPanelOuter.Controls.Add(m_ReportGeneralOptions, 0, 2)
                End If

            Case ReportType.DetailedStatisticsV8
                m_SelectionType = SelectionInputOutputType.InputOutput
                Localizer.SetWindowCaption("DetailedStatisticsSetup", Nothing, Nothing, Nothing)
                TLPanelOuter.Controls.Add(m_ReportGeneralOptions, 0, 2)
            Case ReportType.SummaryStatisticsV8
                m_SelectionType = SelectionInputOutputType.InputOutput
                Localizer.SetWindowCaption("SummaryStatisticsSetup", Nothing, Nothing, Nothing)
                TLPanelOuter.Controls.Add(m_ReportGeneralOptions, 0, 2)
            Case ReportType.SensitivitiesV8
                m_SelectionType = SelectionInputOutputType.Output
                Localizer.SetWindowCaption("SensitivityReportSetup", Nothing, Nothing, Nothing)
                TLPanelOuter.Controls.Add(m_ReportGeneralOptions, 0, 2)
            Case ReportType.ScenariosV8
                m_SelectionType = SelectionInputOutputType.Output
                Localizer.SetWindowCaption("ScenariosReportSetup", Nothing, Nothing, Nothing)

                ' The scenario labels are filled before the scenario group is shown, so it never
                ' appears with text from an earlier setup.
                SetScenariosTextBoxesOnUpdate()
                TLPanelOuter.Controls.Add(DXGroupOptionsScenarios, 0, 2)
            Case ReportType.SimulationData
                m_SelectionType = SelectionInputOutputType.InputOutput
                Localizer.SetWindowCaption("SimulationDataSetup", Nothing, Nothing, Nothing)
                TLPanelOuter.Controls.Add(m_ReportSimulationDataOptions, 0, 2)
        End Select

        SetupSimulationList()

        ' With results, the count is the simulations that actually completed; without results, it
        ' is the configured count. For example, 3 configured but only 1 completed disables the
        ' selector once results exist.
        If m_ReportSetup.HasSimulationResults Then
            l_CanSelectMultipleSimulations = m_SimulatedResults.NumCompletedSimulations > 1
        Else
            l_CanSelectMultipleSimulations = m_ReportSetup.SimulationSettings.NumSimulations > 1
        End If

        PalTLPSimulationSelectorLabel.Enabled = l_CanSelectMultipleSimulations
        PalComboEditSimulationSelector.Properties.ShowCustomButton = l_CanSelectMultipleSimulations
        PalComboEditSimulationSelector.Enabled = l_CanSelectMultipleSimulations

        ' Setup mode shows only the first column of TLPanelWidth. DXButtonPreview_Click widens the
        ' window to the whole panel to reveal the rendered preview.
        Me.ClientSize = New Size(TLPanelWidth.ColumnStyles(0).Width, Me.ClientSize.Height)

        ' While a preview is showing, the Preview button stays hidden when the controls are
        ' rebuilt.
        DXButtonPreview.Visible = Not m_PreviewMode

        SetupSelectionBasedOnReportType(p_ReportType, m_ReportSetup)

        SetComboControlsFromReportSetup(m_ReportSetup)

        ' The saved check state is kept so that a later change to the check box can be compared
        ' with, or put back to, the value loaded from the setup.
        DXCheckOpenInApplication.Checked = m_ReportSetup.OpenGeneratedReport
        m_SavedDestination = DXCheckOpenInApplication.CheckState

        If m_MultipleReportSetup Then

            'this code sets the height of the dialog and the TLPanelOuter to be just
            'the height of the rows above the bottom row, which is hidden

            Me.SuspendLayout()
            ' The bottom row's height is read before the row is hidden and its style is zeroed.
            ' Read afterwards it would come back as 0, and the window would not shrink.
            Dim l_BottomRowHeight = TLPanelOuter.GetRowHeights()(3)
            ' AutoSize is turned off so the main panel keeps the reduced height instead of growing
            ' back around the hidden row.
            DXPanelMain.AutoSize = False
            HideRowControls(3, TLPanelOuter, True)
            TLPanelOuter.RowStyles(3).Height = 0
            TLPanelOuter.Height -= l_BottomRowHeight
            Me.Height -= (l_BottomRowHeight + 2) 'add 2 so doesn't overlap horizontal edge

            PanelPreview.Height = TLPanelOuter.Height

            ' Zero margins let the option panels sit flush in the shortened table when the dialog
            ' is used for multiple report setups.
            m_ReportGeneralOptions.Margin = New Padding(0, 0, 0, 0)
            m_ReportTimeSeriesOptions.Margin = New Padding(0, 0, 0, 0)
            m_ReportSimulationDataOptions.Margin = New Padding(0, 0, 0, 0)
            Me.ResumeLayout()
        End If
    End Sub

    ''' <summary>
    ''' Fills the three scenario labels from the first three entries of the scenario list, passing
    ''' their 1-based positions 1, 2 and 3. The list must hold at least three scenarios.
    ''' </summary>
    Private Sub SetScenariosTextBoxesOnUpdate()

        DXLabelScenario1.Text = m_ReportSetup.ScenariosAnalysisSetting.Scenarios(0).Description(m_RiskContext, 1, False)
        DXLabelScenario2.Text = m_ReportSetup.ScenariosAnalysisSetting.Scenarios(1).Description(m_RiskContext, 2, False)
        DXLabelScenario3.Text = m_ReportSetup.ScenariosAnalysisSetting.Scenarios(2).Description(m_RiskContext, 3, False)

    End Sub

    ''' <summary>
    ''' Determin which mode the default selection should be, whether
    ''' All or Selected radio button is be selected when the Report
    ''' setup displayed for the selected Report Type.
    ''' </summary>
    ''' <param name="p_ReportType"></param>
    ''' <param name="p_ReportSetup"></param>
    ''' <remarks></remarks>
    Private Sub SetupSelectionBasedOnReportType(p_ReportType As ReportType, ByRef p_ReportSetup As ReportSetup)
        ' Holds the mode that decides which references UpdateReportReferences gathers. It is
        ' chosen separately from the radio state set above.
        Dim l_ReportSelectionMode As ReportSelectionMode

        ' Each report type keeps its own All/Selected choice in the ReportSetup. Switching types
        ' therefore restores that type's last mode instead of carrying over the current radio
        ' state. A stored None leaves the radios as they are, because the property setter ignores
        ' it.
        Select Case p_ReportType
            Case ReportType.OutputsV8
                Me.PalRadioGroupSelectionMode = p_ReportSetup.SelectedOutputMode
            Case ReportType.InputsV8
                Me.PalRadioGroupSelectionMode = p_ReportSetup.SelectedInputMode
            Case ReportType.SummaryStatisticsV8
                Me.PalRadioGroupSelectionMode = p_ReportSetup.SelectedSummaryMode
            Case ReportType.DetailedStatisticsV8
                Me.PalRadioGroupSelectionMode = p_ReportSetup.SelectedDetailsMode
            Case ReportType.SensitivitiesV8
                Me.PalRadioGroupSelectionMode = p_ReportSetup.SelectedSensitivityMode
            Case ReportType.ScenariosV8
                Me.PalRadioGroupSelectionMode = p_ReportSetup.SelectedScenariosMode
            Case ReportType.SimulationData
                Me.PalRadioGroupSelectionMode = p_ReportSetup.SelectedSimulationDataMode
        End Select

        ' With no stored range, the selector is cleared and disabled, so only the All mode can
        ' give references until a range is entered.
        If IsNothing(p_ReportSetup.SelectedExcelRange) Then
            ExcelTextRangeSelector.Text = ""
            ExcelTextRangeSelector.Enabled = False
        Else
            ' The stored range is turned back into the text form the selector shows.
            ExcelTextRangeSelector.Value =
                    FormulaUtil.ParseRangeOfArrayToString(m_RiskContext, p_ReportSetup.SelectedExcelRange, True, False)
            ExcelTextRangeSelector.Enabled = True
        End If

        '********************************************************
        ' SELECT ALL MODE CHECK
        ' Select the mode which retrieves the inputs/output references based on the selection type
        '********************************************************
        l_ReportSelectionMode = p_ReportSetup.SelectedOutputMode
        ' This Select reads p_ReportSetup.ReportType rather than p_ReportType. OutputsV8, and any
        ' type not listed, fall back to the output mode set just above.
        Select Case p_ReportSetup.ReportType
            Case ReportType.InputsV8
                l_ReportSelectionMode = p_ReportSetup.SelectedInputMode
            Case ReportType.SummaryStatisticsV8
                l_ReportSelectionMode = p_ReportSetup.SelectedSummaryMode
            Case ReportType.DetailedStatisticsV8
                l_ReportSelectionMode = p_ReportSetup.SelectedDetailsMode
            Case ReportType.SensitivitiesV8
                l_ReportSelectionMode = p_ReportSetup.SelectedSensitivityMode
            Case ReportType.ScenariosV8
                l_ReportSelectionMode = p_ReportSetup.SelectedScenariosMode
            Case ReportType.SimulationData
                l_ReportSelectionMode = p_ReportSetup.SelectedSimulationDataMode
        End Select


        ' Fills the setup's input and output references from the chosen mode and the stored range,
        ' so the first UpdateDialog after setup sees populated lists.
        Call UpdateReportReferences(p_ReportSetup, l_ReportSelectionMode, p_ReportSetup.SelectedExcelRange, m_RiskContext, p_ReportSetup.ReportType)
    End Sub

    ''' <summary>
    ''' Runs on every change to the range text. The workbook is activated again so that range
    ''' picking keeps working against the same workbook.
    ''' </summary>
    Private Sub ExcelTextRangeSelector_SelectorTextChanged() Handles ExcelTextRangeSelector.SelectorText_Changed
        If Not m_CurrentWorkbook Is Nothing Then
            m_CurrentWorkbook.Activate()
        End If
        ' Text changes raised while a validation is running are skipped. Otherwise the references
        ' that validation is building would be wiped partway through.
        If Not m_IsValidating Then
            ResetRangeSelectionVariables()
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Puts the setup back to an empty selection: both counters and both reference lists are
    ''' cleared, and NumberOfSimulations is set again by the same completed-versus-configured rule
    ''' used in SetupControls.
    ''' </summary>
    Private Sub ResetRangeSelectionVariables()
        '***************************************************
        ' Reset the selected valid input / output variables
        '***************************************************

        m_NumberOfOutputs = 0
        ' These dialog-level counters enforce the per-kind cap in ValidateExcelRangeForUpdate, and
        ' they are zeroed only here.
        m_NumberOfInputs = 0
        If Not m_ReportSetup Is Nothing Then
            If m_ReportSetup.HasSimulationResults Then
                m_ReportSetup.NumberOfSimulations = m_SimulatedResults.NumCompletedSimulations
            Else
                m_ReportSetup.NumberOfSimulations = m_ReportSetup.SimulationSettings.NumSimulations
            End If
            m_ReportSetup.OutputResultsRef.Clear()
            m_ReportSetup.InputResultsRef.Clear()
            m_ReportSetup.NumberOfInputs = 0
            m_ReportSetup.NumberOfOutputs = 0
        End If
    End Sub

    ''' <summary>
    ''' Checks a range for the update copy m_ReportSetupUpdate and leaves m_ReportSetup untouched.
    ''' It rebuilds that copy's reference lists and returns a status that says why a selection
    ''' cannot be used.
    ''' </summary>
    Private Function ValidateExcelRangeForUpdate(p_Range As Microsoft.Office.Interop.Excel.Range, p_SelectionType As SelectionInputOutputType) _
        As ReportRangeStatus
        Dim l_ReportRangeState As ReportRangeStatus
        Dim l_Cell As Microsoft.Office.Interop.Excel.Range
        Dim l_Valid As Boolean = True
        ' The lists are cleared on every call, so each call starts from an empty selection
        ' whatever the outcome.
        m_ReportSetupUpdate.OutputResultsRef.Clear()
        m_ReportSetupUpdate.InputResultsRef.Clear()

        If m_ReportSetupUpdate.HasSimulationResults Then
            m_ReportSetupUpdate.NumberOfSimulations = m_SimulatedResults.NumCompletedSimulations
        Else
            m_ReportSetupUpdate.NumberOfSimulations = m_ReportSetupUpdate.SimulationSettings.NumSimulations
        End If

        '*****************
        'If the control's "Select All Mode" - Specific Inputs/Outputs is selected then check if all outputs selected
        '     based on selection mode and that will determine which to select among inputs and outputs
        '*****************
        If Me.PalRadioGroupSelectionMode = ReportSelectionMode.All Then
            ' In All mode the range is ignored: the lists are filled up to the cap, and the call
            ' returns None at once without checking the range.
            SetListIfAllSelectedByVal(m_ReportSetupUpdate, m_ReportMaximumNumberInputsOutputs, m_RiskContext)
            Return ReportRangeStatus.None
        End If


        '*********************************************************************************
        'Perform these checks only if the "Select All Mode" - Specific Inputs/Outputs is selected
        '*********************************************************************************
        If p_Range Is Nothing Then
            Return ReportRangeStatus.NoRange
        End If

        ' The setup counts are reset here, but m_NumberOfInputs and m_NumberOfOutputs are not. The
        ' per-kind caps below count on from whatever those fields held before.
        m_ReportSetupUpdate.NumberOfInputs = 0
        m_ReportSetupUpdate.NumberOfOutputs = 0
        '*******************************************************************************************
        ' Check whether the total cells that have been selected is < m_ReportMaximumNumberInputsOutputs
        '*******************************************************************************************
        If p_SelectionType = SelectionInputOutputType.InputOutput Then
            ' A mixed input-and-output report may span twice the per-kind cap. With a cap of 50,
            ' an InputOutput range may hold 100 cells, while an Output range holding 51 cells
            ' gives TooManyCells.
            l_Valid = (p_Range.Cells.Count <= m_ReportMaximumNumberInputsOutputs * 2)
        Else
            l_Valid = (p_Range.Cells.Count <= m_ReportMaximumNumberInputsOutputs)
        End If

        '*******************************************************************************************
        ' Check whether The total cells that have been selected is valid
        '*******************************************************************************************
        If l_Valid Then
            '*******************************************************************************************
            ' Check whether the total cells that have been selected is > 0
            '*******************************************************************************************
            If p_Range.Cells.Count >= 1 Then
                ' Cells are classified only when simulation results exist. Without them no
                ' reference is added and both lists stay empty.
                If m_ReportSetupUpdate.HasSimulationResults Then
                    For Each l_Cell In p_Range
                        ' The first lookup only finds out what kind of result the cell holds. The
                        ' branches below look the cell up again with that kind to get the
                        ' reference they store.
                        Dim l_Reference = m_SimulatedResults.SimulatedResultReferenceFromCell(l_Cell, CType(-1, SimulatedResultReferenceType), -1, 0, False)
                        Dim l_NumberOfInputSimulations = m_SimulatedResults.NumCompletedSimulations

                        '***************************
                        'See if the selected range contains atleast one output
                        '***************************
                        If l_Reference.HasValue Then
                            If l_Reference.Value.Type = SimulatedResultReferenceType.SimulatedOutput Then
                                ' The first output beyond the cap stops the whole scan with
                                ' TooManyCellsOutputs. References added before it stay in the
                                ' lists.
                                If m_NumberOfOutputs < m_ReportMaximumNumberInputsOutputs Then

                                    m_ReportSetupUpdate.OutputResultsRef.Add(
                                        m_SimulatedResults.SimulatedResultReferenceFromCell(l_Cell, SimulatedResultReferenceType.SimulatedOutput, -1, 0, False).Value)
                                    m_NumberOfOutputs += 1
                                    m_ReportSetupUpdate.NumberOfOutputs += 1
                                Else
                                    l_ReportRangeState = ReportRangeStatus.TooManyCellsOutputs
                                    Exit For
                                End If
                            ElseIf l_Reference.Value.Type = SimulatedResultReferenceType.SimulatedInput Then
                                Dim l_Ref = m_SimulatedResults.SimulatedResultReferenceFromCell(l_Cell,
                                                                                                  SimulatedResultReferenceType.SimulatedInput, -1, 0, False)
                                ' The input's result at index 0 is fetched to inspect its formula
                                ' and sample usage before it is accepted.
                                Dim l_Inp = m_RiskContext.SimulationResults.SimulatedInputResult(l_Ref.Value.ItemIndex, 0)
                                '***************************
                                ' See if the selected range contains atleast one input
                                ' Don't allow input Simtables to be selected
                                '***************************
                                If Not l_Inp.FormulaLocal.ToLower.Contains("risksimtable") AndAlso l_Inp.NumSamplesUsed <> 0 Then
                                    If m_NumberOfInputs < m_ReportMaximumNumberInputsOutputs Then
                                        m_ReportSetupUpdate.InputResultsRef.Add(l_Ref.Value)
                                        m_NumberOfInputs += 1
                                        m_ReportSetupUpdate.NumberOfInputs += 1
                                    Else
                                        l_ReportRangeState = ReportRangeStatus.TooManyCellsInputs
                                        Exit For
                                    End If
                                End If

                            End If
                        End If

                    Next
                End If

                ' The requirement checks run only when the scan raised no error. InputOutput
                ' checks inputs first, so a range with neither kind reports NoInputs rather than
                ' NoOutputs.
                If l_ReportRangeState = ReportRangeStatus.None Then
                    If p_SelectionType = SelectionInputOutputType.Output Then
                        If m_ReportSetupUpdate.OutputResultsRef.Count < 1 Then
                            l_ReportRangeState = ReportRangeStatus.NoOutputs
                        End If
                    ElseIf p_SelectionType = SelectionInputOutputType.Input Then
                        If m_ReportSetupUpdate.InputResultsRef.Count < 1 Then
                            l_ReportRangeState = ReportRangeStatus.NoInputs
                        End If
                    ElseIf p_SelectionType = SelectionInputOutputType.InputOutput Then
                        If m_ReportSetupUpdate.InputResultsRef.Count < 1 Then
                            l_ReportRangeState = ReportRangeStatus.NoInputs
                        ElseIf m_ReportSetupUpdate.OutputResultsRef.Count < 1 Then
                            l_ReportRangeState = ReportRangeStatus.NoOutputs
                        End If
                    End If
                End If

            Else
                ' A range with zero cells is reported the same as having no range at all.
                l_ReportRangeState = ReportRangeStatus.NoRange
            End If
        Else 'Selection is for too many inputs / outputs

            l_ReportRangeState = ReportRangeStatus.TooManyCells
        End If

        Return l_ReportRangeState

    End Function

    Private Function ExcelRangeSelectorValidationCallback(p_range As Microsoft.Office.Interop.Excel.Range) As Boolean
        Return True
    End Function

    Private Sub UpdateStatusBar(p_ReportRange As Reporting.ReportRange)

    End Sub

    ''' <summary>
    ''' A new destination application refreshes the dialog so controls that depend on it can follow.
    ''' </summary>
    Private Sub ComboApplicationType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) _
        Handles PalEnumComboApplicationType.SelectedIndexChanged
        UpdateDialog()
    End Sub

    Private Sub DXButtonPreview_Click(sender As Object, e As EventArgs) Handles DXButtonPreview.Click
        Dim l_Report As Galvator.DT.Reporting.Report

        ' Nothing is built unless the form validates. TempGetDialogState then copies the current
        ' control values into m_ReportSetup so the preview shows what is on screen.
        If ValidateForm() Then
            Call TempGetDialogState()

            If m_PreviewMode = False Then
                ' PreviewMode is True only while the report is built, and it is set back to False
                ' at the end of this branch.
                m_ReportSetup.PreviewMode = True
                Dim l_Rpt As DXOutputReport = New DXOutputReport(m_ReportSetup, m_RiskContext)
                l_Report = MakeReport(l_Rpt, m_ReportSetup, m_SimulatedResults, Me.m_RiskContext, Nothing)
                Me.DocumentViewerPreview.DocumentSource = l_Report.DevExReport
                Me.DocumentViewerPreview.ShowPageMargins = False
                l_Report.DevExReport.CreateDocument()
                ' For simulation data only the first page is kept. Pages are removed from the last
                ' down to index 1 so the remaining indexes stay valid; with 5 pages, indexes 4, 3,
                ' 2 and 1 are removed.
                If m_CurrentReportType = ReportType.SimulationData Then

                    For i As Integer = l_Report.DevExReport.Pages.Count - 1 To 1 Step -1
                        l_Report.DevExReport.Pages.RemoveAt(i)
                    Next
                End If

                Me.DocumentViewerPreview.PrintingSystem.ExecCommand(DevExpress.XtraPrinting.PrintingSystemCommand.FitToPage)
                ' The window is widened to the full panel so the preview column shows, which
                ' undoes the first-column width set in SetupControls.
                Me.ClientSize = New Size(TLPanelWidth.Width, Me.ClientSize.Height)
                m_PreviewMode = True

                Localizer.SetControlText(Me.DXButtonPreview, "Back", Nothing, Nothing, Nothing, Nothing)
                m_ReportSetup.PreviewMode = False
            Else
                ' The second click restores the setup view: the button text returns to Preview,
                ' and UpdateDialog refreshes the controls.
                Localizer.SetControlText(Me.DXButtonPreview, "Preview", Nothing, Nothing, Nothing, Nothing) 'back to preview
                m_PreviewMode = False
                m_ReportSetup.PreviewMode = False
                UpdateDialog()
            End If
        End If
    End Sub

    Private Sub DXButtonDefineScenarios_Click(sender As Object, e As EventArgs) Handles DXButtonDefineScenarios.Click
        ' The current scenario settings are handed over through the property before the event is
        ' raised. RaiseEvent runs the handlers before returning, so the labels refreshed next show
        ' any edits made in the scenario dialog.
        Me.ScenarioAnalysisSettings = m_ReportSetup.ScenariosAnalysisSetting
        RaiseEvent DisplayScenarioAnalysisSettingsDialog()
        SetScenariosTextBoxesOnUpdate()
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' The drop-down menu is built again each time the popup opens. The list box is also cached
    ''' here, and selectAllSimulations and clearSimulationSelector depend on it, so those menu
    ''' actions only work after the popup has been opened.
    ''' </summary>
    Public Sub PalComboEditSimulationSelector_PopUp(s As Object, e As EventArgs) Handles PalComboEditSimulationSelector.Popup
        Dim l_EditCtrl = CType(s, CheckedComboBoxEdit)
        Dim l_Popup = CType(PalComboEditSimulationSelector.GetPopupEditForm, CustomEditSimulationSelectorPopupForm)
        Dim l_Menu As New DXPopupMenu()
        l_Popup.CustomButton.Text = Localizer.SubmenuHeadingText("SimulationSelector", "Select", Nothing, Nothing, Nothing)
        ' With more than 10 simulations the menu offers to select the first 10 instead of all of
        ' them, matching the limit applied in selectAllSimulations.
        If l_EditCtrl.Properties.Items.Count > 10 Then
            AddMenuItem(l_Menu, Localizer.MenuItemText("SimulationSelector", "SelectFirst", (10).ToString, Nothing, Nothing),
                        New EventHandler(AddressOf selectAllSimulations), True, False, Nothing, Nothing)
        Else
            AddMenuItem(l_Menu, Localizer.MenuItemText("SimulationSelector", "SelectAll", Nothing, Nothing, Nothing),
                        New EventHandler(AddressOf selectAllSimulations), True, False, Nothing, Nothing)
        End If

        AddMenuItem(l_Menu, Localizer.MenuItemText("SimulationSelector", "Clear", Nothing, Nothing, Nothing),
                        New EventHandler(AddressOf clearSimulationSelector), True, False, Nothing, Nothing)
        l_Popup.CustomButton.DropDownControl = l_Menu
        m_SimulationListBox = l_EditCtrl.InternalListBox()

    End Sub

    ''' <summary>
    ''' Checks at most 10 simulations. With 25 items, indexes 0 to 9 are checked and 10 to 24
    ''' unchecked; with 8 items, all 8 are checked.
    ''' </summary>
    Private Sub selectAllSimulations(sender As Object, e As EventArgs)
        ' The flag is True only while the bulk check changes run, and it is set back afterward.
        m_DisableSimulationListEvents = True
        m_SimulationListBox.UnCheckAll()
        Dim l_c = m_SimulationListBox.Items
        If l_c.Count > 10 Then
            Dim l_HowMany As Integer = Math.Min(10, l_c.Count)
            For index = 0 To l_c.Count - 1
                If index < l_HowMany Then
                    l_c(index).CheckState = CheckState.Checked
                Else
                    l_c(index).CheckState = CheckState.Unchecked
                End If
            Next
        Else
            ' Check All
            m_SimulationListBox.CheckAll()
        End If
        m_DisableSimulationListEvents = False
    End Sub

    ''' <summary>
    ''' Unchecks every simulation, with the same flag held True during the change as in
    ''' selectAllSimulations.
    ''' </summary>
    Private Sub clearSimulationSelector(sender As Object, e As EventArgs)
        m_DisableSimulationListEvents = True
        m_SimulationListBox.UnCheckAll()
        m_DisableSimulationListEvents = False
    End Sub

    Public Sub PalComboEditSimulationSelector_EditValueChanged(s As Object, e As EventArgs) _
    Handles PalComboEditSimulationSelector.EditValueChanged
        UpdateDialog()
    End Sub

    ''' <summary>
    ''' Maps the two radio buttons to a mode: None when neither is checked. The setter acts only on
    ''' All and Selection; any other value leaves both buttons as they are.
    ''' </summary>
    Private Property PalRadioGroupSelectionMode() As ReportSelectionMode
        Get
            If Me.PalRadioGroupSelectionModeAllItems.Checked Then
                Return ReportSelectionMode.All
            ElseIf Me.PalRadioGroupSelectionModeSomeItems.Checked Then
                Return ReportSelectionMode.Selection
            Else
                Return ReportSelectionMode.None
            End If
        End Get
        Set(p_Value As ReportSelectionMode)
            Select Case p_Value
                Case ReportSelectionMode.All
                    Me.PalRadioGroupSelectionModeAllItems.Checked = True
                Case ReportSelectionMode.Selection
                    Me.PalRadioGroupSelectionModeSomeItems.Checked = True
            End Select
        End Set
    End Property

    '''<summary>Whether we are getting All items or going to select them.
    ''' Only applicable if a simulation has run, otherwise it is who
    ''' should be reported.  This is determined when the report setup dialog
    ''' is openeed, by the report type, and the user may be able to choose different
    ''' selections on one report type and the other selection on another.
    ''' This selection is stored in the ReportSetup.ReportSelectionMode value.
    ''' When the Control settings are retrieved from ResportSetup.ReportSelectionMode
    ''' does the value stored in the Radio Button values in the control get initialized
    ''' Then these values are stored in each radio button and a value of True indicates
    ''' one of the values are selected. When a user selects the mode, it goes
    ''' into the Radio button value and is stored in the ReportSetup.ReportSelectionMode</summary>
    Private Sub PalRadioGroupSelectionModeAllItems_CheckedChanged(sender As Object, e As EventArgs) _
        Handles PalRadioGroupSelectionModeAllItems.CheckedChanged,
                PalRadioGroupSelectionModeSomeItems.CheckedChanged

        ' One handler serves both radio buttons. m_DisableUpdates lets code that changes the
        ' radios in bulk suppress recomputation.
        Dim l_Ranges As Microsoft.Office.Interop.Excel.Range()

        If Not m_DisableUpdates Then
            ' References are recomputed only after a simulation has run; before that, only the
            ' dialog display is refreshed.
            If m_ReportSetup.HasSimulationResults Then      'Has already Run
                Select Case Me.PalRadioGroupSelectionMode
                    Case ReportSelectionMode.None
                        Exit Select
                    Case ReportSelectionMode.All
                        Call GetAllOutputs(m_ReportMaximumNumberInputsOutputs)
                        Call GetAllInputs(m_ReportMaximumNumberInputsOutputs)
                    Case ReportSelectionMode.Selection
                        l_Ranges = Me.ExcelTextRangeSelector.SelectedRanges
                        Dim l_Max As Integer
                        ' Uses the same doubled cap for mixed input-and-output reports as
                        ' ValidateExcelRangeForUpdate, so both paths accept the same range size.
                        If m_SelectionType = SelectionInputOutputType.InputOutput Then
                            l_Max = m_ReportMaximumNumberInputsOutputs * 2
                        Else
                            l_Max = m_ReportMaximumNumberInputsOutputs
                        End If

                        ' Writes straight into m_ReportSetup's reference lists and counts, unlike
                        ' the update copy used during validation.
                        Call GetOutputsAndInputsForRange(l_Ranges, m_RiskContext.SimulationResults, m_ReportSetup.OutputResultsRef, m_ReportSetup.InputResultsRef, m_ReportSetup.NumberOfOutputs, m_ReportSetup.NumberOfInputs, l_Max, Nothing)

                    Case Else
                        'shouldn't happen
                End Select
            End If

            UpdateDialog()

        End If
    End Sub

    Private Sub DistributionFormatChanged() Handles m_ReportGeneralOptions.ChangeDistributionFormatSelection
        UpdateDialog()

    End Sub

    Private Sub CumulativeOverlaySelectionChanged() Handles m_ReportGeneralOptions.ChangeOverlayTypeSelection
        UpdateDialog()
    End Sub

    Private Sub SensitivityOptionsClick() Handles m_ReportGeneralOptions.SensitivitiesDefinition_Click

        ' The method chosen in the options panel is copied into the settings before the settings
        ' dialog opens. Afterward it is copied back, because the dialog may have changed it.
        Me.SensitivitySettings.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection

        'Set the sensitivity measure for this report


        If m_ReportSetup.ReportType = ReportType.OutputsV8 Then
            'we are displaying the dialog for the output report
            RaiseEvent DisplaySensitivitySettingsDialogForOutputReport()

        Else
            'we are displaying the dialog for the sensitivity report
            RaiseEvent DisplaySensitivitySettingsDialogForSensitivityReport()

        End If
        Me.m_ReportGeneralOptions.SensitivitiesSelection = Me.SensitivitySettings.CalculationMethod
        UpdateDialog()
    End Sub

    Private Sub SensitivityCalculationMethod_Changed() Handles m_ReportGeneralOptions.ChangeSensitivitiesSelection
        ' Skipped when no sensitivity settings exist; the dialog is still refreshed.
        If Not Me.SensitivitySettings Is Nothing Then
            Me.SensitivitySettings.CalculationMethod = m_ReportGeneralOptions.SensitivitiesSelection
        End If

        UpdateDialog()
    End Sub

    Private Sub ChangeIncludeGraphState() Handles m_ReportGeneralOptions.ChangeIncludeGraphState
        UpdateDialog()
    End Sub

    Private Sub CenterLine_Change()

        UpdateDialog()
    End Sub

    Private Sub InnerBand_Change()
        UpdateDialog()
    End Sub

    Private Sub OuterBand_Change()
        UpdateDialog()
    End Sub

    Private Sub DataOnlySelection_Change() Handles m_ReportSimulationDataOptions.ChangeIncludeFiltersErrorsSummary
        UpdateDialog()
    End Sub

    Private Sub IncludeGraphs_Change() Handles m_ReportSimulationDataOptions.ChangeIncludeGraphs
        UpdateDialog()
    End Sub

    'Gear group of buttons
    Private Sub DXDropDownGearButton_ShowDropDownControl(s As Object, e As ShowDropDownControlEventArgs) Handles DXDropDownGearButton.ShowDropDownControl
        ' The menu is cleared before the items are added so that repeated openings do not pile up
        ' duplicate entries.
        Dim l_menu As DXPopupMenu = CType(DXDropDownGearButton.DropDownControl, DXPopupMenu)

        l_menu.Items.Clear()

        Dim locFunc As Func(Of String, String) = Function(p_Key) Localizer.MenuItemText(DXDropDownGearButton, p_Key, Nothing, Nothing, Nothing)

        AddMenuItem(l_menu, locFunc.Invoke("SetAsDefaults"), AddressOf GearMenu_SetAsDefaults, True, False, Nothing, Nothing)
        AddMenuItem(l_menu, locFunc.Invoke("ResetToDefaults"), AddressOf GearMenu_ResetToDefault, True, False, Nothing, Nothing)

    End Sub

    Private Sub GearMenu_ResetToDefault(s As Object, e As EventArgs)
        RaiseEvent ResetSettingsToDefault(m_ReportSetup)
    End Sub

    Private Sub GearMenu_SetAsDefaults(s As Object, e As EventArgs)
        ' The current control values are written into the setup first, so the defaults being saved
        ' match what is on screen.
        Dim l_ReportSetup = m_ReportSetup
        GetDialogState(l_ReportSetup, Nothing)

        RaiseEvent SetSettingsToDefault(l_ReportSetup)
    End Sub
    Private Sub TileBarSelection_Changed(s As Object, e As TileItemEventArgs) Handles TileBarReportGallery.SelectedItemChanged
        ' m_TileIsChanged is True only while handlers of the tile change run, so code they call
        ' can tell that a report type switch is in progress.
        m_TileIsChanged = True
        RaiseEvent TileBarSelectionChanged(e.Item.Tag)
        m_TileIsChanged = False
    End Sub

    Private ReadOnly Property ReportDestinationText(p_Value As Integer) As String
        Get
            ' Converts the integer to a ReportDestination value and returns its display text for
            ' the current context.
            Return DialogUtilities.ComboPlacementValueToString(m_RiskContext, CType(p_Value, DialogUtilities.ReportDestination))
        End Get
    End Property

#End Region

End Class
