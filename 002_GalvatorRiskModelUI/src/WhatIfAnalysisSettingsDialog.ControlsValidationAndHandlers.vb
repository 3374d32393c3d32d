' Sets up, refreshes and validates the what-if analysis settings dialog, and routes its control
' events. InitializeControls configures every editor, drop list, the range selector and the
' defaults menu once. Afterwards each relevant change handler calls UpdateDialog, which rebuilds
' the min/max change lists, rescales literal values when the range type changes, and enables
' dependent controls. The OK button and Set as Defaults both go through Validate. Clicking an
' Excel-capable field stores it in m_ControlToReceiveCellAddress before the shared handler raises
' DisplayExcelRangeSelector, and the m_PreventEvents flag keeps handlers from re-entering
' UpdateDialog while code is setting controls.
#Region "Imports"

Imports System.Runtime.InteropServices
Imports DevExpress.Utils.Menu
Imports DevExpress.XtraEditors.ButtonsPanelControl
Imports DevExpress.XtraEditors.Controls
Imports Microsoft.Office.Interop.Excel
Imports Galvator.DT.Core
Imports Galvator.DT.CoreUI
Imports Galvator.DT.ParseExcelFormula
Imports Galvator.DT.Reporting
Imports Galvator.DT.Simulation
Imports Galvator.DT.XLUtil
Imports Galvator.Risk.Main
Imports Galvator.Risk.MainUI

#End Region

#Region "WhatIfAnalysisSettingsDialog (partial class)"

Partial Public Class WhatIfAnalysisSettingsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    ''' <summary>
    ''' Configures every editor's parsing rules and drop lists, the range selector and the defaults
    ''' menu. The whole setup runs with m_PreventEvents raised so the change handlers below do not
    ''' call UpdateDialog on half-configured controls.
    ''' </summary>
    Private Sub InitializeControls()
        m_PreventEvents = True
        Try
            ' Setup control defaults and const values
            LocalizeControls()

            ' Define arrays of number values for what-if steps per input and number of outputs in '1-way' mode
            Dim dStepsPerInput() As Double = {2.0, 3.0, 4.0, 5.0, 6.0, 7.0}
            ' dStepsPerInput fills the 2 to 7 list for both steps per input and multi-way step
            ' count. dOutputsOneWay fills the 2 to 8 list for group size.
            Dim dOutputsOneWay() As Double = {2.0, 3.0, 4.0, 5.0, 6.0, 7.0, 8.0}

            'We want the default for the Excel range selector to be the active sheet
            Dim oExcelLink As Microsoft.Office.Interop.Excel.Worksheet
            ' The active sheet is passed to ExcelTextRangeSelector near the end of this method as
            ' its starting link.
            oExcelLink = CType(Context.ExcelApplication.ActiveWorkbook.ActiveSheet, Microsoft.Office.Interop.Excel.Worksheet)

            ' Populate the Excel range type combo with the choices of range type.
            PalEnumComboRangeType.ConfigureLocalizedEnumItems(Context, RiskVaryRangeType.RelativeDifference, _
                                                                       RiskVaryRangeType.AbsoluteDifference, _
                                                                       RiskVaryRangeType.AbsoluteValue)

            ' Populate the Excel range distribution combo with the choices of distribution types.
            PalEnumComboDistribution.ConfigureLocalizedEnumItems(Context, RiskVaryDistributionType.Discrete, _
                                                                          RiskVaryDistributionType.Normal, _
                                                                          RiskVaryDistributionType.Uniform, _
                                                                          RiskVaryDistributionType.Triang)

            ' Make the range min/max change numeric fields, allow ranges or flexible values
            ExcelComboEditMinChange.Manager.ConfigureDoubleField(Context, PalTLPLabelMinChange, _
                                                      TextManagerPercentSupport.AllowPercentDefaultNonPercent, _
                                                      Nothing, 0, False, True, _
                                                      Double.NaN, Double.NaN)
            ' The min change field also gets Excel range support, with the same argument set used
            ' for max change and steps per input.
            ExcelComboEditMinChange.Manager.ConfigureForExcelRangeSupport(Context, PalTLPLabelMinChange,
                                                           False, False,
                                                           True, True, 1, 1, False, False)
            ' Set up like the min field, but the 0 and Nothing arguments swap positions and the
            ' two Boolean flags are reversed.
            ExcelComboEditMaxChange.Manager.ConfigureDoubleField(Context, PalTLPLabelMaxChange, _
                                                      TextManagerPercentSupport.AllowPercentDefaultNonPercent, _
                                                      0, Nothing, True, False, _
                                                      Double.NaN, Double.NaN)
            ExcelComboEditMaxChange.Manager.ConfigureForExcelRangeSupport(Context, PalTLPLabelMaxChange,
                                                           False, False,
                                                           True, True, 1, 1, False, False)

            ' Support ranges for "steps per input"
            ExcelComboEditStepsPerInput.Manager.ConfigureForExcelRangeSupport(Context, PalTLPLabelStepsPerInput,
                                                                   False, False,
                                                                   True, True, 1, 1, False, False)

            ' Make the steps per input, numsteps in Multi Way, group size to be numeric
            ExcelComboEditStepsPerInput.Manager.ConfigureIntegerField(Context, PalTLPLabelStepsPerInput,
                                                           2, 32767)
            ' Steps per input gets integer limits 2 to 32767, then the 2 to 7 list is appended.
            ' This control's own AddNumbersToList takes the array first, unlike the Manager
            ' version used for the other combos.
            ExcelComboEditStepsPerInput.AddNumbersToList(dStepsPerInput, False, 0)
            PalComboEditGroupSize.Manager.ConfigureIntegerField(Context, PalTLPLabelGroupSize, _
                                                        2, 32767)
            ' "Automatic" goes in before the numbers so it sits at index 0. Validate relies on
            ' that index to skip integer validation of the group size.
            CType(PalComboEditGroupSize, DevExpress.XtraEditors.ComboBoxEdit).Properties.Items.Add("Automatic")
            PalComboEditGroupSize.Manager.AddNumbersToList(False, 0, dOutputsOneWay)
            ' Multi-way step count shares the 2 to 32767 limits and the 2 to 7 list with steps per
            ' input.
            PalComboEditNumStepsMulti.Manager.ConfigureIntegerField(Context, PalTLPLabelNumStepsMulti, _
                                                        2, 32767)
            PalComboEditNumStepsMulti.Manager.AddNumbersToList(False, 0, dStepsPerInput)

            ' Initialize num runs texteditor.
            PalTextEditNumRuns.Manager.ConfigureIntegerField(Context, PalTLPLabelNumRuns, _
                                                       1, Nothing)

            ' Init the DestinationLocationType options.
            PalEnumComboReportDestination.ConfigureLocalizedEnumItems(Context, _
                                                           ReportExcelWorkbookType.NewWorkbook, _
                                                           ReportExcelWorkbookType.ActiveWorkbook)

            'Initialize the input change text editors
            PalTextEditMaxInputsPerGraph.Manager.ConfigureIntegerField(Context, "MaxInputsPerGraph", _
                                                                       1, _
                                                                       32)
            ' The threshold is a double field that defaults to percent entry, with 0 and 1 passed
            ' in the limit positions.
            PalTextEditInputsChangeThreshold.Manager.ConfigureDoubleField(Context, "InputsChangeThreshold", _
                                                                     TextManagerPercentSupport.AllowPercentDefaultPercent, _
                                                                     0, 1, True, True, _
                                                                     Double.NaN, Double.NaN)

            'Initialize the Select Ranges control with active link.
            ExcelTextRangeSelector.InitializeControl(Context, m_ExcelRangeSelectorValidationCallback, oExcelLink)

            'Add the Set as Defaults and Reset Defaults options to the Options button
            Dim popup As New DevExpress.Utils.Menu.DXPopupMenu(Nothing)
            With popup.Items
                ' Clearing first means the menu holds exactly the two items added below.
                .Clear()
                ' The Set as Defaults item validates before raising its event. Reset to Defaults
                ' does not validate.
                .Add(New DXMenuItem(Context.CommonString(CommonString.SetAsDefaults), AddressOf DXMenuItemSetDefaults_Click))
                .Add(New DXMenuItem(Context.CommonString(CommonString.ResetToDefaults), AddressOf DXMenuItemResetDefaults_Click))
            End With
            InitializeStandardDropDownButton(DXDropDownButtonDefaults, _
                                             StandardDropDownButton.Settings, _
                                             popup)

        Finally
            ' Lowered in Finally so a failure during setup cannot leave every change handler
            ' permanently silenced.
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Pushes localized text into the window caption, the tab captions and each labelled control. A
    ''' control added to the form keeps its design-time text unless it gets a line here.
    ''' </summary>
    Private Sub LocalizeControls()
        Localizer.WindowCaption()
        Localizer.SetWindowCaption()
        Localizer.SetTabCaptions(XtraTabControlWhatIfAnalysisSettings)
        Localizer.SetControlText(PalGroupControlInputDefaults)
        Localizer.SetControlText(PalTLPLabelRangeType)
        Localizer.SetControlText(PalTLPLabelMinChange)
        Localizer.SetControlText(PalTLPLabelMaxChange)
        Localizer.SetControlText(PalTLPLabelDistribution)
        Localizer.SetControlText(PalTLPLabelStepsPerInput)
        Localizer.SetControlText(PalGroupControlScanPrecendentCells)
        Localizer.SetControlText(PalTLPCheckEditPerformPrecedentScanAtStart)
        Localizer.SetControlText(PalTLPCheckEditPerformPrecedentScanAddOutput)
        Localizer.SetControlText(PalTLPLabelSearchRanges)
        Localizer.SetControlText(DXButtonSearchRanges)
        Localizer.SetControlText(PalGroupControlWhenIdentifyingInputs)
        Localizer.SetControlText(PalTLPCheckEditScanSingleCellValues)
        Localizer.SetControlText(PalTLPCheckEditScanValuesInFormulas)
        Localizer.SetControlText(PalTLPCheckEditScanFunctionArguments)
        Localizer.SetControlText(PalGroupControlViewOptions)
        Localizer.SetControlText(PalTLPCheckEditShowProgress)
        Localizer.SetControlText(PalTLPCheckEditShowStatusDialog)
        Localizer.SetControlText(PalTLPCheckEditShowExcelRecalculations)
        Localizer.SetControlText(PalTLPCheckEditPauseOnOutputErrors)
        Localizer.SetControlText(PalGroupControlMultiWayWhatIf)
        Localizer.SetControlText(PalTLPLabelGroupSize)
        Localizer.SetControlText(PalTLPLabelNumStepsMulti)
        Localizer.SetControlText(PalGroupControlMultipleRuns)
        Localizer.SetControlText(PalTLPLabelNumRuns)
        Localizer.SetControlText(DXGroupReportOptions)
        Localizer.SetControlText(DXCheckIncludeSummaryReport)
        Localizer.SetControlText(DXCheckIncludeOutputDetailReport)
        Localizer.SetControlText(DXCheckIncludeSensitivityGraphsReport)
        Localizer.SetControlText(DXCheckIncludeSpiderGraph)
        Localizer.SetControlText(DXCheckIncludeTornadoGraph)
        Localizer.SetControlText(DXCheckUsePercentChangeInGraphs)
        Localizer.SetControlText(DXLabelReportDestination)
        Localizer.SetControlText(PalGroupControlSelectOutputsToReport)
        Localizer.SetControlText(PalRadioGroupSelectAllOutputs)
        Localizer.SetControlText(PalRadioGroupSelectedOutputs)
        Localizer.SetControlText(PalGroupControlSelectInputsToReport)
        Localizer.SetControlText(PalTLPCheckEditSelectOnlyTopRankingInputs)
        Localizer.SetControlText(PalTLPLabelMaxInputsPerGraph)
        Localizer.SetControlText(PalTLPCheckEditSelectOnlyInputsOverThreshold)
        Localizer.SetControlText(PalTLPLabelInputsChangeThreshold)

    End Sub

    ''' <summary>
    ''' Refreshes the dependent parts of the dialog. p_RangeTypeChanged is True only from the range
    ''' type handler, and only then are existing literal min/max values rescaled. Every other caller
    ''' just rebuilds the lists and the enabled states.
    ''' </summary>
    Private Sub UpdateDialog(Optional p_RangeTypeChanged As Boolean = False)

        ' Disables event processing to avoid cascade of events if we all set the '
        ' same control twice.  Must reset when finished otherwise events will stop '
        ' processing.
        m_PreventEvents = True
        ' Disables control layout processing until we reenable it at the end of this
        ' function.  This makes the dialog flicker free during update.
        SuspendLayout()
        Try
            ' Only RelativeDifference switches the min/max fields to percent mode.
            ' AbsoluteDifference and AbsoluteValue both use plain values.
            Dim bPctOfEndValues As Boolean = (PalEnumComboRangeType.SelectedEnum = RiskVaryRangeType.RelativeDifference)
            Dim eRangeType As TextManagerPercentSupport = If(bPctOfEndValues, _
                                                                 TextManagerPercentSupport.AllowPercentDefaultPercent, _
                                                                 TextManagerPercentSupport.AllowPercentDefaultNonPercent)
            ' True when the min field's current percent mode differs from the mode just chosen,
            ' meaning the display mode is about to flip. It must be read before PercentSupport is
            ' reassigned further down.
            Dim bChangeFromPctToValues = (ExcelComboEditMinChange.Manager.PercentSupport <> eRangeType)
            ' Also taken from the min field's percent support; it gates the rescale of the max
            ' value below.
            Dim bChangeFromValuesToPctToValues = (ExcelComboEditMinChange.Manager.PercentSupport <> eRangeType)
            ' Get the current flexible values
            Dim cFlexMinChangeFV As FlexibleValue = ExcelComboEditMinChange.Manager.ReadFlexibleValueFromControl()
            ' Both values are read while the fields still carry the old percent mode, so each is
            ' parsed on the scale it was entered in.
            Dim cFlexMaxChangeFV As FlexibleValue = ExcelComboEditMaxChange.Manager.ReadFlexibleValueFromControl()

            ' Setup the comboboxes' lists for the combos, which depend upon the range type of drop list.
            '  1.  For the case of:  % of End Values, show -.1 to -.5, .1 to .5
            '  2.  For the case of Value or % of start value, show -10 to -50, 10 to 50
            Dim dMinDataList As Double() = New Double() {-0.1, -0.2, -0.3, -0.4, -0.5}
            Dim dMaxDataList As Double() = New Double() {0.1, 0.2, 0.3, 0.4, 0.5}
            ' Percent mode offers fractions from -0.5 to 0.5, passed with the percent flag. Plain
            ' mode offers -50 to 50.
            If Not (bPctOfEndValues) Then
                ' Then the range type is value or % of start value.
                dMinDataList = New Double() {-10.0, -20.0, -30.0, -40.0, -50.0}
                dMaxDataList = New Double() {10.0, 20.0, 30.0, 40.0, 50.0}
            End If

            ' Check that the flexible values use the correct source type.
            If cFlexMinChangeFV.Source = FlexibleValueSource.Value Then
                ' Only literal values are rescaled and rebuilt. Any other source is written back
                ' unchanged.
                Dim newMinCheckValue As Double = cFlexMinChangeFV.ValueAsDouble()
                If p_RangeTypeChanged Then
                    ' For example, switching to RelativeDifference with 20 entered gives 20 × 0.01
                    ' = 0.2. Switching away from it turns 0.2 into 0.2 × 100 = 20. Without
                    ' p_RangeTypeChanged the number is kept as it is.
                    If bChangeFromPctToValues Then
                        ' Then coming from percents.
                        newMinCheckValue *= If(bPctOfEndValues, 0.01, 100.0)
                    End If
                End If
                ' Rebuilt with the current percent flag so the value matches the PercentSupport
                ' assigned to the field below.
                cFlexMinChangeFV = New FlexibleValue(Context, newMinCheckValue, bPctOfEndValues)
            End If
            If cFlexMaxChangeFV.Source = FlexibleValueSource.Value Then
                Dim newMaxCheckValue As Double = cFlexMaxChangeFV.ValueAsDouble()
                If p_RangeTypeChanged Then
                    ' Same rescale for the max value. For example, 0.3 becomes 30 when leaving
                    ' percent mode.
                    If bChangeFromValuesToPctToValues Then
                        ' Then coming from values.
                        newMaxCheckValue *= If(bPctOfEndValues, 0.01, 100.0)
                    End If
                End If
                cFlexMaxChangeFV = New FlexibleValue(Context, newMaxCheckValue, bPctOfEndValues)
            End If

            ' Remove all previous items on the list.
            ExcelComboEditMinChange.ClearList()
            ' Refill list with data.
            ExcelComboEditMinChange.AddNumbersToList(dMinDataList, bPctOfEndValues, 0)
            ' Set the percent support to properly setup the displays.
            ExcelComboEditMinChange.Manager.PercentSupport = eRangeType
            ' Use the Fvs to write to the controls.
            ExcelComboEditMinChange.Manager.WriteFlexibleValueToControl(cFlexMinChangeFV)

            ' Remove all previous items on the list.
            ExcelComboEditMaxChange.ClearList()
            ' Refill list with data.
            ExcelComboEditMaxChange.AddNumbersToList(dMaxDataList, bPctOfEndValues, 0)
            ' Set the percent support to properly setup the displays.
            ExcelComboEditMaxChange.Manager.PercentSupport = eRangeType
            ' Use the Fvs to write to the controls.
            ExcelComboEditMaxChange.Manager.WriteFlexibleValueToControl(cFlexMaxChangeFV)

            ' Set the Range Selector to be enabled only when user selects Selected Outputs
            ' to report on the summary sheet.
            ExcelTextRangeSelector.Enabled = PalRadioGroupSelectedOutputs.Checked

            ' Disable the Inputs to report parameters 
            With PalTLPCheckEditSelectOnlyTopRankingInputs
                ' The max inputs per graph label and editor are usable only while the top-ranking
                ' check box is on.
                PalTLPLabelMaxInputsPerGraph.Enabled = .Checked
                PalTextEditMaxInputsPerGraph.Enabled = .Checked
            End With

            With PalTLPCheckEditSelectOnlyInputsOverThreshold
                ' The threshold label and editor follow the over-threshold check box in the same
                ' way.
                PalTLPLabelInputsChangeThreshold.Enabled = .Checked
                PalTextEditInputsChangeThreshold.Enabled = .Checked
            End With

            'Disable the search ranges groupbox if both the precedent scans are turned off
            PalGroupControlWhenIdentifyingInputs.Enabled = PalTLPCheckEditPerformPrecedentScanAtStart.Checked _
                                                        Or PalTLPCheckEditPerformPrecedentScanAddOutput.Checked

        Finally
            ' Make sure we re-enable layout processing through this call.
            ResumeLayout()
            ' Forces the layout pass that was held back by SuspendLayout at the start.
            PerformLayout()
            ' Lowering the flag in Finally keeps all handlers working even if a step above throws.
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' The base OK handling runs first. DialogResult becomes OK only when Validate passes; None
    ''' keeps the form open so the user can correct the reported field.
    ''' </summary>
    Protected Overrides Sub OnOKClick(sender As Object, e As System.EventArgs)

        MyBase.OnOKClick(sender, e)

        DialogResult = If(Validate(), System.Windows.Forms.DialogResult.OK, System.Windows.Forms.DialogResult.None)

    End Sub

    Protected Overrides Sub OnHelpClick(ByVal sender As Object, ByVal e As System.EventArgs)

        MyBase.OnHelpClick(sender, e)
        ' Picks the help topic by tab index: 0 is the vary-inputs ranges, 1 scan formulas, 2 view
        ' options and 3 report options. Any other index falls back to the dialog's general help.
        Select Case (XtraTabControlWhatIfAnalysisSettings.SelectedTabPageIndex)
            Case 0 : Context.DisplayHelp(HelpContext.VaryInputsRangesHelp)
            Case 1 : Context.DisplayHelp(HelpContext.ScanFormulasHelp)
            Case 2 : Context.DisplayHelp(HelpContext.ViewOptionsHelp)
            Case 3 : Context.DisplayHelp(HelpContext.ReportOptionsHelp)
            Case Else : Context.DisplayHelp(HelpContext.WhatIfAnalysisSettingsDialogHelp)
        End Select

    End Sub

    ''' <summary>
    ''' Runs the checks in a fixed order and returns False at the first failure, so only one problem
    ''' is reported at a time. It returns True only when every applicable check passes, and it is
    ''' shared by OK and Set as Defaults.
    ''' </summary>
    Private Function Validate() As Boolean

        ' The flag passed to the min and max checks is True only when AbsoluteValue is selected.
        Dim bIsPctOfEndValues As Boolean = (PalEnumComboRangeType.SelectedEnum = RiskVaryRangeType.AbsoluteValue)
        If Not ExcelComboEditMinChange.Manager.ValidateInteractive("", Nothing, 0, Nothing, Nothing, bIsPctOfEndValues) Then Return False

        ' The min field's current text is passed into the max field's check.
        If Not ExcelComboEditMaxChange.Manager.ValidateInteractive("", Nothing, 0, ExcelComboEditMinChange.Text, Nothing, bIsPctOfEndValues) Then Return False
        If Not ExcelComboEditStepsPerInput.Manager.ValidateInteractive("", Nothing, 0, Nothing, Nothing, False) Then Return False

        ' At least one of the three input-identification options must be checked. If none is, the
        ' General tab is brought forward, focus moves to that group and a localized message is
        ' shown.
        If Not (PalTLPCheckEditScanSingleCellValues.Checked Or _
                PalTLPCheckEditScanValuesInFormulas.Checked Or _
                PalTLPCheckEditScanFunctionArguments.Checked) Then
            XtraTabControlWhatIfAnalysisSettings.SelectedTabPage = DXTabPageGeneral
            Me.ActiveControl = PalGroupControlWhenIdentifyingInputs
            Context.DisplayFormMessage(Me, Localizer.Message("SelectOneOptionAtLeast"))
            Return False
        End If

        ' Index 0 is "Automatic", which has no number to validate.
        If PalComboEditGroupSize.SelectedIndex <> 0 Then
            If Not PalComboEditGroupSize.Manager.ValidateInteractive("", Nothing, 0, Nothing, Nothing, False) Then Return False
        End If

        If Not PalComboEditNumStepsMulti.Manager.ValidateInteractive("", Nothing, 0, Nothing, Nothing, False) Then Return False
        If Not PalTextEditNumRuns.Manager.ValidateInteractive("", Nothing, 0, Nothing, Nothing, False) Then Return False

        ' With Selected Outputs chosen, at least one range must be picked. A Nothing result and an
        ' empty array are both rejected.
        If (PalRadioGroupSelectedOutputs.Checked) Then
            Dim chosenrange As Microsoft.Office.Interop.Excel.Range() = ExcelTextRangeSelector.SelectedRanges
            If (chosenrange Is Nothing OrElse chosenrange.Length < 1) Then
                Context.DisplayFormMessage(Me, Localizer.Message("InvalidSelectedRange"))
                Return False
            End If
        End If
        ' Checked only when its check box is on, matching the enabled state set in UpdateDialog.
        If (PalTLPCheckEditSelectOnlyTopRankingInputs.Checked) Then
            If Not PalTextEditMaxInputsPerGraph.Manager.ValidateInteractive("", Nothing, 0, Nothing, Nothing, False) Then Return False
        End If

        If (PalTLPCheckEditSelectOnlyInputsOverThreshold.Checked) Then
            ' Unlike the integer fields, the threshold check passes its own argument set and True
            ' as the final flag.
            If (Not PalTextEditInputsChangeThreshold.Manager.ValidateInteractive("", "0%", _
                                                                                 1, "-1", Nothing, True)) Then
                Return False
            End If
        End If

        Return True

    End Function

    ''' <summary>
    ''' Listeners receive SetAsDefaults only when the current settings pass Validate, with the same
    ''' messages and focus moves as OK.
    ''' </summary>
    Private Sub DXMenuItemSetDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If Validate() Then
            RaiseEvent SetAsDefaults(sender, e)
        End If
    End Sub

    Private Sub DXMenuItemResetDefaults_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Raised immediately, with no validation of the fields.
        RaiseEvent ResetToDefaults(sender, e)
    End Sub

    ' Any control that affects what boxes are visible and what boxes are enabled needs to appear here.
    Private Sub PalEnumComboRangeType_SelectedIndexChanged(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles PalEnumComboRangeType.SelectedIndexChanged
        ' Only this handler passes True, so only a range type change rescales the existing min/max
        ' values.
        If Not m_PreventEvents Then
            UpdateDialog(True)
        End If
    End Sub

    ''' <summary>
    ''' Refreshes enabled states through UpdateDialog with no rescale. The m_PreventEvents test
    ''' drops events fired while InitializeControls or UpdateDialog is setting controls itself.
    ''' </summary>
    Private Sub PalTLPCheckEditSelectOnlyTopRankingInputs_CheckedChanged(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles PalTLPCheckEditSelectOnlyTopRankingInputs.CheckedChanged
        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Drives the enabled state of the threshold label and editor.
    ''' </summary>
    Private Sub PalTLPCheckEditSelectOnlyInputsOverThreshold_CheckedChanged(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles PalTLPCheckEditSelectOnlyInputsOverThreshold.CheckedChanged
        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' Both radio handlers funnel into UpdateDialog, which enables the range selector only while
    ''' Selected Outputs is checked.
    ''' </summary>
    Private Sub PalRadioGroupSelectAllOutputs_CheckedChanged(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles PalRadioGroupSelectAllOutputs.CheckedChanged
        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    Private Sub PalRadioGroupSelectedOutputs_CheckedChanged(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles PalRadioGroupSelectedOutputs.CheckedChanged
        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' The two precedent-scan check boxes together decide whether the identifying-inputs group is
    ''' enabled. It stays enabled while either one is on.
    ''' </summary>
    Private Sub PalTLPCheckEditPerformPrecedentScanAtStart_CheckedChanged(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles PalTLPCheckEditPerformPrecedentScanAtStart.CheckedChanged
        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    Private Sub PalTLPCheckEditPerformPrecedentScanAddOutput_CheckedChanged(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles PalTLPCheckEditPerformPrecedentScanAddOutput.CheckedChanged
        If Not m_PreventEvents Then
            UpdateDialog()
        End If
    End Sub

    ''' <summary>
    ''' The target control must be stored before calling the shared handler, because the handler
    ''' reads m_ControlToReceiveCellAddress to choose the manager.
    ''' </summary>
    Private Sub ExcelComboEditMinChange_Click(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles ExcelComboEditMinChange.Click
        m_ControlToReceiveCellAddress = ExcelComboEditMinChange
        RangeSelection_SharedHandler()
    End Sub
    ''' <summary>
    ''' Same pattern as the min change field, targeting the max change field.
    ''' </summary>
    Private Sub ExcelComboEditMaxChange_Click(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles ExcelComboEditMaxChange.Click
        m_ControlToReceiveCellAddress = ExcelComboEditMaxChange
        RangeSelection_SharedHandler()
    End Sub


    ''' <summary>
    ''' Same pattern again for steps per input.
    ''' </summary>
    Private Sub ExcelComboEditStepsPerInput_Click(ByVal p_Sender As Object, ByVal p_Args As System.EventArgs) _
        Handles ExcelComboEditStepsPerInput.Click
        m_ControlToReceiveCellAddress = ExcelComboEditStepsPerInput
        RangeSelection_SharedHandler()
    End Sub

    Private Sub DXButtonSearchRanges_Click(p_Sender As Object, p_Args As EventArgs) Handles DXButtonSearchRanges.Click
        ' Carries no arguments; showing the search ranges dialog is left to whoever subscribes.
        RaiseEvent DisplaySearchRangesDialog()
    End Sub

    ''' <summary>
    ''' Builds the selector arguments from the current target's manager and the localized selector
    ''' title, then raises DisplayExcelRangeSelector for the subscriber to act on.
    ''' </summary>
    Private Sub RangeSelection_SharedHandler()
        Dim strTitle As String = Context.CommonString(CommonString.RangeSelectorDialogTitle)
        ' Reading the manager property here throws if the stored target is neither an
        ' ExcelTextEdit nor an ExcelComboEdit.
        Dim args As New ExcelRangeSelectorEventArgs(Context, _
                                                    TextEditToReceiveCellAddress_Manager(), _
                                                    strTitle, _
                                                    True, _
                                                    "", _
                                                    Nothing, _
                                                    Nothing)

        ' Raise an event for 'DisplayExcelRangeSelector' to be picked up
        RaiseEvent DisplayExcelRangeSelector(args)
        ' Note:  We expect base class to set up callback that will assign cell
        '        address and close box.
    End Sub

    ''' <summary>
    ''' Returns the display text manager of whichever control last requested a cell address.
    ''' ExcelTextEdit is tested first, then ExcelComboEdit.
    ''' </summary>
    Private ReadOnly Property TextEditToReceiveCellAddress_Manager() As ExcelDisplayTextManager
        Get
            If (TypeOf (m_ControlToReceiveCellAddress) Is ExcelTextEdit) Then
                Return CType(m_ControlToReceiveCellAddress, ExcelTextEdit).Manager
            ElseIf (TypeOf (m_ControlToReceiveCellAddress) Is ExcelComboEdit) Then
                Return CType(m_ControlToReceiveCellAddress, ExcelComboEdit).Manager
            Else
                ' Reached for any other type, and also when the field is Nothing, since TypeOf on
                ' Nothing is False.
                Throw New PalException("TextEditToReceiveCellAddress_Manager: Control type not recognized")
            End If
        End Get
    End Property

End Class

#End Region
