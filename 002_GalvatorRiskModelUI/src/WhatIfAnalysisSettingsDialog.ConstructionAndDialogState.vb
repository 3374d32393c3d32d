' Builds the what-if analysis settings dialog and moves settings between a WhatIfAnalysisSettings
' object and the dialog's controls in both directions. The constructor and SetDialogState both set
' the shared m_PreventEvents flag while they fill controls from code, and clear it in a Finally
' block. SetDialogState copies every setting into its control and then calls UpdateDialog(False).
' GetDialogState writes control values back into the caller's settings object. It skips several
' fields whose enabling option is off, so those fields keep whatever value they already had.
Imports Galvator.Risk.MainUI
Imports Galvator.Risk.Main
Imports Galvator.DT.XLUtil
Imports Galvator.DT.Reporting
Imports Galvator.DT.CoreUI
Imports System.ComponentModel

Partial Public Class WhatIfAnalysisSettingsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog
    Implements Global.Galvator.Risk.MainUI.IWhatIfAnalysisSettingsDialog

    ''' <summary>
    ''' Range picker for the output cells chosen when the user does not select all outputs;
    ''' SetDialogState fills it as text and GetDialogState reads its SelectedRanges.
    ''' </summary>
    Friend WithEvents ExcelTextRangeSelector As DT.XLUtil.ExcelRangeSelectorControl

    Public Sub New(p_Context As Main.RiskContext)
        MyBase.New(p_Context)
        Me.InitializeComponent
        ' The flag is raised only while InitializeControls fills controls from code, and Finally
        ' clears it even if that call throws, so it cannot remain set afterwards.
        m_PreventEvents = True
        Try
            Me.InitializeControls()
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    Public Shadows ReadOnly Property Context As Main.RiskContext
        Get
            ' The constructor passes a RiskContext to the base class, so this cast succeeds unless
            ' the base Context is later replaced by another type, in which case DirectCast throws
            ' InvalidCastException.
            Return DirectCast( MyBase.Context, Main.RiskContext)
        End Get
    End Property

    Public Sub SetDialogState(p_Settings As Main.WhatIfAnalysisSettings, Optional p_SettingDefaults As Boolean = False) Implements IWhatIfAnalysisSettingsDialog.SetDialogState
        ' Same guard as the constructor: every control assignment below happens with
        ' m_PreventEvents True, and Finally resets it whatever happens.
        m_PreventEvents = True
        Try
            With p_Settings
                PalEnumComboRangeType.SelectedEnum = CType( .RangeType, Integer)
                PalEnumComboDistribution.SelectedEnum = CType( .DistributionType, Integer)
                ' Percent support is set before the value is written, picking the percent default
                ' when the stored value is formatted as a percentage, so the control's mode
                ' matches the value it receives.
                ExcelComboEditMinChange.Manager.PercentSupport = If( .MinChange.NumberFormattedAsPercentage, TextManagerPercentSupport.AllowPercentDefaultPercent, TextManagerPercentSupport.AllowPercentDefaultNonPercent)
                ExcelComboEditMinChange.Manager.WriteFlexibleValueToControl( .MinChange)
                ExcelComboEditMaxChange.Manager.PercentSupport = If( .MaxChange.NumberFormattedAsPercentage, TextManagerPercentSupport.AllowPercentDefaultPercent, TextManagerPercentSupport.AllowPercentDefaultNonPercent)
                ExcelComboEditMaxChange.Manager.WriteFlexibleValueToControl( .MaxChange)
                ExcelComboEditStepsPerInput.Manager.WriteFlexibleValueToControl( .StepsPerInput)

                PalTLPCheckEditPerformPrecedentScanAtStart.Checked = .PerformPrecedentScanAtStart
                PalTLPCheckEditPerformPrecedentScanAddOutput.Checked = .PerformPrecedentScanAddOutput

                ' Each box tests its own bit of the flags value; for example, ScanSingleCellValues
                ' Or ScanFunctionArguments checks the first and third boxes and leaves
                ' ScanValuesInFormulas unchecked.
                PalTLPCheckEditScanSingleCellValues.Checked = .PrecedentScanType.HasFlag( Main.PrecedentScanType.ScanSingleCellValues)
                PalTLPCheckEditScanValuesInFormulas.Checked = .PrecedentScanType.HasFlag( Main.PrecedentScanType.ScanValuesInFormulas)
                PalTLPCheckEditScanFunctionArguments.Checked = .PrecedentScanType.HasFlag( Main.PrecedentScanType.ScanFunctionArguments)

                PalTLPCheckEditShowProgress.Checked = .ShowProgressWindow
                PalTLPCheckEditShowStatusDialog.Checked = .ShowStatusDialogBeforeRunning
                PalTLPCheckEditShowExcelRecalculations.Checked = .ShowExcelRecalculations
                PalTLPCheckEditPauseOnOutputErrors.Checked = .PauseOnOutputErrors

                ' A group size of -1 is shown as the combo's first entry rather than as a number;
                ' GetDialogState maps index 0 back to -1, so the value survives a round trip.
                If .MultiGroupSize = -1 Then
                    PalComboEditGroupSize.SelectedIndex = 0
                Else
                    PalComboEditGroupSize.Manager.WriteIntegerToControl(.MultiGroupSize)
                End If
                PalComboEditNumStepsMulti.Manager.WriteIntegerToControl( .MultiStepsPerInput)
                PalTextEditNumRuns.Manager.WriteIntegerToControl( .NumRuns)

                With .ReportSettings
                    DXCheckIncludeSummaryReport.Checked = .SummaryReport
                    DXCheckIncludeOutputDetailReport.Checked = .OutputDetailReport
                    DXCheckIncludeSensitivityGraphsReport.Checked = .SensitivityGraphsReport
                    DXCheckIncludeSpiderGraph.Checked = .SpiderGraphReport
                    DXCheckIncludeTornadoGraph.Checked = .TornadoGraphReport
                    DXCheckUsePercentChangeInGraphs.Checked = .UsePercentChangeInGraphs
                    PalEnumComboReportDestination.SelectedEnum = CType( .ReportDestination, Integer)
                    ' The two radio buttons always receive opposite states from the single
                    ' SelectAllOutputs flag.
                    PalRadioGroupSelectAllOutputs.Checked = .SelectAllOutputs
                    PalRadioGroupSelectedOutputs.Checked = Not .SelectAllOutputs
                    ExcelTextRangeSelector.Value = FormulaUtil.ParseRangeOfArrayToString(Context, .SelectedOutputCells, True, False)
                    PalTLPCheckEditSelectOnlyTopRankingInputs.Checked = .SelectOnlyTopRankingInputs
                    PalTLPCheckEditSelectOnlyInputsOverThreshold.Checked = .SelectOnlyInputsOverThreshold
                    PalTextEditMaxInputsPerGraph.Manager.WriteIntegerToControl( .MaxInputsPerGraph)
                    PalTextEditInputsChangeThreshold.Manager.WriteDoubleToControl( .InputsChangeThreshold)
                End With
            End With
            ' Runs after every control holds its new value and while the guard is still raised.
            Me.UpdateDialog(False)
        Finally
            m_PreventEvents = False
        End Try
    End Sub

    ''' <summary>
    ''' Fills the caller's object in place instead of creating one, so fields that are skipped below
    ''' keep their earlier values.
    ''' </summary>
    Public Sub GetDialogState(p_Settings As Main.WhatIfAnalysisSettings) Implements IWhatIfAnalysisSettingsDialog.GetDialogState
        With p_Settings
            .RangeType = CType(PalEnumComboRangeType.SelectedEnum, RiskVaryRangeType)
            .DistributionType = CType(PalEnumComboDistribution.SelectedEnum, RiskVaryDistributionType)
            .MinChange = ExcelComboEditMinChange.Manager.ReadFlexibleValueFromControl
            .MaxChange = ExcelComboEditMaxChange.Manager.ReadFlexibleValueFromControl
            .StepsPerInput = ExcelComboEditStepsPerInput.Manager.ReadFlexibleValueFromControl

            .PerformPrecedentScanAtStart = PalTLPCheckEditPerformPrecedentScanAtStart.Checked
            .PerformPrecedentScanAddOutput = PalTLPCheckEditPerformPrecedentScanAddOutput.Checked

            ' The scan type is rebuilt only when at least one scan option is on; otherwise the
            ' earlier value is left untouched. It starts from zero and ORs in each checked box, so
            ' checking the second and third boxes gives ScanValuesInFormulas Or
            ' ScanFunctionArguments.
            If .PerformPrecedentScanAtStart Or .PerformPrecedentScanAddOutput Then
                .PrecedentScanType = Nothing
                If PalTLPCheckEditScanSingleCellValues.Checked Then .PrecedentScanType = Main.PrecedentScanType.ScanSingleCellValues
                If PalTLPCheckEditScanValuesInFormulas.Checked Then .PrecedentScanType = .PrecedentScanType Or Main.PrecedentScanType.ScanValuesInFormulas
                If PalTLPCheckEditScanFunctionArguments.Checked Then .PrecedentScanType = .PrecedentScanType Or Main.PrecedentScanType.ScanFunctionArguments
            End If

            .ShowProgressWindow = PalTLPCheckEditShowProgress.Checked
            .ShowStatusDialogBeforeRunning = PalTLPCheckEditShowStatusDialog.Checked
            .ShowExcelRecalculations = PalTLPCheckEditShowExcelRecalculations.Checked
            .PauseOnOutputErrors = PalTLPCheckEditPauseOnOutputErrors.Checked

            ' Mirrors SetDialogState: combo index 0 becomes -1; any other selection is read as an
            ' integer.
            .MultiGroupSize = If(PalComboEditGroupSize.SelectedIndex = 0, -1, PalComboEditGroupSize.Manager.ReadIntegerFromControl(Integer.MinValue))
            .MultiStepsPerInput = PalComboEditNumStepsMulti.Manager.ReadIntegerFromControl(Integer.MinValue)
            .NumRuns = PalTextEditNumRuns.Manager.ReadIntegerFromControl(Integer.MinValue)

            With .ReportSettings
                .SummaryReport = DXCheckIncludeSummaryReport.Checked
                .OutputDetailReport = DXCheckIncludeOutputDetailReport.Checked
                .SensitivityGraphsReport = DXCheckIncludeSensitivityGraphsReport.Checked
                .SpiderGraphReport = DXCheckIncludeSpiderGraph.Checked
                .TornadoGraphReport = DXCheckIncludeTornadoGraph.Checked
                .UsePercentChangeInGraphs = DXCheckUsePercentChangeInGraphs.Checked
                .ReportDestination = CType(PalEnumComboReportDestination.SelectedEnum, ReportExcelWorkbookType)
                .SelectAllOutputs = PalRadioGroupSelectAllOutputs.Checked
                ' With all outputs selected, SelectedOutputCells is not overwritten, so the
                ' previously stored cells remain in the settings.
                If Not .SelectAllOutputs Then
                    .SelectedOutputCells = Me.ExcelTextRangeSelector.SelectedRanges
                End If
                .SelectOnlyTopRankingInputs = PalTLPCheckEditSelectOnlyTopRankingInputs.Checked
                .SelectOnlyInputsOverThreshold = PalTLPCheckEditSelectOnlyInputsOverThreshold.Checked
                ' The graph limit and change threshold are read only when their check box is on;
                ' when it is off, the previously stored number is kept.
                If .SelectOnlyTopRankingInputs Then
                    .MaxInputsPerGraph = PalTextEditMaxInputsPerGraph.Manager.ReadIntegerFromControl(Integer.MinValue)
                End If
                If .SelectOnlyInputsOverThreshold Then
                    .InputsChangeThreshold = PalTextEditInputsChangeThreshold.Manager.ReadDoubleFromControl
                End If
            End With
        End With

    End Sub


End Class
