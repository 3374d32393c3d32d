Imports System.Windows.Forms
Imports DevExpress.Utils

Partial Class WhatIfAnalysisSettingsDialog
    Inherits Galvator.DT.CoreUI.GalvatorDialog

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        XtraTabControlWhatIfAnalysisSettings = New DevExpress.XtraTab.XtraTabControl()
        DXTabPageGeneral = New DevExpress.XtraTab.XtraTabPage()
        TLPGeneral = New TableLayoutPanel()
        PalGroupControlWhenIdentifyingInputs = New DT.CoreUI.PalGroupControl()
        TableLayoutPanel3 = New TableLayoutPanel()
        PalTLPCheckEditScanFunctionArguments = New DT.CoreUI.PalTLPCheckEdit()
        PalTLPCheckEditScanValuesInFormulas = New DT.CoreUI.PalTLPCheckEdit()
        PalTLPCheckEditScanSingleCellValues = New DT.CoreUI.PalTLPCheckEdit()
        PalGroupControlScanPrecendentCells = New DT.CoreUI.PalGroupControl()
        TableLayoutPanel2 = New TableLayoutPanel()
        PalTLPLabelSearchRanges = New DT.CoreUI.PalTLPLabel()
        PalTLPCheckEditPerformPrecedentScanAddOutput = New DT.CoreUI.PalTLPCheckEdit()
        PalTLPCheckEditPerformPrecedentScanAtStart = New DT.CoreUI.PalTLPCheckEdit()
        DXButtonSearchRanges = New DevExpress.XtraEditors.SimpleButton()
        PalGroupControlInputDefaults = New DT.CoreUI.PalGroupControl()
        TableLayoutPanel1 = New TableLayoutPanel()
        PalEnumComboDistribution = New DT.CoreUI.PalEnumCombo()
        ExcelComboEditMaxChange = New DT.XLUtil.ExcelComboEdit()
        ExcelComboEditMinChange = New DT.XLUtil.ExcelComboEdit()
        PalTLPLabelStepsPerInput = New DT.CoreUI.PalTLPLabel()
        PalTLPLabelDistribution = New DT.CoreUI.PalTLPLabel()
        PalTLPLabelMaxChange = New DT.CoreUI.PalTLPLabel()
        PalTLPLabelMinChange = New DT.CoreUI.PalTLPLabel()
        PalTLPLabelRangeType = New DT.CoreUI.PalTLPLabel()
        PalEnumComboRangeType = New DT.CoreUI.PalEnumCombo()
        ExcelComboEditStepsPerInput = New DT.XLUtil.ExcelComboEdit()
        DXTabPageView = New DevExpress.XtraTab.XtraTabPage()
        TLPView = New TableLayoutPanel()
        PalGroupControlViewOptions = New DT.CoreUI.PalGroupControl()
        TableLayoutPanel5 = New TableLayoutPanel()
        PalTLPCheckEditShowStatusDialog = New DT.CoreUI.PalTLPCheckEdit()
        PalTLPCheckEditShowProgress = New DT.CoreUI.PalTLPCheckEdit()
        PalTLPCheckEditPauseOnOutputErrors = New DT.CoreUI.PalTLPCheckEdit()
        PalTLPCheckEditShowExcelRecalculations = New DT.CoreUI.PalTLPCheckEdit()
        DXTabPageAdvanced = New DevExpress.XtraTab.XtraTabPage()
        TLPAdvanced = New TableLayoutPanel()
        PalGroupControlMultipleRuns = New DT.CoreUI.PalGroupControl()
        TableLayoutPanel4 = New TableLayoutPanel()
        PalTextEditNumRuns = New DT.CoreUI.PalTextEdit()
        PalTLPLabelNumRuns = New DT.CoreUI.PalTLPLabel()
        PalGroupControlMultiWayWhatIf = New DT.CoreUI.PalGroupControl()
        TableLayoutPanelMultipleCPUsOptions = New TableLayoutPanel()
        PalComboEditGroupSize = New DT.CoreUI.PalComboEdit()
        PalTLPLabelGroupSize = New DT.CoreUI.PalTLPLabel()
        PalTLPLabelNumStepsMulti = New DT.CoreUI.PalTLPLabel()
        PalComboEditNumStepsMulti = New DT.CoreUI.PalComboEdit()
        DXTabPageReports = New DevExpress.XtraTab.XtraTabPage()
        TLPreports = New TableLayoutPanel()
        PalGroupControlSelectInputsToReport = New DT.CoreUI.PalGroupControl()
        TableLayoutPanel7 = New TableLayoutPanel()
        PalTextEditInputsChangeThreshold = New DT.CoreUI.PalTextEdit()
        PalTextEditMaxInputsPerGraph = New DT.CoreUI.PalTextEdit()
        PalTLPLabelInputsChangeThreshold = New DT.CoreUI.PalTLPLabel()
        PalTLPCheckEditSelectOnlyInputsOverThreshold = New DT.CoreUI.PalTLPCheckEdit()
        PalTLPLabelMaxInputsPerGraph = New DT.CoreUI.PalTLPLabel()
        PalTLPCheckEditSelectOnlyTopRankingInputs = New DT.CoreUI.PalTLPCheckEdit()
        DXGroupReportOptions = New DevExpress.XtraEditors.GroupControl()
        TLPanelReports = New TableLayoutPanel()
        PalEnumComboReportDestination = New DT.CoreUI.PalEnumCombo()
        DXLabelReportDestination = New DevExpress.XtraEditors.LabelControl()
        DXCheckIncludeTornadoGraph = New DevExpress.XtraEditors.CheckEdit()
        DXCheckUsePercentChangeInGraphs = New DevExpress.XtraEditors.CheckEdit()
        DXCheckIncludeSpiderGraph = New DevExpress.XtraEditors.CheckEdit()
        DXCheckIncludeSensitivityGraphsReport = New DevExpress.XtraEditors.CheckEdit()
        DXCheckIncludeOutputDetailReport = New DevExpress.XtraEditors.CheckEdit()
        DXCheckIncludeSummaryReport = New DevExpress.XtraEditors.CheckEdit()
        PalGroupControlSelectOutputsToReport = New DT.CoreUI.PalGroupControl()
        TLPanelSelection = New TableLayoutPanel()
        ExcelTextRangeSelector = New DT.XLUtil.ExcelRangeSelectorControl()
        PalRadioGroupSelectAllOutputs = New DT.CoreUI.PalTLPCheckEdit()
        PalRadioGroupSelectedOutputs = New DT.CoreUI.PalTLPCheckEdit()
        PanelControl1 = New DevExpress.XtraEditors.PanelControl()
        DXDropDownButtonDefaults = New DevExpress.XtraEditors.DropDownButton()
        DXPanelSeparator3 = New DevExpress.XtraEditors.PanelControl()
        CType(DXPanelBottom, System.ComponentModel.ISupportInitialize).BeginInit()
        DXPanelBottom.SuspendLayout()
        CType(DXPanelMain, System.ComponentModel.ISupportInitialize).BeginInit()
        DXPanelMain.SuspendLayout()
        CType(DXPanelRoot, System.ComponentModel.ISupportInitialize).BeginInit()
        DXPanelRoot.SuspendLayout()
        CType(XtraTabControlWhatIfAnalysisSettings, System.ComponentModel.ISupportInitialize).BeginInit()
        XtraTabControlWhatIfAnalysisSettings.SuspendLayout()
        DXTabPageGeneral.SuspendLayout()
        TLPGeneral.SuspendLayout()
        CType(PalGroupControlWhenIdentifyingInputs, System.ComponentModel.ISupportInitialize).BeginInit()
        PalGroupControlWhenIdentifyingInputs.SuspendLayout()
        TableLayoutPanel3.SuspendLayout()
        CType(PalTLPCheckEditScanFunctionArguments.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalTLPCheckEditScanValuesInFormulas.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalTLPCheckEditScanSingleCellValues.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalGroupControlScanPrecendentCells, System.ComponentModel.ISupportInitialize).BeginInit()
        PalGroupControlScanPrecendentCells.SuspendLayout()
        TableLayoutPanel2.SuspendLayout()
        CType(PalTLPCheckEditPerformPrecedentScanAddOutput.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalTLPCheckEditPerformPrecedentScanAtStart.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalGroupControlInputDefaults, System.ComponentModel.ISupportInitialize).BeginInit()
        PalGroupControlInputDefaults.SuspendLayout()
        TableLayoutPanel1.SuspendLayout()
        CType(PalEnumComboDistribution.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalEnumComboRangeType.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageView.SuspendLayout()
        TLPView.SuspendLayout()
        CType(PalGroupControlViewOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        PalGroupControlViewOptions.SuspendLayout()
        TableLayoutPanel5.SuspendLayout()
        CType(PalTLPCheckEditShowStatusDialog.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalTLPCheckEditShowProgress.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalTLPCheckEditPauseOnOutputErrors.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalTLPCheckEditShowExcelRecalculations.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageAdvanced.SuspendLayout()
        TLPAdvanced.SuspendLayout()
        CType(PalGroupControlMultipleRuns, System.ComponentModel.ISupportInitialize).BeginInit()
        PalGroupControlMultipleRuns.SuspendLayout()
        TableLayoutPanel4.SuspendLayout()
        CType(PalTextEditNumRuns.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalGroupControlMultiWayWhatIf, System.ComponentModel.ISupportInitialize).BeginInit()
        PalGroupControlMultiWayWhatIf.SuspendLayout()
        TableLayoutPanelMultipleCPUsOptions.SuspendLayout()
        CType(PalComboEditGroupSize.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalComboEditNumStepsMulti.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        DXTabPageReports.SuspendLayout()
        TLPreports.SuspendLayout()
        CType(PalGroupControlSelectInputsToReport, System.ComponentModel.ISupportInitialize).BeginInit()
        PalGroupControlSelectInputsToReport.SuspendLayout()
        TableLayoutPanel7.SuspendLayout()
        CType(PalTextEditInputsChangeThreshold.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalTextEditMaxInputsPerGraph.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalTLPCheckEditSelectOnlyInputsOverThreshold.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalTLPCheckEditSelectOnlyTopRankingInputs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXGroupReportOptions, System.ComponentModel.ISupportInitialize).BeginInit()
        DXGroupReportOptions.SuspendLayout()
        TLPanelReports.SuspendLayout()
        CType(PalEnumComboReportDestination.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckIncludeTornadoGraph.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckUsePercentChangeInGraphs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckIncludeSpiderGraph.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckIncludeSensitivityGraphsReport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckIncludeOutputDetailReport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXCheckIncludeSummaryReport.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalGroupControlSelectOutputsToReport, System.ComponentModel.ISupportInitialize).BeginInit()
        PalGroupControlSelectOutputsToReport.SuspendLayout()
        TLPanelSelection.SuspendLayout()
        CType(PalRadioGroupSelectAllOutputs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PalRadioGroupSelectedOutputs.Properties, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(PanelControl1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(DXPanelSeparator3, System.ComponentModel.ISupportInitialize).BeginInit()
        SuspendLayout()
        ' 
        ' DXPanelBottom
        ' 
        DXPanelBottom.Controls.Add(DXDropDownButtonDefaults)
        DXPanelBottom.Controls.Add(DXPanelSeparator3)
        DXPanelBottom.Controls.Add(PanelControl1)
        DXPanelBottom.Location = New Point(3, 491)
        DXPanelBottom.Size = New Size(488, 24)
        DXPanelBottom.TabIndex = 82
        DXPanelBottom.Controls.SetChildIndex(PanelControl1, 0)
        DXPanelBottom.Controls.SetChildIndex(DXPanelSeparator3, 0)
        DXPanelBottom.Controls.SetChildIndex(DXDropDownButtonDefaults, 0)
        ' 
        ' DXPanelMain
        ' 
        DXPanelMain.Controls.Add(XtraTabControlWhatIfAnalysisSettings)
        DXPanelMain.Size = New Size(488, 481)
        ' 
        ' DXPanelRoot
        ' 
        DXPanelRoot.Size = New Size(498, 518)
        ' 
        ' XtraTabControlWhatIfAnalysisSettings
        ' 
        XtraTabControlWhatIfAnalysisSettings.Dock = DockStyle.Fill
        XtraTabControlWhatIfAnalysisSettings.Location = New Point(0, 0)
        XtraTabControlWhatIfAnalysisSettings.Name = "XtraTabControlWhatIfAnalysisSettings"
        XtraTabControlWhatIfAnalysisSettings.Padding = New Padding(5)
        XtraTabControlWhatIfAnalysisSettings.SelectedTabPage = DXTabPageGeneral
        XtraTabControlWhatIfAnalysisSettings.Size = New Size(488, 481)
        XtraTabControlWhatIfAnalysisSettings.TabIndex = 3
        XtraTabControlWhatIfAnalysisSettings.TabPages.AddRange(New DevExpress.XtraTab.XtraTabPage() {DXTabPageGeneral, DXTabPageView, DXTabPageAdvanced, DXTabPageReports})
        ' 
        ' DXTabPageGeneral
        ' 
        DXTabPageGeneral.Controls.Add(TLPGeneral)
        DXTabPageGeneral.Name = "DXTabPageGeneral"
        DXTabPageGeneral.Padding = New Padding(5)
        DXTabPageGeneral.Size = New Size(486, 456)
        DXTabPageGeneral.Text = "General"
        ' 
        ' TLPGeneral
        ' 
        TLPGeneral.ColumnCount = 1
        TLPGeneral.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TLPGeneral.Controls.Add(PalGroupControlWhenIdentifyingInputs, 0, 2)
        TLPGeneral.Controls.Add(PalGroupControlScanPrecendentCells, 0, 1)
        TLPGeneral.Controls.Add(PalGroupControlInputDefaults, 0, 0)
        TLPGeneral.Dock = DockStyle.Fill
        TLPGeneral.Location = New Point(5, 5)
        TLPGeneral.Name = "TLPGeneral"
        TLPGeneral.RowCount = 3
        TLPGeneral.RowStyles.Add(New RowStyle())
        TLPGeneral.RowStyles.Add(New RowStyle())
        TLPGeneral.RowStyles.Add(New RowStyle())
        TLPGeneral.Size = New Size(476, 446)
        TLPGeneral.TabIndex = 5
        ' 
        ' PalGroupControlWhenIdentifyingInputs
        ' 
        PalGroupControlWhenIdentifyingInputs.Controls.Add(TableLayoutPanel3)
        PalGroupControlWhenIdentifyingInputs.CustomHeaderButtonsLocation = GroupElementLocation.AfterText
        PalGroupControlWhenIdentifyingInputs.Dock = DockStyle.Top
        PalGroupControlWhenIdentifyingInputs.Location = New Point(0, 303)
        PalGroupControlWhenIdentifyingInputs.Margin = New Padding(0, 0, 0, 8)
        PalGroupControlWhenIdentifyingInputs.Name = "PalGroupControlWhenIdentifyingInputs"
        PalGroupControlWhenIdentifyingInputs.Padding = New Padding(7, 5, 7, 5)
        PalGroupControlWhenIdentifyingInputs.Size = New Size(476, 122)
        PalGroupControlWhenIdentifyingInputs.TabIndex = 26
        PalGroupControlWhenIdentifyingInputs.Text = "When Identifying Inputs, Include"
        ' 
        ' TableLayoutPanel3
        ' 
        TableLayoutPanel3.ColumnCount = 1
        TableLayoutPanel3.ColumnStyles.Add(New ColumnStyle())
        TableLayoutPanel3.ColumnStyles.Add(New ColumnStyle(SizeType.Absolute, 20F))
        TableLayoutPanel3.Controls.Add(PalTLPCheckEditScanFunctionArguments, 0, 2)
        TableLayoutPanel3.Controls.Add(PalTLPCheckEditScanValuesInFormulas, 0, 1)
        TableLayoutPanel3.Controls.Add(PalTLPCheckEditScanSingleCellValues, 0, 0)
        TableLayoutPanel3.Dock = DockStyle.Top
        TableLayoutPanel3.Location = New Point(9, 28)
        TableLayoutPanel3.Margin = New Padding(3, 8, 3, 3)
        TableLayoutPanel3.Name = "TableLayoutPanel3"
        TableLayoutPanel3.RowCount = 3
        TableLayoutPanel3.RowStyles.Add(New RowStyle())
        TableLayoutPanel3.RowStyles.Add(New RowStyle())
        TableLayoutPanel3.RowStyles.Add(New RowStyle())
        TableLayoutPanel3.Size = New Size(458, 84)
        TableLayoutPanel3.TabIndex = 27
        ' 
        ' PalTLPCheckEditScanFunctionArguments
        ' 
        PalTLPCheckEditScanFunctionArguments.Dock = DockStyle.Top
        PalTLPCheckEditScanFunctionArguments.Location = New Point(3, 58)
        PalTLPCheckEditScanFunctionArguments.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditScanFunctionArguments.Name = "PalTLPCheckEditScanFunctionArguments"
        PalTLPCheckEditScanFunctionArguments.Properties.Caption = "Values Embedded in Function Arguments"
        PalTLPCheckEditScanFunctionArguments.Size = New Size(482, 20)
        PalTLPCheckEditScanFunctionArguments.TabIndex = 30
        ' 
        ' PalTLPCheckEditScanValuesInFormulas
        ' 
        PalTLPCheckEditScanValuesInFormulas.Dock = DockStyle.Top
        PalTLPCheckEditScanValuesInFormulas.Location = New Point(3, 31)
        PalTLPCheckEditScanValuesInFormulas.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditScanValuesInFormulas.Name = "PalTLPCheckEditScanValuesInFormulas"
        PalTLPCheckEditScanValuesInFormulas.Properties.Caption = "Values Embedded in Formulas"
        PalTLPCheckEditScanValuesInFormulas.Size = New Size(482, 20)
        PalTLPCheckEditScanValuesInFormulas.TabIndex = 29
        ' 
        ' PalTLPCheckEditScanSingleCellValues
        ' 
        PalTLPCheckEditScanSingleCellValues.Dock = DockStyle.Top
        PalTLPCheckEditScanSingleCellValues.Location = New Point(3, 4)
        PalTLPCheckEditScanSingleCellValues.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditScanSingleCellValues.Name = "PalTLPCheckEditScanSingleCellValues"
        PalTLPCheckEditScanSingleCellValues.Properties.Caption = "Stand-Alone Values in Cells"
        PalTLPCheckEditScanSingleCellValues.Size = New Size(482, 20)
        PalTLPCheckEditScanSingleCellValues.TabIndex = 28
        ' 
        ' PalGroupControlScanPrecendentCells
        ' 
        PalGroupControlScanPrecendentCells.Controls.Add(TableLayoutPanel2)
        PalGroupControlScanPrecendentCells.CustomHeaderButtonsLocation = GroupElementLocation.AfterText
        PalGroupControlScanPrecendentCells.Dock = DockStyle.Top
        PalGroupControlScanPrecendentCells.Location = New Point(0, 175)
        PalGroupControlScanPrecendentCells.Margin = New Padding(0, 0, 0, 8)
        PalGroupControlScanPrecendentCells.Name = "PalGroupControlScanPrecendentCells"
        PalGroupControlScanPrecendentCells.Padding = New Padding(7, 5, 7, 5)
        PalGroupControlScanPrecendentCells.Size = New Size(476, 120)
        PalGroupControlScanPrecendentCells.TabIndex = 20
        PalGroupControlScanPrecendentCells.Text = "Scan Precedent Cells to Find Inputs"
        ' 
        ' TableLayoutPanel2
        ' 
        TableLayoutPanel2.ColumnCount = 3
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 19F))
        TableLayoutPanel2.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 31F))
        TableLayoutPanel2.Controls.Add(PalTLPLabelSearchRanges, 0, 2)
        TableLayoutPanel2.Controls.Add(PalTLPCheckEditPerformPrecedentScanAddOutput, 0, 1)
        TableLayoutPanel2.Controls.Add(PalTLPCheckEditPerformPrecedentScanAtStart, 0, 0)
        TableLayoutPanel2.Controls.Add(DXButtonSearchRanges, 2, 2)
        TableLayoutPanel2.Dock = DockStyle.Top
        TableLayoutPanel2.Location = New Point(9, 28)
        TableLayoutPanel2.Margin = New Padding(3, 8, 3, 3)
        TableLayoutPanel2.Name = "TableLayoutPanel2"
        TableLayoutPanel2.RowCount = 3
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.RowStyles.Add(New RowStyle())
        TableLayoutPanel2.Size = New Size(458, 82)
        TableLayoutPanel2.TabIndex = 21
        ' 
        ' PalTLPLabelSearchRanges
        ' 
        PalTLPLabelSearchRanges.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        TableLayoutPanel2.SetColumnSpan(PalTLPLabelSearchRanges, 2)
        PalTLPLabelSearchRanges.Dock = DockStyle.Top
        PalTLPLabelSearchRanges.Location = New Point(3, 60)
        PalTLPLabelSearchRanges.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelSearchRanges.Name = "PalTLPLabelSearchRanges"
        PalTLPLabelSearchRanges.Size = New Size(310, 13)
        PalTLPLabelSearchRanges.TabIndex = 24
        PalTLPLabelSearchRanges.Text = "Select Workbooks, Sheets and Ranges to Search"
        ' 
        ' PalTLPCheckEditPerformPrecedentScanAddOutput
        ' 
        PalTLPCheckEditPerformPrecedentScanAddOutput.Dock = DockStyle.Top
        PalTLPCheckEditPerformPrecedentScanAddOutput.Location = New Point(3, 31)
        PalTLPCheckEditPerformPrecedentScanAddOutput.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditPerformPrecedentScanAddOutput.Name = "PalTLPCheckEditPerformPrecedentScanAddOutput"
        PalTLPCheckEditPerformPrecedentScanAddOutput.Properties.Caption = "When Outputs Are Added"
        PalTLPCheckEditPerformPrecedentScanAddOutput.Size = New Size(223, 20)
        PalTLPCheckEditPerformPrecedentScanAddOutput.TabIndex = 23
        ' 
        ' PalTLPCheckEditPerformPrecedentScanAtStart
        ' 
        PalTLPCheckEditPerformPrecedentScanAtStart.Dock = DockStyle.Top
        PalTLPCheckEditPerformPrecedentScanAtStart.Location = New Point(3, 4)
        PalTLPCheckEditPerformPrecedentScanAtStart.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditPerformPrecedentScanAtStart.Name = "PalTLPCheckEditPerformPrecedentScanAtStart"
        PalTLPCheckEditPerformPrecedentScanAtStart.Properties.Caption = "When What-If Analysis Starts"
        PalTLPCheckEditPerformPrecedentScanAtStart.Size = New Size(223, 20)
        PalTLPCheckEditPerformPrecedentScanAtStart.TabIndex = 22
        ' 
        ' DXButtonSearchRanges
        ' 
        DXButtonSearchRanges.Dock = DockStyle.Top
        DXButtonSearchRanges.Location = New Point(317, 57)
        DXButtonSearchRanges.Margin = New Padding(1, 3, 3, 3)
        DXButtonSearchRanges.Name = "DXButtonSearchRanges"
        DXButtonSearchRanges.Size = New Size(138, 23)
        DXButtonSearchRanges.TabIndex = 25
        DXButtonSearchRanges.Text = "Search Ranges..."
        ' 
        ' PalGroupControlInputDefaults
        ' 
        PalGroupControlInputDefaults.Controls.Add(TableLayoutPanel1)
        PalGroupControlInputDefaults.CustomHeaderButtonsLocation = GroupElementLocation.AfterText
        PalGroupControlInputDefaults.Dock = DockStyle.Top
        PalGroupControlInputDefaults.Location = New Point(0, 0)
        PalGroupControlInputDefaults.Margin = New Padding(0, 0, 0, 8)
        PalGroupControlInputDefaults.Name = "PalGroupControlInputDefaults"
        PalGroupControlInputDefaults.Padding = New Padding(7, 5, 7, 5)
        PalGroupControlInputDefaults.Size = New Size(476, 167)
        PalGroupControlInputDefaults.TabIndex = 6
        PalGroupControlInputDefaults.Text = "Input Defaults"
        ' 
        ' TableLayoutPanel1
        ' 
        TableLayoutPanel1.ColumnCount = 3
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25F))
        TableLayoutPanel1.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25F))
        TableLayoutPanel1.Controls.Add(PalEnumComboDistribution, 1, 3)
        TableLayoutPanel1.Controls.Add(ExcelComboEditMaxChange, 1, 2)
        TableLayoutPanel1.Controls.Add(ExcelComboEditMinChange, 1, 1)
        TableLayoutPanel1.Controls.Add(PalTLPLabelStepsPerInput, 0, 4)
        TableLayoutPanel1.Controls.Add(PalTLPLabelDistribution, 0, 3)
        TableLayoutPanel1.Controls.Add(PalTLPLabelMaxChange, 0, 2)
        TableLayoutPanel1.Controls.Add(PalTLPLabelMinChange, 0, 1)
        TableLayoutPanel1.Controls.Add(PalTLPLabelRangeType, 0, 0)
        TableLayoutPanel1.Controls.Add(PalEnumComboRangeType, 1, 0)
        TableLayoutPanel1.Controls.Add(ExcelComboEditStepsPerInput, 1, 4)
        TableLayoutPanel1.Dock = DockStyle.Top
        TableLayoutPanel1.Location = New Point(9, 28)
        TableLayoutPanel1.Margin = New Padding(3, 8, 3, 3)
        TableLayoutPanel1.Name = "TableLayoutPanel1"
        TableLayoutPanel1.RowCount = 6
        TableLayoutPanel1.RowStyles.Add(New RowStyle())
        TableLayoutPanel1.RowStyles.Add(New RowStyle())
        TableLayoutPanel1.RowStyles.Add(New RowStyle())
        TableLayoutPanel1.RowStyles.Add(New RowStyle())
        TableLayoutPanel1.RowStyles.Add(New RowStyle())
        TableLayoutPanel1.RowStyles.Add(New RowStyle())
        TableLayoutPanel1.Size = New Size(458, 135)
        TableLayoutPanel1.TabIndex = 7
        ' 
        ' PalEnumComboDistribution
        ' 
        PalEnumComboDistribution.Dock = DockStyle.Top
        PalEnumComboDistribution.Location = New Point(232, 81)
        PalEnumComboDistribution.Name = "PalEnumComboDistribution"
        PalEnumComboDistribution.Properties.AutoComplete = False
        PalEnumComboDistribution.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalEnumComboDistribution.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        PalEnumComboDistribution.SelectedEnum = Integer.MinValue
        PalEnumComboDistribution.Size = New Size(108, 20)
        PalEnumComboDistribution.TabIndex = 16
        ' 
        ' ExcelComboEditMaxChange
        ' 
        ExcelComboEditMaxChange.ButtonToolTip = ""
        ExcelComboEditMaxChange.Dock = DockStyle.Fill
        ExcelComboEditMaxChange.Location = New Point(232, 55)
        ExcelComboEditMaxChange.MinimumSize = New Size(100, 20)
        ExcelComboEditMaxChange.Name = "ExcelComboEditMaxChange"
        ExcelComboEditMaxChange.SelectedIndex = -1
        ExcelComboEditMaxChange.Size = New Size(108, 20)
        ExcelComboEditMaxChange.TabIndex = 14
        ExcelComboEditMaxChange.TextEditingAllowed = True
        ExcelComboEditMaxChange.TextEditToolTip = ""
        ' 
        ' ExcelComboEditMinChange
        ' 
        ExcelComboEditMinChange.ButtonToolTip = ""
        ExcelComboEditMinChange.Dock = DockStyle.Fill
        ExcelComboEditMinChange.Location = New Point(232, 29)
        ExcelComboEditMinChange.MinimumSize = New Size(100, 20)
        ExcelComboEditMinChange.Name = "ExcelComboEditMinChange"
        ExcelComboEditMinChange.SelectedIndex = -1
        ExcelComboEditMinChange.Size = New Size(108, 20)
        ExcelComboEditMinChange.TabIndex = 12
        ExcelComboEditMinChange.TextEditingAllowed = True
        ExcelComboEditMinChange.TextEditToolTip = ""
        ' 
        ' PalTLPLabelStepsPerInput
        ' 
        PalTLPLabelStepsPerInput.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        PalTLPLabelStepsPerInput.Dock = DockStyle.Top
        PalTLPLabelStepsPerInput.Location = New Point(3, 110)
        PalTLPLabelStepsPerInput.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelStepsPerInput.Name = "PalTLPLabelStepsPerInput"
        PalTLPLabelStepsPerInput.Size = New Size(223, 13)
        PalTLPLabelStepsPerInput.TabIndex = 18
        PalTLPLabelStepsPerInput.Text = "Number of Steps"
        ' 
        ' PalTLPLabelDistribution
        ' 
        PalTLPLabelDistribution.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        PalTLPLabelDistribution.Dock = DockStyle.Top
        PalTLPLabelDistribution.Location = New Point(3, 84)
        PalTLPLabelDistribution.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelDistribution.Name = "PalTLPLabelDistribution"
        PalTLPLabelDistribution.Size = New Size(223, 13)
        PalTLPLabelDistribution.TabIndex = 15
        PalTLPLabelDistribution.Text = "Distribution"
        ' 
        ' PalTLPLabelMaxChange
        ' 
        PalTLPLabelMaxChange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        PalTLPLabelMaxChange.Dock = DockStyle.Top
        PalTLPLabelMaxChange.Location = New Point(3, 58)
        PalTLPLabelMaxChange.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelMaxChange.Name = "PalTLPLabelMaxChange"
        PalTLPLabelMaxChange.Size = New Size(223, 13)
        PalTLPLabelMaxChange.TabIndex = 13
        PalTLPLabelMaxChange.Text = "Maximum"
        ' 
        ' PalTLPLabelMinChange
        ' 
        PalTLPLabelMinChange.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Vertical
        PalTLPLabelMinChange.Dock = DockStyle.Top
        PalTLPLabelMinChange.Location = New Point(3, 32)
        PalTLPLabelMinChange.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelMinChange.Name = "PalTLPLabelMinChange"
        PalTLPLabelMinChange.Size = New Size(223, 13)
        PalTLPLabelMinChange.TabIndex = 11
        PalTLPLabelMinChange.Text = "Minimum"
        ' 
        ' PalTLPLabelRangeType
        ' 
        PalTLPLabelRangeType.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        PalTLPLabelRangeType.Dock = DockStyle.Top
        PalTLPLabelRangeType.Location = New Point(3, 6)
        PalTLPLabelRangeType.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelRangeType.Name = "PalTLPLabelRangeType"
        PalTLPLabelRangeType.Size = New Size(58, 13)
        PalTLPLabelRangeType.TabIndex = 8
        PalTLPLabelRangeType.Text = "Range Type"
        ' 
        ' PalEnumComboRangeType
        ' 
        TableLayoutPanel1.SetColumnSpan(PalEnumComboRangeType, 2)
        PalEnumComboRangeType.Dock = DockStyle.Top
        PalEnumComboRangeType.Location = New Point(232, 3)
        PalEnumComboRangeType.Name = "PalEnumComboRangeType"
        PalEnumComboRangeType.Properties.AutoComplete = False
        PalEnumComboRangeType.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalEnumComboRangeType.Properties.TextEditStyle = DevExpress.XtraEditors.Controls.TextEditStyles.DisableTextEditor
        PalEnumComboRangeType.SelectedEnum = Integer.MinValue
        PalEnumComboRangeType.Size = New Size(223, 20)
        PalEnumComboRangeType.TabIndex = 9
        ' 
        ' ExcelComboEditStepsPerInput
        ' 
        ExcelComboEditStepsPerInput.ButtonToolTip = ""
        ExcelComboEditStepsPerInput.Dock = DockStyle.Fill
        ExcelComboEditStepsPerInput.Location = New Point(232, 107)
        ExcelComboEditStepsPerInput.MinimumSize = New Size(100, 20)
        ExcelComboEditStepsPerInput.Name = "ExcelComboEditStepsPerInput"
        ExcelComboEditStepsPerInput.SelectedIndex = -1
        ExcelComboEditStepsPerInput.Size = New Size(108, 20)
        ExcelComboEditStepsPerInput.TabIndex = 19
        ExcelComboEditStepsPerInput.TextEditingAllowed = True
        ExcelComboEditStepsPerInput.TextEditToolTip = ""
        ' 
        ' DXTabPageView
        ' 
        DXTabPageView.Controls.Add(TLPView)
        DXTabPageView.Name = "DXTabPageView"
        DXTabPageView.Padding = New Padding(5)
        DXTabPageView.Size = New Size(772, 469)
        DXTabPageView.Text = "View"
        ' 
        ' TLPView
        ' 
        TLPView.ColumnCount = 1
        TLPView.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TLPView.Controls.Add(PalGroupControlViewOptions, 0, 0)
        TLPView.Dock = DockStyle.Fill
        TLPView.Location = New Point(5, 5)
        TLPView.Name = "TLPView"
        TLPView.RowCount = 1
        TLPView.RowStyles.Add(New RowStyle())
        TLPView.RowStyles.Add(New RowStyle(SizeType.Absolute, 446F))
        TLPView.RowStyles.Add(New RowStyle(SizeType.Absolute, 446F))
        TLPView.Size = New Size(762, 459)
        TLPView.TabIndex = 32
        ' 
        ' PalGroupControlViewOptions
        ' 
        PalGroupControlViewOptions.Controls.Add(TableLayoutPanel5)
        PalGroupControlViewOptions.CustomHeaderButtonsLocation = GroupElementLocation.AfterText
        PalGroupControlViewOptions.Dock = DockStyle.Top
        PalGroupControlViewOptions.Location = New Point(0, 0)
        PalGroupControlViewOptions.Margin = New Padding(0, 0, 0, 8)
        PalGroupControlViewOptions.Name = "PalGroupControlViewOptions"
        PalGroupControlViewOptions.Padding = New Padding(7, 5, 7, 5)
        PalGroupControlViewOptions.Size = New Size(762, 147)
        PalGroupControlViewOptions.TabIndex = 33
        PalGroupControlViewOptions.Text = "Options"
        ' 
        ' TableLayoutPanel5
        ' 
        TableLayoutPanel5.ColumnCount = 1
        TableLayoutPanel5.ColumnStyles.Add(New ColumnStyle())
        TableLayoutPanel5.Controls.Add(PalTLPCheckEditShowStatusDialog, 0, 1)
        TableLayoutPanel5.Controls.Add(PalTLPCheckEditShowProgress, 0, 0)
        TableLayoutPanel5.Controls.Add(PalTLPCheckEditPauseOnOutputErrors, 0, 3)
        TableLayoutPanel5.Controls.Add(PalTLPCheckEditShowExcelRecalculations, 0, 2)
        TableLayoutPanel5.Dock = DockStyle.Top
        TableLayoutPanel5.Location = New Point(9, 28)
        TableLayoutPanel5.Margin = New Padding(3, 8, 3, 3)
        TableLayoutPanel5.Name = "TableLayoutPanel5"
        TableLayoutPanel5.RowCount = 5
        TableLayoutPanel5.RowStyles.Add(New RowStyle())
        TableLayoutPanel5.RowStyles.Add(New RowStyle())
        TableLayoutPanel5.RowStyles.Add(New RowStyle())
        TableLayoutPanel5.RowStyles.Add(New RowStyle())
        TableLayoutPanel5.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        TableLayoutPanel5.Size = New Size(744, 110)
        TableLayoutPanel5.TabIndex = 34
        ' 
        ' PalTLPCheckEditShowStatusDialog
        ' 
        PalTLPCheckEditShowStatusDialog.Dock = DockStyle.Fill
        PalTLPCheckEditShowStatusDialog.Location = New Point(3, 31)
        PalTLPCheckEditShowStatusDialog.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditShowStatusDialog.Name = "PalTLPCheckEditShowStatusDialog"
        PalTLPCheckEditShowStatusDialog.Properties.Caption = "Show Status Dialog Before Running"
        PalTLPCheckEditShowStatusDialog.Size = New Size(738, 20)
        PalTLPCheckEditShowStatusDialog.TabIndex = 36
        ' 
        ' PalTLPCheckEditShowProgress
        ' 
        PalTLPCheckEditShowProgress.Dock = DockStyle.Fill
        PalTLPCheckEditShowProgress.Location = New Point(3, 4)
        PalTLPCheckEditShowProgress.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditShowProgress.Name = "PalTLPCheckEditShowProgress"
        PalTLPCheckEditShowProgress.Properties.Caption = "Show Progress Window"
        PalTLPCheckEditShowProgress.Size = New Size(738, 20)
        PalTLPCheckEditShowProgress.TabIndex = 35
        ' 
        ' PalTLPCheckEditPauseOnOutputErrors
        ' 
        PalTLPCheckEditPauseOnOutputErrors.Dock = DockStyle.Fill
        PalTLPCheckEditPauseOnOutputErrors.Location = New Point(3, 85)
        PalTLPCheckEditPauseOnOutputErrors.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditPauseOnOutputErrors.Name = "PalTLPCheckEditPauseOnOutputErrors"
        PalTLPCheckEditPauseOnOutputErrors.Properties.Caption = "Pause on Output Errors"
        PalTLPCheckEditPauseOnOutputErrors.Size = New Size(738, 20)
        PalTLPCheckEditPauseOnOutputErrors.TabIndex = 38
        ' 
        ' PalTLPCheckEditShowExcelRecalculations
        ' 
        PalTLPCheckEditShowExcelRecalculations.Dock = DockStyle.Fill
        PalTLPCheckEditShowExcelRecalculations.Location = New Point(3, 58)
        PalTLPCheckEditShowExcelRecalculations.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditShowExcelRecalculations.Name = "PalTLPCheckEditShowExcelRecalculations"
        PalTLPCheckEditShowExcelRecalculations.Properties.Caption = "Show Excel Recalculations"
        PalTLPCheckEditShowExcelRecalculations.Size = New Size(738, 20)
        PalTLPCheckEditShowExcelRecalculations.TabIndex = 37
        ' 
        ' DXTabPageAdvanced
        ' 
        DXTabPageAdvanced.Controls.Add(TLPAdvanced)
        DXTabPageAdvanced.Name = "DXTabPageAdvanced"
        DXTabPageAdvanced.Padding = New Padding(5)
        DXTabPageAdvanced.Size = New Size(772, 469)
        DXTabPageAdvanced.Text = "Advanced"
        ' 
        ' TLPAdvanced
        ' 
        TLPAdvanced.ColumnCount = 1
        TLPAdvanced.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TLPAdvanced.Controls.Add(PalGroupControlMultipleRuns, 0, 1)
        TLPAdvanced.Controls.Add(PalGroupControlMultiWayWhatIf, 0, 0)
        TLPAdvanced.Dock = DockStyle.Fill
        TLPAdvanced.Location = New Point(5, 5)
        TLPAdvanced.Name = "TLPAdvanced"
        TLPAdvanced.RowCount = 2
        TLPAdvanced.RowStyles.Add(New RowStyle())
        TLPAdvanced.RowStyles.Add(New RowStyle())
        TLPAdvanced.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        TLPAdvanced.Size = New Size(762, 459)
        TLPAdvanced.TabIndex = 40
        ' 
        ' PalGroupControlMultipleRuns
        ' 
        PalGroupControlMultipleRuns.Controls.Add(TableLayoutPanel4)
        PalGroupControlMultipleRuns.CustomHeaderButtonsLocation = GroupElementLocation.AfterText
        PalGroupControlMultipleRuns.Dock = DockStyle.Top
        PalGroupControlMultipleRuns.Location = New Point(0, 99)
        PalGroupControlMultipleRuns.Margin = New Padding(0, 0, 0, 8)
        PalGroupControlMultipleRuns.Name = "PalGroupControlMultipleRuns"
        PalGroupControlMultipleRuns.Padding = New Padding(7, 5, 7, 5)
        PalGroupControlMultipleRuns.Size = New Size(762, 66)
        PalGroupControlMultipleRuns.TabIndex = 49
        PalGroupControlMultipleRuns.Text = "Multiple Runs"
        ' 
        ' TableLayoutPanel4
        ' 
        TableLayoutPanel4.ColumnCount = 3
        TableLayoutPanel4.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel4.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25F))
        TableLayoutPanel4.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25F))
        TableLayoutPanel4.Controls.Add(PalTextEditNumRuns, 1, 0)
        TableLayoutPanel4.Controls.Add(PalTLPLabelNumRuns, 0, 0)
        TableLayoutPanel4.Dock = DockStyle.Fill
        TableLayoutPanel4.Location = New Point(9, 28)
        TableLayoutPanel4.Margin = New Padding(3, 8, 3, 3)
        TableLayoutPanel4.Name = "TableLayoutPanel4"
        TableLayoutPanel4.RowCount = 1
        TableLayoutPanel4.RowStyles.Add(New RowStyle())
        TableLayoutPanel4.Size = New Size(744, 31)
        TableLayoutPanel4.TabIndex = 50
        ' 
        ' PalTextEditNumRuns
        ' 
        PalTextEditNumRuns.Dock = DockStyle.Top
        PalTextEditNumRuns.Location = New Point(375, 3)
        PalTextEditNumRuns.Name = "PalTextEditNumRuns"
        PalTextEditNumRuns.Size = New Size(180, 20)
        PalTextEditNumRuns.TabIndex = 52
        ' 
        ' PalTLPLabelNumRuns
        ' 
        PalTLPLabelNumRuns.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        PalTLPLabelNumRuns.Dock = DockStyle.Top
        PalTLPLabelNumRuns.Location = New Point(3, 6)
        PalTLPLabelNumRuns.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelNumRuns.Name = "PalTLPLabelNumRuns"
        PalTLPLabelNumRuns.Size = New Size(77, 13)
        PalTLPLabelNumRuns.TabIndex = 51
        PalTLPLabelNumRuns.Text = "Number of Runs"
        ' 
        ' PalGroupControlMultiWayWhatIf
        ' 
        PalGroupControlMultiWayWhatIf.Controls.Add(TableLayoutPanelMultipleCPUsOptions)
        PalGroupControlMultiWayWhatIf.CustomHeaderButtonsLocation = GroupElementLocation.AfterText
        PalGroupControlMultiWayWhatIf.Dock = DockStyle.Top
        PalGroupControlMultiWayWhatIf.Location = New Point(0, 0)
        PalGroupControlMultiWayWhatIf.Margin = New Padding(0, 0, 0, 8)
        PalGroupControlMultiWayWhatIf.Name = "PalGroupControlMultiWayWhatIf"
        PalGroupControlMultiWayWhatIf.Padding = New Padding(7, 5, 7, 5)
        PalGroupControlMultiWayWhatIf.Size = New Size(762, 91)
        PalGroupControlMultiWayWhatIf.TabIndex = 41
        PalGroupControlMultiWayWhatIf.Text = "Multi-Way What-If"
        ' 
        ' TableLayoutPanelMultipleCPUsOptions
        ' 
        TableLayoutPanelMultipleCPUsOptions.ColumnCount = 3
        TableLayoutPanelMultipleCPUsOptions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanelMultipleCPUsOptions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25F))
        TableLayoutPanelMultipleCPUsOptions.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25F))
        TableLayoutPanelMultipleCPUsOptions.Controls.Add(PalComboEditGroupSize, 1, 0)
        TableLayoutPanelMultipleCPUsOptions.Controls.Add(PalTLPLabelGroupSize, 0, 0)
        TableLayoutPanelMultipleCPUsOptions.Controls.Add(PalTLPLabelNumStepsMulti, 0, 1)
        TableLayoutPanelMultipleCPUsOptions.Controls.Add(PalComboEditNumStepsMulti, 1, 1)
        TableLayoutPanelMultipleCPUsOptions.Dock = DockStyle.Top
        TableLayoutPanelMultipleCPUsOptions.Location = New Point(9, 28)
        TableLayoutPanelMultipleCPUsOptions.Margin = New Padding(3, 8, 3, 3)
        TableLayoutPanelMultipleCPUsOptions.Name = "TableLayoutPanelMultipleCPUsOptions"
        TableLayoutPanelMultipleCPUsOptions.RowCount = 2
        TableLayoutPanelMultipleCPUsOptions.RowStyles.Add(New RowStyle())
        TableLayoutPanelMultipleCPUsOptions.RowStyles.Add(New RowStyle())
        TableLayoutPanelMultipleCPUsOptions.Size = New Size(744, 56)
        TableLayoutPanelMultipleCPUsOptions.TabIndex = 42
        ' 
        ' PalComboEditGroupSize
        ' 
        PalComboEditGroupSize.Dock = DockStyle.Top
        PalComboEditGroupSize.Location = New Point(375, 3)
        PalComboEditGroupSize.Name = "PalComboEditGroupSize"
        PalComboEditGroupSize.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalComboEditGroupSize.Size = New Size(180, 20)
        PalComboEditGroupSize.TabIndex = 44
        ' 
        ' PalTLPLabelGroupSize
        ' 
        PalTLPLabelGroupSize.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        PalTLPLabelGroupSize.Dock = DockStyle.Top
        PalTLPLabelGroupSize.Location = New Point(3, 6)
        PalTLPLabelGroupSize.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelGroupSize.Name = "PalTLPLabelGroupSize"
        PalTLPLabelGroupSize.Size = New Size(51, 13)
        PalTLPLabelGroupSize.TabIndex = 43
        PalTLPLabelGroupSize.Text = "Group Size"
        ' 
        ' PalTLPLabelNumStepsMulti
        ' 
        PalTLPLabelNumStepsMulti.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        PalTLPLabelNumStepsMulti.Dock = DockStyle.Top
        PalTLPLabelNumStepsMulti.Location = New Point(3, 32)
        PalTLPLabelNumStepsMulti.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelNumStepsMulti.Name = "PalTLPLabelNumStepsMulti"
        PalTLPLabelNumStepsMulti.Size = New Size(80, 13)
        PalTLPLabelNumStepsMulti.TabIndex = 46
        PalTLPLabelNumStepsMulti.Text = "Number of Steps"
        ' 
        ' PalComboEditNumStepsMulti
        ' 
        PalComboEditNumStepsMulti.Dock = DockStyle.Top
        PalComboEditNumStepsMulti.Location = New Point(375, 29)
        PalComboEditNumStepsMulti.Name = "PalComboEditNumStepsMulti"
        PalComboEditNumStepsMulti.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalComboEditNumStepsMulti.Size = New Size(180, 20)
        PalComboEditNumStepsMulti.TabIndex = 47
        ' 
        ' DXTabPageReports
        ' 
        DXTabPageReports.Controls.Add(TLPreports)
        DXTabPageReports.Name = "DXTabPageReports"
        DXTabPageReports.Padding = New Padding(5)
        DXTabPageReports.Size = New Size(772, 469)
        DXTabPageReports.Text = "Reports"
        ' 
        ' TLPreports
        ' 
        TLPreports.ColumnCount = 1
        TLPreports.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 100F))
        TLPreports.Controls.Add(PalGroupControlSelectInputsToReport, 0, 2)
        TLPreports.Controls.Add(DXGroupReportOptions, 0, 0)
        TLPreports.Controls.Add(PalGroupControlSelectOutputsToReport, 0, 1)
        TLPreports.Dock = DockStyle.Fill
        TLPreports.Location = New Point(5, 5)
        TLPreports.Name = "TLPreports"
        TLPreports.RowCount = 3
        TLPreports.RowStyles.Add(New RowStyle())
        TLPreports.RowStyles.Add(New RowStyle())
        TLPreports.RowStyles.Add(New RowStyle())
        TLPreports.Size = New Size(762, 459)
        TLPreports.TabIndex = 55
        ' 
        ' PalGroupControlSelectInputsToReport
        ' 
        PalGroupControlSelectInputsToReport.Controls.Add(TableLayoutPanel7)
        PalGroupControlSelectInputsToReport.CustomHeaderButtonsLocation = GroupElementLocation.AfterText
        PalGroupControlSelectInputsToReport.Dock = DockStyle.Top
        PalGroupControlSelectInputsToReport.Location = New Point(0, 275)
        PalGroupControlSelectInputsToReport.Margin = New Padding(0, 0, 0, 8)
        PalGroupControlSelectInputsToReport.Name = "PalGroupControlSelectInputsToReport"
        PalGroupControlSelectInputsToReport.Padding = New Padding(7, 5, 7, 5)
        PalGroupControlSelectInputsToReport.Size = New Size(762, 142)
        PalGroupControlSelectInputsToReport.TabIndex = 72
        PalGroupControlSelectInputsToReport.Text = "Select Inputs"
        ' 
        ' TableLayoutPanel7
        ' 
        TableLayoutPanel7.ColumnCount = 3
        TableLayoutPanel7.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TableLayoutPanel7.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25F))
        TableLayoutPanel7.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 25F))
        TableLayoutPanel7.Controls.Add(PalTextEditInputsChangeThreshold, 1, 3)
        TableLayoutPanel7.Controls.Add(PalTextEditMaxInputsPerGraph, 1, 1)
        TableLayoutPanel7.Controls.Add(PalTLPLabelInputsChangeThreshold, 0, 3)
        TableLayoutPanel7.Controls.Add(PalTLPCheckEditSelectOnlyInputsOverThreshold, 0, 2)
        TableLayoutPanel7.Controls.Add(PalTLPLabelMaxInputsPerGraph, 0, 1)
        TableLayoutPanel7.Controls.Add(PalTLPCheckEditSelectOnlyTopRankingInputs, 0, 0)
        TableLayoutPanel7.Dock = DockStyle.Fill
        TableLayoutPanel7.Location = New Point(9, 28)
        TableLayoutPanel7.Margin = New Padding(3, 8, 3, 3)
        TableLayoutPanel7.Name = "TableLayoutPanel7"
        TableLayoutPanel7.RowCount = 5
        TableLayoutPanel7.RowStyles.Add(New RowStyle())
        TableLayoutPanel7.RowStyles.Add(New RowStyle())
        TableLayoutPanel7.RowStyles.Add(New RowStyle())
        TableLayoutPanel7.RowStyles.Add(New RowStyle())
        TableLayoutPanel7.RowStyles.Add(New RowStyle())
        TableLayoutPanel7.Size = New Size(744, 107)
        TableLayoutPanel7.TabIndex = 73
        ' 
        ' PalTextEditInputsChangeThreshold
        ' 
        PalTextEditInputsChangeThreshold.Dock = DockStyle.Top
        PalTextEditInputsChangeThreshold.Location = New Point(375, 83)
        PalTextEditInputsChangeThreshold.Name = "PalTextEditInputsChangeThreshold"
        PalTextEditInputsChangeThreshold.Size = New Size(180, 20)
        PalTextEditInputsChangeThreshold.TabIndex = 80
        ' 
        ' PalTextEditMaxInputsPerGraph
        ' 
        PalTextEditMaxInputsPerGraph.Dock = DockStyle.Top
        PalTextEditMaxInputsPerGraph.Location = New Point(375, 30)
        PalTextEditMaxInputsPerGraph.Name = "PalTextEditMaxInputsPerGraph"
        PalTextEditMaxInputsPerGraph.Size = New Size(180, 20)
        PalTextEditMaxInputsPerGraph.TabIndex = 76
        ' 
        ' PalTLPLabelInputsChangeThreshold
        ' 
        PalTLPLabelInputsChangeThreshold.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        PalTLPLabelInputsChangeThreshold.Dock = DockStyle.Fill
        PalTLPLabelInputsChangeThreshold.Location = New Point(3, 86)
        PalTLPLabelInputsChangeThreshold.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelInputsChangeThreshold.Name = "PalTLPLabelInputsChangeThreshold"
        PalTLPLabelInputsChangeThreshold.Padding = New Padding(20, 0, 0, 0)
        PalTLPLabelInputsChangeThreshold.Size = New Size(366, 17)
        PalTLPLabelInputsChangeThreshold.TabIndex = 79
        PalTLPLabelInputsChangeThreshold.Text = "Percentage of Change Greater Than"
        ' 
        ' PalTLPCheckEditSelectOnlyInputsOverThreshold
        ' 
        PalTLPCheckEditSelectOnlyInputsOverThreshold.Dock = DockStyle.Fill
        PalTLPCheckEditSelectOnlyInputsOverThreshold.Location = New Point(3, 57)
        PalTLPCheckEditSelectOnlyInputsOverThreshold.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditSelectOnlyInputsOverThreshold.Name = "PalTLPCheckEditSelectOnlyInputsOverThreshold"
        PalTLPCheckEditSelectOnlyInputsOverThreshold.Properties.Caption = "Only Those Changing Output > X%"
        PalTLPCheckEditSelectOnlyInputsOverThreshold.Size = New Size(366, 20)
        PalTLPCheckEditSelectOnlyInputsOverThreshold.TabIndex = 78
        ' 
        ' PalTLPLabelMaxInputsPerGraph
        ' 
        PalTLPLabelMaxInputsPerGraph.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        PalTLPLabelMaxInputsPerGraph.Dock = DockStyle.Fill
        PalTLPLabelMaxInputsPerGraph.Location = New Point(3, 33)
        PalTLPLabelMaxInputsPerGraph.Margin = New Padding(3, 6, 3, 3)
        PalTLPLabelMaxInputsPerGraph.Name = "PalTLPLabelMaxInputsPerGraph"
        PalTLPLabelMaxInputsPerGraph.Padding = New Padding(20, 0, 0, 0)
        PalTLPLabelMaxInputsPerGraph.Size = New Size(366, 17)
        PalTLPLabelMaxInputsPerGraph.TabIndex = 75
        PalTLPLabelMaxInputsPerGraph.Text = "Maximum Number of Inputs Equal to"
        ' 
        ' PalTLPCheckEditSelectOnlyTopRankingInputs
        ' 
        PalTLPCheckEditSelectOnlyTopRankingInputs.Dock = DockStyle.Fill
        PalTLPCheckEditSelectOnlyTopRankingInputs.Location = New Point(3, 4)
        PalTLPCheckEditSelectOnlyTopRankingInputs.Margin = New Padding(3, 4, 3, 3)
        PalTLPCheckEditSelectOnlyTopRankingInputs.Name = "PalTLPCheckEditSelectOnlyTopRankingInputs"
        PalTLPCheckEditSelectOnlyTopRankingInputs.Properties.Caption = "Only Top Ranking"
        PalTLPCheckEditSelectOnlyTopRankingInputs.Size = New Size(366, 20)
        PalTLPCheckEditSelectOnlyTopRankingInputs.TabIndex = 74
        ' 
        ' DXGroupReportOptions
        ' 
        DXGroupReportOptions.Appearance.BackColor = Color.FromArgb(CByte(235), CByte(236), CByte(239))
        DXGroupReportOptions.Appearance.Options.UseBackColor = True
        DXGroupReportOptions.Controls.Add(TLPanelReports)
        DXGroupReportOptions.Dock = DockStyle.Top
        DXGroupReportOptions.Location = New Point(0, 0)
        DXGroupReportOptions.Margin = New Padding(0, 0, 0, 8)
        DXGroupReportOptions.Name = "DXGroupReportOptions"
        DXGroupReportOptions.Padding = New Padding(7, 5, 7, 5)
        DXGroupReportOptions.Size = New Size(762, 170)
        DXGroupReportOptions.TabIndex = 56
        DXGroupReportOptions.Text = "Options"
        ' 
        ' TLPanelReports
        ' 
        TLPanelReports.AutoSize = True
        TLPanelReports.AutoSizeMode = AutoSizeMode.GrowAndShrink
        TLPanelReports.BackColor = Color.Transparent
        TLPanelReports.ColumnCount = 2
        TLPanelReports.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TLPanelReports.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TLPanelReports.Controls.Add(PalEnumComboReportDestination, 1, 4)
        TLPanelReports.Controls.Add(DXLabelReportDestination, 0, 4)
        TLPanelReports.Controls.Add(DXCheckIncludeTornadoGraph, 1, 1)
        TLPanelReports.Controls.Add(DXCheckUsePercentChangeInGraphs, 0, 3)
        TLPanelReports.Controls.Add(DXCheckIncludeSpiderGraph, 1, 0)
        TLPanelReports.Controls.Add(DXCheckIncludeSensitivityGraphsReport, 0, 2)
        TLPanelReports.Controls.Add(DXCheckIncludeOutputDetailReport, 0, 1)
        TLPanelReports.Controls.Add(DXCheckIncludeSummaryReport, 0, 0)
        TLPanelReports.Dock = DockStyle.Top
        TLPanelReports.Location = New Point(9, 28)
        TLPanelReports.Name = "TLPanelReports"
        TLPanelReports.RowCount = 5
        TLPanelReports.RowStyles.Add(New RowStyle())
        TLPanelReports.RowStyles.Add(New RowStyle())
        TLPanelReports.RowStyles.Add(New RowStyle())
        TLPanelReports.RowStyles.Add(New RowStyle())
        TLPanelReports.RowStyles.Add(New RowStyle())
        TLPanelReports.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        TLPanelReports.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        TLPanelReports.RowStyles.Add(New RowStyle(SizeType.Absolute, 20F))
        TLPanelReports.Size = New Size(744, 134)
        TLPanelReports.TabIndex = 57
        ' 
        ' PalEnumComboReportDestination
        ' 
        PalEnumComboReportDestination.Dock = DockStyle.Top
        PalEnumComboReportDestination.Location = New Point(375, 111)
        PalEnumComboReportDestination.Name = "PalEnumComboReportDestination"
        PalEnumComboReportDestination.Properties.Buttons.AddRange(New DevExpress.XtraEditors.Controls.EditorButton() {New DevExpress.XtraEditors.Controls.EditorButton(DevExpress.XtraEditors.Controls.ButtonPredefines.Combo)})
        PalEnumComboReportDestination.SelectedEnum = Integer.MinValue
        PalEnumComboReportDestination.Size = New Size(366, 20)
        PalEnumComboReportDestination.TabIndex = 65
        ' 
        ' DXLabelReportDestination
        ' 
        DXLabelReportDestination.AutoSizeMode = DevExpress.XtraEditors.LabelAutoSizeMode.Horizontal
        DXLabelReportDestination.Location = New Point(3, 114)
        DXLabelReportDestination.Margin = New Padding(3, 6, 3, 3)
        DXLabelReportDestination.Name = "DXLabelReportDestination"
        DXLabelReportDestination.Size = New Size(54, 13)
        DXLabelReportDestination.TabIndex = 64
        DXLabelReportDestination.Text = "Destination"
        ' 
        ' DXCheckIncludeTornadoGraph
        ' 
        DXCheckIncludeTornadoGraph.Dock = DockStyle.Top
        DXCheckIncludeTornadoGraph.Location = New Point(375, 31)
        DXCheckIncludeTornadoGraph.Margin = New Padding(3, 4, 3, 3)
        DXCheckIncludeTornadoGraph.Name = "DXCheckIncludeTornadoGraph"
        DXCheckIncludeTornadoGraph.Properties.Caption = "Tornado"
        DXCheckIncludeTornadoGraph.Size = New Size(366, 20)
        DXCheckIncludeTornadoGraph.TabIndex = 61
        ' 
        ' DXCheckUsePercentChangeInGraphs
        ' 
        TLPanelReports.SetColumnSpan(DXCheckUsePercentChangeInGraphs, 2)
        DXCheckUsePercentChangeInGraphs.Dock = DockStyle.Top
        DXCheckUsePercentChangeInGraphs.Location = New Point(3, 85)
        DXCheckUsePercentChangeInGraphs.Margin = New Padding(3, 4, 3, 3)
        DXCheckUsePercentChangeInGraphs.Name = "DXCheckUsePercentChangeInGraphs"
        DXCheckUsePercentChangeInGraphs.Properties.Caption = "On Graphs, Show Output Values as % Change from Base"
        DXCheckUsePercentChangeInGraphs.Size = New Size(738, 20)
        DXCheckUsePercentChangeInGraphs.TabIndex = 63
        ' 
        ' DXCheckIncludeSpiderGraph
        ' 
        DXCheckIncludeSpiderGraph.Dock = DockStyle.Top
        DXCheckIncludeSpiderGraph.Location = New Point(375, 4)
        DXCheckIncludeSpiderGraph.Margin = New Padding(3, 4, 3, 3)
        DXCheckIncludeSpiderGraph.Name = "DXCheckIncludeSpiderGraph"
        DXCheckIncludeSpiderGraph.Properties.Caption = "Spider Graph"
        DXCheckIncludeSpiderGraph.Size = New Size(366, 20)
        DXCheckIncludeSpiderGraph.TabIndex = 59
        ' 
        ' DXCheckIncludeSensitivityGraphsReport
        ' 
        DXCheckIncludeSensitivityGraphsReport.Dock = DockStyle.Top
        DXCheckIncludeSensitivityGraphsReport.Location = New Point(3, 58)
        DXCheckIncludeSensitivityGraphsReport.Margin = New Padding(3, 4, 3, 3)
        DXCheckIncludeSensitivityGraphsReport.Name = "DXCheckIncludeSensitivityGraphsReport"
        DXCheckIncludeSensitivityGraphsReport.Properties.Caption = "Sensitivity Graphs"
        DXCheckIncludeSensitivityGraphsReport.Size = New Size(366, 20)
        DXCheckIncludeSensitivityGraphsReport.TabIndex = 62
        ' 
        ' DXCheckIncludeOutputDetailReport
        ' 
        DXCheckIncludeOutputDetailReport.Dock = DockStyle.Top
        DXCheckIncludeOutputDetailReport.Location = New Point(3, 31)
        DXCheckIncludeOutputDetailReport.Margin = New Padding(3, 4, 3, 3)
        DXCheckIncludeOutputDetailReport.Name = "DXCheckIncludeOutputDetailReport"
        DXCheckIncludeOutputDetailReport.Properties.Caption = "Output Detail"
        DXCheckIncludeOutputDetailReport.Size = New Size(366, 20)
        DXCheckIncludeOutputDetailReport.TabIndex = 60
        ' 
        ' DXCheckIncludeSummaryReport
        ' 
        DXCheckIncludeSummaryReport.Dock = DockStyle.Top
        DXCheckIncludeSummaryReport.Location = New Point(3, 4)
        DXCheckIncludeSummaryReport.Margin = New Padding(3, 4, 3, 3)
        DXCheckIncludeSummaryReport.Name = "DXCheckIncludeSummaryReport"
        DXCheckIncludeSummaryReport.Properties.Caption = "Summary"
        DXCheckIncludeSummaryReport.Size = New Size(366, 20)
        DXCheckIncludeSummaryReport.TabIndex = 58
        ' 
        ' PalGroupControlSelectOutputsToReport
        ' 
        PalGroupControlSelectOutputsToReport.Controls.Add(TLPanelSelection)
        PalGroupControlSelectOutputsToReport.CustomHeaderButtonsLocation = GroupElementLocation.AfterText
        PalGroupControlSelectOutputsToReport.Dock = DockStyle.Top
        PalGroupControlSelectOutputsToReport.Location = New Point(0, 178)
        PalGroupControlSelectOutputsToReport.Margin = New Padding(0, 0, 0, 8)
        PalGroupControlSelectOutputsToReport.Name = "PalGroupControlSelectOutputsToReport"
        PalGroupControlSelectOutputsToReport.Padding = New Padding(7, 5, 7, 5)
        PalGroupControlSelectOutputsToReport.Size = New Size(762, 89)
        PalGroupControlSelectOutputsToReport.TabIndex = 67
        PalGroupControlSelectOutputsToReport.Text = "Select Outputs"
        ' 
        ' TLPanelSelection
        ' 
        TLPanelSelection.AutoSize = True
        TLPanelSelection.ColumnCount = 2
        TLPanelSelection.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TLPanelSelection.ColumnStyles.Add(New ColumnStyle(SizeType.Percent, 50F))
        TLPanelSelection.Controls.Add(ExcelTextRangeSelector, 1, 1)
        TLPanelSelection.Controls.Add(PalRadioGroupSelectAllOutputs, 0, 0)
        TLPanelSelection.Controls.Add(PalRadioGroupSelectedOutputs, 0, 1)
        TLPanelSelection.Dock = DockStyle.Fill
        TLPanelSelection.Location = New Point(9, 28)
        TLPanelSelection.Name = "TLPanelSelection"
        TLPanelSelection.RowCount = 2
        TLPanelSelection.RowStyles.Add(New RowStyle())
        TLPanelSelection.RowStyles.Add(New RowStyle())
        TLPanelSelection.Size = New Size(744, 54)
        TLPanelSelection.TabIndex = 68
        ' 
        ' ExcelTextRangeSelector
        ' 
        ExcelTextRangeSelector.AddButton_Tooltip = ""
        ExcelTextRangeSelector.AllowMultipleRangesSelection = True
        ExcelTextRangeSelector.CompositeExcelSelector_Tooltip = ""
        ExcelTextRangeSelector.DefaultExcelSelector_Tooltip = ""
        ExcelTextRangeSelector.Dock = DockStyle.Fill
        ExcelTextRangeSelector.EditRange_Tooltip = ""
        ExcelTextRangeSelector.Location = New Point(375, 30)
        ExcelTextRangeSelector.MaximumAllowedRanges = 100
        ExcelTextRangeSelector.MaximumSize = New Size(1000, 20)
        ExcelTextRangeSelector.MinimumSize = New Size(100, 20)
        ExcelTextRangeSelector.MoveDownButton_Tooltip = ""
        ExcelTextRangeSelector.MoveUpButton_Tooltip = ""
        ExcelTextRangeSelector.Name = "ExcelTextRangeSelector"
        ExcelTextRangeSelector.RangeColumnHeader_Text = ""
        ExcelTextRangeSelector.RemoveButton_Tooltip = ""
        ExcelTextRangeSelector.RemoveRange_Message = ""
        ExcelTextRangeSelector.SingleRangeSelectionErrorMessage = Nothing
        ExcelTextRangeSelector.SingleRangeSelectionMessage = Nothing
        ExcelTextRangeSelector.Size = New Size(366, 20)
        ExcelTextRangeSelector.TabIndex = 71
        ExcelTextRangeSelector.TextEditingAllowed = True
        ExcelTextRangeSelector.Value = ""
        ' 
        ' PalRadioGroupSelectAllOutputs
        ' 
        TLPanelSelection.SetColumnSpan(PalRadioGroupSelectAllOutputs, 2)
        PalRadioGroupSelectAllOutputs.Dock = DockStyle.Fill
        PalRadioGroupSelectAllOutputs.Location = New Point(3, 4)
        PalRadioGroupSelectAllOutputs.Margin = New Padding(3, 4, 3, 3)
        PalRadioGroupSelectAllOutputs.Name = "PalRadioGroupSelectAllOutputs"
        PalRadioGroupSelectAllOutputs.Properties.Caption = "All Outputs"
        PalRadioGroupSelectAllOutputs.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgRadio1
        PalRadioGroupSelectAllOutputs.Properties.RadioGroupIndex = 0
        PalRadioGroupSelectAllOutputs.Size = New Size(738, 20)
        PalRadioGroupSelectAllOutputs.TabIndex = 69
        PalRadioGroupSelectAllOutputs.TabStop = False
        ' 
        ' PalRadioGroupSelectedOutputs
        ' 
        PalRadioGroupSelectedOutputs.Dock = DockStyle.Fill
        PalRadioGroupSelectedOutputs.Location = New Point(3, 31)
        PalRadioGroupSelectedOutputs.Margin = New Padding(3, 4, 3, 3)
        PalRadioGroupSelectedOutputs.Name = "PalRadioGroupSelectedOutputs"
        PalRadioGroupSelectedOutputs.Properties.Caption = "Selected Outputs"
        PalRadioGroupSelectedOutputs.Properties.CheckBoxOptions.Style = DevExpress.XtraEditors.Controls.CheckBoxStyle.SvgRadio1
        PalRadioGroupSelectedOutputs.Properties.RadioGroupIndex = 0
        PalRadioGroupSelectedOutputs.Size = New Size(366, 20)
        PalRadioGroupSelectedOutputs.TabIndex = 70
        PalRadioGroupSelectedOutputs.TabStop = False
        ' 
        ' PanelControl1
        ' 
        PanelControl1.AutoSize = True
        PanelControl1.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        PanelControl1.Dock = DockStyle.Top
        PanelControl1.Location = New Point(24, 0)
        PanelControl1.Margin = New Padding(3, 2, 3, 2)
        PanelControl1.MinimumSize = New Size(4, 0)
        PanelControl1.Name = "PanelControl1"
        PanelControl1.Size = New Size(377, 0)
        PanelControl1.TabIndex = 88
        ' 
        ' DXDropDownButtonDefaults
        ' 
        DXDropDownButtonDefaults.Dock = DockStyle.Left
        DXDropDownButtonDefaults.DropDownArrowStyle = DevExpress.XtraEditors.DropDownArrowStyle.Show
        DXDropDownButtonDefaults.ImageOptions.Location = DevExpress.XtraEditors.ImageLocation.MiddleCenter
        DXDropDownButtonDefaults.Location = New Point(28, 0)
        DXDropDownButtonDefaults.Name = "DXDropDownButtonDefaults"
        DXDropDownButtonDefaults.Size = New Size(24, 24)
        DXDropDownButtonDefaults.TabIndex = 85
        ' 
        ' DXPanelSeparator3
        ' 
        DXPanelSeparator3.BorderStyle = DevExpress.XtraEditors.Controls.BorderStyles.NoBorder
        DXPanelSeparator3.Dock = DockStyle.Left
        DXPanelSeparator3.Location = New Point(24, 0)
        DXPanelSeparator3.Name = "DXPanelSeparator3"
        DXPanelSeparator3.Size = New Size(4, 24)
        DXPanelSeparator3.TabIndex = 84
        ' 
        ' WhatIfAnalysisSettingsDialog
        ' 
        Appearance.BackColor = SystemColors.ButtonFace
        Appearance.Options.UseBackColor = True
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(498, 518)
        Location = New Point(0, 0)
        Name = "WhatIfAnalysisSettingsDialog"
        Text = "What-If Analysis Settings"
        Controls.SetChildIndex(DXPanelRoot, 0)
        CType(DXPanelBottom, System.ComponentModel.ISupportInitialize).EndInit()
        DXPanelBottom.ResumeLayout(False)
        DXPanelBottom.PerformLayout()
        CType(DXPanelMain, System.ComponentModel.ISupportInitialize).EndInit()
        DXPanelMain.ResumeLayout(False)
        CType(DXPanelRoot, System.ComponentModel.ISupportInitialize).EndInit()
        DXPanelRoot.ResumeLayout(False)
        CType(XtraTabControlWhatIfAnalysisSettings, System.ComponentModel.ISupportInitialize).EndInit()
        XtraTabControlWhatIfAnalysisSettings.ResumeLayout(False)
        DXTabPageGeneral.ResumeLayout(False)
        TLPGeneral.ResumeLayout(False)
        CType(PalGroupControlWhenIdentifyingInputs, System.ComponentModel.ISupportInitialize).EndInit()
        PalGroupControlWhenIdentifyingInputs.ResumeLayout(False)
        TableLayoutPanel3.ResumeLayout(False)
        CType(PalTLPCheckEditScanFunctionArguments.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalTLPCheckEditScanValuesInFormulas.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalTLPCheckEditScanSingleCellValues.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalGroupControlScanPrecendentCells, System.ComponentModel.ISupportInitialize).EndInit()
        PalGroupControlScanPrecendentCells.ResumeLayout(False)
        TableLayoutPanel2.ResumeLayout(False)
        TableLayoutPanel2.PerformLayout()
        CType(PalTLPCheckEditPerformPrecedentScanAddOutput.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalTLPCheckEditPerformPrecedentScanAtStart.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalGroupControlInputDefaults, System.ComponentModel.ISupportInitialize).EndInit()
        PalGroupControlInputDefaults.ResumeLayout(False)
        TableLayoutPanel1.ResumeLayout(False)
        TableLayoutPanel1.PerformLayout()
        CType(PalEnumComboDistribution.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalEnumComboRangeType.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        DXTabPageView.ResumeLayout(False)
        TLPView.ResumeLayout(False)
        CType(PalGroupControlViewOptions, System.ComponentModel.ISupportInitialize).EndInit()
        PalGroupControlViewOptions.ResumeLayout(False)
        TableLayoutPanel5.ResumeLayout(False)
        CType(PalTLPCheckEditShowStatusDialog.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalTLPCheckEditShowProgress.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalTLPCheckEditPauseOnOutputErrors.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalTLPCheckEditShowExcelRecalculations.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        DXTabPageAdvanced.ResumeLayout(False)
        TLPAdvanced.ResumeLayout(False)
        CType(PalGroupControlMultipleRuns, System.ComponentModel.ISupportInitialize).EndInit()
        PalGroupControlMultipleRuns.ResumeLayout(False)
        TableLayoutPanel4.ResumeLayout(False)
        TableLayoutPanel4.PerformLayout()
        CType(PalTextEditNumRuns.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalGroupControlMultiWayWhatIf, System.ComponentModel.ISupportInitialize).EndInit()
        PalGroupControlMultiWayWhatIf.ResumeLayout(False)
        TableLayoutPanelMultipleCPUsOptions.ResumeLayout(False)
        TableLayoutPanelMultipleCPUsOptions.PerformLayout()
        CType(PalComboEditGroupSize.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalComboEditNumStepsMulti.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        DXTabPageReports.ResumeLayout(False)
        TLPreports.ResumeLayout(False)
        CType(PalGroupControlSelectInputsToReport, System.ComponentModel.ISupportInitialize).EndInit()
        PalGroupControlSelectInputsToReport.ResumeLayout(False)
        TableLayoutPanel7.ResumeLayout(False)
        TableLayoutPanel7.PerformLayout()
        CType(PalTextEditInputsChangeThreshold.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalTextEditMaxInputsPerGraph.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalTLPCheckEditSelectOnlyInputsOverThreshold.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalTLPCheckEditSelectOnlyTopRankingInputs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(DXGroupReportOptions, System.ComponentModel.ISupportInitialize).EndInit()
        DXGroupReportOptions.ResumeLayout(False)
        DXGroupReportOptions.PerformLayout()
        TLPanelReports.ResumeLayout(False)
        TLPanelReports.PerformLayout()
        CType(PalEnumComboReportDestination.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(DXCheckIncludeTornadoGraph.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(DXCheckUsePercentChangeInGraphs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(DXCheckIncludeSpiderGraph.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(DXCheckIncludeSensitivityGraphsReport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(DXCheckIncludeOutputDetailReport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(DXCheckIncludeSummaryReport.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalGroupControlSelectOutputsToReport, System.ComponentModel.ISupportInitialize).EndInit()
        PalGroupControlSelectOutputsToReport.ResumeLayout(False)
        PalGroupControlSelectOutputsToReport.PerformLayout()
        TLPanelSelection.ResumeLayout(False)
        CType(PalRadioGroupSelectAllOutputs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PalRadioGroupSelectedOutputs.Properties, System.ComponentModel.ISupportInitialize).EndInit()
        CType(PanelControl1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(DXPanelSeparator3, System.ComponentModel.ISupportInitialize).EndInit()
        ResumeLayout(False)
        PerformLayout()
    End Sub

End Class
